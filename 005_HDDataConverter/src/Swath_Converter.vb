''' <summary>
''' Keeps the settings for one swath conversion: configuration, mission path, swath id, step and
''' whether processed files are converted. Init passes all of them except the last flag to its
''' Geographical_Converter, which loads the swath's GPS data.
''' </summary>
Friend Class Swath_Converter
    Private MySystemConfig As GPRConfigurationNET.GPR_System_Configuration
    Private MyMissionPath As String
    Private MyIdSWath As Integer
    Private XStep As Single
    Private ConvertProcessedFiles As Boolean
    Private MyGeographicalConverter As New Geographical_Converter

    Public Sub Init(ByRef SystemConfig As GPRConfigurationNET.GPR_System_Configuration, ByRef MissionPath As String, ByVal IdSwath As Integer, ByVal X_step As Single, ByVal Convert_ProcessedFiles As Boolean)
        MySystemConfig = SystemConfig
        MyMissionPath = MissionPath
        MyIdSWath = IdSwath
        XStep = X_step
        ConvertProcessedFiles = Convert_ProcessedFiles
        MyGeographicalConverter.Init(SystemConfig, MissionPath, IdSwath, X_step)
    End Sub

End Class
