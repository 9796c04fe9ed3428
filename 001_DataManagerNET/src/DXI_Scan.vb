' Holds one scan's sampled sweeps in memory. DXI_Scan.AddSweep appends each incoming sweep's Int16
' samples to one buffer shared by all channels, and asks that sweep's DXI_Channel to record where
' the sweep starts, so each channel keeps a 1-based table of start offsets into the shared buffer.
' Readers (GetData, GetLayerMax, GetAllDataReal) map a global sweep number onto that table through
' the channel's IdSweepMin..IdSweepMax range. After MaxSweep sweeps the scan writes itself out and
' registers with MemoryManager. ResetData frees the buffers and DataReLoad refills samples from
' the scan file.
Imports GPRConfigurationNET
Imports System.Runtime.InteropServices
''' <summary>
''' Per-channel index of sweeps in a DXI_Scan; NRec(k) is the offset in the scan's shared sample
''' buffer where this channel's k-th sweep (1-based) starts.
''' </summary>
Public Class DXI_Channel

    Public IdChannel As Integer
    Public IdSweepMin As Integer
    Public IdSweepMax As Integer
    ''' <summary>
    ''' Number of sweeps stored so far for this channel; NewSweep increments it before using it as
    ''' the NRec index, so NRec(0) is never filled.
    ''' </summary>
    Public CampX As Integer = 0
    Public NRec() As Long
    Public Valid As Boolean = True
    Public MyDataType As Integer
    Public NSamples As Integer
    Public Xs As Single

    ''' <summary>
    ''' Sizes NRec for the whole sweep range plus slack, then sets IdSweepMax one below IdSweepMin
    ''' so the channel reports an empty range until the first NewSweep.
    ''' </summary>
    Public Sub Init(ByRef Channel_Config As GPR_SYSTEM_Channel, ByVal Id_SweepMin As Integer, ByVal Id_SweepMax As Integer, ByVal DataType As Integer)
        MyDataType = DataType
        Xs = Channel_Config.Xs
        IdChannel = Channel_Config.Id
        NSamples = Channel_Config.NSamples
        ' For detection data the per-sweep value count comes from the detection layer count
        ' instead of the configured sample count.
        If (MyDataType = DetectionData) Then
            NSamples = MyVar.NumLayersForDetection(IdChannel)
        End If
        IdSweepMin = Id_SweepMin
        IdSweepMax = Id_SweepMax
        ReDim NRec(IdSweepMax - IdSweepMin + 10)
        CampX = 0
        IdSweepMax = IdSweepMin - 1
    End Sub

    ''' <summary>
    ''' Registers a sweep whose samples start at RecIndex. IdSweepMax is set from CampX before the
    ''' increment; e.g. with IdSweepMin 101, the first call sets IdSweepMax 101, CampX 1,
    ''' NRec(1)=RecIndex. Always returns True.
    ''' </summary>
    Public Function NewSweep(ByRef RecIndex As Long) As Boolean
        NewSweep = True
        IdSweepMax = IdSweepMin + CampX
        CampX += 1
        NRec(CampX) = RecIndex
    End Function


    Public Sub ResetData()
        ReDim NRec(0)
    End Sub

End Class

''' <summary>
''' One scan of interleaved sweeps from all channels, kept in MyLongJ2Buffer until written to file.
''' </summary>
Friend Class DXI_Scan

    ''' <summary>
    ''' Indexed by channel Id rather than by configuration position, so Ids must fit in
    ''' 0..nChannels.
    ''' </summary>
    Public Channels() As DXI_Channel
    Public IdSwath As Integer
    Public IDScan As Integer
    Public nChannels As Integer
    Public IdChannel() As Integer
    Public nSamplers() As Integer
    Public WheelCounter() As Integer
    Public TimeStamp() As Double
    Public X() As Single
    Public Code() As Integer
    Public ConfigName As String
    Public ProcessingSteps As New Collection
    Public IsFull As Boolean = False
    Public MyDataType As Integer

    Private SystemConfig As GPR_System_Configuration
    ''' <summary>
    ''' Capacity of MyLongJ2Buffer: MaxSweep times the sample count of the first configured channel.
    ''' </summary>
    Private MaxCamp As Long
    Private Version As String
    Private SingleDataBytes As Short = 2
    ''' <summary>
    ''' Running byte offset: starts at a header size computed in Init and grows by 12 + 2 bytes per
    ''' sample for each sweep; e.g. 3 channels and 2 processing steps start at 282+42+260 = 584.
    ''' </summary>
    Private StartDataRec As Long
    Private CurrentRec As Long
    Private SWeepCounter As Integer
    Private ZonePath As String
    Private FileScan As String
    Private MyLongJ2Buffer() As Int16
    ''' <summary>
    ''' Per-sweep metadata, 1-based and indexed by SWeepCounter.
    ''' </summary>
    Private MySweeps() As DXI_Sweep
    ''' <summary>
    ''' When True, readers return zero or placeholder output without touching the sample buffers.
    ''' </summary>
    Private NoData As Boolean = True
    ''' <summary>
    ''' Next free position in MyLongJ2Buffer; each AddSweep hands it to the channel as the sweep's
    ''' start and then advances it by that channel's sample count.
    ''' </summary>
    Private NRec As Long = 0
    ''' <summary>
    ''' Last clock counter seen per channel Id, so Ids above 256 would overflow it.
    ''' </summary>
    Private LastClockCounter(256) As Integer


    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer,
                                                            ByRef J2Buffer As Short,
                                                            ByRef Value As Single)
    Private Declare Sub VMaxInt2 Lib "GredDXIF6.DLL" (ByRef j2Max As Short,
                                                  ByRef camp As Integer,
                                                  ByRef J2Buffer As Short)

    ''' <summary>
    ''' Starts a scan whose channels cover sweeps 1..MaxSweep. MyDataType must already be set by the
    ''' caller, because each channel copies it here.
    ''' </summary>
    Public Sub Init(ByRef System_Config As GPR_System_Configuration, _
                    ByVal MaxSamplersForSweep As Integer, _
                    ByVal Processing_Steps As Collection, _
                    ByVal Zone_Path As String, _
                    ByRef Swath As Swath, _
                    ByVal Id_Scan As Integer)

        Dim i As Integer
        Dim j As Object

        SystemConfig = System_Config
        nChannels = SystemConfig.Channels.Count
        ReDim Channels(nChannels)
        ReDim nSamplers(nChannels)
        ConfigName = SystemConfig.Name
        ZonePath = Zone_Path
        IdSwath = Swath.IdSwath
        IDScan = Id_Scan
        ProcessingSteps = Processing_Steps
        SWeepCounter = 0
        CurrentRec = 282 + SystemConfig.Channels.Count * 14 + ProcessingSteps.Count * 130
        MaxCamp = MaxSweep * SystemConfig.Channels(0).NSamples
        ReDim MyLongJ2Buffer(MaxCamp)
        ReDim MySweeps(MaxSweep)
        For j = 0 To SystemConfig.Channels.Count - 1
            i = SystemConfig.Channels(j).Id
            Channels(i) = New DXI_Channel
            ' A channel stores at most MaxSamplersForSweep samples per sweep, even if its
            ' configuration has more.
            nSamplers(i) = Math.Min(SystemConfig.Channels(j).NSamples, MaxSamplersForSweep)
            Channels(i).Init(SystemConfig.Channels(j), 1, MaxSweep, MyDataType)
        Next
        ' Rebuilds ProcessingSteps as a new Collection holding the caller's items, so later adds
        ' or removes on the caller's collection do not affect this scan.
        ProcessingSteps = New Collection
        For j = 1 To Processing_Steps.Count
            ProcessingSteps.Add(Processing_Steps(j))
        Next j
        NoData = False
    End Sub

    ''' <summary>
    ''' Starts the scan that follows PreviousScan: the scan number is one higher, and each channel's
    ''' sweep range begins right after the previous scan's last sweep for that channel.
    ''' </summary>
    Public Sub Init(ByRef System_Config As GPR_System_Configuration, _
                    ByVal MaxSamplersForSweep As Integer, _
                    ByVal Processing_Steps As Collection, _
                    ByVal Zone_Path As String, _
                    ByRef PreviousScan As DXI_Scan)

        Dim i As Integer
        Dim j As Integer
        SystemConfig = System_Config
        nChannels = SystemConfig.Channels.Count
        ReDim Channels(nChannels)
        ReDim nSamplers(nChannels)
        ConfigName = SystemConfig.Name
        ZonePath = Zone_Path
        IdSwath = PreviousScan.IdSwath
        IDScan = PreviousScan.IDScan + 1
        ProcessingSteps = Processing_Steps
        SWeepCounter = 0
        CurrentRec = 282 + SystemConfig.Channels.Count * 14 + ProcessingSteps.Count * 130
        MaxCamp = MaxSweep * SystemConfig.Channels(0).NSamples
        ReDim MyLongJ2Buffer(MaxSweep * SystemConfig.Channels(0).NSamples)
        ReDim MySweeps(MaxSweep)
        For j = 0 To SystemConfig.Channels.Count - 1
            i = SystemConfig.Channels(j).Id
            Channels(i) = New DXI_Channel
            Channels(i).IdSweepMin = PreviousScan.Channels(i).IdSweepMax + 1
            nSamplers(i) = Math.Min(SystemConfig.Channels(j).NSamples, MaxSamplersForSweep)
            Channels(i).Init(SystemConfig.Channels(j), PreviousScan.Channels(i).IdSweepMax + 1, PreviousScan.Channels(i).IdSweepMax + MaxSweep, MyDataType)
        Next
        ProcessingSteps = New Collection
        For i = 1 To Processing_Steps.Count
            ProcessingSteps.Add(Processing_Steps(i))
        Next i
        NoData = False
    End Sub

    ''' <summary>
    ''' Converts every stored sweep of a channel to Single and appends them to Value from 1+IdOffset
    ''' on, advancing IdOffset by NSamples per sweep. Value must hold CampX*NSamples entries past
    ''' the starting offset.
    ''' </summary>
    Public Sub GetAllDataReal(ByVal IdChannel As Integer, ByRef IdOffset As Long, ByRef Value() As Single)
        Dim k As Integer
        Dim Camp As Integer
        Dim J2Buffer(Channels(IdChannel).NSamples) As Short

        If (NoData) Then Exit Sub
        For k = 1 To Channels(IdChannel).CampX
            Camp = 0
            ' Camp is reset to 0 so GetData fills J2Buffer from index 1, which is where
            ' ConvInt2ToReal reads from.
            GetData(IdChannel, Channels(IdChannel).IdSweepMin + k - 1, 1, nSamplers(IdChannel), Camp, J2Buffer)
            ConvInt2ToReal(Channels(IdChannel).NSamples, J2Buffer(1), Value(1 + IdOffset))
            IdOffset += Channels(IdChannel).NSamples
        Next
        ReDim J2Buffer(0)
    End Sub

    ''' <summary>
    ''' Clips the ByRef range IdSweep1..IdSweep2 to the channel's stored range and returns False
    ''' when they don't overlap; e.g. 50..300 against 101..200 becomes 101..200.
    ''' </summary>
    Public Function Inside(ByVal IdChannel As Integer, ByRef IdSweep1 As Integer, ByRef IdSweep2 As Integer) As Boolean
        Inside = True
        If (IdSweep1 > Channels(IdChannel).IdSweepMax) Or (IdSweep2 < Channels(IdChannel).IdSweepMin) Then
            Inside = False
        End If
        If (Inside) Then
            IdSweep1 = Math.Max(IdSweep1, Channels(IdChannel).IdSweepMin)
            IdSweep2 = Math.Min(IdSweep2, Channels(IdChannel).IdSweepMax)
        End If
    End Function

    ''' <summary>
    ''' Writes one value per requested sweep into J2Buffer, reducing samples IdSample1..IdSample2
    ''' with VMaxInt2, or copying a single sample. IdOffset is advanced before each write, so it
    ''' ends on the last slot written. Returns -1 when no stored sweep falls in the range.
    ''' </summary>
    Public Function GetLayerMax(ByVal IdChannel As Integer, _
                                ByVal IdSweepMin As Integer, _
                                ByVal IdSweepMax As Integer, _
                                ByVal IdSample1 As Integer, _
                                ByVal IdSample2 As Integer, _
                                ByRef IdOffset As Long, _
                                ByRef J2Buffer() As Short) As Integer
        Dim SourceIndex As Long
        Dim i As Integer
        Dim IdS1 As Integer
        Dim IdS2 As Integer
        Dim III As Integer
        Dim IdSweepX As Integer
        Dim Camp As Integer
        Dim Index As Long
        Dim NoDataValue As Integer
        Dim VMax As Int16

        ' Placeholder for missing values: 32000, or 0 for detection data.
        NoDataValue = 32000
        If MyDataType = DetectionData Then
            NoDataValue = 0
        End If
        ' Without data, only the output offset is advanced, one slot per requested sweep, so
        ' callers stay aligned across scans.
        If NoData Then
            GetLayerMax = 1
            For i = IdSweepMin To IdSweepMax
                IdOffset += 1
            Next i
            Exit Function
        End If
        GetLayerMax = -1
        IdS1 = Math.Max(IdSweepMin, Channels(IdChannel).IdSweepMin)
        IdS2 = Math.Min(IdSweepMax, Channels(IdChannel).IdSweepMax)
        ' Skips output slots for requested sweeps that precede this channel's first stored sweep.
        For i = IdSweepMin To Channels(IdChannel).IdSweepMin - 1
            IdOffset += 1
        Next i
        Camp = IdSample2 - IdSample1 + 1
        Index = 0
        For i = IdS1 To IdS2
            IdOffset += 1
            IdSweepX = i - Channels(IdChannel).IdSweepMin + 1
            ' Sample numbers are 1-based, so with NRec(3)=1024 and IdSample1=10 the read starts at
            ' 1033.
            SourceIndex = Channels(IdChannel).NRec(IdSweepX) + (IdSample1 - 1)
            GetLayerMax = 1
            J2Buffer(IdOffset) = CShort(NoDataValue)
            If NoData Or MaxCamp < 1 Then
                J2Buffer(IdOffset) = CShort(NoDataValue)
            ElseIf Camp > 1 Then
                VMaxInt2(J2Buffer(IdOffset), Camp, MyLongJ2Buffer(SourceIndex))
                Index += J2Buffer(IdOffset)
            Else
                J2Buffer(IdOffset) = MyLongJ2Buffer(SourceIndex)
                Index += J2Buffer(IdOffset)
            End If
        Next i
    End Function

    ''' <summary>
    ''' Copies samples IdSample1..IdSample2 of one sweep into J2Buffer from IdOffset+1 on, leaving
    ''' IdOffset on the last slot written. Returns 1 on success or without data, and -1 if the sweep
    ''' is outside this channel's range.
    ''' </summary>
    Public Function GetData(ByVal IdChannel As Integer, _
                        ByVal IdSweep As Integer, _
                        ByVal IdSample1 As Integer, _
                        ByVal IdSample2 As Integer, _
                        ByRef IdOffset As Long, _
                        ByRef J2Buffer() As Short) As Integer

        Dim j As Integer
        Dim SourceIndex As Long
        Dim IdSX As Integer
        If NoData Then
            GetData = 1
            For j = IdSample1 To IdSample2
                J2Buffer(IdOffset + 1) = 0
                IdOffset += 1
            Next
            Exit Function
        End If
        GetData = -1
        If ((IdSweep >= Channels(IdChannel).IdSweepMin And IdSweep <= Channels(IdChannel).IdSweepMax)) Then
            ' Converts the global sweep number to the channel's 1-based NRec index; e.g. IdSweep
            ' 105 with IdSweepMin 101 gives 5.
            IdSX = Math.Max(IdSweep - Channels(IdChannel).IdSweepMin + 1, 1)
            SourceIndex = Channels(IdChannel).NRec(IdSX)
            GetData = 1
            For j = IdSample1 To IdSample2
                If NoData Or MaxCamp < 1 Then
                    J2Buffer(IdOffset + 1) = 0
                Else
                    J2Buffer(IdOffset + 1) = MyLongJ2Buffer(SourceIndex)
                End If
                SourceIndex += 1
                IdOffset += 1
            Next
        End If
    End Function

    ''' <summary>
    ''' Appends one sweep: J2Buffer is read 1-based for nSamplers(IdChannel) samples. Returns the
    ''' sweep count, which drops to 0 when the scan fills and is flushed.
    ''' </summary>
    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal TimeStamp As Double, ByVal WheelCounter As Integer, ByVal X As Single, ByVal J2Buffer() As Short) As Integer
        AddSweep = 0
        Dim IdWC As Integer
        Dim i As Integer
        Dim I1 As Integer
        Dim I2 As Integer
        Dim LastRecIndex As Long

        LastClockCounter(IdChannel) = ClockCounter
        AddSweep = 0
        LastRecIndex = NRec
        ' LastRecIndex is the sweep's start offset; e.g. a 512-sample sweep arriving at NRec 0
        ' occupies 0..511 and leaves NRec at 512.
        If Channels(IdChannel).NewSweep(LastRecIndex) Then
            SWeepCounter += 1
            CurrentRec += 12 + nSamplers(IdChannel) * SingleDataBytes
            NRec += nSamplers(IdChannel)
            MySweeps(SWeepCounter) = New DXI_Sweep
            MySweeps(SWeepCounter).IdChannel = IdChannel
            MySweeps(SWeepCounter).Code = Code
            MySweeps(SWeepCounter).ClockCounter = ClockCounter
            MySweeps(SWeepCounter).TimeStamp = TimeStamp
            MySweeps(SWeepCounter).WheelCounter = WheelCounter
            MySweeps(SWeepCounter).X = X
            MySweeps(SWeepCounter).NSamplers = nSamplers(IdChannel)
            MySweeps(SWeepCounter).IndexBuffer = LastRecIndex
        End If
        For i = 1 To nSamplers(IdChannel)
            MyLongJ2Buffer(LastRecIndex) = J2Buffer(i)
            LastRecIndex += 1
        Next i
        ' Reaching MaxSweep marks the scan full and flushes it at once.
        If SWeepCounter = MaxSweep Then
            IsFull = True
            WriteFileScan()
        End If
        AddSweep = SWeepCounter
    End Function

    ''' <summary>
    ''' Hands sweeps, metadata and samples to the module writer, then restarts counting so the next
    ''' AddSweep fills MySweeps from index 1 again.
    ''' </summary>
    Public Sub WriteFileScan()

        DXI_General_Module.WriteFileScan(MyDataType, IdSwath, IDScan, ConfigName, Channels, SWeepCounter, MySweeps, MyLongJ2Buffer)
        CurrentRec = 0
        SWeepCounter = 0
        MemoryManager.AddNewScan(Me)
    End Sub

    ''' <summary>
    ''' Flushes a partially filled scan at the end of acquisition.
    ''' </summary>
    Public Sub WriteEndAcq()
        WriteFileScan()
    End Sub

    ''' <summary>
    ''' Reloads samples from the scan file into a freshly allocated MyLongJ2Buffer, packed sweep
    ''' after sweep. Always returns True.
    ''' </summary>
    Public Function DataReLoad() As Boolean
        Dim i As Integer
        Dim Camp As Integer
        Dim SourceIndex As Long
        Dim Ch As Integer
        Dim Sw As Integer
        Dim SweepFlag As Boolean
        Dim NSamples As Integer
        Dim RecIndexes() As Long
        Dim MyDXI As DXI_In

        MyDXI = New DXI_In
        DataReLoad = True
        NoData = False
        MemoryManager.AddNewScan(Me)
        MyDXI.Load(FileScan)
        Camp = 0
        ' First pass only counts sweeps until GetSweepIndex returns a negative index, so
        ' RecIndexes is sized with a spare slot.
        While SourceIndex >= 0
            SourceIndex = MyDXI.GetSweepIndex(SweepFlag, Ch, Sw, NSamples)
            Camp += 1
        End While
        ReDim RecIndexes(Camp)
        Camp = 0
        SourceIndex = 0
        MyDXI.ResetGetSweep()
        ' Second pass keeps only positive record indexes, stored 1-based.
        While SourceIndex >= 0
            SourceIndex = MyDXI.GetSweepIndex(SweepFlag, Ch, Sw, NSamples)
            If SourceIndex > 0 Then
                Camp += 1
                RecIndexes(Camp) = SourceIndex
            End If
        End While
        Camp = Math.Min(Camp, MaxSweep)
        ReDim MyLongJ2Buffer(MaxCamp)
        SourceIndex = 0
        ' Each sweep's sample count comes from the in-memory MySweeps(i), so the i-th sweep in the
        ' file is paired with the i-th recorded sweep.
        For i = 1 To Camp
            MyDXI.GetData(RecIndexes(i), 1, MySweeps(i).NSamplers, SourceIndex, MyLongJ2Buffer)
            SourceIndex += MySweeps(i).NSamplers
        Next i
        MyDXI.ResetData()
        MyDXI = Nothing
    End Function

    ''' <summary>
    ''' Drops sweeps and sample buffers and sets NoData, so later reads return zeros or placeholders
    ''' until DataReLoad runs.
    ''' </summary>
    Public Function ResetData(ByVal IdLastScan As Integer) As Boolean
        Dim i As Integer
        For i = 1 To SWeepCounter
            MySweeps(i) = Nothing
        Next i
        ' Resets channels at indices 1 to nChannels.
        For i = 1 To nChannels
            Channels(i).ResetData()
        Next i
        ReDim nSamplers(0)
        ReDim MyLongJ2Buffer(0)
        ReDim MySweeps(0)
        ReDim WheelCounter(0)
        ReDim TimeStamp(0)
        ReDim X(0)
        ReDim Code(0)
        SystemConfig = Nothing
        NoData = True
        ResetData = True
        SWeepCounter = 0
    End Function

End Class
