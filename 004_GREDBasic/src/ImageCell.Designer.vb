<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImageCell
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.Text = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Text
        '
        Me.Text.Location = New System.Drawing.Point(0, 0)
        Me.Text.Name = "Text"
        Me.Text.Size = New System.Drawing.Size(30, 20)
        Me.Text.TabIndex = 0
        Me.Text.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ImageCell
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Text)
        Me.Name = "ImageCell"
        Me.Size = New System.Drawing.Size(52, 67)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Text As System.Windows.Forms.TextBox

End Class
