' Keeps a 1-based, fixed-capacity array of trajectory markers for one survey line and saves it as
' a tagged text file. Markers come in two ways. AddUTMPositionPoint takes UTM fixes and filters
' them by time gap, distance-per-time ratio, minimum spacing and interdicted time windows.
' AddRadarCoord takes along-line distances and turns them into coordinates through the shared
' LineZero. EndPhase and ApplyNewGridTrajectoryToCurrentSwath finish or reshape the array and then
' rewrite the file through WriteOnFile, while RestoreFromFile reads it back, thinning and
' de-jittering the markers. ResetData and a LineZero must be in place before markers are added,
' because the adders write into existing Marker objects.
Option Explicit On
Imports GPRConfigurationNET

Public Class TrajectoryManager
    ''' <summary>
    ''' Upper bound of Points; slot 0 is never used, so markers occupy indices 1 to NMarkers.
    ''' </summary>
    Const Max__Markers As Integer = 60000

    ''' <summary>
    ''' Sweep id stamped on each new marker and used by EndPhase to extrapolate one final marker.
    ''' </summary>
    Public LastIdSweep As Integer = 0

    Public LongReferenceRadarTimeStamp As Long, ReferenceRadarTimeStamp As Double

    Public ReferenceTimeStamp As Double

    Public FirstTimeStamp As Double
    Public LastTimeStamp As Double
    Public NMarkers As Integer
    Public Points(Max__Markers) As Marker
    Public GPSEnabled As Boolean
    Public AcqRadarPull As Boolean = False
    Public ZoneUTM As Integer = 0
    Public HemisphereUTM As Integer = 1
    Public DataAcquiring As Boolean = True
    Public MinDistanceBetweenMarkers As Double = 0.000001
    Private ExternalDeviceSystem As String = "ENCODER"
    Private MinNumSatellites As Integer = 5
    Private ApplicationPath As String
    Private TDirection As Boolean = False

    Private LineZero As LineZero, Last_XUtm As Double, Last_YUtm As Double, Last_ZUtm As Double

    Private My_Min_Markers_Range_GPS = Min_Markers_Range_GPS

    Private MYReferenceSwath As DXI_Swath

    ''' <summary>
    ''' Interdicted window in the same scaled units as Marker.LongTime; GPS markers whose LongTime
    ''' falls inside it are flagged as not acquiring.
    ''' </summary>
    Private InterdictedLongTime1 As Long = -1000, InterdictedLongTime2 As Long = -1000

    Private Declare Function GeoConv_GGA_To_Geodetic_Deg Lib "GeoConv2.dll" (ByRef latDEG As Integer, ByRef latMIN As Double, ByRef lonDEG As Integer, ByRef lonMIN As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Integer
    Private Declare Function GeoConv_Geodetic_Deg_To_UTM Lib "GeoConv2.dll" (ByRef Latitude As Double, ByRef Longitude As Double, ByRef ZoneUTM As Integer, ByRef HemisphereUTM As Integer, ByRef XUtm As Double, ByRef YUtm As Double) As Integer
    Private Declare Function GeoConv_Longitude_to_String Lib "GeoConv2.dll" (ByRef in_longitude As Double, ByRef Str As String, ByRef strSize As Integer, ByRef use_NSEW As Boolean, ByRef use_Minutes As Boolean, ByRef use_Seconds As Boolean) As Integer
    Private Declare Function GeoConv_Latitude_to_String Lib "GeoConv2.dll" (ByRef in_latitude As Double, ByRef Str As String, ByRef strSize As Integer, ByRef use_NSEW As Boolean, ByRef use_Minutes As Boolean, ByRef use_Seconds As Boolean) As Integer
    Private Declare Sub SetArrayConfig Lib "GredProcesKernelF6.dll" (ByRef NChannels As Integer, ByRef XBias As Single, ByRef YBias As Single)

    ''' <summary>
    ''' The Object argument is converted to DXI_Swath at assignment, so a value of another type
    ''' fails at run time here.
    ''' </summary>
    Public Sub Init(ByRef DXI_swath As Object)
        MYReferenceSwath = DXI_swath
    End Sub

    ''' <summary>
    ''' Creates a fresh Marker in every slot from 1 to Max__Markers; the add methods only set fields
    ''' on Points(NMarkers + 1), so this must run first.
    ''' </summary>
    Public Sub ResetData()
        Dim i As Integer
        For i = 1 To Max__Markers
            Points(i) = New Marker
        Next i
        NMarkers = 0
    End Sub

    ''' <summary>
    ''' Appends one extrapolated marker when sweeps were recorded past the last marker, then
    ''' rewrites the file. For example, the previous marker at sweep 100, the last at 120 and
    ''' LastIdSweep 130 give m = 0.5, so the new XH is last XH + (last XH − previous XH) × 0.5.
    ''' </summary>
    Public Sub EndPhase(ByVal LastTimeStamp As Double, ByVal FileGec As String)
        Dim P0 As Marker, m As Single = 2
        P0 = New Marker
        If NMarkers > 1 Then
            ' Skipped when the last two markers share a sweep id, which also keeps the division
            ' below from being by zero.
            If LastIdSweep > Points(NMarkers).IdSweep And Points(NMarkers).IdSweep <> Points(NMarkers - 1).IdSweep Then
                m = Math.Abs(CSng(LastIdSweep - Points(NMarkers).IdSweep) / CSng(Points(NMarkers).IdSweep - Points(NMarkers - 1).IdSweep))
                Points(NMarkers + 1).Time = LastTimeStamp
                Points(NMarkers + 1).XH = Points(NMarkers).XH + (Points(NMarkers).XH - Points(NMarkers - 1).XH) * m
                Points(NMarkers + 1).YH = Points(NMarkers).YH + (Points(NMarkers).YH - Points(NMarkers - 1).YH) * m
                Points(NMarkers + 1).ZH = Points(NMarkers).ZH + (Points(NMarkers).ZH - Points(NMarkers - 1).ZH) * m
                Points(NMarkers + 1).DataAcquiring = True
                NMarkers += 1
            End If
        End If
        Call WriteOnFile(FileGec)
    End Sub

    ''' <summary>
    ''' The LineZero parameter shadows the field, so positions come from the object passed in, while
    ''' WriteOnFile still writes the header from the field.
    ''' </summary>
    Public Sub ApplyNewGridTrajectoryToCurrentSwath(ByVal FileGec As String, ByVal NewLenght As Single, ByVal LineZero As LineZero)
        Dim i As Integer, MyVectorS(NMarkers) As Single, Sums As Single
        MyVectorS(1) = 0
        For i = 2 To NMarkers
            ' MyVectorS holds the cumulative horizontal path length. For points (0,0), (3,4) and
            ' (3,10) it is 0, 5 and 11.
            MyVectorS(i) = MyVectorS(i - 1) + Math.Sqrt((Points(i).XH - Points(i - 1).XH) * (Points(i).XH - Points(i - 1).XH) + (Points(i).YH - Points(i - 1).YH) * (Points(i).YH - Points(i - 1).YH))
        Next
        ' Rescales the path so its total equals NewLenght. With a total of 11 and NewLenght 22,
        ' the factor is 2, giving 0, 10 and 22. A tiny NewLenght or a zero-length path leaves the
        ' distances unscaled.
        If NewLenght > 0.001 AndAlso MyVectorS(NMarkers) > 0 Then
            Sums = NewLenght / MyVectorS(NMarkers)
            For i = 1 To NMarkers
                MyVectorS(i) = MyVectorS(i) * Sums
            Next
        End If
        For i = 1 To NMarkers
            ' Each marker's XH, YH and ZH are passed with its scaled distance, so the new
            ' positions rely on GetUtmPosition writing back through these arguments.
            Call LineZero.GetUtmPosition(MyVectorS(i), Points(i).XH, Points(i).YH, Points(i).ZH)
        Next
        Call WriteOnFile(FileGec)
    End Sub


    ''' <summary>
    ''' Rewrites the whole file with FileOpen, PrintLine for tags and WriteLine for comma-separated
    ''' values, which RestoreFromFile reads back with Input.
    ''' </summary>
    Private Sub WriteOnFile(ByVal FileGec As String)
        Dim N As Integer
        Dim i As Integer
        Dim MyCollection As New Collection, MyMarker As Marker
        MyCollection.Clear()
        Dim FileGec_0 As String = FileGec & "_0"
        ' The _0 copy is made only once, so it keeps the first saved version, which
        ' GetCurrentSwathInfo reads when original data is asked for.
        If My.Computer.FileSystem.FileExists(FileGec) And Not My.Computer.FileSystem.FileExists(FileGec_0) Then
            Call My.Computer.FileSystem.CopyFile(FileGec, FileGec_0)
        End If
        N = FreeFile()
        Call FileOpen(N, FileGec, OpenMode.Output)
        Call PrintLine(N, "<VERSION>")
        Call PrintLine(N, "07.00.000")
        If GPSEnabled Then
            Call PrintLine(N, "<GPS ENABLED>")
        End If
        If LineZero.CurrentInversion Then
            Call PrintLine(N, "<INVERTED DIRECTION>")
        End If
        If (AcqRadarPull) Then
            Call PrintLine(N, "<ACQ PULL>")
        End If
        If GPSEnabled Then
            ' With GPS the direction tag follows CurrentDirection rather than LineZero's
            ' direction.
            If CurrentDirection = "T" Then
                Call PrintLine(N, "<T DIRECTION>")
            Else
                Call PrintLine(N, "<L DIRECTION>")
            End If
        Else
            If LineZero.CurrentDirection = "T" Then
                Call PrintLine(N, "<T DIRECTION>")
            Else
                Call PrintLine(N, "<L DIRECTION>")
            End If
        End If
        Call PrintLine(N, "<T/L COORDINATES>")
        Call WriteLine(N, LineZero.CurrentTCoord0, LineZero.CurrentLCoord0)
        Call PrintLine(N, "<UTM_ZONE>")
        Call WriteLine(N, ZoneUTM, HemisphereUTM)
        Call PrintLine(N, "<SYNCHRO>")
        Call WriteLine(N, ReferenceTimeStamp, ReferenceRadarTimeStamp)
        Call PrintLine(N, "<VALID_MARKERS_SWEEP>")
        ' The first marker is always written. Each later marker is written only when it and its
        ' predecessor are both acquiring. For flags T, T, F, T this gives NValid = 2.
        Dim NValid As Integer = 1
        For i = 2 To NMarkers
            If Points(i).DataAcquiring And Points(i - 1).DataAcquiring Then
                NValid += 1
            End If
            ' Each pair with a non-acquiring end becomes an invalid interval from the previous
            ' time to this time, stored in Time and Alfa. The flags T, T, F, T yield (t2,t3) and
            ' (t3,t4).
            If Not Points(i).DataAcquiring Or Not Points(i - 1).DataAcquiring Then
                MyMarker = New Marker
                MyMarker.Time = Points(i - 1).Time
                MyMarker.Alfa = Points(i).Time
                MyCollection.Add(MyMarker)
            End If
        Next
        Call WriteLine(N, NValid)
        Call WriteLine(N, Points(1).Time, Points(1).XH, Points(1).YH, Points(1).ZH)
        For i = 2 To NMarkers
            If Points(i).DataAcquiring And Points(i - 1).DataAcquiring Then
                Call WriteLine(N, Points(i).Time, Points(i).XH, Points(i).YH, Points(i).ZH)
            End If
        Next
        If MyCollection.Count > 0 Then
            Call PrintLine(N, "<INVALID_INTERVALS>")
            Call WriteLine(N, MyCollection.Count)
            For i = 1 To MyCollection.Count
                Call WriteLine(N, MyCollection(i).Time, MyCollection(i).Alfa)
            Next
            MyCollection.Clear()
        End If
        FileClose(N)
    End Sub

    ''' <summary>
    ''' Header tags may come in any order but must all precede &lt;VALID_MARKERS_SWEEP&gt;, which
    ''' ends the tag loop. Missing tags leave the defaults set just below.
    ''' </summary>
    Public Sub RestoreFromFile(ByVal SystemConfig As GPR_System_Configuration, ByVal FileGec As String)
        Dim N As Integer, TagDescription As String, i As Integer, K As Integer, DeltaRef As Double = 0
        Dim Px As Marker, D As Double, Delta_Marker_Min As Double = 0.02, P1 As Double, P2 As Double, P3 As Double
        If My.Computer.FileSystem.FileExists(FileGec) Then
            ' The converter always starts from a new LineZero. Otherwise the existing one is reused
            ' and its direction, inversion and origin are overwritten from the file.
            If ApplicationType = HDConverterApp Or LineZero Is Nothing Then
                LineZero = New LineZero
            End If
            ' These are reset before parsing so that a file lacking a tag falls back to L
            ' direction, no inversion, no pull and no GPS.
            LineZero.CurrentDirection = "L" : LineZero.CurrentInversion = False
            AcqRadarPull = False
            ReferenceTimeStamp = 0
            GPSEnabled = False
            NMarkers = 0
            N = FreeFile()
            Call FileOpen(N, FileGec, OpenMode.Input)
            Try

            TagDescription = ""
            Do While TagDescription <> "<VALID_MARKERS_SWEEP>"
                TagDescription = LineInput(N)
                If TagDescription = "<INVERTED DIRECTION>" Then
                    LineZero.CurrentInversion = True
                End If
                If TagDescription = "<ACQ PULL>" Then
                    AcqRadarPull = True
                End If
                ' Under GPS the thinning threshold becomes Min_Markers_Range_GPS, but only for
                ' markers read after this tag.
                If TagDescription = "<GPS ENABLED>" Then
                    Delta_Marker_Min = Min_Markers_Range_GPS
                    GPSEnabled = True
                End If
                If TagDescription = "<T DIRECTION>" Then
                    LineZero.CurrentDirection = "T"
                End If
                If TagDescription = "<T/L COORDINATES>" Then
                    Call Input(N, LineZero.CurrentTCoord0)
                    Call Input(N, LineZero.CurrentLCoord0)
                End If
                If TagDescription = "<SYNCHRO>" Then
                    Call Input(N, ReferenceTimeStamp)
                    Call Input(N, ReferenceRadarTimeStamp)
                End If
                ' <DELTA_SYNCHRO> is never written by WriteOnFile; when present, its value is
                ' added to every marker time read.
                If TagDescription = "<DELTA_SYNCHRO>" Then
                    Call Input(N, DeltaRef)
                End If
                If TagDescription = "<UTM_ZONE>" Then
                    Call Input(N, ZoneUTM)
                    Call Input(N, HemisphereUTM)
                End If
            Loop
            Call Input(N, NMarkers)
            K = 0
            ' Px is a single reused buffer. Its values are copied field by field into Points(K),
            ' so kept markers never share it.
            Px = New Marker
            ' D starts at 1.0, so the first marker is kept whenever the threshold is below 1.0.
            ' Later markers are kept only if they lie farther than the threshold from the last
            ' kept one.
            D = 1.0#
            For i = 1 To NMarkers
                ' A new Marker is created for each index read; because K never exceeds i,
                ' Points(K) always exists.
                Points(i) = New Marker
                Call Input(N, Px.Time)
                Px.Time = Px.Time + DeltaRef
                Call Input(N, Px.XH)
                Call Input(N, Px.YH)
                Call Input(N, Px.ZH)
                If i > 1 Then
                    D = Math.Sqrt((Px.XH - Points(K).XH) * (Px.XH - Points(K).XH) + (Px.YH - Points(K).YH) * (Px.YH - Points(K).YH))
                End If
                If D > Delta_Marker_Min Then
                    K += 1
                    Points(K).Time = Px.Time
                    Points(K).XH = Px.XH
                    Points(K).YH = Px.YH
                    Points(K).ZH = Px.ZH
                    Points(K).DataAcquiring = True
                    If K > 3 And GPSEnabled Then
                        P1 = Points(K - 2).XH - Points(K - 3).XH
                        P2 = Points(K - 1).XH - Points(K - 2).XH
                        P3 = Points(K).XH - Points(K - 1).XH
                        ' Removes back-and-forth jitter in X. For X values 0, 1, 0.5 and 1.5 the
                        ' steps are 1, −0.5 and 1, so the third marker is replaced by the fourth
                        ' and K drops by one.
                        If P2 * P1 < 0 And P3 * P2 < 0 And P3 * P1 >= 0 Then
                            Points(K - 1).Time = Points(K).Time
                            Points(K - 1).XH = Points(K).XH
                            Points(K - 1).YH = Points(K).YH
                            Points(K - 1).ZH = Points(K).ZH
                            K -= 1
                        End If
                    End If
                End If
            Next i
            ' The kept count replaces the count read from the file. Every kept marker is marked
            ' acquiring, because the file stores no flags.
            NMarkers = K
            Finally
                FileClose(N)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Returns L, 0, 0 when no LineZero has been set.
    ''' </summary>
    Public Sub GetLineZeroInfo(ByRef Direction As String, ByRef TCoord0 As Single, ByRef LCoord0 As Single)
        Direction = "L" : TCoord0 = 0 : LCoord0 = 0
        If Not LineZero Is Nothing Then
            Direction = LineZero.CurrentDirection : TCoord0 = LineZero.CurrentTCoord0 : LCoord0 = LineZero.CurrentLCoord0
        End If
    End Sub

    ''' <summary>
    ''' Always returns 0. With OriginalData and an existing _0 copy, it reads only that file's
    ''' header. TCoord and LCoord keep their incoming values if the copy has no coordinate tag.
    ''' </summary>
    Public Function GetCurrentSwathInfo(ByVal OriginalData As Boolean, ByRef FileGec_0 As String, ByRef Direction As String, ByRef InvertedDirection As Boolean, ByRef TCoord As Single, ByRef LCoord As Single) As Integer
        Dim sxx As String, N As Integer, Result As Integer = 0
        If (Not OriginalData) Or Not My.Computer.FileSystem.FileExists(FileGec_0) Then
            Direction = LineZero.CurrentDirection : InvertedDirection = LineZero.CurrentInversion : TCoord = LineZero.CurrentTCoord0 : LCoord = LineZero.CurrentLCoord0
        Else
            InvertedDirection = False : Direction = "L"
            N = FreeFile()
            Call FileOpen(N, FileGec_0, OpenMode.Input)
            sxx = ""
            Do While sxx <> "<VALID_MARKERS_SWEEP>"
                sxx = LineInput(N)
                If (sxx = "<INVERTED DIRECTION>") Then
                    InvertedDirection = True
                End If
                If (sxx = "<T DIRECTION>") Then
                    Direction = "T"
                End If
                If (sxx = "<T/L COORDINATES>") Then
                    Call Input(N, TCoord)
                    Call Input(N, LCoord)
                End If
            Loop
            FileClose(N)
        End If
        Return Result
    End Function

    Public Sub SetReferenceTimeStamp(ByVal Reference_Time_Stamp As Double)
        ReferenceTimeStamp = Reference_Time_Stamp
    End Sub

    Public Sub SetLineZero(ByRef Line_Zero As LineZero)
        LineZero = Line_Zero
    End Sub
    ''' <summary>
    ''' Only resets the count; the Marker objects stay allocated and are reused.
    ''' </summary>
    Public Sub Clear()
        NMarkers = 0
    End Sub

    Public Function AddUTMPositionPoint(ByVal TimeStamp As Double, ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double, ByVal Zone As Integer, ByVal Hemisphere As Integer) As Integer
        ' TagCorr persists between calls and refers to the last accepted acquiring marker. It is
        ' cleared whenever the array restarts at zero.
        Static TagCorr As Marker = Nothing
        Dim D_UTM As Double, D0 As Double

        Last_XUtm = XH
        Last_YUtm = YH
        Last_ZUtm = ZH
        ZoneUTM = Zone
        HemisphereUTM = Hemisphere
        Dim Result As Integer = 0
        GPSEnabled = True
        If NMarkers = 0 Then
            TagCorr = Nothing
            NMarkers += 1
            ' Times are stored relative to ReferenceTimeStamp. LongTime is that time times 100000,
            ' rounded, so 1.23456 becomes 123456.
            Points(NMarkers).Time = TimeStamp - ReferenceTimeStamp
            Points(NMarkers).LongTime = CLng(Points(NMarkers).Time / 0.00001)
            LastTimeStamp = Points(NMarkers).Time
            Points(NMarkers).XH = XH
            Points(NMarkers).YH = YH
            Points(NMarkers).ZH = ZH
            Points(NMarkers).DataAcquiring = DataAcquiring
            Points(NMarkers).Index = NMarkers
            Points(NMarkers).IdSweep = LastIdSweep
            Call UpdateLastMarker(Points(NMarkers).Time, Points(NMarkers).XH, Points(NMarkers).YH, Points(NMarkers).ZH)
        Else
            ' A fix not more than 0.01 later than the last marker is ignored silently and returns
            ' 0.
            If TimeStamp - ReferenceTimeStamp > Points(NMarkers).Time + 0.01 Then
                Points(NMarkers + 1).Time = TimeStamp - ReferenceTimeStamp
                Points(NMarkers + 1).LongTime = CLng(Points(NMarkers + 1).Time / 0.00001)
                LastTimeStamp = Points(NMarkers + 1).Time
                Points(NMarkers + 1).XH = XH
                Points(NMarkers + 1).YH = YH
                Points(NMarkers + 1).ZH = ZH
                Points(NMarkers + 1).DataAcquiring = True
                Points(NMarkers + 1).IdSweep = LastIdSweep
                ' The 10^-16 term keeps the ratio below finite when two times are equal.
                D_UTM = Math.Abs(Points(NMarkers).Time - Points(NMarkers + 1).Time) + 10 ^ -16
                D0 = Math.Sqrt((Points(NMarkers).XH - XH) * (Points(NMarkers).XH - XH) + (Points(NMarkers).YH - YH) * (Points(NMarkers).YH - YH))
                ' The candidate already written into slot NMarkers + 1 is only counted if it
                ' passes here. A rejected candidate stays in that slot until the next accepted fix
                ' overwrites it.
                If D0 / D_UTM < Max_Trj_Acceleration And D0 > My_Min_Markers_Range_GPS Then
                    My_Min_Markers_Range_GPS = Min_Markers_Range_GPS
                    Points(NMarkers + 1).Index = NMarkers + 1
                    NMarkers += 1
                    Call UpdateLastMarker(Points(NMarkers).Time, Points(NMarkers).XH, Points(NMarkers).YH, Points(NMarkers).ZH)
                    ' Re-checks the last up to 11 markers, so a window opened or closed a little
                    ' late still flags recent markers as not acquiring.
                    For i As Integer = Math.Max(NMarkers - 10, 1) To NMarkers
                        If Points(i).DataAcquiring And Points(i).LongTime >= InterdictedLongTime1 And Points(i).LongTime <= InterdictedLongTime2 Then
                            Points(i).DataAcquiring = False
                        End If
                    Next
                    If Points(NMarkers).DataAcquiring Then
                        If TagCorr Is Nothing Then
                            TagCorr = Points(NMarkers)
                        Else
                            D0 = Math.Sqrt((Points(NMarkers).XH - TagCorr.XH) * (Points(NMarkers).XH - TagCorr.XH) + (Points(NMarkers).YH - TagCorr.YH) * (Points(NMarkers).YH - TagCorr.YH))
                            If D0 > My_Min_Markers_Range_GPS Then
                                TagCorr = Points(NMarkers)
                            Else
                                ' An acquiring marker too close to TagCorr is dropped from the
                                ' count, even though UpdateLastMarker has already been called with
                                ' it.
                                NMarkers -= 1
                            End If
                        End If
                    End If
                Else
                    ' A jump that is too fast or too short adds nothing and returns Error_JumpPosition (130).
                    Result = Error_JumpPosition
                End If
            End If
        End If
        Return Result
    End Function

    ''' <summary>
    ''' LongTime here is a clock count relative to LongReferenceRadarTimeStamp, not the scaled time
    ''' used in the GPS path.
    ''' </summary>
    Public Sub AddRadarCoord(ByVal ClockCounter As Integer, ByVal TimeStamp As Double, ByVal Xs As Single, ByVal DataAcquiring As Boolean)
        GPSEnabled = False
        NMarkers += 1
        Points(NMarkers).Time = TimeStamp
        Points(NMarkers).LongTime = ClockCounter - LongReferenceRadarTimeStamp
        Points(NMarkers).DataAcquiring = DataAcquiring
        Points(NMarkers).IdSweep = LastIdSweep
        LineZero.GetUtmPosition(Xs, Points(NMarkers).XH, Points(NMarkers).YH, Points(NMarkers).ZH)
        Call UpdateLastMarker(Points(NMarkers).Time, Points(NMarkers).XH, Points(NMarkers).YH, Points(NMarkers).ZH)
        ' Drops the new marker when its X plus Y offset from the previous one is below
        ' MinDistanceBetweenMarkers; UpdateLastMarker has already seen it.
        If NMarkers > 1 AndAlso Math.Abs(Points(NMarkers).XH - Points(NMarkers - 1).XH) + Math.Abs(Points(NMarkers).YH - Points(NMarkers - 1).YH) < MinDistanceBetweenMarkers Then
            NMarkers -= 1
        End If
    End Sub

    Public Sub GetMarkers(ByVal TimeStamp As Double, ByRef PointLeft As Marker, ByRef PointRight As Marker)
    End Sub

    ''' <summary>
    ''' Opens a window that is effectively unbounded. StartInterdictedInterval(2.0) gives 199999 to
    ''' 199999 + 1000000000, until EndInterdictedInterval sets the end.
    ''' </summary>
    Public Sub StartInterdictedInterval(ByVal TimeStamp As Double)
        Dim LongCurrentTime As Long = CLng(TimeStamp / 0.00001)
        InterdictedLongTime1 = LongCurrentTime - 1 : InterdictedLongTime2 = InterdictedLongTime1 + 1000000000
    End Sub

    ''' <summary>
    ''' EndInterdictedInterval(3.0) sets the end to 299999, so markers with LongTime from 199999 to
    ''' 299999 are flagged.
    ''' </summary>
    Public Sub EndInterdictedInterval(ByVal TimeStamp As Double)
        Dim LongCurrentTime As Long = CLng(TimeStamp / 0.00001)
        InterdictedLongTime2 = LongCurrentTime - 1
    End Sub
End Class
