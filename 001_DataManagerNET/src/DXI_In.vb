Imports System.IO
Imports System.Text
Public Class DXI_In
    ''' <summary>
    ''' Bytes per sample, from the "TY" header tag. GetSweep, GetSweepIndex and GetData handle
    ''' samples only when it is 2. The B-scan and C-scan readers use it as the per-sample stride
    ''' when they skip records.
    ''' </summary>
    Dim SingleDataBytes As Short
    Dim SweepCounter As Integer

    Dim Pointer As Long = 0
    ''' <summary>
    ''' Whole data file, held in memory by Load or ReLoad; every record reader below works on byte
    ''' offsets into this array.
    ''' </summary>
    Dim DataBytes() As Byte
    ''' <summary>
    ''' Length of DataBytes; the readers stop a record header, or a full record, short of it before
    ''' they touch any bytes.
    ''' </summary>
    Dim NRecMax As Long

    ''' <summary>
    ''' Set by ReadHeader so that StartDataRec + 2 is the first byte after the header, where the
    ''' first record starts. Load reads a header only while this is still 0.
    ''' </summary>
    Dim StartDataRec As Long
    Dim MyFileName As String = ""
    ''' <summary>
    ''' Largest channel id met in the header's "CH" entries; GetSweep decodes samples only for ids
    ''' from 1 to this value.
    ''' </summary>
    Dim MaxChannels As Integer = 0

    Public IdSwath As Integer
    Public IDScan As Integer
    ''' <summary>
    ''' Channel count from the "NC" tag. It sizes the header's channel block and the per-channel
    ''' arrays of GetCScan and GetBscanFromBuffer.
    ''' </summary>
    Public nChannels As Integer
    Public IdChannel() As Integer
    ''' <summary>
    ''' Per-channel tables, indexed directly by channel id from 0 to 256 and filled from "CH"
    ''' entries. ReadHeader never clears them, so ids absent from the current header keep the values
    ''' of an earlier header.
    ''' </summary>
    Public IdSweepMin(256) As Integer
    Public IdSweepMax(256) As Integer
    Public nSamplers(256) As Integer
    Public ConfigName As String
    ''' <summary>
    ''' Cleared by each ReadHeader, then given one 128-byte string per "PR" entry, in file order.
    ''' </summary>
    Public ProcessingSteps As New Collection
    ''' <summary>
    ''' Set by ReadHeader to the file whose header was read last. ReLoad re-reads this file, and
    ''' GetBscanFromBuffer overwrites it while listing files.
    ''' </summary>
    Public FileName As String
    ''' <summary>
    ''' Byte offset of the next record for GetSweepIndex and GetData. Load, ReLoad and ResetGetSweep
    ''' put it back at StartDataRec + 2, and GetSweep leaves it just past the record it read.
    ''' </summary>
    Public CurrentRec As Long
    ''' <summary>
    ''' When True, the next GetBscanFromBuffer call rebuilds its file list and its cache, then sets
    ''' this back to False.
    ''' </summary>
    Public ResetCache As Boolean = False

    Private Version As String

    ''' <summary>
    ''' Reads the fixed 282-byte header, then a block of channel and processing-step entries whose
    ''' size the fixed header announces. The shared fields are left describing this file, and the
    ''' stream is closed only after both parts are read.
    ''' </summary>
    Sub ReadHeader(ByVal File_Name As String)

        Dim FID As Integer
        Dim FromFile() As Byte
        Dim InfoFile As System.IO.FileStream
        Dim i As Integer
        Dim ActualStatus As String
        Dim Idc As Integer
        Dim IdS As Integer
        Dim nSweepSamples As Integer
        Dim Num_Proc As Integer

        Dim nDatabytes As Integer
        Dim Start As Long
        Dim pointer As Long


        FileName = File_Name
        InfoFile = File.OpenRead(FileName)

        ' An upper bound of 281 gives 282 bytes, indexes 0 to 281.
        ReDim FromFile(281)
        MaxChannels = 0

        i = 0
        While i <= 281
            FromFile(i) = InfoFile.ReadByte
            i = i + 1
        End While

        '   From Bytes 2-3: Dxi version
        Version = System.Text.Encoding.Default.GetString(FromFile, 2, 2)

        '   From byte 4 to byte 281
        '   It is repeated a group of 2 bytes "Code" and Data
        i = 4
        ' Each entry is a two-character code followed by a payload whose length depends on the
        ' code. An unknown code consumes only its own two bytes, so the scan moves on two bytes at
        ' a time until offset 281.
        While i < 281
            '   Bytes (2) = code, two characters
            ActualStatus = System.Text.Encoding.Default.GetString(FromFile, i, 2)
            i = i + 2
            Select Case ActualStatus
                Case "SW"
                    '   Id swath
                    IdSwath = System.BitConverter.ToInt16(FromFile, i)
                    i = i + 2
                Case "SC"
                    '   Id Scan
                    IDScan = System.BitConverter.ToInt16(FromFile, i)
                    i = i + 2
                Case "CF"
                    '   Name of the configuration
                    ConfigName = System.Text.Encoding.Default.GetString(FromFile, i, 256)
                    i = i + 256
                Case "TY"
                    '   Number of data bytes per sample
                    SingleDataBytes = System.BitConverter.ToInt16(FromFile, i)
                    i = i + 2

                Case "NC"
                    '   Number of channels
                    nChannels = System.BitConverter.ToInt16(FromFile, i)
                    i = i + 2

                Case "NP"
                    '   Number of processing steps
                    Num_Proc = System.BitConverter.ToInt16(FromFile, i)
                    i = i + 2

            End Select
        End While

        '   Calculate the data block size
        nDatabytes = nChannels * 14 + Num_Proc * 130 - 1

        '   Read the data block from the file. It contains information about
        '   the first id Sweep, the Id Sample min, max, and
        '   the processing steps
        ProcessingSteps.Clear()

        ' Each CH entry is 14 bytes (2 code, 2 id, 2 sample count, 4 first sweep, 4 last sweep)
        ' and each PR entry is 130 bytes (2 code, 128 text). The minus 1 makes nDatabytes an upper
        ' bound: 4 channels and 2 steps give 56 + 260 - 1 = 315, a 316-byte block.
        ReDim FromFile(nDatabytes)

        ' Reading continues from file offset 282, right after the fixed header.
        For i = 0 To nDatabytes
            FromFile(i) = InfoFile.ReadByte
        Next i

        '   Extract data from block
        i = 0
        While i < nDatabytes
            ActualStatus = System.Text.Encoding.Default.GetString(FromFile, i, 2)
            i = i + 2
            Select Case ActualStatus
                Case "CH"
                    '  Channel related data
                    Idc = System.BitConverter.ToInt16(FromFile, i)
                    i = i + 2

                    ' Ids outside 0 to 256 are ignored, yet their 10 payload bytes are still
                    ' skipped below, which keeps later entries aligned.
                    If Idc >= 0 AndAlso Idc <= UBound(nSamplers) Then
                        MaxChannels = Math.Max(Idc, MaxChannels)

                        '   N Data Samples
                        nSamplers(Idc) = System.BitConverter.ToInt16(FromFile, i)

                        '   Id Sweep min
                        IdSweepMin(Idc) = System.BitConverter.ToInt32(FromFile, i + 2)

                        '   Id Sweep max
                        IdSweepMax(Idc) = System.BitConverter.ToInt32(FromFile, i + 6)
                    End If
                    i = i + 10

                Case "PR"
                    '   processing step
                    Dim StepID As String = System.Text.Encoding.Default.GetString(FromFile, i, 128)
                    ProcessingSteps.Add(StepID)
                    i = i + 128
            End Select
        End While

        ' The header occupies 282 + nDatabytes + 1 bytes, so StartDataRec + 2 is the first record;
        ' with nDatabytes 315 that is 596 + 2 = 598.
        StartDataRec = nDatabytes + 281
        CurrentRec = StartDataRec + 2

        '   Close file
        InfoFile.Close()


    End Sub


    ''' <summary>
    ''' Loads the whole file into DataBytes and rewinds CurrentRec. Once StartDataRec is set, a
    ''' different file loaded here keeps the header fields of the earlier one unless ReadHeader is
    ''' called first, as GetBscanFromBuffer does.
    ''' </summary>
    Sub Load(ByVal File_Name As String)

        If StartDataRec = 0 Then
            ReadHeader(File_Name)
        End If

        MyFileName = File_Name
        ' Replaces the old image with a one-element array before the new file is read, so the
        ' previous image is no longer referenced during the read.
        ReDim DataBytes(0)
        DataBytes = My.Computer.FileSystem.ReadAllBytes(File_Name)
        NRecMax = DataBytes.Length
        CurrentRec = StartDataRec + 2
    End Sub

    ''' <summary>
    ''' Re-reads the file named by FileName and leaves the header fields as they are; it does
    ''' nothing while FileName is empty.
    ''' </summary>
    Sub ReLoad()
        If FileName <> "" Then
            ReDim DataBytes(0)
            DataBytes = My.Computer.FileSystem.ReadAllBytes(FileName)
            CurrentRec = StartDataRec + 2
            NRecMax = DataBytes.Length
        End If
    End Sub

    ''' <summary>
    ''' Rewinds the cursor used by GetSweepIndex and GetData to the first record.
    ''' </summary>
    Sub ResetGetSweep()
        CurrentRec = StartDataRec + 2
    End Sub

    ''' <summary>
    ''' Decodes the record at NRec: a 2-byte code, an Int16 channel id, an Int32 wheel counter, an
    ''' Int32 clock counter, then the samples. It returns the offset just past what it consumed, or
    ''' -1 when fewer than 17 bytes remain from NRec.
    ''' </summary>
    Function GetSweep(ByVal NRec As Long, ByRef Code As String, ByRef Interpolated As Boolean, ByRef IdChannel As Integer, ByRef ClockCounter As Integer, ByRef WheelCounter As Integer, ByRef J2Buffer() As Short) As Integer
        Static i As Integer
        Dim IdFromfile As Integer

        GetSweep = -1

        CurrentRec = NRec
        If CurrentRec < NRecMax - 16 Then
            Code = Text.Encoding.Default.GetString(DataBytes, CurrentRec, 2)

            ' Interpolated follows the numeric value 2 of the code's second byte, not a character.
            If DataBytes(CurrentRec + 1) = 2 Then
                Interpolated = True
            Else
                Interpolated = False

            End If

            CurrentRec = CurrentRec + 2

            '  Extract Id Data Channel 
            IdChannel = System.BitConverter.ToInt16(DataBytes, CurrentRec)
            CurrentRec = CurrentRec + 2

            '  Extract Wheel Counter 
            WheelCounter = System.BitConverter.ToInt32(DataBytes, CurrentRec)
            CurrentRec = CurrentRec + 4

            '  Extract ClockCounter 
            ClockCounter = System.BitConverter.ToInt32(DataBytes, CurrentRec)
            CurrentRec = CurrentRec + 4

            ' Samples are copied only for ids 1 to MaxChannels, and only when samples are 2 bytes.
            ' They go into J2Buffer from index 1, so the buffer needs nSamplers(IdChannel) + 1
            ' elements.
            If IdChannel <= MaxChannels And IdChannel > 0 Then


                If SingleDataBytes = 2 Then
                    Dim NIdData As Integer = nSamplers(IdChannel)
                    For i = 1 To NIdData
                        J2Buffer(i) = System.BitConverter.ToInt16(DataBytes, CurrentRec)
                        CurrentRec = CurrentRec + 2
                    Next
                End If
            Else

                ' Any other id is skipped using channel 1's sample count at 2 bytes each; for
                ' example, 512 samples move the offset by 1024 bytes.
                CurrentRec = CurrentRec + 2 * nSamplers(1)
            End If

            GetSweep = CurrentRec

        End If

    End Function

    '------------------------------------------------------------------------------------
    Function GetBScan(ByVal IdChannel As Integer, ByVal IDSweep1 As Integer, ByVal IdSweep2 As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer,
                      ByRef IdOffset As Long, ByRef J2Buffer() As Short) As Integer

        '   J2Buffer = the output array. Must be pre dimensioned
        '              by the calling procedure

        Dim nData As Integer
        ' Scans every record from the first and counts the records of IdChannel as sweeps,
        ' numbered upward from IdSweepMin(IdChannel) instead of read from the file. Samples
        ' IdSample1 to IdSample2 of sweeps IDSweep1 to IdSweep2 are appended to J2Buffer after
        ' IdOffset. IdOffset advances, so repeated calls append, and the return value is always
        ' -1.
        Dim i As Integer
        Dim IdFromFile As Integer
        Dim nSweepLast As Long
        Dim IdSweep As Integer
        Dim ActualRec As Long

        ' Last record start that still leaves room for a 12-byte header plus this channel's
        ' samples, e.g. 10000 - 12 - 512 × 2 = 8964.
        nSweepLast = NRecMax - 12 - nSamplers(IdChannel) * SingleDataBytes

        '   J2Buffer(0) is not used, the first sample start from J2buffer(1)

        '   Go to DataRecord
        IdSweep = IdSweepMin(IdChannel)
        GetBScan = -1
        ' At the top of each pass, ActualRec points at a record's code field.
        ActualRec = StartDataRec + 2

        '  Read until departure from the file or Idsweep >IdSEep2
        While ActualRec < nSweepLast And IdSweep <= IdSweep2

            '   Id Data Channel 
            ActualRec = ActualRec + 2
            ' Read after stepping past the 2-byte code.
            IdFromFile = System.BitConverter.ToInt16(DataBytes, ActualRec)

            If IdChannel = IdFromFile Then
                '   Same Channel
                If IdSweep >= IDSweep1 And IdSweep <= IdSweep2 Then
                    '   Requested Sweep
                    ActualRec = ActualRec + 10 '  skip to DataRecord
                    For i = 1 To nSamplers(IdChannel)

                        If i >= IdSample1 And i <= IdSample2 Then
                            '  Fill BScan
                            IdOffset = IdOffset + 1
                            ' Samples are read as Int16 and stepped 2 bytes at a time.
                            J2Buffer(IdOffset) = System.BitConverter.ToInt16(DataBytes, ActualRec)
                        End If

                        ActualRec = ActualRec + 2
                    Next
                Else
                    '   Out of range, continue
                    ActualRec = ActualRec + 10 + nSamplers(IdChannel) * SingleDataBytes
                End If
                ' The sweep count rises for every record of this channel, including the sweeps
                ' skipped before IDSweep1.
                IdSweep = IdSweep + 1
            Else
                '   Other channel, continue
                ActualRec = ActualRec + 10 + nSamplers(IdFromFile) * SingleDataBytes
            End If

        End While

    End Function

    Function GetBScan(ByVal IdChannel As Integer, ByVal IDSweep1 As Integer, ByVal IdSweep2 As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer,
                      ByRef IdOffset As Long, ByRef TimeStamp() As Double, ByRef Encoder() As Integer, ByRef Clock_Counter() As Integer, ByRef J2Buffer() As Short) As Integer

        '   J2Buffer = the output array. Must be pre dimensioned
        '              by the calling procedure
        Dim nData As Integer
        ' Same scan as the other overload. It also stores each copied sweep's wheel counter, clock
        ' counter and time stamp at index IdSweep - IDSweep1 + 1, so those arrays need IdSweep2 -
        ' IDSweep1 + 2 elements.
        Dim i As Integer
        Dim IdFromFile As Integer
        Dim nSweepLast As Long
        Dim IdSweep As Integer
        Dim ActualRec As Long
        Dim Clock_Counts As Integer

        nSweepLast = NRecMax - 12 - nSamplers(IdChannel) * SingleDataBytes

        '   J2Buffer(0) is not used, the first sample start from J2buffer(1)

        '   Go to DataRecord
        IdSweep = IdSweepMin(IdChannel)
        GetBScan = -1
        ActualRec = StartDataRec + 2
        Dim kCounter As Integer = 0

        '  Read until departure from the file or Idsweep >IdSEep2
        While ActualRec < nSweepLast And IdSweep <= IdSweep2

            '   Id Data Channel 
            ActualRec = ActualRec + 2
            IdFromFile = System.BitConverter.ToInt16(DataBytes, ActualRec)

            If IdChannel = IdFromFile Then
                '   Same Channel
                If IdSweep >= IDSweep1 And IdSweep <= IdSweep2 Then
                    '   Requested Sweep
                    kCounter += 1
                    ActualRec = ActualRec + 10 '  skip to DataRecord
                    '  read Clock Counter to get timestamp
                    Clock_Counts = System.BitConverter.ToInt32(DataBytes, ActualRec - 4)
                    Encoder(IdSweep - IDSweep1 + 1) = System.BitConverter.ToInt32(DataBytes, ActualRec - 8)
                    Clock_Counter(IdSweep - IDSweep1 + 1) = (Clock_Counts)
                    ' The time stamp is the clock count scaled by 0.00001; for example, 250000
                    ' counts give 2.5.
                    TimeStamp(IdSweep - IDSweep1 + 1) = (Clock_Counts) * 0.00001
                    TimeStamp(IdSweep - IDSweep1 + 1) = Clock_Counts * 0.00001
                    For i = 1 To nSamplers(IdChannel)

                        If i >= IdSample1 And i <= IdSample2 Then
                            '  Fill BScan
                            IdOffset = IdOffset + 1
                            J2Buffer(IdOffset) = System.BitConverter.ToInt16(DataBytes, ActualRec)
                        End If

                        ActualRec = ActualRec + 2
                    Next
                Else
                    '   Out of range, continue
                    ActualRec = ActualRec + 10 + nSamplers(IdChannel) * SingleDataBytes
                End If
                IdSweep = IdSweep + 1
            Else
                '   Other channel, continue
                ActualRec = ActualRec + 10 + nSamplers(IdFromFile) * SingleDataBytes
            End If

        End While

    End Function

    Sub GetCScan(ByVal Array As GPRConfigurationNET.GPR_SYSTEM_ChannelArray, ByVal XMin As Single, ByVal XMax As Single,
                 ByVal DepthMin As Single, ByVal DepthMax As Single, ByVal DepthCell As Single, ByVal CampX As Integer, ByRef J2Buffer() As Short)

        '   Get the whole cscan using Buffer = short(nx, Nz). The buffer must be pre allocated with appropriate dimensions
        '   The dimensions must be consistent with Xmin, Xmax, Zmin, Zmax and DeltaZ, respecting tha parameters used at the acquisition time
        Dim IdSample1 As Integer
        ' Fills J2Buffer with a plan view. For each record of a channel listed in Array, the
        ' sweep's X position picks a column, and the cell gets the largest absolute sample between
        ' the depth limits. Cells are stored column by column, with one entry per listed channel.
        Dim IdSample2 As Integer
        Dim XCell As Single
        Dim CampY As Integer
        Dim CampDepth As Integer
        Dim i As Integer
        Dim j As Integer
        Dim Idx As Integer
        Dim IdOffset As Integer
        Dim IdPointer As Integer
        Dim CampZ As Integer
        Dim ActualSample As Integer
        Dim nSampleLast As Long
        Dim NextSweep As Integer
        Dim ChannelLast As Integer
        Dim ActualRec As Long
        Dim AltRec As Long
        Dim IdFromFile As Int16
        Dim ActualSweep As Integer
        Dim ActualSample2 As Int16
        Dim SampleArray() As Single
        Dim XSamples As Single
        Dim NumSweep() As Integer
        Dim SampleOrderTemp() As Integer
        Dim UsedChannel() As Boolean
        Dim Counter As Integer
        Dim TargetSample As Int16

        ' This bound uses channel 1's sample count for every record and sits one byte below the
        ' form used by GetBScan.
        nSampleLast = NRecMax - 12 - nSamplers(1) * SingleDataBytes - 1
        ' These arrays are indexed by channel id, so listed ids must not exceed nChannels.
        ReDim SampleArray(nChannels)
        ReDim NumSweep(nChannels)
        ReDim SampleOrderTemp(nChannels)
        ReDim UsedChannel(nChannels)

        XCell = Array.Channels(0).XCell

        ' With DepthCell under 0.5, the cell becomes YTimeCell × MyVar.StandardPropVel / 2 and the
        ' sample range comes from the depth limits, capped at the first channel's Nsamples;
        ' DepthMin 0.3 with a cell of 0.01 gives IdSample1 31. Otherwise samples 1 to 4 are used.
        If DepthCell < 0.5 Then
            DepthCell = Array.Channels(0).YTimeCell * MyVar.StandardPropVel / 2
            IdSample1 = DepthMin / DepthCell + 1
            IdSample2 = Math.Min(DepthMax / DepthCell + 1, Array.Channels(0).Nsamples)
        Else
            IdSample1 = 1
            IdSample2 = 4
        End If

        ' Nothing is written when the first sample lies at or beyond the first channel's trace
        ' length.
        If IdSample1 < Array.Channels(0).Nsamples Then


            For i = 0 To Array.Channels.Count - 1
                Idx = Array.Channels(i).Id
                SampleArray(Idx) = Array.Channels(i).Xs
                SampleOrderTemp(Idx) = i
                UsedChannel(Idx) = True
                ' Each listed channel's sweep counter starts at its IdSweepMin. SampleOrderTemp
                ' keeps the channel's position in Array, which interleaves the channels within a
                ' column.
                NumSweep(Idx) = IdSweepMin(Idx)

            Next

            '   The XSample used in the acquisition must be used to store the data
            '   using an XSample = XCell will cause a linear array of data
            ActualRec = StartDataRec + 2


            While ActualRec < nSampleLast

                ' AltRec keeps the record start, so the jump to the next record does not depend on
                ' how far the sample scan went.
                AltRec = ActualRec
                ActualRec = ActualRec + 2
                Idx = CInt(System.BitConverter.ToInt16(DataBytes, ActualRec))

                ' Ids outside both tables are skipped using channel 1's record length.
                If Idx < 0 OrElse Idx > UBound(UsedChannel) OrElse Idx > UBound(nSamplers) Then
                    ActualRec = AltRec + 12 + nSamplers(1) * SingleDataBytes
                    Continue While
                End If

                If (UsedChannel(Idx)) Then

                    ' The X position is Xs + (sweep - 1) × XCell, and the column is (XSamples -
                    ' XMin) / XCell + 1 rounded to Integer; Xs 0.1, sweep 5, XCell 0.05 and XMin 0
                    ' give 0.3 and column 7.
                    XSamples = SampleArray(Idx) + (NumSweep(Idx) - 1) * XCell

                    ActualSample = (XSamples - XMin) / XCell + 1

                    ' Records that fall outside columns 1 to CampX are not stored, but they still
                    ' count as a sweep below.
                    If ActualSample <= CampX And ActualSample > 0 Then
                        ' Together with the 2 bytes already passed, this reaches the first sample.
                        ActualRec = ActualRec + 10
                        '   The sample will be modified in the final array 
                        '   to respect Xmin, Ymin, Zmin parameters and the selected
                        '   sample range
                        IdPointer = ((ActualSample - 1) * Array.Channels.Count + SampleOrderTemp(Idx)) + 1
                        '   Now scans Zsamples

                        ActualSample2 = 0
                        ' Skips ahead to sample IdSample1 using the per-sample size.
                        ActualRec = ActualRec + (IdSample1 - 1) * SingleDataBytes
                        If ActualRec < nSampleLast Then
                            For i = IdSample1 To IdSample2
                                TargetSample = 0
                                ' Samples beyond nSampleLast count as 0.
                                If ActualRec < nSampleLast Then
                                    TargetSample = System.BitConverter.ToInt16(DataBytes, ActualRec)
                                End If
                                If TargetSample = Short.MinValue Then
                                    '   To avoid problem defining Positive Short the
                                    '   minimum value for Int 16 = -32768, but Maxval = 32767
                                    '   so -32768 is converted to 32767
                                    TargetSample = Short.MaxValue
                                End If

                                ' The folded value is an absolute amplitude, so the cell holds the
                                ' peak magnitude over the depth window and is never negative.
                                If TargetSample < 0 Then TargetSample = -TargetSample
                                If TargetSample > ActualSample2 Then
                                    ActualSample2 = TargetSample
                                End If
                                ActualRec = ActualRec + 2
                            Next
                        End If
                        ' A later record that lands in the same cell overwrites the earlier one.
                        J2Buffer(IdPointer) = ActualSample2
                    End If
                    NumSweep(Idx) += 1
                End If

                '   Jump to next record add check also that the record is not corrupted


                ActualRec = AltRec + 12 + nSamplers(Idx) * SingleDataBytes

            End While

        End If

        ReDim SampleArray(0)
        ReDim NumSweep(0)
        ReDim SampleOrderTemp(0)
        ReDim UsedChannel(0)

    End Sub

    Sub WriteHeaderCScan(ByVal FileName As String, ByVal CampX As Integer, ByVal CampY As Integer, ByVal CampDepth As Integer,
                         ByVal XCell As Single, ByVal YCell As Single, ByVal DepthCell As Single, ByVal TimeStamp() As Single)
        ' Creates or overwrites FileName with a 257-byte header, then appends 4 × CampX bytes of
        ' time stamps. WriteFileCScan appends the planes after this, and GetCscanTimeStamp,
        ' GetCScan and GetTheWholeCscan read this layout back.
        Dim Version As Integer
        Dim ListB1() As Byte
        Dim ListB2() As Byte
        Dim ListB3() As Byte
        Dim ListB4() As Byte
        Dim ListB5() As Byte
        Dim ListB6() As Byte
        Dim ListB7() As Byte
        Dim ListB8() As Byte
        Dim i As Integer
        Dim k As Integer
        Dim j As Integer
        '   Write Header C-Scan


        Version = 1
        ' ListB8 has 257 bytes. Offsets 0 to 27 hold version 1, CampX, CampY, CampDepth, XCell,
        ' YCell and DepthCell, four bytes each in the machine's byte order, and the rest stay
        ' zero.
        ReDim ListB8(256)
        ReDim ListB1(4)
        ReDim ListB2(4)
        ReDim ListB3(4)
        ReDim ListB4(4)
        ReDim ListB5(4)
        ReDim ListB6(4)
        ReDim ListB7(4)

        ' GetBytes returns new arrays, so the sizes given just above are replaced.
        ListB1 = BitConverter.GetBytes(Version)
        ListB2 = BitConverter.GetBytes(CampX)
        ListB3 = BitConverter.GetBytes(CampY)
        ListB4 = BitConverter.GetBytes(CampDepth)
        ListB5 = BitConverter.GetBytes(XCell)
        ListB6 = BitConverter.GetBytes(YCell)
        ListB7 = BitConverter.GetBytes(DepthCell)

        For i = 0 To 3
            ListB8(i) = ListB1(i)
            ListB8(i + 4) = ListB2(i)
            ListB8(i + 8) = ListB3(i)
            ListB8(i + 12) = ListB4(i)
            ListB8(i + 16) = ListB5(i)
            ListB8(i + 20) = ListB6(i)
            ListB8(i + 24) = ListB7(i)
        Next

        My.Computer.FileSystem.WriteAllBytes(FileName, ListB8, False)

        '   Write header TimeStamp
        Dim ListB9(4 * CampX - 1) As Byte
        j = 0

        ' Values from TimeStamp(1) onward are written as Single, up to CampX values or the array's
        ' last index; any missing entries stay zero in the 4 × CampX block.
        For i = 1 To Math.Min(TimeStamp.Count - 1, CampX)

            ListB7 = BitConverter.GetBytes(TimeStamp(i))
            For k = 0 To 3
                ListB9(j) = ListB7(k)
                j = j + 1
            Next
        Next

        ' Appended right after the header, so the time stamps occupy offsets 257 to 257 + 4 ×
        ' CampX - 1.
        My.Computer.FileSystem.WriteAllBytes(FileName, ListB9, True)

    End Sub

    Sub WriteFileCScan(ByVal FileName As String, ByVal CampX As Integer, ByVal CampY As Integer, ByVal CampDepth As Integer, ByVal J2Buffer() As Short)

        ' Appends one plane of CampX × CampY Int16 values taken from J2Buffer(1) onward; call it
        ' once per depth plane after WriteHeaderCScan.
        Dim ListB1() As Byte
        Dim ListB2 As Long = 0
        Dim ListB3() As Byte
        Dim i As Integer
        Dim j As Integer
        '   Write the binary file for the C-Scan

        ReDim ListB1(CampX * CampY * 2)

        ' The buffer has 2 × CampX × CampY + 1 bytes, so each plane ends with one zero byte that
        ' the readers step over.
        j = CampX * CampY
        ListB2 = 0
        For i = 1 To j
            ListB3 = System.BitConverter.GetBytes(J2Buffer(i))
            ListB1(ListB2) = ListB3(0)
            ListB2 = ListB2 + 1
            ListB1(ListB2) = ListB3(1)
            ListB2 = ListB2 + 1
        Next


        My.Computer.FileSystem.WriteAllBytes(FileName, ListB1, True)
        ReDim ListB1(0)

    End Sub

    ''' <summary>
    ''' Reads CampX from header offset 4 and the CampX time stamps stored after the 257-byte header
    ''' into TimeStamp(1 to CampX). It returns False and leaves the arguments untouched when the
    ''' file does not exist.
    ''' </summary>
    Function GetCscanTimeStamp(ByVal FileName As String, ByRef CampX As Integer, ByRef TimeStamp() As Single) As Boolean

        Dim ListB1(256) As Byte
        Dim ListB3() As Byte
        Dim k As Integer
        Dim NBytes As Integer

        GetCscanTimeStamp = False
        If My.Computer.FileSystem.FileExists(FileName) Then
            Using MyFile As New FileStream(FileName, FileMode.Open, FileAccess.Read)
                MyFile.Seek(0, SeekOrigin.Begin)
                NBytes = MyFile.Read(ListB1, 0, 256)
            End Using

            CampX = System.BitConverter.ToInt32(ListB1, 4)
            ReDim ListB3(4 * CampX)
            ReDim TimeStamp(CampX)

            Using MyFile As New FileStream(FileName, FileMode.Open, FileAccess.Read)
                ' The new stream starts at position 0, so seeking 257 from Current lands on the
                ' first time stamp.
                MyFile.Seek(257, SeekOrigin.Current)
                NBytes = MyFile.Read(ListB3, 0, 4 * CampX)
            End Using
            NBytes = 0
            For k = 1 To CampX
                TimeStamp(k) = System.BitConverter.ToSingle(ListB3, NBytes)
                NBytes = NBytes + 4
            Next k

            ReDim ListB3(0)
            GetCscanTimeStamp = True
        End If
    End Function

    Sub GetCScan(ByVal FileName As String, ByVal DataType As Integer, ByVal IdSWeepMin As Integer, ByRef NSweeps As Integer, ByVal DepthMin As Single,
                 ByVal DepthMax As Single, ByRef J2Buffer() As Short)

        ' Reads NSweeps columns, starting at column IdSWeepMin, across one or more depth planes of
        ' a file written by WriteHeaderCScan and WriteFileCScan. For each cell it keeps the
        ' largest value found over those planes.
        Dim ListB1(256) As Byte
        Dim ListB2() As Byte
        Dim NBytes As Integer
        Dim ActualRec As Integer
        Dim CampX As Integer
        Dim CampY As Integer
        Dim CampZ As Integer
        Dim IDX As Integer
        Dim XCell As Single
        Dim YCell As Single
        Dim DepthCell As Single
        Dim ByteToRead As Integer
        Dim IdSample1 As Integer
        Dim IdSample2 As Integer
        Dim FilePointer As Long
        Dim Sample2 As Int16
        Dim Index As Integer

        Using MyFile As New FileStream(FileName, FileMode.Open, FileAccess.Read)
            MyFile.Seek(0, SeekOrigin.Begin)
            NBytes = MyFile.Read(ListB1, 0, 256)
        End Using

        ActualRec = System.BitConverter.ToInt32(ListB1, 0)
        CampX = System.BitConverter.ToInt32(ListB1, 4)
        CampY = System.BitConverter.ToInt32(ListB1, 8)
        CampZ = System.BitConverter.ToInt32(ListB1, 12)
        XCell = System.BitConverter.ToSingle(ListB1, 16)
        YCell = System.BitConverter.ToSingle(ListB1, 20)
        DepthCell = System.BitConverter.ToSingle(ListB1, 24)
        ' NSweeps is clipped to the columns left; CampX 1000, IdSWeepMin 901 and NSweeps 200 give
        ' 100.
        NSweeps = Math.Min(CampX - IdSWeepMin + 1, NSweeps)

        ' ByteToRead counts Int16 values, not bytes: NSweeps × CampY.
        ByteToRead = NSweeps * CampY * 2
        IdSample1 = DepthMin / DepthCell + 1
        IDSample2 = (DepthMax - DepthMin) / DepthCell + 1
        ' With DataType 3, reading starts at plane DepthMin / DepthCell + 2 and covers (DepthMax -
        ' DepthMin) / DepthCell + 1 planes; DepthCell 0.5, DepthMin 1 and DepthMax 2.5 give plane
        ' 4 and 4 planes. Any other type reads plane 1 only.
        If DataType = 3 Then

            IdSample1 = DepthMin / DepthCell + 2

            IDSample2 = (DepthMax - DepthMin) / DepthCell + 1
        Else
            IdSample1 = 1
            IDSample2 = 1
        End If

        ' WriteHeaderCScan writes a 257-byte header, and WriteFileCScan one byte past each plane.
        FilePointer = 257 + CampX * 4 + IdSample1 - 1 + ((IdSample1 - 1) * CampX * CampY + (IdSWeepMin - 1) * CampY) * 2

        ' J2Buffer is 1-based with ByteToRead cells and is zeroed first, so the running maximum
        ' below never falls below 0.
        ReDim J2Buffer(ByteToRead)
        For Idx = 1 To ByteToRead
            J2Buffer(Idx) = 0
        Next

        ReDim ListB1(2 * ByteToRead)
        '   Re-use the list for filtering
        Using MyFileLocal As New FileStream(FileName, FileMode.Open, FileAccess.Read)
            For i As Integer = 1 To IDSample2

                MyFileLocal.Seek(FilePointer, SeekOrigin.Begin)
                NBytes = MyFileLocal.Read(ListB1, 0, 2 * ByteToRead)
                Index = 0
                For j As Integer = 1 To ByteToRead

                    Sample2 = System.BitConverter.ToInt16(ListB1, Index)
                    Index = Index + 2
                    If Sample2 > J2Buffer(j) Then
                        J2Buffer(j) = Sample2
                    End If
                Next

                ' The next plane lies one full plane plus its padding byte further on.
                FilePointer = FilePointer + CampX * CampY * 2 + 1
            Next
        End Using
        ReDim ListB1(0)

    End Sub

    ''' <summary>
    ''' Reads the header of CScanData.FileName into CScanData, then all CampDepth planes, one after
    ''' another, into CScanData.J2Buffer from index 1. It returns False and leaves CScanData
    ''' untouched when the file does not exist.
    ''' </summary>
    Function GetTheWholeCscan(ByRef CScanData As CScanData) As Boolean
        Dim ListB1(256) As Byte
        Dim ListB2() As Byte
        Dim ListB3() As Byte
        Dim NBytes As Integer
        Dim ActualRec As Integer
        Dim IDX As Integer
        Dim ByteToRead As Integer
        Dim IdSample2 As Integer
        Dim FilePointer As Long
        Dim Sample2 As Int16
        Dim TotalBytes As Integer
        Dim Rw As Integer
        Dim i As Integer
        Dim k As Integer
        Dim Index As Integer

        GetTheWholeCscan = False
        If My.Computer.FileSystem.FileExists(CScanData.FileName) Then


            Using MyFile As New FileStream(CScanData.FileName, FileMode.Open, FileAccess.Read)
                MyFile.Seek(0, SeekOrigin.Begin)
                NBytes = MyFile.Read(ListB1, 0, 256)
            End Using

            ActualRec = System.BitConverter.ToInt32(ListB1, 0)
            CScanData.CampX = System.BitConverter.ToInt32(ListB1, 4)
            CScanData.CampY = System.BitConverter.ToInt32(ListB1, 8)
            CScanData.CampDepth = System.BitConverter.ToInt32(ListB1, 12)

            CScanData.XCell = System.BitConverter.ToSingle(ListB1, 16)
            CScanData.YCell = System.BitConverter.ToSingle(ListB1, 20)
            CScanData.DepthCell = System.BitConverter.ToSingle(ListB1, 24)
            ByteToRead = CScanData.CampX * CScanData.CampY
            ReDim CScanData.J2Buffer(ByteToRead * CScanData.CampDepth)
            '   Re-use the list for filtering
            ReDim ListB2(2 * ByteToRead)
            ' 256 + 4 × CampX + 1 is the first plane, right after the header and the time stamps.
            FilePointer = 256 + CScanData.CampX * 4 + 1
            Rw = 0
            For i = 1 To CScanData.CampDepth

                Using MyFileLocal As New FileStream(CScanData.FileName, FileMode.Open, FileAccess.Read)
                    MyFileLocal.Seek(FilePointer, SeekOrigin.Begin)
                    NBytes = MyFileLocal.Read(ListB2, 0, 2 * ByteToRead)
                    Index = 0
                    For k = 1 To ByteToRead
                        Rw = Rw + 1
                        CScanData.J2Buffer(Rw) = System.BitConverter.ToInt16(ListB2, Index)
                        Index = Index + 2
                    Next
                End Using
                ' Each plane is followed by its padding byte.
                FilePointer = FilePointer + ByteToRead * 2 + 1
            Next
            ReDim ListB2(0)
            GetTheWholeCscan = True
        End If

    End Function

    ''' <summary>
    ''' Describes the record at CurrentRec and moves CurrentRec past it, returning the new offset,
    ''' or -1 when fewer than 17 bytes remain. The record just described starts at CurrentRec's
    ''' value from before the call, so ResetGetSweep followed by repeated calls walks the file
    ''' record by record.
    ''' </summary>
    Function GetSweepIndex(ByRef Interpolated As Boolean, ByRef IdChannel As Integer, ByRef ClockCounter As Integer, ByRef WheelCounter As Integer) As Integer
        Static nsw As Integer
        Static Code As String


        GetSweepIndex = -1
        ' An incoming IdChannel above 255 ends the call before anything is read, and -1 is
        ' returned.
        If IdChannel > 255 Then Exit Function

        nsw = nsw + 1
        If CurrentRec < NRecMax - 16 Then
            Code = Text.Encoding.Default.GetString(DataBytes, CurrentRec, 2)

            ' Here Interpolated is set only for the code "D1", unlike GetSweep's byte test.
            If Code = "D1" Then
                Interpolated = True
            Else
                Interpolated = False

            End If

            CurrentRec = CurrentRec + 2

            '  Extract Id Data Channel 
            IdChannel = System.BitConverter.ToInt16(DataBytes, CurrentRec)
            CurrentRec = CurrentRec + 2

            '  Extract Wheel Counter 
            WheelCounter = System.BitConverter.ToInt32(DataBytes, CurrentRec)
            CurrentRec = CurrentRec + 4

            '  Extract ClockCounter 
            ClockCounter = System.BitConverter.ToInt32(DataBytes, CurrentRec)
            CurrentRec = CurrentRec + 4

            ' The samples are skipped using this channel's count, or channel 1's for ids outside
            ' the table; 512 samples make the record 12 + 1024 bytes. When samples are not 2
            ' bytes, the offset stays at the start of the samples.
            If SingleDataBytes = 2 Then
                If IdChannel >= 0 AndAlso IdChannel <= UBound(nSamplers) Then
                    CurrentRec = CurrentRec + nSamplers(IdChannel) * 2
                Else
                    CurrentRec = CurrentRec + nSamplers(1) * 2
                End If
            End If

            GetSweepIndex = CurrentRec

        End If

    End Function

    ''' <summary>
    ''' Copies samples IdSample1 to IdSample2 of the record that starts at NRec into J2Buffer after
    ''' IdOffset and advances IdOffset. It returns 1, or -1 without reading anything.
    ''' </summary>
    Function GetData(ByVal NRec As Long, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Integer, ByRef J2Buffer() As Short) As Integer
        '   Given Nrec =  record number to access, Idsample1, IdSample2 = first
        '   and last sample to get
        Dim i As Integer

        ' This bound test uses CurrentRec as the previous call left it; NRec is applied only after
        ' the test.
        If CurrentRec < NRecMax - 16 Then
            GetData = 1

            ' Jumps to sample IdSample1 and then past the 12 header bytes; NRec 598, IdSample1 11
            ' and 2-byte samples give 598 + 20 + 12 = 630.
            CurrentRec = NRec + (IdSample1 - 1) * (SingleDataBytes)
            '   skip timestamp and channel information

            CurrentRec = CurrentRec + 2
            CurrentRec = CurrentRec + 2
            CurrentRec = CurrentRec + 4
            CurrentRec = CurrentRec + 4

            '   Now jump to the data part
            If CurrentRec < NRecMax - 16 Then
                '   Assuming int16 data
                If SingleDataBytes = 2 Then
                    ' Nothing is copied, yet 1 is still returned, when the second bound test fails
                    ' or samples are not 2 bytes.
                    For i = IdSample1 To IdSample2
                        J2Buffer(IdOffset + 1) = System.BitConverter.ToInt16(DataBytes, CurrentRec)
                        CurrentRec = CurrentRec + SingleDataBytes
                        IdOffset = IdOffset + 1
                    Next i
                End If
            End If
        Else
            GetData = -1
        End If

    End Function

    ''' <summary>
    ''' Releases the file image. NRecMax keeps the old length, so Load or ReLoad must run before
    ''' records are read again.
    ''' </summary>
    Sub ResetData()
        ReDim DataBytes(0)
    End Sub

    ''' <summary>
    ''' Serves a B-scan slice of one channel from an in-memory cache. For each channel, the cache
    ''' holds the sweeps of one swath and data type over an X range, gathered from every *.Scan file
    ''' in Path. The cache is rebuilt only when needed, after which sweeps IdSweep_Min to
    ''' IdSweep_Max and samples IdSampleMin to IdSampleMax are copied out.
    ''' </summary>
    Function GetBscanFromBuffer(ByVal Path As String, ByVal SystemConfig As GPRConfigurationNET.GPR_System_Configuration, ByVal IdSwath As Integer, ByVal IdChannel As Integer, ByVal DataType As Integer,
                                ByVal IdSweep_Min As Integer, ByVal IdSweep_Max As Integer, ByVal IdSampleMin As Integer, ByVal IdSampleMax As Integer, ByRef IdOffset As Integer, ByRef TimeStamp() As Double,
                                ByRef Encoder() As Integer, ByRef ClockCounter() As Integer, ByRef J2Buffer() As Short) As Boolean

        ' The Static values persist across calls on this instance. FileListReady starts True and
        ' is set False once the file list is built, so True means the list must be built.
        Static FileListReady As Boolean = True
        Static FileList As New Collection
        Static UsedPath As String = 0
        Static UsedIdSwath As Integer = 0
        Static UsedDataType As Integer = 0
        Static UsedXmin As Single = 0
        Static UsedXmax As Single = 0
        Dim Idp As Integer
        Dim IDx As Integer
        Dim ArrayX As ScanFileInfo

        Dim Idata As Integer
        Dim ActualChannel As GPRConfigurationNET.GPR_SYSTEM_Channel
        Dim XSweepMin As Single
        Dim XSweepMax As Single
        Dim IdSweepMin2 As Integer
        Dim IdSweepMax2 As Integer

        Static BScanData() As BScanData
        '   Return true of Out of Range or Out of Date
        '   Each time the function is called, the request is 
        '   evaluated whether the Id Channel is within the limit of
        '   the current data buffer. A buffer contianing all the data
        '   acquired for a given for a given data type and swath is used


        GetBscanFromBuffer = (nChannels > 0)
        ' The result is nChannels > 0 and is not changed later, so False comes only before any
        ' header has been read.
        If Not GetBscanFromBuffer Then Exit Function


        '   Check if it is the first call
        If FileListReady Or ResetCache Or UsedIdSwath <> IdSwath Or UsedDataType <> DataType Then
            '   First time create  the data file list and read
            '   the header information
            If Path Is Nothing Then Exit Function

            '   Status 1: Create the Cscan file list and fill the properties structure
            Dim Coll As System.Collections.ObjectModel.ReadOnlyCollection(Of String) =
                       My.Computer.FileSystem.GetFiles(Path, FileIO.SearchOption.SearchTopLevelOnly, "*.Scan")
            ' The list is rebuilt on the first call, after ResetCache is set, or when the swath or
            ' data type differs from the cached one. A Nothing Path at that point exits with the
            ' result still True.
            FileList.Clear()

            '   Fill FileList and information
            For Idp = 0 To Coll.Count - 1
                ' Each file's header is read into this instance's shared fields, which
                ' ScanFileInfo.Init then receives; after the loop, those fields describe the last
                ' file listed.
                FileName = Coll.Item(Idp)
                ReadHeader(FileName)
                '   Add file and file specs to the collection
                Dim RawFileInfo As New ScanFileInfo
                RawFileInfo.Init(Me)
                FileList.Add(RawFileInfo)

            Next
            FileListReady = False

        End If

        ' Channels is zero-based, while IdChannel starts at 1.
        ActualChannel = SystemConfig.Channels(IdChannel - 1)
        ' A sweep's X position is Xs + (sweep - 1) × XCell; Xs 0.2 and XCell 0.05 put sweeps 11 to
        ' 30 at 0.7 to 1.65.
        XSweepMin = (IdSweep_Min - 1) * ActualChannel.XCell + ActualChannel.Xs
        XSweepMax = (IdSweep_Max - 1) * ActualChannel.XCell + ActualChannel.Xs

        ' The cache is reloaded when ResetCache is set, when the swath or data type has changed,
        ' or when either end of the requested X range lies outside the cached range.
        If ResetCache Or (Not (UsedIdSwath = IdSwath)) Or Not (UsedDataType = DataType) Or XSweepMin < UsedXmin Or XSweepMin > UsedXmax Or XSweepMax < UsedXmin Or XSweepMax > UsedXmax Then
            '   BScan List not initialized or modified paramters => 
            '   reload all the Bsan data for all the channels
            '   or request not within the range of ids
            ResetCache = False
            GC.Collect()
            UsedXmin = XSweepMin
            ' Math.Max keeps UsedXmax at least UsedXmin when the request is reversed.
            UsedXmax = Math.Max(XSweepMax, XSweepMin)
            ' Channels occupy indexes 1 to nChannels.
            ReDim BScanData(nChannels)

            For Idp = 1 To nChannels
                BScanData(Idp) = New BScanData
                ' Each channel converts the X range back to its own sweep ids with its own Xs and
                ' XCell, clamped to at least 1; UsedXmin 0.7, Xs 0.1 and XCell 0.05 give 13.
                IdSweepMin2 = Math.Max(1, (UsedXmin - SystemConfig.Channels(Idp - 1).Xs) / SystemConfig.Channels(Idp - 1).XCell + 1)
                IdSweepMax2 = (UsedXmax - SystemConfig.Channels(Idp - 1).Xs) / SystemConfig.Channels(Idp - 1).XCell + 1

                ' Sized with the samples of this swath's files of this DataType, not of the header
                ' read last.
                For Each ArrayX In FileList
                    ' When several files match, the last one in the list sets the count.
                    If ArrayX.IdSwath = IdSwath And ArrayX.DataType = DataType Then nSamplers(Idp) = ArrayX.nSamplers(Idp)
                Next
                BScanData(Idp).Init(nSamplers(Idp), IdSweepMin2, IdSweepMax2)

            Next

            '   Load Bsans for all channels according to provided parameters
            '   and for all the available files, according to their start Id Sweep

            For IDx = 1 To FileList.Count

                ArrayX = FileList.Item(IDx)
                ' The file-level test uses the first channel's geometry, with a range 16 sweeps
                ' wider at the low end and 15 wider at the high end than the per-channel
                ' conversion.
                IdSweepMin2 = Math.Max(1, (UsedXmin - SystemConfig.Channels(0).Xs) / SystemConfig.Channels(0).XCell + 1 - 16)
                IdSweepMax2 = (UsedXmax - SystemConfig.Channels(0).Xs) / SystemConfig.Channels(0).XCell + 16
                If ArrayX.CheckData(IdSwath, DataType, 1, IdSweepMin2, IdSweepMax2) Then
                    ' Reading the header first makes Load skip its own header read and matches the
                    ' layout fields to this file.
                    ReadHeader(ArrayX.FileName)
                    Load(ArrayX.FileName)
                    For Idp = 1 To nChannels
                        IdSweepMin2 = Math.Max(1, (UsedXmin - SystemConfig.Channels(Idp - 1).Xs) / SystemConfig.Channels(Idp - 1).XCell + 1)
                        IdSweepMax2 = (UsedXmax - SystemConfig.Channels(Idp - 1).Xs) / SystemConfig.Channels(Idp - 1).XCell + 1
                        If ArrayX.CheckData(IdSwath, DataType, Idp, IdSweepMin2, IdSweepMax2) Then
                            ' Each channel's matching sweeps are appended to its cache buffer
                            ' after that channel's IdOffset, so the files fill the cache in list
                            ' order.
                            GetBScan(Idp, IdSweepMin2, IdSweepMax2, 1, ArrayX.nSamplers(Idp), BScanData(Idp).IdOffset, BScanData(Idp).TimeStamp, BScanData(Idp).Encoder, BScanData(Idp).ClockCounter, BScanData(Idp).J2Buffer)
                        End If
                    Next
                End If
            Next
            ' The swath and type are recorded only after a full reload.
            UsedIdSwath = IdSwath
            UsedDataType = DataType
            GC.Collect()
        End If

        '   All the bscans are available now.
        '   for the selected channel, get the range requested
        '   Use the bscanData class

        ReDim TimeStamp(IdSweep_Max - IdSweep_Min + 1)
        ' The per-sweep output arrays are re-sized to IdSweep_Max - IdSweep_Min + 2 elements and
        ' filled from index 1. J2Buffer is not resized, so the caller must size it for all the
        ' samples copied after IdOffset.
        ReDim ClockCounter(IdSweep_Max - IdSweep_Min + 1)
        ReDim Encoder(IdSweep_Max - IdSweep_Min + 1)
        For Idp = IdSweep_Min To IdSweep_Max
            ' Each cached sweep takes NSamplers entries from index 1, so Idata lands just before
            ' sample IdSampleMin. A cache starting at sweep 13 with 512 samples, sweep 15 and
            ' IdSampleMin 1 give 1024, and the first copy reads index 1025.
            Idata = (Idp - BScanData(IdChannel).IdSweepMin) * BScanData(IdChannel).NSamplers + IdSampleMin - 1
            For Idx = IdSampleMin To IdSampleMax
                IdOffset = IdOffset + 1
                Idata = Idata + 1
                J2Buffer(IdOffset) = BScanData(IdChannel).J2Buffer(Idata)
            Next

            ' Cached per-sweep values are indexed from the cache's first sweep and output values
            ' from IdSweep_Min, both starting at 1.
            TimeStamp(Idp - IdSweep_Min + 1) = BScanData(IdChannel).TimeStamp(Idp - BScanData(IdChannel).IdSweepMin + 1)
            ClockCounter(Idp - IdSweep_Min + 1) = BScanData(IdChannel).ClockCounter(Idp - BScanData(IdChannel).IdSweepMin + 1)
            Encoder(Idp - IdSweep_Min + 1) = BScanData(IdChannel).Encoder(Idp - BScanData(IdChannel).IdSweepMin + 1)

        Next
    End Function


End Class
