<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormDebug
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
        Me.DataGrid = New System.Windows.Forms.DataGridView()
        Me.IdChannel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Sweeps = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Interpolatated = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SentSweeps = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MinDx = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DxMax = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DataGrid
        '
        Me.DataGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DataGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.IdChannel, Me.Sweeps, Me.Interpolatated, Me.SentSweeps, Me.MinDx, Me.DxMax})
        Me.DataGrid.Location = New System.Drawing.Point(18, 18)
        Me.DataGrid.Name = "DataGrid"
        Me.DataGrid.Size = New System.Drawing.Size(526, 665)
        Me.DataGrid.TabIndex = 0
        '
        'IdChannel
        '
        Me.IdChannel.HeaderText = "Channel"
        Me.IdChannel.Name = "IdChannel"
        Me.IdChannel.Width = 50
        '
        'Sweeps
        '
        Me.Sweeps.HeaderText = "Sweeps"
        Me.Sweeps.Name = "Sweeps"
        Me.Sweeps.Width = 80
        '
        'Interpolatated
        '
        Me.Interpolatated.HeaderText = "Interpolatated"
        Me.Interpolatated.Name = "Interpolatated"
        Me.Interpolatated.Width = 80
        '
        'SentSweeps
        '
        Me.SentSweeps.HeaderText = "SentSweeps"
        Me.SentSweeps.Name = "SentSweeps"
        Me.SentSweeps.Width = 80
        '
        'MinDx
        '
        Me.MinDx.HeaderText = "Dx min"
        Me.MinDx.Name = "MinDx"
        Me.MinDx.Width = 80
        '
        'DxMax
        '
        Me.DxMax.HeaderText = "Dx max"
        Me.DxMax.Name = "DxMax"
        Me.DxMax.Width = 80
        '
        'FormDebug
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(575, 695)
        Me.Controls.Add(Me.DataGrid)
        Me.Name = "FormDebug"
        Me.Text = "FormDebug"
        CType(Me.DataGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents DataGrid As System.Windows.Forms.DataGridView
    Friend WithEvents IdChannel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Sweeps As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Interpolatated As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SentSweeps As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents MinDx As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DxMax As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
