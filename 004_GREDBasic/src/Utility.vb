' Holds the program's display-unit settings and shared helpers for formatting numbers, converting
' units, parsing text, interpolating tables and measuring angles. Init stores the application path
' and starts the command-language interpreter. InitXUnits and InitDepthUnits then set module-wide
' factors and axis labels. Every ConvXxxToNewSTND function multiplies by these factors, and the
' ConvNewSTNDToXxx functions divide by them. Display conversions end in LimitedTextD, which cuts
' the text to a set number of decimals with "." as the decimal mark, so Val can read it back. All
' state is public module data, so a later unit call changes every conversion that follows.
Imports Interpreter


Public Module Utility

    'Public variables
    Public ApplicationPath As String
    'Para comprobar si es la primera vez que arranca el Visualizador:
    Public Counter As Integer
    'Para comprobar si se ha empezado un proyecto de Compass o de Elan o bien se ha
    ' activado ya el comando NEW
    Public NewProjectEnabled As Boolean

    'Interfaz con el lenguaje de comandos
    Public Interpreter As New Language

    'Unidades estandar
    'X
    Public NEW_X_AXIS As String = "[m]"
    Public NEW_X_UNITS As String = "M"
    ''' <summary>
    ''' Each ConvXxxToNewStd factor multiplies a stored value for display and divides typed text on
    ''' the way back, so it must stay non-zero; a factor of 1 shows the stored number unchanged.
    ''' </summary>
    Public ConvXToNewStd As Single = 1
    Public NEW_VEL_AXIS As String = "[cm/ns]"
    ''' <summary>
    ''' With 0.0000001, a stored velocity of 1e8 displays as 10 [cm/ns]; only InitDepthUnits changes
    ''' this factor.
    ''' </summary>
    Public ConvVelToNewStd As Single = 0.0000001
    Public NEW_SPEED_AXIS As String = "[m/s]"
    ''' <summary>
    ''' Starts as 1 under [m/s]; InitXUnits changes it only for the codes M and KM.
    ''' </summary>
    Public ConvSpeedToNewStd As Single = 1
    'Depth
    Public NEW_DEPTH_AXIS As String = "[m]"
    Public NEW_DEPTH_UNITS As String = "m"
    Public ConvDepthToNewStd As Single = 1
    'Tiempo
    Public NEW_TIME_AXIS As String = "[nsec]"
    Public NEW_TIME_UNITS As String = "NSEC"
    Public ConvTimeToNewStd As Single = 1

Public Sub Init(ByVal Application_Path As String)

        ApplicationPath = Application_Path

        'Creamos e iniciamos el intérprete
        Interpreter.Init(ApplicationPath, "Language.txt")
    End Sub

''' <summary>
''' Reloads Language.txt from the ApplicationPath saved by Init, so Init must have run first.
''' </summary>
Public Sub InitLanguage()

        'Creamos e iniciamos el intérprete
        Interpreter.Init(ApplicationPath, "Language.txt")
End Sub

Public Sub InitXUnits(ByVal Code As String)

        ' The code is stored upper-cased even when it matches no case below; such codes keep the
        ' previous factors and labels.
        NEW_X_UNITS = UCase(Code)
        Select Case UCase(Code)
            Case "CM"
                ConvXToNewStd = 100
                NEW_X_AXIS = "[cm]"
            Case "YD"
                ConvXToNewStd = 1.0936133
                NEW_X_AXIS = "[yd]"
            Case "M"
                ConvXToNewStd = 1.0
                NEW_X_AXIS = "[m]"
                ' Only M and KM switch speed to [Km/h] with 3.6 (1 m/s = 3.6 km/h); CM, YD, ML and
                ' FT keep whatever speed factor and label were set before.
                ConvSpeedToNewStd = 3.6
                NEW_SPEED_AXIS = "[Km/h]"
            Case "ML"
                ConvXToNewStd = 0.0006213712
                NEW_X_AXIS = "[ml]"
            Case "KM"
                ConvXToNewStd = 0.001
                NEW_X_AXIS = "[Km]"
                ConvSpeedToNewStd = 3.6
                NEW_SPEED_AXIS = "[Km/h]"
            Case "FT"
                ConvXToNewStd = 3.28084
                NEW_X_AXIS = "[ft]"

            Case Else
        End Select

