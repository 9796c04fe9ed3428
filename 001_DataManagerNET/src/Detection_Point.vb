''' <summary>
''' Plain field record: Detection_Pipe.GetPoint fills TCoord, LCoord, Depth, IdChannel and IdTarget,
''' and AddPoint reads those same fields.
''' </summary>
Public Class Detection_Point
    Public Valid As Boolean
    Public TCoord As Single
    Public LCoord As Single
    Public Depth As Single
    Public IdSwath As Integer
    Public IdChannel As Integer
    Public IdSweep As Integer
    Public IdSample As Integer
    Public X As Single
    Public YOffset As Single
    Public Score As Integer
    Public IdTarget As Integer

End Class
