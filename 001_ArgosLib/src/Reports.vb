' Builds summary tables in the same workspace as a tracking point layer. LCReport counts features
' per LC class and gives each class's share of the total. DayDistanceReport sums the Distance
' field for each distinct GMTDate. Each report takes the layer name, cleans it with
' ArgosFeatureClass.CheckFCName, and adds a suffix to name its table. If creating the table
' throws, an existing table of that name is deleted and the table is created again. Rows are
' written inside an edit session on the layer's workspace, and the table is returned. Both reports
' show a message box and return Nothing if the layer is empty or lacks the field they need.
Imports System
Imports System.Data

Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Public Class Reports
    Shared Function LCReport(ByVal pFeatureClass As IFeatureClass) As ITable
        Dim pDS As IDataset = pFeatureClass
        If pFeatureClass.FeatureCount(Nothing) = 0 Or pFeatureClass.FindField("LC") = -1 Then
            MsgBox("Layer " & pDS.Name & " is not valid", MsgBoxStyle.Critical, "ARGOS-Tools")
            Return Nothing
        End If

        Dim pCount As Integer = pFeatureClass.FeatureCount(Nothing)
        If pCount = 0 Then Return Nothing

        Dim pQueryFilter As IQueryFilter = New QueryFilter
        Dim pClsid As UID = New UID
        pClsid.Value = "esriGeoDatabase.Object"

        Dim pFields As IFields
        Dim pField As IField
        Dim pFldEdit As IFieldEdit
        Dim pFldsEdit As IFieldsEdit

        ' Create the field you want to add.
        pFields = New Fields
        pFldsEdit = pFields
        ' Four slots are filled by index. The row values set later use indexes 1 to 3 for LC,
        ' Frequency and Percent, with OBJECTID at 0.
        pFldsEdit.FieldCount = 4

        pField = New Field
        pFldEdit = pField
        With pFldEdit
            .Name = "OBJECTID"
            .Type = esriFieldType.esriFieldTypeOID
            .IsNullable = False

        End With
        pFldsEdit.Field(0) = pField


        pField = New Field
        pFldEdit = pField
        With pFldEdit
            .Name = "LC"
            .Type = esriFieldType.esriFieldTypeString
            .Length = 3
            .IsNullable = False

        End With
        pFldsEdit.Field(1) = pField

        pField = New Field
        pFldEdit = pField
        With pFldEdit
            .Name = "Frequency"
            .Type = esriFieldType.esriFieldTypeInteger
            .IsNullable = False
        End With
        pFldsEdit.Field(2) = pField

        pField = New Field
        pFldEdit = pField
        With pFldEdit
            .Name = "Percent"
            .Type = esriFieldType.esriFieldTypeDouble
            .IsNullable = False
            .Precision = 5
            .Scale = 2
        End With
        pFldsEdit.Field(3) = pField

        Dim pFeatureWorkspace As IFeatureWorkspace = pDS.Workspace
        Dim FileName As String = pDS.Name
        ArgosFeatureClass.CheckFCName(FileName)

        Dim outTable As ITable

        Dim outRow As IRow
        ' If the create call throws, for example because the table already exists, the old table
        ' is opened, deleted and created again.
        Try
            outTable = pFeatureWorkspace.CreateTable(FileName & "_LC_STATS", pFields, pClsid, Nothing, "")
        Catch
            Dim mDS As IDataset = pFeatureWorkspace.OpenTable(FileName & "_LC_STATS")
            mDS.Delete()
            outTable = pFeatureWorkspace.CreateTable(FileName & "_LC_STATS", pFields, pClsid, Nothing, "")

        End Try

        ' (Start an edit session and edit operation.)
        Dim pWkspcEd As IWorkspaceEdit
        pWkspcEd = pDS.Workspace
        pWkspcEd.StartEditing(True)
        pWkspcEd.StartEditOperation()

        Dim LC(), LCSort As String
        Dim LCCount As Byte
        ' Classes are reported in this fixed order. A class with no features gets no row. Features
        ' whose LC is not in this list get no row of their own, but they still count in the SUM
        ' row.
        LC = {"3", "2", "1", "0", "A", "B", "Z"}
        For LCCount = 0 To LC.Length - 1
            LCSort = LC(LCCount)
            pQueryFilter.WhereClause = "LC='" & LCSort & "'"
            If pFeatureClass.FeatureCount(pQueryFilter) > 0 Then
                outRow = outTable.CreateRow
                outRow.Value(1) = LCSort
                outRow.Value(2) = pFeatureClass.FeatureCount(pQueryFilter)
                ' Percent is the class count over the total, rounded to two decimals by
                ' FormatNumber. Example: 50 of 200 features with LC '3' gives 25.00.
                outRow.Value(3) = FormatNumber(100 * pFeatureClass.FeatureCount(pQueryFilter) / pCount, 2, TriState.UseDefault, TriState.UseDefault, TriState.UseDefault)
                outRow.Store()
            End If
        Next
        ' Adds a closing SUM row with the total feature count and 100 percent.
        outRow = outTable.CreateRow
        outRow.Value(1) = "SUM"
        outRow.Value(2) = pCount
        outRow.Value(3) = 100.0

        outRow.Store()

        ' (Commit the edits.)
        pWkspcEd.StopEditOperation()
        pWkspcEd.StopEditing(True)
        Return outTable
    End Function
    ''' <summary>
    ''' Creates one row per distinct GMTDate value, holding the sum of Distance over the features
    ''' with that date.
    ''' </summary>
    Shared Function DayDistanceReport(ByVal pFeatureClass As IFeatureClass) As ITable
        Dim pDS As IDataset = pFeatureClass
        If pFeatureClass.FeatureCount(Nothing) = 0 Or pFeatureClass.FindField("Distance") = -1 Then
            MsgBox("Layer " & pDS.Name & " is not valid", MsgBoxStyle.Critical, "ARGOS-Tools")
            Return Nothing
        End If
        Dim pClsid As UID = New UID
        pClsid.Value = "esriGeoDatabase.Object"

        Dim pFields As IFields
        Dim pField As IField
        Dim pFldEdit As IFieldEdit
        Dim pFldsEdit As IFieldsEdit

        ' Create the field you want to add.
        pFields = New Fields
        pFldsEdit = pFields
        pFldsEdit.FieldCount = 3

        pField = New Field
        pFldEdit = pField
        With pFldEdit
            .Name = "OBJECTID"
            .Type = esriFieldType.esriFieldTypeOID
            .IsNullable = False

        End With
        pFldsEdit.Field(0) = pField


        pField = New Field
        pFldEdit = pField
        With pFldEdit
            .Name = "Day"
            .Type = esriFieldType.esriFieldTypeDate
            .IsNullable = False

        End With
        pFldsEdit.Field(1) = pField

        pField = New Field
        pFldEdit = pField
        With pFldEdit
            .Name = "Distance"
            .Type = esriFieldType.esriFieldTypeDouble
            .IsNullable = False
        End With
        pFldsEdit.Field(2) = pField


        Dim pFeatureWorkspace As IFeatureWorkspace = pDS.Workspace
        Dim FileName As String = pDS.Name
        ArgosFeatureClass.CheckFCName(FileName)

        Dim outTable As ITable
        Try
            outTable = pFeatureWorkspace.CreateTable(FileName & "_DAYDIST_STATS", pFields, pClsid, Nothing, "")
        Catch
            Dim mDS As IDataset = pFeatureWorkspace.OpenTable(FileName & "_DAYDIST_STATS")
            mDS.Delete()
            outTable = pFeatureWorkspace.CreateTable(FileName & "_DAYDIST_STATS", pFields, pClsid, Nothing, "")

        End Try

        Dim dblSum As Double

        Dim pCursor As ICursor
        pCursor = pFeatureClass.Search(Nothing, False)


        ' UniqueValues goes through the distinct GMTDate values from a cursor over all features.
        Dim pStatistics As IDataStatistics = New DataStatistics
        pStatistics.Field = "GMTDate"
        pStatistics.Cursor = pCursor
        Dim enumStats As IEnumerator
        enumStats = pStatistics.UniqueValues


        Dim day As Date
        Dim pQueryFilter As New QueryFilter
        Dim outRow As IRow

        ' (Start an edit session and edit operation.)
        Dim pWkspcEd As IWorkspaceEdit
        pWkspcEd = pDS.Workspace
        pWkspcEd.StartEditing(True)
        pWkspcEd.StartEditOperation()

        enumStats.Reset()
        enumStats.MoveNext()
        ' The loop ends when the enumerator's Current is Nothing after MoveNext.
        While Not enumStats.Current Is Nothing
            outRow = outTable.CreateRow
            day = CDate(enumStats.Current)

            ' Date literal syntax depends on the workspace. A personal geodatabase (.mdb) uses
            ' #MM-dd-yyyy HH:mm:ss#. Shapefiles and file and remote geodatabases use date 'yyyy-MM-dd'.
            If pDS.Workspace.WorkspaceFactory.WorkspaceType = esriWorkspaceType.esriLocalDatabaseWorkspace And pDS.Workspace.PathName.IndexOf(".mdb") > 0 Then
                ' The .mdb form matches the full stored value, time of day included. The other
                ' form compares the date only.
                pQueryFilter.WhereClause = "GMTDate=#" & Format(day, "MM-dd-yyyy HH:mm:ss") & "#"
            Else
                pQueryFilter.WhereClause = "GMTDate=date '" & Format(day, "yyyy-MM-dd") & "'"
            End If
            ' Each date gets a new filtered cursor and a new DataStatistics. The Sum covers only
            ' that day's features. Example: distances 12.5 and 7.5 on one date give a row with 20.
            pCursor = pFeatureClass.Search(pQueryFilter, False)
            pStatistics = New DataStatistics
            pStatistics.Field = "Distance"
            pStatistics.Cursor = pCursor
            dblSum = pStatistics.Statistics.Sum

            outRow.Value(1) = day
            outRow.Value(2) = dblSum
            outRow.Store()
            enumStats.MoveNext()
        End While

        ' (Commit the edits.)
        pWkspcEd.StopEditOperation()
        pWkspcEd.StopEditing(True)
        Return outTable
    End Function
End Class
