''' <summary>
''' Gathers sweeps from several channels into one in-memory byte buffer and writes them out as
''' numbered .scan files, each a header followed by the raw sweep records. Init must run first: it
''' sets the target folder, channel list, per-channel sample counts, sample width and processing
''' steps, and sizes the buffer. AddSweep appends one record per call and flushes through
''' WriteFileScan once MaxSweep sweeps are held. WriteEndAcq flushes a partial batch. WriteFileScan2
''' writes the same records behind a text-tagged header instead of the fixed binary one.
''' </summary>
Public Class DXI_Out
    ''' <summary>
    ''' Sweeps per file, and also the record count used to size DataBytes.
    ''' </summary>
    Const MaxSweep As Integer = 32000
    Dim SingleDataBytes As Short
    Dim SweepCounter As Integer = 0
    ''' <summary>
    ''' Next free index in DataBytes, which equals the number of bytes held for the current file.
    ''' </summary>
    Dim Pointer As Long = 0
    Dim ZonePath As String
    Dim IdSwath As Integer
    Dim IDScan As Integer
    Dim nChannels As Integer
    Dim IdChannel() As Integer
    ''' <summary>
    ''' These arrays are indexed by channel id, not by position, so ids must lie from 0 to 256. Only
    ''' Init resets IdSweepMin and IdSweepMax, so they span every file written since then.
    ''' </summary>
    Dim IdSweepMin(256) As Integer
    Dim IdSweepMax(256) As Integer
    Dim nSamplers(256) As Integer
    Dim DataBytes() As Byte
    Dim ConfigName As String
    Dim ProcessingSteps As New Collection

    Public Sub Init(ByVal Zone_Path As String _
               , ByVal n_Channels As Integer _
               , ByVal Id_Channel() As Integer _
               , ByVal n_Samplers() As Integer _
               , ByVal Single_DataBytes As Short _
               , ByVal Config_Name As String _
               , ByVal Id_Swath As Integer _
               , ByVal Id_Scan As Integer _
               , ByVal Processing_Steps As Collection)

        ZonePath = Zone_Path
        ' Drops one trailing backslash so that joining with "\" later gives exactly one separator.
        If Mid(ZonePath, Len(ZonePath), 1) = "\" Then ZonePath = Mid(ZonePath, 1, Len(ZonePath) - 1)

        ConfigName = Config_Name
        IdSwath = Id_Swath
        IDScan = Id_Scan
        SweepCounter = 0

        nChannels = n_Channels
        ReDim IdChannel(nChannels)
        ' Id_Channel and n_Samplers are read from index 1, so the caller's element 0 is ignored.
        For ICH = 1 To nChannels
            IdChannel(ICH) = Id_Channel(ICH)
            nSamplers(IdChannel(ICH)) = n_Samplers(ICH)
            IdSweepMin(IdChannel(ICH)) = 0
            IdSweepMax(IdChannel(ICH)) = 0
        Next ICH
        SingleDataBytes = Single_DataBytes

        ' Each record has 12 header bytes (tag 2, channel 2, wheel 4, clock 4) plus up to 2 bytes
        ' per sample. For example, 512 samples gives 32000 * 1036 = 33,152,000 bytes. The size
        ' comes from channel id 1 only, so a full batch fits only if no channel has more samples
        ' than that one.
        Dim Max_DataBytes As Long = (MaxSweep * (nSamplers(1) * 2 + 12))

        ReDim DataBytes(Max_DataBytes)

        ' Copies the steps, so later adds or removes on the caller's Collection do not change what
        ' the headers list.
        ProcessingSteps.Clear()
        For IPRS = 1 To Processing_Steps.Count
            ProcessingSteps.Add(Processing_Steps(IPRS))
        Next IPRS
        Pointer = 0

    End Sub

    Dim ChannelBytes() As Byte
    Dim WheelBytes() As Byte
    Dim ClockBytes() As Byte
    Dim SampleBytes() As Byte
    Dim SweepTag() As Byte
    Dim HeaderBytes() As Byte
    Dim FieldBytes() As Byte
    Dim LongBytes() As Byte
    Dim ScanBytes() As Byte
    Dim ScanBytes2() As Byte

