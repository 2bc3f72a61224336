' Builds one M-aware polyline track from the point features of a feature class and stores it in a
' new feature class named after the source plus "_track", in the same workspace. Points are read
' in the order given by ArgosFeatureClass.GetSortFieldName, and each vertex's M is the running
' total of the "Distance" field. With fewer than two features or no "Distance" field, nothing is
' created and the function returns Nothing.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports System.Data.OleDb
Imports System.Data
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CartoUI
Imports ESRI.ArcGIS.DataSourcesGDB


Public Class Track
    Public Shared Function BuildTrack(ByVal pFeatureClass As IFeatureClass) As IFeatureClass
        ' Or evaluates both sides, so FeatureCount always runs even when the field is missing; on
        ' failure the function falls through and returns Nothing.
        If Not (pFeatureClass.FeatureCount(Nothing) < 2 Or pFeatureClass.FindField("Distance") = -1) Then

            ' The source's spatial reference is reused so the track lines up with its points.
            Dim pSpatialReference As ISpatialReference = pFeatureClass.Fields.Field(pFeatureClass.FindField(pFeatureClass.ShapeFieldName)).GeometryDef.SpatialReference

            Dim pNewFields As IFields
            pNewFields = New Fields
            Dim pNewFieldsEdit As IFieldsEdit
            pNewFieldsEdit = pNewFields
            ' FieldCount must be set before Field(0) and Field(1) can be assigned.
            pNewFieldsEdit.FieldCount = 2

            Dim pNewField As IField
            Dim pNewFieldEdit As IFieldEdit
            pNewField = New Field
            pNewFieldEdit = pNewField
            With pNewFieldEdit
                .Name = "OBJECTID"
                .AliasName = "FID"
                .Type = esriFieldType.esriFieldTypeOID
            End With
            pNewFieldsEdit.Field(0) = pNewField

            pNewField = New Field
            pNewFieldEdit = pNewField
            With pNewFieldEdit
                .Name = "Shape"
                .Type = esriFieldType.esriFieldTypeGeometry
                Dim pGeoDef As IGeometryDef = New GeometryDef
                Dim pGeoDefEdit As IGeometryDefEdit = pGeoDef
                pGeoDefEdit.GeometryType = esriGeometryType.esriGeometryPolyline
                pGeoDefEdit.SpatialReference = pSpatialReference
                ' HasM must be True or the M values given to each vertex would not be stored.
                pGeoDefEdit.HasM = True
                .GeometryDef = pGeoDef
            End With
            pNewFieldsEdit.Field(1) = pNewField

            Dim pPLColl As IPolyline = New Polyline
            Dim pPColl As IPointCollection = pPLColl
            Dim pTabSort As ITableSort = New TableSort
            With pTabSort
                .Table = pFeatureClass
                .Fields = ArgosFeatureClass.GetSortFieldName(pFeatureClass)
                ' The sort decides vertex order, and so which distances add up into each M value.
                .Sort(Nothing)
            End With
            Dim pCursor As ICursor
            pCursor = pTabSort.Rows

            Dim pRow As IRow
            pRow = pCursor.NextRow
            Dim dTotalDistance As Double = 0
            Dim pFeature As IFeature
            Dim pPoint As IPoint
            While Not pRow Is Nothing
                pFeature = pRow
                ' ShapeCopy is used so setting M changes a copy, not the source feature's
                ' geometry.
                pPoint = pFeature.ShapeCopy
                ' M takes the distance before this point's own Distance is added. For example,
                ' distances 5, 3, 2 give M values 0, 5, 8, so the last point's Distance, Null in a
                ' personal geodatabase, is never used.
                pPoint.M = dTotalDistance
                Dim vDistance As Object = pFeature.Value(pFeature.Fields.FindField("Distance"))
                ' A Null Distance adds nothing, so the next point keeps the same M.
                If Not IsDBNull(vDistance) Then dTotalDistance = dTotalDistance + vDistance
                pPColl.AddPoint(pPoint)
                pRow = pCursor.NextRow
            End While

            Dim pMAware As IMAware = pPColl
            pMAware.MAware = True

            Dim pDS As IDataset
            pDS = pFeatureClass
            Dim pWorkspaceEdit As IWorkspaceEdit = pDS.Workspace
            Dim pWS As IFeatureWorkspace
            pWS = pDS.Workspace
            Dim sTrackName As String = pDS.Name & "_track"
            ' This runs before CreateFeatureClass, which takes sTrackName as given.
            ArgosFeatureClass.RenameIfExist(sTrackName, pDS.Workspace)
            Dim pNewFC As IFeatureClass
            pNewFC = pWS.CreateFeatureClass(sTrackName, pNewFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
            ' The single track feature is written inside one edit operation and saved when editing
            ' stops.
            pWorkspaceEdit.StartEditing(True)
            pWorkspaceEdit.StartEditOperation()
            Dim pNewFeature As IFeature
            pNewFeature = pNewFC.CreateFeature()
            pNewFeature.Shape = pPColl
            pNewFeature.Store()
            pWorkspaceEdit.StopEditOperation()
            pWorkspaceEdit.StopEditing(True)
            Return pNewFC
        End If

    End Function
End Class
