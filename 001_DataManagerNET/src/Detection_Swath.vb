' Pairs two Detection_Array detectors for a swath. Channel arrays with more than 8 channels feed
' PipeTDetection when polarized HH and PipeLDetection when VV. GetTargets clamps the requested
' TCoord range, queries both detectors and keeps the counts and range. GetTargetOfIndex reuses
' those, so it must be called after GetTargets, and GetData routes by polarization the same way.
Imports GPRConfigurationNET

Class Detection_Swath

    Public IdSwath As Integer

    ''' <summary>
    ''' This default holds until SetMaxDepth replaces it.
    ''' </summary>
    Private MaxDepth As Single = 2.0

    Private PipeLDetection As New Detection_Array
    Private PipeTDetection As New Detection_Array

    Private MyTCoord1 As Single
    Private MyTCoord2 As Single

    Private GetTargetsT As Integer
    Private GetTargetsL As Integer

    Sub Init(ByRef MySystemConfig As GPR_System_Configuration, ByRef Swath As Swath, ByVal AcqRadarInvertedDirection As Boolean)

        For ic As Integer = 0 To MySystemConfig.ChannelsArray.Count - 1
            If (MySystemConfig.ChannelsArray(ic).Polarization = "HH") And (MySystemConfig.ChannelsArray(ic).Channels.count > 8) Then
                ' Settings for array ic are taken from entry ic + 1.
                PipeTDetection.Init(Swath, MySystemConfig.ChannelsArray(ic), ACQ_StoreModule.ProcessSettingCollection(ic + 1), AcqRadarInvertedDirection)

            ElseIf (MySystemConfig.ChannelsArray(ic).Polarization = "VV") And (MySystemConfig.ChannelsArray(ic).Channels.count > 8) Then
                PipeLDetection.Init(Swath, MySystemConfig.ChannelsArray(ic), ACQ_StoreModule.ProcessSettingCollection(ic + 1), AcqRadarInvertedDirection)
            End If

        Next
    End Sub


    Sub SetMaxDepth(ByVal Max_Depth As Single)

        MaxDepth = Max_Depth


    End Sub
    Sub UpdateInnerData()

        PipeTDetection.UpdateInnerData()
        PipeLDetection.UpdateInnerData()

    End Sub

    ''' <summary>
    ''' Both bounds are ByRef, so the caller gets the clamped range. Example: a range of 10 to 50
    ''' with a valid L detector whose Xmax is 40 becomes 10 to 39.5, and a start of 45 would be
    ''' pulled down to 39.5, leaving an empty range.
    ''' </summary>
    Function GetTargets(ByRef TCoord1 As Single, ByRef TCoord2 As Single) As Integer

        If PipeLDetection.Valid Then
            TCoord2 = Math.Min(TCoord2, PipeLDetection.GetXmax() - 0.5)
        End If

        If PipeTDetection.Valid Then
            TCoord2 = Math.Min(TCoord2, PipeTDetection.GetXmax() - 0.5)
        End If

        TCoord1 = Math.Min(TCoord1, TCoord2)

        GetTargetsT = PipeTDetection.GetTargets(TCoord1, TCoord2)

        GetTargetsL = PipeLDetection.GetTargets(TCoord1, TCoord2)

        GetTargets = GetTargetsT + GetTargetsL

        MyTCoord1 = TCoord1
        MyTCoord2 = TCoord2


    End Function


    Sub GetTargetOfIndex(ByVal IndexOfTheList As Integer, ByRef Id As Integer, ByRef Credits As Integer, ByRef Direction As String, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)

        ' List indices cover the T targets first: with 3 of them, index 4 is L target 1.
        If IndexOfTheList <= GetTargetsT Then
            PipeTDetection.GetTargetOfIndex(MyTCoord1, MyTCoord2, IndexOfTheList, Id, Credits, Direction, nPoints, IdChannel, X, Y, Depth, PropVel)
        Else
            PipeLDetection.GetTargetOfIndex(MyTCoord1, MyTCoord2, IndexOfTheList - GetTargetsT, Id, Credits, Direction, nPoints, IdChannel, X, Y, Depth, PropVel)
        End If
    End Sub

    Sub GetData(ByVal Polarization As String, ByVal Depth As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef ByteBuffer() As Byte)

        ' Any other polarization leaves the outputs untouched.
        If Polarization = "VV" Then
            PipeLDetection.GetData(Depth, CampX, CampY, ByteBuffer)
        ElseIf Polarization = "HH" Then
            PipeTDetection.GetData(Depth, CampX, CampY, ByteBuffer)
        End If

    End Sub


End Class
