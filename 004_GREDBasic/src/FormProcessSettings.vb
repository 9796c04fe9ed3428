''' <summary>
''' Edits a GRED_Basic.ProcessSettings in a modal dialog. View copies each setting into the
''' controls, including a private copy of the STC user points and 17 Y and 17 X tap boxes built at
''' run time. It then waits in ShowDialog until Apply or Cancel hides the form. On Apply, ValidData
''' must pass before Ok is set, and only then does View write the controls back into the caller's
''' settings. PictureStcUD lets the user draw the STC curve by clicking: MouseUp turns pixels into
''' depth and dB, and Paint draws the grid and the polyline.
''' </summary>
Public Class FormProcessSettings
    ''' <summary>
    ''' Set to True only by Apply after ValidData passes; View returns it and writes settings back
    ''' only when it is True.
    ''' </summary>
    Private Ok As Boolean
    ''' <summary>
    ''' Working copy of the STC points that clicks edit; it reaches the caller's settings only on
    ''' Apply, and MouseUp keeps it ordered by increasing Xp.
    ''' </summary>
    Private MyStcUDPoints As New Collection
    Private MyBscan As BScan_Basic_Functions
    ''' <summary>
    ''' Filled by InitUDFilters with 17 editable boxes; item k holds tap k-1 of TapsY (XTaps
    ''' likewise for TapsX).
    ''' </summary>
    Private YTaps As New Collection
    Private XTaps As New Collection

    ''' <summary>
    ''' Plot margins in pixels: XLeft is the strip left of the plot for dB labels, YTop the strip
    ''' below it for depth labels; YBottom is overwritten by every Paint as height minus YTop.
    ''' </summary>
    Private XLeft As Single = 50
    Private XRight As Single = 0
    Private YTop As Single = 50
    Private YBottom As Single = 200
    ''' <summary>
    ''' Map pixels to values: x runs from 0 to DepthMax, y from ValueMin_dB at the bottom to
    ''' ValueMax_dB at the top, a 100 dB span.
    ''' </summary>
    Private DepthMax As Single = 5
    Private ValueMax_dB As Single = 80
    Private ValueMin_dB = -20


    ''' <summary>
    ''' Sets the translated captions that do not depend on the unit system; labels that carry NEW_*
    ''' unit suffixes are set in View each time the dialog opens.
    ''' </summary>
    Private Sub FormProcessSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        GroupTSoilSample.Text = Interpreter.Keys(49)
        CheckAutomaticSoilSample.Text = Interpreter.Keys(50)
        LabelTSoilSample.Text = Interpreter.Keys(5) + Interpreter.KEY_ns
        GroupFirY.Text = Interpreter.Keys(51)
        LabelFirYMin.Text = Interpreter.Keys(6) + Interpreter.KEY_MHz
        LabelFirYMax.Text = Interpreter.Keys(7) + Interpreter.KEY_MHz
        GroupNotch.Text = Interpreter.Keys(52)
        Label5.Text = Interpreter.Keys(6) + Interpreter.KEY_MHz
        Label2.Text = Interpreter.Keys(7) + Interpreter.KEY_MHz
        GroupFirX.Text = Interpreter.Keys(53)
        GroupBCkRemoval.Text = Interpreter.Keys(56)
        GroupMigrationTD.Text = Interpreter.Keys(61)
        LabelVp.Text = Interpreter.Keys(63)
        ' Stays hidden until CheckAntennaHeight is ticked, but ValidData still checks its text.
        TextHAntenna.Visible = False
        GroupSTC.Text = Interpreter.Keys(64)
        GroupXUD.Text = Interpreter.Keys(67)
        LabelYUDValues.Text = Interpreter.Keys(57)
        LabelIndex.Text = Interpreter.Keys(58)
        LabelXUDValues.Text = Interpreter.Keys(59)

        CommandApply.Text = Interpreter.Keys(2)
        CommandCancel.Text = Interpreter.Keys(1)

    End Sub
    ''' <summary>
    ''' Fills the controls from ProcessSettings, blocks in ShowDialog, and on Apply writes the
    ''' edited values back through the ByRef argument; returns whether Apply was used.
    ''' </summary>
    Public Function View(ByRef ProcessSettings As GRED_Basic.ProcessSettings, ByVal Bscan As GRED_Basic.BScan_Basic_Functions) As Boolean
        Dim i As Integer
        Dim CopyOfStcUDPoint() As SinglePoint
        Dim VpTemp As Single
        ' A Static local in an instance method lasts as long as this form, so the tap boxes are
        ' created once even though View runs on every opening.
        Static initialized As Boolean = False

        If Not initialized Then
            InitUDFilters()
            initialized = True
        End If

        ' Reset so that closing the dialog without Apply returns False, even after an earlier
        ' Apply.
        Ok = False

        ' Kept for its YCell, which MouseUp uses to turn a clicked depth into a sample index.
        MyBscan = Bscan

        TextTSoilSample.Text = LimitedText(2, ProcessSettings.TSoilSample_nsec)
        CheckAutomaticSoilSample.Checked = ProcessSettings.AutomaticSoilSample
        TextTSoilSample.Visible = Not CheckAutomaticSoilSample.Checked
        LabelTSoilSample.Visible = Not CheckAutomaticSoilSample.Checked
        TextFirYFreqMin.Text = LimitedText(2, ProcessSettings.FirYFreqMin_MHz)
        TextFirYFreqMax.Text = LimitedText(2, ProcessSettings.FirYFreqMax_MHz)
        TextNotchFreqMin.Text = LimitedText(2, ProcessSettings.NotchFreqMin_MHz)
        TextNotchFreqMax.Text = LimitedText(2, ProcessSettings.NotchFreqMax_MHz)
        TextFirXXMin.Text = ConvXToNewSTND(2, ProcessSettings.FirXXMin)
        TextFirXXMax.Text = ConvXToNewSTND(2, ProcessSettings.FirXXMax)

        Label4.Text = Interpreter.Keys(125) + NEW_X_AXIS
        Label3.Text = Interpreter.Keys(126) + NEW_X_AXIS

        LabelClearXDepthMin.Text = Interpreter.Keys(8) + NEW_DEPTH_AXIS
        LabelClearXDepthMax.Text = Interpreter.Keys(9) + NEW_DEPTH_AXIS
        LabelClearXWnd.Text = Interpreter.Keys(60) + NEW_X_AXIS
        CheckClearX.Checked = ProcessSettings.ClearXWndEnabled
        TextClearXDepthMin.Text = ConvDepthToNewSTND(2, ProcessSettings.ClearXDepthMin)
        TextClearXDepthMax.Text = ConvDepthToNewSTND(2, ProcessSettings.ClearXDepthMax)
        TextClearXWnd.Text = ConvXToNewSTND(2, ProcessSettings.ClearXWnd)
        TextClearXWnd.Visible = CheckClearX.Checked

        LabelStcLinXStep.Text = Interpreter.Keys(65) + NEW_X_AXIS
        LabelStcSmoothXStep.Text = Interpreter.Keys(66) + NEW_X_AXIS
        TextStcLinXStep.Text = ConvXToNewSTND(2, ProcessSettings.XStep_StcLin)
        TextStcSmoothXStep.Text = ConvXToNewSTND(2, ProcessSettings.XStep_StcSmooth)

        ' Points are copied into new SinglePoint objects so clicks never touch the caller's
        ' collection before Apply; array slot 0 stays unused because Collection items are 1-based,
        ' and CompleteData runs on each copy.
        MyStcUDPoints.Clear()
        ReDim CopyOfStcUDPoint(ProcessSettings.StcUDPoints.Count())
        For i = 1 To ProcessSettings.StcUDPoints.Count()
            CopyOfStcUDPoint(i) = New SinglePoint
            CopyOfStcUDPoint(i).IdSample = CInt(ProcessSettings.StcUDPoints.Item(i).IdSample)
            CopyOfStcUDPoint(i).Value = CSng(ProcessSettings.StcUDPoints.Item(i).Value)
            CopyOfStcUDPoint(i).Depth = CSng(ProcessSettings.StcUDPoints.Item(i).depth)
            CopyOfStcUDPoint(i).Xp = CSng(ProcessSettings.StcUDPoints.Item(i).Xp)
            CopyOfStcUDPoint(i).Yp = CSng(ProcessSettings.StcUDPoints.Item(i).Yp)
            CopyOfStcUDPoint(i).CompleteData()
            MyStcUDPoints.Add(CopyOfStcUDPoint(i))
        Next i

        ComboPropVel.Items.Clear()
        ' 251 entries for 50 to 300 million in steps of one million, so an entry's index equals
        ' its velocity divided by one million, minus 50.
        For i = 50 To 300
            VpTemp = i * 1000000
            ComboPropVel.Items.Add(ConvVelToNewSTND(2, VpTemp))
        Next i
        ' Example: 120,000,000 gives 120 - 50 = index 70; the stored velocity must round to 50–300
        ' million for the index to fall inside the list.
        ComboPropVel.SelectedIndex = CInt(CSng(ProcessSettings.MigrationPropVel / 1000000)) - 50
        Label1.Text = Interpreter.Keys(62) + NEW_VEL_AXIS
        Label6.Text = Interpreter.Keys(352) + NEW_DEPTH_AXIS

        ComboMigrWnd.Items.Clear()
        For i = 1 To 256
            ComboMigrWnd.Items.Add(CStr(i))
        Next i
        ' The list holds windows 1..256, and the index is capped at Count-1. A stored window of
        ' 256 or more therefore shows and saves as 256. A stored 0 gives index -1 (no selection),
        ' which saves back as 0.
        ComboMigrWnd.SelectedIndex = Math.Min(ProcessSettings.MigrationWnd - 1, ComboMigrWnd.Items.Count() - 1)

        TextHAntenna.Text = ConvDepthToNewSTND(2, ProcessSettings.HAntenna)

        ' Boxes 1..17 of each collection show tap arrays 0..16.
        For i = 0 To 16
            YTaps.Item(i + 1).text = CStr(ProcessSettings.TapsY(i))
            XTaps.Item(i + 1).text = CStr(ProcessSettings.TapsX(i))
        Next i

        ' Returns when Apply or Cancel hides the form or the user closes it; Ok tells which.
        Me.ShowDialog()

        View = Ok

        If (Ok) Then
            ProcessSettings.AutomaticSoilSample = CheckAutomaticSoilSample.Checked
            ' The manual time is saved only when automatic sampling is off; otherwise the previous
            ' value is kept.
            If Not ProcessSettings.AutomaticSoilSample Then
                ProcessSettings.TSoilSample_nsec = Val(TextTSoilSample.Text)
            End If
            ProcessSettings.FirYFreqMin_MHz = Val(TextFirYFreqMin.Text)
            ProcessSettings.FirYFreqMax_MHz = Val(TextFirYFreqMax.Text)
            ProcessSettings.NotchFreqMin_MHz = Val(TextNotchFreqMin.Text)
            ProcessSettings.NotchFreqMax_MHz = Val(TextNotchFreqMax.Text)
            ProcessSettings.FirXXMin = CSng(ConvNewSTNDToX(TextFirXXMin.Text))
            ProcessSettings.FirXXMax = CSng(ConvNewSTNDToX(TextFirXXMax.Text))

            ProcessSettings.ClearXDepthMin = CSng(ConvNewSTNDToDepth(TextClearXDepthMin.Text))
            ProcessSettings.ClearXDepthMax = CSng(ConvNewSTNDToDepth(TextClearXDepthMax.Text))
            ProcessSettings.ClearXWndEnabled = CheckClearX.Checked()
            ' The window width is saved only while the option is enabled, so a disabled option
            ' keeps the earlier width.
            If (ProcessSettings.ClearXWndEnabled) Then
                ProcessSettings.ClearXWnd = CSng(ConvNewSTNDToX(TextClearXWnd.Text))
            End If
            ProcessSettings.XStep_StcLin = CSng(ConvNewSTNDToX(TextStcLinXStep.Text))
            ProcessSettings.XStep_StcSmooth = CSng(ConvNewSTNDToX(TextStcSmoothXStep.Text))

            ' The caller's points are replaced by new copies of the edited ones, in the same
            ' order.
            ProcessSettings.StcUDPoints.Clear()
            ReDim CopyOfStcUDPoint(MyStcUDPoints.Count())
            For i = 1 To MyStcUDPoints.Count()
                CopyOfStcUDPoint(i) = New SinglePoint
                CopyOfStcUDPoint(i).IdSample = CInt(MyStcUDPoints.Item(i).IdSample())
                CopyOfStcUDPoint(i).Value = CSng(MyStcUDPoints.Item(i).Value())
                CopyOfStcUDPoint(i).Xp = CSng(MyStcUDPoints.Item(i).Xp)
                CopyOfStcUDPoint(i).Yp = CSng(MyStcUDPoints.Item(i).Yp)
                CopyOfStcUDPoint(i).Depth = CSng(MyStcUDPoints.Item(i).Depth)
                ProcessSettings.StcUDPoints.Add(CopyOfStcUDPoint(i))
            Next i

            ' Reverses the mappings used on entry: index 0 is window 1, and index 70 is 70,000,000
            ' + 50,000,000 = 120,000,000.
            ProcessSettings.MigrationWnd = ComboMigrWnd.SelectedIndex + 1
            ProcessSettings.MigrationPropVel = (ComboPropVel.SelectedIndex + 50) * 1000000

            ProcessSettings.HAntenna = CSng(ConvNewSTNDToDepth(TextHAntenna.Text))

            For i = 0 To 16
                ' ValidData already made sure each box converts with CInt before this runs.
                ProcessSettings.TapsY(i) = CInt(Val(YTaps.Item(i + 1).text))
                ProcessSettings.TapsX(i) = CInt(Val(XTaps.Item(i + 1).text))
            Next i

        End If
    End Function
    ''' <summary>
    ''' Builds a 17-column grid inside GroupXUD: row 1 holds the Y taps, row 2 the read-only offsets
    ''' -8..8, row 3 the X taps, each aligned with its row label.
    ''' </summary>
    Private Sub InitUDFilters()
        Dim i As Integer
        Dim j As Integer
        Dim MyFirTextBox As TextBox

        YTaps.Clear()

        For i = 0 To 16
            For j = 1 To 3
                MyFirTextBox = New TextBox()
                Select Case j
                    Case 1
                        MyFirTextBox.Top = LabelYUDValues.Top()
                        YTaps.Add(MyFirTextBox)
                        ' Colour marks the side of the centre tap: columns 0–7 pink, centre column
                        ' 8 yellow, 9–16 green.
                        If i < 8 Then
                            MyFirTextBox.BackColor = Color.LightPink
                        ElseIf i = 8 Then
                            MyFirTextBox.BackColor = Color.LightYellow
                        Else
                            MyFirTextBox.BackColor = Color.LightGreen
                        End If
                    Case 2
                        MyFirTextBox.Top = LabelIndex.Top
                        MyFirTextBox.ReadOnly = True
                        ' Column i shows offset i-8, so the yellow centre reads 0.
                        MyFirTextBox.Text = CStr(i - 8)
                        MyFirTextBox.BackColor = GroupXUD.BackColor()
                        MyFirTextBox.BorderStyle = BorderStyle.None
                    Case 3
                        MyFirTextBox.Top = LabelXUDValues.Top()
                        XTaps.Add(MyFirTextBox)
                        If i < 8 Then
                            MyFirTextBox.BackColor = Color.LightPink
                        ElseIf i = 8 Then
                            MyFirTextBox.BackColor = Color.LightYellow
                        Else
                            MyFirTextBox.BackColor = Color.LightGreen
                        End If
                End Select
                MyFirTextBox.Parent() = GroupXUD
                ' Columns are 17 px apart on 15 px boxes; for example column 8 starts at 136 +
                ' LabelXUDValues.Right + 3, and the offset row is nudged 4 px further right.
                MyFirTextBox.Left = i * 17 + LabelXUDValues.Right + 3
                If (j = 2) Then
                    MyFirTextBox.Left = MyFirTextBox.Left + 4
                End If
                MyFirTextBox.Width = 15
                MyFirTextBox.Height = 12
                MyFirTextBox.Visible = True
            Next j
        Next i

    End Sub

    Private Sub CheckAutomaticSoilSample_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAutomaticSoilSample.CheckedChanged
        TextTSoilSample.Visible = Not CheckAutomaticSoilSample.Checked
        LabelTSoilSample.Visible = Not CheckAutomaticSoilSample.Checked
    End Sub

    Private Sub CheckClearX_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckClearX.CheckedChanged
        TextClearXWnd.Visible = CheckClearX.Checked()
    End Sub

    ''' <summary>
    ''' A click inside the plot, right of the label strip and above the axis, adds a point and drops
    ''' every existing point at or right of it, so clicking left of the curve cuts it short.
    ''' </summary>
    Private Sub PictureStcUD_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles PictureStcUD.MouseUp
        Dim i As Integer
        Dim Idx As Integer
        Dim MyPoint As SinglePoint
        Dim MyDepth As Single

        If ((e.X > XLeft) And (e.Y < YBottom)) Then
            ' Example: with width 550 and XLeft 50, a click at x=300 gives 250/500*5 = 2.5 depth.
            MyDepth = (e.X - XLeft) / (Me.PictureStcUD.Width() - XLeft) * DepthMax
            ' Depth is turned into a 1-based sample index by dividing by the B-scan cell size and
            ' rounding.
            Idx = CInt(MyDepth / MyBscan.YCell + 1)
            'remove the points at or to the right of the new x position
            For i = MyStcUDPoints.Count() To 1 Step -1
                If (MyStcUDPoints.Item(i).Xp >= e.X) Then
                    MyStcUDPoints.Remove(i)
                End If
            Next i

            ' Appended last, and every point at or beyond e.X was removed, so the collection stays
            ' sorted by Xp for Paint's polyline.
            MyPoint = New SinglePoint
            MyPoint.Depth = MyDepth
            MyPoint.IdSample = Idx
            ' Example: with YBottom 200 a click at y=100 gives 100/200*100 - 20 = 30 dB; the axis
            ' itself is -20 dB.
            MyPoint.Value = CSng(Math.Abs(e.Y - YBottom) / YBottom * (ValueMax_dB - ValueMin_dB) + ValueMin_dB)
            MyPoint.Xp = e.X
            MyPoint.Yp = e.Y

            MyStcUDPoints.Add(MyPoint)

            PictureStcUD.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' Draws the frame, the dotted grid and its labels, the red curve through the stored pixel
    ''' positions, and the rotated dB caption, then disposes of the GDI objects it created.
    ''' </summary>
    Private Sub PictureStcUD_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureStcUD.Paint
        Dim i As Integer
        Dim Depth As Single
        Dim dDepth As Single
        Dim dValue As Single
        Dim MyPenGrid As Pen
        Dim MyPenPoint As Pen
        Dim MyFontGrid As Font
        Dim MyBrushGrid As SolidBrush

        MyFontGrid = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
        MyBrushGrid = New SolidBrush(Color.Blue)

        MyPenGrid = New Pen(Color.Black, 1)
        e.Graphics.DrawRectangle(MyPenGrid, XLeft, 0, Me.PictureStcUD.Width - 1 - XLeft, Me.PictureStcUD.Height - YTop)
        ' MouseUp reads this value, so clicks use the height of the last paint; before the first
        ' paint YBottom is 200.
        YBottom = Me.PictureStcUD.Height - YTop
        MyPenGrid.DashStyle = Drawing2D.DashStyle.Dot
        dDepth = ((PictureStcUD.Width - 1) - XLeft) / 5
        dValue = (YBottom - 0) / 10
        For i = 1 To 4
            e.Graphics.DrawLine(MyPenGrid, XLeft + i * dDepth, 0, XLeft + i * dDepth, YBottom)
            Depth = i
            e.Graphics.DrawString(ConvDepthToNewSTND(2, Depth), MyFontGrid, MyBrushGrid, XLeft + i * dDepth, YBottom + 2)
        Next i
        For i = 1 To 9
            e.Graphics.DrawLine(MyPenGrid, XLeft - 4, YBottom - i * dValue, PictureStcUD.Width - 1, YBottom - i * dValue)
            ' Ten rows of 10 dB starting at ValueMin_dB, so the nine inner lines read -10 to 70.
            e.Graphics.DrawString(CStr(i * 10 + ValueMin_dB), MyFontGrid, MyBrushGrid, XLeft - XLeft / 2, YBottom - i * dValue - 5)
        Next i

        MyPenGrid.DashStyle = Drawing2D.DashStyle.Solid
        MyPenGrid.Color = Color.Red
        ' Joins consecutive points in collection order; a single point draws nothing.
        For i = 2 To MyStcUDPoints.Count()
            e.Graphics.DrawLine(MyPenGrid, MyStcUDPoints.Item(i - 1).Xp, MyStcUDPoints.Item(i - 1).Yp, MyStcUDPoints.Item(i).Xp, MyStcUDPoints.Item(i).Yp)
        Next i

        MyFontGrid.Dispose()
        MyFontGrid = New Font("Microsoft Sans Serif", 8, FontStyle.Regular)
        e.Graphics.DrawString(Interpreter.Keys(68) + NEW_DEPTH_AXIS, MyFontGrid, MyBrushGrid, (PictureStcUD.Width - 1 + XLeft) / 2, YBottom + YTop / 2)

        ' After a -90° rotation, text at x=-170 sits 170 px down the left edge, running upward.
        e.Graphics.RotateTransform(-90)
        e.Graphics.DrawString(Interpreter.Keys(69) + Interpreter.KEY_dB, MyFontGrid, MyBrushGrid, -170, 0)
        MyFontGrid.Dispose()
        MyBrushGrid.Dispose()
        MyPenGrid.Dispose()

    End Sub

    Private Sub CheckAntennaHeight_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckAntennaHeight.CheckedChanged
        TextHAntenna.Visible = CheckAntennaHeight.Checked()
    End Sub

    Private Sub CommandApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandApply.Click
        ' The form stays open with Ok False when validation fails.
        If (ValidData()) Then
            Ok = True
            Me.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Hiding ends ShowDialog; Ok False makes View leave the settings unchanged.
    ''' </summary>
    Private Sub CommandCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandCancel.Click
        Ok = False
        Me.Visible = False
    End Sub

    ''' <summary>
    ''' Checks fields in order and stops at the first bad one. Before each check it focuses the box
    ''' and sets ErrorMessage; any runtime error then jumps to L0, which shows that message.
    ''' </summary>
    Private Function ValidData() As Boolean
        On Error GoTo L0
        Dim ErrorMessage As String
        Dim MyData As Single
        Dim MyMax As Single

        Dim i As Integer
        Dim ErrorFound As Boolean = False
        If Not CheckAutomaticSoilSample.Checked() Then
            TextTSoilSample.Focus()
            ErrorMessage = GroupTSoilSample.Text + Interpreter.Keys(70)
            ' CSng raises an error on empty or non-numeric text, reaching L0 with the format
            ' message; Val then supplies the number for the range test.
            MyData = CSng(TextTSoilSample.Text)
            MyData = Val(TextTSoilSample.Text)
            If (MyData < 0) Then
                ErrorMessage = GroupTSoilSample.Text + Interpreter.Keys(71)
                On Error GoTo L0
                ' Assigning text to a Single raises a cast error on purpose, so a range failure
                ' reaches the same L0 handler with the range message set just above.
                MyData = "p"
            End If
        End If

        TextFirYFreqMin.Focus()
        ErrorMessage = GroupFirY.Text + Interpreter.Keys(72)
        MyData = CSng(TextFirYFreqMin.Text)

        TextFirYFreqMax.Focus()
        ErrorMessage = GroupFirY.Text + Interpreter.Keys(73)
        MyData = CSng(TextFirYFreqMax.Text)

        MyData = Val(TextFirYFreqMin.Text)
        MyMax = Val(TextFirYFreqMax.Text)
        ' The maximum must be strictly greater than the minimum; equal values are rejected.
        If (MyMax <= MyData) Then
            ErrorMessage = GroupFirY.Text + Interpreter.Keys(74)
            On Error GoTo L0
            MyData = "p"
        End If
        TextNotchFreqMin.Focus()
        ErrorMessage = GroupNotch.Text + Interpreter.Keys(72)
        MyData = CSng(TextNotchFreqMin.Text)

        TextNotchFreqMax.Focus()
        ErrorMessage = GroupNotch.Text + Interpreter.Keys(73)
        MyData = CSng(TextNotchFreqMax.Text)

        MyData = Val(TextNotchFreqMin.Text)
        MyMax = Val(TextNotchFreqMax.Text)
        If (MyMax <= MyData) Then
            ErrorMessage = GroupNotch.Text + Interpreter.Keys(74)
            On Error GoTo L0
            MyData = "p"
        End If

        TextFirXXMin.Focus()
        ErrorMessage = GroupFirX.Text + Interpreter.Keys(72)
        MyData = CSng(TextFirXXMin.Text)

        TextFirXXMax.Focus()
        ErrorMessage = GroupFirX.Text + Interpreter.Keys(73)
        MyData = CSng(TextFirXXMax.Text)

        MyData = Val(TextFirXXMin.Text)
        MyMax = Val(TextFirXXMax.Text)
        If (MyMax <= MyData) Then
            ErrorMessage = GroupFirX.Text + Interpreter.Keys(74)
            On Error GoTo L0
            MyData = "p"
        End If

        TextClearXDepthMin.Focus()
        ErrorMessage = Interpreter.Keys(75)
        MyData = CSng(TextClearXDepthMin.Text)

        TextClearXDepthMax.Focus()
        ErrorMessage = Interpreter.Keys(76)
        MyData = CSng(TextClearXDepthMax.Text)

        MyData = Val(TextClearXDepthMin.Text)
        MyMax = Val(TextClearXDepthMax.Text)
        If (MyMax <= MyData) Then
            ErrorMessage = Interpreter.Keys(77)
            On Error GoTo L0
            MyData = "p"
        End If

        If CheckClearX.Checked Then
            TextClearXWnd.Focus()
            ErrorMessage = Interpreter.Keys(78)
            MyData = CSng(TextClearXWnd.Text)

            MyData = Val(TextClearXWnd.Text)
            ' An enabled window width must be greater than zero.
            If MyData <= 0 Then
                ErrorMessage = Interpreter.Keys(79)
                On Error GoTo L0
                MyData = "p"
            End If
        End If

        TextStcLinXStep.Focus()
        ErrorMessage = Interpreter.Keys(80)
        MyData = CSng(TextStcLinXStep.Text)

        MyData = Val(TextStcLinXStep.Text)
        ' Both STC steps must exceed 0.001; zero or smaller values fail.
        If MyData <= 0.001 Then
            ErrorMessage = Interpreter.Keys(81)
            On Error GoTo L0
            MyData = "p"
        End If

        TextStcSmoothXStep.Focus()
        ErrorMessage = Interpreter.Keys(82)
        MyData = CSng(TextStcSmoothXStep.Text)

        MyData = Val(TextStcSmoothXStep.Text)
        If MyData <= 0.001 Then
            ErrorMessage = Interpreter.Keys(83)
            On Error GoTo L0
            MyData = "p"
        End If

        ' Checked even while the antenna height box is hidden, so its text must still convert and
        ' be non-negative.
        TextHAntenna.Focus()
        ErrorMessage = Interpreter.Keys(164) & " " & Interpreter.Keys(352)
        MyData = CSng(TextHAntenna.Text)

        MyData = Val(TextHAntenna.Text)
        If MyData < 0 Then
            ErrorMessage = Interpreter.Keys(352) & " " & Interpreter.Keys(165)
            On Error GoTo L0
            MyData = "p"
        End If

        ' Each of the 34 tap boxes must convert with CInt; the first box that fails keeps the
        ' focus.
        For i = 1 To 17
            YTaps.Item(i).Focus()
            ErrorMessage = GroupXUD.Text + "/" + LabelYUDValues.Text + Interpreter.Keys(84)
            MyData = CInt(YTaps.Item(i).Text)
        Next i
        For i = 1 To 17
            XTaps.Item(i).Focus()
            ErrorMessage = GroupXUD.Text + "/" + LabelXUDValues.Text + Interpreter.Keys(84)
            MyData = CInt(XTaps.Item(i).Text)
        Next i

        ValidData = True

        Exit Function

L0:
        ' Focus stays on the box that failed, so the user can correct it directly.
        MsgBox(ErrorMessage, MsgBoxStyle.Exclamation)
        ValidData = False

    End Function
End Class
