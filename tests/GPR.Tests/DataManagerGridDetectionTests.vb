Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports DataManagerNET

''' <summary>
''' DataManager's trajectory and grid, processing parameters, velocity and hyperbola, and
''' automatic detection. Each test records its own small synthetic swath.
''' </summary>
Public Class DataManagerGridDetectionTests

    Private Const NSamples As Integer = 128
    Private Const NSweeps As Integer = 160
    Private Const ApexSweep As Integer = 80
    Private Const ApexSample As Integer = 50

    ''' <summary>A DataManager on a fresh zone folder, without GPS (internal positioning).</summary>
    Private Shared Function NewManager(ByVal NChannels As Integer, ByRef Zone As String) As DataManager
        ' The conversion tests switch the shared module to the converter mode (SetHDConverterApplication),
        ' which ignores the line zero set here: back to the acquisition mode, as a new process has it.
        GetType(DataManager).Assembly.GetType("DataManagerNET.MyVar").GetField("ApplicationType").SetValue(Nothing, 0)
        Return AcquisitionSupport.NewManager(Zone, NChannels, NSamples)
    End Function

    ''' <summary>
    ''' One sweep of the synthetic swath: a direct wave at the top and a point reflector whose
    ''' echo draws a diffraction hyperbola with its apex at ApexSweep, ApexSample.
    ''' </summary>
    Private Shared Function SyntheticSweep(ByVal IdSweep As Integer) As Short()
        ' The array has NSamples + 1 elements; index 0 is never written, so samples sit at
        ' 1..NSamples. The other helpers and MaxAbs in the other test class read the same 1-based
        ' layout.
        Dim Buffer(NSamples) As Short
        Dim I As Integer
        ' The direct wave fills samples 3 to 6 with alternating signs: +12000 at the even samples
        ' 4 and 6, -12000 at the odd samples 3 and 5. It is identical in every sweep.
        For I = 3 To 6
            Buffer(I) = CShort(If(I Mod 2 = 0, 12000, -12000))
        Next
        ' This is the horizontal offset from the apex, counted in samples: each sweep away from
        ' ApexSweep adds 0.04 / 0.015625 = 2.56. For example, sweep 90 gives DX = 25.6.
        Dim DX As Double = (IdSweep - ApexSweep) * 0.04 / 0.015625
        ' The echo time follows the hyperbola sqrt(ApexSample² + DX²). Sweep 80 gives 50 (the
        ' apex), and sweep 90 gives sqrt(2500 + 655.36) ≈ 56.2, which rounds to 56.
        Dim Echo As Integer = CInt(Math.Sqrt(ApexSample * ApexSample + DX * DX))
        ' A five-sample wavelet cos(I·π/2) is laid around the echo: 9000 at the centre, about 0 at
        ' ±1, -9000 at ±2. The bounds test drops samples past NSamples. For sweep 1, for example,
        ' the echo lands near sample 208, so that sweep holds only the direct wave.
        For I = -2 To 2
            If Echo + I >= 1 And Echo + I <= NSamples Then Buffer(Echo + I) = CShort(9000 * Math.Cos(I * Math.PI / 2))
        Next
        Return Buffer
    End Function

    ''' <summary>Feeds every channel NSweeps wheel steps of one cell; SilentChannel records zeros.</summary>
    Private Shared Sub RecordSweeps(ByVal Dm As DataManager, ByVal NChannels As Integer, Optional ByVal SilentChannel As Integer = 0)
        ' Every channel gets each sweep before the next sweep starts, so channels advance in step.
        ' The third and fourth AddSweep arguments grow by 1000 and 20 per sweep.
        Dim IdSweep, Ch As Integer
        ' Silent is one shared all-zero buffer. With the default SilentChannel of 0, no channel
        ' matches, because channels start at 1, so every channel records the synthetic swath.
        Dim Silent(NSamples) As Short
        For IdSweep = 1 To NSweeps
            Dim Buffer As Short() = SyntheticSweep(IdSweep)
            For Ch = 1 To NChannels
                Dm.AddSweep(Ch, 0, IdSweep * 1000, IdSweep * 20, If(Ch = SilentChannel, Silent, Buffer))
            Next
        Next
    End Sub

    <Fact>
    Public Sub GridTrajectoryIsAppliedToTheRecordedSwath()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(2, Zone)
        ' The line zero is three points: (0,0) to (1000,2000), then a short 10-unit leg to
        ' (1000,2010).
        Dim X() As Double = {0, 1000, 1000}
        Dim Y() As Double = {0, 2000, 2010}
        Dim Z() As Double = {0, 0, 0}
        Dm.SetLineZero(2, X, Y, Z)
        ' A DefineGrid result that is not negative counts as success.
        Assert.True(Dm.DefineGrid(10, 4, 1, 1) >= 0)
        Dm.SetDirection("l")
        Dim X0, Y0, Z0, Vx, Vy, Vz As Double
        Dm.SetNewGridTrajectory("L", False, 1.0!, 0.0!, X0, Y0, Z0, Vx, Vy, Vz)
        Dim Direction As String = Nothing
        Dim NPoints As Integer
        Dim XU() As Double = Nothing, YU() As Double = Nothing, ZU() As Double = Nothing
        ' The grid trajectory's coordinates are not checked; the test only requires it to hold at
        ' least one point.
        Dm.GetGridTrajectory(1, Direction, NPoints, XU, YU, ZU)
        Assert.True(NPoints > 0)

        Dm.EnableInternalPositioning(True)
        Dm.StartACQ()
        RecordSweeps(Dm, 2)
        Dim NMarkers As Integer
        Dim Codes() As Integer = Nothing
        Dim Times() As Double = Nothing, XM() As Double = Nothing, YM() As Double = Nothing, ZM() As Double = Nothing
        Dim UtmZone As Integer, North As Boolean
        ' GetTrajectory and GetLastPosition below are exercised without assertions; they only need
        ' to run without throwing on a swath recorded without GPS.
        Dm.GetTrajectory(NMarkers, Codes, Times, XM, YM, ZM, UtmZone, North)
        Dm.EndACQ()
        Dm.SelectSwath(1)

        Dim T0, L0 As Single
        Dm.GetLineZeroInfo(Direction, T0, L0)
        Dim Inverted, Modified As Boolean
        Dim TC, LC As Single
        ' The first read gives the swath's direction as recorded, before the new trajectory is
        ' applied.
        Assert.Equal(0, Dm.GetCurrentSwathInfo(False, Direction, Inverted, TC, LC, Modified))
        ' Applying a "T" trajectory must switch the swath's direction and flag it as modified.
        ' RestoreCurrentSwathInfo must then clear that flag again.
        Assert.Equal(0, Dm.ApplyNewGridTrajectoryToCurrentSwath("T", False, 2.0!, 3.0!, 5.0!))
        Assert.Equal(0, Dm.GetCurrentSwathInfo(False, Direction, Inverted, TC, LC, Modified))
        Assert.Equal("T", Direction)
        Assert.True(Modified)
        Dm.RestoreCurrentSwathInfo()
        Dm.GetCurrentSwathInfo(False, Direction, Inverted, TC, LC, Modified)
        Assert.False(Modified)
        Dim TS, XL, YL, ZL As Double
        Dm.GetLastPosition(TS, XL, YL, ZL, UtmZone, North)
    End Sub

    ''' <summary>
    ''' Runs EditProcessingParameters; while its modal dialog is open, a timer hands the dialog
    ''' to Act once (Act must end by pressing one of the dialog's buttons).
    ''' </summary>
    Private Shared Sub EditWithDialog(ByVal Dm As DataManager, ByVal Act As Action(Of Form))
        ' The WinForms timer ticks on the UI thread. Its ticks still fire while
        ' EditProcessingParameters blocks, because the modal dialog runs its own message loop.
        Dim Timer As New Timer With {.Interval = 100}
        AddHandler Timer.Tick, Sub()
                                   For Each F As Form In Application.OpenForms
                                       ' The Visible test skips the form while it is already in
                                       ' OpenForms but not yet shown, so Act never touches a
                                       ' dialog that is still being built.
                                       If F.GetType().Name = "ACQ_Form_Process_Setting" And F.Visible Then
                                           ' Stopping the timer before Act keeps Act to a single
                                           ' run, even if the button press inside Act pumps more
                                           ' messages.
                                           Timer.Stop()
                                           Act(F)
                                           Exit For
                                       End If
                                   Next
                               End Sub
        Timer.Start()
        Dm.EditProcessingParameters()
        Timer.Dispose()
    End Sub

    Private Shared Function Find(ByVal F As Form, ByVal Name As String) As Control
        ' The search covers nested containers and takes the first match. A missing name throws
        ' instead of returning Nothing.
        Return F.Controls.Find(Name, True)(0)
    End Function

    ''' <summary>Opens the dialog, reads one page field and closes it without applying.</summary>
    Private Shared Function ShownValue(ByVal Dm As DataManager, ByVal Name As String) As String
        Dim Text As String = Nothing
        EditWithDialog(Dm, Sub(F)
                               ' Toggle buttons hold their state in Tag, not in their caption, so
                               ' a Button is read through Tag and every other control through
                               ' Text.
                               Text = If(TypeOf Find(F, Name) Is Button, CStr(Find(F, Name).Tag), Find(F, Name).Text)
                               CType(Find(F, "CommandClose"), Button).PerformClick()
                           End Sub)
        Return Text
    End Function

    <Fact>
    Public Sub ProcessingDialogSettingsReachProcessSettingsWhenConfirmed()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(2, Zone)
        ' A new manager starts with the STC gain toggle off.
        Assert.Equal("FALSE", ShownValue(Dm, "Button4_GainSTC"))
        EditWithDialog(Dm, Sub(F)
                               Find(F, "TextThreshold").Text = "12"
                               CType(Find(F, "Button4_GainSTC"), Button).PerformClick()
                               CType(Find(F, "CommandApply"), Button).PerformClick()
                           End Sub)
        ' Val reads only the leading number, so the check passes however the field formats 12.
        Assert.Equal(12.0, Val(ShownValue(Dm, "TextThreshold")))
        Assert.Equal("TRUE", ShownValue(Dm, "Button4_GainSTC"))
        ' Closing without confirming leaves the settings as they were.
        EditWithDialog(Dm, Sub(F)
                               Find(F, "TextThreshold").Text = "20"
                               CType(Find(F, "CommandClose"), Button).PerformClick()
                           End Sub)
        Assert.Equal(12.0, Val(ShownValue(Dm, "TextThreshold")))
    End Sub

    <Fact>
    Public Sub ProcessingCommandsVelocityAndFusionProfile()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(2, Zone)
        Try
            ' After this command the dialog's threshold field shows 9, and MAX_DEPTH sets the
            ' max-depth field to 1.5.
            Dm.SetProcessingParameter("HH 600 DETECTION F 2 9 100 3")
            Dm.SetProcessingParameter("MAX_DEPTH 1.5")
            Assert.Equal(9.0, Val(ShownValue(Dm, "TextThreshold")))
            Assert.Equal(1.5, Val(ShownValue(Dm, "TextMaxDepth")))

            Dm.SetPropvel(120000000.0!)
            Assert.Equal(120000000.0!, Dm.GetPropvel())

            Dm.EnableInternalPositioning(True)
            Dm.StartACQ()
            ' Channel 2 records only zeros, so any non-zero value in a fused B-scan can come only
            ' from channel 1.
            RecordSweeps(Dm, 2, SilentChannel:=2)
            Dim CampX, CampDepth As Integer
            Dim XMin, XCell, DepthMin, DepthCell As Single
            Dm.GetBscanInfo(1, 2, CampX, XMin, XCell, CampDepth, DepthMin, DepthCell)
            Dm.SetPropvel(60000000.0!)
            Dim DepthCellSlow As Single
            Dm.GetBscanInfo(1, 2, CampX, XMin, XCell, CampDepth, DepthMin, DepthCellSlow)
            ' Halving the velocity from 1.2e8 to 6e7 halves the depth cell, so the ratio of the
            ' two cells is 2 to three decimals.
            Assert.Equal(2.0!, DepthCell / DepthCellSlow, 3)

            ' All weight on the first channel: the fused B-scan is the first channel's.
            Dm.SetFusionProfile(1, New Single() {0, 0}, New Single() {0, 1})
            Dim X1 As Single = 1.0!, X2 As Single = 4.0!
            Dim Depth() As Single = Nothing
            Dim Single1() As Short = Nothing, Fused() As Short = Nothing
            Dm.GetBscan(1, 1, X1, X2, 0, 1, CampX, CampDepth, Depth, Single1)
            ' GetBscan takes X1 and X2 by reference and may change them, so the window is set
            ' again before the fused read.
            X1 = 1.0! : X2 = 4.0!
            Dm.GetBscan(1, 2, 1, X1, X2, 0, 1, CampX, CampDepth, Depth, Fused)
            Dm.EndACQ()
            ' The fused maximum can match channel 1's maximum only if the weight falls on channel
            ' 1; weight on the silent channel would give zeros.
            Assert.Equal(Single1.Max(), Fused.Max())
        Finally
            ' The processing settings outlive this manager, so MAX_DEPTH and the fusion profile
            ' are set back for the tests that follow.
            Dm.SetProcessingParameter("MAX_DEPTH 2")
            Dm.SetFusionProfile(1, New Single() {0, 0}, New Single() {0, 0.5!})
        End Try
    End Sub

    <Fact>
    Public Sub HyperbolaOfASelectedPointAndItsTop()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(2, Zone)
        Dm.EnableInternalPositioning(True)
        Dm.StartACQ()
        RecordSweeps(Dm, 2)
        ' Sweep 1 sits at x = 0 and sweeps are 0.04 apart, so the apex sweep 80 lies at (80 - 1) ×
        ' 0.04 = 3.16.
        Dim ApexX As Single = (ApexSweep - 1) * 0.04!
        Dm.SetPoint(1, ApexX, 0.5!)
        Dim Camp As Integer
        Dim DeltaX() As Single = Nothing, DeltaDepth() As Single = Nothing
        Dm.GetHyperbole(100000000.0!, Camp, DeltaX, DeltaDepth)
        Assert.True(Camp > 2)
        ' Depth grows away from the apex, so the second hyperbola point lies deeper than the
        ' first.
        Assert.True(DeltaDepth(2) > DeltaDepth(1))

        ' The search starts 0.12 to the side of the apex and 0.1 deeper. X, Depth and PropVel are
        ' all passed by reference and receive the result.
        Dim X As Single = ApexX + 0.12!
        Dim Depth As Single = 0.6!
        Dim PropVel As Single = 0
        Dm.GetTopHyperbole(1, X, Depth, PropVel)
        Dm.EndACQ()
        ' The top is found near the apex, and the velocity estimated there is written back.
        Assert.InRange(X, ApexX - 0.4!, ApexX + 0.4!)
        Assert.InRange(PropVel, 70000000.0!, 180000000.0!)
    End Sub

    <Fact>
    Public Sub AutomaticDetectionFindsTheTransversePipe()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(9, Zone)
        Try
            Dm.SetProcessingParameter("AUTOMATIC DETECTION ON")
            Dm.SetProcessingParameter("MAX_DEPTH 1.6")
            Dm.SetProcessingParameter("HH 600 DETECTION F 0.5 1 100 3")
            Dm.EnableInternalPositioning(True)
            Dm.StartACQ()
            RecordSweeps(Dm, 9)
            ' The T window 0..100 covers the whole swath, which ends at (160 - 1) × 0.04 = 6.36.
            Dim T1 As Single = 0, T2 As Single = 100
            Dim N As Integer = Dm.GetTargets(T1, T2)
            Dim Id, Credits, NPoints As Integer
            Dim Direction As String = Nothing
            Dim IdChannel() As Integer = Nothing
            Dim X() As Single = Nothing, Y() As Single = Nothing, Depth() As Single = Nothing, PropVel() As Single = Nothing
            ' Target details are read only if targets exist. The assertions wait until after
            ' EndACQ, so acquisition is closed even when one of them fails.
            If N > 0 Then Dm.GetTargetOfIndex(1, Id, Direction, Credits, NPoints, IdChannel, X, Y, Depth, PropVel)
            Dim CampX, CampY As Integer
            Dim Bytes() As Byte = Nothing
            Dm.AutomaticDetectionGetData("HH", 0.8!, CampX, CampY, Bytes)
            Dim XMin As Single = 0, XMax As Single = 10
            Dim CampDepth As Integer
            Dim Depths() As Single = Nothing
            Dim Layers() As Short = Nothing
            Dm.GetBscan(1, 4, XMin, XMax, 0, 10, CampX, CampDepth, Depths, Layers)
            Dm.EndACQ()
            Assert.True(N > 0)
            Assert.Equal("T", Direction)
            Assert.True(NPoints > 0)
            Assert.Contains(Bytes, Function(V) V <> 0)
            ' Detection data (type 4) is produced along with the other processing steps.
            Assert.Contains(Layers, Function(V) V <> 0)
        Finally
            Dm.SetProcessingParameter("AUTOMATIC DETECTION OFF")
            Dm.SetProcessingParameter("MAX_DEPTH 2")
        End Try
    End Sub

    <Fact>
    Public Sub ClusteredPipeTakesItsMeansFromTheFirstPointAndRunsPastItsCapacity()
        Dim Pipe As New Detection_Pipe
        ' Each of the 300 points lies 0.1 further along T at the same L and depth. Every AddPoint
        ' must return True, and the mean depth must equal the first point's depth as soon as it is
        ' added.
        Pipe.Init(1, 0, "L", 0)
        For I As Integer = 0 To 299
            Assert.True(Pipe.AddPoint(New Detection_Point With {.IdTarget = 1, .TCoord = 0.1! * I, .LCoord = 0.5!, .Depth = 0.8!}))
            If I = 0 Then Assert.Equal(0.8!, Pipe.MeanDepth)
        Next
        ' The last stored T coordinate is 0.1 × 299 = 29.9. That confirms all 300 points were kept
        ' in order.
        Assert.Equal(29.9!, Pipe.MyTCoord(Pipe.MyNPoints), 3)
    End Sub

    <Fact>
    Public Sub SoilStepOffKeepsTheProcessedData()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(2, Zone)
        Try
            ' Turning the soil step off must still leave the reflector, above 1000 in magnitude,
            ' in the processed data between x = 3 and 5.
            Dm.SetProcessingParameter("HH 600 SOIL_SAMPLE F")
            Dm.EnableInternalPositioning(True)
            RecordSwath(Dm, 2, NSamples, 200, False)
            Dm.SelectSwath(1)
            Dim XMin As Single = 3, XMax As Single = 5, CampX, CampDepth As Integer
            Dim Depths() As Single = Nothing, Values() As Short = Nothing
            Dm.GetBscan(1, 2, XMin, XMax, 0, 10, CampX, CampDepth, Depths, Values)
            Assert.Contains(Values, Function(V) Math.Abs(V) > 1000)
        Finally
            Dm.SetProcessingParameter("HH 600 SOIL_SAMPLE T")
        End Try
    End Sub

    <Fact>
    Public Sub DetectionAtTheTraceDepthIsStoredAndThreeSwathsReadBack()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(9, Zone)
        Try
            ' MAX_DEPTH stays at its default, the trace's depth (2 m)
            Dm.SetProcessingParameter("AUTOMATIC DETECTION ON")
            Dm.SetProcessingParameter("HH 600 DETECTION F 0.5 1 100 3")
            Dm.EnableInternalPositioning(True)
            For IdSwath As Integer = 1 To 3
                ' Each call records a new swath of 100 sweeps over 9 channels, with automatic
                ' detection on.
                Assert.Equal(100, RecordSwath(Dm, 9, NSamples, 100, False))
            Next
        Finally
            Dm.SetProcessingParameter("AUTOMATIC DETECTION OFF")
        End Try
        Dim XMin, XMax As Single, CampX, CampDepth As Integer
        Dim Depths() As Single = Nothing, Values() As Short = Nothing
        For IdSwath As Integer = 1 To 3
            Dm.SelectSwath(IdSwath)
            XMin = 1 : XMax = 3
            ' Each of the three swaths is selected in turn and must read back its own stored
            ' trace.
            Dm.GetBscan(2, 1, XMin, XMax, 0, 10, CampX, CampDepth, Depths, Values)
            Assert.Equal(NSamples, CampDepth)
            ' The index skips ten traces of CampDepth values to reach sample 9 of the next trace.
            Assert.Equal(20000S, Values(CampDepth * 10 + 9))
        Next
        ' the detection data: one value a layer
        XMin = 0 : XMax = 10
        Dm.GetBscan(1, 4, XMin, XMax, 0, 10, CampX, CampDepth, Depths, Values)
        ' With MAX_DEPTH at its default, the detection data has 20 layers.
        Assert.Equal(20, CampDepth)
    End Sub

End Class
