''' <summary>
''' Plain data record for a marker: type, descriptor, time, local and geographic coordinates with
''' hemisphere letters, and angle values. CopyMeIntoThis writes every field except Coeff into the
''' marker passed in, so the target keeps its own Coeff.
''' </summary>
Public Class Marker
    Public Valid As Boolean = True
    Public Type As String
    Public Descriptor As String
    Public Time As Double
    Public XH As Double
    Public YH As Double
    Public ZH As Double
    Public Lat As Double
    Public Lon As Double
    Public Alt As Double
    Public EastWest As String
    Public NorthSouth As String
    Public Xs As Single
    Public Alfa As Single
    Public CosAlfa As Single
    Public SinAlfa As Single
    Public Index As Integer
    Public Coeff As Single
    Public Sub CopyMeIntoThis(ByRef Marker As Marker)
        Marker.Valid = Valid
        Marker.Type = Type
        Marker.Descriptor = Descriptor
        Marker.Time = Time
        Marker.XH = XH
        Marker.YH = YH
        Marker.ZH = ZH
        Marker.Lat = Lat
        Marker.Lon = Lon
        Marker.Alt = Alt
        Marker.EastWest = EastWest
        Marker.NorthSouth = NorthSouth
        Marker.Xs = Xs
        Marker.Alfa = Alfa
        Marker.CosAlfa = CosAlfa
        Marker.SinAlfa = SinAlfa
        Marker.Index = Index
    End Sub
End Class
