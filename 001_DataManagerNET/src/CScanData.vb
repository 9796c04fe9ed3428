''' <summary>
''' Holds a plane of Int16 samples stored row by row, with X and Y coordinate axes. GetValue finds
''' the closest column and row to a point by scanning X(1..CampX) and Y(1..CampY), then reads
''' J2Buffer at (row - 1) * CampX + column.
''' </summary>
Public Class CScanData
    Public FileName As String
    Public IdSwath As Integer
    Public IdArray As Integer
    Public DataType As Integer
    Public Freq_MHz As Integer
    Public Polarization As String
    Public CampX As Integer
    Public CampY As Integer
    Public CampDepth As Integer
    Public XCell As Single
    Public YCell As Single
    Public DepthCell As Single
    Public X() As Single
    Public Y() As Single
    Public J2Buffer() As Int16          'Data

    Public Function GetValue(ByVal Xs As Single, ByVal Ys As Single) As Int16
        Static I, II, JJ As Integer
        Static DistMin, Dist As Single
        ' Only points closer than 1000 can be picked, so farther points keep the Static column or
        ' row from the previous call.
        DistMin = 1000
        For I = 1 To CampX
            Dist = Math.Abs(Xs - X(I))
            If Dist < DistMin Then
                DistMin = Dist
                II = I
            End If
        Next I
        DistMin = 1000
        For I = 1 To CampY
            Dist = Math.Abs(Ys - Y(I))
            If Dist < DistMin Then
                DistMin = Dist
                JJ = I
            End If
        Next I

        GetValue = J2Buffer((JJ - 1) * CampX + II)
    End Function
End Class
