''' <summary>
''' Builds the georeferenced marker list for a radar section. It reads GGA fixes, or total-station
''' lines, from a .gps file into GPSPoints and drops outliers. It then loads marker times from an
''' Info text file, or sweep indices from the section file through a native DLL, and ties fixes to
''' sweeps by one of three methods. GetMarkers drives the sequence and is the only public method
''' besides Init, which must run first because every step reads the section's directory, name, file,
''' sweep count and cell size from the BScan object. Markers and GPSPoints are rebuilt on each call,
''' and TimeStampEachSweep carries per-sweep times from the Info reader to the section-file reader.
''' </summary>
Public Class GpsManager
    ''' <summary>
    ''' Result of GetMarkers: one point per marker with its sweep index and coordinates, ordered by
    ''' sweep after ChecMarkers and the inversion step.
    ''' </summary>
    Public Markers As Collection
    ''' <summary>
    ''' Fixes that passed decoding, the satellite threshold and CheckGpsPoints, in file order; every
    ''' assignment method exits early when fewer than two remain.
    ''' </summary>
    Public GPSPoints As Collection
    ''' <summary>
    ''' Indexed by sweep number from 1 to CampX, with index 0 unused; values are in seconds, and
    ''' entries with no matching Info line stay 0.
    ''' </summary>
    Private TimeStampEachSweep() As Double

#Region "Varie"

    ''' <summary>
    ''' Set by Init; every method reads it, so GetMarkers fails if Init has not been called.
    ''' </summary>
    Private MyBscan As BScan_Basic_Functions
    ''' <summary>
    ''' GetGPSMarkers_FromFileDT calls CloseFile before OpenFile and again after reading, so no
    ''' section file is left open between calls.
    ''' </summary>
    Private Declare Ansi Sub OpenFile Lib "GPRFunctionF6.DLL" (ByVal FileName As String, ByVal LenFile As Integer)
    Private Declare Ansi Sub CloseFile Lib "GPRFunctionF6.DLL" ()
    Private Declare Ansi Function PathInverted Lib "GPRFunctionF6.DLL" () As Integer
    Private Declare Ansi Sub GetGPSSweep Lib "GPRFunctionF6.DLL" (ByRef ArrayLen As Integer, ByRef Sweep As Integer)


    ''' <summary>
    ''' The decoder counts a conversion as successful only when these functions return 0.
    ''' </summary>
    Private Declare Ansi Function GeoConv_GGA_To_Geodetic_Deg Lib "GeoConv2.dll" (ByVal latDEG As Integer, ByVal latMIN As Double, ByVal lonDEG As Integer, ByVal lonMIN As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Integer
    Private Declare Ansi Function GeoConv_Geodetic_Deg_To_UTM Lib "GeoConv2.dll" (ByVal Latitude As Double, ByVal Longitude As Double, _
        ByRef ZoneUtm As Integer, ByRef HemisphereUtm As Integer, ByRef XUtm As Double, ByRef YUtm As Double) As Integer
    Private Declare Ansi Function GeoConv_UTM_To_Geodetic_Deg Lib "GeoConv2.dll" (ByVal ZoneUtm As Integer, ByVal HemisphereUtm As Integer, ByVal XUtm As Double, _
        ByVal YUtm As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Integer
    Private Declare Ansi Function GeoConv_Longitude_to_String Lib "GeoConv2.dll" (ByVal in_longitude As Double, ByVal Str As String, _
        ByVal strSize As Integer, ByVal use_NSEW As Boolean, ByVal use_Minutes As Boolean, ByVal use_Seconds As Boolean) As Integer
    Private Declare Ansi Function GeoConv_Latitude_to_String Lib "GeoConv2.dll" (ByVal in_latitude As Double, ByVal Str As String, _
        ByVal strSize As Integer, ByVal use_NSEW As Boolean, ByVal use_Minutes As Boolean, ByVal use_Seconds As Boolean) As Integer

    ''' <summary>
    ''' Must be called before GetMarkers.
    ''' </summary>
    Public Sub Init(ByVal Bscan As BScan_Basic_Functions)
        MyBscan = Bscan
    End Sub

