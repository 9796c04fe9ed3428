' Holds one position per trace of a scan and turns those positions into latitude and longitude.
' Init first lays out evenly spaced positions along the scan. It then looks for a .gec file next
' to the scan that gives the UTM zone, the hemisphere and a reference origin, and for a .geox file
' whose marker positions replace the generated ones. Positions are offsets from that origin, kept
' in 1-based arrays whose upper bound is Camp. IdSweepOfThisPoint finds a trace from a point, and
' the GetLatLon overloads add the origin back before calling the native converter.
Imports System.IO

Public Class Geographic_Info
    Private Declare Function GeoConv_UTM_To_Geodetic_Deg Lib "GeoConv2.dll" Alias "GeoConv_UTM_To_Geodetic_Deg" _
    (ByVal ZoneUTM As Integer, ByVal HemisphereUTM As Integer, ByVal XUtm As Double, ByVal YUtm As Double, ByRef Latitude As Double, ByRef Longitude As Double) As Long

    Private Declare Function GeoConv_Longitude_to_String Lib "GeoConv2.dll" Alias "GeoConv_Longitude_to_String" _
           (ByVal in_longitude As Double, ByVal Str As String, ByVal strSize As Long, ByVal use_NSEW As Boolean, ByVal use_Minutes As Boolean, ByVal use_Seconds As Boolean) As Long
    Private Declare Function GeoConv_Latitude_to_String Lib "GeoConv2.dll" (ByVal in_latitude As Double, ByVal Str As String, ByVal strSize As Long, ByVal use_NSEW As Boolean, ByVal use_Minutes As Boolean, ByVal use_Seconds As Boolean) As Long


    ''' <summary>
    ''' Count of markers actually read; Camp can be larger, because Load only ever grows it.
    ''' </summary>
    Public NMarkers As Integer
    Public X() As Double
    Public Y() As Double
    Public Z() As Double
    Public Lat() As Double
    Public Lon() As Double
    Public Alt() As Double
    Public XMin As Double
    Public XMax As Double
    Public YMin As Double
    Public YMax As Double
    Public ZMin As Double
    Public ZMax As Double
    ''' <summary>
    ''' Zero means no .gec zone has been read, and both GetLatLon overloads then do nothing.
    ''' </summary>
    Public ZoneUTm As Integer = 0
    Public Hemisphere As Integer = 0
    Public X0_UTM As Double
    Public Y0_UTM As Double
    Public Z0_UTM As Double

    ''' <summary>
    ''' Upper bound of every coordinate array and the range IdSweepOfThisPoint searches; index 0 is
    ''' never filled.
    ''' </summary>
    Private Camp As Integer
    Private FileGeoX As String

    Private FileGec As String
    Private ApplicationPath As String

    Public Sub Init(ByVal Application_Path As String, ByVal Path As String, ByVal BscanName As String, ByVal CampX As Integer, ByVal XOffset As Single, ByVal YOffset As Single, ByVal XCell As Single, ByVal InvertedDirection As Boolean)

        ApplicationPath = Application_Path
        Camp = CampX
        NMarkers = Camp
        ' ReDim to Camp gives Camp+1 slots so the loops can run from 1 to Camp.
        ReDim X(Camp)
        ReDim Y(Camp)
        ReDim Z(Camp)
        ReDim Lat(Camp)
        ReDim Lon(Camp)
        ReDim Alt(Camp)

        XMin = 1.0E+16
        XMax = -1.0E+16
        YMin = 1.0E+16
        YMax = -1.0E+16
        ZMin = 1.0E+16
        ZMax = -1.0E+16

        For i As Integer = 1 To Camp
            ' A name starting with T (either case) runs along Y at fixed X; any other name runs
            ' along X. With XOffset 2 and XCell 0.5, trace 3 lands at 2 + 2*0.5 = 3.
            If UCase$(Mid$(BscanName, 1, 1)) = ("T") Then
                X(i) = YOffset
                Y(i) = XOffset + (i - 1) * XCell
            Else
                Y(i) = YOffset
                X(i) = XOffset + (i - 1) * XCell
            End If
            XMin = Math.Min(XMin, X(i))
            XMax = Math.Max(XMax, X(i))
            YMin = Math.Min(YMin, Y(i))
            YMax = Math.Max(YMax, Y(i))
        Next

        ' The name is built from the first two characters, then "01", then characters 5 to 12 of
        ' the scan name; e.g. "AB23CDEF" gives "AB01CDEF".
        Dim FileSrs As String = Path & "\" & Mid$(BscanName, 1, 2) & "01" & Mid$(BscanName, 5, 8) & ".srs"
        FileGec = Path & "\" & Mid$(BscanName, 1, 2) & "01" & Mid$(BscanName, 5, 8) & ".gec"

        ' The .gec file is only read when no .srs file exists with the same name.
        If Not My.Computer.FileSystem.FileExists(FileSrs) Then
            If My.Computer.FileSystem.FileExists(FileGec) Then
                LoadGec()
            Else
                ' Second try keeps the third character and replaces only the fourth with "1".
                FileGec = Path & "\" & Mid$(BscanName, 1, 3) & "1" & Mid$(BscanName, 5, 8) & ".gec"
                If My.Computer.FileSystem.FileExists(FileGec) Then
                    LoadGec()
                End If
            End If
        End If


        ' Read last, so its marker positions overwrite the evenly spaced ones from the loop above.
        FileGeoX = Path & "\" & BscanName & ".geox"
        If My.Computer.FileSystem.FileExists(FileGeoX) Then
            Load(InvertedDirection)
        End If
    End Sub


    Public Sub LoadGec()
        If Not My.Computer.FileSystem.FileExists(FileGec) Then
            Exit Sub
        End If

        Dim f As Integer

        f = FreeFile()
        FileOpen(f, FileGec, OpenMode.Input)
        Try
        Dim Buff As String
        Do While Not EOF(f) = True
            Buff = LineInput(f)
            ' A tag line must match exactly; the values after it are read as free-format fields
            ' that may sit on the following lines.
            If Buff = "<UTM_ZONE>" Then
                Input(f, ZoneUTm)
                Input(f, Hemisphere)
            ElseIf Buff = "<REFERENCE_XYZ>" Then
                Input(f, X0_UTM)
                Input(f, Y0_UTM)
                Input(f, Z0_UTM)
            End If
        Loop
        Finally
            FileClose(f)
        End Try
    End Sub

    Private Sub Load(ByVal InvertedDirection As Boolean)
        If Not My.Computer.FileSystem.FileExists(FileGeoX) Then
            Exit Sub
        End If

        Dim f As Integer
        Dim i As Integer
        Dim j As Integer
        f = FreeFile()

        FileOpen(f, FileGeoX, OpenMode.Input)
        Try

        Dim Buff As String
        Dim Token As Integer
        Dim Elev As Single
        Do While Not EOF(f)
            Buff = LineInput(f)

            ' a questo punto leggo le linee o le colonne, ma devono essere strutturate nello stesso modo della matrice
            If Buff = "<XYZLatLonAltTL>" Then
                XMin = 1.0E+16
                XMax = -1.0E+16
                YMin = 1.0E+16
                YMax = -1.0E+16
                ZMin = 1.0E+16
                ZMax = -1.0E+16
                Input(f, NMarkers)
                ' ReDim without Preserve zeroes every array, so the positions set by Init are
                ' lost. Slots above NMarkers stay at 0 when Camp is larger.
                Camp = Math.Max(NMarkers, Camp)

                ReDim X(Camp)
                ReDim Y(Camp)
                ReDim Z(Camp)
                ReDim Lat(Camp)
                ReDim Lon(Camp)
                ReDim Alt(Camp)

                For i = 1 To NMarkers
                    ' Reversed order stores the first record last: with 5 markers, record 1 goes
                    ' to slot 5.
                    If InvertedDirection Then
                        j = NMarkers - i + 1
                    Else
                        j = i
                    End If
                    ' Token and Elev take up their fields so that each record stays aligned with
                    ' the next.
                    Input(f, Token)
                    Input(f, X(j))
                    Input(f, Y(j))
                    Input(f, Alt(j))
                    Input(f, Lat(j))
                    Input(f, Lon(j))
                    Input(f, Elev)
                    XMin = Math.Min(XMin, X(j))
                    XMax = Math.Max(XMax, X(j))
                    YMin = Math.Min(YMin, Y(j))
                    YMax = Math.Max(YMax, Y(j))
                Next
            End If
        Loop
        Finally
            FileClose(f)
        End Try
    End Sub


    Public Function IdSweepOfThisPoint(ByVal Xp As Double, ByVal Yp As Double, ByVal Zp As Double) As Integer
        Dim DistMin As Single
        Dim Dist As Single
        Dim IdSweep As Integer

        IdSweep = 0


        ' A point 1e6 or farther from every trace, or a Camp of 0, leaves the result at 0. Only X
        ' and Y count toward the distance.
        DistMin = 1.0E+6
        Dist = 0

        For i As Integer = 1 To Camp
            Dist = CSng(Math.Sqrt((Xp - X(i)) ^ 2 + (Yp - Y(i)) ^ 2))
            ' Strict < keeps the lowest index when two traces are equally close.
            If Dist < DistMin Then
                DistMin = Dist
                IdSweep = i

            End If
        Next i

        IdSweepOfThisPoint = IdSweep

    End Function
    Public Sub GetLatLon(ByVal IdSweep As Integer, ByRef LatStr As String, ByRef LonStr As String)
        LatStr = ""
        LonStr = ""


        Dim X_UTM As Double
        Dim Y_UTM As Double

        Dim Latitude As Double
        Dim Longitude As Double

        ' Both strings stay empty when no zone has been loaded.
        If ZoneUTm <= 0 Then
            Exit Sub

        End If

        ' Stored positions are offsets, so the .gec origin is added back to get absolute UTM
        ' easting and northing.
        X_UTM = Me.X(IdSweep) + X0_UTM
        Y_UTM = Me.Y(IdSweep) + Y0_UTM
        ' This changes the process's current directory, not only for this call.
        ChDir(ApplicationPath)


        ' The converter's return value is not checked; Latitude and Longitude keep whatever it
        ' wrote.
        GeoConv_UTM_To_Geodetic_Deg(ZoneUTm, Hemisphere, X_UTM, Y_UTM, Latitude, Longitude)

        LatStr = Utility.ConvLatitudeToNewSTND(Latitude)
        LonStr = Utility.ConvLongitudeToNewSTND(Longitude)

    End Sub


    Public Sub GetLatLon(ByVal IdSweep As Integer, ByRef Latitude As Double, ByRef Longitude As Double)

        Dim X_UTM As Double
        Dim Y_UTM As Double

        ' This overload leaves the caller's Latitude and Longitude unchanged when no zone has been
        ' loaded.
        If ZoneUTm <= 0 Then
            Exit Sub

        End If


        X_UTM = Me.X(IdSweep) + X0_UTM
        Y_UTM = Me.Y(IdSweep) + Y0_UTM
        ' GeoConv2.dll is declared without a path, so the application folder is made current
        ' before the call.
        ChDir(ApplicationPath)
        GeoConv_UTM_To_Geodetic_Deg(ZoneUTm, Hemisphere, X_UTM, Y_UTM, Latitude, Longitude)

    End Sub

End Class
