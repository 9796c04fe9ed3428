' Groups the acquisition channels of one antenna array and runs the real-time multi-channel
' processing chain over them. AddBScan buffers channels in a collection sorted by YOffset. When it
' receives code 2, it copies them into the 1-based BScans array and sizes the working buffers.
' Process3D_RealTime advances CurrentXMigration in XCell steps until it reaches the point where
' every channel has data of type 2. At each step, ApplyProcess3D takes each channel's sweep at X,
' runs the enabled cross-channel steps and stores data type 3, then ApplyProcessShynt filters,
' detects and stores data type 4. Several methods keep state in Static locals, which persist per
' object, so the order of calls matters.
Imports GPR_Common

''' <summary>
''' All arrays in this class are used from index 1; element 0 is allocated but left unused, and
''' channel i of BScans, YOffset and MySweeps always refers to the same antenna.
''' </summary>
Class ACQ_ChArray

    'Declaration of processing procedures
    'Migration:
    Private Declare Sub MigrationTDAll Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CAMPY As Integer, ByRef IdSample1 As Integer, ByRef IdSample2 As Integer, ByRef X0 As Single, ByRef X As Single, ByRef Mat As Single, ByRef MigrSWeep As Single)
    Private Declare Sub MigrationTDStep Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef IdSample1 As Integer, ByRef IdSample2 As Integer, ByRef DX As Single, ByRef Sweep As Single, ByRef MigrSWeep As Single)
    'Sensitivity Time Control (STC):
    Private Declare Sub MeanPowerArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub StcLinCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Ycell As Single, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub StcSmoothCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub StcLinMat Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef IndexYOffset As Integer, ByRef YCell As Single, ByRef Mat As Single)
    Private Declare Sub StcSmoothMat Lib "GredProcesKernelF6.DLL" (ByRef XStcStep As Single, ByRef XOffset As Single, ByRef XMax As Single, ByRef XCell As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef IndexYOffset As Integer, ByRef Mat As Single)

    'Detection:
    Private Declare Sub MaxForLayers Lib "GredProcesKernelF6.DLL" (ByRef NumLayers As Integer, ByRef CampForLayer As Integer, ByRef Sweep As Single, ByRef MaxValues As Single)
    Private Declare Sub ApplyThreshold Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef Threshold As Single, ByRef Values As Single)

    'Matrix Operations
    Private Declare Sub CopyArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Coeff As Single, ByRef Array1 As Single, ByRef Array2 As Single)

    Public Freq_MHz As Integer
    Public Polarization As String
    Public Type As String
    Public XOffset As Single
    Public NBscans As Integer
    Public BScans() As ACQ_Channel
    Public IdArray As Integer
    Public NTimeStamp As Long
    ''' <summary>
    ''' Indexed directly by sweep number, from 1 to NTimeStamp; a sweep index above 200000 raises an
    ''' index-out-of-range error in AddTimeStamp.
    ''' </summary>
    Public TimeStamp(200000) As Double
    Public MigrationDone As Boolean = False

    ''' <summary>
    ''' Taken from the first channel added in a cycle, like CampY; Mat and the per-sample buffers
    ''' are sized from CampY, so channels with a different sample count are not accounted for.
    ''' </summary>
    Private XCell As Single
    Private CampY As Integer
    Private Value() As Single
    Private MeanValue() As Single
    Private MeanPower() As Single
    Private STC() As Single
    Private Mat() As Single
    Private YOffset() As Single
    Private MySweeps() As ACQ_Sweep
    ''' <summary>
    ''' Sample window used by MigrationT and MigrationT_Step; IdSample2 is the last sample index
    ''' inside MyVar.MaxDepth.
    ''' </summary>
    Private IdSample1 As Integer
    Private IdSample2 As Integer

    Private MyLastIdChannel As Integer = 0
    Private MyScan As ACQ_Scan
    Private LastTimeStamp_MigrData As Double = 0
    Private LastMigratedIdSweep As Integer = 0
    Private LastTimeStamp_SynthData As Double = 0
    ''' <summary>
    ''' Indices in BScans of the channels with the smallest and largest XOffset; ties keep the
    ''' earlier channel because the comparisons are strict.
    ''' </summary>
    Private IdXOffsetMin As Integer = 1
    Private IdXOffsetMax As Integer = 1

    ''' <summary>
    ''' Starts far below any real position, so the first Process3D_RealTime call replaces it with
    ''' the channel offsets.
    ''' </summary>
    Private CurrentXMigration As Single = -100.0F
    Private CurrentXDetection As Single = -100.0F
    Private ReViewPhase As Boolean = False

    ''' <summary>
    ''' Keeps a reference to the owning scan, needed later for MySwath and IdSwath. Only the
    ''' timestamp count is reset; the TimeStamp contents are left as they are.
    ''' </summary>
    Public Sub Init(ByRef Scan As ACQ_Scan)
        MyScan = Scan
        Me.NTimeStamp = 0

    End Sub

    ''' <summary>
    ''' Writes the timestamps of this array to a text file, one value per line, only when raw
    ''' writing is enabled. File name example: IdSwath 7 gives Mid("10007", 2) = "0007", so array 3
    ''' writes TS_0007_3.txt in the zone path.
    ''' </summary>
    Public Sub EndAcquisition()
        Dim i As Integer
        Dim myFile As Integer
        Dim Path As String

        If MyVar.WriteRawFilesDuringAcq = True Then
            myFile = FreeFile()
            Path = MyVar.ZonePath & "\TS_" & Mid(10000 + Me.MyScan.IdSwath, 2) & "_" & Me.IdArray & ".txt"
            FileOpen(myFile, Path, OpenMode.Output)
            For i = 1 To Me.NTimeStamp
                'Correggo eventuali errori di timestamp
                If i < (Me.NTimeStamp - 1) AndAlso TimeStamp(i) > TimeStamp(i + 1) Then
                    ' Replaces an out-of-order value by extrapolating the next two backwards and
                    ' clamping at zero, e.g. 5, 3, 4 gives 2*3-4 = 2. The guard i < NTimeStamp-1
                    ' keeps i+2 within the filled range. The correction also changes the array in
                    ' memory.
                    TimeStamp(i) = Math.Max((2 * TimeStamp(i + 1) - TimeStamp(i + 2)), 0)
                End If
                WriteLine(myFile, TimeStamp(i))
            Next

            FileClose(myFile)
        End If
    End Sub

    ''' <summary>
    ''' Shrinks the working buffers to one element and clears the timestamp count. It leaves BScans,
    ''' NBscans and the Static collection in AddBScan untouched.
    ''' </summary>
    Public Sub ResetData()
        Me.Value = New Single(0) {}
        Me.MeanValue = New Single(0) {}
        Me.MeanPower = New Single(0) {}
        Me.STC = New Single(0) {}
        Me.Mat = New Single(0) {}
        Me.YOffset = New Single(0) {}
        Me.MySweeps = New ACQ_Sweep(0) {}

        Me.NTimeStamp = 0

    End Sub

    ''' <summary>
    ''' Code 0 starts a new cycle, code 2 closes it and builds the arrays, and any other code adds
    ''' one more channel. The Static collection keeps its content across calls on this object until
    ''' code 0 or code 2 clears it.
    ''' </summary>
    Public Sub AddBScan(ByVal Code As Integer, ByVal BScan As ACQ_Channel)
        Static col As New Collection
        Dim i As Integer

        If Code = 2 Then
            'End of cycle
            Me.NBscans = col.Count
            ' The collection is 1-based, so copying it into index 1..NBscans keeps the class-wide
            ' convention with slot 0 unused.
            Me.BScans = New ACQ_Channel(Me.NBscans) {}
            Me.IdXOffsetMin = 1
            Me.IdXOffsetMax = 1
            For i = 1 To Me.NBscans
                Me.BScans(i) = col(i)
                If Me.BScans(i).XOffset > Me.BScans(Me.IdXOffsetMax).XOffset Then
                    Me.IdXOffsetMax = i
                End If
                If Me.BScans(i).XOffset < Me.BScans(Me.IdXOffsetMin).XOffset Then
                    Me.IdXOffsetMin = i
                End If
            Next
            col.Clear()

            ' One block of CampY samples per channel, channel i starting at (i-1)*CampY+1;
            ' MigrationT fills it in that layout.
            Me.Mat = New Single(Me.CampY * Me.NBscans) {}
            Me.YOffset = New Single(Me.NBscans) {}
            Me.MySweeps = New ACQ_Sweep(Me.NBscans) {}

            For i = 1 To Me.NBscans
                Me.YOffset(i) = Me.BScans(i).YOffset
            Next
            Return
        End If

        ' The first channel of a cycle sizes the per-sample buffers and sets the array-wide
        ' properties. MeanPower and STC start at 1 so they act as neutral factors until they are
        ' computed. Type becomes, for example, "HH_600" for polarization HH at 600 MHz.
        If Code = 0 Then col.Clear()

        If col.Count = 0 Then
            Me.Value = New Single(BScan.CampY) {}
            Me.MeanValue = New Single(BScan.CampY) {}
            Me.MeanPower = New Single(BScan.CampY) {}
            Me.STC = New Single(BScan.CampY) {}
            For i = 1 To BScan.CampY
                Me.MeanPower(i) = 1.0F
                Me.STC(i) = 1.0F
            Next

            Me.Freq_MHz = BScan.Freq_MHz
            Me.Polarization = BScan.Polarization
            Me.Type = Me.Polarization & "_" & Me.Freq_MHz
            Me.XOffset = BScan.XOffset
            Me.CampY = BScan.CampY
            Me.XCell = BScan.XCell
            col.Add(BScan)
        ElseIf BScan.YOffset > col.Item(col.Count).YOffset Then
            col.Add(BScan)
        Else
            i = 1
            Do While (BScan.YOffset > col.Item(i).YOffset)
                i = i + 1
            Loop
            col.Add(BScan, , i)
        End If
        ' Tracks the highest channel id seen across every cycle; it is never lowered.
        Me.MyLastIdChannel = Math.Max(Me.MyLastIdChannel, BScan.IdChannel)
    End Sub

    ''' <summary>
    ''' Returns the channels in their sorted order as 1-based arrays, resized here and with index 0
    ''' unused.
    ''' </summary>
    Public Sub GetChannels(ByRef NumChannels As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single)
        Dim i As Integer
        Dim CurrentChannel As ACQ_Channel

        NumChannels = Me.NBscans
        ReDim IdChannel(NumChannels)
        ReDim X(NumChannels)
        ReDim Y(NumChannels)
        For i = 1 To NumChannels
            CurrentChannel = Me.BScans(i)
            IdChannel(i) = CurrentChannel.IdChannel
            X(i) = CurrentChannel.XOffset
            Y(i) = CurrentChannel.YOffset
        Next

    End Sub

    ''' <summary>
    ''' Converts the time window into a sample window using the first channel only, then asks each
    ''' channel for Camp_X values of its layer between the depths. Channel i writes from offset
    ''' (i-1)*Camp_X, so Value holds the channels one after another. The result of GetInterval is
    ''' returned even when Camp_X is zero and Value is left unchanged.
    ''' </summary>
    Public Function GetCscan(ByVal SynthType As Integer, ByVal DataType As Integer, ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Camp_X As Integer, ByRef Value() As Single) As Boolean
        Dim i As Integer
        Dim Mydepth(2) As Single
        Dim Cumulativeindex As Integer
        Dim IdSampleWindowMin As Single
        Dim IdSampleWindowMax As Single
        Dim ReturnValue As Boolean


        ReturnValue = Me.BScans(1).GetInterval(TimeStamp1, TimeStamp2, IdSampleWindowMin, IdSampleWindowMax)
        Camp_X = Me.BScans(1).GetCampXinThisInterval(IdSampleWindowMin, IdSampleWindowMax)
        If Camp_X > 0 Then
            ReDim Value(Camp_X * Me.NBscans)
            Mydepth(1) = (DepthMin + DepthMax) / 2.0F

            For i = 1 To Me.NBscans
                Cumulativeindex = (i - 1) * Camp_X
                Me.BScans(i).GetLayer(SynthType, DataType, IdSampleWindowMin, IdSampleWindowMax, DepthMin, DepthMax, Camp_X, Cumulativeindex, Value)
            Next
        End If
        Return ReturnValue
    End Function

    Public Sub GetTscan(ByVal DataType As Integer, ByVal X As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef CampX As Integer, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef Value() As Single)
        Dim i As Integer
        Dim CumulativeIndex As Integer
        Static IdX As Integer

        ' Converts X to a 1-based sweep index on the first channel's grid with rounding. Example:
        ' XOffset 0, XCell 0.05, X 1.0 gives 21. The check below requires that index to exist on
        ' both the first and the last channel.
        IdX = CInt((X - Me.BScans(1).XOffset) / Me.BScans(1).XCell + 1.0F)

        CampX = 0
        If (IdX > 0 And IdX <= Me.BScans(1).CampX And IdX <= Me.BScans(Me.NBscans).CampX) Then
            CampX = Me.NBscans
            ' Number of depth samples between the two depths inclusive, e.g. 0 to 2 with YCell
            ' 0.01 gives 201. Value gets room for a full CampY block after the last channel offset
            ' (CampX-1)*CampDepth.
            CampDepth = CInt((DepthMax - DepthMin) / Me.BScans(1).YCell + 1)
            ReDim Depth(CampDepth)
            ReDim Value((CampX - 1) * CampDepth + Me.BScans(1).CampY)

            For i = 1 To CampDepth
                Depth(i) = (i - 1) * Me.BScans(1).YCell + DepthMin
            Next
            For i = 1 To Me.NBscans
                CumulativeIndex = (i - 1) * CampDepth
                Me.BScans(i).GetSweepValue(DataType, IdX, CumulativeIndex, Value)
            Next
        Else
            CampX = 0
            CampDepth = 0
        End If

    End Sub

    ''' <summary>
    ''' Only the first channel receives the setting.
    ''' </summary>
    Public Sub SetAlfa(ByVal T1 As Double, ByVal T2 As Double, ByVal Alfa As Double)
        Me.BScans(1).SetAlfa(T1, T2, Alfa)
    End Sub

    ''' <summary>
    ''' The Static flag is per object, so the start position is computed once: the largest channel
    ''' XOffset minus 0.001. This means the first step of XCell lands on the sweep grid of the
    ''' channel that starts last. Positions are then processed only up to the minimum progress of
    ''' data type 2 among all channels, so no channel is read before its data exists.
    ''' </summary>
    Public Sub Process3D_RealTime()
        Static StartProcessing As Boolean = True
        Dim Limit As Single
        Dim i As Integer

        If StartProcessing Then
            Me.CurrentXMigration = Me.BScans(1).XOffset
            Me.CurrentXDetection = Me.BScans(1).XOffset

            For i = 2 To Me.NBscans
                Me.CurrentXMigration = Math.Max(Me.BScans(i).XOffset, Me.CurrentXMigration)
            Next
            Me.CurrentXMigration -= 0.001
            StartProcessing = False
        End If


        If Me.NBscans = 0 Then Return

        'Calcolo il X limite che posso processare senza pericolo di buchi
        Limit = Me.XDataReady(2)

        Do While Me.CurrentXMigration < Limit
            Me.CurrentXMigration += Me.BScans(1).XCell
            ' CurrentXMigration is passed by reference, and ApplyProcess3D may move it back onto
            ' the sweep grid or to an earlier sweep, which makes the loop retry that position.
            Me.ApplyProcess3D(Me.CurrentXMigration)
        Loop

    End Sub

    ''' <summary>
    ''' Processes a position only when its sweep on the first channel is the one after the last
    ''' processed sweep, or when a bilateral restart is pending. Otherwise X is snapped back so the
    ''' caller's loop advances sweep by sweep. Example: XOffset 0, XCell 0.05 and last processed
    ''' sweep 20 with X falling on sweep 22 snaps X to (20-1)*0.05 = 0.95.
    ''' </summary>
    Private Sub ApplyProcess3D(ByRef X As Single)
        Dim i As Integer
        Dim k As Integer
        Dim IdSweep As Integer

        Static ComputeMatrix As Boolean = True
        Static IdSweep_MatrixComputing As Integer = 0
        Static RestartX As Boolean = False
        Dim X0 As Single
        Dim CurrenSweep As ACQ_Sweep

        X0 = X
        Me.BScans(1).GetMySweepAtX(X, Me.MySweeps(1))

        ' MySweeps(1) was just read at X, so its IndexSWeep is the candidate sweep.
        If IdSweep_MatrixComputing = Me.MySweeps(1).IndexSWeep - 1 Or RestartX Then
            For i = 1 To Me.NBscans
                Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i))
                If i = Me.IdXOffsetMax Then Me.AddTimeStamp(Me.MySweeps(i).IndexSWeep, Me.MySweeps(i).TimeStamp)
            Next

            'Applicazione processi di migration su tutte le righe X fino a quella attualmente letta in base agli andamenti di pitch e roll
            Me.ComputeMigration2D(Me.BScans(1).ProcessSettings.EnabledMigration, X)
            Me.MigrationT(Me.BScans(1).ProcessSettings.EnabledMigrationT)
            Me.ComputeClearX2D(Me.BScans(1).ProcessSettings.EnabledClearX)
            Me.ExeSTC2(Me.BScans(1).ProcessSettings.EnabledSTC2)
            Me.ClearT(Me.BScans(1).ProcessSettings.EnabledClearT)

            Me.StcSmoothT(Me.BScans(1).ProcessSettings.EnabledSTCT, X)

            ' Runs once per object. For every channel it stores zeroed data type 3 for all sweeps
            ' before the current one, so the stored migrated data has no gaps before processing
            ' began.
            If ComputeMatrix Then
                Dim CampDataReset_real(Me.MySweeps(1).Camp) As Short 'Processed data reset (set to zero)
                For k = 1 To Me.MySweeps(1).Camp
                    CampDataReset_real(k) = 0
                Next

                For i = 1 To Me.NBscans
                    Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i))

                    For IdSweep = 1 To Me.MySweeps(i).IndexSWeep - 1
                        CurrenSweep = Me.BScans(i).MySweeps(IdSweep)
                        Me.MyScan.MySwath.StoreSweep(3, CurrenSweep.IdChannel, CurrenSweep.IndexSWeep, CurrenSweep.Code, CurrenSweep.ClockCounter, CurrenSweep.WheelCounter, CurrenSweep.X, CampDataReset_real)
                    Next IdSweep
                Next i

                ' With bilateral migration enabled, X is restored to X0 after each step and the
                ' position is processed again. This is because ComputeMigration2D lags X behind
                ' the acquisition front.
                RestartX = Me.BScans(1).ProcessSettings.EnabledMigration And Me.BScans(1).ProcessSettings.EnabledMigrationBilateral
                ComputeMatrix = False
            End If

            ' Ends as the smallest sweep index stored as data type 3 among the channels at this X,
            ' never below the previous value from channel 1.
            Me.LastMigratedIdSweep = Math.Max(Me.LastMigratedIdSweep, Me.MySweeps(1).IndexSWeep)
            For i = 1 To Me.NBscans
                If Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i)) Then
                    Me.BScans(i).ProgressX(3) = X
                    Me.MySweeps(i).DataTypeEnabled(3) = True
                    Me.MySweeps(i).StoreData(3, Me.MyScan.MySwath)
                    Me.LastMigratedIdSweep = Math.Min(Me.LastMigratedIdSweep, Me.MySweeps(i).IndexSWeep)
                    Me.MigrationDone = True
                End If
            Next

            Me.LastTimeStamp_MigrData = Me.MySweeps(1).TimeStamp
            IdSweep_MatrixComputing = Me.MySweeps(1).IndexSWeep
            ' Snaps X to the first channel's sweep grid, e.g. sweep 21 with XOffset 0 and XCell
            ' 0.05 gives 1.0. ApplyProcessShynt therefore works on exactly that sweep.
            X = (Me.MySweeps(1).IndexSWeep - 1) * Me.BScans(1).XCell + Me.BScans(1).XOffset
            Me.ApplyProcessShynt(X)

            If RestartX Then
                X = X0
            End If

        ElseIf IdSweep_MatrixComputing = Me.MySweeps(1).IndexSWeep And Not RestartX Then
            X = (Me.MySweeps(1).IndexSWeep - 1) * Me.BScans(1).XCell + Me.BScans(1).XOffset
        ElseIf Not RestartX Then
            X = (IdSweep_MatrixComputing - 1) * Me.BScans(1).XCell + Me.BScans(1).XOffset
        End If

    End Sub

    ''' <summary>
    ''' X is taken by value; LowPassFilterX may move it back, but only inside this method. Detection
    ''' and the stored data type 4 therefore follow the filtered position, not the migration front.
    ''' </summary>
    Private Sub ApplyProcessShynt(ByVal X As Single)
        Dim i As Integer

        'Applicazione Detection
        Me.LowPassFilterX(Me.BScans(1).ProcessSettings.EnabledLowPassFilterX, X)
        If Me.BScans(1).ProcessSettings.EnabledDetection Then Me.DetectionPhase(X)
        For i = 1 To Me.NBscans
            Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i))
            Me.MySweeps(i).DataTypeEnabled(4) = True
            Me.MySweeps(i).StoreData(4, Me.MyScan.MySwath)
        Next

        Me.LastTimeStamp_SynthData = Me.MySweeps(1).TimeStamp

    End Sub

    ''' <summary>
    ''' Returns the smallest progress of the given data type over all channels, so a position is
    ''' ready only when every channel has reached it. Returns 0 when there are no channels.
    ''' </summary>
    Public Function XDataReady(ByVal DataType As Integer) As Single
        Dim i As Integer
        Dim ReturnValue As Single = 0.0F

        If Me.NBscans > 0 AndAlso Me.BScans(1) IsNot Nothing Then
            ReturnValue = Me.BScans(1).ProgressX(DataType)
            For i = 1 To Me.NBscans
                ReturnValue = Math.Min(ReturnValue, Me.BScans(i).ProgressX(DataType))
            Next
        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Also fills earlier slots that are still empty (below 1e-11) with this value, walking back
    ''' until a filled slot or index 2. Example: slots 2 to 4 empty and sweep 5 at 3.2 sets all of
    ''' them to 3.2. Slot 1 is never back-filled.
    ''' </summary>
    Private Sub AddTimeStamp(ByVal IdSWeep As Integer, ByVal value As Single)
        Dim i As Integer

        If IdSWeep > Me.NTimeStamp Then Me.NTimeStamp = IdSWeep
        Me.TimeStamp(IdSWeep) = value
        i = IdSWeep - 1
        If i > 1 Then
            Do While (Me.TimeStamp(i) < 0.00000000001 And i > 1)
                Me.TimeStamp(i) = value
                i = i - 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Collects data type 2 of every valid channel into Mat, channel i from offset (i-1)*CampY.
    ''' Each valid channel's MigratedData is then produced from the whole matrix and its YOffset
    ''' relative to the first channel.
    ''' </summary>
    Public Sub MigrationT(ByVal Enabled As Boolean)
        Dim i, j As Integer

        Dim Atten As Single = 1
        If Enabled Then
            'calcolo elementi di matrice
            Me.IdSample1 = 1
            ' Last sample within MyVar.MaxDepth, capped at CampY, e.g. MaxDepth 2 with YCell 0.01
            ' gives 200.
            Me.IdSample2 = CInt(MyVar.MaxDepth / Me.BScans(1).YCell)
            Me.IdSample2 = Math.Min(Me.IdSample2, Me.BScans(1).CampY)

            For i = 1 To Me.NBscans
                j = (i - 1) * Me.CampY
                If (Me.BScans(i).Valid) Then
                    Me.MySweeps(i).Data_GetArray(2, j, Me.Mat)
                End If
            Next

            'Applicazione attenuazione matrice
            For i = 1 To Me.NBscans
                If (Me.BScans(i).Valid) Then
                    Me.MigrationTDAll(Me.NBscans, Me.CampY, Me.IdSample1, Me.CampY, Me.YOffset(i), Me.YOffset(1), Me.Mat(1), Me.MySweeps(i).MigratedData(1))
                    ' 1/sqrt(NBscans), e.g. 0.5 for four channels. It is passed as the coefficient
                    ' to CopyArray with the same array as source and destination.
                    Atten = 1 / Math.Sqrt(Math.Max(Me.NBscans, 1))
                    Me.CopyArray(Me.CampY, Atten, Me.MySweeps(i).MigratedData(1), Me.MySweeps(i).MigratedData(1))

                    ' Samples inside the depth window are limited to the range -9.9 to 9.9, and
                    ' samples below the window are zeroed.
                    For j = 1 To Me.IdSample2
                        If Me.MySweeps(i).MigratedData(j) > 9.9 Then
                            Me.MySweeps(i).MigratedData(j) = 9.9
                        ElseIf Me.MySweeps(i).MigratedData(j) < -9.9 Then
                            Me.MySweeps(i).MigratedData(j) = -9.9
                        End If
                    Next

                    For j = Me.IdSample2 + 1 To Me.CampY
                        Me.MySweeps(i).MigratedData(j) = 0
                    Next
                End If
            Next i

        End If

    End Sub

    ''' <summary>
    ''' X is by reference and is shifted back by 0.5 plus one XCell when bilateral migration is on.
    ''' The shift reaches the caller even when the method returns early. Work only starts once X
    ''' reaches the XOffset of the channel that starts last, so every channel has a sweep at X.
    ''' </summary>
    Private Sub ComputeMigration2D(ByVal Enabled As Boolean, ByRef X As Single)
        Dim i As Integer

        If Not Enabled Then Return
        If Me.BScans(1).ProcessSettings.EnabledMigrationBilateral Then
            X = X - 0.5F - Me.BScans(1).XCell
        End If

        If X < Me.BScans(Me.IdXOffsetMax).XOffset Then Return

        For i = 1 To Me.NBscans
            Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i))
        Next

        For i = 1 To Me.NBscans
            Me.BScans(i).ComputeMigration2D(Enabled, Me.MySweeps(i).IndexSWeep)
        Next

    End Sub

    Private Sub ComputeClearX2D(ByVal Enabled As Boolean)
        Dim i As Integer

        If Not Enabled Then Return

        For i = 1 To Me.NBscans
            Me.BScans(i).ComputeClearX2D(Enabled, Me.MySweeps(i).IndexSWeep)
        Next

    End Sub

    Private Sub ExeSTC2(ByVal Enabled As Boolean)
        Dim i As Integer

        If Not Enabled Then Return

        For i = 1 To Me.NBscans
            Me.BScans(i).ExeSTC2(Me.MySweeps(i))
        Next

    End Sub

    ''' <summary>
    ''' For each channel, MigratedData starts as a copy of its own StndProcessedData.
    ''' MigrationTDStep then runs once for each other channel, using their lateral distance
    ''' |YOffset(i)-YOffset(j)|. Finally every result gets the coefficient 1/NBscans, e.g. 0.25 for
    ''' four channels. Unlike MigrationT, IdSample2 is not capped at CampY here.
    ''' </summary>
    Public Sub MigrationT_Step(ByVal Enabled As Boolean)
        Static FirstTime As Boolean = True
        Dim Y As Single
        Dim i, j As Integer
        Dim Atten As Single

        Atten = 1 / Me.NBscans

        If Enabled Then
            'raggruppamento dei segnali delle diverse antenne
            Me.IdSample1 = 1
            Me.IdSample2 = CInt(MyVar.MaxDepth / Me.BScans(1).YCell)


            For i = 1 To Me.NBscans
                CopyArray(Me.CampY, 1.0F, Me.MySweeps(i).StndProcessedData(1), Me.MySweeps(i).MigratedData(1))
                For j = 1 To Me.NBscans
                    If i <> j Then
                        Y = Math.Abs(Me.YOffset(i) - Me.YOffset(j))
                        MigrationTDStep(Me.CampY, Me.IdSample1, Me.IdSample2, Y, Me.MySweeps(j).StndProcessedData(1), Me.MySweeps(i).MigratedData(1))
                    End If
                Next
            Next

            For i = 1 To Me.NBscans
                CopyArray(Me.CampY, Atten, Me.MySweeps(i).MigratedData(1), Me.MySweeps(i).MigratedData(1))
            Next
        End If
    End Sub

    ''' <summary>
    ''' IdSWeepRif goes from 0 to 1 and is reset at once, so the mean across valid channels of data
    ''' type 3 is rebuilt on every call. The mean is built before any channel is modified, and then
    ''' each valid channel has its background removed with that same mean.
    ''' </summary>
    Private Sub ClearT(ByVal Enabled As Boolean)
        Static IdSWeepRif As Integer = 0
        Dim i As Integer

        If Enabled Then
            If IdSWeepRif = 0 Then
                For i = 1 To Me.CampY
                    Me.MeanValue(i) = 0.0F
                Next

                For i = 1 To Me.NBscans
                    If Me.BScans(i).Valid Then
                        Me.MySweeps(i).Data_GetAverageArray(3, i, Me.MeanValue)
                    End If
                Next

            End If

            For i = 1 To Me.NBscans
                If Me.BScans(i).Valid Then
                    Me.MySweeps(i).Process_BackGroundRemoval(3, Me.MeanValue, True)
                End If
            Next

            IdSWeepRif = IdSWeepRif + 1
            If (IdSWeepRif >= 1) Then IdSWeepRif = 0
        End If
    End Sub

    ''' <summary>
    ''' Works across channels: the lateral channel spacing YOffset(2)-YOffset(1) serves as the cell
    ''' and the total YOffset span as the range. At least two channels are therefore required. The
    ''' local Mat hides the field of the same name.
    ''' </summary>
    Private Sub StcSmoothT(ByVal Enabled As Boolean, ByVal X As Single)
        Dim IdSample2 As Integer
        Dim XOffset, XMax, XCell As Single
        Dim i, j As Integer
        Dim Mat() As Single
        Dim Index As Integer

        If Enabled Then
            XCell = Me.BScans(2).YOffset - Me.BScans(1).YOffset
            XMax = Me.BScans(Me.NBscans).YOffset - Me.BScans(1).YOffset
            XOffset = 0.0F
            IdSample2 = CInt(Math.Min(MyVar.MaxDepth / Me.BScans(1).YCell, Me.CampY))
            'Creo il caricatore monodimensionale
            Mat = New Single((Me.NBscans * IdSample2)) {}
            Index = 0
            For i = 1 To Me.NBscans
                Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i))

                For j = 1 To IdSample2
                    Index = Index + 1
                    Mat(Index) = Me.MySweeps(i).MigratedData(j)
                Next
            Next

            Me.StcSmoothMat(XMax, XOffset, XMax, XCell, Me.NBscans, IdSample2, 1, Mat(1))

            Index = 0
            For i = 1 To Me.NBscans
                For j = 1 To IdSample2
                    Index = Index + 1
                    Me.MySweeps(i).MigratedData(j) = Mat(Index)
                Next j
                For j = IdSample2 + 1 To Me.CampY
                    Me.MySweeps(i).MigratedData(j) = 0
                Next j
            Next i
            Mat = New Single(0) {}
        End If

        Return
    End Sub

    ''' <summary>
    ''' Filters each valid channel at its current sweep with coefficient 0.2. It then moves X back
    ''' by 0.1 plus one XCell and rereads MySweeps there, so the following detection and storage use
    ''' that earlier position.
    ''' </summary>
    Private Sub LowPassFilterX(ByVal Enabled As Boolean, ByRef X As Single)
        Dim i As Integer

        If Enabled Then
            For i = 1 To Me.NBscans
                If Me.BScans(i).Valid Then
                    Me.BScans(i).LowPassFilterX(True, 0.2, Me.MySweeps(i).IndexSWeep)

                End If
            Next

            X = X - 0.1F - Me.BScans(1).XCell

            For i = 1 To Me.NBscans
                Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i))
            Next

        End If

    End Sub
    ''' <summary>
    ''' Only the exact string "VV" selects the VV path; every other polarization goes to the HH
    ''' path.
    ''' </summary>
    Private Sub DetectionPhase(ByVal X As Single)
        If (Me.Polarization = "VV") Then
            DetectionPhaseVV()
        Else
            DetectionPhaseHH(X)
        End If

    End Sub

    ''' <summary>
    ''' Counters and Sums are Static and never reset, so Rms is a running root mean square of the
    ''' layer maxima over all channels and all sweeps processed so far. Threshold is an amplitude
    ''' ratio from dB, e.g. 6 dB gives 10^0.3, about 2.0. The Static arrays allow up to 32 layers.
    ''' </summary>
    Private Sub DetectionPhaseHH(ByVal X As Single)
        Dim i, j As Integer
        Dim CampData(Me.CampY) As Single
        Static Counters(32) As Integer
        Static Sums(32) As Double
        Static Rms(32) As Single
        Static FirstTime As Boolean = False
        Static NumSweepForLayer As Integer

        Static Threshold As Single

        If NumSweepForLayer = 0 Then
            ' Samples per layer, e.g. MaxDepth 2, 10 layers and YCell 0.01 give 20. It is computed
            ' once, unless the result is 0, in which case it is computed again on the next call.
            NumSweepForLayer = MyVar.MaxDepth / MyVar.NumLayersForDetection(Me.BScans(1).IdChannel) / Me.BScans(1).YCell
            Threshold = 10 ^ (Me.BScans(1).ProcessSettings.DetectionThreshold_dB / 20)
        End If

        For i = 1 To Me.NBscans
            Me.BScans(i).GetMySweepAtX(X, Me.MySweeps(i))
            Me.MySweeps(i).SamplesForLayer = NumSweepForLayer
        Next

        For i = 1 To Me.NBscans
            For j = 1 To Me.CampY
                ' The first ten samples are forced to zero before the layer maxima are taken, so
                ' they never drive detection; the VV path does the same.
                If j <= 10 Then
                    CampData(j) = 0
                Else
                    CampData(j) = Me.MySweeps(i).MigratedData(j)
                End If
            Next

            MaxForLayers(MyVar.NumLayersForDetection(Me.BScans(1).IdChannel), NumSweepForLayer, CampData(1), Me.MySweeps(i).MaxForLayer(1))

            For j = 1 To MyVar.NumLayersForDetection(Me.BScans(1).IdChannel)
                Counters(j) += 1
                Sums(j) += Me.MySweeps(i).MaxForLayer(j) * Me.MySweeps(i).MaxForLayer(j)
            Next j
        Next

        For i = 1 To MyVar.NumLayersForDetection(Me.BScans(1).IdChannel)
            Rms(i) = Math.Sqrt(Sums(i) / Counters(i)) * Threshold
        Next

        For i = 1 To Me.NBscans
            Me.MySweeps(i).SamplesForLayer = NumSweepForLayer

            For j = 1 To MyVar.NumLayersForDetection(Me.BScans(1).IdChannel)
                Me.MySweeps(i).DetectionLayer(j) = Me.MySweeps(i).MaxForLayer(j)
            Next j

            ApplyThreshold(MyVar.NumLayersForDetection(Me.BScans(1).IdChannel), Rms(1), Me.MySweeps(i).DetectionLayer(1))
        Next
    End Sub

    ''' <summary>
    ''' Threshold is a power ratio, 10^(dB/10), computed on the first call only. Sums is reset each
    ''' call, so it holds the mean layer maximum across channels for this sweep. AverageMin smooths
    ''' that mean over time. This path stores data type 4 itself as well.
    ''' </summary>
    Private Sub DetectionPhaseVV()
        Static Threshold As Single = 10 ^ (Me.BScans(1).ProcessSettings.DetectionThreshold_dB / 10)
        Dim i, j As Integer
        Dim CampData() As Single
        Dim Sums() As Single
        Static NumSweepForLayer As Integer
        Static AverageMin(32) As Single

        ReDim CampData(Me.CampY)
        ReDim Sums(32)
        If NumSweepForLayer = 0 Then
            NumSweepForLayer = MyVar.MaxDepth / MyVar.NumLayersForDetection(Me.BScans(1).IdChannel) / Me.BScans(1).YCell
        End If

        For j = 1 To MyVar.NumLayersForDetection(Me.BScans(1).IdChannel)
            Sums(j) = 0
        Next

        For i = 1 To Me.NBscans
            Me.MySweeps(i).SamplesForLayer = NumSweepForLayer
            For j = 1 To Me.CampY
                If j <= 10 Then
                    CampData(j) = 0
                Else
                    CampData(j) = Me.MySweeps(i).MigratedData(j)
                End If
            Next

            MaxForLayers(MyVar.NumLayersForDetection(Me.BScans(1).IdChannel), NumSweepForLayer, CampData(1), Me.MySweeps(i).MaxForLayer(1))
            Me.MySweeps(i).SamplesForLayer = NumSweepForLayer
            For j = 1 To MyVar.NumLayersForDetection(Me.BScans(1).IdChannel)
                Me.MySweeps(i).DetectionLayer(j) = Me.MySweeps(i).MaxForLayer(j)
                Sums(j) = Sums(j) + Me.MySweeps(i).MaxForLayer(j)
            Next j
        Next

        For j = 1 To MyVar.NumLayersForDetection(Me.BScans(1).IdChannel)
            Sums(j) = Sums(j) / Me.NBscans

            ' The first value is taken directly; after that each sweep adds 0.5% of the new value.
            ' Example: AverageMin 1.0 and Sums*Threshold 2.0 give 0.995 + 0.01 = 1.005.
            If AverageMin(j) < 0.001 Then
                AverageMin(j) = Sums(j) * Threshold
            Else
                AverageMin(j) = 0.995F * AverageMin(j) + 0.004999995F * Sums(j) * Threshold
            End If
        Next

        For i = 1 To Me.NBscans
            ApplyThreshold(MyVar.NumLayersForDetection(Me.BScans(1).IdChannel), AverageMin(1), Me.MySweeps(i).DetectionLayer(1))
            Me.MySweeps(i).StoreData(4, Me.MyScan.MySwath)
        Next

    End Sub

    ''' <summary>
    ''' Data types 1 and 2 come from the first channel, and types 3 and 4 come from the times
    ''' recorded after the last migration and detection steps. Any other type falls back to the
    ''' first channel's current timestamp.
    ''' </summary>
    Public Function GetLastTimeStamp(ByVal DataType As Integer) As Double
        Dim ReturnValue As Double

        ReturnValue = Me.BScans(1).CurrentTimeStamp
        Select Case DataType
            Case 1
                ReturnValue = Me.BScans(1).CurrentTimeStamp
            Case 2
                ReturnValue = Me.BScans(1).LastTimeStamp_StndProcess
            Case 3
                ReturnValue = Me.LastTimeStamp_MigrData
            Case 4
                ReturnValue = Me.LastTimeStamp_SynthData
        End Select

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns the lowest sweep index last stored as data type 3, whatever DataType is given.
    ''' </summary>
    Public Function GetLastIdSweep(ByVal DataType As Integer) As Integer
        Dim ReturnValue As Integer

        ReturnValue = Me.LastMigratedIdSweep
        Return ReturnValue
    End Function

    Public Sub GetCscan(ByVal DataType As Integer, ByVal IdSweepMin As Integer, ByVal IdSweepMax As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single, ByRef Value() As Single)
        Dim CurrentSWeep As ACQ_Sweep = Nothing
        Dim ch As Integer
        Dim iSWeep As Integer
        Dim i As Integer
        Dim Tcell As Double
        Dim IdSampleMin As Integer
        Dim IdSampleMax As Integer
        Dim NumSamples As Integer

        ' Depth per sample, halved for the two-way travel, e.g. YTimeCell 0.1 and StandardPropVel
        ' 0.1 give 0.005. The depth range then becomes a sample range clipped to 1..CampY.
        Tcell = Me.BScans(1).YTimeCell * MyVar.StandardPropVel / 2.0F
        IdSampleMin = CInt(Math.Max(DepthMin / Tcell + 1, 1))
        IdSampleMax = CInt(Math.Min(DepthMax / Tcell + 1, Me.BScans(1).CampY))
        NumSamples = Me.NBscans * (IdSweepMax - IdSweepMin + 1)


        ReDim Value(NumSamples)

        ' Values are sweep-major with channels inner: with 3 channels and sweeps 10 to 12,
        ' Value(1..3) is sweep 10 and Value(7..9) sweep 12. Each value is the maximum of that
        ' channel's data within the sample range.
        i = 0
        For iSWeep = IdSweepMin To IdSweepMax
            For ch = 1 To Me.NBscans
                Me.BScans(ch).GetMySweeps(iSWeep, CurrentSWeep)
                i += 1
                Value(i) = CurrentSWeep.Data_GetValueMax(DataType, IdSampleMin, IdSampleMax)
            Next
        Next iSWeep
    End Sub

End Class
