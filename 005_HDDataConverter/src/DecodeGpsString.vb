''' <summary>
''' Turns one GPS text line into coordinates. DecodeGPSString_Stnd parses either an NMEA GGA
''' sentence or a "$XY,x,y" line that already carries planar values. For a GGA sentence, it converts
''' degree-minute latitude and longitude to geodetic degrees and then to UTM through GeoConv2.dll.
''' GetXYFromGpsString turns that result into offsets from the first position ever decoded, kept in
''' statics shared by every call.
''' </summary>
Module DecodeGpsString

    Private Declare Function GeoConv_GGA_To_Geodetic_Deg Lib "GeoConv2.dll" (ByVal latDEG As Integer, ByVal latMIN As Double, ByVal lonDEG As Integer, ByVal lonMIN As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Integer
    Private Declare Function GeoConv_Geodetic_Deg_To_UTM Lib "GeoConv2.dll" (ByVal Latitude As Double, ByVal Longitude As Double, ByRef ZoneUtm As Integer, ByRef HemisphereUtm As Integer, ByRef XUtm As Double, ByRef YUtm As Double) As Integer
    Private Declare Function GeoConv_UTM_To_Geodetic_Deg Lib "GeoConv2.dll" (ByVal ZoneUtm As Integer, ByVal HemisphereUtm As Integer, ByVal XUtm As Double, ByVal YUtm As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Integer
    Private Declare Function GeoConv_Longitude_to_String Lib "GeoConv2.dll" (ByVal in_longitude As Double, ByRef Str As String, ByVal strSize As Integer, ByVal use_NSEW As Boolean, ByVal use_Minutes As Boolean, ByVal use_Seconds As Boolean) As Integer
    Private Declare Function GeoConv_Latitude_to_String Lib "GeoConv2.dll" (ByVal in_latitude As Double, ByRef Str As String, ByVal strSize As Integer, ByVal use_NSEW As Boolean, ByVal use_Minutes As Boolean, ByVal use_Seconds As Boolean) As Integer

    ''' <summary>
    ''' X and Y are relative to the first successful decode. On failure they keep whatever the
    ''' caller passed in.
    ''' </summary>
    Public Sub GetXYFromGpsString(ByVal Str As String, ByRef X As Double, ByRef Y As Double)
        Dim Longitude As Double
        Dim Latitude As Double
        Dim StrLat As String
        Dim StrLong As String
        Dim ZoneUtm As Integer
        Dim HemisphereUtm As Integer
        Dim Xutm As Double
        Dim YUtm As Double
        Dim Retval As Integer
        Dim HDop As Double
        Dim ActiveSatellite As Integer
        Dim Alt As Double
        Dim Num_Sat As Integer
        Dim P_DOP As Single

        ' These statics live for the whole process, so every later call is measured from the first
        ' decoded point.
        Static RefX As Boolean = True
        Static Ref_X As Double = 0
        Static Ref_Y As Double = 0
        Dim OrarioSeconds As Double
        Dim OrarioHHMMSS As Double
        Dim PosS As Integer
        Dim StrOrario As String
        PosS = 8
        Do Until Mid(Str, PosS, 1) = "," Or PosS >= 512
            PosS = PosS + 1
        Loop
        StrOrario = Mid(Str, 8, PosS - 8)
        OrarioHHMMSS = Val(Mid(Str, 8, 2))
        OrarioSeconds = Val(Mid(Str, 10, 2))
        OrarioSeconds = Val(Mid(Str, 12, PosS - 8))

        If DecodeGPSString_Stnd(Str, Latitude, Longitude, ZoneUtm, HemisphereUtm, Xutm, YUtm, Alt, ActiveSatellite, P_DOP) Then
            ' The first fix maps to (0,0). For example, a first XUtm of 500120.5 and a later one
            ' of 500130.5 give X = 10.
            If RefX Then
                Ref_X = Xutm
                Ref_Y = YUtm
                RefX = False
            End If
            X = Xutm - Ref_X
            Y = YUtm - Ref_Y
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when a position was produced. For GGA, both GeoConv2.dll conversions must
    ''' return 0; for "$XY", a matching prefix is enough. Outputs a path does not assign keep the
    ''' caller's values.
    ''' </summary>
    Public Function DecodeGPSString_Stnd(ByVal Str As String, ByRef Longitude As Double, ByRef Latitude As Double, ByRef ZoneUtm As Integer, ByRef HemisphereUtm As Integer, ByRef XUtm As Double, ByRef YUtm As Double, ByRef Alt As Double, ByRef Num_Sat As Integer, ByRef P_DOP As Single) As Boolean
        Num_Sat = 0
        ' Changes the process-wide current directory on every call, before any GeoConv2.dll
        ' function runs.
        ChDir(ApplicationPath)
        Dim Retc As Boolean = False
        ' Lines shorter than 64 characters return False with Num_Sat 0, except "$XY" lines.
        If Len(Str) >= 64 Or Mid(Str, 1, 3) = "$XY" Then
            Dim stLat, stLong, Sign_Lat, Gon_L, Sign_L, Nsat, HDOP, GeoidSep As String
            Dim Qual As Integer
            Dim Retval As Integer
            Dim I As Integer
            Dim I1 As Integer
            Dim I2 As Integer
            Dim DegLat As Integer
            Dim LongMinInt As Integer
            Dim LongDEG, LatMinInt As Integer
            Dim MinLat, MinLong As Double
            ' $GPGGA,
            If Mid(Str, 1, 1) = "$" And Mid(Str, 4, 3) = "GGA" Then
                I = 8
                I1 = I
                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop
                I = I + 1
                I1 = I
                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop

                stLat = Mid(Str, I1, I - I1)
                I = I + 1
                Sign_Lat = Mid(Str, I, 1)

                If stLat = "" Then Return False
                If Sign_Lat <> "S" And Sign_Lat <> "N" Then Return False

                ' Reads ddmm.ffffff: degrees from characters 1-2, whole minutes from 3-4, and the
                ' fraction from 6 on, right-padded to six digits. "4530.1234" gives 45 degrees and
                ' 30 + 123400/10^6 = 30.1234 minutes. A non-numeric slice makes CLng throw.
                DegLat = CLng(Mid(stLat, 1, 2))
                LatMinInt = CLng(Mid(stLat, 3, 2))
                MinLat = LatMinInt + CLng(Pad(Mid(stLat, 6, 6), 6, "0")) / (10 ^ 6)


                ' The hemisphere is carried only by the sign of the integer degrees, which cannot
                ' hold -0. That case is corrected after conversion.
                If UCase(Sign_Lat) = "S" Then
                    DegLat = -DegLat
                End If

                ' Skips the hemisphere letter and its comma. The same +2 step is used for E/W and
                ' the quality digit, so those fields must be one character.
                I = I + 2
                I1 = I
                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop
                stLong = Mid(Str, I1, I - I1)
                I = I + 1
                Sign_L = Mid(Str, I, 1)

                I = I + 2
                ' An empty quality field makes CInt throw.
                Qual = CInt(Mid(Str, I, 1))

                I = I + 2
                I1 = I
                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop

                Nsat = Mid(Str, I1, I - I1)
                Num_Sat = CInt(Val(Nsat))
                I = I + 1
                I1 = I

                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop
                ' Skips the field after the satellite count, which is HDOP in a standard GGA
                ' sentence. The next field, Gon_L, is the antenna altitude.
                I = I + 1
                I1 = I
                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop
                Gon_L = Mid(Str, I1, I - I1)
                I = I + 1
                I1 = I
                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop
                HDOP = Mid(Str, I1, I - I1)
                I = I + 1
                I1 = I
                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop
                GeoidSep = Mid(Str, I1, I - I1)

                ' Without a longitude and an altitude the sentence yields False. The E/W letter is
                ' checked only inside this branch.
                If stLong <> "" And Gon_L <> "" Then
                    If Sign_L <> "E" And Sign_L <> "W" Then Return False

                    ' Longitude has three degree digits, so minutes start at character 4 and the
                    ' fraction at 7. For example, "01230.5" gives 12 degrees and 30.5 minutes.
                    LongDEG = CLng(Mid(stLong, 1, 3))
                    LongMinInt = CLng(Mid(stLong, 4, 2))
                    MinLong = LongMinInt + CLng(Pad(Mid(stLong, 7, 6), 6, "0")) / (10 ^ 6)

                    Alt = Val(Gon_L)
                    If UCase(Sign_L) = "W" Then
                        LongDEG = -LongDEG
                    End If

                    ' A quality of 0 returns False even though Num_Sat and Alt were already set.
                    If Qual <> 0 Then
                        Retval = GeoConv_GGA_To_Geodetic_Deg(DegLat, MinLat, LongDEG, MinLong, Latitude, Longitude) 'Da settare la localit originale
                        If Retval = 0 Then

                            ' A degree integer of 0 cannot carry the W or S sign, so the sign is
                            ' applied to the converted value instead.
                            If UCase(Sign_L) = "W" And (LongDEG = 0) Then
                                Longitude = -Longitude
                            End If
                            If UCase(Sign_Lat) = "S" And (DegLat = 0) Then
                                Latitude = -Latitude
                            End If

                            Retval = GeoConv_Geodetic_Deg_To_UTM(Latitude, Longitude, ZoneUtm, HemisphereUtm, XUtm, YUtm)


                        End If
                        ' If the geodetic conversion failed, Retval still holds its non-zero code,
                        ' so the UTM step is skipped and False is returned.
                        If Retval = 0 Then
                            Retc = True
                        End If
                    End If
                End If
            ElseIf Mid(Str, 1, 3) = "$XY" Then

                ' X runs from character 5 to the next comma, and Y is the rest of the line. Val
                ' turns non-numeric text into 0 instead of failing. Latitude, longitude and zone
                ' stay unset, and the satellite count is fixed at 10.
                I = 5
                I1 = I

                Do While I <= Len(Str)
                    If Mid(Str, I, 1) = "," Then Exit Do
                    I = I + 1
                Loop
                XUtm = Val(Mid(Str, I1, I - I1))
                I = I + 1
                YUtm = Val(Mid(Str, I))
                Num_Sat = 10
                Retc = True

            End If
        End If
        Return Retc
    End Function

    Public Function Pad(ByVal txt As String, ByVal tot As Integer, Optional ByVal Ch As String = " ") As String
        '====================================================================================
        '   Ritorna una stringa di ' tot ' caratteri composto da ' stringa ' integrata a
        '   destra o sinistra da caratteri ripetuti (' ch ').
        '   Se la lunghezza ' tot ' e' minore di zero il padding si esegue a sinistra, altrimenti
        '   a destra. Se ' tot ' e' maggiore della lunghezza di ' txt ', allora verra' paddata
        '   solo la quantita' del padding
        '====================================================================================

        Dim len_tot As Integer = Math.Abs(tot)
        Dim padStr As String
        Dim out As String

        ' Text already at the target length is returned unchanged and never truncated. For
        ' example, Pad("1234", 6, "0") gives "123400" and Pad("12", -4, "0") gives "0012".
        If len_tot <= Len(txt) Then Return txt
        padStr = StrDup(len_tot - Len(txt), Ch)
        If tot < 0 Then
            out = padStr & txt
        Else
            out = txt & padStr
        End If
        Return out

    End Function
End Module
