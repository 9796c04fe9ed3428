''' <summary>
''' Modal dialog that edits a Hyperbole's per-filter enable and clear switches and its three numeric
''' thresholds. View copies the current values into the controls, shows the form, and writes them
''' back only when Apply closed it. Apply and Cancel both hide the form, which ends ShowDialog, and
''' differ only in the OK flag that View reads afterwards.
''' </summary>
Public Class FormSetFindTopHyperbole
    ''' <summary>
    ''' Set by the button handlers and read by View after ShowDialog returns; closing the form any
    ''' other way leaves it False, so edits are dropped.
    ''' </summary>
    Dim OK As Boolean
    Sub View(ByVal Hyperbole As Hyperbole)
        ' Each oval is filled with its own border colour.
        OvalShape1.BorderColor = Color.Red
        OvalShape1.FillColor = OvalShape1.BorderColor
        OvalShape2.BorderColor = Color.Yellow
        OvalShape2.FillColor = OvalShape2.BorderColor
        OvalShape3.BorderColor = Color.Fuchsia
        OvalShape3.FillColor = OvalShape3.BorderColor
        OvalShape4.BorderColor = Color.Aquamarine
        OvalShape4.FillColor = OvalShape4.BorderColor
        OvalShape5.BorderColor = Color.Blue
        OvalShape5.FillColor = OvalShape5.BorderColor
        TextXThr.Text = LimitedText(3, Hyperbole.XTreshold)
        TextThrLambda.Text = LimitedText(3, Hyperbole.CoeffThresholdLambda)
        TextThrAmplitude.Text = LimitedText(3, Hyperbole.CoeffThresholdAmplitude)

        CheckAmplitudeClear.Checked = Hyperbole.ClearAfter_FilteringTheAmplitude
        CheckAmplitudeFilter.Checked = Hyperbole.Enabled_FilteringTheAmplitude
        CheckSpikeClear.Checked = Hyperbole.ClearAfter_FilteringTheSpikes
        CheckSpikeFilter.Checked = Hyperbole.Enabled_FilteringTheSpikes
        CheckDerivateClear.Checked = Hyperbole.ClearAfter_FilteringTheDerivate
        CheckDerivateFilter.Checked = Hyperbole.Enabled_FilteringTheDerivate
        CheckPhaseClear.Checked = Hyperbole.ClearAfter_FilteringThePhase
        CheckPhaseFilter.Checked = Hyperbole.Enabled_FilteringThePhase
        CheckDepthClear.Checked = Hyperbole.ClearAfter_FilteringTheDepth
        CheckDepthFilter.Checked = Hyperbole.Enabled_FilteringTheDepth

        ' Reset before showing so that an Apply from an earlier call does not carry over.
        OK = False
        ' Blocks until a handler hides the form.
        ShowDialog()
        If OK Then
            Hyperbole.ClearAfter_FilteringTheAmplitude = CheckAmplitudeClear.Checked
            Hyperbole.Enabled_FilteringTheAmplitude = CheckAmplitudeFilter.Checked
            Hyperbole.ClearAfter_FilteringTheSpikes = CheckSpikeClear.Checked
            Hyperbole.Enabled_FilteringTheSpikes = CheckSpikeFilter.Checked
            Hyperbole.ClearAfter_FilteringTheDerivate = CheckDerivateClear.Checked
            Hyperbole.Enabled_FilteringTheDerivate = CheckDerivateFilter.Checked
            Hyperbole.ClearAfter_FilteringThePhase = CheckPhaseClear.Checked
            Hyperbole.Enabled_FilteringThePhase = CheckPhaseFilter.Checked
            Hyperbole.ClearAfter_FilteringTheDepth = CheckDepthClear.Checked
            Hyperbole.Enabled_FilteringTheDepth = CheckDepthFilter.Checked
            ' Val reads only the leading number: "12abc" gives 12, and text that does not start
            ' with a number gives 0, which is stored as is.
            Hyperbole.XTreshold = Val(TextXThr.Text)
            Hyperbole.CoeffThresholdLambda = Val(TextThrLambda.Text)
            Hyperbole.CoeffThresholdAmplitude = Val(TextThrAmplitude.Text)
        End If
    End Sub

    Private Sub CommandApply_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommandApply.Click
        OK = True
        ' Hiding a modal form ends ShowDialog, so control returns to View.
        Visible = False
    End Sub

    Private Sub CommandCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles CommandCancel.Click
        ' The settings are left unchanged because View sees OK as False.
        OK = False
        Visible = False
    End Sub
End Class
