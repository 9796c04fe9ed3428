' Buffers radar sweeps for one swath and serves display extractions from them. Init fills
' per-channel geometry tables, which are indexed by channel Id; it must run before AddSweep,
' GetBscan, GetCscan or GetTscan. AddSweep appends sweeps to a growing list of DXI_Scan blocks and
' records per-channel time stamps in the swath's MyTimeStamp tables. The extraction methods turn X
' positions, marker times and depths into sweep and sample ranges with those tables, then read the
' scans through GetData or GetLayerMax. Static locals in GetData, GetBscan and GetSWeepMinMax keep
' their values between calls on the same instance.
Imports GPRConfigurationNET

Friend Class DXI_Swath
    Public IdSwath As Integer ' ID della  Swath
    Public ProcessingSteps As New Collection

    ''' <summary>
    ''' Compared with DetectionData in UpdatePropvel. It is copied into every new DXI_Scan, so it
    ''' must be set before the first AddSweep.
    ''' </summary>
    Public MyDataType As Integer ' Raw = 0 - Detect = 1 - ...

    ''' <summary>
    ''' Starting upper bound of MyScans. AddSweep doubles the array whenever the scan count passes
    ''' it.
    ''' </summary>
    Private Const Max__Scans = 512

    Private SystemConfig As GPR_System_Configuration
    Public NScans As Integer
    ''' <summary>
    ''' Scans are stored from index 1 to NScans, and slot 0 stays empty. LastScan always refers to
    ''' MyScans(NScans) once a sweep has been added.
    ''' </summary>
    Public MyScans() As DXI_Scan
    Public LastScan As DXI_Scan
    Private MySwath As Swath
    ''' <summary>
    ''' These per-channel tables are indexed by channel Id, not by position in
    ''' SystemConfig.Channels, so each Id must stay within 0..256.
    ''' </summary>
    Public NSamplers(256) As Integer ' Numero di campioni in verticale su ogni canale
    Public XOffset(256) As Single ' offset iniziale di ogni canale
    Public XCell(256) As Single
    Public DepthCell(256) As Single
    Public DelayCell(256) As Single ' Delay Cell
    ''' <summary>
    ''' X of the newest sweep per channel. Init seeds it with -10000000, so a channel with no sweeps
    ''' never passes the CurrentX test in GetInterval.
    ''' </summary>
    Public CurrentX(256) As Single
    Private IdSweepMin(256) As Integer
    ''' <summary>
    ''' Highest sweep Id seen per channel. AddSweep raises it, and the time-stamp searches use it as
    ''' their upper bound.
    ''' </summary>
    Private IdSweepMax(256) As Integer
    Private MaxSamplersForSweep As Integer
    Private MyDataValid As Boolean = False

    Private FileDebug As String
    Private FileNumber As Integer


    Private DebugEnabled As Boolean = False

    ''' <summary>
    ''' LastMarker1, LastMarker2, LastX1 and LastX2 are written by the marker-pair GetCscan.
    ''' GetTimeStamps reuses the X range when it is asked about the same marker pair.
    ''' </summary>
    Private LastMarker1 As Integer
    Private LastMarker2 As Integer
    Private LastX1 As Single
    Private LastX2 As Single


    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, _
                                                           ByRef J2Buffer As Short, _
                                                           ByRef Value As Single)

    ''' <summary>
    ''' Keeps the configuration, copies the processing steps and flags detection mode when any step
    ''' equals "DETECTION". It then fills the geometry tables for each configured channel. Detection
    ''' data uses a layer grid: for example, a MaxDepth of 2 over 100 layers gives a DepthCell of
    ''' 0.02. Raw data converts the time cell to depth as time times velocity over two, for the
    ''' two-way travel. DelayCell is set only for raw data.
    ''' </summary>
    Public Sub Init(ByRef System_Config As GPR_System_Configuration, _
                    Max_SamplersForSweep As Integer, _
                    ByVal Zone_Path As String, _
                    ByRef Processing_Steps As Collection, _
                    ByRef Swath As Swath)

        SystemConfig = System_Config
        MaxSamplersForSweep = Max_SamplersForSweep
        ProcessingSteps.Clear()
        Dim Campo As Integer
        Dim Detection As Boolean = False
        For Campo = 1 To Processing_Steps.Count
            ProcessingSteps.Add(CStr(Processing_Steps(Campo)))
            If CStr(Processing_Steps(Campo)) = "DETECTION" Then
                Detection = True
            End If
        Next

        Dim IdChannel As Integer
        Dim ChannelIndex As Integer
        For ChannelIndex = 0 To SystemConfig.Channels.Count - 1
            IdChannel = SystemConfig.Channels(ChannelIndex).Id
            XOffset(IdChannel) = SystemConfig.Channels(ChannelIndex).Xs
            XCell(IdChannel) = SystemConfig.Channels(ChannelIndex).XCell
            If Detection Then
                NSamplers(IdChannel) = MyVar.NumLayersForDetection(IdChannel)
                DepthCell(IdChannel) = MyVar.MaxDepth / MyVar.NumLayersForDetection(IdChannel)
            Else
                NSamplers(IdChannel) = SystemConfig.Channels(ChannelIndex).NSamples
                DepthCell(IdChannel) = SystemConfig.Channels(ChannelIndex).YTimeCell * MyVar.StandardPropVel / 2
                DelayCell(IdChannel) = SystemConfig.Channels(ChannelIndex).YTimeCell
            End If

            CurrentX(IdChannel) = -10000000
        Next
        ' Later scans are initialised with MyVar.ZonePath, so they all use the path set here.
        MyVar.ZonePath = Zone_Path


        MySwath = Swath
        IdSwath = MySwath.IdSwath



        NScans = 0
        ' Discards any earlier scan array. Index 0 stays unused.
        ReDim MyScans(Max__Scans)

        If DebugEnabled Then
            FileNumber = FreeFile()

            FileOpen(FileNumber, "Debug_" & CStr(IdSwath) & "_" & CStr(MyDataType) & ".txt", OpenMode.Output)
        End If


    End Sub

    ''' <summary>
    ''' Recomputes the raw-data depth cells after MyVar.StandardPropVel changes. Detection data is
    ''' skipped because its DepthCell comes from MaxDepth and the layer count, not from the
    ''' velocity.
    ''' </summary>
    Public Sub UpdatePropvel()
        If MyDataType = DetectionData Then Exit Sub

        Dim IdChannel As Integer
        Dim ChannelIndex As Integer
        For ChannelIndex = 0 To SystemConfig.Channels.Count - 1
            IdChannel = SystemConfig.Channels(ChannelIndex).Id
            DepthCell(IdChannel) = SystemConfig.Channels(ChannelIndex).YTimeCell * MyVar.StandardPropVel / 2
        Next

    End Sub

    ''' <summary>
    ''' Passes 0 to ResetData on every stored scan and then sets the count to zero, keeping the
    ''' array for reuse. The function returns False on every path.
    ''' </summary>
    Public Function ResetData() As Boolean

        ResetData = False
        If MyScans Is Nothing Then
        Else
            Dim IdScan As Integer
            For IdScan = 1 To NScans
                MyScans(IdScan).ResetData(0)

            Next
            NScans = 0
        End If
    End Function


    ''' <summary>
    ''' Routes one sweep to the newest scan and opens a new scan when that one reports IsFull. The
    ''' very first sweep creates scan 1 with the swath and the index. Later scans are initialised
    ''' from the previous scan instead. The function returns 0 in every case.
    ''' </summary>
    Public Function AddSweep(ByVal IdChannel As Integer, _
                             ByVal IdSWeep As Integer, _
                             Code As Integer, _
                             ByVal ClockCounter As Integer, _
                             ByVal WheelStepCounter As Integer, _
                             ByVal X As Single, _
                             ByVal J2Buffer() As Short) As Integer


        Dim i As Integer


        If NScans = 0 Then
            NScans = NScans + 1
            MyScans(NScans) = New DXI_Scan
            MyScans(NScans).MyDataType = MyDataType
            MyScans(NScans).Init(SystemConfig, _
                               MaxSamplersForSweep, _
                                 ProcessingSteps, MyVar.ZonePath, MySwath, NScans)
            LastScan = MyScans(NScans)

        Else

            If MyScans(NScans).IsFull Then
                NScans = NScans + 1
                ' Doubling keeps growth amortised. For example, reaching scan 513 grows the bounds
                ' from 512 to 1024.
                If NScans > UBound(MyScans) Then ReDim Preserve MyScans(2 * UBound(MyScans))
                MyScans(NScans) = New DXI_Scan ' in realt se lo dimentichiamo qui non Viene rilasciato
                LastScan = MyScans(NScans)
                LastScan.MyDataType = MyDataType
                LastScan.Init(SystemConfig, _
                              MaxSamplersForSweep, _
                              ProcessingSteps, MyVar.ZonePath, _
                              MyScans(NScans - 1))
                ' Every scan older than the previous one receives ResetData(NScans - 3). For
                ' example, opening scan 5 calls it on scans 3, 2 and 1 with argument 2.
                For i = NScans - 2 To 1 Step -1  ' Get Rid of old Scans
                    MyScans(i).ResetData(NScans - 3)
                Next
                GC.Collect()
            End If

        End If
        ' Scales the clock counter by 10^-5 and makes it relative to the trajectory reference. For
        ' example, a counter of 250000 becomes 2.5 minus ReferenceRadarTimeStamp.
        Dim LongTime As Double = ClockCounter * 10 ^ -5 - MySwath.TrajectoryManager.ReferenceRadarTimeStamp
        ' 06-02-2013
        LastScan.AddSweep(IdChannel, Code, ClockCounter, LongTime, WheelStepCounter, X, J2Buffer)
        ' Only a sweep Id above the channel's current maximum writes the time-stamp table and
        ' CurrentX, so a repeated or older Id cannot overwrite them. The stored LongTime is the
        ' raw counter difference, not the scaled value passed to the scan.
        If IdSWeep > IdSweepMax(IdChannel) Then
            MySwath.MyTimeStamp(IdChannel).LongTime(IdSWeep) = ClockCounter - MySwath.TrajectoryManager.LongReferenceRadarTimeStamp

            IdSweepMax(IdChannel) = Math.Max(IdSWeep, IdSweepMax(IdChannel))
            CurrentX(IdChannel) = X
        End If
        AddSweep = 0

        MyDataValid = True

    End Function
    ''' <summary>
    ''' Forwards the end of acquisition to the newest scan only after at least one sweep has been
    ''' added. The result reports whether that happened.
    ''' </summary>
    Public Function WriteEndAcq() As Boolean

        If MyDataValid Then
            LastScan.WriteEndAcq()
        End If
        WriteEndAcq = MyDataValid
    End Function

    ''' <summary>
    ''' SynthType 0 copies every sample of each sweep. Type 1 writes one value per sweep, the
    ''' largest absolute sample. Type 2 writes one value per sweep, the mean absolute sample.
    ''' Writes start at IdOffset + 1, because the offset is advanced before each write.
    ''' </summary>
    Private Sub GetData(ByVal SynthType As Integer, _
                        ByVal IdChannel As Integer, _
                        ByVal IdOffset As Long, _
                        ByVal IdSweep1 As Integer, _
                        ByVal IdSweep2 As Integer, _
                        ByVal IdSample1 As Integer, _
                        ByVal IdSample2 As Integer, _
                        ByRef J2Buffer() As Short)
        ' Offsets are passed ByVal, so the caller's offset does not move. Each caller computes its
        ' own offset for the next block.
        Dim MyScan As DXI_Scan
        Dim IdSample As Integer
        ' The static buffers are shared by all instances. Camp must stay within 4096, and the sweep
        ' tables grow with NScans.
        Static TmpJ2Buffer(4096) As Short
        Static SweepMax(2048) As Integer
        Static SweepMin(2048) As Integer
        Dim Camp, IdSweep As Integer
        Dim IdScan As Integer
        Dim MaxValue As Integer
        Static FindFirstScan As Boolean
        ' Gives the sample count per sweep, with a minimum of 1. For example, samples 10 to 12
        ' give 3, and an inverted range still gives 1.
        Camp = IdSample2 - IdSample1 + 1

        Camp = Math.Max(Camp, 1)
        MyScan = MyScans(1)
        ' A plain ReDim is enough here, because the loop below refills every used entry.
        If NScans > UBound(SweepMax) Then ReDim SweepMax(NScans), SweepMin(NScans)
        For IdScan = 1 To NScans
            SweepMin(IdScan) = MyScans(IdScan).Channels(IdChannel).IdSweepMin
            SweepMax(IdScan) = MyScans(IdScan).Channels(IdChannel).IdSweepMax
        Next
        For IdSweep = IdSweep1 To IdSweep2

            ' The sweep's samples are cleared first. A sweep that no scan covers is therefore
            ' written out as zeros.
            For IdSample = 1 To Camp
                TmpJ2Buffer(IdSample) = 0
            Next

            ' From the first scan whose range holds the sweep, GetData is called for that scan and
            ' every later iteration. MyScan switches to any later scan that also holds the sweep,
            ' so the last such scan is the one read last.
            FindFirstScan = False
            For IdScan = 1 To NScans

                If (IdSweep >= SweepMin(IdScan) And IdSweep <= SweepMax(IdScan)) Then
                    MyScan = MyScans(IdScan)
                    FindFirstScan = True
                End If
                If FindFirstScan Then
                    MyScan.GetData(IdChannel, _
                                   IdSweep, _
                                   IdSample1, _
                                   IdSample2, _
                                   0, _
                                   TmpJ2Buffer)
                End If


            Next

            Select Case SynthType
                Case 1
                    MaxValue = 0
                    For IdSample = 1 To Camp
                        ' Math.Abs on Short.MinValue throws OverflowException, so -32768 is
                        ' clipped to 32767 before taking the absolute value.
                        If TmpJ2Buffer(IdSample) = &H8000S Then TmpJ2Buffer(IdSample) = &H7FFFS
                        MaxValue = Math.Max(MaxValue, Math.Abs(TmpJ2Buffer(IdSample)))
                    Next
                    IdOffset += 1
                    J2Buffer(IdOffset) = MaxValue

                Case 2
                    MaxValue = 0
                    For IdSample = 1 To Camp
                        If TmpJ2Buffer(IdSample) = &H8000S Then TmpJ2Buffer(IdSample) = &H7FFFS

                        MaxValue += Math.Abs(TmpJ2Buffer(IdSample))
                    Next
                    ' The "/" operator yields a Double, which is rounded back to Integer. For
                    ' example, samples 3, -4 and 5 sum to 12 in absolute value, and 12 / 3 gives
                    ' 4.
                    MaxValue = MaxValue / Camp
                    IdOffset += 1
                    J2Buffer(IdOffset) = MaxValue

                Case 0

                    ' The output is laid out sweep by sweep: sweep k of the range occupies slots
                    ' IdOffset + (k-1)*Camp + 1 through IdOffset + k*Camp.
                    For IdSample = 1 To Camp
                        IdOffset = IdOffset + 1
                        J2Buffer(IdOffset) = TmpJ2Buffer(IdSample)
                    Next


            End Select

        Next

    End Sub

    ''' <summary>
    ''' Converts an X start and a column count into a sweep range, then hands it to the sweep-based
    ''' overload. It returns 0 when XMin lies before the channel's first X, and -1 when the range is
    ''' empty. For example, with XOffset 0.5 and XCell 0.02, an XMin of 0.9 gives sweep 21.
    ''' </summary>
    Private Function GetLayerMax(ByVal IdChannel As Integer, _
                                 ByVal XMin As Single, _
                                 ByVal CampX As Integer, _
                                 ByVal IdSample1 As Integer, _
                                 ByVal IdSample2 As Integer, _
                                 ByRef IdOffset As Long, _
                                 ByRef J2Buffer() As Short) As Integer
        Dim IdOff As Long
        Dim IdSweep1 As Integer
        Dim IdSweep2 As Integer
        IdOff = IdOffset
        GetLayerMax = 0

        If XMin < XOffset(IdChannel) Then Exit Function


        IdSweep1 = (XMin - XOffset(IdChannel)) / XCell(IdChannel) + 1

        IdSweep2 = IdSweep1 + CampX - 1
        ' Each non-positive sweep dropped from the start also moves the output offset by one, so
        ' the remaining columns keep their place.
        While IdSweep1 <= 0
            IdSweep1 = IdSweep1 + 1
            IdOff += 1
        End While
        If IdSweep1 <= IdSweep2 Then

            GetLayerMax = GetLayerMax(IdChannel, IdSweep1, IdSweep2, IdSample1, IdSample2, IdOff, J2Buffer)
        Else
            GetLayerMax = -1
        End If

    End Function
    ''' <summary>
    ''' Requested sweeps before the first scan's first sweep are skipped in the output offset. For
    ''' example, if scan 1 starts at sweep 5 and the request starts at 2, three slots are skipped.
    ''' Each scan that Inside accepts then writes through the shared offset. The function returns 1
    ''' when the request runs past the newest scan's last sweep, and 0 otherwise.
    ''' </summary>
    Private Function GetLayerMax(ByVal IdChannel As Integer, _
                                 ByVal IdSweep1 As Integer, _
                                 ByVal IdSweep2 As Integer, _
                                 ByVal IdSample1 As Integer, _
                                 ByVal IdSample2 As Integer, _
                                 ByRef IdOffset As Long, _
                                 ByRef J2Buffer() As Short) As Integer
        Dim IdScan, ScanSweepMin, ScanSweepMax As Long
        Dim MyScan As DXI_Scan
        Dim IdOff As Long
        IdOff = IdOffset
        MyScan = MyScans(1)
        IdOff += Math.Max(0, MyScan.Channels(IdChannel).IdSweepMin - IdSweep1)
        GetLayerMax = 0

        For IdScan = 1 To NScans

            If IdScan > 1 Then
                MyScan = MyScans(IdScan)
            End If
            ' The bounds are reset to the full request for each scan before Inside checks them.
            ScanSweepMin = IdSweep1
            ScanSweepMax = IdSweep2

            If MyScan.Inside(IdChannel, ScanSweepMin, ScanSweepMax) Then

                MyScan.GetLayerMax(IdChannel, _
                                ScanSweepMin, _
                                ScanSweepMax, _
                                IdSample1, _
                                IdSample2, _
                                IdOff, _
                                J2Buffer)
            End If

        Next

        If IdSweep2 > MyScans(NScans).Channels(IdChannel).IdSweepMax Then
            GetLayerMax = 1
        End If

    End Function


    ''' <summary>
    ''' Blends two channels into one B-scan. Each channel is extracted over the same X window, the
    ''' windows are intersected, and each column is mixed with the depth-indexed weights CFusion1
    ''' and CFusion2. Depth values come from channel 1, and channel 2's buffer is indexed with
    ''' channel 1's CampDepth, so both channels must give the same sample count. XMin and XMax
    ''' return the overlap even when the method exits with no data.
    ''' </summary>
    Public Sub GetBscan(ByVal IdChannel1 As Integer, _
                        ByVal IdChannel2 As Integer, _
                        ByRef XMin As Single, _
                        ByRef XMax As Single, _
                        ByVal DepthMin As Single, _
                        ByVal DepthMax As Single, _
                        ByRef CampX As Integer, _
                        ByRef CampDepth As Integer, _
                        ByRef Depth() As Single, _
                        ByRef J2Buffer() As Short)

        Dim XCellF As Single
        Dim IdSweepMinF As Integer
        Dim CampDepthF As Integer ' Camp Depth del canale 1
        Dim CampXF As Integer
        Dim IdSweepMin2F As Integer
        Dim CampDepthF2 As Integer ' Camp Depth del canale 2
        Dim CampXF2 As Integer
        Dim TmpXMin As Single
        Dim TmpXMax As Single
        Dim DepthF() As Single
        Dim DepthF2() As Single
        Dim TmpJ2Buffer() As Short
        Dim TmpJ2Buffer2() As Short
        Dim XMin2 As Single
        Dim XMax2 As Single

        Dim Campo As Integer
        Dim IdCampo As Integer
        Dim IdSample As Integer
        Dim j As Integer
        Dim IdCampo2 As Integer
        Dim XCell2 As Single

        TmpXMin = XMin
        TmpXMax = XMax

        ' The temporary arrays are created empty so they exist even if the inner GetBscan exits
        ' before resizing them.
        ReDim DepthF(0)
        ReDim DepthF2(0)
        ReDim TmpJ2Buffer(0)
        ReDim TmpJ2Buffer2(0)

        Call GetBscan(IdChannel1, _
                    TmpXMin, _
                    TmpXMax, _
                    DepthMin, _
                    DepthMax, _
                    CampXF, _
                    CampDepthF, _
                    DepthF, _
                    TmpJ2Buffer)
        XCellF = (TmpXMax - TmpXMin) / CampXF
        XMin2 = XMin
        XMax2 = XMax
        Call GetBscan(IdChannel2, _
                         XMin2, _
                         XMax2, _
                         DepthMin, _
                         DepthMax, _
                         CampXF2, _
                         CampDepthF2, _
                         DepthF2, _
                         TmpJ2Buffer2)

        XCell2 = (XMax2 - XMin2) / CampXF2
        XMin = Math.Max(TmpXMin, XMin2)
        XMax = Math.Min(TmpXMax, XMax2)

        If XMax <= XMin Then Exit Sub

        ' Converts the overlap start into a column offset in each buffer. For example, windows of
        ' 1.0 to 2.0 and 1.1 to 2.1, both with 0.02 cells, overlap from 1.1 to 2.0. That gives
        ' offsets 5 and 0 and 45 columns.
        IdSweepMinF = (XMin - TmpXMin) / XCellF
        IdSweepMin2F = (XMin - XMin2) / XCell2
        XCellF = Math.Min(XCellF, XCell2)
        CampX = (XMax - XMin) / XCellF

        CampDepth = CampDepthF
        ReDim Depth(CampDepth)
        For IdSample = 1 To CampDepth
            Depth(IdSample) = DepthF(IdSample)
        Next

        j = 0
        ReDim J2Buffer(CampX * CampDepth)
        For Campo = 1 To CampX
            ' Column c of each source starts after (c + offset - 1) * CampDepth samples, which
            ' matches the sweep-by-sweep layout written by GetData.
            IdCampo = (Campo + IdSweepMinF - 1) * CampDepth
            IdCampo2 = (Campo + IdSweepMin2F - 1) * CampDepth
            For IdSample = 1 To CampDepth
                IdCampo = IdCampo + 1
                IdCampo2 = IdCampo2 + 1
                j = j + 1
                J2Buffer(j) = MyVar.CFusion1(IdSample) * TmpJ2Buffer(IdCampo) + _
                            MyVar.CFusion2(IdSample) * TmpJ2Buffer2(IdCampo2)

            Next

        Next
    End Sub
    ''' <summary>
    ''' Extracts one channel's B-scan between XMin and XMax. XMin and XMax are snapped to the sweep
    ''' grid and returned through the same arguments. Depth and J2Buffer hold CampX columns of
    ''' CampDepth samples each, stored column after column. Nothing is resized when the channel Id
    ''' exceeds the channel count, when there are no scans, or when the sweep range is empty.
    ''' </summary>
    Public Sub GetBscan(ByVal IdChannel As Integer, _
                        ByRef XMin As Single, _
                        ByRef XMax As Single, _
                        ByVal DepthMin As Single, _
                        ByVal DepthMax As Single, _
                        ByRef CampX As Integer, _
                        ByRef CampDepth As Integer, _
                        ByRef Depth() As Single, _
                        ByRef J2Buffer() As Short)


        Dim IdSweep1 As Integer
        Dim IdSweep2 As Integer
        Dim Campo As Integer
        Dim IdSample As Integer
        Dim IdSample1 As Integer
        Dim IdSample2 As Integer
        Static OldIdSweepMax(256) As Integer
        Dim LongTimeFirstSweep As Long

        '****** Calcoliamo gli IdSWeep1 e 2 ********
        If SystemConfig.Channels.Count < IdChannel OrElse _
                 NScans = 0 Then Exit Sub
        ' The tenth of a cell is subtracted before rounding to the nearest integer, which pulls
        ' borderline X values toward the lower sweep. For example, with XOffset 0 and XCell 0.02,
        ' an XMin of 0.41 gives 21.4 and so sweep 21, where 21.5 would have rounded to 22. The
        ' result is clamped between 1 and the newest scan's last sweep.
        IdSweep1 = Math.Max((XMin - XOffset(IdChannel) - XCell(IdChannel) / 10) / XCell(IdChannel) + 1, 1)
        IdSweep1 = Math.Min(IdSweep1, MyScans(NScans).Channels(IdChannel).IdSweepMax)
        ' When the new start equals the end sweep from the previous call for this channel, it is
        ' moved up by one. Back-to-back windows therefore do not return the boundary sweep twice.
        If IdSweep1 = OldIdSweepMax(IdChannel) Then
            IdSweep1 = IdSweep1 + 1
        End If
        IdSweep2 = Math.Max((XMax - XOffset(IdChannel) - XCell(IdChannel) / 10) / XCell(IdChannel) + 1, 1)
        IdSweep2 = Math.Min(IdSweep2, MyScans(NScans).Channels(IdChannel).IdSweepMax)
        OldIdSweepMax(IdChannel) = IdSweep2

        ' Snaps the window to whole cells, with XMax at the far edge of the last cell. For
        ' example, sweeps 21 to 30 with XOffset 0 and XCell 0.02 give 0.40 to 0.60.
        XMin = (IdSweep1 - 1) * XCell(IdChannel) + XOffset(IdChannel)
        XMax = (IdSweep2 - IdSweep1 + 1) * XCell(IdChannel) + XMin
        If IdSweep2 < IdSweep1 Then Exit Sub

        ' ***** Calcoliamo gli Id_Sample ******

        IdSample1 = Math.Max((DepthMin / DepthCell(IdChannel) + 1), 1)
        ' Converts the depth limits to sample indexes. The first is kept within 1 to NSamplers,
        ' and the second within the first to NSamplers, so at least one sample is always returned.
        IdSample1 = Math.Min(IdSample1, NSamplers(IdChannel))
        IdSample2 = Math.Max((DepthMax / DepthCell(IdChannel) + 1), IdSample1)
        IdSample2 = Math.Min(IdSample2, NSamplers(IdChannel))

        CampX = IdSweep2 - IdSweep1 + 1
        CampDepth = IdSample2 - IdSample1 + 1

        ReDim Depth(CampDepth)

        ' Depth values are measured from the first returned sample, starting at 0 whatever
        ' IdSample1 is.
        For IdSample = 1 To CampDepth
            Depth(IdSample) = (IdSample - 1) * DepthCell(IdChannel)
        Next

        Campo = CampX * CampDepth
        ReDim J2Buffer(Campo)

        LongTimeFirstSweep = 0
        ' Synthesis type 0 copies raw samples, starting at buffer slot 1.
        GetData(0, _
                IdChannel, _
                LongTimeFirstSweep, _
                IdSweep1, _
                IdSweep2, _
                IdSample1, _
                IdSample2, _
                J2Buffer)

    End Sub

    ''' <summary>
    ''' ChannelIndex is used directly as a channel Id in the tables. CampX reports the newest scan's
    ''' last sweep for that channel, or 0 before any sweep exists.
    ''' </summary>
    Public Sub GetBscanInfo(ByVal ChannelIndex As Integer, _
                            ByRef CampX As Integer, _
                            ByRef XMin As Single, _
                            ByRef X_Cell As Single, _
                            ByRef CampDepth As Integer, _
                            ByRef DepthMin As Single, _
                            ByRef Depth_Cell As Single _
                            )

        XMin = XOffset(ChannelIndex)
        X_Cell = XCell(ChannelIndex)
        CampX = 0
        If LastScan IsNot Nothing Then
            CampX = LastScan.Channels(ChannelIndex).IdSweepMax
        End If
        CampDepth = NSamplers(ChannelIndex)
        DepthMin = 0
        Depth_Cell = DepthCell(ChannelIndex)
    End Sub
    ''' <summary>
    ''' Returns the grid X of a sweep when some scan holds it, and 0 otherwise.
    ''' </summary>
    Private Function GetX(ByVal IdChannel, ByVal IdSweep) As Single
        Dim IdScan As Integer
        GetX = 0
        For IdScan = 1 To NScans
            If (IdSweep >= MyScans(IdScan).Channels(IdChannel).IdSweepMin And _
                IdSweep <= MyScans(IdScan).Channels(IdChannel).IdSweepMax) Then
                GetX = (IdSweep - 1) * XCell(IdChannel) + XOffset(IdChannel)
            End If
        Next
    End Function
    ''' <summary>
    ''' LastScan must already exist, because it is dereferenced without a check. For example, with
    ''' XOffset 0.5 and XCell 0.02, sweep 11 maps to X 0.7.
    ''' </summary>
    Public Function GetXFromSweep(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByRef X As Single) As Boolean

        GetXFromSweep = False
        If IdSweep > 0 And _
            IdSweep <= LastScan.Channels(IdChannel).IdSweepMax And _
            LastScan.Channels(IdChannel).CampX > 0 Then
            GetXFromSweep = True
            X = XOffset(IdChannel) + (IdSweep - 1) * XCell(IdChannel)

        End If
    End Function
    ''' <summary>
    ''' Inverse of GetXFromSweep, using nearest-integer rounding: X 0.7 maps back to sweep 11. An
    ''' out-of-range result is reset to 0. When no scan exists, IdSweep is left untouched and the
    ''' result is False.
    ''' </summary>
    Public Function GetSweepFromX(ByVal IdChannel As Integer, ByVal X As Single, ByRef IdSweep As Integer) As Boolean

        GetSweepFromX = False
        If LastScan IsNot Nothing Then
            IdSweep = (X - XOffset(IdChannel)) / XCell(IdChannel) + 1
            If IdSweep > 0 And _
                IdSweep <= LastScan.Channels(IdChannel).IdSweepMax And _
                LastScan.Channels(IdChannel).CampX > 0 Then
                GetSweepFromX = True

            Else
                IdSweep = 0
            End If

        End If
    End Function
    ''' <summary>
    ''' Steps the caller through markers one pair at a time. The return value tells the caller which
    ''' marker to try next. A marker with no acquisition is skipped by returning IdMarker1 + 1. A
    ''' successful extraction, or markers that lie past the swath, return the next acquiring marker
    ''' so the caller advances. Other failures return IdMarker1 so the same pair can be retried once
    ''' more data arrives.
    ''' </summary>
    Public Function GetCscan(ByVal Polarization As String, _
                             ByVal Freq_MHz As Integer, _
                             ByVal SynthType As Integer, _
                             ByRef IdMarker1 As Integer, _
                             ByVal DepthMin As Single, _
                             ByVal DepthMax As Single, _
                             ByRef Camp_X As Integer, _
                             ByRef J2Buffer() As Short) As Integer

        ' Ritorna l'indice del prossimo marker su cui effettuare l'estrazione

        If MySwath.TrajectoryManager.Points(IdMarker1).DataAcquiring = False Then
            GetCscan = IdMarker1 + 1
            Camp_X = 0
        Else
            If IdMarker1 >= MySwath.TrajectoryManager.NMarkers Then
                GetCscan = IdMarker1
                Camp_X = 0
            Else
                Dim IdMarker2 As Integer


                IdMarker2 = IdMarker1 + 1
                ' Searches forward for the next marker with DataAcquiring set. The search stops at
                ' NMarkers, and the check that follows rejects the marker it stops on if that one
                ' is not acquiring.
                While Not (MySwath.TrajectoryManager.Points(IdMarker2).DataAcquiring) And IdMarker2 < MySwath.TrajectoryManager.NMarkers
                    IdMarker2 = IdMarker2 + 1
                End While

                If MySwath.TrajectoryManager.Points(IdMarker2).DataAcquiring Then

                    If GetCscan(Polarization, Freq_MHz, SynthType, IdMarker1, IdMarker2, DepthMin, DepthMax, Camp_X, J2Buffer) = 0 Then
                        GetCscan = IdMarker2
                    Else
                        GetCscan = IdMarker1
                        Camp_X = 0
                    End If

                Else
                    GetCscan = IdMarker1
                    Camp_X = 0
                End If


            End If

        End If
    End Function

    ''' <summary>
    ''' Builds a C-scan between two markers. It produces one row per channel of the array matching
    ''' the frequency and polarization, and one column per sweep of the reference channel between
    ''' the marker times. Returns 0 on success, including the case where the markers lie beyond the
    ''' swath (then Camp_X is 0), and -1 otherwise.
    ''' </summary>
    Public Function GetCscan(ByVal Polarization As String, _
                             ByVal Freq_MHz As Integer, _
                             ByVal SynthType As Integer, _
                             ByVal IdMarker1 As Integer, _
                             ByVal IdMarker2 As Integer, _
                             ByVal DepthMin As Single, _
                             ByVal DepthMax As Single, _
                             ByRef Camp_X As Integer, _
                             ByRef J2Buffer() As Short) As Integer


        ' Data una coppia di markers la funzione GetCscan provvede
        ' a riempire la matrice J2Buffer con il C-Scan delle
        ' sweeps comprese fra i due markers

        Dim Campo, IdCempo As Integer
        Dim MyChannelArray As GPR_SYSTEM_ChannelArray
        Dim ChannelArrayIndex As Integer
        Dim IdSweepMin, IdSweepMax As Integer
        Dim IdSample1, IdSample2, IdChannel As Integer
        Dim IdChannel2 As Integer
        Dim IdSweep1, IdSweep2 As Integer


        Dim Ch_Index As Integer

        Dim LongJ As Long
        LastMarker1 = IdMarker1
        LastMarker2 = IdMarker2
        GetCscan = -1
        Camp_X = 0

        If NScans = 0 Then Exit Function
        ' IdMarker1 must lie in 1..NMarkers-1 and IdMarker2 in 1..NMarkers.
        If (Not IdMarker1 > 0) Or (Not (IdMarker1 < MySwath.TrajectoryManager.NMarkers)) Then Exit Function
        If (Not (IdMarker2 > 0)) Or (Not IdMarker2 <= MySwath.TrajectoryManager.NMarkers) Then Exit Function

        ' Falls back to the first channel array when nothing matches. If several arrays match, the
        ' last one wins.
        MyChannelArray = SystemConfig.ChannelsArray(0)
        For ChannelArrayIndex = 0 To SystemConfig.ChannelsArray.Count - 1
            If SystemConfig.ChannelsArray(ChannelArrayIndex).Freq_MHz = Freq_MHz _
                    And SystemConfig.ChannelsArray(ChannelArrayIndex).Polarization = Polarization Then
                MyChannelArray = SystemConfig.ChannelsArray(ChannelArrayIndex)
            End If
        Next


        LongJ = 0
        ' The last channel of the array is the reference. Its depth grid sets the sample range,
        ' and its time stamps set the sweep range used for every row.
        IdChannel2 = MyChannelArray.Channels(MyChannelArray.Channels.Count - 1).Id
        IdSample1 = Math.Max((DepthMin / DepthCell(IdChannel2) + 1), 1)
        IdSample1 = Math.Min(IdSample1, NSamplers(IdChannel2))
        ' The upper index is clamped to at least 1 rather than to IdSample1, so an inverted depth
        ' range has to be rejected explicitly afterwards.
        IdSample2 = Math.Max((DepthMax / DepthCell(IdChannel2) + 1), 1)
        IdSample2 = Math.Min(IdSample2, NSamplers(IdChannel2))
        If IdSample2 < IdSample1 Then Exit Function

        Select Case GetSWeepMinMax(IdChannel2, IdMarker1, IdMarker2, IdSweepMin, IdSweepMax)
            Case 0
                GetCscan = 0

                Camp_X = IdSweepMax - IdSweepMin + 1
                ' Remembers the X of the first and last reference sweep, so GetTimeStamps can
                ' reuse them for the same marker pair.
                LastX1 = XOffset(IdChannel2) + (IdSweepMin - 1) * XCell(IdChannel2) : LastX2 = LastX1 + (Camp_X - 1) * XCell(IdChannel2)
                Campo = Camp_X * MyChannelArray.Channels.Count
                ReDim J2Buffer(Campo)
                For IdCempo = 1 To Campo
                    J2Buffer(IdCempo) = 0
                Next


                For Ch_Index = 0 To MyChannelArray.Channels.Count - 1
                    IdChannel = MyChannelArray.Channels(Ch_Index).Id
                    ' Shifts the reference sweep range so that each channel reads the sweeps at
                    ' the same X positions.
                    GetSweepAB(IdChannel2, IdSweepMin, IdSweepMax, IdChannel, IdSweep1, IdSweep2)

                    ' The buffer is laid out channel by channel: the row for position Ch_Index
                    ' starts after Ch_Index * Camp_X values. The offset is reset for each channel,
                    ' because GetLayerMax advances it.
                    LongJ = Ch_Index * Camp_X

                    If IdSweep2 > 0 Then

                        Call GetLayerMax(IdChannel, _
                                         IdSweep1, _
                                         IdSweep2, _
                                         IdSample1, _
                                         IdSample2, _
                                         LongJ, _
                                         J2Buffer)
                    End If
                Next


            Case -1
                GetCscan = -1
                Camp_X = 0


            Case 1

                GetCscan = 0
                Camp_X = 0

        End Select

    End Function 'DXI_Swath.GetCScan
    ''' <summary>
    ''' Converts a reference-channel sweep range into another channel's range at the same X
    ''' positions, by subtracting the start-offset difference measured in reference cells. For
    ''' example, offsets 0.5 and 0.6 with 0.02 cells give a shift of 5, so sweeps 100 to 150 become
    ''' 95 to 145. This assumes both channels share the reference cell size.
    ''' </summary>
    Private Sub GetSweepAB(ByVal IdChannel0 As Integer, _
                           ByVal IdSweep1 As Integer, _
                           ByVal IdSweep2 As Integer, _
                           ByVal IdChannel As Integer, _
                           ByRef IdSWeepA As Integer, _
                           ByRef IdSweepB As Integer)
        Dim JMin As Integer


        JMin = ((XOffset(IdChannel) - XOffset(IdChannel0)) / XCell(IdChannel0))
        IdSWeepA = IdSweep1 - JMin
        IdSweepB = IdSweep2 - JMin

    End Sub

    ''' <summary>
    ''' Finds the sweeps whose LongTime lies in [Marker1, Marker2). It returns 0 for a valid range,
    ''' 1 when sweeps at or after Marker2 exist but none fall in the range, and -1 when Marker2 has
    ''' not yet been reached. For example, LongTimes of 100, 110, 120 and 130 with markers at 105
    ''' and 125 give sweeps 2 to 3.
    ''' </summary>
    Private Function GetSWeepMinMax(ByVal IdChannel As Integer, _
                                    ByRef IdMarker1 As Integer, _
                                    ByRef IdMarker2 As Integer, _
                                    ByRef IdSweep1 As Integer, _
                                    ByRef IdSweep2 As Integer) As Integer
        Static MinIdMarker1 As Integer = 0
        Static LastIdSweep2 As Integer = 0
        Dim IdSweepTmp As Integer
        Dim JJ As Integer
        Dim Marker1, Marker2 As Marker
        Dim OutMarkers As Boolean = False

        GetSWeepMinMax = -1
        Marker1 = MySwath.TrajectoryManager.Points(IdMarker1)
        Marker2 = MySwath.TrajectoryManager.Points(IdMarker2)
        IdSweep1 = 0
        IdSweep2 = 0

        For IdSweepTmp = 1 To IdSweepMax(IdChannel)

            If (MySwath.MyTimeStamp(IdChannel).LongTime(IdSweepTmp) >= Marker1.LongTime And _
                MySwath.MyTimeStamp(IdChannel).LongTime(IdSweepTmp) < Marker2.LongTime) And IdSweep1 = 0 Then
                IdSweep1 = IdSweepTmp
            End If
            ' The first sweep at or after Marker2 closes the range one sweep earlier. It also
            ' marks Marker2 as reached.
            If MySwath.MyTimeStamp(IdChannel).LongTime(IdSweepTmp) >= Marker2.LongTime And IdSweep2 = 0 Then
                IdSweep2 = IdSweepTmp - 1
                OutMarkers = True
            End If
        Next ' IdSweepTmp

        If (IdSweep1 > 0 And IdSweep2 >= IdSweep1) Then
            GetSWeepMinMax = 0
            ' Logs each new marker pair only once, since the static MinIdMarker1 only grows.
            ' Sweeps between the previous logged range and this one are logged as lost, and each
            ' kept sweep is logged with its time gap to the sweep before it.
            If IdMarker1 > MinIdMarker1 Then
                Dim k As Integer
                k = IdSweep1 - LastIdSweep2
                Utility.ACQlog(False, "X ----------------------------------------------------")
                Utility.ACQlog(False, "XMKr: " & CStr(IdMarker1) & "  LongTime: " & Marker1.LongTime)
                Utility.ACQlog(False, "XMKr: " & CStr(IdMarker2) & "  LongTime: " & CStr(Marker2.LongTime) & "    Diff: " & CStr(Marker2.LongTime - Marker1.LongTime))
                For JJ = LastIdSweep2 + 1 To IdSweep1 - 1
                    Utility.ACQlog(False, "X-LOST-Sweep: " & CStr(JJ) & "  LongTime: " & CStr(MySwath.MyTimeStamp(IdChannel).LongTime(JJ)))
                Next
                For JJ = IdSweep1 To IdSweep2
                    Utility.ACQlog(False, "XSweep: " & CStr(JJ) & "  LongTime: " & CStr(MySwath.MyTimeStamp(IdChannel).LongTime(JJ)) & "    Diff: " & CStr(MySwath.MyTimeStamp(IdChannel).LongTime(JJ) - MySwath.MyTimeStamp(IdChannel).LongTime(JJ - 1)))
                Next
                LastIdSweep2 = IdSweep2
                MinIdMarker1 = IdMarker1
            End If
        ElseIf OutMarkers Then
            GetSWeepMinMax = 1 ' Marker Esterni alla Swath
        End If

    End Function ' DXI_Swath.GetSWeepMinMax
    ''' <summary>
    ''' Fills TimeStamp with one entry per column for a marker interval of channel array IdArray,
    ''' counted from 1. It uses the array channel with the smallest start offset. When the pair
    ''' matches the last GetCscan call, that call's X range is reused. Otherwise the range comes
    ''' from the marker times.
    ''' </summary>
    Public Sub GetTimeStamps(ByVal IdArray As Integer, _
                          ByVal IdMarker1 As Integer, _
                          ByVal IdMarker2 As Integer, _
                          ByRef CampX As Integer, _
                          ByRef TimeStamp() As Double)


        Dim ChannelArrayIndex As Integer
        Dim Campo As Integer
        Dim MyChannelArray As GPR_SYSTEM_ChannelArray = SystemConfig.ChannelsArray(IdArray - 1)
        Dim IdChannel0 As Integer = CType(MyChannelArray.Channels(0).Id, Integer)
        Dim x1, x2 As Single ' Ascissa iniziale e finale dell intervallo
        Dim IdSweep_Min As Integer

        ' Picks the channel whose Xs is smallest, so the interval is measured from the channel
        ' that starts first.
        For ChannelArrayIndex = 1 To MyChannelArray.Channels.Count - 1
            If XOffset(IdChannel0) > MyChannelArray.Channels(ChannelArrayIndex).Xs Then
                IdChannel0 = CType(MyChannelArray.Channels(ChannelArrayIndex).Id, Integer)
            End If
        Next
        If IdMarker1 = LastMarker1 And IdMarker2 = LastMarker2 Then
            x1 = LastX1 : x2 = LastX2
        Else
            ' Taking 0.0001 off the end time leaves out the sweep stamped exactly at the second
            ' marker.
            Call GetInterval(IdChannel0, MySwath.TrajectoryManager.Points(IdMarker1).Time, _
                 MySwath.TrajectoryManager.Points(IdMarker2).Time - 0.0001, x1, x2)
        End If

        ' Counts both ends: for example, X values 0.40 to 0.60 with 0.02 cells give 11 entries.
        ' IdSweep_Min is the zero-based sweep offset, so entry c takes the time stamp of sweep c +
        ' IdSweep_Min. When x1 lies before the channel start, the entries are left at zero.
        CampX = (x2 - x1) / XCell(IdChannel0) + 1
        ReDim TimeStamp(CampX)
        IdSweep_Min = (x1 - XOffset(IdChannel0)) / XCell(IdChannel0)
        If IdSweep_Min >= 0 Then ' Gestione disallineamento delle "X"
            For Campo = 1 To CampX
                TimeStamp(Campo) = MySwath.MyTimeStamp(IdChannel0).TimeStamp(Campo + IdSweep_Min)
            Next
        End If

    End Sub

    ''' <summary>
    ''' True only when every channel of the array has sweeps strictly past the sweep at X. An array
    ''' with no channels gives True. LastScan must already exist.
    ''' </summary>
    Private Function CheckSweepAfterX(ByVal X As Single, ByVal ChannelArray As GPR_SYSTEM_ChannelArray) As Boolean
        Dim CanaleIndex As Integer
        Dim IdCanale As Integer
        Dim IdSWeep As Integer
        CheckSweepAfterX = True
        For CanaleIndex = 0 To ChannelArray.Channels.Count - 1
            IdCanale = ChannelArray.Channels(CanaleIndex).Id
            IdSWeep = (X - XOffset(IdCanale)) / XCell(IdCanale) + 1
            CheckSweepAfterX = CheckSweepAfterX And LastScan.Channels(IdCanale).IdSweepMax > IdSWeep
        Next
    End Function

    ''' <summary>
    ''' Turns the sweep range found for the two time stamps into grid X values. A range exactly one
    ''' step wide is widened to two, so sweeps 10 and 11 become 10 to 12. The returned flag is the
    ''' sweep overload's result.
    ''' </summary>
    Public Function GetInterval(ByVal IdChannel As Integer, _
                                 ByVal TimeStamp1 As Double, _
                                 ByVal TimeStamp2 As Double, _
                                 ByRef X1 As Single, _
                                 ByRef X2 As Single) As Boolean

        ' Funzione che ricava le coordinate X "X1" e X "X2" a partire
        ' da due time stamp "TimeStamp1" e "TimeStamp2"

        ' La funzione restituce un valore booleano TRUE se i due
        ' time stamps individuano una serie di sweeps valide e consecutive
        Dim IdSWeep1, IdSweep2 As Integer

        GetInterval = GetInterval(IdChannel, TimeStamp1, TimeStamp2, IdSWeep1, IdSweep2)

        If (IdSweep2 - IdSWeep1) = 1 Then
            IdSweep2 = IdSWeep1 + 2
        End If
        X1 = (IdSWeep1 - 1) * XCell(IdChannel) + XOffset(IdChannel)
        X2 = (IdSweep2 - 1) * XCell(IdChannel) + XOffset(IdChannel)


    End Function

    ''' <summary>
    ''' Picks the sweep whose time stamp is nearest to each bound, then moves each choice inward
    ''' when it falls outside by more than 0.0001. For example, stamps 1.00, 1.10, 1.20 and 1.30
    ''' with bounds 1.04 and 1.26 first give sweeps 1 and 4, then 2 and 3. Time stamps more than
    ''' 10000000 from a bound never match.
    ''' </summary>
    Public Function GetInterval(ByVal IdChannel As Integer, _
                            ByVal TimeStamp1 As Double, _
                            ByVal TimeStamp2 As Double, _
                            ByRef IdSWeep1 As Integer, _
                            ByRef IdSweep2 As Integer) As Boolean

        ' Funzione che ricava gli IdSweeps "IdSWeep1" e "IdSweep2" a
        ' partire da due time stamps "TimeStamp1" e "TimeStamp2"

        ' La funzione restituce un valore booleano TRUE se i due
        ' time stamps individuano una serie di sweeps valide e consecutive

        Dim IdSwTmp As Integer
        Dim Temp As Double
        Dim DeltaTime As Double

        IdSWeep1 = 1000000000
        IdSweep2 = -IdSWeep1
        GetInterval = False
        DeltaTime = 10000000

        IdSWeep1 = 0
        ' Strict < keeps the earlier sweep when two stamps are equally near.
        For IdSwTmp = 1 To IdSweepMax(IdChannel)
            Temp = Math.Abs(MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSwTmp) - TimeStamp1)

            If Temp < DeltaTime Then
                IdSWeep1 = IdSwTmp
                DeltaTime = Temp
            End If

        Next


        If IdSWeep1 Then
            ' When the start moves past the channel's last sweep, the second search does not run.
            ' IdSweep2 then stays 0 and the result is False.
            If MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSWeep1) < TimeStamp1 - 0.0001 Then IdSWeep1 = IdSWeep1 + 1
            DeltaTime = 10000000
            IdSweep2 = 0
            For IdSwTmp = IdSWeep1 To IdSweepMax(IdChannel)
                Temp = Math.Abs(MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSwTmp) - TimeStamp2)

                If Temp < DeltaTime Then
                    IdSweep2 = IdSwTmp
                    DeltaTime = Temp
                End If

            Next

            If IdSweep2 Then

                If MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSweep2) > TimeStamp2 + 0.0001 Then IdSweep2 = IdSweep2 - 1
                If IdSweep2 < IdSWeep1 Then IdSweep2 = IdSWeep1
                If IdSweep2 < IdSWeep1 Then IdSweep2 = IdSWeep1

                ' True only when the channel has already acquired up to the end sweep's X, within
                ' 0.001, and the range spans fewer than 64000 sweeps.
                GetInterval = CurrentX(IdChannel) > GetX(IdChannel, IdSweep2) - 0.001

                GetInterval = GetInterval And Math.Abs(IdSweep2 - IdSWeep1) < 64000

            End If
        End If
    End Function

    ''' <summary>
    ''' Builds a transverse slice at X. It takes one column of samples per channel of the matching
    ''' array, stored channel by channel, each block CampDepth long. It needs more than one channel,
    ''' and at least half of them must hold a sweep at X: with 5 channels, 3 are needed because 5 /
    ''' 2 is 2.5. Channels without a sweep there return zeros, because GetData clears samples that
    ''' no scan covers.
    ''' </summary>
    Public Function GetTscan(ByVal Polarization As String, _
                             ByVal Freq_MHz As Integer, _
                             ByVal X As Single, _
                             ByVal DepthMin As Single, _
                             ByVal DepthMax As Single, _
                             ByRef Camp_X As Integer, _
                             ByRef CampDepth As Integer, _
                             ByRef Depth() As Single, _
                             ByRef J2Buffer() As Short) As Boolean

        ' Scrive nella matrice J2Buffer una T-Scan di tutti i canali di una
        ' polarizzazione fra le profondita' DepthMin e DepthMax relativa ad
        ' una coordinata trasversale X

        Dim CanaleIndex As Integer
        Dim IdChannel As Integer
        Dim IdSweep As Integer
        Dim MyChannelArray As GPR_SYSTEM_ChannelArray
        Dim IdSampleMin As Integer
        Dim IdSampleMax As Integer
        Dim IdOffsetChannel As Long
        Dim Campo As Integer
        Dim IdSweepAtX As Integer

        MyChannelArray = SystemConfig.ChannelsArray(0)

        GetTscan = False

        If Not (IsNothing(LastScan)) Then

            Camp_X = 0
            CampDepth = 0
            If NScans Then

                For CanaleIndex = 0 To SystemConfig.ChannelsArray.Count - 1
                    If SystemConfig.ChannelsArray(CanaleIndex).Freq_MHz = Freq_MHz _
                            And SystemConfig.ChannelsArray(CanaleIndex).Polarization = Polarization Then

                        MyChannelArray = SystemConfig.ChannelsArray(CanaleIndex)
                        GetTscan = MyChannelArray.Channels.Count > 1
                    End If
                Next
                If GetTscan Then

                    GetTscan = False
                    For Campo = 0 To MyChannelArray.Channels.Count - 1
                        IdChannel = MyChannelArray.Channels(Campo).Id

                        ' The nearest sweep to X for this channel, using the same rounding as
                        ' GetSweepFromX.
                        IdSweepAtX = (X - XOffset(IdChannel)) / XCell(IdChannel) + 1 ' Id_Sweep del canale all ordinata minima

                        If IdSweepAtX >= 1 And IdSweepAtX <= LastScan.Channels(IdChannel).IdSweepMax Then


                            Camp_X = Camp_X + 1

                        End If
                    Next

                    GetTscan = Camp_X >= MyChannelArray.Channels.Count / 2

                    If GetTscan Then
                        IdChannel = MyChannelArray.Channels(0).Id
                        Camp_X = MyChannelArray.Channels.Count

                        ' The depth range comes from the first channel's tables. Unlike GetBscan,
                        ' the Depth values here are absolute, starting at (IdSampleMin - 1) *
                        ' DepthCell.
                        IdSampleMin = Math.Max((DepthMin / DepthCell(IdChannel) + 1), 1)
                        IdSampleMin = Math.Min(IdSampleMin, NSamplers(IdChannel))
                        IdSampleMax = Math.Max((DepthMax / DepthCell(IdChannel) + 1), IdSampleMin)
                        IdSampleMax = Math.Min(IdSampleMax, NSamplers(IdChannel))
                        CampDepth = IdSampleMax - IdSampleMin + 1

                        ReDim Depth(CampDepth)

                        For Campo = IdSampleMin To IdSampleMax

                            Depth(Campo - IdSampleMin + 1) = (Campo - 1) * DepthCell(IdChannel)

                        Next

                        ReDim J2Buffer(Camp_X * CampDepth)

                        For CanaleIndex = 0 To MyChannelArray.Channels.Count - 1

                            ' Each channel's block starts after CanaleIndex * CampDepth values.
                            ' GetData then writes from the next slot.
                            IdOffsetChannel = CanaleIndex * CampDepth

                            IdChannel = MyChannelArray.Channels(CanaleIndex).Id
                            IdSweep = (X - XOffset(IdChannel)) / XCell(IdChannel) + 1

                            GetData(0, _
                                    IdChannel, _
                                    IdOffsetChannel, _
                                    IdSweep, _
                                    IdSweep, _
                                    IdSampleMin, _
                                    IdSampleMax, _
                                    J2Buffer)
                        Next

                    Else
                        Camp_X = 0
                    End If
                End If
            End If
        End If
    End Function


    ''' <summary>
    ''' A channel Id of 0 asks for the span of CurrentX over all configured channels. A channel that
    ''' has had no sweep still holds -10000000, which pulls XMin down. Before any scan exists, both
    ''' values are -100.
    ''' </summary>
    Public Sub GetCurrentX(ByVal IdChannel As Integer, ByRef XMin As Single, ByRef XMax As Single)
        Dim CampioneX As Single
        Dim Campo As Integer
        If NScans > 0 Then
            If IdChannel = 0 Then

                XMax = CurrentX(SystemConfig.Channels(0).Id)
                XMin = XMax
                For Campo = 1 To SystemConfig.Channels.Count - 1
                    CampioneX = CurrentX(SystemConfig.Channels(Campo).Id)
                    If XMax < CampioneX Then XMax = CampioneX
                    If XMin > CampioneX Then XMin = CampioneX
                Next
            Else
                XMax = CurrentX(IdChannel)
                XMin = XMax
            End If

        Else
            XMax = -100
            XMin = XMax
        End If

    End Sub
    ''' <summary>
    ''' Reads one sample by asking every scan in turn. The value left after the last scan's call is
    ''' returned, and it stays 0 when there are no scans.
    ''' </summary>
    Public Function GetValue(ByVal IdChannel As Integer, _
                             ByVal IdSweep As Integer, _
                             ByVal IdSample As Integer) _
                             As Short
        Dim J2Buffer(2) As Short
        Dim Campo As Integer

        GetValue = 0

        For Campo = 1 To NScans
            MyScans(Campo).GetData(IdChannel, IdSweep, IdSample, IdSample, 0, J2Buffer)
            GetValue = J2Buffer(1)
        Next

    End Function
    Public Function GetTimeStamp(ByVal IdChannel As Integer, _
                                 ByVal TCoord As Single) As Double

        Dim IdSweep As Integer
        Dim DeltaTime As Double
        Dim XOld As Single
        Dim TimeStampTmp As Double
        ' Rounds TCoord to the nearest sweep, then interpolates linearly toward the next sweep's
        ' time stamp. For example, with XOffset 0 and XCell 0.02, a TCoord of 0.405 gives sweep 21
        ' at X 0.40. With stamps 2.0 and 2.1 the result is 2.025. When rounding goes up, the
        ' fraction is negative.
        IdSweep = ((TCoord - XOffset(IdChannel)) / XCell(IdChannel) + 1)

        DeltaTime = 0

        ' At the last sweep there is no next stamp, so DeltaTime stays 0 and the sweep's own stamp
        ' is returned.
        If IdSweep < IdSweepMax(IdChannel) Then
            DeltaTime = MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSweep + 1) - MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSweep)
        End If
        XOld = (IdSweep - 1) * XCell(IdChannel) + XOffset(IdChannel)
        If IdSweep < IdSweepMin(IdChannel) Or IdSweep > IdSweepMax(IdChannel) Then
            GetTimeStamp = 0

        Else
            TimeStampTmp = MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSweep)
            GetTimeStamp = TimeStampTmp + DeltaTime * (TCoord - XOld) / XCell(IdChannel)

        End If
    End Function

    Public Function GetSweepsBetweenTimes(ByVal IdChannel As Integer, _
                                          ByVal TimeStamp1 As Double, _
                                          ByVal TimeStamp2 As Double) As Integer

        Dim IdSweep As Integer

        GetSweepsBetweenTimes = 0
        ' Counts sweeps with TimeStamp1 <= stamp < TimeStamp2, so a sweep exactly on the upper
        ' bound goes into the next interval.
        For IdSweep = IdSweepMin(IdChannel) To IdSweepMax(IdChannel)

            If MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSweep) >= TimeStamp1 And _
                MySwath.MyTimeStamp(IdChannel).TimeStamp(IdSweep) < TimeStamp2 Then
                GetSweepsBetweenTimes = GetSweepsBetweenTimes + 1

            End If

        Next


    End Function

    ''' <summary>
    ''' Scans every sweep and keeps the highest Id whose LongTime is below the limit. It returns 0
    ''' when none is.
    ''' </summary>
    Public Function GetTheLastIdSweeepBefore(ByVal LongTime As Long, ByVal IdChannel As Integer) As Integer
        Dim IdSweep As Integer

        For IdSweep = 1 To IdSweepMax(IdChannel)

            If MySwath.MyTimeStamp(IdChannel).LongTime(IdSweep) < LongTime Then
                GetTheLastIdSweeepBefore = IdSweep

            End If

        Next

    End Function

    ''' <summary>
    ''' Returns the raw counter difference stored by AddSweep, not the scaled time passed to the
    ''' scans.
    ''' </summary>
    Public Function GetLongTimeStamp(ByVal IdChannel As Integer, ByVal IdSweep As Integer) As Long
        GetLongTimeStamp = MySwath.MyTimeStamp(IdChannel).LongTime(IdSweep)
    End Function
End Class
