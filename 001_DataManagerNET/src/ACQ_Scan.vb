''' <summary>
''' Keeps one radar acquisition run: it builds one ACQ_Channel per configured channel, groups the
''' valid ones into ACQ_ChArray arrays by frequency and polarization, and routes each incoming sweep
''' to its channel and array. Init must run first, then InitSettings and ACQ_Start; sweeps then
''' arrive through ACQ_AddSweep, which also feeds the swath's TrajectoryManager with radar time and
''' position, and EndAcquisition closes the run. BScans, AntennasArrays and the ArrayIndex map are
''' all indexed from 1 by channel id or array number, and ResetData shrinks them so Init is needed
''' again.
''' </summary>
Friend Class ACQ_Scan
    Public MySwath As Swath

    Public NBscans As Integer 'Numero di canali ATTIVI radar nella run
    Public BScans() As ACQ_Channel 'Le B-scan degli NBscans canali attivi (il punto zero perch tutti i punti dei vari routine partono da 1)

    Public NArrays As Integer 'Numero di ARRAY radar da usare per il calcolo
    Public AntennasArrays() As ACQ_ChArray 'Vettore di riferimento ai canali attivi raggruppati per Array
    Public CurrentX As Single = -10000 'Coordinata X raggiunta dal canale di riferimento (attualmente il canale IdChannel = 1)
    Public IdSwath As Integer
    Public IdScan As Integer
    Public MaxRec As Integer = 0
    ''' <summary>
    ''' Last value returned by ACQ_AddSweep for each channel id. It is sized ten entries past the
    ''' channel count, so ids a little above the count still fit.
    ''' </summary>
    Public ChannelStatus() As Short
    Public DataAcquiring As Boolean = True 'variabile che segnala se le sweep devono essere effettivamente acquisite
    ''' <summary>
    ''' When False, ACQ_AddSweep ignores every channel except channel 1.
    ''' </summary>
    Public GoingForward As Boolean = True

    'Acquisition related
    Public LastTimeStamp As Double

    Private ConfigName As String
    Private ZonePath As String
    Private IdFirstChannel(8) As Integer
    Private MyNsamples As Integer
    ''' <summary>
    ''' Set from the encoder's Clockwise flag; when True the wheel counter is mirrored against
    ''' MaxCountForWheelStep before it reaches the channel.
    ''' </summary>
    Private InvertDirection As Boolean = False

    ''' <summary>
    ''' Maps a channel id to its index in AntennasArrays. It stays 0 for channels that were not
    ''' added to an array, and those channels get no real-time 3D processing.
    ''' </summary>
    Private ArrayIndex() As Integer
    'Dichiarazione dei file di output
    Public FileRawDataOut As String
    Public FileUnitRawDataOut As Integer = 10
    Public IdRecRawDataOut As Integer
    Public FileProcessedDataOut As String
    Public FileUnitProcessedDataOut As Integer = 11
    Public IdRecProcessedDataOut As Integer
    Private nRec As Integer = 0
    Private MaxCountForWheelStep As Integer = 65536
    Private WheelStep As Single = 0.002
    Private FirstWheelCounter As Integer = -444
    Private SecondWheelCounter As Integer = -444
    ''' <summary>
    ''' Remembered so that ACQ_GetLastSweep can resolve IdChannel = 0 to the channel that delivered
    ''' the latest sweep.
    ''' </summary>
    Private LastAcqChannelId As Integer = 0
    ''' <summary>
    ''' Counts forward sweeps of channel 1 only; EndAcquisition returns it as the sweep count of the
    ''' run.
    ''' </summary>
    Private SweepCh1Counter As Integer = 0
    Private ReViewPhase As Boolean = False
    Private MaxProcessedBytes As Integer
    Private MaxProcessedSweep As Integer = 64000
    Private ProcessedSweeps As Integer = 0

    Private Declare Sub SetMigrParameters Lib "GredProcesKernelF6_new.DLL" (ByRef HAntenna As Single, ByRef Epsi As Single)
    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Integer, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)
    Private Declare Function OpenInFileScan Lib "GredDXIF6.DLL" (ByRef CampY As Integer, ByVal FileName As String, ByVal LenFileName As Integer) As Integer
    Private Declare Sub ReadHeaderScan Lib "GredDXIF6.DLL" (ByRef NChannel As Integer, ByRef IdChannel As Integer, ByRef IdSweepMin As Integer, ByRef IdSweepMax As Integer)
    Private Declare Sub ReadLineScan Lib "GredDXIF6.DLL" (ByRef NRec As Integer, ByRef IdChannel As Integer, ByRef IdCode As Integer, ByRef TimeStamp As Single, ByRef WheelCounter As Integer, ByRef J2Buffer As Short)
    Private Declare Sub CloseInFileScan Lib "GredDXIF6.DLL" ()
    Private Declare Sub ConvRealToByte Lib "GredDXIF6.DLL" (ByRef DataType As Integer, ByRef Camp As Integer, ByRef VMin As Single, ByRef VMax As Single, ByRef Realvalues As Single, ByRef Bytes As Byte)

    ''' <summary>
    ''' Builds channels and arrays from the configuration. The swath must already have a
    ''' TrajectoryManager, because AddChannel hands it to every channel.
    ''' </summary>
    Public Sub Init(ByVal Zone_path As String, ByVal radarConfiguration As GPRConfigurationNET.GPR_System_Configuration, ByRef Swath As Swath)
        Dim RC As GPRConfigurationNET.GPR_System_Configuration = radarConfiguration
        Dim Channel As New GPRConfigurationNET.GPR_SYSTEM_Channel
        Dim i As Integer

        ZonePath = Zone_path
        ConfigName = radarConfiguration.Name
        MySwath = Swath
        IdSwath = MySwath.IdSwath
        IdScan = 1

        ' A counter-clockwise encoder turns the wheel count around (see
        ' ACQ_AddSweepWheelDirection).
        InvertDirection = Not radarConfiguration.Encoder.Clockwise

        SweepCh1Counter = 0

        NBscans = RC.Channels.Count
        ' Sized Count+1 so channels can be stored at indexes 1..Count; index 0 stays empty.
        ReDim BScans(RC.Channels.Count)

        ' AddChannel stores each channel at BScans(Channel.Id), so channel ids are expected to run
        ' from 1 to NBscans for the grouping loop below to find them at BScans(i).
        For i = 1 To NBscans
            Channel = RC.Channels.Item(i - 1)
            AddChannel(RC.Encoder, Channel.IdDAD, Channel.Id, Channel.Freq_MHz, Channel.Polarization, Channel.NSamples, Channel.Range_ns, Channel.PropVel, Channel.EncoderStack, Channel.XCell, Channel.Xs, Channel.Ys, Channel.IdAntennaTX, Channel.IdTX, Channel.MyTX.Xs, Channel.MyTX.Ys, Channel.IdAntennaRX, Channel.IdRX, Channel.MyRx.Xs, Channel.MyRx.Ys)
        Next i

        NArrays = 0
        ReDim AntennasArrays(radarConfiguration.ChannelsArray.Count)
        ReDim ArrayIndex(radarConfiguration.Channels.Count)
        ' Grouping follows channel order, so the first channel of each frequency/polarization pair
        ' creates its array and fixes its XOffset.
        For i = 1 To NBscans
            TestAntennaArray(BScans(i), RC)
        Next i

        ' Every array also receives channel 1 with code 2, on top of the channels added with codes
        ' 0 and 1 in TestAntennaArray.
        For i = 1 To NArrays
            AntennasArrays(i).AddBScan(2, BScans(1))
        Next i

        ReDim ChannelStatus(RC.Channels.Count + 10)

        Channel = Nothing : RC = Nothing

    End Sub

    Public Sub ResetCalibration()
        Dim p As Integer
        For p = 1 To NBscans
            BScans(p).ResetCalibration()
        Next p
    End Sub

    ''' <summary>
    ''' Links every channel to the ProcessSettings object whose Freq_MHz and Polarization match its
    ''' own. A collection that arrives empty is filled here and is changed for the caller, because
    ''' items are added to the same Collection object.
    ''' </summary>
    Public Sub InitSettings(ByRef ProcessSettingCollection As Collection)
        Dim p1, p2 As Integer
        Dim TrovatoSettings As Boolean
        ' In this branch the collection starts empty. The first channel always creates a setting,
        ' and later channels either match a setting added for an earlier channel or add their own,
        ' so each frequency/polarization pair ends up with one shared entry.
        If ProcessSettingCollection.Count = 0 Then
            For p1 = 1 To NBscans
                TrovatoSettings = False
                For p2 = 1 To ProcessSettingCollection.Count
                    If ProcessSettingCollection.Item(p2).Freq_MHz = BScans(p1).Freq_MHz And ProcessSettingCollection.Item(p2).Polarization = BScans(p1).Polarization Then
                        TrovatoSettings = True
                        BScans(p1).ProcessSettings = ProcessSettingCollection.Item(p2)
                    End If
                Next p2
                If Not TrovatoSettings Then
                    Dim ProcessSetting As New ProcessSettings
                    ProcessSetting.Init(BScans(p1).Freq_MHz, BScans(p1).Polarization, BScans(p1).XCell)
                    ProcessSettingCollection.Add(ProcessSetting)
                    BScans(p1).ProcessSettings = ProcessSetting

                    'Compute the acquisition mask
                    If ProcessSettingCollection.Count = 1 Then
                        ' Only the first created setting triggers ComputeMask, using that
                        ' channel's CampY, YCell and YTimeCell with a fixed window width of 256
                        ' and a 0.01 X cell.
                        ComputeMask(256, 1, BScans(p1).CampY, 0, MyVar.StandardPropVel, 0.01, BScans(p1).YCell, BScans(p1).YTimeCell, 0, 0, 0, 0)
                    End If
                End If
            Next p1
        Else
            ' A collection that was already filled is only searched. A channel with no match keeps
            ' the ProcessSettings it had before, and when several entries match, the last one
            ' wins.
            For p1 = 1 To NBscans
                For p2 = 1 To ProcessSettingCollection.Count
                    If ProcessSettingCollection.Item(p2).Freq_MHz = BScans(p1).Freq_MHz And ProcessSettingCollection.Item(p2).Polarization = BScans(p1).Polarization Then
                        BScans(p1).ProcessSettings = ProcessSettingCollection.Item(p2)
                    End If
                Next p2
            Next p1
        End If

    End Sub

    ''' <summary>
    ''' Returns per-array counts, polarizations and frequencies in arrays redimensioned to
    ''' NArrays+1, filled from index 1.
    ''' </summary>
    Public Sub GetAntennaArrays(ByRef NumArrays As Integer, ByRef NumChannelsPerArray() As Integer, ByRef Polarization() As String, ByRef Freq_MHz() As Integer)
        Dim i1 As Integer

        NumArrays = NArrays
        ReDim Polarization(NumArrays)
        ReDim Freq_MHz(NumArrays)
        ReDim NumChannelsPerArray(NumArrays)

        For i1 = 1 To NumArrays
            NumChannelsPerArray(i1) = AntennasArrays(i1).NBscans
            Polarization(i1) = AntennasArrays(i1).Polarization
            Freq_MHz(i1) = AntennasArrays(i1).Freq_MHz
        Next i1
    End Sub

    Public Sub GetChannels(ByVal IdArray As Integer, ByRef NumChannels As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single)
        AntennasArrays(IdArray).GetChannels(NumChannels, IdChannel, X, Y)
    End Sub

    ''' <summary>
    ''' Returns 0 when no array has this frequency and polarization; when several match, the last
    ''' one is returned.
    ''' </summary>
    Public Function GetIndexArray(ByVal Freq_MHz As Integer, ByVal Polarization As String) As Integer
        Dim Index As Integer = 0
        Dim a As Integer
        For a = 1 To NArrays
            If AntennasArrays(a).Freq_MHz = Freq_MHz And AntennasArrays(a).Polarization = Polarization Then
                Index = a
            End If
        Next a

        Return Index
    End Function

    Public Function GetLastIdSweep(ByVal IdArray As Integer, ByVal DataType As Integer) As Integer
        Dim id As Integer = AntennasArrays(IdArray).GetLastIdSweep(DataType)
        Return id
    End Function

    Public Function GetTimeStamp(ByVal IdChannel As Integer) As Double
        Dim TimeStamp As Double = BScans(IdChannel).CurrentTimeStamp
        Return TimeStamp
    End Function

    ''' <summary>
    ''' With IdChannel 0 it gives the X range reached across all channels, and the cursor comes from
    ''' channel 1. Values at -100 or below, such as the -10000 start value, are left out of XMin but
    ''' can still set XMax.
    ''' </summary>
    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByRef XMin As Single, ByRef XMax As Single, ByRef CursorX As Single)
        Dim A As Integer
        If IdChannel = 0 Then
            XMax = BScans(1).ProgressX(1)
            XMin = BScans(1).ProgressX(1)
            CursorX = BScans(1).RealTimeX
            For A = 2 To NBscans
                If XMax < BScans(A).ProgressX(1) Then XMax = BScans(A).ProgressX(1)
                If XMin > BScans(A).ProgressX(1) And BScans(A).ProgressX(1) > -100 Then XMin = BScans(A).ProgressX(1)
            Next A
        Else
            XMax = BScans(IdChannel).ProgressX(1)
            XMin = BScans(IdChannel).ProgressX(1)
            CursorX = BScans(IdChannel).RealTimeX
        End If
    End Sub

    Public Function GetCursorX(ByVal IdChannel As Integer) As Single
        Dim CursorX As Single
        If IdChannel = 0 Then
            CursorX = BScans(1).RealTimeX
        Else
            CursorX = BScans(IdChannel).RealTimeX
        End If
        Return CursorX
    End Function

    ''' <summary>
    ''' Incremental: NMarkers holds how many markers the caller already has. Only markers after it
    ''' are copied into new arrays, which are filled from index 1, and NMarkers is then raised to
    ''' the manager's total. If there is nothing new, the arrays are left as they were.
    ''' </summary>
    Public Sub GetTrajectory(ByRef NMarkers As Integer, ByRef MarkerCode() As Integer, ByRef TimeStamp() As Double, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double)
        Static i, k As Integer

        If NMarkers < MySwath.TrajectoryManager.NMarkers Then
            ReDim MarkerCode(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim TimeStamp(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim XUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim YUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)
            ReDim ZUTM(MySwath.TrajectoryManager.NMarkers - NMarkers)

            k = 0
            For i = NMarkers + 1 To MySwath.TrajectoryManager.NMarkers
                k = k + 1
                ' MarkerCode is -1 for a point taken with acquisition off, 1 for an acquiring
                ' point next to a non-acquiring one, and 0 otherwise. The flags T,T,F,T give the
                ' codes 0,1,-1,1.
                If MySwath.TrajectoryManager.Points(i).DataAcquiring = True Then
                    MarkerCode(k) = 0
                    If i < MySwath.TrajectoryManager.NMarkers Then
                        If MySwath.TrajectoryManager.Points(i + 1).DataAcquiring = False Then
                            MarkerCode(k) = 1
                        End If
                    End If
                    If i > 1 Then
                        If MySwath.TrajectoryManager.Points(i - 1).DataAcquiring = False Then
                            MarkerCode(k) = 1
                        End If
                    End If
                Else
                    MarkerCode(k) = -1
                End If
                TimeStamp(k) = MySwath.TrajectoryManager.Points(i).Time
                XUTM(k) = MySwath.TrajectoryManager.Points(i).XH
                YUTM(k) = MySwath.TrajectoryManager.Points(i).YH
                ZUTM(k) = MySwath.TrajectoryManager.Points(i).ZH
            Next i
            NMarkers = MySwath.TrajectoryManager.NMarkers
        End If
    End Sub

    Public Sub SetAlfa(ByVal T1 As Double, ByVal T2 As Double, ByVal Alfa As Double)
        Dim i As Integer
        For i = 1 To NArrays
            AntennasArrays(i).SetAlfa(T1, T2, Alfa)
        Next i
    End Sub

    ''' <summary>
    ''' Creates and fills the channel stored at BScans(IdChannel), then lets it reset and initialise
    ''' itself against this scan. The return value is always 0.
    ''' </summary>
    Private Function AddChannel(ByVal Encoder As GPRConfigurationNET.GPR_SYSTEM_Encoder, ByVal IdDAD As Integer, ByVal IdChannel As Integer, ByVal Freq_MHz As Integer, ByVal Polarization As String, ByVal NSamples As Integer, ByVal Range_ns As Single, ByVal PropVel As Single, ByVal EncoderStack As Integer, ByVal XCell As Single, ByVal XOffset As Single, ByVal YOffset As Single, ByVal IdAntennaTX As Integer, ByVal IdTX As Integer, ByVal XTx As Single, ByVal YTx As Single, ByVal IdAntennaRX As Integer, ByVal IdRX As Integer, ByVal XRx As Single, ByVal YRx As Single) As Object
        BScans(IdChannel) = New ACQ_Channel()
        BScans(IdChannel).MaxCountForWheelStep = 65536
        BScans(IdChannel).WheelStep = Encoder.WheelStep
        ' Encoder counts per X cell: XCell 0.04 with WheelStep 0.002 gives 20.
        BScans(IdChannel).WheelXCellCounter = CInt(XCell / Encoder.WheelStep)
        BScans(IdChannel).IdDAD = IdDAD
        BScans(IdChannel).IdChannel = IdChannel
        BScans(IdChannel).Freq_MHz = Freq_MHz
        BScans(IdChannel).Polarization = Polarization
        BScans(IdChannel).CampY = NSamples
        BScans(IdChannel).Range_ns = Range_ns
        ' Every channel gets MyVar.StandardPropVel; the PropVel argument is not used here.
        BScans(IdChannel).PropVel = MyVar.StandardPropVel
        BScans(IdChannel).XCell = XCell
        BScans(IdChannel).IdAntennaTx = IdAntennaTX
        BScans(IdChannel).IdTX = IdTX
        BScans(IdChannel).XTx = XTx
        BScans(IdChannel).YTx = YTx
        BScans(IdChannel).IdAntennaRX = IdAntennaRX
        BScans(IdChannel).IdRX = IdRX
        BScans(IdChannel).XRx = XRx
        BScans(IdChannel).YRx = YRx
        BScans(IdChannel).XOffset = XOffset
        BScans(IdChannel).YOffset = YOffset
        ' Reset and Init come after all fields are set, and the trajectory manager is attached
        ' last.
        BScans(IdChannel).Reset()
        BScans(IdChannel).Init(ZonePath, Me)
        BScans(IdChannel).SetTrajectoryManager(MySwath.TrajectoryManager)
        Return 0
    End Function

    ''' <summary>
    ''' Finds the array with the same polarization and frequency as this channel, creating and
    ''' registering a new one if none exists, and adds the channel to it when the channel is valid.
    ''' </summary>
    Private Sub TestAntennaArray(ByVal Bscan As ACQ_Channel, ByVal SystemConfiguration As GPRConfigurationNET.GPR_System_Configuration)
        Dim j, i2, i As Integer

        i2 = 0
        For j = 1 To NArrays
            If Bscan.Polarization = AntennasArrays(j).Polarization And Bscan.Freq_MHz = AntennasArrays(j).Freq_MHz Then
                i2 = j
            End If
        Next j

        ' The code passed to AddBScan is 0 when this channel created the array and 1 when the
        ' array already existed.
        i = 1
        If i2 = 0 Then
            i = 0

            NArrays = NArrays + 1

            AntennasArrays(NArrays) = New ACQ_ChArray()
            AntennasArrays(NArrays).Init(Me)
            AntennasArrays(NArrays).Freq_MHz = Bscan.Freq_MHz
            AntennasArrays(NArrays).Polarization = Bscan.Polarization
            AntennasArrays(NArrays).XOffset = Bscan.XOffset
            ' IdArray is taken from the configured ChannelsArray entry with the same frequency and
            ' polarization; if no entry matches it keeps its default.
            For jj As Integer = 0 To SystemConfiguration.ChannelsArray.Count - 1 Step 1
                If SystemConfiguration.ChannelsArray.Item(jj).Freq_MHz = AntennasArrays(NArrays).Freq_MHz And SystemConfiguration.ChannelsArray.Item(jj).Polarization = AntennasArrays(NArrays).Polarization Then
                    AntennasArrays(NArrays).IdArray = SystemConfiguration.ChannelsArray.Item(jj).Id
                End If
            Next jj
            i2 = NArrays
            IdFirstChannel(i2) = Bscan.IdChannel
        End If

        ' An array made by an invalid channel still exists but does not hold that channel, and
        ' ArrayIndex stays 0 for it.
        If Bscan.Valid Then
            AntennasArrays(i2).AddBScan(i, Bscan)
            ArrayIndex(Bscan.IdChannel) = i2
        End If
    End Sub

    ''' <summary>
    ''' Prepares every channel's memory for a new run and resets the X tracking and the channel-1
    ''' sweep counter. It always returns 0.
    ''' </summary>
    Public Function ACQ_Start() As Integer
        Dim ret As Integer
        Dim CalcMode As Integer = 256
        ' The calculation mode is 256 with automatic detection and 128 without it.
        If Not MyVar.AutomaticDetectionEnabled Then CalcMode = 128
        CurrentX = -10000

        ret = 0

        Dim idch As Integer
        For idch = 1 To NBscans
            BScans(idch).InitMemory(CalcMode)
        Next idch

        SweepCh1Counter = 0

        Return ret
    End Function

    ''' <summary>
    ''' Closes every array and saves STC1 data for each channel whose settings have EnabledSTC1 off.
    ''' It returns the channel-1 sweep count read before these steps.
    ''' </summary>
    Public Function EndAcquisition(ByVal FileNumber As Integer) As Integer
        Dim Ch1Sweep As Integer = SweepCh1Counter
        Dim A As Integer
        For A = 1 To NArrays
            AntennasArrays(A).EndAcquisition()
        Next A
        For A = 1 To NBscans
            If Not BScans(A).ProcessSettings.EnabledSTC1 Then BScans(A).SaveSTC1(FileNumber)
        Next A

        Return Ch1Sweep
    End Function

    ''' <summary>
    ''' Entry point for each raw sweep. ClockCounter is turned into seconds at 1e-5 per count, so
    ''' 250000 counts give 2.5 s. The time relative to the reference goes to the channel and,
    ''' without GPS, to the trajectory.
    ''' </summary>
    Public Function ACQ_AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Short) As Integer
        Dim ret As Integer
        Static IdeltaT As Integer = 0
        Static ForceNextMarkerTimeStamp As Boolean = True

        ret = 0
        ' When moving backwards, only channel 1 is kept, so the trajectory and the position go on
        ' updating.
        If GoingForward Or IdChannel = 1 Then
            Static firstTimeStamp As Boolean = True
            Static LastEnabledIdChannel As Integer = 1
            Dim xs As Single = 0
            ret = 0

            If firstTimeStamp Then
                firstTimeStamp = False

                ' The first sweep of this instance sets the reference time to its own clock when
                ' there is no GPS. MinDistanceBetweenMarkers becomes 1.6 channel-1 cells, so an
                ' XCell of 0.04 gives 0.064.
                If Not MySwath.GPSEnabled Then
                    'Visto che non ho posizionatore posso cambiare reference TimeStamp
                    MySwath.TrajectoryManager.ReferenceTimeStamp = ClockCounter * 1.0E-05
                    MySwath.TrajectoryManager.ReferenceRadarTimeStamp = ClockCounter * 1.0E-05
                    MySwath.TrajectoryManager.MinDistanceBetweenMarkers = BScans(1).XCell * 1.6
                End If
            End If

            ' Relative time of this sweep; it is also kept in LastTimeStamp.
            Dim RadarTimeStamp As Double = ClockCounter * 1.0E-05 - MySwath.TrajectoryManager.ReferenceRadarTimeStamp
            LastTimeStamp = RadarTimeStamp
            LastAcqChannelId = IdChannel

            ret = ACQ_AddSweepWheelDirection(IdChannel, Code, ClockCounter, RadarTimeStamp, WheelStepCounter, xs, J2Buffer)

            ' LastEnabledIdChannel stays 1, so without GPS only channel 1 writes trajectory
            ' points. Odd-numbered calls always add a point, and even-numbered calls add one only
            ' when DataAcquiring changed since the last call. ForceNextMarkerTimeStamp holds the
            ' previous DataAcquiring value.
            If Not MySwath.GPSEnabled And IdChannel = LastEnabledIdChannel Then
                IdeltaT = IdeltaT + 1
                If IdeltaT Mod 2 = 1 Then
                    MySwath.TrajectoryManager.AddRadarCoord(ClockCounter, RadarTimeStamp, xs, DataAcquiring)
                ElseIf (Not DataAcquiring And ForceNextMarkerTimeStamp) Or (DataAcquiring And Not ForceNextMarkerTimeStamp) Then
                    MySwath.TrajectoryManager.AddRadarCoord(ClockCounter, RadarTimeStamp, xs, True)
                End If
                ForceNextMarkerTimeStamp = DataAcquiring
            Else
                ' Without a radar-driven trajectory point, changes of DataAcquiring open or close
                ' an interdicted interval at this timestamp.
                If ForceNextMarkerTimeStamp And Not DataAcquiring Then
                    MySwath.TrajectoryManager.StartInterdictedInterval(RadarTimeStamp)
                End If
                If Not ForceNextMarkerTimeStamp And DataAcquiring Then
                    MySwath.TrajectoryManager.EndInterdictedInterval(RadarTimeStamp)
                End If
                ForceNextMarkerTimeStamp = DataAcquiring
            End If

            ChannelStatus(IdChannel) = ret

            ' Backward sweeps of channel 1 are processed but not counted.
            If GoingForward And IdChannel = 1 Then
                SweepCh1Counter = SweepCh1Counter + 1
            End If
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Passes the sweep to its channel with both the raw and the direction-corrected wheel counter.
    ''' Xs comes back filled by the channel. It then runs real-time 3D processing for the channel's
    ''' array and records channel 1's progress in CurrentX.
    ''' </summary>
    Private Function ACQ_AddSweepWheelDirection(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal TimeStamp As Single, ByVal WheelStepCounter As Integer, ByRef Xs As Single, ByVal J2Buffer() As Short) As Integer
        Dim i As Integer = 0

        Static myWheelStepCounter As Integer
        ' Mirrored counter: a raw value of 100 becomes 65536 - 100 = 65436.
        If InvertDirection Then
            myWheelStepCounter = MaxCountForWheelStep - WheelStepCounter
        Else
            myWheelStepCounter = WheelStepCounter
        End If
        i = BScans(IdChannel).ACQ_AddSweep(ClockCounter, TimeStamp, Code, WheelStepCounter, myWheelStepCounter, Xs, J2Buffer)

        MySwath.TrajectoryManager.DataAcquiring = DataAcquiring
        ' Real-time 3D processing runs only while acquiring and only for channels that belong to
        ' an array.
        If DataAcquiring AndAlso ArrayIndex(IdChannel) > 0 Then
            AntennasArrays(ArrayIndex(IdChannel)).Process3D_RealTime()
        End If
        If IdChannel = 1 Then
            CurrentX = BScans(IdChannel).ProgressX(1)
        End If

        Return i
    End Function

    Public Function ACQ_GetLastSweep(ByVal DataType As Integer, ByRef IdChannel As Integer, ByRef Code As Integer, ByRef ClockCounter As Integer, ByRef WheelStepCounter As Integer, ByRef J2Buffer() As Short) As Integer
        Dim ret As Integer

        ' IdChannel 0 means the last channel that acquired a sweep, and the resolved id is written
        ' back to the caller.
        If IdChannel = 0 Then IdChannel = LastAcqChannelId
        ret = BScans(IdChannel).ACQ_GetLastSweep(DataType, Code, ClockCounter, WheelStepCounter, J2Buffer)
        Return ret
    End Function

    Private Sub ExeDiagnosis(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal TimeStamp As Single, ByVal WheelStepCounter As Integer, ByVal J2Buffer() As Short)
    End Sub

    ''' <summary>
    ''' Releases the data held by channels and arrays before shrinking the arrays. NBscans and
    ''' NArrays keep their old values, so Init has to run again before any other call.
    ''' </summary>
    Public Sub ResetData()
        Dim i1 As Integer
        For i1 = 1 To NBscans
            If BScans(i1) IsNot Nothing Then BScans(i1).ResetData()
        Next i1
        For i1 = 1 To NArrays
            If AntennasArrays(i1) IsNot Nothing Then AntennasArrays(i1).ResetData()
        Next i1
        ReDim BScans(0)
        ReDim AntennasArrays(0)
        ReDim ChannelStatus(0)
    End Sub

    ''' <summary>
    ''' Returns 0.0 when no array matches; when several match, the last one wins.
    ''' </summary>
    Public Function GetLastTimeStamp(ByVal DataType As Integer, ByVal Polarization As String, ByVal Freq_MHz As Integer) As Double
        Dim lastTimeStamp As Double = 0.0
        Dim i As Integer
        For i = 1 To NArrays
            If AntennasArrays(i).Polarization = Polarization And AntennasArrays(i).Freq_MHz = Freq_MHz Then
                lastTimeStamp = AntennasArrays(i).GetLastTimeStamp(DataType)
            End If
        Next i
        Return lastTimeStamp
    End Function
End Class