End Sub

Public Sub InitDepthUnits(ByVal Code As String)

        NEW_DEPTH_UNITS = UCase(Code)

        Select Case UCase(Code)
            Case "M"
                ConvDepthToNewStd = 1
                NEW_DEPTH_AXIS = "[m]"
                ' Depth units also fix the velocity display: M and CM show [cm/ns], while IN and
                ' FT both show [in/ns] with 0.0000001 × 0.3937008.
                ConvVelToNewStd = 0.0000001
                NEW_VEL_AXIS = "[cm/ns]"
            Case "CM"
                ConvDepthToNewStd = 100
                NEW_DEPTH_AXIS = "[cm]"
                ConvVelToNewStd = 0.0000001
                NEW_VEL_AXIS = "[cm/ns]"
            Case "IN"
                ConvDepthToNewStd = 39.37008
                NEW_DEPTH_AXIS = "[in]"
                ConvVelToNewStd = 0.00000003937008
                NEW_VEL_AXIS = "[in/ns]"
            Case "FT"
                ConvDepthToNewStd = 3.28084
                NEW_DEPTH_AXIS = "[ft]"
                ConvVelToNewStd = 0.00000003937008
                NEW_VEL_AXIS = "[in/ns]"
            Case Else
        End Select
End Sub

Public Function ConvXToNewSTND(ByVal NDecimal As Integer, ByVal Value As Double) As String
        Dim V As Double

        V = Value * ConvXToNewStd
        ' Results under 0.001 in magnitude become 0, so a residue such as 0.00004 prints as 0
        ' rather than as "4E-05", which LimitedTextD would keep whole.
        If Math.Abs(V) < 0.001 Then V = 0
        ConvXToNewSTND = LimitedTextD(NDecimal, V)
End Function

Public Function ConvVelToNewSTND(ByVal NDecimal As Integer, ByVal Value As Double) As String
        Dim V As Double

        V = Value * ConvVelToNewStd
        ConvVelToNewSTND = LimitedTextD(NDecimal, V)
End Function

Public Function ConvSpeedToNewSTND(ByVal NDecimal As Integer, ByVal Value As Double) As String
        Dim V As Double

        V = Value * ConvSpeedToNewStd
        ConvSpeedToNewSTND = LimitedTextD(NDecimal, V)
End Function

Public Function ConvAltitudeToNewSTND(ByVal NDecimal As Integer, ByVal Value As Double) As String
        Dim Aux As Double

        Aux = Value * ConvXToNewStd
        ' The result comes from ConvXToNewSTND on the raw value, so altitude shares the X factor
        ' and its near-zero clamp.
        ConvAltitudeToNewSTND = ConvXToNewSTND(NDecimal, Value)
End Function

Public Function ConvLatitudeToNewSTND(ByVal Value As Double) As String
        Dim Signo As String
        Dim Aux As Single
        Dim G, M As Integer
        Dim S As Double
        Dim SS As String

        If Value < 0 Then
            Signo = "S"
        Else
            Signo = "N"
        End If
        Aux = Math.Abs(Value)
        'Degrees
        G = Aux
        ' Assigning to an Integer rounds to nearest, so stepping back one when it rounded up gives
        ' the floor. For 40.75, G goes 41 then 40, minutes are 0.75×60 = 45, and seconds 0 pad to
        ' "00", giving 40° 45' 00'' N. Aux is a Single, so only about seven significant digits
        ' feed the minutes and seconds.
        If G > Aux Then G -= 1
        'Minuts
        Aux = (Aux - G) * 60
        M = Aux
        If M > Aux Then M -= 1
        'Seconds
        S = (Aux - M) * 60
        SS = LimitedTextD(3, S)
        ' Seconds under 10 get a leading zero, so 5.123 shows as 05.123.
        If S < 10 Then SS = "0" & SS

        ConvLatitudeToNewSTND = CStr(G) & "° " & CStr(M) & "' " & SS & "'' " & Signo
End Function

