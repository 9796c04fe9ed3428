''' <summary>
''' Holds the shared process settings and application path. Init sets both only while
''' ApplicationPath is still empty. Edit shows a settings form over those settings, disposes the
''' form, and returns the form's result.
''' </summary>
Module ProcessKernelModule

    Public ProcessSettings As ProcessSettings, ApplicationPath As String

    Public Sub Init(ByVal Application_Path As String, ByVal BScan As BScan_Basic_Functions)
        If ApplicationPath = "" Then
            ApplicationPath = Application_Path
            ProcessSettings = New ProcessSettings
            ProcessSettings.Init(BScan)
        End If
    End Sub


    Public Function Edit(ByVal Bscan As BScan_Basic_Functions) As Boolean
        Dim ProcessEdit As FormProcessSettings, Rets As Boolean
        ProcessEdit = New FormProcessSettings
        Rets = ProcessEdit.View(ProcessSettings, Bscan)
        ProcessEdit.Dispose()
        Return Rets
    End Function

End Module
