Imports System.Runtime.InteropServices
Imports GPRConfigurationNET
Module Utility

    ''' <summary>
    ''' The native routines below take every argument by reference, and this module always passes an
    ''' array's element at index 1 (or a computed offset), so all arrays here are used from index 1
    ''' upward.
    ''' </summary>
    Private Declare Sub MeanPowerArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub StcSmoothCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub StcSmoothMat Lib "GredProcesKernelF6.DLL" (ByRef XStcStep As Single, ByRef XOffset As Single, ByRef XMax As Single, ByRef XCell As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef IndexYOffset As Integer, ByRef Mat As Single)
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    Private Declare Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    Public AcqLogEnabled As Boolean = False

    ''' <summary>
    ''' Replaces each of the Camp samples (indices 1..Camp) with the mean over a window of about
    ''' CampWND samples centred on it. Near the ends the window is shifted rather than shrunk: with
    ''' Camp=10 and CampWND=4, sample 1 averages 1..4 and sample 10 averages 6..10.
    ''' </summary>
    Public Sub AverageFilter(ByVal Camp As Integer, ByVal CampWND As Integer, ByRef Value() As Single)
        ' Results go to a separate buffer so that already smoothed values never feed later
        ' windows.
        Dim tmp(Camp) As Single
        Dim I, IDown, IUp, NSum, IMat As Integer
        For I = 1 To Camp
            ' CampWND / 2 is floating division, and the assignment rounds to Integer with banker's
            ' rounding, so an odd window is not exactly centred.
            IDown = I - (CampWND / 2)
            IUp = I + (CampWND / 2)
            If IDown <= 0 Then
                IDown = 1
                IUp = CampWND
            Else
                If IUp > Camp Then
                    IUp = Camp
                    IDown = Camp - CampWND
                End If
            End If
            ' These clamps keep the window inside 1..Camp when CampWND exceeds Camp.
            If IDown < 1 Then IDown = 1
            If IUp > Camp Then IUp = Camp
            NSum = 0
            tmp(I) = 0
            For IMat = IDown To IUp
                NSum = NSum + 1
                tmp(I) = tmp(I) + Value(IMat)
            Next IMat
            tmp(I) = tmp(I) / NSum
        Next I

        For I = 1 To Camp
            Value(I) = tmp(I)
        Next I

    End Sub


    ''' <summary>
    ''' J2buffer holds CampX traces of CampDepth samples each, stored trace after trace. It is
    ''' converted to Single, scaled per depth by a gain curve derived from mean power, and converted
    ''' back into the same buffer.
    ''' </summary>
    Public Sub ApplySTCSmoothToData(ByVal CampX As Integer, ByVal XCell As Single, ByVal CampDepth As Integer, ByRef J2buffer() As Int16)
        Dim MeanPower(CampDepth) As Single
        Dim STC(CampDepth) As Single
        Dim CampMat As Integer = 1 + CampDepth - 1
        Dim i, j As Integer

        Dim XStcStep As Single = XCell
        Dim XOffsetBscan As Single = XCell
        Dim CampXStcMat As Integer = CampX
        Dim XMaxMat As Single = XCell * CampX

        ' Sample j of trace i lives at (i-1)*CampDepth + j, the layout that the offset in the loop
        ' below and the counter k both follow.
        Dim CampMat1 As Integer = CampX * CampDepth
        Dim Mat(CampMat1) As Single

        ConvInt2ToReal(CampMat1, J2buffer(1), Mat(1))

        For i = 1 To CampX
            ' Each trace is handed over from its own start offset together with its index i and
            ' the shared MeanPower array, so MeanPower is built from all CampX traces.
            MeanPowerArray(i, CampDepth, Mat(1 + (i - 1) * CampDepth), MeanPower(1))
        Next
        Dim IndexYOffset As Integer = 1
        StcSmoothCoeff(CampDepth, IndexYOffset, MeanPower(1), STC(1))
        For i = 1 To CampDepth
            STC(i) = STC(i) * 0.5 'A causa degli effetti della Jvel
        Next

        '-- applica una coeff. di correzione a ciascun campione punta tutti i profili
        Dim k As Integer = 0
        ' Every trace is multiplied by the same coefficient curve, indexed by depth j.
        For i = 1 To CampX
            For j = 1 To CampDepth
                k = k + 1
                Mat(k) = Mat(k) * STC(j)
            Next j
        Next i

        ConvRealToInt2(CampMat1, J2buffer(1), Mat(1))
    End Sub

    ''' <summary>
    ''' Rounds V to Ndecimal places with CLng, which rounds halves to even. With Ndecimal=2, 3.14159
    ''' gives CLng(314.159)=314, then 3.14. Values of Ndecimal outside 0..4 leave V unrounded.
    ''' </summary>
    Public Function LimitedText(ByVal Ndecimal As Integer, ByVal V As Single) As String
        Dim I As Integer
        Dim TMP As Single
        Dim Txt As String

        TMP = V

        ' If CLng overflows, control jumps to the label with TMP still holding the unrounded V.
        On Error GoTo Exit_Function

        Select Case Ndecimal
            Case 0
                TMP = CLng(V)
            Case 1
                TMP = CLng(V * 10) / 10
            Case 2
                TMP = CLng(V * 100) / 100
            Case 3
                TMP = CLng(V * 1000) / 1000
            Case 4
                TMP = CLng(V * 10000) / 10000
        End Select

Exit_Function:
        Txt = CStr(TMP)

        ' CStr follows the current culture, so any comma decimal separator is turned into a period
        ' to give culture-independent text.
        For I = 1 To Len(Txt)
            If Mid$(Txt, I, 1) = "," Then
                Mid$(Txt, I, 1) = "."
            End If
        Next I

        Return Txt

    End Function
    ''' <summary>
    ''' Double counterpart of the overload above, with the same rounding, overflow and separator
    ''' rules.
    ''' </summary>
    Public Function LimitedText(ByVal Ndecimal As Integer, ByVal V As Double) As String
        Dim I As Integer
        Dim TMP As Double
        Dim Text As String

        TMP = V

        On Error GoTo Exit_Function

        Select Case Ndecimal
            Case 0
                TMP = CLng(V)
            Case 1
                TMP = CLng(V * 10) / 10
            Case 2
                TMP = CLng(V * 100) / 100
            Case 3
                TMP = CLng(V * 1000) / 1000
            Case 4
                TMP = CLng(V * 10000) / 10000
        End Select

Exit_Function:
        Text = CStr(TMP)

        For I = 1 To Len(Text)
            If Mid$(Text, I, 1) = "," Then
                Mid$(Text, I, 1) = "."
            End If
        Next I

        Return Text

    End Function

    ''' <summary>
    ''' Expects X in ascending order over indices 1..Camp. Inside the range it interpolates on the
    ''' enclosing segment, and outside it extrapolates from the end pair. With X=(0,10), Y=(0,100)
    ''' and X0=15, it gives 100 + (0-100)*(15-10)/(0-10) = 150. Camp=0 returns 0.
    ''' </summary>
    Public Function LinearInterpolation(ByVal Camp As Integer, ByVal X() As Single, ByVal Y() As Single, ByVal X0 As Single) As Single
        Dim I As Integer
        Dim I1, I2 As Integer
        Dim Y0 As Single

        Y0 = 0
        If Camp = 0 Then Exit Function
        ' With a single point, its value is returned.
        If Camp = 1 Then Return Y(1)
        If X0 < X(1) Then
            I1 = 1
            I2 = 2
        ElseIf X0 > X(Camp) Then
            I1 = Camp
            I2 = Camp - 1
        Else
            I1 = 1 : I2 = 2
            ' The loop never exits early, so when X0 lies on a shared node the later segment wins.
            For I = 1 To Camp - 1
                If X0 >= X(I) And X0 <= X(I + 1) Then
                    I1 = I
                    I2 = I + 1
                End If
            Next
        End If

        ' Nearly coincident X values would make the slope blow up, so the first point's Y is
        ' returned instead.
        If Math.Abs((X(I1) - X(I2))) > 0.001 Then
            Y0 = Y(I1) + (Y(I2) - Y(I1)) * (X0 - X(I1)) / (X(I2) - X(I1))
        Else
            Y0 = Y(I1)
        End If

        Return Y0

    End Function

    ''' <summary>
    ''' A negative tot pads on the left (right-aligns) and a positive tot pads on the right.
    ''' Pad("7",-3,"0") gives "007". Text already at least |tot| long is returned unchanged, not
    ''' truncated, and only the first character of ch is used.
    ''' </summary>
    Public Function Pad(ByVal txt As String, ByVal tot As Integer, Optional ByVal ch As String = " ") As String
        Dim numvuote As String
        Dim num As Integer = Math.Abs(tot)

        If num <= Len(txt) Then
            Pad = txt
        Else
            numvuote = New String(ch, num - Len(txt))
            If tot < 0 Then
                Pad = numvuote & txt
            Else
                Pad = txt & numvuote
            End If
        End If
    End Function
    Public Sub CScanFusion(ByRef CampX1 As Integer, ByVal CampY1 As Integer, ByVal LCoord1() As Single, ByVal J2Buffer1() As Int16, ByVal CampX As Integer, ByVal CampY As Integer, ByVal LCoord() As Single, ByRef J2Buffer() As Int16)
        Dim RatioX As Integer = CampX1 / CampX
        Dim RatioY As Integer = CampY / CampY1

        Dim i As Integer
        For i = 1 To CampX
        Next
    End Sub
    ''' <summary>
    ''' Widens a trace buffer so its columns span XMin..XMax at XCell spacing. With XMin=0, XMax=10
    ''' and XCell=1, CampX1=10. The buffer is never narrowed.
    ''' </summary>
    Public Sub ResizeDataBscan(ByVal XMin As Single, ByVal XMax As Single, ByVal DepthMin As Single, ByVal DepthMax As Single, ByVal MaxCampDepth As Integer, ByVal X1 As Single, ByVal X2 As Single, ByVal XCell As Single, ByVal DepthCell As Single, ByRef CampDepth As Integer, ByRef Depth() As Single, ByRef CampX As Integer, ByRef J2BUffer() As Int16)
        Dim CampX1 As Integer = Math.Max(CInt((XMax - XCell - XMin) / XCell + 1), 1)
        Dim CampOut As Integer
        Dim Icx As Integer
        If CampX1 <= CampX Then
            Exit Sub
        End If
        ' CampDepth=0 means no data yet, so a depth axis and a zeroed buffer are built. With
        ' depths 0..2 at 0.5 spacing, the axis gets 5 samples, capped at MaxCampDepth.
        If CampDepth = 0 Then
            CampDepth = CInt(Math.Min((DepthMax - DepthMin) / DepthCell + 1, MaxCampDepth))
            ReDim Depth(CampDepth)
            For I = 0 To CampDepth - 1
                Depth(I + 1) = DepthMin + I * DepthCell
            Next
            CampX = CampX1
            CampOut = CampX * CampDepth
            ReDim J2BUffer(CampOut)
            For I = 1 To CampOut
                J2BUffer(I) = 0
            Next
            Exit Sub
        End If
        Dim CampOutOld As Integer = CampX * CampDepth
        CampOut = CampX1 * CampDepth
        Dim J2BUffer1(CampOutOld) As Int16
        ' Icx is the new column where the existing data starts. With X1=3, XMin=0 and XCell=1,
        ' Icx=4, so five old columns land in columns 4..8.
        Icx = CInt(Math.Max((X1 - XMin) / XCell + 1, 1))
        Dim LastColIndex As Integer = Icx + CampX - 1

        ' The old contents are copied out first because ReDim without Preserve discards them.
        For I = 1 To CampOutOld
            J2BUffer1(I) = J2BUffer(I)
        Next

        ReDim J2BUffer(CampOut)
        Dim IndexOut As Integer = 0
        Dim IndexIn As Integer = 0
        ' Columns outside Icx..LastColIndex are filled with zeros, and old traces keep their
        ' trace-major order.
        For ix = 1 To CampX1
            If ix >= Icx And ix <= LastColIndex Then
                For I = 1 To CampDepth
                    IndexOut = IndexOut + 1
                    IndexIn = IndexIn + 1
                    J2BUffer(IndexOut) = J2BUffer1(IndexIn)
                Next
            Else
                For I = 1 To CampDepth
                    IndexOut = IndexOut + 1
                    J2BUffer(IndexOut) = 0
                Next
            End If
        Next
        CampX = CampX1
    End Sub

    ''' <summary>
    ''' Keeps lines in a Static collection that persists across calls. Strings starting with "X" are
    ''' not stored but can still trigger the write. The file is overwritten, and only when CloseLog
    ''' is set and more than one line is held, after which the buffer is cleared.
    ''' </summary>
    Public Sub ACQlog(ByVal CloseLog As Boolean, ByVal StrLog As String)
        Static ll As New Collection()
        Dim FatLogName As String
        Dim FF, I As Integer
        If Mid(StrLog, 1, 1) <> "X" Then
            ll.Add(StrLog)
        End If

        If CloseLog And ll.Count > 1 Then
            FatLogName = MyVar.ZonePath & "\DataManagerLog.txt"
            FF = FreeFile()
            FileOpen(FF, FatLogName, OpenMode.Output)
            For I = 1 To ll.Count
                PrintLine(FF, ll(I))
            Next
            FileClose(FF)
            ll.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Appends one line right away. It does nothing when ZonePath is empty or its folder does not
    ''' exist, so those lines are dropped.
    ''' </summary>
    Public Sub ACQlog1(ByVal CloseLog As Boolean, ByVal StrLog As String)
        Dim FatLogName As String
        Dim FF As Integer
        If MyVar.ZonePath = "" Then Exit Sub
        If (My.Computer.FileSystem.DirectoryExists(MyVar.ZonePath)) Then
            FF = FreeFile()
            FatLogName = MyVar.ZonePath & "\DataManagerLog.txt"
            FileOpen(FF, FatLogName, OpenMode.Append)
            PrintLine(FF, StrLog)
            FileClose(FF)
        End If
    End Sub
End Module
