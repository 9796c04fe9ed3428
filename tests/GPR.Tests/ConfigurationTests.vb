''' <summary>
''' Jobs of 003 GPRConfigurationNET: build a system, group its channels, copy it, remove parts, look
''' parts up.
''' </summary>
Public Class ConfigurationTests

    Private Shared Function NewRTX(ByVal Type As String, ByVal Id As Integer, ByVal Ya As Single, ByVal Alpha As Single, ByVal Freq As Integer) As GPR_SYSTEM_RTX
        Dim RTX As New GPR_SYSTEM_RTX
        RTX.Type = Type
        RTX.Id = Id
        RTX.Ya = Ya
        RTX.Alpha = Alpha
        RTX.Freq_MHz = Freq
        Return RTX
    End Function

    ''' <summary>
    ''' One DAD and one antenna turned by 90 degrees at X = 1: TX 1 (dipole along the antenna), TX 2
    ''' (dipole across it), RX 1 at Ya = 0.1. Channels: TX1-RX1, TX2-RX1, TX1-RX1.
    ''' </summary>
    Private Shared Function BuildSystem() As GPR_System_Configuration
        Dim Config As New GPR_System_Configuration
        Config.AddDAD(0, "127.0.0.1", 0, 0, 0, 400, 400, 100)
        Config.AddAntenna("TR600", 1, 0, 90, 1, 0, 0)
        Dim Antenna As GPR_SYSTEM_Antenna = Config.GetAntenna(1)
        Antenna.MyTx.Add(NewRTX("TX", 1, 0, 0, 600))
        Antenna.MyTx.Add(NewRTX("TX", 2, 0, 90, 600))
        Antenna.MyRx.Add(NewRTX("RX", 1, 0.1, 0, 600))
        Config.AddChannel(1, 1, 1, 1, 1, 1, 0.04, 60, 512)
        Config.AddChannel(1, 1, 2, 1, 1, 1, 0.04, 60, 512)
        Config.AddChannel(1, 1, 1, 1, 1, 1, 0.04, 60, 512)
        Config.SetGeometry()
        Return Config
    End Function

    <Fact>
    Public Sub BuildPlacesTheChannelsOfTheTurnedAntenna()
        Dim Config As GPR_System_Configuration = BuildSystem()
        Dim Channel As GPR_SYSTEM_Channel = Config.GetChannel(1)
        Assert.Equal(0.95F, Channel.Xs, 5)
        Assert.Equal(0.0F, Channel.Ys, 5)
        Assert.Equal("VV", Channel.Polarization)
        Assert.Equal("HH", Config.GetChannel(2).Polarization)
        Assert.Equal(600, Channel.Freq_MHz)
        Assert.Equal(60.0F / 512 * 0.000000001F, Channel.YTimeCell, 15)
        Assert.Same(Config.GetTX(1, 1), Channel.MyTX)
    End Sub

    <Fact>
    Public Sub ChannelsAreGroupedByFrequencyAndPolarization()
        Dim Config As GPR_System_Configuration = BuildSystem()
        Assert.Equal(2, Config.ChannelsArray.Count)
        Assert.Equal(New Object() {Config.GetChannel(1), Config.GetChannel(3)}, Config.ChannelsArray(0).Channels.ToArray())
        Assert.Equal("HH", Config.ChannelsArray(1).Polarization)

        Config.GetChannel(3).Freq_MHz = 900
        Config.DefineChannelsArray()
        Assert.Equal(3, Config.ChannelsArray.Count)
        Assert.Equal(900, Config.ChannelsArray(2).Freq_MHz)
        Assert.Equal(3, Config.ChannelsArray(2).Id)
    End Sub

    <Fact>
    Public Sub CopyIsDeep()
        Dim Original As GPR_System_Configuration = BuildSystem()
        Dim Copy As New GPR_System_Configuration
        Copy.InitFromObj(Original)

        Original.GetTX(1, 1).Ya = 5
        Original.RemoveDAD(1)

        Assert.Equal(3, Copy.Channels.Count)
        Assert.Equal(0.0F, Copy.GetTX(1, 1).Ya)
        Assert.Same(Copy.GetTX(1, 1), Copy.GetChannel(1).MyTX)
        Assert.Equal(2, Copy.ChannelsArray.Count)
    End Sub

    <Fact>
    Public Sub RemovingADADTakesItsAntennasAndChannels()
        Dim Config As GPR_System_Configuration = BuildSystem()
        Config.AddDAD(0, "127.0.0.2", 0, 0, 0, 400, 400, 100)
        Config.AddAntenna("TR200", 2, 0, 0, 0, 0, 0)
        Config.GetAntenna(2).MyTx.Add(NewRTX("TX", 1, 0, 0, 200))
        Config.GetAntenna(2).MyRx.Add(NewRTX("RX", 1, 0, 0, 200))
        Config.AddChannel(2, 2, 1, 2, 1, 1, 0.04, 60, 512)

        Config.RemoveDAD(1)

        Assert.Null(Config.GetDad(1))
        Assert.Null(Config.GetAntenna(1))
        Assert.Single(Config.Channels)
        Assert.Equal(1, Config.Channels(0).Id)
        Assert.Equal(200, Config.GetChannel(1).Freq_MHz)
        Assert.Single(Config.ChannelsArray)

        Config.AddDAD(0, "127.0.0.3", 0, 0, 0, 400, 400, 100)
        Assert.Equal(New Integer() {1, 2}, New Integer() {Config.DADs(0).Id, Config.DADs(1).Id})
        Assert.Equal("127.0.0.3", Config.DADs(0).IPAddress)
    End Sub

    <Fact>
    Public Sub LookupsFindPartsById()
        Dim Config As GPR_System_Configuration = BuildSystem()
        Assert.Equal("127.0.0.1", Config.GetDad(1).IPAddress)
        Assert.Equal("TR600", Config.GetAntenna(1).Type)
        Assert.Equal(2, Config.GetChannel(2).IdTX)
        Assert.Equal(90.0F, Config.GetTX(2, 1).Alpha)
        Assert.Equal(0.1F, Config.GetRX(1, 1).Ya)
        Assert.Null(Config.GetChannel(4))
        Assert.Null(Config.GetAntenna(1).GetRX(2))
    End Sub

End Class