Public Function ConvLongitudeToNewSTND(ByVal Value As Double) As String
        Dim Signo As String
        Dim Aux As Single
        Dim G, M As Integer
        Dim S As Double
        Dim SS As String

        ' These are the same degree, minute and second steps as ConvLatitudeToNewSTND; only the
        ' letters differ, W for negative values and E for zero or positive.
        If Value < 0 Then
            Signo = "W"
        Else
            Signo = "E"
        End If
        Aux = Math.Abs(Value)
        'Degrees
        G = Aux
        If G > Aux Then G -= 1
        'Minuts
        Aux = (Aux - G) * 60
        M = Aux
        If M > Aux Then M -= 1
        'Seconds
        S = (Aux - M) * 60
        SS = LimitedTextD(3, S)
        If S < 10 Then SS = "0" & SS

        ConvLongitudeToNewSTND = CStr(G) & "° " & CStr(M) & "' " & SS & "'' " & Signo
End Function

Public Function ConvNewSTNDToX(ByVal TextValue As String) As Double
        Dim V As Double

        ' Val reads the leading number and always takes "." as the decimal mark, matching
        ' LimitedTextD output. With FT, "32.80" gives 32.80 / 3.28084 ≈ 9.9974.
        V = Val(TextValue)
        ConvNewSTNDToX = V / ConvXToNewStd
End Function

Public Function ConvNewSTNDToSpeed(ByVal TextValue As String) As Double
        Dim V As Double

        V = Val(TextValue)
        ConvNewSTNDToSpeed = V / ConvSpeedToNewStd
End Function

Public Function ConvNewSTNDToVel(ByVal TextValue As String) As Double
        Dim V As Double

        V = Val(TextValue)
        ConvNewSTNDToVel = V / ConvVelToNewStd
End Function

Public Function ConvDepthToNewSTND(ByVal NDecimal As Integer, ByVal Value As Double) As String
        Dim Aux As Long
        Dim V As Double

        ' Going through a Long rounds the converted depth to three decimals before formatting.
        ' With CM, 1.23456 becomes 123456, then 123.456, and LimitedTextD(2) gives "123.45".
        ' Values beyond the Long range raise an overflow.
        Aux = Value * ConvDepthToNewStd * 1000
        V = Aux * 0.001
        ConvDepthToNewSTND = LimitedTextD(NDecimal, V)
End Function

Public Function ConvNewSTNDToDepth(ByVal TextValue As String) As Double
        Dim V As Double

        V = Val(TextValue)
        ConvNewSTNDToDepth = V / ConvDepthToNewStd
End Function

Public Sub ComputeRGB(ByVal Color As Long, ByRef R As Integer, ByRef G As Integer, ByRef B As Integer)
        Dim Blue, Green, Red, Aux As Long

        Red = Color Mod 256
        Aux = (Color - Red)
        ' In VB, / binds tighter than Mod. Red is the low byte, green the next and blue the third:
        ' 16744512 gives Red 64, Green (16744448 / 256) Mod 256 = 128 and Blue (16744512 − 32832)
        ' / 65536 = 255.
        Green = Aux / 256 Mod 256
        Aux = Red + Green * 256
        Blue = (Color - Aux) / 256 / 256
        R = Red
        G = Green
        B = Blue
End Sub

