''' <summary>
''' Per-file name, column count and 1-based time axis, as filled by CheckData.
''' </summary>
Friend Class InfoFile
    Public Name As String
    Public CampX As Integer = 0
    Public TimeStamp() As Double

End Class
