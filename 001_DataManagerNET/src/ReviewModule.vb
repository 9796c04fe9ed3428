' Serves stored radar scan data for review. Init, or DefineConfigurationSystem, builds per-channel
' geometry tables from the system configuration, and UpDate indexes the *.Scan files of the zone
' folder. SelectSwath then loads a swath's trajectory, and callers pull B-scans, T-scans and
' depth-layered C-scans cut to X and depth ranges. Every request works on the current IdSwath and
' Path, with file names built as Swath_NNNN under Path. Sample data reach callers as 1-based Short
' buffers filled by the shared DXI_In reader, whose header state changes with each ReadHeader
' call. C-scans are cached per swath and array, and a marker-to-sweep table is cached in the CS_
' fields.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports GPRConfigurationNET
#End Region

Module ReviewModule
#Region "ConstantModuleVariables"
    ''' <summary>
    ''' Shared reader for scan and C-scan files. ReadHeader and Load replace its current file, so
    ''' code that reads its header fields must first call ReadHeader on the file it wants.
    ''' </summary>
    Private DXIin As DXI_In = New DXI_In
    ''' <summary>
    ''' In-memory C-scans, one per swath and array, as loaded by GetCscan. Being a VB Collection it
    ''' is 1-based; ResetCache and Init empty it.
    ''' </summary>
    Private CScans As New Collection
    ''' <summary>
    ''' One ScanFileInfo per *.Scan file in Path, rebuilt by UpDate and indexed from 1.
    ''' </summary>
    Private FilesScan As New Collection
    Private MySystemConfig As New GPR_System_Configuration
    Private MyTrajectoryManager As New TrajectoryManager
    ''' <summary>
    ''' Per-channel tables (nSamplers, XOffset, XCell, DepthCell) are indexed by channel Id, not by
    ''' list position. DefineConfigurationSystem gives them Channels.Count + 1 slots, so Ids must
    ''' lie between 0 and Channels.Count.
    ''' </summary>
    Public nSamplers As Integer()
    ''' <summary>
    ''' Smallest and largest channel X offset of each array, indexed by array Id.
    ''' </summary>
    Public XMinArray As Single()
    Public XMaxArray As Single()
    Public XOffset As Single()
    Public XCell As Single()
    Public DepthCell As Single()
    ''' <summary>
    ''' Current swath. A value of 0 or less means none is selected, which GetCurrentSwathInfo and
    ''' RestoreCurrentSwathInfo report as code 1.
    ''' </summary>
    Public IdSwath As Integer
    Private Path As String
    ''' <summary>
    ''' Set by SelectSwath so that the next ApplyStc1 call rereads the swath's .prcs gains.
    ''' </summary>
    Private NewSwath As Boolean = True
    ''' <summary>
    ''' Per-channel flag, by channel Id, showing that STC1 gains were read for that channel. It is
    ''' allocated by SelectSwath, so ApplyStc1 needs a selected swath first.
    ''' </summary>
    Private ApplyStc1Enabled As Boolean()

    ''' <summary>
    ''' Swath, array and per-marker first and last sweep numbers from the last
    ''' GetSweepsBetweenMarkers call. The -1 start makes the first GetCscan call build the table.
    ''' </summary>
    Private CS_IdSwath As Integer = -1
    Private CS_IdArray As Integer = 0
    Private CS_NMarkers As Integer
    Private CS_Idsweep1 As Integer()
    Private CS_Idsweep2 As Integer()


