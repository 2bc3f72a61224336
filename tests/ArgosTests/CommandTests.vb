Imports System.IO
Imports System.Reflection
Imports ArgosTools
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports Microsoft.Win32

''' <summary>Each menu command run through its OnClick with the stand-in Application, as ArcMap runs it.</summary>
Public Class CommandTests

    ''' <summary>The settings Preferences and the filter form keep.</summary>
    Private Shared Sub Settings(ByVal folder As String, ByVal gmtOffsetTenths As Integer, Optional ByVal removeLayers As Boolean = False)
        ' Each call overwrites the values the previous test left. GMTOffset is kept in tenths of
        ' an hour: 20 gives the 2-hour shift the CalculateDSA test checks.
        Using key As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\DrasaTec\\ArgosTools")
            key.SetValue("WorkingCatalog", folder)
            key.SetValue("GMTOffset", gmtOffsetTenths)
            key.SetValue("RemoveLayers", removeLayers)
        End Using
    End Sub

    ''' <summary>An application whose focus map holds a selected layer of each class.</summary>
    Private Shared Function NewApp(ByVal ParamArray classes() As IFeatureClass) As ESRI.ArcGIS.Framework.Application
        Dim app As New ESRI.ArcGIS.Framework.Application
        Dim doc As IMxDocument = app.Document
        For Each fc In classes
            ' Each layer is named after its class's alias, the stem that the filter and report
            ' commands extend (spf becomes spf_Speed100). Each layer is also added to the table of
            ' contents selection, which the commands work on.
            Dim layer As New FeatureLayer With {.FeatureClass = fc, .Name = fc.AliasName}
            doc.FocusMap.AddLayer(layer)
            doc.CurrentContentsView.AddToSelectedItems(layer)
        Next
        Return app
    End Function

    Private Shared Sub Run(ByVal command As ICommand, ByVal app As ESRI.ArcGIS.Framework.Application)
        ' OnCreate comes first because it hands the command the application that OnClick then
        ' works against.
        command.OnCreate(app)
        command.OnClick()
    End Sub

    Private Shared Function Layers(ByVal app As ESRI.ArcGIS.Framework.Application) As List(Of IFeatureLayer)
        Dim map As IMap = CType(app.Document, IMxDocument).FocusMap
        ' Every layer is cast to IFeatureLayer, so this throws when the map holds any other kind
        ' of layer. The LCFilter test therefore reads its names from the map itself.
        Return Enumerable.Range(0, map.LayerCount).Select(Function(i) CType(map.Layer(i), IFeatureLayer)).ToList()
    End Function

    Private Shared Function Track(ByVal name As String) As IFeatureClass
        ' Five fixes an hour apart with classes 3, 1, 2, 3 and 3. Each step moves one unit along x
        ' or y, and the asserts below treat a unit as one degree: about 111,195 m on a sphere of
        ' radius 6371 km.
        Return Fixes(name, (0, 0, "2005-06-25 00:00", "3"), (1, 0, "2005-06-25 01:00", "1"), (2, 0, "2005-06-25 02:00", "2"),
                     (2, 1, "2005-06-25 03:00", "3"), (2, 2, "2005-06-25 04:00", "3"))
    End Function

    ''' <summary>Fills in the filter form and commits the chosen class as a user does.</summary>
    Private Shared Function Filter(ByVal lcIndex As Integer, ByVal ms As Decimal, ByVal sc As Decimal, ByVal md As Decimal, ByVal removeLayers As Boolean) As Action(Of Form)
        Return Sub(f)
                   Dim list = Dialogs.Find(Of ComboBox)(f, "LCClassList")
                   list.SelectedIndex = lcIndex
                   ' WinForms raises SelectionChangeCommitted only when a user picks an item, not
                   ' when SelectedIndex is set in code. The protected OnSelectionChangeCommitted
                   ' is therefore called through reflection, so that any handler on that event
                   ' runs for the new class.
                   GetType(ComboBox).GetMethod("OnSelectionChangeCommitted", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(list, {EventArgs.Empty})
                   Dialogs.Find(Of NumericUpDown)(f, "MS").Value = ms
                   Dialogs.Find(Of NumericUpDown)(f, "SC").Value = sc
                   Dialogs.Find(Of NumericUpDown)(f, "MD").Value = md
                   Dialogs.Find(Of CheckBox)(f, "RemoveLayerFlag").Checked = removeLayers
                   Dialogs.Click(f, "&Ok")
               End Sub
    End Function

    <Fact>
    Public Sub ImportFile_AddsASelectedLayerPerPTT_AndReportsAFileOfUnknownFormat()
        Dim data As String = Directory.CreateDirectory(Path.Combine(NewFolder(), "Field Data")).FullName
        ' Each path is wrapped in double quotes, and the paths are joined with spaces below, the
        ' form in which a multi-select file dialog's name box takes several files. The quotes also
        ' keep the space in Field Data inside one path.
        Dim files = {"u_6008.dia", "telnet.txt", "2005-argos.csv", "broken.dia"}.Select(Function(n) """" & DataFile(n, data) & """")
        ' -35 tenths is an offset of -3.5 hours, which the GMTTime value checked below reflects.
        Settings(NewFolder(), -35)
        Dim app = NewApp()
        Dim answer As Action(Of Form) =
            Sub(f)
                ' The file dialog is recognised by its editable name box. The Year prompt gets
                ' 2005, and any other window, such as a message, is closed.
                Dim names = f.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown)
                If f.Text = "Open" AndAlso names IsNot Nothing Then
                    names.Text = String.Join(" ", files)
                    Dialogs.Click(f, "Open")
                ElseIf f.Text = "Year" Then
                    f.Controls.OfType(Of TextBox)().First().Text = "2005"
                    Dialogs.Click(f, "OK")
                Else
                    f.Close()
                End If
            End Sub
        ' Mono's file dialog falls back to the Desktop when its last folder is gone, and stops to ask when that is missing too.
        Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop))
        ' The same handler answers each of the three windows the test expects. A Pending count of
        ' 0 shows all three were used.
        Using dialogs As New Dialogs(answer, answer, answer)
            Run(New ArgosToolsImportFile, app)
            Assert.Equal(0, dialogs.Pending)
            Assert.Contains(dialogs.Seen, Function(s) s.Contains("broken.dia has the unknown format"))
        End Using

        Dim added = Layers(app)
        ' Three readable files, each with PTTs 12345 and 67890, give six layers, and broken.dia
        ' gives none. The names are sorted ordinally so the check does not rest on import order.
        Assert.Equal({"argos2005_argos_PTT12345", "argos2005_argos_PTT67890", "telnet_PTT12345", "telnet_PTT67890", "u_6008_PTT12345", "u_6008_PTT67890"},
                     added.Select(Function(l) l.Name).OrderBy(Function(n) n, StringComparer.Ordinal))
        ' All six new layers end up selected together, so SelectedItem is a set rather than a
        ' single layer.
        Assert.Equal(6, CType(CType(app.Document, IMxDocument).CurrentContentsView.SelectedItem, ESRI.ArcGIS.esriSystem.ISet).Count)
        Dim telnet = Rows(added.First(Function(l) l.Name = "telnet_PTT12345").FeatureClass)
        Assert.Equal("22:30:00", Value(telnet(0), "GMTTime"))
        Assert.InRange(CDbl(Value(telnet(0), "Distance")), 50000.0, 70000.0)
    End Sub

    <Fact>
    Public Sub CalculateDSA_RecalculatesTheSelectedLayersWithThePreferredOffset()
        ' With nothing selected in the table of contents the command is disabled.
        Dim idle As New ArgosToolsCalculateDSA
        idle.OnCreate(NewApp())
        Assert.False(idle.Enabled)

        ' Recalculated layers stay in the map even when the initial layers are to be removed.
        Settings(NewFolder(), 20, True)
        Dim first = Track("first"), second = Track("second")
        Dim app = NewApp(first, second)
        Using dialogs As New Dialogs(Sub(f) f.Close())
            Run(New ArgosToolsCalculateDSA, app)
            Assert.Equal({"ARGOS-Tools: Selected data is recalculated successfully"}, dialogs.Seen)
        End Using
        For Each fc In {first, second}
            ' An offset of 20 tenths is 2 hours, so the first fix at 00:00 reads 02:00:00. Its
            ' Distance, to the next fix one degree along x at (1, 0), is about 111,195 m.
            Assert.Equal("02:00:00", Value(Rows(fc)(0), "GMTTime"))
            Assert.InRange(CDbl(Value(Rows(fc)(0), "Distance")), 111190.0, 111200.0)
        Next
        Assert.Equal(2, Layers(app).Count)
    End Sub

    <Fact>
    Public Sub ForceAC_SwapsTheFeaturesSelectedInTheGrid()
        Dim fc = Track("force")
        Dim r = Rows(fc)
        ' The second fix, at (1, 0), gets (1.5, 0.5) as its alternative coordinates, and Store
        ' saves them before the selection is made.
        SetValues(r(1), "Long2", 1.5, "Lat2", 0.5)
        r(1).Store()
        Dim app = NewApp(fc)
        ' Only the second fix's OID is selected, so only that feature is expected to change.
        CType(Layers(app)(0), IFeatureSelection).SelectionSet.Add(r(1).OID)
        Run(New ArgosToolsForceAC, app)
        r = Rows(fc)
        ' The swap moves (1.5, 0.5) into the shape and the old x of 1.0 into Long2, and leaves the
        ' first fix at (0, 0). The first fix's Distance is recalculated to the moved fix: about
        ' 1.581 degrees, or roughly 175,800 m.
        Assert.Equal((1.5, 0.5), Shape(r(1)))
        Assert.Equal(1.0, Value(r(1), "Long2"))
        Assert.Equal((0.0, 0.0), Shape(r(0)))
        Assert.InRange(CDbl(Value(r(0), "Distance")), 175800.0, 175900.0)
    End Sub

    ''' <summary>A layer that holds no features, as a group layer.</summary>
    Private Class GroupLayer
        Implements ILayer
        Public Property Name As String = "group" Implements ILayer.Name
        Public ReadOnly Property Valid As Boolean = True Implements ILayer.Valid
    End Class

    <Fact>
    Public Sub LCFilter_AddsTheFilteredLayer_AndRemovesTheInitialOneWhenAsked()
        Settings(NewFolder(), 0)
        ' A layer with no fix of the chosen classes gets no filtered layer and stays, as does a group layer.
        Dim app = NewApp(Track("lcf"), Fixes("none", (0, 0, "2005-06-25 00:00", "1"), (1, 0, "2005-06-25 01:00", "0")))
        Dim doc As IMxDocument = app.Document
        Dim group As New GroupLayer
        doc.FocusMap.AddLayer(group)
        doc.CurrentContentsView.AddToSelectedItems(group)
        ' Index 5 of the class list gives the LC2 class, as the layer name below shows, and True
        ' asks for the initial layers to be removed.
        Using dialogs As New Dialogs(Filter(5, 60, 10, 500, True))
            Run(New ArgosToolsLCFilter, app)
            Assert.Equal(0, dialogs.Pending)
        End Using
        ' The filtered layer takes the top slot and the initial lcf layer is gone. The group layer
        ' stays, and so does none, whose fixes are only of classes 1 and 0. The names come from
        ' the map itself because Layers cannot cast the group layer.
        Assert.Equal({"lcf_LC2", "group", "none"}, Enumerable.Range(0, doc.FocusMap.LayerCount).Select(Function(i) doc.FocusMap.Layer(i).Name))
        Dim layer As IFeatureLayer = doc.FocusMap.Layer(0)
        ' Track's classes 3, 1, 2, 3, 3 lose their single class 1 fix, leaving 3, 2, 3, 3 in
        ' order.
        Assert.Equal({"3", "2", "3", "3"}, Rows(layer.FeatureClass).Select(Function(f) CStr(Value(f, "LC"))))
        ' The new filtered layer alone becomes the selection.
        Assert.Same(layer, doc.CurrentContentsView.SelectedItem)
    End Sub

    <Fact>
    Public Sub SpeedFilter_AddsTheFilteredLayerBesideTheInitialOne()
        Dim app = NewApp(Track("spf"))
        Using dialogs As New Dialogs(Filter(0, 100, 10, 500, False))
            Run(New ArgosToolsSpeedFilter, app)
            Assert.Equal(0, dialogs.Pending)
        End Using
        ' With removal off, the filtered layer sits above the initial one it came from, and its
        ' name carries the MS value of 100.
        Assert.Equal({"spf_Speed100", "spf"}, Layers(app).Select(Function(l) l.Name))
    End Sub

    <Fact>
    Public Sub DASFilter_PassesTheFormsThresholds()
        Dim fc = Track("dasf")
        ' Filters.Calculate with a zero offset fills in the derived values, such as Distance,
        ' before the filter runs.
        ArgosLib.Filters.Calculate(fc, 0)
        Dim app = NewApp(fc)
        Using dialogs As New Dialogs(Filter(0, 100, 1, 200, False))
            Run(New ArgosToolsDASFilter, app)
            Assert.Equal(0, dialogs.Pending)
        End Using
        ' The name repeats the MS, SC and MD values set in the form (100, 1 and 200), which shows
        ' those values reach the filter.
        Assert.Equal("dasf_MS100_SC1_MD200", Layers(app)(0).Name)
    End Sub

    ''' <summary>Runs a report command and reads the rows its table window lists.</summary>
    Private Shared Function Report(ByVal command As ICommand, ByVal fc As IFeatureClass, ByRef tableName As String) As List(Of String)
        Dim app = NewApp(fc)
        Dim listed As New List(Of String)
        Using dialogs As New Dialogs(Sub(f)
                                         Dim grid = f.Controls.OfType(Of DataGridView)().First()
                                         ' Cells 1 and 2 of each grid row are joined with a space;
                                         ' for example, 3 3 stands for class 3 seen three times.
                                         listed.AddRange(grid.Rows.Cast(Of DataGridViewRow)().Select(Function(r) String.Join(" ", r.Cells(1).Value, r.Cells(2).Value)))
                                         f.Close()
                                     End Sub)
            Run(command, app)
            ' The rows are gathered inside the handler, so the test waits on it before listed is
            ' returned.
            dialogs.Wait()
        End Using
        Dim tables As IStandaloneTableCollection = CType(app.Document, IMxDocument).FocusMap
        ' The report also adds a standalone table to the map, and that table's dataset name is
        ' handed back through tableName.
        tableName = CType(tables.StandaloneTable(0).Table, IDataset).Name
        Return listed
    End Function

    <Fact>
    Public Sub LCStats_ShowsTheFrequencyTable()
        Dim name As String = Nothing
        ' Track's classes 3, 1, 2, 3, 3 count as three 3s, one 2 and one 1. They are listed from
        ' the highest class, followed by a SUM row of 5.
        Assert.Equal({"3 3", "2 1", "1 1", "SUM 5"}, Report(New ArgosToolsLCStats, Track("lcs"), name))
        Assert.Equal("lcs_LC_STATS", name)
    End Sub

    <Fact>
    Public Sub DayDistanceStats_ShowsTheDistancePerDay()
        ' Two fixes a day apart and one degree apart along y, so each day gets one row.
        Dim fc = Fixes("dds", (0, 0, "2005-06-25 10:00", "3"), (0, 1, "2005-06-26 10:00", "3"))
        ArgosLib.Filters.Calculate(fc, 0)
        Dim name As String = Nothing
        Dim listed = Report(New ArgosToolsDayDistanceStats, fc, name)
        Assert.Equal("dds_DAYDIST_STATS", name)
        Assert.Equal(2, listed.Count)
        ' The first day's line starts with the date as the current culture prints it, followed by
        ' that day's distance of about 111,195 m, hence the 11119 prefix.
        Assert.StartsWith(#6/25/2005#.ToString() & " 11119", listed(0))
    End Sub

    <Fact>
    Public Sub BuildTrack_AddsALineLayerWithDirectionArrows()
        Dim app = NewApp(Track("bt"))
        Run(New ArgosToolsBuildTrack, app)
        Dim layer = Layers(app)(0)
        Assert.Equal("bt_track", layer.Name)
        Assert.Equal(esriGeometryType.esriGeometryPolyline, layer.FeatureClass.ShapeType)
        Dim symbol As ILineProperties = CType(CType(layer, IGeoFeatureLayer).Renderer, ISimpleRenderer).Symbol
        Dim arrows = CType(CType(symbol.LineDecoration, LineDecoration).Elements(0), SimpleLineDecorationElement)
        ' Track has five fixes, and the decoration places five arrows at evenly spaced fractions
        ' of the line, from 0 to 1.
        Assert.Equal({0.0, 0.25, 0.5, 0.75, 1.0}, arrows.Positions)
    End Sub

    <Fact>
    Public Sub Preferences_SavesTheFolderPickedAndTheOffset()
        ' A GUID in the name keeps this folder apart from any other. It is created so the picker
        ' can find it, and the Finally block removes it, which works only while the folder stays
        ' empty.
        Dim name As String = "argos-prefs-" & Guid.NewGuid().ToString("N")
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), name)
        Directory.CreateDirectory(folder)
        Try
            Dim pickFolder As Action(Of Form) =
                Sub(f)
                    Dim tree = f.Controls.OfType(Of TreeView)().First()
                    Dim node As TreeNode = tree.Nodes(0)
                    ' The picker's first node is expanded, then its Personal child, then the new
                    ' folder, following the path built above from the Personal special folder.
                    For Each part In {"Personal", name}
                        node.Expand()
                        node = node.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = part)
                    Next
                    tree.SelectedNode = node
                    Dialogs.Click(f, "OK")
                End Sub
            Dim app = NewApp()
            Using dialogs As New Dialogs(Sub(f)
                                             Dialogs.Find(Of Button)(f, "OpenContainer").PerformClick()
                                             Dialogs.Find(Of NumericUpDown)(f, "GMTOffset").Value = -3.5D
                                             Dialogs.Click(f, "&Ok")
                                         End Sub, pickFolder)
                Run(New ArgosToolsPreferences, app)
                Assert.Equal(0, dialogs.Pending)
            End Using
            Dim shown As String = Nothing
            ' The second run only reads the form and then cancels, so what it shows comes from the
            ' settings the first run saved.
            Using dialogs As New Dialogs(Sub(f)
                                             shown = Dialogs.Find(Of TextBox)(f, "WorkingCatalog").Text & " " & Dialogs.Find(Of NumericUpDown)(f, "GMTOffset").Value
                                             Dialogs.Click(f, "&Cancel")
                                         End Sub)
                Run(New ArgosToolsPreferences, app)
            End Using
            Assert.Equal(folder & " -3.5", shown)
        Finally
            Directory.Delete(folder)
        End Try
    End Sub

    <Fact>
    Public Sub About_ShowsTheProductAndTheExpiredDemo()
        Dim shown As String = Nothing
        ' The first window, the expiry message, is closed. The second is the About form, whose two
        ' labels are read before Ok.
        Using dialogs As New Dialogs(Sub(f) f.Close(), Sub(f)
                                                           shown = Dialogs.Find(Of Label)(f, "ProductLabel").Text & ": " & Dialogs.Find(Of Label)(f, "LicenceLabel").Text
                                                           Dialogs.Click(f, "&Ok")
                                                       End Sub)
            Run(New ArgosToolsAbout, NewApp())
            Assert.StartsWith("Argos-Tools: Time of the limited version has expired.", dialogs.Seen(0))
        End Using
        Assert.Equal("ARGOS-Tools: Demo version: the time of the limited version has expired", shown)
    End Sub

    <Fact>
    Public Sub Start_BuildsTheMenu_WithTheLicensedCommandsDisabledWithoutAnInstallDate()
        Dim app As New ESRI.ArcGIS.Framework.Application
        Dim window As ArcMap.MainWindow
        Using dialogs As New Dialogs()
            window = New ArcMap.MainWindow(app)
        End Using
        window.Show()
        Dim menu = CType(window.Controls.OfType(Of ToolStrip)().First().Items(0), ToolStripDropDownButton)
        Assert.Equal("ARGOS-Tools", menu.Text)
        menu.ShowDropDown()
        ' Separators read as |, and every other item as its text followed by + when enabled and -
        ' when not. Only About comes out enabled.
        Dim items = menu.DropDownItems.Cast(Of ToolStripItem)().Select(Function(i) If(TypeOf i Is ToolStripSeparator, "|", i.Text & If(i.Enabled, "+", "-")))
        Assert.Equal({"Import ARGOS data-", "|", "Recalculate-", "Force alternative coordinates-", "Filter: LC-based-", "Filter: Speed-based-",
                      "Filter: Distance-Azimuth-Speed-", "|", "Report: LC stats-", "Report: Day distance stats-", "|", "Build Track-",
                      "Preferences...-", "About+"}, items)
        menu.HideDropDown()
        ' Shutdown lets go of the application and leaves it to its host.
        window.Close()
        Assert.NotNull(app.Document)
    End Sub
End Class
