Partial Module MyVar


    '------------------------------------------------------------------------------------------------------------------
    'Program's main operating mode
    Public Const OneVisioneApp As Integer = 0
    Public Const HDConverterApp As Integer = 1

    Public ApplicationType As Integer = OneVisioneApp

    ''' <summary>
    ''' relative application path
    ''' </summary>
    ''' <remarks></remarks>
    Public ApplicationPath, ZonePath As String

    ''' <summary>
    ''' invalid sample marker value
    ''' </summary>
    ''' <remarks></remarks>
    Public NullValue As Single = -1.0E+9

    ''' <summary>
    ''' real time processing is active or not
    ''' </summary>
    ''' <remarks></remarks>
    Public PostProcessingActive As Boolean = False

    ''' <summary>
    ''' if (false) disable all automatic alarm raised during acquisition
    ''' </summary>
    ''' <remarks></remarks>
    Public AutomaticDetectionEnabled As Boolean = False

    ''' <summary>
    ''' if (true) disables the acquisition of Zero sweeps during movements
    ''' </summary>
    ''' <remarks></remarks>
    Public AcqRadarPull As Boolean = False

    '-------------------------------------------------------------------------------
    Public Const RawData = 1           'Raw data type (data files path)
    Public Const StdProcessData = 2    'Processed data type (zones path)
    Public Const MigratedData = 3      'Migrated data type (zones path)
    Public Const DetectionData = 4     'Detection data type (zones path)
    Public Const SndData = 5

    '-------------------------------------------------------------------------------
    Public Const AllValues As Integer = 0
    Public Const MaxValue As Integer = 1
    Public Const MeanValue As Integer = 2

    '-------------------------------------------------------------------------------
    Public Const NO_Error As Integer = 0
    Public Const Error_Data As Integer = 10
    Public Const Error_Attenuation As Integer = 20
    Public Const Error_TimeStamp As Integer = 30
    Public Const Error_WheelCounter As Integer = 40
    Public Const Error_NumSatellites As Integer = 100
    Public Const Error_Hdop As Integer = 110
    Public Const Error_FixType As Integer = 120
    Public Const Error_JumpPosition As Integer = 130

    '-------------------------------------------------------------------------------
    Public Const STCT_Type_OnlyOnTScan As Integer = 1
    Public Const STCT_Type_NoDetectionSweeps As Integer = 2

    '-------------------------------------------------------------------------------
    Public Const StatusReady As Integer = 0
    Public Const StatusACQ As Integer = 1
    Public Const StatusDiagnosis As Integer = 2

    '-------------------------------------------------------------------------------
    Public Const Detection_Status_Null As Short = 0
    Public Const Detection_Status_Active As Short = 1
    Public Const Detection_Status_Completed As Short = 2

    '-------------------------------------------------------------------------------
    Public SwathToBeProcessed As Integer = 0                  'Force processing lines
    Public WriteRawFilesDuringAcq As Boolean = True           'Write (true)/not write (false) Raw data File during acquisition
    Public WriteMigratedFilesDuringAcq As Boolean = True      'Write (true)/not write (false) Migrated data File during acquisition
    Public WriteProcessedFilesDuringAcq As Boolean = True     'Write (true)/not write (false) Processed data File during acquisition
    Public WriteDetectedFilesDuringAcq As Boolean = True      'Write (true)/not write (false) Detected data File during acquisition
    Public WriteCScanFilesDuringAcq As Boolean = False        'Write (true)/not write (false) CscanFile during acquisition


    '------------------------------------------------------------------------------
    'Enable/Disable buffering for data segments and zone data
    Public EnabledBuffering As Boolean = True

    '------------------------------------------------------------------------------
    'Max number of samples in depth for the TScan.
    'This limitation is given by the allocated dimension of the TScan.
    'It may be an heavy wasting of memory if you don't set this parameter consistently with the real information you have to display
    'WARNING: It won't limit the data type you're saving on file, neither the data type used in processing
    Public MaxDepth As Single = 2.0

    '-----------------------------------------------------------------------------------------------------
    ' This parameter just set the depth of the one D surfaces in CScan i.e. you will obtain 1 slice of the C scan at this depth every MaxDepth cm. If set to zero just dont save the file
    Public CScanDepthCell As Single = 0.05

    '------------------------------------------------------------------------------
    'Configures the number of processing layers for each channel
    Public NumLayersForDetection(128) As Integer 'uses the channel Id as index

    Public MaxIdChannelToSave As Integer = 512

    Public CurrentDirection As String = "L"

    Public Min_Markers_Range_GPS As Single = 0.3
    Public Min_Markers_Range_NoGPS As Single = 0.3
    Public Max_Trj_Acceleration As Single = 8

    'Diagnostic interval in sweep
    Public DiagnosticLoop As Integer = 10

    'Volts threshold used for -1 db per meter attenuation detection
    Public VoltsThresholds As New Collection

    'Attenuation threshold in dB (say 30 dB)
    Public AttenuationThreshold_dB As Single = 30.0

    'Maximun accepted number of lack of sweeps in pull with radar not pull
    Public SweepsLackThreshold As Integer = 5

    'tmp param: set the first line in the (debug.txt) log file 
    Public FileDebug As String = "DebugA.Txt"
    Public FileNumberDebug As Integer = 0

    Public Max__Sweeps As Integer = 16000

    'Creates a global index given to target
    Private TargetMaxId As Integer = 0

    Private MyForm As New FormDebug()


    '---------------------------------------------------------------------------------------------------------------------------
    ' This method initializes a few values that depends on the configuration
    Public Sub Init(SystemConfig As GPRConfigurationNET.GPR_System_Configuration)
        Dim i As Integer
        ' Channel Ids index NumLayersForDetection directly, so each Id must lie between 0 and 128.
        For i = 0 To SystemConfig.Channels.Count - 1
            If SystemConfig.Channels(i).Polarization = "HH" Then
                NumLayersForDetection(SystemConfig.Channels(i).Id) = Error_Attenuation
            Else
                NumLayersForDetection(SystemConfig.Channels(i).Id) = 4
            End If

        Next

        ' Only channel 0 supplies velocity, sample count and time cell, so Channels must not be
        ' empty.
        StandardPropVel = SystemConfig.Channels(0).PropVel
        NSamples = SystemConfig.Channels(0).NSamples

        ' Indices 1 to NSamples are used; index 0 stays unused.
        ReDim CFusion1(NSamples)
        ReDim CFusion2(NSamples)

        For i = 1 To NSamples
            ' Both channels weigh equally until SetFusionProfile supplies a depth profile.
            CFusion1(i) = 1.0! / 2.0!
            CFusion2(i) = 1.0! / 2.0!
        Next

        ' YTimeCell must be assigned before UpdateMigrationMask, because the depth per cell is
        ' derived from it.
        YTimeCell = SystemConfig.Channels(0).YTimeCell
        UpdateMigrationMask()
    End Sub

    '-----------------------------------------------------
    'Reads Manager configuration from file
    Public Sub ReadFromFile(FileName As String, SystemConfig As GPRConfigurationNET.GPR_System_Configuration)
        Dim i As Integer

        Dim NTh As Integer

        ' This value is always recomputed from the channels and never read from the file. The
        ' NOGPS tag written by SaveOnFile has no matching Case below.
        Min_Markers_Range_NoGPS = 0.001


        For i = 0 To SystemConfig.Channels.Count - 1

            ' For example, the largest Xcell of 0.02 gives 0.0398, and the 0.001 floor applies
            ' only when every Xcell is below about 0.0005.
            Min_Markers_Range_NoGPS = Math.Max(Min_Markers_Range_NoGPS, 1.99 * SystemConfig.Channels(i).Xcell) 'to assure that no more 2 points from the same channel are combined

        Next

        ' A missing file leaves every other setting at its current value.
        If My.Computer.FileSystem.FileExists(FileName) Then

            Dim iCar As Integer
            iCar = FreeFile()
            FileOpen(iCar, FileName, OpenMode.Input)
            Try
            Do While Not EOF(iCar)

                ' Tags are matched case-insensitively. Lines matching no tag are skipped, so a
                ' value always has to follow its tag.
                Select Case UCase(LineInput(iCar))
                    Case "<MIN_RANGE_BETWEEN_MARKERS>"
                        Input(iCar, Min_Markers_Range_GPS)
                    Case "<MAX_ACELERATION>"
                        Input(iCar, Max_Trj_Acceleration)
                    Case "<DIAGNOSTIC_INTERVAL>"
                        Input(iCar, DiagnosticLoop)
                    Case "<VOLTS_THRESHOLD>"
                        ' The whole list is replaced. A count of 0 or less leaves it empty.
                        VoltsThresholds.Clear()
                        Input(iCar, NTh)
                        ' Four values per entry in the order Freq_MHz, A, K, d, the same order
                        ' SaveOnFile writes.
                        For i = 1 To NTh
                            ' The object is created anew on each pass, so every collection item
                            ' holds its own values.
                            Dim Thresh As New AmplitudeThreshold
                            Input(iCar, Thresh.Freq_MHz)
                            Input(iCar, Thresh.A)
                            Input(iCar, Thresh.K)
                            Input(iCar, Thresh.d)
                            VoltsThresholds.Add(Thresh)
                        Next
                    Case "<ATTENUATION_THRESHOLD_DB>"
                        Input(iCar, AttenuationThreshold_dB)
                    Case "<MAX_INVALID_SWEEPS>"
                        Input(iCar, SweepsLackThreshold)
                    Case "<WRITE_RAW_FILES_DURING_ACQ>"
                        Input(iCar, WriteRawFilesDuringAcq)
                    Case "<WRITE_PROCESSED_FILES_DURING_ACQ>"
                        Input(iCar, WriteProcessedFilesDuringAcq)
                    Case "<WRITE_MIGRATED_FILES_DURING_ACQ>"
                        Input(iCar, WriteMigratedFilesDuringAcq)
                    Case "<WRITE_DETECTED_FILES_DURING_ACQ>"
                        Input(iCar, WriteDetectedFilesDuringAcq)
                    Case "<WRITE_CSCAN_FILES_DURING_ACQ>"
                        Input(iCar, WriteCScanFilesDuringAcq)
                    Case "<ENABLED_BUFFERING>"
                        Input(iCar, EnabledBuffering)
                    Case "<MAX_SWEEPS>"
                        Input(iCar, Max__Sweeps)
                    Case "<ENABLE_LOG_FILE>"
                        ' The tag alone enables logging and takes no value. Nothing in this method
                        ' disables it again.
                        AcqLogEnabled = True
                End Select
            Loop
            Finally
            FileClose(iCar)
            End Try

        End If

    End Sub

    Public Function ComputeAmplitudeThreshold(Freq_MHz As Integer, DBistatic As Single)

        ComputeAmplitudeThreshold = 0.65
    End Function

    '------------------------------------------------------------------------------
    'Save Manager configuration on file
    Public Sub SaveOnFile(FileName As String)
        Dim iCar As Integer
        Dim i As Integer

        iCar = FreeFile()
        ' Output mode replaces any existing file.
        FileOpen(iCar, FileName, OpenMode.Output)

        ' Each value is written on the line after its tag, the layout ReadFromFile expects. The
        ' write flags, buffering and MAX_SWEEPS are not saved, so reading this file back leaves
        ' them unchanged.
        PrintLine(iCar, "<MIN_RANGE_BETWEEN_MARKERS>")
        WriteLine(iCar, Min_Markers_Range_GPS)
        PrintLine(iCar, "<MIN_RANGE_BETWEEN_MARKERS_NOGPS>")
        WriteLine(iCar, Min_Markers_Range_NoGPS)
        PrintLine(iCar, "<MAX_ACELERATION>")
        WriteLine(iCar, Max_Trj_Acceleration)
        PrintLine(iCar, "<DIAGNOSTIC_INTERVAL>")
        WriteLine(iCar, DiagnosticLoop)
        PrintLine(iCar, "<VOLTS_THRESHOLD>")
        WriteLine(iCar, VoltsThresholds.Count)
        ' Collection items are 1-based. One WriteLine puts all four fields on one comma-separated
        ' line.
        For i = 1 To VoltsThresholds.Count
            WriteLine(iCar, VoltsThresholds(i).Freq_MHz, VoltsThresholds(i).A, VoltsThresholds(i).K, VoltsThresholds(i).d)
        Next
        PrintLine(iCar, "<ATTENUATION_THRESHOLD_DB>")
        WriteLine(iCar, AttenuationThreshold_dB)
        PrintLine(iCar, "<MAX_INVALID_SWEEPS>")
        WriteLine(iCar, SweepsLackThreshold)

        FileClose(iCar)
    End Sub

    Public Sub DuplicateConfig(ByRef SystemConfig As GPRConfigurationNET.GPR_System_Configuration)
        Dim i, id As Integer
        Dim idJ As Integer

        ' The count is captured before adding, so the loop copies only the original arrays.
        Dim WorkArrayStartCount As Integer = SystemConfig.ChannelsArray.Count

        For i = 0 To WorkArrayStartCount - 1
            Dim NewChannelArray As New GPRConfigurationNET.GPR_SYSTEM_ChannelArray
            ' Each duplicate sits 200 MHz below its source, and its Id is offset by the original
            ' array count.
            NewChannelArray.Freq_MHz = SystemConfig.ChannelsArray(i).Freq_MHz - 200
            NewChannelArray.Polarization = SystemConfig.ChannelsArray(i).Polarization
            NewChannelArray.Id = SystemConfig.ChannelsArray(i).id + WorkArrayStartCount
            NewChannelArray.Channels = New ArrayList
            SystemConfig.ChannelsArray.Add(NewChannelArray)
        Next

        ' The original channel count is fixed before Add, so the new channels are not copied
        ' again. The same count offsets each new Id.
        id = SystemConfig.Channels.Count
        ' This ends as the highest original Id; the duplicated channels' Ids are not included.
        MaxIdChannelToSave = 0
        For i = 0 To id - 1
            Dim NewChannel As New GPRConfigurationNET.GPR_SYSTEM_Channel
            MaxIdChannelToSave = Math.Max(MaxIdChannelToSave, SystemConfig.Channels(i).Id)
            NewChannel.InitFromObj(SystemConfig.Channels(i), SystemConfig.Antennas)
            NewChannel.Freq_MHz -= 200
            NewChannel.Id += id
            SystemConfig.Channels.Add(NewChannel)
            ' The new channel joins every array with the same frequency and polarization,
            ' including an original array that already sits at the shifted frequency.
            For idJ = 0 To SystemConfig.ChannelsArray.Count - 1
                If NewChannel.Freq_MHz = SystemConfig.ChannelsArray(idJ).Freq_MHz And NewChannel.Polarization = SystemConfig.ChannelsArray(idJ).Polarization Then
                    SystemConfig.ChannelsArray(idJ).AddChannel(NewChannel)
                End If
            Next
        Next

    End Sub

    '------------------------------------------------------------------------------
    'Gets a unique ID for target points
    Public Function GetTargetIndex() As Integer
        Static LastId As Boolean = False
        ' The first call returns 1. The counter is shared by the whole module and never reset
        ' here.
        TargetMaxId += 1
        GetTargetIndex = TargetMaxId
    End Function

End Module
