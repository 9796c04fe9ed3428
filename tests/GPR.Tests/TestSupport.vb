Imports System.IO
Imports GPRConfigurationNET

''' <summary>
''' Shared by the tests: a fresh temporary folder and a small radar system built through 003's own
''' methods (one DAD, one antenna with one TX and NChannels RX, NChannels channels).
''' </summary>
Public Module TestSupport

    Public Function NewTempFolder() As String
        Dim Folder As String = Path.Combine(Path.GetTempPath(), "gpr_" & Path.GetRandomFileName())
        Directory.CreateDirectory(Folder)
        Return Folder
    End Function

    Public Function NewConfiguration(Optional ByVal NChannels As Integer = 2, Optional ByVal Name As String = "TEST SYSTEM",
                                     Optional ByVal NSamples As Integer = 128) As GPR_System_Configuration
        Dim Config As New GPR_System_Configuration
        Config.Name = Name
        Config.AddDAD(0, "127.0.0.1", 0, 0, 0, 400, 400, 100)
        Config.AddAntenna("TEST", 1, 0, 0, 0, 0, 0)
        Dim Antenna As GPR_SYSTEM_Antenna = Config.GetAntenna(1)
        Dim Tx As New GPR_SYSTEM_RTX
        Tx.Type = "TX"
        Tx.Id = 1
        Tx.Freq_MHz = 600
        Antenna.MyTx.Add(Tx)
        For I As Integer = 1 To NChannels
            Dim Rx As New GPR_SYSTEM_RTX
            Rx.Type = "RX"
            Rx.Id = I
            Rx.Freq_MHz = 600
            Rx.Ya = 0.06! * I
            Antenna.MyRx.Add(Rx)
        Next
        Antenna.SetGeometry()
        For I As Integer = 1 To NChannels
            Config.AddChannel(1, 1, 1, 1, I, 1, 0.04!, 40, NSamples)
        Next
        Config.SetGeometry()
        Return Config
    End Function

End Module