'ALL
Public Function LimitedText(ByRef Ndecimal As Short, ByRef V As Single) As String
        Dim Vaux As Single

        Vaux = V
        ' Ndecimal 0 to 4 rounds through CLng, which sends halves to even; other values skip
        ' rounding and rely on the cut below. For example, 2.345678 with 2 gives CLng(234.5678) /
        ' 100 = 2.35.
        Select Case Ndecimal
            Case 0
                Vaux = CLng(V)
            Case 1
                Vaux = CLng(V * 10) / 10
            Case 2
                Vaux = CLng(V * 100) / 100
            Case 3
                Vaux = CLng(V * 1000) / 1000
            Case 4
                Vaux = CLng(V * 10000) / 10000
        End Select
        Dim Ntots As Boolean
        Dim Ni As Integer
        Dim Ndot As Integer
        Dim Ns As String
        Ns = CStr(Vaux)
        Ndot = Len(Ns)
        For Ni = 1 To Ndot
            ' Commas from a comma-decimal culture become "." so the dot searches below work.
            If Mid(Ns, Ni, 1) = "," Then Mid(Ns, Ni, 1) = "."
        Next Ni
        For Ni = 1 To Len(Ns) - 2
            ' If the text shows "." followed by Ndecimal+1 nines, such as ".999" for two decimals,
            ' the text becomes the rounded integer.
            If Mid(Ns, Ni, Ndecimal + 2) = "." & StrDup(Ndecimal + 1, "9") Then Ns = CLng(Vaux)
        Next Ni

        Ntots = False
        Ndot = Len(Ns)

        For Ni = 1 To Len(Ns)
            If UCase(Mid(Ns, Ni, 1)) = "E" Then Ntots = True
            If Mid(Ns, Ni, 1) = "." Then Ndot = Ni
        Next Ni
        If Ntots = False Then
            ' Keeps at most Ndecimal digits after the dot. With no dot, Ndot stays at the text
            ' length and nothing is cut; exponent text is never cut.
            Ni = Math.Min(Len(Ns), Ndot + Ndecimal)
            Ns = Mid(Ns, 1, Ni)
        End If
        LimitedText = Ns
End Function


Public Function LimitedTextD(ByRef Ndecimal As Short, ByRef V As Double) As String
        Dim Rounded As Long
        Dim AbsError As Double
        Dim NN As Integer

        ' Unlike LimitedText, V is not rounded: extra digits are truncated, so 32.8084 with two
        ' decimals gives "32.80".
        Rounded = V
        AbsError = (V - Rounded) / V
        AbsError = Math.Abs(AbsError)

        Dim Ns As String
        Dim Ndot As Integer = Nothing
        Dim TotalSize, Ni As Integer
        Ns = CStr(V)
        TotalSize = Len(Ns)
        For Ni = 1 To TotalSize
            ' Ndot is set only when a comma is replaced. With "." decimals it stays 0, this first
            ' cut is skipped, and the cut further down trims the text instead.
            If Mid(Ns, Ni, 1) = "," Then Mid(Ns, Ni, 1) = "." : Ndot = Ni
        Next Ni
        If Ndot > 0 Then
            TotalSize = Math.Min(Ndot + Ndecimal, TotalSize)
            Ns = Mid(Ns, 1, TotalSize)
        End If

        ' The check runs only above 0.01, so 0.0004 with two decimals is not turned into "0" by
        ' its ".000" but is cut to "0.00".
        If Math.Abs(V) > 0.01 Then
            For Ni = 1 To Len(Ns) - 3
                ' Only nines or zeros past the kept decimals, as in 5.999 or 5.0001 with two
                ' decimals, make the text the rounded integer.
                If Mid(Ns, Ni, Ndecimal + 2) = "." & StrDup(Ndecimal + 1, "9") Or Mid(Ns, Ni, Ndecimal + 2) = "." & StrDup(Ndecimal + 1, "0") Then Ns = CLng(V)
            Next Ni
        End If
        Dim Ntots As Boolean = False
        TotalSize = Len(Ns)

        ' Exponent text such as "4E-05" is returned whole, since cutting it would drop the
        ' exponent.
        For Ni = 1 To Len(Ns)
            If UCase(Mid(Ns, Ni, 1)) = "E" Then Ntots = True
            If Mid(Ns, Ni, 1) = "." Then TotalSize = Ni
        Next Ni

        If Ntots = False Then
            NN = Math.Min(Len(Ns), TotalSize + Ndecimal)
            Ns = Mid(Ns, 1, NN)
        End If

        TotalSize = Len(Ns)
        For Ni = 1 To TotalSize
            If Mid(Ns, Ni, 1) = "," Then Mid(Ns, Ni, 1) = "." : Ndot = Ni
        Next Ni

        LimitedTextD = Ns
End Function

