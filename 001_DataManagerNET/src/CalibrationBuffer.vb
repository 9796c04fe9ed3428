''' <summary>
''' Keeps one channel's calibration results: ground-sample time and index, plus per-sample mean,
''' power and STC arrays of MyCamp+1 elements. SetValues stores copies of the caller's arrays and
''' GetValues copies them back into arrays the caller has already sized. InitFromChannel sets up the
''' processing settings and sample timing from a channel configuration, but it allocates only
''' MyMeanValue, so GetValues needs a prior SetValues.
''' </summary>
Friend Class CalibrationBuffer       'Buffer to memorize the results for the Traces Calibration procedure
    Public IdChannel As Integer

    Private MyCamp As Integer        'Camp of processed Traces
    Private YTimeCell As Single      'Time Cell of processed traces
    Private NumSweeps As Integer = 0     'Number of sweeps
    Private MyTSoilSample As Single  'Time value of Ground Sample
    Private MyIndexYOffset As Integer    'Sample of Ground Sample
    Public MyMeanValue() As Single    'Mean Value Of MeanValue array
    Private MyMeanPower() As Single   'Values for Functional processing
    Private MySTC() As Single
    Private MyMeanPower2() As Single   'Efseguo memoria dopo questa
    Private MySTC2() As Single


    Private ProcessSettings As ProcessSettings
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Int16, ByRef Value As Single)
    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub OverSampling Lib "GredProcesKernelF6_new.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub ShiftSoilcalibration Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Value As Single)
    Public Sub New()
        ProcessSettings = New ProcessSettings
    End Sub

    ''' <summary>
    ''' Each input array must hold at least Camp+1 elements. Values 1 to Camp are copied into new
    ''' arrays, so later changes by the caller do not affect the stored results.
    ''' </summary>
    Public Sub SetValues(ByVal TSoilSample As Single, ByVal IndexYOffset As Integer, ByVal Camp As Integer, ByVal MeanValue() As Single, ByVal MeanPower() As Single, ByVal STC() As Single, ByVal MeanPower2() As Single, ByVal STC2() As Single)
        Dim I As Integer
        MyTSoilSample = TSoilSample
        MyIndexYOffset = IndexYOffset
        MyCamp = Camp
        ReDim MyMeanValue(MyCamp)
        ReDim MyMeanPower(MyCamp)
        ReDim MySTC(MyCamp)
        ReDim MyMeanPower2(MyCamp)
        ReDim MySTC2(MyCamp)

        For I = 1 To MyCamp
            MyMeanValue(I) = MeanValue(I)
            MyMeanPower(I) = MeanPower(I)
            MySTC(I) = STC(I)
            MyMeanPower2(I) = MeanPower2(I)
            MySTC2(I) = STC2(I)
        Next I

    End Sub
    Public Sub GetValues(ByRef TSoilSample As Single, ByRef IndexYOffset As Integer, ByRef MeanValue() As Single, ByRef MeanPower() As Single, ByRef STC() As Single, ByRef MeanPower2() As Single, ByRef STC2() As Single)
        Dim I As Integer
        TSoilSample = MyTSoilSample
        IndexYOffset = MyIndexYOffset
        ' Copies values 1 to MyCamp into the caller's arrays, which must already hold at least
        ' MyCamp+1 elements.
        For I = 1 To MyCamp
            MeanValue(I) = MyMeanValue(I)
            MeanPower(I) = MyMeanPower(I)
            STC(I) = MySTC(I)
            MeanPower2(I) = MyMeanPower2(I)
            STC2(I) = MySTC2(I)
        Next I
    End Sub
    Public Sub InitFromChannel(ByVal Channel As GPRConfigurationNET.GPR_SYSTEM_Channel)
        ProcessSettings.Init(Channel.Freq_MHz, Channel.Polarization, Channel.XCell)
        IdChannel = Channel.Id
        MyCamp = Channel.NSamples
        ' Converts the range from nanoseconds to seconds per sample. Example: Range_ns 50 with 512
        ' samples gives about 9.77E-11 s.
        YTimeCell = Channel.Range_ns / MyCamp * 0.000000001
        ReDim MyMeanValue(MyCamp)
    End Sub

End Class
