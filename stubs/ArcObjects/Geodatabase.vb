' Stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): the interfaces, enums and schema classes that
' ArgosLib uses. Storage is in memory for the life of the process (Workspace.vb, Table.vb).
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum

    Public Enum esriWorkspaceType
        esriFileSystemWorkspace = 0
        esriLocalDatabaseWorkspace = 1
        esriRemoteDatabaseWorkspace = 2
    End Enum

    Public Enum esriSelectionType
        esriSelectionTypeIDSet = 0
        esriSelectionTypeSnapshot = 1
        esriSelectionTypeHybrid = 2
    End Enum

    Public Enum esriSelectionOption
        esriSelectionOptionNormal = 1
        esriSelectionOptionEmpty = 3
    End Enum

    Public Interface IGeometryDef
        ReadOnly Property GeometryType() As esriGeometryType
        ReadOnly Property SpatialReference() As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        Property GeometryType() As esriGeometryType
        Property HasM() As Boolean
        Property HasZ() As Boolean
        Property SpatialReference() As ISpatialReference
        Property GridCount() As Integer
        Property GridSize(ByVal Index As Integer) As Double
    End Interface

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit
        Private m_grid As Double() = {}

        Public Property GeometryType As esriGeometryType Implements IGeometryDef.GeometryType, IGeometryDefEdit.GeometryType
        Public Property HasM As Boolean Implements IGeometryDefEdit.HasM
        Public Property HasZ As Boolean Implements IGeometryDefEdit.HasZ
        Public Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference, IGeometryDefEdit.SpatialReference

        Public Property GridCount() As Integer Implements IGeometryDefEdit.GridCount
            Get
                Return m_grid.Length
            End Get
            Set(ByVal value As Integer)
                ReDim Preserve m_grid(value - 1)
            End Set
        End Property

        Public Property GridSize(ByVal Index As Integer) As Double Implements IGeometryDefEdit.GridSize
            Get
                Return m_grid(Index)
            End Get
            Set(ByVal value As Double)
                m_grid(Index) = value
            End Set
        End Property
    End Class

    Public Interface IField
        ReadOnly Property Name() As String
        ReadOnly Property Type() As esriFieldType
        ReadOnly Property GeometryDef() As IGeometryDef
        ReadOnly Property Editable() As Boolean
    End Interface

    Public Interface IFieldEdit
        Property Name() As String
        Property AliasName() As String
        Property Type() As esriFieldType
        Property Length() As Integer
        Property Precision() As Integer
        Property Scale() As Integer
        Property IsNullable() As Boolean
        Property Required() As Boolean
        Property GeometryDef() As IGeometryDef
    End Interface

    Public Class Field
        Implements IField, IFieldEdit

        Public Property Name As String Implements IField.Name, IFieldEdit.Name
        Public Property AliasName As String Implements IFieldEdit.AliasName
        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type
        Public Property Length As Integer Implements IFieldEdit.Length
        Public Property Precision As Integer Implements IFieldEdit.Precision
        Public Property Scale As Integer Implements IFieldEdit.Scale
        Public Property IsNullable As Boolean Implements IFieldEdit.IsNullable
        Public Property Required As Boolean Implements IFieldEdit.Required
        Public Property GeometryDef As IGeometryDef Implements IField.GeometryDef, IFieldEdit.GeometryDef

        ''' <summary>The OID and shape fields are kept by the class itself.</summary>
        Public ReadOnly Property Editable() As Boolean Implements IField.Editable
            Get
                Return Type <> esriFieldType.esriFieldTypeOID AndAlso Type <> esriFieldType.esriFieldTypeGeometry
            End Get
        End Property
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount() As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Sub AddField(ByVal Field As IField)
        Property FieldCount() As Integer
        Property Field(ByVal Index As Integer) As IField
    End Interface

    Public Class Fields
        Implements IFields, IFieldsEdit
        Friend ReadOnly List As New List(Of IField)

        Public Sub AddField(ByVal Field As IField) Implements IFieldsEdit.AddField
            List.Add(Field)
        End Sub

        Public Property FieldCount() As Integer Implements IFields.FieldCount, IFieldsEdit.FieldCount
            Get
                Return List.Count
            End Get
            Set(ByVal value As Integer)
                While List.Count < value
                    List.Add(Nothing)
                End While
                If List.Count > value Then List.RemoveRange(value, List.Count - value)
            End Set
        End Property

        Public Property Field(ByVal Index As Integer) As IField Implements IFields.Field, IFieldsEdit.Field
            Get
                Return List(Index)
            End Get
            Set(ByVal value As IField)
                List(Index) = value
            End Set
        End Property

        ''' <summary>Compares without case; -1 when no field has that name.</summary>
        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            Return List.FindIndex(Function(f) String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function Copy() As Fields
            Dim c As New Fields
            c.List.AddRange(List)
            Return c
        End Function
    End Class

    Public Class UID
        Public Property Value As Object
    End Class

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
        ReadOnly Property WorkspaceType() As esriWorkspaceType
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName() As String
        ReadOnly Property WorkspaceFactory() As IWorkspaceFactory
    End Interface

    Public Interface IFeatureWorkspace
        Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass
        Function OpenFeatureClass(ByVal Name As String) As IFeatureClass
        Function CreateTable(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal ConfigKeyword As String) As ITable
        Function OpenTable(ByVal Name As String) As ITable
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Sub StopEditing(ByVal saveEdits As Boolean)
    End Interface

    Public Interface IDataset
        ReadOnly Property Name() As String
        ReadOnly Property Workspace() As IWorkspace
        ReadOnly Property FullName() As IName
        Sub Rename(ByVal Name As String)
        Sub Delete()
    End Interface

    Public Interface IWorkspaceName
        Property PathName() As String
        Property WorkspaceFactoryProgID() As String
    End Interface

    Public Interface IDatasetName
        Property Name() As String
        Property WorkspaceName() As IWorkspaceName
    End Interface

    Public Interface IFeatureClassName
    End Interface

    Public Class WorkspaceName
        Implements IWorkspaceName, IName
        Public Property PathName As String Implements IWorkspaceName.PathName
        Public Property WorkspaceFactoryProgID As String Implements IWorkspaceName.WorkspaceFactoryProgID

        Public Function Open() As Object Implements IName.Open
            Return Workspace.Open(WorkspaceFactoryProgID, PathName)
        End Function
    End Class

    ''' <summary>Names a class of a workspace; Open finds it there by name.</summary>
    Public Class FeatureClassName
        Implements IFeatureClassName, IDatasetName, IName
        Public Property Name As String Implements IDatasetName.Name
        Public Property WorkspaceName As IWorkspaceName Implements IDatasetName.WorkspaceName

        Public Function Open() As Object Implements IName.Open
            Return CType(CType(WorkspaceName, IName).Open(), Workspace).OpenClass(Name)
        End Function
    End Class

    Public Interface IQueryFilter
        Property WhereClause() As String
    End Interface

    Public Interface IRow
        ReadOnly Property OID() As Integer
        ReadOnly Property Fields() As IFields
        Property Value(ByVal Index As Integer) As Object
        Sub Store()
    End Interface

    Public Interface IFeature
        Inherits IRow
        Property Shape() As IGeometry
        ReadOnly Property ShapeCopy() As IGeometry
    End Interface

    Public Interface IFeatureEdit
        Sub DeleteSet(ByVal Features As ISet)
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count() As Integer
        Sub Add(ByVal OID As Integer)
        Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor)
    End Interface

    Public Interface ITable
        ReadOnly Property Fields() As IFields
        Function CreateRow() As IRow
    End Interface

    Public Interface IFeatureClass
        ReadOnly Property Fields() As IFields
        Function FindField(ByVal Name As String) As Integer
        Sub AddField(ByVal Field As IField)
        Sub DeleteField(ByVal Field As IField)
        Function FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer
        Function CreateFeature() As IFeature
        Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor
        Function [Select](ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet
        ReadOnly Property ShapeFieldName() As String
        ReadOnly Property ShapeType() As esriGeometryType
        ReadOnly Property AliasName() As String
    End Interface

    Public Interface ITableSort
        Property Table() As ITable
        Property Fields() As String
        Sub Sort(ByVal TrackCancel As ITrackCancel)
        ReadOnly Property Rows() As ICursor
    End Interface

    Public Interface IStatisticsResults
        ReadOnly Property Sum() As Double
    End Interface

    Public Interface IDataStatistics
        Property Field() As String
        Property Cursor() As ICursor
        ReadOnly Property UniqueValues() As IEnumerator
        ReadOnly Property Statistics() As IStatisticsResults
    End Interface

End Namespace