Public Function ConvDimToFoot(ByVal NDecimal As Integer, ByVal Value As Double) As String
        Dim Feet As Long
        Dim Inchs As Integer

        ' The Long rounds to the nearest foot, and the checks step back one foot toward zero when
        ' that overshoots by over 1 mm. For 1.80 m, 5.905 rounds to 6, and 1.8288 > 1.801 gives 5.
        ' The 0.276 m left is 10.87 inches, stored as 11, so the result is "5 ' 11 ''".
        Feet = Value / 0.3048
        If Feet > 0 And (Feet * 0.3048 > Value + 0.001) Then Feet -= 1
        If Feet < 0 And (Feet * 0.3048 < Value - 0.001) Then Feet += 1

        Inchs = Math.Abs(Value - Feet * 0.3048) / 0.0254

        ' Under one inch only the feet are shown.
        If Inchs < 1 Then
            ConvDimToFoot = Feet & " '"
        Else
            ConvDimToFoot = Feet & " ' " & Inchs & " ''"
        End If
End Function

Public Function ConvFootToDim(ByVal TextValue As String) As Double
        Dim foot As Long
        Dim inchs As Single
        Dim Neg As Boolean

        Neg = False
        ' Leading spaces go so the minus test sees the first real character. Neg keeps the sign
        ' for text like "-0 ' 6 ''", whose feet read as 0.
        While (Mid(TextValue, 1, 1) = " ")
            TextValue = Mid(TextValue, 2)
        End While

        If Mid(TextValue, 1, 1) = "-" Then Neg = True
        Dim P As Integer = 1
        While (P <= Len(TextValue) AndAlso Mid(TextValue, P, 1) <> "'")
            P += 1
        End While

        ' With no apostrophe, P ends past the text, so all of it is read as feet and inches stay
        ' 0; non-numeric feet text makes CLng throw.
        foot = CLng(Mid(TextValue, 1, P - 1))
        TextValue = Mid(TextValue, P + 1)
        ' The last character, the inch mark, is dropped and Val reads the rest, ignoring spaces.
        ' "5 ' 11 ''" returns 1.524 + 0.2794 = 1.8034, and "-5 ' 11 ''" returns −1.8034.
        If TextValue.Length > 0 Then inchs = Val(Mid(TextValue, 1, TextValue.Length - 1))

        If Neg Then
            ConvFootToDim = foot * 0.3048 - inchs * 0.0254
        Else
            ConvFootToDim = foot * 0.3048 + inchs * 0.0254
        End If
End Function

Public Function LinearInterpolation(ByVal Camp As Integer, ByVal X() As Single, ByVal Y() As Single, ByVal X0 As Single) As Single
        Dim I, I1, I2 As Integer

        ' X and Y are read from index 1 to Camp, with X expected ascending; one point returns Y(1)
        ' and none returns 0.
        LinearInterpolation = 0.0
        If Camp = 0 Then Exit Function
        If Camp = 1 Then
            LinearInterpolation = Y(1)
            Exit Function
        End If
        ' Outside the table, the first or last two points extend the line; inside, the loop keeps
        ' the last segment holding X0. For X = 0,10,20 and Y = 0,100,300, X0 = 15 gives 200 and X0
        ' = 25 gives 300 + (−200)×5/(−10) = 400.
        If X0 < X(1) Then
            I1 = 1
            I2 = 2
        ElseIf X0 > X(Camp) Then
            I1 = Camp
            I2 = Camp - 1
        Else
            I1 = 1
            I2 = 2
            For I = 1 To Camp - 1
                If X0 >= X(I) And X0 <= X(I + 1) Then I1 = I : I2 = I + 1
            Next
        End If
        ' Points closer than 0.001 in X return Y(I1) instead of dividing by a near-zero gap.
        If System.Math.Abs(X(I1) - X(I2)) > 0.001 Then
            LinearInterpolation = Y(I1) + (Y(I2) - Y(I1)) * (X0 - X(I1)) / (X(I2) - X(I1))
        Else
            LinearInterpolation = Y(I1)
        End If
End Function

