<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormConverter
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
        Me.components = New System.ComponentModel.Container()
        Me.CommandConvert = New System.Windows.Forms.Button()
        Me.OpenFileDialog = New System.Windows.Forms.OpenFileDialog()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.CommandExit = New System.Windows.Forms.Button()
        Me.LabelXML = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CommandOpenXML = New System.Windows.Forms.Button()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.TextXStep = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.LabelPathOutput = New System.Windows.Forms.Label()
        Me.CommandSelectFolder = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.FileSystemWatcher1 = New System.IO.FileSystemWatcher()
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog()
        Me.ProgressBar2 = New System.Windows.Forms.ProgressBar()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.LabelInput = New System.Windows.Forms.Label()
        Me.ProgressBar3 = New System.Windows.Forms.ProgressBar()
        Me.LabelP1 = New System.Windows.Forms.Label()
        Me.LabelP2 = New System.Windows.Forms.Label()
        Me.LabelP3 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'CommandConvert
        '
        Me.CommandConvert.Location = New System.Drawing.Point(654, 140)
        Me.CommandConvert.Name = "CommandConvert"
        Me.CommandConvert.Size = New System.Drawing.Size(98, 25)
        Me.CommandConvert.TabIndex = 0
        Me.CommandConvert.Text = "Data convertion"
        Me.CommandConvert.UseVisualStyleBackColor = True
        '
        'OpenFileDialog
        '
        Me.OpenFileDialog.FileName = "OpenFileDialog1"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(220, 147)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(200, 18)
        Me.ProgressBar1.TabIndex = 1
        '
        'CommandExit
        '
        Me.CommandExit.Location = New System.Drawing.Point(761, 140)
        Me.CommandExit.Name = "CommandExit"
        Me.CommandExit.Size = New System.Drawing.Size(100, 25)
        Me.CommandExit.TabIndex = 2
        Me.CommandExit.Text = "Cancel"
        Me.CommandExit.UseVisualStyleBackColor = True
        '
        'LabelXML
        '
        Me.LabelXML.BackColor = System.Drawing.Color.White
        Me.LabelXML.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelXML.Location = New System.Drawing.Point(527, 10)
        Me.LabelXML.Name = "LabelXML"
        Me.LabelXML.Size = New System.Drawing.Size(190, 25)
        Me.LabelXML.TabIndex = 3
        Me.LabelXML.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(724, 17)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "File Config."
        '
        'CommandOpenXML
        '
        Me.CommandOpenXML.Location = New System.Drawing.Point(858, 41)
        Me.CommandOpenXML.Name = "CommandOpenXML"
        Me.CommandOpenXML.Size = New System.Drawing.Size(36, 20)
        Me.CommandOpenXML.TabIndex = 7
        Me.CommandOpenXML.Text = "..."
        Me.CommandOpenXML.UseVisualStyleBackColor = True
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Enabled = False
        Me.CheckBox1.Location = New System.Drawing.Point(11, 17)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(72, 17)
        Me.CheckBox1.TabIndex = 8
        Me.CheckBox1.Text = "Raw data"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(161, 17)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(100, 17)
        Me.CheckBox2.TabIndex = 9
        Me.CheckBox2.Text = "Processed data"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'TextXStep
        '
        Me.TextXStep.Location = New System.Drawing.Point(463, 112)
        Me.TextXStep.Name = "TextXStep"
        Me.TextXStep.Size = New System.Drawing.Size(79, 20)
        Me.TextXStep.TabIndex = 10
        Me.TextXStep.Text = "100"
        Me.TextXStep.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(548, 115)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(39, 13)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Label2"
        '
        'LabelPathOutput
        '
        Me.LabelPathOutput.BackColor = System.Drawing.Color.White
        Me.LabelPathOutput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelPathOutput.Location = New System.Drawing.Point(14, 70)
        Me.LabelPathOutput.Name = "LabelPathOutput"
        Me.LabelPathOutput.Size = New System.Drawing.Size(704, 25)
        Me.LabelPathOutput.TabIndex = 12
        Me.LabelPathOutput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CommandSelectFolder
        '
        Me.CommandSelectFolder.Location = New System.Drawing.Point(858, 70)
        Me.CommandSelectFolder.Name = "CommandSelectFolder"
        Me.CommandSelectFolder.Size = New System.Drawing.Size(36, 20)
        Me.CommandSelectFolder.TabIndex = 13
        Me.CommandSelectFolder.Text = "..."
        Me.CommandSelectFolder.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(724, 77)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(39, 13)
        Me.Label3.TabIndex = 14
        Me.Label3.Text = "Label3"
        '
        'FileSystemWatcher1
        '
        Me.FileSystemWatcher1.EnableRaisingEvents = True
        Me.FileSystemWatcher1.SynchronizingObject = Me
        '
        'ProgressBar2
        '
        Me.ProgressBar2.Location = New System.Drawing.Point(14, 147)
        Me.ProgressBar2.Name = "ProgressBar2"
        Me.ProgressBar2.Size = New System.Drawing.Size(200, 18)
        Me.ProgressBar2.TabIndex = 15
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(325, 17)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(87, 17)
        Me.CheckBox3.TabIndex = 16
        Me.CheckBox3.Text = "Position data"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.CheckBox3)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 97)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(440, 37)
        Me.GroupBox1.TabIndex = 17
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GroupBox1"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(725, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(39, 13)
        Me.Label4.TabIndex = 19
        Me.Label4.Text = "Label4"
        '
        'LabelInput
        '
        Me.LabelInput.BackColor = System.Drawing.Color.White
        Me.LabelInput.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LabelInput.Location = New System.Drawing.Point(14, 41)
        Me.LabelInput.Name = "LabelInput"
        Me.LabelInput.Size = New System.Drawing.Size(704, 25)
        Me.LabelInput.TabIndex = 18
        Me.LabelInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressBar3
        '
        Me.ProgressBar3.Location = New System.Drawing.Point(426, 147)
        Me.ProgressBar3.Name = "ProgressBar3"
        Me.ProgressBar3.Size = New System.Drawing.Size(200, 18)
        Me.ProgressBar3.TabIndex = 20
        '
        'LabelP1
        '
        Me.LabelP1.Location = New System.Drawing.Point(16, 167)
        Me.LabelP1.Name = "LabelP1"
        Me.LabelP1.Size = New System.Drawing.Size(197, 16)
        Me.LabelP1.TabIndex = 21
        Me.LabelP1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelP2
        '
        Me.LabelP2.Location = New System.Drawing.Point(223, 168)
        Me.LabelP2.Name = "LabelP2"
        Me.LabelP2.Size = New System.Drawing.Size(197, 16)
        Me.LabelP2.TabIndex = 22
        Me.LabelP2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelP3
        '
        Me.LabelP3.Location = New System.Drawing.Point(426, 168)
        Me.LabelP3.Name = "LabelP3"
        Me.LabelP3.Size = New System.Drawing.Size(200, 16)
        Me.LabelP3.TabIndex = 23
        Me.LabelP3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Timer1
        '
        '
        'FormConverter
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(899, 190)
        Me.Controls.Add(Me.LabelP3)
        Me.Controls.Add(Me.LabelP2)
        Me.Controls.Add(Me.LabelP1)
        Me.Controls.Add(Me.ProgressBar3)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.LabelInput)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.ProgressBar2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.CommandSelectFolder)
        Me.Controls.Add(Me.LabelPathOutput)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TextXStep)
        Me.Controls.Add(Me.CommandOpenXML)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.LabelXML)
        Me.Controls.Add(Me.CommandExit)
        Me.Controls.Add(Me.CommandConvert)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormConverter"
        Me.Text = "One Vision to Gred-HD Converter"
        CType(Me.FileSystemWatcher1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents CommandConvert As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents CommandExit As System.Windows.Forms.Button
    Friend WithEvents LabelXML As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents CommandOpenXML As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents TextXStep As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents LabelPathOutput As System.Windows.Forms.Label
    Friend WithEvents CommandSelectFolder As System.Windows.Forms.Button
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents FileSystemWatcher1 As System.IO.FileSystemWatcher
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents ProgressBar2 As System.Windows.Forms.ProgressBar
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelInput As System.Windows.Forms.Label
    Friend WithEvents ProgressBar3 As System.Windows.Forms.ProgressBar
    Friend WithEvents LabelP3 As System.Windows.Forms.Label
    Friend WithEvents LabelP2 As System.Windows.Forms.Label
    Friend WithEvents LabelP1 As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer

End Class
