''' <summary>
''' Holds one system configuration as lists of DAD, antenna and channel objects, plus an encoder and
''' a GPS, and keeps those lists consistent as items are copied, added or removed. Antennas point to
''' a DAD through IdDAD, and channels point to their TX and RX antennas by Id. Because of these
''' links, removals cascade from DAD to antenna to channel. ChannelsArray is derived data: it groups
''' channels by frequency and polarization and is rebuilt by DefineChannelsArray. SetGeometry
''' refreshes antenna geometry and channel data before rebuilding that grouping. New Ids come from
''' NewId, which returns the smallest positive Id not yet used in the target list.
''' </summary>
Public Class GPR_System_Configuration
    Public Name As String = ""
    Public DADs As New ArrayList
    Public Antennas As New ArrayList
    Public Channels As New ArrayList
    ''' <summary>
    ''' Derived grouping of Channels, filled only by DefineChannelsArray; edits to Channels are not
    ''' reflected here until it runs again.
    ''' </summary>
    Public ChannelsArray As New ArrayList
    Public Encoder As New GPR_SYSTEM_Encoder
    Public GPS As New GPR_SYSTEM_GPS
    Public GPSenabled As Boolean = False

    ''' <summary>
    ''' Deep-copies another configuration by building fresh objects through each item's own
    ''' InitFromObj. Antennas are copied before channels so each new channel is initialised against
    ''' the new Antennas list rather than the source's, and the grouping is rebuilt last.
    ''' </summary>
    Public Sub InitFromObj(ByVal Configuration As GPR_System_Configuration)

        Name = Configuration.Name

        DADs.Clear()
        Dim X As Integer
        For X = 0 To Configuration.DADs.Count - 1
            Dim NewDad As New GPR_SYSTEM_DAD
            NewDad.InitFromObj(Configuration.DADs(X))
            DADs.Add(NewDad)
        Next

        Antennas.Clear()
        For X = 0 To Configuration.Antennas.Count - 1
            Dim NewAntenna As New GPR_SYSTEM_Antenna
            NewAntenna.InitFromObj(Configuration.Antennas(X))
            Antennas.Add(NewAntenna)
        Next

        Channels.Clear()
        For X = 0 To Configuration.Channels.Count - 1
            Dim NewChannel As New GPR_SYSTEM_Channel
            NewChannel.InitFromObj(Configuration.Channels(X), Antennas)
            Channels.Add(NewChannel)
        Next

        Encoder.InitFromObj(Configuration.Encoder)
        GPS.InitFromObj(Configuration.GPS)
        GPSenabled = Configuration.GPSenabled
        DefineChannelsArray()
    End Sub

    ''' <summary>
    ''' Empties the three lists and disables GPS, but leaves Name, Encoder, GPS settings and
    ''' ChannelsArray as they were.
    ''' </summary>
    Public Sub Clear()
        DADs.Clear()
        Antennas.Clear()
        Channels.Clear()
        GPSenabled = False
    End Sub

    ''' <summary>
    ''' DADs go through AddItemToThisArrayList, which keeps the list ordered by Id. Since NewId can
    ''' reuse a gap (ids 1,3 give 2), the new DAD may land mid-list rather than at the end.
    ''' </summary>
    Public Sub AddDAD(ByVal Delay_ns As Single, ByVal IPAddress As String, ByVal TxPhase As Single, ByVal RxPhase As Single,
                      ByVal HWStacking As Integer, ByVal PRF As Integer, ByVal ADF As Integer, ByVal SosHigh As Single)
        Dim NewDad As New GPR_SYSTEM_DAD
        With NewDad
            .Sync_Delay_ns = Delay_ns
            .IPAddress = IPAddress
            .DDS_TxPhase = TxPhase
            .DDS_RxPhase = RxPhase
            .Sos_Time = SosHigh
            .HWStacking = HWStacking
            .PRF = PRF
            .ADF = ADF
            .Id = NewId(DADs)
        End With
        AddItemToThisArrayList(NewDad, DADs)
    End Sub

    ''' <summary>
    ''' Geometry is computed from the placement values before the Id is set; the antenna is simply
    ''' appended, so Antennas is not kept sorted.
    ''' </summary>
    Public Sub AddAntenna(ByVal Type As String, ByVal IdDAD As Integer, ByVal mux_type As Byte, ByVal Orientation As Single, ByVal X As Single, ByVal Y As Single, ByVal Z As Single)
        Dim NewAntenna As New GPR_SYSTEM_Antenna
        With NewAntenna
            .Type = Type
            .IdDAD = IdDAD
            .mux_type = mux_type
            .Orientation = Orientation
            .Xs = X
            .Ys = Y
            .Zs = Z
            .SetGeometry()
            .Id = NewId(Antennas)
        End With
        Antennas.Add(NewAntenna)
    End Sub

    ''' <summary>
    ''' The channel completes its own data from the current Antennas list, but ChannelsArray is not
    ''' rebuilt here; call SetGeometry or DefineChannelsArray afterwards.
    ''' </summary>
    Public Sub AddChannel(ByVal IdDAD As Integer, ByVal IdAntennaTx As Integer, ByVal IdTX As Integer, _
                          ByVal IdAntennaRx As Integer, ByVal IdRX As Integer, ByVal EncoderStack As Integer, _
                          ByVal XCell As Single, ByVal Range_ns As Single, ByVal NSamples As Integer)
        Dim NewChannel As New GPR_SYSTEM_Channel
        With NewChannel
            .IdDAD = IdDAD
            .Id = NewId(Channels)
            .IdAntennaTX = IdAntennaTx
            .IdTX = IdTX
            .IdAntennaRX = IdAntennaRx
            .IdRX = IdRX
            .EncoderStack = EncoderStack
            .XCell = XCell
            .Range_ns = Range_ns
            .NSamples = NSamples
            .CompleteData(Antennas)
        End With
        Channels.Add(NewChannel)
    End Sub

    ''' <summary>
    ''' Order matters: antenna geometry is refreshed first so channels completed from Antennas see
    ''' updated values, and the grouping is rebuilt from the refreshed channels.
    ''' </summary>
    Public Sub SetGeometry()
        Dim X As Integer
        For X = 0 To Antennas.Count - 1
            Antennas(X).SetGeometry()
        Next
        For X = 0 To Channels.Count - 1
            Channels(X).CompleteData(Antennas)
        Next
        DefineChannelsArray()
    End Sub

    ''' <summary>
    ''' Removes every antenna owned by the DAD (each removal also drops that antenna's channels),
    ''' then the DAD itself. Loops run backwards so removals don't shift the indexes still to be
    ''' visited.
    ''' </summary>
    Public Sub RemoveDAD(ByVal IdDAD As Integer)
        Dim X As Integer
        For X = Antennas.Count - 1 To 0 Step -1
            If Antennas(X).IdDAD = IdDAD Then
                RemoveAntenna(Antennas(X).Id)
            End If
        Next
        For X = DADs.Count - 1 To 0 Step -1
            If DADs(X).Id = IdDAD Then
                DADs.Remove(DADs(X))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Drops channels using the antenna as TX or RX, then the antenna, then recomputes everything.
    ''' Channel Ids are renumbered 1..n afterwards (channels 1,2,3 minus 2 become 1,2), but antenna
    ''' Ids keep their gaps.
    ''' </summary>
    Public Sub RemoveAntenna(ByVal IdAntenna As Integer)
        Dim X As Integer
        For X = Channels.Count - 1 To 0 Step -1
            If Channels(X).IdAntennaTX = IdAntenna Or Channels(X).IdAntennaRX = IdAntenna Then
                Channels.Remove(Channels(X))
            End If
        Next
        For X = Antennas.Count - 1 To 0 Step -1
            If Antennas(X).Id = IdAntenna Then
                Antennas.Remove(Antennas(X))
            End If
        Next
        SetGeometry()
        For X = 0 To Channels.Count - 1
            Channels(X).Id = X + 1
        Next
    End Sub


    ''' <summary>
    ''' Each channel joins the first-created group with the same Freq_MHz and Polarization, or opens
    ''' a new one. Group Ids are 1-based in creation order: frequencies 600,900,600 with equal
    ''' polarization give groups 1 and 2, with group 1 holding two channels.
    ''' </summary>
    Public Sub DefineChannelsArray()
        Dim X As Integer
        Dim Y As Integer
        Dim IdPos As Integer

        ChannelsArray.Clear()

        For X = 0 To Channels.Count - 1
            IdPos = -1
            For Y = 0 To ChannelsArray.Count - 1
                If Channels(X).Freq_MHz = ChannelsArray(Y).Freq_MHz And Channels(X).Polarization = ChannelsArray(Y).Polarization Then
                    IdPos = Y
                End If
            Next
            Dim NewChannelArray As GPR_SYSTEM_ChannelArray
            If IdPos = -1 Then
                NewChannelArray = New GPR_SYSTEM_ChannelArray
                ChannelsArray.Add(NewChannelArray)
                IdPos = ChannelsArray.Count - 1
                NewChannelArray.Id = IdPos + 1
            End If
            ChannelsArray(IdPos).AddChannel(Channels(X))
        Next
    End Sub

    ''' <summary>
    ''' Reads one field with Input, discards everything up to and including the first "=", and
    ''' stores the space-separated tokens from Str(1) upward. Str(0) is not written, and the
    ''' caller's array must hold every token. Example: "= 1 2" gives Str(1)="1" and Str(2)="2".
    ''' </summary>
    Private Sub ConvStrLine(ByVal FileNumber As Integer, ByRef Str() As String)
        Dim Line As String = ""
        Input(FileNumber, Line)

        Dim Index As Integer = 1
        Do While Index <= Len(Line) AndAlso Mid(Line, Index, 1) <> "="
            Index += 1
        Loop
        Dim X As Integer
        Dim StartIndex As Integer
        Dim StopIndex As Integer
        X = 0
        Line = Mid(Line, Index + 1)
        Index = 1
        Do While Index < Len(Line)
            X += 1
            Line = Mid(Line, Index)
            If Len(Line) > 0 Then
                Index = 1
                Do While Mid(Line, Index, 1) = " "
                    Index += 1
                Loop
                StartIndex = Index
                Do While Mid(Line, Index, 1) <> " " And Index <= Len(Line)
                    Index += 1
                Loop
                StopIndex = Index - 1
            End If
            Str(X) = Mid(Line, StartIndex, StopIndex - StartIndex + 1)
        Loop
    End Sub

    ''' <summary>
    ''' The lookups below scan the whole list and return the last item with a matching Id, or
    ''' Nothing when none matches.
    ''' </summary>
    Public Function GetDad(ByVal Id As Integer) As GPR_SYSTEM_DAD
        GetDad = Nothing
        Dim d As Integer
        For d = 0 To Me.DADs.Count - 1
            If Me.DADs(d).Id = Id Then GetDad = Me.DADs(d)
        Next
    End Function

    Public Function GetAntenna(ByVal Id As Integer) As GPR_SYSTEM_Antenna
        GetAntenna = Nothing
        Dim d As Integer
        For d = 0 To Me.Antennas.Count - 1
            If Me.Antennas(d).Id = Id Then GetAntenna = Me.Antennas(d)
        Next
    End Function

    Public Function GetChannel(ByVal Id As Integer) As GPR_SYSTEM_Channel
        GetChannel = Nothing
        Dim d As Integer
        For d = 0 To Me.Channels.Count - 1
            If Me.Channels(d).Id = Id Then GetChannel = Me.Channels(d)
        Next
    End Function

    ''' <summary>
    ''' Delegates to the antenna's own TX lookup once the antenna is found by Id.
    ''' </summary>
    Public Function GetTX(ByVal Id As Integer, ByVal IdAntenna As Integer) As GPR_SYSTEM_RTX
        GetTX = Nothing
        GetTX = GetAntenna(IdAntenna).GetTX(Id)
    End Function

    Public Function GetRX(ByVal Id As Integer, ByVal IdAntenna As Integer) As GPR_SYSTEM_RTX
        GetRX = Nothing
        GetRX = GetAntenna(IdAntenna).GetRX(Id)
    End Function

End Class

Public Class GPR_SYSTEM_DAD
    Public ObjectType As String = "Dad"
    Public IPAddress As String = "192.168.200.200"
    Public portNumber As UInteger = 2000
    Public Id As Integer = 0
    Public PRF As Single = 400
    Public ADF As Single = 400
    Public DDS_TxPhase As Single = 0
    Public DDS_RxPhase As Single = 0
    Public Sync_Delay_ns As Short = 0
    Public Sos_Time As Short = 100
    Public short_UD_wait As Short = 250
    Public slave As Boolean
    Public HWStacking As UShort = 0
    Public interleaving As Boolean

    ''' <summary>
    ''' Copies every field, including the Id, so the copy is indistinguishable from the source.
    ''' </summary>
    Public Sub InitFromObj(ByVal DAD As GPR_SYSTEM_DAD)
        ObjectType = DAD.ObjectType
        Id = DAD.Id
        IPAddress = DAD.IPAddress
        Sync_Delay_ns = DAD.Sync_Delay_ns
        Sos_Time = DAD.Sos_Time
        DDS_TxPhase = DAD.DDS_TxPhase
        DDS_RxPhase = DAD.DDS_RxPhase
        PRF = DAD.PRF
        ADF = DAD.ADF
        HWStacking = DAD.HWStacking
        portNumber = DAD.portNumber
        short_UD_wait = DAD.short_UD_wait
        slave = DAD.slave
        interleaving = DAD.interleaving
    End Sub

End Class

Public Class GPR_SYSTEM_Encoder
    Public ObjectType As String = "Encoder"
    Public Bidirectional As Boolean = True
    Public XStep As Single = 0.002
    Public WheelStep As Single = 0.002
    Public Clockwise As Boolean = True
    Public Xs As Single = 0
    Public Ys As Single = 0
    Public Width As Single = 0.2
    Public Length As Single = 0.3
    Public Picture As String = ""
    Public Sub InitFromObj(ByVal Encoder As GPR_SYSTEM_Encoder)
        ObjectType = Encoder.ObjectType
        Bidirectional = Encoder.Bidirectional
        XStep = Encoder.XStep
        WheelStep = Encoder.WheelStep
        Clockwise = Encoder.Clockwise
        Xs = Encoder.Xs
        Ys = Encoder.Ys
        Width = Encoder.Width
        Length = Encoder.Length
        Picture = Encoder.Picture
    End Sub
End Class

Public Class GPR_SYSTEM_GPS
    Public ObjectType As String = "GPS"
    Public Type As Integer = 0
    Public Xs As Single = 0
    Public Ys As Single = 0
    Public Zs As Single = 0

    Public Sub InitFromObj(ByVal GPS As GPR_SYSTEM_GPS)
        ObjectType = GPS.ObjectType
        Type = GPS.Type
        Xs = GPS.Xs
        Ys = GPS.Ys
        Zs = GPS.Zs
    End Sub
End Class

Public Class GPR_SYSTEM_RTX
    Public Selected As Boolean = False
    Public Type As String = "TX"
    Public Id As Integer = 0
    Public Xa As Single
    Public Ya As Single
    Public Za As Single
    Public Alpha As Single
    Public Xs As Single
    Public Ys As Single
    Public Zs As Single
    Public Orientation As Single
    Public Freq_MHz As Integer = 600

    ''' <summary>
    ''' Field-by-field copy of a transmitter or receiver element, position and orientation values
    ''' included.
    ''' </summary>
    Public Sub InitFromObj(ByVal RTX As GPR_SYSTEM_RTX)
        Selected = RTX.Selected
        Type = RTX.Type
        Id = RTX.Id
        Xa = RTX.Xa
        Ya = RTX.Ya
        Za = RTX.Za
        Alpha = RTX.Alpha
        Xs = RTX.Xs
        Ys = RTX.Ys
        Zs = RTX.Zs
        Orientation = RTX.Orientation
        Freq_MHz = RTX.Freq_MHz
    End Sub
End Class
