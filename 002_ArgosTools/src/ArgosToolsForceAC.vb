' Adds an ArcMap command that works on selected point features in layers with Lat1, Lat2, Long1
' and Long2 fields. For each such layer it calls ArgosLib.Filters.ForceAC on the selection and
' then ArgosLib.Filters.Calculate on the whole feature class. Enabled only checks that something
' is selected somewhere in the focus map, so the command can be enabled while OnClick finds no
' layer to change. OnClick walks the map's layers in index order, handles each qualifying layer on
' its own, and refreshes the active view once at the end.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Drawing
Imports ESRI.ArcGIS.Geodatabase

Public Class ArgosToolsForceAC
    Implements ESRI.ArcGIS.SystemUI.ICommand
    Private m_pApp As IApplication
    Private m_pDoc As IMxDocument
    Private m_pMap As IMap
    Private pFeatureLayer As IFeatureLayer
    Private m_pExt As IExtensionConfig
    Private m_bitmap As Bitmap
    Private m_hBitmap As IntPtr

#Region "Component Category Registration"
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommands.Register(regKey)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.Utility.CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region


    Public Sub New()
    End Sub


    Public ReadOnly Property Bitmap() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.Bitmap
        Get

        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Caption
        Get
            Return "Force alternative coordinates"
        End Get
    End Property

    Public ReadOnly Property Category() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Category
        Get
            Return "ArgosTools"
        End Get
    End Property


    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.SystemUI.ICommand.OnCreate
        m_pApp = CType(hook, ESRI.ArcGIS.Framework.IApplication)
    End Sub

    Public ReadOnly Property Enabled() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Enabled
        Get
            Dim m_pDoc As IMxDocument = CType(m_pApp.Document, IMxDocument)
            ' FeatureSelection covers every layer of the focus map, not only point layers.
            Dim enumFeat As IEnumFeature = CType(m_pDoc.FocusMap.FeatureSelection, IEnumFeature)
            ' The map's selection enumerator may have been read by an earlier poll, so it is rewound.
            enumFeat.Reset()
            Dim pFeature As IFeature = enumFeat.Next
            ' Only the first feature is read, because one selected feature is enough to enable the
            ' command. For example, a selection held only in a polygon layer enables it, and
            ' OnClick then changes nothing except redrawing the view.
            Return Not (IsDemo() And DateIsExpired()) And Not (pFeature Is Nothing)
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Name
        Get
            Return "ArgosToolsForceAC"
        End Get
    End Property

    Public Sub OnClick() Implements ESRI.ArcGIS.SystemUI.ICommand.OnClick

        Dim m_pDoc As IMxDocument = CType(m_pApp.Document, IMxDocument)
        Dim pMap As IMap = m_pDoc.FocusMap
        Dim i As Short
        Dim pLayer As ILayer
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureLayer As IFeatureLayer
        Dim pFeatureSelection As IFeatureSelection

        For i = 0 To pMap.LayerCount - 1
            pLayer = pMap.Layer(i)
            ' A layer must pass every test in turn: it must be valid, be a feature layer, have
            ' point geometry, have a non-empty selection and have all four coordinate fields. A
            ' layer that fails any one test is skipped without a message.
            If pLayer.Valid Then
                If TypeOf pLayer Is IFeatureLayer Then
                    If CType(pLayer, IFeatureLayer).FeatureClass.ShapeType = ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint Then
                        pFeatureLayer = CType(pLayer, IFeatureLayer)
                        pFeatureClass = pFeatureLayer.FeatureClass
                        ' Relies on Option Strict Off: the layer is cast to IFeatureSelection at
                        ' run time.
                        pFeatureSelection = pFeatureLayer
                        If pFeatureSelection.SelectionSet.Count > 0 Then
                            ' FindField returns -1 for a missing field, so a layer lacking any one
                            ' of the four names is left untouched.
                            If Not pFeatureClass.FindField("Lat1") = -1 AndAlso Not pFeatureClass.FindField("Lat2") = -1 AndAlso Not pFeatureClass.FindField("Long1") = -1 AndAlso Not pFeatureClass.FindField("Long2") = -1 Then
                                ' ForceAC receives only the selected rows. Calculate then runs on
                                ' the same class but receives the whole feature class, with -100
                                ' and False passed as given.
                                ArgosLib.Filters.ForceAC(pFeatureSelection.SelectionSet, pFeatureClass)
                                ArgosLib.Filters.Calculate(pFeatureClass, -100, False)
                            End If

                        End If
                    End If
                End If
            End If
        Next
        ' One refresh after the loop redraws all changed layers together.
        m_pDoc.ActiveView.Refresh()

    End Sub

    Public ReadOnly Property HelpContextID() As Integer Implements ESRI.ArcGIS.SystemUI.ICommand.HelpContextID
        Get

        End Get
    End Property

    Public ReadOnly Property HelpFile() As String Implements ESRI.ArcGIS.SystemUI.ICommand.HelpFile
        Get

        End Get
    End Property

    Public ReadOnly Property Message() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Message
        Get
            Return "Force alternative coordinates"
        End Get
    End Property

    Public ReadOnly Property Tooltip() As String Implements ESRI.ArcGIS.SystemUI.ICommand.Tooltip
        Get
            Return "Force alternative coordinates"
        End Get
    End Property
    Public ReadOnly Property Checked() As Boolean Implements ESRI.ArcGIS.SystemUI.ICommand.Checked
        Get

        End Get
    End Property
End Class
