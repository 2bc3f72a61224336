' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): feature classes and tables kept in memory, their
' rows, cursors, selection sets, where clauses, sorting and statistics.
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>
    ''' A feature class or table: rows by OID, each a list of stored values, one per field. Null is
    ''' stored as Nothing and read as the workspace reads it.
    ''' </summary>
    Public Class Table
        Implements IFeatureClass, ITable, IDataset

        Private ReadOnly m_ws As Workspace
        Private m_name As String
        Private m_nextOID As Integer = 1
        Friend ReadOnly FieldList As Fields
        Friend ReadOnly Rows As New SortedDictionary(Of Integer, List(Of Object))

        Friend Sub New(ByVal ws As Workspace, ByVal name As String, ByVal fields As Fields)
            m_ws = ws
            m_name = name
            FieldList = fields
        End Sub

        Friend ReadOnly Property DatasetName() As String
            Get
                Return m_name
            End Get
        End Property

        Friend Function Insert(ByVal values As List(Of Object)) As Integer
            Rows.Add(m_nextOID, CopyValues(values))
            m_nextOID += 1
            Return m_nextOID - 1
        End Function

        Friend Shared Function CopyValues(ByVal values As List(Of Object)) As List(Of Object)
            Return values.ConvertAll(Function(v) If(TypeOf v Is Geometry.Geometry, CType(v, Geometry.Geometry).Copy(), v))
        End Function

        Friend Function ReadValue(ByVal index As Integer, ByVal stored As Object) As Object
            If stored IsNot Nothing OrElse m_ws.HoldsNulls Then Return If(stored, DBNull.Value)
            Select Case FieldList.Field(index).Type
                Case esriFieldType.esriFieldTypeSmallInteger : Return 0S
                Case esriFieldType.esriFieldTypeInteger : Return 0
                Case esriFieldType.esriFieldTypeDouble : Return 0.0
                Case esriFieldType.esriFieldTypeString : Return ""
                Case esriFieldType.esriFieldTypeGeometry : Return Nothing
                Case Else : Return DBNull.Value
            End Select
        End Function

        ''' <summary>Converts as CInt, CShort, CDbl, CStr and CDate do; DBNull or Nothing stores null.</summary>
        Friend Function ToStored(ByVal index As Integer, ByVal value As Object) As Object
            If value Is Nothing OrElse IsDBNull(value) Then Return Nothing
            Select Case FieldList.Field(index).Type
                Case esriFieldType.esriFieldTypeSmallInteger : Return CShort(value)
                Case esriFieldType.esriFieldTypeInteger : Return CInt(value)
                Case esriFieldType.esriFieldTypeDouble : Return CDbl(value)
                Case esriFieldType.esriFieldTypeString : Return CStr(value)
                Case esriFieldType.esriFieldTypeDate : Return CDate(value)
                Case esriFieldType.esriFieldTypeOID : Throw New InvalidOperationException("The OID field is not editable")
                Case Else : Return value
            End Select
        End Function

        Friend Function GetRow(ByVal oid As Integer) As Row
            Return New Row(Me, oid, CopyValues(Rows(oid)))
        End Function

        Friend Function AllOIDs() As List(Of Integer)
            Return Rows.Keys.ToList()
        End Function

        Friend Function Matching(ByVal filter As IQueryFilter) As List(Of Integer)
            Dim test = QueryFilter.Compile(filter, Me)
            Return Rows.Keys.Where(Function(oid) test(oid)).ToList()
        End Function

        Public ReadOnly Property Fields() As IFields Implements IFeatureClass.Fields, ITable.Fields
            Get
                Return FieldList
            End Get
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements IFeatureClass.FindField
            Return FieldList.FindField(Name)
        End Function

        ''' <summary>Rows already there read the new field as unset.</summary>
        Public Sub AddField(ByVal Field As IField) Implements IFeatureClass.AddField
            FieldList.AddField(Field)
            For Each values In Rows.Values
                values.Add(Nothing)
            Next
        End Sub

        Public Sub DeleteField(ByVal Field As IField) Implements IFeatureClass.DeleteField
            Dim i As Integer = FieldList.List.IndexOf(Field)
            FieldList.List.RemoveAt(i)
            For Each values In Rows.Values
                values.RemoveAt(i)
            Next
        End Sub

        Public Function FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return Matching(QueryFilter).Count
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Return GetRow(Insert(Enumerable.Repeat(Of Object)(Nothing, FieldList.FieldCount).ToList()))
        End Function

        Public Function CreateRow() As IRow Implements ITable.CreateRow
            Return CreateFeature()
        End Function

        ''' <summary>
        ''' Recycling is ignored, so every row this cursor returns is a fresh copy; in ArcObjects a
        ''' recycling cursor hands back the same row object each time, its values overwritten by the
        ''' next fetch.
        ''' </summary>
        Public Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New Cursor(Me, AllOIDs(), QueryFilter.Compile(filter, Me))
        End Function

        ''' <summary>
        ''' The selection type and selection container are ignored; every selection is held as an
        ''' in-memory set of OIDs, whatever storage is asked for.
        ''' </summary>
        Public Function [Select](ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet Implements IFeatureClass.Select
            Dim selection As New SelectionSet(Me)
            If selOption <> esriSelectionOption.esriSelectionOptionEmpty Then
                Matching(QueryFilter).ForEach(AddressOf selection.Add)
            End If
            Return selection
        End Function

        ''' <summary>The geometry field, Nothing in a table.</summary>
        Friend ReadOnly Property ShapeField() As IField
            Get
                Return FieldList.List.Find(Function(f) f.Type = esriFieldType.esriFieldTypeGeometry)
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName() As String Implements IFeatureClass.ShapeFieldName
            Get
                Return If(ShapeField Is Nothing, "", ShapeField.Name)
            End Get
        End Property

        Public ReadOnly Property ShapeType() As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return If(ShapeField Is Nothing, esriGeometryType.esriGeometryNull, ShapeField.GeometryDef.GeometryType)
            End Get
        End Property

        Public ReadOnly Property AliasName() As String Implements IFeatureClass.AliasName
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Name() As String Implements IDataset.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property Workspace() As IWorkspace Implements IDataset.Workspace
            Get
                Return m_ws
            End Get
        End Property

        Public ReadOnly Property FullName() As IName Implements IDataset.FullName
            Get
                Return New FeatureClassName With {.Name = m_name, .WorkspaceName = CType(CType(m_ws, IDataset).FullName, IWorkspaceName)}
            End Get
        End Property

        Public Sub Rename(ByVal Name As String) Implements IDataset.Rename
            Dim other As Table = m_ws.Find(Name)
            If other IsNot Nothing AndAlso other IsNot Me Then Throw New ArgumentException("The name " & Name & " is taken")
            m_name = Name
        End Sub

        ''' <summary>Removes the class from its workspace; its Name stays readable.</summary>
        Public Sub Delete() Implements IDataset.Delete
            m_ws.Classes.Remove(Me)
        End Sub
    End Class

    ''' <summary>A copy of a stored row: its values change the class only when Store writes them back.</summary>
    Public Class Row
        Implements IFeature, IFeatureEdit

        Private ReadOnly m_table As Table
        Private ReadOnly m_oid As Integer
        Friend ReadOnly Values As List(Of Object)

        Friend Sub New(ByVal table As Table, ByVal oid As Integer, ByVal values As List(Of Object))
            m_table = table
            m_oid = oid
            Me.Values = values
        End Sub

        Public ReadOnly Property OID() As Integer Implements IRow.OID
            Get
                Return m_oid
            End Get
        End Property

        Public ReadOnly Property Fields() As IFields Implements IRow.Fields
            Get
                Return m_table.FieldList
            End Get
        End Property

        Public Property Value(ByVal Index As Integer) As Object Implements IRow.Value
            Get
                If m_table.FieldList.Field(Index).Type = esriFieldType.esriFieldTypeOID Then Return m_oid
                Return m_table.ReadValue(Index, Values(Index))
            End Get
            Set(ByVal value As Object)
                Values(Index) = m_table.ToStored(Index, value)
            End Set
        End Property

        Private ReadOnly Property ShapeIndex() As Integer
            Get
                Return m_table.FieldList.List.IndexOf(m_table.ShapeField)
            End Get
        End Property

        Public Property Shape() As IGeometry Implements IFeature.Shape
            Get
                Return Values(ShapeIndex)
            End Get
            Set(ByVal value As IGeometry)
                Values(ShapeIndex) = value
            End Set
        End Property

        Public ReadOnly Property ShapeCopy() As IGeometry Implements IFeature.ShapeCopy
            Get
                Dim g As Geometry.Geometry = Values(ShapeIndex)
                Return If(g Is Nothing, Nothing, g.Copy())
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            If Not m_table.Rows.ContainsKey(m_oid) Then Throw New InvalidOperationException("Row " & m_oid & " was deleted")
            m_table.Rows(m_oid) = Table.CopyValues(Values)
        End Sub

        ''' <summary>Deletes every feature of the set.</summary>
        Public Sub DeleteSet(ByVal Features As ISet) Implements IFeatureEdit.DeleteSet
            Features.Reset()
            Dim f As IRow = Features.Next
            While f IsNot Nothing
                m_table.Rows.Remove(f.OID)
                f = Features.Next
            End While
        End Sub
    End Class

    ''' <summary>Walks a list of OIDs, skipping rows deleted or not matching when they are reached.</summary>
    Public Class Cursor
        Implements ICursor, IFeatureCursor

        Private ReadOnly m_table As Table
        Private ReadOnly m_oids As List(Of Integer)
        Private ReadOnly m_test As Func(Of Integer, Boolean)
        Private m_pos As Integer

        Friend Sub New(ByVal table As Table, ByVal oids As List(Of Integer), ByVal test As Func(Of Integer, Boolean))
            m_table = table
            m_oids = oids
            m_test = test
        End Sub

        Public Function NextRow() As IRow Implements ICursor.NextRow
            While m_pos < m_oids.Count
                Dim oid As Integer = m_oids(m_pos)
                m_pos += 1
                If m_table.Rows.ContainsKey(oid) AndAlso m_test(oid) Then Return m_table.GetRow(oid)
            End While
            Return Nothing
        End Function

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Return NextRow()
        End Function
    End Class

    Public Class SelectionSet
        Implements ISelectionSet

        Friend ReadOnly Table As Table
        Friend ReadOnly IDs As New SortedSet(Of Integer)

        Friend Sub New(ByVal table As Table)
            Me.Table = table
        End Sub

        Public ReadOnly Property Count() As Integer Implements ISelectionSet.Count
            Get
                Return IDs.Where(AddressOf Table.Rows.ContainsKey).Count()
            End Get
        End Property

        Public Sub Add(ByVal OID As Integer) Implements ISelectionSet.Add
            IDs.Add(OID)
        End Sub

        ''' <summary>The selected rows in OID order.</summary>
        Public Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor) Implements ISelectionSet.Search
            ' Recycling is ignored here too, so each row comes back as its own copy rather than
            ' one reused row object.
            Cursor = New Cursor(Table, IDs.ToList(), Geodatabase.QueryFilter.Compile(QueryFilter, Table))
        End Sub
    End Class

    ''' <summary>
    ''' Where clauses of the forms "field op literal" (op = &lt;&gt; &lt; &lt;= &gt; &gt;=) and
    ''' "field IN (literal, ...)"; a literal is a number, 'text', date 'yyyy-MM-dd' or
    ''' #MM-dd-yyyy HH:mm:ss#. A null never matches; any other clause fails.
    ''' </summary>
    Public Class QueryFilter
        Implements IQueryFilter

        Public Property WhereClause As String Implements IQueryFilter.WhereClause

        Private Const Literal As String = "('[^']*'|date\s*'[^']*'|#[^#]*#|[-+]?\d+(?:\.\d+)?)"
        Private Shared ReadOnly s_compare As New Regex("^\s*(\w+)\s*(<>|<=|>=|=|<|>)\s*" & Literal & "\s*$", RegexOptions.IgnoreCase)
        Private Shared ReadOnly s_in As New Regex("^\s*(\w+)\s+IN\s*\(\s*" & Literal & "(?:\s*,\s*" & Literal & ")*\s*\)\s*$", RegexOptions.IgnoreCase)

        Friend Shared Function Compile(ByVal filter As IQueryFilter, ByVal table As Table) As Func(Of Integer, Boolean)
            Dim clause As String = If(filter Is Nothing, Nothing, filter.WhereClause)
            If String.IsNullOrWhiteSpace(clause) Then Return Function(oid) True
            Dim fieldName As String, op As String
            Dim literals As New List(Of Object)
            Dim m As Match = s_compare.Match(clause)
            If m.Success Then
                fieldName = m.Groups(1).Value
                op = m.Groups(2).Value
                literals.Add(ParseLiteral(m.Groups(3).Value))
            Else
                m = s_in.Match(clause)
                If Not m.Success Then Throw New ArgumentException("Invalid SQL statement: " & clause)
                fieldName = m.Groups(1).Value
                op = "IN"
                literals.Add(ParseLiteral(m.Groups(2).Value))
                For Each c As Capture In m.Groups(3).Captures
                    literals.Add(ParseLiteral(c.Value))
                Next
            End If
            Dim index As Integer = table.FindField(fieldName)
            If index = -1 Then Throw New ArgumentException("Invalid SQL statement: no field " & fieldName)
            Return Function(oid)
                       Dim value As Object = table.ReadValue(index, table.Rows(oid)(index))
                       If IsDBNull(value) OrElse value Is Nothing Then Return False
                       Dim order As Integer = CompareTo(value, literals(0))
                       Select Case op
                           Case "=" : Return order = 0
                           Case "<>" : Return order <> 0
                           Case "<" : Return order < 0
                           Case "<=" : Return order <= 0
                           Case ">" : Return order > 0
                           Case ">=" : Return order >= 0
                           Case Else : Return literals.Any(Function(l) CompareTo(value, l) = 0)
                       End Select
                   End Function
        End Function

        Private Shared Function ParseLiteral(ByVal text As String) As Object
            If text.StartsWith("#") Then Return DateTime.ParseExact(text.Trim("#"c), "MM-dd-yyyy HH:mm:ss", CultureInfo.InvariantCulture)
            If text.StartsWith("'") Then Return text.Substring(1, text.Length - 2)
            If text.ToLowerInvariant().StartsWith("date") Then Return DateTime.ParseExact(text.Substring(text.IndexOf("'"c)).Trim("'"c), "yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return Double.Parse(text, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function CompareTo(ByVal value As Object, ByVal literal As Object) As Integer
            If TypeOf literal Is Double Then Return CDbl(value).CompareTo(literal)
            If TypeOf literal Is Date Then Return CDate(value).CompareTo(literal)
            Return String.CompareOrdinal(CStr(value), CStr(literal))
        End Function
    End Class

    ''' <summary>Orders the rows ascending on the listed fields, null first and ties by OID.</summary>
    Public Class TableSort
        Implements ITableSort

        Private m_order As List(Of Integer)

        Public Property Table As ITable Implements ITableSort.Table
        Public Property Fields As String Implements ITableSort.Fields

        ''' <summary>
        ''' TrackCancel is ignored, so the sort always runs to the end; in ArcObjects a supplied
        ''' cancel tracker can stop it part way.
        ''' </summary>
        Public Sub Sort(ByVal TrackCancel As ITrackCancel) Implements ITableSort.Sort
            Dim t As Table = Table
            Dim indexes = Fields.Split(","c).Select(Function(f) t.FindField(f.Trim())).ToList()
            m_order = t.AllOIDs()
            m_order.Sort(Function(a, b)
                             For Each i In indexes
                                 Dim order As Integer = CompareValues(t.ReadValue(i, t.Rows(a)(i)), t.ReadValue(i, t.Rows(b)(i)))
                                 If order <> 0 Then Return order
                             Next
                             Return a.CompareTo(b)
                         End Function)
        End Sub

        Private Shared Function CompareValues(ByVal a As Object, ByVal b As Object) As Integer
            Dim aNull As Boolean = a Is Nothing OrElse IsDBNull(a)
            Dim bNull As Boolean = b Is Nothing OrElse IsDBNull(b)
            If aNull OrElse bNull Then Return If(aNull, 0, 1) - If(bNull, 0, 1)
            If TypeOf a Is String Then Return String.CompareOrdinal(CStr(a), CStr(b))
            Return Comparer.Default.Compare(a, b)
        End Function

        ''' <summary>A new cursor over the sorted order with the rows' current values.</summary>
        Public ReadOnly Property Rows() As ICursor Implements ITableSort.Rows
            Get
                Return New Cursor(Table, m_order, Function(oid) True)
            End Get
        End Property
    End Class

    Public Class DataStatistics
        Implements IDataStatistics, IStatisticsResults

        Private m_values As List(Of Object)

        Public Property Field As String Implements IDataStatistics.Field
        Public Property Cursor As ICursor Implements IDataStatistics.Cursor

        ''' <summary>The non-null values of Field in the rows the cursor still holds.</summary>
        Private Function Values() As List(Of Object)
            If m_values Is Nothing Then
                m_values = New List(Of Object)
                Dim row As IRow = Cursor.NextRow
                While row IsNot Nothing
                    Dim v As Object = row.Value(row.Fields.FindField(Field))
                    If v IsNot Nothing AndAlso Not IsDBNull(v) Then m_values.Add(v)
                    row = Cursor.NextRow
                End While
            End If
            Return m_values
        End Function

        ''' <summary>The distinct values ascending; Current is Nothing past the end.</summary>
        Public ReadOnly Property UniqueValues() As IEnumerator Implements IDataStatistics.UniqueValues
            Get
                Dim distinct = Values().Distinct().ToList()
                distinct.Sort(AddressOf Comparer.Default.Compare)
                Return New ValueEnumerator(distinct)
            End Get
        End Property

        Public ReadOnly Property Statistics() As IStatisticsResults Implements IDataStatistics.Statistics
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Sum() As Double Implements IStatisticsResults.Sum
            Get
                Return Values().Sum(Function(v) CDbl(v))
            End Get
        End Property

        Private Class ValueEnumerator
            Implements IEnumerator
            Private ReadOnly m_list As List(Of Object)
            Private m_pos As Integer = -1

            Public Sub New(ByVal list As List(Of Object))
                m_list = list
            End Sub

            Public ReadOnly Property Current() As Object Implements IEnumerator.Current
                Get
                    Return If(m_pos >= 0 AndAlso m_pos < m_list.Count, m_list(m_pos), Nothing)
                End Get
            End Property

            Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
                If m_pos < m_list.Count Then m_pos += 1
                Return m_pos < m_list.Count
            End Function

            Public Sub Reset() Implements IEnumerator.Reset
                m_pos = -1
            End Sub
        End Class
    End Class

End Namespace
