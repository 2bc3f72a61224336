Imports ArgosLib
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.IO
Imports Microsoft.Win32
Imports ESRI.ArcGIS.Display

Module mdlArcMapOperations
    ''' <summary>
    ''' Selects which ArgosLib report OpenReportTable builds; LCReport is 1 and DayDistReport takes
    ''' the next value, 2.
    ''' </summary>
    Enum enumReport
        LCReport = 1
        DayDistReport
    End Enum
    ''' <summary>
    ''' Selects the operation DrawFilteredData runs. Only ReCalculate changes the source data in
    ''' place, while each of the others produces a new feature class.
    ''' </summary>
    Enum enumFilterType
        LCFilter = 1
        SpeedFilter = 2
        DASFilter = 3
        ReCalculate = 4
        BuildTrack = 5
    End Enum
    Const AppROOT = "SOFTWARE\\DrasaTec\\ArgosTools"

    ''' <summary>
    ''' Returns the working catalog path stored under AppROOT in HKLM. Opening the key for writing
    ''' means the key is created if missing and a stale path can be written back.
    ''' </summary>
    Function GetWorkingCatalog() As String
        'Reading settings of working folder from registry
        Dim pRegKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(AppROOT, True)
        If pRegKey Is Nothing Then
            pRegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(AppROOT)
        End If
        ' Falls back to the default folder when the WorkingCatalog value has never been set.
        Dim WorkingCatalog As String = pRegKey.GetValue("WorkingCatalog", "c:\Argos")
        'Check for  Access Db file
        If WorkingCatalog.IndexOf(".mdb") > 0 Then
            ' The stored value can name an Access database file. If that file is gone, the path is
            ' reset to the default folder and saved, so the next call reads the default directly.
            If Not IO.File.Exists(WorkingCatalog) Then
                WorkingCatalog = "c:\Argos"
                pRegKey.SetValue("WorkingCatalog", WorkingCatalog)
            End If
        End If
        'Create the catalog if necessary
        If Not IO.File.Exists(WorkingCatalog) AndAlso Not IO.Directory.Exists(WorkingCatalog) Then
            MkDir(WorkingCatalog)
        End If
        pRegKey.Close()
        Return WorkingCatalog
    End Function

    Function GetGMTOffset() As Double
        'Reading GMTOffset from registry
        Dim pRegKey As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(AppROOT, True)
        If pRegKey Is Nothing Then
            pRegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(AppROOT)
        End If
        'Defining and adjusting GMTOffset
        Dim GMTOffset As Double = CInt(pRegKey.GetValue("GMTOffset", 0)) / 10.0
        pRegKey.Close()
        Return GMTOffset
    End Function

    ''' <summary>
    ''' Builds one ArgosLib report table for each valid ARGOS point layer selected in the table of
    ''' contents. Each table is added to the focus map as a standalone table and opened in its own
    ''' table window.
    ''' </summary>
    Public Sub OpenReportTable(ByVal Report As enumReport, ByVal pApp As IApplication)
        'Casting
        Dim pMxDoc As IMxDocument = pApp.Document

        'Defining variables
        Dim pContentsTOC As IContentsView
        Dim v As Object
        Dim pSet As ISet
        Dim pStandAloneTable As IStandaloneTable
        Dim pStandalonetableCollection As IStandaloneTableCollection
        Dim pTable As ITable
        Dim pTableWindow As ITableWindow


        pContentsTOC = pMxDoc.CurrentContentsView

        Try
            ' The assignment to ISet fails when SelectedItem is not a set. The catch then wraps
            ' the document's single selected layer in a new set, so the loop below handles both
            ' cases.
            pSet = pContentsTOC.SelectedItem
        Catch
            pSet = New ESRI.ArcGIS.esriSystem.Set
            pSet.Add(pMxDoc.SelectedLayer)
        End Try
        pSet.Reset()
        v = pSet.Next
        While (Not v Is Nothing)
            ' Only point layers that pass FeatureLayerValid are reported on; other selected items
            ' are skipped.
            If TypeOf v Is IFeatureLayer AndAlso FeatureLayerValid(v) Then

                Select Case Report
                    Case enumReport.LCReport
                        pTable = ArgosLib.Reports.LCReport(CType(v, IFeatureLayer).FeatureClass)
                    Case enumReport.DayDistReport
                        pTable = ArgosLib.Reports.DayDistanceReport(CType(v, IFeatureLayer).FeatureClass)
                End Select
                If Not pTable Is Nothing Then
                    pStandAloneTable = New ESRI.ArcGIS.Carto.StandaloneTable
                    pStandAloneTable.Table = pTable

                    pStandalonetableCollection = CType(pMxDoc.FocusMap, IStandaloneTableCollection)
                    pStandalonetableCollection.AddStandaloneTable(pStandAloneTable)
                    ' Refreshes the table of contents so the new standalone table appears before
                    ' its window opens.
                    pMxDoc.UpdateContents()

                    'Open table window
                    pTableWindow = New ESRI.ArcGIS.ArcMapUI.TableWindow
                    pTableWindow.Application = pApp
                    pTableWindow.Table = pStandAloneTable
                    pTableWindow.Show(True)
                End If

            End If
            v = pSet.Next
        End While


    End Sub


    ''' <summary>
    ''' Runs the chosen filter, recalculation or track build on each valid selected layer. The first
    ''' three report operations and BuildTrack add their result as a new layer. MaxDistance is given
    ''' in the caller's units and scaled by 1000 for DASFilter, so the default 500 is passed as
    ''' 500000.
    ''' </summary>
    Public Sub DrawFilteredData(ByVal Filter As enumFilterType, ByVal pApp As IApplication, Optional ByVal SortoutList As String = "", Optional ByVal MaxSpeed As Double = 60, Optional ByVal SpeedCoef As Double = 10, Optional ByVal MaxDistance As Double = 500)
        'Casting
        Dim pMxDoc As IMxDocument = pApp.Document


        'Defining Variables
        Dim pContentsTOC As IContentsView
        Dim v As Object
        Dim pSet As ISet
        Dim pMap As IMap
        Dim pFLayer As IFeatureLayer

        Dim pNewFClass As IFeatureClass = Nothing

        Dim DoneSmth As Boolean = False

        'Get Toc and active view
        pContentsTOC = pMxDoc.CurrentContentsView
        pMap = pMxDoc.FocusMap

        ' The key is opened but not created here, so pReg may be Nothing; every later use checks
        ' for that.
        Dim pReg As RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(AppROOT, True)

        Try
            pSet = pContentsTOC.SelectedItem
        Catch
            pSet = New ESRI.ArcGIS.esriSystem.Set
            pSet.Add(pMxDoc.SelectedLayer)
        End Try
        ' Clears the current selection in the table of contents; the loop then selects each newly
        ' added layer, leaving only the results selected at the end.
        pContentsTOC.RemoveFromSelectedItems(pContentsTOC.SelectedItem)
        pSet.Reset()
        v = pSet.Next
        While (Not v Is Nothing)
            If TypeOf v Is IFeatureLayer AndAlso FeatureLayerValid(v) Then
                'Providing the Filter
                Select Case Filter
                    Case enumFilterType.LCFilter
                        pNewFClass = ArgosLib.Filters.LCFilter(CType(v, IFeatureLayer).FeatureClass, SortoutList)
                    Case enumFilterType.SpeedFilter
                        pNewFClass = ArgosLib.Filters.SpeedFilter(CType(v, IFeatureLayer).FeatureClass, MaxSpeed)
                    Case enumFilterType.DASFilter
                        pNewFClass = ArgosLib.Filters.DASFilter(CType(v, IFeatureLayer).FeatureClass, MaxSpeed, SpeedCoef, MaxDistance * 1000.0)
                    Case enumFilterType.ReCalculate
                        ' Recalculates the source feature class in place using the registry GMT
                        ' offset. DoneSmth is overwritten for each layer, so the final message
                        ' depends on the last processed layer.
                        DoneSmth = ArgosLib.Filters.Calculate(CType(v, IFeatureLayer).FeatureClass, mdlArcMapOperations.GetGMTOffset, False)
                    Case enumFilterType.BuildTrack
                        'Building Track FeatureClass
                        pNewFClass = ArgosLib.Track.BuildTrack(CType(v, IFeatureLayer).FeatureClass)
                End Select
                'Adding feature layer if FClass is valid
                If Not pNewFClass Is Nothing AndAlso Filter <> enumFilterType.ReCalculate Then
                    pFLayer = New ESRI.ArcGIS.Carto.FeatureLayer
                    pFLayer.FeatureClass = pNewFClass
                    ' The new layer takes the alias name ArgosLib gave the result class.
                    pFLayer.Name = pNewFClass.AliasName

                    'Create direction arrows
                    If Filter = enumFilterType.BuildTrack Then
                        Dim i As Integer
                        Dim pGeoFLayer As IGeoFeatureLayer = pFLayer
                        Dim pUSVR As ISimpleRenderer = New SimpleRenderer
                        Dim pCLSym As ICartographicLineSymbol = New CartographicLineSymbol
                        Dim pLinePropr As ILineProperties = pCLSym
                        Dim pLineDecor As ILineDecoration = New LineDecoration
                        Dim pLineDecorElem As ISimpleLineDecorationElement = New SimpleLineDecorationElement
                        Dim pArrowMarker As IMarkerSymbol = New ArrowMarkerSymbol()
                        pArrowMarker.Size = 8
                        pLineDecorElem.FlipFirst = False
                        pLineDecorElem.PositionAsRatio = True
                        pLineDecorElem.MarkerSymbol = pArrowMarker
                        ' Places one arrow for each point in the source layer, spaced evenly along
                        ' the track line as a ratio of its length. With 5 points the positions are
                        ' 0, 0.25, 0.5, 0.75 and 1.
                        For i = 0 To CType(v, IFeatureLayer).FeatureClass.FeatureCount(Nothing) - 1
                            pLineDecorElem.AddPosition(i / (CType(v, IFeatureLayer).FeatureClass.FeatureCount(Nothing) - 1))
                        Next

                        pLineDecor.AddElement(pLineDecorElem)
                        ' The decoration is attached through ILineProperties, which is the same
                        ' cartographic line symbol that the renderer then uses.
                        pLinePropr.LineDecoration = pLineDecor

                        pUSVR.Symbol = pCLSym
                        pGeoFLayer.Renderer = pUSVR
                    End If

                    pMap.AddLayer(pFLayer)
                    pContentsTOC.AddToSelectedItems(pFLayer)

                    ' The initial layer is removed only once its filtered layer has been added.
                    If Filter <> enumFilterType.BuildTrack AndAlso Not pReg Is Nothing AndAlso pReg.GetValue("RemoveLayers", False) Then
                        pMap.DeleteLayer(CType(v, IFeatureLayer))
                    End If
                End If
            End If
            v = pSet.Next
        End While
        If Not pReg Is Nothing Then pReg.Close()

        ' A single refresh after all layers are processed redraws every added or removed layer at
        ' once.
        pMxDoc.ActiveView.Refresh()
        If Filter = enumFilterType.ReCalculate Then
            If DoneSmth Then
                MsgBox("Selected data is recalculated successfully", MsgBoxStyle.Information, "ARGOS-Tools")
            End If
        End If


    End Sub

    ''' <summary>
    ''' Reports whether at least one selected table of contents item is a valid ARGOS point layer.
    ''' It returns on the first match, using the same fallback to the document's selected layer as
    ''' the other routines.
    ''' </summary>
    Public Function SelectedItemsValid(ByVal pDoc As IMxDocument) As Boolean
        Dim pContentsTOC As IContentsView
        Dim v As Object
        Dim pSet As ISet
        Dim pFeatureLayer As IFeatureLayer
        pContentsTOC = pDoc.CurrentContentsView
        Try
            pSet = pContentsTOC.SelectedItem
        Catch
            pSet = New ESRI.ArcGIS.esriSystem.Set
            If Not pDoc.SelectedLayer Is Nothing Then
                pSet.Add(pDoc.SelectedLayer)
            Else
                ' With no set and no selected layer there is nothing to check.
                Return False
            End If
        End Try
        ' With nothing selected in the table of contents, SelectedItem is Nothing.
        If pSet Is Nothing Then Return False
        pSet.Reset()
        v = pSet.Next
        While (Not v Is Nothing)
            SelectedItemsValid = False
            If TypeOf v Is IFeatureLayer Then
                pFeatureLayer = CType(v, IFeatureLayer)
                If FeatureLayerValid(pFeatureLayer) Then
                    Return True
                End If
            End If
            v = pSet.Next
        End While
        Return (SelectedItemsValid)
    End Function

    ''' <summary>
    ''' Accepts a layer only if its data source is valid, it holds point geometry and it has a PTT
    ''' field. All three routines above use this check to decide which layers to process.
    ''' </summary>
    Private Function FeatureLayerValid(ByVal pFeatureLayer As IFeatureLayer) As Boolean

        If pFeatureLayer.Valid Then
            If pFeatureLayer.FeatureClass.ShapeType = esriGeometryType.esriGeometryPoint Then
                If pFeatureLayer.FeatureClass.FindField("PTT") <> -1 Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function



End Module
