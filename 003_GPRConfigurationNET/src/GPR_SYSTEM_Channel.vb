''' <summary>
''' One TX/RX pair of a DAD. AddChannel sets the ids and the acquisition values; CompleteData
''' fills the rest from the antenna list.
''' </summary>
Public Class GPR_SYSTEM_Channel
    Public ObjectType As String = "Channel"
    Public Id As Integer = 0
    Public IdDAD As Integer = 0
    Public IdAntennaTX As Integer = 0
    Public IdTX As Integer = 0
    Public IdAntennaRX As Integer = 0
    Public IdRX As Integer = 0
    Public EncoderStack As Integer = 1
    Public NSamples As Integer = 512
    Public XCell As Single = 0.04
    Public Range_ns As Single = 60
    Public Xs As Single = 0
    Public Ys As Single = 0
    Public YTimeCell As Single
    Public YCell As Single
    Public PropVel As Single = 100000000.0
    Public Freq_MHz As Integer = 600
    Public Polarization As String = "HH"
    Public MyTX As New GPR_SYSTEM_RTX
    Public MyRx As New GPR_SYSTEM_RTX

    ''' <summary>
    ''' Takes TX and RX from the antennas (a missing one stays a default RTX), the frequency from the
    ''' TX, the polarization from the TX dipole (0/180 degrees HH, 90/270 VV), the position midway
    ''' between TX and RX and the cells from Range_ns, NSamples and PropVel.
    ''' </summary>
    Public Sub CompleteData(ByVal Antennas As ArrayList)
        Dim Antenna As GPR_SYSTEM_Antenna = Nothing
        Dim RTX As GPR_SYSTEM_RTX = Nothing
        If GetAntenna(Antennas, IdAntennaTX, Antenna) AndAlso GetTx(Antenna, IdTX, RTX) Then MyTX = RTX
        RTX = Nothing
        If GetAntenna(Antennas, IdAntennaRX, Antenna) AndAlso GetRx(Antenna, IdRX, RTX) Then MyRx = RTX
        Freq_MHz = MyTX.Freq_MHz
        If Math.Abs(Math.Sin(MyTX.Orientation * Math.PI / 180)) > 0.5 Then
            Polarization = "VV"
        Else
            Polarization = "HH"
        End If
        Xs = (MyTX.Xs + MyRx.Xs) / 2
        Ys = (MyTX.Ys + MyRx.Ys) / 2
        YTimeCell = Range_ns / NSamples * 0.000000001
        YCell = YTimeCell * PropVel / 2
    End Sub

    Public Sub InitFromObj(ByVal Channel As GPR_SYSTEM_Channel, ByVal Antennas As ArrayList)
        ObjectType = Channel.ObjectType
        Id = Channel.Id
        IdDAD = Channel.IdDAD
        IdAntennaTX = Channel.IdAntennaTX
        IdTX = Channel.IdTX
        IdAntennaRX = Channel.IdAntennaRX
        IdRX = Channel.IdRX
        EncoderStack = Channel.EncoderStack
        NSamples = Channel.NSamples
        XCell = Channel.XCell
        Range_ns = Channel.Range_ns
        PropVel = Channel.PropVel
        CompleteData(Antennas)
    End Sub
End Class

''' <summary>
''' Channels of equal frequency and polarization; the group takes both from its first channel.
''' </summary>
Public Class GPR_SYSTEM_ChannelArray
    Public Id As Integer = 0
    Public Freq_MHz As Integer = 0
    Public Polarization As String = ""
    Public Channels As New ArrayList

    Public Sub AddChannel(ByVal Channel As GPR_SYSTEM_Channel)
        If Channels.Count = 0 Then
            Freq_MHz = Channel.Freq_MHz
            Polarization = Channel.Polarization
        End If
        Channels.Add(Channel)
    End Sub
End Class
