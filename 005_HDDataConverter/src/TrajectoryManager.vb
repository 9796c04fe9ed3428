' Keeps a 1-based Collection of trajectory markers, each with a time and XH/YH/ZH coordinates, and
' moves them between memory and tagged text position files. RestoreFromFile parses a file tag by
' tag and passes each marker through AddUTMPositionPoint, which stores times relative to
' ReferenceTimeStamp. WriteNewFilePos restores any existing .pos file only to keep its header
' values, then discards those points, samples new ones from matching RAW*.Scan files, and rewrites
' the file through WriteOnFile, whose tags RestoreFromFile reads back. AddPointZero builds a
' separate kind of point carrying cumulative path distance and heading.
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Math


Friend Class TrajectoryManager

    Private Const NO_Error As Integer = 0
    Private Const Error_JumpPosition = 130 ' codice errore

    Private Const Min_Markers_Range As Single = 0.6!
    Private Const Max_Trj_Acceleration As Single = 8.0!

    Private ExternalDeviceSystem As String = "ENCODER"

    Private MinNumSatellites As Integer = 5 ' minimun number of satellites

    Dim ApplicationPath As String ' REAL TIME TEST

    Private Declare Function GeoConv_GGA_To_Geodetic_Deg Lib "GeoConv2.dll" (ByRef latDEG As Integer, ByRef latMIN As Double, ByRef lonDEG As Integer, ByRef lonMIN As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Integer
    Private Declare Function GeoConv_Geodetic_Deg_To_UTM Lib "GeoConv2.dll" (ByRef Latitude As Double, ByRef Longitude As Double, ByRef ZoneUTM As Integer, ByRef HemisphereUTM As Integer, ByRef XUtm As Double, ByRef YUtm As Double) As Integer
    Private Declare Function GeoConv_Longitude_to_String Lib "GeoConv2.dll" (ByRef in_longitude As Double, ByRef Str As String, ByRef strSize As Integer, ByRef use_NSEW As Boolean, ByRef use_Minutes As Boolean, ByRef use_Seconds As Boolean) As Integer
    Private Declare Function GeoConv_Latitude_to_String Lib "GeoConv2.dll" (ByRef in_latitude As Double, ByRef Str As String, ByRef strSize As Integer, ByRef use_NSEW As Boolean, ByRef use_Minutes As Boolean, ByRef use_Seconds As Boolean) As Integer
    Private Declare Sub SetArrayConfig Lib "GredProcesKernelF6.dll" (ByRef NChannels As Integer, ByRef XBias As Single, ByRef YBias As Single)

    '*************************************** GET REFERENCE FRAME *************************************************************
    Public ReferenceTimeStamp As Double ' reference time Stamp 
    '*************************************************************************************************************************


    '*************************************************************************************************************************
    Public ReferenceRadarTimeStamp As Double ' reference system reference time Stamp 
    '*************************************************************************************************************************


    '******************************************** GET SINCRO TIME STAMP ******************************************************
    Public DeltaTSynchro As Double = 0.0!
    Public FirstTimeStamp As Double
    ''' <summary>
    ''' Set by AddUTMPositionPoint to the newest marker's time relative to ReferenceTimeStamp, not
    ''' to an absolute timestamp.
    ''' </summary>
    Public LastTimeStamp As Double
    '*************************************************************************************************************************


    '*************************************************************************************************************************
    Public Points As Collection = New Collection ' trasjectory points 
    Public GPSEnabled As Boolean = False
    Public InvertedDirection As Boolean = False
    Public AcqPull As Boolean = False
    ''' <summary>
    ''' Either "L" or "T"; RestoreFromFile uses it to decide whether TCoord or LCoord becomes
    ''' XOffset.
    ''' </summary>
    Public Direction As String = "L"
    Public TCoord As Single = 0.0!
    Public LCoord As Single = 0.0!

    ''' <summary>
    ''' Filled at the end of RestoreFromFile from LCoord when Direction is "T", otherwise from
    ''' TCoord.
    ''' </summary>
    Public XOffset As Single = 0.0!
    '*************************************************************************************************************************

    Public Sub EndPhase(ByVal FileGec As String)

        Dim FileNum As Integer = FreeFile()
        Dim I As Integer

        ' Output mode truncates any existing file; the rows are written with no tags, so
        ' RestoreFromFile, which reads markers only after a <VALID_MARKERS_SWEEP> line, would load
        ' nothing from this file.
        FileOpen(FileNum, FileGec, OpenMode.Output)

        ' Collection indexes start at 1, so the loop runs 1 to Count and does nothing when there
        ' are no points.
        For I = 1 To Points.Count

            WriteLine(FileNum, Points(I).Time, Points(I).XH, Points(I).YH, Points(I).ZH)

        Next

        FileClose(FileNum)

    End Sub

    Public Sub SetReferenceTimeStamp(ByVal Reference_Time_Stamp As Double)

        ReferenceTimeStamp = Reference_Time_Stamp

    End Sub

    Public Sub Clear()

        Points.Clear()

    End Sub

    '******************************************************** ADD ZERO POINT *******************************************************
    Public Sub AddPointZero(ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double)

        Dim MarkerP As New Marker
        MarkerP.Type = "ZERO"

        MarkerP.XH = XH
        MarkerP.YH = YH
        MarkerP.ZH = ZH

        ' The first point has no predecessor, so its path distance and heading start at zero.
        If Points.Count = 0 Then

            MarkerP.Xs = 0.0!
            MarkerP.SinAlfa = 0.0!
            MarkerP.CosAlfa = 0.0!

        Else

            ' set profile coordinate

            MarkerP.Xs = Points(Points.Count).Xs + Sqrt((XH - Points(Points.Count).XH) ^ 2 + (YH - Points(Points.Count).YH) ^ 2 + (ZH - Points(Points.Count).ZH) ^ 2)

            ' Heading uses only horizontal distance; the added 0.000001 keeps the division finite
            ' when two points share X and Y, and then gives SinAlfa and CosAlfa of 0. For (3,4,0)
            ' after (0,0,0) they come out near 0.8 and 0.6.
            Dim LocalDistance As Double = Sqrt((XH - Points(Points.Count).XH) ^ 2 + (YH - Points(Points.Count).YH) ^ 2) + 0.000001

            MarkerP.SinAlfa = (YH - Points(Points.Count).YH) / LocalDistance
            MarkerP.CosAlfa = (XH - Points(Points.Count).XH) / LocalDistance

        End If

        Points.Add(MarkerP)

    End Sub
    '*******************************************************************************************************************************


    '******************************************************** ADD COORDINATE POINT *******************************************************
    Private Function AddUTMPositionPoint(ByVal TimeStamp As Double, ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double) As Integer

        Dim MarkerP As New Marker
        Dim DeltaTime As Double

        ' The shown code never changes this result, so callers always get NO_Error.
        AddUTMPositionPoint = NO_Error

        If Points.Count = 0 Then

            ' Stored time is relative to ReferenceTimeStamp, so that field must be set before
            ' points are added.
            MarkerP.Time = TimeStamp - ReferenceTimeStamp

            LastTimeStamp = MarkerP.Time

            MarkerP.XH = XH
            MarkerP.YH = YH
            MarkerP.ZH = ZH

            Points.Add(MarkerP)

        Else

            ' Both branches store the same fields; every call appends a point, with no rejection
            ' of any sample.
            MarkerP.Time = TimeStamp - ReferenceTimeStamp
            LastTimeStamp = MarkerP.Time

            MarkerP.XH = XH
            MarkerP.YH = YH
            MarkerP.ZH = ZH

            DeltaTime = Abs(Points(Points.Count).time - MarkerP.Time) + 1E-16

            Dim AbsVelocity As Double = Sqrt(((Points(Points.Count).XH - XH) * (Points(Points.Count).XH - XH) + (Points(Points.Count).yH - YH) * (Points(Points.Count).yH - YH))) / DeltaTime

            Points.Add(MarkerP)

        End If

    End Function

    Public Sub RestoreFromFile(ByVal SystemConfig As GPRConfigurationNET.GPR_System_Configuration, ByVal FileGec As String)

        Dim FileNum As Integer
        Dim LineRestored As String

        Dim MarkerCounter As Integer

        Dim I As Integer

        Dim TimeStamp As Double
        Dim XH, ZH, YH As Double

        ' These defaults are reset even when the file is missing, but Points and
        ' ReferenceTimeStamp are then left unchanged.
        Direction = "L"
        TCoord = 0.0!
        LCoord = 0.0!
        DeltaTSynchro = 0.0

        If My.Computer.FileSystem.FileExists(FileGec) = True Then

            ReferenceTimeStamp = 0.0
            GPSEnabled = False
            Points.Clear()

            FileNum = FreeFile()
            FileOpen(FileNum, FileGec, OpenMode.Input)

            GPSEnabled = False
            InvertedDirection = False
            AcqPull = False


            ' Each line is read whole and compared with the exact tag strings; lines that match no
            ' case, such as <VERSION>, its value line, or <L DIRECTION>, are skipped, and Input
            ' then reads the comma-delimited values that follow a tag.
            Do While Not EOF(FileNum)


                LineRestored = LineInput(FileNum)

                Select Case LineRestored

                    Case "<UTM_ZONE>"
                        Input(FileNum, ZoneUTM)
                        Input(FileNum, HemisphereUTM)
                    Case "<GPS ENABLED>"
                        GPSEnabled = True
                    Case "<INVERTED DIRECTION>"
                        InvertedDirection = True
                    Case "<ACQ PULL>"
                        AcqPull = True
                    Case "<T DIRECTION>"
                        Direction = "T"
                    Case "<T/L COORDINATES>"
                        Input(FileNum, TCoord)
                        Input(FileNum, LCoord)
                    Case "<SYNCHRO>"
                        Input(FileNum, ReferenceTimeStamp)
                        Input(FileNum, ReferenceRadarTimeStamp)
                    Case "<DELTA_SYNCHRO>"
                        Input(FileNum, DeltaTSynchro)
                    Case "<VALID_MARKERS_SWEEP>"
                        Input(FileNum, MarkerCounter)

                        ' <SYNCHRO> and <DELTA_SYNCHRO> must come before this tag to take effect.
                        ' Without ApplyPos the delta shifts the reference; with it, the delta
                        ' shifts each marker time instead.
                        If ApplyPos = False Then
                            ReferenceTimeStamp = ReferenceTimeStamp - DeltaTSynchro
                        End If

                        For I = 1 To MarkerCounter
                            Input(FileNum, TimeStamp)

                            If ApplyPos = True Then
                                TimeStamp = TimeStamp + DeltaTSynchro
                            End If

                            Input(FileNum, XH)
                            Input(FileNum, YH)
                            Input(FileNum, ZH)
                            ' Adding ReferenceTimeStamp here cancels the subtraction inside
                            ' AddUTMPositionPoint. Example with reference 100, delta 2, file time
                            ' 5: with ApplyPos the stored time is 7 and the reference stays 100;
                            ' without it the stored time is 5 and the reference becomes 98.
                            AddUTMPositionPoint(TimeStamp + ReferenceTimeStamp, XH, YH, ZH)
                        Next I


                End Select

            Loop

            FileClose(FileNum)

            If Direction = "T" Then
                XOffset = LCoord
            Else
                XOffset = TCoord
            End If

        End If

    End Sub
    Private Sub WriteOnFile(ByVal FileGec As String)

        Dim FileNum As Integer = FreeFile()
        Dim I As Integer

        FileOpen(FileNum, FileGec, OpenMode.Output)

        ' Tags are written in the layout RestoreFromFile parses; direction is always L with 0,0
        ' coordinates, so T direction or coordinates read earlier are not carried into the new
        ' file.
        PrintLine(FileNum, "<VERSION>")
        PrintLine(FileNum, "07.00.000")

        PrintLine(FileNum, "<L DIRECTION>")
        PrintLine(FileNum, "<T/L COORDINATES>")
        WriteLine(FileNum, 0.0, 0.0)

        PrintLine(FileNum, "<UTM_ZONE>")
        WriteLine(FileNum, ZoneUTM, HemisphereUTM)


        PrintLine(FileNum, "<SYNCHRO>")
        ' Writes whatever reference values are current, which in WriteNewFilePos are those
        ' restored from the old file, or zeros if none existed.
        WriteLine(FileNum, ReferenceTimeStamp, ReferenceRadarTimeStamp)

        PrintLine(FileNum, "<VALID_MARKERS_SWEEP>")
        ' The count precedes the rows because RestoreFromFile reads exactly this many markers of
        ' time, XH, YH, ZH.
        WriteLine(FileNum, Points.Count)

        For I = 1 To Points.Count

            WriteLine(FileNum, Points(I).Time, Points(I).XH, Points(I).YH, Points(I).ZH)

        Next

        FileClose(FileNum)

    End Sub
    Public Sub WriteNewFilePos(ByRef SystemConfig As GPRConfigurationNET.GPR_System_Configuration, ByVal MissionPath As String, ByVal IdSwath As Integer)

        Dim MarkerCounter As Integer = 0
        Dim AuxPointCounter As Integer
        Dim DxiAux As DataManagerNET.DXI_In = New DataManagerNET.DXI_In
        Dim FirstScan As Boolean
        Dim Counter As Integer
        Dim Index As Integer
        Dim SerialNumber As Integer
        Dim NomeChannel As String = ""
        Dim buffer As Short()
        ' VB array bounds are upper indexes, so the buffer holds NSamples + 1 samples.
        buffer = New Short(SystemConfig.Channels(0).NSamples) {}

        Dim Xcell As Single
        Xcell = SystemConfig.Channels(0).Xcell
        ' Adding 10000 and dropping the first digit zero-pads the swath number: IdSwath 7 gives
        ' "10007", then "0007", so the file is Swath_0007.pos.
        Dim NPosFile As String = MissionPath & "\Swath_" & Mid(10000 + IdSwath, 2) & ".pos"

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        ' Zeroed first so a missing .pos file leaves zero references; when the file exists,
        ' restoring keeps its UTM zone and synchro values, while its points are discarded by the
        ' Clear that follows.
        Me.ReferenceRadarTimeStamp = 0.0
        Me.ReferenceTimeStamp = 0.0

        If My.Computer.FileSystem.FileExists(NPosFile) = True Then
            Me.RestoreFromFile(SystemConfig, NPosFile)
        End If

        Me.Points.Clear()

        For Each foundFile As String In My.Computer.FileSystem.GetFiles(MissionPath,
                                                             FileIO.SearchOption.SearchTopLevelOnly, "RAW*.Scan")
            AuxPointCounter = 0
            Counter = 0
            SerialNumber = 0

            Index = 0

            ' Only the header is read first so files from other swaths are skipped without a full
            ' load.
            DxiAux.ReadHeader(foundFile)

            ' read markers and set counter
            Dim IdxSweep As Long = DxiAux.CurrentRec
            Dim LoadedSwath As Integer = DxiAux.IdSwath

            If LoadedSwath = IdSwath Then
                DxiAux.Load(foundFile)

                ' GetSweep returns the next sweep position; a negative value ends the loop.
                While (IdxSweep >= 0)

                    IdxSweep = DxiAux.GetSweep(IdxSweep, NomeChannel, FirstScan, Index, SerialNumber, 0, buffer)

                    ' Only sweeps with Index 1 are counted, and every hundredth of them (counts 0,
                    ' 100, 200, ...) becomes a marker.
                    If Index = 1 Then
                        If AuxPointCounter Mod 100 = 0 Then

                            Dim MarkerP As New Marker
                            ' Time is SerialNumber scaled by 1e-5 and XH is the sweep count times
                            ' the cell size, e.g. count 200 with Xcell 0.02 gives XH 4.0. The
                            ' count resets for each scan file, so positions from several matching
                            ' files each restart at 0.
                            MarkerP.Time = SerialNumber * 10 ^ (-5)
                            MarkerP.XH = AuxPointCounter * Xcell
                            MarkerP.YH = 0.0
                            MarkerP.ZH = 0.0

                            Points.Add(MarkerP)
                        End If

                        AuxPointCounter = AuxPointCounter + 1
                    End If

                End While
            End If
        Next

        ' The new points are written with times as computed above, not shifted by any reference
        ' timestamp.
        Me.WriteOnFile(NPosFile)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

End Class
