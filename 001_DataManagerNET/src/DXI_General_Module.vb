''' <summary>
''' Builds fixed-size binary scan files from acquisition data and writes each one to a new numbered
''' file in the zone folder. StartAcq must run first, because it sizes the shared DataBytes buffer
''' and records the channel count, and WriteFileScan relies on both. WriteFileScan uses the data
''' type and the MyVar write flags to decide whether to write at all. It then fills a tagged header,
''' one record per active channel, one per processing step and one per sweep, and saves the whole
''' buffer. Every file therefore has length Max__Bytes, however many sweeps it holds.
''' </summary>
Friend Module DXI_General_Module
#Region "DXI Files Variables"

  ''' <summary>
  ''' Upper bound on sweeps per file, set by StartAcq; Max__Bytes is sized to hold this many sweep
  ''' records.
  ''' </summary>
  Public MaxSweep As Integer
  ''' <summary>
  ''' Total file length in bytes; StartAcq replaces this initial value when it allocates the buffer.
  ''' </summary>
  Private Max__Bytes As Integer = 10000000
  ''' <summary>
  ''' Shared output buffer, allocated by StartAcq and reused by every WriteFileScan call, so its
  ''' tail is cleared on each write.
  ''' </summary>
  Private DataBytes() As Byte
  Private nChannels As Integer


#End Region

#Region "Procedures"


#Region "General Purpose"

  ''' <summary>
  ''' Processing step names recorded in the file; cleared and refilled on each WriteFileScan call,
  ''' and its count (0 to 3) goes into the NP field.
  ''' </summary>
  Private ProcessingSteps As New Collection
  Private FileScan As String = ""

  '**************************************************************************************************************************************************************

  Public Sub StartAcq(ByVal n_Channels As Integer, ByVal nSamplers As Integer)

    ' Scales the sweep cap by 512/nSamplers, so fewer samples per sweep allow more sweeps.
    ' Example: 2 channels, 512 samplers and MyVar.Max__Sweeps 5000 give 1 * Min(2000, 5000) =
    ' 2000.
    MaxSweep = CSng(512 / nSamplers) * Math.Min(1000 * (n_Channels), MyVar.Max__Sweeps)
    ' Each sweep record is 12 header bytes (tag, code, two-byte channel, two four-byte counters)
    ' plus two bytes per sample. The rest is the 282-byte header, 14 bytes per channel record, and
    ' 390 for three step records of 130 bytes. For the example above: 2000 * 1036 + 282 + 28 + 390
    ' = 2072700.
    Max__Bytes = MaxSweep * (nSamplers * 2 + 12) + 282 + n_Channels * 14 + 390
    nChannels = n_Channels

    ' Zero-based array of exactly Max__Bytes bytes.
    ReDim DataBytes(Max__Bytes - 1)

  End Sub

  '**************************************************************************************************************************************************************

  Public Sub WriteFileScan(ByRef MyDataType As Integer, ByRef IdSwath As Integer, ByRef IDScan As Integer, ByRef ConfigName As String, ByRef Channels() As DXI_Channel, ByRef SweepCounter As Integer, ByRef MySweeps() As DXI_Sweep, ByRef MyLongJ2Buffer() As Short)

    Dim i As Integer
    Dim J As Integer
    Dim K As Integer
    Dim Index As Integer
    Dim MyType As String
    Dim MyTypeCode As Short

    Dim Step_ As String

    Static Buffer() As Byte
    Static LongBuffer() As Byte
    Dim ByteBuffer() As Byte
    Dim ByteCode() As Byte
    Dim ByteChannel() As Byte
    Dim ByteClockCounter() As Byte
    Dim ByteWheelCounter() As Byte


    ' Two bytes per sample; this value is written to the TY field and also sets how far Index
    ' advances per sample.
    MyTypeCode = 2

    ProcessingSteps.Clear()

    MyType = "RAW_"

    Select Case MyDataType

      Case RawData

        ' Raw files are written only during acquisition, and only with raw writing enabled.
        If MyVar.PostProcessingActive Or MyVar.WriteRawFilesDuringAcq = False Then Exit Sub
        MyType = "RAW_"

      Case StdProcessData

        ' Exits unless exactly one of PostProcessingActive and the write flag is true. Processed
        ' files thus come from acquisition when the flag is set, and from post-processing when it
        ' is not.
        If (Not MyVar.PostProcessingActive And Not MyVar.WriteProcessedFilesDuringAcq) Or (MyVar.PostProcessingActive And MyVar.WriteProcessedFilesDuringAcq) Then Exit Sub
        MyType = "PRC_"
        ProcessingSteps.Add("Standard Process")

      Case MigratedData

        If (Not MyVar.PostProcessingActive And Not MyVar.WriteMigratedFilesDuringAcq) Or (MyVar.PostProcessingActive And MyVar.WriteMigratedFilesDuringAcq) Then Exit Sub
        MyType = "PRC_"
        ProcessingSteps.Add("Standard Process")
        ProcessingSteps.Add("Migration")

      Case DetectionData

        If (Not MyVar.PostProcessingActive And Not MyVar.WriteDetectedFilesDuringAcq) Or (MyVar.PostProcessingActive And MyVar.WriteDetectedFilesDuringAcq) Then Exit Sub
        MyType = "PRC_"
        ProcessingSteps.Add("Standard Process")
        ProcessingSteps.Add("Migration")
        ProcessingSteps.Add("Detection")

    End Select
    '******
    '******
    Index = 1

    ' Mid of 1000000 + Index from position 2 gives a six-digit zero-padded number, e.g. Index 1
    ' yields RAW_000001.Scan; the loop takes the first unused number.
    FileScan = MyVar.ZonePath & "\" & MyType & Mid(1000000 + Index, 2) & ".Scan"
    While My.Computer.FileSystem.FileExists(FileScan)
      Index += 1
      FileScan = MyVar.ZonePath & "\" & MyType & Mid(1000000 + Index, 2) & ".Scan"
    End While

    '******
    LongBuffer = System.Text.Encoding.Default.GetBytes("VH01")  'signature
    DataBytes(0) = LongBuffer(0)
    DataBytes(1) = LongBuffer(1)
    DataBytes(2) = LongBuffer(2)
    DataBytes(3) = LongBuffer(3)
    'Swath

    Buffer = System.Text.Encoding.Default.GetBytes("SW")
    DataBytes(4) = Buffer(0)
    DataBytes(5) = Buffer(1)
    ' Keeps only the low two bytes of the Integer, in little-endian order.
    Buffer = BitConverter.GetBytes(IdSwath)
    DataBytes(6) = Buffer(0)
    DataBytes(7) = Buffer(1)
    'Scan

    Buffer = System.Text.Encoding.Default.GetBytes("SC")
    DataBytes(8) = Buffer(0)
    DataBytes(9) = Buffer(1)
    Buffer = BitConverter.GetBytes(IDScan)
    DataBytes(10) = Buffer(0)
    DataBytes(11) = Buffer(1)
    'Config name
    Buffer = System.Text.Encoding.Default.GetBytes("CF")
    DataBytes(12) = Buffer(0)
    DataBytes(13) = Buffer(1)

    ' The config name fills bytes 14 to 269 with one byte per character (the first byte of its
    ' encoding), zero-padded and cut off after 256 characters.
    For i = 1 To 256
      If i <= Len(ConfigName) Then
        Buffer = System.Text.Encoding.Default.GetBytes(Mid(ConfigName, i, 1))
        DataBytes(13 + i) = Buffer(0)
      Else
        DataBytes(13 + i) = 0
      End If
    Next i
    'Type
    Buffer = System.Text.Encoding.Default.GetBytes("TY")
    DataBytes(270) = Buffer(0)
    DataBytes(271) = Buffer(1)
    Buffer = BitConverter.GetBytes(MyTypeCode)
    DataBytes(272) = Buffer(0)
    DataBytes(273) = Buffer(1)
    'NC
    Buffer = System.Text.Encoding.Default.GetBytes("NC")
    DataBytes(274) = Buffer(0)
    DataBytes(275) = Buffer(1)
    ' Counts all channels, including those skipped below for having no samples.
    Buffer = BitConverter.GetBytes(nChannels)
    DataBytes(276) = Buffer(0)
    DataBytes(277) = Buffer(1)
    'NP
    Buffer = System.Text.Encoding.Default.GetBytes("NP")
    DataBytes(278) = Buffer(0)
    DataBytes(279) = Buffer(1)
    Buffer = BitConverter.GetBytes(ProcessingSteps.Count)
    DataBytes(280) = Buffer(0)
    DataBytes(281) = Buffer(1)

    ' Index marks the last byte written; the records below are placed from Index + 1 onward.
    Index = 281
    'for each active channel
    For J = 1 To nChannels
      ' Channels are 1-based. Each channel with samples gets a 14-byte record: CH, channel number,
      ' sample count (layer count for detection data), then the minimum and maximum sweep IDs as
      ' four bytes each.
      If Channels(J).NSamples > 0 Then
        Buffer = System.Text.Encoding.Default.GetBytes("CH")  'ID CH
        DataBytes(Index + 1) = Buffer(0)
        DataBytes(Index + 2) = Buffer(1)
        Buffer = BitConverter.GetBytes(CShort(J))
        DataBytes(Index + 3) = Buffer(0)
        DataBytes(Index + 4) = Buffer(1)
        If MyDataType = DetectionData Then
          Buffer = BitConverter.GetBytes(MyVar.NumLayersForDetection(J))
        Else
          Buffer = BitConverter.GetBytes(Channels(J).NSamples)
        End If
        DataBytes(Index + 5) = Buffer(0)
        DataBytes(Index + 6) = Buffer(1)

        LongBuffer = BitConverter.GetBytes(Channels(J).IdSweepMin)
        DataBytes(Index + 7) = LongBuffer(0)
        DataBytes(Index + 8) = LongBuffer(1)
        DataBytes(Index + 9) = LongBuffer(2)
        DataBytes(Index + 10) = LongBuffer(3)
        LongBuffer = BitConverter.GetBytes(Channels(J).IdSweepMax)
        DataBytes(Index + 11) = LongBuffer(0)
        DataBytes(Index + 12) = LongBuffer(1)
        DataBytes(Index + 13) = LongBuffer(2)
        DataBytes(Index + 14) = LongBuffer(3)
        Index = Index + 14
      End If
    Next J
    'String table

    For J = 1 To ProcessingSteps.Count
      'ID PR
      Buffer = System.Text.Encoding.Default.GetBytes("PR")
      DataBytes(Index + 1) = Buffer(0)
      DataBytes(Index + 2) = Buffer(1)
      Index = Index + 2

      'Step name
      For i = 1 To 128
        ' Each step record is PR followed by the name in 128 zero-padded bytes, 130 bytes per
        ' step.
        If i <= Len(ProcessingSteps.Item(J)) Then
          Step_ = Mid(ProcessingSteps.Item(J), i, 1)
          Buffer = System.Text.Encoding.Default.GetBytes(Step_)
          DataBytes(Index + i) = Buffer(0)
        Else
          DataBytes(Index + i) = 0
        End If
      Next i
      Index = Index + 128
    Next J

    ' Moves Index from the last written byte to the first free one, since the sweep loop writes at
    ' DataBytes(Index) directly.
    Index = Index + 1


    For J = 1 To SweepCounter
      ' Sweeps whose channel exceeds the configured count are left out.
      If MySweeps(J).IdChannel <= nChannels Then
        'ID D
        ByteBuffer = System.Text.Encoding.Default.GetBytes("D")
        ByteCode = BitConverter.GetBytes(MySweeps(J).Code)
        ByteChannel = BitConverter.GetBytes(MySweeps(J).IdChannel)
        ByteWheelCounter = BitConverter.GetBytes(MySweeps(J).WheelCounter)
        ByteClockCounter = BitConverter.GetBytes(MySweeps(J).ClockCounter)

        DataBytes(Index) = ByteBuffer(0)
        DataBytes(Index + 1) = ByteCode(0)
        DataBytes(Index + 2) = ByteChannel(0)
        DataBytes(Index + 3) = ByteChannel(1)

        Index += 4
        For K = 0 To 3
          DataBytes(Index + K) = ByteWheelCounter(K)
          DataBytes(Index + K + 4) = ByteClockCounter(K)
        Next K

        Index = Index + 8
        For K = 1 To MySweeps(J).NSamplers
          ' Samples for this sweep are read from MyLongJ2Buffer starting at IndexBuffer; e.g.
          ' IndexBuffer 101 with 512 samplers reads elements 101 to 612.
          Buffer = BitConverter.GetBytes(MyLongJ2Buffer(K + MySweeps(J).IndexBuffer - 1))
          DataBytes(Index) = Buffer(0)
          If MyTypeCode = 2 Then DataBytes(Index + 1) = Buffer(1)
          Index = Index + MyTypeCode
        Next K
      End If
    Next J

    ' Zero-fills the positions after Index up to the last byte, so data left in the shared buffer
    ' by an earlier, longer scan is not written again.
    While Index < Max__Bytes - 1

      Index += 1
      DataBytes(Index) = 0

    End While


    ' Writes the entire buffer rather than just the used part, so the file length is always
    ' Max__Bytes.
    My.Computer.FileSystem.WriteAllBytes(FileScan, DataBytes, False)

  End Sub

#End Region

#End Region

End Module
