<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormSetFindTopHyperbole
    Inherits System.Windows.Forms.Form

    'form reemplaza a Dispose para limpiar la lista de componentes.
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

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextThrAmplitude = New System.Windows.Forms.TextBox()
        Me.CheckAmplitudeClear = New System.Windows.Forms.CheckBox()
        Me.CheckAmplitudeFilter = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer1 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.OvalShape1 = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.CheckSpikeClear = New System.Windows.Forms.CheckBox()
        Me.CheckSpikeFilter = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer2 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.OvalShape2 = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.CheckDerivateClear = New System.Windows.Forms.CheckBox()
        Me.CheckDerivateFilter = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer4 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.OvalShape4 = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.CheckPhaseClear = New System.Windows.Forms.CheckBox()
        Me.CheckPhaseFilter = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer3 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.OvalShape3 = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.CheckDepthClear = New System.Windows.Forms.CheckBox()
        Me.CheckDepthFilter = New System.Windows.Forms.CheckBox()
        Me.ShapeContainer5 = New Microsoft.VisualBasic.PowerPacks.ShapeContainer()
        Me.OvalShape5 = New Microsoft.VisualBasic.PowerPacks.OvalShape()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.CommandApply = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextXThr = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextThrLambda = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.TextThrAmplitude)
        Me.GroupBox1.Controls.Add(Me.CheckAmplitudeClear)
        Me.GroupBox1.Controls.Add(Me.CheckAmplitudeFilter)
        Me.GroupBox1.Controls.Add(Me.ShapeContainer1)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 56)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(445, 43)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Amplitude Filter"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(357, 20)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(82, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "Coeff Threshold"
        '
        'TextThrAmplitude
        '
        Me.TextThrAmplitude.Location = New System.Drawing.Point(299, 17)
        Me.TextThrAmplitude.Name = "TextThrAmplitude"
        Me.TextThrAmplitude.Size = New System.Drawing.Size(52, 20)
        Me.TextThrAmplitude.TabIndex = 3
        '
        'CheckAmplitudeClear
        '
        Me.CheckAmplitudeClear.AutoSize = True
        Me.CheckAmplitudeClear.Location = New System.Drawing.Point(120, 17)
        Me.CheckAmplitudeClear.Name = "CheckAmplitudeClear"
        Me.CheckAmplitudeClear.Size = New System.Drawing.Size(97, 17)
        Me.CheckAmplitudeClear.TabIndex = 1
        Me.CheckAmplitudeClear.Text = "Remove points"
        Me.CheckAmplitudeClear.UseVisualStyleBackColor = True
        '
        'CheckAmplitudeFilter
        '
        Me.CheckAmplitudeFilter.AutoSize = True
        Me.CheckAmplitudeFilter.Location = New System.Drawing.Point(13, 17)
        Me.CheckAmplitudeFilter.Name = "CheckAmplitudeFilter"
        Me.CheckAmplitudeFilter.Size = New System.Drawing.Size(65, 17)
        Me.CheckAmplitudeFilter.TabIndex = 0
        Me.CheckAmplitudeFilter.Text = "Enabled"
        Me.CheckAmplitudeFilter.UseVisualStyleBackColor = True
        '
        'ShapeContainer1
        '
        Me.ShapeContainer1.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer1.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer1.Name = "ShapeContainer1"
        Me.ShapeContainer1.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.OvalShape1})
        Me.ShapeContainer1.Size = New System.Drawing.Size(439, 24)
        Me.ShapeContainer1.TabIndex = 2
        Me.ShapeContainer1.TabStop = False
        '
        'OvalShape1
        '
        Me.OvalShape1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape1.FillColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape1.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.OvalShape1.Location = New System.Drawing.Point(245, 0)
        Me.OvalShape1.Name = "OvalShape1"
        Me.OvalShape1.Size = New System.Drawing.Size(20, 20)
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.CheckSpikeClear)
        Me.GroupBox2.Controls.Add(Me.CheckSpikeFilter)
        Me.GroupBox2.Controls.Add(Me.ShapeContainer2)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 105)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(445, 43)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Spikes Filter"
        '
        'CheckSpikeClear
        '
        Me.CheckSpikeClear.AutoSize = True
        Me.CheckSpikeClear.Location = New System.Drawing.Point(120, 16)
        Me.CheckSpikeClear.Name = "CheckSpikeClear"
        Me.CheckSpikeClear.Size = New System.Drawing.Size(97, 17)
        Me.CheckSpikeClear.TabIndex = 1
        Me.CheckSpikeClear.Text = "Remove points"
        Me.CheckSpikeClear.UseVisualStyleBackColor = True
        '
        'CheckSpikeFilter
        '
        Me.CheckSpikeFilter.AutoSize = True
        Me.CheckSpikeFilter.Location = New System.Drawing.Point(13, 17)
        Me.CheckSpikeFilter.Name = "CheckSpikeFilter"
        Me.CheckSpikeFilter.Size = New System.Drawing.Size(65, 17)
        Me.CheckSpikeFilter.TabIndex = 0
        Me.CheckSpikeFilter.Text = "Enabled"
        Me.CheckSpikeFilter.UseVisualStyleBackColor = True
        '
        'ShapeContainer2
        '
        Me.ShapeContainer2.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer2.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer2.Name = "ShapeContainer2"
        Me.ShapeContainer2.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.OvalShape2})
        Me.ShapeContainer2.Size = New System.Drawing.Size(439, 24)
        Me.ShapeContainer2.TabIndex = 2
        Me.ShapeContainer2.TabStop = False
        '
        'OvalShape2
        '
        Me.OvalShape2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape2.FillColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape2.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.OvalShape2.Location = New System.Drawing.Point(245, 0)
        Me.OvalShape2.Name = "OvalShape2"
        Me.OvalShape2.Size = New System.Drawing.Size(21, 19)
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.CheckDerivateClear)
        Me.GroupBox3.Controls.Add(Me.CheckDerivateFilter)
        Me.GroupBox3.Controls.Add(Me.ShapeContainer4)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 203)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(445, 43)
        Me.GroupBox3.TabIndex = 3
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Derivate Filter"
        '
        'CheckDerivateClear
        '
        Me.CheckDerivateClear.AutoSize = True
        Me.CheckDerivateClear.Location = New System.Drawing.Point(120, 17)
        Me.CheckDerivateClear.Name = "CheckDerivateClear"
        Me.CheckDerivateClear.Size = New System.Drawing.Size(97, 17)
        Me.CheckDerivateClear.TabIndex = 1
        Me.CheckDerivateClear.Text = "Remove points"
        Me.CheckDerivateClear.UseVisualStyleBackColor = True
        '
        'CheckDerivateFilter
        '
        Me.CheckDerivateFilter.AutoSize = True
        Me.CheckDerivateFilter.Location = New System.Drawing.Point(13, 17)
        Me.CheckDerivateFilter.Name = "CheckDerivateFilter"
        Me.CheckDerivateFilter.Size = New System.Drawing.Size(65, 17)
        Me.CheckDerivateFilter.TabIndex = 0
        Me.CheckDerivateFilter.Text = "Enabled"
        Me.CheckDerivateFilter.UseVisualStyleBackColor = True
        '
        'ShapeContainer4
        '
        Me.ShapeContainer4.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer4.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer4.Name = "ShapeContainer4"
        Me.ShapeContainer4.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.OvalShape4})
        Me.ShapeContainer4.Size = New System.Drawing.Size(439, 24)
        Me.ShapeContainer4.TabIndex = 2
        Me.ShapeContainer4.TabStop = False
        '
        'OvalShape4
        '
        Me.OvalShape4.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape4.FillColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape4.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.OvalShape4.Location = New System.Drawing.Point(248, 2)
        Me.OvalShape4.Name = "OvalShape4"
        Me.OvalShape4.Size = New System.Drawing.Size(20, 20)
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.CheckPhaseClear)
        Me.GroupBox4.Controls.Add(Me.CheckPhaseFilter)
        Me.GroupBox4.Controls.Add(Me.ShapeContainer3)
        Me.GroupBox4.Location = New System.Drawing.Point(12, 154)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(445, 43)
        Me.GroupBox4.TabIndex = 2
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Phase Filter"
        '
        'CheckPhaseClear
        '
        Me.CheckPhaseClear.AutoSize = True
        Me.CheckPhaseClear.Location = New System.Drawing.Point(120, 17)
        Me.CheckPhaseClear.Name = "CheckPhaseClear"
        Me.CheckPhaseClear.Size = New System.Drawing.Size(97, 17)
        Me.CheckPhaseClear.TabIndex = 1
        Me.CheckPhaseClear.Text = "Remove points"
        Me.CheckPhaseClear.UseVisualStyleBackColor = True
        '
        'CheckPhaseFilter
        '
        Me.CheckPhaseFilter.AutoSize = True
        Me.CheckPhaseFilter.Location = New System.Drawing.Point(13, 17)
        Me.CheckPhaseFilter.Name = "CheckPhaseFilter"
        Me.CheckPhaseFilter.Size = New System.Drawing.Size(65, 17)
        Me.CheckPhaseFilter.TabIndex = 0
        Me.CheckPhaseFilter.Text = "Enabled"
        Me.CheckPhaseFilter.UseVisualStyleBackColor = True
        '
        'ShapeContainer3
        '
        Me.ShapeContainer3.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer3.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer3.Name = "ShapeContainer3"
        Me.ShapeContainer3.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.OvalShape3})
        Me.ShapeContainer3.Size = New System.Drawing.Size(439, 24)
        Me.ShapeContainer3.TabIndex = 2
        Me.ShapeContainer3.TabStop = False
        '
        'OvalShape3
        '
        Me.OvalShape3.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape3.FillColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape3.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.OvalShape3.Location = New System.Drawing.Point(247, 0)
        Me.OvalShape3.Name = "OvalShape3"
        Me.OvalShape3.Size = New System.Drawing.Size(20, 20)
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.CheckDepthClear)
        Me.GroupBox5.Controls.Add(Me.CheckDepthFilter)
        Me.GroupBox5.Controls.Add(Me.ShapeContainer5)
        Me.GroupBox5.Location = New System.Drawing.Point(12, 252)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(445, 43)
        Me.GroupBox5.TabIndex = 4
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Depth Filter"
        '
        'CheckDepthClear
        '
        Me.CheckDepthClear.AutoSize = True
        Me.CheckDepthClear.Location = New System.Drawing.Point(120, 17)
        Me.CheckDepthClear.Name = "CheckDepthClear"
        Me.CheckDepthClear.Size = New System.Drawing.Size(97, 17)
        Me.CheckDepthClear.TabIndex = 1
        Me.CheckDepthClear.Text = "Remove points"
        Me.CheckDepthClear.UseVisualStyleBackColor = True
        '
        'CheckDepthFilter
        '
        Me.CheckDepthFilter.AutoSize = True
        Me.CheckDepthFilter.Location = New System.Drawing.Point(13, 17)
        Me.CheckDepthFilter.Name = "CheckDepthFilter"
        Me.CheckDepthFilter.Size = New System.Drawing.Size(65, 17)
        Me.CheckDepthFilter.TabIndex = 0
        Me.CheckDepthFilter.Text = "Enabled"
        Me.CheckDepthFilter.UseVisualStyleBackColor = True
        '
        'ShapeContainer5
        '
        Me.ShapeContainer5.Location = New System.Drawing.Point(3, 16)
        Me.ShapeContainer5.Margin = New System.Windows.Forms.Padding(0)
        Me.ShapeContainer5.Name = "ShapeContainer5"
        Me.ShapeContainer5.Shapes.AddRange(New Microsoft.VisualBasic.PowerPacks.Shape() {Me.OvalShape5})
        Me.ShapeContainer5.Size = New System.Drawing.Size(439, 24)
        Me.ShapeContainer5.TabIndex = 2
        Me.ShapeContainer5.TabStop = False
        '
        'OvalShape5
        '
        Me.OvalShape5.BorderColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape5.FillColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.OvalShape5.FillStyle = Microsoft.VisualBasic.PowerPacks.FillStyle.Solid
        Me.OvalShape5.Location = New System.Drawing.Point(248, 0)
        Me.OvalShape5.Name = "OvalShape5"
        Me.OvalShape5.Size = New System.Drawing.Size(20, 20)
        '
        'CommandCancel
        '
        Me.CommandCancel.Location = New System.Drawing.Point(364, 306)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.Size = New System.Drawing.Size(95, 23)
        Me.CommandCancel.TabIndex = 5
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'CommandApply
        '
        Me.CommandApply.Location = New System.Drawing.Point(263, 306)
        Me.CommandApply.Name = "CommandApply"
        Me.CommandApply.Size = New System.Drawing.Size(95, 23)
        Me.CommandApply.TabIndex = 6
        Me.CommandApply.Text = "Apply"
        Me.CommandApply.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.Label3)
        Me.GroupBox6.Controls.Add(Me.TextThrLambda)
        Me.GroupBox6.Controls.Add(Me.Label2)
        Me.GroupBox6.Controls.Add(Me.TextXThr)
        Me.GroupBox6.Location = New System.Drawing.Point(11, 7)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(447, 43)
        Me.GroupBox6.TabIndex = 7
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Area dimension"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(72, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(67, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "X Window/2"
        '
        'TextXThr
        '
        Me.TextXThr.Location = New System.Drawing.Point(14, 17)
        Me.TextXThr.Name = "TextXThr"
        Me.TextXThr.Size = New System.Drawing.Size(52, 20)
        Me.TextXThr.TabIndex = 5
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(276, 20)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(73, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Coeff Lambda"
        '
        'TextThrLambda
        '
        Me.TextThrLambda.Location = New System.Drawing.Point(218, 17)
        Me.TextThrLambda.Name = "TextThrLambda"
        Me.TextThrLambda.Size = New System.Drawing.Size(52, 20)
        Me.TextThrLambda.TabIndex = 7
        '
        'FormSetFindTopHyperbole
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(466, 332)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox6)
        Me.Controls.Add(Me.CommandApply)
        Me.Controls.Add(Me.CommandCancel)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Name = "FormSetFindTopHyperbole"
        Me.Text = "Find top settings"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckAmplitudeClear As System.Windows.Forms.CheckBox
    Friend WithEvents CheckAmplitudeFilter As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckSpikeClear As System.Windows.Forms.CheckBox
    Friend WithEvents CheckSpikeFilter As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckDerivateClear As System.Windows.Forms.CheckBox
    Friend WithEvents CheckDerivateFilter As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckPhaseClear As System.Windows.Forms.CheckBox
    Friend WithEvents CheckPhaseFilter As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckDepthClear As System.Windows.Forms.CheckBox
    Friend WithEvents CheckDepthFilter As System.Windows.Forms.CheckBox
    Friend WithEvents CommandCancel As System.Windows.Forms.Button
    Friend WithEvents CommandApply As System.Windows.Forms.Button
    Friend WithEvents ShapeContainer1 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents OvalShape1 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents ShapeContainer2 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents OvalShape2 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents ShapeContainer4 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents OvalShape4 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents ShapeContainer3 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents OvalShape3 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents ShapeContainer5 As Microsoft.VisualBasic.PowerPacks.ShapeContainer
    Friend WithEvents OvalShape5 As Microsoft.VisualBasic.PowerPacks.OvalShape
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextThrAmplitude As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents TextThrLambda As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextXThr As System.Windows.Forms.TextBox
End Class
