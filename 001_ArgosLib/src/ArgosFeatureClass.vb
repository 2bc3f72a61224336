' Builds and copies point feature classes for tracking data. It can replace a layer under a
' cleaned-up name, create a WGS84 point class with a fixed set of tracking fields, export a
' selection into the same workspace under a free name, and choose sort fields based on which date
' field a layer has. CreateFeatureClass calls CheckFCName first, then CreateBasicFields for the
' OBJECTID and geometry fields, then AddField once per extra column. ExportFeatureClass calls
' RenameIfExist first, so the output never overwrites an existing class.
Imports System
Imports System.Data

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.esriSystem
Public Class ArgosFeatureClass

    ''' <summary>
    ''' Replaces any layer already named fcName and returns a new WGS84 point layer with the
    ''' tracking fields. CSVFields = True leaves out the LQ, Nbmes to Altitude and S1 to S4 fields.
    ''' </summary>
    Public Shared Function CreateFeatureClass(ByVal pWorkspace As IFeatureWorkspace, ByVal fcName As String, Optional ByVal CSVFields As Boolean = False) As IFeatureClass
        ' CheckFCName works ByRef, so the layer is replaced and created under the cleaned name.
        CheckFCName(fcName)
        ' If no layer by that name exists, OpenFeatureClass throws and the empty Catch skips the
        ' removal. Any failure during the rename or delete is also swallowed at this point.
        Try
            Dim tFC As IFeatureClass = pWorkspace.OpenFeatureClass(fcName)
            Dim pDS As IDataset = tFC
            pDS.Rename("_tmp")
            pDS.Delete()
        Catch ex As Exception

        End Try

        ' If the WGS84 system cannot be built, the layer still gets created, with an
        ' UnknownCoordinateSystem instead.
        Dim aSpatRef As ISpatialReference
        Try
            Dim pSR As ISpatialReferenceFactory = New SpatialReferenceEnvironment
            aSpatRef = pSR.CreateGeographicCoordinateSystem(esriSRGeoCSType.esriSRGeoCS_WGS1984)
            aSpatRef.SetDomain(-360, 360, -360, 360)
        Catch ex As Exception
            aSpatRef = New UnknownCoordinateSystem()
        End Try
        Dim pFields As IFields

        ' Produces a point geometry with no M or Z values. The grid size is left at 0, so
        ' CreateBasicFields works it out from the spatial reference domain.
        pFields = CreateBasicFields(esriGeometryType.esriGeometryPoint, False, False, aSpatRef)

        CreateFeatureClass = pWorkspace.CreateFeatureClass(fcName, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "Shape", "")
        ' The columns appear in the table in the same order as these calls. AddField skips any
        ' name that already exists, so nothing is added twice.
        AddField(CreateFeatureClass, "PTT", "PTT", True, esriFieldType.esriFieldTypeInteger, 6, 0, 0)
        AddField(CreateFeatureClass, "ArgosDate", "Date", True, esriFieldType.esriFieldTypeDate, 10)
        AddField(CreateFeatureClass, "ArgosTime", "Time", True, esriFieldType.esriFieldTypeString, 9)
        AddField(CreateFeatureClass, "LC", "LC", True, esriFieldType.esriFieldTypeString, 2)
        ' The LQ column is left out when CSVFields is True.
        If CSVFields = False Then
            AddField(CreateFeatureClass, "LQ", "LQ", True, esriFieldType.esriFieldTypeString, 10)
        End If
        AddField(CreateFeatureClass, "Lat1", "Lat1", True, esriFieldType.esriFieldTypeDouble, 8)
        AddField(CreateFeatureClass, "Long1", "Long1", True, esriFieldType.esriFieldTypeDouble, 8)
        AddField(CreateFeatureClass, "Lat2", "Lat2", True, esriFieldType.esriFieldTypeDouble, 8)
        AddField(CreateFeatureClass, "Long2", "Long2", True, esriFieldType.esriFieldTypeDouble, 8)
        ' Nbmes through Altitude, and S1 to S4, exist only when CSVFields is False.
        If CSVFields = False Then
            AddField(CreateFeatureClass, "Nbmes", "Nbmes", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "Nbmes120", "Nbmes120", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "BestLevel", "BestLevel", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "PassDur", "PassDur", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "NOPC", "NOPC", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "Freq1", "Freq1", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "Freq2", "Freq2", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "Altitude", "Altitude", True, esriFieldType.esriFieldTypeString, 10)
            AddField(CreateFeatureClass, "S1", "S1", True, esriFieldType.esriFieldTypeSmallInteger, 5)
            AddField(CreateFeatureClass, "S2", "S2", True, esriFieldType.esriFieldTypeSmallInteger, 5)
            AddField(CreateFeatureClass, "S3", "S3", True, esriFieldType.esriFieldTypeSmallInteger, 5)
            AddField(CreateFeatureClass, "S4", "S4", True, esriFieldType.esriFieldTypeSmallInteger, 5)

        End If
        AddField(CreateFeatureClass, "GMTDate", "GMTDate", True, esriFieldType.esriFieldTypeDate, 8)
        AddField(CreateFeatureClass, "GMTTime", "GMTTime", True, esriFieldType.esriFieldTypeString, 8)
        AddField(CreateFeatureClass, "HoursDif", "HoursDif", True, esriFieldType.esriFieldTypeDouble, 8)
        AddField(CreateFeatureClass, "Distance", "Distance", True, esriFieldType.esriFieldTypeDouble, 8)
        AddField(CreateFeatureClass, "Speed", "Speed", True, esriFieldType.esriFieldTypeDouble, 8)
        AddField(CreateFeatureClass, "Azimuth", "Azimuth", True, esriFieldType.esriFieldTypeDouble, 8)
        AddField(CreateFeatureClass, "Angle", "Angle", True, esriFieldType.esriFieldTypeDouble, 8)

        ' Removes an Id column if one exists. When there is none, FindField gives -1, the lookup
        ' or delete fails, and the empty Catch ignores it.
        Try
            CreateFeatureClass.DeleteField(CreateFeatureClass.Fields.Field(CreateFeatureClass.Fields.FindField("Id")))
        Catch
        End Try

    End Function
    ''' <summary>
    ''' Cleans FCName in place. If the first character converts to an integer, "argos" is put in
    ''' front. Otherwise CInt throws and the Catch swallows it. The Finally block always runs and
    ''' turns each listed punctuation mark into an underscore. Example: "7.trk" becomes
    ''' "argos7.trk", then "argos7_trk".
    ''' </summary>
    Public Shared Sub CheckFCName(ByRef FCName As String)

        Dim tmp As Integer
        Try
            ' Only the first character is tested, so a name such as "a7" keeps its form.
            tmp = CInt(Left(FCName, 1))
            FCName = ("argos") & FCName
        Catch
        Finally
            Dim c As Char
            Dim expectedchars As String = ".,'\/?!@#$%^&*()+-=<>"
            Dim chars As Char() = expectedchars.ToCharArray

            For Each c In chars
                If FCName.IndexOf(c) <> -1 Then
                    FCName = FCName.Replace(CStr(c), "_")
                End If
            Next
        End Try
    End Sub
    ''' <summary>
    ''' Returns a field set holding OBJECTID and a required SHAPE geometry field built from the
    ''' given geometry type, M/Z flags and spatial reference. Any error jumps to EH, where the
    ''' function ends without a Return, so the caller gets Nothing.
    ''' </summary>
    Private Shared Function CreateBasicFields(ByVal shapeType As esriGeometryType, ByVal hasM As Boolean, ByVal hasZ As Boolean, ByVal pSpaRef As ISpatialReference, Optional ByVal dGridSize As Double = 0) As IFields
        On Error GoTo EH

        Dim pFields As IFields = New Fields
        Dim pFieldsEdit As IFieldsEdit = pFields

        Dim pField As IField = New Field
        Dim pFieldEdit As IFieldEdit = pField
        Dim pGeometryDef As IGeometryDefEdit = New GeometryDef
        ' A caller-supplied positive grid size is kept as given. Otherwise, if the spatial
        ' reference has XY precision, the size is the square root of one hundredth of the domain
        ' area. If not, it falls back to 1000.
        If dGridSize <= 0 Then
            If pSpaRef.HasXYPrecision Then
                Dim ymax As Double, xmax As Double, ymin As Double, xmin As Double
                ' With the -360 to 360 domain, the area is 720 * 720 = 518400 and the grid size is
                ' Sqrt(5184) = 72.
                pSpaRef.GetDomain(xmin, xmax, ymin, ymax)
                Dim area As Double = (xmax - xmin) * (ymax - ymin)
                dGridSize = Math.Sqrt(area / 100)
            Else

                dGridSize = 1000

            End If
        End If
        With pGeometryDef
            .GeometryType = shapeType
            .HasM = hasM
            .HasZ = hasZ
            .SpatialReference = pSpaRef
            .GridCount = 1
            .GridSize(0) = dGridSize
        End With
        'Create the basic fields, OBJECTID and Shape
        pField = New Field
        pFieldEdit = pField
        With pFieldEdit
            .Name = "OBJECTID"
            .AliasName = "OBJECTID"
            .Type = esriFieldType.esriFieldTypeOID
        End With
        pFieldsEdit.AddField(pField)
        pField = New Field
        pFieldEdit = pField
        With pFieldEdit
            .Name = "SHAPE"
            .IsNullable = True
            .Type = esriFieldType.esriFieldTypeGeometry
            .GeometryDef = pGeometryDef
            .Required = True
        End With

        pFieldsEdit.AddField(pField)
        ' pFieldsEdit is the same object as pFields, seen through its edit interface.
        Return pFieldsEdit
EH:

    End Function
    ''' <summary>
    ''' Adds one field to an existing class, unless a field of that name is already there, in which
    ''' case nothing happens. Precision and scale are set only when they are above zero. For
    ''' example, PTT gets precision 6 and no scale, while the Double columns get neither.
    ''' </summary>
    Public Shared Sub AddField(ByRef pFeatureCls As IFeatureClass, ByVal sFieldName As String, ByVal aAliasName As String, ByVal isN As Boolean, ByVal fieldType As esriFieldType, ByVal fieldLength As Integer, Optional ByVal fieldPrecision As Integer = 0, Optional ByVal fieldScale As Integer = 0)
        If pFeatureCls.Fields.FindField(sFieldName) <> -1 Then Exit Sub

        Dim pNewField As IField

        Dim pNewFieldEdit As IFieldEdit = New Field
        With pNewFieldEdit
            .Name = sFieldName
            .IsNullable = isN
            .Type = fieldType
            .Length = fieldLength
            .AliasName = aAliasName
            If fieldPrecision > 0 Then .Precision = fieldPrecision
            If fieldScale > 0 Then .Scale = fieldScale

        End With

        pNewField = pNewFieldEdit
        pFeatureCls.AddField(pNewField)


    End Sub
    ''' <summary>
    ''' Copies the features in pSelSet from pFeatureClass into a new class in pWorkspace and returns
    ''' the new class opened. RenameIfExist runs first and changes FCName ByRef, so the output name
    ''' set later is already free.
    ''' </summary>
    Public Shared Function ExportFeatureClass(ByVal FCName As String, ByVal pFeatureClass As IFeatureClass, ByVal pSelSet As ISelectionSet, ByVal pWorkspace As IWorkspace) As IFeatureClass
        RenameIfExist(FCName, CType(pWorkspace, IFeatureWorkspace))
        Dim sShapeFieldName As String
        Dim lFieldIndex As Integer

        Dim pFields As IFields
        Dim pField As IField
        Dim pGeometryDefi As IGeometryDef
        Dim pExportOperation As IExportOperation
        Dim pOutFeatureClassName As IFeatureClassName
        Dim pOutDatasetName As IDatasetName
        Dim pName As IName

        ' Set up output dataset name.
        Dim pDataset As IDataset
        pDataset = pFeatureClass
        Dim pInDatasetName As IDatasetName
        pInDatasetName = pDataset.FullName

        ' The output workspace name is a new WorkspaceName with the same factory ProgID and path.
        ' The export therefore writes into the workspace that was passed in.
        Dim pWorkspaceDataset As IDataset = pWorkspace
        Dim pWorkspaceName As IWorkspaceName
        pWorkspaceName = pWorkspaceDataset.FullName


        pOutFeatureClassName = New FeatureClassName
        pOutDatasetName = CType(pOutFeatureClassName, IDatasetName)
        Dim pNewWorkspaceName As IWorkspaceName
        pNewWorkspaceName = New WorkspaceName
        pNewWorkspaceName.WorkspaceFactoryProgID = pWorkspaceName.WorkspaceFactoryProgID
        pNewWorkspaceName.PathName = pWorkspace.PathName
        pOutDatasetName.Name = FCName
        pOutDatasetName.WorkspaceName = pNewWorkspaceName

        ' The export reuses the input shape field's geometry definition, so the output keeps its
        ' geometry type and spatial reference.
        sShapeFieldName = pFeatureClass.ShapeFieldName

        pFields = pFeatureClass.Fields
        lFieldIndex = pFields.FindField(sShapeFieldName)

        pField = pFields.Field(lFieldIndex)
        pGeometryDefi = pField.GeometryDef

        ' Use IExportOperation interface to export feature class.
        pExportOperation = New ExportOperation

        pExportOperation.ExportFeatureClass(pInDatasetName, Nothing, pSelSet, pGeometryDefi, pOutFeatureClassName, 0)

        ' Open exported feature class and QI to IFeatureClass.
        pName = pOutFeatureClassName
        Return pName.Open
    End Function
    ''' <summary>
    ''' Tries FCName first, then FCName_1, FCName_2 and so on. A successful open means the name is
    ''' taken. The first name whose open throws is written back to FCName. Example: if "trk" and
    ''' "trk_1" exist, FCName becomes "trk_2".
    ''' </summary>
    Public Shared Sub RenameIfExist(ByRef FCName As String, ByVal pWorkspace As IFeatureWorkspace)
        Dim i As Int16 = 1
        Dim sTmpName As String = FCName
        Do
            Try
                pWorkspace.OpenFeatureClass(sTmpName)

                sTmpName = FCName & "_" & i
                i += 1
            Catch
                FCName = sTmpName
                Exit Do
            End Try
        Loop
    End Sub

    ''' <summary>
    ''' Returns a comma-separated pair of sort fields. Layers made by CreateFeatureClass have
    ''' ArgosDate and get "ArgosDate,ArgosTime". Any other layer gets "DATE,TIME".
    ''' </summary>
    Public Shared Function GetSortFieldName(ByVal pFeatureClass As IFeatureClass) As String
        Dim field As Integer

        field = pFeatureClass.FindField("ArgosDate")
        If field = -1 Then
            Return "DATE,TIME"
        Else
            Return "ArgosDate,ArgosTime"
        End If

    End Function

End Class
