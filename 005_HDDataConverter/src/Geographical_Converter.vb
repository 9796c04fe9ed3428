''' <summary>
''' Stores the configuration, mission path, swath id and step given to Init, and loads that swath's
''' NMEA log and survey settings through its own GPSData instance.
''' </summary>
Friend Class Geographical_Converter
    Public GpsData As New GPSData
    Dim MySystemConfig As GPRConfigurationNET.GPR_System_Configuration
    Dim MyMissionPath As String
    Dim MyIdSWath As Integer
    Dim XStep As Single
    Dim ConvertProcessedFiles As Boolean
    Public Sub Init(ByRef SystemConfig As GPRConfigurationNET.GPR_System_Configuration, ByRef MissionPath As String, ByVal IdSwath As Integer, ByVal X_step As Single)
        MySystemConfig = SystemConfig
        MyMissionPath = MissionPath
        MyIdSWath = IdSwath
        XStep = X_step


        GpsData.Init(MissionPath, IdSwath)

    End Sub
End Class
