' Both LogData overloads take a channel id and have empty bodies.
Partial Module MyVar

    Public Sub LogData(IdChannel As Integer, Interpolated As Boolean)

    End Sub

    Public Sub LogData(IdChannel As Integer, WheelCounter As Integer)

    End Sub

End Module
