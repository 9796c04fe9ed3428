''' <summary>
''' One antenna box: its transmitters and receivers (MyTx, MyRx) are given in the antenna frame
''' (Xa, Ya, Za, Alpha); SetGeometry places them in the system frame.
''' </summary>
Public Class GPR_SYSTEM_Antenna
    Public ObjectType As String = "Antenna"
    Public Id As Integer = 0
    Public IdDAD As Integer = 0
    Public Type As String = ""
    Public mux_type As Byte = 0
    Public Orientation As Single = 0
    Public Xs As Single = 0
    Public Ys As Single = 0
    Public Zs As Single = 0
    Public MyTx As New ArrayList
    Public MyRx As New ArrayList

    ''' <summary>
    ''' Turns each TX/RX offset by the antenna Orientation (degrees) and moves it by Xs, Ys, Zs.
    ''' </summary>
    Public Sub SetGeometry()
        Dim C As Double = Math.Cos(Orientation * Math.PI / 180)
        Dim S As Double = Math.Sin(Orientation * Math.PI / 180)
        For Each RTX As GPR_SYSTEM_RTX In MyTx.ToArray().Concat(MyRx.ToArray())
            RTX.Xs = Xs + RTX.Xa * C - RTX.Ya * S
            RTX.Ys = Ys + RTX.Xa * S + RTX.Ya * C
            RTX.Zs = Zs + RTX.Za
            RTX.Orientation = RTX.Alpha + Orientation
        Next
    End Sub

    Public Sub InitFromObj(ByVal Antenna As GPR_SYSTEM_Antenna)
        ObjectType = Antenna.ObjectType
        Id = Antenna.Id
        IdDAD = Antenna.IdDAD
        Type = Antenna.Type
        mux_type = Antenna.mux_type
        Orientation = Antenna.Orientation
        Xs = Antenna.Xs
        Ys = Antenna.Ys
        Zs = Antenna.Zs
        MyTx.Clear()
        MyRx.Clear()
        Dim X As Integer
        For X = 0 To Antenna.MyTx.Count - 1
            Dim NewTx As New GPR_SYSTEM_RTX
            NewTx.InitFromObj(Antenna.MyTx(X))
            MyTx.Add(NewTx)
        Next
        For X = 0 To Antenna.MyRx.Count - 1
            Dim NewRx As New GPR_SYSTEM_RTX
            NewRx.InitFromObj(Antenna.MyRx(X))
            MyRx.Add(NewRx)
        Next
    End Sub

    Public Function GetTX(ByVal Id As Integer) As GPR_SYSTEM_RTX
        GetTX = Nothing
        Utility.GetTx(Me, Id, GetTX)
    End Function

    Public Function GetRX(ByVal Id As Integer) As GPR_SYSTEM_RTX
        GetRX = Nothing
        Utility.GetRx(Me, Id, GetRX)
    End Function
End Class
