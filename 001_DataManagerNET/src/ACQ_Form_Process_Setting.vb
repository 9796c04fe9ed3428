''' <summary>
''' Shows a modal dialog with one tab per setting in the given collection, each hosting a page
''' filled from that setting. View blocks in ShowDialog until a button handler hides the form. The
''' chosen outcome is carried back in Ok. When Ok is true, View applies each page to its setting
''' again before returning Ok.
''' </summary>
Friend Class ACQ_Form_Process_Setting
    Dim MyProcessSettings As Collection
    Dim MyDataManager As DataManager
    Dim Id As Integer = 0
    Dim ProcessSettingsPages() As ACQ_ProcessSettingPage
    Dim Ok As Boolean

    Public Function View(ByVal DataManager As DataManager, ByVal ProcessSettingsCollection As Collection) As Boolean
        CommandSKyCalibration.Visible = False
        MyDataManager = DataManager
        MyProcessSettings = ProcessSettingsCollection
        ' Indices run 0 to Count, and slot 0 stays unused, so page Index matches the 1-based
        ' Collection item while its tab is Index - 1.
        ReDim ProcessSettingsPages(MyProcessSettings.Count)
        Tab.TabPages.Clear()

        Dim Index As Integer
        For Index = 1 To MyProcessSettings.Count
            Tab.TabPages.Add(MyProcessSettings.Item(Index).Polarization + " " + CStr(MyProcessSettings.Item(Index).Freq_MHz) + " MHz")
            ProcessSettingsPages(Index) = New ACQ_ProcessSettingPage
            ProcessSettingsPages(Index).ArrayName = MyProcessSettings.Item(Index).Polarization + " " + CStr(MyProcessSettings.Item(Index).Freq_MHz) + " MHz"
            ProcessSettingsPages(Index).Parent = Tab.TabPages(Index - 1)
            ProcessSettingsPages(Index).ShowSettings(MyProcessSettings.Item(Index))
        Next

        View = False
        Ok = False
        Me.ShowDialog()
        View = Ok

        If Ok = True Then
            For Index = 1 To MyProcessSettings.Count
                ProcessSettingsPages(Index).ApplySettings(MyProcessSettings.Item(Index))
            Next
        End If

    End Function
 
    Private Sub CommandApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandApply.Click
        Ok = True
        For Index As Integer = 1 To MyProcessSettings.Count
            ' And evaluates every ApplySettings call, so each page is applied even after one
            ' fails, and any failure keeps the dialog open.
            Ok = Ok And ProcessSettingsPages(Index).ApplySettings(MyProcessSettings.Item(Index))
        Next
        If Ok = True Then Visible = False
    End Sub

    Private Sub CommandClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandClose.Click
        Ok = False
        Visible = False
    End Sub

End Class