Public Function LinearInterpolation(ByVal Camp As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal X0 As Double) As Double
        Dim I, I1, I2 As Integer

        LinearInterpolation = 0.0
        ' Unlike the Single overload, one point returns 0 here, not Y(1).
        If Camp < 2 Then Exit Function
        If X0 < X(1) Then
            I1 = 1
            I2 = 2
        ElseIf X0 > X(Camp) Then
            I1 = Camp
            I2 = Camp - 1
        Else
            I1 = 1
            I2 = 2
            For I = 1 To Camp - 1
                If X0 >= X(I) And X0 <= X(I + 1) Then I1 = I : I2 = I + 1
            Next
        End If
        If System.Math.Abs(X(I1) - X(I2)) > 0.001 Then
            LinearInterpolation = Y(I1) + (Y(I2) - Y(I1)) * (X0 - X(I1)) / (X(I2) - X(I1))
        Else
            LinearInterpolation = Y(I1)
        End If
End Function

Public Sub ParserString(ByVal Str As String, ByVal SeparatorCharacter As String, ByRef NSubStrings As Integer, ByRef SubStrings() As String)
        Dim Ni As Integer, Ns, [Is] As Integer
        Dim TotalSize, Ltext, F, L As Integer
        TotalSize = Len(Str)

        ' There is one field per separator plus one. Index 0 stays empty and fields sit at 1 to
        ' NSubStrings. Empty fields are kept, so "a;;b" with ";" gives "a", "" and "b", and an
        ' empty Str gives one empty field. A separator longer than one character never matches.
        NSubStrings = 1
        For Ni = 1 To TotalSize
            If Mid(Str, Ni, 1) = SeparatorCharacter Then NSubStrings = NSubStrings + 1
        Next Ni

        ReDim SubStrings(NSubStrings)

        Ns = 1
        [Is] = 0
        For Ni = 1 To TotalSize
            If Mid(Str, Ni, 1) = SeparatorCharacter Then
                [Is] = [Is] + 1
                L = Ni - Ns
                SubStrings([Is]) = Mid(Str, Ns, L)
                Ns = Ni + 1
            End If
        Next Ni
        ' Text after the last separator, or the whole string when there is none, fills the last
        ' slot.
        SubStrings(NSubStrings) = Mid(Str, Ns)
End Sub

Public Function AngBetweenVectors(ByVal X1a As Double, ByVal Y1a As Double, ByVal X2a As Double, ByVal Y2a As Double, ByVal X1b As Double, ByVal Y1b As Double, ByVal X2b As Double, ByVal Y2b As Double) As Double
        Dim acos_angulo As Double
        Dim scalar_producto As Double
        Dim modulo1 As Double
        Dim modulo2 As Double

        Dim aa As Double
        Dim ab As Double
        Dim ba As Double
        Dim bb As Double

        aa = X2a - X1a
        ba = X2b - X1b
        ab = Y2a - Y1a
        bb = Y2b - Y1b

        modulo1 = Math.Sqrt(aa ^ 2 + ab ^ 2)
        modulo2 = Math.Sqrt(ba ^ 2 + bb ^ 2)

        ' Either vector shorter than 0.000001 gives 0. Perpendicular vectors give cosine 0, and
        ' arcocoseno's Pi/2 scales to 90; opposite vectors give −1, then Pi, then 180.
        If (modulo1 > 0.000001) And (modulo2 > 0.000001) Then
            scalar_producto = aa * ba + ab * bb
            acos_angulo = scalar_producto / modulo1 / modulo2
            AngBetweenVectors = (arcocoseno(acos_angulo) * 180 / Pi)
        Else
            AngBetweenVectors = 0.0
        End If
End Function

Private Function arcocoseno(ByVal coseno As Double) As Double

        ' Cosines pushed past ±1 by rounding are clamped, which keeps Sqrt off negative numbers;
        ' near-zero cosines return Pi/2 so nothing divides by them.
        If coseno > 1 Then
            arcocoseno = 0
        ElseIf (coseno < -1) Then
            arcocoseno = Pi
        ElseIf (System.Math.Abs(coseno) < 0.0000001) Then
            arcocoseno = Pi / 2
        Else
            ' Math.Atan returns radians between −π/2 and π/2; for negative cosines its result is
            ' negative and Pi is added. A cosine of 0.5 gives Atan(1.732) ≈ 1.047.
            arcocoseno = System.Math.Atan(System.Math.Sqrt(1 - coseno ^ 2) / coseno)
            If coseno < 0 Then arcocoseno = arcocoseno + Pi
        End If
End Function

End Module
