Imports System.IO
Imports System.Windows.Forms
Imports GPRConfigurationNET

''' <summary>
''' For the conversion tests: a small mission recorded through 001's acquisition (DataManager), the
''' configuration XML the program reads beside it, and a timer that answers the program's message boxes.
''' </summary>
Public Module MissionSupport

    Public Const NTraces As Integer = 120
    Public Const Reflector As Integer = 40

    ''' <summary>The sample a channel gives on a trace: a reflector at sample Reflector whose
    ''' amplitude grows with the trace and the channel, zero elsewhere.</summary>
    Public Function SampleValue(ByVal IdChannel As Integer, ByVal Trace As Integer, ByVal Sample As Integer) As Short
        If Sample = Reflector Then Return CShort(1000 * IdChannel + 10 * Trace)
        Return 0
    End Function

    ''' <summary>Records NSwaths swaths of NTraces sweeps per channel into Folder. Without Gps the
    ''' acquisition positions itself (internal positioning, no clock synchronisation); with Gps the clock
    ''' is synchronised, a UTM point is given every 5 sweeps (0.05 s) and GGA lines of the same times
    ''' go to GPSLog_Scan_N.nmea beside the mission folder.</summary>
    Public Sub RecordMission(ByVal Folder As String, ByVal Config As GPR_System_Configuration,
                             Optional ByVal NSwaths As Integer = 2, Optional ByVal Gps As Boolean = False)
        Dim DM As New DataManagerNET.DataManager
        DM.SetRadarConfiguration(Config)
        DM.Init(Folder)
        DM.SetWorkingArea(Folder, Folder, Folder, Folder)
        DM.EnableInternalPositioning(Not Gps)
        Dim NSamples As Integer = Config.Channels(0).NSamples
        For Swath As Integer = 1 To NSwaths
            Dim Nmea As New List(Of String)
            Dim Clock0 As Integer = 100000 * Swath
            DM.StartACQ()
            If Gps Then DM.SynchronizeClock(36000.0 + Swath * 100, Clock0)
            For Trace As Integer = 1 To NTraces
                Dim Clock As Integer = Clock0 + 1000 * (Trace - 1)
                For Ch As Integer = 1 To Config.Channels.Count
                    Dim J(NSamples) As Short
                    For S As Integer = 1 To NSamples
                        J(S) = SampleValue(Ch, Trace, S)
                    Next
                    DM.AddSweep(Ch, 0, Clock, 20 * Trace, J)
                Next
                If Gps AndAlso Trace Mod 5 = 1 Then
                    Dim T As Double = 36000.0 + Swath * 100 + (Trace - 1) * 0.01
                    DM.AddUTMPositionPoint(T, 500000.0 + 0.04 * Trace, 4649776.0 + Swath, 0, 31, True, "")
                    Nmea.Add(GgaLine(T, 0.04 * Trace))
                End If
            Next
            DM.EndACQ()
            If Gps Then File.WriteAllLines(Path.Combine(Path.GetDirectoryName(Folder), "GPSLog_Scan_" & Swath & ".nmea"), Nmea)
        Next
    End Sub

    ''' <summary>A GGA line at seconds-of-day T, near 42N 3E, moving east by Dx metres.</summary>
    Public Function GgaLine(ByVal T As Double, ByVal Dx As Double) As String
        Dim H As Integer = CInt(Math.Floor(T / 3600))
        Dim M As Integer = CInt(Math.Floor((T - H * 3600) / 60))
        Dim S As Double = T - H * 3600 - M * 60
        Dim Body As String = String.Format(Globalization.CultureInfo.InvariantCulture,
            "GPGGA,{0:00}{1:00}{2:00.00},4200.0000,N,00300.{3:0000},E,4,10,0.9,10.0,M,50.0,M,,",
            H, M, S, CInt(Dx / 0.1376))
        Dim Sum As Integer = 0
        For Each C As Char In Body
            Sum = Sum Xor AscW(C)
        Next
        Return "$" & Body & "*" & Sum.ToString("X2")
    End Function

    ''' <summary>The configuration XML (the README's layout) of a system made like NewConfiguration.</summary>
    Public Sub WriteConfigurationXml(ByVal FileName As String, ByVal Name As String, Optional ByVal NChannels As Integer = 2,
                                     Optional ByVal NSamples As Integer = 128)
        Dim Lines As New List(Of String)
        Lines.Add("<GPR_System_Configuration Name=""" & Name & """>")
        Lines.Add("  <DAD IPAddress=""127.0.0.1"" Delay_ns=""0"" TxPhase=""0"" RxPhase=""0"" HWStacking=""0"" PRF=""400"" ADF=""400"" SosHigh=""100""/>")
        Lines.Add("  <Encoder Bidirectional=""1"" Clockwise=""1"" XStep=""0.002"" WheelStep=""0.002"" Xs=""0.5"" Ys=""0.25""/>")
        Lines.Add("  <GPS Type=""0"" Xs=""0.75"" Ys=""0.125"" Zs=""0""/>")
        Lines.Add("  <Antenna Type=""TEST"" IdDAD=""1"" mux_type=""0"" Orientation=""0"" X=""0"" Y=""0"" Z=""0"">")
        Lines.Add("    <TX Id=""1"" Freq_MHz=""600"" Xa=""0"" Ya=""0"" Za=""0"" Alpha=""0""/>")
        For I As Integer = 1 To NChannels
            Lines.Add("    <RX Id=""" & I & """ Freq_MHz=""600"" Xa=""0"" Ya=""" & (0.06 * I).ToString(Globalization.CultureInfo.InvariantCulture) & """ Za=""0"" Alpha=""0""/>")
        Next
        Lines.Add("  </Antenna>")
        For I As Integer = 1 To NChannels
            Lines.Add("  <Channel IdDAD=""1"" IdAntennaTx=""1"" IdTX=""1"" IdAntennaRx=""1"" IdRX=""" & I & """ EncoderStack=""1"" XCell=""0.04"" Range_ns=""40"" NSamples=""" & NSamples & """/>")
        Next
        Lines.Add("</GPR_System_Configuration>")
        File.WriteAllLines(FileName, Lines)
    End Sub

    ''' <summary>
    ''' A temporary survey folder holding the mission folder "Mission" (recorded through DataManager, with
    ''' the configuration XML and a .LineZero) and an application folder "App" with mission.dat pointing at
    ''' it; GRED_3D_STREAM is set to the application folder. Returns the mission folder.
    ''' </summary>
    Public Function NewMission(ByVal SystemName As String, Optional ByVal Gps As Boolean = False) As String
        Dim Survey As String = NewTempFolder()
        Dim Mission As String = Path.Combine(Survey, "Mission")
        Dim App As String = Path.Combine(Survey, "App")
        Directory.CreateDirectory(Mission)
        Directory.CreateDirectory(App)
        RecordMission(Mission, NewConfiguration(2, SystemName), 2, Gps)
        WriteConfigurationXml(Path.Combine(Mission, "System.XML"), SystemName)
        If Directory.GetFiles(Mission, "*.LineZero").Length = 0 Then File.WriteAllText(Path.Combine(Mission, "Zone.LineZero"), "1" & vbCrLf & "0,0,0" & vbCrLf)
        File.WriteAllText(Path.Combine(Survey, "Survey.svy"),
                          "<Survey>" & vbCrLf & "<PropagationVelocity>120000000</PropagationVelocity>" & vbCrLf & "</Survey>" & vbCrLf)
        File.WriteAllText(Path.Combine(App, "mission.dat"), Mission & vbCrLf)
        Environment.SetEnvironmentVariable("GRED_3D_STREAM", App)
        Return Mission
    End Function

    ''' <summary>
    ''' Opens FormConverter on the mission GRED_3D_STREAM points at, lets Setup set its controls, presses
    ''' Convert and answers every message box with Yes (the closing message and the range message only have
    ''' OK, whose answer the program ignores). Timer1, enabled after the closing message, ends the process
    ''' on its fifth tick: it is stopped and the form disposed as soon as the click returns, before any
    ''' message is pumped. Returns the number of message boxes shown.
    ''' </summary>
    Public Function Convert(Optional ByVal Setup As Action(Of HD_DataConverter.FormConverter) = Nothing) As Integer
        Dim Boxes As New List(Of Form)
        Dim Answer As Timer = AnswerMessageBoxes(Boxes)
        Dim Converter As New HD_DataConverter.FormConverter
        Try
            Converter.Show()
            Application.DoEvents()
            If Setup IsNot Nothing Then Setup(Converter)
            Answer.Start()
            Converter.CommandConvert.PerformClick()
        Finally
            Converter.Timer1.Enabled = False
            Answer.Dispose()
            Converter.Dispose()
        End Try
        Return Boxes.Count
    End Function

    ''' <summary>A timer, not yet started, that answers each message box the program shows with Yes and
    ''' adds it to Boxes.</summary>
    Public Function AnswerMessageBoxes(ByVal Boxes As List(Of Form)) As Timer
        Dim Answer As New Timer With {.Interval = 50}
        AddHandler Answer.Tick, Sub()
                                    For Each F As Form In Application.OpenForms
                                        If F.GetType().Name = "MessageBoxForm" AndAlso Not Boxes.Contains(F) Then
                                            Boxes.Add(F)
                                            F.DialogResult = DialogResult.Yes
                                            Exit For
                                        End If
                                    Next
                                End Sub
        Return Answer
    End Function

End Module
