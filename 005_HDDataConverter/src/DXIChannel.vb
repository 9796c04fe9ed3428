' Tracks the sweeps recorded on one channel. Init stores the channel configuration and sweep range
' and sizes the record-index and timestamp arrays, and it must run before AddSweep, which appends
' one record index and timestamp per call.
Imports GPRConfigurationNET
Imports GRED_Basic

Public Class DXIChannel
    '*************************************************************************************************************'
    '*************************** ROUTINE CHE GESTISCONO LE SCANSIONI INTERNE AL CANALE *****************************'
    '*************************************************************************************************************'

    Public IdChannel As Integer
    Public IdSweepMin As Integer
    Public IdSweepMax As Integer
    Public CampX As Integer = 0
    Public MyConfig As GPR_SYSTEM_Channel
    Public TimeStamp() As Double
    Public ClockCounter() As Integer
    Public Encoder() As Integer
    Public NRec() As Long
    Public CampRec As Integer

    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Int32, ByRef J2Buffer As Int16, ByRef Value As Single)

    Public Sub Init(ByVal Channel_Config As GPR_SYSTEM_Channel, ByVal Id_SweepMin As Integer, ByVal Id_SweepMax As Integer)

        MyConfig = Channel_Config

        IdSweepMin = Id_SweepMin
        IdSweepMax = Id_SweepMax
        ' Leaves ten spare slots beyond the range. For example, sweeps 100 to 109 give CampRec 19
        ' and arrays indexed 0-19.
        CampRec = IdSweepMax - IdSweepMin + 10
        ReDim NRec(CampRec)
        ReDim TimeStamp(CampRec)
        CampX = 0

    End Sub
    Public Sub AddSweep(ByVal RecIndex As Long, ByVal Time_Stamp As Double)

        ' CampX is incremented before storing, so slot 0 stays empty. Once CampX passes CampRec,
        ' further sweeps are dropped while IdSweepMax keeps growing.
        IdSweepMax = IdSweepMin + CampX
        CampX += 1
        If CampX <= CampRec Then
            NRec(CampX) = RecIndex
            TimeStamp(CampX) = Time_Stamp
        End If

    End Sub

End Class
