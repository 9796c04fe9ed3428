' Manages radar data for one zone folder, routing each request either to the live Swath that
' records sweeps or to ReviewModule, which serves swaths already stored on disk.
' SelectedSwathIndex picks the route: 0 means the live swath, which is served only while StatusAcq
' is True between StartACQ and EndACQ, and a positive value means a recorded swath. The expected
' order of calls is SetWorkingArea, then SetRadarConfiguration, then StartACQ, SynchronizeClock,
' repeated AddSweep and AddUTMPositionPoint calls, and finally EndACQ. ProcessThisSwath replays
' raw .Scan files through that same path. The line-zero methods turn grid coordinates into UTM
' positions and share them with ModuleGeographical.
Option Explicit On
Imports GPRConfigurationNET
Imports System.Math
Imports System.IO

Public Class DataManager
    Public ProjectPath As String
    Public ProjectName As String
    Public ZonePath As String
    Public ZoneName As String
    Public MyConfig As String
    ''' <summary>
    ''' Working copy used for channel and array lookups and for review; ReadFromFile may change it
    ''' after it is copied from the caller's configuration.
    ''' </summary>
    Private MySystemConfig As New GPR_System_Configuration
    ''' <summary>
    ''' Untouched copy of the configuration as passed in; StartACQ builds each new acquisition from
    ''' this one, not from MySystemConfig.
    ''' </summary>
    Private OriginalSystemConfig As New GPR_System_Configuration
    Private Swath As New Swath
    Private MyLineZero As New LineZero
    ''' <summary>
    ''' 0 routes getters to the live Swath and a positive value routes them to the recorded swath
    ''' with that id. DeleteSwath sets -1 when it removes the selected swath, and then neither
    ''' branch of the getters runs.
    ''' </summary>
    Private SelectedSwathIndex As Integer = 0
    Private SwathCounter As Integer = 0
    ''' <summary>
    ''' False after EnableInternalPositioning(True). Acquisition then relies on the line-zero grid
    ''' instead of GPS points, and StartACQ marks data valid at once.
    ''' </summary>
    Private UseGps As Boolean = True
    ''' <summary>
    ''' Set by SetLineZero; while GPS is off it stops StartACQ from resetting ModuleGeographical, so
    ''' the supplied line zero is kept.
    ''' </summary>
    Private AssistedTrajectory As Boolean = False
    ''' <summary>
    ''' True only between StartACQ and EndACQ; every live-swath getter checks it before touching
    ''' Swath.
    ''' </summary>
    Private StatusAcq As Boolean = False
    ''' <summary>
    ''' Last direction read from the live swath, returned by AmIGoingForward once acquisition has
    ''' stopped.
    ''' </summary>
    Private LastGoingForward As Boolean = True
    ''' <summary>
    ''' Indexed by channel Id, not by list position; SetRadarConfiguration sizes it so Ids from 0 to
    ''' the channel count fit.
    ''' </summary>
    Private ChannelsStatus() As Short
    Private NewDetection As Boolean = True
    ''' <summary>
    ''' Sentinel value, replaced by GetMarkerPosition with the Xs of the channel whose Id is 1.
    ''' </summary>
    Private XOffset As Single = -1000000.0!
    ''' <summary>
    ''' Latch that lets AddSweep forward sweeps; see AddSweep for when it becomes True.
    ''' </summary>
    Private DataValid As Boolean = False
    ''' <summary>
    ''' Set by SynchronizeClock and cleared by StartACQ, so sweeps are accepted only after a new
    ''' clock synchronisation.
    ''' </summary>
    Private SynchroDone As Boolean = False

    Public Function Init(ByVal Application_Path As String) As Integer
        ApplicationPath = Application_Path
        ' Strips one trailing slash or backslash, so "D:\Data\" becomes "D:\Data" and later path
        ' joins do not double the separator.
        If Mid$(ApplicationPath, Len(ApplicationPath), 1) = "\" Or Mid$(ApplicationPath, Len(ApplicationPath), 1) = "/" Then ApplicationPath = Mid$(ApplicationPath, 1, Len(ApplicationPath) - 1)

        Init = 0

        'Default
        SelectedSwathIndex = 0
    End Function

    ''' <summary>
    ''' Clears only the working-area strings and the assisted-trajectory flag; acquisition state and
    ''' the selected swath are left as they are.
    ''' </summary>
    Public Sub Reset()
        AssistedTrajectory = False
        ProjectPath = ""
        ProjectName = ""
        ZonePath = ""
        ZoneName = ""
        MyConfig = ""
    End Sub

    Public Sub SetWorkingArea(ByVal Project_Path As String, ByVal Project_Name As String, ByVal Zone_Path As String, ByVal Zone_Name As String)
        ProjectPath = Project_Path
        ProjectName = Project_Name
        ZonePath = Zone_Path
        ZoneName = Zone_Name
        ' The zone path is copied into MyVar as well, so code that reads it from there sees the
        ' same folder.
        MyVar.ZonePath = ZonePath
        ' The folder is created before ReviewModule is initialised on it, so a new zone starts
        ' with an empty, existing directory.
        If Directory.Exists(ZonePath) = False Then Directory.CreateDirectory(ZonePath)
        Call ReviewModule.Init(MySystemConfig, AcqRadarPull, ZonePath)
        Call ReviewModule.UpDate()
    End Sub

    Public Sub SetRadarConfiguration(ByVal radarConfiguration As GPR_System_Configuration)
        Dim AcqScan As New ACQ_Scan
        ' Two separate copies are filled from the same object, so later changes to MySystemConfig
        ' do not reach the configuration that StartACQ uses.
        OriginalSystemConfig.InitFromObj(radarConfiguration)

        MySystemConfig.InitFromObj(radarConfiguration)
        SelectedSwathIndex = 0
        Call MyVar.Init(MySystemConfig)
        ' Settings read from the file are applied to the working copy only, after MyVar has been
        ' initialised from it.
        Call ReadFromFile(".\OneVision.Login", MySystemConfig)
        Call ACQ_StoreModule.ResetCalibration()
        ' The shared processing-setting collection is emptied right before the temporary AcqScan
        ' receives it in InitSettings.
        Call ACQ_StoreModule.ProcessSettingCollection.Clear()
        Call Swath.ResetData()
        Call AcqScan.Init(ZonePath, MySystemConfig, Swath)
        Call AcqScan.InitSettings(ACQ_StoreModule.ProcessSettingCollection)
        Call ResetCalibration()
        Call ReviewModule.Init(MySystemConfig, AcqRadarPull, ZonePath)
        ' ReDim to Count gives Count+1 slots (0..Count), so channel Ids 1..Count index directly;
        ' every status then starts at 0.
        ReDim ChannelsStatus(MySystemConfig.Channels.Count)
        For I = 0 To MySystemConfig.Channels.Count - 1
            ChannelsStatus(MySystemConfig.Channels.Item(I).Id) = 0
        Next I
    End Sub

    Public Sub SetRadarInvertedDirection(ByVal Inversion As Boolean)
        ' AcqRadarPull is shared at module level; the system configuration is redefined at once so
        ' geometry follows the new direction.
        AcqRadarPull = Inversion
        Call DefineConfigurationSystem(MySystemConfig, AcqRadarPull)
    End Sub

    Public Function GetChannelStatus(ByVal IdChannel As Integer) As Integer
        ' During acquisition the cached status is refreshed from the live swath; otherwise the
        ' last cached or initial value is returned.
        If StatusAcq Then
            If Swath Is Nothing = False Then
                ChannelsStatus(IdChannel) = Swath.GetChannelStatus(IdChannel)
            End If
        End If
        Return ChannelsStatus(IdChannel)
    End Function

    Public Function AmIGoingForward() As Boolean
        ' Defaults to the cached direction, so the value from the last acquisition is still
        ' returned after EndACQ.
        AmIGoingForward = LastGoingForward
        If StatusAcq Then
            If Swath Is Nothing = False Then
                AmIGoingForward = Swath.GoingForward
                LastGoingForward = Swath.GoingForward
            End If
        End If
    End Function

    ''' <summary>
    ''' Display B-scan of one channel within an X and depth window; CampX and CampDepth return the
    ''' grid size written into Value.
    ''' </summary>
    Public Sub GetBscan(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)
        If SelectedSwathIndex = 0 Then
            If (Swath Is Nothing = False And StatusAcq = True) Then
                Call Swath.GetBscan(ChannelIndex, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
            End If
        ElseIf SelectedSwathIndex > 0 Then
            ' The review call also fills time stamps, encoder and clock arrays, which this
            ' overload does not return, so single-element throwaway arrays take them.
            Dim Dummy(0) As Double
            Dim DummyInteger1(0), DummyInteger2(0) As Integer
            Call ReviewModule.GetBscan(ChannelIndex, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Dummy, DummyInteger1, DummyInteger2, Value)
            ReDim Dummy(0)
        End If
    End Sub

    ''' <summary>
    ''' Same as the previous overload, but in review mode it also returns time stamp, encoder and
    ''' clock arrays; the live branch leaves those arrays untouched.
    ''' </summary>
    Public Sub GetBscan(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef TimeStamp() As Double, ByRef Encoder() As Integer, ByRef ClockCounter() As Integer, ByRef Value() As Short)
        If SelectedSwathIndex = 0 Then
            If (Swath Is Nothing = False And StatusAcq = True) Then
                Call Swath.GetBscan(ChannelIndex, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
            End If
        ElseIf SelectedSwathIndex > 0 Then
            Call ReviewModule.GetBscan(ChannelIndex, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, TimeStamp, Encoder, ClockCounter, Value)
        End If
    End Sub

    ''' <summary>
    ''' Reads raw data by sweep and sample index from the live scan only, ignoring
    ''' SelectedSwathIndex; nothing is written when no acquisition is running.
    ''' </summary>
    Public Sub GetBscan(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByVal IdSweepMin As Integer, ByVal IdSweepMax As Integer, ByVal IdSampleMin As Integer, ByVal IdSampleMax As Integer, ByRef Value() As Single)
        If (Swath Is Nothing = False And StatusAcq = True) Then
            Call Swath.AcqScan.BScans(ChannelIndex).GetData(DataType, IdSweepMin, IdSweepMax, IdSampleMin, IdSampleMax, Value)
        End If
    End Sub

    ''' <summary>
    ''' Two-channel variant; both channel indices go unchanged to the live swath or to ReviewModule,
    ''' which combine them.
    ''' </summary>
    Public Sub GetBscan(ByVal ChannelIndex1 As Integer, ByVal ChannelIndex2 As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)
        If SelectedSwathIndex = 0 Then
            If (Swath Is Nothing = False And StatusAcq = True) Then
                Call Swath.GetBscan(ChannelIndex1, ChannelIndex2, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
            End If
        ElseIf SelectedSwathIndex > 0 Then
            Call ReviewModule.GetBscan(ChannelIndex1, ChannelIndex2, DataType, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
        End If
    End Sub

    Public Sub GetBscanInfo(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef XCell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef DepthCell As Single)
        ' Channel indices outside 1..channel count leave every output unchanged.
        If ChannelIndex > 0 And ChannelIndex <= MySystemConfig.Channels.Count Then
            If SelectedSwathIndex = 0 Then
                If (Swath Is Nothing = False And StatusAcq = True) Then
                    Call Swath.GetBscanInfo(ChannelIndex, DataType, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
                End If
            ElseIf SelectedSwathIndex > 0 Then
                Call ReviewModule.GetBscanInfo(ChannelIndex, DataType, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives the X span shared by every channel of one antenna array, so a T-scan covers only
    ''' positions that all channels have recorded.
    ''' </summary>
    Public Sub GetTScanInfo(ByVal IdArray As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef XCell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef DepthCell As Single)
        Dim I As Integer
        Dim Index As Integer
        ' Converts the array Id into its position in MySystemConfig.ChannelsArray.
        Index = GetIdArray(IdArray)
        Dim MyArray As GPR_SYSTEM_ChannelArray = CType(MySystemConfig.ChannelsArray.Item(Index), GPR_SYSTEM_ChannelArray)
        Dim MyChannel As GPR_SYSTEM_Channel
        Dim NewCampX As Integer
        Dim NewXMin As Single
        Dim XMax As Single
        Dim NewXMax As Single
        ' Starts from a wide open interval; each channel can only raise XMin or lower XMax.
        XMin = -1000000.0!
        XMax = 1000000.0!
        For I = 0 To MyArray.Channels.Count - 1
            MyChannel = CType(MyArray.Channels.Item(I), GPR_SYSTEM_Channel)
            ' XCell, CampDepth, DepthMin and DepthCell are overwritten on each pass, so they end
            ' up holding the last channel's values.
            GetBscanInfo(MyChannel.Id, DataType, NewCampX, NewXMin, XCell, CampDepth, DepthMin, DepthCell)
            XMin = Max(XMin, NewXMin)
            ' A channel's last cell sits at its first X plus (cells - 1) steps. Example: NewXMin
            ' 0.5, NewCampX 101, XCell 0.05 gives NewXMax 5.5.
            NewXMax = NewXMin + (NewCampX - 1) * XCell
            XMax = Min(XMax, NewXMax)
        Next I
        ' Counts cells over the shared span, both ends included. Example: XMin 0.5, XMax 5, XCell
        ' 0.05 gives 4.5/0.05+1 = 91. With a near-zero XCell, CampX keeps the caller's value.
        If XCell > 0.0001 Then CampX = CInt((XMax - XMin) / XCell + 1.0!)
    End Sub

    ''' <summary>
    ''' Live C-scan for one array. The array is located by Id, and its polarisation and frequency
    ''' select the data in Swath; the return value is a marker id from Swath, and 0 when nothing is
    ''' read.
    ''' </summary>
    Public Function GetCscan(ByVal IdArray As Integer, ByVal SynthType As Integer, ByVal DataType As Integer, ByRef IdMarker As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Short) As Integer
        Dim Ch As Integer
        GetCscan = 0
        If SelectedSwathIndex = 0 Then
            If StatusAcq = True Then
                Ch = GetIdArray(IdArray)
                If Swath Is Nothing = False Then
                    GetCscan = 0
                    If Ch <> -1 Then
                        ' Data is fetched only when the live swath reports valid migration for
                        ' this array and data type.
                        If Swath.ValidMigration(IdArray, DataType) Then
                            GetCscan = Swath.GetCscan(MySystemConfig.ChannelsArray.Item(Ch).Polarization, MySystemConfig.ChannelsArray.Item(Ch).Freq_MHz, SynthType, DataType, IdMarker, DepthMin, DepthMax, Camp_X, Value)

                            If AcqLogEnabled Then
                                ' Logs only when the returned marker is greater than IdMarker
                                ' after the call, so polling that returns nothing new does not
                                ' fill the log.
                                If GetCscan > IdMarker Then
                                    ACQlog(False, "GETCSCAN ----------------------------------------------------")
                                    ACQlog(False, IdArray)
                                    ACQlog(False, SynthType)
                                    ACQlog(False, IdMarker)
                                    ACQlog(False, GetCscan)
                                    ACQlog(False, Camp_X)
                                    ACQlog(False, "-------------------------------------------------------------")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        ElseIf SelectedSwathIndex > 0 Then
        End If
    End Function

    ''' <summary>
    ''' Time stamps between two markers, from the live swath only; in review mode the outputs are
    ''' left unchanged.
    ''' </summary>
    Public Sub GetTimeStamps(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef CampX As Integer, ByRef TimeStamp() As Double)
        If SelectedSwathIndex = 0 Then
            If StatusAcq = True Then
                Call Swath.GetTimeStamps(IdArray, DataType, IdMarker1, IdMarker2, CampX, TimeStamp)
            End If
        ElseIf SelectedSwathIndex > 0 Then
        End If
    End Sub

    Public Function GetSynthScan(ByRef IdMarker1 As Integer, ByRef IdMarker2 As Integer, ByRef CampX As Integer, ByRef J2Buffer() As Short) As Integer

    End Function

    ''' <summary>
    ''' Marker-range C-scan; the live branch looks the array up by polarisation and frequency, while
    ''' the review branch gets the array Id and ignores SynthType, and in review mode the return
    ''' value stays 0.
    ''' </summary>
    Public Function GetCscan(ByVal IdArray As Integer, ByVal SynthType As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Short) As Integer
        Dim Ch As Integer
        GetCscan = 0
        If SelectedSwathIndex = 0 Then
            If StatusAcq = True Then
                GetCscan = 0
                Ch = GetIdArray(IdArray)
                If Ch <> -1 Then
                    GetCscan = Swath.GetCscan(MySystemConfig.ChannelsArray.Item(Ch).Polarization, MySystemConfig.ChannelsArray.Item(Ch).Freq_MHz, SynthType, DataType, IdMarker1, IdMarker2, DepthMin, DepthMax, Camp_X, Value)
                End If
            End If
        ElseIf SelectedSwathIndex > 0 Then
            Call ReviewModule.GetCscan(IdArray, DataType, IdMarker1, IdMarker2, DepthMin, DepthMax, Camp_X, Value)
        End If
    End Function

    ''' <summary>
    ''' Sweep-range C-scan from the live swath; unlike the other overloads the array Id goes
    ''' straight to Swath without a lookup, and ids of 0 or less are ignored.
    ''' </summary>
    Public Sub GetCscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdSweep1 As Integer, ByVal IdSweep2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Value() As Single)
        If SelectedSwathIndex = 0 And StatusAcq = True Then
            If IdArray > 0 Then
                Call Swath.GetCscan(IdArray, DataType, IdSweep1, IdSweep2, DepthMin, DepthMax, Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns 0 whenever no live acquisition is selected.
    ''' </summary>
    Public Function GetIndexArray(ByVal Freq_MHz As Integer, ByVal Polarization As String) As Integer
        GetIndexArray = 0
        If SelectedSwathIndex = 0 And StatusAcq = True Then
            GetIndexArray = Swath.GetIndexArray(Freq_MHz, Polarization)
        End If
    End Function

    Public Function GetLastIdSweep(ByVal IdArray As Integer, ByVal DataType As Integer) As Integer
        GetLastIdSweep = 0
        If SelectedSwathIndex = 0 And StatusAcq = True Then
            GetLastIdSweep = Swath.GetLastIdSweep(IdArray, DataType)
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when no recorded swath is selected, without touching the output arrays; returns 0
    ''' after delegating to ReviewModule.
    ''' </summary>
    Public Function GetSweepsBetweenMarkers(ByVal IdArray As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef IdSweep1() As Integer, ByRef IdSweep2() As Integer) As Integer
        GetSweepsBetweenMarkers = 1
        If SelectedSwathIndex > 0 Then
            GetSweepsBetweenMarkers = 0
            Call ReviewModule.GetSweepsBetweenMarkers(IdArray, IdMarker1, IdMarker2, IdSweep1, IdSweep2)
        End If
    End Function

    Public Sub GetTscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)
        Dim Index As Integer
        ' A negative index, left after deleting the selected swath, skips both routes and the
        ' smoothing.
        If SelectedSwathIndex >= 0 Then
            If SelectedSwathIndex = 0 Then
                If StatusAcq = True Then
                    Index = GetIdArray(IdArray)
                    If Index <> -1 Then Call Swath.GetTscan(MySystemConfig.ChannelsArray.Item(Index).Polarization, MySystemConfig.ChannelsArray.Item(Index).Freq_MHz, DataType, X, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
                End If
            Else
                Call ReviewModule.GetTscan(IdArray, DataType, X, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
            End If
            ' For data type 2, an STC smoothing with factor 0.025 is applied to whatever grid was
            ' just filled, whether it came from live or recorded data.
            If DataType = 2 And CampX > 0 And CampDepth > 0 Then
                Call ApplySTCSmoothToData(CampX, 0.025!, CampDepth, Value)
            End If
        End If
    End Sub

    ''' <summary>
    ''' NMarkers is in/out: its value before the call is kept, so the log can tell whether the live
    ''' trajectory gained markers.
    ''' </summary>
    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef MarkerCode() As Integer, ByRef TimeStamp() As Double, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double, ByRef Zone As Integer, ByRef HemisphereNord As Boolean)
        If SelectedSwathIndex = 0 Then
            If (Swath Is Nothing = False And StatusAcq = True) Then
                Dim NOld As Integer
                NOld = NMarkers
                Call Swath.GetTrajectory(NMarkers, MarkerCode, TimeStamp, XUTM, YUTM, ZUTM, Zone, HemisphereNord)

                If AcqLogEnabled Then
                    If NMarkers > NOld Then
                        Dim Id As Integer
                        ACQlog(False, "GetTrajectory -----------------------------------------------")
                        ACQlog(False, NOld)
                        ACQlog(False, NMarkers)
                        ACQlog(False, MarkerCode.Length - 1)
                        ' Starts at 1: the marker arrays are read as 1-based, and element 0 is not
                        ' logged.
                        For Id = 1 To MarkerCode.Length - 1
                            ACQlog(False, MarkerCode(Id))
                            ACQlog(False, LimitedText(4, TimeStamp(Id)))
                            ACQlog(False, LimitedText(4, XUTM(Id)))
                            ACQlog(False, LimitedText(4, YUTM(Id)))
                            ACQlog(False, LimitedText(4, ZUTM(Id)))
                        Next Id
                        ACQlog(False, "-------------------------------------------------------------")
                    End If
                End If
            End If
        ElseIf SelectedSwathIndex > 0 Then
            Call ReviewModule.GetTrajectory(NMarkers, MarkerCode, TimeStamp, XUTM, YUTM, ZUTM, Zone, HemisphereNord)
        End If
    End Sub

    ''' <summary>
    ''' Direction is blanked first, so callers see an empty direction when no recorded swath is
    ''' selected.
    ''' </summary>
    Public Sub GetLineZeroInfo(ByRef Direction As String, ByRef TCoord0 As Single, ByRef LCoord0 As Single)
        Direction = ""
        If SelectedSwathIndex > 0 Then
            Call ReviewModule.GetLineZeroInfo(Direction, TCoord0, LCoord0)
        End If
    End Sub

    ''' <summary>
    ''' MarkerId starts at 0, which is what callers get when no live acquisition is running or a
    ''' recorded swath is selected.
    ''' </summary>
    Public Sub GetMarker(ByVal IdChannel As Integer, ByVal TCoord As Single, ByRef MarkerId As Integer, ByRef CoeffDistance As Single, ByRef SweepsBetweenMarkers As Integer)
        MarkerId = 0
        If SelectedSwathIndex = 0 Then
            If StatusAcq = True Then
                Call Swath.GetMarker(IdChannel, TCoord, MarkerId, CoeffDistance, SweepsBetweenMarkers)
            End If
        ElseIf SelectedSwathIndex > 0 Then

        End If
    End Sub

    Public Sub GetLastPosition(ByRef TimeStamp As Double, ByRef XUTM As Double, ByRef YUTM As Double, ByRef ZUTM As Double, ByRef Zone As Integer, ByRef HemisphereNord As Boolean)
        ' The last position comes from ModuleGeographical whatever the mode; only the UTM zone
        ' depends on the live swath's trajectory manager.
        Call ModuleGeographical.GetLastMarker(TimeStamp, XUTM, YUTM, ZUTM)
        If Swath Is Nothing = False And Swath.TrajectoryManager Is Nothing = False Then
            Zone = Swath.TrajectoryManager.ZoneUTM
            ' A HemisphereUTM of 1 means north; with no trajectory manager, zone 0 and north are
            ' returned.
            HemisphereNord = (Swath.TrajectoryManager.HemisphereUTM = 1)
        Else
            Zone = 0
            HemisphereNord = True
        End If
    End Sub

    ''' <summary>
    ''' Returns -1 when nothing is selected or no acquisition is running; for a recorded swath the
    ''' selected index is the id.
    ''' </summary>
    Public Function GetIdCurrentSwath() As Integer
        GetIdCurrentSwath = -1
        If SelectedSwathIndex = 0 Then
            If (Swath Is Nothing = False And StatusAcq = True) Then GetIdCurrentSwath = Swath.IdSwath
        ElseIf SelectedSwathIndex > 0 Then
            GetIdCurrentSwath = SelectedSwathIndex
        End If
    End Function

    ''' <summary>
    ''' Removes every file of a swath from the zone folder. .Scan files are matched by the swath id
    ''' in their header, and the other files by a name built from the id padded to four digits (7
    ''' gives "0007").
    ''' </summary>
    Public Sub DeleteSwath(ByVal IdSwath As Integer)
        Dim I As Integer
        Dim Files() As String
        Dim FileName As String
        Dim Header As New DXI_In
        Dim FileInfo = My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")
        For I = 0 To FileInfo.Count - 1
            ' The path is wrapped in a one-element array, and only its first element is used.
            Files = {FileInfo(I).ToString}
            Call Header.ReadHeader(Files(0))
            If Header.IdSwath = IdSwath Then
                Kill(Files(0))
            End If
        Next I

        ' Mid$(10000 + IdSwath, 2, 4) pads the id, so swath 7 gives Swath_0007.pos.
        FileName = ZonePath & "\Swath_" & Mid$(10000 + IdSwath, 2, 4) & ".pos"
        If My.Computer.FileSystem.FileExists(FileName) Then
            Kill(FileName)
        End If

        FileName = ZonePath & "\Swath_" & Mid$(10000 + IdSwath, 2, 4) & ".pos_0"
        If My.Computer.FileSystem.FileExists(FileName) Then
            Kill(FileName)
        End If

        FileName = ZonePath & "\Swath_" & Mid$(10000 + IdSwath, 2, 4) & ".prcs"
        If My.Computer.FileSystem.FileExists(FileName) Then
            Kill(FileName)
        End If

        FileInfo = My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "TS_*.txt")
        For I = 0 To FileInfo.Count - 1
            Files = {FileInfo(I).ToString}
            ' Reads the four characters that start ten from the end, which for a name such as
            ' TS_0007_1.txt is the swath id "0007".
            If CInt(Mid$(Files(0), Len(Files(0)) - 9, 4)) = IdSwath Then
                Kill(Files(0))
            End If
        Next I

        ' The directory name has no length limit in Mid$, but for ids below 10000 it matches the
        ' four-digit files above.
        FileName = ZonePath & "\Swath_" & Mid$(10000 + IdSwath, 2)
        If My.Computer.FileSystem.DirectoryExists(FileName) = True Then
            My.Computer.FileSystem.DeleteDirectory(FileName, FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If

        ' A deleted selected swath leaves the selection at -1 so no getter reads a removed swath;
        ' ReviewModule then rescans the folder.
        If IdSwath = SelectedSwathIndex Then SelectedSwathIndex = -1
        Call ReviewModule.UpDate()
    End Sub

    ''' <summary>
    ''' Fills IdSwath with the distinct swath ids found in .Scan headers, in folder listing order,
    ''' using a linear duplicate check.
    ''' </summary>
    Public Sub GetIdSwath(ByRef IdSwath As ArrayList)
        Dim I As Integer
        Dim J As Integer
        Dim Files() As String
        Dim Header As New DXI_In
        Dim Trovato As Boolean
        Dim FileInfo = My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")

        IdSwath.Clear()

        For I = 0 To FileInfo.Count - 1
            Files = {FileInfo(I).ToString}
            Call Header.ReadHeader(Files(0))
            Trovato = False
            For J = 0 To IdSwath.Count - 1
                If Header.IdSwath = IdSwath.Item(J) Then Trovato = True
            Next J
            If Trovato = False Then
                IdSwath.Add(Header.IdSwath)
            End If
        Next I
        Call ReviewModule.UpDate()
        Header = Nothing
    End Sub

    ''' <summary>
    ''' Highest swath id among the .Scan headers, or 0 for an empty folder, so the next new swath is
    ''' numbered 1.
    ''' </summary>
    Public Function GetLastIdSwath() As Integer
        Dim I As Integer
        Dim Files() As String
        Dim Header As New DXI_In
        Dim FileInfo = My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")

        GetLastIdSwath = 0
        For I = 0 To FileInfo.Count - 1
            Files = {FileInfo(I).ToString}
            Call Header.ReadHeader(Files(0))
            GetLastIdSwath = Max(Header.IdSwath, GetLastIdSwath)
        Next I
        Header = Nothing
    End Function

    ''' <summary>
    ''' Selecting 0 returns the getters to live data; a positive id first makes sure its C-scan
    ''' files exist, then hands the swath to ReviewModule.
    ''' </summary>
    Public Sub SelectSwath(ByVal SwathIndex As Integer)
        SelectedSwathIndex = SwathIndex
        If SwathIndex > 0 Then
            Call MakeCScanFiles(SwathIndex)
            Call ReviewModule.SelectSwath(SwathIndex)
        End If
    End Sub

    Public Sub EnableInternalPositioning(ByVal EnabledInternal As Boolean)
        ' Switching positioning mode always resets the line zero to its default and shares it with
        ' review.
        Call MyLineZero.InitDefault()
        Call ReviewModule.SetLineZero(MyLineZero)
        Dim X As Double
        Dim Y As Double
        Dim Z As Double
        Dim Vx As Double
        Dim Vy As Double
        Dim Vz As Double
        ' The default grid's "L" origin at transverse and longitudinal coordinate 0 becomes the
        ' current position for ModuleGeographical.
        Call SetNewGridTrajectory("L", False, 0.0!, 0.0!, X, Y, Z, Vx, Vy, Vz)
        Call ModuleGeographical.UpdateLastMarker(X, Y, Z)
        UseGps = Not EnabledInternal
    End Sub

    ''' <summary>
    ''' The coordinate arrays are read as 1-based; the first point becomes the current position, and
    ''' the assisted-trajectory flag keeps StartACQ from resetting it.
    ''' </summary>
    Public Sub SetLineZero(ByVal Camp As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal Z() As Double)
        Call MyLineZero.Init(Camp, X, Y, Z)
        Call ReviewModule.SetLineZero(MyLineZero)
        Call ModuleGeographical.InitDefault
        Call ModuleGeographical.UpdateLastMarker(X(1), Y(1), Z(1))
        AssistedTrajectory = True
    End Sub

    ''' <summary>
    ''' Grid size and steps are handed to the line zero; the return code comes from
    ''' LineZero.DefineGrid.
    ''' </summary>
    Public Function DefineGrid(ByVal StreetLenght As Single, ByVal StreetWidth As Single, ByVal TCoordStep As Single, ByVal LCoordStep As Single) As Integer
        DefineGrid = MyLineZero.DefineGrid(StreetLenght, StreetWidth, TCoordStep, LCoordStep)
    End Function

    Public Sub SetNewGridTrajectory(ByVal Direction As String, ByVal InvertedDirection As Boolean, ByVal TCoord As Single, ByVal LCoord As Single, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef Vx As Double, ByRef Vy As Double, ByRef Vz As Double)
        MyLineZero.SetNewGridTrajectory(Direction, InvertedDirection, TCoord, LCoord)
        ' Position at parameter 0 and at parameter 1 along the chosen grid line; their difference
        ' is the direction vector. Example: (100,200,0) and (100.6,200.8,0) give V = (0.6,0.8,0).
        Call MyLineZero.GetUtmPosition(0.0!, X, Y, Z)
        Call MyLineZero.GetUtmPosition(1.0!, Vx, Vy, Vz)
        Vx = Vx - X
        Vy = Vy - Y
        Vz = Vz - Z
        Call ModuleGeographical.UpdateLastMarker(X, Y, Z)
    End Sub

    Public Sub SetDirection(ByVal Direction As String)
        ' The direction is stored uppercased, both in the line zero and in the shared
        ' CurrentDirection, so later comparisons do not depend on letter case.
        MyLineZero.CurrentDirection = UCase(Direction)
        CurrentDirection = UCase(Direction)
    End Sub

    ''' <summary>
    ''' Re-georeferences the selected recorded swath. It returns 1 when no recorded swath is
    ''' selected and 2 when no line zero exists; otherwise the line zero is moved first and
    ''' ReviewModule applies it with the new length.
    ''' </summary>
    Public Function ApplyNewGridTrajectoryToCurrentSwath(ByVal Direction As String, ByVal InvertedDirection As Boolean, ByVal TCoord As Single, ByVal LCoord As Single, ByVal NewLenght As Single) As Integer
        If SelectedSwathIndex <= 0 Then
            Return 1
        ElseIf MyLineZero Is Nothing Then
            Return 2
        End If
        ApplyNewGridTrajectoryToCurrentSwath = 0
        MyLineZero.SetNewGridTrajectory(Direction, InvertedDirection, TCoord, LCoord)
        Call ReviewModule.ApplyNewGridTrajectoryToCurrentSwath(NewLenght, MyLineZero)
    End Function

    ''' <summary>
    ''' Same return codes as ApplyNewGridTrajectoryToCurrentSwath; OriginalData picks between the
    ''' stored and the modified trajectory in ReviewModule.
    ''' </summary>
    Public Function GetCurrentSwathInfo(ByVal OriginalData As Boolean, ByRef Direction As String, ByRef InvertedDirection As Boolean, ByRef TCoord As Single, ByRef LCoord As Single, ByRef Modified As Boolean) As Integer
        If SelectedSwathIndex <= 0 Then
            Return 1
        ElseIf MyLineZero Is Nothing Then
            Return 2
        End If
        GetCurrentSwathInfo = 0
        Call ReviewModule.GetCurrentSwathInfo(OriginalData, Direction, InvertedDirection, TCoord, LCoord, Modified)
    End Function

    Public Function RestoreCurrentSwathInfo() As Integer
        RestoreCurrentSwathInfo = ReviewModule.RestoreCurrentSwathInfo()
    End Function

    Public Sub GetGridTrajectory(ByVal IdTrajectory As Single, ByRef Direction As String, ByRef NPoints As Integer, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double)
        Call MyLineZero.GetGridTrajectory(IdTrajectory, Direction, NPoints, XUTM, YUTM, ZUTM)
    End Sub

    ''' <summary>
    ''' Opens a modal-style settings form on the shared processing-setting collection and disposes
    ''' of it when View returns.
    ''' </summary>
    Public Sub EditProcessingParameters()
        Dim MyForm As New ACQ_Form_Process_Setting
        Call MyForm.View(Me, ACQ_StoreModule.ProcessSettingCollection)
        Call MyForm.Dispose()
    End Sub

    Public Sub SetProcessingParameter(ByRef Command As String)
        Select Case Command
            Case "AUTOMATIC DETECTION ON"
                AutomaticDetectionEnabled = True
            Case "AUTOMATIC DETECTION OFF"
                AutomaticDetectionEnabled = False
            Case Else
                ' A command that starts with "MAX_DEPTH" carries its number after the prefix; Val
                ' skips leading spaces, so "MAX_DEPTH 2.5" sets 2.5, and text that is not a number
                ' gives 0.
                If Mid$(Command, 1, 9) = "MAX_DEPTH" Then
                    MaxDepth = CSng(Val(Mid$(Command, 10)))
                Else
                    ' Any other command goes unchanged to the store module.
                    Call ACQ_StoreModule.SetProcessingParameter(Command)
                End If
        End Select
    End Sub

	Public Function StartACQ() As Integer
		' Static across calls: the previous swath's data is reset only when a swath has already
		' been created by an earlier start.
		Static First As Boolean = True

		StartACQ = 0
		SynchroDone = False
		' Without GPS, sweeps are accepted at once; with GPS, AddSweep waits for a clock
		' synchronisation.
		DataValid = Not UseGps
		XOffset = -1000000.0!
		If First = False Then
			Call Swath.ResetData()
		End If
		' The old swath is dropped and collected before a new one is made, so two swaths' buffers
		' are not held at the same time.
		Swath = Nothing
		GC.Collect()
        Swath = New Swath
        ' Sizes the acquisition from the untouched configuration: channel count and the sample
        ' count of its first channel.
        Call DXI_General_Module.StartAcq(OriginalSystemConfig.Channels.Count, OriginalSystemConfig.Channels(0).NSamples)

		' ModuleGeographical keeps its position only when GPS is off and a line zero has been
		' supplied through SetLineZero.
		If UseGps = True Or AssistedTrajectory = False Then Call ModuleGeographical.InitDefault
        If UseGps = False Then Call Swath.DontUseGPS()

        ' Reprocessing reuses the id of the swath being replayed, so its files keep their names; a
        ' new recording takes the next id after the highest one on disk.
        If PostProcessingActive = True Then
			SwathCounter = SwathToBeProcessed
		Else
			SwathCounter = GetLastIdSwath() + 1
		End If
		Call Swath.NewAcquisition(OriginalSystemConfig, AcqRadarPull, ZonePath, SwathCounter)
		' The BScans are 1-based; each takes the status stored for its channel Id.
		For I = 1 To Swath.AcqScan.NBscans
			Swath.AcqScan.BScans(I).Status = ChannelsStatus(Swath.AcqScan.BScans(I).IdChannel)
		Next I
		Call Swath.TrajectoryManager.SetLineZero(MyLineZero)

		' Forces the getters back to live data for the whole acquisition.
		SelectedSwathIndex = 0
		First = False
		StatusAcq = True
		NewDetection = True
		If AutomaticDetectionEnabled Then
			Call Swath.InitDetection()
		End If
	End Function

    ''' <summary>
    ''' Anchors radar clock counts to an absolute time stamp. SynchroDone is set even when there is
    ''' no swath or the swath reports failure, which lets the next channel-1 sweep validate data.
    ''' </summary>
    Public Function SynchronizeClock(ByVal TimeStamp As Double, ByVal SweepClock As Integer) As Boolean
		If AcqLogEnabled Then
			ACQlog(False, "SYNCHRO ----------------------------------------------------")
			ACQlog(False, LimitedText(4, TimeStamp))
			ACQlog(False, SweepClock)
			ACQlog(False, "-------------------------------------------------------------")
		End If

		SynchronizeClock = False
        If Swath Is Nothing = False Then
            SynchronizeClock = Swath.SynchronizeClock(TimeStamp, SweepClock)
        End If
		SynchroDone = True
	End Function

	''' <summary>
	''' Closes the live acquisition, saves the line zero when GPS was not used, refreshes review,
	''' and may write C-scan files; it then chooses which recorded swath becomes selected.
	''' </summary>
	Public Function EndACQ() As Integer
		Dim I, J As Integer
		Dim MyArray As ACQ_ChArray = Nothing

		EndACQ = 0
		If Swath Is Nothing = False Then
			If UseGps = False Then
				Call MyLineZero.SaveOnFile()
			End If
			EndACQ = Swath.EndAcquisition()
			GC.Collect()

			Call ReviewModule.UpDate()

			' And binds tighter than Or and Not tighter than And, so the files are written when
			' exactly one of PostProcessingActive and WriteCScanFilesDuringAcq is True.
			If (PostProcessingActive And Not WriteCScanFilesDuringAcq) Or Not PostProcessingActive And WriteCScanFilesDuringAcq Then
				For I = 0 To MySystemConfig.ChannelsArray.Count - 1
					For J = 1 To Swath.AcqScan.NArrays
                        ' Matches each configured array to the acquisition array with the same Id;
                        ' if several match, the last one is used.
                        If Swath.AcqScan.AntennasArrays(J).IdArray = MySystemConfig.ChannelsArray.Item(I).id Then
							MyArray = Swath.AcqScan.AntennasArrays(J)
						End If
					Next J
                    Call ReviewModule.SelectSwath(Swath.IdSwath)
                    ' Time stamps are copied from index 1 up, matching the 1-based layout that
                    ' WriteFileCscan receives.
                    Dim Data(MyArray.NTimeStamp) As Single
					For J = 1 To MyArray.NTimeStamp
						Data(J) = MyArray.TimeStamp(J)
					Next J
					Call ReviewModule.WriteFileCscan(MySystemConfig.ChannelsArray.Item(I), Data)
					ReDim Data(0)
				Next I
			End If
		End If

		' Result 0 selects the swath before the new one, or live mode if there is none; any other
		' result selects the new swath and logs it.
		If EndACQ = 0 Then
			SelectedSwathIndex = Max(Swath.IdSwath - 1, 0)
            If SelectedSwathIndex > 0 Then Call ReviewModule.SelectSwath(SelectedSwathIndex)
        Else
			SelectedSwathIndex = Swath.IdSwath
            Call ReviewModule.SelectSwath(SelectedSwathIndex)
            If AcqLogEnabled Then ACQlog(True, "End-ACQ, Swath: " & Swath.IdSwath)
		End If

        ' From here on, live getters return defaults and GetXFromSweep and GetSweepFromX fall back
        ' to ReviewModule.
        StatusAcq = False
    End Function

    Public Function StartDiagnosis() As Integer

        StartDiagnosis = 0
    End Function

    Public Sub ResetCalibration()
        If Swath Is Nothing = False Then
            Call Swath.ResetCalibration()
        End If
    End Sub

    ''' <summary>
    ''' A sweep is forwarded only when its channel is in 1..channel count, acquisition is running
    ''' and data is valid; otherwise 0 is returned.
    ''' </summary>
    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByRef J2Buffer() As Short) As Integer
        AddSweep = 0
        If IdChannel <= MySystemConfig.Channels.Count And IdChannel > 0 Then
            ' Once set, the latch stays True. With GPS it is set by the first channel-1 sweep
            ' after SynchronizeClock, so every stored sweep starts from channel 1 on a
            ' synchronised clock.
            If DataValid = False Then DataValid = (IdChannel = 1) And SynchroDone
            If StatusAcq = True And DataValid = True Then
                ' Adding 100 and taking two characters pads the channel number, so channel 3 is
                ' logged as "03".
                If AcqLogEnabled Then ACQlog(False, "CLOCK: " & Mid$(100 + IdChannel, 2, 2) & " " & ClockCounter & "  " & WheelStepCounter)
                AddSweep = Swath.AddSweep(IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
            End If
        End If
    End Function

    Public Function GetLastSweep(ByVal DataType As Integer, ByRef IdChannel As Integer, ByRef Code As Integer, ByRef ClockCounter As Integer, ByRef WheelStepCounter As Integer, ByRef J2Buffer() As Short) As Integer
        GetLastSweep = 0
        If StatusAcq Then
            If Swath Is Nothing = False Then
                GetLastSweep = Swath.ACQ_GetLastSweep(DataType, IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
            End If
        End If
    End Function

    Public Function AddUTMPositionPoint(ByVal TimeStamp As Double, ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double, ByVal Zone As Integer, ByVal HemisphereNord As Boolean, ByVal GPSString As String) As Integer
        Dim Nord As Integer = 0
        AddUTMPositionPoint = 0

        ' The hemisphere flag is turned into 1 for north and 0 for south, the integer form the
        ' swath expects.
        If HemisphereNord = True Then Nord = 1

        If AcqLogEnabled Then
            ACQlog(False, "GPS ---------------------------------------------------------")
            ACQlog(False, LimitedText(4, TimeStamp))
            ACQlog(False, LimitedText(4, XH))
            ACQlog(False, LimitedText(4, YH))
            ACQlog(False, LimitedText(4, ZH))
            ACQlog(False, Zone)
            ACQlog(False, Nord)
            ACQlog(False, "-------------------------------------------------------------")
        End If

        If Swath Is Nothing = False Then
            AddUTMPositionPoint = Swath.AddUTMPositionPoint(TimeStamp, XH, YH, ZH, Zone, Nord)
        End If
    End Function

    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef CursorX As Single)
        If StatusAcq Then
            If Swath Is Nothing = False Then
                Call Swath.GetCurrentX(IdChannel, DataType, XMin, XMax, CursorX)
            End If
        End If
    End Sub

    Public Function GetTimeStamp(ByVal IdChannel As Integer) As Double
        GetTimeStamp = 0
        If StatusAcq Then
            If Swath Is Nothing = False Then
                GetTimeStamp = Swath.GetTimeStamp(IdChannel)
            End If
        End If
    End Function

    ''' <summary>
    ''' The array Id is turned into its list position before the call, and the swath receives that
    ''' position; unknown ids return 0.
    ''' </summary>
    Public Function GetCursorX(ByVal IdArray As Integer) As Single
        Dim Index As Integer = GetIdArray(IdArray)

        GetCursorX = 0.0!
        If StatusAcq = True And Swath Is Nothing = False And Index <> -1 Then
            GetCursorX = Swath.GetCursorX(Index)
        End If
    End Function

	''' <summary>
	''' Outside acquisition this falls back to ReviewModule whatever SelectedSwathIndex holds.
	''' </summary>
	Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean
		GetXFromSweep = False
        If StatusAcq Then
            If Swath Is Nothing = False Then
                GetXFromSweep = Swath.GetXFromSweep(IdChannel, IdSweep, X)
            End If
        Else
            GetXFromSweep = ReviewModule.GetXFromSweep(IdChannel, IdSweep, X)
        End If
	End Function

	Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
		GetSweepFromX = False
		If IdChannel > 0 And IdChannel <= MySystemConfig.Channels.Count Then
			If StatusAcq Then
                If Swath Is Nothing = False Then
                    GetSweepFromX = Swath.GetSweepFromX(IdChannel, X, IdSweep)
                End If
            Else
                GetSweepFromX = ReviewModule.GetSweepFromX(IdChannel, X, IdSweep)
            End If
		End If
	End Function

    ''' <summary>
    ''' Turns an X into a sweep index in the C-scan's frame by adding the channel's offset from its
    ''' array's first X, in cells. Example: XOffset 1.0, XMinArray 0.5, XCell 0.05 adds 10 sweeps.
    ''' </summary>
    Public Function GetCScanSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        Dim Ar As GPR_SYSTEM_ChannelArray

        GetCScanSweepFromX = GetSweepFromX(IdChannel, X, IdSweep)
        If GetCScanSweepFromX Then
            Ar = GetArrayFromIdChannel(IdChannel)
            IdSweep = IdSweep + CInt((ReviewModule.XOffset(IdChannel) - ReviewModule.XMinArray(Ar.Id)) / ReviewModule.XCell(IdChannel))
        End If
    End Function

    ''' <summary>
    ''' Returns the array that contains the channel Id, the last one if several do, or Nothing when
    ''' none does.
    ''' </summary>
    Private Function GetArrayFromIdChannel(ByVal IdChannel) As GPR_SYSTEM_ChannelArray
        GetArrayFromIdChannel = Nothing
        For I = 0 To MySystemConfig.ChannelsArray.Count - 1
            For J = 0 To MySystemConfig.ChannelsArray.Item(I).Channels.Count - 1
                If MySystemConfig.ChannelsArray.Item(I).Channels(J).Id = IdChannel Then
                    GetArrayFromIdChannel = CType(MySystemConfig.ChannelsArray.Item(I), GPR_SYSTEM_ChannelArray)
                End If
            Next J
        Next I
    End Function

    ''' <summary>
    ''' Current position of the marker in the live swath, corrected by the horizontal offset of the
    ''' channel whose Id is 1.
    ''' </summary>
    Public Function GetMarkerPosition() As Single
        GetMarkerPosition = 0.0!
        If MySystemConfig Is Nothing = False Then
			Dim IdChannel As Integer
			Dim XMin, XMax As Single
			For IdChannel = 0 To MySystemConfig.Channels.Count - 1
				If MySystemConfig.Channels.Item(IdChannel).Id = 1 Then XOffset = MySystemConfig.Channels.Item(IdChannel).Xs
			Next IdChannel
			' When the radar is pulled the offset changes sign. Example: Xs 0.3 pulled gives
			' XOffset -0.3, so a cursor at 10 reports 10.3.
			If AcqRadarPull Then XOffset = -XOffset
			If Not Swath Is Nothing Then
				Call Swath.GetCurrentX(1, 1, XMin, XMax, GetMarkerPosition)
				GetMarkerPosition = GetMarkerPosition - XOffset
			End If
        End If
	End Function

    ''' <summary>
    ''' Maps an array Id to its position in ChannelsArray. The last match wins and -1 means not
    ''' found, which callers check before indexing.
    ''' </summary>
    Private Function GetIdArray(ByVal IdArray As Integer) As Integer
        GetIdArray = -1
        If MySystemConfig Is Nothing = False Then
            If MySystemConfig.ChannelsArray Is Nothing = False Then
                For I = 0 To MySystemConfig.ChannelsArray.Count - 1
                    If MySystemConfig.ChannelsArray.Item(I).Id = IdArray Then GetIdArray = I
                Next I
            End If
        End If
    End Function

    ''' <summary>
    ''' Forwards directly to the live swath, without checking StatusAcq or the selected swath.
    ''' </summary>
    Public Sub SetPoint(ByVal IdChannel As Integer, ByVal X As Single, ByVal Depth As Single)
        Call Swath.SetPoint(IdChannel, X, Depth)
    End Sub

    Public Sub GetTopHyperbole(ByVal IdChannel As Integer, ByRef X As Single, ByRef Depth As Single, ByRef PropVel As Single)
        Dim I As Integer
        Dim Idx As Integer = -1

        ' Searches for the channel's list position by Id; if it is not found no hyperbola is
        ' fitted, but the migration mask is still updated.
        For I = 0 To MySystemConfig.Channels.Count - 1
            If MySystemConfig.Channels.Item(I).Id = IdChannel Then
                Idx = I
            End If
        Next I
        If Idx <> -1 Then
            Dim MyHyp As New Hyperbole
            Call MyHyp.GetTopHyperbole(Me, MySystemConfig.Channels.Item(Idx), X, Depth, PropVel)
        End If
        Call UpdateMigrationMask()
    End Sub

	Public Sub GetHyperbole(ByVal PropVel As Single, ByRef Camp As Integer, ByRef DeltaX() As Single, ByRef DeltaDepth() As Single)
        Call Swath.GetHyperbole(PropVel, Camp, DeltaX, DeltaDepth)
    End Sub

    ''' <summary>
    ''' The global propagation velocity is changed first, then the migration mask and fusion profile
    ''' derived from it, and only then the live or reviewed data is told to recompute.
    ''' </summary>
    Public Sub SetPropvel(ByVal NewValue As Single)
        StandardPropVel = NewValue
        Call UpdateMigrationMask()
        Call UpdateFusionProfile()
        If StatusAcq Then
            Call Swath.UpdatePropvel()
        Else
            Call ReviewModule.UpdatePropvel()
        End If
    End Sub

    Public Function GetPropvel() As Single
        GetPropvel = StandardPropVel
    End Function


    Public Sub SetFusionProfile(ByVal Camp As Integer, ByVal Depth() As Single, ByVal CoeffFirstChannel() As Single)
        Call MyVar.SetFusionProfile(Camp, Depth, CoeffFirstChannel)
    End Sub


    ''' <summary>
    ''' Rebuilds C-scan files for a recorded swath from its TS_ time-stamp text files. Nothing
    ''' happens for id 0 or when the Swath_ directory already exists.
    ''' </summary>
    Public Sub MakeCScanFiles(ByVal IdSwath As Integer)
        Dim ScanDirectory As String
        Dim I As Integer
        Dim J As Integer
        Dim Value As Single
        Dim Data() As Single
        Dim FileCh As Integer
        Dim FileName As String

        ScanDirectory = ZonePath & "\" & "Swath_" & Mid$(10000 + IdSwath, 2, 4)
        If IdSwath = 0 Or My.Computer.FileSystem.DirectoryExists(ScanDirectory) = True Then Exit Sub

        For I = 0 To MySystemConfig.ChannelsArray.Count - 1
            Call ReviewModule.SelectSwath(IdSwath)
            FileCh = FreeFile()
            ' One file per array, numbered from 1 in configuration order, for example
            ' TS_0007_1.txt.
            FileName = ZonePath & "\" & "TS_" & Mid$(10000 + IdSwath, 2) & "_" & I + 1 & ".txt"
            If My.Computer.FileSystem.FileExists(FileName) Then
                FileOpen(FileCh, FileName, OpenMode.Input)
                J = 1
                ' First pass only counts the values so the array can be sized; J ends at count +
                ' 1.
                Do While Not EOF(FileCh)
                    Input(FileCh, Value)
                    J = J + 1
                Loop
                FileClose(FileCh)

                FileOpen(FileCh, FileName, OpenMode.Input)
                ' With 3 values J is 4, so Data runs 0..5; values fill 1..3 and the spare slots
                ' stay 0.
                ReDim Data(J + 1)
                J = 1
                Do While Not EOF(FileCh)
                    Input(FileCh, Data(J))
                    J = J + 1
                Loop
                FileClose(FileCh)
                Call ReviewModule.WriteFileCscan(MySystemConfig.ChannelsArray.Item(I), Data)
                ReDim Data(0)
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Replays a recorded swath's raw .Scan files through the normal acquisition path. It does
    ''' nothing when there are no raw files or when the Log file for this swath already marks it as
    ''' processed.
    ''' </summary>
    Public Sub ProcessThisSwath(ByVal IdSwath As Integer)
        Dim I As Integer

        Dim FileInfo = My.Computer.FileSystem.GetFiles(ZonePath, FileIO.SearchOption.SearchTopLevelOnly, "RAW*.Scan")
        Dim File = ZonePath & "\Log" & Mid$(10000 + IdSwath, 2) & ".txt"

        If FileInfo.Count = 0 Or My.Computer.FileSystem.FileExists(File) = True Then Exit Sub
        ' PostProcessingActive makes StartACQ reuse this swath id and changes which C-scan files
        ' EndACQ writes.
        PostProcessingActive = True
        SwathToBeProcessed = IdSwath
        ' StartACQ must come first: it creates the new swath and clears SynchroDone, which
        ' SynchronizeClock then sets.
        Call StartACQ()
        ' The recording's clock synchronisation, from its .pos file, lets AddSweep take the sweeps.
        Dim Pos As New TrajectoryManager
        Call Pos.RestoreFromFile(MySystemConfig, ZonePath & "\Swath_" & Mid$(10000 + IdSwath, 2) & ".pos")
        ' The stored radar reference time is scaled by 100000 to get the integer sweep clock
        ' count.
        Call SynchronizeClock(Pos.ReferenceTimeStamp, CInt(Pos.ReferenceRadarTimeStamp * 100000.0))
        For I = 0 To FileInfo.Count - 1
            ' Every raw file is passed on; ReloadThisFile skips those whose header belongs to
            ' another swath.
            Call ReloadThisFile(IdSwath, FileInfo(I))
        Next I

        Call EndACQ()
        Dim FileCh = FreeFile()
        ' An empty Log file is created only after a full replay, so a later call to
        ' ProcessThisSwath skips this swath.
        FileOpen(FileCh, File, OpenMode.Output)
        FileClose(FileCh)
        PostProcessingActive = False
    End Sub

    ''' <summary>
    ''' Feeds every sweep of one raw file into AddSweep, marking interpolated sweeps with code 2 and
    ''' the others with 0, and skipping channels outside 1..channel count.
    ''' </summary>
    Private Sub ReloadThisFile(ByVal IdSwath As Integer, ByVal FileName As String)
        Dim NBytes As Long = 0
        Dim Interpolated As Boolean
        Dim Code As Integer
        Dim IdChannel As Integer
        Dim WheelStepCounter As Integer
        Dim ClockCounter As Integer
        Dim SweepCode As String = ""
        ' The sweep buffer is sized from the first channel's sample count and reused for every
        ' sweep.
        Dim J2Buffer(MySystemConfig.Channels.Item(0).NSamples) As Short
        Dim MyHeader As New DXI_In

        Call MyHeader.ReadHeader(FileName)
        If MyHeader.IdSwath = IdSwath Then
            Call MyHeader.Load(FileName)
            NBytes = MyHeader.CurrentRec
            ' GetSweep returns the position of the next record to read; the loop ends when that
            ' position reaches 0 or below.
            Do While NBytes > 0
                NBytes = MyHeader.GetSweep(NBytes, SweepCode, Interpolated, IdChannel, ClockCounter, WheelStepCounter, J2Buffer)
                Code = IIf(Interpolated, 2, 0)
                If IdChannel > 0 And IdChannel <= MySystemConfig.Channels.Count Then
                    Call Me.AddSweep(IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
                End If
            Loop
        End If
        MyHeader = Nothing
    End Sub

    ''' <summary>
    ''' Forwards directly to the live swath; the two coordinates are ByRef, so Swath may change
    ''' them.
    ''' </summary>
    Public Function GetTargets(ByRef TCoord1 As Single, ByRef TCoord2 As Single) As Integer
        Dim NTargets As Integer = Swath.GetTargets(TCoord1, TCoord2)
        Return NTargets
    End Function

    Public Sub GetTargetOfIndex(ByVal IndexOfTheList As Integer, ByRef Id As Integer, ByRef Direction As String, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)
        Call Swath.GetTargetOfIndex(IndexOfTheList, Id, Direction, nPoints, IdChannel, X, Y, Depth, PropVel)
    End Sub

    Public Sub GetTargetOfIndex(ByVal IndexOfTheList As Integer, ByRef Id As Integer, ByRef Direction As String, ByRef Credits As Integer, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)
        Call Swath.GetTargetOfIndex(IndexOfTheList, Id, Direction, Credits, nPoints, IdChannel, X, Y, Depth, PropVel)
    End Sub

    Public Sub AutomaticDetectionGetData(ByVal Polarization As String, ByVal Depth As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef ByteBuffer() As Byte)
		Call Swath.AutomaticDetectionGetData(Polarization, Depth, CampX, CampY, ByteBuffer)
    End Sub

    ''' <summary>
    ''' Switches the shared application type, which other modules read to change how they behave.
    ''' </summary>
    Public Sub SetHDConverterApplication()
        ApplicationType = HDConverterApp
    End Sub

    Public Sub ResetCache()
        Call ReviewModule.ResetCache()
    End Sub

End Class
