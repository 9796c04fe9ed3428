' Builds, writes and reads scan files laid out as a fixed 282-byte tagged header, one 14-byte CH
' record per channel, one 130-byte PR record per processing step, and then sweep records of a
' 12-byte header followed by Int16 samples. When acquiring, an Init overload sizes the DataBytes
' buffer, AddSweep appends records and gives each record's offset to its DXIChannel, and
' WriteFileScan fills the header and saves the buffer when MaxSweep sweeps are held or when
' WriteEndAcq is called. When reading, InitFromFile runs ReadHeader, Load and a GetSweepIndex loop
' that registers each record's offset and time stamp with its channel. GetData, GetSweep and
' GetAllDataReal then read samples at those offsets. Every reader and writer moves the single
' CurrentRec cursor, so a GetData or GetSweep call between GetSweepIndex calls changes where the
' next index read starts.
Option Strict Off
Option Explicit On

Imports GredDXI
Imports HD_DataConverter.GredDXI
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Convert
Imports GPRConfigurationNET
Imports GPRConfigurationNET.Object_Classes
Imports System.Collections.Generic
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports System
Imports GRED_Basic
Imports System.Math

''' <summary>
''' DXIScan class
''' Manage DXI40 scan according to DXI40 specifications
''' </summary>
''' <remarks></remarks>
Public Class DXIScan
    ''' <summary>
    ''' Channels(). All channels data array
    ''' </summary>
    ''' <remarks></remarks>
    Public Channels(256) As DXIChannel
    ''' <summary>
    ''' IDSwath
    ''' </summary>
    ''' <remarks></remarks>
    Public IdSwath As Integer

    ''' <summary>
    ''' ID scan
    ''' </summary>
    ''' <remarks></remarks>
    Public IDScan As Integer
    ''' <summary>
    ''' nChannels. Number of system channels
    ''' </summary>
    ''' <remarks></remarks>
    Public nChannels As Integer
    ''' <summary>
    ''' IdChannel(). Channel id array
    ''' </summary>
    ''' <remarks></remarks>
    Public IdChannel() As Integer
    ''' <summary>
    ''' IdSweepMin(). Lower Sweep Id array
    ''' </summary>
    ''' <remarks></remarks>
    Public IdSweepMin(256) As Integer
    ''' <summary>
    ''' IdSweepMax(). Higher Sweep Id array
    ''' </summary>
    ''' <remarks></remarks>
    Public IdSweepMax(256) As Integer
    ''' <summary>
    ''' Number of samples for each channel
    ''' </summary>
    ''' <remarks></remarks>
    Public nSamplers(256) As Integer
    ''' <summary>
    ''' System Configuration Name
    ''' </summary>
    ''' <remarks></remarks>
    Public ConfigName As String
    ''' <summary>
    ''' Processing steps list
    ''' </summary>
    ''' <remarks></remarks>
    Public ProcessingSteps As New Collection
    ''' <summary>
    ''' Reference to system configuration
    ''' </summary>
    ''' <remarks></remarks>
    Private SystemConfig As GPR_System_Configuration
    ''' <summary>
    ''' Maximum number of sweep records held in one buffer and written to one file. AddSweep saves
    ''' the file when its counter reaches this, and each Init reserves this many sweep ids per
    ''' channel.
    ''' </summary>
    Private Const MaxSweep As Integer = 32000
    ''' <summary>
    ''' File version
    ''' </summary>
    ''' <remarks></remarks>
    Private Version As String
    ''' <summary>
    ''' Single data bytes size (2 or 4)
    ''' </summary>
    ''' <remarks></remarks>
    Private SingleDataBytes As Short = 2

    ''' <summary>
    ''' Position of first sweep record in file
    ''' </summary>
    ''' <remarks></remarks>
    Private StartDataRec As Long
    ''' <summary>
    ''' Current record
    ''' </summary>
    ''' <remarks></remarks>
    Private CurrentRec As Long
    ''' <summary>
    ''' Sweep counter
    ''' </summary>
    ''' <remarks></remarks>
    Private SWeepCounter As Integer
    ''' <summary>
    ''' Mission path
    ''' </summary>
    ''' <remarks></remarks>
    Dim MissionPath As String
    ''' <summary>
    ''' File name
    ''' </summary>
    ''' <remarks></remarks>
    Private FileName As String

    ''' <summary>
    ''' Data bytes array
    ''' </summary>
    ''' <remarks></remarks>
    Private DataBytes() As Byte

    ''' <summary>
    ''' Is full if is equal to true
    ''' </summary>
    ''' <remarks></remarks>
    Public IsFull As Boolean = False

    ''' <summary>
    ''' Native routine from GredDXIF6.DLL, called by the GetAllDataReal overloads with a sample
    ''' count, the first Int16 element to read and the first Single element to fill.
    ''' </summary>
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    ''' <summary>
    ''' Prepares an empty buffer for acquiring the first scan of a swath, giving every configured
    ''' channel sweep ids 1 to MaxSweep. Channels, IdSweepMin, IdSweepMax and nSamplers are indexed
    ''' by the channel's configured Id, not by its position in the configuration, so ids must lie in
    ''' 0 to 256.
    ''' </summary>
    Public Sub Init(ByVal System_Config As GPR_System_Configuration, ByVal Processing_Steps As Collection, ByVal Mission_Path As String, ByVal Id_Swath As Integer, ByVal Id_Scan As Integer)
        ' Reads a scan from file
        Dim Cid As Integer
        SystemConfig = System_Config
        nChannels = System_Config.Channels.Count
        ConfigName = System_Config.Name

        MissionPath = Mission_Path
        IdSwath = Id_Swath
        IDScan = Id_Scan
        ' A Nothing argument keeps the current ProcessingSteps collection, which starts empty. The
        ' header size and the RAW_/PRC_ file prefix follow whichever collection is kept.
        If Processing_Steps IsNot Nothing Then ProcessingSteps = Processing_Steps
        ' The write cursor starts just past the header that WriteFileScan fills later: 282 fixed
        ' bytes, 14 per channel record and 130 per processing step. With 2 channels and no steps,
        ' the first sweep record goes at 282 + 28 = 310.
        CurrentRec = 282 + SystemConfig.Channels.Count * 14 + ProcessingSteps.Count * 130

        ' Counts sweeps held in the buffer since the last file write; AddSweep compares it with
        ' MaxSweep.
        SWeepCounter = 0

        ' The buffer is sized for MaxSweep records using the largest channel sample count. For 512
        ' samples at 2 bytes that is 32000 * (12 + 1024) bytes plus the header. It holds MaxSweep
        ' records of any channel.
        ReDim DataBytes(CurrentRec + MaxSweep * (12 + MaxChannelSamples() * SingleDataBytes))
        For i = 0 To SystemConfig.Channels.Count - 1
            Cid = SystemConfig.Channels(i).Id
            Channels(Cid) = New DXIChannel
            IdSweepMin(Cid) = 1
            IdSweepMax(Cid) = MaxSweep
            nSamplers(Cid) = SystemConfig.Channels(i).NSamples
            ' Each DXIChannel receives its configuration and sweep id range, and later stores the
            ' byte offset of each of its sweep records.
            Channels(Cid).Init(SystemConfig.Channels(i), IdSweepMin(Cid), IdSweepMax(Cid))
        Next

    End Sub

    ''' <summary>
    ''' Init a scan given previous in the same file
    ''' </summary>
    ''' <param name="System_Config"></param>
    ''' <param name="Processing_Steps"></param>
    ''' <param name="Mission_Path"></param>
    ''' <param name="PreviousScan"></param>
    ''' <remarks></remarks>
    Public Sub Init(ByVal System_Config As GPR_System_Configuration, ByVal Processing_Steps As Collection, ByVal Mission_Path As String, ByVal PreviousScan As DXIScan)
        ' Reads a scan from file
        Dim Cid As Integer
        SystemConfig = System_Config
        nChannels = System_Config.Channels.Count
        ConfigName = System_Config.Name

        MissionPath = Mission_Path
        IdSwath = PreviousScan.IdSwath
        ' The new scan continues the previous one in the same swath with the next scan number.
        IDScan = PreviousScan.IDScan + 1
        If Processing_Steps IsNot Nothing Then ProcessingSteps = Processing_Steps
        CurrentRec = 282 + SystemConfig.Channels.Count * 14 + ProcessingSteps.Count * 130

        SWeepCounter = 0

        ReDim DataBytes(CurrentRec + MaxSweep * (12 + MaxChannelSamples() * SingleDataBytes))
        For i = 0 To SystemConfig.Channels.Count - 1
            Cid = SystemConfig.Channels(i).Id
            Channels(Cid) = New DXIChannel
            ' Sweep ids continue from the previous scan. If its range ended at 32000, this one
            ' covers 32001 to 64000, which is MaxSweep ids.
            IdSweepMin(Cid) = PreviousScan.IdSweepMax(Cid) + 1
            IdSweepMax(Cid) = IdSweepMin(Cid) + MaxSweep - 1
            nSamplers(Cid) = SystemConfig.Channels(i).NSamples
            Channels(Cid).Init(SystemConfig.Channels(i), IdSweepMin(Cid), IdSweepMax(Cid))
        Next

    End Sub

    ''' <summary>
    ''' Largest NSamples over the configured channels, or 0 when there are none. It is used only to
    ''' size DataBytes, so a buffer of MaxSweep records fits whichever channel each record belongs
    ''' to.
    ''' </summary>
    Private Function MaxChannelSamples() As Integer
        Dim m As Integer = 0
        For k As Integer = 0 To SystemConfig.Channels.Count - 1
            m = Max(m, SystemConfig.Channels(k).NSamples)
        Next
        Return m
    End Function

    ''' <summary>
    ''' Load Scan from file
    ''' </summary>
    ''' <param name="FileScan"></param>
    ''' <remarks></remarks>
    Public Sub InitFromFile(ByVal System_Config As GPR_System_Configuration, ByRef Mission_path As String, ByVal FileScan As String)
        Dim isInterpolated As Boolean
        Dim ChannelId, WheelCounter, ClockCounter As Integer
        ' Starting at 0 makes the loop below run at least once. GetSweepIndex returns -1 at the
        ' end of the data, which stops it.
        Dim RecOffset As Long = 0
        Dim TimeStamp As Double
        SystemConfig = System_Config
        MissionPath = Mission_path
        ' ReadHeader fills nChannels, nSamplers and the per-channel sweep id ranges used below. It
        ' also sets StartDataRec to a nonzero value, so Load does not read the header again.
        ReadHeader(FileScan)

        For i = 0 To SystemConfig.Channels.Count - 1
            ChannelId = SystemConfig.Channels(i).Id
            Channels(ChannelId) = New DXIChannel
            Channels(ChannelId).Init(SystemConfig.Channels(i), IdSweepMin(ChannelId), IdSweepMax(ChannelId))
            Channels(ChannelId).IdChannel = ChannelId
        Next
        ' Load replaces DataBytes with the whole file and moves CurrentRec to the first sweep
        ' record.
        Load(FileScan)
        Do While RecOffset >= 0
            ' The returned value is the record offset, and -1 ends the loop.
            RecOffset = GetSweepIndex(isInterpolated, ChannelId, ClockCounter, WheelCounter)
            ' Records whose channel id is outside 1..nChannels are skipped. After the final -1
            ' return, ChannelId keeps its last value, but the RecOffset > 0 test below keeps that
            ' call from adding anything.
            If ChannelId > 0 And ChannelId <= nChannels Then
                ' Clock counts are scaled by 0.00001, so a ClockCounter of 250000 gives a time
                ' stamp of 2.5.
                TimeStamp = ClockCounter * 0.00001
                If RecOffset > 0 Then Channels(ChannelId).AddSweep(RecOffset, TimeStamp)
            End If
        Loop
    End Sub

    ' Reload sweeps indexes

    Public Sub Reload()
        ' InitFromFile rereads FileName, the path kept by the last ReadHeader call, and rebuilds
        ' every channel and its sweep offsets from scratch.
        StartDataRec = 0
        InitFromFile(SystemConfig, MissionPath, FileName)
    End Sub
    ''' <summary>
    ''' Load scan data from file
    ''' </summary>
    ''' <param name="File_Name"></param>
    ''' <remarks></remarks>
    Public Sub Load(ByVal File_Name As String)
        ' The header is read only when no data start is known yet, because StartDataRec is needed
        ' to place the read cursor.
        If StartDataRec = 0 Then ReadHeader(File_Name)
        ' The whole file, header included, becomes the buffer, so the sweep offsets kept by the
        ' channels are absolute file positions.
        DataBytes = My.Computer.FileSystem.ReadAllBytes(File_Name)
        CurrentRec = StartDataRec + 2
        IsFull = True
    End Sub
    ''' <summary>
    ''' Parses a scan file header in two passes. The first pass reads a fixed 282-byte block of
    ''' two-letter tags and values. The second reads a block, sized from the NC and NP counts, that
    ''' holds CH and PR records. It also sets FileName, StartDataRec and CurrentRec, and the Finally
    ''' block closes the file on every path.
    ''' </summary>
    Public Sub ReadHeader(ByVal File_Name As String)
        Dim ASCIIStr As String
        Dim FileData As FileStream
        Dim i As Integer
        Dim TempProcessingSteps As Integer
        Dim TempChannel As Integer
        Dim SizeStepStr As Integer
        Dim ProcessingStr As String

        Dim ByteStr() As Byte
        FileName = File_Name
        FileData = File.OpenRead(FileName)
        Try

        ' Bytes 0 to 3 hold the VH01 marker written by WriteFileScan, so Version becomes its last
        ' two characters; the tagged fields start at byte 4.
        ReDim ByteStr(281)
        For i = 0 To 281
            ByteStr(i) = FileData.ReadByte()
        Next
        Me.Version = Encoding.Default.GetString(ByteStr, 2, 2)
        i = 4
        ' Each field is a two-byte ASCII tag followed by its value, and an unknown tag only
        ' advances past the tag. In a file from WriteFileScan the last tag is NP at bytes 278-281,
        ' which leaves i at 282 and ends the loop.
        Do While i < 281
            ASCIIStr = Encoding.Default.GetString(ByteStr, i, 2)
            i += 2
            Select Case ASCIIStr
                Case "SW"
                    ' Only two bytes are read, and WriteFileScan stores only the low two bytes of
                    ' IdSwath, so a swath id must fit the Int16 range to be read back unchanged.
                    IdSwath = BitConverter.ToInt16(ByteStr, i)
                    i += 2
                Case "SC"
                    IDScan = BitConverter.ToInt16(ByteStr, i)

                    i += 2
                Case "CF"
                    ' The configuration name takes 256 bytes. WriteFileScan pads it with zero
                    ' bytes, and those stay in the decoded string as null characters.
                    Me.ConfigName = Encoding.Default.GetString(ByteStr, i, 256)
                    i += 256
                Case "TY"
                    ' TY sets the sample width in bytes; the sample loops in this class copy data
                    ' only when it is 2.
                    Me.SingleDataBytes = BitConverter.ToInt16(ByteStr, i)
                    i += 2
                Case "NC"
                    Me.nChannels = BitConverter.ToInt16(ByteStr, i)
                    i += 2
                Case "NP"
                    TempProcessingSteps = BitConverter.ToInt16(ByteStr, i)
                    i += 2
            End Select
        Loop
        ' nChannels must fit the 0..256 index range of the per-channel arrays, and the step count
        ' must not be negative; otherwise the second block cannot be sized.
        If Me.nChannels < 0 OrElse Me.nChannels > UBound(nSamplers) OrElse TempProcessingSteps < 0 Then
            FileData.Close()
            Throw New InvalidDataException("Invalid scan header in " & FileName)
        End If
        ' This is the size of the second block minus one, because it is used as an inclusive upper
        ' bound. With 2 channels and 1 step it is 2*14 + 130 - 1 = 157, so 158 bytes are read.
        SizeStepStr = Me.nChannels * 14 + TempProcessingSteps * 130 - 1
        ' Steps read from the file replace any held ones.
        Me.ProcessingSteps.Clear()
        ReDim ByteStr(SizeStepStr)
        For i = 0 To SizeStepStr
            ByteStr(i) = FileData.ReadByte()
        Next
        i = 0
        ' A CH record holds the tag, a 2-byte channel id, a 2-byte sample count and 4-byte first
        ' and last sweep ids. A PR record holds the tag and 128 bytes of text.
        Do While i < SizeStepStr
            ASCIIStr = Encoding.Default.GetString(ByteStr, i, 2)
            i += 2
            Select Case ASCIIStr
                Case "CH"
                    TempChannel = BitConverter.ToInt16(ByteStr, i)
                    i += 2
                    ' The channel id indexes nSamplers, IdSweepMin and IdSweepMax, and the sample
                    ' count must not be negative, so out-of-range values are rejected before any
                    ' array write.
                    If TempChannel < 0 OrElse TempChannel > UBound(nSamplers) OrElse BitConverter.ToInt16(ByteStr, i) < 0 Then
                        FileData.Close()
                        Throw New InvalidDataException("Invalid channel record in " & FileName)
                    End If
                    nSamplers(TempChannel) = BitConverter.ToInt16(ByteStr, i)
                    i += 2
                    IdSweepMin(TempChannel) = BitConverter.ToInt32(ByteStr, i)
                    i += 4
                    IdSweepMax(TempChannel) = BitConverter.ToInt32(ByteStr, i)
                    i += 4

                Case "PR"
                    ' Step text keeps the zero padding written by WriteFileScan.
                    ProcessingStr = Encoding.Default.GetString(ByteStr, i, 128)
                    ProcessingSteps.Add(ProcessingStr)
                    i += 128
            End Select
        Loop

        ' StartDataRec ends up two bytes before the first sweep record. With 2 channels and no
        ' steps, SizeStepStr is 27, StartDataRec 308 and CurrentRec 310, which equals 282 + 2*14.
        StartDataRec = SizeStepStr + 281
        CurrentRec = StartDataRec + 2
        Finally
            FileData.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reset reading pointers
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetGetSweep()
        ' Moves the read cursor back to the first sweep record, so GetSweepIndex can walk the
        ' records again from the start.
        CurrentRec = StartDataRec + 2
    End Sub
    ''' <summary>
    ''' Retrieves swee index,counters and flags for next sweep
    ''' </summary>
    ''' <param name="Interpolated"></param>
    ''' <param name="IdChannel"></param>
    ''' <param name="ClockCounter"></param>
    ''' <param name="WheelCounter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSweepIndex(ByRef Interpolated As Boolean, ByRef IdChannel As Integer, ByRef ClockCounter As Integer, ByRef WheelCounter As Integer) As Integer
        ' Static locals here belong to this instance. Length is taken from DataBytes on the first
        ' call and kept for all later calls.
        Static Length As Long = 0
        Static IdChannelStr As String
        If Length = 0 Then Length = DataBytes.Length

        ' Returns the record's start offset and advances CurrentRec to the next record, or returns
        ' -1 when 12 or fewer bytes remain.
        If CurrentRec < Length - 12 Then
            GetSweepIndex = CurrentRec
            IdChannelStr = Encoding.Default.GetString(DataBytes, CurrentRec, 2)
            ' The tag is D followed by the code given to AddSweep, and code 1 marks the sweep as
            ' interpolated.
            Interpolated = (IdChannelStr = "D1")
            CurrentRec += 2
            IdChannel = BitConverter.ToInt16(DataBytes, CurrentRec)
            CurrentRec += 2
            WheelCounter = BitConverter.ToInt32(DataBytes, CurrentRec)
            CurrentRec += 4
            ClockCounter = BitConverter.ToInt32(DataBytes, CurrentRec)
            CurrentRec += 4
            ' Samples are skipped only for 2-byte data and a known channel; otherwise only the
            ' 12-byte header is passed. A record for a 512-sample channel at offset 310 moves the
            ' cursor to 310 + 12 + 1024 = 1346.
            If SingleDataBytes = 2 And IdChannel > 0 And IdChannel <= nChannels Then
                CurrentRec += nSamplers(IdChannel) * 2
            End If
        Else
            GetSweepIndex = -1
        End If
    End Function
    ''' <summary>
    ''' Retrieve all channel samples Real format for one channel until a campx
    ''' modified 06/12/2017 with Ycell parameter
    ''' </summary>
    ''' <param name="ReferenceRadarTimeStamp"></param>
    ''' <param name="IdChannel"></param>
    ''' <param name="YCell"></param>
    ''' <param name="TimeStamp"></param>
    ''' <param name="MaxCamp"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Public Sub GetAllDataReal(ByVal ReferenceRadarTimeStamp As Double, ByVal IdChannel As Integer, ByVal YCell As Single, ByRef TimeStamp() As Double, ByVal MaxCamp As Integer, ByRef Value() As Single)

        Dim Camp, IdSample2, IdOffset As Integer
        Dim CurrentSweep As Integer
        ' J2Buffer is indexed from 1 with one slot per sample, as GetData fills it.
        Dim J2Buffer(Channels(IdChannel).MyConfig.NSamples) As Short
        Dim LocalYcellCounter As Integer

        ' Temporary for DXI3 store
        Dim si As Integer
        Dim Ne As Integer

        ' Switches the current drive and directory to ApplicationPath before any sample conversion
        ' below.
        ChDrive(ApplicationPath)
        ChDir(ApplicationPath)
        IdOffset = 0
        ' With exactly three processing steps, each sweep's output is built from its first four
        ' samples only; otherwise all samples are converted.
        If ProcessingSteps.Count = 3 Then
            ' The number of sweeps returned is the smallest of the channel's CampX, the caller's
            ' MaxCamp and CampRec.
            Ne = Min(Channels(IdChannel).CampX, MaxCamp)
            Ne = Min(Channels(IdChannel).CampRec, Ne)
            ' The block length is 0.5 / YCell converted to Integer, so YCell 0.05 gives 10 and
            ' each sweep gets four blocks of 10 values.
            LocalYcellCounter = 0.5 / YCell
            For CurrentSweep = 1 To Ne
                ' Time stamps are made relative to ReferenceRadarTimeStamp and are indexed from 1
                ' by sweep.
                TimeStamp(CurrentSweep) = Channels(IdChannel).TimeStamp(CurrentSweep) - ReferenceRadarTimeStamp
                ' Reads samples 1 to 4 of the sweep into J2Buffer(1..4). Because the offset
                ' argument is the literal 0, each call starts again at J2Buffer(1).
                GetData(IdChannel, CurrentSweep, 1, 4, 0, J2Buffer)
                ' Clears the sweep's whole NSamples slot, so any values past the four blocks are
                ' zero.
                For IdSample2 = 1 To Channels(IdChannel).MyConfig.NSamples
                    Value(IdSample2 + IdOffset) = 0
                Next
                ' With LocalYcellCounter 10, slot positions 1-10 take sample 1, 11-20 take sample
                ' 2, 21-30 take sample 3 and 31-40 take sample 4. The blocks stay inside the slot
                ' only while 4 * LocalYcellCounter <= NSamples.
                For si = 1 To LocalYcellCounter
                    Value(si + IdOffset) = J2Buffer(1)
                    Value(si + IdOffset + LocalYcellCounter) = J2Buffer(2)
                    Value(si + IdOffset + 2 * LocalYcellCounter) = J2Buffer(3)
                    Value(si + IdOffset + 3 * LocalYcellCounter) = J2Buffer(4)
                Next
                ' Sweep k occupies Value(1 + (k-1)*NSamples) to Value(k*NSamples).
                IdOffset += Channels(IdChannel).MyConfig.NSamples
            Next
        Else
            ' Old code
            Ne = Min(Channels(IdChannel).CampX, MaxCamp)
            Ne = Min(Channels(IdChannel).CampRec, Ne)
            For Camp = 1 To Ne
                TimeStamp(Camp) = Channels(IdChannel).TimeStamp(Camp) - ReferenceRadarTimeStamp
                ' Reads every sample of sweep Camp, then converts NSamples values into Value
                ' starting at this sweep's slot.
                GetData(IdChannel, Camp, 1, Channels(IdChannel).MyConfig.NSamples, 0, J2Buffer)
                ConvInt2ToReal(Channels(IdChannel).MyConfig.NSamples, J2Buffer(1), Value(1 + IdOffset))
                IdOffset = IdOffset + Channels(IdChannel).MyConfig.NSamples
            Next

        End If

    End Sub
    ''' <summary>
    ''' Retrieve all channel samples Real format for one channel M added only used as caampx
    ''' modified 06/12/2017 with Ycell parameter
    ''' modified 10/04/2020 caampx updated
    ''' </summary>
    ''' <param name="ReferenceRadarTimeStamp"></param>
    ''' <param name="IdChannel"></param>
    ''' <param name="YCell"></param>
    ''' <param name="CampX"></param>
    ''' <param name="TimeStamp"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Public Sub GetAllDataReal(ByVal ReferenceRadarTimeStamp As Double, ByVal IdChannel As Integer, ByVal YCell As Single, ByRef CampX As Integer, ByRef TimeStamp() As Double, ByRef Value() As Single)

        Dim Camp, IdSample2, IdOffset As Integer
        Dim CurrentSweep As Integer
        Dim J2Buffer(Channels(IdChannel).MyConfig.NSamples) As Short
        Dim LocalYcellCounter As Integer

        ' Temporary for DXI3 store
        Dim si As Integer
        Dim Ne As Integer
        ChDrive(ApplicationPath)
        ChDir(ApplicationPath)
        IdOffset = 0
        If ProcessingSteps.Count = 3 Then
            ' Unlike the other overload, this one has no caller limit; only the channel's CampX
            ' and CampRec bound the count.
            Ne = Channels(IdChannel).CampX
            Ne = Min(Channels(IdChannel).CampRec, Ne)
            ' Same block length rule as the other overload, so YCell 0.05 again gives four blocks
            ' of 10.
            LocalYcellCounter = 0.5 / YCell
            For CurrentSweep = 1 To Ne
                TimeStamp(CurrentSweep) = Channels(IdChannel).TimeStamp(CurrentSweep) - ReferenceRadarTimeStamp
                GetData(IdChannel, CurrentSweep, 1, 4, 0, J2Buffer)
                For IdSample2 = 1 To Channels(IdChannel).MyConfig.NSamples
                    Value(IdSample2 + IdOffset) = 0
                Next
                For si = 1 To LocalYcellCounter
                    Value(si + IdOffset) = J2Buffer(1)
                    Value(si + IdOffset + LocalYcellCounter) = J2Buffer(2)
                    Value(si + IdOffset + 2 * LocalYcellCounter) = J2Buffer(3)
                    Value(si + IdOffset + 3 * LocalYcellCounter) = J2Buffer(4)
                Next
                IdOffset += Channels(IdChannel).MyConfig.NSamples
            Next
        Else
            ' Old code
            Ne = Channels(IdChannel).CampX
            Ne = Min(Channels(IdChannel).CampRec, Ne)

            ' In this branch the output is appended after the CampX sweeps already in Value and
            ' TimeStamp. With CampX 100 and 512 samples, the first value lands at Value(51201) and
            ' its time at TimeStamp(101).
            IdOffset = CampX * Channels(IdChannel).MyConfig.NSamples
            For Camp = 1 To Ne
                TimeStamp(Camp + CampX) = Channels(IdChannel).TimeStamp(Camp) - ReferenceRadarTimeStamp
                GetData(IdChannel, Camp, 1, Channels(IdChannel).MyConfig.NSamples, 0, J2Buffer)
                ConvInt2ToReal(Channels(IdChannel).MyConfig.NSamples, J2Buffer(1), Value(1 + IdOffset))
                IdOffset = IdOffset + Channels(IdChannel).MyConfig.NSamples
            Next
            ' The caller's CampX grows by the sweeps added, ready for the next call. The
            ' three-step branch above neither reads nor updates it.
            CampX = CampX + Ne
        End If

    End Sub
    ''' <summary>
    ''' Reads Markers list from file
    ''' </summary>
    ''' <param name="Markers"></param>
    ''' <remarks></remarks>
    Public Sub GetMarkers(ByRef Markers As Collection)
        Dim NMarkers As Integer
        Dim counter As Integer
        Dim NPoints As Integer
        Dim HDFileNum As Integer
        Dim temps As String
        Dim ii As Integer
        Dim IdLine As Integer
        Dim IdCh As Integer
        Dim TCoord As Single
        Dim Depth As Single
        Dim IdSweep As Integer
        Dim IdSample As Integer
        Dim TCoordf As Single
        Dim ytot As Single
        Dim xtot As Single
        Dim SinglePoint As SinglePoint
        'HyperDeep markers file is markers.dat
        HDFileNum = FreeFile()
        temps = MissionPath & "\markers.dat"
        ' A missing markers.dat leaves Markers unchanged.
        If My.Computer.FileSystem.FileExists(temps) Then
            FileOpen(HDFileNum, temps, OpenMode.Input)
            Try

            Do Until EOF(HDFileNum)
                temps = (LineInput(HDFileNum))
                ' Lines are scanned until a <MARKERS> line, after which the marker count is read.
                If temps = "<MARKERS>" Then
                    Input(HDFileNum, NMarkers)

                    For counter = 1 To NMarkers
                        ' The first line of each marker is skipped, and the second gives its type,
                        ' which is compared in upper case.
                        temps = LineInput(HDFileNum)
                        temps = LineInput(HDFileNum)

                        Select Case UCase(temps)
                            Case "MARKER2"
                                ' For MARKER2, lines are skipped up to <POINTS>. Then the point
                                ' count is read and, for each point, IdLine, IdCh, TCoord, ytot,
                                ' Depth and xtot in that order. For other types only the two lines
                                ' above are consumed.
                                Do Until temps = "<POINTS>"
                                    temps = LineInput(HDFileNum)
                                Loop

                                Input(HDFileNum, NPoints)
                                For ii = 1 To NPoints
                                    Input(HDFileNum, IdLine)
                                    ' IdCh indexes Channels, so each point must name a channel set
                                    ' up by an Init call.
                                    Input(HDFileNum, IdCh)
                                    Input(HDFileNum, TCoord)
                                    Input(HDFileNum, ytot)
                                    Input(HDFileNum, Depth)
                                    Input(HDFileNum, xtot)

                                    ' The sweep is (TCoord - Xs) / XCell + 1, rounded to an
                                    ' Integer, so Xs 0, XCell 0.05 and TCoord 1.0 give 21.
                                    IdSweep = (TCoord - Channels(IdCh).MyConfig.Xs) / Channels(IdCh).MyConfig.XCell + 1
                                    ' The sample index comes from depth: Depth 1.0 with YCell 0.05
                                    ' gives 21.
                                    IdSample = Depth / Channels(IdCh).MyConfig.YCell + 1
                                    ' Coordinate measured from this scan's first sweep. With
                                    ' IdSweepMin 32001, IdSweep 32021, XCell 0.05 and Xs 0, it is
                                    ' 1.0.
                                    TCoordf = (IdSweep - IdSweepMin(IdCh)) * Channels(IdCh).MyConfig.XCell + Channels(IdCh).MyConfig.Xs
                                    If IdSweep >= IdSweepMin(IdCh) And IdSweep <= IdSweepMax(IdCh) Then
                                        ' Only points of this swath inside this scan's sweep range
                                        ' are kept.
                                        If IdLine = IdSwath Then
                                            SinglePoint = New SinglePoint
                                            With SinglePoint
                                                .IdChannel = IdCh
                                                ' The stored sweep index is relative to the scan,
                                                ' with 1 for its first sweep.
                                                .IdSWeep = IdSweep - IdSweepMin(IdCh) + 1
                                                .IdSample = IdSample
                                                .LCoord = ytot
                                                .TCoord = TCoordf
                                                .Depth = Depth
                                                .Code = 9
                                            End With
                                            Markers.Add(SinglePoint)
                                        End If
                                    End If
                                Next
                        End Select
                    Next
                End If
            Loop
            Finally
                ' The file number is released even when parsing throws.
                FileClose(HDFileNum)
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Clears the buffer
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ResetData()
        ' Drops the sweep data by shrinking the buffer to one byte. The offsets held by Channels
        ' are not cleared.
        ReDim DataBytes(0)
    End Sub

    ''' <summary>
    ''' Retrieve a data part of a given sweep
    ''' Original from DLL converted to Vb.net for HD module
    ''' </summary>
    ''' <param name="IdChannel"></param>
    ''' <param name="IdSweep"></param>
    ''' <param name="IdSample1"></param>
    ''' <param name="IdSample2"></param>
    ''' <param name="IdOffset">Position in the data array</param>
    ''' <param name="J2Buffer">The return array of data</param>
    ''' <returns>First position in J2Buffer array</returns>
    ''' <remarks></remarks>
    Function GetData(ByVal IdChannel As Integer, ByVal IdSweep As Integer, ByVal IdSample1 As Integer, ByVal IdSample2 As Integer, ByRef IdOffset As Integer, ByRef J2Buffer() As Short) As Integer
        Dim IdS As Short
        Dim i As Integer
        Static Length As Long = 0
        IdS = CShort(IdSweep Mod 4096)

        ' Length is cached on the first call of this instance, the same way as in GetSweepIndex.
        If Length = 0 Then Length = DataBytes.Length
        ' Starts at the record offset the channel stored for this sweep, from AddSweep or the
        ' InitFromFile loop. This moves the shared CurrentRec cursor.
        CurrentRec = Channels(IdChannel).NRec(IdSweep)
        ' The check requires the 12-byte record header and all samples up to IdSample2 to lie
        ' inside the buffer.
        If CurrentRec <= Length - 12 - IdSample2 * SingleDataBytes Then
            ' Returns 1 when the range fits and -1, with J2Buffer untouched, when it does not.
            ' With a 100000-byte buffer and IdSample2 512, the record must start at or before
            ' 100000 - 12 - 1024 = 98964.
            GetData = 1
            ' Skips the 12-byte header and the samples before IdSample1. IdSample1 5 with 2-byte
            ' data starts 12 + 8 = 20 bytes into the record.
            CurrentRec += 12 + (IdSample1 - 1) * SingleDataBytes
            ' Only 2-byte samples are copied; for other widths the call still returns 1 and leaves
            ' J2Buffer as it was.
            Select Case SingleDataBytes
                Case 2
                    For i = IdSample1 To IdSample2
                        ' Samples go to J2Buffer(IdOffset + 1) onward, and IdOffset is advanced by
                        ' the count copied, so successive calls with the same variable append.
                        J2Buffer(IdOffset + 1) = BitConverter.ToInt16(DataBytes, CurrentRec)
                        CurrentRec += SingleDataBytes
                        IdOffset += 1
                    Next

            End Select

        Else
            GetData = -1
        End If
    End Function
    ''' <summary>
    ''' Retrieve a sweep given a NRec (record position)
    ''' NRec=value returned from getsweeepindex function
    ''' </summary>
    ''' <param name="NRec"></param>
    ''' <param name="Interpolated"></param>
    ''' <param name="IdChannel"></param>
    ''' <param name="ClockCounter"></param>
    ''' <param name="WheelCounter"></param>
    ''' <param name="J2Buffer"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetSweep(ByVal NRec As Long, ByRef Interpolated As Boolean, ByRef IdChannel As Integer, ByRef ClockCounter As Integer, ByRef WheelCounter As Integer, ByRef J2Buffer() As Short) As Integer

        Static Count As Integer
        Static IdChannelStr As String

        GetSweep = -1
        ' Reads the record at NRec directly, whatever the current cursor position, and leaves
        ' CurrentRec just past it.
        CurrentRec = NRec

        IdChannelStr = Encoding.Default.GetString(DataBytes, CurrentRec, 2)
        Interpolated = (IdChannelStr = "D1")
        CurrentRec += 2
        IdChannel = BitConverter.ToInt16(DataBytes, CurrentRec)
        If IdChannel = 1 Then
            IdChannel = 1
        End If

        CurrentRec += 2
        WheelCounter = BitConverter.ToInt32(DataBytes, CurrentRec)
        CurrentRec += 4
        ClockCounter = BitConverter.ToInt32(DataBytes, CurrentRec)
        CurrentRec += 4

        If SingleDataBytes = 2 Then
            ' J2Buffer must have indexes up to nSamplers of the record's channel, and the channel
            ' id read from the record picks that count.
            For Count = 1 To nSamplers(IdChannel)
                J2Buffer(Count) = BitConverter.ToInt16(DataBytes, CurrentRec)
                CurrentRec += 2
            Next
        End If
        ' Returns the offset just past the record, which can be passed back as NRec to read the
        ' next record. With widths other than 2, it is just past the 12-byte header.
        GetSweep = CurrentRec
    End Function

    ''' <summary>
    ''' Appends one sweep record at CurrentRec and returns the number of sweeps now in the buffer.
    ''' It returns 0 on the call that filled the buffer and saved it.
    ''' </summary>
    Public Function AddSweep(ByVal IdChannel As Integer, ByVal Code As Integer, ByVal ClockCounter As Integer, ByVal TimeStamp As Double, ByVal WheelCounter As Integer, ByVal J2Buffer() As Short) As Integer
        Static IdChannelBytes() As Byte
        Static WheelCounterBytes() As Byte
        Static ClockCounterBytes() As Byte
        Static SweepData() As Byte
        Static BytesStr() As Byte
        Dim Count, IdBuffer As Integer
        AddSweep = 0
        ' The channel stores the record's start offset before the cursor moves, which later lets
        ' GetData find the sweep.
        Channels(IdChannel).AddSweep(CurrentRec, TimeStamp)

        ' The tag is D followed by Code, and only its first two bytes are stored. Code 1 gives D1,
        ' which GetSweepIndex reads as interpolated.
        BytesStr = Encoding.Default.GetBytes("D" & Code)
        IdChannelBytes = BitConverter.GetBytes(IdChannel)
        WheelCounterBytes = BitConverter.GetBytes(WheelCounter)
        ClockCounterBytes = BitConverter.GetBytes(ClockCounter)
        DataBytes(CurrentRec) = BytesStr(0)
        DataBytes(CurrentRec + 1) = BytesStr(1)
        ' Only the low two bytes of the Integer channel id are stored, matching the Int16 read in
        ' GetSweepIndex and GetSweep.
        DataBytes(CurrentRec + 2) = IdChannelBytes(0)
        DataBytes(CurrentRec + 3) = IdChannelBytes(1)
        CurrentRec += 4
        If IdChannel = 1 Then
            IdChannel = 1
        End If
        ' The wheel counter fills bytes 4-7 and the clock counter bytes 8-11 of the record,
        ' completing its 12-byte header.
        For Count = 0 To 3
            DataBytes(CurrentRec + Count) = WheelCounterBytes(Count)
            DataBytes(CurrentRec + Count + 4) = ClockCounterBytes(Count)
        Next
        CurrentRec += 8

        ' Samples are taken from J2Buffer(1) to J2Buffer(nSamplers(IdChannel)). With a width other
        ' than 2, only the low byte of each is written, but the cursor still advances by the
        ' width.
        For IdBuffer = 1 To nSamplers(IdChannel)
            SweepData = BitConverter.GetBytes(J2Buffer(IdBuffer))
            DataBytes(CurrentRec) = SweepData(0)
            If SingleDataBytes = 2 Then
                DataBytes(CurrentRec + 1) = SweepData(1)
            End If
            CurrentRec += SingleDataBytes
        Next
        SWeepCounter += 1
        ' At MaxSweep records the buffer is written as its own file, and WriteFileScan resets
        ' CurrentRec and SWeepCounter to 0.
        If SWeepCounter = MaxSweep Then
            IsFull = True
            WriteFileScan()
        End If
        AddSweep = SWeepCounter

    End Function

    ''' <summary>
    ''' Fills the header area at the start of DataBytes and writes bytes 0 to CurrentRec to a new
    ''' numbered file in MissionPath. The layout must match what ReadHeader parses and the data
    ''' start that Init reserved.
    ''' </summary>
    Public Sub WriteFileScan()

        Static SweepData() As Byte
        Static Head2() As Byte
        Static DataBytes2() As Byte
        Dim Head As String
        Dim TempPP As Integer
        Dim TempFileScan As String
        Dim j As Integer
        Dim idC As Integer
        Dim i As Integer
        Dim Count As Integer
        ' Files with no processing steps are named RAW_, all others PRC_.
        If ProcessingSteps.Count = 0 Then
            Head = "RAW_"
        Else
            Head = "PRC_"
        End If
        Count = 1
        ' Mid(1000000 + Count, 2) gives a six-digit zero-padded number, so Count 1 yields
        ' RAW_000001.scan. The loop takes the first number not already used.
        TempFileScan = MissionPath & "\" & Head & Mid(1000000 + Count, 2) & ".scan"
        Do While My.Computer.FileSystem.FileExists(TempFileScan)
            Count += 1
            TempFileScan = MissionPath & "\" & Head & Mid(1000000 + Count, 2) & ".scan"
        Loop
        Head2 = Encoding.Default.GetBytes("VH01")
        DataBytes(0) = Head2(0)
        DataBytes(1) = Head2(1)
        DataBytes(2) = Head2(2)
        DataBytes(3) = Head2(3)
        SweepData = Encoding.Default.GetBytes("SW")
        DataBytes(4) = SweepData(0)
        DataBytes(5) = SweepData(1)
        ' Only the low two bytes of IdSwath and IDScan are stored, matching ReadHeader's Int16
        ' reads.
        SweepData = BitConverter.GetBytes(IdSwath)
        DataBytes(6) = SweepData(0)
        DataBytes(7) = SweepData(1)

        SweepData = Encoding.Default.GetBytes("SC")
        DataBytes(8) = SweepData(0)
        DataBytes(9) = SweepData(1)
        SweepData = BitConverter.GetBytes(IDScan)
        DataBytes(10) = SweepData(0)
        DataBytes(11) = SweepData(1)
        SweepData = Encoding.Default.GetBytes("CF")
        DataBytes(12) = SweepData(0)
        DataBytes(13) = SweepData(1)
        ' The configuration name fills bytes 14-269 with one byte per character, taken from the
        ' first encoded byte. It is padded with zero bytes and cut at 256 characters.
        For j = 1 To 256
            If j <= Len(ConfigName) Then
                SweepData = Encoding.Default.GetBytes(Mid(ConfigName, j, 1))
                DataBytes(13 + j) = SweepData(0)
            Else
                DataBytes(13 + j) = Byte.MinValue
            End If
        Next
        SweepData = Encoding.Default.GetBytes("TY")
        DataBytes(270) = SweepData(0)
        DataBytes(271) = SweepData(1)
        SweepData = BitConverter.GetBytes(Me.SingleDataBytes)
        DataBytes(272) = SweepData(0)
        DataBytes(273) = SweepData(1)


        SweepData = Encoding.Default.GetBytes("NC")
        DataBytes(274) = SweepData(0)
        DataBytes(275) = SweepData(1)
        SweepData = BitConverter.GetBytes(nChannels)
        DataBytes(276) = SweepData(0)
        DataBytes(277) = SweepData(1)
        SweepData = Encoding.Default.GetBytes("NP")
        DataBytes(278) = SweepData(0)
        DataBytes(279) = SweepData(1)
        SweepData = BitConverter.GetBytes(ProcessingSteps.Count)
        DataBytes(280) = SweepData(0)
        DataBytes(281) = SweepData(1)
        ' Channel and step records follow from byte 282; TempPP is the last byte written.
        TempPP = 281

        ' A CH record is written, in id order, for each channel id from 1 to 256 whose sample
        ' count is above zero. Init reserved 14 bytes per configured channel, so the data start
        ' matches only when these counts agree.
        For idC = 1 To 256
            If nSamplers(idC) > 0 Then
                SweepData = Encoding.Default.GetBytes("CH")
                DataBytes(TempPP + 1) = SweepData(0)
                DataBytes(TempPP + 2) = SweepData(1)
                SweepData = BitConverter.GetBytes(CShort(idC))
                DataBytes(TempPP + 3) = SweepData(0)
                DataBytes(TempPP + 4) = SweepData(1)
                SweepData = BitConverter.GetBytes(nSamplers(idC))
                DataBytes(TempPP + 5) = SweepData(0)
                DataBytes(TempPP + 6) = SweepData(1)
                Head2 = BitConverter.GetBytes(IdSweepMin(idC))
                DataBytes(TempPP + 7) = Head2(0)
                DataBytes(TempPP + 8) = Head2(1)
                DataBytes(TempPP + 9) = Head2(2)
                DataBytes(TempPP + 10) = Head2(3)
                Head2 = BitConverter.GetBytes(IdSweepMax(idC))
                DataBytes(TempPP + 11) = Head2(0)
                DataBytes(TempPP + 12) = Head2(1)
                DataBytes(TempPP + 13) = Head2(2)
                DataBytes(TempPP + 14) = Head2(3)
                TempPP = TempPP + 14
            End If

        Next
        ' Each step becomes a 130-byte PR record, its text padded with zero bytes or cut to 128
        ' characters.
        For idC = 1 To ProcessingSteps.Count
            SweepData = Encoding.Default.GetBytes("PR")
            DataBytes(TempPP + 1) = SweepData(0)
            DataBytes(TempPP + 2) = SweepData(1)
            For j = 1 To 128
                If j <= Len(ProcessingSteps(idC)) Then
                    SweepData = Encoding.Default.GetBytes(Mid(CStr(ProcessingSteps(idC)), j, 1))
                    DataBytes(TempPP + 2 + j) = SweepData(0)
                Else
                    DataBytes(TempPP + 2 + j) = Byte.MinValue
                End If
            Next
            TempPP = TempPP + 130
        Next
        ' Bytes 0 through CurrentRec inclusive are copied, so the file is CurrentRec + 1 bytes
        ' long.
        ReDim DataBytes2(CurrentRec)
        For i = 0 To CurrentRec
            DataBytes2(i) = DataBytes(i)
        Next
        ' False overwrites rather than appends; the name was chosen above to be unused.
        My.Computer.FileSystem.WriteAllBytes(TempFileScan, DataBytes2, False)
        CurrentRec = 0
        SWeepCounter = 0
    End Sub
    ''' <summary>
    ''' At the end of acquisition writes last file uncompleted
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub WriteEndAcq()
        ' Writes the partial buffer only if sweeps were added since the last save, so a buffer
        ' just saved at MaxSweep is not written again.
        If SWeepCounter > 0 Then WriteFileScan()
    End Sub

    Sub Reset()
        ' Same effect as ResetData: the buffer shrinks to one byte.
        ReDim DataBytes(0)
    End Sub
End Class
