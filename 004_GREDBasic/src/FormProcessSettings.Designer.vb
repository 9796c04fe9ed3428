<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormProcessSettings
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupMigrationTD = New System.Windows.Forms.GroupBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TextHAntenna = New System.Windows.Forms.TextBox()
        Me.LabelVp = New System.Windows.Forms.Label()
        Me.ComboMigrWnd = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.ComboPropVel = New System.Windows.Forms.ComboBox()
        Me.GroupSTC = New System.Windows.Forms.GroupBox()
        Me.PictureStcUD = New System.Windows.Forms.PictureBox()
        Me.LabelStcSmoothXStep = New System.Windows.Forms.Label()
        Me.LabelStcLinXStep = New System.Windows.Forms.Label()
        Me.TextStcSmoothXStep = New System.Windows.Forms.TextBox()
        Me.TextStcLinXStep = New System.Windows.Forms.TextBox()
        Me.GroupBCkRemoval = New System.Windows.Forms.GroupBox()
        Me.CheckClearX = New System.Windows.Forms.CheckBox()
        Me.LabelClearXWnd = New System.Windows.Forms.Label()
        Me.TextClearXWnd = New System.Windows.Forms.TextBox()
        Me.LabelClearXDepthMax = New System.Windows.Forms.Label()
        Me.LabelClearXDepthMin = New System.Windows.Forms.Label()
        Me.TextClearXDepthMax = New System.Windows.Forms.TextBox()
        Me.TextClearXDepthMin = New System.Windows.Forms.TextBox()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.CommandApply = New System.Windows.Forms.Button()
        Me.GroupFirY = New System.Windows.Forms.GroupBox()
        Me.LabelFirYMax = New System.Windows.Forms.Label()
        Me.LabelFirYMin = New System.Windows.Forms.Label()
        Me.TextFirYFreqMax = New System.Windows.Forms.TextBox()
        Me.TextFirYFreqMin = New System.Windows.Forms.TextBox()
        Me.GroupFirX = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextFirXXMax = New System.Windows.Forms.TextBox()
        Me.TextFirXXMin = New System.Windows.Forms.TextBox()
        Me.GroupTSoilSample = New System.Windows.Forms.GroupBox()
        Me.LabelTSoilSample = New System.Windows.Forms.Label()
        Me.TextTSoilSample = New System.Windows.Forms.TextBox()
        Me.CheckAutomaticSoilSample = New System.Windows.Forms.CheckBox()
        Me.GroupXUD = New System.Windows.Forms.GroupBox()
        Me.LabelIndex = New System.Windows.Forms.Label()
        Me.LabelYUDValues = New System.Windows.Forms.Label()
        Me.LabelXUDValues = New System.Windows.Forms.Label()
        Me.GroupNotch = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TextNotchFreqMax = New System.Windows.Forms.TextBox()
        Me.TextNotchFreqMin = New System.Windows.Forms.TextBox()
        Me.CheckAntennaHeight = New System.Windows.Forms.CheckBox()
        Me.GroupMigrationTD.SuspendLayout()
        Me.GroupSTC.SuspendLayout()
        CType(Me.PictureStcUD, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBCkRemoval.SuspendLayout()
        Me.GroupFirY.SuspendLayout()
        Me.GroupFirX.SuspendLayout()
        Me.GroupTSoilSample.SuspendLayout()
        Me.GroupXUD.SuspendLayout()
        Me.GroupNotch.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupMigrationTD
        '
        Me.GroupMigrationTD.Controls.Add(Me.CheckAntennaHeight)
        Me.GroupMigrationTD.Controls.Add(Me.Label6)
        Me.GroupMigrationTD.Controls.Add(Me.TextHAntenna)
        Me.GroupMigrationTD.Controls.Add(Me.LabelVp)
        Me.GroupMigrationTD.Controls.Add(Me.ComboMigrWnd)
        Me.GroupMigrationTD.Controls.Add(Me.Label1)
        Me.GroupMigrationTD.Controls.Add(Me.ComboPropVel)
        Me.GroupMigrationTD.Location = New System.Drawing.Point(7, 403)
        Me.GroupMigrationTD.Name = "GroupMigrationTD"
        Me.GroupMigrationTD.Size = New System.Drawing.Size(248, 107)
        Me.GroupMigrationTD.TabIndex = 11
        Me.GroupMigrationTD.TabStop = False
        Me.GroupMigrationTD.Text = "Migration time domain"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(99, 77)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(86, 13)
        Me.Label6.TabIndex = 24
        Me.Label6.Text = "Antenna's height"
        '
        'TextHAntenna
        '
        Me.TextHAntenna.Location = New System.Drawing.Point(31, 74)
        Me.TextHAntenna.Name = "TextHAntenna"
        Me.TextHAntenna.Size = New System.Drawing.Size(65, 20)
        Me.TextHAntenna.TabIndex = 23
        '
        'LabelVp
        '
        Me.LabelVp.AutoSize = True
        Me.LabelVp.Location = New System.Drawing.Point(100, 50)
        Me.LabelVp.Name = "LabelVp"
        Me.LabelVp.Size = New System.Drawing.Size(87, 13)
        Me.LabelVp.TabIndex = 22
        Me.LabelVp.Text = "Hyperbole lenght"
        '
        'ComboMigrWnd
        '
        Me.ComboMigrWnd.FormattingEnabled = True
        Me.ComboMigrWnd.Location = New System.Drawing.Point(5, 46)
        Me.ComboMigrWnd.Name = "ComboMigrWnd"
        Me.ComboMigrWnd.Size = New System.Drawing.Size(92, 21)
        Me.ComboMigrWnd.TabIndex = 21
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(101, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 20
        Me.Label1.Text = "Prop. Vel [cm/ns]"
        '
        'ComboPropVel
        '
        Me.ComboPropVel.FormattingEnabled = True
        Me.ComboPropVel.Location = New System.Drawing.Point(5, 19)
        Me.ComboPropVel.Name = "ComboPropVel"
        Me.ComboPropVel.Size = New System.Drawing.Size(92, 21)
        Me.ComboPropVel.TabIndex = 19
        '
        'GroupSTC
        '
        Me.GroupSTC.Controls.Add(Me.PictureStcUD)
        Me.GroupSTC.Controls.Add(Me.LabelStcSmoothXStep)
        Me.GroupSTC.Controls.Add(Me.LabelStcLinXStep)
        Me.GroupSTC.Controls.Add(Me.TextStcSmoothXStep)
        Me.GroupSTC.Controls.Add(Me.TextStcLinXStep)
        Me.GroupSTC.Location = New System.Drawing.Point(261, 6)
        Me.GroupSTC.Name = "GroupSTC"
        Me.GroupSTC.Size = New System.Drawing.Size(365, 391)
        Me.GroupSTC.TabIndex = 10
        Me.GroupSTC.TabStop = False
        Me.GroupSTC.Text = "Gain"
        '
        'PictureStcUD
        '
        Me.PictureStcUD.BackColor = System.Drawing.Color.White
        Me.PictureStcUD.Cursor = System.Windows.Forms.Cursors.Cross
        Me.PictureStcUD.Location = New System.Drawing.Point(6, 80)
        Me.PictureStcUD.Name = "PictureStcUD"
        Me.PictureStcUD.Size = New System.Drawing.Size(350, 297)
        Me.PictureStcUD.TabIndex = 8
        Me.PictureStcUD.TabStop = False
        '
        'LabelStcSmoothXStep
        '
        Me.LabelStcSmoothXStep.AutoSize = True
        Me.LabelStcSmoothXStep.Location = New System.Drawing.Point(102, 57)
        Me.LabelStcSmoothXStep.Name = "LabelStcSmoothXStep"
        Me.LabelStcSmoothXStep.Size = New System.Drawing.Size(151, 13)
        Me.LabelStcSmoothXStep.TabIndex = 7
        Me.LabelStcSmoothXStep.Text = "Smoothed gain - window width"
        '
        'LabelStcLinXStep
        '
        Me.LabelStcLinXStep.AutoSize = True
        Me.LabelStcLinXStep.Location = New System.Drawing.Point(102, 24)
        Me.LabelStcLinXStep.Name = "LabelStcLinXStep"
        Me.LabelStcLinXStep.Size = New System.Drawing.Size(132, 13)
        Me.LabelStcLinXStep.TabIndex = 6
        Me.LabelStcLinXStep.Text = "Linear gain - window width"
        '
        'TextStcSmoothXStep
        '
        Me.TextStcSmoothXStep.Location = New System.Drawing.Point(6, 50)
        Me.TextStcSmoothXStep.Name = "TextStcSmoothXStep"
        Me.TextStcSmoothXStep.Size = New System.Drawing.Size(90, 20)
        Me.TextStcSmoothXStep.TabIndex = 5
        '
        'TextStcLinXStep
        '
        Me.TextStcLinXStep.Location = New System.Drawing.Point(6, 19)
        Me.TextStcLinXStep.Name = "TextStcLinXStep"
        Me.TextStcLinXStep.Size = New System.Drawing.Size(90, 20)
        Me.TextStcLinXStep.TabIndex = 4
        '
        'GroupBCkRemoval
        '
        Me.GroupBCkRemoval.Controls.Add(Me.CheckClearX)
        Me.GroupBCkRemoval.Controls.Add(Me.LabelClearXWnd)
        Me.GroupBCkRemoval.Controls.Add(Me.TextClearXWnd)
        Me.GroupBCkRemoval.Controls.Add(Me.LabelClearXDepthMax)
        Me.GroupBCkRemoval.Controls.Add(Me.LabelClearXDepthMin)
        Me.GroupBCkRemoval.Controls.Add(Me.TextClearXDepthMax)
        Me.GroupBCkRemoval.Controls.Add(Me.TextClearXDepthMin)
        Me.GroupBCkRemoval.Location = New System.Drawing.Point(5, 294)
        Me.GroupBCkRemoval.Name = "GroupBCkRemoval"
        Me.GroupBCkRemoval.Size = New System.Drawing.Size(250, 104)
        Me.GroupBCkRemoval.TabIndex = 9
        Me.GroupBCkRemoval.TabStop = False
        Me.GroupBCkRemoval.Text = "Back ground removal"
        '
        'CheckClearX
        '
        Me.CheckClearX.AutoSize = True
        Me.CheckClearX.Location = New System.Drawing.Point(9, 79)
        Me.CheckClearX.Name = "CheckClearX"
        Me.CheckClearX.Size = New System.Drawing.Size(15, 14)
        Me.CheckClearX.TabIndex = 6
        Me.CheckClearX.UseVisualStyleBackColor = True
        '
        'LabelClearXWnd
        '
        Me.LabelClearXWnd.AutoSize = True
        Me.LabelClearXWnd.Location = New System.Drawing.Point(106, 76)
        Me.LabelClearXWnd.Name = "LabelClearXWnd"
        Me.LabelClearXWnd.Size = New System.Drawing.Size(46, 13)
        Me.LabelClearXWnd.TabIndex = 5
        Me.LabelClearXWnd.Text = "Window"
        '
        'TextClearXWnd
        '
        Me.TextClearXWnd.Location = New System.Drawing.Point(33, 73)
        Me.TextClearXWnd.Name = "TextClearXWnd"
        Me.TextClearXWnd.Size = New System.Drawing.Size(66, 20)
        Me.TextClearXWnd.TabIndex = 4
        '
        'LabelClearXDepthMax
        '
        Me.LabelClearXDepthMax.AutoSize = True
        Me.LabelClearXDepthMax.Location = New System.Drawing.Point(106, 50)
        Me.LabelClearXDepthMax.Name = "LabelClearXDepthMax"
        Me.LabelClearXDepthMax.Size = New System.Drawing.Size(59, 13)
        Me.LabelClearXDepthMax.TabIndex = 3
        Me.LabelClearXDepthMax.Text = "Depth Max"
        '
        'LabelClearXDepthMin
        '
        Me.LabelClearXDepthMin.AutoSize = True
        Me.LabelClearXDepthMin.Location = New System.Drawing.Point(106, 24)
        Me.LabelClearXDepthMin.Name = "LabelClearXDepthMin"
        Me.LabelClearXDepthMin.Size = New System.Drawing.Size(55, 13)
        Me.LabelClearXDepthMin.TabIndex = 2
        Me.LabelClearXDepthMin.Text = "Depth min"
        '
        'TextClearXDepthMax
        '
        Me.TextClearXDepthMax.Location = New System.Drawing.Point(9, 47)
        Me.TextClearXDepthMax.Name = "TextClearXDepthMax"
        Me.TextClearXDepthMax.Size = New System.Drawing.Size(90, 20)
        Me.TextClearXDepthMax.TabIndex = 1
        '
        'TextClearXDepthMin
        '
        Me.TextClearXDepthMin.Location = New System.Drawing.Point(9, 21)
        Me.TextClearXDepthMin.Name = "TextClearXDepthMin"
        Me.TextClearXDepthMin.Size = New System.Drawing.Size(90, 20)
        Me.TextClearXDepthMin.TabIndex = 0
        '
        'CommandCancel
        '
        Me.CommandCancel.Location = New System.Drawing.Point(526, 494)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.Size = New System.Drawing.Size(95, 23)
        Me.CommandCancel.TabIndex = 8
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'CommandApply
        '
        Me.CommandApply.Location = New System.Drawing.Point(415, 494)
        Me.CommandApply.Name = "CommandApply"
        Me.CommandApply.Size = New System.Drawing.Size(95, 23)
        Me.CommandApply.TabIndex = 7
        Me.CommandApply.Text = "Apply"
        Me.CommandApply.UseVisualStyleBackColor = True
        '
        'GroupFirY
        '
        Me.GroupFirY.Controls.Add(Me.LabelFirYMax)
        Me.GroupFirY.Controls.Add(Me.LabelFirYMin)
        Me.GroupFirY.Controls.Add(Me.TextFirYFreqMax)
        Me.GroupFirY.Controls.Add(Me.TextFirYFreqMin)
        Me.GroupFirY.Location = New System.Drawing.Point(5, 55)
        Me.GroupFirY.Name = "GroupFirY"
        Me.GroupFirY.Size = New System.Drawing.Size(250, 74)
        Me.GroupFirY.TabIndex = 6
        Me.GroupFirY.TabStop = False
        Me.GroupFirY.Text = "Time domain bandpass filter"
        '
        'LabelFirYMax
        '
        Me.LabelFirYMax.AutoSize = True
        Me.LabelFirYMax.Location = New System.Drawing.Point(106, 50)
        Me.LabelFirYMax.Name = "LabelFirYMax"
        Me.LabelFirYMax.Size = New System.Drawing.Size(84, 13)
        Me.LabelFirYMax.TabIndex = 3
        Me.LabelFirYMax.Text = "High freq. [MHz]"
        '
        'LabelFirYMin
        '
        Me.LabelFirYMin.AutoSize = True
        Me.LabelFirYMin.Location = New System.Drawing.Point(106, 24)
        Me.LabelFirYMin.Name = "LabelFirYMin"
        Me.LabelFirYMin.Size = New System.Drawing.Size(82, 13)
        Me.LabelFirYMin.TabIndex = 2
        Me.LabelFirYMin.Text = "Low freq. [MHz]"
        '
        'TextFirYFreqMax
        '
        Me.TextFirYFreqMax.Location = New System.Drawing.Point(9, 47)
        Me.TextFirYFreqMax.Name = "TextFirYFreqMax"
        Me.TextFirYFreqMax.Size = New System.Drawing.Size(90, 20)
        Me.TextFirYFreqMax.TabIndex = 1
        '
        'TextFirYFreqMin
        '
        Me.TextFirYFreqMin.Location = New System.Drawing.Point(9, 21)
        Me.TextFirYFreqMin.Name = "TextFirYFreqMin"
        Me.TextFirYFreqMin.Size = New System.Drawing.Size(90, 20)
        Me.TextFirYFreqMin.TabIndex = 0
        '
        'GroupFirX
        '
        Me.GroupFirX.Controls.Add(Me.Label3)
        Me.GroupFirX.Controls.Add(Me.Label4)
        Me.GroupFirX.Controls.Add(Me.TextFirXXMax)
        Me.GroupFirX.Controls.Add(Me.TextFirXXMin)
        Me.GroupFirX.Location = New System.Drawing.Point(4, 214)
        Me.GroupFirX.Name = "GroupFirX"
        Me.GroupFirX.Size = New System.Drawing.Size(251, 74)
        Me.GroupFirX.TabIndex = 12
        Me.GroupFirX.TabStop = False
        Me.GroupFirX.Text = "Space domain bandpass filter"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(106, 50)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(81, 13)
        Me.Label3.TabIndex = 3
        Me.Label3.Text = "High freq. [1/m]"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(106, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(79, 13)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Low freq. [1/m]"
        '
        'TextFirXXMax
        '
        Me.TextFirXXMax.Location = New System.Drawing.Point(9, 47)
        Me.TextFirXXMax.Name = "TextFirXXMax"
        Me.TextFirXXMax.Size = New System.Drawing.Size(90, 20)
        Me.TextFirXXMax.TabIndex = 1
        '
        'TextFirXXMin
        '
        Me.TextFirXXMin.Location = New System.Drawing.Point(9, 21)
        Me.TextFirXXMin.Name = "TextFirXXMin"
        Me.TextFirXXMin.Size = New System.Drawing.Size(90, 20)
        Me.TextFirXXMin.TabIndex = 0
        '
        'GroupTSoilSample
        '
        Me.GroupTSoilSample.Controls.Add(Me.LabelTSoilSample)
        Me.GroupTSoilSample.Controls.Add(Me.TextTSoilSample)
        Me.GroupTSoilSample.Controls.Add(Me.CheckAutomaticSoilSample)
        Me.GroupTSoilSample.Location = New System.Drawing.Point(7, 6)
        Me.GroupTSoilSample.Name = "GroupTSoilSample"
        Me.GroupTSoilSample.Size = New System.Drawing.Size(248, 43)
        Me.GroupTSoilSample.TabIndex = 13
        Me.GroupTSoilSample.TabStop = False
        Me.GroupTSoilSample.Text = "Move start time"
        '
        'LabelTSoilSample
        '
        Me.LabelTSoilSample.AutoSize = True
        Me.LabelTSoilSample.Location = New System.Drawing.Point(156, 19)
        Me.LabelTSoilSample.Name = "LabelTSoilSample"
        Me.LabelTSoilSample.Size = New System.Drawing.Size(36, 13)
        Me.LabelTSoilSample.TabIndex = 9
        Me.LabelTSoilSample.Text = "[nsec]"
        '
        'TextTSoilSample
        '
        Me.TextTSoilSample.Location = New System.Drawing.Point(86, 16)
        Me.TextTSoilSample.Name = "TextTSoilSample"
        Me.TextTSoilSample.Size = New System.Drawing.Size(64, 20)
        Me.TextTSoilSample.TabIndex = 8
        '
        'CheckAutomaticSoilSample
        '
        Me.CheckAutomaticSoilSample.AutoSize = True
        Me.CheckAutomaticSoilSample.Location = New System.Drawing.Point(7, 19)
        Me.CheckAutomaticSoilSample.Name = "CheckAutomaticSoilSample"
        Me.CheckAutomaticSoilSample.Size = New System.Drawing.Size(73, 17)
        Me.CheckAutomaticSoilSample.TabIndex = 7
        Me.CheckAutomaticSoilSample.Text = "Automatic"
        Me.CheckAutomaticSoilSample.UseVisualStyleBackColor = True
        '
        'GroupXUD
        '
        Me.GroupXUD.Controls.Add(Me.LabelIndex)
        Me.GroupXUD.Controls.Add(Me.LabelYUDValues)
        Me.GroupXUD.Controls.Add(Me.LabelXUDValues)
        Me.GroupXUD.Location = New System.Drawing.Point(260, 403)
        Me.GroupXUD.Name = "GroupXUD"
        Me.GroupXUD.Size = New System.Drawing.Size(361, 85)
        Me.GroupXUD.TabIndex = 14
        Me.GroupXUD.TabStop = False
        Me.GroupXUD.Text = "User defined filter"
        '
        'LabelIndex
        '
        Me.LabelIndex.AutoSize = True
        Me.LabelIndex.Location = New System.Drawing.Point(6, 40)
        Me.LabelIndex.Name = "LabelIndex"
        Me.LabelIndex.Size = New System.Drawing.Size(33, 13)
        Me.LabelIndex.TabIndex = 2
        Me.LabelIndex.Text = "Index"
        '
        'LabelYUDValues
        '
        Me.LabelYUDValues.AutoSize = True
        Me.LabelYUDValues.Location = New System.Drawing.Point(6, 16)
        Me.LabelYUDValues.Name = "LabelYUDValues"
        Me.LabelYUDValues.Size = New System.Drawing.Size(30, 13)
        Me.LabelYUDValues.TabIndex = 1
        Me.LabelYUDValues.Text = "Time"
        '
        'LabelXUDValues
        '
        Me.LabelXUDValues.AutoSize = True
        Me.LabelXUDValues.Location = New System.Drawing.Point(6, 60)
        Me.LabelXUDValues.Name = "LabelXUDValues"
        Me.LabelXUDValues.Size = New System.Drawing.Size(38, 13)
        Me.LabelXUDValues.TabIndex = 0
        Me.LabelXUDValues.Text = "Space"
        '
        'GroupNotch
        '
        Me.GroupNotch.Controls.Add(Me.Label2)
        Me.GroupNotch.Controls.Add(Me.Label5)
        Me.GroupNotch.Controls.Add(Me.TextNotchFreqMax)
        Me.GroupNotch.Controls.Add(Me.TextNotchFreqMin)
        Me.GroupNotch.Location = New System.Drawing.Point(7, 134)
        Me.GroupNotch.Name = "GroupNotch"
        Me.GroupNotch.Size = New System.Drawing.Size(248, 74)
        Me.GroupNotch.TabIndex = 15
        Me.GroupNotch.TabStop = False
        Me.GroupNotch.Text = "Notch filter"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(106, 50)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(84, 13)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "High freq. [MHz]"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(106, 24)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(82, 13)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = "Low freq. [MHz]"
        '
        'TextNotchFreqMax
        '
        Me.TextNotchFreqMax.Location = New System.Drawing.Point(9, 47)
        Me.TextNotchFreqMax.Name = "TextNotchFreqMax"
        Me.TextNotchFreqMax.Size = New System.Drawing.Size(90, 20)
        Me.TextNotchFreqMax.TabIndex = 1
        '
        'TextNotchFreqMin
        '
        Me.TextNotchFreqMin.Location = New System.Drawing.Point(9, 21)
        Me.TextNotchFreqMin.Name = "TextNotchFreqMin"
        Me.TextNotchFreqMin.Size = New System.Drawing.Size(90, 20)
        Me.TextNotchFreqMin.TabIndex = 0
        '
        'CheckAntennaHeight
        '
        Me.CheckAntennaHeight.AutoSize = True
        Me.CheckAntennaHeight.Location = New System.Drawing.Point(6, 78)
        Me.CheckAntennaHeight.Name = "CheckAntennaHeight"
        Me.CheckAntennaHeight.Size = New System.Drawing.Size(15, 14)
        Me.CheckAntennaHeight.TabIndex = 25
        Me.CheckAntennaHeight.UseVisualStyleBackColor = True
        '
        'FormProcessSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(629, 522)
        Me.Controls.Add(Me.GroupNotch)
        Me.Controls.Add(Me.GroupXUD)
        Me.Controls.Add(Me.GroupTSoilSample)
        Me.Controls.Add(Me.GroupFirX)
        Me.Controls.Add(Me.GroupMigrationTD)
        Me.Controls.Add(Me.GroupSTC)
        Me.Controls.Add(Me.GroupBCkRemoval)
        Me.Controls.Add(Me.CommandCancel)
        Me.Controls.Add(Me.CommandApply)
        Me.Controls.Add(Me.GroupFirY)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProcessSettings"
        Me.Text = "Process settings"
        Me.GroupMigrationTD.ResumeLayout(False)
        Me.GroupMigrationTD.PerformLayout()
        Me.GroupSTC.ResumeLayout(False)
        Me.GroupSTC.PerformLayout()
        CType(Me.PictureStcUD, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBCkRemoval.ResumeLayout(False)
        Me.GroupBCkRemoval.PerformLayout()
        Me.GroupFirY.ResumeLayout(False)
        Me.GroupFirY.PerformLayout()
        Me.GroupFirX.ResumeLayout(False)
        Me.GroupFirX.PerformLayout()
        Me.GroupTSoilSample.ResumeLayout(False)
        Me.GroupTSoilSample.PerformLayout()
        Me.GroupXUD.ResumeLayout(False)
        Me.GroupXUD.PerformLayout()
        Me.GroupNotch.ResumeLayout(False)
        Me.GroupNotch.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupMigrationTD As System.Windows.Forms.GroupBox
    Friend WithEvents LabelVp As System.Windows.Forms.Label
    Friend WithEvents ComboMigrWnd As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboPropVel As System.Windows.Forms.ComboBox
    Friend WithEvents GroupSTC As System.Windows.Forms.GroupBox
    Friend WithEvents PictureStcUD As System.Windows.Forms.PictureBox
    Friend WithEvents LabelStcSmoothXStep As System.Windows.Forms.Label
    Friend WithEvents LabelStcLinXStep As System.Windows.Forms.Label
    Friend WithEvents TextStcSmoothXStep As System.Windows.Forms.TextBox
    Friend WithEvents TextStcLinXStep As System.Windows.Forms.TextBox
    Friend WithEvents GroupBCkRemoval As System.Windows.Forms.GroupBox
    Friend WithEvents CheckClearX As System.Windows.Forms.CheckBox
    Friend WithEvents LabelClearXWnd As System.Windows.Forms.Label
    Friend WithEvents TextClearXWnd As System.Windows.Forms.TextBox
    Friend WithEvents LabelClearXDepthMax As System.Windows.Forms.Label
    Friend WithEvents LabelClearXDepthMin As System.Windows.Forms.Label
    Friend WithEvents TextClearXDepthMax As System.Windows.Forms.TextBox
    Friend WithEvents TextClearXDepthMin As System.Windows.Forms.TextBox
    Friend WithEvents CommandCancel As System.Windows.Forms.Button
    Friend WithEvents CommandApply As System.Windows.Forms.Button
    Friend WithEvents GroupFirY As System.Windows.Forms.GroupBox
    Friend WithEvents LabelFirYMax As System.Windows.Forms.Label
    Friend WithEvents LabelFirYMin As System.Windows.Forms.Label
    Friend WithEvents TextFirYFreqMax As System.Windows.Forms.TextBox
    Friend WithEvents TextFirYFreqMin As System.Windows.Forms.TextBox
    Friend WithEvents GroupFirX As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextFirXXMax As System.Windows.Forms.TextBox
    Friend WithEvents TextFirXXMin As System.Windows.Forms.TextBox
    Friend WithEvents GroupTSoilSample As System.Windows.Forms.GroupBox
    Friend WithEvents LabelTSoilSample As System.Windows.Forms.Label
    Friend WithEvents TextTSoilSample As System.Windows.Forms.TextBox
    Friend WithEvents CheckAutomaticSoilSample As System.Windows.Forms.CheckBox
    Friend WithEvents GroupXUD As System.Windows.Forms.GroupBox
    Friend WithEvents LabelIndex As System.Windows.Forms.Label
    Friend WithEvents LabelYUDValues As System.Windows.Forms.Label
    Friend WithEvents LabelXUDValues As System.Windows.Forms.Label
    Friend WithEvents GroupNotch As System.Windows.Forms.GroupBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextNotchFreqMax As System.Windows.Forms.TextBox
    Friend WithEvents TextNotchFreqMin As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextHAntenna As System.Windows.Forms.TextBox
    Friend WithEvents CheckAntennaHeight As System.Windows.Forms.CheckBox
End Class
