' Stand-in for ArcObjects: the host's part (Framework, ArcMapUI, Carto, Display, Catalog,
' CatalogUI, SystemUI, Utility.CATIDs) with the members that ArgosTools and the ArcMap start use.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Framework

    Public Interface IApplication
        ReadOnly Property Document() As Object
    End Interface

    ''' <summary>The application: one document with one focus map.</summary>
    Public Class Application
        Implements IApplication
        Private m_doc As New MxDocument

        Public ReadOnly Property Document() As Object Implements IApplication.Document
            Get
                Return m_doc
            End Get
        End Property
    End Class

    Public Enum esriProgressAnimationTypes
        esriProgressSpiral = 0
    End Enum

    Public Interface IProgressDialog2
        Property CancelEnabled() As Boolean
        Property Animation() As esriProgressAnimationTypes
        Property Description() As String
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(ByVal trackCancel As ITrackCancel, ByVal hWnd As Integer) As IProgressDialog2
    End Interface

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory

        Public Function Create(ByVal trackCancel As ITrackCancel, ByVal hWnd As Integer) As IProgressDialog2 Implements IProgressDialogFactory.Create
            ' Both arguments are ignored and a new dialog is made on each call, so nothing ties it
            ' to trackCancel. In ArcObjects, a dialog made by this factory shows progress, and its
            ' Cancel button acts through the given ITrackCancel.
            Return New ProgressDialog
        End Function

        ''' <summary>A plain progress object: it keeps what is set and shows nothing.</summary>
        Private Class ProgressDialog
            Implements IProgressDialog2
            Public Property CancelEnabled As Boolean Implements IProgressDialog2.CancelEnabled
            Public Property Animation As esriProgressAnimationTypes Implements IProgressDialog2.Animation
            Public Property Description As String Implements IProgressDialog2.Description

            Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            End Sub
        End Class
    End Class

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI

    Public Interface IContentsView
        ReadOnly Property SelectedItem() As Object
        Sub AddToSelectedItems(ByVal item As Object)
        Sub RemoveFromSelectedItems(ByVal item As Object)
    End Interface

    ''' <summary>The table of contents' selection: Nothing, the one item, or a new ISet of several.</summary>
    Public Class ContentsView
        Implements IContentsView
        Private ReadOnly m_items As New List(Of Object)

        Public ReadOnly Property SelectedItem() As Object Implements IContentsView.SelectedItem
            Get
                If m_items.Count < 2 Then Return m_items.FirstOrDefault()
                Dim items As New [Set]
                m_items.ForEach(AddressOf items.Add)
                Return items
            End Get
        End Property

        Public Sub AddToSelectedItems(ByVal item As Object) Implements IContentsView.AddToSelectedItems
            For Each i In Expand(item)
                If Not m_items.Contains(i) Then m_items.Add(i)
            Next
        End Sub

        Public Sub RemoveFromSelectedItems(ByVal item As Object) Implements IContentsView.RemoveFromSelectedItems
            For Each i In Expand(item)
                m_items.Remove(i)
            Next
        End Sub

        Private Shared Function Expand(ByVal item As Object) As List(Of Object)
            If TypeOf item Is [Set] Then Return New List(Of Object)(CType(item, [Set]).Items)
            Return If(item Is Nothing, New List(Of Object), New List(Of Object) From {item})
        End Function
    End Class

    Public Interface IMxDocument
        ReadOnly Property FocusMap() As IMap
        ReadOnly Property ContentsView(ByVal Index As Integer) As IContentsView
        ReadOnly Property CurrentContentsView() As IContentsView
        ReadOnly Property SelectedLayer() As ILayer
        ReadOnly Property ActiveView() As IActiveView
        Sub UpdateContents()
    End Interface

    Public Class MxDocument
        Implements IMxDocument
        Private ReadOnly m_map As New Map
        Private ReadOnly m_contents As New ContentsView

        Public ReadOnly Property FocusMap() As IMap Implements IMxDocument.FocusMap
            Get
                Return m_map
            End Get
        End Property

        Public ReadOnly Property ContentsView(ByVal Index As Integer) As IContentsView Implements IMxDocument.ContentsView
            Get
                ' Index is ignored, so every index gives the same single view. In ArcMap, each
                ' index is a different tab of the table of contents.
                Return m_contents
            End Get
        End Property

        Public ReadOnly Property CurrentContentsView() As IContentsView Implements IMxDocument.CurrentContentsView
            Get
                Return m_contents
            End Get
        End Property

        ''' <summary>The selected item when it is one layer.</summary>
        Public ReadOnly Property SelectedLayer() As ILayer Implements IMxDocument.SelectedLayer
            Get
                Return TryCast(m_contents.SelectedItem, ILayer)
            End Get
        End Property

        Public ReadOnly Property ActiveView() As IActiveView Implements IMxDocument.ActiveView
            Get
                ' This always returns the map. In ArcMap, the active view is the page layout while
                ' layout view is shown.
                Return m_map
            End Get
        End Property

        Public Sub UpdateContents() Implements IMxDocument.UpdateContents
            ' Here this raises the map's Refreshed event, on which the ArcMap window rebuilds both
            ' its table of contents and its row grid. ArcMap's own UpdateContents updates only the
            ' table of contents.
            m_map.Refresh()
        End Sub
    End Class

    Public Interface ITableWindow
        Property Application() As Framework.IApplication
        Property Table() As Object
        Sub Show(ByVal bShow As Boolean)
    End Interface

    ''' <summary>A window listing the rows of a table or standalone table.</summary>
    Public Class TableWindow
        Implements ITableWindow
        Public Property Application As Framework.IApplication Implements ITableWindow.Application
        Public Property Table As Object Implements ITableWindow.Table

        Public Sub Show(ByVal bShow As Boolean) Implements ITableWindow.Show
            ' Show(False) does nothing here, whereas in ArcMap it hides the table window.
            If Not bShow Then Return
            Dim source As Object = If(TypeOf Table Is IStandaloneTable, CType(Table, IStandaloneTable).Table, Table)
            Dim grid As New TableView With {.Dock = DockStyle.Fill}
            grid.Fill(source)
            Dim window As New Form With {.Text = CType(source, IDataset).Name, .Width = 600, .Height = 300}
            window.Controls.Add(grid)
            window.Show()
        End Sub
    End Class

    ''' <summary>A read-only grid of a table's rows, one column a field; each row's Tag is its OID.</summary>
    Public Class TableView
        Inherits DataGridView

        Public Sub New()
            Me.ReadOnly = True
            AllowUserToAddRows = False
            SelectionMode = DataGridViewSelectionMode.FullRowSelect
        End Sub

        Public Sub Fill(ByVal table As Object)
            Me.Rows.Clear()
            Columns.Clear()
            If table Is Nothing Then Return
            Dim fields As IFields = CType(table, ITable).Fields
            For i As Integer = 0 To fields.FieldCount - 1
                Columns.Add(fields.Field(i).Name, fields.Field(i).Name)
            Next
            Dim cursor As ICursor = CType(table, IFeatureClass).Search(Nothing, False)
            Dim row As IRow = cursor.NextRow
            While row IsNot Nothing
                Dim values(fields.FieldCount - 1) As Object
                For i As Integer = 0 To fields.FieldCount - 1
                    values(i) = If(fields.Field(i).Type = esriFieldType.esriFieldTypeGeometry, fields.Field(i).GeometryDef.GeometryType.ToString().Substring(12), row.Value(i))
                Next
                Me.Rows(Me.Rows.Add(values)).Tag = row.OID
                row = cursor.NextRow
            End While
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.Carto

    Public Interface ILayer
        Property Name() As String
        ReadOnly Property Valid() As Boolean
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass() As IFeatureClass
    End Interface

    Public Interface IGeoFeatureLayer
        Property Renderer() As Object
    End Interface

    Public Interface IFeatureSelection
        Property SelectionSet() As ISelectionSet
    End Interface

    Public Class FeatureLayer
        Implements IFeatureLayer, IGeoFeatureLayer, IFeatureSelection
        Private m_class As IFeatureClass
        Private m_selection As ISelectionSet

        Public Property Name As String Implements ILayer.Name
        Public Property Renderer As Object Implements IGeoFeatureLayer.Renderer

        Public Property FeatureClass() As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_class
            End Get
            Set(ByVal value As IFeatureClass)
                m_class = value
                m_selection = Nothing
            End Set
        End Property

        ''' <summary>True while the layer's class is still in its workspace.</summary>
        Public ReadOnly Property Valid() As Boolean Implements ILayer.Valid
            Get
                Return m_class IsNot Nothing AndAlso CType(CType(m_class, IDataset).Workspace, Workspace).Classes.Contains(m_class)
            End Get
        End Property

        ''' <summary>The selected features of the layer, empty at first.</summary>
        Public Property SelectionSet() As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                If m_selection Is Nothing Then m_selection = m_class.Select(Nothing, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionEmpty, Nothing)
                Return m_selection
            End Get
            Set(ByVal value As ISelectionSet)
                m_selection = value
            End Set
        End Property
    End Class

    Public Interface IStandaloneTable
        Property Table() As ITable
    End Interface

    Public Class StandaloneTable
        Implements IStandaloneTable
        Public Property Table As ITable Implements IStandaloneTable.Table
    End Class

    Public Interface IStandaloneTableCollection
        Sub AddStandaloneTable(ByVal table As IStandaloneTable)
        ReadOnly Property StandaloneTableCount() As Integer
        ReadOnly Property StandaloneTable(ByVal Index As Integer) As IStandaloneTable
    End Interface

    Public Interface IEnumFeature
        Function [Next]() As IFeature
        Sub Reset()
    End Interface

    Public Interface IActiveView
        Property Extent() As Object
        ReadOnly Property FullExtent() As Object
        Sub Refresh()
    End Interface

    Public Interface IMap
        Sub AddLayer(ByVal Layer As ILayer)
        Sub DeleteLayer(ByVal Layer As ILayer)
        ReadOnly Property LayerCount() As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As ILayer
        ReadOnly Property FeatureSelection() As Object
    End Interface

    ''' <summary>The focus map: its layers and standalone tables. Refresh tells the host to redraw.</summary>
    Public Class Map
        Implements IMap, IActiveView, IStandaloneTableCollection
        Private ReadOnly m_layers As New List(Of ILayer)
        Private ReadOnly m_tables As New List(Of IStandaloneTable)

        Public Event Refreshed As EventHandler

        Public Property Extent As Object Implements IActiveView.Extent

        Public ReadOnly Property FullExtent() As Object Implements IActiveView.FullExtent
            Get
                ' This is always the same string, whatever layers the map holds. In ArcObjects,
                ' FullExtent is an envelope around all of the map's data.
                Return "full"
            End Get
        End Property

        Public Sub Refresh() Implements IActiveView.Refresh
            RaiseEvent Refreshed(Me, EventArgs.Empty)
        End Sub

        Public Sub AddLayer(ByVal Layer As ILayer) Implements IMap.AddLayer
            m_layers.Insert(0, Layer)
        End Sub

        Public Sub DeleteLayer(ByVal Layer As ILayer) Implements IMap.DeleteLayer
            m_layers.Remove(Layer)
        End Sub

        Public ReadOnly Property LayerCount() As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(Index)
            End Get
        End Property

        ''' <summary>An IEnumFeature over the features selected in every layer.</summary>
        Public ReadOnly Property FeatureSelection() As Object Implements IMap.FeatureSelection
            Get
                Dim features As New EnumFeature
                For Each l In m_layers.OfType(Of IFeatureSelection)()
                    Dim rows As ICursor = Nothing
                    l.SelectionSet.Search(Nothing, False, rows)
                    Dim f As IFeature = rows.NextRow
                    While f IsNot Nothing
                        features.Add(f)
                        f = rows.NextRow
                    End While
                Next
                Return features
            End Get
        End Property

        Public Sub AddStandaloneTable(ByVal table As IStandaloneTable) Implements IStandaloneTableCollection.AddStandaloneTable
            m_tables.Add(table)
        End Sub

        Public ReadOnly Property StandaloneTableCount() As Integer Implements IStandaloneTableCollection.StandaloneTableCount
            Get
                Return m_tables.Count
            End Get
        End Property

        Public ReadOnly Property StandaloneTable(ByVal Index As Integer) As IStandaloneTable Implements IStandaloneTableCollection.StandaloneTable
            Get
                Return m_tables(Index)
            End Get
        End Property

        ''' <summary>A set of features, read in order as an IEnumFeature.</summary>
        Private Class EnumFeature
            Inherits [Set]
            Implements IEnumFeature

            Private Function NextFeature() As IFeature Implements IEnumFeature.Next
                Return CType([Next](), IFeature)
            End Function

            Private Sub ResetFeatures() Implements IEnumFeature.Reset
                Reset()
            End Sub
        End Class
    End Class

    Public Interface ISimpleRenderer
        Property Symbol() As Object
    End Interface

    Public Class SimpleRenderer
        Implements ISimpleRenderer
        Public Property Symbol As Object Implements ISimpleRenderer.Symbol
    End Class

End Namespace

Namespace ESRI.ArcGIS.Display

    Public Interface IMarkerSymbol
        Property Size() As Double
    End Interface

    Public Class ArrowMarkerSymbol
        Implements IMarkerSymbol
        Public Property Size As Double Implements IMarkerSymbol.Size
    End Class

    Public Interface ISimpleLineDecorationElement
        Property FlipFirst() As Boolean
        Property PositionAsRatio() As Boolean
        Property MarkerSymbol() As IMarkerSymbol
        Sub AddPosition(ByVal position As Double)
    End Interface

    Public Class SimpleLineDecorationElement
        Implements ISimpleLineDecorationElement
        Public ReadOnly Positions As New List(Of Double)
        Public Property FlipFirst As Boolean Implements ISimpleLineDecorationElement.FlipFirst
        Public Property PositionAsRatio As Boolean Implements ISimpleLineDecorationElement.PositionAsRatio
        Public Property MarkerSymbol As IMarkerSymbol Implements ISimpleLineDecorationElement.MarkerSymbol

        Public Sub AddPosition(ByVal position As Double) Implements ISimpleLineDecorationElement.AddPosition
            Positions.Add(position)
        End Sub
    End Class

    Public Interface ILineDecoration
        Sub AddElement(ByVal element As Object)
    End Interface

    Public Class LineDecoration
        Implements ILineDecoration
        Public ReadOnly Elements As New List(Of Object)

        Public Sub AddElement(ByVal element As Object) Implements ILineDecoration.AddElement
            Elements.Add(element)
        End Sub
    End Class

    Public Interface ICartographicLineSymbol
    End Interface

    Public Interface ILineProperties
        Property LineDecoration() As ILineDecoration
    End Interface

    Public Class CartographicLineSymbol
        Implements ICartographicLineSymbol, ILineProperties
        Public Property LineDecoration As ILineDecoration Implements ILineProperties.LineDecoration
    End Class

End Namespace

Namespace ESRI.ArcGIS.Catalog

    Public Interface IGxObject
        ReadOnly Property FullName() As String
    End Interface

    Public Interface IEnumGxObject
        Function [Next]() As IGxObject
    End Interface

    Public Interface IGxObjectFilter
    End Interface

    ''' <summary>Lets folders and geodatabases be chosen.</summary>
    Public Class GxFilterContainers
        Implements IGxObjectFilter
    End Class

End Namespace

Namespace ESRI.ArcGIS.CatalogUI

    Public Interface IGxDialog
        Property ObjectFilter() As Catalog.IGxObjectFilter
        Property Title() As String
        Property ButtonCaption() As String
        Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As Catalog.IEnumGxObject) As Boolean
    End Interface

    ''' <summary>Asks for a folder and hands back its path as the one selected object.</summary>
    Public Class GxDialog
        Implements IGxDialog
        Public Property ObjectFilter As Catalog.IGxObjectFilter Implements IGxDialog.ObjectFilter
        Public Property Title As String Implements IGxDialog.Title
        Public Property ButtonCaption As String Implements IGxDialog.ButtonCaption

        ''' <summary>
        ''' ObjectFilter, ButtonCaption and parentWindow are not used: any folder can be picked
        ''' whatever filter is set, the button keeps its standard text, and only Title reaches the
        ''' dialog, as its description. The ArcObjects GxDialog lists only catalog objects that pass
        ''' ObjectFilter and labels its button with ButtonCaption.
        ''' </summary>
        Public Function DoModalOpen(ByVal parentWindow As Integer, ByRef Selection As Catalog.IEnumGxObject) As Boolean Implements IGxDialog.DoModalOpen
            Using dlg As New FolderBrowserDialog With {.Description = Title}
                If dlg.ShowDialog() <> DialogResult.OK Then Return False
                Selection = New GxFolder With {.Path = dlg.SelectedPath}
                Return True
            End Using
        End Function

        Private Class GxFolder
            Implements Catalog.IEnumGxObject, Catalog.IGxObject
            Public Path As String
            Private m_handedOut As Boolean

            Public ReadOnly Property FullName() As String Implements Catalog.IGxObject.FullName
                Get
                    Return Path
                End Get
            End Property

            Public Function [Next]() As Catalog.IGxObject Implements Catalog.IEnumGxObject.Next
                If m_handedOut Then Return Nothing
                m_handedOut = True
                Return Me
            End Function
        End Class
    End Class

End Namespace

Namespace ESRI.ArcGIS.SystemUI

    Public Interface ICommand
        ReadOnly Property Bitmap() As Integer
        ReadOnly Property Caption() As String
        ReadOnly Property Category() As String
        ReadOnly Property Checked() As Boolean
        ReadOnly Property Enabled() As Boolean
        ReadOnly Property HelpContextID() As Integer
        ReadOnly Property HelpFile() As String
        ReadOnly Property Message() As String
        ReadOnly Property Name() As String
        ReadOnly Property Tooltip() As String
        Sub OnClick()
        Sub OnCreate(ByVal hook As Object)
    End Interface

    Public Interface IItemDef
        Property ID() As String
        Property Group() As Boolean
    End Interface

    Public Interface IMenuDef
        ReadOnly Property Caption() As String
        ReadOnly Property ItemCount() As Integer
        ReadOnly Property Name() As String
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
    End Interface

    Public Interface IToolBarDef
        ReadOnly Property Caption() As String
        ReadOnly Property ItemCount() As Integer
        ReadOnly Property Name() As String
        Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As IItemDef)
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Utility.CATIDs

    ''' <summary>
    ''' A component category: Register adds it under the class's registry key, as COM registration
    ''' calls it, and Unregister removes it.
    ''' </summary>
    Public MustInherit Class ComponentCategory(Of T)
        Public Shared Sub Register(ByVal regKey As String)
            Microsoft.Win32.Registry.ClassesRoot.CreateSubKey(CategoryKey(regKey)).Close()
        End Sub

        Public Shared Sub Unregister(ByVal regKey As String)
            Microsoft.Win32.Registry.ClassesRoot.DeleteSubKey(CategoryKey(regKey), False)
        End Sub

        Private Shared Function CategoryKey(ByVal regKey As String) As String
            ' The key is built from the part of regKey after its first backslash plus the category
            ' class's own name. For example, regKey "HKEY_CLASSES_ROOT\CLSID\{C}" with MxCommands
            ' gives "CLSID\{C}\Implemented Categories\MxCommands". ArcObjects writes the
            ' category's CATID GUID under Implemented Categories rather than a name.
            Return regKey.Substring(regKey.IndexOf("\"c) + 1) & "\Implemented Categories\" & GetType(T).Name
        End Function
    End Class

    Public Class MxExtension
        Inherits ComponentCategory(Of MxExtension)
    End Class

    Public Class MxCommands
        Inherits ComponentCategory(Of MxCommands)
    End Class

    Public Class MxToolMenuCommands
        Inherits ComponentCategory(Of MxToolMenuCommands)
    End Class

    Public Class MxCommandBars
        Inherits ComponentCategory(Of MxCommandBars)
    End Class

End Namespace
