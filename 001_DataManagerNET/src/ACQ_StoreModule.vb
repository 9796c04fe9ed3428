''' <summary>
''' Keeps per-channel calibration results and processor settings in module-level state that the rest
''' of the acquisition code shares. Calibration data lives in a private 1-based Collection of
''' CalibrationBuffer objects looked up by IdChannel. StoreCalibration creates or overwrites an
''' entry, GetCalibration and EnabledProcessing read it, and ResetCalibration empties it.
''' SetProcessingParameter splits a text command into polarization, frequency and a remainder, then
''' hands the remainder to each ProcessSettings in ProcessSettingCollection whose frequency and
''' polarization match.
''' </summary>
Module ACQ_StoreModule
    Public AutomaticDetectionON As Boolean = False
    Public ProcessSettingCollection As New Collection()
    Public ProcessSettingsHH As ProcessSettings
    Public ProcessSettingsVV As ProcessSettings
    Public OrfeusEnabled As Boolean = False

    'Processing collection Object - begin
    Private CalibrationBUffers As New Collection()
    Public Sub StoreCalibration(ByVal IdChannel As Integer, ByVal TSoilSample As Single, ByVal IndexYOffset As Integer, ByVal Camp As Integer, ByVal MeanValue() As Single, ByVal MeanPower() As Single, ByVal STC() As Single, ByVal MeanPower2() As Single, ByVal STC2() As Single)
        Dim index As Integer, i As Integer
        index = 0
        ' Linear scan without an early exit, so if a channel appeared twice the last match would
        ' be used; index 0 means not found because Collection indexes start at 1.
        For i = 1 To CalibrationBUffers.Count
            If (CalibrationBUffers(i).IdChannel = IdChannel) Then
                index = i
            End If
        Next

        Dim cb As CalibrationBuffer
        ' A channel seen for the first time gets a new buffer; a known channel has its buffer
        ' overwritten in place.
        If index = 0 Then
            cb = New CalibrationBuffer()
            cb.IdChannel = IdChannel
            CalibrationBUffers.Add(cb)
        Else
            cb = CalibrationBUffers(index)
        End If
        cb.SetValues(TSoilSample, IndexYOffset, Camp, MeanValue, MeanPower, STC, MeanPower2, STC2)
    End Sub
    ''' <summary>
    ''' A channel counts as enabled as soon as any calibration has been stored for it, and stops
    ''' counting after ResetCalibration.
    ''' </summary>
    Public Function EnabledProcessing(ByVal IdChannel As Integer) As Boolean
        EnabledProcessing = False
        For i As Integer = 1 To CalibrationBUffers.Count
            If (CalibrationBUffers(i).IdChannel = IdChannel) Then
                EnabledProcessing = True
            End If
        Next
    End Function
    Public Function GetCalibration(ByVal IdChannel As Integer, ByRef TSoilSample As Single, ByRef IndexYOffset As Integer, ByRef MeanValue() As Single, ByRef MeanPower() As Single, ByRef STC() As Single, ByRef MeanPower2() As Single, ByRef STC2() As Single) As Boolean
        Dim index As Integer, i As Integer
        index = 0
        For i = 1 To CalibrationBUffers.Count
            If (CalibrationBUffers(i).IdChannel = IdChannel) Then
                index = i
            End If
        Next
        ' When nothing is found, the ByRef outputs are left as the caller passed them, so check
        ' the Boolean result before using them.
        If index = 0 Then
            GetCalibration = False
        Else
            GetCalibration = True
            CalibrationBUffers(index).GetValues(TSoilSample, IndexYOffset, MeanValue, MeanPower, STC, MeanPower2, STC2)
        End If

    End Function
    Public Sub ResetCalibration()
        CalibrationBUffers.Clear()
    End Sub
    'Processing collection Object - end
    Public Sub SetProcessingParameter(ByRef FullCommand As String)
        Dim pos As Integer
        Dim Polarization As String
        Dim FreqMHz As Integer
        Dim CMD As ProcessSettings
        Dim str2 As String

        If Len(FullCommand) > 0 Then
            ' Commands must start with H or V. For "HH 1200 gain 3", the parse gives Polarization
            ' "HH", FreqMHz 1200 and remainder "gain 3".
            If UCase(Mid(FullCommand, 1, 1)) = "H" Or UCase(Mid(FullCommand, 1, 1)) = "V" Then
                str2 = FullCommand
                pos = 1
                While Mid(str2, pos, 1) = " "
                    pos += 1
                End While
                str2 = Mid(str2, pos)
                pos = 1
                While (pos <= Len(str2) AndAlso Not Mid(str2, pos, 1) = " ")
                    pos += 1
                End While
                ' Takes the last two characters of the first token as the polarization code.
                Polarization = Mid(str2, pos - 2, 2)
                While Mid(str2, pos, 1) = " "
                    pos += 1
                End While
                str2 = Mid(str2, pos)
                pos = 1
                While (pos <= Len(str2) AndAlso Not Mid(str2, pos, 1) = " ")
                    pos += 1
                End While
                ' The length pos can include the trailing space, for example "1200 ", which CInt
                ' still converts.
                FreqMHz = CInt(Mid(str2, 1, pos))
                While Mid(str2, pos, 1) = " "
                    pos += 1
                End While
                str2 = Mid(str2, pos)
                'now search for the processor to be set
                For pos = 1 To ProcessSettingCollection.Count
                    CMD = ProcessSettingCollection(pos)
                    ' No break follows a match, so every matching processor receives the same
                    ' remainder.
                    If (CMD.Freq_MHz = FreqMHz And CMD.Polarization = Polarization) Then
                        CMD.SetProcessingParameter(str2)
                    End If
                Next

            End If
        End If

    End Sub
End Module
