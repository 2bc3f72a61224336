' Reads satellite-tracking position files in three text layouts (DIA listings, captured terminal
' sessions and delimited CSV tables) and turns each record into a point feature in a personal
' geodatabase or a shapefile folder. Every public import follows the same path: pick a workspace
' factory from the catalog path, create a point class named after the input file, insert all
' features inside one edit session, then pass the class to Sort, which copies it into a sorted
' class under the same name, and to Stratification, which splits it into one class per PTT value
' and adds those to the caller's collection. CleanNulls and CorrectDate are shared token and date
' helpers.
Imports System.IO
Imports System.Globalization

Public Class FileImport
    ''' <summary>
    ''' Shared by all three importers; the readers also pass True for byte-order-mark detection, so
    ''' a file that starts with a BOM is decoded by that mark instead of this system default code
    ''' page.
    ''' </summary>
    Private Shared fileEncoding As System.Text.Encoding = System.Text.Encoding.Default
    ' used to import the ARGOS file with the original format from CLS
    'This normally imports in the temp_working catalog, then saved via a copy function in the defined working catalog
    Public Shared Sub ImportDIA(ByRef FeatureClassCollection As Collection, ByVal FileName As String, ByVal WorkingCatalog As String)
        ' FileShare.Read lets other readers keep the file open while it is imported.
        Dim objStreamVar As New System.IO.FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim vRecordType As String
        Dim vRecordArray() As String
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim vDate As Date
        Dim vFileNumber As Integer
        Dim vOption As String
        Dim vNS1 As String
        Dim vSigLat As Double
        Dim vLC As String
        Dim vIQ As String
        Dim vSigLon As Double
        Dim vEW1 As String
        Dim vSrcLat As Double
        Dim vSrcLon As Double
        Dim vLat1 As String
        Dim vLon1 As String
        Dim vNBMessages As String
        Dim vARGOSAltcode As String
        Dim vRaw_14To8_HDOP As String
        Dim vRaw_16To8_NpreCount As String
        Dim vRaw_18To8_NpostCount As String
        Dim vARGOSTime As String
        Dim vXMIT As String
        Dim vx1 As Short
        Dim vx2 As Short
        Dim vx3 As Short
        Dim vx4 As Short
        Dim vARGOSDate As String
        Dim MyPointFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pWorkspaceEdit As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit
        Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim CheckQualities As Boolean
        Dim objReaderVar As New System.IO.StreamReader(objStreamVar, fileEncoding, True)
        CheckQualities = False

        ' A catalog path containing ".mdb" after its first character opens as a personal
        ' geodatabase; any other path is treated as a shapefile folder.
        If WorkingCatalog.IndexOf(".mdb") > 0 Then
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
        Else
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
        End If
        pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(WorkingCatalog, 0)

        ' Priming read: the loop tests this line, its last statement fetches each later line, and
        ' record parsing inside the loop consumes its own follow-on lines.
        vRecordType = objReaderVar.ReadLine()

        'Creating an ARGOS Point FeatureClass
        MyPointFeatureClass = ArgosFeatureClass.CreateFeatureClass(pFeatureWorkspace, System.IO.Path.GetFileNameWithoutExtension(FileName), False)
        pDataset = CType(MyPointFeatureClass, ESRI.ArcGIS.Geodatabase.IDataset)
        pWorkspaceEdit = CType(pDataset.Workspace, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)
        ' Editing with undo enabled and a single edit operation wrap every insert for the file;
        ' both are closed and saved only after the whole file has been read.
        pWorkspaceEdit.StartEditing(True)
        pWorkspaceEdit.StartEditOperation()

        While Not vRecordType Is Nothing
            ' Case-sensitive substring match, so any line containing "Date" starts a record.
            ' CheckQualities is reset here, so the check below is always entered.
            If vRecordType.IndexOf("Date") <> -1 Then
                CheckQualities = False
                vRecordType = vRecordType.Trim()
                ' Runs of spaces give empty tokens; CleanNulls removes them so positions count
                ' only real fields, e.g. "123   45" splits to {"123", "", "", "45"} and is cleaned
                ' to {"123", "45"}.
                vRecordArray = vRecordType.Split(New Char() {" "c})
                CleanNulls(vRecordArray)
                ' The Object-to-Integer conversion is implicit; a non-numeric first token raises
                ' an exception that propagates to the caller.
                vFileNumber = vRecordArray.GetValue(0)
                vDate = CorrectDate(vRecordArray.GetValue(3)) ' adapt for different Language Settings
                vOption = vRecordArray.GetValue(4)

                If CheckQualities = False Then
                    vLC = vRecordArray.GetValue(7)
                    vIQ = vRecordArray.GetValue(10)

                    vRecordType = objReaderVar.ReadLine()
                    If vRecordType = "" Then vRecordType = objReaderVar.ReadLine() 'condition to correct the problem with empty lines in the observations in SI files
                    vRecordType = vRecordType.Trim(New Char() {" "c}) 'condition to delete leading whitespace in observations in SI files
                    vRecordArray = vRecordType.Split(New Char() {" "c})
                    CleanNulls(vRecordArray)

                    ' Positions 2 and 5 hold the first solution, 8 and 11 the second; each value
                    ' ends in a hemisphere letter, e.g. "45.123N".
                    vLat1 = vRecordArray.GetValue(2)
                    vLon1 = vRecordArray.GetValue(5)
                    vNS1 = vRecordArray.GetValue(8)
                    vEW1 = vRecordArray.GetValue(11)

                    ' Only the first latitude's first character is tested; a leading "?" marks an
                    ' unknown position and flags the record for skipping.
                    If Not Left(vLat1, 1) = "?" Then

                        ' The last character is cut off before conversion: "12.500S" gives 12.5,
                        ' then negated to -12.5. CDbl uses the current culture's decimal
                        ' separator.
                        vSigLat = CDbl(Left(vLat1, vLat1.Length - 1))
                        If Right(vLat1, 1) = "S" Then vSigLat = -vSigLat
                        vSigLon = CDbl(Left(vLon1, vLon1.Length - 1))
                        If Right(vLon1, 1) = "W" Then vSigLon = -vSigLon
                    Else
                        CheckQualities = True
                    End If

                    If Not Left(vNS1, 1) = "?" Then
                        vSrcLat = CDbl(Left(vNS1, vNS1.Length - 1))
                        If Right(vNS1, 1) = "S" Then vSrcLat = -vSrcLat
                        vSrcLon = CDbl(Left(vEW1, vEW1.Length - 1))
                        If Right(vEW1, 1) = "W" Then vSrcLon = -vSrcLon
                    Else
                        CheckQualities = True
                    End If

                    ' Four more lines follow, each read the same way; their values are stored as
                    ' text except the last line's four small integers.
                    If CheckQualities = False Then
                        vRecordType = objReaderVar.ReadLine()
                        If vRecordType = "" Then vRecordType = objReaderVar.ReadLine() 'condition to correct the problem with empty lines in the observations in SI files
                        vRecordArray = vRecordType.Split(New Char() {" "c})
                        CleanNulls(vRecordArray)
                        vARGOSTime = vRecordArray.GetValue(3)
                        vRaw_16To8_NpreCount = vRecordArray.GetValue(7)
                        vXMIT = vRecordArray.GetValue(11)


                        vRecordType = objReaderVar.ReadLine()
                        If vRecordType = "" Then vRecordType = objReaderVar.ReadLine() 'condition to correct the problem with empty lines in the observations in SI files
                        vRecordArray = vRecordType.Split(New Char() {" "c})
                        CleanNulls(vRecordArray)

                        'If Altcode NO is containing a ? then Altcode is found at index 7 else the Altcode is situated at index 6 (example: u_6008.dia)
                        vRaw_14To8_HDOP = vRecordArray.GetValue(3)

                        If vRaw_14To8_HDOP = "?" Then
                            vARGOSAltcode = vRecordArray.GetValue(7)
                        Else
                            vARGOSAltcode = vRecordArray.GetValue(6)
                        End If

                        vRecordType = objReaderVar.ReadLine()
                        If vRecordType = "" Then vRecordType = objReaderVar.ReadLine() 'condition to correct the problem with empty lines in the observations in SI files
                        vRecordArray = vRecordType.Split(New Char() {" "c})
                        CleanNulls(vRecordArray)
                        vNBMessages = vRecordArray.GetValue(3)
                        vRaw_18To8_NpostCount = vRecordArray.GetValue(4)
                        vARGOSDate = vRecordArray.GetValue(8)

                        vRecordType = objReaderVar.ReadLine()
                        If vRecordType = "" Then vRecordType = objReaderVar.ReadLine() 'condition to correct the problem with empty lines in the observations in SI files
                        vRecordArray = vRecordType.Split(New Char() {" "c})
                        CleanNulls(vRecordArray)
                        ' Each of the last four tokens defaults to 0 when it is missing (index out
                        ' of range) or not convertible to Short, so a short or malformed final
                        ' line still yields a feature.
                        Try
                            vx1 = vRecordArray.GetValue(0) 'Q_MESS_95_ORIGINAL
                        Catch ex As Exception
                            vx1 = 0
                        End Try
                        Try
                            vx2 = vRecordArray.GetValue(1) 'TIME_SHIFT
                        Catch ex As Exception
                            vx2 = 0
                        End Try
                        Try
                            vx3 = vRecordArray.GetValue(2) 'EST_ALT_D1
                        Catch ex As Exception
                            vx3 = 0
                        End Try
                        Try
                            vx4 = vRecordArray.GetValue(3) 'EST_ALT_D2
                        Catch ex As Exception
                            vx4 = 0
                        End Try
                        ' The geometry uses the first solution; the second solution is kept only
                        ' as attributes.
                        Dim vPoint As New ESRI.ArcGIS.Geometry.Point
                        vPoint.X = vSigLon
                        vPoint.Y = vSigLat

                        ' Values are assigned by field position, so indices 2 to 22 must match the
                        ' layout ArgosFeatureClass.CreateFeatureClass builds for the False flag;
                        ' indices 0 and 1 are not written here.
                        pFeature = MyPointFeatureClass.CreateFeature
                        pFeature.Shape = vPoint
                        pFeature.Value(2) = vFileNumber
                        pFeature.Value(3) = vDate
                        pFeature.Value(4) = vOption
                        pFeature.Value(5) = vLC
                        pFeature.Value(6) = vIQ
                        pFeature.Value(7) = vSigLat
                        pFeature.Value(8) = vSigLon
                        pFeature.Value(9) = vSrcLat
                        pFeature.Value(10) = vSrcLon
                        pFeature.Value(11) = vARGOSTime
                        pFeature.Value(12) = vRaw_16To8_NpreCount
                        pFeature.Value(13) = vXMIT
                        pFeature.Value(14) = vRaw_14To8_HDOP
                        pFeature.Value(15) = vARGOSAltcode
                        pFeature.Value(16) = vNBMessages
                        pFeature.Value(17) = vRaw_18To8_NpostCount
                        pFeature.Value(18) = vARGOSDate
                        pFeature.Value(19) = vx1
                        pFeature.Value(20) = vx2
                        pFeature.Value(21) = vx3
                        pFeature.Value(22) = vx4
                        pFeature.Store()

                    End If
                End If
            End If
            ' Advances past the last line consumed by the record, or past a non-header line.
            vRecordType = objReaderVar.ReadLine()
        End While

        ' Ends the edit operation and the session, saving every stored feature at once.
        pWorkspaceEdit.StopEditOperation()
        pWorkspaceEdit.StopEditing(True)
        objReaderVar.Close()

        'Sorting by PTT and Date
        Dim pSortedFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        ' Sort deletes the unsorted class and returns its sorted copy under the same name;
        ' Stratification then deletes that copy too, leaving the per-PTT classes in the
        ' collection.
        pSortedFeatureClass = Sort(MyPointFeatureClass)
        'Creation of a FeatureClass for each combination of ARGOS File in each Stratum
        Stratification(FeatureClassCollection, pSortedFeatureClass)
    End Sub
    ''' <summary>
    ''' Runs two passes: it first filters the raw session capture into a temporary file, keeping
    ''' only lines that look like data, then parses that file. A record starts at any line
    ''' containing "/"; a line of four integers, then either a "msgs" line with its follow-on line
    ''' or nothing more, supply the rest. The day of year in the header becomes a date with
    ''' CurrentYear as the year.
    ''' </summary>
    Public Shared Sub ImportTELNET(ByRef FeatureClassCollection As Collection, ByVal FileName As String, ByVal WorkingCatalog As String, ByVal CurrentYear As String)
        Dim vChar As String
        ' A line containing any of these markers, compared case-insensitively as substrings, is
        ' discarded; short markers such as "or" and "end" therefore drop every line containing
        ' those letters anywhere, and the Space(80) entry drops lines holding a run of 80 spaces.
        Dim vDroppedIDArray() As String = {"PRV", "ARGOS", "EXIT", "shut", "DO NOT", "Unknown", "LIST", "LOGOUT", "LOFO", "QUIT", "ERROR", "LOGOFF", "HELP", "Display", "Provide", "---", "syntax", "or", "comm", "message", "update", "program", "end", "example", "OpenVMS", "Username", "Password", "LOGIN", "prog", Space(80), "/?"}
        Dim objStreamVar As System.IO.FileStream
        Dim objReaderVar As System.IO.StreamReader
        Dim objStreamVar2 As System.IO.FileStream
        Dim objWriterVar2 As System.IO.StreamWriter
        Dim vRecordType As String
        Dim vStorePosition As Boolean
        Dim vRecordTypeDummy() As String
        Dim CheckQualities As Boolean
        Dim vDroppedDataIndicator As Boolean
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim vDate As Date
        Dim vStartDate As Date
        Dim vOption As String
        Dim vNS1, vARGOSAltcode, vNS2, vEW2, vEW1 As String
        Dim vSigLat As String
        Dim vSigLon As String
        Dim vSrcLat As Double
        Dim vSrcLon As Double
        Dim vLat2 As Double
        Dim vLon2 As Double
        Dim vLat1, vLon1, vLC As String
        Dim vARGOSDate, vARGOSTime As String
        Dim vx1 As Short
        Dim vx2 As Short
        Dim vx3 As Short
        Dim vx4 As Short
        Dim vXMIT As String
        Dim vCleanFileName As String
        Dim vFileNumber As Integer
        Dim MyPointFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pWorkspaceEdit As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit
        Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory

        ' Fixed name in the user's temp folder; any copy left from an earlier run is deleted
        ' first, and a missing file is ignored.
        vCleanFileName = Environ("Temp") & "\tmptelnet.tmp"
        Try
            Kill(vCleanFileName)
        Catch ex As Exception
        End Try

        'Cleaning telnet file
        objStreamVar = New System.IO.FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        objReaderVar = New System.IO.StreamReader(objStreamVar, fileEncoding, True)
        objStreamVar2 = New System.IO.FileStream(vCleanFileName, FileMode.Create, FileAccess.Write, FileShare.Write)
        objWriterVar2 = New System.IO.StreamWriter(objStreamVar2, fileEncoding)

        vRecordType = objReaderVar.ReadLine()
        ' Becomes False for the rest of the file once any raw line, kept or dropped, contains
        ' "msgs"; the second pass then stores records lacking a msgs line only when no such line
        ' exists anywhere in the file.
        Dim vInteresting As Boolean = True
        While Not vRecordType Is Nothing
            ' A line is kept only if it is not empty, " " or "/" and matches none of the markers.
            vDroppedDataIndicator = True
            If vRecordType.IndexOf("msgs") <> -1 Then vInteresting = False
            If Not vRecordType = "" And Not vRecordType = " " And Not vRecordType = "/" Then
                For Each vChar In vDroppedIDArray
                    Dim vToCheck As String
                    vToCheck = UCase(vRecordType)
                    If Not vToCheck.IndexOf(UCase(vChar)) = -1 Then
                        vDroppedDataIndicator = False
                        Exit For
                    End If
                Next
            Else
                vDroppedDataIndicator = False
            End If
            If vDroppedDataIndicator = True Then
                objWriterVar2.WriteLine(vRecordType)
            End If
            vRecordType = objReaderVar.ReadLine()
        End While
        ' Both streams are closed so the temporary file is flushed and can be reopened for
        ' reading.
        objReaderVar.Close()
        objWriterVar2.Close()

        ' The second pass reads the filtered copy with the same encoding.
        objStreamVar = New System.IO.FileStream(vCleanFileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        objReaderVar = New System.IO.StreamReader(objStreamVar, fileEncoding, True)

        'Creating an ARGOS Point FeatureClass
        If WorkingCatalog.IndexOf(".mdb") > 0 Then
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
        Else
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
        End If

        pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(WorkingCatalog, 0)

        MyPointFeatureClass = ArgosFeatureClass.CreateFeatureClass(pFeatureWorkspace, System.IO.Path.GetFileNameWithoutExtension(FileName), False)
        pDataset = CType(MyPointFeatureClass, ESRI.ArcGIS.Geodatabase.IDataset)
        pWorkspaceEdit = CType(pDataset.Workspace, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)
        pWorkspaceEdit.StartEditing(True)
        pWorkspaceEdit.StartEditOperation()

        vRecordType = objReaderVar.ReadLine()

        While Not vRecordType Is Nothing
            ' Header lines are recognised by a "/" anywhere; other lines are skipped unless a
            ' record branch consumes them.
            If vRecordType.IndexOf("/") <> -1 Then
                CheckQualities = False
                vStorePosition = True
                vRecordType = vRecordType.Trim 'Remove leading and trailing spaces
                ' Splitting also on "/" and "Z" separates the day and time: a header such as
                ' "12345 45.123N 12.456E 2 123/1435Z" yields tokens 12345, 45.123N, 12.456E, 2,
                ' 123, 1435.
                vRecordTypeDummy = vRecordType.Split(New Char() {" "c, "/"c, "Z"c})
                CleanNulls(vRecordTypeDummy)
                ' Headers whose second token contains "No" carry no position and are passed over.
                If Not CStr(vRecordTypeDummy.GetValue(1)).IndexOf("No") <> -1 Then
                    vFileNumber = vRecordTypeDummy.GetValue(0)
                    vSigLat = vRecordTypeDummy.GetValue(1)
                    vSigLon = vRecordTypeDummy.GetValue(2)
                    vOption = vRecordTypeDummy.GetValue(3)
                    ' "01.01." plus the year is parsed by CDate under the current culture, then
                    ' the day-of-year token less one is added: day 32 gives 1 February.
                    vStartDate = CDate("01.01." & CurrentYear)
                    vDate = vStartDate.AddDays(CInt(vRecordTypeDummy.GetValue(4)) - 1)
                    vARGOSTime = vRecordTypeDummy.GetValue(5)
                    ' Keeps the first two and last two characters, so "1435" becomes "14:35:00";
                    ' the token is expected to have four digits.
                    vARGOSTime = Left(vARGOSTime, 2) & ":" & Right(vARGOSTime, 2) & ":00"

                    If CheckQualities = False Then
                        ' "?" or "No" in the latitude text flags the record, so nothing further is
                        ' read for it.
                        If vSigLat.IndexOf("?") = -1 And vSigLat.IndexOf("No") = -1 Then 'correction added if NO DATA is found
                            vSrcLat = CDbl(Left(vSigLat, vSigLat.Length - 1))
                            If Right(vSigLat, 1) = "S" Then vSrcLat = -vSrcLat
                            vSrcLon = CDbl(Left(vSigLon, vSigLon.Length - 1))
                            If Right(vSigLon, 1) = "W" Then vSrcLon = -vSrcLon
                        Else
                            CheckQualities = True
                        End If
                        If CheckQualities = False Then
                            ' Splitting on ")" as well drops the closing bracket; token 0 is
                            ' skipped and tokens 1 to 4 convert implicitly to Short, raising an
                            ' exception on non-numeric text.
                            vRecordType = objReaderVar.ReadLine()
                            vRecordTypeDummy = vRecordType.Split(New Char() {" "c, ")"c})
                            CleanNulls(vRecordTypeDummy)
                            vx1 = vRecordTypeDummy.GetValue(1)
                            vx2 = vRecordTypeDummy.GetValue(2)
                            vx3 = vRecordTypeDummy.GetValue(3)
                            vx4 = vRecordTypeDummy.GetValue(4)

                            vRecordType = objReaderVar.ReadLine()
                            vRecordTypeDummy = vRecordType.Split(New Char() {" "c, "/"c, "Z"c})
                            CleanNulls(vRecordTypeDummy)
                            ' A "msgs" line supplies the altitude code, the first solution's text
                            ' values and the location class, and is followed by a line whose
                            ' tokens 5 and 7 hold the second solution's latitude and longitude
                            ' with hemisphere letters.
                            If vRecordTypeDummy.GetValue(1) = "msgs" Then
                                vARGOSAltcode = vRecordTypeDummy.GetValue(0)
                                vLat1 = vRecordTypeDummy.GetValue(4)
                                vLon1 = vRecordTypeDummy.GetValue(6)
                                vLC = vRecordTypeDummy.GetValue(9)

                                vRecordType = objReaderVar.ReadLine()
                                vRecordTypeDummy = vRecordType.Split(New Char() {" "c})
                                CleanNulls(vRecordTypeDummy)
                                ' Whatever the variable names suggest, these two tokens are parsed
                                ' as latitude and longitude below.
                                vXMIT = vRecordTypeDummy.GetValue(5)
                                vARGOSDate = vRecordTypeDummy.GetValue(7)

                                'suppressing the !: out of longitude and latitude in the personal gdb and the shapefile
                                If vXMIT.IndexOf("?") = -1 Then 'insert if condition to solve the problem of missing avisofile
                                    vLat2 = CDbl(Left(vXMIT, vXMIT.Length - 1))
                                    If Right(vXMIT, 1) = "S" Then vLat2 = -vLat2
                                    vLon2 = CDbl(Left(vARGOSDate, vARGOSDate.Length - 1))
                                    If Right(vARGOSDate, 1) = "W" Then vLon2 = -vLon2
                                Else
                                    CheckQualities = True
                                End If
                            Else
                                ' Without a msgs line, a record is still stored when the file had
                                ' no msgs lines at all; text fields become "none" and the second
                                ' solution repeats the first.
                                If vInteresting = True And CheckQualities = False Then
                                    CheckQualities = False
                                    vLC = "none"
                                    vARGOSAltcode = "none"
                                    vLat1 = "none"
                                    vNS1 = "none"
                                    vNS2 = "none"
                                    vEW2 = "none"
                                    vLon1 = "none"
                                    'vSigLat and vSigLon are read from the file
                                    vLat2 = vSrcLat
                                    vLon2 = vSrcLon
                                Else
                                    ' Otherwise the record is skipped and the line just read is
                                    ' not consumed: clearing vStorePosition makes the loop test it
                                    ' again as a possible header, so a following record is not
                                    ' lost.
                                    CheckQualities = True
                                    vStorePosition = False
                                End If
                            End If

                            ' A record with an unknown second solution, or with no msgs line in a file
                            ' that has them, is not stored.
                            If CheckQualities = False Then
                                Dim vType As String = "none"
                                vNS1 = "none"
                                vNS2 = "none"
                                vEW2 = "none"
                                vEW1 = "none"
                                ' Geometry comes from the header coordinates.
                                Dim vPoint As New ESRI.ArcGIS.Geometry.Point
                                vPoint.X = vSrcLon
                                vPoint.Y = vSrcLat

                                ' Values are assigned by field position; these positions must
                                ' match the class created above.
                                pFeature = MyPointFeatureClass.CreateFeature
                                pFeature.Shape = vPoint
                                pFeature.Value(2) = vFileNumber
                                pFeature.Value(3) = vDate
                                pFeature.Value(4) = vARGOSTime
                                pFeature.Value(5) = vOption
                                pFeature.Value(6) = vLC
                                pFeature.Value(7) = vSrcLat
                                pFeature.Value(8) = vSrcLon
                                pFeature.Value(9) = vLat2
                                pFeature.Value(10) = vLon2
                                pFeature.Value(11) = vARGOSAltcode
                                pFeature.Value(12) = vType
                                pFeature.Value(13) = vLat1
                                pFeature.Value(14) = vNS1
                                pFeature.Value(15) = vNS2
                                pFeature.Value(16) = vEW2
                                pFeature.Value(17) = vLon1
                                pFeature.Value(18) = vEW1
                                pFeature.Value(19) = vx1
                                pFeature.Value(20) = vx2
                                pFeature.Value(21) = vx3
                                pFeature.Value(22) = vx4
                                pFeature.Store()
                            End If

                        End If
                    End If
                End If
            End If
            ' Reads the next line unless the current one was left for re-examination, in which
            ' case only the flag is reset.
            If vStorePosition Then
                vRecordType = objReaderVar.ReadLine()
            Else
                vStorePosition = True
            End If
        End While

        pWorkspaceEdit.StopEditOperation()
        pWorkspaceEdit.StopEditing(True)
        objReaderVar.Close()

        'Sorting by PTT and Date
        Dim pSortedFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        pSortedFeatureClass = Sort(MyPointFeatureClass)
        'Creation of a FeatureClass for each combination of ARGOS File in each Stratum / Each ARGOS file will be representing an Individual 
        Stratification(FeatureClassCollection, pSortedFeatureClass)

        ' The temporary copy is removed only once the import has finished; if an exception ends it
        ' earlier, the file stays until the next run deletes it.
        Try
            Kill(vCleanFileName)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The header row decides the delimiter and maps known column names to twelve slots; every
    ''' later line becomes one feature unless its first longitude column holds "?". Coordinates come
    ''' from named columns rather than fixed token positions, and hemisphere columns are optional.
    ''' </summary>
    Public Shared Sub ImportCSV(ByRef FeatureClassCollection As Collection, ByVal FileName As String, ByVal WorkingCatalog As String)
        '/**
        ' * Import CSV Files - status- ARGOS CLS and GTS files modified to CSV.
        ' */
        Dim objStreamVar As New System.IO.FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
        Dim objReaderVar As New System.IO.StreamReader(objStreamVar, fileEncoding, True)
        Dim vDelimiter As Char
        Dim vDelimiterCandidates As String = " ;,"
        Dim vDelimiterCandidatesArr() As Char = vDelimiterCandidates.ToCharArray

        Dim vCandidate As Char

        Dim vRecordType As String
        Dim VRecordTypeArray() As String

        Dim nIdentity As Byte

        Dim vColumnListID As Integer() 'Containing the fieldnumber

        Dim vLatitude1 As Double
        Dim vLatitude1Arr() As String

        Dim vLongitude1 As Double
        Dim vLongitude1Arr() As String

        Dim vCodeQuality1Arr() As String

        Dim vLongitude2 As Double
        Dim vLongitude2Arr() As String

        Dim vLatitude2 As Double
        Dim vLatitude2Arr() As String

        Dim varray As Object()
        Dim vColumnName As String

        Dim MyPointFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass

        Dim vGroupArray As String()
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature

        Dim pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pWorkspaceEdit As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit
        Dim pWorkspaceFactory As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory

        vRecordType = objReaderVar.ReadLine()

        ' Candidates are tried in the order space, semicolon, comma, and the first one present
        ' anywhere in the header wins; a header containing a space therefore splits on spaces even
        ' if it also has commas.
        For Each vCandidate In vDelimiterCandidatesArr
            If vRecordType.IndexOf(vCandidate) <> -1 Then
                vDelimiter = vCandidate
                Exit For
            Else
                vDelimiter = Nothing
            End If
        Next
        ' Char Nothing is the zero character, so this test means no candidate appeared in the
        ' header.
        If vDelimiter = Nothing Then
            MsgBox("The file has not been properly delimited", MsgBoxStyle.Exclamation, Nothing)
            objReaderVar.Close()
            Exit Sub
        End If

        ' Header names are upper-cased and must equal an accepted name exactly: "Lat" matches, but
        ' " Lat" or "Lat_1" do not. Data lines below are not upper-cased.
        VRecordTypeArray = UCase(vRecordType).Split(New Char() {vDelimiter})

        vGroupArray = New String() {"ID", "PTT", "NAME"}
        Dim vDateArray As String() = New String() {"DATE"}
        Dim vTimeArray As String() = New String() {"TIME"}
        vCodeQuality1Arr = New String() {"LC", "QUALITY_CO"}
        vLongitude1Arr = New String() {"LONG1", "LONGITUDE", "LONGITUDE1", "LONG", "LON"}
        vLatitude1Arr = New String() {"LAT1", "LATITUDE", "LATITUDE1", "LAT"}
        vLongitude2Arr = New String() {"LONG2", "LONGITUDE2", "LON2"}
        vLatitude2Arr = New String() {"LAT2", "LATITUDE2"}
        Dim N_SArr As String() = New String() {"NS1"}
        Dim E_WArr As String() = New String() {"EW1"}
        Dim N_S1Arr As String() = New String() {"NS2"}
        Dim E_W1Arr As String() = New String() {"EW2"}

        ' Slot order: 0 identifier, 1 date, 2 time, 3 location class, 4 and 5 first longitude and
        ' latitude, 6 and 7 second longitude and latitude, 8 EW1, 9 NS1, 10 EW2, 11 NS2. Within a
        ' slot, the first listed name found in the header is used.
        varray = New Object() {vGroupArray, vDateArray, vTimeArray, vCodeQuality1Arr, vLongitude1Arr, vLatitude1Arr, vLongitude2Arr, vLatitude2Arr, E_WArr, N_SArr, E_W1Arr, N_S1Arr}

        ReDim vColumnListID(11)
        For nIdentity = 0 To 11
            vColumnListID(nIdentity) = -1
            For Each vColumnName In varray(nIdentity)
                If Array.IndexOf(VRecordTypeArray, vColumnName) <> -1 Then
                    vColumnListID(nIdentity) = Array.IndexOf(VRecordTypeArray, vColumnName)
                    Exit For
                End If
            Next
            ' Slots 0 to 5 are required; if any is missing the import returns without creating a
            ' class or showing a message, while absent slots 6 to 11 stay -1.
            If vColumnListID(nIdentity) = -1 And nIdentity < 6 Then
                objReaderVar.Close()
                Exit Sub
            End If
        Next

        'Creating ARGOS Point FeatureClass
        If WorkingCatalog.IndexOf(".mdb") > 0 Then
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
        Else
            pWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
        End If

        pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(WorkingCatalog, 0)

        MyPointFeatureClass = ArgosFeatureClass.CreateFeatureClass(pFeatureWorkspace, System.IO.Path.GetFileNameWithoutExtension(FileName), True)
        pDataset = CType(MyPointFeatureClass, ESRI.ArcGIS.Geodatabase.IDataset)
        pWorkspaceEdit = CType(pDataset.Workspace, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)


        pWorkspaceEdit.StartEditing(True)
        pWorkspaceEdit.StartEditOperation()

        ' Reads the first data row; the header row has already been consumed.
        vRecordType = objReaderVar.ReadLine()
        ' Slot 8 is EW1. Hemisphere letters are applied only when that column exists, and each
        ' only where its own column exists; otherwise the coordinates are taken as already signed.
        nIdentity = 8
        While Not vRecordType Is Nothing
            VRecordTypeArray = vRecordType.Split(New Char() {vDelimiter})
            ' Rows whose first longitude column contains "?" are skipped entirely.
            If VRecordTypeArray.GetValue(vColumnListID(4)).IndexOf("?") = -1 Then
                Dim vPoint As New ESRI.ArcGIS.Geometry.Point
                ' The text converts implicitly to Double under the current culture, so "12.5"
                ' parses as 12.5 only where "." is the decimal separator. These two variables hold
                ' the first-solution columns, slots 4 and 5.
                vLongitude2 = VRecordTypeArray.GetValue(vColumnListID(4))
                vLatitude2 = VRecordTypeArray.GetValue(vColumnListID(5))
                If Not vColumnListID(nIdentity) = -1 Then 'aanpassing van locatie nationality helpt problemen met de 0 vermijden
                    If VRecordTypeArray.GetValue(vColumnListID(8)) = "W" Then vLongitude2 = -vLongitude2
                    If Not vColumnListID(9) = -1 AndAlso VRecordTypeArray.GetValue(vColumnListID(9)) = "S" Then vLatitude2 = -vLatitude2
                    ' A second longitude column needs a second latitude column as well, since slot
                    ' 7 is read without its own check.
                    If Not vColumnListID(6) = -1 Then
                        vLongitude1 = VRecordTypeArray.GetValue(vColumnListID(6))
                        vLatitude1 = VRecordTypeArray.GetValue(vColumnListID(7))
                        If Not vColumnListID(10) = -1 AndAlso VRecordTypeArray.GetValue(vColumnListID(10)) = "W" Then vLongitude1 = -vLongitude1
                        If Not vColumnListID(11) = -1 AndAlso VRecordTypeArray.GetValue(vColumnListID(11)) = "S" Then vLatitude1 = -vLatitude1
                    End If
                End If
                ' The point takes the first solution's signed coordinates.
                vPoint.PutCoords(vLongitude2, vLatitude2)

                pFeature = MyPointFeatureClass.CreateFeature
                pFeature.Shape = vPoint
                ' Attributes hold the column text as read, so stored coordinates keep their
                ' original sign and the hemisphere handling affects only the geometry. Field 6
                ' takes the latitude and 7 the longitude; 8 and 9 likewise take slot 7, then slot
                ' 6.
                pFeature.Value(2) = VRecordTypeArray.GetValue(vColumnListID(0))
                pFeature.Value(3) = CorrectDate(VRecordTypeArray.GetValue(vColumnListID(1)))
                ' The time text is parsed by CDate and rewritten in 24-hour form, e.g. "2:05 PM"
                ' becomes "14:05:00".
                pFeature.Value(4) = Format(CDate(VRecordTypeArray.GetValue(vColumnListID(2))), "HH:mm:ss")
                pFeature.Value(5) = VRecordTypeArray.GetValue(vColumnListID(3))
                pFeature.Value(6) = VRecordTypeArray.GetValue(vColumnListID(5))
                pFeature.Value(7) = VRecordTypeArray.GetValue(vColumnListID(4))
                If Not vColumnListID(6) = -1 Then
                    pFeature.Value(8) = VRecordTypeArray.GetValue(vColumnListID(7))
                    pFeature.Value(9) = VRecordTypeArray.GetValue(vColumnListID(6))
                End If
                pFeature.Store()
            End If
            vRecordType = objReaderVar.ReadLine()
        End While
        pWorkspaceEdit.StopEditOperation()
        pWorkspaceEdit.StopEditing(True)
        objReaderVar.Close()

        'Sorting by PTT and Date
        Dim pSortedFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        pSortedFeatureClass = Sort(MyPointFeatureClass)

        'Creation of a FeatureClass for each combination of ARGOS File in each Stratum
        Stratification(FeatureClassCollection, pSortedFeatureClass)
    End Sub

    ''' <summary>
    ''' Copies the class in the row order of the fields from ArgosFeatureClass.GetSortFieldName,
    ''' then deletes the original and renames the copy to its name, so callers get a sorted class
    ''' under the same name. The copy is created from the source's field set, so positional field
    ''' indices stay valid.
    ''' </summary>
    Private Shared Function Sort(ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim vNewFeatureClassName As String
        Dim i As Short
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields
        pFields = pFeatureClass.Fields
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        pDataset = pFeatureClass

        Dim pFeatureClass2 As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        pWorkspace = pDataset.Workspace
        Dim pWorkspaceEdit As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit
        pWorkspaceEdit = pDataset.Workspace
        Dim pTableSort As ESRI.ArcGIS.Geodatabase.TableSort
        pTableSort = New ESRI.ArcGIS.Geodatabase.TableSort
        Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        With pTableSort
            .Table = pFeatureClass
            .Fields = ArgosFeatureClass.GetSortFieldName(pFeatureClass)
            ' Sort runs with no cancel tracker; Rows then returns a cursor in sorted order.
            .Sort(Nothing)
        End With
        pFeatureCursor = pTableSort.Rows
        vNewFeatureClassName = pDataset.Name & "_sorted"
        ArgosFeatureClass.RenameIfExist(vNewFeatureClassName, pWorkspace)

        ' Created with the same field definitions, no class or extension identifiers, as simple
        ' features whose geometry field is "Shape".
        pFeatureClass2 = pWorkspace.CreateFeatureClass(vNewFeatureClassName, pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "")

        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim pFeature2 As ESRI.ArcGIS.Geodatabase.IFeature
        pFeature = pFeatureCursor.NextFeature
        ' A separate edit session without undo holds all the copied inserts; it is saved before
        ' the original is deleted.
        pWorkspaceEdit.StartEditing(False)
        pWorkspaceEdit.StartEditOperation()
        Do Until pFeature Is Nothing
            pFeature2 = pFeatureClass2.CreateFeature
            pFeature2.Shape = pFeature.Shape
            ' Indices 0 and 1 are never copied, the shape being set above; from 2 upward only
            ' editable fields are copied, so read-only fields get their values from the new class.
            For i = 2 To pFields.FieldCount - 1
                If pFields.Field(i).Editable = True Then
                    pFeature2.Value(i) = pFeature.Value(i)
                End If
            Next
            pFeature2.Store()
            pFeature = pFeatureCursor.NextFeature
        Loop
        pWorkspaceEdit.StopEditOperation()
        pWorkspaceEdit.StopEditing(True)

        Dim pDataset2 As ESRI.ArcGIS.Geodatabase.IDataset = pFeatureClass2
        pDataset.Delete()  ' first delete the feature class pDataset to release lock; then rename and load pDataset2
        pDataset2.Rename(pDataset.Name)
        Return pFeatureClass2
    End Function

    ''' <summary>
    ''' Collects the distinct values of the "PTT" field, exports each value's features into a new
    ''' class named after the input plus "_PTT" and the value, and appends each new class to the
    ''' caller's collection. The input class is deleted at the end, so it must not be used after
    ''' this call.
    ''' </summary>
    Private Shared Sub Stratification(ByRef FeatureClassCollection As Collection, ByVal pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass)
        Dim pCursor As ESRI.ArcGIS.Geodatabase.ICursor
        Dim pDataStatistics As ESRI.ArcGIS.Geodatabase.IDataStatistics
        Dim pQueryFilter As ESRI.ArcGIS.Geodatabase.IQueryFilter
        Dim pEnumerator As System.Collections.IEnumerator
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim vAddedFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pSelection As ESRI.ArcGIS.Geodatabase.ISelectionSet


        pCursor = pFeatureClass.Search(Nothing, False)
        pDataStatistics = New ESRI.ArcGIS.Geodatabase.DataStatistics
        pDataStatistics.Field = "PTT"

        pDataStatistics.Cursor = pCursor
        ' DataStatistics reads the whole cursor to build the distinct values.
        pEnumerator = pDataStatistics.UniqueValues
        pQueryFilter = New ESRI.ArcGIS.Geodatabase.QueryFilter
        pDataset = pFeatureClass

        pEnumerator.Reset()
        pEnumerator.MoveNext()
        While Not pEnumerator.Current Is Nothing
            ' Each value is converted to Integer, so the PTT field must hold whole numbers.
            Dim vPTT As Integer = pEnumerator.Current

            ' For a class named "track" and PTT 101, the filter is "PTT=101" and the export is
            ' named "track_PTT101".
            pQueryFilter.WhereClause = "PTT=" & CStr(vPTT)
            pSelection = pFeatureClass.Select(pQueryFilter, ESRI.ArcGIS.Geodatabase.esriSelectionType.esriSelectionTypeIDSet, ESRI.ArcGIS.Geodatabase.esriSelectionOption.esriSelectionOptionNormal, pDataset.Workspace)
            vAddedFeatureClass = ArgosFeatureClass.ExportFeatureClass(pDataset.Name & "_PTT" & CStr(vPTT), pFeatureClass, pSelection, pDataset.Workspace)
            FeatureClassCollection.Add(vAddedFeatureClass)
            pEnumerator.MoveNext()
        End While

        ' Deleting after the loop keeps the source available while each selection is exported.
        pDataset.Delete()
    End Sub

    ''' <summary>
    ''' Two passes: the first counts non-empty entries, the second copies them in order into an
    ''' array of exactly that size, which then replaces the caller's array. For example {"a", "",
    ''' "", "b"} becomes {"a", "b"}. In VB a Nothing entry also equals "", so it is dropped too. The
    ''' counter is a Short, which limits the input to 32767 kept tokens.
    ''' </summary>
    Private Shared Sub CleanNulls(ByRef strArr As String())
        Dim cntr As Short = 0
        Dim OrigString As String
        Dim CleanString() As String
        For Each OrigString In strArr
            If Not OrigString = "" Then cntr = cntr + 1 ' troubles in case of dt.par and so.par
        Next

        ' With a count of 0 this gives a zero-length array rather than an error, so an all-empty
        ' input comes back empty.
        ReDim CleanString(cntr - 1)
        cntr = 0

        For Each OrigString In strArr
            If Not OrigString = "" Then
                CleanString(cntr) = OrigString
                cntr = cntr + 1
            End If
        Next
        strArr = CleanString
    End Sub

    ''' <summary>
    ''' Parses with British date conventions whatever the machine's settings, so the day comes
    ''' before the month: "03/04/2007" gives 3 April 2007.
    ''' </summary>
    Private Shared Function CorrectDate(ByVal oldDate As String) As DateTime
        Dim dateFormatInfo As DateTimeFormatInfo = New CultureInfo("en-GB", False).DateTimeFormat
        Return DateTime.Parse(oldDate, dateFormatInfo)
    End Function

End Class
