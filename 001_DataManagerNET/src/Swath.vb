''' <summary>
''' Sets up and runs one radar acquisition swath. NewAcquisition loads the system configuration,
''' mirrors antenna offsets when the radar is pulled, and rebuilds four DXI_Swath stores: raw,
''' standard-processed, migrated and detection. It then binds a new TrajectoryManager to the raw
''' store and starts an ACQ_Scan that receives incoming sweeps. During acquisition AddSweep feeds
''' AcqScan and can trigger the detection swath, while GPS points and clock synchronisation go to
''' TrajectoryManager. Most B-scan, C-scan, T-scan and time-stamp queries index MyData directly by
''' DataType (1 to 4), while the AcqScan-backed ones return neutral values when no scan exists.
''' EndAcquisition flushes the stores and writes the .prcs and .pos files, and ResetData releases
''' everything.
''' </summary>
Friend Class Swath
    Public IdSwath As Integer
    Public TrajectoryManager As New TrajectoryManager
    Public AcqScan As ACQ_Scan
    ''' <summary>
    ''' Indexed by channel Id, not by position, so every configured Id must lie in 0..128; Reset
    ''' fills only the slots whose Ids appear in the configuration.
    ''' </summary>
    Public MyTimeStamp(128) As DXI_TimeStamp
    ''' <summary>
    ''' Filled from the caller's configuration by InitFromObj; ApplyRadarInvertedDirection edits
    ''' this instance, and Reset and ComputeTimeStampLength size everything from it.
    ''' </summary>
    Dim MySystemConfig As New GPRConfigurationNET.GPR_System_Configuration
    Dim ZonePath As String
    ''' <summary>
    ''' Slots 1 to 4 hold the raw, standard-processed, migrated and detection stores; the DataType
    ''' arguments of the query methods index this array directly.
    ''' </summary>
    Public MyData(4) As DXI_Swath
    Public GPSEnabled As Boolean = True

    Public MyDirection As String = "L"

    ''' <summary>
    ''' Written by SetPoint and read by GetHyperbole; NewAcquisition marks it invalid so a point
    ''' from an earlier acquisition is not reused.
    ''' </summary>
    Dim SelectedPoint As New Marker
    ''' <summary>
    ''' Holds the channel last matched in SetPoint; GetHyperbole takes its cell sizes and sample
    ''' count from here.
    ''' </summary>
    Dim SelectedChannel As GPRConfigurationNET.GPR_SYSTEM_Channel
    ''' <summary>
    ''' DataAcquiring and GoingForward are copied from AcqScan after every AddSweep call, so they
    ''' reflect only the latest sweep.
    ''' </summary>
    Public DataAcquiring As Boolean = True
    Public GoingForward As Boolean = True 'Serve per la gestione della modalit ontrack
    Private MyDetectionSwath As Detection_Swath

    Private Declare Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    ''' <summary>
    ''' The order matters: the configuration is loaded and possibly mirrored before Reset sizes the
    ''' buffers from it, the TrajectoryManager is bound to MyData(1) only after Reset has created
    ''' it, and AcqScan gets its settings before ACQ_Start.
    ''' </summary>
    Public Sub NewAcquisition(ByVal SystemConfig As GPRConfigurationNET.GPR_System_Configuration, ByVal AcqRadarPull As Boolean, ByVal Zone_Path As String, ByVal Id_Swath As Integer)

        Dim MarkerPositions As New Collection 'To avoid texts in case of NEW START
        MySystemConfig.InitFromObj(SystemConfig)
        ' Mirroring happens before any store or scan reads the configuration, so every later
        ' position uses the inverted offsets.
        If AcqRadarPull Then ApplyRadarInvertedDirection()
        IdSwath = Id_Swath
        ZonePath = Zone_Path
        ' Also publishes the zone folder through MyVar, which is shared outside this class.
        MyVar.ZonePath = ZonePath

        Reset()

        ' A fresh manager per acquisition discards markers and positions collected for any earlier
        ' swath.
        TrajectoryManager = Nothing
        TrajectoryManager = New TrajectoryManager
        TrajectoryManager.Init(MyData(1))
        TrajectoryManager.ResetData()
        TrajectoryManager.AcqRadarPull = AcqRadarPull

        AcqScan = Nothing
        AcqScan = New ACQ_Scan
        AcqScan.Init(ZonePath, MySystemConfig, Me)

        AcqScan.InitSettings(ProcessSettingCollection)
        AcqScan.ACQ_Start()
        SelectedPoint.Valid = False

    End Sub

    ''' <summary>
    ''' Builds the detection swath from the current configuration, so it must follow NewAcquisition.
    ''' AddSweep calls it without a null check when AutomaticDetectionEnabled is set, so it must
    ''' exist before sweeps arrive.
    ''' </summary>
    Public Sub InitDetection()
        MyDetectionSwath = New Detection_Swath
        MyDetectionSwath.Init(MySystemConfig, Me, AcqRadarPull)
    End Sub

    ''' <summary>
    ''' Rebuilds the per-channel time-stamp buffers and the four data stores. ProcessingSteps grows
    ''' between the Init calls, so at each call it holds 0, 1, 2 and 3 step names respectively, in
    ''' processing order.
    ''' </summary>
    Private Sub Reset()
        Dim IdChannel As Integer
        Dim J As Integer
        If Mid(UCase(MySystemConfig.Name), 1, 6) = "STREAM" Then
            J = CInt(2200 / MySystemConfig.Channels.Item(0).Xcell)
        Else
            J = CInt(3700 / MySystemConfig.Channels.Item(0).Xcell)
        End If

        Dim ProcessingSteps As New Collection
        Dim IndexChannel As Integer
        For IndexChannel = 0 To MySystemConfig.Channels.Count - 1
            IdChannel = MySystemConfig.Channels.Item(IndexChannel).Id
            MyTimeStamp(IdChannel) = New DXI_TimeStamp
            ' Each buffer length comes from ComputeTimeStampLength, so channels with a finer Xcell
            ' get proportionally longer buffers.
            MyTimeStamp(IdChannel).Init(ComputeTimeStampLength(IdChannel))
        Next

        ' ReDim drops every previous store before the four slots are recreated.
        ReDim MyData(4)

        MyData(1) = Nothing
        MyData(1) = New DXI_Swath
        MyData(1).MyDataType = RawData
        MyData(1).Init(MySystemConfig, 8096, ZonePath, ProcessingSteps, Me)
        ProcessingSteps.Add("STANDARD PROCESS", Nothing, Nothing, Nothing)

        MyData(2) = Nothing
        MyData(2) = New DXI_Swath
        MyData(2).MyDataType = StdProcessData
        MyData(2).Init(MySystemConfig, 8096, ZonePath, ProcessingSteps, Me)
        ProcessingSteps.Add("MIGRATION", Nothing, Nothing, Nothing)

        MyData(3) = Nothing
        MyData(3) = New DXI_Swath
        MyData(3).MyDataType = MigratedData
        MyData(3).Init(MySystemConfig, 8096, ZonePath, ProcessingSteps, Me)
        ProcessingSteps.Add("DETECTION", Nothing, Nothing, Nothing)

        MyData(4) = Nothing
        MyData(4) = New DXI_Swath
        MyData(4).MyDataType = DetectionData
        ' The detection store is sized by NumLayersForDetection(1) rather than the fixed value
        ' given to the other three stores.
        MyData(4).Init(MySystemConfig, NumLayersForDetection(1), ZonePath, ProcessingSteps, Me)

    End Sub

    ''' <summary>
    ''' Shares a fixed total of 2.2 million entries among the channels in proportion to how densely
    ''' each samples. ChannelFast is the largest first-channel Xcell over all arrays, and
    ''' SommaMassima sums the rounded ratios ChannelFast/Xcell. Example: first-channel Xcells 0.02
    ''' and 0.04 give ChannelFast 0.04. Channels with Xcell 0.02 and 0.04 give ratios 2 and 1, so
    ''' the sum is 3. Channel 1 then gets 2200000/3*2 ≈ 1466667 and channel 2 gets 733333.
    ''' </summary>
    Private Function ComputeTimeStampLength(ByVal IdChannel As Integer) As Integer


        Dim AntennasArraysIndex As Integer
        Dim IndexChannel As Integer
        Dim ChannelFast As Single
        ChannelFast = 0
        For AntennasArraysIndex = 0 To MySystemConfig.ChannelsArray.Count - 1
            ChannelFast = Math.Max(ChannelFast, MySystemConfig.ChannelsArray.Item(AntennasArraysIndex).channels(0).xcell)
        Next

        Dim SommaMassima As Integer = 0
        For IndexChannel = 0 To MySystemConfig.Channels.Count - 1
            SommaMassima = SommaMassima + CInt(ChannelFast / MySystemConfig.Channels.Item(IndexChannel).xcell)
        Next


        ' IdChannel - 1 is used as a position in Channels, so this assumes Ids are 1-based and in
        ' list order; the Double result is converted to Integer on return.
        ComputeTimeStampLength = 2.2 * 1000000 / SommaMassima * ChannelFast / MySystemConfig.Channels.Item(IdChannel - 1).xcell
    End Function

    ''' <summary>
    ''' Mirrors every channel's Xs and Ys offsets through the origin. The encoder direction is
    ''' flipped only when the encoder is bidirectional.
    ''' </summary>
    Private Sub ApplyRadarInvertedDirection()
        Dim IndexChannel As Integer
        For IndexChannel = 0 To MySystemConfig.Channels.Count - 1

            MySystemConfig.Channels.Item(IndexChannel).Xs = -MySystemConfig.Channels.Item(IndexChannel).Xs
            MySystemConfig.Channels.Item(IndexChannel).Ys = -MySystemConfig.Channels.Item(IndexChannel).Ys
        Next
        If MySystemConfig.Encoder.Bidirectional Then MySystemConfig.Encoder.Clockwise = Not MySystemConfig.Encoder.Clockwise
    End Sub

    ''' <summary>
    ''' If writing data type 1 fails, nothing else is written and 0 is returned.
    ''' </summary>
    Public Function EndAcquisition() As Integer
        'returns 0 =Nessun Errore 1= faulty header 2=ridimensionemento canali sovrapposti 3= apertura riadattata
        Dim Result As Boolean = MyData(1).WriteEndAcq()
        Dim Message As Integer = 0
        If Result Then
            Dim IndexData As Integer
            For IndexData = 2 To 4
                MyData(IndexData).WriteEndAcq()
            Next
            Dim FileHandle As Integer = FreeFile()
            ' The swath number is zero-padded to four digits by adding 10000 and dropping the
            ' first character, for example 7 becomes "10007" and then "0007", giving
            ' Swath_0007.prcs; this holds for 0 to 9999.
            FileOpen(FileHandle, ZonePath & "\Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".prcs", OpenMode.Output)

            ' AcqScan writes its end-of-acquisition data through the open handle, so the file is
            ' closed only after it returns.
            Message = AcqScan.EndAcquisition(FileHandle)
            FileClose(FileHandle)

            ' The .pos trajectory file reuses the same padded name and is written only when a
            ' manager exists and post-processing is not active.
            If Not TrajectoryManager Is Nothing And PostProcessingActive = False Then TrajectoryManager.EndPhase(AcqScan.LastTimeStamp, ZonePath & "\Swath_" & Mid(CStr(10000 + IdSwath), 2) & ".pos")
        End If

        ' The detection swath is released whether or not the stores were written, so a later
        ' acquisition needs InitDetection again.
        If (AutomaticDetectionEnabled And Not MyDetectionSwath Is Nothing) Then
            MyDetectionSwath = Nothing
        End If

        Return Message

    End Function

    Public Sub ResetCalibration()
        ' IdSwath of 0 or less is treated as having no active swath, as in GetChannelStatus and
        ' ACQ_GetLastSweep.
        If IdSwath > 0 And AcqScan IsNot Nothing Then AcqScan.ResetCalibration()
    End Sub
    Public Sub StoreSweep(ByVal DataType As Integer, ByVal IdChannel As Integer, ByVal IndexSweep As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByVal X As Single, ByVal J2Buffer() As Short)
        ' Writes straight into the store picked by DataType without going through AcqScan.
        MyData(DataType).AddSweep(IdChannel, IndexSweep, Code, ClockCounter, WheelStepCounter, X, J2Buffer)
    End Sub

    Public Function GetChannelStatus(ByVal IdChannel As Integer) As Integer
        GetChannelStatus = 0
        ' Reports 0 when there is no active swath or no scan.
        If IdSwath > 0 And Not AcqScan Is Nothing Then GetChannelStatus = AcqScan.ChannelStatus(IdChannel)
    End Function

    Public Sub GetBscan(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)
        MyData(DataType).GetBscan(ChannelIndex, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)

        ' For DataType 2 this reads AcqScan.BScans, so it is skipped when no acquisition is active.
        ' STC1 is applied to the returned buffer only when the processing settings leave it off.
        If DataType = 2 AndAlso AcqScan IsNot Nothing AndAlso Not AcqScan.BScans(ChannelIndex).ProcessSettings.EnabledSTC1 = True Then
            'Se non mi stato il dispone l'applicazione
            AcqScan.BScans(ChannelIndex).ApplySTC1toThisData(DepthMin, CampX, CampDepth, Value)
        End If

    End Sub
    Public Sub GetBscan(ByVal ChannelIndex1 As Integer, ByVal ChannelIndex2 As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)
        ' Two-channel variant that only forwards to the store; no STC1 step is applied here.
        MyData(DataType).GetBscan(ChannelIndex1, ChannelIndex2, XMin, XMax, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)

    End Sub
    Public Sub GetBscanInfo(ByVal ChannelIndex As Integer, ByVal DataType As Integer, ByRef CampX As Integer, ByRef XMin As Single, ByRef XCell As Single, ByRef CampDepth As Integer, ByRef DepthMin As Single, ByRef DepthCell As Single)
        MyData(DataType).GetBscanInfo(ChannelIndex, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
    End Sub

    Public Function ValidMigration(ByVal IdArray As Integer, ByVal Datatype As Integer) As Boolean
        ValidMigration = True
        ' Types 1 and 2 always count as valid; types 3 and above depend on MigrationDone of the
        ' array, which needs AcqScan to exist.
        If Datatype >= 3 Then ValidMigration = AcqScan.AntennasArrays(IdArray).MigrationDone
    End Function

    Public Function GetCscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal SynthType As Integer,
                             ByVal DataType As Integer, ByRef IdMarker As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Short) As Integer

        GetCscan = MyData(DataType).GetCscan(Polarization, Freq_MHz, SynthType, IdMarker, DepthMin, DepthMax, Camp_X, Value)

    End Function

    Public Function GetCscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal SynthType As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Short) As Integer
        GetCscan = MyData(DataType).GetCscan(Polarization, Freq_MHz, SynthType, IdMarker1, IdMarker2, DepthMin, DepthMax, Camp_X, Value)
    End Function
    Public Sub GetCscan(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdSweep1 As Integer, ByVal IdSweep2 As Integer, DepthMin As Single, ByVal DepthMax As Single, ByRef Value() As Single)
        ' Unlike the other two overloads, this one reads from the AcqScan antenna array rather
        ' than MyData; Value is left unchanged when there is no scan.
        If Not AcqScan Is Nothing Then
            AcqScan.AntennasArrays(IdArray).GetCscan(DataType, IdSweep1, IdSweep2, DepthMin, DepthMax, Value)
        End If
    End Sub

    Public Sub GetTimeStamps(ByVal IdArray As Integer, ByVal DataType As Integer, ByVal IdMarker1 As Integer, ByVal IdMarker2 As Integer, ByRef CampX As Integer, ByRef TimeStamp() As Double)
        MyData(DataType).GetTimeStamps(IdArray, IdMarker1, IdMarker2, CampX, TimeStamp)
    End Sub
    Public Sub GetTscan(ByVal Polarization As String, ByVal Freq_MHz As Integer, ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Short)
        MyData(DataType).GetTscan(Polarization, Freq_MHz, X, DepthMin, DepthMax, CampX, CampDepth, Depth, Value)
    End Sub

    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef MarkerCode() As Integer, ByRef TimeStamp() As Double, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double, ByRef Zone As Integer, ByRef HemisphereNord As Boolean)

        If Not AcqScan Is Nothing Then
            AcqScan.GetTrajectory(NMarkers, MarkerCode, TimeStamp, XUTM, YUTM, ZUTM)
            ' Zone and hemisphere come from TrajectoryManager; HemisphereNord is True only when
            ' HemisphereUTM equals 1, and all outputs stay untouched when there is no scan.
            Zone = TrajectoryManager.ZoneUTM
            HemisphereNord = TrajectoryManager.HemisphereUTM = 1
        End If

    End Sub

    Public Function GetIndexArray(ByVal Freq_MHz As Integer, ByVal Polarization As String) As Integer
        GetIndexArray = -1
        ' -1 signals that there is no scan to search.
        If Not AcqScan Is Nothing Then GetIndexArray = AcqScan.GetIndexArray(Freq_MHz, Polarization)
    End Function

    Public Function GetLastIdSweep(ByVal IdArray As Integer, ByVal DataType As Integer) As Integer
        GetLastIdSweep = -1
        If Not AcqScan Is Nothing Then GetLastIdSweep = AcqScan.GetLastIdSweep(IdArray, DataType)
    End Function

    ''' <summary>
    ''' Pairs an external time stamp with the radar sweep clock. The clock count is scaled by
    ''' 0.00001, so 250000 becomes 2.5, and the raw count is kept as well. The result is always
    ''' True, and TrajectoryManager must already exist.
    ''' </summary>
    Public Function SynchronizeClock(ByVal TimeStamp As Double, ByVal SweepClock As Integer) As Boolean
        TrajectoryManager.ReferenceTimeStamp = TimeStamp
        TrajectoryManager.ReferenceRadarTimeStamp = SweepClock * 0.00001
        TrajectoryManager.LongReferenceRadarTimeStamp = SweepClock
        SynchronizeClock = True
    End Function

    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Short) As Integer
        ' Returns 0 when no scan exists; otherwise it returns whatever ACQ_AddSweep reports.
        AddSweep = 0
        If Not AcqScan Is Nothing Then
            AddSweep = AcqScan.ACQ_AddSweep(IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
            DataAcquiring = AcqScan.DataAcquiring
            GoingForward = AcqScan.GoingForward
            ' Detection runs only on channel 1 sweeps, and only when the last migrated sweep of
            ' array 1 has moved past the last one processed. For example, with the stored value at
            ' 40, a result of 42 triggers an update and stores 42, and a repeat of 42 does
            ' nothing.
            If AutomaticDetectionEnabled And IdChannel = 1 Then
                ' A Static local keeps its value between calls on this instance, including across
                ' later NewAcquisition calls.
                Static LastDetectedSweep As Integer = 1
                Dim ApoIndice As Integer
                ApoIndice = GetLastIdSweep(1, 3)
                If ApoIndice > LastDetectedSweep Then
                    MyDetectionSwath.UpdateInnerData()
                    LastDetectedSweep = ApoIndice
                End If
            End If
        End If

    End Function

    Public Function ACQ_GetLastSweep(ByVal DataType As Integer, ByRef IdChannel As Integer, ByRef Code As Integer, ByRef ClockCounter As Integer, ByRef WheelStepCounter As Integer, ByRef J2Buffer() As Short) As Integer
        ACQ_GetLastSweep = 0
        If IdSwath > 0 And Not AcqScan Is Nothing Then
            ACQ_GetLastSweep = AcqScan.ACQ_GetLastSweep(DataType, IdChannel, Code, ClockCounter, WheelStepCounter, J2Buffer)
        End If
    End Function


    Public Function AddUTMPositionPoint(ByVal TimeStamp As Double, ByVal XH As Double, ByVal YH As Double, ByVal ZH As Double, ByVal Zone As Integer, ByVal Hemisphere As Integer) As Integer

        AddUTMPositionPoint = 0


        ' Forwards the point unchanged, so the result is the manager's return code and
        ' TrajectoryManager must exist.
        AddUTMPositionPoint = TrajectoryManager.AddUTMPositionPoint(TimeStamp, XH, YH, ZH, Zone, Hemisphere)


    End Function

    Public Function GetTimeStamp(ByVal IdChannel As Integer) As Double
        If Not AcqScan Is Nothing Then
            GetTimeStamp = AcqScan.GetTimeStamp(IdChannel)
        Else
            GetTimeStamp = 0
        End If
    End Function

    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByVal DataType As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef CursorX As Single)
        If Not AcqScan Is Nothing Then
            ' The cursor comes from the live scan while the visible range comes from the store for
            ' DataType; all three outputs are zero when there is no scan.
            CursorX = AcqScan.GetCursorX(IdChannel)
            MyData(DataType).GetCurrentX(IdChannel, XMin, XMax)
        Else
            XMin = 0
            XMax = 0
            CursorX = 0
        End If
    End Sub
    ' Non dereferenziata con bScan
    Public Function GetCursorX(ByVal IdArray As Integer) As Single
        ' Returns the smallest cursor among the array's channels, which is the position that all
        ' of them have reached. Cursors of 12.5, 12.0 and 12.3 give 12.0, and the result is 0 when
        ' there is no configuration, array or scan.
        GetCursorX = 0
        If Not MySystemConfig Is Nothing Then
            If MySystemConfig.ChannelsArray.Count > 0 Then
                If Not AcqScan Is Nothing Then
                    Dim ChannelId As Integer
                    Dim IndexChannels As Integer
                    ' IdArray is used directly as a position in ChannelsArray.
                    ChannelId = MySystemConfig.ChannelsArray(IdArray).Channels(0).Id
                    GetCursorX = AcqScan.GetCursorX(ChannelId)
                    For IndexChannels = 1 To MySystemConfig.ChannelsArray(IdArray).Channels.Count - 1
                        ChannelId = MySystemConfig.ChannelsArray(IdArray).Channels(IndexChannels).Id
                        GetCursorX = Math.Min(AcqScan.GetCursorX(ChannelId), GetCursorX)
                    Next
                End If
            End If
        End If
    End Function

    Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean
        Dim CurrentFrame As Boolean = False
        ' Sweep and position conversions always go through the raw store, whatever data type is on
        ' display.
        If MyData.Count > 0 Then CurrentFrame = MyData(1).GetXFromSweep(IdChannel, IdSweep, X)
        GetXFromSweep = CurrentFrame
    End Function

    Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean
        Dim CurrentFrame As Boolean = False
        If MyData.Count > 0 Then CurrentFrame = MyData(1).GetSweepFromX(IdChannel, X, IdSweep)
        GetSweepFromX = CurrentFrame
    End Function

    ''' <summary>
    ''' Converts a coordinate to a time using the raw store, then finds the two markers around that
    ''' time. With marker times 10, 20 and 30 and a time of 25, the loop stops at marker 3 and steps
    ''' back to 2. CoeffDistance is then (25-20)/(30-20) = 0.5.
    ''' </summary>
    Public Sub GetMarker(ByVal IdChannel As Integer, ByVal TCoord As Single, ByRef MarkerId As Integer, ByRef CoeffDistance As Single, ByRef SweepsBetweenMarkers As Integer)
        Dim CurrentTimeStamp As Double
        CurrentTimeStamp = MyData(1).GetTimeStamp(IdChannel, TCoord)
        ' Marker points are indexed from 1 to NMarkers; times outside that span return MarkerId 0
        ' and leave the other outputs unchanged.
        If CurrentTimeStamp < TrajectoryManager.Points(1).Time _
       Or CurrentTimeStamp > TrajectoryManager.Points(TrajectoryManager.NMarkers).Time Then
            MarkerId = 0
            Exit Sub
        End If
        MarkerId = 1
        Do While CurrentTimeStamp > TrajectoryManager.Points(MarkerId).Time And MarkerId < TrajectoryManager.NMarkers
            MarkerId = MarkerId + 1
        Loop
        MarkerId = MarkerId - 1
        CoeffDistance = (CurrentTimeStamp - TrajectoryManager.Points(MarkerId).Time) / (TrajectoryManager.Points(MarkerId + 1).Time - TrajectoryManager.Points(MarkerId).Time)
        ' Counts the raw sweeps between the two bracketing marker times, so the caller can
        ' interpolate within the segment.
        SweepsBetweenMarkers = MyData(1).GetSweepsBetweenTimes(IdChannel, TrajectoryManager.Points(MarkerId).Time, TrajectoryManager.Points(MarkerId + 1).Time)

    End Sub

    Public Sub DontUseGPS()
        GPSEnabled = False
    End Sub

    Public Sub ResetMarkers()
        ' Clears the markers but keeps the same manager, unlike NewAcquisition, which replaces it.
        TrajectoryManager.Clear()
    End Sub

    Public Sub SetPoint(ByVal IdChannel As Integer, ByVal X As Single, ByVal Depth As Single)

        ' The last channel whose Id matches wins; if none matches, SelectedChannel keeps its
        ' previous value.
        For i = 0 To MySystemConfig.Channels.Count - 1
            If MySystemConfig.Channels.Item(i).Id = IdChannel Then SelectedChannel = MySystemConfig.Channels.Item(i)
        Next

        Dim IdSweep As Integer
        Dim IdSample As Integer

        ' Example: X 1.25, Xs 0.05 and XCell 0.02 give sweep (1.2/0.02)+1 = 61, and depth 0.3 with
        ' YCell 0.01 gives sample 31. The point is stored only when the sweep is at least 1 and
        ' the sample lies between 1 and NSamples-1; otherwise the previous point stays.
        IdSweep = CInt((X - SelectedChannel.Xs) / SelectedChannel.XCell + 1)
        IdSample = CInt((Depth) / SelectedChannel.YCell + 1)

        If IdSweep > 0 And IdSample > 0 And IdSample < SelectedChannel.NSamples Then
            SelectedPoint.Valid = True
            SelectedPoint.IdSample = IdSample
            SelectedPoint.IdSweep = IdSweep
            SelectedPoint.Xs = X
            SelectedPoint.Depth = Depth
            SelectedPoint.IdChannel = IdChannel
        End If

    End Sub

    ''' <summary>
    ''' Builds the hyperbola offsets around the point stored by SetPoint, so SetPoint must run
    ''' first. The first pass only counts steps and sizes the arrays, and the second pass fills
    ''' indices 1..Camp, leaving index 0 unused. Each step moves one XCell sideways and finds the
    ''' slant distance sqrt(dx²+d0²). Example: with d0 0.1 and 0.01 per sample, one step of 0.02
    ''' gives 0.10198, so DeltaDepth(1) ≈ 0.198 samples.
    ''' </summary>
    Public Sub GetHyperbole(ByVal PropVel As Single, ByRef Camp As Integer, ByRef DeltaX() As Single, ByRef DeltaDepth() As Single)
        Dim DeltaYFast As Single
        Dim DeltaXFast As Single
        Dim XStart As Single
        Dim DeltaY As Single
        Dim DeltaYToCompare As Single

        ' Depth per sample is half of velocity times the sample time, because the time covers the
        ' two-way path.
        DeltaYFast = PropVel * SelectedChannel.YTimeCell / 2
        DeltaXFast = SelectedChannel.XCell
        XStart = (SelectedPoint.IdSample - 1) * DeltaYFast
        Dim IdSample As Integer
        For J2 = 1 To 2
            IdSample = SelectedPoint.IdSample
            Camp = 0
            DeltaY = 0
            Do While IdSample < SelectedChannel.NSamples
                Camp = Camp + 1
                DeltaY = DeltaY + DeltaXFast
                DeltaYToCompare = Math.Sqrt(DeltaY * DeltaY + XStart * XStart)
                ' The slant distance is converted back to a sample index with Integer rounding;
                ' the loop ends once it reaches NSamples.
                IdSample = DeltaYToCompare / DeltaYFast
                If J2 = 2 Then
                    DeltaX(Camp) = Camp
                    DeltaDepth(Camp) = (DeltaYToCompare - XStart) / DeltaYFast
                End If
            Loop
            If J2 = 1 Then
                ReDim DeltaX(Camp)
                ReDim DeltaDepth(Camp)
            End If
        Next
    End Sub

    Public Sub GetTopHyperbole(ByVal DataType As Integer, ByRef X As Single, ByRef Delay As Single, ByRef PropVel As Single)

    End Sub

    ''' <summary>
    ''' Releases the stores first, then the scan, configuration and trajectory, and finally forces a
    ''' garbage collection. Methods that use TrajectoryManager or MySystemConfig without a null
    ''' check need them set again afterwards.
    ''' </summary>
    Public Sub ResetData()
        For i = 1 To 4
            If MyData(i) IsNot Nothing Then MyData(i).ResetData()

        Next
        If Not AcqScan Is Nothing Then AcqScan.ResetData()
        AcqScan = Nothing

        If Not MySystemConfig Is Nothing Then MySystemConfig = Nothing

        If TrajectoryManager IsNot Nothing Then
            TrajectoryManager.ResetData()
        End If
        TrajectoryManager = Nothing
        GC.Collect()

    End Sub

    Public Sub UpdatePropvel()
        Dim i As Integer
        ' MyData.Count includes slot 0, so this covers slots 1 to 4, and every slot must be
        ' filled.
        Dim NumberOfData As Integer = MyData.Count - 1
        For i = 1 To NumberOfData
            MyData(i).UpdatePropvel()
        Next
    End Sub

    Public Function CheckProcessAtMarker(ByVal IdMarker As Integer, ByVal DataType As Integer, ByVal Polarization As String, ByVal Freq_MHz As Integer) As Boolean
        ' True when no scan exists. Otherwise it is True only if the marker exists and its time is
        ' no later than the last processed time stamp for that type, frequency and polarization.
        ' For example, a marker at 120.0 against a last stamp of 125.3 gives True.
        CheckProcessAtMarker = True
        If Not AcqScan Is Nothing Then
            CheckProcessAtMarker = False
            If IdMarker <= TrajectoryManager.NMarkers Then
                CheckProcessAtMarker = TrajectoryManager.Points(IdMarker).Time <= AcqScan.GetLastTimeStamp(DataType, Polarization, Freq_MHz)
            End If
        End If
    End Function

    Public Function GetTargets(ByRef TCoord1 As Single, ByRef TCoord2 As Single) As Integer
        ' Returns 0 targets when detection is off or the detection swath has not been created.
        GetTargets = 0
        If AutomaticDetectionEnabled AndAlso MyDetectionSwath IsNot Nothing Then
            GetTargets = MyDetectionSwath.GetTargets(TCoord1, TCoord2)
        End If
    End Function

    ''' <summary>
    ''' Overload that discards the Credits value; here nPoints is reset only when detection is
    ''' active.
    ''' </summary>
    Public Sub GetTargetOfIndex(ByVal IndexOfTheList As Integer, ByRef Id As Integer, ByRef Direction As String, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)
        Dim Credits As Integer
        If AutomaticDetectionEnabled AndAlso MyDetectionSwath IsNot Nothing Then
            nPoints = 0
            MyDetectionSwath.GetTargetOfIndex(IndexOfTheList, Id, Credits, Direction, nPoints, IdChannel, X, Y, Depth, PropVel)
        End If
    End Sub

    Public Sub GetTargetOfIndex(ByVal IndexOfTheList As Integer, ByRef Id As Integer, ByRef Direction As String, ByRef Credits As Integer, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)
        ' Unlike the overload above, nPoints is reset to 0 even when detection is off.
        nPoints = 0
        If AutomaticDetectionEnabled AndAlso MyDetectionSwath IsNot Nothing Then
            MyDetectionSwath.GetTargetOfIndex(IndexOfTheList, Id, Credits, Direction, nPoints, IdChannel, X, Y, Depth, PropVel)
        End If
    End Sub

    ''' <summary>
    ''' ByteBuffer and the sizes are left untouched when detection is off or there is no detection
    ''' swath.
    ''' </summary>
    Public Sub AutomaticDetectionGetData(Polarization As String, Depth As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef ByteBuffer() As Byte)
        If AutomaticDetectionEnabled And Not MyDetectionSwath Is Nothing Then
            MyDetectionSwath.GetData(Polarization, Depth, CampX, CampY, ByteBuffer)
        End If
    End Sub
End Class
