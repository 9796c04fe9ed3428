''' <summary>
''' Replaces every trace in the Data array with a reference pattern that OrfeusRTProcess computes
''' for groups of consecutive traces and then picks by the trace's angle sector. Data is trace-major
''' and 1-based, so sample s of trace n sits at (n-1)*CampY + s. Exe reads the angles from a
''' companion scan, scales them to 0-360 and cuts the groups where the angle wraps back. ExeOrfeus
''' instead takes the group ends and angles from a .Olog text log read by ReadLog. Both write
''' through the shared CircleMat buffer, which holds one CampY-long pattern per 3-degree sector.
''' </summary>
Public Class RTProcess
    Const Num_Sectors As Integer = 120
    Const Angle_step As Single = 3
    Private CircleMat() As Single = New Single(1) {}

    Public Sub Exe(ByRef FileName As String, ByVal CampX As Integer, ByVal CampY As Integer, ByVal YTimeCell As Single, ByVal YCell As Single, ByRef ProcessSettings As ProcessSettings, ByRef Data() As Single)
        Dim it_1, it_2, it_3, inMin, inMax, talfa, nSweeps As Integer
        Dim ComMat() As Single = New Single(1) {}
        Dim Angles() As Single = New Single(1) {}
        Dim AngVet() As Single = New Single(1) {}
        nSweeps = 0
        ReDim ComMat(CampY)
        LoadAngles(FileName, CampY, Angles)
        ReDim CircleMat(CampY * Num_Sectors)

        '' Correggo gli angoli
        it_1 = 0
        it_2 = 0
        ' Only CampY - 11 samples of each trace are copied, so the tail of each ComMat row stays
        ' zero.
        Dim AnglesLimit As Integer = CampY - 11
        Dim ComputeRefAngle As New OrfeusRTProcess
        Dim C1 As Long = My.Computer.Clock.TickCount
        While it_2 < CampX
            inMin = it_2 + 1
            ' NextSweep returns the last trace of the group that starts at inMin, so traces
            ' inMin..inMax form one sweep.
            it_2 = NextSweep(inMin, CampX, Angles)
            inMax = it_2
            Dim inMBatch As Integer = inMax - inMin + 1
            ReDim AngVet(inMBatch)
            ReDim ComMat(inMBatch * CampY)
            it_3 = (inMin - 1) * CampY
            For it_1 = 1 To inMBatch
                AngVet(it_1) = Angles(it_1 - 1 + inMin)
                Dim aa As Integer = (it_1 - 1) * CampY
                ' bb starts 11 samples into the source trace, so sample 12 of the trace lands at
                ' the first slot of its row, which shifts each trace up by 11 samples.
                Dim bb As Integer = (it_1 - 2 + inMin) * CampY + 11
                For I As Integer = 1 To AnglesLimit
                    aa = aa + 1
                    bb = bb + 1
                    ComMat(aa) = Data(bb)
                Next
            Next
            ComputeRefAngle.Exe(inMBatch, CampY, YTimeCell, YCell, AngVet, ComMat, Num_Sectors, CircleMat)
            nSweeps = nSweeps + 1

            For it_1 = inMin To inMax
                ' Maps the angle to a 3-degree sector clamped to 1..120; 100 degrees gives
                ' CInt(33.33) = 33, so the pattern starts at offset 32*CampY.
                talfa = Math.Min(CInt(Angles(it_1) / Angle_step), Num_Sectors)
                talfa = (Math.Max(talfa, 1) - 1) * CampY
                it_3 = (it_1 - 1) * CampY
                For I As Integer = 1 To CampY
                    Data(it_3 + I) = CircleMat(talfa + I)
                Next
            Next
        End While
        Dim C2 As Long = My.Computer.Clock.TickCount - C1
        ' TickCount is in milliseconds, so this shows the time the whole pass took.
        MsgBox(CStr(C2))
    End Sub

    Private Sub LoadAngles(ByVal FileName As String, ByVal Campy As Integer, ByRef Ang() As Single)
        Dim BScan As BScan_Basic_Functions
        ' Sostituisco un carattere del nome con "2"
        Dim Name As String = FileName
        ' Overwrites the character at position Len - 7, which is the eighth from the end, with "2"
        ' to get the name of the scan that holds the angles.
        Mid(Name, Len(Name) - 7, 1) = "2"
        BScan = New BScan_Basic_Functions
        BScan.Init(Utility.ApplicationPath)
        BScan.File_Open(Name)
        BScan.File_LoadAllData()
        ReDim Ang(BScan.CampX)
        ' Layer 64 of that scan gives one angle value per trace.
        BScan.Data_GetDataLayer(64, Ang)
        '0 - 360
        Dim Min As Single = 10.0
        Dim Max As Single = -Min
        For Index = 1 To BScan.CampX
            If Ang(Index) < Min Then
                Min = Ang(Index)
            End If
            If Ang(Index) > Max Then
                Max = Ang(Index)
            End If
        Next
        For Index = 1 To BScan.CampX
            ' Scales the angles linearly so that the smallest becomes 0 and the largest becomes
            ' 360; with Min -5 and Max 5, a value of 0 maps to 180.
            Ang(Index) = (Ang(Index) - Min) / (Max - Min) * 360
        Next
        BScan.Data_Clear()
        BScan = Nothing
    End Sub

    Private Function NextSweep(ByVal IdSweep As Integer, ByVal MaxSweeps As Integer, ByRef Ang() As Single) As Integer
        ' A group spans at least 10 traces, unless the end comes first; the search then moves on
        ' until the angle drops by 10 or more from one trace to the next.
        Dim IdSt As Integer = Math.Min(IdSweep + 10, MaxSweeps)
        While Ang(IdSt - 1) - Ang(IdSt) < 10.0 And IdSt < MaxSweeps
            IdSt = IdSt + 1
        End While
        ' For example, a rising angle that falls from 358 at trace 39 to 2 at trace 40 stops the
        ' loop at 40, so 39 is returned.
        NextSweep = IdSt - 1
        ' Within 16 traces of the end, the group takes in all the remaining traces.
        If NextSweep > MaxSweeps - 16 Then
            Return MaxSweeps
        End If
    End Function


    '' Nuova RTProcess
    Public Sub ExeOrfeus(ByVal Path As String, ByVal Name As String, ByVal CampX As Integer, ByVal CampY As Integer, ByVal YTimeCell As Single, ByVal YCell As Single, ByRef ProcessSettings As ProcessSettings, ByRef Data() As Single)
        Dim Indx, i1, i_data, talfa, SW0 As Integer
        Dim SweepsMarkers() As Integer = New Integer(0) {}
        Dim ActiveSweeps, CampXLog, NumMarkers As Integer
        Dim ComputePatRef As OrfeusRTProcess
        Dim TimeStamp() As Double = New Double(0) {}
        Dim XPos() As Single = New Single(0) {}
        Dim Angle() As Single = New Single(0) {}
        '' Legge le coordinate XLog e gli angoli
        ReadLog(Path, Name, NumMarkers, SweepsMarkers, CampXLog, TimeStamp, XPos, Angle)
        '' Crea oggetti usati nel rtp
        ComputePatRef = New OrfeusRTProcess
        SW0 = 1
        For IndxMarker = 1 To NumMarkers
            ' Each marker is the inclusive last trace of a group; markers 50 and 120 give groups
            ' 1-50 and 51-120, and traces after the last marker are left unchanged.
            ActiveSweeps = SweepsMarkers(IndxMarker) - SW0 + 1
            Dim AngVet(ActiveSweeps) As Single, ComMat(ActiveSweeps * CampY) As Single
            System.Array.Copy(Angle, SW0, AngVet, 1, ActiveSweeps)
            ' Copies whole traces without the 11-sample shift that Exe applies.
            System.Array.Copy(Data, (SW0 - 1) * CampY + 1, ComMat, 1, ActiveSweeps * CampY)
            ComputePatRef.Exe(ActiveSweeps, CampY, YTimeCell, YCell, AngVet, ComMat, Num_Sectors, CircleMat)
            For Indx = SW0 To SweepsMarkers(IndxMarker)
                talfa = Math.Min(CInt(Angle(Indx) / Angle_step), Num_Sectors)
                talfa = (Math.Max(talfa, 1) - 1) * CampY
                i_data = (Indx - 1) * CampY
                For i1 = 1 To CampY
                    Data(i_data + i1) = CircleMat(talfa + i1)
                Next
            Next
            SW0 = SweepsMarkers(IndxMarker) + 1
        Next
    End Sub


    Public Sub ReadLog(ByVal Path As String, ByVal Name As String, ByRef NumMarkers As Integer, ByRef MkrSWeeps() As Integer, ByRef NSweeps As Integer, ByRef TimeStamp() As Double, ByRef X() As Single, ByRef AngDeg() As Single)
        Dim Indx As Integer
        Dim Line, Item As String
        Dim LogReader As Integer
        LogReader = FreeFile()
        ' The log is expected at Path\Name.Olog.
        Dim FilePath As String = Path + "\" + Name + ".Olog"
        FileOpen(LogReader, FilePath, OpenMode.Input)
        While Not EOF(LogReader)
            Line = LineInput(LogReader)
            Item = Line
            ' A section starts at a line that is exactly "<MKRS>" or "<SWEEPS>", and its values
            ' follow as Input fields; any other line is skipped, and if a section is absent its
            ' ByRef outputs keep the values they came in with.
            Select Case Item
                Case "<MKRS>"
                    Input(LogReader, NumMarkers)
                    ReDim MkrSWeeps(NumMarkers)
                    For Indx = 1 To NumMarkers
                        Input(LogReader, MkrSWeeps(Indx))
                    Next Indx
                Case "<SWEEPS>"
                    Input(LogReader, NSweeps)
                    ReDim TimeStamp(NSweeps)
                    ReDim X(NSweeps)
                    ReDim AngDeg(NSweeps)
                    For Indx = 1 To NSweeps
                        Input(LogReader, TimeStamp(Indx))
                        Input(LogReader, X(Indx))
                        Input(LogReader, AngDeg(Indx))
                    Next Indx
            End Select
        End While
        FileClose(LogReader)

    End Sub
End Class