#End Region


    Public Sub GetMarkers(ByVal FileGps As String, ByVal RTK As Boolean, ByVal Min_Satellites As Integer, ByVal Max_AngularVariation As Single, ByVal Max_Speed As Single, ByVal Min_Distance As Single, ByVal Delay_Time_Stamp As Single, ByVal Key_Sweep_Markers As Integer)
        ' An empty path defaults to "<Directory>\<Name>.gps" beside the section.
        If FileGps = "" Then FileGps = MyBscan.Directory + "\" + MyBscan.Name + ".gps"
        ' When no fix survives reading, nothing below runs and Markers keeps whatever it held
        ' before.
        If GetGPSMarkers_FromFileGPS(FileGps, Min_Satellites) Then
            CheckGpsPoints(RTK, Max_AngularVariation, Max_Speed, Min_Distance)
            ' Markers from the Info file are used when it yields any; otherwise the sweep indices
            ' stored in the section file are used.
            If GetGPSMarkers_FromFileTxt() Then
            Else
                GetGPSMarkers_FromFileDT()
            End If
            ' 0 matches fixes to Info markers by time, 1 replaces the markers with one per fix
            ' placed by path length, and 2 keeps the markers and moves each along the path by its
            ' sweep spacing. Any other value leaves the markers as they were read.
            Select Case Key_Sweep_Markers
                Case 0
                    AssignPointsGPStoMarkers_UsingTimeStap(Delay_Time_Stamp)
                Case 1
                    AssignPointsGPStoMarkers_UsingTrajectoryInterpolation()
                Case 2
                    AssignPointsGPStoMarkers_UsingTrajectoryExtrapolation()
                Case 3
            End Select

            ' Runs after assignment so that duplicate removal and the end markers work on final
            ' coordinates.
            ChecMarkers()
            ' Everything above runs in acquisition order. An inverted profile shows its sweeps
            ' last first, so its markers move with them and stay sorted.
            If MyBscan.InvertedDirection Then
                For i As Integer = 1 To Markers.Count
                    Dim p As SinglePoint = Markers(i)
                    p.IdSWeep = MyBscan.CampX - p.IdSWeep + 1
                    Markers.Remove(i)
                    Markers.Add(p, , 1)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one fix was kept. A missing file also gives False, because
    ''' GPSPoints is recreated empty first.
    ''' </summary>
    Private Function GetGPSMarkers_FromFileGPS(ByVal FileGps As String, ByVal Min_Satellites As Integer) As Boolean
        Dim FileHand, NumSat As Integer
        Dim LenFile As Integer
        Dim bTotalsTation As Boolean
        Dim Riga, FileTS, TimePrec As String
        LenFile = Len(MyBscan.FileSection)
        GetGPSMarkers_FromFileGPS = False
        GPSPoints = New Microsoft.VisualBasic.Collection
        GPSPoints.Clear()
        FileTS = MyBscan.Directory & "\total_station.txt"
        ' A total_station.txt (spelled as the conversion writes it) in the survey directory
        ' switches every line to total-station decoding.
        bTotalsTation = My.Computer.FileSystem.FileExists(FileTS)

        TimePrec = "0"
        If (My.Computer.FileSystem.FileExists(FileGps)) Then
            FileHand = FreeFile()
            FileOpen(FileHand, FileGps, OpenMode.Input)
            While Not (EOF(FileHand))
                Riga = LineInput(FileHand)
                Dim P As SinglePoint = New SinglePoint
                ' Lines that are not $GPGGA, or that fail decoding, are skipped silently.
                If DecodeGPSString(bTotalsTation, Riga, P, NumSat, TimePrec) Then
                    ' A total-station line always reports 10 satellites, so it passes only when
                    ' Min_Satellites is 10 or less.
                    If NumSat >= Min_Satellites Then
                        GPSPoints.Add(P)
                    End If
                End If
            End While
            FileClose(FileHand)
        End If
        GetGPSMarkers_FromFileGPS = (GPSPoints.Count > 0)
    End Function

    ''' <summary>
    ''' Marks bad fixes with a code and then removes them: 1 means too close to the reference fix, 2
    ''' means too fast from it, and 3 means the turn into the following fix is too sharp.
    ''' </summary>
    Private Sub CheckGpsPoints(ByVal RTK As Boolean, ByVal Max_AngularVariation As Single, ByVal Max_Speed As Single, ByVal Min_Distance As Single)
        Dim i, j As Integer
        Dim Angle, DistanceBetweenTwoPoints, TimeDistancePoints As Double
        Dim Speed As Double
        ' For each reference fix i, the inner loop walks forward until it finds a fix j that is
        ' far enough, slow enough and straight enough, marking every rejected one on the way.
        For i = 1 To GPSPoints.Count - 1
            DistanceBetweenTwoPoints = 0
            ' Speed and angle start at twice their limits so that the loop condition is true and
            ' the loop body runs at least once.
            Speed = Max_Speed * 2
            Angle = Max_AngularVariation * 2
            j = i + 1
            Do While (((DistanceBetweenTwoPoints < Min_Distance) Or (Speed > Max_Speed) Or (Angle > Max_AngularVariation)) And (j <= GPSPoints.Count))
                ' Pairs where either fix is already coded leave the loop variables unchanged, so
                ' the scan simply moves on to the next j.
                If ((GPSPoints(i).Code = 0) And (GPSPoints(j).Code = 0)) Then
                    DistanceBetweenTwoPoints = Math.Sqrt((GPSPoints(i).XUtm - GPSPoints(j).XUtm) * (GPSPoints(i).XUtm - GPSPoints(j).XUtm) + (GPSPoints(i).YUtm - GPSPoints(j).YUtm) * (GPSPoints(i).YUtm - GPSPoints(j).YUtm))
                    TimeDistancePoints = Math.Abs(GPSPoints(i).TimeStamp - GPSPoints(j).TimeStamp)
                    If j < GPSPoints.Count Then
                        ' The angle is between segment i→j and segment j→j+1. A sharp turn rejects
                        ' j+1, not j.
                        Angle = AngBetweenVectors(GPSPoints(i).XUtm, GPSPoints(i).YUtm, GPSPoints(j).XUtm, GPSPoints(j).YUtm, GPSPoints(j).XUtm, GPSPoints(j).YUtm, GPSPoints(j + 1).XUtm, GPSPoints(j + 1).YUtm)
                        If Angle > Max_AngularVariation Then GPSPoints(j + 1).Code = 3
                    Else
                        Angle = 0
                    End If
                    ' With Min_Distance 0.5 and Max_Speed 10, a fix 0.3 m from i is coded 1. A fix
                    ' 30 m away reached in 2 s gives 15 and is coded 2.
                    Speed = DistanceBetweenTwoPoints / TimeDistancePoints
                    If DistanceBetweenTwoPoints < Min_Distance Then GPSPoints(j).Code = 1
                    If Speed > Max_Speed Then GPSPoints(j).Code = 2
                End If
                j = j + 1
            Loop
        Next
        ' Removal runs backward so that deleting an entry does not shift the indices still to be
        ' visited.
        For i = GPSPoints.Count To 1 Step -1
            If GPSPoints(i).Code > 0 Then GPSPoints.Remove(i)
        Next
    End Sub

    ''' <summary>
    ''' For each fix, finds the marker whose time is closest to the fix time plus the delay, within
    ''' 1 s. That marker takes the fix's coordinates and is marked Valid.
    ''' </summary>
    Private Sub AssignPointsGPStoMarkers_UsingTimeStap(ByVal Delay_Time_Stamp As Single)
        Dim i, k, IndexMinTime As Integer
        Dim MinTime, DistanceTemp As Single

        If GPSPoints.Count < 2 Then Exit Sub
        For i = 1 To GPSPoints.Count
            MinTime = 1
            IndexMinTime = 0
            For k = 1 To Markers.Count
                ' With a delay of 0.5, a marker at 100.2 s and a fix at 99.9 s differ by 0.2,
                ' which is under the 1 s limit, so they match.
                DistanceTemp = Math.Abs(Markers(k).TimeStamp - GPSPoints(i).TimeStamp - Delay_Time_Stamp)
                If DistanceTemp < MinTime Then
                    MinTime = DistanceTemp
                    IndexMinTime = k
                End If
            Next
            If IndexMinTime > 0 Then
                Markers(IndexMinTime).Valid = True
                Markers(IndexMinTime).XUtm = GPSPoints(i).XUtm
                Markers(IndexMinTime).YUtm = GPSPoints(i).YUtm
                Markers(IndexMinTime).ZUtm = GPSPoints(i).ZUtm
                Markers(IndexMinTime).Latitude = GPSPoints(i).Latitude
                Markers(IndexMinTime).Longitude = GPSPoints(i).Longitude
                Markers(IndexMinTime).Altitude = GPSPoints(i).Altitude
                Markers(IndexMinTime).HemisphereUtm = GPSPoints(i).HemisphereUtm
                Markers(IndexMinTime).ZoneUtm = GPSPoints(i).ZoneUtm
                Markers(IndexMinTime).Code = 0
            End If
        Next
        ' Info markers start with Valid False, so markers that no fix claimed are dropped here.
        For k = Markers.Count To 1 Step -1
            If Not (Markers(k).Valid) Then Markers.Remove(k)
        Next
    End Sub

    ''' <summary>
    ''' Replaces the markers with one per fix. Each one's sweep index is proportional to the
    ''' distance travelled along the fix path, so the first fix lands on sweep 1 and the last on
    ''' CampX.
    ''' </summary>
    Private Sub AssignPointsGPStoMarkers_UsingTrajectoryInterpolation()
        Dim i As Integer
        Dim DistanceBetweenSweeps, TotalIncremento As Double
        Dim PP As SinglePoint
        If GPSPoints.Count < 2 Then Exit Sub
        DistanceBetweenSweeps = 0
        Markers.Clear()
        For i = 2 To GPSPoints.Count
            ' Total planar length of the fix path, used as the denominator below.
            DistanceBetweenSweeps = DistanceBetweenSweeps + Math.Sqrt((GPSPoints(i).XUtm - GPSPoints(i - 1).XUtm) * (GPSPoints(i).XUtm - GPSPoints(i - 1).XUtm) + _
                                                                     (GPSPoints(i).YUtm - GPSPoints(i - 1).YUtm) * (GPSPoints(i).YUtm - GPSPoints(i - 1).YUtm))
        Next
        TotalIncremento = 0
        For i = 1 To GPSPoints.Count
            If i > 1 Then
                TotalIncremento = TotalIncremento + Math.Sqrt((GPSPoints(i).XUtm - GPSPoints(i - 1).XUtm) * (GPSPoints(i).XUtm - GPSPoints(i - 1).XUtm) + _
                                                                (GPSPoints(i).YUtm - GPSPoints(i - 1).YUtm) * (GPSPoints(i).YUtm - GPSPoints(i - 1).YUtm))

            End If
            PP = New SinglePoint
            PP.Valid = True
            ' With CampX 101 and a 50 m path, a fix 25 m along gives 100 × 25 / 50 + 1 = 51.
            PP.IdSWeep = (MyBscan.CampX - 1) * TotalIncremento / DistanceBetweenSweeps + 1
            PP.XUtm = GPSPoints(i).XUtm
            PP.YUtm = GPSPoints(i).YUtm
            PP.ZUtm = GPSPoints(i).ZUtm
            PP.Latitude = GPSPoints(i).Latitude
            PP.Longitude = GPSPoints(i).Longitude
            PP.Altitude = GPSPoints(i).Altitude
            PP.HemisphereUtm = GPSPoints(i).HemisphereUtm
            PP.ZoneUtm = GPSPoints(i).ZoneUtm
            PP.Code = 0
            Markers.Add(PP)
        Next
    End Sub

    ''' <summary>
    ''' Keeps the existing markers and their sweep indices, and overwrites each marker's position by
    ''' interpolating the fixes at distance (i − 1) × XCell along the path.
    ''' </summary>
    Private Sub AssignPointsGPStoMarkers_UsingTrajectoryExtrapolation()
        Dim i As Integer
        Dim DistanceBetweenSweeps As Double
        Dim GPSPoints_ss(), GPSPoints_XUtm(), GPSPoints_YUtm(), GPSPoints_zUtm(), GPSPoints_TimeStamp() As Double
        Dim GPSPoints_Latitude(), GPSPoints_Longitude(), GPSPoints_Altitude() As Double
        If GPSPoints.Count < 2 Then Exit Sub
        ' The arrays are 1-based to match the collection, and index 0 is unused.
        ReDim GPSPoints_ss(0 To GPSPoints.Count)
        ReDim GPSPoints_XUtm(0 To GPSPoints.Count)
        ReDim GPSPoints_YUtm(0 To GPSPoints.Count)
        ReDim GPSPoints_zUtm(0 To GPSPoints.Count)
        ReDim GPSPoints_TimeStamp(0 To GPSPoints.Count)
        ReDim GPSPoints_Latitude(0 To GPSPoints.Count)
        ReDim GPSPoints_Longitude(0 To GPSPoints.Count)
        ReDim GPSPoints_Altitude(0 To GPSPoints.Count)
        GPSPoints_ss(1) = 0
        For i = 1 To GPSPoints.Count
            If i > 1 Then
                ' Cumulative path length at each fix, starting from 0 at the first fix. It is the
                ' x-axis for every interpolation below.
                GPSPoints_ss(i) = GPSPoints_ss(i - 1) + Math.Sqrt((GPSPoints(i).XUtm - GPSPoints(i - 1).XUtm) * (GPSPoints(i).XUtm - GPSPoints(i - 1).XUtm) + _
                                                                 (GPSPoints(i).YUtm - GPSPoints(i - 1).YUtm) * (GPSPoints(i).YUtm - GPSPoints(i - 1).YUtm))
            End If
            GPSPoints_TimeStamp(i) = GPSPoints(i).TimeStamp
            GPSPoints_XUtm(i) = GPSPoints(i).XUtm
            GPSPoints_YUtm(i) = GPSPoints(i).YUtm
            GPSPoints_zUtm(i) = GPSPoints(i).ZUtm
            GPSPoints_Latitude(i) = GPSPoints(i).Latitude
            GPSPoints_Longitude(i) = GPSPoints(i).Longitude
            GPSPoints_Altitude(i) = GPSPoints(i).Altitude
        Next
        DistanceBetweenSweeps = 0
        For i = 1 To Markers.Count
            ' With XCell 0.05, marker 11 is placed 0.5 m along the path.
            DistanceBetweenSweeps = (i - 1) * MyBscan.XCell
            Dim p As SinglePoint = New SinglePoint
            Markers(i).Valid = True
            Markers(i).XUTM = LinearInterpolation(GPSPoints.Count, GPSPoints_ss, GPSPoints_XUtm, DistanceBetweenSweeps)
            Markers(i).YUTM = LinearInterpolation(GPSPoints.Count, GPSPoints_ss, GPSPoints_YUtm, DistanceBetweenSweeps)
            Markers(i).ZUTM = LinearInterpolation(GPSPoints.Count, GPSPoints_ss, GPSPoints_zUtm, DistanceBetweenSweeps)
            Markers(i).Latitude = LinearInterpolation(GPSPoints.Count, GPSPoints_ss, GPSPoints_Latitude, DistanceBetweenSweeps)
            Markers(i).Longitude = LinearInterpolation(GPSPoints.Count, GPSPoints_ss, GPSPoints_Longitude, DistanceBetweenSweeps)
            Markers(i).Altitude = LinearInterpolation(GPSPoints.Count, GPSPoints_ss, GPSPoints_Altitude, DistanceBetweenSweeps)
            Markers(i).TimeStamp = LinearInterpolation(GPSPoints.Count, GPSPoints_ss, GPSPoints_TimeStamp, DistanceBetweenSweeps)
            Markers(i).Code = 0
            ' Zone and hemisphere are copied from the first fix, not interpolated.
            Markers(i).HemisphereUtm = GPSPoints(1).HemisphereUtm
            Markers(i).ZoneUtm = GPSPoints(1).ZoneUtm

        Next
    End Sub


    ''' <summary>
    ''' Pairs the i-th sweep index from the section file with the i-th fix, in order, and ignores
    ''' any surplus on either side. Timestamps come from TimeStampEachSweep, which
    ''' GetGPSMarkers_FromFileTxt fills; without an Info file they stay 0.
    ''' </summary>
    Private Function GetGPSMarkers_FromFileDT() As Boolean
        Dim i As Integer
        ' The DLL receives this count by reference, so the loop below uses the value it holds
        ' after the call.
        Dim NumCamp As Integer = MyBscan.CampX
        Dim IdMark(NumCamp) As Integer
        CloseFile()
        OpenFile(MyBscan.FileSection, Len(MyBscan.FileSection))
        ' The loop then reads IdMark(1) to IdMark(NumCamp) as the sweep index for each fix in
        ' turn.
        GetGPSSweep(NumCamp, IdMark(1))
        CloseFile()
        Markers = New Microsoft.VisualBasic.Collection
        Markers.Clear()
        For i = 1 To NumCamp
            If (i <= GPSPoints.Count) Then
                Dim p As SinglePoint = New SinglePoint
                p.Idsweep = IdMark(i)
                p.Valid = True
                p.XUtm = GPSPoints(i).XUtm
                p.YUtm = GPSPoints(i).YUtm
                p.ZUtm = GPSPoints(i).ZUtm
                p.Latitude = GPSPoints(i).Latitude
                p.Longitude = GPSPoints(i).Longitude
                p.Altitude = GPSPoints(i).Altitude
                p.HemisphereUtm = GPSPoints(i).HemisphereUtm
                p.ZoneUtm = GPSPoints(i).ZoneUtm
                ' Requires each sweep index to lie between 0 and CampX, the bounds of
                ' TimeStampEachSweep.
                p.TimeStamp = TimeStampEachSweep(p.Idsweep)
                p.Code = 0
                Markers.Add(p)
            End If
        Next
        Return Markers.Count > 0
    End Function

    ''' <summary>
    ''' The info file name is built from the section path, counted as if the extension had two
    ''' characters. Drop its last 11 characters, add "Info", then the four characters starting 6
    ''' from the end, then ".txt". A path ending "abcdefgh.DT" or "abcdefgh.V01" becomes one ending
    ''' "Infoefgh.txt".
    ''' </summary>
    Private Function GetGPSMarkers_FromFileTxt() As Boolean
        Dim FileHand, IdSweep, Flagstrength, RawData As Integer
        Dim FileName, Riga As String
        Dim strings() As String = New String(0) {}
        ' Position two characters past the last dot, whatever the real extension length is.
        Dim Index As Integer = InStrRev(MyBscan.FileSection, ".") + 2
        FileName = Mid(MyBscan.FileSection, 1, Index - 11) + "Info" + Mid(MyBscan.FileSection, Index - 6, 4) + ".txt"
        GetGPSMarkers_FromFileTxt = False

        Markers = New Microsoft.VisualBasic.Collection
        Markers.Clear()
        ' Reset on every call so that times from an earlier section never carry over.
        ReDim TimeStampEachSweep(0 To MyBscan.CampX)
        If (My.Computer.FileSystem.FileExists(FileName)) Then
            FileHand = FreeFile()
            FileOpen(FileHand, FileName, OpenMode.Input)
            ' The first line is always consumed. It selects the format, and in the other branch it
            ' is skipped as a header.
            Riga = LineInput(FileHand)
            If Riga = "Chn;PS;Packet;Encoder;ClockCounter;Status;YYYYMMDD;TimeStampHHMMSS" Then
                While Not (EOF(FileHand))
                    Dim P As SinglePoint
                    Riga = LineInput(FileHand)
                    ' Only lines starting "1;" become markers. The time is the text after the last
                    ' ";", read as HHMMSS with an optional fraction.
                    If Mid(Riga, 1, 2) = "1;" Then
                        Index = Len(Riga)
                        Do While Mid(Riga, Index, 1) <> ";"
                            Index = Index - 1
                        Loop
                        Riga = Mid(Riga, Index + 1)
                        Dim ora As Single = Val(Mid(Riga, 1, 2))
                        Dim min As Single = Val(Mid(Riga, 3, 2))
                        Dim sec As Single = Val(Mid(Riga, 5))
                        P = New SinglePoint
                        ' "123045.5" gives 12 × 3600 + 30 × 60 + 45.5 = 45045.5 s.
                        P.TimeStamp = ora * 3600.0 + min * 60 + sec
                        ' Markers are numbered by order of appearance, and Valid stays False until
                        ' a fix claims them.
                        P.IdSWeep = Markers.Count + 1
                        P.Valid = False
                        Markers.Add(P)
                    End If
                End While
                FileClose(FileHand)
            Else
                ' This format fills only TimeStampEachSweep and adds no markers, so the function
                ' returns False and GetMarkers then reads sweep indices from the section file.
                Dim NumSubStrings As Integer
                ReDim TimeStampEachSweep(0 To MyBscan.CampX)
                While Not (EOF(FileHand))
                    Riga = LineInput(FileHand)
                    ParserString(Riga, ";", NumSubStrings, strings)
                    Flagstrength = strings(1)
                    IdSweep = strings(2)
                    RawData = strings(NumSubStrings)
                    ' Field 2 is the sweep, field 1 must be 1 or 2, and the last field must be 1.
                    ' The second-to-last field divided by 100000 is the time, so 4500000000
                    ' becomes 45000 s.
                    If (IdSweep > 0) And (IdSweep <= MyBscan.CampX) And (RawData = 1) And ((Flagstrength = 1) Or (Flagstrength = 2)) Then
                        TimeStampEachSweep(IdSweep) = strings(NumSubStrings - 1) / 100000
                    End If
                End While
                FileClose(FileHand)
            End If
        End If
        Return Markers.Count > 0
    End Function

    ''' <summary>
    ''' Only $GPGGA lines are decoded; any other sentence returns False. The total-station flag
    ''' chooses between geodetic decoding and reading the coordinates as plane values.
    ''' </summary>
    Private Function DecodeGPSString(ByVal TotalStation As Boolean, ByVal str As String, ByRef P As SinglePoint, ByRef NumSat As Integer, ByRef PDOP As Integer) As Boolean
        Dim NumSubStrings As Integer
        Dim strings() As String = New String(0) {}
        ParserString(str, ",", NumSubStrings, strings)
        DecodeGPSString = False

        If (NumSubStrings > 0) Then
            Select Case strings(1)
                Case "$GPGGA"
                    If TotalStation Then
                        DecodeGPSString = DecodeGPSString_GPGGA_TS(NumSubStrings, strings, P, NumSat, PDOP)
                    Else
                        DecodeGPSString = DecodeGPSString_GPGGA(NumSubStrings, strings, P, NumSat, PDOP)
                    End If
            End Select
        End If
    End Function


    Private Function DecodeGPSString_GPGGA(ByVal NumSubStrings As Integer, ByVal SubStrings() As String, ByRef P As SinglePoint, ByRef NumSat As Integer, ByRef PDOP As Integer) As Boolean
        Dim Hours, Minutes As Single
        Dim lat, lonWE, FlagGnss As Integer
        Dim latmin, lonmin As Double
        Dim NS, EW As String
        DecodeGPSString_GPGGA = False

        ' A line is accepted only when it splits into exactly 16 comma fields and has valid
        ' hemisphere letters.
        If NumSubStrings = 16 Then
            NS = UCase(SubStrings(4))
            EW = UCase(SubStrings(6))
            If ((NS = "N") Or (NS = "S")) Then
                If ((EW = "E") Or (EW = "W")) Then
                    FlagGnss = SubStrings(7)
                    ' Field 7 is the fix quality, and 0 means no fix, so the line is rejected.
                    If FlagGnss <> 0 Then
                        NumSat = CInt(SubStrings(8))
                        Hours = Val(Mid((SubStrings(2)), 1, 2))
                        Minutes = Val(Mid((SubStrings(2)), 3, 2))
                        Dim Sec As Double = Val(Mid((SubStrings(2)), 5))
                        ' "123045.00" gives 45045 s from midnight, the same scale as the Info file
                        ' times.
                        P.TimeStamp = Hours * 3600 + Minutes * 60 + Sec
                        P.Valid = True
                        ' Latitude is degrees from characters 1–2 and minutes, with their
                        ' fraction, from character 3 on. So "4530.250000" gives 45°
                        ' 30.25′. Longitude uses the same layout with three degree digits.
                        lat = Mid((SubStrings(3)), 1, 2)
                        latmin = Val(Mid((SubStrings(3)), 3))
                        If UCase(NS) = "S" Then lat = 0 - lat
                        lonWE = Mid((SubStrings(5)), 1, 3)
                        lonmin = Val(Mid((SubStrings(5)), 4))
                        If UCase(EW) = "W" Then lonWE = 0 - lonWE
                        DecodeGPSString_GPGGA = (GeoConv_GGA_To_Geodetic_Deg(lat, latmin, lonWE, lonmin, P.Latitude, P.Longitude) = 0)
                        ' When the degree part is 0, negating the integer does nothing, so the
                        ' sign is applied to the converted value instead.
                        If EW = "W" And lonWE = 0 Then P.Longitude = -P.Longitude
                        If NS = "S" And lat = 0 Then P.Latitude = -P.Latitude
                        ' Field 10 is antenna altitude above mean sea level and field 12 is geoid
                        ' separation, so their sum is height above the ellipsoid.
                        P.Altitude = Val(SubStrings(10)) + Val(SubStrings(12))
                        P.ZUtm = P.Altitude
                        ' True only when both the degree conversion and the UTM conversion return
                        ' 0.
                        DecodeGPSString_GPGGA = DecodeGPSString_GPGGA And (GeoConv_Geodetic_Deg_To_UTM(P.Latitude, P.Longitude, P.ZoneUtm, P.HemisphereUtm, P.XUtm, P.YUtm) = 0)
                        PDOP = 10
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Total-station lines reuse the GGA layout with 15 fields. Field 5 is taken as X and field 3
    ''' as Y, negated for "S", with no fix-quality check and no geodetic conversion.
    ''' </summary>
    Private Function DecodeGPSString_GPGGA_TS(ByVal NumSubStrings As Integer, ByVal SubStrings() As String, ByRef P As SinglePoint, ByRef NumSat As Integer, ByRef PDOP As Integer) As Boolean
        Dim Hours As Single
        Dim Minutes As Single

        Dim NS, EW As String
        DecodeGPSString_GPGGA_TS = False
        If NumSubStrings = 15 Then
            NS = UCase(SubStrings(4))
            EW = UCase(SubStrings(6))
            If ((NS = "N") Or (NS = "S")) Then
                If ((EW = "E") Or (EW = "W")) Then
                    NumSat = 10
                    P.Longitude = 0
                    P.Latitude = 0
                    ' Zone, hemisphere, latitude and longitude are zero, so only the plane X/Y are
                    ' meaningful for these points.
                    P.ZoneUtm = 0
                    P.HemisphereUtm = 0
                    P.XUtm = Val(SubStrings(5))
                    P.YUtm = Val(SubStrings(3))
                    If NS = "S" Then P.YUtm = -P.YUtm
                    Hours = Val(Mid((SubStrings(2)), 1, 2))
                    Minutes = Val(Mid((SubStrings(2)), 3, 2))
                    Dim s As Double = Val(Mid((SubStrings(2)), 5))
                    P.TimeStamp = Hours * 3600 + Minutes * 60 + s
                    P.Valid = True
                    PDOP = 10
                    DecodeGPSString_GPGGA_TS = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Removes markers closer than 0.2 in UTM units to their successor. It then adds extrapolated
    ''' markers at sweep 1 and at CampX when the list does not already reach them.
    ''' </summary>
    Private Sub ChecMarkers()
        Dim i As Integer
        Dim j, h As Integer
        Dim DistanzaMarker As Double
        Dim K1relative, K2relative As Single
        Dim p As SinglePoint

        ' Runs backward so that removal does not shift unvisited indices. For the first pair the
        ' second marker is removed, so the first one always survives.
        For i = Markers.Count - 1 To 1 Step -1
            DistanzaMarker = Math.Sqrt((Markers(i).XUTM - Markers(i + 1).XUTM) ^ 2 + (Markers(i).YUTM - Markers(i + 1).YUTM) ^ 2)
            If DistanzaMarker < 0.2F Then
                If (i = 1) Then
                    Markers.Remove(i + 1)
                Else
                    Markers.Remove(i)
                End If
            End If
        Next
        p = New SinglePoint
        If ((Markers.Count >= 2) AndAlso (Markers(1).Idsweep > 1)) Then
            p.Idsweep = 1
            p.Code = Markers(1).Code
            p.ZoneUtm = Markers(1).ZoneUtm
            p.HemisphereUtm = Markers(1).HemisphereUtm
            ' The weights extend the line through the first two markers back to sweep 1. With
            ' markers at sweeps 5 and 15 and X 10 and 20, K1 = 1.4 and K2 = −0.4, giving X = 6.
            K1relative = CSng(Markers(2).Idsweep - 1) / CSng(Markers(2).Idsweep - Markers(1).Idsweep)
            K2relative = CSng(1 - Markers(1).Idsweep) / CSng(Markers(2).Idsweep - Markers(1).Idsweep)
            p.XUtm = K1relative * Markers(1).XUTM + K2relative * Markers(2).XUTM
            p.YUtm = K1relative * Markers(1).YUTM + K2relative * Markers(2).YUTM
            p.ZUtm = K1relative * Markers(1).ZUTM + K2relative * Markers(2).ZUTM
            p.Timestamp = K1relative * Markers(1).TimeStamp + K2relative * Markers(2).TimeStamp
            p.Latitude = K1relative * Markers(1).Latitude + K2relative * Markers(2).Latitude
            p.Longitude = K1relative * Markers(1).Longitude + K2relative * Markers(2).Longitude
            p.Altitude = K1relative * Markers(1).Altitude + K2relative * Markers(2).Altitude
            Markers.Add(p, , 1)
        End If
        ' Same linear extension forward from the last two markers to sweep CampX. It is skipped
        ' when fewer than two markers remain.
        If ((Markers.Count >= 2) AndAlso (Markers(Markers.Count).IdSweep < MyBscan.CampX)) Then
            p = New SinglePoint
            p.IdSWeep = MyBscan.CampX
            p.Code = Markers(Markers.Count).Code
            p.ZoneUtm = Markers(Markers.Count).ZoneUtm
            ' Hemisphere is taken from the first marker, while the zone comes from the last one.
            p.HemisphereUtm = Markers(1).HemisphereUtm
            j = Markers.Count
            h = Markers.Count - 1
            K1relative = CSng(Markers(j).IdSweep - (p.IdSWeep)) / CSng(Markers(j).IdSweep - Markers(h).IdSweep)
            K2relative = CSng(p.IdSWeep - Markers(h).IdSweep) / CSng(Markers(j).IdSweep - Markers(h).IdSweep)
            p.XUtm = K1relative * Markers(h).XUTM + K2relative * Markers(j).XUTM
            p.YUtm = K1relative * Markers(h).YUTM + K2relative * Markers(j).YUTM
            p.ZUtm = K1relative * Markers(h).ZUTM + K2relative * Markers(j).ZUTM
            p.Timestamp = K1relative * Markers(h).TimeStamp + K2relative * Markers(j).TimeStamp
            p.Latitude = K1relative * Markers(h).Latitude + K2relative * Markers(j).Latitude
            p.Longitude = K1relative * Markers(h).Longitude + K2relative * Markers(j).Longitude
            p.Altitude = K1relative * Markers(h).Altitude + K2relative * Markers(j).Altitude
            Markers.Add(p)
        End If
    End Sub
End Class
