''' <summary>
''' Init sizes LongTime, and TimeStamp scales one stored integer by 0.00001 to a Double.
''' </summary>
Public Class DXI_TimeStamp
    Public LongTime() As Long
    Public Sub Init(ByVal MaxSweep As Integer)

        ReDim LongTime(MaxSweep)

    End Sub
    Public Function TimeStamp(ByVal Index As Integer) As Double

        TimeStamp = 0.00001 * LongTime(Index)

    End Function
End Class
