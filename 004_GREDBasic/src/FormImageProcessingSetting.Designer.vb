<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormImageProcessingSetting
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.CommandApply = New System.Windows.Forms.Button()
        Me.CommandCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'CommandApply
        '
        Me.CommandApply.Location = New System.Drawing.Point(183, 273)
        Me.CommandApply.Name = "CommandApply"
        Me.CommandApply.Size = New System.Drawing.Size(92, 30)
        Me.CommandApply.TabIndex = 0
        Me.CommandApply.Text = "Apply"
        Me.CommandApply.UseVisualStyleBackColor = True
        '
        'CommandCancel
        '
        Me.CommandCancel.Location = New System.Drawing.Point(280, 273)
        Me.CommandCancel.Name = "CommandCancel"
        Me.CommandCancel.Size = New System.Drawing.Size(92, 30)
        Me.CommandCancel.TabIndex = 1
        Me.CommandCancel.Text = "Cancel"
        Me.CommandCancel.UseVisualStyleBackColor = True
        '
        'FormImageProcessingSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(375, 307)
        Me.Controls.Add(Me.CommandCancel)
        Me.Controls.Add(Me.CommandApply)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormImageProcessingSetting"
        Me.Text = "FormImageProcessingSetting"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents CommandApply As System.Windows.Forms.Button
    Friend WithEvents CommandCancel As System.Windows.Forms.Button
End Class