''' <summary>
''' Appends one sweep record at Pointer and returns the number of sweeps now held. It returns 0
''' right after the MaxSweep-th sweep, because that sweep forces a flush that resets the count.
''' </summary>
Public Function AddSweep(ByVal Interpolated As Boolean _
                    , ByVal IdChannel As Integer _
                    , ByVal IdSweep As Long _
                    , ByVal ClockCounter As Integer _
                    , ByVal WheelCounter As Integer _
                    , ByVal J2Buffer() As Short) As Integer

        AddSweep = 0
        If Interpolated Then
            SweepTag = System.Text.Encoding.Default.GetBytes("D1")
        Else
            SweepTag = System.Text.Encoding.Default.GetBytes("D0")
        End If

        ' The first nonzero sweep id seen for a channel becomes its minimum, and a sweep id of 0
        ' leaves the minimum open. The latest id always becomes the maximum, so the header range
        ' is only right if ids rise.
        If IdSweepMin(IdChannel) = 0 Then
            IdSweepMin(IdChannel) = IdSweep
        End If
        IdSweepMax(IdChannel) = IdSweep

        ChannelBytes = System.BitConverter.GetBytes(IdChannel)
        WheelBytes = System.BitConverter.GetBytes(WheelCounter)
        ClockBytes = System.BitConverter.GetBytes(ClockCounter)

        ' Only the low two bytes of the channel id are stored.
        DataBytes(Pointer) = SweepTag(0)
        DataBytes(Pointer + 1) = SweepTag(1)
        DataBytes(Pointer + 2) = ChannelBytes(0)
        DataBytes(Pointer + 3) = ChannelBytes(1)
        Pointer += 4
        If IdChannel = 1 Then IdChannel = 1
        For I = 0 To 3
            DataBytes(Pointer + I) = WheelBytes(I)
            DataBytes(Pointer + I + 4) = ClockBytes(I)
        Next I
        Pointer += 8
        ' J2Buffer is read from index 1 up to this channel's sample count. With SingleDataBytes =
        ' 1 only the low byte of each sample is kept, so 300 (0x012C) is stored as 0x2C.
        For [IS] = 1 To nSamplers(IdChannel)
            SampleBytes = System.BitConverter.GetBytes(J2Buffer([IS]))
            DataBytes(Pointer) = SampleBytes(0)
            If SingleDataBytes = 2 Then DataBytes(Pointer + 1) = SampleBytes(1)
            Pointer += SingleDataBytes
        Next [IS]
        SweepCounter += 1
        If SweepCounter = MaxSweep Then WriteFileScan()
        Return SweepCounter
    End Function
    Public Sub WriteFileScan()
        Dim I As Integer
        Dim J As Integer
        Dim File_Name As String
        Dim RawPro As String
        If ProcessingSteps.Count = 0 Then
            RawPro = "RAW_"
        Else
            RawPro = "PRC_"
        End If
        I = 1
        File_Name = ZonePath + "\" + RawPro + Mid(1000000 + I, 2) + ".scan"
        While My.Computer.FileSystem.FileExists(File_Name)
            I = I + 1
            File_Name = ZonePath + "\" + RawPro + Mid(1000000 + I, 2) + ".scan"
        End While

        ' The length is 282 + 14 per channel + 130 per step. With 2 channels and 1 step the bound
        ' is 439: the channel blocks fill 282 to 309 and the step fills 310 to 439.
        ReDim HeaderBytes(281 + nChannels * 14 + ProcessingSteps.Count * 130)

        LongBytes = System.Text.Encoding.Default.GetBytes("VH01")
        HeaderBytes(0) = LongBytes(0)
        HeaderBytes(1) = LongBytes(1)
        HeaderBytes(2) = LongBytes(2)
        HeaderBytes(3) = LongBytes(3)
        FieldBytes = System.Text.Encoding.Default.GetBytes("SW")
        HeaderBytes(4) = FieldBytes(0)
        HeaderBytes(5) = FieldBytes(1)
        ' Two-byte fields keep only the low 16 bits of the Integer values.
        FieldBytes = System.BitConverter.GetBytes(IdSwath)
        HeaderBytes(6) = FieldBytes(0)
        HeaderBytes(7) = FieldBytes(1)
        FieldBytes = System.Text.Encoding.Default.GetBytes("SC")
        HeaderBytes(8) = FieldBytes(0)
        HeaderBytes(9) = FieldBytes(1)
        FieldBytes = System.BitConverter.GetBytes(IDScan)
        HeaderBytes(10) = FieldBytes(0)
        HeaderBytes(11) = FieldBytes(1)
        FieldBytes = System.Text.Encoding.Default.GetBytes("CF")
        HeaderBytes(12) = FieldBytes(0)
        HeaderBytes(13) = FieldBytes(1)
        ' The config name fills bytes 14 to 269, one byte per character (the first byte of its
        ' Default encoding). It is cut off at 256 characters and padded with zeros.
        For I = 1 To 256
            If I <= Len(ConfigName) Then
                FieldBytes = System.Text.Encoding.Default.GetBytes(Mid(ConfigName, I, 1))
                HeaderBytes(13 + I) = FieldBytes(0)
            Else
                HeaderBytes(13 + I) = 0
            End If
        Next I
        FieldBytes = System.Text.Encoding.Default.GetBytes("TY")
        HeaderBytes(270) = FieldBytes(0)
        HeaderBytes(271) = FieldBytes(1)
        FieldBytes = System.BitConverter.GetBytes(SingleDataBytes)
        HeaderBytes(272) = FieldBytes(0)
        HeaderBytes(273) = FieldBytes(1)
        FieldBytes = System.Text.Encoding.Default.GetBytes("NC")
        HeaderBytes(274) = FieldBytes(0)
        HeaderBytes(275) = FieldBytes(1)
        FieldBytes = System.BitConverter.GetBytes(nChannels)
        HeaderBytes(276) = FieldBytes(0)
        HeaderBytes(277) = FieldBytes(1)
        FieldBytes = System.Text.Encoding.Default.GetBytes("NP")
        HeaderBytes(278) = FieldBytes(0)
        HeaderBytes(279) = FieldBytes(1)
        FieldBytes = System.BitConverter.GetBytes(ProcessingSteps.Count)
        HeaderBytes(280) = FieldBytes(0)
        HeaderBytes(281) = FieldBytes(1)
        Dim IP As Integer = 281
        ' Each channel adds 14 bytes: the tag, the id, the sample count, then the first and last
        ' sweep id at 4 bytes each.
        For I = 1 To nChannels
            FieldBytes = System.Text.Encoding.Default.GetBytes("CH")
            HeaderBytes(IP + 1) = FieldBytes(0)
            HeaderBytes(IP + 2) = FieldBytes(1)
            FieldBytes = System.BitConverter.GetBytes(IdChannel(I))
            HeaderBytes(IP + 3) = FieldBytes(0)
            HeaderBytes(IP + 4) = FieldBytes(1)
            FieldBytes = System.BitConverter.GetBytes(nSamplers(IdChannel(I)))
            HeaderBytes(IP + 5) = FieldBytes(0)
            HeaderBytes(IP + 6) = FieldBytes(1)
            LongBytes = System.BitConverter.GetBytes(IdSweepMin(IdChannel(I)))
            HeaderBytes(IP + 7) = LongBytes(0)
            HeaderBytes(IP + 8) = LongBytes(1)
            HeaderBytes(IP + 9) = LongBytes(2)
            HeaderBytes(IP + 10) = LongBytes(3)
            LongBytes = System.BitConverter.GetBytes(IdSweepMax(IdChannel(I)))
            HeaderBytes(IP + 11) = LongBytes(0)
            HeaderBytes(IP + 12) = LongBytes(1)
            HeaderBytes(IP + 13) = LongBytes(2)
            HeaderBytes(IP + 14) = LongBytes(3)
            IP = IP + 14
        Next I
        ' Each step adds 130 bytes: the tag plus its text in 128 zero-padded bytes, with any
        ' longer text cut off.
        For I = 1 To ProcessingSteps.Count
            FieldBytes = System.Text.Encoding.Default.GetBytes("PR")
            HeaderBytes(IP + 1) = FieldBytes(0)
            HeaderBytes(IP + 2) = FieldBytes(1)
            For J = 1 To 128
                If J <= Len(ProcessingSteps(I)) Then
                    FieldBytes = System.Text.Encoding.Default.GetBytes(Mid(ProcessingSteps(I), J, 1))
                    HeaderBytes(IP + 2 + J) = FieldBytes(0)
                Else
                    HeaderBytes(IP + 2 + J) = 0
                End If
            Next J
            IP = IP + 130
        Next I

        ' The header overwrites any file with that name. Only the Pointer bytes actually filled
        ' are then appended, not the whole DataBytes buffer.
        My.Computer.FileSystem.WriteAllBytes(File_Name, HeaderBytes, False)
        ReDim ScanBytes(Pointer - 1)
        For I = 0 To Pointer - 1
            ScanBytes(I) = DataBytes(I)
        Next I
        My.Computer.FileSystem.WriteAllBytes(File_Name, ScanBytes, True)

        ' The next file gets the next scan id. Resetting Pointer and SweepCounter makes AddSweep
        ' start a fresh batch at the start of the buffer.
        IDScan += 1

        Pointer = 0
        SweepCounter = 0

    End Sub
    Public Sub WriteEndAcq()
        ' Skips the flush when nothing is buffered, which would otherwise write a header with no
        ' records.
        If SweepCounter > 0 Then
            WriteFileScan()
        End If
    End Sub

    ''' <summary>
    ''' Uses the same naming, data copy and reset as WriteFileScan, but the header is text. Values
    ''' are tag pairs in decimal such as &lt;SW&gt;3, and &lt;DD&gt; ends the header just before the
    ''' binary records.
    ''' </summary>
    Public Sub WriteFileScan2()
        Dim I As Integer
        Dim RawPro As String
        If ProcessingSteps.Count = 0 Then
            RawPro = "RAW_"
        Else
            RawPro = "PRC_"
        End If
        I = 1
        Dim File_Name As String = ZonePath + "\" + RawPro + Mid(1000000 + I, 2) + ".scan"
        While My.Computer.FileSystem.FileExists(File_Name)
            I = I + 1
            File_Name = ZonePath + "\" + RawPro + Mid(1000000 + I, 2) + ".scan"
        End While

        Dim VHScan As String = "<VH>01"
        VHScan += "<SW>" + CStr(IdSwath)
        VHScan += "<SC>" + CStr(IDScan)
        VHScan += "<CF>" + ConfigName
        VHScan += "<TY>" + CStr(SingleDataBytes)
        VHScan += "<NC>" + CStr(nChannels)
        VHScan += "<NP>" + CStr(ProcessingSteps.Count)
        For I = 1 To nChannels
            VHScan += "<CH>" + CStr(IdChannel(I)) + "<NS>" + CStr(nSamplers(IdChannel(I))) _
                            + "<SI>" + CStr(IdSweepMin(IdChannel(I))) + "<SE>" + CStr(IdSweepMax(IdChannel(I)))
        Next I
        For I = 1 To ProcessingSteps.Count
            VHScan += "<PR>" + CStr(ProcessingSteps(I))
        Next I
        VHScan += "<DD>"

        My.Computer.FileSystem.WriteAllText(File_Name, VHScan, False)

        ReDim ScanBytes2(Pointer - 1)
        For I = 0 To Pointer - 1
            ScanBytes2(I) = DataBytes(I)
        Next I
        My.Computer.FileSystem.WriteAllBytes(File_Name, ScanBytes2, True)

        IDScan += 1

        Pointer = 0
        SweepCounter = 0

    End Sub
End Class
