Imports ArgosLib
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>The ArgosLib jobs over the stand-in workspaces.</summary>
Public Class LibraryTests

    ''' <summary>
    ''' Casts each item of the Collection to IDataset and returns the dataset names in the order the
    ''' import added them, so the name assertions also check that order.
    ''' </summary>
    Private Shared Function Names(ByVal classes As Collection) As String()
        Return classes.Cast(Of IDataset)().Select(Function(d) d.Name).ToArray()
    End Function

    <Fact>
    Public Sub ImportDIA_WritesOneClassPerPTT()
        Dim folder As String = NewFolder()
        Dim classes As New Collection
        ' ImportDIA adds one class per PTT to the Collection, which is 1-based, so classes(1)
        ' below is the first class added and classes(2) the second.
        FileImport.ImportDIA(classes, DataFile("u_6008.dia", folder), folder)

        Assert.Equal({"u_6008_PTT12345", "u_6008_PTT67890"}, Names(classes))
        ' Rows returns features in OID order, so index 0 is the first record the import wrote for
        ' PTT 12345.
        Dim ptt12345 = Rows(classes(1))
        Assert.Equal(2, ptt12345.Count)
        Assert.Equal(12345, Value(ptt12345(0), "PTT"))
        Assert.Equal(#6/25/2005#, Value(ptt12345(0), "ArgosDate"))
        Assert.Equal("02:00:00", Value(ptt12345(0), "ArgosTime"))
        Assert.Equal("2", Value(ptt12345(0), "LC"))
        Assert.Equal((12.0, 45.0), Shape(ptt12345(0)))
        Assert.Equal("06:00:00", Value(ptt12345(1), "ArgosTime"))
        Dim ptt67890 = Rows(classes(2))
        Assert.Equal((-20.0, -10.0), Shape(ptt67890(0)))
        ' The shape is (-20, -10) while Long2 is -21, so the point is built from the first
        ' solution and the second solution keeps its own value.
        Assert.Equal(-21.0, Value(ptt67890(0), "Long2"))
        Assert.Equal(#6/26/2005#, Value(ptt67890(1), "ArgosDate"))
    End Sub

    <Fact>
    Public Sub ImportTELNET_DatesRecordsInTheGivenYear()
        Dim folder As String = NewFolder()
        Dim classes As New Collection
        ' The year is passed in as "2005", and the asserted dates all fall in that year.
        FileImport.ImportTELNET(classes, DataFile("telnet.txt", folder), folder, "2005")

        Assert.Equal({"telnet_PTT12345", "telnet_PTT67890"}, Names(classes))
        ' The third record of PTT 12345 has no second solution and is left out.
        Dim ptt12345 = Rows(classes(1))
        Assert.Equal(2, ptt12345.Count)
        Assert.Equal(#6/25/2005#, Value(ptt12345(0), "ArgosDate"))
        Assert.Equal("02:00:00", Value(ptt12345(0), "ArgosTime"))
        Assert.Equal("3", Value(ptt12345(0), "LC"))
        Assert.Equal((12.0, 45.0), Shape(ptt12345(0)))
        ' Lat2 is 44 while the point's Y is 45, so the second solution is stored apart from the
        ' shape.
        Assert.Equal(44.0, Value(ptt12345(0), "Lat2"))
        Dim ptt67890 = Rows(classes(2))
        Assert.Equal((-20.5, -10.5), Shape(ptt67890(1)))
        Assert.Equal(#6/26/2005#, Value(ptt67890(1), "ArgosDate"))
    End Sub

    <Fact>
    Public Sub ImportCSV_KeepsEachCoordinateInItsField()
        Dim folder As String = NewFolder()
        Dim classes As New Collection
        ' A layer already under the cleaned name is replaced.
        FixesIn(Workspace(folder), "argos2005_argos")
        ' The class created just above has the same name as the cleaned file name; the import
        ' replaces it rather than adding a "_1" suffix as a second DIA import does.
        FileImport.ImportCSV(classes, DataFile("2005-argos.csv", folder), folder)

        ' A name starting with a digit gets "argos" in front and punctuation becomes "_".
        Assert.Equal({"argos2005_argos_PTT12345", "argos2005_argos_PTT67890"}, Names(classes))
        Dim first = Rows(classes(1))(0)
        Assert.Equal(12345, Value(first, "PTT"))
        Assert.Equal(#6/25/2005#, Value(first, "ArgosDate"))
        Assert.Equal("02:00:00", Value(first, "ArgosTime"))
        Assert.Equal("3", Value(first, "LC"))
        Assert.Equal((12.0, 45.0), Shape(first))
        Assert.Equal(45.0, Value(first, "Lat1"))
        Assert.Equal(12.0, Value(first, "Long1"))
        Assert.Equal(44.0, Value(first, "Lat2"))
        ' Each of the four coordinates lands in its own field: the shape and Lat1/Long1 hold
        ' 45/12, and Lat2/Long2 hold 44/13.
        Assert.Equal(13.0, Value(first, "Long2"))

        ' Hemisphere columns sign the first solution; the second has none here.
        Dim signed As String = IO.Path.Combine(folder, "signed.csv")
        IO.File.WriteAllText(signed, "PTT,DATE,TIME,LC,LAT1,NS1,LONG1,EW1,LAT2,LONG2" & vbLf & "12345,25/06/2005,02:00:00,3,45.000,N,12.000,W,44.000,13.000" & vbLf)
        classes = New Collection
        FileImport.ImportCSV(classes, signed, folder)
        first = Rows(classes(1))(0)
        ' EW1 is "W", so Long1 12.000 becomes -12 in the shape, while Long2 with no hemisphere
        ' column stays 13.
        Assert.Equal((-12.0, 45.0), Shape(first))
        Assert.Equal(13.0, Value(first, "Long2"))
    End Sub

    <Fact>
    Public Sub Import_OfTheSameFileAgain_KeepsTheEarlierClasses()
        Dim folder As String = NewFolder()
        Dim file As String = DataFile("u_6008.dia", folder)
        FileImport.ImportDIA(New Collection, file, folder)
        Dim again As New Collection
        FileImport.ImportDIA(again, file, folder)
        ' The second import of the same file into the same folder gets a "_1" suffix on each class
        ' name, so the classes from the first run are kept.
        Assert.Equal({"u_6008_PTT12345_1", "u_6008_PTT67890_1"}, Names(again))
    End Sub

    <Fact>
    Public Sub Calculate_WritesDistanceSpeedAzimuthAngleAndGMT()
        ' Along the equator, one degree of longitude is about 111,195 m on a sphere of radius 6371
        ' km; the fixes move east, then north twice.
        Dim fc = Fixes("calc", (0, 0, "2005-06-25 02:00", "3"), (1, 0, "2005-06-25 04:00", "3"), (1, 1, "2005-06-25 05:00", "3"), (1, 2, "2005-06-25 06:00", "3"))
        Assert.True(Filters.Calculate(fc, -3.5))

        Dim r = Rows(fc)
        ' Distance on each row is measured to the next fix: (0,0) to (1,0) is about 111,195 m, and
        ' it takes 2 hours.
        Assert.InRange(CDbl(Value(r(0), "Distance")), 111190.0, 111200.0)
        Assert.Equal(2.0, Value(r(0), "HoursDif"))
        ' 111,195 m over 2 h gives about 55,597 m/h, which is 55.6 km/h.
        Assert.InRange(CDbl(Value(r(0), "Speed")), 55.59, 55.61)
        Assert.Equal(90.0, CDbl(Value(r(0), "Azimuth")), 6)
        ' The first fix has no earlier leg, so its Angle is 0.
        Assert.Equal(0.0, Value(r(0), "Angle"))
        Assert.Equal(0.0, CDbl(Value(r(1), "Azimuth")), 6)
        ' Heading east and then north is a 90 degree turn; on the next row, two legs heading north
        ' give 180, so a straight path measures 180.
        Assert.Equal(90.0, CDbl(Value(r(1), "Angle")), 6)
        Assert.Equal(180.0, CDbl(Value(r(2), "Angle")), 6)
        ' -3.5 hours takes 02:00 back into the day before.
        Assert.Equal(#6/24/2005#, Value(r(0), "GMTDate"))
        Assert.Equal("22:30:00", Value(r(0), "GMTTime"))
        ' 06:00 minus 3.5 hours is 02:30 on the same day; the last fix has no next fix, so its
        ' Distance is 0.
        Assert.Equal("02:30:00", Value(r(3), "GMTTime"))
        Assert.Equal(0.0, Value(r(3), "Distance"))
    End Sub

    <Fact>
    Public Sub CheckAlternatives_SwapsANearerAlternativeAndDeletesACoincidingFix_ForceACSwapsTheSelection()
        Dim fc = Fixes("alt", (0, 0, "2005-06-25 01:00", "3"), (5.1, 0, "2005-06-25 02:00", "3"), (5.1, 0, "2005-06-25 03:00", "3"))
        ' Lat2 equals Y (0), so the alternatives lie on the equator at longitudes 5, 20 and 30.
        Dim alternatives As Double() = {5.0, 20.0, 30.0}
        Dim r = Rows(fc)
        For i As Integer = 0 To 2
            SetValues(r(i), "Long2", alternatives(i))
            r(i).Store()
        Next

        ' The first fix's alternative (5,0) is nearer the next fix (5.1,0) than its primary (0,0),
        ' so the two solutions swap; the third fix sits on the second and is deleted.
        Filters.CheckAlternatives(fc)
        r = Rows(fc)
        Assert.Equal(2, r.Count)
        Assert.Equal((5.0, 0.0), Shape(r(0)))
        Assert.Equal(5.0, Value(r(0), "Long1"))
        ' After the swap, Long2 holds the old primary longitude 0.
        Assert.Equal(0.0, Value(r(0), "Long2"))
        Assert.Equal((5.1, 0.0), Shape(r(1)))

        Dim selection As ISelectionSet = fc.Select(Nothing, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionEmpty, Nothing)
        selection.Add(r(1).OID)
        ' ForceAC swaps the solutions of the selected fix only: the second fix moves to its
        ' alternative 20, Long2 becomes 5.1, and the first fix stays at 5.
        Filters.ForceAC(selection, fc)
        r = Rows(fc)
        Assert.Equal((20.0, 0.0), Shape(r(1)))
        Assert.Equal(20.0, Value(r(1), "Long1"))
        Assert.Equal(5.1, Value(r(1), "Long2"))
        Assert.Equal((5.0, 0.0), Shape(r(0)))

        ' In a personal geodatabase a fix may have no alternative: the others are still checked, and it is not forced.
        Dim gdb = FixesIn(New AccessWorkspaceFactory().OpenFromFile(NewFolder() & ".mdb", 0), "altnull", (0, 0, "2005-06-25 01:00", "3"), (1, 0, "2005-06-25 02:00", "3"), (2, 0, "2005-06-25 03:00", "3"))
        r = Rows(gdb)
        ' Shapefiles are not used here because the fix must have a null Long2 and Lat2; the
        ' personal geodatabase stores these as DBNull.
        SetValues(r(0), "Long2", DBNull.Value, "Lat2", DBNull.Value)
        r(0).Store()
        Filters.CheckAlternatives(gdb)
        ' None of the fixes moves; the fix with the null alternative does not stop the other two
        ' from being checked.
        Assert.Equal({(0.0, 0.0), (1.0, 0.0), (2.0, 0.0)}, Rows(gdb).Select(AddressOf Shape))
        selection = gdb.Select(Nothing, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionEmpty, Nothing)
        selection.Add(r(0).OID)
        Filters.ForceAC(selection, gdb)
        ' Forcing the fix with no alternative leaves its shape at (0,0).
        Assert.Equal((0.0, 0.0), Shape(Rows(gdb)(0)))
    End Sub

    <Fact>
    Public Sub SpeedFilter_KeepsFixesUpToTheLimit()
        Dim fc = Fixes("speed", (0, 0, "2005-06-25 00:00", "3"), (1, 0, "2005-06-25 02:00", "3"), (3, 0, "2005-06-25 03:00", "3"), (3.5, 0, "2005-06-25 05:00", "3"))
        Filters.Calculate(fc, 0)
        ' The speeds are about 55.6, 222 and 27.8 km/h; the fix at x=1 is dropped, and the result
        ' class is named from the layer and the limit.
        Dim result = Filters.SpeedFilter(fc, 60)
        Assert.Equal("speed_Speed60", CType(result, IDataset).Name)
        Assert.Equal({0.0, 3.0, 3.5}, Rows(result).Select(Function(f) Shape(f).X))
        ' The first kept fix now measures to x=3, three degrees or about 333,585 m away, so
        ' Distance is calculated again after the fix is removed.
        Assert.InRange(CDbl(Value(Rows(result)(0), "Distance")), 333500.0, 333700.0)
    End Sub

    <Fact>
    Public Sub LCFilter_KeepsTheListedClasses()
        Dim fc = Fixes("lc", (0, 0, "2005-06-25 00:00", "3"), (1, 0, "2005-06-25 01:00", "1"), (2, 0, "2005-06-25 02:00", "2"), (3, 0, "2005-06-25 03:00", "B"))
        ' The classes are passed as a quoted, comma-separated list; fixes of class 1 and B are
        ' left out, and input order is kept.
        Dim result = Filters.LCFilter(fc, "'3','2'")
        Assert.Equal("lc_LC3", CType(result, IDataset).Name)
        Assert.Equal({"3", "2"}, Rows(result).Select(Function(f) CStr(Value(f, "LC"))))
    End Sub

    <Fact>
    Public Sub DASFilter_DropsASpike()
        Dim fc = Fixes("das", (0, 0, "2005-06-25 00:00", "3"), (2, 0, "2005-06-25 01:00", "3"), (0.1, 0, "2005-06-25 02:00", "3"),
                       (0.1, 0.1, "2005-06-25 03:00", "3"), (0.2, 0.1, "2005-06-25 04:00", "3"))
        Filters.Calculate(fc, 0)
        ' The last argument, 20000, appears as MD20 in the result name.
        Dim result = Filters.DASFilter(fc, 300, 1, 20000)
        Assert.Equal("das_MS300_SC1_MD20", CType(result, IDataset).Name)
        ' The fix at (2,0) jumps out and back between (0,0) and (0.1,0); only that spike is
        ' dropped.
        Assert.Equal({(0.0, 0.0), (0.1, 0.0), (0.1, 0.1), (0.2, 0.1)}, Rows(result).Select(AddressOf Shape))
    End Sub

    <Fact>
    Public Sub LCReport_CountsEachClassAndTheSum()
        Dim fc = Fixes("lcrep", (0, 0, "2005-06-25 00:00", "3"), (1, 0, "2005-06-25 01:00", "A"), (2, 0, "2005-06-25 02:00", "3"), (3, 0, "2005-06-25 03:00", "2"))
        Dim table As ITable = Reports.LCReport(fc)
        Assert.Equal("lcrep_LC_STATS", CType(table, IDataset).Name)
        ' Of 4 fixes, class 3 has 2 (50%), and 2 and A have 1 each (25%); a SUM row closes the
        ' table with 4 and 100.
        Assert.Equal({"3 2 50", "2 1 25", "A 1 25", "SUM 4 100"},
                     Rows(table).Select(Function(r) String.Join(" ", r.Value(1), r.Value(2), r.Value(3))))
    End Sub

    <Fact>
    Public Sub DayDistanceReport_SumsDistancePerGMTDay_InBothWorkspaceKinds()
        ' The same checks run on a shapefile workspace and on a personal geodatabase, since date
        ' handling can differ between the two.
        For Each ws As IFeatureWorkspace In {Workspace(), New AccessWorkspaceFactory().OpenFromFile(NewFolder() & ".mdb", 0)}
            Dim fc = FixesIn(ws, "days", (0, 0, "2005-06-25 10:00", "3"), (1, 0, "2005-06-25 12:00", "3"), (2, 0, "2005-06-26 09:00", "3"), (2, 1, "2005-06-26 10:00", "3"))
            Filters.Calculate(fc, 0)
            Dim table As ITable = Reports.DayDistanceReport(fc)
            Assert.Equal("days_DAYDIST_STATS", CType(table, IDataset).Name)
            Dim r = Rows(table)
            Assert.Equal({#6/25/2005#, #6/26/2005#}, r.Select(Function(row) CDate(row.Value(1))))
            ' With a zero offset, the GMT day equals the Argos day; 25 June sums the legs
            ' (0,0)→(1,0) and (1,0)→(2,0), about 222,390 m, so a leg counts on the day of its
            ' starting fix.
            Assert.InRange(CDbl(r(0).Value(2)), 222380.0, 222400.0)
            ' 26 June holds only the leg (2,0)→(2,1), about 111,195 m; the last fix adds 0.
            Assert.InRange(CDbl(r(1).Value(2)), 111190.0, 111200.0)
        Next
    End Sub

    <Fact>
    Public Sub BuildTrack_DrawsOnePolylineInDateOrderWithDistanceAsM_InBothWorkspaceKinds()
        For Each ws As IFeatureWorkspace In {Workspace(), New AccessWorkspaceFactory().OpenFromFile(NewFolder() & ".mdb", 0)}
            ' The fixes are stored out of time order, so the track must sort them by date and not
            ' by OID.
            Dim fc = FixesIn(ws, "trk", (2, 0, "2005-06-25 03:00", "3"), (0, 0, "2005-06-25 01:00", "3"), (1, 0, "2005-06-25 02:00", "3"))
            Filters.Calculate(fc, 0)

            Dim trackClass = Track.BuildTrack(fc)
            Assert.Equal("trk_track", CType(trackClass, IDataset).Name)
            Assert.Equal(esriGeometryType.esriGeometryPolyline, trackClass.ShapeType)
            Dim features = Rows(trackClass)
            Assert.Single(features)
            Dim line As IPointCollection = features(0).Shape
            Dim points = Enumerable.Range(0, line.PointCount).Select(Function(i) (line.Point(i).X, Math.Round(line.Point(i).M))).ToArray()
            ' M is the distance walked so far along the track: 0, then one degree, then two
            ' degrees.
            Assert.Equal({(0.0, 0.0), (1.0, 111193.0), (2.0, 222386.0)}, points)
        Next
    End Sub

    <Fact>
    Public Sub Jobs_RefuseALayerWithTooFewFixesOrAMissingField()
        Dim one = Fixes("one", (0, 0, "2005-06-25 01:00", "3"))
        Dim two = Fixes("two", (0, 0, "2005-06-25 01:00", "3"), (1, 0, "2005-06-25 02:00", "3"))
        Dim noTime = Fixes("notime", (0, 0, "2005-06-25 01:00", "3"), (1, 0, "2005-06-25 02:00", "3"))
        noTime.DeleteField(noTime.Fields.Field(noTime.FindField("ArgosTime")))
        Dim noSpeed = Fixes("nospeed", (0, 0, "2005-06-25 01:00", "3"), (1, 0, "2005-06-25 02:00", "3"))
        noSpeed.DeleteField(noSpeed.Fields.Field(noSpeed.FindField("Speed")))
        Dim empty = Fixes("empty")

        ' No answers are queued, so each message box the jobs show is closed, and its title and
        ' text are recorded in Seen.
        Using dialogs As New Dialogs()
            ' Calculate is called here without an offset, and a single fix is too few for it.
            Assert.False(Filters.Calculate(one))
            Assert.Null(Track.BuildTrack(one))
            Assert.False(Filters.Calculate(noTime))
            Assert.Null(Filters.SpeedFilter(noSpeed, 60))
            ' An empty class list makes the filter refuse a layer that otherwise has enough fixes.
            Assert.Null(Filters.LCFilter(two, ""))
            Assert.Null(Reports.LCReport(empty))
            ' Only these four layers appear, in call order, so the refusals for the one-fix layer
            ' show no message.
            Assert.Equal({"ARGOS-Tools: Layer notime is not valid", "ARGOS-Tools: Layer nospeed is not valid",
                          "ARGOS-Tools: Layer two is not valid", "ARGOS-Tools: Layer empty is not valid"}, dialogs.Seen)
        End Using
    End Sub
End Class