#End Region

    ''' <summary>
    ''' Native routines that convert Camp values between the Short sample buffer and a Single
    ''' buffer. Callers pass the first data element (index 1) of each array.
    ''' </summary>
    Private Declare Ansi Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Ansi Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    ''' <summary>
    ''' Path is set before DefineConfigurationSystem runs because that method ends by calling
    ''' UpDate, which lists files under Path. The trajectory, reader, configuration and C-scan cache
    ''' are all replaced, so nothing from an earlier zone is carried over.
    ''' </summary>
    Public Sub Init(ByRef SystemConfig As GPR_System_Configuration, ByVal AcqRadarPull As Boolean, ByVal ZonePath As String)
        MyTrajectoryManager = Nothing
        MyTrajectoryManager = New TrajectoryManager
        DXIin = Nothing
        DXIin = New DXI_In
        MySystemConfig = Nothing
        MySystemConfig = New GPR_System_Configuration
        CScans.Clear()
        Path = ZonePath
        DefineConfigurationSystem(SystemConfig, AcqRadarPull)
        FilesScan.Clear()
        UpDate()
    End Sub

    Public Sub ResetCache()
        DXIin.ResetCache = True
        CScans.Clear()
    End Sub
    ''' <summary>
    ''' For pulled acquisition, each channel's X and Y offsets are negated and a bidirectional
    ''' encoder's Clockwise flag is inverted, mirroring the geometry before the tables are built.
    ''' </summary>
    Public Sub DefineConfigurationSystem(ByVal SystemConfig As GPR_System_Configuration, ByVal AcqRadarPull As Boolean)
        Dim IdChannel As Integer
        Dim i As Integer, k As Integer
        MySystemConfig.InitFromObj(SystemConfig)
        If AcqRadarPull Then
            For i = 0 To MySystemConfig.Channels.Count - 1
                MySystemConfig.Channels(i).Xs = -MySystemConfig.Channels(i).Xs
                MySystemConfig.Channels(i).Ys = -MySystemConfig.Channels(i).Ys
            Next
            If MySystemConfig.Encoder.Bidirectional Then
                MySystemConfig.Encoder.Clockwise = Not MySystemConfig.Encoder.Clockwise
            End If
        End If
        ' DepthCell halves the two-way travel. For example, YTimeCell 0.1 with StandardPropVel 0.1
        ' gives 0.005 per sample.
        ReDim XOffset(MySystemConfig.Channels.Count)
        ReDim XCell(MySystemConfig.Channels.Count)
        ReDim DepthCell(MySystemConfig.Channels.Count)
        ReDim nSamplers(MySystemConfig.Channels.Count)
        For i = 0 To MySystemConfig.Channels.Count - 1
            IdChannel = MySystemConfig.Channels(i).Id
            XOffset(IdChannel) = MySystemConfig.Channels(i).Xs
            XCell(IdChannel) = MySystemConfig.Channels(i).XCell
            DepthCell(IdChannel) = MySystemConfig.Channels(i).YTimeCell * StandardPropVel / 2
            nSamplers(IdChannel) = MySystemConfig.Channels(i).NSamples
        Next
        ' Each array's X extent starts inverted (max -1000, min 1000) so the first channel offset
        ' replaces both values. An array with no channels keeps these sentinels.
        ReDim XMaxArray(MySystemConfig.ChannelsArray.Count)
        ReDim XMinArray(MySystemConfig.ChannelsArray.Count)
        For i = 0 To MySystemConfig.ChannelsArray.Count - 1
            XMaxArray(MySystemConfig.ChannelsArray(i).Id) = -1000
            XMinArray(MySystemConfig.ChannelsArray(i).Id) = 1000
            For k = 0 To MySystemConfig.ChannelsArray(i).Channels.Count - 1
                XMaxArray(MySystemConfig.ChannelsArray(i).Id) = Math.Max(XMaxArray(MySystemConfig.ChannelsArray(i).Id), XOffset(MySystemConfig.ChannelsArray(i).Channels(k).Id))
                XMinArray(MySystemConfig.ChannelsArray(i).Id) = Math.Min(XMinArray(MySystemConfig.ChannelsArray(i).Id), XOffset(MySystemConfig.ChannelsArray(i).Channels(k).Id))
            Next
        Next
        FilesScan.Clear()
        UpDate()
    End Sub

    Public Sub SetLineZero(ByRef LineZero As LineZero)
        MyTrajectoryManager.SetLineZero(LineZero)
    End Sub

    ''' <summary>
    ''' Returns 1 without touching the ByRef outputs when no swath is selected. Otherwise Modified
    ''' tells whether the .pos_0 backup exists, and the result comes from the trajectory manager,
    ''' which is given the backup's name.
    ''' </summary>
    Public Function GetCurrentSwathInfo(ByVal OriginalData As Boolean, ByRef Direction As String, ByRef InvertedDirection As Boolean, ByRef TCoord As Single, ByRef LCoord As Single, ByRef Modified As Boolean) As Integer
        Dim File As String
        Dim Filed As String
        If IdSwath > 0 Then
            ' Mid(CStr(10000 + IdSwath), 2) zero-pads to four digits: swath 7 gives 10007 and then
            ' 0007, so the name becomes Swath_0007.pos_0.
            Filed = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + ".pos_0"
            Modified = My.Computer.FileSystem.FileExists(Filed)
            GetCurrentSwathInfo = MyTrajectoryManager.GetCurrentSwathInfo(OriginalData, Filed, Direction, InvertedDirection, TCoord, LCoord)
        Else
            GetCurrentSwathInfo = 1
        End If
    End Function

    ''' <summary>
    ''' Returns 0 after putting the .pos_0 backup in place of Swath_NNNN.pos and reloading the
    ''' trajectory from it. Returns 2 when there is no backup and 1 when no swath is selected.
    ''' </summary>
    Public Function RestoreCurrentSwathInfo() As Integer
        Dim File1st, File2st As String
        If IdSwath > 0 Then
            File1st = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + ".pos"
            File2st = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + ".pos_0"
            If My.Computer.FileSystem.FileExists(File2st) Then
                ' The existing .pos file is deleted first because CopyFile without the overwrite
                ' flag fails when the target exists.
                If My.Computer.FileSystem.FileExists(File1st) Then
                    My.Computer.FileSystem.DeleteFile(File1st)
                End If
                My.Computer.FileSystem.CopyFile(File2st, File1st)
                My.Computer.FileSystem.DeleteFile(File2st)
                MyTrajectoryManager.RestoreFromFile(MySystemConfig, File1st)
                RestoreCurrentSwathInfo = 0
            Else
                RestoreCurrentSwathInfo = 2
            End If
        Else
            RestoreCurrentSwathInfo = 1
        End If
    End Function
    ''' <summary>
    ''' Besides loading the swath's trajectory from Swath_NNNN.pos, clears every STC1 flag and sets
    ''' NewSwath so that gains are reread for the new swath.
    ''' </summary>
    Public Sub SelectSwath(ByVal SwathIndex As Integer)
        Dim i As Integer
        IdSwath = SwathIndex
        MyTrajectoryManager.RestoreFromFile(MySystemConfig, Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + ".pos")
        ReDim ApplyStc1Enabled(MySystemConfig.Channels.Count)
        For i = 1 To MySystemConfig.Channels.Count
            ApplyStc1Enabled(i) = False
        Next
        NewSwath = True
    End Sub


    Public Sub ApplyNewGridTrajectoryToCurrentSwath(ByVal NewLenght As Single, ByVal LineZero As LineZero)
        MyTrajectoryManager.ApplyNewGridTrajectoryToCurrentSwath(Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + ".pos", NewLenght, LineZero)
    End Sub

    ''' <summary>
    ''' Without a Path nothing is listed, and FilesScan keeps its earlier content.
    ''' </summary>
    Public Sub UpDate()
        Dim i As Integer, NameFile As Object
        Dim FileList As ReadOnlyCollection(Of String)
        Dim SFI As ScanFileInfo
        If Path Is Nothing OrElse String.IsNullOrEmpty(Path) Then
            Exit Sub
        End If
        ' Only top-level *.Scan files count. Each header is read into the shared DXIin and
        ' ScanFileInfo.Init takes its fields from there, so the reader ends up holding the last
        ' file's header.
        FileList = My.Computer.FileSystem.GetFiles(Path, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")
        FilesScan.Clear()
        For i = 0 To FileList.Count - 1
            NameFile = FileList(i)
            DXIin.ReadHeader(NameFile)
            SFI = New ScanFileInfo
            SFI.Init(DXIin)
            FilesScan.Add(SFI)
        Next


    End Sub

    ''' <summary>
    ''' CampX is the largest last-sweep number that any file of the current swath and DataType holds
    ''' for the channel, or 0 when no file matches. The X and depth grid values come from the
    ''' per-channel tables, with depth starting at 0.
    ''' </summary>
    Public Sub GetBscanInfo(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef X_Cell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef Depth_Cell As Single)
        Dim i As Integer
        Dim SF As ScanFileInfo

        CampX = 0
        SF = New ScanFileInfo
        For i = 1 To FilesScan.Count
            If FilesScan(i).IdSwath = IdSwath And FilesScan(i).DataType = DataType Then
                CampX = Math.Max(CampX, FilesScan(i).IDSweepMax(IdChannel))
            End If
        Next

        XMin = XOffset(IdChannel)
        X_Cell = XCell(IdChannel)
        Depth_Cell = DepthCell(IdChannel)
        DepthMin = 0
        CampDepth = nSamplers(IdChannel)
    End Sub

    ''' <summary>
    ''' Maps X to the nearest sweep on the channel's grid: with XOffset 0.2, XCell 0.05 and X 1.0,
    ''' (0.8 / 0.05) + 1 gives 17. Returns True only for a channel Id from 1 to Channels.Count and a
    ''' sweep from 1 to the last sweep found in DataType 1 files.
    ''' </summary>
    Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        Dim i As Integer
        Dim SF As ScanFileInfo
        Dim CampX As Integer

        GetSweepFromX = False
        If IdChannel <= 0 Or IdChannel > MySystemConfig.Channels.Count Then
            Exit Function
        End If
        CampX = 0
        SF = New ScanFileInfo
        For i = 1 To FilesScan.Count
            If FilesScan(i).IdSwath = IdSwath And FilesScan(i).DataType = 1 Then
                CampX = Math.Max(CampX, FilesScan(i).IDSweepMax(IdChannel))
            End If
        Next

        IdSweep = CInt((X - XOffset(IdChannel)) / XCell(IdChannel) + 1)
        GetSweepFromX = IdSweep > 0 And IdSweep <= CampX
    End Function
    ''' <summary>
    ''' Inverse of GetSweepFromX. It does no range check and always returns True.
    ''' </summary>
    Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean
        GetXFromSweep = True
        X = XOffset(IdChannel) + (IdSweep - 1) * XCell(IdChannel)
    End Function

    ''' <summary>
    ''' Call after StandardPropVel changes so the depth cells follow the new velocity. The other
    ''' tables are left as they are.
    ''' </summary>
    Public Sub UpdatePropvel()
        Dim i As Integer, IdChannel As Integer
        For i = 0 To MySystemConfig.Channels.Count - 1
            IdChannel = MySystemConfig.Channels(i).Id
            DepthCell(IdChannel) = MySystemConfig.Channels(i).YTimeCell * StandardPropVel / 2
        Next
    End Sub
    ''' <summary>
    ''' Fuses two channels into one B-scan. Each channel is fetched over the requested range with
    ''' the single-channel overload, and the result spans only where the two overlap. Each output
    ''' sample is CFusion1(depth) times channel 1's sample plus CFusion2(depth) times channel 2's.
    ''' Without overlap it returns with XMin and XMax set to the empty overlap and the other outputs
    ''' unchanged.
    ''' </summary>
    Public Sub GetBscan(ByVal IdChannel1 As Integer, ByVal IdChannel2 As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, _
                       ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, _
                       ByRef J2Buffer() As Short)

        Dim TimeStamp1(0) As Double
        Dim TimeStamp2(0) As Double
        Dim Encoder1(0) As Integer
        Dim Encoder2(0) As Integer
        Dim ClockCounter1(0) As Integer
        Dim ClockCounter2(0) As Integer

        Dim CampDepth1 As Integer, CampDepth2 As Integer
        Dim CampX1 As Integer, CampX2 As Integer
        Dim XCamp1 As Single, XCamp2 As Single
        Dim DeltaX As Single
        Dim XCell As Single
        Dim IdX1 As Integer, IdX2 As Integer
        Dim i As Integer, k As Integer, j1 As Integer, j2 As Integer
        Dim X1In As Single, X1fin As Single, X2In As Single, X2Fin As Single
        Dim Camp1 As Integer, Camp2 As Integer

        Dim Depth1() As Single, Depth2() As Single
        Dim J2Buffer1() As Short
        Dim J2Buffer2() As Short
        Dim DepthMin1 As Single, DepthMin2 As Single


        X1In = XMin
        X1fin = XMax
        X2In = XMin
        X2Fin = XMax
        ReDim Depth1(0)
        ReDim J2Buffer1(0)
        ReDim Depth2(0)
        ReDim J2Buffer2(0)
        GetBscan(IdChannel1, DataType, X1In, X1fin, DepthMin, DepthMax, CampX1, CampDepth1, Depth1, TimeStamp1, Encoder1, ClockCounter1, J2Buffer1)

        GetBscan(IdChannel2, DataType, X2In, X2Fin, DepthMin, DepthMax, CampX2, CampDepth2, Depth2, TimeStamp2, Encoder2, ClockCounter2, J2Buffer2)
        DeltaX = (X1fin - X1In) / CampX1
        XCell = (X2Fin - X2In) / CampX2

        XMin = Math.Max(X1In, X2In)
        XMax = Math.Min(X1fin, X2Fin)
        If XMax <= XMin Then
            Exit Sub
        End If
        XCamp1 = X1In
        XCamp2 = X2In
        ' IdX1 and IdX2 are the number of columns to skip in each channel's buffer to reach the
        ' shared XMin.
        IdX1 = (XMin - X1In) / DeltaX
        IdX2 = (XMin - X2In) / XCell

        ' The output uses the finer of the two steps. For example, steps 0.05 and 0.04 over an
        ' overlap of 1.0 give CampX 25.
        XCell = Math.Min(DeltaX, XCell)
        CampX = CInt((XMax - XMin) / XCell)
        ' The depth axis and depth count come from channel 1. Channel 2's buffer is indexed with
        ' the same count, so both channels must return the same CampDepth.
        CampDepth = CampDepth1
        ReDim Depth(CampDepth)
        For i = 1 To CampDepth1
            Depth(i) = Depth1(i)
        Next


        k = 0
        ' Buffers are sweep-major: sweep i occupies elements (i - 1) * CampDepth + 1 to i *
        ' CampDepth.
        ReDim J2Buffer(CampX * CampDepth)
        For i = 1 To CampX
            j1 = (i + IdX1 - 1) * CampDepth
            j2 = (i + IdX2 - 1) * CampDepth
            For Camp1 = 1 To CampDepth
                j1 = j1 + 1
                j2 = j2 + 1
                k = k + 1
                J2Buffer(k) = CFusion1(Camp1) * J2Buffer1(j1) + CFusion2(Camp1) * J2Buffer2(j2)
            Next
        Next


    End Sub
    ''' <summary>
    ''' Cuts one channel's B-scan from the current swath. X and depth bounds become sweep and sample
    ''' indices, are clamped to the data, and are snapped back to the grid in the ByRef XMin, XMax
    ''' and DepthMin. DXIin reads the samples into J2Buffer, and DataType 2 then gets the STC1 gain.
    ''' Depth() is relative: Depth(1) is 0, not DepthMin.
    ''' </summary>
    Public Sub GetBscan(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, _
                        ByRef DepthMin As Single, ByRef DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef TimeStamp() As Double, ByRef Encoder() As Integer, ByRef ClockCounter() As Integer, ByRef J2Buffer() As Short)

        Dim i As Integer
        Dim j As Integer
        Dim IdXmin As Integer, IdXMax As Integer
        Dim IdDepthMin As Integer, IdDepthMax As Integer
        Dim NCamp As Long
        Dim NCampX As Integer
        Dim NFile As Integer
        Dim IdFile(FilesScan.Count) As Integer
        Dim SF As ScanFileInfo

        ' The depth range is clamped to the samples a sweep holds in this DataType's files: the
        ' detection file (4) holds one value a layer.
        NCamp = nSamplers(IdChannel)
        For i = 1 To FilesScan.Count
            If FilesScan(i).IdSwath = IdSwath And FilesScan(i).DataType = DataType Then NCamp = FilesScan(i).nSamplers(IdChannel)
        Next
        ' Sweep indices use the same rounding as GetSweepFromX and never go below 1. The upper
        ' index is capped once the last sweep is known.
        IdXmin = CInt((XMin - XOffset(IdChannel)) / XCell(IdChannel) + 1)
        IdXmin = Math.Max(IdXmin, 1)
        IdXMax = CInt((XMax - XOffset(IdChannel)) / XCell(IdChannel) + 1)
        IdXMax = Math.Max(IdXMax, 1)

        ' Example: DepthCell 0.01 and DepthMin 0.123 give CInt(13.3) = 13, and DepthMin comes back
        ' as 0.12.
        IdDepthMin = CInt(DepthMin / DepthCell(IdChannel) + 1)
        IdDepthMin = Math.Max(IdDepthMin, 1)
        IdDepthMin = Math.Min(IdDepthMin, NCamp)
        IdDepthMax = CInt(DepthMax / DepthCell(IdChannel) + 1)
        IdDepthMax = Math.Max(IdDepthMax, 1)
        IdDepthMax = Math.Min(IdDepthMax, NCamp)

        CampDepth = IdDepthMax - IdDepthMin + 1
        ReDim Depth(CampDepth)
        DepthMin = (IdDepthMin - 1) * DepthCell(IdChannel)
        For i = 1 To CampDepth
            Depth(i) = (i - 1) * DepthCell(IdChannel)
        Next


        ' CampX first becomes the largest last-sweep number of the channel over the matching
        ' files, then the sweep count of the cut.
        CampX = 0
        NFile = 0
        For i = 1 To FilesScan.Count
            If FilesScan(i).IdSwath = IdSwath And FilesScan(i).DataType = DataType Then
                CampX = Math.Max(CampX, FilesScan(i).IdSWeepMax(IdChannel))
                NFile = NFile + 1
                IdFile(NFile) = i
            End If
        Next
        IdXMax = Math.Min(IdXMax, CampX)
        CampX = IdXMax - IdXmin + 1
        XMin = XOffset(IdChannel) + (IdXmin - 1) * XCell(IdChannel)
        XMax = XMin + (CampX - 1) * XCell(IdChannel)
        ReDim J2Buffer(CampX * CampDepth)
        ' NCamp is reused here as the counter handed to the reader, starting at 0.
        NCamp = 0
        DXIin.GetBscanFromBuffer(Path, MySystemConfig, IdSwath, IdChannel, DataType, IdXmin, IdXMax, IdDepthMin, IdDepthMax, NCamp, TimeStamp, Encoder, ClockCounter, J2Buffer)

        ' Only DataType 2 receives the STC1 gains from the swath's .prcs file.
        If DataType = 2 Then
            ApplyStc1(IdChannel, DepthMin, CampX, CampDepth, J2Buffer)
        End If
    End Sub


    ''' <summary>
    ''' Maps each marker interval, from Points(m).Time up to but not including Points(m+1).Time, for
    ''' m from IdMarker1 to IdMarker2 - 1, to its first and last sweep in the array's C-scan by
    ''' timestamp. Results are returned 1-based in IdSweep1 and IdSweep2, with 0 where no sweep
    ''' falls. A monotonic copy is kept in the CS_ fields for GetCscan.
    ''' </summary>
    Public Sub GetSweepsBetweenMarkers(ByVal IdArray As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef IdSweep1() As Integer, ByRef IdSweep2() As Integer)
        Dim SweepTime As String
        Static IdSwathOld As Integer
        Static IdArrayOld As Integer
        Static NSweep As Integer
        Static SweepTimeStamp() As Single

        Dim i As Integer, j As Integer, Jsave2 As Integer, JsaveMarker As Integer
        Dim NMarkers As Integer

        Dim CscanPath As String

        Dim IdMarker1Old As Integer, IdMarker2Old As Integer
        Dim TimeDelaySamp As Single

        ' Timestamps are read from Swath_NNNN\CScan_0<IdArray>.CScan into static storage that is
        ' kept between calls.
        If IdSwath <> IdSwathOld Or IdArray <> IdArrayOld Then
            CscanPath = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + "\" + "CScan_0" + CStr(IdArray) + ".CScan"
            DXIin.GetCscanTimeStamp(CscanPath, NSweep, SweepTimeStamp)
            ' Every stamp is shifted by 0.0001, and a stamp lower than its predecessor is replaced
            ' by the predecessor plus the previous interval. Stamps 1.0, 1.1, 0.3 become 1.0001,
            ' 1.1001, 1.2001, so the sequence never goes backward.
            For i = 1 To NSweep
                SweepTimeStamp(i) = SweepTimeStamp(i) + 0.0001
                If i > 2 Then
                    TimeDelaySamp = SweepTimeStamp(i - 1) - SweepTimeStamp(i - 2)
                End If
                If SweepTimeStamp(i) < SweepTimeStamp(i - 1) Then
                    SweepTimeStamp(i) = SweepTimeStamp(i - 1) + TimeDelaySamp
                End If
            Next
        End If
        NMarkers = IdMarker2 - IdMarker1
        ReDim IdSweep1(NMarkers)
        ReDim IdSweep2(NMarkers)
        For i = 1 To NMarkers
            IdSweep1(i) = 0
            IdSweep2(i) = 0
        Next
        ' i is the next sweep to test, and it carries over from one interval to the next.
        i = 1
        For JsaveMarker = IdMarker1 To IdMarker2 - 1
            j = JsaveMarker - IdMarker1 + 1
            Jsave2 = NSweep
            If i <= NSweep Then
                ' An interval is scanned only when the next sweep is earlier than its end time.
                ' Sweeps before its start are skipped, and the first sweep at or past its end sets
                ' Jsave2 to 0, which ends the loop after i has moved past it.
                If SweepTimeStamp(i) < MyTrajectoryManager.Points(JsaveMarker + 1).Time Then
                    While i <= Jsave2

                        If SweepTimeStamp(i) >= MyTrajectoryManager.Points(JsaveMarker).Time And SweepTimeStamp(i) < MyTrajectoryManager.Points(JsaveMarker + 1).Time Then
                            If IdSweep1(j) = 0 Then
                                IdSweep1(j) = i
                            End If
                            IdSweep2(j) = i
                        ElseIf SweepTimeStamp(i) < MyTrajectoryManager.Points(JsaveMarker).Time Then

                        Else
                            Jsave2 = 0

                        End If
                        i = i + 1
                    End While
                    ' The next interval resumes right after this interval's last sweep, so the
                    ' overshooting sweep is tested again. An interval that found nothing sets i
                    ' back to 1.
                    i = IdSweep2(j) + 1
                End If
            End If
        Next
        ' The cached copy carries each entry forward with a running maximum, so empty intervals
        ' inherit the previous bounds: first sweeps 3, 0, 9 are stored as 3, 3, 9.
        CS_NMarkers = NMarkers
        CS_IdArray = IdArray
        CS_IdSwath = IdSwath
        ReDim CS_Idsweep1(CS_NMarkers)
        ReDim CS_Idsweep2(CS_NMarkers)
        For i = 1 To CS_NMarkers
            CS_Idsweep1(i) = IdSweep1(i)
            CS_Idsweep2(i) = IdSweep2(i)
            If i > 1 Then
                CS_Idsweep1(i) = Math.Max(CS_Idsweep1(i), CS_Idsweep1(i - 1))
                CS_Idsweep2(i) = Math.Max(CS_Idsweep2(i), CS_Idsweep2(i - 1))
            End If
        Next


    End Sub

    ''' <summary>
    ''' Returns a top view of one array between two markers. The whole C-scan file is loaded and
    ''' cached once per swath and array, sweep bounds come from the cached marker table, and each
    ''' output cell holds the largest value over the chosen depth layers. Returns 0 on success.
    ''' Returns -1, leaving CampX and J2buffer untouched, when nothing is cached and DataType is 2
    ''' or less, or when loading fails.
    ''' </summary>
    Public Function GetCscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef J2buffer() As Short) As Integer
        Dim CS As CScanData
        Dim IdCS As Integer
        Dim i As Integer, j As Integer, k As Integer
        Dim IdSweep1 As Integer, IdSweep2 As Integer
        Dim IdDepthMin As Integer, IdDepthMax As Integer

        Dim NSamp As Integer
        Dim CampY As Integer
        Dim j2 As Integer
        Dim IdSweepFirst As Integer, NSweep As Integer
        Dim IdSweep1_Array() As Integer
        Dim IdSweep2_Array() As Integer

        CS = New CScanData
        GetCscan = -1


        i = 0
        j = 0
        ' The last cached entry with a matching swath and array is the one used.
        For j2 = 1 To CScans.Count
            If IdSwath = CScans(j2).IdSwath And IdArray = CScans(j2).IdArray Then
                j = j2
            End If
        Next j2
        If j > 0 Then
            CS = CScans(j)
            GetCscan = 0
        ElseIf DataType > 2 Then
            CS = New CScanData
            CS.FileName = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + "\" + "CScan_0" + CStr(IdArray) + ".CScan"
            CS.IdSwath = IdSwath
            CS.IdArray = IdArray
            If DXIin.GetTheWholeCscan(CS) Then
                CScans.Add(CS)
                GetCscan = 0
            Else
                GetCscan = -1
            End If
        End If
        If GetCscan = 0 Then
            ' Layer 1 holds the detection data, so depth layers start at 2. With DepthCell 0.05
            ' and DepthMin 0.2, CInt(4 + 2) gives layer 6; both bounds are clamped to the range 2
            ' to CS.CampDepth.
            If DataType = DetectionData Then
                IdDepthMin = 1
                IdDepthMax = 1
            Else
                IdDepthMin = CInt(DepthMin / CS.DepthCell + 2)
                IdDepthMin = Math.Max(IdDepthMin, 2)
                IdDepthMin = Math.Min(IdDepthMin, CS.CampDepth)
                IdDepthMax = CInt(DepthMax / CS.DepthCell + 2)
                IdDepthMax = Math.Max(IdDepthMax, 2)
                IdDepthMax = Math.Min(IdDepthMax, CS.CampDepth)
            End If

            ' The marker-to-sweep table covers all the swath's markers and is rebuilt only when the
            ' array or swath changes. A new marker range on the same swath and array reuses it.
            If IdArray <> CS_IdArray Or IdSwath <> CS_IdSwath Then
                GetSweepsBetweenMarkers(IdArray, 1, MyTrajectoryManager.NMarkers, IdSweep1_Array, IdSweep2_Array)
            End If
            ' IdMarker1 must be at least 1 and IdMarker2 at least 2, both within the table. CampX
            ' is also cut so that the last sweep stays inside the file.
            IdSweepFirst = CS_Idsweep1(IdMarker1)
            CampX = CS_Idsweep2(IdMarker2 - 1) - IdSweepFirst + 1
            CampX = Math.Min(CampX, CS.CampX - IdSweepFirst + 1)
            ' ChannelsArray is 0-based, while IdArray starts at 1.
            CampY = MySystemConfig.ChannelsArray(IdArray - 1).Channels.count
            ' The fresh buffer is all zeros and only larger values replace them, so the result is
            ' a maximum taken over the layers and over zero.
            ReDim J2buffer(CampY * CampX)
            For i = IdDepthMin To IdDepthMax
                k = 0
                ' The file stores each layer as CS.CampX sweeps of CS.CampY channels. The output
                ' is channel-major instead, holding CampX sweeps per channel.
                NSamp = (i - 1) * CS.CampX * CS.CampY
                For j = 1 To CampY
                    For IdSweep1 = 1 To CampX
                        k = k + 1
                        j2 = (IdSweepFirst + IdSweep1 - 2) * CampY + j + NSamp
                        If (CS.J2Buffer(j2) > J2buffer(k)) Then
                            J2buffer(k) = CS.J2Buffer(j2)
                        End If
                    Next
                Next
            Next
        End If
    End Function

    ''' <summary>
    ''' Picks the sweep whose timestamp is nearest the marker's time, ignoring stamps at or below
    ''' 0.00001 except the first. Returns 0 for an out-of-range marker or when no stamp is closer
    ''' than 100000.
    ''' </summary>
    Private Function GetSweepFromMarker(ByVal IdArray As Integer, ByVal Idmarker As Integer) As Integer
        Static IdSwathOld As Integer
        Static IdArrayOld As Integer
        Static NSweepOld As Integer
        Static SweepTimeStamp() As Single
        Dim Path1 As String
        Dim MinDeltaT As Double
        Dim DeltaT As Double
        Dim i As Integer

        If IdSwath <> IdSwathOld Or IdArray <> IdArrayOld Then
            Path1 = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + "\" + "CScan_0" + CStr(IdArray) + ".CScan"
            DXIin.GetCscanTimeStamp(Path1, NSweepOld, SweepTimeStamp)
        End If


        MinDeltaT = 100000
        GetSweepFromMarker = 0
        If Idmarker > 0 And Idmarker <= MyTrajectoryManager.NMarkers Then
            For i = 1 To NSweepOld
                DeltaT = Math.Abs(MyTrajectoryManager.Points(Idmarker).Time - SweepTimeStamp(i))
                If DeltaT < MinDeltaT And (SweepTimeStamp(i) > 0.00001 Or i = 1) Then
                    MinDeltaT = DeltaT
                    GetSweepFromMarker = i
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' Fills one buffer of CampX sweeps per channel from every scan file of the current swath and
    ''' DataType. Each file is loaded into DXIin and GetCScan places its part. CampX is the X range
    ''' over the first channel's XCell plus 1, so a range of 0 to 1 with XCell 0.05 gives 21.
    ''' </summary>
    Private Sub GetCscanFromScanFile(ByVal Array As GPR_SYSTEM_ChannelArray, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef DepthMin As Single, _
    ByRef DepthMax As Single, ByRef CampX As Integer, ByRef J2Buffer() As Short)

        Dim i As Integer
        Dim IdScanFile(FilesScan.Count) As Integer
        Dim NFile As Integer
        Dim NChannels As Integer


        NFile = 0
        For i = 1 To FilesScan.Count

            If FilesScan(i).IdSwath = IdSwath And FilesScan(i).DataType = DataType Then
                NFile = NFile + 1
                IdScanFile(NFile) = i
            End If
        Next i
        NChannels = Array.Channels.Count
        CampX = (XMax - XMin) / Array.Channels(0).XCell + 1
        ReDim J2Buffer(CampX * NChannels)
        If Not Array Is Nothing Then
            For i = 1 To NFile
                DXIin.ReadHeader(FilesScan(IdScanFile(i)).Filename)
                DXIin.Load(FilesScan(IdScanFile(i)).Filename)
                DXIin.GetCScan(Array, XMin, XMax, DepthMin, DepthMax, Array.Channels(0).YTimeCell * StandardPropVel / 2, CampX, J2Buffer)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Builds Swath_NNNN\CScan_0&lt;Id&gt;.CScan for an array. The directory is created and the
    ''' header written, then one layer from the DetectionData files and NCScan - 1 depth slabs from
    ''' the DataType 3 files follow, each through DXIin.WriteFileCScan. Nothing is written when the
    ''' swath has no DataType 3 file.
    ''' </summary>
    Public Sub WriteFileCscan(ByRef Array As GPR_SYSTEM_ChannelArray, ByRef TimeStamp As Single())
        Dim PathOut As String
        Dim IdCScan() As Integer
        Dim i As Integer, j As Integer, k As Integer, NCScan As Integer
        Dim CampY As Integer
        Dim J2Buffer() As Short
        Dim CampX As Integer
        Dim NChannels As Integer
        Dim X1 As Single, X2 As Single
        Dim Y1 As Single, Y2 As Single
        Dim XCell As Single, YCell As Single
        Dim CampYOut As Single
        Dim Dato As Single, Res As Single
        Dim IdCh As Integer
        Dim Path1 As String

        If Array Is Nothing Then
            Exit Sub
        End If
        PathOut = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2)
        ReDim IdCScan(FilesScan.Count)
        ReDim J2Buffer(0)
        My.Computer.FileSystem.CreateDirectory(PathOut)
        Path1 = PathOut + "\" + "CScan_0" + CStr(Array.Id) + ".CScan"

        NCScan = 0
        k = 3
        CampY = 0
        ' CampY counts the swath's DataType 3 files, and IdCScan lists their positions in
        ' FilesScan.
        For i = 1 To FilesScan.Count

            If FilesScan(i).IdSwath = IdSwath And FilesScan(i).DataType = k Then
                CampY = CampY + 1
                IdCScan(CampY) = i
            End If
        Next i
        If CampY > 0 Then
            If NCScan = 0 Then
                ' The X span comes from the last listed file's header, running from the smallest
                ' channel offset to the furthest last sweep. Offsets 0 and 0.1, XCell 0.05 and
                ' last sweeps 101 and 99 give X1 0, X2 5.0 and CampX 101.
                DXIin.ReadHeader(FilesScan(IdCScan(CampY)).Filename)
                YCell = Array.Channels(0).XCell
                X1 = Array.Channels(0).Xs
                IdCh = Array.Channels(0).id
                X2 = Array.Channels(0).Xs + (DXIin.IdSweepMax(IdCh) - 1) * YCell
                For i = 1 To Array.Channels.Count - 1
                    X1 = Math.Min(X1, Array.Channels(i).Xs)
                    IdCh = Array.Channels(i).id
                    X2 = Math.Max(X2, Array.Channels(i).Xs + (DXIin.IdSweepMax(IdCh) - 1) * YCell)
                Next
                CampX = CInt((X2 - X1) / YCell + 1)
                NChannels = Array.Channels.Count
                ' Channel spacing across the array is the Y gap between the first two channels, or
                ' 0.05 when there is only one channel.
                Res = 0.05F
                If Array.Channels.Count > 1 Then
                    Res = Math.Abs(Array.Channels(0).Ys - Array.Channels(1).Ys)
                End If

                ' Layers are at least CScanDepthCell thick. MaxDepth 2 with CampYOut 0.05 gives
                ' 40, so with 512 samples NCScan is 41: one detection layer plus 40 depth slabs.
                CampYOut = Math.Max(CScanDepthCell, Array.Channels(0).YTimeCell * StandardPropVel / 2)
                NCScan = Math.Min(CInt(MaxDepth / CampYOut), Array.Channels(0).NSamples) + 1
                ReDim J2Buffer(CampX * NChannels)


                Y1 = 0
                Y2 = (NCScan - 1) * CampYOut
                DXIin.WriteHeaderCScan(Path1, CampX, NChannels, NCScan, YCell, Res, CampYOut, TimeStamp)
                For i = 1 To FilesScan.Count
                    If FilesScan(i).IdSwath = IdSwath And FilesScan(i).DataType = DetectionData Then
                        DXIin.ReadHeader(FilesScan(i).Filename)
                        DXIin.Load(FilesScan(i).Filename)
                        DXIin.GetCScan(Array, X1, X2, 0, 0, 25, CampX, J2Buffer)
                    End If
                Next i
                DXIin.WriteFileCScan(Path1, CampX, NChannels, 25, J2Buffer)
                ' The buffer is emptied after the detection layer is written, before the depth
                ' slabs.
                ReDim J2Buffer(CampX * NChannels)
            End If
            ' Slab i spans depths (i - 1) * CampYOut to i * CampYOut and is written with index i.
            For i = 1 To NCScan - 1
                Y1 = (i - 1) * CampYOut
                Y2 = i * CampYOut
                For k = 1 To CampY
                    DXIin.ReadHeader(FilesScan(IdCScan(k)).Filename)
                    DXIin.Load(FilesScan(IdCScan(k)).Filename)
                    DXIin.GetCScan(Array, X1, X2, Y1, Y2, CampYOut, CampX, J2Buffer)
                Next
                DXIin.WriteFileCScan(Path1, CampX, NChannels, i, J2Buffer)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies markers 1 to NMarkers into 1-based arrays. MarkerCode is always 0, and HemisphereNord
    ''' is True when HemisphereUTM equals 1.
    ''' </summary>
    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef MarkerCode As Integer(), ByRef TimeStamp As Double(), ByRef XUTM As Double(), ByRef YUTM As Double(), ByRef ZUTM As Double(), ByRef Zone As Integer, ByRef HemisphereNord As Boolean)
        Dim i As Integer
        NMarkers = MyTrajectoryManager.NMarkers
        ReDim MarkerCode(NMarkers)
        ReDim TimeStamp(NMarkers)
        ReDim XUTM(NMarkers)
        ReDim YUTM(NMarkers)
        ReDim ZUTM(NMarkers)
        For i = 1 To MyTrajectoryManager.NMarkers
            MarkerCode(i) = 0
            TimeStamp(i) = MyTrajectoryManager.Points(i).Time
            XUTM(i) = MyTrajectoryManager.Points(i).XH
            YUTM(i) = MyTrajectoryManager.Points(i).YH
            ZUTM(i) = MyTrajectoryManager.Points(i).ZH
        Next
        Zone = MyTrajectoryManager.ZoneUTM
        HemisphereNord = MyTrajectoryManager.HemisphereUTM = 1
    End Sub

    Public Sub GetLineZeroInfo(ByRef Direction As String, ByRef TCoord0 As Single, ByRef LCoord0 As Single)
        MyTrajectoryManager.GetLineZeroInfo(Direction, TCoord0, LCoord0)
    End Sub

    ''' <summary>
    ''' Returns one trace per channel of the array at position X, with CampX set to the channel
    ''' count. Each channel picks its own sweep from its own offset, so channels at different
    ''' offsets read different sweeps. The depth range, axis and buffer size come from the first
    ''' channel, and unlike GetBscan, Depth() here includes DepthMin.
    ''' </summary>
    Public Sub GetTscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)
        Dim SArray As GPR_SYSTEM_ChannelArray
        Dim IdChannelArray As Integer
        Dim TimeStamp As Double() = New Double() {0}
        Dim ClockCounter As Integer() = New Integer() {0}
        Dim Encoder As Integer() = New Integer() {0}

        Dim IdChannel As Integer
        Dim IdDepthMin As Integer, IdDepthMax As Integer
        Dim i As Integer, j As Integer, IdSweep As Integer
        Dim Sample As Integer


        SArray = MySystemConfig.ChannelsArray(IdArray - 1)

        Dim NSample As Long


        If SArray Is Nothing Then
            Exit Sub
        End If
        CampX = SArray.Channels.Count
        ' NSample starts at 0 once and is passed by reference on every call, so all channels share
        ' one counter into Value.
        NSample = 0
        For i = 0 To SArray.Channels.Count - 1
            IdChannel = SArray.Channels(i).Id

            IdSweep = CInt((X - XOffset(IdChannel)) / XCell(IdChannel) + 1)
            IdSweep = Math.Max(IdSweep, 1)
            If i = 0 Then
                NSample = 0

                IdDepthMin = CInt(DepthMin / DepthCell(IdChannel) + 1)
                IdDepthMin = Math.Max(IdDepthMin, 1)
                IdDepthMin = Math.Min(IdDepthMin, nSamplers(IdChannel))
                IdDepthMax = CInt(DepthMax / DepthCell(IdChannel) + 1)
                IdDepthMax = Math.Max(IdDepthMax, 1)
                IdDepthMax = Math.Min(IdDepthMax, nSamplers(IdChannel))

                CampDepth = IdDepthMax - IdDepthMin + 1
                ReDim Depth(CampDepth)
                DepthMin = (IdDepthMin - 1) * DepthCell(IdChannel)
                For Sample = 1 To CampDepth
                    Depth(Sample) = (Sample - 1) * DepthCell(IdChannel) + DepthMin
                Next
                ReDim Value(nSamplers(IdChannel) * SArray.Channels.Count)
            End If
            ' A failed read empties all outputs and sets the counts to 0.
            If Not DXIin.GetBscanFromBuffer(Path, MySystemConfig, IdSwath, IdChannel, DataType, IdSweep, IdSweep, IdDepthMin, IdDepthMax, NSample, TimeStamp, Encoder, ClockCounter, Value) Then
                CampX = 0
                CampDepth = 0
                ReDim Value(0)
                ReDim Depth(0)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Multiplies DataType 2 samples by per-depth STC1 gains read from Swath_NNNN.prcs, where each
    ''' &lt;STC1&gt; line is followed by a channel Id, a count n and n gains. The file is parsed
    ''' once per swath because NewSwath is cleared first, even when the file is missing. The gains
    ''' stay in static storage.
    ''' </summary>
    Private Sub ApplyStc1(ByVal IdChannel As Integer, ByRef DepthMin As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef J2Buffer() As Short)
        Dim FileInfo As String
        Dim NFileInfo As Integer
        Dim i As Integer
        Dim IdChannel1 As Integer, j As Integer
        Dim JjMin As Integer, JjMax As Integer
        Dim k As Integer, n As Integer
        Dim Jj As Integer
        Dim Camp1 As Integer
        Dim Camp2 As Integer
        Dim J2Buffer1() As Single
        Static Stc1Gains() As ACQ_Sweep

        NFileInfo = FreeFile()
        If (NewSwath = True) Then
            NewSwath = False
            FileInfo = Path + "\" + "Swath_" + Mid(CStr(10000 + IdSwath), 2) + ".prcs"
            If My.Computer.FileSystem.FileExists(FileInfo) Then
                ReDim Stc1Gains(MySystemConfig.Channels.Count)

                FileOpen(NFileInfo, FileInfo, OpenMode.Input)
                While EOF(NFileInfo) = False
                    If LineInput(NFileInfo) = "<STC1>" Then
                        Input(NFileInfo, IdChannel1)
                        Input(NFileInfo, n)
                        Stc1Gains(IdChannel1) = New ACQ_Sweep
                        Stc1Gains(IdChannel1).Camp = n
                        ReDim Stc1Gains(IdChannel1).StndProcessedData(n)
                        For j = 1 To n
                            Input(NFileInfo, Stc1Gains(IdChannel1).StndProcessedData(j))
                        Next
                        ApplyStc1Enabled(IdChannel1) = True
                    End If
                End While
                FileClose(NFileInfo)
            End If
        End If

        If (ApplyStc1Enabled(IdChannel) = True) Then

            ' JjMin is the first depth sample of the cut: DepthMin 0.12 with DepthCell 0.01 gives
            ' 13, so gains are applied from index 13 on. JjMax never goes past the last gain.
            JjMin = DepthMin / DepthCell(IdChannel) + 1
            JjMax = Math.Min(JjMin + CampDepth - 1, Stc1Gains(IdChannel).Camp)
            Camp1 = CampX * CampDepth
            ReDim J2Buffer1(Camp1)
            ' Samples pass through Single for the multiplication and come back as Short through
            ' the native routines.
            ConvInt2ToReal(Camp1, J2Buffer(1), J2Buffer1(1))
            n = 0
            For k = 1 To CampX
                For Jj = JjMin To JjMax
                    n = n + 1
                    J2Buffer1(n) = J2Buffer1(n) * Stc1Gains(IdChannel).StndProcessedData(Jj)
                Next
            Next
            ConvRealToInt2(Camp1, J2Buffer(1), J2Buffer1(1))
        End If

    End Sub


End Module
