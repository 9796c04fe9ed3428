' Holds the processing options for one run: stage enable flags, FIR band limits, window sizes and
' detection thresholds. There are three ways to fill them. Init derives defaults from polarization
' and antenna frequency, then lets an optional OneVision.Login text file override some of them and
' write detection options into MyVar. SetProcessingParameter splits one command line with
' StringParser and applies it to the matching group of fields. InitFromThisSettings copies part of
' another instance, and each later call overwrites what earlier calls set.
Option Explicit On

Imports GPR_Configuration_NET.LoadConfiguration

Public Class ProcessSettings
    Public Freq_MHz As Integer
    Public Polarization As String
    ''' <summary>
    ''' Band limits are in hertz, not megahertz; Init and SetProcessingParameter multiply their MHz
    ''' inputs by 1,000,000 before storing them.
    ''' </summary>
    Public FirYFreqMin As Single
    Public FirYFreqMax As Single
    ''' <summary>
    ''' Defaults to 50 and can be replaced by the &lt;CALIBRATION_SWEEPS&gt; tag in the login file
    ''' or by the CALIBRATION command.
    ''' </summary>
    Public CalibrationCamp As Integer = 50
    Public UpdateCalibrationRate As Integer = 10
    Public Wnd_Migr As Single
    Public Wnd_ClearX As Single
    Public X_Step_Update_ClearX As Single = 1.0!
    Public ExtimateThresholdCamp As Integer = 32
    Public EnabledCalibration As Boolean = False
    Public EnabledWriteRawData As Boolean = True
    Public EnabledWriteProcessedData As Boolean = True
    Public EnabledFIRY As Boolean = True
    Public EnabledSoilSample As Boolean = True
    Public EnabledBackGroundRemoval As Boolean = True
    Public EnabledClearX As Boolean = True
    Public EnabledSTC1 As Boolean = True
    Public EnabledSTC2 As Boolean = False
    Public EnabledMigration As Boolean = True
    Public EnabledMigrationBilateral As Boolean = True
    Public Enabled3D As Boolean = False
    Public EnabledClearT As Boolean = True
    Public EnabledMigrationT As Boolean = True
    Public EnabledSTCT As Boolean = True
    ''' <summary>
    ''' Starts from a constant of the imported LoadConfiguration module and changes only through the
    ''' STC_T command.
    ''' </summary>
    Public STCT_Type As Integer = STCT_Type_OnlyOnTScan
    Public STCT_MaxCounter As Integer = 128
    Public EnabledLowPassFilterX As Boolean = True
    Public EnabledDetectionCrossPipes As Boolean = False
    Public EnabledDetectionLongPipes As Boolean = False
    Public EnabledDetection As Boolean = True
    Public Detection_Depth_Step As Single = 0.2!
    Public DetectionThreshold_Camp As Integer = 400
    ''' <summary>
    ''' Has no initializer, so it stays 0 unless the polarization is HH or VV, the login file
    ''' supplies it, or the DETECTION command sets it.
    ''' </summary>
    Public DetectionThreshold_dB As Single
    Public DetectionThreshold_Low_dB As Single
    Public DetectionThreshold_2nd As Integer
    Public IdSweepStartDetection As Integer = 4
    Public AlfaBetaCamp As Integer = 50
    ''' <summary>
    ''' Holds nine slots (0 to 8); the DETECTION command writes only slots 1 to 5.
    ''' </summary>
    Public DetectionParameters(8) As String

    ''' <summary>
    ''' XCell is used only as the divisor that turns the &lt;X_START_DETECTION&gt; distance into a
    ''' sweep index.
    ''' </summary>
    Public Sub Init(ByVal NewFreq_MHz As Integer, ByVal New_Polarization As String, ByVal XCell As Single)
        Dim buffer As String = ""
        Dim CommandFileName As String = "OneVision.Login"

        Freq_MHz = NewFreq_MHz

        Polarization = New_Polarization

        ' Polarizations other than HH and VV leave every stage flag and threshold at its previous
        ' value, so on a fresh instance DetectionThreshold_dB stays 0.
        If Polarization = "HH" Then

            EnabledCalibration = True
            EnabledFIRY = True
            EnabledSoilSample = True
            EnabledBackGroundRemoval = True
            EnabledClearX = False
            EnabledSTC1 = False
            EnabledSTC2 = True
            EnabledMigration = True
            Enabled3D = True
            EnabledClearT = False
            EnabledMigrationT = False
            EnabledSTCT = False
            EnabledLowPassFilterX = False
            EnabledDetection = True

            DetectionThreshold_dB = 3.0!
            DetectionThreshold_Low_dB = 2.0!
            DetectionThreshold_2nd = 6
            Detection_Depth_Step = 0.2!

        ElseIf Polarization = "VV" Then

            EnabledCalibration = True

            EnabledFIRY = True
            EnabledSoilSample = True
            EnabledBackGroundRemoval = True
            EnabledClearX = False
            EnabledSTC1 = True
            EnabledSTC2 = False
            EnabledMigration = False
            Enabled3D = True
            EnabledClearT = False
            EnabledMigrationT = True
            EnabledSTCT = True

            EnabledLowPassFilterX = True

            EnabledDetection = True

            DetectionThreshold_dB = 4.0!
            DetectionThreshold_Low_dB = 5.0!
            Detection_Depth_Step = 0.5!

        End If

        FirYFreqMin = 100000000.0!
        FirYFreqMax = 2000000000.0!

        ' Each of three frequency ranges sets the band and the migration window. For example, 600
        ' MHz falls in the second range, giving 100 MHz to 1.5 GHz and a window of 1.5. A
        ' <FIR_FTX_FLOW_FHIGH_MHZ> entry can still replace the band below.
        If Freq_MHz < 300 Then
            FirYFreqMin = 100000000.0!
            FirYFreqMax = 1000000000.0!
            Wnd_Migr = 2.0!
        ElseIf Freq_MHz < 700 Then
            FirYFreqMin = 100000000.0!
            FirYFreqMax = 1500000000.0!
            Wnd_Migr = 1.5!
        Else
            FirYFreqMin = 300000000.0!
            FirYFreqMax = 2000000000.0!
            Wnd_Migr = 1.0!
        End If
        Wnd_ClearX = 2.0!

        ' The file is looked up in the current working directory; without it, only the
        ' polarization and frequency defaults apply.
        If My.Computer.FileSystem.FileExists(".\" & CommandFileName) Then

            Dim ThresholdPolarization As String = "HH"
            Dim Antenna_MHz_C As Integer
            Dim FirHigh_MHz_C As Integer
            Dim FirLow_MHz_C As Integer

            ' FreeFile supplies an unused file number, and the Finally block releases it even when
            ' a read throws.
            Dim Index As Integer = FreeFile()
            FileOpen(Index, CommandFileName, OpenMode.Input)
            Try
            Do While Not EOF(Index)

                ' Each line is upper-cased before matching, so tags are case-insensitive but must
                ' match the whole line. Lines that match no tag are ignored, including value lines
                ' a tag left unread.
                buffer = UCase(LineInput(Index))
                Select Case buffer
                    Case "<L_OPTIMIZE_THRESHOLD>"
                        ' Boolean options come from the following line and are true only when that
                        ' line is T or t.
                        MyVar.Detection_L_Optimize_Threshold = UCase(LineInput(Index)) = "T"
                    Case "<T_CLUSTER_REDUCTION>"
                        MyVar.Detection_T_Cluster_Enabled = UCase(LineInput(Index)) = "T"
                    Case "<T_PIPE_SYNTH>"
                        MyVar.Detection_T_PipeSynth_Enabled = UCase(LineInput(Index)) = "T"
                    Case "<L_CLUSTER_REDUCTION>"
                        MyVar.Detection_L_Cluster_Enabled = UCase(LineInput(Index)) = "T"
                    Case "<L_TRACK_INIT>"
                        ' Input reads the next delimited value rather than a whole line and
                        ' converts it to the target field's type.
                        Input(Index, MyVar.Detection_L_Track_Init)
                    Case "<L_TRACK_LOSS>"
                        Input(Index, MyVar.Detection_L_Track_Loss)
                    Case "<TRACK_MIN_DISTANCE>"
                        Input(Index, MyVar.Detection_Min_DX_Track)
                        Input(Index, MyVar.Detection_Min_DY_Track)
                    Case "<DETECTION_OUTPUT>"
                        MyVar.Detection_Output_Enabled = UCase(LineInput(Index)) = "T"
                    Case "<CALIBRATION_SWEEPS>"
                        Input(Index, CalibrationCamp)
                    Case "<ALFA_BETA_CAMP>"
                        Input(Index, AlfaBetaCamp)
                    Case "<AUTOMATIC_DETECTION_HH_T_PIPES>"
                        ' These thresholds apply only at an exact frequency. Otherwise their
                        ' values stay unread, and the loop later reads and ignores them as
                        ' ordinary lines.
                        If Polarization = "HH" And Freq_MHz = 600 Then
                            Input(Index, DetectionThreshold_dB)
                            Input(Index, DetectionThreshold_2nd)
                        End If

                    Case "<AUTOMATIC_DETECTION_VV_T_PIPES>"
                        If Polarization = "VV" And Freq_MHz = 400 Then
                            Input(Index, DetectionThreshold_dB)
                            Input(Index, DetectionThreshold_2nd)
                        End If

                    Case "<AUTOMATIC_DETECTION_VV_L_PIPES>"
                        If Polarization = "VV" And Freq_MHz = 600 Then
                            ' Only the main threshold is read here, so DetectionThreshold_2nd
                            ' keeps its earlier value.
                            Input(Index, DetectionThreshold_dB)
                        End If

                    Case "<X_START_DETECTION>"
                        Dim n_cell_detect As Single
                        Input(Index, n_cell_detect)
                        ' Converts a distance to a sweep index: 0.5 with an XCell of 0.25 gives
                        ' 0.5 / 0.25 + 1 = 3. The result is never below 1, and CInt rounds halves
                        ' to even. XCell must be nonzero for the quotient to be convertible.
                        IdSweepStartDetection = CInt(Math.Max(1.0!, n_cell_detect / XCell + 1.0!))

                    Case "<EXTIMATE_THRESHOLD_CAMP>" 'Camp temporale analizzato per calcolo soglia automatica

                        Dim buf As Single
                        ' The value is always consumed, so the next line read is the one after it,
                        ' even when the value is not applied.
                        Input(Index, buf)
                        ' ThresholdPolarization always holds "HH", so this value is applied only
                        ' for HH polarization.
                        If ThresholdPolarization = Polarization Then
                            ExtimateThresholdCamp = CInt(buf)
                        End If

                    Case "<FIR_FTX_FLOW_FHIGH_MHZ>"

                        ' Each entry is a triple of antenna, low and high frequencies in MHz, and
                        ' all three are read whether or not the entry matches.
                        Input(Index, Antenna_MHz_C)
                        Input(Index, FirLow_MHz_C)
                        Input(Index, FirHigh_MHz_C)

                        ' An entry matches when its antenna differs from Freq_MHz by less than 50.
                        ' For 600 MHz, an entry of 620 applies but 650 does not. When several
                        ' entries match, the last one read wins.
                        If Math.Abs(Antenna_MHz_C - Freq_MHz) < 50 Then 'trovato il valore richiesto
                            FirYFreqMin = CSng(FirLow_MHz_C * 1000000.0)
                            FirYFreqMax = CSng(FirHigh_MHz_C * 1000000.0)
                        End If

                End Select
            Loop
            Finally
            FileClose(Index)
            End Try
        End If

        ' This runs after the file is read, so on return the low threshold is always 2 dB below
        ' the main one. HH without overrides ends at 3 - 2 = 1 instead of the 2 set above, and VV
        ' ends at 4 - 2 = 2.
        DetectionThreshold_Low_dB = DetectionThreshold_dB - 2.0!
    End Sub

    ''' <summary>
    ''' The fields not copied include the STC_T settings, the low-pass and bilateral-migration
    ''' flags, Detection_Depth_Step, the low and second thresholds, IdSweepStartDetection,
    ''' AlfaBetaCamp and DetectionParameters; these keep this instance's own values.
    ''' </summary>
    Public Sub InitFromThisSettings(ByVal ProcessSettings As ProcessSettings)

        Freq_MHz = ProcessSettings.Freq_MHz
        Polarization = ProcessSettings.Polarization
        FirYFreqMin = ProcessSettings.FirYFreqMin
        FirYFreqMax = ProcessSettings.FirYFreqMax
        CalibrationCamp = ProcessSettings.CalibrationCamp
        UpdateCalibrationRate = ProcessSettings.UpdateCalibrationRate
        Wnd_Migr = ProcessSettings.Wnd_Migr
        Wnd_ClearX = ProcessSettings.Wnd_ClearX

        EnabledCalibration = ProcessSettings.EnabledCalibration
        EnabledWriteProcessedData = ProcessSettings.EnabledWriteProcessedData
        EnabledWriteRawData = ProcessSettings.EnabledWriteRawData
        EnabledFIRY = ProcessSettings.EnabledFIRY
        EnabledSoilSample = ProcessSettings.EnabledSoilSample
        EnabledBackGroundRemoval = ProcessSettings.EnabledBackGroundRemoval
        EnabledClearX = ProcessSettings.EnabledClearX
        EnabledSTC1 = ProcessSettings.EnabledSTC1
        EnabledSTC2 = ProcessSettings.EnabledSTC2
        EnabledMigration = ProcessSettings.EnabledMigration
        Enabled3D = ProcessSettings.Enabled3D
        EnabledClearT = ProcessSettings.EnabledClearT
        EnabledMigrationT = ProcessSettings.EnabledMigrationT
        EnabledSTCT = ProcessSettings.EnabledSTCT

        EnabledDetection = ProcessSettings.EnabledDetection
        DetectionThreshold_dB = ProcessSettings.DetectionThreshold_dB

    End Sub

    ''' <summary>
    ''' The first token selects a group of fields, and the following tokens supply its values by
    ''' position. Command names are matched case-sensitively, and an unknown name changes nothing. A
    ''' command with too few tokens throws when a missing position is read. Values parsed with Val
    ''' become 0 for non-numeric text, while values converted with CInt throw.
    ''' </summary>
    Public Sub SetProcessingParameter(ByRef Command As String)

        Dim Commands As New Collection
        Dim i As Integer

        StringParser(Command, Commands)

        Select Case Commands.Item(1)

            Case "CALIBRATION"
                CalibrationCamp = CInt(Commands.Item(2))
                UpdateCalibrationRate = CInt(Commands.Item(3))
            Case "FIR_Y"
                EnabledFIRY = UCase(Commands.Item(2)) = "T"
                ' For example, FIR_Y T 100 1500 enables the filter with a band of 100,000,000 to
                ' 1,500,000,000 Hz.
                FirYFreqMin = CSng(Val(Commands.Item(3)) * 1000000.0) 'Freq_MHz_Min Hz
                FirYFreqMax = CSng(Val(Commands.Item(4)) * 1000000.0) 'Freq_MHz_Max Hz
            Case "SOIL_SAMPLE"
                EnabledSoilSample = UCase(Commands.Item(2)) = "T"
            Case "BACK_GROUND_REMOVAL"
                EnabledBackGroundRemoval = UCase(Commands.Item(2)) = "T"
            Case "CLEAR_X"
                EnabledClearX = UCase(Commands.Item(2)) = "T"
                Wnd_ClearX = CSng(Val(Commands.Item(3))) 'Metri
            Case "STC_PRE_MIGRATION"
                EnabledSTC1 = UCase(Commands.Item(2)) = "T"
            Case "STC_POST_MIGRATION"
                EnabledSTC2 = UCase(Commands.Item(2)) = "T"
            Case "MIGRATION"
                EnabledMigration = UCase(Commands.Item(2)) = "T"
                EnabledMigrationBilateral = UCase(Commands.Item(3)) = "T"
                Wnd_Migr = CSng(Val(Commands.Item(4))) 'Metri
            Case "CLEAR_T"
                EnabledClearT = UCase(Commands.Item(2)) = "T"
            Case "MIGRATION_T"
                EnabledMigrationT = UCase(Commands.Item(2)) = "T"
            Case "STC_T"
                EnabledSTCT = UCase(Commands.Item(2)) = "T"
                STCT_Type = CInt(Commands.Item(3))
                STCT_MaxCounter = CInt(Commands.Item(4))
            Case "LOW_PASS_FILTER_X"
                EnabledLowPassFilterX = UCase(Commands.Item(2)) = "T"
            Case "DETECTION_DEPTH_STEP"
                Detection_Depth_Step = CSng(Val(Commands.Item(2)))
            Case "DETECTION"
                ' Tokens 3, 4 and 6 set the thresholds, and tokens 2 and 5 are only kept in
                ' DetectionParameters, so six tokens are required.
                DetectionThreshold_Low_dB = CSng(Val(Commands.Item(3)))
                DetectionThreshold_dB = CSng(Val(Commands.Item(4)))
                DetectionThreshold_2nd = CInt(Val(Commands.Item(6)))
                ' For VV the low threshold equals the main one: DETECTION a 2 4 b 6 leaves both at
                ' 4.
                If Polarization = "VV" Then
                    DetectionThreshold_Low_dB = DetectionThreshold_dB
                End If
                For i = 2 To 6
                    ' Token i goes to slot i - 1 as raw text.
                    DetectionParameters(i - 1) = CStr(Commands(i))
                Next
        End Select

    End Sub

    ''' <summary>
    ''' Splits LongCommand at spaces into the Commands collection, which is cleared first so it can
    ''' be reused, and skips leading and repeated spaces. For MIGRATION T F 1.5 it yields four
    ''' tokens, which the caller reads 1-based.
    ''' </summary>
    Private Sub StringParser(ByRef LongCommand As String, ByRef Commands As Collection)

        Dim i As Integer
        Dim Command As String

        Dim CommandBuffer As String
        Commands.Clear()

        CommandBuffer = LongCommand

        Dim NewLen As Integer
        NewLen = Len(LongCommand)

        i = 1
        Do While i < NewLen

            Do While Mid(CommandBuffer, i, 1) = " " And i < NewLen
                i = i + 1
            Loop
            ' The buffer is cut to start at the token, so i restarts at 1 while NewLen still holds
            ' the length from before this cut.
            CommandBuffer = Mid(CommandBuffer, i)
            i = 1
            Do While Mid(CommandBuffer, i, 1) <> " " And i < NewLen
                i = i + 1
            Loop
            Command = Mid(CommandBuffer, 1, i - 1)
            Commands.Add(Command)

            ' Drops the token and keeps the separating space for the next pass to skip. The outer
            ' loop ends once the remainder is shorter than two characters.
            CommandBuffer = Mid(CommandBuffer, i)
            NewLen = Len(CommandBuffer)
            i = 1

        Loop
    End Sub

End Class
