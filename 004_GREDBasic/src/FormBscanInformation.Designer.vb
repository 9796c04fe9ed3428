<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormBscanInformation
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
        Me.LabelName = New System.Windows.Forms.Label()
        Me.LabelIdChannel = New System.Windows.Forms.Label()
        Me.LabelIdScan = New System.Windows.Forms.Label()
        Me.LabelCampY = New System.Windows.Forms.Label()
        Me.LabelCampX = New System.Windows.Forms.Label()
        Me.LabelRange = New System.Windows.Forms.Label()
        Me.LabelDepthCell = New System.Windows.Forms.Label()
        Me.LabelXcell = New System.Windows.Forms.Label()
        Me.LabelAntennaRX = New System.Windows.Forms.Label()
        Me.LabelAntennaTx = New System.Windows.Forms.Label()
        Me.LabelXYZ = New System.Windows.Forms.Label()
        Me.LabelPath = New System.Windows.Forms.Label()
        Me.Tab1 = New System.Windows.Forms.DataGridView()
        Me.ProcessStep = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LabelFreq_MHz = New System.Windows.Forms.Label()
        CType(Me.Tab1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LabelName
        '
        Me.LabelName.BackColor = System.Drawing.Color.White
        Me.LabelName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelName.Location = New System.Drawing.Point(0, 35)
        Me.LabelName.Name = "LabelName"
        Me.LabelName.Size = New System.Drawing.Size(163, 25)
        Me.LabelName.TabIndex = 0
        Me.LabelName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelIdChannel
        '
        Me.LabelIdChannel.BackColor = System.Drawing.Color.White
        Me.LabelIdChannel.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelIdChannel.Location = New System.Drawing.Point(166, 35)
        Me.LabelIdChannel.Name = "LabelIdChannel"
        Me.LabelIdChannel.Size = New System.Drawing.Size(163, 25)
        Me.LabelIdChannel.TabIndex = 1
        Me.LabelIdChannel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelIdScan
        '
        Me.LabelIdScan.BackColor = System.Drawing.Color.White
        Me.LabelIdScan.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelIdScan.Location = New System.Drawing.Point(332, 35)
        Me.LabelIdScan.Name = "LabelIdScan"
        Me.LabelIdScan.Size = New System.Drawing.Size(163, 25)
        Me.LabelIdScan.TabIndex = 2
        Me.LabelIdScan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelCampY
        '
        Me.LabelCampY.BackColor = System.Drawing.Color.White
        Me.LabelCampY.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelCampY.Location = New System.Drawing.Point(166, 69)
        Me.LabelCampY.Name = "LabelCampY"
        Me.LabelCampY.Size = New System.Drawing.Size(163, 25)
        Me.LabelCampY.TabIndex = 4
        Me.LabelCampY.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelCampX
        '
        Me.LabelCampX.BackColor = System.Drawing.Color.White
        Me.LabelCampX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelCampX.Location = New System.Drawing.Point(0, 69)
        Me.LabelCampX.Name = "LabelCampX"
        Me.LabelCampX.Size = New System.Drawing.Size(163, 25)
        Me.LabelCampX.TabIndex = 3
        Me.LabelCampX.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelRange
        '
        Me.LabelRange.BackColor = System.Drawing.Color.White
        Me.LabelRange.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelRange.Location = New System.Drawing.Point(332, 103)
        Me.LabelRange.Name = "LabelRange"
        Me.LabelRange.Size = New System.Drawing.Size(163, 25)
        Me.LabelRange.TabIndex = 7
        Me.LabelRange.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelDepthCell
        '
        Me.LabelDepthCell.BackColor = System.Drawing.Color.White
        Me.LabelDepthCell.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelDepthCell.Location = New System.Drawing.Point(166, 103)
        Me.LabelDepthCell.Name = "LabelDepthCell"
        Me.LabelDepthCell.Size = New System.Drawing.Size(163, 25)
        Me.LabelDepthCell.TabIndex = 6
        Me.LabelDepthCell.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelXcell
        '
        Me.LabelXcell.BackColor = System.Drawing.Color.White
        Me.LabelXcell.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelXcell.Location = New System.Drawing.Point(0, 103)
        Me.LabelXcell.Name = "LabelXcell"
        Me.LabelXcell.Size = New System.Drawing.Size(163, 25)
        Me.LabelXcell.TabIndex = 5
        Me.LabelXcell.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelAntennaRX
        '
        Me.LabelAntennaRX.BackColor = System.Drawing.Color.White
        Me.LabelAntennaRX.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelAntennaRX.Location = New System.Drawing.Point(166, 137)
        Me.LabelAntennaRX.Name = "LabelAntennaRX"
        Me.LabelAntennaRX.Size = New System.Drawing.Size(163, 25)
        Me.LabelAntennaRX.TabIndex = 9
        Me.LabelAntennaRX.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelAntennaTx
        '
        Me.LabelAntennaTx.BackColor = System.Drawing.Color.White
        Me.LabelAntennaTx.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelAntennaTx.Location = New System.Drawing.Point(0, 137)
        Me.LabelAntennaTx.Name = "LabelAntennaTx"
        Me.LabelAntennaTx.Size = New System.Drawing.Size(163, 25)
        Me.LabelAntennaTx.TabIndex = 8
        Me.LabelAntennaTx.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelXYZ
        '
        Me.LabelXYZ.BackColor = System.Drawing.Color.White
        Me.LabelXYZ.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelXYZ.Location = New System.Drawing.Point(0, 172)
        Me.LabelXYZ.Name = "LabelXYZ"
        Me.LabelXYZ.Size = New System.Drawing.Size(329, 25)
        Me.LabelXYZ.TabIndex = 10
        Me.LabelXYZ.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelPath
        '
        Me.LabelPath.BackColor = System.Drawing.Color.White
        Me.LabelPath.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelPath.Location = New System.Drawing.Point(0, 3)
        Me.LabelPath.Name = "LabelPath"
        Me.LabelPath.Size = New System.Drawing.Size(494, 25)
        Me.LabelPath.TabIndex = 14
        Me.LabelPath.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Tab1
        '
        Me.Tab1.AllowUserToAddRows = False
        Me.Tab1.AllowUserToDeleteRows = False
        Me.Tab1.AllowUserToResizeColumns = False
        Me.Tab1.AllowUserToResizeRows = False
        Me.Tab1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.Tab1.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ProcessStep})
        Me.Tab1.Location = New System.Drawing.Point(4, 206)
        Me.Tab1.MultiSelect = False
        Me.Tab1.Name = "Tab1"
        Me.Tab1.RowHeadersVisible = False
        Me.Tab1.ShowCellErrors = False
        Me.Tab1.ShowCellToolTips = False
        Me.Tab1.ShowEditingIcon = False
        Me.Tab1.ShowRowErrors = False
        Me.Tab1.Size = New System.Drawing.Size(325, 133)
        Me.Tab1.TabIndex = 15
        '
        'ProcessStep
        '
        Me.ProcessStep.FillWeight = 250.0!
        Me.ProcessStep.HeaderText = "Processing steps"
        Me.ProcessStep.Name = "ProcessStep"
        Me.ProcessStep.ReadOnly = True
        Me.ProcessStep.Width = 250
        '
        'LabelFreq_MHz
        '
        Me.LabelFreq_MHz.BackColor = System.Drawing.Color.White
        Me.LabelFreq_MHz.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelFreq_MHz.Location = New System.Drawing.Point(331, 137)
        Me.LabelFreq_MHz.Name = "LabelFreq_MHz"
        Me.LabelFreq_MHz.Size = New System.Drawing.Size(163, 25)
        Me.LabelFreq_MHz.TabIndex = 16
        Me.LabelFreq_MHz.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FormBscanInformation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(500, 345)
        Me.Controls.Add(Me.LabelFreq_MHz)
        Me.Controls.Add(Me.Tab1)
        Me.Controls.Add(Me.LabelPath)
        Me.Controls.Add(Me.LabelXYZ)
        Me.Controls.Add(Me.LabelAntennaRX)
        Me.Controls.Add(Me.LabelAntennaTx)
        Me.Controls.Add(Me.LabelRange)
        Me.Controls.Add(Me.LabelDepthCell)
        Me.Controls.Add(Me.LabelXcell)
        Me.Controls.Add(Me.LabelCampY)
        Me.Controls.Add(Me.LabelCampX)
        Me.Controls.Add(Me.LabelIdScan)
        Me.Controls.Add(Me.LabelIdChannel)
        Me.Controls.Add(Me.LabelName)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormBscanInformation"
        Me.Text = "general informations"
        CType(Me.Tab1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents LabelName As System.Windows.Forms.Label
    Friend WithEvents LabelIdChannel As System.Windows.Forms.Label
    Friend WithEvents LabelIdScan As System.Windows.Forms.Label
    Friend WithEvents LabelCampY As System.Windows.Forms.Label
    Friend WithEvents LabelCampX As System.Windows.Forms.Label
    Friend WithEvents LabelRange As System.Windows.Forms.Label
    Friend WithEvents LabelDepthCell As System.Windows.Forms.Label
    Friend WithEvents LabelXcell As System.Windows.Forms.Label
    Friend WithEvents LabelAntennaRX As System.Windows.Forms.Label
    Friend WithEvents LabelAntennaTx As System.Windows.Forms.Label
    Friend WithEvents LabelXYZ As System.Windows.Forms.Label
    Friend WithEvents LabelPath As System.Windows.Forms.Label
    Friend WithEvents ProcessStep As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Tab1 As System.Windows.Forms.DataGridView
    Friend WithEvents LabelFreq_MHz As System.Windows.Forms.Label
End Class
