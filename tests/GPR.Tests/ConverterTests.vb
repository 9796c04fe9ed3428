' Drives FormConverter end to end. Each test sets GRED_3D_STREAM to a folder holding mission.dat,
' then creates and shows the form, then checks its labels, its buttons, the files it writes and
' the message boxes it raises. GRED_3D_STREAM is process-wide state, so every test sets it again
' before the form exists. Dialogs and message boxes are modal, so each test starts a polling timer
' (Pick or AnswerMessageBoxes) before the click that opens one; that timer then closes the box
' from inside the modal message loop. Names and Expected turn output folders and section names
' into sorted arrays that can be compared directly.
Imports System.IO
Imports System.Windows.Forms
Imports System.Text
Imports Xunit
Imports HD_DataConverter

''' <summary>
''' The program's jobs through FormConverter: loading a mission and its configuration, and converting a
''' mission recorded through 001's acquisition into DT / D20 / D21 sections that 004 opens.
''' </summary>
Public Class ConverterTests

    ''' <summary>
    ''' GetFiles gives no fixed order, so the names are sorted so that the arrays compare equal to
    ''' Expected, which is already in sorted order.
    ''' </summary>
    Private Shared Function Names(ByVal Folder As String, ByVal Pattern As String) As String()
        Dim Found As String() = Directory.GetFiles(Folder, Pattern).Select(Function(F) Path.GetFileName(F)).ToArray()
        Array.Sort(Found)
        Return Found
    End Function

    ''' <summary>
    ''' The tests bear out that LA01/LA02 are the two channels and 0001/0002 the two swaths:
    ''' emptying swath 2's time stamps leaves only the 0001 names, and LA020001 matches
    ''' Config.Channels(1).
    ''' </summary>
    Private Shared ReadOnly Sections As String() = {"LA010001", "LA010002", "LA020001", "LA020002"}

    ''' <summary>
    ''' With Channel1Only set, only the LA01 names are kept; the tests expect .gec and .gps files
    ''' only for channel 1. For example, Expected("gec", True) gives {"LA010001.gec",
    ''' "LA010002.gec"}.
    ''' </summary>
    Private Shared Function Expected(ByVal Ext As String, Optional ByVal Channel1Only As Boolean = False) As String()
        Return Sections.Where(Function(S) Not Channel1Only OrElse S.StartsWith("LA01")).Select(Function(S) S & "." & Ext).ToArray()
    End Function

    <Fact>
    Public Sub LoadsMissionWithItsConfiguration()
        Dim Survey As String = NewTempFolder()
        Dim Mission As String = Path.Combine(Survey, "Mission")
        Directory.CreateDirectory(Mission)
        WriteConfigurationXml(Path.Combine(Mission, "System.XML"), "LOAD TEST")
        File.WriteAllText(Path.Combine(Survey, "mission.dat"), Mission & vbCrLf)
        ' This is set before the form is created, because the form finds mission.dat, and through
        ' it the mission folder, from this variable when it is shown.
        Environment.SetEnvironmentVariable("GRED_3D_STREAM", Survey)
        Using Converter As New FormConverter
            Converter.Show()
            Assert.Equal(Mission, Converter.LabelInput.Text)
            Assert.Equal("System.XML", Converter.LabelXML.Text)
            ' By default the output folder is GRED_HD inside the input folder.
            Assert.Equal(Mission & Path.DirectorySeparatorChar & "GRED_HD", Converter.LabelPathOutput.Text)
            Assert.Equal(400.0, Val(Converter.TextXStep.Text))
            Assert.True(Converter.CommandConvert.Enabled)
            Dim Config As GPRConfigurationNET.GPR_System_Configuration = Nothing
            ' LoadXML fills Config through its ByRef argument. The expected 128 is
            ' WriteConfigurationXml's default NSamples.
            Converter.LoadXML(Path.Combine(Mission, "System.XML"), Config)
            Assert.Equal("LOAD TEST", Config.Name)
            Assert.Equal(2, Config.Channels.Count)
            Assert.Equal(128, Config.Channels(1).NSamples)
        End Using
    End Sub

    ''' <summary>
    ''' While one of the program's file or folder dialogs is open, sets what the user picks and closes it
    ''' with Result.
    ''' </summary>
    Private Shared Sub Pick(ByVal Converter As FormConverter, ByVal Act As Action, Optional ByVal Result As DialogResult = DialogResult.OK)
        ' PerformClick blocks inside the modal dialog, so this WinForms timer ticks on the UI
        ' thread while the dialog's loop pumps messages. It takes the first visible form that is
        ' not the converter as the dialog. The timer stops before Act runs, so the dialog is
        ' answered only once. Setting DialogResult closes the dialog and hands Result back to the
        ' caller.
        Dim Timer As New Timer With {.Interval = 50}
        AddHandler Timer.Tick, Sub()
                                   For Each F As Form In Application.OpenForms
                                       If F IsNot Converter AndAlso F.Visible Then
                                           Timer.Stop()
                                           Act()
                                           F.DialogResult = Result
                                           Exit For
                                       End If
                                   Next
                               End Sub
        ' The timer starts before the button is clicked, so it is already running when the modal
        ' loop begins.
        Timer.Start()
    End Sub

    <Fact>
    Public Sub ChoosesAnotherConfigurationAndOutputFolder()
        Dim Other As String = NewTempFolder()
        WriteConfigurationXml(Path.Combine(Other, "Other.XML"), "OTHER SYSTEM")
        Environment.SetEnvironmentVariable("GRED_3D_STREAM", NewTempFolder())
        Using Converter As New FormConverter
            Converter.Show()
            ' The new temp folder has no mission.dat, so nothing is loaded and Convert starts
            ' disabled.
            Assert.False(Converter.CommandConvert.Enabled)
            Pick(Converter, Sub() Converter.OpenFileDialog1.FileName = Path.Combine(Other, "Other.XML"))
            Converter.CommandOpenXML.PerformClick()
            Assert.Equal("Other.XML", Converter.LabelXML.Text)
            ' When a configuration is picked from another folder, that folder becomes the input,
            ' and the output is reset to GRED_HD under it.
            Assert.Equal(Other, Converter.LabelInput.Text)
            Assert.Equal(Other & Path.DirectorySeparatorChar & "GRED_HD", Converter.LabelPathOutput.Text)
            Assert.True(Converter.CommandConvert.Enabled)

            Dim Output As String = Path.Combine(Other, "Out")
            ' a cancelled folder choice keeps the output folder
            Pick(Converter, Sub() Converter.FolderBrowserDialog1.SelectedPath = Other, DialogResult.Cancel)
            Converter.CommandSelectFolder.PerformClick()
            Assert.Equal(Other & Path.DirectorySeparatorChar & "GRED_HD", Converter.LabelPathOutput.Text)
            Pick(Converter, Sub() Converter.FolderBrowserDialog1.SelectedPath = Output)
            Converter.CommandSelectFolder.PerformClick()
            Assert.Equal(Output, Converter.LabelPathOutput.Text)
            Assert.True(Directory.Exists(Output))
        End Using
    End Sub

    <Fact>
    Public Sub BrokenXmlGivesEmptyConfigurationAndReason()
        Dim Survey As String = NewTempFolder()
        Dim Mission As String = Path.Combine(Survey, "Mission")
        Directory.CreateDirectory(Mission)
        ' The XML is cut off in the middle of an element, so it cannot be parsed.
        File.WriteAllText(Path.Combine(Mission, "Broken.XML"), "<GPR_System_Configuration Name=""X""><DAD")
        File.WriteAllText(Path.Combine(Survey, "mission.dat"), Mission & vbCrLf)
        Environment.SetEnvironmentVariable("GRED_3D_STREAM", Survey)
        Dim Boxes As New List(Of Form)
        ' The broken XML is read during Show, so the answering timer must already be running, or
        ' the error box would block the test.
        Dim Answer As Timer = AnswerMessageBoxes(Boxes)
        Answer.Start()
        Using Converter As New FormConverter
            Converter.Show()
            ' the reason is shown and Convert stays off
            Assert.Single(Boxes)
            Assert.False(Converter.CommandConvert.Enabled)
            Dim Config As GPRConfigurationNET.GPR_System_Configuration = Nothing
            Converter.LoadXML(Path.Combine(Mission, "Broken.XML"), Config)
            ' The timer is disposed before the remaining assertions, so no later box is answered
            ' or counted.
            Answer.Dispose()
            Assert.Equal(0, Config.DADs.Count)
            Dim Reason As New StringBuilder(512)
            ' lastError writes the last failure reason into the caller's buffer, which has room
            ' for 512 characters.
            FormConverter.lastError(Reason)
            Assert.NotEqual("", Reason.ToString())
        End Using
    End Sub

    <Fact>
    Public Sub GgaLineGivesUtmOfKnownPlace()
        MissionData.ApplicationPath = NewTempFolder()
        Dim Lat, Lon, E, N, Alt As Double
        Dim Zone, Hemi, NSat As Integer
        Dim PDop As Single
        ' 42 N on the central meridian of zone 31 (3 E): easting 500000, northing k0 times the meridian arc.
        Assert.True(DecodeGpsString.DecodeGPSString_Stnd(GgaLine(36000, 0), Lon, Lat, Zone, Hemi, E, N, Alt, NSat, PDop))
        Assert.Equal(31, Zone)
        ' The assertion shows Hemi 1 for a northern latitude.
        Assert.Equal(1, Hemi)
        Assert.Equal(500000.0, E, 1)
        Assert.Equal(4649776.2, N, 1)
        ' a short grid line gives its coordinates as they are
        Assert.True(DecodeGpsString.DecodeGPSString_Stnd("$XY,100.5,200.25", Lon, Lat, Zone, Hemi, E, N, Alt, NSat, PDop))
        Assert.Equal(100.5, E)
        Assert.Equal(200.25, N)
    End Sub

    <Fact>
    Public Sub ConvertsMissionIntoSectionsPerChannel()
        Dim Mission As String = NewMission("TEST SYSTEM")
        ' both .LineZero files go to Zone1.LineZero, the later one replacing the first
        File.Copy(Path.Combine(Mission, "Zone.LineZero"), Path.Combine(Mission, "Zone2.LineZero"))
        ' Convert returns the number of message boxes shown; here there is only one.
        Assert.Equal(1, Convert())
        Dim Output As String = Path.Combine(Mission, "GRED_HD")
        Assert.Equal(Expected("DT"), Names(Output, "*.DT"))
        Assert.Equal(Expected("gec", True), Names(Output, "*.gec"))
        Assert.True(File.Exists(Path.Combine(Output, "Zone1.LineZero")))
        Dim Info As String() = File.ReadAllLines(Path.Combine(Output, "Project.Info"))
        ' The second line of Project.Info holds the system name from the XML.
        Assert.Equal("TEST SYSTEM", Info(1))
        ' Each value pair follows its tag. Both pairs are the Xs,Ys of the Encoder and GPS
        ' elements that WriteConfigurationXml writes.
        Assert.Equal("0.5,0.25", Info(Array.IndexOf(Info, "<ENCODER>") + 1))
        Assert.Equal("0.75,0.125", Info(Array.IndexOf(Info, "<GPS>") + 1))
    End Sub

    <Fact>
    Public Sub ConvertedSectionOpensInGredBasic()
        Dim Mission As String = NewMission("TEST SYSTEM")
        Convert()
        ' The configuration is rebuilt the same way NewMission recorded it, to obtain the expected
        ' geometry and YTimeCell.
        Dim Config As GPRConfigurationNET.GPR_System_Configuration = NewConfiguration(2, "TEST SYSTEM")
        Dim Section As New GRED_Basic.BScan_Basic_Functions
        ' NewMission pointed GRED_3D_STREAM at the mission's App folder.
        Section.ApplicationPath = Environment.GetEnvironmentVariable("GRED_3D_STREAM")
        Section.File_Open(Path.Combine(Mission, "GRED_HD", "LA020001.DT"))
        Section.File_LoadAllData()
        ' CampX is the number of traces (NTraces, 120) and CampY the number of samples per trace
        ' (128).
        Assert.Equal(NTraces, Section.CampX)
        Assert.Equal(128, Section.CampY)
        Assert.Equal(0.04!, Section.XCell, 5)
        Assert.Equal(Config.Channels(1).YTimeCell, Section.YTimeCell, 12)
        ' 005 hands the writer (Ys, Xs) pairs, the order 004 reads them back as (X, Y).
        Assert.Equal(Config.Channels(1).MyRx.Xs, Section.XRx, 5)
        Assert.Equal(Config.Channels(1).MyRx.Ys, Section.YRx, 5)
        Assert.Equal(Config.Channels(1).MyTX.Ys, Section.YTx, 5)
        For Trace As Integer = 1 To NTraces
            ' The data is stored trace by trace, 128 samples each, so a sample sits at index
            ' (Trace - 1) * 128 + Sample. The raw Short is scaled by 10 / 32768. For example,
            ' channel 2 on trace 1 recorded 2010 at the reflector, which reads back as 20100 /
            ' 32768 ≈ 0.6134. The sample just after the reflector stays zero.
            Assert.Equal(SampleValue(2, Trace, Reflector) * 10.0! / 32768.0!, Section.Data((Trace - 1) * 128 + Reflector), 4)
            Assert.Equal(0.0!, Section.Data((Trace - 1) * 128 + Reflector + 1))
        Next
    End Sub

    <Fact>
    Public Sub SwathWithEmptyTimeStampsIsReportedAndNotConverted()
        Dim Mission As String = NewMission("TEST SYSTEM")
        ' These are the time-stamp files of swath 2. Emptying them makes the converter skip that
        ' swath.
        For Each Stamps As String In Directory.GetFiles(Mission, "TS_0002_*.txt")
            File.WriteAllText(Stamps, "")
        Next
        ' Comments is shared across runs, so it is cleared first; afterwards it holds only what
        ' this conversion records.
        MissionData.Comments.Clear()
        Convert()
        Assert.Equal({"LA010001.DT", "LA020001.DT"}, Names(Path.Combine(Mission, "GRED_HD"), "*.DT"))
        ' The number of the skipped swath is recorded in Comments.
        Assert.Equal("2", MissionData.Comments(1))
    End Sub

    <Fact>
    Public Sub ConvertsStreamEmWithoutGps()
        ' This system name changes only the XML's Name; the same four DT sections are still
        ' expected.
        Dim Mission As String = NewMission("STREAM EM 2CH")
        Convert()
        Assert.Equal(Expected("DT"), Names(Path.Combine(Mission, "GRED_HD"), "*.DT"))
    End Sub

    <Fact>
    Public Sub ConvertsStreamEmWithGpsLog()
        Dim Mission As String = NewMission("STREAM EM 2CH", True)
        ' A receiver logs sentences with an empty time until its first fix.
        Dim Log As String = Path.Combine(Path.GetDirectoryName(Mission), "GPSLog_Scan_1.nmea")
        ' The no-fix sentence goes before the recorded fixes. Conversion still has to give the
        ' channel-1 .gps files.
        File.WriteAllLines(Log, {"$GPGGA,,,,,,0,00,,,M,,M,,*66"}.Concat(File.ReadAllLines(Log)))
        Convert()
        Dim Output As String = Path.Combine(Mission, "GRED_HD")
        Assert.Equal(Expected("DT"), Names(Output, "*.DT"))
        Assert.Equal(Expected("gps", True), Names(Output, "*.gps"))
    End Sub

    <Fact>
    Public Sub ProcessedLevelsGiveD20AndD21()
        Dim Mission As String = NewMission("TEST SYSTEM")
        ' With CheckBox2 checked, D20 and D21 sections are written for all four sections.
        Convert(Sub(F) F.CheckBox2.Checked = True)
        Dim Output As String = Path.Combine(Mission, "GRED_HD")
        Assert.Equal(Expected("D20"), Names(Output, "*.D20"))
        Assert.Equal(Expected("D21"), Names(Output, "*.D21"))
    End Sub

    <Fact>
    Public Sub OneVisionSourceGivesEncoderPosition()
        Dim Mission As String = NewMission("TEST SYSTEM")
        ' With CheckBox3 checked, OneVisionSource.txt is written, ending with the encoder tag and
        ' the encoder's Xs,Ys.
        Convert(Sub(F) F.CheckBox3.Checked = True)
        Dim Source As String() = File.ReadAllLines(Path.Combine(Mission, "GRED_HD", "OneVisionSource.txt"))
        Assert.Equal("<ENCODER POSITION>", Source(Source.Length - 2))
        Assert.Equal("0.5,0.25", Source(Source.Length - 1))
    End Sub

    <Fact>
    Public Sub WithoutPosFileInternalMarkersAreUsed()
        Dim Mission As String = NewMission("TEST SYSTEM")
        ' With the .pos files deleted, conversion raises two message boxes, still writes all four
        ' sections, and writes Swath_0001.pos with at least one valid marker sweep.
        For Each Pos As String In Directory.GetFiles(Mission, "*.pos")
            File.Delete(Pos)
        Next
        Assert.Equal(2, Convert())
        Assert.Equal(Expected("DT"), Names(Path.Combine(Mission, "GRED_HD"), "*.DT"))
        Dim Pos1 As String() = File.ReadAllLines(Path.Combine(Mission, "Swath_0001.pos"))
        Assert.True(CInt(Pos1(Array.IndexOf(Pos1, "<VALID_MARKERS_SWEEP>") + 1)) >= 1)
    End Sub

    <Fact>
    Public Sub StepOutOfRangeShowsRangeMessageAndConvertsNothing()
        Dim Mission As String = NewMission("TEST SYSTEM")
        ' An XStep of 10 raises just the range message and no GRED_HD folder is created.
        Assert.Equal(1, Convert(Sub(F) F.TextXStep.Text = "10"))
        Assert.False(Directory.Exists(Path.Combine(Mission, "GRED_HD")))
    End Sub

End Class
