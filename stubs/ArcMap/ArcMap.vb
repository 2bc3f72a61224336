' Stand-in for ArcMap: the start. It makes the Application, starts the ArgosTools extension, builds
' the "Argos Tools" toolbar with its menu and commands, and shows the focus map's table of contents
' and a grid of the selected layer's rows. It does ArcMap's part and no more.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.SystemUI

Public Module Program
    <STAThread()> Public Sub Main()
        Application.Run(New MainWindow(New ESRI.ArcGIS.Framework.Application))
    End Sub
End Module

''' <summary>What a toolbar or menu says of one of its items.</summary>
Public Class ItemDef
    Implements IItemDef
    Public Property ID As String Implements IItemDef.ID
    Public Property Group As Boolean Implements IItemDef.Group
End Class

Public Class MainWindow
    Inherits Form

    Private ReadOnly m_app As ESRI.ArcGIS.Framework.Application
    Private ReadOnly m_doc As IMxDocument
    Private ReadOnly m_ext As New ArgosTools.ArgosToolsExt
    Private ReadOnly m_toc As New ListBox With {.Dock = DockStyle.Left, .Width = 220, .SelectionMode = SelectionMode.MultiExtended}
    Private ReadOnly m_grid As New TableView With {.Dock = DockStyle.Fill}
    Private m_updating As Boolean

    Public Sub New(ByVal app As ESRI.ArcGIS.Framework.Application)
        m_app = app
        m_doc = CType(app.Document, IMxDocument)
        Dim hook As Object = app
        m_ext.Startup(hook)
        Text = "ArcMap"
        Width = 900
        Height = 600
        Dim toolBar As New ArgosTools.ArgosToolsToolBar
        Dim bar As New ToolStrip With {.Dock = DockStyle.Top, .Name = toolBar.Name, .Text = toolBar.Caption}
        For pos As Integer = 0 To toolBar.ItemCount - 1
            Dim item As New ItemDef
            toolBar.GetItemInfo(pos, item)
            ' Each toolbar item is built and cast as a menu definition, so an item that is a plain
            ' command fails the cast here. ArcMap toolbars, by contrast, hold commands and tools
            ' as well as menus.
            bar.Items.Add(MenuFor(item.ID))
        Next
        Controls.Add(m_grid)
        Controls.Add(m_toc)
        Controls.Add(bar)
        AddHandler CType(m_doc.FocusMap, Map).Refreshed, Sub(s, e) ShowContents()
        AddHandler m_toc.SelectedIndexChanged, AddressOf TocSelectionChanged
        AddHandler m_grid.SelectionChanged, AddressOf GridSelectionChanged
        AddHandler FormClosed, Sub(s, e) m_ext.Shutdown()
    End Sub

    Private Shared Function Create(ByVal id As String) As Object
        ' The item ID is read as the full .NET type name of a class in the ArgosTools assembly,
        ' and that class is built with its parameterless constructor. A name not found there
        ' throws, since GetType is called with throwOnError set. ArcMap instead creates items
        ' through COM from a ProgID or CLSID.
        Return Activator.CreateInstance(GetType(ArgosTools.ArgosToolsExt).Assembly.GetType(id, True))
    End Function

    ''' <summary>The menu the toolbar names, with a separator before each item of a new group.</summary>
    Private Function MenuFor(ByVal id As String) As ToolStripItem
        Dim menu As IMenuDef = CType(Create(id), IMenuDef)
        Dim button As New ToolStripDropDownButton(menu.Caption) With {.Name = menu.Name}
        For pos As Integer = 0 To menu.ItemCount - 1
            Dim item As New ItemDef
            menu.GetItemInfo(pos, item)
            Dim command As ICommand = CType(Create(item.ID), ICommand)
            command.OnCreate(m_app)
            If item.Group Then button.DropDownItems.Add(New ToolStripSeparator)
            Dim entry As New ToolStripMenuItem(command.Caption) With {.ToolTipText = command.Tooltip, .Tag = command}
            AddHandler entry.Click, Sub(s, e) Run(command)
            button.DropDownItems.Add(entry)
        Next
        AddHandler button.DropDownOpening, Sub(s, e)
                                               For Each entry In button.DropDownItems.OfType(Of ToolStripMenuItem)()
                                                   entry.Enabled = IsEnabled(CType(entry.Tag, ICommand))
                                               Next
                                           End Sub
        Return button
    End Function

    ''' <summary>A command whose Enabled throws counts as disabled.</summary>
    Private Shared Function IsEnabled(ByVal command As ICommand) As Boolean
        Try
            Return command.Enabled
        Catch
            Return False
        End Try
    End Function

    Private Sub Run(ByVal command As ICommand)
        Try
            command.OnClick()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, command.Caption)
        End Try
        ShowContents()
    End Sub

    ''' <summary>A layer or standalone table as the table of contents lists it.</summary>
    Private Class TocEntry
        Public Item As Object

        Public Overrides Function ToString() As String
            If TypeOf Item Is ILayer Then Return CType(Item, ILayer).Name
            Return CType(CType(Item, IStandaloneTable).Table, IDataset).Name
        End Function
    End Class

    ''' <summary>Shows the focus map's layers and tables, the selected items and the selected layer's rows.</summary>
    Private Sub ShowContents()
        m_updating = True
        Dim map As Map = CType(m_doc.FocusMap, Map)
        Dim selected As Object = m_doc.CurrentContentsView.SelectedItem
        Dim selectedItems As New List(Of Object)
        If TypeOf selected Is ESRI.ArcGIS.esriSystem.ISet Then
            Dim items As ESRI.ArcGIS.esriSystem.ISet = selected
            items.Reset()
            For i As Integer = 1 To items.Count
                selectedItems.Add(items.Next)
            Next
        ElseIf selected IsNot Nothing Then
            selectedItems.Add(selected)
        End If
        m_toc.Items.Clear()
        For i As Integer = 0 To map.LayerCount - 1
            m_toc.Items.Add(New TocEntry With {.Item = map.Layer(i)})
        Next
        For i As Integer = 0 To map.StandaloneTableCount - 1
            m_toc.Items.Add(New TocEntry With {.Item = map.StandaloneTable(i)})
        Next
        For i As Integer = 0 To m_toc.Items.Count - 1
            m_toc.SetSelected(i, selectedItems.Contains(CType(m_toc.Items(i), TocEntry).Item))
        Next
        ShowRows()
        m_updating = False
    End Sub

    ''' <summary>The grid lists the one selected layer's rows; its selected rows are the layer's selection.</summary>
    Private Sub ShowRows()
        Dim layer As IFeatureLayer = TryCast(m_doc.SelectedLayer, IFeatureLayer)
        If layer Is Nothing OrElse Not layer.Valid Then
            m_grid.Fill(Nothing)
            Return
        End If
        m_grid.Fill(layer.FeatureClass)
        Dim selected As New List(Of Integer)
        Dim rows As ICursor = Nothing
        CType(layer, IFeatureSelection).SelectionSet.Search(Nothing, False, rows)
        Dim feature As IRow = rows.NextRow
        While feature IsNot Nothing
            selected.Add(feature.OID)
            feature = rows.NextRow
        End While
        m_grid.ClearSelection()
        For Each row As DataGridViewRow In m_grid.Rows
            row.Selected = selected.Contains(CInt(row.Tag))
        Next
    End Sub

    Private Sub TocSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If m_updating Then Return
        Dim contents As IContentsView = m_doc.CurrentContentsView
        contents.RemoveFromSelectedItems(contents.SelectedItem)
        For Each entry As TocEntry In m_toc.SelectedItems
            contents.AddToSelectedItems(entry.Item)
        Next
        m_updating = True
        ShowRows()
        m_updating = False
    End Sub

    Private Sub GridSelectionChanged(ByVal sender As Object, ByVal e As EventArgs)
        If m_updating Then Return
        Dim layer As IFeatureLayer = TryCast(m_doc.SelectedLayer, IFeatureLayer)
        If layer Is Nothing Then Return
        Dim selection As ISelectionSet = layer.FeatureClass.Select(Nothing, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionEmpty, Nothing)
        For Each row As DataGridViewRow In m_grid.SelectedRows
            selection.Add(CInt(row.Tag))
        Next
        CType(layer, IFeatureSelection).SelectionSet = selection
    End Sub
End Class
