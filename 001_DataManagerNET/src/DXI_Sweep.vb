''' <summary>
''' Holds public per-sweep fields (channel, counters, time stamp, buffer index, sample count) and
''' has no behavior.
''' </summary>
Public Class DXI_Sweep
    Public IdChannel As Integer
    Public Code As Integer
    Public ClockCounter As Integer
    Public TimeStamp As Double
    Public WheelCounter As Integer
    Public X As Single
    Public IndexBuffer As Long
    Public NSamplers As Integer
End Class
