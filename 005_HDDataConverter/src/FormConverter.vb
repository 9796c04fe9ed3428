' Converts a mission folder's raw scan data into the GRED_HD output layout from a single window.
' On load, mission.dat gives the mission folder, whose system XML is found and read through the
' native configuration library. The user may then pick another XML or another output folder.
' Convert checks the X step, builds a sorted swath list from RAW*.Scan headers and runs a DT pass
' over the swaths, adding D20 and D21 passes when CheckBox2 is set. SystemConfig, MissionPath and
' SWaths are the state these steps share, and Convert is enabled only after an XML has been
' chosen.
Imports System.Runtime.InteropServices

Public Class FormConverter
    Dim ApplicationPath As String
    Dim Language As New Interpreter.Language
    Dim MissionPath As String
    Dim SystemConfig As New GPRConfigurationNET.GPR_System_Configuration()
    Dim DataManager As New DataManagerNET.DataManager
    Dim SWaths As New Collection
    ''' <summary>
    ''' Allowed X-step range in base X units, checked by ValidData after converting the text box
    ''' from display units.
    ''' </summary>
    Dim MinXStep As Single = 20
    Dim MaxXstep As Single = 400
    ''' <summary>
    ''' Default X step in base units, reset by DefineLimits to 100 or 400 depending on the mission's
    ''' GPS data.
    ''' </summary>
    Dim XDefault = 400

    ''' <summary>
    ''' Native reader taking the XML path as a Unicode string; its integer result is used by LoadXML
    ''' as a GCHandle pointer.
    ''' </summary>
    <DllImport("GPRConfiguration.dll", CharSet:=CharSet.Unicode, EntryPoint:="readConfiguration")> _
    Public Shared Function readConfiguration(ByVal path As String) As Integer
    End Function
    ''' <summary>
    ''' Copies the native library's last error text into the caller's buffer as an ANSI string.
    ''' </summary>
    <DllImport("GPRConfiguration.dll", EntryPoint:="lastError")> _
    Public Shared Sub lastError(<MarshalAs(UnmanagedType.LPStr)> ByVal e As System.Text.StringBuilder)
    End Sub

    ''' <summary>
    ''' Turns the native result into a GCHandle and casts its target to the managed configuration,
    ''' which is handed back through the ByRef argument.
    ''' </summary>
    Public Sub LoadXML(ByVal FileName As String, ByRef managed As GPRConfigurationNET.GPR_System_Configuration)
        Dim ApplicationPath As String
        ApplicationPath = My.Application.Info.DirectoryPath
        Dim intPtr As IntPtr = CType(readConfiguration(FileName), IntPtr)
        Dim obj As Runtime.InteropServices.GCHandle
        obj = Runtime.InteropServices.GCHandle.FromIntPtr(intPtr)
        managed = CType(obj.Target, GPRConfigurationNET.GPR_System_Configuration)
        ' An empty DADs list marks a failed read. The native error text is then fetched into a
        ' 512-character buffer and shown, and Convert stays off.
        If managed.DADs.Count = 0 Then
            Dim ss As New System.Text.StringBuilder(512)
            lastError(ss)
            MsgBox(ss.ToString, MsgBoxStyle.Exclamation)
            CommandConvert.Enabled = False
        End If
    End Sub
    Private Sub FormConverter_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim FileNumber As Integer
        Const DebugActive As Boolean = False
        ApplicationPath = My.Application.Info.DirectoryPath

        ' When GRED_3D_STREAM is set, it replaces the executable folder both as the current
        ' directory and as the base for Language.txt and mission.dat.
        If Environ("GRED_3D_STREAM") <> "" Then
            ChDir(Environ("GRED_3D_STREAM"))
            'Windows 2000 non imposta il campo PATH
            ApplicationPath = Environ("GRED_3D_STREAM")
        End If

        Language.Init(ApplicationPath, "Language.txt")
        GRED_Basic.Utility.Init(ApplicationPath)
        If (My.Computer.FileSystem.FileExists(ApplicationPath & "\Temp\Units.dat") And DebugActive) Then
            FileNumber = FreeFile()
            FileOpen(FileNumber, ApplicationPath & "\Temp\Units.dat", OpenMode.Input)
            Do While Not EOF(FileNumber)
                If LineInput(FileNumber) = "<X_AXIS>" Then
                    GRED_Basic.Utility.InitXUnits(LineInput(FileNumber))
                End If
            Loop
            FileClose(FileNumber)
        End If
        ' Every caption comes from the language table by index, so the form's text follows
        ' Language.txt.
        Me.Text = Language.Keys(382)
        Label1.Text = Language.Keys(383)

        CheckBox1.Text = Language.Keys(430)
        CheckBox2.Text = Language.Keys(431)
        CheckBox3.Text = Language.Keys(437)
        Label2.Text = Language.Keys(432) & " " & GRED_Basic.Utility.NEW_X_AXIS
        Label3.Text = Language.Keys(433)
        GroupBox1.Text = Language.Keys(438)
        Label4.Text = Language.Keys(439)
        LabelP1.Text = Language.Keys(446)
        LabelP2.Text = Language.Keys(447)
        LabelP3.Text = Language.Keys(448)
        CommandExit.Text = Language.Keys(1)
        CommandConvert.Text = Language.Keys(384)
        CommandConvert.Enabled = False

        ' The first line of mission.dat is taken as the mission folder, and the search for its
        ' system XML starts there.
        If My.Computer.FileSystem.FileExists(ApplicationPath & DirectorySeparator & "mission.dat") Then
            FileNumber = FreeFile()
            FileOpen(FileNumber, ApplicationPath & DirectorySeparator & "mission.dat", OpenMode.Input)
            MissionPath = LineInput(FileNumber)
            LabelInput.Text = MissionPath
            LabelXML.Text = FindFileXml(MissionPath)
            ' With no XML found the program ends after the message, whatever button is pressed.
            If LabelXML.Text = "" Then
                MsgBox(Language.Keys(383) & Language.Keys(385), MsgBoxStyle.YesNoCancel)
                End
            End If

            OpenFileDialog.InitialDirectory = MissionPath
            FileClose(FileNumber)
            CommandConvert.Enabled = (LabelXML.Text <> "")
            If CommandConvert.Enabled Then
                LoadXML(MissionPath & DirectorySeparator & LabelXML.Text, SystemConfig)
            End If
            ' The default output is a GRED_HD subfolder of the mission, which Convert wipes and
            ' recreates before writing.
            LabelPathOutput.Text = MissionPath & DirectorySeparator & "GRED_HD"
            DefineLimits()
        End If
    End Sub

    ''' <summary>
    ''' Picks the default X step from the mission's GPS data and shows it in display units: 100 when
    ''' PPS is enabled, otherwise 400, and 400 when no mission folder is set.
    ''' </summary>
    Private Sub DefineLimits()
        Dim MyGPSData As GPSData
        XDefault = 400
        If Not MissionPath = "" Then
            MyGPSData = New GPSData
            MyGPSData.Init(MissionPath, 1)
            If MyGPSData.PPSEnabled Then
                XDefault = 100
            Else
                XDefault = 400
            End If
        End If
        TextXStep.Text = GRED_Basic.Utility.ConvXToNewSTND(1, XDefault)
    End Sub

    ''' <summary>
    ''' Returns the name of the last XML file in the folder, without the folder part, or an empty
    ''' string when there is none.
    ''' </summary>
    Private Function FindFileXml(ByVal Path As String) As String
        Dim FileListXml As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim i As Integer
        If My.Computer.FileSystem.DirectoryExists(Path) Then
            FindFileXml = ""
            FileListXml = My.Computer.FileSystem.GetFiles(Path, FileIO.SearchOption.SearchTopLevelOnly, "*.XML")
            For i = 0 To FileListXml.Count - 1
                ' Only names whose last three characters read XML in any case are kept.
                If UCase(Mid(FileListXml(i), Len(FileListXml(i)) - 2, 3)) = "XML" Then
                    FindFileXml = FileListXml(i)
                End If
            Next
            ' Drops the folder and its separator, so for Path "C:\M" the file "C:\M\a.xml" becomes
            ' "a.xml" (Mid from position 6).
            FindFileXml = Mid(FindFileXml, Len(Path) + 2)
        End If
    End Function

    ''' <summary>
    ''' Loads a user-chosen XML and makes its folder the new mission folder.
    ''' </summary>
    Private Sub CommandOpenXML_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandOpenXML.Click
        Dim PosBackSlash$
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "System Config File (*.XML)|*.XML"
        OpenFileDialog1.Title = Language.Keys(440)
        OpenFileDialog1.ShowDialog()
        If Not OpenFileDialog1.FileName = "" Then
            'read xml
            LoadXML(OpenFileDialog1.FileName, SystemConfig)
            ' Walks back from the end to the last separator, so "C:\M\sys.xml" stops at 5, giving
            ' "sys.xml" and the mission folder "C:\M".
            PosBackSlash = Len(OpenFileDialog1.FileName)
            Do While Not Mid(OpenFileDialog1.FileName, PosBackSlash, 1) = DirectorySeparator
                PosBackSlash = PosBackSlash - 1
            Loop
            LabelXML.Text = Mid(OpenFileDialog1.FileName, PosBackSlash + 1)
            MissionPath = Mid(OpenFileDialog1.FileName, 1, PosBackSlash - 1)
            LabelInput.Text = MissionPath
            ' Choosing an XML resets the output to the default GRED_HD folder, discarding any
            ' folder picked earlier.
            LabelPathOutput.Text = MissionPath & DirectorySeparator & "GRED_HD"
            DefineLimits()
        End If
        ' Convert needs both a file name and a configuration with at least one DAD, the same test
        ' LoadXML uses for a failed read.
        CommandConvert.Enabled = (LabelXML.Text <> "") AndAlso SystemConfig.DADs.Count > 0
    End Sub

    Private Sub CommandConvert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandConvert.Click
        LoadPropagationVelocity(LabelInput.Text)
        Dim MyDXISwath As New DXISwath
        Dim StepCells As Integer
        Dim assume_zero_pos As Boolean
        Dim i As Integer

        assume_zero_pos = False

        ApplyPos = CheckBox3.Checked

        ' Without any .pos file the user is asked to go on with zero positions; No ends the
        ' program.
        If My.Computer.FileSystem.GetFiles(MissionPath, FileIO.SearchOption.SearchTopLevelOnly, "*.pos").Count = 0 Then
            If MsgBox(Language.Keys(442), MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                assume_zero_pos = True
            Else
                End
            End If
        End If


        ' ValidData shows its own message and returns False on a bad X step, so nothing below
        ' runs.
        If ValidData() Then
            'init config
            DataManager.SetRadarConfiguration(SystemConfig)
            MySystemConfig = SystemConfig
            SystemConfigName = UCase(SystemConfig.Name)
            DataManager.Init(ApplicationPath)
            DataManager.SetWorkingArea(MissionPath, MissionPath, MissionPath, MissionPath)
            ProgressBar1.Maximum = 1
            ProgressBar1.Value = 0
            CheckBox2.Enabled = False
            CheckBox3.Enabled = False
            CommandConvert.Enabled = False
            CommandSelectFolder.Enabled = False
            CommandOpenXML.Enabled = False
            TextXStep.Enabled = False
            Label2.Enabled = False


            Dim MyOutputPath As String
            Dim IdLine As Integer
            Dim Zone As String
            Dim OutName As String
            If MissionPath <> "" Then
                MyOutputPath = LabelPathOutput.Text
                ' Only the default GRED_HD folder is deleted and recreated, so a folder chosen
                ' through CommandSelectFolder keeps its contents.
                If MyOutputPath = MissionPath & DirectorySeparator & "GRED_HD" Then
                    If My.Computer.FileSystem.DirectoryExists(MyOutputPath) Then
                        My.Computer.FileSystem.DeleteDirectory(MyOutputPath, FileIO.DeleteDirectoryOption.DeleteAllContents)
                    End If

                    My.Computer.FileSystem.CreateDirectory(MyOutputPath)
                End If
                'Write Line0 Info
                Dim files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                files = My.Computer.FileSystem.GetFiles(MissionPath, FileIO.SearchOption.SearchTopLevelOnly, "*.LineZero")
                For i = 0 To files.Count - 1
                    Zone = Mid(files(i), Len(MissionPath) + 2)
                    OutName = MyOutputPath & DirectorySeparator & "Zone1.LineZero"
                    ' Every match goes to the same name, so the last .LineZero file is the one kept.
                    My.Computer.FileSystem.CopyFile(files(i), OutName, True)
                Next

                Dim XCell As Single
                Dim New_dT As Single

                XCell = 0.001
                ' XCell is the largest cell size across channels, with 0.001 as the floor when
                ' there are no channels.
                For IdLine = 0 To SystemConfig.Channels.Count - 1
                    XCell = Math.Max(XCell, SystemConfig.Channels(IdLine).XCell)
                Next

                ' The X step is rounded to whole cells: a step of 400 with XCell 1.5 gives 266.67,
                ' which the Integer assignment rounds to 267.
                StepCells = CLng(GRED_Basic.Utility.ConvNewSTNDToX(TextXStep.Text)) / XCell

                ' New_dT is the whole-cell step rounded to three decimals, so 267 × 1.5 gives
                ' 400.5.
                New_dT = CLng(1000 * StepCells * XCell) / 1000


                CommandConvert.Enabled = False
                Application.DoEvents()
                FillSWathList()
                MissionData.Reset()
                If CheckBox2.Checked Then
                    ' The second progress bar counts one step per swath per pass, which makes
                    ' three passes when D20 and D21 are added.
                    ProgressBar2.Maximum = SWaths.Count * 3
                Else
                    ProgressBar2.Maximum = SWaths.Count
                End If
                ProgressBar2.Value = 0
                Dim mySwathCounter As Integer
                For mySwathCounter = 1 To SWaths.Count
                    ProgressBar2.Value = ProgressBar2.Value + 1
                    Application.DoEvents()
                    ' Only the DT pass skips swaths that fail CheckSwath and honours
                    ' assume_zero_pos; the D20 and D21 passes try every swath with False.
                    If CheckSwath(SWaths(mySwathCounter)) Then
                        If MyDXISwath.InitFromFiles(assume_zero_pos, DataManager, SystemConfig, ApplicationPath, MissionPath, "DT", SWaths(mySwathCounter)) Then
                            MyDXISwath.ConvertIntoDT(MyOutputPath, "DT", New_dT, Me)
                        End If
                    End If
                Next

                If CheckBox2.Checked Then
                    MissionData.Reset()
                    For mySwathCounter = 1 To SWaths.Count
                        ProgressBar2.Value = ProgressBar2.Value + 1
                        Application.DoEvents()
                        If MyDXISwath.InitFromFiles(False, DataManager, SystemConfig, ApplicationPath, MissionPath, "D20", SWaths(mySwathCounter)) Then
                            MyDXISwath.ConvertIntoDT(MyOutputPath, "D20", New_dT, Me)
                        End If
                    Next
                End If

                If CheckBox2.Checked Then
                    MissionData.Reset()
                    For mySwathCounter = 1 To SWaths.Count
                        ProgressBar2.Value = ProgressBar2.Value + 1
                        Application.DoEvents()
                        If MyDXISwath.InitFromFiles(False, DataManager, SystemConfig, ApplicationPath, MissionPath, "D21", SWaths(mySwathCounter)) Then
                            MyDXISwath.ConvertIntoDT(MyOutputPath, "D21", New_dT, Me)
                        End If
                    Next
                End If


                ' With CheckBox3 set, OneVisionSource.txt in the output gets an optional
                ' internal-positioning tag and the encoder's Xs and Ys, and an empty copy is
                ' written in the mission folder.
                If CheckBox3.Checked Then
                    If (Not NmeaExist) Or (True) Then
                        'write One vision Source
                        Dim MyGPSData As GPSData
                        MyGPSData = New GPSData
                        MyGPSData.Init(MissionPath, 1)
                        IdLine = FreeFile()
                        FileOpen(IdLine, MyOutputPath & DirectorySeparator & "OneVisionSource.txt", OpenMode.Output)
                        If MyGPSData.InternalPositioning Then
                            PrintLine(IdLine, "<INTERNAL POSITIONING>")
                        End If
                        PrintLine(IdLine, "<ENCODER POSITION>")
                        WriteLine(IdLine, SystemConfig.Encoder.Xs, SystemConfig.Encoder.Ys)
                        FileClose(IdLine)
                    End If
                    IdLine = FreeFile()
                    ' Opening for Output and closing at once leaves an empty file, replacing any
                    ' earlier content.
                    FileOpen(IdLine, MissionPath & DirectorySeparator & "OneVisionSource.txt", OpenMode.Output)
                    FileClose(IdLine)
                End If

                Dim VTFiles As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
                ' .VT files left in the output by the passes are deleted before mission.info is
                ' written.
                VTFiles = My.Computer.FileSystem.GetFiles(MyOutputPath, FileIO.SearchOption.SearchTopLevelOnly, "*.VT")
                For IdLine = 0 To VTFiles.Count - 1
                    Kill(VTFiles(IdLine))
                Next

                'Write mission.info
                WriteMissionInfo(MyOutputPath)
            End If

            Dim strComment As String
            strComment = ""
            ' The final message lists the swaths CheckSwath rejected, separated by commas after
            ' the Keys(441) heading.
            If Comments.Count > 0 Then
                strComment = Language.Keys(441)
                For IdLine = 1 To Comments.Count
                    strComment = strComment + " " + Comments(IdLine)
                    If Not IdLine = Comments.Count Then
                        strComment = strComment & ","
                    End If
                Next
            End If
            MsgBox(Language.Keys(436) & " " & strComment)
            ' Starting the timer ends the program on its fifth tick after the message is closed.
            Timer1.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' A swath passes only when at least one matching TS text file exists and every match is
    ''' non-empty; a failing swath's id is added to Comments.
    ''' </summary>
    Private Function CheckSwath(ByVal IdSwath As Integer) As Boolean
        Dim fileName As String
        Dim filesMusk As String
        Dim i As Integer

        ' The id is padded to four digits through 10000 + IdSwath: swath 7 gives "10007", so the
        ' mask is "TS_0007_*.txt".
        filesMusk = "TS_" & Mid(10000 + IdSwath, 2) & "_*.txt"
        Dim Files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Files = My.Computer.FileSystem.GetFiles(MissionPath, FileIO.SearchOption.SearchTopLevelOnly, filesMusk)

        CheckSwath = False
        If Files.Count > 0 Then
            CheckSwath = True
            For i = 0 To Files.Count - 1
                fileName = Files(i)
                Dim fileInfo As IO.FileInfo
                fileInfo = My.Computer.FileSystem.GetFileInfo(fileName)
                CheckSwath = CheckSwath And (fileInfo.Length > 0)
            Next
        End If

        If Not CheckSwath Then
            Comments.Add(CStr(IdSwath))
        End If
    End Function
    ''' <summary>
    ''' A step that is non-numeric or out of range raises an error caught by Err_ValidData, which
    ''' shows strComment and returns False.
    ''' </summary>
    Private Function ValidData() As Boolean
        On Error GoTo Err_ValidData
        ValidData = False
        Dim strComment As String
        Dim XStep As Single
        TextXStep.Focus()
        strComment = Language.Keys(432) + ": " + Language.Keys(84)
        XStep = TextXStep.Text
        XStep = GRED_Basic.Utility.ConvNewSTNDToX(TextXStep.Text)
        If XStep < MinXStep Or XStep > MaxXstep Then
            strComment = Language.Keys(432) & " " & Language.Keys(348) & ": " & GRED_Basic.Utility.ConvXToNewSTND(1, MinXStep) & "  -  " & GRED_Basic.Utility.ConvXToNewSTND(1, MaxXstep) & " " & GRED_Basic.Utility.NEW_X_AXIS
            ' Assigning a letter to a Single forces the conversion error that sends an
            ' out-of-range step to the handler.
            XStep = "p"
        End If
        ValidData = True
        Exit Function
Err_ValidData:
        MsgBox(strComment, MsgBoxStyle.Exclamation)
    End Function

    ''' <summary>
    ''' Rebuilds SWaths as an ascending list of distinct swath ids, read from the header of each
    ''' RAW*.Scan file in the mission folder.
    ''' </summary>
    Public Sub FillSWathList()
        Dim ExisteLine As Boolean
        Dim IdFile As Integer
        Dim IdLine As Integer
        Dim fileName As String

        Dim DXIScan As New DXIScan
        Dim Files As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Files = My.Computer.FileSystem.GetFiles(MissionPath, FileIO.SearchOption.SearchTopLevelOnly, "RAW*.Scan")
        SWaths.Clear()
        For IdFile = 0 To Files.Count - 1
            fileName = Files(IdFile).ToString
            DXIScan.ReadHeader(fileName)
            'add
            ExisteLine = False
            ' Duplicates are skipped, since several scan files can share one swath.
            For IdLine = 1 To SWaths.Count
                If SWaths(IdLine) = DXIScan.IdSwath Then
                    ExisteLine = True
                End If
            Next
            If Not ExisteLine Then
                If SWaths.Count = 0 Then
                    SWaths.Add(DXIScan.IdSwath)
                ElseIf DXIScan.IdSwath > SWaths(SWaths.Count) Then
                    SWaths.Add(DXIScan.IdSwath)
                Else
                    ' The new id goes before the first larger entry: with {2, 5}, id 3 stops at
                    ' index 2 and the list becomes {2, 3, 5}.
                    IdLine = 1
                    While DXIScan.IdSwath > SWaths(IdLine)
                        IdLine = IdLine + 1
                    End While
                    SWaths.Add(DXIScan.IdSwath, , IdLine)
                End If
            End If
        Next
        ' The first progress bar allows one step per swath and channel for each pass, which
        ' triples it when D20 and D21 also run.
        ProgressBar1.Maximum = SWaths.Count * SystemConfig.Channels.Count
        If CheckBox2.Checked Then
            ProgressBar1.Maximum = ProgressBar1.Maximum + SWaths.Count * SystemConfig.Channels.Count
            ProgressBar1.Maximum = ProgressBar1.Maximum + SWaths.Count * SystemConfig.Channels.Count
        End If
        ProgressBar1.Value = 0
    End Sub

    ''' <summary>
    ''' Changes only the output folder, creating it when it does not exist yet; the mission folder
    ''' stays as it is.
    ''' </summary>
    Private Sub CommandSelectFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandSelectFolder.Click
        Dim oldMissionPath As String
        Dim NewMissionPath As String
        FolderBrowserDialog1.ShowNewFolderButton = True
        oldMissionPath = LabelInput.Text
        If Not oldMissionPath = "" And My.Computer.FileSystem.DirectoryExists(oldMissionPath) Then
            FolderBrowserDialog1.SelectedPath = oldMissionPath
        End If
        ' Cancelling keeps the output folder as it was.
        If FolderBrowserDialog1.ShowDialog() <> DialogResult.OK Then Exit Sub
        NewMissionPath = FolderBrowserDialog1.SelectedPath
        If Not My.Computer.FileSystem.DirectoryExists(NewMissionPath) And Not NewMissionPath = "" Then
            My.Computer.FileSystem.CreateDirectory(NewMissionPath)
        End If
        LabelPathOutput.Text = NewMissionPath
    End Sub


    Private Sub CommandExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandExit.Click
        End
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Static K As Integer
        K = K + 1
        ' K is Static, so it keeps its value across ticks and the program ends on the fifth tick.
        If K = 5 Then End
    End Sub

End Class
