Imports System.IO
Imports System.Reflection
Imports ArgosLib
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the dialogs a test opens: a Windows Forms timer finds each newly shown form in
''' Application.OpenForms and hands it to the next answer, or closes it when none is left.
''' </summary>
Friend Class Dialogs
    Implements IDisposable

    Private ReadOnly m_timer As New Timer With {.Interval = 50}
    Private ReadOnly m_answers As Queue(Of Action(Of Form))
    Private ReadOnly m_seen As New HashSet(Of Form)
    Private m_running As Integer
    ''' <summary>The title and text of each form seen, in order.</summary>
    Public ReadOnly Seen As New List(Of String)

    Public Sub New(ByVal ParamArray answers() As Action(Of Form))
        m_answers = New Queue(Of Action(Of Form))(answers)
        For Each f As Form In Application.OpenForms
            m_seen.Add(f)
        Next
        AddHandler m_timer.Tick, AddressOf Tick
        m_timer.Start()
    End Sub

    Private Sub Tick(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Visible AndAlso m_seen.Add(f) Then
                ' A message box draws its text; Mono keeps it in a field.
                Dim text As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Seen.Add(f.Text & ": " & If(text Is Nothing, "", text.GetValue(f)))
                ' The answer runs from the form's message loop, so a dialog it opens is answered too.
                Dim answer As Action(Of Form) = If(m_answers.Count > 0, m_answers.Dequeue(), Sub(form) form.Close())
                m_running += 1
                f.BeginInvoke(Sub()
                                  answer(f)
                                  m_running -= 1
                              End Sub)
                Return
            End If
        Next
    End Sub

    Public ReadOnly Property Pending() As Integer
        Get
            Return m_answers.Count + m_running
        End Get
    End Property

    ''' <summary>Pumps messages until every answer is used, for windows that are not modal.</summary>
    Public Sub Wait()
        Dim until As Date = Now.AddSeconds(10)
        While Pending > 0 AndAlso Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_timer.Dispose()
    End Sub

    Public Shared Function Find(Of T As Control)(ByVal parent As Control, ByVal name As String) As T
        Return CType(parent.Controls.Find(name, True).First(), T)
    End Function

    Public Shared Sub Click(ByVal f As Form, ByVal text As String)
        f.Controls.OfType(Of Button)().First(Function(b) b.Text = text).PerformClick()
    End Sub
End Class

Friend Module Fixtures
    ''' <summary>A new, empty shapefile workspace.</summary>
    Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "argos-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    Function Workspace(Optional ByVal folder As String = Nothing) As IFeatureWorkspace
        Return New ShapefileWorkspaceFactory().OpenFromFile(If(folder, NewFolder()), 0)
    End Function

    ''' <summary>A copy of a test data file in the given folder.</summary>
    Function DataFile(ByVal name As String, ByVal folder As String) As String
        Dim target As String = Path.Combine(folder, name)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), target, True)
        Return target
    End Function

    ''' <summary>A point class of the CSV schema holding the fixes, each its own alternative.</summary>
    Function Fixes(ByVal name As String, ByVal ParamArray points() As (X As Double, Y As Double, Time As String, LC As String)) As IFeatureClass
        Return FixesIn(Workspace(), name, points)
    End Function

    Function FixesIn(ByVal ws As IFeatureWorkspace, ByVal name As String, ByVal ParamArray fixes() As (X As Double, Y As Double, Time As String, LC As String)) As IFeatureClass
        Dim fc As IFeatureClass = ArgosFeatureClass.CreateFeatureClass(ws, name, True)
        For Each p In fixes
            Dim feature As IFeature = fc.CreateFeature
            Dim pt As New Point
            pt.PutCoords(p.X, p.Y)
            feature.Shape = pt
            Dim time As Date = Date.ParseExact(p.Time, "yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture)
            SetValues(feature, "PTT", 12345, "ArgosDate", time.Date, "ArgosTime", time.ToString("HH:mm:ss"), "LC", p.LC,
                      "Lat1", p.Y, "Long1", p.X, "Lat2", p.Y, "Long2", p.X)
            feature.Store()
        Next
        Return fc
    End Function

    Sub SetValues(ByVal row As IRow, ByVal ParamArray namesAndValues() As Object)
        For i As Integer = 0 To namesAndValues.Length - 1 Step 2
            row.Value(row.Fields.FindField(CStr(namesAndValues(i)))) = namesAndValues(i + 1)
        Next
    End Sub

    Function Value(ByVal row As IRow, ByVal name As String) As Object
        Return row.Value(row.Fields.FindField(name))
    End Function

    ''' <summary>The rows of a class in OID order.</summary>
    Function Rows(ByVal fc As Object) As List(Of IFeature)
        Dim list As New List(Of IFeature)
        Dim cursor As IFeatureCursor = CType(fc, IFeatureClass).Search(Nothing, False)
        Dim f As IFeature = cursor.NextFeature
        While f IsNot Nothing
            list.Add(f)
            f = cursor.NextFeature
        End While
        Return list
    End Function

    Function Shape(ByVal f As IFeature) As (X As Double, Y As Double)
        Dim pt As IPoint = f.Shape
        Return (Math.Round(pt.X, 6), Math.Round(pt.Y, 6))
    End Function
End Module
