''' <summary>
''' A record for one point of a scan: its position, depth, channel, sweep and sample indices, value,
''' UTM and latitude/longitude coordinates, and satellite count and dilution. ProcessSettings stores
''' its gain points in this type through Depth, Value and IdSample.
''' </summary>
Public Class SinglePoint
    Public Name As String
    Public Xp As Single
    Public Yp As Single
    Public Depth As Single
    Public TCoord As Single
    Public LCoord As Single
    Public Delay As Single
    Public IdChannel As Integer
    Public IdSWeep As Integer
    Public IdSample As Integer
    Public PropVel As Single
    Public Value As Single
    Public Code As Integer
    Public Valid As Boolean = True
    Public Color As Drawing.Color = Drawing.Color.Green
    Public XUTM, YUTM, ZUTM As Double
    Public Latitude, Longitude, Altitude As Double
    Public TimeStamp As Double
    Public ZoneUtm As Int16
    Public HemisphereUtm As Int16
    Public NumSat As Integer
    Public Pdop As Single

    Public Sub CompleteData()

    End Sub
End Class
