' Builds the migration mask and depth-dependent channel blend weights from module state that Init
' fills from the first channel: YTimeCell, NSamples and StandardPropVel. SetFusionProfile copies a
' 1-based depth/coefficient table, then calls UpdateFusionProfile. That routine turns each
' sample's two-way time into depth, interpolates the first-channel weight, and stores its
' complement for the second channel. Init sizes CFusion1 and CFusion2, so it must run before a
' profile is set.
Partial Module MyVar

    'Migration mask parameters
    Public StandardPropVel As Single = 1.0E+08 'Soil relative permittivity 9 at 800 MHz
    Public Detection_T_Cluster_Enabled As Boolean = True 'compute T cluster only when requested(false) or always (true)
    Public Detection_T_PipeSynth_Enabled As Boolean = True 'Enables Pipe_Synthesis of T mask
    Public Detection_L_Cluster_Enabled As Boolean = True
    Public Detection_L_Track_Init As Single = 1.0
    Public Detection_L_Track_Loss As Single = 1.0
    Public Detection_Min_DX_Track As Integer = 32
    Public Detection_Min_DY_Track As Integer = 4
    Public Detection_Output_Enabled As Boolean = False
    Public Detection_L_Optimize_Threshold As Boolean = True
    Public Detection_Max__points_L_Pipe = 256

    'Used to compute migration arcs
#Region "Migration arc Sub"

    Private YTimeCell As Single
    Private HAntenna As Single
    Private NSamples As Integer

    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Int32, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)
    Private Declare Sub SetMigrParameters Lib "GredProcesKernelF6_new.DLL" (ByRef HAntenna As Single, ByRef Epsi As Single)

    Public Sub UpdateMigrationMask()

        Dim HP As Single
        ' Depth spanned by one time cell, halved for the two-way path; YTimeCell 1E-10 with
        ' velocity 1E+08 gives HP 0.005.
        HP = YTimeCell * StandardPropVel / 2

        ' Squared ratio of 3E+08 to the propagation velocity, e.g. 3E+08 / 1E+08 = 3, squared to
        ' 9.
        Dim EpsiQuad As Single = (300000000.0! / StandardPropVel) ^ 2
        If HAntenna > (0.01) Then SetMigrParameters(HAntenna, EpsiQuad)

        ComputeMask(256, 1, NSamples, 0!, StandardPropVel, 0.01!, HP, YTimeCell, 0!, 0!, 0!, 0!)

    End Sub

#End Region

    Public FusionCamp As Integer
    Public FusionDepthProfile() As Single
    Public CoeffFirstChannel() As Single
    Public CFusion1() As Single
    Public CFusion2() As Single

    'Profiles for re-configuration of a single channel 
    Public Sub SetFusionProfile(Camp As Integer, Depth() As Single, CoeffChannel1() As Single)
        Dim i As Integer

        ' A Camp below 1 leaves the previous profile and weights untouched.
        If Camp >= 1 Then

            ' The extra slot holds a sentinel at depth 100 that repeats the last coefficient, so
            ' deeper samples interpolate flat; Camp 3 fills indexes 1 to 4 and leaves index 0
            ' unused.
            FusionCamp = Camp + 1

            ReDim FusionDepthProfile(FusionCamp)
            ReDim CoeffFirstChannel(FusionCamp)

            For i = 1 To Camp
                FusionDepthProfile(i) = Depth(i)
                CoeffFirstChannel(i) = CoeffChannel1(i)
            Next
            FusionDepthProfile(FusionCamp) = 100.0! 'to assure interpolation 
            CoeffFirstChannel(FusionCamp) = CoeffChannel1(Camp)

            UpdateFusionProfile()
        End If
    End Sub

    Public Sub UpdateFusionProfile()
        Dim iT As Integer
        Dim Zi As Single

        ' Until a profile is set FusionCamp is 0, so Init's 0.5 weights stay.
        If FusionCamp > 1 Then
            For iT = 1 To NSamples
                Zi = (iT - 1) * YTimeCell * StandardPropVel / 2
                CFusion1(iT) = LinearInterpolation(FusionCamp, FusionDepthProfile, CoeffFirstChannel, Zi)
                CFusion2(iT) = 1.0! - CFusion1(iT)
            Next
        End If

    End Sub

End Module
