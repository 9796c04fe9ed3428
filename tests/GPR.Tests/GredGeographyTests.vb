Imports System.IO
Imports GRED_Basic
Imports Xunit

''' <summary>
''' 004 positions: GPS markers (GpsManager through BScan.GetGpsMarkers), the .gec/.geox geography
''' (Geographic_Info through File_LoadGeographical). The known coordinate used is
''' 45°N 9°E, on the central meridian of UTM zone 32: E 500000, N 4982950.4 (WGS84).
''' </summary>
Public Class GredGeographyTests

    Private Const KnownE As Double = 500000.0
    Private Const KnownN As Double = 4982950.4

    ''' <summary>A 21-sweep B-scan LM010001.Ext written by File_WriteData; XCell 0.05.</summary>
    Private Shared Function WriteBScan(ByVal Folder As String, ByVal Ext As String) As BScan_Basic_Functions
        Directory.CreateDirectory(Path.Combine(Folder, "temp"))
        Dim B As New BScan_Basic_Functions
        B.Init(Folder)
        Dim V(21 * 8) As Single
        For k As Integer = 1 To V.Length - 1
            V(k) = (k Mod 8) - 4
        Next
        B.Data_InitFromData(Folder, 1, 1, "HH", 600, 0, 0, 0, 0, 0.05!, 0.0000000001!, 100000000.0!, 21, 8, V)
        B.File_WriteData(Ext)
        Return B
    End Function

    ''' <summary>A 16-field GGA line at 45°(LatMin)'N 9°E, time 12:00:Sec.</summary>
    Private Shared Function Gga(ByVal Sec As Integer, ByVal LatMin As String) As String
        Return "$GPGGA,1200" & Sec.ToString("00") & ".00,45" & LatMin & ",N,00900.000000,E,4,12,0.8,100.0,M,47.0,M,1.0,0000,*00"
    End Function

    <Fact>
    Public Sub GpsMarkersPairTheDtGpsMarkerBytesWithTheNmeaFixes()
        Dim Folder As String = NewTempFolder()
        Dim DT As String = Path.Combine(Folder, "LM010001.DT")
        WriteBScan(Folder, "DT")
        ' Marker code 7 (a GPS fix) on sweeps 6, 11 and 16, written into the DT by 004's reduced writer.
        Dim W As New BScan_Basic_Functions
        W.Init(Folder)
        W.File_Open(DT)
        For Each Sweep As Integer In {6, 11, 16}
            W.Markers.Add(New SinglePoint With {.IdSWeep = Sweep, .Code = 7})
        Next
        W.File_WriteReductedFile(DT, 1)
        File.WriteAllLines(Path.Combine(Folder, "LM010001.gps"), {Gga(0, "00.000000"), "$GPVTG,0,T,,M,0,N,0,K*00", Gga(1, "00.010000"), Gga(2, "00.0200")})

        Dim B As New BScan_Basic_Functions
        B.Init(Folder)
        B.File_Open(DT)
        Dim Markers As Collection = Nothing
        B.GetGpsMarkers("", False, 4, 180, 1000, 0, 0, 3, Markers)

        ' The three fixes on sweeps 6, 11, 16, plus markers extrapolated to sweeps 1 and 21.
        Assert.Equal({1, 6, 11, 16, 21}, Enumerable.Range(1, Markers.Count).Select(Function(i) CInt(Markers(i).IdSWeep)).ToArray())
        Dim First As SinglePoint = Markers(2)
        Assert.Equal(KnownE, First.XUTM, 1)
        Assert.Equal(KnownN, First.YUTM, 1)
        Assert.Equal(32, CInt(First.ZoneUtm))
        Assert.Equal(147.0, First.Altitude, 3)
        ' No Info file: no timestamps.
        Assert.Equal(0.0, First.TimeStamp)
        ' 0.01' of latitude further north on each fix (about 18.5 m), also from a fix whose minutes
        ' carry four decimals.
        Assert.InRange(CDbl(Markers(3).YUTM) - First.YUTM, 18.4, 18.6)
        Assert.InRange(CDbl(Markers(4).YUTM) - First.YUTM, 36.9, 37.1)

        ' Inverted, the profile shows sweep 16 first: the first fix moves with it to sweep 16.
        File.AppendAllLines(Path.Combine(Folder, "LM010001.HDR_DT"), {"<INVERTED_DIRECTION>"})
        B.File_Open(DT)
        B.GetGpsMarkers("", False, 4, 180, 1000, 0, 0, 3, Markers)
        Assert.Equal({1, 6, 11, 16, 21}, Enumerable.Range(1, Markers.Count).Select(Function(i) CInt(Markers(i).IdSWeep)).ToArray())
        Assert.Equal(KnownN, Markers(4).YUTM, 1)
    End Sub

    <Fact>
    Public Sub GpsMarkersFromTheInfoFileOfAThreeCharacterExtensionMatchFixesByTime()
        Dim Folder As String = NewTempFolder()
        ' A processed copy in DT layout with a three-character extension, beside its raw DT.
        WriteBScan(Folder, "DT").File_WriteData("D01")
        File.WriteAllLines(Path.Combine(Folder, "Info0001.txt"), {"Chn;PS;Packet;Encoder;ClockCounter;Status;YYYYMMDD;TimeStampHHMMSS",
            "1;1;1;0;0;0;20240101;120000.2", "2;1;1;0;0;0;20240101;120000.2", "1;1;2;0;0;0;20240101;120005.2"})
        File.WriteAllLines(Path.Combine(Folder, "LM010001.gps"), {Gga(0, "00.000000"), Gga(3, "00.010000"), Gga(5, "00.020000")})

        Dim B As New BScan_Basic_Functions
        B.Init(Folder)
        B.File_Open(Path.Combine(Folder, "LM010001.D01"))
        Dim Markers As Collection = Nothing
        B.GetGpsMarkers("", False, 4, 180, 1000, 0, 0.1!, 0, Markers)

        ' Channel-1 rows give markers 1 and 2; the fixes within 1 s (after the 0.1 s delay) take
        ' them; the fix at 12:00:03 matches none. A last marker is extrapolated to sweep 21.
        Assert.Equal(3, Markers.Count)
        Assert.Equal(KnownN, Markers(1).YUTM, 1)
        Assert.Equal(43200.2, Markers(1).TimeStamp, 3)
        Assert.InRange(CDbl(Markers(2).YUTM) - KnownN, 36.9, 37.1)
        Assert.Equal(21, CInt(Markers(3).IdSWeep))
    End Sub

    <Fact>
    Public Sub TotalStationLinesAreTakenAsEastingAndNorthingSpreadByPathLength()
        Dim Folder As String = NewTempFolder()
        WriteBScan(Folder, "DT")
        File.WriteAllText(Path.Combine(Folder, "total_station.txt"), "")
        File.WriteAllLines(Path.Combine(Folder, "LM010001.gps"), {
            "$GPGGA,120000.00,10.0,N,100.0,E,1,0,0,0,M,0,M,,*00",
            "$GPGGA,120001.00,10.0,N,110.0,E,1,0,0,0,M,0,M,,*00",
            "$GPGGA,120002.00,10.0,S,110.0,W,1,0,0,0,M,0,M,,*00"})

        Dim B As New BScan_Basic_Functions
        B.Init(Folder)
        B.File_Open(Path.Combine(Folder, "LM010001.DT"))
        Dim Markers As Collection = Nothing
        B.GetGpsMarkers("", False, 4, 180, 1000, 0, 0, 1, Markers)

        ' S negates the northing and W changes nothing: the path runs 10 east, then 20 south, so
        ' the middle fix sits a third of the way along: sweep 20 * 10 / 30 + 1, rounded.
        Assert.Equal({1, 8, 21}, Enumerable.Range(1, Markers.Count).Select(Function(i) CInt(Markers(i).IdSWeep)).ToArray())
        Assert.Equal(110.0, Markers(3).XUTM, 3)
        Assert.Equal(-10.0, Markers(3).YUTM, 3)
    End Sub

    <Fact>
    Public Sub GecOfTheConversionGivesLatitudeAndLongitude()
        Dim Folder As String = NewTempFolder()
        WriteBScan(Folder, "DT")
        ' The layout 005's MakeGec writes (PrintLine tags, WriteLine values).
        File.WriteAllLines(Path.Combine(Folder, "LM010001.gec"), {"<VERSION>", "07.00.000", "<OFFSET_GPS_ARRAY_XYZ>", "0,0,0",
            "<UTM_ZONE>", "32,1", "<REFERENCE_XYZ>", "500000,4982950.4,120", "<REFERENCE_LLA>", "0,0,0", "<XCELL>", "0.05",
            "<VALID_MARKERS_SWEEP>", "0"})

        Dim B As New BScan_Basic_Functions
        B.Init(Folder)
        B.File_Open(Path.Combine(Folder, "LM010001.DT"))
        B.File_LoadGeographical()
        Dim Lat, Lon As Double
        B.Geographical.GetLatLon(1, Lat, Lon)
        Assert.Equal(45.0, Lat, 6)
        Assert.Equal(9.0, Lon, 6)
        Dim LatStr As String = "", LonStr As String = ""
        B.Geographical.GetLatLon(1, LatStr, LonStr)
        Assert.StartsWith("45° 0' ", LatStr)
        Assert.EndsWith(" N", LatStr)
        Assert.StartsWith("9° 0' ", LonStr)
        Assert.EndsWith(" E", LonStr)
        ' Sweep 21 is 1 m east along the line.
        B.Geographical.GetLatLon(21, Lat, Lon)
        Assert.InRange((Lon - 9.0) * 111320 * Math.Cos(45 * Math.PI / 180), 0.99, 1.01)
    End Sub

End Class
