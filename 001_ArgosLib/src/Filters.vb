' Derives movement fields for a track of point fixes stored in a feature class, and builds
' filtered copies of that track. Calculate walks the fixes in the order given by
' ArgosFeatureClass.GetSortFieldName. For each fix it writes the distance, hours, speed and
' azimuth of the leg to the next fix, the turn angle at the fix, and the GMT date and time when an
' offset is given. CheckAlternatives and ForceAC switch a fix between its two stored positions.
' SpeedFilter, LCFilter and DASFilter each export the kept fixes to a new feature class, then run
' CheckAlternatives and Calculate on it so its derived fields match its new neighbours.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.CartoUI

Public Class Filters
    ''' <summary>
    ''' The culture's short date pattern, read once when the class is first used; Calculate formats
    ''' the GMT date with it and parses it back, which keeps only the day.
    ''' </summary>
    Private Shared CultureDateFormat As String = System.Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.ShortDatePattern

    ''' <summary>
    ''' Returns False when the class has fewer than two fixes or lacks a date or time field;
    ''' otherwise fills the derived fields of each fix and returns True. GMTOffset is in hours and
    ''' may be fractional; -100 means leave GMTDate and GMTTime unwritten. With Editing True the
    ''' caller's edit session is used and none is opened or saved here.
    ''' </summary>
    Public Shared Function Calculate(ByVal pFeatureClass As IFeatureClass, Optional ByVal GMTOffset As Double = 0.0#, Optional ByVal Editing As Boolean = False) As Boolean
        Dim pDataset As IDataset
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeatureCursor1 As IFeatureCursor
        Dim pFeatureCursor2 As IFeatureCursor
        Dim pFeature As IFeature
        Dim pFeature1 As IFeature
        Dim pFeature2 As IFeature
        Dim pPoint2 As IPoint
        Dim pPoint1 As IPoint
        Dim pPoint As IPoint

        Dim Seg As Double
        Dim Angle As Double
        Dim DateIndex As Integer
        Dim TimeIndex As Integer
        Dim SysDate1 As Date, SysDate2 As Date
        Dim GMTDate As Date, T1 As Date, T2 As Date
        Dim strSysTime1 As String, strSysTime2 As String
        Dim DIF As TimeSpan
        Dim pWorkspaceEdit As IWorkspaceEdit
        Dim LastAngle As Double
        Dim ThreePointAngle As Double
        Dim Speed As Double
        Dim SpeedIndex As Integer
        Dim DifHours As Double
        Dim DeltaIndex As Integer
        Dim AzimuthIndex As Integer
        Dim AngleFieldIndex As Integer
        Dim GMTDateIndex As Integer
        Dim GMTTimeIndex As Integer
        Dim HoursDifIndex As Integer

        pDataset = pFeatureClass
        Calculate = False
        If pFeatureClass.FeatureCount(Nothing) < 2 Then Exit Function
        ' ArgosDate and ArgosTime are tried first, and DATE and TIME only when those are absent.
        DateIndex = pFeatureClass.FindField("ArgosDate")
        If DateIndex = -1 Then
            DateIndex = pFeatureClass.FindField("DATE")
        End If
        TimeIndex = pFeatureClass.FindField("ArgosTime")
        If TimeIndex = -1 Then
            TimeIndex = pFeatureClass.FindField("TIME")
        End If
        If (DateIndex = -1) Or (TimeIndex = -1) Then
            MsgBox("Layer " & pDataset.Name & " is not valid", MsgBoxStyle.Critical, "ARGOS-Tools")
            Exit Function
        End If
        ' Each output field is created when missing and its index looked up again after the add.
        GMTDateIndex = pFeatureClass.FindField("GMTDate")
        If GMTDateIndex = -1 Then
            ArgosFeatureClass.AddField(pFeatureClass, "GMTDate", "GMTDate", True, esriFieldType.esriFieldTypeDate, 8, 0, 0)
            GMTDateIndex = pFeatureClass.FindField("GMTDate")
        End If
        GMTTimeIndex = pFeatureClass.FindField("GMTTime")
        If GMTTimeIndex = -1 Then
            ArgosFeatureClass.AddField(pFeatureClass, "GMTTime", "GMTTime", True, esriFieldType.esriFieldTypeString, 8, 0, 0)
            GMTTimeIndex = pFeatureClass.FindField("GMTTime")
        End If
        HoursDifIndex = pFeatureClass.FindField("HoursDif")
        If HoursDifIndex = -1 Then
            ArgosFeatureClass.AddField(pFeatureClass, "HoursDif", "HoursDif", True, esriFieldType.esriFieldTypeDouble, 8, 0, 0)
            HoursDifIndex = pFeatureClass.FindField("HoursDif")
        End If
        DeltaIndex = pFeatureClass.FindField("Distance")
        If DeltaIndex = -1 Then
            ArgosFeatureClass.AddField(pFeatureClass, "Distance", "Distance", True, esriFieldType.esriFieldTypeDouble, 8, 0, 0)
            DeltaIndex = pFeatureClass.FindField("Distance")
        End If
        SpeedIndex = pFeatureClass.FindField("Speed")
        If SpeedIndex = -1 Then
            ArgosFeatureClass.AddField(pFeatureClass, "Speed", "Speed", True, esriFieldType.esriFieldTypeDouble, 8, 0, 0)
            SpeedIndex = pFeatureClass.FindField("Speed")
        End If
        AzimuthIndex = pFeatureClass.FindField("Azimuth")
        If AzimuthIndex = -1 Then
            ArgosFeatureClass.AddField(pFeatureClass, "Azimuth", "Azimuth", True, esriFieldType.esriFieldTypeDouble, 8, 0, 0)
            AzimuthIndex = pFeatureClass.FindField("Azimuth")
        End If
        AngleFieldIndex = pFeatureClass.FindField("Angle")
        If AngleFieldIndex = -1 Then
            ArgosFeatureClass.AddField(pFeatureClass, "Angle", "Angle", True, esriFieldType.esriFieldTypeDouble, 8, 0, 0)
            AngleFieldIndex = pFeatureClass.FindField("Angle")
        End If
        ' Three cursors are opened on the same sorted rows and kept one and two rows apart, so
        ' pFeature1, pFeature2 and pFeature hold fixes i, i+1 and i+2.
        Dim pTableSort As ITableSort
        pTableSort = New TableSort
        pTableSort.Table = pFeatureClass
        pTableSort.Fields = ArgosFeatureClass.GetSortFieldName(pFeatureClass)
        pTableSort.Sort(Nothing)
        pFeatureCursor = pTableSort.Rows
        pFeatureCursor1 = pTableSort.Rows
        pFeatureCursor2 = pTableSort.Rows

        LastAngle = 0.0#
        pWorkspaceEdit = pDataset.Workspace
        Dim CalculateLastAngle As Boolean = False
        ' pFeatureCursor1 starts level with pFeatureCursor and is advanced once more at the top of
        ' each pass; pFeatureCursor2 is moved two rows here and one more per pass, so on the first
        ' pass the three hold rows 1, 2 and 3.
        pFeature1 = pFeatureCursor.NextFeature
        pFeature2 = pFeatureCursor1.NextFeature
        pFeature = pFeatureCursor2.NextFeature
        pFeature = pFeatureCursor2.NextFeature
        If Not Editing Then
            pWorkspaceEdit.StartEditing(False)    'NoUndoRedo
            pWorkspaceEdit.StartEditOperation()
        End If
        While Not pFeature1 Is Nothing
            pPoint1 = pFeature1.ShapeCopy
            SysDate1 = pFeature1.Value(DateIndex)
            strSysTime1 = Trim(CStr(pFeature1.Value(TimeIndex)))
            ' The time text must hold hours, minutes and seconds at characters 1-2, 4-5 and the
            ' last two, as in 13:05:42, which makes T1 the fix date plus 13 h 5 min 42 s.
            T1 = SysDate1.AddHours(CInt(Left(strSysTime1, 2))).AddMinutes(CInt(Mid(strSysTime1, 4, 2))).AddSeconds(CInt(Right(strSysTime1, 2)))
            ' -100 is the value the filters pass to skip GMT fields. Int floors, so the offset
            ' splits into whole hours and a minute remainder: 5.5 gives 5 h + 30 min, and -3.5
            ' gives -4 h + 30 min, which is -3.5 h.
            If GMTOffset <> -100.0 Then
                GMTDate = T1.AddHours(Int(GMTOffset)).AddMinutes((GMTOffset - Int(GMTOffset)) * 60)
                Dim GMTTimeString As String = Format(GMTDate, "HH:mm:ss")
                ' The date is formatted without its time and parsed back, so GMTDate holds only
                ' the day while GMTTime keeps the clock time as text.
                pFeature1.Value(GMTDateIndex) = CDate(Format(GMTDate, CultureDateFormat))
                pFeature1.Value(GMTTimeIndex) = GMTTimeString
                pFeature1.Store()
            End If
            pFeature2 = pFeatureCursor1.NextFeature
            ' The last fix has no next one. Its Distance, HoursDif, Speed, Azimuth and Angle are
            ' cleared, so none is left from a layer it was copied from, and the loop ends.
            If pFeature2 Is Nothing Then
                pFeature1.Value(DeltaIndex) = DBNull.Value
                pFeature1.Value(HoursDifIndex) = DBNull.Value
                pFeature1.Value(SpeedIndex) = DBNull.Value
                pFeature1.Value(AzimuthIndex) = DBNull.Value
                pFeature1.Value(AngleFieldIndex) = DBNull.Value
                pFeature1.Store()
                Exit While
            End If
            pPoint2 = pFeature2.ShapeCopy
            SysDate2 = pFeature2.Value(DateIndex)
            strSysTime2 = Trim(CStr(pFeature2.Value(TimeIndex)))
            T2 = SysDate2.AddHours(CInt(Left(strSysTime2, 2))).AddMinutes(CInt(Mid(strSysTime2, 4, 2))).AddSeconds(CInt(Right(strSysTime2, 2)))
            DIF = T2.Subtract(T1)
            ' Seg is the great-circle distance in metres from fix i to fix i+1, with X as
            ' longitude and Y as latitude in degrees.
            Seg = CircleDistance(pPoint1.X, pPoint1.Y, pPoint2.X, pPoint2.Y)
            Angle = GetAngle(pPoint1, pPoint2)
            ' GetAngle measures counterclockwise from east; this turns it into a clockwise bearing
            ' from north. East 0 gives 90, north 90 gives 0, west 180 gives 270 and south 270
            ' gives 180.
            If Angle > 90 Then
                Angle = 450.0 - Angle
            Else
                Angle = 90.0 - Angle
            End If
            DifHours = DIF.TotalHours
            ' Two fixes with the same time would divide by zero, so their gap counts as one hour
            ' and Speed equals the distance in kilometres.
            If DifHours = 0.0 Then DifHours = 1.0
            ' Metres over hours divided by 1000 gives km/h: 36000 m in 2 h is 18 km/h.
            Speed = Seg / (1000.0 * DifHours)
            pFeature = pFeatureCursor2.NextFeature     'Adelanto un registro mas
            If Not pFeature Is Nothing Then
                pPoint = pFeature.ShapeCopy
                ' The angle is taken at fix i+1 (pPoint2) between the directions to fix i and fix
                ' i+2; it belongs to the next fix, so it is held in LastAngle for one pass.
                ThreePointAngle = GetAngle(pPoint1, pPoint, pPoint2)
            Else
                ' pFeature2 is the last fix, which has no turn; the turn at pFeature1 still waits
                ' in LastAngle and is written below.
                ThreePointAngle = 0.0#
            End If
            pFeature1.Value(DeltaIndex) = Seg
            pFeature1.Value(HoursDifIndex) = DifHours
            pFeature1.Value(SpeedIndex) = Speed
            pFeature1.Value(AzimuthIndex) = Angle
            ' The first fix has no earlier leg, so its Angle is 0; later fixes receive the turn
            ' computed on the pass before.
            If CalculateLastAngle Then
                pFeature1.Value(AngleFieldIndex) = LastAngle
            Else
                pFeature1.Value(AngleFieldIndex) = 0
            End If
            CalculateLastAngle = True
            LastAngle = ThreePointAngle
            pFeature1.Store()
            pFeature1 = pFeatureCursor.NextFeature()
        End While
        ' Only the session this call opened is stopped and saved.
        If Not Editing Then
            pWorkspaceEdit.StopEditOperation()
            pWorkspaceEdit.StopEditing(True)    'save
            pWorkspaceEdit = Nothing
        End If
        Return True
    End Function

    ''' <summary>
    ''' For each fix holding a second position in Long2/Lat2, compares how far the current shape and
    ''' the alternative lie from the next fix in sort order. It moves the fix to the nearer one,
    ''' swapping Long1/Lat1 with Long2/Lat2 so the unused position is kept. Passes repeat while any
    ''' swap happens, since a moved fix changes the comparison for the fix before it. Without the
    ''' four fields it shows a message and changes nothing.
    ''' </summary>
    Public Shared Sub CheckAlternatives(ByVal pFeatureClass As IFeatureClass, Optional ByVal Editing As Boolean = False)
        Dim pDataset As IDataset


        Dim pLatLon2 As IPoint
        Dim pFeature1 As IFeature
        Dim pFeature2 As IFeature
        Dim pGeometry2 As IPoint

        Dim Seg1 As Double
        Dim Seg2 As Double
        Dim Long2 As Double
        Dim Lat2 As Double
        Dim Contador As Byte
        Dim Modificar As Boolean
        Dim pWorkspaceEdit As IWorkspaceEdit
        Dim pSet As ISet
        Dim pFeatureEdit As IFeatureEdit
        Dim Lat1Index As Short
        Dim Lat2Index As Short
        Dim Long1Index As Short
        Dim Long2Index As Short

        pDataset = pFeatureClass
        If pFeatureClass.FindField("Long1") = -1 Or pFeatureClass.FindField("Lat1") = -1 _
          Or pFeatureClass.FindField("Long2") = -1 Or pFeatureClass.FindField("Lat2") = -1 Then
            MsgBox("Layer " & pDataset.Name & " is not valid", MsgBoxStyle.Critical, "ARGOS-Tools")
            Exit Sub
        End If
        Dim pTableSort As ITableSort
        pTableSort = New TableSort
        pTableSort.Table = pFeatureClass
        pTableSort.Fields = ArgosFeatureClass.GetSortFieldName(pFeatureClass)
        pTableSort.Sort(Nothing)


        pWorkspaceEdit = pDataset.Workspace
        Lat1Index = pFeatureClass.FindField("Lat1")
        Lat2Index = pFeatureClass.FindField("Lat2")
        Long1Index = pFeatureClass.FindField("Long1")
        Long2Index = pFeatureClass.FindField("Long2")
        If Not Editing Then
            pWorkspaceEdit.StartEditing(False)
            pWorkspaceEdit.StartEditOperation()
        End If
        Modificar = True
        While Modificar
            Dim pFeatureCursor As IFeatureCursor
            Dim pFeatureCursor1 As IFeatureCursor
            ' Each pass reopens two cursors on the sort made once before the loop; they start on
            ' the same row and pFeatureCursor1 is moved ahead inside the loop.
            pFeatureCursor = pTableSort.Rows
            pFeatureCursor1 = pTableSort.Rows
            pFeature1 = pFeatureCursor.NextFeature
            pFeature2 = pFeatureCursor1.NextFeature
            Modificar = False
            ' pSet collects fixes to delete in this pass; they are deleted only after both cursors
            ' have finished the pass.
            pSet = New SetClass
            While Not pFeature1 Is Nothing
                ' pFeatureCursor1 advances with every fix, so pFeature2 is always the row after
                ' pFeature1, whether or not pFeature1 has an alternative.
                pFeature2 = pFeatureCursor1.NextFeature
                If Not IsDBNull(pFeature1.Value(Long2Index)) And Not IsDBNull(pFeature1.Value(Lat2Index)) Then
                    pLatLon2 = pFeature1.ShapeCopy
                    Long2 = pFeature1.Value(Long2Index)
                    Lat2 = pFeature1.Value(Lat2Index)
                    ' The last fix has no next one to measure against, so the pass ends here.
                    If pFeature2 Is Nothing Then Exit While
                    pGeometry2 = pFeature2.ShapeCopy
                    Seg1 = CircleDistance(pLatLon2.X, pLatLon2.Y, pGeometry2.X, pGeometry2.Y)
                    Seg2 = CircleDistance(Long2, Lat2, pGeometry2.X, pGeometry2.Y)

                    ' A zero distance means the next fix lies exactly on one of this fix's two
                    ' positions; that next fix is then put in pSet to be deleted instead of being
                    ' compared.
                    If (Seg2 <> 0 And Seg1 <> 0) Then  'Hay interlocks
                        ' Only a strictly nearer alternative causes a swap, so on a tie the shape
                        ' stays; once a pass swaps nothing, Modificar stays False and the loop
                        ' ends.
                        If Seg2 < Seg1 Then
                            Modificar = True
                            pLatLon2.PutCoords(Long2, Lat2)
                            pFeature1.Shape = pLatLon2
                            pFeature1.Value(Long2Index) = pFeature1.Value(Long1Index)
                            pFeature1.Value(Lat2Index) = pFeature1.Value(Lat1Index)
                            pFeature1.Value(Long1Index) = Long2
                            pFeature1.Value(Lat1Index) = Lat2
                            pFeature1.Store()
                        End If
                    Else
                        pSet.Add(pFeature2)
                    End If
                End If
                pFeature1 = pFeatureCursor.NextFeature
            End While
            ' Contador counts passes; after the 101st pass the loop stops at this line, before
            ' that pass's pSet is deleted.
            Contador += 1
            If Contador > 100 Then Exit While
            pSet.Reset()
            ' DeleteSet is called on the set's first member and removes the features in the set;
            ' deletions do not set Modificar, so they alone do not start another pass.
            If pSet.Count > 0 Then
                pFeatureEdit = pSet.Next
                pFeatureEdit.DeleteSet(pSet)
            End If
        End While    'Not Modificar
        If Not Editing Then
            pWorkspaceEdit.StopEditOperation()
            pWorkspaceEdit.StopEditing(True)    'save
            pWorkspaceEdit = Nothing
        End If
    End Sub

    'No revisado
    Public Shared Sub ForceAC(ByVal pSelectionSet As ISelectionSet, ByVal pFeatureClass As IFeatureClass)
        Dim pDataset As IDataset
        Dim ptGeometry As IPoint
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeature As IFeature
        Dim X As Double
        Dim Y As Double
        Dim pWorkspaceEdit As IWorkspaceEdit
        pDataset = pFeatureClass
        pWorkspaceEdit = pDataset.Workspace
        ' Every selected fix with an alternative gets it as the shape, with no distance test, and
        ' Long1/Lat1 trade values with Long2/Lat2. This method always opens and saves its own edit
        ' session.
        pSelectionSet.Search(Nothing, False, pFeatureCursor)
        pFeature = pFeatureCursor.NextFeature
        pWorkspaceEdit.StartEditing(False)    'NoUndoRedo
        pWorkspaceEdit.StartEditOperation()
        While Not pFeature Is Nothing
            ' A fix without an alternative is left as it is, as CheckAlternatives leaves it.
            If Not IsDBNull(pFeature.Value(pFeatureClass.FindField("Long2"))) And Not IsDBNull(pFeature.Value(pFeatureClass.FindField("Lat2"))) Then
                ptGeometry = New PointClass
                ' X and Y are read before Long2/Lat2 are overwritten in the next lines, so the
                ' alternative survives the exchange.
                X = pFeature.Value(pFeatureClass.FindField("Long2"))
                Y = pFeature.Value(pFeatureClass.FindField("Lat2"))
                ptGeometry.PutCoords(X, Y)
                pFeature.Value(pFeatureClass.FindField("Long2")) = pFeature.Value(pFeatureClass.FindField("Long1"))
                pFeature.Value(pFeatureClass.FindField("Lat2")) = pFeature.Value(pFeatureClass.FindField("Lat1"))
                pFeature.Value(pFeatureClass.FindField("Long1")) = X
                pFeature.Value(pFeatureClass.FindField("Lat1")) = Y
                pFeature.Shape = ptGeometry
                pFeature.Store()
            End If
            pFeature = pFeatureCursor.NextFeature
        End While
        pWorkspaceEdit.StopEditOperation()
        pWorkspaceEdit.StopEditing(True)    'save
    End Sub

    ''' <summary>
    ''' Keeps fixes whose stored Speed is at most SpeedLimit and exports them to a new feature class
    ''' named after the layer and limit; a limit of 5 adds "_Speed5". Returns Nothing, with a
    ''' message, when the layer has under two fixes or no Speed field, and returns Nothing when no
    ''' fix passes.
    ''' </summary>
    Public Shared Function SpeedFilter(ByVal pFeatureClass As IFeatureClass, ByVal SpeedLimit As Double) As IFeatureClass
        Dim pDataset As IDataset
        Dim pQFilter As IQueryFilter
        Dim pSelectionSet As ISelectionSet
        Dim pNewFeatureClass As IFeatureClass

        pDataset = pFeatureClass
        If pFeatureClass.FeatureCount(Nothing) < 2 Or (pFeatureClass.FindField("Speed") = -1) Then
            MsgBox("Layer " & pDataset.Name & " is not valid", MsgBoxStyle.Critical, "ARGOS-Tools")
            Return Nothing
        End If

        pQFilter = New QueryFilter
        ' The limit is written with the invariant culture so the where clause gets a point as
        ' decimal separator, as in 2.5 rather than 2,5. In SQL a null Speed, as Calculate leaves
        ' on the last fix, does not satisfy the comparison.
        pQFilter.WhereClause = "Speed<=" & SpeedLimit.ToString(System.Globalization.CultureInfo.InvariantCulture)
        pSelectionSet = pFeatureClass.Select(pQFilter, esriSelectionType.esriSelectionTypeIDSet, _
                                                               esriSelectionOption.esriSelectionOptionNormal, pDataset.Workspace)
        If pSelectionSet.Count > 0 Then
            pNewFeatureClass = ArgosFeatureClass.ExportFeatureClass(pDataset.Name & "_Speed" & CStr(SpeedLimit), pFeatureClass, pSelectionSet, pDataset.Workspace)
            ' The exported fixes have new neighbours, so CheckAlternatives settles positions first
            ' and Calculate then recomputes Distance, Speed, Azimuth and Angle from the final
            ' shapes; -100 leaves the GMT fields unwritten. Each opens and saves its own edit
            ' session.
            CheckAlternatives(pNewFeatureClass, False)
            Calculate(pNewFeatureClass, -100.0, False)
            Return pNewFeatureClass
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Keeps fixes whose LC value is in sSortoutList, which is placed verbatim inside the IN list,
    ''' so it must already be valid SQL list text. An empty list, fewer than two fixes or no LC
    ''' field gives a message and Nothing.
    ''' </summary>
    Public Shared Function LCFilter(ByVal pFeatureClass As IFeatureClass, ByVal sSortoutList As String) As IFeatureClass
        Dim pDataset As IDataset
        Dim pQFilter As IQueryFilter
        Dim pSelectionSet As ISelectionSet
        Dim pNewFeatureClass As IFeatureClass

        pDataset = pFeatureClass

        If sSortoutList = "" Or pFeatureClass.FeatureCount(Nothing) < 2 Or pFeatureClass.FindField("LC") = -1 Then
            MsgBox("Layer " & pDataset.Name & " is not valid", MsgBoxStyle.Critical, "ARGOS-Tools")
            Return Nothing
        End If

        pQFilter = New QueryFilter
        pQFilter.WhereClause = "LC IN (" & sSortoutList & ")"
        pSelectionSet = pFeatureClass.Select(pQFilter, esriSelectionType.esriSelectionTypeIDSet, _
                                                esriSelectionOption.esriSelectionOptionNormal, pDataset.Workspace)
        If pSelectionSet.Count > 0 Then
            ' The name suffix is the list's second character: for a list beginning '3', it is
            ' "_LC3".
            pNewFeatureClass = ArgosFeatureClass.ExportFeatureClass(pDataset.Name & "_LC" & Mid(sSortoutList, 2, 1), pFeatureClass, pSelectionSet, pDataset.Workspace)
            ' Same follow-up as in SpeedFilter: positions are settled, then derived fields
            ' recomputed without writing GMT fields.
            CheckAlternatives(pNewFeatureClass, False)
            Calculate(pNewFeatureClass, -100.0, False)
            Return pNewFeatureClass
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Drops spike-like fixes. Fix i+1 is dropped when the leg into it is longer than Maxdist
    ''' metres and either its turn angle is below a threshold set by the shorter adjoining leg, or
    ''' the speed into or out of it exceeds MaxRate. Needs at least two fixes and the Distance,
    ''' Speed and Angle fields that Calculate writes; returns Nothing with a message otherwise.
    ''' </summary>
    Public Shared Function DASFilter(ByVal pFeatureClass As IFeatureClass, ByVal MaxRate As Double, ByVal RateCoef As Double, ByVal Maxdist As Double) As IFeatureClass
        Dim pDataset As IDataset
        Dim pSelectionSet As ISelectionSet
        Dim pNewFeatureClass As IFeatureClass

        Dim Dist2 As Double
        Dim Dist1 As Double
        Dim DeltaIndex As Integer
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeatureCursor1 As IFeatureCursor
        Dim pFeature1 As IFeature
        Dim pFeature2 As IFeature
        Dim pQFilter As IQueryFilter
        Dim Speed1 As Double
        Dim Speed2 As Double
        Dim SpeedIndex As Integer
        Dim AngleIndex As Integer
        Dim Angle2 As Double
        Dim MaxAngle As Double
        Dim TextoCapa As String

        pDataset = pFeatureClass

        If pFeatureClass.FeatureCount(Nothing) < 2 Or (pFeatureClass.FindField("Distance") = -1) Or (pFeatureClass.FindField("Speed") = -1) Or (pFeatureClass.FindField("Angle") = -1) Then
            MsgBox("Layer " & pDataset.Name & " is not valid", MsgBoxStyle.Critical, "ARGOS-Tools")
            Return Nothing
        End If

        Dim pTableSort As ITableSort
        pTableSort = New TableSort
        pTableSort.Table = pFeatureClass
        pTableSort.Fields = ArgosFeatureClass.GetSortFieldName(pFeatureClass)
        pTableSort.Sort(Nothing)
        pFeatureCursor = pTableSort.Rows
        pFeatureCursor1 = pTableSort.Rows

        pFeature1 = pFeatureCursor.NextFeature
        pFeature2 = pFeatureCursor1.NextFeature

        pQFilter = New QueryFilter
        ' esriSelectionOptionEmpty yields an empty set on this class, which is then filled only by
        ' the OIDs added below.
        pSelectionSet = pFeatureClass.Select(pQFilter, esriSelectionType.esriSelectionTypeIDSet, _
                                                                esriSelectionOption.esriSelectionOptionEmpty, pDataset.Workspace)
        DeltaIndex = pFeatureClass.FindField("Distance")
        SpeedIndex = pFeatureClass.FindField("Speed")
        AngleIndex = pFeatureClass.FindField("Angle")
        ' pFeature1 is fix i and pFeature2 fix i+1, and i+1 is added when it passes. The first
        ' fix has no leg into it to judge, so it is kept.
        pSelectionSet.Add(pFeature1.OID)
        ' pFeature1 moves one row per pass whether fix i+1 was kept or not, so each fix is judged
        ' against its neighbours in the input, not against the last kept fix.
        While Not pFeature2 Is Nothing
            pFeature2 = pFeatureCursor1.NextFeature
            If pFeature2 Is Nothing Then
                Exit While
            End If
            ' Calculate leaves the last fix's Distance null, so the loop stops there and that fix
            ' is not added.
            If IsDBNull(pFeature2.Value(DeltaIndex)) Then Exit While   'Si el ultimo esta interlockeda
            Dist1 = pFeature1.Value(DeltaIndex)
            Dist2 = pFeature2.Value(DeltaIndex)
            Speed1 = pFeature1.Value(SpeedIndex)
            Speed2 = pFeature2.Value(SpeedIndex)
            Angle2 = pFeature2.Value(AngleIndex)
            ' With RateCoef 10 and a shorter leg of 1000 m, ln 1000 is about 6.91, so MaxAngle is
            ' about 94.1 degrees. A zero leg makes Log return negative infinity.
            MaxAngle = RateCoef * System.Math.Log(System.Math.Min(Dist1, Dist2)) + 25.0
            ' Dist1 is the leg from fix i to i+1, Speed1 that leg's speed, Speed2 the leg leaving
            ' i+1, and Angle2 the turn at i+1. A fix is kept whenever the leg into it is at most
            ' Maxdist, whatever its angle and speeds.
            If Not (((Angle2 < MaxAngle Or Speed1 > MaxRate Or Speed2 > MaxRate) And Dist1 > Maxdist)) Then
                pSelectionSet.Add(pFeature2.OID)
            End If
            pFeature1 = pFeatureCursor.NextFeature
        End While
        If pSelectionSet.Count > 0 Then
            ' Maxdist is shown in km: MaxRate 10, RateCoef 25 and Maxdist 5000 add
            ' "_MS10_SC25_MD5".
            TextoCapa = pDataset.Name & "_MS" & CStr(MaxRate) & "_SC" & CStr(RateCoef) & "_MD" & CStr(Maxdist / 1000.0)
            pNewFeatureClass = ArgosFeatureClass.ExportFeatureClass(TextoCapa, pFeatureClass, pSelectionSet, pDataset.Workspace)
            CheckAlternatives(pNewFeatureClass, False)
            Calculate(pNewFeatureClass, -100.0, False)
            DASFilter = pNewFeatureClass
        End If
    End Function

    ''' <summary>
    ''' With two points, returns the direction of the line from pPtFrom to pPtTo in degrees,
    ''' counterclockwise from the positive X axis and folded into 0-360, so -90 becomes 270. With
    ''' pPtThrough, returns the absolute angle in degrees at pPtThrough between the directions to
    ''' pPtFrom and pPtTo.
    ''' </summary>
    Private Shared Function GetAngle(ByVal pPtFrom As IPoint, ByVal pPtTo As IPoint, Optional ByVal pPtThrough As IPoint = Nothing) As Double
        'Devuelve el angulo en grados
        'from http://edndoc.esri.com/arcobjects/9.2/VB/01ea7f64-1762-480c-8a8c-e8f45908e932.htm
        'and http://edndoc.esri.com/arcobjects/9.2/VB/e4194253-d576-4196-9b6e-20df23e1f51e.htm
        Dim pConstrucAngle As IConstructAngle
        pConstrucAngle = New GeometryEnvironment

        If pPtThrough Is Nothing Then
            Dim pLine As ILine
            pLine = New Line
            pLine.PutCoords(pPtFrom, pPtTo)
            GetAngle = pConstrucAngle.ConstructLine(pLine) * 180 / System.Math.PI
            If GetAngle < 0 Then
                GetAngle = 360 + GetAngle
            End If
        Else
            GetAngle = System.Math.Abs((pConstrucAngle.ConstructThreePoint(pPtFrom, pPtThrough, pPtTo) * 180 / System.Math.PI))
        End If
    End Function

    ''' <summary>
    ''' Returns the great-circle distance in metres between two longitude/latitude points in
    ''' degrees, on a sphere of circumference 40030218 m. C is the cosine of the central angle from
    ''' the spherical law of cosines, built from colatitudes (90 minus latitude) and the absolute
    ''' longitude gap. Any exception yields 0.
    ''' </summary>
    Private Shared Function CircleDistance(ByVal dXO As Double, ByVal dYO As Double, _
                                ByVal dXD As Double, ByVal dYD As Double) As Double
        Dim ArcAngle As Double
        Dim Fraction As Double
        Dim C As Double
        Dim PRECC_O As Double, PRECC_D As Double
        Dim DELTA_X As Double
        Dim DELTA_X_Precc As Double 'Valor absoluto de delta_X
        Dim DistAproxL1L2 As Double
        Try
            PRECC_O = 90.0 - dYO
            PRECC_D = 90.0 - dYD
            DELTA_X = dXO - dXD
            DELTA_X_Precc = 0.0
            If DELTA_X < 0.0 Then
                DELTA_X_Precc = DELTA_X * -1.0
            Else
                DELTA_X_Precc = DELTA_X
            End If
            ' 57.295779518 is degrees per radian.
            PRECC_O = PRECC_O / 57.295779518
            PRECC_D = PRECC_D / 57.295779518
            DELTA_X_Precc = DELTA_X_Precc / 57.295779518
            C = System.Math.Cos(PRECC_O) * System.Math.Cos(PRECC_D) + System.Math.Sin(PRECC_O) * System.Math.Sin(PRECC_D) * System.Math.Cos(DELTA_X_Precc)
            ' C of exactly 1 (same point) and -1 (opposite points) are set directly, since sqrt(1
            ' - C^2) is zero there. Otherwise ArcAngle is acos(C), and its fraction of a full turn
            ' times the circumference gives metres. Two equator points 1 degree apart give
            ' ArcAngle about 0.017453 and about 111195 m.
            Select Case C
                Case 1.0
                    DistAproxL1L2 = 0.0
                Case -1.0
                    DistAproxL1L2 = 20015109.0
                Case Else
                    ' Abs keeps the square root real when rounding pushes C slightly above 1 or
                    ' below -1.
                    ArcAngle = 1.570796 - System.Math.Atan(C / System.Math.Sqrt(System.Math.Abs(1.0 - C ^ 2)))
                    Fraction = ArcAngle / 6.2831853
                    DistAproxL1L2 = 40030218.0 * Fraction
            End Select
            ' 1.570796 is a little under pi/2, so near-identical points can give a slightly
            ' negative result, which is clamped to 0 here.
            If DistAproxL1L2 < 0.0 Then
                DistAproxL1L2 = 0.0
            End If
        Catch ex As Exception
            DistAproxL1L2 = 0
        End Try
        CircleDistance = DistAproxL1L2
    End Function
End Class
