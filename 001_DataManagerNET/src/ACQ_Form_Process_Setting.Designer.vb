<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ACQ_Form_Process_Setting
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
        Me.Tab = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.CommandClose = New System.Windows.Forms.Button()
        Me.CommandApply = New System.Windows.Forms.Button()
        Me.CommandSKyCalibration = New System.Windows.Forms.Button()
        Me.Tab.SuspendLayout()
        Me.SuspendLayout()
        '
        'Tab
        '
        Me.Tab.Controls.Add(Me.TabPage1)
        Me.Tab.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Tab.Location = New System.Drawing.Point(2, 3)
        Me.Tab.Name = "Tab"
        Me.Tab.SelectedIndex = 0
        Me.Tab.Size = New System.Drawing.Size(636, 538)
        Me.Tab.TabIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.Location = New System.Drawing.Point(4, 23)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(628, 511)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'CommandClose
        '
        Me.CommandClose.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandClose.Location = New System.Drawing.Point(480, 548)
        Me.CommandClose.Name = "CommandClose"
        Me.CommandClose.Size = New System.Drawing.Size(148, 40)
        Me.CommandClose.TabIndex = 17
        Me.CommandClose.Text = "Close"
        Me.CommandClose.UseVisualStyleBackColor = True
        '
        'CommandApply
        '
        Me.CommandApply.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandApply.Location = New System.Drawing.Point(329, 547)
        Me.CommandApply.Name = "CommandApply"
        Me.CommandApply.Size = New System.Drawing.Size(145, 40)
        Me.CommandApply.TabIndex = 16
        Me.CommandApply.Text = "Apply"
        Me.CommandApply.UseVisualStyleBackColor = True
        '
        'CommandSKyCalibration
        '
        Me.CommandSKyCalibration.Font = New System.Drawing.Font("Arial", 18.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CommandSKyCalibration.Location = New System.Drawing.Point(2, 548)
        Me.CommandSKyCalibration.Name = "CommandSKyCalibration"
        Me.CommandSKyCalibration.Size = New System.Drawing.Size(222, 40)
        Me.CommandSKyCalibration.TabIndex = 18
        Me.CommandSKyCalibration.Text = "Sky Calibration"
        Me.CommandSKyCalibration.UseVisualStyleBackColor = True
        '
        'ACQ_Form_Process_Setting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(641, 596)
        Me.Controls.Add(Me.CommandSKyCalibration)
        Me.Controls.Add(Me.CommandClose)
        Me.Controls.Add(Me.CommandApply)
        Me.Controls.Add(Me.Tab)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ACQ_Form_Process_Setting"
        Me.Text = "Process Settings"
        Me.Tab.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Tab As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents CommandClose As System.Windows.Forms.Button
    Friend WithEvents CommandApply As System.Windows.Forms.Button
    Friend WithEvents CommandSKyCalibration As System.Windows.Forms.Button
End Class
