''' <summary>
''' Binds a ProcessSettings object to a page of on/off toggle buttons and numeric text boxes.
''' ShowSettings pushes the settings into the controls, and ApplySettings reads them back,
''' validating each enabled field before writing it. Each toggle keeps its state as the string
''' "TRUE" or "FALSE" in its Tag. Every SetButtonStatus call recomputes the Enabled state of all
''' titles, labels and text boxes from those Tags, so a field can be edited only while its stage is
''' on. The maximum depth is held in the shared MaxDepth variable, not in ProcessSettings, and is
''' mirrored between two text boxes.
''' </summary>
Friend Class ACQ_ProcessSettingPage
    ''' <summary>
    ''' Prefixed to every validation message so the user can tell which array's page raised it.
    ''' </summary>
    Public ArrayName As String = ""

    Public Sub ShowSettings(ByVal ProcessSettings As ProcessSettings)

        ' Each call also refreshes the Enabled state of every dependent control. After the last
        ' call, all controls match the final toggle states.
        SetButtonStatus(ProcessSettings.EnabledFIRY, Button1_TimedomainBPfilter)
        SetButtonStatus(ProcessSettings.EnabledSoilSample, Button2_SoilCalibration)
        SetButtonStatus(ProcessSettings.EnabledBackGroundRemoval, Button3_BackgroundRemoval)
        SetButtonStatus(ProcessSettings.EnabledSTC1, Button4_GainSTC)
        SetButtonStatus(ProcessSettings.EnabledMigration, Button5_Migration)
        SetButtonStatus(ProcessSettings.EnabledClearX, Button6_SpaceHPMovingAvg)
        SetButtonStatus(ProcessSettings.EnabledSTC2, Button7_2ndGainSTC)
        SetButtonStatus(ProcessSettings.EnabledMigrationT, Button8_CrossMigration)
        SetButtonStatus(ProcessSettings.EnabledClearT, Button9_CrossSpaceHPAvg)
        SetButtonStatus(ProcessSettings.EnabledSTCT, Button10_CrossGainSTC)
        SetButtonStatus(ProcessSettings.EnabledDetection, Button11_Synthesis)

        ' Frequencies are stored in Hz but shown in MHz, so a stored 200000000 appears as 200.
        TextFreqMin.Text = LimitedText(3, ProcessSettings.FirYFreqMin * 0.000001)
        TextFreqMax.Text = LimitedText(3, ProcessSettings.FirYFreqMax * 0.000001)
        ' Both depth boxes show the same shared value. ApplySettings writes it back to MaxDepth,
        ' not to ProcessSettings.
        TextMaxDepth.Text = LimitedText(3, MaxDepth)
        TextMaxDepthT.Text = LimitedText(3, MaxDepth)
        TextClearXwindow.Text = LimitedText(3, ProcessSettings.Wnd_ClearX)
        ' The depth step is a fixed display value. It is never read back.
        TextDepthStep.Text = LimitedText(3, 0.5)
        TextDepthStep.ReadOnly = True
        TextThreshold.Text = LimitedText(3, ProcessSettings.DetectionThreshold_dB)

    End Sub

    ''' <summary>
    ''' Returns False on the first invalid enabled field, after showing a message. Fields written
    ''' before that failure, including all the toggles, keep their new values. Disabled fields are
    ''' skipped and their stored values stay unchanged.
    ''' </summary>
    Public Function ApplySettings(ByRef ProcessSettings As ProcessSettings) As Boolean

        Dim Answ As Boolean = True

        ' Toggle states are copied unconditionally, before any validation, so they are saved even
        ' when a numeric field later fails.
        GetButtonStatus(ProcessSettings.EnabledFIRY, Button1_TimedomainBPfilter)
        GetButtonStatus(ProcessSettings.EnabledSoilSample, Button2_SoilCalibration)
        GetButtonStatus(ProcessSettings.EnabledBackGroundRemoval, Button3_BackgroundRemoval)
        GetButtonStatus(ProcessSettings.EnabledSTC1, Button4_GainSTC)
        GetButtonStatus(ProcessSettings.EnabledMigration, Button5_Migration)
        GetButtonStatus(ProcessSettings.EnabledClearX, Button6_SpaceHPMovingAvg)
        GetButtonStatus(ProcessSettings.EnabledSTC2, Button7_2ndGainSTC)
        GetButtonStatus(ProcessSettings.EnabledMigrationT, Button8_CrossMigration)
        GetButtonStatus(ProcessSettings.EnabledClearT, Button9_CrossSpaceHPAvg)
        GetButtonStatus(ProcessSettings.EnabledSTCT, Button10_CrossGainSTC)
        GetButtonStatus(ProcessSettings.EnabledDetection, Button11_Synthesis)

        ' TextFreqMin is enabled only while the band-pass toggle is on, so this block validates
        ' both frequency boxes together.
        If TextFreqMin.Enabled Then
            If ValidText(TextFreqMin.Text, LabelTitle_1.Text + " " + Label_TimeDomainBP_Filter_1.Text) = False Then Answ = False : GoTo L0
            If ValidText(TextFreqMax.Text, LabelTitle_1.Text + " " + Label_TimeDomainBP_Filter_3.Text) = False Then Answ = False : GoTo L0
            ' ValidText only proves the text converts to a number. The range checks here and below
            ' use Val on the same text.
            If Val(TextFreqMin.Text) < 10.0 Or Val(TextFreqMin.Text) > 5000.0 Then
                Answ = False
                MsgBox(ArrayName + ": Low Cut must be a number between " + LimitedText(2, 10.0!) + " and " + LimitedText(2, 5000.0!) + " MHz", MsgBoxStyle.Exclamation)
                GoTo L0
            End If
            If Val(TextFreqMax.Text) < 10.0 Or Val(TextFreqMax.Text) > 5000.0 Then
                Answ = False
                MsgBox(ArrayName + ": High Cut must be a number between " + LimitedText(2, 10.0!) + " and " + LimitedText(2, 5000.0!) + " MHz", MsgBoxStyle.Exclamation)
                GoTo L0
            End If
            ' Low cut must be strictly below high cut. For example, 100 and 800 MHz are stored as
            ' 100000000 and 800000000 Hz, while equal values are rejected.
            If Val(TextFreqMin.Text) < Val(TextFreqMax.Text) Then
                If TextFreqMin.Enabled Then ProcessSettings.FirYFreqMin = Val(TextFreqMin.Text) * 1000000.0
                If TextFreqMax.Enabled Then ProcessSettings.FirYFreqMax = Val(TextFreqMax.Text) * 1000000.0
            Else
                Answ = False
                MsgBox(ArrayName + ": freq.max must be grater than freq.min", MsgBoxStyle.Exclamation)
                GoTo L0
            End If
        End If

        ' The range 0 to 10 is inclusive at both ends.
        If TextMaxDepth.Enabled Then
            If ValidText(TextMaxDepth.Text, LabelTitle_5.Text + " " + Label_Migration_1.Text) = False Then Answ = False : GoTo L0
            If Val(TextMaxDepth.Text) < 0.0 Or Val(TextMaxDepth.Text) > 10.0 Then
                Answ = False
                MsgBox(ArrayName + ": depth.max must be a positive number smaller than " + LimitedText(2, 10.0!), MsgBoxStyle.Exclamation)
                GoTo L0
            Else
                MaxDepth = Val(TextMaxDepth.Text)
            End If
        End If

        ' The cross-migration box is consulted only when the migration box is disabled. Because
        ' the TextChanged handlers keep both boxes identical, reading either one gives the same
        ' value.
        If TextMaxDepthT.Enabled And Not TextMaxDepth.Enabled Then
            If ValidText(TextMaxDepthT.Text, LabelTitle_8.Text + " " + Label_MaxDepth_1.Text) = False Then Answ = False : GoTo L0
            If Val(TextMaxDepthT.Text) < 0.0 Or Val(TextMaxDepthT.Text) > 10.0 Then
                Answ = False
                MsgBox(ArrayName + ": depth.max must be a positive number smaller than " + LimitedText(2, 10.0!), MsgBoxStyle.Exclamation)
                GoTo L0
            Else
                MaxDepth = Val(TextMaxDepthT.Text)
            End If
        End If

        If TextClearXwindow.Enabled Then
            If ValidText(TextClearXwindow.Text, LabelTitle_6.Text + " " + Label_ClearX_1.Text) = False Then Answ = False : GoTo L0
            ' Only negative widths are rejected, so a width of 0 is accepted.
            If Val(TextClearXwindow.Text) < 0.0 Then
                Answ = False
                MsgBox(ArrayName + ": " + LabelTitle_6.Text + ",window width must be a positive number!", MsgBoxStyle.Exclamation)
                GoTo L0
            Else
                If TextClearXwindow.Enabled Then ProcessSettings.Wnd_ClearX = Val(TextClearXwindow.Text)
            End If
        End If

        If TextThreshold.Enabled Then
            If ValidText(TextThreshold.Text, LabelTitle_11.Text + " " + Label_Synth_3.Text) = False Then Answ = False : GoTo L0
            ' Inclusive range of -10 to 40 dB. For example, 40 is stored and 40.5 is rejected.
            If Val(TextThreshold.Text) < -10.0 Or Val(TextThreshold.Text) > 40.0 Then
                Answ = False
                MsgBox(ArrayName + ": Threshold must be a number between " + LimitedText(2, -10.0!) + " and " + LimitedText(2, 40.0!) + " dB", MsgBoxStyle.Exclamation)
                GoTo L0
            Else
                ProcessSettings.DetectionThreshold_dB = Val(TextThreshold.Text)
            End If
        End If

L0:
        Return Answ
    End Function

    ''' <summary>
    ''' Succeeds if CSng can convert the text. A conversion error jumps to L0, which reports the
    ''' field by Name and returns False.
    ''' </summary>
    Public Function ValidText(ByVal Str As String, ByVal Name As String) As Boolean
        On Error GoTo L0
        ValidText = True
        Dim Value As Single = CSng(Str)
        Exit Function
L0:
        ValidText = False
        MsgBox(ArrayName + ": Invalid " + Name, MsgBoxStyle.Exclamation)
    End Function

    ''' <summary>
    ''' Reads the current state back from the Tag string through CBool, inverts it, and reapplies
    ''' it, which also refreshes all dependent controls.
    ''' </summary>
    Private Sub ChangeButtonStatus(ByRef Button As Button)
        Dim Active As Boolean = CBool(Button.Tag)
        Active = Not Active
        SetButtonStatus(Active, Button)
    End Sub

    ''' <summary>
    ''' The Tag holds "TRUE" or "FALSE", which both ChangeButtonStatus and GetButtonStatus convert
    ''' back to Boolean.
    ''' </summary>
    Private Sub SetButtonStatus(ByVal Active As Boolean, ByRef Button As Button)
        Button.Tag = UCase(CStr(Active)) 'Status
        If Active Then
            Button.BackgroundImage = My.Resources.accensione_on3
        Else
            Button.BackgroundImage = My.Resources.accensione_off
        End If
        ' A property passed ByRef is written back after the call, so each line sets the control's
        ' Enabled flag from the given button's Tag. Every group is refreshed on every toggle,
        ' whichever button changed.
        GetButtonStatus(LabelTitle_1.Enabled, Button1_TimedomainBPfilter) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_2.Enabled, Button2_SoilCalibration) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_3.Enabled, Button3_BackgroundRemoval) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_4.Enabled, Button4_GainSTC) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_5.Enabled, Button5_Migration) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_6.Enabled, Button6_SpaceHPMovingAvg) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_7.Enabled, Button7_2ndGainSTC) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_8.Enabled, Button8_CrossMigration) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_9.Enabled, Button9_CrossSpaceHPAvg) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_10.Enabled, Button10_CrossGainSTC) 'abilita la relativa settings page
        GetButtonStatus(LabelTitle_11.Enabled, Button11_Synthesis)

        'set Enabled status
        GetButtonStatus(TextFreqMin.Enabled, Button1_TimedomainBPfilter)
        ' The band-pass text boxes and their labels follow toggle 1. ApplySettings relies on
        ' TextFreqMin.Enabled matching that toggle.
        GetButtonStatus(TextFreqMax.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_1.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_2.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_3.Enabled, Button1_TimedomainBPfilter)
        GetButtonStatus(Label_TimeDomainBP_Filter_4.Enabled, Button1_TimedomainBPfilter)

        ' The migration depth box follows toggle 5 and the cross-migration box follows toggle 8.
        ' ApplySettings uses these flags to choose which box supplies MaxDepth.
        GetButtonStatus(TextMaxDepth.Enabled, Button5_Migration)
        GetButtonStatus(Label_Migration_1.Enabled, Button5_Migration)
        GetButtonStatus(Label_Migration_2.Enabled, Button5_Migration)

        ' The window width box follows toggle 6.
        GetButtonStatus(TextClearXwindow.Enabled, Button6_SpaceHPMovingAvg)
        GetButtonStatus(Label_ClearX_1.Enabled, Button6_SpaceHPMovingAvg)
        GetButtonStatus(Label_ClearX_2.Enabled, Button6_SpaceHPMovingAvg)

        GetButtonStatus(TextMaxDepthT.Enabled, Button8_CrossMigration)
        GetButtonStatus(Label_MaxDepth_1.Enabled, Button8_CrossMigration)
        GetButtonStatus(Label_MaxDepth_2.Enabled, Button8_CrossMigration)

        ' The threshold and depth-step boxes follow the synthesis toggle.
        GetButtonStatus(TextThreshold.Enabled, Button11_Synthesis)
        GetButtonStatus(TextDepthStep.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_1.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_2.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_3.Enabled, Button11_Synthesis)
        GetButtonStatus(Label_Synth_4.Enabled, Button11_Synthesis)
    End Sub

    ''' <summary>
    ''' Used both to copy a toggle into a settings field and, through property write-back, into a
    ''' control's Enabled flag.
    ''' </summary>
    Private Sub GetButtonStatus(ByRef Active As Boolean, ByVal Button As Button)
        Active = CType(Button.Tag, Boolean)
    End Sub

    ''' <summary>
    ''' Each click handler simply flips its own toggle.
    ''' </summary>
    Private Sub Button1_TimedomainBPfilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1_TimedomainBPfilter.Click
        ChangeButtonStatus(Button1_TimedomainBPfilter)
    End Sub

    Private Sub Button2_SoilCalibration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2_SoilCalibration.Click
        ChangeButtonStatus(Button2_SoilCalibration)
    End Sub

    Private Sub Button3_BackgroundRemoval_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3_BackgroundRemoval.Click
        ChangeButtonStatus(Button3_BackgroundRemoval)
    End Sub

    Private Sub Button4_GainSTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4_GainSTC.Click
        ChangeButtonStatus(Button4_GainSTC)
    End Sub

    Private Sub Button5_Migration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5_Migration.Click
        ChangeButtonStatus(Button5_Migration)
    End Sub

    Private Sub Button6_SpaceHPMovingAvg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6_SpaceHPMovingAvg.Click
        ChangeButtonStatus(Button6_SpaceHPMovingAvg)
    End Sub

    Private Sub Button7_2ndGainSTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7_2ndGainSTC.Click
        ChangeButtonStatus(Button7_2ndGainSTC)
    End Sub

    Private Sub Button8_CrossMigration_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8_CrossMigration.Click
        ChangeButtonStatus(Button8_CrossMigration)
    End Sub

    Private Sub Button9_CrossSpaceHPAvg_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9_CrossSpaceHPAvg.Click
        ChangeButtonStatus(Button9_CrossSpaceHPAvg)
    End Sub

    Private Sub Button10_CrossGainSTC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button10_CrossGainSTC.Click
        ChangeButtonStatus(Button10_CrossGainSTC)
    End Sub

    Private Sub Button11_Synthesis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11_Synthesis.Click
        ChangeButtonStatus(Button11_Synthesis)
    End Sub

    ''' <summary>
    ''' Keeps the two depth boxes identical. The echoed assignment sets the same string, which stops
    ''' the handlers from triggering each other again.
    ''' </summary>
    Private Sub TextMaxDepth_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextMaxDepth.TextChanged
        TextMaxDepthT.Text = TextMaxDepth.Text
    End Sub

    ''' <summary>
    ''' Mirror of the handler above, so edits in either box reach the other.
    ''' </summary>
    Private Sub TextMaxDepthT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextMaxDepthT.TextChanged
        TextMaxDepth.Text = TextMaxDepthT.Text
    End Sub

End Class
