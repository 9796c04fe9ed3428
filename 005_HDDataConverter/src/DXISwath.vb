' Converts one radar swath, read through a data manager, into per-step section files written by a
' native library, plus companion .gec position files, GPS extracts and Info tables. InitFromFiles
' must run first, because it sets the data manager, DataType, the channel geometry and MyChannels,
' which ConvertIntoDT and the stream converters use. ConvertIntoDT checks the B-scan geometry,
' builds distance markers from the trajectory and picks a converter. Each converter cuts the swath
' into steps, may realign the step bounds on GPS or total-station markers, and then loads, pads
' and writes every channel through ConvertIntoDTThisChannel. ConvertedFiles collects each written
' path so that a failed swath can be removed.
Imports GRED_Basic.Utility

Public Class DXISwath

    ''' <summary>
    ''' Swath number. It is matched against scan headers in InitFromFiles and zero-padded to four
    ''' digits in the Swath_NNNN file names.
    ''' </summary>
    Public IdSwath As Integer
    Public ProcessingSteps As New Collection

    Private SystemConfig As GPRConfigurationNET.GPR_System_Configuration
    Private MissionPath As String
    Private MyScans As New Collection
    Private LastScan As DXIScan
    ''' <summary>
    ''' XMinSwath and XMaxSwath hold the along-track extent of the swath, refreshed by each
    ''' converter from its first GetBscanInfo call.
    ''' </summary>
    Private XMinSwath As Single
    Private XMaxSwath As Single
    Private TrajectoryManager As New TrajectoryManager
    ''' <summary>
    ''' For each antenna array, the largest TX and RX Xs among its channels. DefineArray seeds each
    ''' entry with -1000, so any real antenna position replaces the seed.
    ''' </summary>
    Private XTx_Array(), XRx_Array() As Single
    ''' <summary>
    ''' Maps a channel Id to the index of the array that contains it. It is sized by the channel
    ''' count, so Ids from 0 up to that count fit.
    ''' </summary>
    Private IdArray() As Integer
    Private Reference_CampX As Integer
    Private Reference_XCell
    Private MyDataManager As DataManagerNET.DataManager
    ''' <summary>
    ''' Data selector from 1 to 4, set by TestProcessLevel from the extension and passed as the
    ''' second argument of every GetBscanInfo and GetBscan call that uses processed data.
    ''' </summary>
    Private DataType As Integer
    ''' <summary>
    ''' Refreshed from GPSData in InitFromFiles, MakeGec and GetGPSMarkers. When it is true,
    ''' ConvertIntoDTThisChannel writes no marker codes and WriteFileInfo adds date and time
    ''' columns.
    ''' </summary>
    Private SwathPPSEnabled As Boolean = False
    Private TotalStationEnabled As Boolean = False
    Private GpsEnabled As Boolean = False
    ''' <summary>
    ''' Indexed 1 to the channel count, with slot 0 left empty. Each entry receives the encoder and
    ''' clock-counter arrays and the trace count from GetBscan, and WriteFileInfo and
    ''' EqualizeChannelsLength later read them.
    ''' </summary>
    Private MyChannels() As DXIChannel
    ''' <summary>
    ''' Positions parsed from the GPS or total-station file. Each one carries the cumulative plan
    ''' distance from the first position in Xs.
    ''' </summary>
    Private TS_Markers As New Collection
    ''' <summary>
    ''' For each step, the TS_Markers index nearest to the step end. Element 0 is set to 1, so step
    ''' 1 starts at the first line. GetGPSMarkers and WriteFileGPS_for_TS read this table.
    ''' </summary>
    Private Id_TS_Markers() As Integer
    ''' <summary>
    ''' Path of every file written for the current swath. When a channel yields too few traces, the
    ''' stream converters delete all of these files.
    ''' </summary>
    Private ConvertedFiles As New Collection

    ''' <summary>
    ''' Hands the next output path and its length to the native library. ConvertIntoDTThisChannel
    ''' calls it before WriteFileDTMkrs.
    ''' </summary>
    Private Declare Sub SetName Lib "GredDXIF6.DLL" (ByVal FileName As String, ByVal LenFileName As Integer)

    Private Declare Sub SetInvertedPath Lib "GredDXIF6.DLL" ()

    ''' <summary>
    ''' Every argument is ByRef, so the native code receives addresses. MkrCode and Value get the
    ''' first element of the marker and sample arrays, which is the usual way to hand a whole array
    ''' to native code.
    ''' </summary>
    Private Declare Sub WriteFileDTMkrs Lib "GredDXIF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, _
                                                             ByRef XTx As Single, ByRef YTx As Single, _
                                                             ByRef XRx As Single, ByRef YRx As Single, ByRef FreqTx As Single, _
                                                             ByRef AlphaTx As Single, ByRef AlphaRx As Single, _
                                                             ByRef TCoord As Single, ByRef LCoord As Single, ByRef XOffset As Single, _
                                                             ByRef TSoilSample As Single, _
                                                             ByRef IdSwat As Integer, ByRef IdScan As Integer, ByRef IdChannel As Integer, _
                                                             ByRef PropVel As Single, ByRef XCell As Single, ByRef YTimeCell As Single, _
                                                             ByRef AD_Offset As Single, ByRef MkrCode As Byte, ByRef Value As Single)
    ''' <summary>
    ''' Converts Camp 16-bit samples, starting at the J2Buffer element passed, into singles starting
    ''' at Value. Callers pass the element where the block starts, such as JBuffer(1) or JBuffer(1 +
    ''' IdM0).
    ''' </summary>
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    ''' <summary>
    ''' Stores the configuration and the paths, empties the scan list and restores the trajectory
    ''' from the swath's .Gec file. InitFromFiles restores from the .pos file instead.
    ''' </summary>
    Public Sub Init(ByVal System_Config As GPRConfigurationNET.GPR_System_Configuration, _
                    ByVal Application_Path As String, _
                    ByVal Mission_Path As String, _
                    ByVal Id_Swath As Integer)

        SystemConfig = System_Config
        ApplicationPath = Application_Path
        MissionPath = Mission_Path
        IdSwath = Id_Swath
        MyScans.Clear()

        Dim PosPath As String
        ' Mid(10000 + IdSwath, 2) zero-pads the id to four digits. For example, swath 12 becomes
        ' "10012" and then "0012", giving Swath_0012.Gec.
        PosPath = MissionPath & "\Swath_" & Mid(10000 + IdSwath, 2) & ".Gec"
        TrajectoryManager.RestoreFromFile(SystemConfig, PosPath)
        ConvertedFiles.Clear()

    End Sub

    ''' <summary>
    ''' Returns True once a scan file of the right prefix belongs to this swath and carries the
    ''' processing level that Ext asks for. Along the way it prepares every field the converters
    ''' read: the data manager, the array geometry, the trajectory, MyChannels and the GPS flags.
    ''' </summary>
    Public Function InitFromFiles(ByVal WriteNewFilePos As Boolean, ByRef DataManager As DataManagerNET.DataManager, ByVal System_Config As GPRConfigurationNET.GPR_System_Configuration, ByVal Application_Path As String, ByVal Mission_Path As String, ByVal Ext As String, ByVal Id_Swath As Integer) As Boolean


        Dim IdScan As Integer
        Dim TestOk As Boolean
        Dim a_scan As New DXIScan
        Dim Prefix As String = "PRC"

        ' The new position file is written before RestoreFromFile reads it back a few lines below,
        ' so the order of these two calls matters.
        If WriteNewFilePos Then
            TrajectoryManager.WriteNewFilePos(System_Config, Mission_Path, Id_Swath)
        End If
        IdSwath = Id_Swath
        MyDataManager = DataManager
        ' The data manager must be switched to this application and this swath before any
        ' GetBscanInfo or GetBscan call made later by the converters.
        MyDataManager.SetHDConverterApplication()
        MyDataManager.SelectSwath(IdSwath)

        ' Raw DT output reads RAW*.Scan files, and every processed level reads PRC*.Scan files.
        If Ext = "DT" Then Prefix = "RAW"
        DefineArray(System_Config)

        ApplicationPath = Application_Path
        MissionPath = Mission_Path
        Dim PosFile As String = MissionPath & "\Swath_" & Mid(10000 + IdSwath, 2) & ".pos"
        TrajectoryManager.RestoreFromFile(System_Config, PosFile)

        Dim ScanList As ObjectModel.ReadOnlyCollection(Of String)
        ScanList = My.Computer.FileSystem.GetFiles(Mission_Path, FileIO.SearchOption.SearchTopLevelOnly, Prefix & "*.Scan")

        SystemConfig = System_Config
        ' Sized Count + 1 so that channels can be addressed 1 to Count, the numbering that the
        ' GetBscan calls use.
        ReDim MyChannels(SystemConfig.Channels.Count)
        For IdScan = 1 To SystemConfig.Channels.Count
            MyChannels(IdScan) = New DXIChannel
        Next
        MyScans.Clear()
        TestOk = False
        ' Once a header matches, TestOk stops further header reads, but the loop still walks the
        ' list. With no scan files, TestProcessLevel never runs and DataType keeps its earlier
        ' value.
        For IdScan = 0 To ScanList.Count - 1
            If Not TestOk Then
                a_scan.ReadHeader(ScanList(IdScan).ToString)
                ' And evaluates both operands, so TestProcessLevel also runs, and sets DataType,
                ' for headers of other swaths.
                If (a_scan.IdSwath = IdSwath) And TestProcessLevel(Ext, a_scan) Then
                    TestOk = True
                End If
            End If
        Next

        ' Copies the PPS, total-station and GPS flags for later use by ConvertIntoDTThisChannel,
        ' MakeGec and WriteFileInfo, then drops the GPSData object.
        Dim GpsInfo As New GPSData

        GpsInfo.Init(MissionPath, IdSwath)
        SwathPPSEnabled = GpsInfo.PPSEnabled
        TotalStationEnabled = GpsInfo.TotalStationEnabled
        GpsEnabled = GpsInfo.Enabled
        GpsInfo = Nothing
        Return TestOk

    End Function

    ''' <summary>
    ''' Fills XTx_Array and XRx_Array with the farthest TX and RX positions of each array, and fills
    ''' IdArray with the array of each channel. For example, an array whose channels sit at Xs 0.2
    ''' and 0.5 gets 0.5.
    ''' </summary>
    Private Sub DefineArray(ByVal SystemConfig As GPRConfigurationNET.GPR_System_Configuration)

        Dim ChannelArray As GPRConfigurationNET.GPR_SYSTEM_ChannelArray
        Dim Ch As GPRConfigurationNET.GPR_SYSTEM_Channel
        Dim IdArray As Integer
        Dim IdChannel As Integer

        ReDim XTx_Array(SystemConfig.ChannelsArray.Count)
        ReDim XRx_Array(SystemConfig.ChannelsArray.Count)
        ReDim Me.IdArray(SystemConfig.Channels.Count)

        For IdArray = 0 To SystemConfig.ChannelsArray.Count - 1
            ChannelArray = SystemConfig.ChannelsArray(IdArray)
            XTx_Array(IdArray) = -1000
            XRx_Array(IdArray) = -1000
            For IdChannel = 0 To ChannelArray.Channels.Count - 1
                Ch = ChannelArray.Channels(IdChannel)
                ' Ch.Id is used directly as an index, so channel Ids must stay within 0 to
                ' Channels.Count.
                Me.IdArray(Ch.Id) = IdArray
                XTx_Array(IdArray) = Math.Max(XTx_Array(IdArray), Ch.MyTX.Xs)
                XRx_Array(IdArray) = Math.Max(XRx_Array(IdArray), Ch.MyRx.Xs)
            Next
        Next

    End Sub

    ''' <summary>
    ''' "DT" accepts any scan. D20, D21 and D22 require exactly 1, 2 or 3 processing steps in the
    ''' header and select DataType 2, 3 or 4. Any other Ext returns False and leaves DataType
    ''' unchanged.
    ''' </summary>
    Private Function TestProcessLevel(ByVal Ext As String, ByVal DXIin As DXIScan) As Boolean

        Dim NStep As Integer
        Dim Result As Boolean = False

        Select Case Ext
            Case "DT"
                Result = True
                DataType = 1
            Case "D20"
                Result = (DXIin.ProcessingSteps.Count = 1)
                DataType = 2
            Case "D21"
                Result = (DXIin.ProcessingSteps.Count = 2)
                DataType = 3
            Case "D22"
                Result = (DXIin.ProcessingSteps.Count = 3)
                DataType = 4
        End Select

        Return Result
    End Function

    ''' <summary>
    ''' Validates the B-scan geometry of the first and last channels, builds cumulative-distance
    ''' markers from the trajectory and hands them to one of the converters. A failed geometry check
    ''' adds the swath to Comments. Fewer than two trajectory markers produce no output.
    ''' </summary>
    Public Sub ConvertIntoDT(ByRef OutputPath As String, ByVal Ext As String, ByVal XStep As Single, ByVal FormConverter As FormConverter)

        Dim YTimeCell, YTimeOffset As Single
        Dim XCell, XMin, XMax As Single
        Dim XH2, YH2, XH1, YH1 As Double
        Dim XS2 As Single
        Dim CampX, CampY As Integer
        Dim TestPos1, TestPos2, TestData, TestOk As Boolean
        Dim Markers As Collection
        Dim TimeStamp() As Double
        Dim XH() As Double, YH() As Double, ZH() As Double
        Dim GpsOk As Boolean
        Dim NValidMarckers As Integer
        Dim IdMarker As Integer

        ' The third output is the trace count and the sixth is the samples per trace. XMax is the
        ' position of the last trace. For example, XMin 0 with 101 traces at XCell 0.05 gives 5.0.
        MyDataManager.GetBscanInfo(1, 1, CampY, XMin, XCell, CampX, YTimeOffset, YTimeCell)
        XMax = XMin + (CampY - 1) * XCell

        ' Data type 1 of channel 1 needs more than 10 traces, more than one sample and non-zero
        ' cells.
        TestData = (CampY > 10) And (CampX > 1) And _
                   (YTimeCell > 0.0001) And (XCell > 0.0001)


        ' The last channel is checked as well and needs more than two samples per trace. Its XMax
        ' becomes XMaxSwath.
        MyDataManager.GetBscanInfo(SystemConfig.Channels.Count, 1, CampY, XMin, XCell, CampX, YTimeOffset, YTimeCell)
        XMax = XMin + (CampY - 1) * XCell
        XMaxSwath = XMax

        TestOk = TestData And (CampY > 10) And (CampX > 2) And _
                        (YTimeCell > 0.0001) And (XCell > 0.0001)

        MyDataManager.GetBscanInfo(SystemConfig.Channels.Count, 1, CampY, XMin, XCell, CampX, YTimeOffset, YTimeCell)
        XMax = XMin + (CampY - 1) * XCell

        If TestOk Then

            ' Changes the working directory to ApplicationPath before the conversion starts.
            ChDir(ApplicationPath)
            If Not My.Computer.FileSystem.DirectoryExists(OutputPath) Then
                My.Computer.FileSystem.CreateDirectory(OutputPath)
            End If
            Markers = New Collection

            Dim PositionStamp() As Double
            Dim ReferenceStamp As Double

            ReDim PositionStamp(0)
            ReDim XH(0)
            ReDim YH(0)
            ReDim ZH(0)
            ' Fills 1-based arrays of time stamps and XH/YH/ZH positions for NValidMarckers
            ' points. The loop below reads them from index 1.
            MyDataManager.GetTrajectory(NValidMarckers, Nothing, PositionStamp, XH, YH, ZH, Nothing, Nothing)

            Markers.Clear()

            ' Xs is the running 3D distance along the trajectory. For example, points (0,0,0) and
            ' (3,4,0) get Xs 0 and 5.
            For IdMarker = 1 To NValidMarckers
                Dim MyMarker As New Marker
                Dim DeltaX As Double
                MyMarker.XH = XH(IdMarker)
                MyMarker.YH = YH(IdMarker)
                MyMarker.ZH = ZH(IdMarker)
                MyMarker.Time = PositionStamp(IdMarker)
                If IdMarker > 1 Then
                    DeltaX = Math.Sqrt((XH(IdMarker) - XH(IdMarker - 1)) * (XH(IdMarker) - XH(IdMarker - 1)) + _
                                    (YH(IdMarker) - YH(IdMarker - 1)) * (YH(IdMarker) - YH(IdMarker - 1)) + _
                                    (ZH(IdMarker) - ZH(IdMarker - 1)) * (ZH(IdMarker) - ZH(IdMarker - 1)))
                    MyMarker.Xs = Markers(IdMarker - 1).Xs + DeltaX
                Else
                    MyMarker.Xs = 0
                End If
                Markers.Add(MyMarker)
            Next

            ' With fewer than two markers, nothing is converted and the swath is not added to
            ' Comments.
            If Markers.Count >= 2 Then
                Dim GpsInfo As New GPSData
                GpsInfo.Init(MissionPath, IdSwath)
                GpsOk = GpsInfo.Enabled

                ' The system name prefix chooses between the stream converters with and without
                ' GPS; every other system goes to ConvertIntoDTStreamC.
                If Mid(UCase(SystemConfig.Name), 1, 9) = "STREAM EM" Then
                    If Not GpsOk Then
                        ConvertIntoDTStream_NoGPS(Markers, PositionStamp, OutputPath, Ext, XStep, FormConverter)
                    Else
                        ConvertIntoDTStream(Markers, PositionStamp, OutputPath, Ext, XStep, FormConverter)
                    End If
                Else
                    ConvertIntoDTStreamC(Markers, PositionStamp, OutputPath, Ext, XStep, FormConverter)
                End If
                ' The data manager reference is released after a conversion, so InitFromFiles must
                ' run again before the next ConvertIntoDT.
                MyDataManager = Nothing
                Exit Sub
            End If

        Else
            ' The swath id is recorded in Comments when the geometry check fails.
            Comments.Add(IdSwath)
        End If
    End Sub

    ''' <summary>
    ''' Stream conversion without GPS correction. The swath is cut into trace-index steps. For each
    ''' step it walks the channels from last to first, pads each block to the step bounds with
    ''' EqualizeData and writes it with internal positioning. The first channel that has too few
    ''' traces deletes every file already written for the swath.
    ''' </summary>
    Public Sub ConvertIntoDTStream_NoGPS(ByRef Markers As Collection, ByRef TimeStamp() As Double, ByRef OutputPath As String, ByVal Ext As String, ByVal XStep As Single, ByVal FormConverter As FormConverter)

        Dim YTimeCell, YTimeOffset, YTimeMax, Xs As Single
        Dim XCell, XMin As Single
        Dim Ntrace, NSample, NSample1, NStep, XCampX, IdChannel, IdStep As Integer
        Dim IdSweep1(), IdSweep2() As Integer
        Dim XMinArray(), XMaxArray() As Single
        Dim ValueC(), Values() As Single
        Dim JBuffer() As Short
        Dim Ofs_Dir As Single

        ReDim IdSweep1(0)
        ReDim IdSweep2(0)
        ReDim JBuffer(0)
        ReDim ValueC(0)
        ReDim Values(0)

        FormConverter.ProgressBar1.Maximum = SystemConfig.Channels.Count
        FormConverter.ProgressBar1.Value = 0
        FormConverter.ProgressBar3.Value = 0

        MyDataManager.GetBscanInfo(1, 1, Ntrace, XMin, XCell, NSample, YTimeOffset, YTimeCell)

        ' A channel 1 raw B-scan with 10 or fewer traces produces no output at all.
        If Ntrace > 10 Then

            YTimeMax = YTimeOffset + NSample * YTimeCell
            XMinSwath = XMin
            XMaxSwath = XMin + (Ntrace - 1) * XCell

            Ofs_Dir = 1
            If TrajectoryManager.InvertedDirection Then
                Ofs_Dir = -1
            End If

            MyDataManager.GetBscanInfo(1, DataType, Ntrace, XMin, XCell, NSample, YTimeOffset, YTimeCell)
            ' Step bounds come out as 1-based trace indices in IdSweep1 and IdSweep2.
            ComputeSteps(Ntrace, XCell, XStep, NStep, IdSweep1, IdSweep2)

            ReDim XMinArray(NStep)
            ReDim XMaxArray(NStep)

            ' Converts trace indices to positions. For example, with XMin 2.0 and XCell 0.05,
            ' trace 101 maps to 7.0.
            For IdStep = 1 To NStep
                XCampX = IdSweep2(IdStep) - IdSweep1(IdStep) + 1
                XMinArray(IdStep) = (IdSweep1(IdStep) - 1) * XCell + XMin
                XMaxArray(IdStep) = (IdSweep2(IdStep) - 1) * XCell + XMin
            Next

            ' A last step shorter than half of XStep in X is merged into the one before it. This
            ' is on top of the index-based merge inside ComputeSteps.
            If (NStep > 1) And ((XMaxArray(NStep) - XMinArray(NStep)) < XStep / 2) Then
                XMaxArray(NStep - 1) = XMaxArray(NStep)
                IdSweep2(NStep - 1) = IdSweep2(NStep)
                NStep = NStep - 1
            End If

            ' Overwrites the TX and RX Xs of every channel in the shared configuration with XMin.
            ' WriteFileDTMkrs later sends these values.
            For IdChannel = 1 To SystemConfig.Channels.Count
                SystemConfig.Channels.Item(IdChannel - 1).MyTX.Xs = XMin
                SystemConfig.Channels.Item(IdChannel - 1).MyRX.Xs = XMin
            Next
            FormConverter.ProgressBar1.Maximum = SystemConfig.Channels.Count * NStep
            FormConverter.ProgressBar1.Value = 0

            Dim ok As Boolean = True
            ConvertedFiles.Clear()

            For IdStep = 1 To NStep
                Dim X01 As Single
                Dim X02 As Single

                ' The last channel is first loaded with a margin of 4 X units on each side. This
                ' fills its encoder and clock arrays, which the narrower load inside the loop then
                ' replaces.
                X01 = XMinArray(IdStep) - 4
                X02 = XMaxArray(IdStep) + 4

                IdChannel = SystemConfig.Channels.Count

                MyDataManager.GetBscan(IdChannel, DataType, X01, X02, YTimeOffset, YTimeMax, Ntrace, NSample, ValueC, TimeStamp, MyChannels(IdChannel).Encoder, MyChannels(IdChannel).ClockCounter, JBuffer)

                IdChannel = SystemConfig.Channels.Count

                Do While (IdChannel >= 1)

                    X01 = XMinArray(IdStep)
                    X02 = XMaxArray(IdStep)

                    ' The upper bound stops half a channel cell short of the step end.
                    Xs = X02 - SystemConfig.Channels.Item(IdChannel - 1).Xcell / 2
                    MyDataManager.GetBscan(IdChannel, DataType, X01, Xs, YTimeOffset, YTimeMax, Ntrace, NSample, ValueC, TimeStamp, MyChannels(IdChannel).Encoder, MyChannels(IdChannel).ClockCounter, JBuffer)


                    ' GetBscan has updated Ntrace. After the first failure ok stays False, so the
                    ' remaining channels and steps write nothing.
                    If (Ntrace > 10) And ok Then
                        ' Pads the block with zero traces so that it spans the whole step. The
                        ' trace count, time stamps, counters and buffer all grow in place.
                        EqualizeData(X01, Xs, XMinArray(IdStep), XMaxArray(IdStep) - SystemConfig.Channels(IdChannel - 1).Xcell, SystemConfig.Channels(IdChannel - 1).Xcell, Ntrace, NSample, TimeStamp, MyChannels(IdChannel).ClockCounter, MyChannels(IdChannel).Encoder, JBuffer)


                        ' Time stamps become relative to the trajectory's reference radar time,
                        ' the scale that MakeGec and GetGPSMarkers compare against.
                        For iscn As Integer = 1 To Ntrace
                            TimeStamp(iscn) = TimeStamp(iscn) - TrajectoryManager.ReferenceRadarTimeStamp
                        Next

                        ' Total number of samples in the block. For example, 512 samples by 200
                        ' traces is 102400. Values is 1-based, so it gets one extra slot.
                        NSample1 = NSample * Ntrace
                        ReDim Values(NSample1)
                        ConvInt2ToReal(NSample1, JBuffer(1), Values(1))

                        ConvertIntoDTThisChannel(True, SystemConfig.Channels(IdChannel - 1), Markers, IdStep, XMinArray(IdStep), Ntrace, TimeStamp, Values, OutputPath, Ext, FormConverter)

                    Else
                        ' On the first failure only, the swath goes into Comments and every file
                        ' listed so far is deleted. This applies to previous steps as well, not
                        ' just this one.
                        If ok Then
                            ok = False
                            Comments.Add(IdSwath)
                            For i1 As Integer = 1 To ConvertedFiles.Count
                                If My.Computer.FileSystem.FileExists(ConvertedFiles(i1)) Then
                                    Kill(ConvertedFiles(i1))
                                End If
                            Next
                        End If
                    End If
                    FormConverter.ProgressBar1.Value = FormConverter.ProgressBar1.Value + 1
                    Application.DoEvents()
                    IdChannel = IdChannel - 1

                Loop
            Next

        End If


    End Sub

    ''' <summary>
    ''' Converter for whole-radargram loading. Each channel is loaded once over its full range, and
    ''' each step then takes its slice out of the loaded buffer. Step bounds are snapped to GPS
    ''' markers when GPS is enabled. In this method NSample receives the trace count and Ntrace
    ''' receives the samples per trace, the reverse of the other converters.
    ''' </summary>
    Public Sub ConvertIntoDTHiMod(ByRef Markers As Collection, ByRef TimeStamp() As Double, ByRef OutputPath As String, ByVal Ext As String, ByVal XStep As Single, ByVal FormConverter As FormConverter)

        Dim YTimeCell, YTimeOffset, Xs As Single
        Dim XCell, XMin, XMinSweep, XMaxSweep As Single
        Dim X2 As Single
        Dim DeltaTime, DeltaP, DeltaR, DeltaS, DeltaTS, DeltaXH, DeltaYH As Double
        Dim T2 As Double
        Dim CampX1, CampX2, CampY, NStep, CampXc, IdChannel, IdStep As Integer
        Dim TestPos1, TestPos2, TestData, TestOk As Boolean
        Dim Invia As Boolean
        Dim FirstOk As Boolean = True
        Dim IdSweep1(), IdSweep2() As Integer
        Dim XMinArray(), XMaxArray() As Single
        Dim XH() As Double, YH() As Double, ZH() As Double
        Dim ValueC(), Values() As Single
        Dim JBuffer() As Short
        Dim Ntrace As Integer
        Dim XCampX, NSample, NSample0, NMin, NMax As Integer
        Dim Xmax As Single
        Dim GpsOk As Boolean
        Dim NValidMarckers As Integer
        Dim StatusMarker As Integer
        Dim Ofs_Dir As Single

        ReDim IdSweep1(0)
        ReDim IdSweep2(0)
        ReDim JBuffer(0)
        ReDim ValueC(0)
        ReDim Values(0)

        FormConverter.ProgressBar1.Maximum = SystemConfig.Channels.Count
        FormConverter.ProgressBar1.Value = 0
        FormConverter.ProgressBar3.Value = 0

        ' Here the third output, named NSample, is the number of traces, and the sixth, named
        ' Ntrace, is samples per trace.
        MyDataManager.GetBscanInfo(1, 1, NSample, XMin, XCell, Ntrace, YTimeOffset, YTimeCell)
        XMax = XMin + (Ntrace - 1) * XCell
        MyDataManager.GetBscanInfo(1, DataType, NSample, XMinSweep, XCell, Ntrace, YTimeOffset, YTimeCell)
        XMaxSweep = XMinSweep + (Ntrace - 1) * XCell

        ' Requires more than 10 samples per trace and at least two traces.
        TestData = (Ntrace > 10) And (NSample > 1) And _
                    (YTimeCell > 0.0001) And (XCell > 0.0001)

        If TestData Then
            XMinSwath = Xmin
            XMaxSwath = Xmin + (Ntrace - 1) * Xcell

            Ofs_Dir = 1
            If TrajectoryManager.InvertedDirection Then
                Ofs_Dir = -1
            End If


            FirstOk = False
            Invia = False
            MyDataManager.GetBscanInfo(1, DataType, NSample, XMinSweep, XCell, Ntrace, YTimeOffset, YTimeCell)
            ' Steps are cut over the trace count held in NSample.
            ComputeSteps(NSample, XCell, XStep, NStep, IdSweep1, IdSweep2)

            ReDim XMinArray(0)
            ReDim XMaxArray(0)
            Dim Deltax As Single
            Deltax = 0

            If NSample = 1 Then
                ReDim XMinArray(1)
                ReDim XMaxArray(1)
                NSample = 3
            End If
            ReDim XMinArray(NStep)
            ReDim XMaxArray(NStep)

            For IdStep = 1 To NStep
                XCampX = IdSweep2(IdStep) - IdSweep1(IdStep) + 1
                XMinArray(IdStep) = (IdSweep1(IdStep) - 1) * XCell + XMin
                XMaxArray(IdStep) = (IdSweep2(IdStep) - 1) * XCell + XMin
            Next

            If (NStep > 1) And ((XMaxArray(NStep) - XMinArray(NStep)) < XStep / 2) Then
                XMaxArray(NStep - 1) = XMaxArray(NStep)
                IdSweep2(NStep - 1) = IdSweep2(NStep)
                NStep = NStep - 1
            End If

            'Correction with GPS
            Dim GpsInfo As New GPSData
            GpsInfo.Init(MissionPath, IdSwath)
            ' With GPS, the step bounds are snapped to marker positions and the trace indices are
            ' rebuilt by rounding. For example, XMin 0, XCell 0.1 and a bound of 2.34 give
            ' CInt(23.4) + 1 = 24.
            If GpsInfo.Enabled Then
                OptimizeStepsForHiModWithGPS(TotalStationEnabled, NSample, XCell, NStep, XMinArray, XMaxArray)
                For IdStep = 1 To NStep
                    IdSweep1(IdStep) = CInt((XMinArray(IdStep) - XMin) / XCell) + 1
                    IdSweep2(IdStep) = CInt((XMaxArray(IdStep) - XMin) / XCell) + 1
                Next
            End If
            ' Internal positioning is used exactly when GPS is not enabled.
            GpsOk = Not GpsInfo.Enabled


            'Loop in channels 
            For IdChannel = SystemConfig.Channels.Count To 1 Step -1
                Dim IdScan1 As Integer


                ' XMax is rebuilt per channel, because channels can differ in start, cell and
                ' trace count.
                MyDataManager.GetBscanInfo(IdChannel, DataType, NSample, XMin, XCell, Ntrace, YTimeOffset, YTimeCell)
                XMax = XMin + (NSample - 1) * XCell

                'for all channels load whole radargram
                MyDataManager.GetBscan(IdChannel, DataType, XMin, XMax, YTimeCell, YTimeOffset, _
                                      MyChannels(IdChannel).CampX, Ntrace, ValueC, TimeStamp, _
                                      MyChannels(IdChannel).Encoder, MyChannels(IdChannel).ClockCounter, JBuffer)

                'For every channels select trace to equalize at a given step
                For IdStep = 1 To NStep

                    ' Number of traces from the step start to the end of the channel, limited by
                    ' both the configured and the loaded trace count. For example, 500 traces and
                    ' a step start of 401 give 100.
                    NSample0 = Math.Min(SystemConfig.Channels.Item(IdChannel - 1).CampX - IdSweep1(IdStep) + 1, _
                                        MyChannels(IdChannel).CampX - IdSweep1(IdStep) + 1)
                    If NSample0 > 0 Then

                        Dim PositionStampA() As Double

                        ReDim PositionStampA(NSample0)
                        Dim x0 As Single

                        ' Step start position along the travel direction. For example, XOffset 10,
                        ' step start trace 101, XCell 0.05 and inverted direction give 10 - 5 = 5.
                        x0 = TrajectoryManager.XOffset + (IdSweep1(IdStep) - 1) * SystemConfig.Channels.Item(IdChannel - 1).XCell * Ofs_Dir

                        Dim IdM, IdM0 As Integer

                        ' Sample offset of the trace after the previous step's end. IdSweep2(0) is
                        ' 0 from ReDim, so step 1 starts at the buffer head. For example, a
                        ' previous end at trace 100 with 512 samples per trace starts the
                        ' conversion at JBuffer(51201).
                        IdM0 = IdSweep2(IdStep - 1) * Ntrace
                        ReDim Values(NSample0 * Ntrace)
                        ConvInt2ToReal(NSample0 * Ntrace, JBuffer(1 + IdM0), Values(1))

                        ' Time stamps past the loaded range are extrapolated linearly from the two
                        ' before them. For example, 10.0 and 10.1 give 10.2. Traces 1 and 2 beyond
                        ' the range stay 0.
                        For TraceNo As Integer = 1 To NSample0
                            IdM = TraceNo + IdSweep2(IdStep - 1)
                            If IdM < TimeStamp.Length Then
                                PositionStampA(TraceNo) = TimeStamp(IdM) - TrajectoryManager.ReferenceRadarTimeStamp
                            ElseIf TraceNo > 2 Then
                                PositionStampA(TraceNo) = 2 * PositionStampA(TraceNo - 1) - PositionStampA(TraceNo - 2)
                            End If
                        Next

                        ConvertIntoDTThisChannel(GpsOk, SystemConfig.Channels.Item(IdChannel - 1), Markers, IdStep, x0, NSample0, PositionStampA, Values, OutputPath, Ext, FormConverter)
                    End If
                Next
                FormConverter.ProgressBar1.Value = FormConverter.ProgressBar1.Value + 1
                Application.DoEvents()
            Next

        End If


    End Sub

    ''' <summary>
    ''' Converter used for all systems other than the named stream type. For each step it loads
    ''' every channel over its own offset-shifted X range, so channels with different Xs start at
    ''' the same trace index. All channels of a step share the same output X offset.
    ''' </summary>
    Public Sub ConvertIntoDTStreamC(ByRef Markers As Collection, ByRef TimeStamp() As Double, ByRef OutputPath As String, ByVal Ext As String, ByVal XStep As Single, ByVal FormConverter As FormConverter)

        Dim YTimeCell, YTimeOffset, Xs As Single
        Dim XCell, XMin, XMinSweep, XMaxSweep As Single
        Dim X2 As Single
        Dim DeltaTime, DeltaP, DeltaR, DeltaS, DeltaTS, DeltaXH, DeltaYH As Double
        Dim T2 As Double
        Dim CampX1(SystemConfig.Channels.Count), CampX2, CampY, NStep, CampXc, IdChannel, IdStep As Integer
        Dim TestPos1, TestPos2, TestData, TestOk As Boolean
        Dim Invia As Boolean
        Dim FirstOk As Boolean = True
        Dim IdSweep1(), IdSweep2() As Integer
        Dim XMinArray(), XMaxArray() As Single
        Dim XH() As Double, YH() As Double
        Dim ValueC(), Values() As Single
        Dim JBuffer() As Short
        Dim Ntrace As Integer
        Dim XCampX, NSample, NSample0, NMin, NMax As Integer
        Dim Xmax As Single
        Dim GpsOk As Boolean
        Dim StatusMarker As Integer

        ReDim IdSweep1(0)
        ReDim IdSweep2(0)
        ReDim JBuffer(0)
        ReDim ValueC(0)
        ReDim Values(0)

        ' Gets the trace count of every channel for data type 1. XMin, XCell and the time settings
        ' are left from the last channel queried.
        For IdChannel = 1 To SystemConfig.Channels.Count
            MyDataManager.GetBscanInfo(IdChannel, 1, CampX1(IdChannel), XMin, XCell, NSample, YTimeOffset, YTimeCell)
        Next
        ' Only channel 1 is tested. It needs more than 10 traces and more than one sample.
        TestData = (CampX1(1) > 10) And (NSample > 1) And _
                    (YTimeCell > 0.0001) And (XCell > 0.0001)
        Dim NValidMarckers As Integer
        Dim Ofs_Dir As Single

        If TestData Then

            Dim PositionStamp() As Double
            Dim ReferenceStamp As Double


            XMax = XMin + (CampX1(1) - 1) * XCell
            XMinSwath = XMin
            XMaxSwath = XMax

            Ofs_Dir = 1
            If TrajectoryManager.InvertedDirection Then
                Ofs_Dir = -1
            End If


            MyDataManager.GetBscanInfo(1, DataType, CampX1(1), XMinSweep, XCell, NSample, YTimeOffset, YTimeCell)

            ComputeSteps(CampX1(1), XCell, XStep, NStep, IdSweep1, IdSweep2)

            ReDim XMinArray(0)
            ReDim XMaxArray(0)
            Dim Deltax As Single
            Deltax = 0

            ReDim XMinArray(NStep)
            ReDim XMaxArray(NStep)

            For IdStep = 1 To NStep
                XCampX = IdSweep2(IdStep) - IdSweep1(IdStep) + 1
                XMinArray(IdStep) = (IdSweep1(IdStep) - 1) * XCell + XMin
                XMaxArray(IdStep) = (IdSweep2(IdStep) - 1) * XCell + XMin
            Next

            If (NStep > 1) And ((XMaxArray(NStep) - XMinArray(NStep)) < XStep / 2) Then
                XMaxArray(NStep - 1) = XMaxArray(NStep)
                IdSweep2(NStep - 1) = IdSweep2(NStep)
                NStep = NStep - 1
            End If

            'Correction with GPS
            Dim GpsInfo As New GPSData
            GpsInfo.Init(MissionPath, IdSwath)
            ' PPS without a total station realigns step ends on trajectory times. Otherwise, any
            ' GPS snaps the bounds to marker coefficients. Without GPS the bounds stay as
            ' ComputeSteps left them.
            If GpsInfo.PPSEnabled And Not TotalStationEnabled Then
                OptimizeStepsWithGps(XCell, NStep, XMinArray, XMaxArray)
            ElseIf GpsInfo.Enabled Then
                OptimizeStepsForHiModWithGPS(TotalStationEnabled, CampX1(1), XCell, NStep, XMinArray, XMaxArray)
            End If
            ' Trace indices are rebuilt from the bounds in every case, so any rounding applies
            ' even when no realignment took place.
            For IdStep = 1 To NStep
                IdSweep1(IdStep) = CInt((XMinArray(IdStep) - XMin) / XCell) + 1
                IdSweep2(IdStep) = CInt((XMaxArray(IdStep) - XMin) / XCell) + 1
            Next
            PpsEnabled = GpsInfo.PPSEnabled
            GpsOk = Not GpsInfo.Enabled
            GpsInfo = Nothing
            FormConverter.ProgressBar1.Maximum = SystemConfig.Channels.Count * NStep
            FormConverter.ProgressBar1.Value = 0
            FormConverter.ProgressBar3.Value = 0


            'Loop sulle tracce da copiare
            For IdStep = 1 To NStep
                Dim IdScan1 As Integer
                Dim XSmin, XSmax As Single
                Dim XOff As Single

                FormConverter.ProgressBar3.Value = 0

                'Trova il massimo e il minimo range di integrazione stream C dipemde dallo step 
                XSmin = 1000000.0
                XSmax = -XSmin
                For IdChannel = SystemConfig.Channels.Count To 1 Step -1
                    XSmin = Math.Min(XSmin, (IdSweep1(IdStep) - 1) * SystemConfig.Channels.Item(IdChannel - 1).Xcell + SystemConfig.Channels.Item(IdChannel - 1).Xs)
                    XSmax = Math.Max(XSmax, (IdSweep2(IdStep) - 1) * SystemConfig.Channels.Item(IdChannel - 1).Xcell + SystemConfig.Channels.Item(IdChannel - 1).Xs)
                Next

                'Carica Bscan
                Dim X01, X02 As Single
                X01 = XSmin - 1
                X02 = XSmax + 1

                ' Step offset from channel 0's cell size and the travel direction. It is shared by
                ' every channel of the step.
                XOff = TrajectoryManager.XOffset + (IdSweep1(IdStep) - 1) * SystemConfig.Channels.Item(0).XCell * Ofs_Dir

                ' Loads channel 1 over the union span with 1 unit of margin each side. This fills
                ' MyChannels(1)'s encoder and clock arrays, which later Info rows index.
                MyDataManager.GetBscan(1, DataType, X01, X02, YTimeOffset, YTimeOffset + NSample * YTimeCell, XCampX, NSample, Values, TimeStamp, MyChannels(1).Encoder, MyChannels(1).ClockCounter, JBuffer)


                For IdChannel = SystemConfig.Channels.Count To 1 Step -1

                    ' Each channel is loaded over its own span, the same trace indices shifted by
                    ' that channel's Xs.
                    X01 = (IdSweep1(IdStep) - 1) * SystemConfig.Channels.Item(IdChannel - 1).Xcell + SystemConfig.Channels.Item(IdChannel - 1).Xs
                    X02 = (IdSweep2(IdStep) - 1) * SystemConfig.Channels.Item(IdChannel - 1).Xcell + SystemConfig.Channels.Item(IdChannel - 1).Xs

                    MyDataManager.GetBscan(IdChannel, DataType, X01, X02, YTimeOffset, YTimeOffset + NSample * YTimeCell, XCampX, NSample, ValueC, TimeStamp, MyChannels(IdChannel).Encoder, MyChannels(IdChannel).ClockCounter, JBuffer)

                    ' A channel with no traces in its span is skipped but still advances the
                    ' progress bar.
                    If XCampX > 0 Then

                        Dim NSample1, IdSample As Integer
                        Dim PositionStampC() As Double
                        Dim ReferenceStampC As Double

                        Dim IdC1 As Integer
                        NSample1 = NSample * XCampX
                        ReDim Values(NSample1)
                        ConvInt2ToReal(NSample1, JBuffer(1), Values(1))
                        ReDim PositionStampC(XCampX)
                        For TraceNo As Integer = 1 To XCampX
                            PositionStampC(TraceNo) = TimeStamp(TraceNo) - TrajectoryManager.ReferenceRadarTimeStamp
                        Next


                        ConvertIntoDTThisChannel(GpsOk, SystemConfig.Channels.Item(IdChannel - 1), Markers, IdStep, XOff, XCampX, PositionStampC, Values, OutputPath, Ext, FormConverter)
                    End If
                    FormConverter.ProgressBar1.Value = FormConverter.ProgressBar1.Value + 1
                    Application.DoEvents()
                Next
            Next

        End If


    End Sub

    ''' <summary>
    ''' Stream converter with GPS available. Steps are cut in X units. Step ends are then realigned
    ''' either on PPS times or on the NMEA or total-station markers. Each channel block is padded to
    ''' its step, converted and written without internal positioning, and the first short channel
    ''' deletes the whole swath's output.
    ''' </summary>
    Public Sub ConvertIntoDTStream(ByRef Markers As Collection, ByRef TimeStamp() As Double, ByRef OutputPath As String, ByVal Ext As String, ByVal XStep As Single, ByVal FormConverter As FormConverter)

        Dim YTimeCell, YTimeOffset, Xs As Single
        Dim XCell, XMin, XMinSweep, XMaxSweep As Single
        Dim X2 As Single
        Dim DeltaTime, DeltaP, DeltaR, DeltaS, DeltaTS, DeltaXH, DeltaYH As Double
        Dim T2 As Double
        Dim CampX1, CampX2, CampY, NStep, CampXc, IdChannel, IdStep As Integer
        Dim TestPos1, TestPos2, TestData, TestOk As Boolean
        Dim Invia As Boolean
        Dim FirstOk As Boolean = True
        Dim IdSweep1(), IdSweep2() As Integer
        Dim XMinArray(), XMaxArray() As Single
        Dim XH() As Double, YH() As Double
        Dim ValueC(), Values() As Single
        Dim JBuffer() As Short
        Dim Ntrace As Integer
        Dim XCampX, NSample, NSample0, NMin, NMax As Integer
        Dim Xmax As Single
        Dim GpsOk As Boolean
        Dim StatusMaricer As Integer

        ReDim IdSweep1(0)
        ReDim IdSweep2(0)
        ReDim JBuffer(0)
        ReDim ValueC(0)
        ReDim Values(0)

        FormConverter.ProgressBar1.Maximum = SystemConfig.Channels.Count
        FormConverter.ProgressBar1.Value = 0
        FormConverter.ProgressBar3.Value = 0

        ' Channel 1 raw data must have more than 10 traces and more than one sample.
        MyDataManager.GetBscanInfo(1, 1, Ntrace, XMin, XCell, NSample, YTimeOffset, YTimeCell)
        XMax = XMin + (Ntrace - 1) * XCell

        TestData = (Ntrace > 10) And (NSample > 1) And _
                    (YTimeCell > 0.0001) And (XCell > 0.0001)
        Dim NValidMarckers As Integer

        If TestData Then

            Dim PositionStamp() As Double
            Dim ReferenceStamp As Double


            XMinSwath = XMin
            XMaxSwath = XMax

            MyDataManager.GetBscanInfo(1, DataType, Ntrace, XMinSweep, XCell, NSample, YTimeOffset, YTimeCell)

            FirstOk = False
            Invia = False
            ' Uses the X-range overload, so XMinArray and XMaxArray come back as positions rather
            ' than trace indices.
            ComputeSteps(XMin, XMax, XCell, XStep, NStep, XMinArray, XMaxArray)


            'Correction with GPS
            Dim GpsInfo As New GPSData
            GpsInfo.Init(MissionPath, IdSwath)
            ' PPS without a total station aligns step ends on trajectory times. Otherwise the
            ' steps follow the marker file, which also fills Id_TS_Markers for GetGPSMarkers and
            ' WriteFileGPS_for_TS.
            If GpsInfo.PPSEnabled And Not TotalStationEnabled Then
                OptimizeStepsWithGps(XCell, NStep, XMinArray, XMaxArray)
            Else
                OptimizeStepsWithNoPPS(TotalStationEnabled, Ntrace, XCell, NStep, XMinArray, XMaxArray)
            End If
            PpsEnabled = GpsInfo.PPSEnabled
            GpsOk = Not GpsInfo.Enabled
            GpsInfo = Nothing

            'Per tutti i canali setta la x della trasmittente e ricevente come la x calcolata sullo Step

            For IdChannel = 1 To SystemConfig.Channels.Count
                SystemConfig.Channels.Item(IdChannel - 1).MyTX.Xs = XMin
                SystemConfig.Channels.Item(IdChannel - 1).MyRX.Xs = XMin

            Next
            FormConverter.ProgressBar1.Maximum = SystemConfig.Channels.Count * NStep
            FormConverter.ProgressBar1.Value = 0

            Dim ok As Boolean = True
            ConvertedFiles.Clear()

            For IdStep = 1 To NStep
                Dim X01, X02 As Single

                X01 = XMinArray(IdStep) - 4
                X02 = XMaxArray(IdStep) + 4

                IdChannel = SystemConfig.Channels.Count

                ' In this call CampY receives the trace count and CampX2 receives the samples per
                ' trace.
                MyDataManager.GetBscan(IdChannel, DataType, X01, X02, YTimeOffset, YTimeOffset + NSample * YTimeCell, CampY, CampX2, ValueC, TimeStamp, MyChannels(IdChannel).Encoder, MyChannels(IdChannel).ClockCounter, JBuffer)

                IdChannel = SystemConfig.Channels.Count

                Do While (IdChannel >= 1)

                    X01 = XMinArray(IdStep)
                    X02 = XMaxArray(IdStep)

                    Xs = X02 - SystemConfig.Channels.Item(IdChannel - 1).Xcell / 2
                    MyDataManager.GetBscan(IdChannel, DataType, X01, Xs, YTimeOffset, YTimeOffset + NSample * YTimeCell, CampY, CampX2, Values, TimeStamp, MyChannels(IdChannel).Encoder, MyChannels(IdChannel).ClockCounter, JBuffer)


                    ' CampY now holds the trace count of this channel's narrower load. More than
                    ' 10 traces are needed.
                    If (CampY > 10) And ok Then
                        EqualizeData(X01, Xs, XMinArray(IdStep), XMaxArray(IdStep) - SystemConfig.Channels.Item(IdChannel - 1).Xcell, SystemConfig.Channels.Item(IdChannel - 1).Xcell, CampY, CampX2, TimeStamp, MyChannels(IdChannel).ClockCounter, MyChannels(IdChannel).Encoder, JBuffer)


                        For iscn As Integer = 1 To CampY
                            TimeStamp(iscn) = TimeStamp(iscn) - TrajectoryManager.ReferenceRadarTimeStamp
                        Next

                        ReDim Values(CampX2 * CampY)
                        ConvInt2ToReal(CampX2 * CampY, JBuffer(1), Values(1))
                        ' Passes False, so MakeGec uses its wider 0.1 time window.
                        ConvertIntoDTThisChannel(False, SystemConfig.Channels(IdChannel - 1), Markers, IdStep, XMinArray(IdStep), CampY, TimeStamp, Values, OutputPath, Ext, FormConverter)
                    Else
                        If ok Then
                            ok = False
                            Comments.Add(IdSwath)
                            For i1 As Integer = 1 To ConvertedFiles.Count
                                If My.Computer.FileSystem.FileExists(ConvertedFiles(i1)) Then
                                    Kill(ConvertedFiles(i1))
                                End If
                            Next

                        End If
                    End If
                    FormConverter.ProgressBar1.Value = FormConverter.ProgressBar1.Value + 1
                    Application.DoEvents()
                    IdChannel = IdChannel - 1

                Loop
            Next

        End If


    End Sub

    ''' <summary>
    ''' Pads a loaded block so that it covers the requested step. When the first loaded X lies more
    ''' than one cell after Xa, zero traces are added in front. Otherwise, when the loaded end lies
    ''' more than one cell before Xb, zero traces are added at the back. Times, clock counters and
    ''' encoders of the added traces are extrapolated from the spacing of the first two traces. Both
    ''' sides are never padded in the same call.
    ''' </summary>
    Private Sub EqualizeData(ByVal X1 As Single, ByVal X2 As Single, ByVal Xa As Single, ByVal Xb As Single, ByVal XCell As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef TimeStamp() As Double, ByRef ClockCounter() As Integer, ByRef Encoder() As Integer, ByRef J2Buffer() As Short)

        Dim i As Object
        Dim j1 As Object
        Dim j2 As Object

        Dim i1, i2 As Integer
        Dim j As Object
        Dim JBuffer2() As Short
        Dim TimeStamp2() As Double
        Dim ClockCounter2() As Integer
        Dim Encoder2() As Integer
        Dim DeltaT As Double
        Dim DeltaC As Integer
        Dim DeltaE As Integer

        If (X1 - Xa) > XCell Then

            ' Number of missing leading traces. For example, X1 5.25, Xa 5.0 and XCell 0.05 give
            ' 5.
            i1 = CInt((X1 - Xa) / XCell)
            i2 = CampX + i1
            ReDim JBuffer2((i2 * CampDepth))
            ReDim TimeStamp2(i2)
            ReDim ClockCounter2(i2)
            ReDim Encoder2(i2)

            j1 = 0
            j2 = 0
            ' Builds the new buffer trace by trace: CampDepth zeros for each padded trace, then
            ' the original samples in order.
            For i = 1 To i2
                For j = 1 To CampDepth
                    j1 = j1 + 1
                    If i <= i1 Then
                        JBuffer2(j1) = 0
                    Else
                        j2 = j2 + 1
                        JBuffer2(j1) = J2Buffer(j2)
                    End If
                Next
            Next

            j1 = 0

            ' Uses traces 1 and 2, so at least two traces must be loaded. The callers check for
            ' more than 10.
            DeltaT = TimeStamp(2) - TimeStamp(1)
            DeltaC = ClockCounter(2) - ClockCounter(1)
            DeltaE = Encoder(2) - Encoder(1)

            For i = 1 To i2

                If i <= i1 Then
                    ' Steps backwards from the first real trace. For example, time 100.0, DeltaT
                    ' 0.01 and three padded traces give 99.97, 99.98 and 99.99.
                    TimeStamp2(i) = TimeStamp(1) - (i1 - i + 1) * DeltaT
                    ClockCounter2(i) = ClockCounter(1) - (i1 - i + 1) * DeltaC
                    Encoder2(i) = Encoder(1) - (i1 - i + 1) * DeltaE
                    ' A negative extrapolated encoder is wrapped by adding 65536, which keeps it
                    ' in the 16-bit counter range.
                    If Encoder2(i) < 0 Then
                        Encoder2(i) = 65536 + Encoder2(i)
                    End If
                Else
                    j1 = j1 + 1
                    TimeStamp2(i) = TimeStamp(j1)
                    ClockCounter2(i) = ClockCounter(j1)
                    Encoder2(i) = Encoder(j1)
                End If
            Next

            ' The ByRef arrays and CampX are replaced, so the caller's trace count and buffers
            ' include the padding.
            CampX = i2
            ReDim J2Buffer((CampX * CampDepth))
            ReDim TimeStamp(CampX)
            ReDim ClockCounter(CampX)
            ReDim Encoder(CampX)

            j1 = 0
            For i = 1 To CampX
                TimeStamp(i) = TimeStamp2(i)
                ClockCounter(i) = ClockCounter2(i)
                Encoder(i) = Encoder2(i)
                For j = 1 To CampDepth
                    j1 = j1 + 1
                    J2Buffer(j1) = JBuffer2(j1)
                Next
            Next

            ReDim JBuffer2(0)
            ReDim TimeStamp2(0)
            ReDim ClockCounter2(0)
            ReDim Encoder2(0)
            Exit Sub
        End If

        Dim i3 As Integer, JBuffer3() As Short
        Dim TimeStamp3() As Double
        Dim ClockCounter3() As Integer
        Dim Encoder3() As Integer

        If (Xb - X2) > XCell Then

            ' Number of missing trailing traces, rounded with CInt. For example, a gap of 0.26 at
            ' XCell 0.05 gives 5.
            i3 = CInt((Xb - X2) / XCell)
            i2 = CampX + i3
            ReDim JBuffer3((i2 * CampDepth))
            ReDim TimeStamp3(i2)
            ReDim ClockCounter3(i2)
            ReDim Encoder3(i2)
            j1 = 0
            j2 = 0
            For i = 1 To i2
                For j = 1 To CampDepth
                    j1 = j1 + 1
                    If i <= CampX Then
                        JBuffer3(j1) = J2Buffer(j1)
                    Else
                        JBuffer3(j1) = 0
                    End If

                Next

            Next
            j1 = 0
            DeltaT = TimeStamp(2) - TimeStamp(1)
            DeltaC = ClockCounter(2) - ClockCounter(1)
            DeltaE = Encoder(2) - Encoder(1)
            For i = 1 To i2
                If (i <= CampX) Then
                    TimeStamp3(i) = TimeStamp(i)
                    ClockCounter3(i) = ClockCounter(i)
                    Encoder3(i) = Encoder(i)
                Else
                    ' Each trailing trace continues from the one before it by the first-pair
                    ' spacing.
                    TimeStamp3(i) = TimeStamp3(i - 1) + DeltaT
                    ClockCounter3(i) = ClockCounter3(i - 1) + DeltaC
                    Encoder3(i) = Encoder3(i - 1) + DeltaE
                    If Encoder3(i) < 0 Then
                        Encoder3(i) = 65536 + Encoder3(i)
                    End If
                End If
            Next

            CampX = i2
            ReDim J2Buffer((CampX * CampDepth))
            ReDim TimeStamp(CampX)
            ReDim ClockCounter(CampX)
            ReDim Encoder(CampX)
            j1 = 0

            For i = 1 To CampX
                TimeStamp(i) = TimeStamp3(i)
                ClockCounter(i) = ClockCounter3(i)
                Encoder(i) = Encoder3(i)
                For j = 1 To CampDepth
                    j1 = j1 + 1
                    J2Buffer(j1) = JBuffer3(j1)
                Next

            Next

            ReDim JBuffer3(0)
            ReDim TimeStamp3(0)
            ReDim ClockCounter3(0)
            ReDim Encoder3(0)
        End If
    End Sub


    ''' <summary>
    ''' Writes one channel's block for one step as a section file through the native library. It
    ''' builds the marker code array, picks the file name from direction, channel and scan counter,
    ''' and for channel 1 with the DT extension also writes the .gec position file. Ch is changed in
    ''' place: orientations near 180 degrees become 0.
    ''' </summary>
    Private Sub ConvertIntoDTThisChannel(ByVal InternalPositioning As Boolean, ByRef Ch As GPRConfigurationNET.GPR_SYSTEM_Channel, _
                                         ByRef Markers As Collection, ByVal IdStep As Integer, ByVal XOffset As Single, _
                                         ByRef CampX As Integer, ByRef TimeStamp() As Double, ByRef Value() As Single, ByRef OutputPath As String, _
                                         ByVal Ext As String, ByVal FormConverter As FormConverter)

        ' NumCh0 is Static and is reset to 0 at the end of every call, so GetGPSMarkers runs once
        ' per call.
        Static NumCh0 As Integer = 0
        Dim Piston As Single
        Dim J2Pos(), YOffset, XPos As Single
        Dim FileSection, FileBscan As String
        Dim J2distance, J2Increment, J2distance_old As Single
        Dim JYcell As Integer

        Dim i, i0, J2Increment_i, n_markers As Integer
        Dim MKrBytes() As Byte

        ' Position of the block's last trace. For example, XOffset 5 with 100 traces at XCell 0.05
        ' gives 9.95.
        Xpos = XOffset + (CampX - 1) * Ch.XCell
        Piston = 0.0
        YOffset = 0.0

        ' The orientation of the shared channel object is rewritten, so the change persists for
        ' later calls and steps.
        If System.Math.Abs(Ch.MyTX.Orientation - 180.0) < 0.1 Then Ch.MyTX.Orientation = 0.0
        If System.Math.Abs(Ch.MyRx.Orientation - 180.0) < 0.1 Then Ch.MyRx.Orientation = 0.0

        ' Name is the direction, "A", a two-digit channel and a four-digit scan counter. For
        ' example, channel 3 with counter 17 gives A03 followed by 0017 after the direction.
        FileSection = TrajectoryManager.Direction & "A" & Mid(100 + Ch.Id, 2, 2) & Mid(10000 + ScanCounter(IdSwath, IdStep), 2, 4)
        CheckData(FileSection, CampX, Ch.NSamples, TimeStamp, Value)
        FileBscan = OutputPath & "\" & FileSection & "." & Ext
        SetName(FileBscan, Len(FileBscan))
        ' Registered before writing, so a later failure in the stream converters also deletes this
        ' file.
        ConvertedFiles.Add(FileBscan)

        J2Increment = CampX / (XPos / Ch.XCell) * Ch.NSamples
        J2distance = XOffset / Ch.XCell
        ReDim MKrBytes(CampX)
        If NumCh0 = 0 Then
            NumCh0 = GetGPSMarkers(CampX, TimeStamp, xpos, XOffset, IdStep)
        End If
        If NumCh0 > 0 Then
            ' When GetGPSMarkers returns 0, the spacing below becomes an infinite floating-point
            ' value, and only the first and last traces get code 7.
            J2Increment_i = Math.Max(CampX / NumCh0, 1)
        End If
        J2distance = 0
        Dim J2D_dT As Single
        J2Increment = 0.0
        J2D_dT = CampX * Ch.XCell / NumCh0
        n_markers = 0
        ' Places NumCh0 marker codes at even distance spacing, always including the first and last
        ' trace. For example, 100 traces, XCell 0.05 and 5 markers give a spacing of 1.0, with
        ' marks at about traces 1, 21, 41, 61 and 100. The inner test holds back the fourth gap
        ' mark so that the last trace takes the final marker.
        For i = 1 To CampX
            J2distance = J2distance + Ch.XCell
            MKrBytes(i) = 0
            If ((i = 1) Or (i = CampX) Or (J2distance > J2Increment)) And (Not SwathPPSEnabled) Then
                If Not ((i < CampX) And (n_markers = (NumCh0 - 1))) Then
                    MKrBytes(i) = 7
                    n_markers = n_markers + 1
                    J2Increment = J2Increment + J2D_dT
                End If

            End If
        Next

        If (Ch.Id = 1) And UCase(Ext) = "DT" Then

            Dim MarkersEqual As New Collection
            Dim e As Integer

            e = Markers.Count
            For i = 1 To e
                If (Markers.Item(i).Xs >= XOffset) And (Markers.Item(i).Xs <= XPos) Then
                    MarkersEqual.Add(Markers.Item(i))
                End If
            Next
        End If

        ' The inverted-path flag is set in the native library before the write it affects.
        If TrajectoryManager.InvertedDirection Then
            SetInvertedPath()

        End If

        ' Both branches pass Ys as the X argument and Xs as the Y argument, and pull acquisition
        ' also negates them. Example: a TX at Xs 0.3 and Ys 0.1 goes out as XTx -0.1 and YTx -0.3.
        ' CInt hands the native call a copy of the frequency, so nothing is written back into it.
        If TrajectoryManager.AcqPull Then
            WriteFileDTMkrs(CampX, Ch.NSamples, Ch.MyTX.Ys * (-1.0#), Ch.MyTX.Xs * (-1.0#), _
                                            Ch.MyRx.Ys * (-1.0#), Ch.MyRx.Xs * (-1.0#), CInt(Ch.MyTX.Freq_MHz), _
                                            Ch.MyTX.Orientation, Ch.MyRx.Orientation, TrajectoryManager.TCoord, TrajectoryManager.LCoord, _
                                            XOffset, Piston, _
                                            IdScan(Ch.Id), IdScan(Ch.Id), Ch.Id, PropagationVelocity, Ch.XCell, _
                                            Ch.YTimeCell, YOffset, MKrBytes(1), Value(1))

        Else
            WriteFileDTMkrs(CampX, Ch.NSamples, Ch.MyTX.Ys, Ch.MyTX.Xs, _
                                     Ch.MyRx.Ys, Ch.MyRx.Xs, CInt(Ch.MyTX.Freq_MHz), _
                                     Ch.MyTX.Orientation, Ch.MyRx.Orientation, TrajectoryManager.TCoord, TrajectoryManager.LCoord, _
                                     XOffset, Piston, _
                                     IdScan(Ch.Id), IdScan(Ch.Id), Ch.Id, PropagationVelocity, Ch.XCell, _
                                     Ch.YTimeCell, YOffset, MKrBytes(1), Value(1))


        End If

        ' Position files are produced from channel 1 only, and only for DT output.
        If (Ch.Id = 1) And UCase(Ext) = "DT" Then
            MakeGec(InternalPositioning, IdStep, ScanCounter(IdSwath, IdStep), XOffset, OutputPath, FileBscan, Ch, CampX, TimeStamp, MKrBytes)
        End If
        NumCh0 = 0

    End Sub

    ''' <summary>
    ''' Splits CampX traces into steps of XStep/Xcell traces and merges a last step shorter than
    ''' half a step into the previous one. For example, XStep 10, Xcell 0.05 and 1050 traces give
    ''' 200-trace steps. The leftover 1001 to 1050 is merged into step 5, which becomes 801 to 1050.
    ''' XStep must be large enough that DeltaI is at least 1.
    ''' </summary>
    Private Sub ComputeSteps(ByVal CampX As Integer, ByVal Xcell As Single, ByVal XStep As Single, ByRef NStep As Integer, ByRef IdSweep1() As Integer, ByRef IdSweep2() As Integer)

        Dim Idtrace, DeltaCX, DeltaI As Integer
        Dim Status As Integer
        Dim NI As Integer
        Dim IdLast As Integer
        Dim J2Increment As Single

        DeltaCX = CInt(XStep / Xcell / 2.0)
        DeltaI = CInt(XStep / Xcell)
        NStep = CInt(CampX / DeltaI)
        If (NStep * DeltaI) < CampX Then
            NStep = NStep + 1
        End If

        ReDim IdSweep1(NStep)
        ReDim IdSweep2(NStep)
        For IdSweep As Integer = 1 To NStep - 1
            IdSweep1(IdSweep) = (IdSweep - 1) * DeltaI + 1
            IdSweep2(IdSweep) = (IdSweep) * DeltaI
        Next

        ' For a single step, IdSweep2(0) is 0 from ReDim, so the step starts at trace 1.
        IdSweep1(NStep) = IdSweep2(NStep - 1) + 1
        IdSweep2(NStep) = CampX
        If ((IdSweep2(NStep) - IdSweep1(NStep)) < DeltaCX) And NStep > 1 Then
            IdSweep2(NStep - 1) = IdSweep2(NStep)
            NStep = NStep - 1
        End If

    End Sub

    ''' <summary>
    ''' Splits XMin to XMax into consecutive ranges of XStep, separated by one cell, and merges a
    ''' last range under 20 X units into the one before it. For example, 0 to 95 with XStep 20 and
    ''' Xcell 0.05 gives five ranges. The last, from 80.2 to 95, is 14.8 long, so step 4 ends at 95.
    ''' </summary>
    Private Sub ComputeSteps(ByVal XMin As Single, ByVal XMax As Single, ByVal Xcell As Single, ByVal XStep As Single, ByRef NStep As Integer, ByRef X1() As Single, ByRef X2() As Single)

        Dim Idtrace As Integer
        Dim Status As Integer
        Dim NI As Integer
        Dim IdLast As Integer
        Dim J2Increment As Single
        Dim IdStep As Integer

        ' The quotient is rounded when stored into the integer NStep, and the test below adds a
        ' step if the rounding fell short.
        NStep = Math.Max((XMax - XMin) / XStep, 1)
        If (NStep * XStep) < (XMax - XMin) Then
            NStep = NStep + 1
        End If

        ReDim X1(NStep)
        ReDim X2(NStep)

        X1(1) = XMin
        X2(1) = Math.Min(X1(1) + XStep, XMax)
        For IdStep = 2 To NStep
            X1(IdStep) = X2(IdStep - 1) + Xcell
            X2(IdStep) = Math.Min(X1(IdStep) + XStep, XMax)
        Next

        If ((X2(NStep) - X1(NStep)) < 20.0) And NStep > 1 Then
            X2(NStep - 1) = X2(NStep)
            NStep = NStep - 1
        End If

    End Sub

    ''' <summary>
    ''' Moves each inner step end so that it falls on the trace whose time is closest to the
    ''' trajectory point just before the step's last trace. The next step then starts one cell
    ''' later. The final step keeps its end, and the number of steps does not change.
    ''' </summary>
    Private Sub OptimizeStepsWithGps(ByVal Xcell As Single, ByVal NStep As Integer, ByRef X1() As Single, ByRef X2() As Single)

        Dim NTrace As Integer
        Dim ITimeA As Double
        Dim i As Integer
        Dim ii As Integer
        Dim i0 As Integer
        Dim IA As Integer
        Dim NTraceShift0 As Integer
        Dim NTraceShift As Integer
        Dim AScan As String
        Dim TimeA() As Single
        Dim TimeStampA() As Double
        Dim JBuffer() As Short
        Dim NStepInGpsur As Integer
        Dim ITime1(), ITime2() As Double
        Dim INMeaSur As Integer
        Dim XMin(), XMax() As Single
        Dim XMax_new, XMin_new As Single
        Dim Xmin0, Xmax0 As Single
        Dim j As Integer, IG As Integer
        Dim StatusMarker As Integer
        Dim dTmin, dt, dTi As Double

        ReDim TimeA(0)
        ReDim JBuffer(0)
        ReDim TimeStampA(0)

        Dim GpsInfo As New GPSData
        GpsInfo.Init(MissionPath, IdSwath)
        NTrace = TrajectoryManager.Points.Count

        ReDim ITime1(NTrace)
        For IA = 1 To NTrace
            ITime1(IA) = TrajectoryManager.Points.Item(IA).Time
        Next
        ReDim XMin(NStep + 1)
        ReDim XMax(NStep + 1)
        i0 = 1
        XMin(1) = X1(1)
        For i = 1 To NStep - 1
            ' Loads channel 1 raw data for the step to get its trace time stamps, then shifts them
            ' onto the reference radar time.
            MyDataManager.GetBscan(1, 1, X1(i), X2(i), 0, 4, NTraceShift, NTraceShift0, TimeA, TimeStampA, MyChannels(1).Encoder, MyChannels(1).ClockCounter, JBuffer)
            For ii = 1 To NTraceShift
                TimeStampA(ii) = TimeStampA(ii) - TrajectoryManager.ReferenceRadarTimeStamp
            Next
            ' AndAlso stops before ITime1(i0) is read past the last point. If no point precedes
            ' the last trace, i0 - 1 is 0 and ITime1(0) is read as 0.
            Do While (i0 <= NTrace) AndAlso (ITime1(i0) < TimeStampA(NTraceShift))
                i0 = i0 + 1
            Loop
            ITimeA = ITime1(i0 - 1)
            ii = NTraceShift
            dTmin = 0
            dt = Math.Abs(ITimeA - TimeStampA(ii))
            dTi = dt - 0.0001
            ' Walks back from the last trace while the time difference keeps shrinking. dTmin
            ' counts the traces stepped over.
            Do While (dTi < dt And ii > 1)
                ii = ii - 1
                dTi = Math.Abs(ITimeA - TimeStampA(ii))
                If dTi < dt Then
                    dt = dTi
                    dTmin = dTmin + 1
                End If
            Loop
            ' For example, three closer traces move the end back 2 cells. With none, the end moves
            ' forward one cell.
            XMax(i) = X2(i) - (dTmin - 1) * Xcell

            XMin(i + 1) = XMax(i) + Xcell
        Next


        For i = 1 To NStep - 1
            X1(i) = XMin(i)
            X2(i) = XMax(i)
        Next
        X1(NStep) = XMin(NStep)

    End Sub

    ''' <summary>
    ''' Rebuilds the step bounds from the marker file when no PPS is used. Every line becomes a
    ''' marker with a cumulative plan distance, each step bound snaps to the marker nearest in
    ''' distance, and that distance is mapped back to a trace index over the whole path. Returns
    ''' unchanged for fewer than 10 traces. The file needs at least one line.
    ''' </summary>
    Private Sub OptimizeStepsWithNoPPS(ByVal TotalStation As Boolean, ByVal CampX As Integer, ByVal Xcell As Single, ByVal NStep As Integer, ByRef X1() As Single, ByRef X2() As Single)

        Dim NMarkers As Integer
        Dim ITimeA As Double
        Dim i As Integer
        Dim i0 As Integer
        Dim IA As Integer
        Dim NTraceShift0 As Integer
        Dim NTraceShift As Integer
        Dim AScan As String
        Dim TimeA() As Single
        Dim TimeStampA() As Double
        Dim JBuffer() As Short
        Dim NStepInGpsur As Integer
        Dim ITime1(), ITime2() As Double
        Dim INMeaSur As Integer
        Dim XMin, XMax As Single
        Dim XMax_new, XMin_new As Single
        Dim Xmin0, Xmax0 As Single
        Dim j As Integer, IG As Integer
        Dim StatusMarker As Integer
        Dim dTmin, dt, dTi As Double
        Dim Dx1, Dx2, Xmin1, xmin2 As Single
        Dim NTrace As Integer
        Dim IdMin1, Idmin2 As Integer
        Dim Dxmin1, Dxmin2 As Single
        Dim iend As Integer

        If CampX < 10 Then
            Exit Sub
        End If

        Dim NFileIn As Integer
        Dim GPSString As String

        NFileIn = FreeFile()

        ' Sets the flag outside this class to False.
        PpsEnabled = False

        ReDim Id_TS_Markers(NStep)
        Id_TS_Markers(0) = 1
        TS_Markers.Clear()

        Dim GpsInfo As New GPSData
        GpsInfo.Init(MissionPath, IdSwath)
        FileOpen(NFileIn, GpsInfo.FileNmea, OpenMode.Input, OpenAccess.Default)
        Try
        Do Until EOF(NFileIn)
            GPSString = LineInput(NFileIn)
            Dim MyMarker As New Marker
            GetXY(TotalStation, GPSString, MyMarker.XH, MyMarker.YH)
            ' The new marker is added before its distance is set, so Item(Count - 1) is the
            ' previous marker.
            TS_Markers.Add(MyMarker)
            If TS_Markers.Count = 1 Then
                MyMarker.Xs = 0
            Else
                Dim DeltaX As Double
                DeltaX = Math.Sqrt((MyMarker.XH - TS_Markers.Item(TS_Markers.Count - 1).XH) * (MyMarker.XH - TS_Markers.Item(TS_Markers.Count - 1).XH) + (MyMarker.YH - TS_Markers.Item(TS_Markers.Count - 1).YH) * (MyMarker.YH - TS_Markers.Item(TS_Markers.Count - 1).YH))
                MyMarker.Xs = TS_Markers.Item(TS_Markers.Count - 1).Xs + DeltaX
            End If
        Loop
        Finally
            FileClose(NFileIn)
        End Try


        'Search, for every step, the markers nearest to the X start and Y end of step
        Dim Dt_Marker1, Dt_MarkerN1, XC_Marker1, XC_MarkerN1, XC_Begin, XC_End As Single
        Dim DLe As Single
        Dim Idm(), Idm1 As Integer
        Dim IdML, IdMin, IdMax(), IdmX, DReq As Integer

        ' Path length per trace. For example, a 50 m path over 1000 traces gives 0.05.
        DLe = TS_Markers.Item(TS_Markers.Count).Xs / CampX
        Xmin0 = X1(1)
        For IG = 1 To NStep
            Dt_Marker1 = 0
            Dt_MarkerN1 = 0
            XC_Marker1 = 100000.0
            XC_MarkerN1 = 100000.0
            IdmX = 0
            Idm1 = 0
            For IA = 1 To TS_Markers.Count
                Dt_Marker1 = Math.Abs(X1(IG) - TS_Markers.Item(IA).Xs)
                If Dt_Marker1 < XC_Marker1 Then
                    XC_Marker1 = Dt_Marker1
                    IdmX = IA
                End If
                Dt_MarkerN1 = Math.Abs(X2(IG) - TS_Markers.Item(IA).Xs)
                If Dt_MarkerN1 < XC_MarkerN1 Then
                    XC_MarkerN1 = Dt_MarkerN1
                    Idm1 = IA
                End If
            Next
            ' Converts the nearest marker's distance to a trace index. For example, Xs 10 at 0.05
            ' per trace is trace 201. The end index is clamped to CampX.
            IdMin = TS_Markers.Item(IdmX).Xs / DLe + 1
            IdML = TS_Markers.Item(Idm1).Xs / DLe + 1
            If IdML > CampX Then
                IdML = CampX
            End If
            Id_TS_Markers(ig) = idm1

            ' Bounds are rebuilt from the original start of step 1, so they stay in the radar X
            ' frame.
            X1(Ig) = (IdMin - 1) * XCell + Xmin0
            X2(Ig) = (IdML - 1) * XCell + Xmin0
            iend = (X2(Ig) - X1(Ig)) / XCell
        Next

    End Sub

    ''' <summary>
    ''' Snaps each step bound to the nearest marker by relative position. Bounds are normalised over
    ''' the swath from X1(1) to X2(NStep), markers over the total path length, and the chosen
    ''' marker's fraction is mapped back over CampX - 1 cells. For example, a marker at 10 m on a 40
    ''' m path is 0.25, and with 801 traces at 0.05 it becomes X0 + 10. The last marker must have a
    ''' non-zero distance.
    ''' </summary>
    Private Sub OptimizeStepsForHiModWithGPS(ByVal TotalStation As Boolean, ByVal CampX As Integer, ByVal Xcell As Single, ByVal NStep As Integer, ByRef X1() As Single, ByRef X2() As Single)

        Dim NTrace As Integer
        Dim ITimeA As Double
        Dim i As Integer
        Dim i0 As Integer
        Dim IA As Integer
        Dim NTraceShift0 As Integer
        Dim NTraceShift As Integer
        Dim AScan As String
        Dim TimeA() As Single
        Dim TimeStampA() As Double
        Dim JBuffer() As Short
        Dim NStepInGpsur As Integer
        Dim ITime1(), ITime2() As Double
        Dim INMeaSur As Integer
        Dim XMin, XMax As Single
        Dim XMax_new, XMin_new As Single
        Dim Xmin0, Xmax0 As Single
        Dim j As Integer, IG As Integer
        Dim StatusMarker As Integer
        Dim dTmin, dt, dTi As Double
        Dim Dx1, Dx2, Xmin1, xmin2 As Single
        Dim NTraces As Integer
        Dim IdMin1, Idmin2 As Integer
        Dim Dxmin1, Dxmin2 As Single

        If CampX < 10 Then
            Exit Sub
        End If

        Dim NFileIn As Integer
        Dim GPSString As String

        NFileIn = FreeFile()

        Dim X0 As Single
        Dim X1_D1, DY_D1 As Double
        X0 = X1(1)
        X1_D1 = X2(NStep) - X0

        PpsEnabled = False

        ReDim Id_TS_Markers(NStep)
        Id_TS_Markers(0) = 1
        TS_Markers.Clear()

        Dim GpsInfo As New GPSData
        GpsInfo.Init(MissionPath, IdSwath)
        FileOpen(NFileIn, GpsInfo.FileNmea, OpenMode.Input, OpenAccess.Default)
        Try
        Do Until EOF(NFileIn)
            GPSString = LineInput(NFileIn)
            Dim MyMarker As New Marker
            GetXY(TotalStation, GPSString, MyMarker.XH, MyMarker.YH)
            TS_Markers.Add(MyMarker)
            If TS_Markers.Count = 1 Then
                MyMarker.Xs = 0
            Else
                Dim DeltaX As Double
                DeltaX = Math.Sqrt((MyMarker.XH - TS_Markers.Item(TS_Markers.Count - 1).XH) * (MyMarker.XH - TS_Markers.Item(TS_Markers.Count - 1).XH) + (MyMarker.YH - TS_Markers.Item(TS_Markers.Count - 1).YH) * (MyMarker.YH - TS_Markers.Item(TS_Markers.Count - 1).YH))
                MyMarker.Xs = TS_Markers.Item(TS_Markers.Count - 1).Xs + DeltaX
            End If
        Loop
        Finally
            FileClose(NFileIn)
        End Try


        For i = 1 To TS_Markers.Count
            ' Fraction of the total path reached at each marker, from 0 at the first to 1 at the
            ' last.
            TS_Markers.Item(i).Coeff = TS_Markers.Item(i).Xs / TS_Markers.Item(TS_Markers.Count).Xs

        Next

        Dim Dt_Marker1, Dt_MarkerN1, XC_Marker1, XC_MarkerN1, XC_Begin, XC_End As Single
        Dim Coeff1, CoeffN As Single
        Dim Idm(), Idm1 As Integer
        Dim idm2 As Integer
        Dim XCoeff1 As Single

        For IG = 1 To NStep
            Coeff1 = (X1(IG) - X0) / X1_D1
            CoeffN = (X2(IG) - X0) / X1_D1

            Dt_Marker1 = 0
            Dt_MarkerN1 = 0
            XC_Marker1 = 100000.0
            XC_MarkerN1 = 100000.0
            idm1 = 0
            idm2 = 0

            For IA = 1 To TS_Markers.Count
                Dt_Marker1 = Math.Abs(Coeff1 - TS_Markers.Item(IA).Coeff)
                If Dt_Marker1 < XC_Marker1 Then
                    XC_Marker1 = Dt_Marker1
                    idm1 = IA

                End If

                Dt_MarkerN1 = Math.Abs(CoeffN - TS_Markers.Item(IA).coeff)
                If Dt_MarkerN1 < XC_MarkerN1 Then
                    XC_MarkerN1 = Dt_MarkerN1
                    idm2 = IA

                End If
            Next

            ' The end marker of each step is stored for GetGPSMarkers and WriteFileGPS_for_TS.
            Id_TS_Markers(ig) = idm2

            Coeff1 = TS_Markers.Item(idm1).coeff
            coeffN = TS_Markers.Item(idm2).coeff
            X1(IG) = Coeff1 * (CampX - 1) * XCell + X0
            X2(IG) = CoeffN * (CampX - 1) * XCell + X0
        Next


    End Sub

    ''' <summary>
    ''' Reads every line of the NMEA file and returns their times in a 1-based array, making one
    ''' pass to size the array and one to fill it. An empty file name returns at once and leaves
    ''' NStep unchanged.
    ''' </summary>
    Private Sub GetMarkerNMea(ByRef FileNmea As String, ByRef NStep As Integer, ByRef TimeNmea() As Double)

        Static Prec_FileNmea As String = ""
        Dim InString As String

        If FileNmea = "" Then Exit Sub

        InString = ""
        Dim NFileIn As Integer

        NFileIn = FreeFile()
        FileOpen(NFileIn, FileNmea, OpenMode.Input, OpenAccess.Default)
        NStep = 0
        Do Until EOF(NFileIn)
            InString = LineInput(NFileIn)
            NStep = NStep + 1
        Loop
        FileClose(NFileIn)

        ReDim TimeNmea(NStep)

        NFileIn = FreeFile()
        FileOpen(NFileIn, FileNmea, OpenMode.Input, OpenAccess.Default)
        NStep = 0
        Do Until EOF(NFileIn)
            InString = LineInput(NFileIn)
            NStep = NStep + 1
            TimeNmea(NStep) = GetTime(InString)
        Loop
        FileClose(NFileIn)


    End Sub

    ''' <summary>
    ''' Makes time stamps relative to the reference radar time, then drops trailing traces whose
    ''' relative time is zero or negative, keeping at least one. For example, relative times 0.5,
    ''' 0.6, 0 and 0 leave CampX at 2.
    ''' </summary>
    Private Sub CheckDataWithTimeStamp(ByRef CampX As Integer, ByRef TimeStamp() As Double)


        For i As Integer = 1 To CampX
            TimeStamp(i) = TimeStamp(i) - TrajectoryManager.ReferenceRadarTimeStamp
        Next
        Do While ((CampX > 1) And (TimeStamp(CampX) < 0.0000001))
            CampX = CampX - 1
        Loop


    End Sub

    ''' <summary>
    ''' Shifts time stamps onto the reference radar time and, when the block starts after XMin, pads
    ''' zero traces in front so that it starts at XMin. X1 is set to XMin. The padding follows the
    ''' same scheme as the front branch of EqualizeData.
    ''' </summary>
    Private Sub CheckDataWithoutTimeStamp(ByVal XMin As Single, ByRef X1 As Single, ByRef X2 As Single,
                                        ByVal XCell As Single, ByVal CampY As Integer, ByRef CampX As Integer,
                                        ByRef TimeStamp() As Double, ByRef Encoder() As Integer, _
                                        ByRef ClockCounter() As Integer, ByRef J2Buffer() As Short)


        For i As Integer = 1 To CampX
            TimeStamp(i) = TimeStamp(i) - TrajectoryManager.ReferenceRadarTimeStamp
        Next
        If XMin < X1 Then
            Dim i As Object
            Dim i1, i2 As Integer
            Dim j As Object
            Dim JBuffer2() As Short
            Dim TimeStamp2() As Double
            Dim ClockCounter2() As Integer
            Dim Encoder2() As Integer
            Dim DeltaT As Double
            Dim DeltaC As Integer
            Dim DeltaE As Integer

            ' Assigning to an Integer rounds the quotient, giving the number of missing leading
            ' traces.
            i1 = (X1 - XMin) / XCell
            i2 = CampX + i1
            ReDim JBuffer2((i2 * CampY))
            ReDim TimeStamp2(i2)
            ReDim ClockCounter2(i2)
            ReDim Encoder2(i2)

            Dim j1, j2 As Object
            j1 = 0
            j2 = 0
            For i = 1 To i2
                For j = 1 To CampY
                    j1 = j1 + 1
                    If i <= i1 Then
                        JBuffer2(j1) = 0
                    Else
                        j2 = j2 + 1
                        JBuffer2(j1) = J2Buffer(j2)
                    End If
                Next
            Next
            j1 = 0
            DeltaT = TimeStamp(2) - TimeStamp(1)
            DeltaC = ClockCounter(2) - ClockCounter(1)
            DeltaE = Encoder(2) - Encoder(1)
            For i = 1 To i2
                If i <= i1 Then
                    TimeStamp2(i) = TimeStamp(1) - (i1 - i + 1) * DeltaT
                    ClockCounter2(i) = ClockCounter(1) - (i1 - i + 1) * DeltaC
                    Encoder2(i) = Encoder(1) - (i1 - i + 1) * DeltaE
                    If Encoder2(i) < 0 Then
                        Encoder2(i) = 65536 + Encoder2(i)
                    End If
                Else
                    j1 = j1 + 1
                    TimeStamp2(i) = TimeStamp(j1)
                    ClockCounter2(i) = ClockCounter(j1)
                    Encoder2(i) = Encoder(j1)
                End If

            Next

            CampX = i2
            X1 = XMin
            ReDim J2Buffer((CampX * CampY))
            ReDim TimeStamp(CampX)
            ReDim ClockCounter(CampX)
            ReDim Encoder(CampX)
            j1 = 0
            For i = 1 To CampX
                TimeStamp(i) = TimeStamp2(i)
                ClockCounter(i) = ClockCounter2(i)
                Encoder(i) = Encoder2(i)
                For j = 1 To CampY
                    j1 = j1 + 1
                    J2Buffer(j1) = JBuffer2(j1)
                Next
            Next
            ReDim JBuffer2(0)
            ReDim TimeStamp2(0)
            ReDim ClockCounter2(0)
            ReDim Encoder2(0)
        End If
    End Sub

    ''' <summary>
    ''' Matches trajectory points to traces by time, extrapolates markers to both ends of the block
    ''' and writes the .gec file with the GPS offset, reference point, cell size and marker rows. It
    ''' also writes the scene-centre file once, the per-step GPS extract, GPS_config.txt once per
    ''' folder and the Info table.
    ''' </summary>
    Private Sub MakeGec(ByVal EnableInternalPositioning As Boolean, ByVal IdStep As Integer, ByVal IdScan As Integer, ByVal X1 As Single, ByRef OutputPath As String, ByVal FileSection As String, ByRef Ch As GPRConfigurationNET.GPR_SYSTEM_Channel, ByRef CampX As Integer, ByRef TimeStamp() As Double, ByRef MKrBytes() As Byte)

        ' Matching window in the units of the time stamps. Internal positioning narrows it to
        ' 0.001.
        Dim TimeWindow As Single = 0.1
        If EnableInternalPositioning Then
            TimeWindow = 0.001
        End If

        Dim IdTrace, IdScanTest As Integer
        Dim DtMin, TimeMarker, Dt As Double
        Dim GecMarkers As New Collection
        Dim XHArray() As Double

        ReDim XHArray(TrajectoryManager.Points.Count)
        GecMarkers.Clear()
        My.Forms.FormConverter.ProgressBar3.Maximum = TrajectoryManager.Points.Count
        My.Forms.FormConverter.ProgressBar3.Value = 0
        IdTrace = 1
        Dim Searching As Boolean = True
        Dim Found As Boolean = False
        Dim DtPrev As Single
        Dim NFile As Integer
        Dim GecFile As String
        Dim GpsInfo As GPSData

        For IdPoint As Integer = 1 To TrajectoryManager.Points.Count
            XHArray(IdPoint) = TrajectoryManager.Points.Item(IdPoint).XH
            TimeMarker = TrajectoryManager.Points.Item(IdPoint).Time
            ' Only valid points inside the block's time span, widened by the window, are matched.
            If (TimeMarker >= TimeStamp(1) - TimeWindow) And (TimeMarker <= TimeStamp(CampX) + TimeWindow) And TrajectoryManager.Points.Item(IdPoint).Valid Then
                DtMin = TimeWindow
                DtPrev = 100000.0
                IdScanTest = IdTrace - 1
                Searching = True
                Found = False
                ' The search starts at the last matched trace and stops as soon as the time
                ' difference grows. This relies on time stamps increasing along the block.
                Do While Searching
                    IdScanTest = IdScanTest + 1
                    Dt = Math.Abs(TimeStamp(IdScanTest) - TrajectoryManager.Points.Item(IdPoint).Time)
                    If Dt < DtMin Then
                        DtMin = Dt
                        IdTrace = IdScanTest
                        Found = True
                    End If
                    Searching = (DtPrev > Dt) And (IdScanTest < CampX)
                    DtPrev = Dt
                Loop
                If Found Then
                    Dim AddMarker As Boolean = True
                    If GecMarkers.Count > 0 Then
                        ' Markers must keep strictly increasing trace indices. A point that maps
                        ' to the same trace as the previous marker is dropped.
                        AddMarker = GecMarkers.Item(GecMarkers.Count).Index < IdTrace
                    End If
                    If AddMarker Then
                        Dim NewMarker As New Marker
                        TrajectoryManager.Points.Item(IdPoint).CopyMeIntoThis(NewMarker)
                        NewMarker.Index = IdTrace
                        GecMarkers.Add(NewMarker)
                        ' Used points are invalidated, so later steps cannot match them again.
                        TrajectoryManager.Points.Item(IdPoint).Valid = False
                    End If
                End If
            End If
            My.Forms.FormConverter.ProgressBar3.Value = IdPoint
            Application.DoEvents()
        Next

        ' With at least two markers, the list is extended by linear extrapolation to trace 1 and
        ' to trace CampX.
        If GecMarkers.Count > 1 Then
            If GecMarkers.Item(1).Index > 1 Then
                AddFirstMarkerTo(GecMarkers)
            End If
            If GecMarkers.Item(GecMarkers.Count).Index < CampX Then
                AddLastMarkerTo(CampX, GecMarkers)
            End If
        End If

        ' The scene centre is written once, while CenterActive stays False, from the first
        ' trajectory point, or at the origin when there are none.
        If Not CenterActive Then
            If TrajectoryManager.Points.Count > 0 Then
                X0 = TrajectoryManager.Points.Item(1).XH
                Y0 = TrajectoryManager.Points.Item(1).YH
                Z0 = TrajectoryManager.Points.Item(1).ZH
            Else
                X0 = 0.0
                Y0 = 0.0
                Z0 = 0.0
            End If
            Dim NFileCentre As Integer
            ' With a one-character direction and the DT extension, the last eleven characters are
            ' the backslash and file name, so SceneCentre.dat lands in the same folder.
            Dim FileCentre As String = Mid(FileSection, 1, Len(FileSection) - 11) & "SceneCentre.dat"
            NFileCentre = FreeFile()
            FileOpen(NFileCentre, FileCentre, OpenMode.Output, OpenAccess.Default)
            PrintLine(NFileCentre, "<01.01.000>")
            PrintLine(NFileCentre, "<XYZLatLonAltTL>")
            WriteLine(NFileCentre, X0, Y0, Z0, 0.0, 0.0, 0.0)
            PrintLine(NFileCentre, "<UTM_ZONE>")
            WriteLine(NFileCentre, ZoneUTM, HemisphereUTM)
            FileClose(NFileCentre)
            CenterActive = True
        End If

        ' MakeGec runs only for DT files, so dropping two characters removes the extension and
        ' keeps the dot.
        GecFile = Mid(FileSection, 1, Len(FileSection) - 2) & "gec"
        ConvertedFiles.Add(GecFile)
        GpsInfo = New GPSData
        GpsInfo.Init(MissionPath, IdSwath)
        SwathPPSEnabled = GpsInfo.PPSEnabled
        If GpsInfo.TotalStationEnabled And Not My.Computer.FileSystem.FileExists(OutputPath & "\total_station.txt") Then
            Dim NFileTS As Integer = FreeFile()
            FileOpen(NFileTS, OutputPath & "\total_station.txt", OpenMode.Output, OpenAccess.Default)
            FileClose(NFileTS)
        End If
        ' With PPS, GPS lines are cut by the block's time span. Otherwise they are cut by the
        ' step's marker line range.
        If GpsInfo.PPSEnabled Then
            WriteFileGPS(IdStep, FileSection, GpsInfo.FileNmea, TimeStamp(1), TimeStamp(CampX))
        Else
            WriteFileGPS_for_TS(FileSection, GpsInfo.FileNmea, IdStep)
        End If
        ' The antenna offset is written with Ys first and Xs second.
        If Not My.Computer.FileSystem.FileExists(OutputPath & "\GPS_config.txt") Then
            Dim NFileConfig As Integer = FreeFile()
            FileOpen(NFileConfig, OutputPath & "\GPS_config.txt", OpenMode.Output, OpenAccess.Default)
            PrintLine(NFileConfig, "<OFFSET_GPS_ARRAY_XYZ_METERS>")
            If TrajectoryManager.GPSEnabled Then
                WriteLine(NFileConfig, SystemConfig.GPS.Ys, SystemConfig.GPS.Xs, SystemConfig.GPS.Zs)
            Else
                WriteLine(NFileConfig, 0.0, 0.0, 0.0)
            End If
            FileClose(NFileConfig)
        End If
        If GecMarkers.Count > 0 Or Not SwathPPSEnabled Then
            WriteFileInfo(GecMarkers, CampX, OutputPath, IdScan)
        End If

        NFile = FreeFile()
        FileOpen(NFile, GecFile, OpenMode.Output, OpenAccess.Default)
        PrintLine(NFile, "<VERSION>")
        PrintLine(NFile, "07.00.000")
        PrintLine(NFile, "<OFFSET_GPS_ARRAY_XYZ>")
        If TrajectoryManager.GPSEnabled Then
            If TrajectoryManager.AcqPull Then
                ' Pull acquisition negates X and Y of the GPS offset and records the
                ' eight-character section name, which ends four characters before the end of the
                ' .gec path.
                WriteLine(NFile, -SystemConfig.GPS.Xs, -SystemConfig.GPS.Ys, SystemConfig.GPS.Zs)
                Dim PullScan As String = Mid(GecFile, Len(GecFile) - 11, 8)
                PullScans.Add(PullScan)
            Else
                WriteLine(NFile, SystemConfig.GPS.Xs, SystemConfig.GPS.Ys, SystemConfig.GPS.Zs)
            End If
        Else
            WriteLine(NFile, 0.0, 0.0, 0.0)
        End If
        PrintLine(NFile, "<UTM_ZONE>")
        WriteLine(NFile, ZoneUTM, HemisphereUTM)
        PrintLine(NFile, "<REFERENCE_XYZ>")
        WriteLine(NFile, X0, Y0, Z0)
        PrintLine(NFile, "<REFERENCE_LLA>")
        WriteLine(NFile, 0.0, 0.0, 0.0)
        PrintLine(NFile, "<XCELL>")
        WriteLine(NFile, Ch.XCell)
        PrintLine(NFile, "<VALID_MARKERS_SWEEP>")
        WriteLine(NFile, GecMarkers.Count)
        For IdMarker As Integer = 1 To GecMarkers.Count
            WriteLine(NFile, GecMarkers.Item(IdMarker).Index, 0, GecMarkers.Item(IdMarker).Time, GecMarkers.Item(IdMarker).XH, GecMarkers.Item(IdMarker).YH, GecMarkers.Item(IdMarker).ZH, ZoneUTM, HemisphereUTM)
        Next
        FileClose(NFile)
        GpsInfo = Nothing

    End Sub

    ''' <summary>
    ''' Extrapolates one trace back from the first marker along the direction from marker 2 to
    ''' marker 1. It moves marker 1's plan position there and adds the shift to the Xs of the later
    ''' markers. For example, indices 5 and 15 with XH 100 and 110 give Coeff 0.1 and a new XH of
    ''' 99.
    ''' </summary>
    Private Sub ShiftFirstMarkerBack(ByRef Markers As Collection)

        If Markers.Count > 1 Then
            Dim NewMarker As New Marker
            Dim Marker1 As Marker = Markers.Item(1)
            Dim Marker2 As Marker = Markers.Item(2)
            Dim Coeff As Single = 1.0 / (Marker2.Index - Marker1.Index)

            NewMarker.Index = 1
            NewMarker.Xs = 0
            NewMarker.XH = Marker1.XH + (Marker1.XH - Marker2.XH) * Coeff
            NewMarker.YH = Marker1.YH + (Marker1.YH - Marker2.YH) * Coeff
            NewMarker.ZH = Marker1.ZH + (Marker1.ZH - Marker2.ZH) * Coeff

            Dim DeltaX As Double = Math.Sqrt((NewMarker.XH - Marker1.XH) * (NewMarker.XH - Marker1.XH) + (NewMarker.YH - Marker1.YH) * (NewMarker.YH - Marker1.YH))
            Marker1.XH = NewMarker.XH
            Marker1.YH = NewMarker.YH

            Dim IdMarker As Integer
            For IdMarker = 2 To Markers.Count
                Markers.Item(IdMarker).Xs = Markers.Item(IdMarker).Xs + DeltaX
            Next
        End If

    End Sub

    ''' <summary>
    ''' Inserts a marker at trace 1, extrapolated from the first two markers. For example, indices
    ''' 11 and 21 with XH 100 and 110 give Coeff 1, XH 90, and time extrapolated the same way. The
    ''' two indices must differ, which MakeGec's increasing-index rule ensures.
    ''' </summary>
    Private Sub AddFirstMarkerTo(ByRef Markers As Collection)

        Dim NewMarker As New Marker
        Dim Marker1 As Marker = Markers.Item(1)
        Dim Marker2 As Marker = Markers.Item(2)
        Dim Coeff As Single = (Marker1.Index - 1) / (Marker2.Index - Marker1.Index)

        NewMarker.Index = 1
        NewMarker.Xs = 0
        NewMarker.XH = Marker1.XH + (Marker1.XH - Marker2.XH) * Coeff
        NewMarker.YH = Marker1.YH + (Marker1.YH - Marker2.YH) * Coeff
        NewMarker.ZH = Marker1.ZH + (Marker1.ZH - Marker2.ZH) * Coeff
        NewMarker.Time = Marker1.Time + (Marker1.Time - Marker2.Time) * Coeff
        NewMarker.NorthSouth = Marker1.NorthSouth
        NewMarker.SinAlfa = Marker1.SinAlfa
        NewMarker.Type = Marker1.Type
        NewMarker.CosAlfa = Marker1.CosAlfa
        NewMarker.EastWest = Marker1.EastWest
        NewMarker.Lon = Marker1.Lon + (Marker1.Lon - Marker2.Lon) * Coeff
        NewMarker.Lat = Marker1.Lat + (Marker1.Lat - Marker2.Lat) * Coeff
        NewMarker.Alt = Marker1.Alt + (Marker1.Alt - Marker2.Alt) * Coeff

        Dim DeltaX As Double = Math.Sqrt((NewMarker.XH - Marker1.XH) * (NewMarker.XH - Marker1.XH) + (NewMarker.YH - Marker1.YH) * (NewMarker.YH - Marker1.YH))

        Dim IdMarker As Integer
        ' Every existing marker is pushed along by the plan distance to the new first marker,
        ' which takes Xs 0.
        For IdMarker = 1 To Markers.Count
            Markers.Item(IdMarker).Xs = Markers.Item(IdMarker).Xs + DeltaX
        Next
        ' Inserted before position 1, so it becomes the first element.
        Markers.Add(NewMarker, , 1)

    End Sub

    ''' <summary>
    ''' Appends a marker at trace CampX, extrapolated from the last two markers. For example, CampX
    ''' 100 with indices 80 and 90 gives Coeff 1. Its Xs is the last marker's Xs plus the plan
    ''' distance to it.
    ''' </summary>
    Private Sub AddLastMarkerTo(ByVal CampX As Integer, ByRef Markers As Collection)

        Dim NewMarker As New Marker
        Dim MarkerN As Marker = Markers.Item(Markers.Count)
        Dim MarkerN1 As Marker = Markers.Item(Markers.Count - 1)
        Dim Coeff As Single = (CampX - MarkerN.Index) / (MarkerN.Index - MarkerN1.Index)

        NewMarker.Index = CampX
        NewMarker.XH = MarkerN.XH + (MarkerN.XH - MarkerN1.XH) * Coeff
        NewMarker.YH = MarkerN.YH + (MarkerN.YH - MarkerN1.YH) * Coeff
        NewMarker.ZH = MarkerN.ZH + (MarkerN.ZH - MarkerN1.ZH) * Coeff
        NewMarker.Time = MarkerN.Time + (MarkerN.Time - MarkerN1.Time) * Coeff
        NewMarker.NorthSouth = MarkerN.NorthSouth
        NewMarker.SinAlfa = MarkerN.SinAlfa
        NewMarker.Type = MarkerN.Type
        NewMarker.CosAlfa = MarkerN.CosAlfa
        NewMarker.EastWest = MarkerN.EastWest
        NewMarker.Lon = MarkerN.Lon + (MarkerN.Lon - MarkerN1.Lon) * Coeff
        NewMarker.Lat = MarkerN.Lat + (MarkerN.Lat - MarkerN1.Lat) * Coeff
        NewMarker.Alt = MarkerN.Alt + (MarkerN.Alt - MarkerN1.Alt) * Coeff

        Dim DeltaX As Double = Math.Sqrt((NewMarker.XH - MarkerN.XH) * (NewMarker.XH - MarkerN.XH) + (NewMarker.YH - MarkerN.YH) * (NewMarker.YH - MarkerN.YH))
        NewMarker.Xs = MarkerN.Xs + DeltaX
        Markers.Add(NewMarker)

    End Sub

    ''' <summary>
    ''' Like MakeGec, but each trajectory point scans every trace for the nearest time within a
    ''' fixed 0.1 window. Marker order is not checked, and no markers are extrapolated to the block
    ''' ends.
    ''' </summary>
    Private Sub MakeGecOld(ByVal IdStep As Integer, ByVal IdScan As Integer, ByVal X1 As Single, ByRef OutputPath As String, ByVal FileSection As String, ByRef Ch As GPRConfigurationNET.GPR_SYSTEM_Channel, ByRef CampX As Integer, ByRef TimeStamp() As Double, ByRef MKrBytes() As Byte)

        Dim IdTrace, IdScanTest As Integer
        Dim DtMin, TimeMarker, Dt As Double
        Dim GecMarkers As New Collection
        Dim XHArray() As Double

        ReDim XHArray(TrajectoryManager.Points.Count)
        GecMarkers.Clear()
        ' Fills progress bar 1 before the marker search begins.
        My.Forms.FormConverter.ProgressBar1.Value = My.Forms.FormConverter.ProgressBar1.Maximum
        My.Forms.FormConverter.ProgressBar3.Maximum = TrajectoryManager.Points.Count
        My.Forms.FormConverter.ProgressBar3.Value = 0
        IdTrace = 0
        Dim NFile As Integer
        Dim GecFile As String
        Dim GpsInfo As GPSData

        For IdPoint As Integer = 1 To TrajectoryManager.Points.Count
            XHArray(IdPoint) = TrajectoryManager.Points.Item(IdPoint).XH
            TimeMarker = TrajectoryManager.Points.Item(IdPoint).Time
            If (TimeMarker >= TimeStamp(1) - 0.1F) And (TimeMarker <= TimeStamp(CampX) + 0.1F) And TrajectoryManager.Points.Item(IdPoint).Valid Then
                IdTrace = 0
                DtMin = 0.1F
                For IdScanTest = 1 To CampX
                    Dt = Math.Abs(TimeStamp(IdScanTest) - TrajectoryManager.Points.Item(IdPoint).Time)
                    If Dt < DtMin Then
                        DtMin = Dt
                        IdTrace = IdScanTest
                    End If
                Next
                If IdTrace > 0 Then
                    Dim NewMarker As New Marker
                    TrajectoryManager.Points.Item(IdPoint).CopyMeIntoThis(NewMarker)
                    NewMarker.Index = IdTrace
                    GecMarkers.Add(NewMarker)
                    TrajectoryManager.Points.Item(IdPoint).Valid = False
                End If
            End If
            My.Forms.FormConverter.ProgressBar3.Value = IdPoint
            Application.DoEvents()
        Next

        If Not CenterActive Then
            If TrajectoryManager.Points.Count > 0 Then
                X0 = TrajectoryManager.Points.Item(1).XH
                Y0 = TrajectoryManager.Points.Item(1).YH
                Z0 = TrajectoryManager.Points.Item(1).ZH
            Else
                X0 = 0.0
                Y0 = 0.0
                Z0 = 0.0
            End If
            Dim NFileCentre As Integer
            Dim FileCentre As String = Mid(FileSection, 1, Len(FileSection) - 11) & "SceneCentre.dat"
            NFileCentre = FreeFile()
            FileOpen(NFileCentre, FileCentre, OpenMode.Output, OpenAccess.Default)
            PrintLine(NFileCentre, "<01.01.000>")
            PrintLine(NFileCentre, "<XYZLatLonAltTL>")
            WriteLine(NFileCentre, X0, Y0, Z0, 0.0, 0.0, 0.0)
            PrintLine(NFileCentre, "<UTM_ZONE>")
            WriteLine(NFileCentre, ZoneUTM, HemisphereUTM)
            FileClose(NFileCentre)
            CenterActive = True
        End If

        GecFile = Mid(FileSection, 1, Len(FileSection) - 2) & "gec"
        ConvertedFiles.Add(GecFile)
        GpsInfo = New GPSData
        GpsInfo.Init(MissionPath, IdSwath)
        SwathPPSEnabled = GpsInfo.PPSEnabled
        If GpsInfo.TotalStationEnabled And Not My.Computer.FileSystem.FileExists(OutputPath & "\total_station.txt") Then
            Dim NFileTS As Integer = FreeFile()
            FileOpen(NFileTS, OutputPath & "\total_station.txt", OpenMode.Output, OpenAccess.Default)
            FileClose(NFileTS)
        End If
        If GpsInfo.PPSEnabled Then
            WriteFileGPS(IdStep, FileSection, GpsInfo.FileNmea, TimeStamp(1), TimeStamp(CampX))
        Else
            WriteFileGPS_for_TS(FileSection, GpsInfo.FileNmea, IdStep)
        End If
        If Not My.Computer.FileSystem.FileExists(OutputPath & "\GPS_config.txt") Then
            Dim NFileConfig As Integer = FreeFile()
            FileOpen(NFileConfig, OutputPath & "\GPS_config.txt", OpenMode.Output, OpenAccess.Default)
            PrintLine(NFileConfig, "<OFFSET_GPS_ARRAY_XYZ_METERS>")
            If TrajectoryManager.GPSEnabled Then
                WriteLine(NFileConfig, SystemConfig.GPS.Ys, SystemConfig.GPS.Xs, SystemConfig.GPS.Zs)
            Else
                WriteLine(NFileConfig, 0.0, 0.0, 0.0)
            End If
            FileClose(NFileConfig)
        End If
        If GecMarkers.Count > 0 Or Not SwathPPSEnabled Then
            WriteFileInfo(GecMarkers, CampX, OutputPath, IdScan)
        End If

        NFile = FreeFile()
        FileOpen(NFile, GecFile, OpenMode.Output, OpenAccess.Default)
        PrintLine(NFile, "<VERSION>")
        PrintLine(NFile, "07.00.000")
        PrintLine(NFile, "<OFFSET_GPS_ARRAY_XYZ>")
        If TrajectoryManager.GPSEnabled Then
            If TrajectoryManager.AcqPull Then
                WriteLine(NFile, -SystemConfig.GPS.Xs, -SystemConfig.GPS.Ys, SystemConfig.GPS.Zs)
                Dim PullScan As String = Mid(GecFile, Len(GecFile) - 11, 8)
                PullScans.Add(PullScan)
            Else
                WriteLine(NFile, SystemConfig.GPS.Xs, SystemConfig.GPS.Ys, SystemConfig.GPS.Zs)
            End If
        Else
            WriteLine(NFile, 0.0, 0.0, 0.0)
        End If
        PrintLine(NFile, "<UTM_ZONE>")
        WriteLine(NFile, ZoneUTM, HemisphereUTM)
        PrintLine(NFile, "<REFERENCE_XYZ>")
        WriteLine(NFile, X0, Y0, Z0)
        PrintLine(NFile, "<REFERENCE_LLA>")
        WriteLine(NFile, 0.0, 0.0, 0.0)
        PrintLine(NFile, "<XCELL>")
        WriteLine(NFile, Ch.XCell)
        PrintLine(NFile, "<VALID_MARKERS_SWEEP>")
        WriteLine(NFile, GecMarkers.Count)
        For IdMarker As Integer = 1 To GecMarkers.Count
            WriteLine(NFile, GecMarkers.Item(IdMarker).Index, 0, GecMarkers.Item(IdMarker).Time, GecMarkers.Item(IdMarker).XH, GecMarkers.Item(IdMarker).YH, GecMarkers.Item(IdMarker).ZH, ZoneUTM, HemisphereUTM)
        Next
        FileClose(NFile)
        GpsInfo = Nothing

    End Sub

    ''' <summary>
    ''' Returns how many GPS markers fall in the step. Without PPS it is the span of marker lines
    ''' between the step's bounds. For example, entries 1 and 40 give 40. With PPS it counts NMEA
    ''' lines timed within the block, with a tolerance of 1e-5. A missing file gives 0.
    ''' </summary>
    Private Function GetGPSMarkers(ByRef CampX As Integer, ByVal TimeStamp() As Double, ByVal X1 As Double, ByVal X2 As Double, ByVal IdStep As Integer) As Integer

        Static Prec_FileNmea As String = ""
        Static Prec_Time As Double = 0
        Dim NMarkers As Integer
        Dim GpsInfo As GPSData

        GpsInfo = New GPSData
        GpsInfo.Init(MissionPath, IdSwath)
        SwathPPSEnabled = GpsInfo.PPSEnabled
        NMarkers = 0
        If GpsInfo.FileNmea <> "" AndAlso My.Computer.FileSystem.FileExists(GpsInfo.FileNmea) Then
            If Not GpsInfo.PPSEnabled Then
                ' Id_TS_Markers is filled only by the two marker-based Optimize routines, so
                ' without them the count stays 0.
                If Id_TS_Markers IsNot Nothing Then
                    NMarkers = Id_TS_Markers(IdStep) - Id_TS_Markers(IdStep - 1) + 1
                End If
            Else
                Dim NFileIn As Integer = FreeFile()
                Dim InString As String = ""
                FileOpen(NFileIn, GpsInfo.FileNmea, OpenMode.Input, OpenAccess.Default)
                Do Until EOF(NFileIn)
                    InString = LineInput(NFileIn)
                    Dim TimeGps As Double = GetTime(InString)
                    If (TimeGps >= TimeStamp(1) - 0.00001) And (TimeGps <= TimeStamp(CampX) + 0.00001) Then
                        NMarkers = NMarkers + 1
                    End If
                Loop
                FileClose(NFileIn)
            End If
        End If
        Return NMarkers

    End Function

    ''' <summary>
    ''' Copies the valid NMEA lines timed within T1 to T2 into the section's .gps file. The Static
    ''' LastLine, reset at step 1, keeps consecutive steps from repeating a line. The result is the
    ''' number of lines read, not written.
    ''' </summary>
    Private Function WriteFileGPS(ByVal IdStep As Integer, ByRef FileSection As String, ByRef FileNmea As String, ByVal T1 As Double, ByVal T2 As Double) As Integer

        Static LastLine As Integer = 0
        Dim Result As Integer

        If IdStep = 1 Then
            LastLine = 0
        End If
        If FileNmea <> "" Then
            Dim NLines As Integer = 0
            Dim TimeGps As Double
            Dim InString As String = ""
            Dim FileGps As String = Mid(FileSection, 1, Len(FileSection) - 2) & "gps"
            ConvertedFiles.Add(FileGps)
            Dim NFileIn As Integer = FreeFile()
            Dim NFileOut As Integer = NFileIn + 1

            FileOpen(NFileIn, FileNmea, OpenMode.Input, OpenAccess.Default)
            FileOpen(NFileOut, FileGps, OpenMode.Output, OpenAccess.Default)
            Do Until EOF(NFileIn)
                InString = LineInput(NFileIn)
                TimeGps = GetTime(InString)
                NLines = NLines + 1
                If (TimeGps >= T1) And (TimeGps <= T2) And CheckGpsString(InString) AndAlso (NLines > LastLine) Then
                    PrintLine(NFileOut, InString)
                    LastLine = NLines
                End If
            Loop
            FileClose(NFileIn)
            FileClose(NFileOut)
            ' NLines counts every input line. A source with fewer than two lines replaces the
            ' extract with a full copy of the file.
            If NLines < 2 Then
                Kill(FileGps)
                My.Computer.FileSystem.CopyFile(FileNmea, FileGps)
            End If
            Result = NLines
        Else
            Result = 0
        End If
        Return Result

    End Function

    ''' <summary>
    ''' Parses the time field of an NMEA sentence into seconds relative to the reference time stamp.
    ''' Hours are at characters 8 and 9, minutes at 10 and 11, and seconds run from 12 to the first
    ''' comma, with the comma search capped at 512. For example, "$GPGGA,123519.00," gives 12*3600 +
    ''' 35*60 + 19 = 45319 before the reference is subtracted.
    ''' </summary>
    Private Function GetTime(ByRef GPSString As String) As Double

        Dim IdChar As Integer = 8
        Do While (Mid(GPSString, IdChar, 1) <> ",") And (IdChar < 512)
            IdChar = IdChar + 1
        Loop

        Dim Hours As Double = Val(Mid(GPSString, 8, 2))
        Dim Minutes As Double = Val(Mid(GPSString, 10, 2))
        Dim Seconds As Double = Val(Mid(GPSString, 12, IdChar - 8))
        Return Hours * 3600 + Minutes * 60 + Seconds - TrajectoryManager.ReferenceTimeStamp

    End Function

    Private Function WriteFileGPS_for_TS(ByRef FileSection As String, ByRef FileNmea As String, ByVal IdStep As Integer) As Integer

        Dim Result As Integer = 0

        If (FileNmea <> "") And (Id_TS_Markers IsNot Nothing) Then
            Dim NLines As Integer = 0
            Dim InString As String = ""
            Dim FileGps As String = Mid(FileSection, 1, Len(FileSection) - 2) & "gps"
            ConvertedFiles.Add(FileGps)
            Dim NFileIn As Integer = FreeFile()
            Dim NFileOut As Integer = NFileIn + 1

            FileOpen(NFileIn, FileNmea, OpenMode.Input, OpenAccess.Default)
            FileOpen(NFileOut, FileGps, OpenMode.Output, OpenAccess.Default)
            Dim IdFirst As Integer = Id_TS_Markers(IdStep - 1)
            Dim IdLast As Integer = Id_TS_Markers(IdStep)
            Do Until EOF(NFileIn)
                NLines = NLines + 1
                InString = LineInput(NFileIn)
                If (NLines >= IdFirst) And (NLines <= IdLast) And CheckGpsString(InString) Then
                    PrintLine(NFileOut, InString)
                End If
            Loop
            FileClose(NFileIn)
            FileClose(NFileOut)
            If NLines < 2 Then
                Kill(FileGps)
                My.Computer.FileSystem.CopyFile(FileNmea, FileGps)
                Result = 0
            Else
                Result = NLines
            End If
        End If
        Return Result

    End Function

    ''' <summary>
    ''' A line passes when it starts with "$" and contains exactly one "*".
    ''' </summary>
    Private Function CheckGpsString(ByRef Str As String) As Boolean

        Dim Result As Boolean = True

        If Mid(Str, 1, 1) <> "$" Then
            Result = False
        End If
        If Result Then
            Dim LenStr As Integer = Len(Str)
            Dim IdChar As Integer
            Dim NStars As Integer = 0
            For IdChar = 1 To LenStr
                If Mid(Str, IdChar, 1) = "*" Then
                    NStars = NStars + 1
                End If
            Next
            If NStars <> 1 Then
                Result = False
            End If
        End If
        Return Result

    End Function

    ''' <summary>
    ''' For a total station, X and Y are comma fields 3 and 5 of the 1-based parsed collection.
    ''' Otherwise the GPS decoder extracts them.
    ''' </summary>
    Private Sub GetXY(ByRef TotalStation As Boolean, ByRef GPSString As String, ByRef X As Double, ByRef Y As Double)

        If TotalStation Then
            Dim stringparsed As New Collection
            StringParser(GPSString, ",", stringparsed)
            X = Val(stringparsed(3))
            Y = Val(stringparsed(5))
        Else
            DecodeGpsString.GetXYFromGpsString(GPSString, X, Y)
        End If
    End Sub

    ''' <summary>
    ''' Writes one row per channel per trace into the Info file, with trace times taken by linear
    ''' interpolation over the marker indices. The file lands in OutputPath, the output folder
    ''' MakeGec passes.
    ''' </summary>
    Private Sub WriteFileInfo(ByRef Markers As Collection, ByRef CampX As Integer, ByRef OutputPath As String, ByRef IdScan As Integer)

        Dim TimeStamp(), IdMarker(), XMarkers(), TOraria(), TUTC_h() As Double
        Dim X(), Y(), Z() As Double
        Dim i, i1, Ch, IdCh, PpuNScan, codebase_encoder_trigger As Integer
        Dim FileInfo, FileApp, BaseApp, Nstr1, ONstr1, ONstr2 As String
        Dim ToraH, ToraM As Integer
        Dim ToraS As Double
        Dim H_TUTC As Double
        Dim TUTCS As String
        Dim IdNotPPS() As Integer

        ReDim Xmarkers(Markers.Count)
        ReDim IdMarker(Markers.Count)
        ReDim TimeStamp(Markers.Count)
        ReDim TOraria(CampX)


        For i = 1 To Markers.Count
            ' Each marker contributes its trace index and its absolute time, which is the relative
            ' time plus the reference time stamp.
            Xmarkers(i) = Markers.Item(i).Index
            TimeStamp(i) = Markers.Item(i).Time + TrajectoryManager.ReferenceTimeStamp
        Next
        For i = 1 To CampX
            ' Absolute time of every trace, interpolated over the marker indices.
            TOraria(i) = LinearInterpolation(Markers.Count, Xmarkers, TimeStamp, i)
        Next

        ' For example, scan 17 writes Info0017.txt.
        FileInfo = OutputPath & "\Info" & Mid(10000 + IdScan, 2, 4) & ".txt"
        ConvertedFiles.Add(FileInfo)
        FileApp = FreeFile()
        BaseApp = FreeFile()
        Nstr1 = DateTime.Today
        ' Reorders the text of today's date into year, month and day, assuming a day/month/year
        ' layout of the current culture.
        ONstr1 = Mid(Nstr1, 7, 4) + Mid(Nstr1, 4, 2) + Mid(Nstr1, 1, 2)
        FileOpen(FileApp, FileInfo, OpenMode.Output, OpenAccess.Default)


        If SwathPPSEnabled Then
            PrintLine(FileApp, "Chn;PS;Packet;Encoder;ClockCounter;Status;YYYYMMDD;TimeStampHHMMSS")
        Else
            PrintLine(FileApp, "Chn;PS;Packet;Encoder;ClockCounter;Status")
        End If

        PpuNScan = 0
        ' Channels shorter than channel 1 are stretched first, so the encoder and clock reads
        ' below stay inside their arrays.
        EqualizeChannelsLength(CampX)
        Dim nscan(), directcounter() As Integer

        ReDim nscan(SystemConfig.Channels.Count)
        ReDim directcounter(SystemConfig.Channels.Count)
        For IdCh = 1 To SystemConfig.Channels.Count
            nscan(IdCh) = 0
            ' Ratio of the channel's cell to channel 0's cell, at least 1. A channel with twice
            ' the cell size writes a row on every second trace.
            directcounter(IdCh) = Math.Max(1, CInt(SystemConfig.Channels.Item(IdCh - 1).Xcell / SystemConfig.Channels.Item(0).Xcell))
        Next

        For i = 1 To CampX
            ToraS = TOraria(i)
            ' CInt rounds, so the result is corrected down when the rounding overshoots. For
            ' example, 5400 s divided by 3600 is 1.5, which CInt rounds to 2. Since 7200 exceeds
            ' 5400, hours become 1, and the minutes are treated the same way.
            ToraH = CInt(ToraS / 3600)
            If ToraH * 3600 > ToraS Then
                ToraH = ToraH - 1
            End If
            ToraS = ToraS - ToraH * 3600
            ToraM = CInt(ToraS / 60)
            If ToraM * 60 > ToraS Then
                ToraM = ToraM - 1
            End If
            H_TUTC = TOraria(i) - 3600 * ToraH - 60 * ToraM
            ' Mid(1000 + n, 3, 2) zero-pads hours and minutes to two digits. For example, 1
            ' becomes "01".
            TUTCS = Mid(1000 + ToraH, 3, 2) + Mid(1000 + ToraM, 3, 2) + LimitedTextD(6, H_TUTC)

            For IdCh = 1 To SystemConfig.Channels.Count
                If (i Mod directcounter(IdCh)) = 0 Then
                    ' The per-channel row number is capped at the last encoder index, so once a
                    ' channel runs out the last entry repeats.
                    nscan(IdCh) = Math.Min(nscan(IdCh) + 1, MyChannels(IdCh).Encoder.Length - 1)
                    PpuNScan = PpuNScan + 1
                    If SwathPPSEnabled Then
                        ' The clock counter column comes from channel 1 for every channel and is
                        ' made relative to its first trace.
                        ONstr2 = CStr(IdCh) & ";" & nscan(IdCh) - 1 & ";" & PpuNScan & ";" & _
                            MyChannels(IdCh).Encoder(nscan(IdCh)) & ";" & _
                            MyChannels(1).ClockCounter(nscan(IdCh)) - MyChannels(1).ClockCounter(1) & ";" & _
                            "1;" & ONstr1 & ";" & TUTCS

                    Else
                        ONstr2 = CStr(IdCh) & ";" & nscan(IdCh) - 1 & ";" & PpuNScan & ";" & _
                            MyChannels(IdCh).Encoder(nscan(IdCh)) & ";" & _
                            MyChannels(1).ClockCounter(nscan(IdCh)) - MyChannels(1).ClockCounter(1) & ";" & _
                            "1"

                    End If
                    PrintLine(FileApp, ONstr2)

                End If
            Next
        Next

        FileClose(FileApp)


    End Sub

    ''' <summary>
    ''' Stretches the encoder and clock arrays of every channel shorter than channel 1 to channel
    ''' 1's length. A channel short by exactly one trace gets channel 1's last value. Otherwise each
    ''' trace is written twice until the length is reached, and any remainder is copied from channel
    ''' 1. For example, 5 traces against 10 become 10 duplicated traces, and 3 become 6 followed by
    ''' channel 1's traces 7 to 10.
    ''' </summary>
    Private Sub EqualizeChannelsLength(ByVal CampX As Integer)

        Dim Encoder0(), Encoder1() As Integer
        Dim ClockCounter0(), ClockCounter1() As Integer
        Dim IdCh, IdScan, IdScan1 As Integer

        ' Scratch arrays sized from channel 1's trace count, with spare slots.
        ReDim Encoder0(MyChannels(1).CampX + 2)
        ReDim ClockCounter0(MyChannels(1).CampX + 2)


        For IdCh = 2 To SystemConfig.Channels.Count
            ' Channels as long as or longer than channel 1 are left unchanged.
            If MyChannels(IdCh).CampX < MyChannels(1).CampX Then


                If (MyChannels(1).CampX - MyChannels(IdCh).CampX) < 2 Then
                    For IdScan = 1 To MyChannels(IdCh).CampX
                        ClockCounter0(IdScan) = MyChannels(IdCh).ClockCounter(IdScan)
                        Encoder0(IdScan) = MyChannels(IdCh).Encoder(IdScan)

                    Next
                    For IdScan = MyChannels(IdCh).CampX + 1 To MyChannels(1).CampX
                        ClockCounter0(IdScan) = MyChannels(1).ClockCounter(IdScan)
                        Encoder0(IdScan) = MyChannels(1).Encoder(IdScan)

                    Next
                    ' ReDim without Preserve clears the arrays, which is why the values are staged
                    ' in the scratch arrays first.
                    ReDim MyChannels(IdCh).ClockCounter(MyChannels(1).CampX)
                    ReDim MyChannels(IdCh).Encoder(MyChannels(1).CampX)

                    For IdScan = 1 To MyChannels(1).CampX

                        MyChannels(IdCh).ClockCounter(IdScan) = ClockCounter0(IdScan)
                        MyChannels(IdCh).Encoder(IdScan) = Encoder0(IdScan)

                    Next
                Else
                    IdScan1 = 0
                    For IdScan = 1 To MyChannels(IdCh).CampX
                        If IdScan1 < MyChannels(1).CampX Then
                            IdScan1 = IdScan1 + 1
                            ClockCounter0(IdScan1) = MyChannels(IdCh).ClockCounter(IdScan)
                            Encoder0(IdScan1) = MyChannels(IdCh).Encoder(IdScan)

                        End If
                        If IdScan1 < MyChannels(1).CampX Then
                            IdScan1 = IdScan1 + 1
                            ClockCounter0(IdScan1) = MyChannels(IdCh).ClockCounter(IdScan)
                            Encoder0(IdScan1) = MyChannels(IdCh).Encoder(IdScan)

                        End If

                    Next
                    For IdScan = IdScan1 + 1 To MyChannels(1).CampX
                        ClockCounter0(IdScan) = MyChannels(1).ClockCounter(IdScan)
                        Encoder0(IdScan) = MyChannels(1).Encoder(IdScan)

                    Next

                    ReDim MyChannels(IdCh).ClockCounter(MyChannels(1).CampX)
                    ReDim MyChannels(IdCh).Encoder(MyChannels(1).CampX)

                    For IdScan = 1 To MyChannels(1).CampX

                        MyChannels(IdCh).ClockCounter(IdScan) = ClockCounter0(IdScan)
                        MyChannels(IdCh).Encoder(IdScan) = Encoder0(IdScan)

                    Next
                End If
            End If
        Next
    End Sub

End Class
