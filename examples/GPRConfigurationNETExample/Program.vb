''' <summary>
''' Builds a two-channel system, shows its channel geometry and groups, copies it and removes the
''' antenna from the copy.
''' </summary>
Module Program
    Sub Main()
        Dim Config As New GPR_System_Configuration
        Config.Name = "EXAMPLE"
        Config.AddDAD(0, "127.0.0.1", 0, 0, 0, 400, 400, 100)
        Config.AddAntenna("TR600", 1, 0, 0, 0, 0, 0)
        Dim Antenna As GPR_SYSTEM_Antenna = Config.GetAntenna(1)
        ' NewRTX sets only Type, Id and Ya, so frequency and dipole angle keep the RTX defaults.
        ' CompleteData then copies the TX frequency and polarization into each channel.
        Antenna.MyTx.Add(NewRTX("TX", 1, 0))
        Antenna.MyRx.Add(NewRTX("RX", 1, 0.06))
        Antenna.MyRx.Add(NewRTX("RX", 2, 0.12))
        Config.AddChannel(1, 1, 1, 1, 1, 1, 0.04, 60, 512)
        Config.AddChannel(1, 1, 1, 1, 2, 1, 0.04, 60, 512)
        Config.SetGeometry()

        For Each Channel As GPR_SYSTEM_Channel In Config.Channels
            ' Ys is the midpoint between TX and RX, and YTimeCell is 60 ns / 512, about 1.17e-10
            ' s.
            Console.WriteLine("Channel {0}: Y {1} m, {2} MHz {3}, time cell {4} s", Channel.Id, Channel.Ys, Channel.Freq_MHz, Channel.Polarization, Channel.YTimeCell)
        Next
        Console.WriteLine("Groups: {0}", Config.ChannelsArray.Count)

        Dim Copy As New GPR_System_Configuration
        Copy.InitFromObj(Config)
        Copy.RemoveAntenna(1)
        Console.WriteLine("Copy without the antenna: {0} channels; original: {1}", Copy.Channels.Count, Config.Channels.Count)
    End Sub

    Function NewRTX(ByVal Type As String, ByVal Id As Integer, ByVal Ya As Single) As GPR_SYSTEM_RTX
        NewRTX = New GPR_SYSTEM_RTX
        NewRTX.Type = Type
        NewRTX.Id = Id
        NewRTX.Ya = Ya
    End Function
End Module
