' Stand-in for ArcObjects: the in-memory workspaces (ESRI.ArcGIS.Geodatabase), the shapefile and
' personal geodatabase workspace factories (DataSourcesFile, DataSourcesGDB) and the feature class
' export (GeoDatabaseUI). Nothing is written to disk.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Geodatabase

    ''' <summary>
    ''' The one workspace kept for a factory and path in this process, empty on first use. It holds
    ''' feature classes and tables, whose names compare without case.
    ''' </summary>
    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspaceEdit, IDataset

        Private Shared ReadOnly s_open As New Dictionary(Of String, Workspace)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly m_factory As IWorkspaceFactory
        Private ReadOnly m_path As String
        Private ReadOnly m_progID As String
        Friend ReadOnly Classes As New List(Of Table)

        Private Sub New(ByVal progID As String, ByVal path As String)
            m_progID = progID
            m_path = path
            If progID = DataSourcesGDB.AccessWorkspaceFactory.ProgID Then
                m_factory = New DataSourcesGDB.AccessWorkspaceFactory
            Else
                m_factory = New DataSourcesFile.ShapefileWorkspaceFactory
            End If
        End Sub

        Friend Shared Function Open(ByVal progID As String, ByVal path As String) As Workspace
            SyncLock s_open
                Dim ws As Workspace = Nothing
                If Not s_open.TryGetValue(progID & "|" & path, ws) Then
                    ws = New Workspace(progID, path)
                    s_open.Add(progID & "|" & path, ws)
                End If
                Return ws
            End SyncLock
        End Function

        ''' <summary>A shapefile holds no nulls: unset numbers read 0 and unset text "".</summary>
        Friend ReadOnly Property HoldsNulls() As Boolean
            Get
                Return m_factory.WorkspaceType <> esriWorkspaceType.esriFileSystemWorkspace
            End Get
        End Property

        Friend Function Find(ByVal name As String) As Table
            Return Classes.Find(Function(t) String.Equals(t.DatasetName, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Friend Function OpenClass(ByVal name As String) As Table
            Dim t As Table = Find(name)
            If t Is Nothing Then Throw New ArgumentException("No feature class or table named " & name)
            Return t
        End Function

        Private Function Create(ByVal name As String, ByVal fields As IFields) As Table
            If Find(name) IsNot Nothing Then Throw New ArgumentException("The name " & name & " is taken")
            Dim t As New Table(Me, name, CType(fields, Fields).Copy())
            Classes.Add(t)
            Return t
        End Function

        Public ReadOnly Property PathName() As String Implements IWorkspace.PathName
            Get
                Return m_path
            End Get
        End Property

        Public ReadOnly Property WorkspaceFactory() As IWorkspaceFactory Implements IWorkspace.WorkspaceFactory
            Get
                Return m_factory
            End Get
        End Property

        ''' <summary>
        ''' Unlike ArcObjects, which uses the class IDs, feature type, shape field name and
        ''' configuration keyword when it builds a class, this stub ignores them and keeps only the
        ''' name and a copy of the fields.
        ''' </summary>
        Public Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            Return Create(Name, Fields)
        End Function

        Public Function OpenFeatureClass(ByVal Name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Return OpenClass(Name)
        End Function

        Public Function CreateTable(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal ConfigKeyword As String) As ITable Implements IFeatureWorkspace.CreateTable
            Return Create(Name, Fields)
        End Function

        Public Function OpenTable(ByVal Name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Return OpenClass(Name)
        End Function

        ' Edits are kept as they are stored, so an edit session has nothing to keep or undo.
        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
        End Sub

        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
        End Sub

        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
        End Sub

        Public ReadOnly Property Name() As String Implements IDataset.Name
            Get
                Return m_path
            End Get
        End Property

        Public ReadOnly Property DatasetWorkspace() As IWorkspace Implements IDataset.Workspace
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property FullName() As IName Implements IDataset.FullName
            Get
                Return New WorkspaceName With {.PathName = m_path, .WorkspaceFactoryProgID = m_progID}
            End Get
        End Property

        Public Sub Rename(ByVal Name As String) Implements IDataset.Rename
            Throw New NotSupportedException("A workspace is not renamed")
        End Sub

        Public Sub Delete() Implements IDataset.Delete
            Throw New NotSupportedException("A workspace is not deleted")
        End Sub
    End Class

    ''' <summary>Opens the one workspace kept for a path by its kind of factory.</summary>
    Public MustInherit Class WorkspaceFactory
        Implements IWorkspaceFactory
        Private ReadOnly m_progID As String
        Private ReadOnly m_type As esriWorkspaceType

        Protected Sub New(ByVal progID As String, ByVal type As esriWorkspaceType)
            m_progID = progID
            m_type = type
        End Sub

        ''' <summary>
        ''' Unlike ArcObjects, where opening a path that holds no workspace fails, this stub hands
        ''' back a workspace for any path, empty on first use, and ignores the window handle.
        ''' </summary>
        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return Workspace.Open(m_progID, fileName)
        End Function

        Public ReadOnly Property WorkspaceType() As esriWorkspaceType Implements IWorkspaceFactory.WorkspaceType
            Get
                Return m_type
            End Get
        End Property
    End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class ShapefileWorkspaceFactory
        Inherits WorkspaceFactory
        Friend Const ProgID As String = "esriDataSourcesFile.ShapefileWorkspaceFactory"

        Public Sub New()
            MyBase.New(ProgID, esriWorkspaceType.esriFileSystemWorkspace)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB

    Public Class AccessWorkspaceFactory
        Inherits WorkspaceFactory
        Friend Const ProgID As String = "esriDataSourcesGDB.AccessWorkspaceFactory"

        Public Sub New()
            MyBase.New(ProgID, esriWorkspaceType.esriLocalDatabaseWorkspace)
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.GeoDatabaseUI

    Public Interface IExportOperation
        Sub ExportFeatureClass(ByVal inputDatasetName As IDatasetName, ByVal inputQueryFilter As IQueryFilter, ByVal inputSelectionSet As ISelectionSet, ByVal outputGeometryDef As IGeometryDef, ByVal outputFeatureClassName As IFeatureClassName, ByVal hWnd As Integer)
    End Interface

    ''' <summary>Copies the selected rows of a class into a new class with the same fields.</summary>
    Public Class ExportOperation
        Implements IExportOperation

        ''' <summary>
        ''' This stub ignores the output geometry definition and the window handle, while ArcObjects
        ''' uses the geometry definition to set the exported class's geometry settings.
        ''' </summary>
        Public Sub ExportFeatureClass(ByVal inputDatasetName As IDatasetName, ByVal inputQueryFilter As IQueryFilter, ByVal inputSelectionSet As ISelectionSet, ByVal outputGeometryDef As IGeometryDef, ByVal outputFeatureClassName As IFeatureClassName, ByVal hWnd As Integer) Implements IExportOperation.ExportFeatureClass
            Dim source As Table = CType(inputDatasetName, IName).Open()
            Dim outName As IDatasetName = outputFeatureClassName
            Dim target As Table = CType(Workspace.Open(outName.WorkspaceName.WorkspaceFactoryProgID, outName.WorkspaceName.PathName).CreateFeatureClass(outName.Name, source.Fields, Nothing, Nothing, esriFeatureType.esriFTSimple, source.ShapeFieldName, ""), Table)
            Dim rows As ICursor = Nothing
            If inputSelectionSet Is Nothing Then
                rows = source.Search(inputQueryFilter, False)
            Else
                inputSelectionSet.Search(inputQueryFilter, False, rows)
            End If
            Dim row As Row = rows.NextRow
            While row IsNot Nothing
                target.Insert(row.Values)
                row = rows.NextRow
            End While
        End Sub
    End Class

End Namespace
