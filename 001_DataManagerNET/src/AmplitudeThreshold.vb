''' <summary>
''' Plain field holder; values are stored as given, without checks.
''' </summary>
Public Class AmplitudeThreshold   ' Parameters of the Amplitude Detection Threshold
    Public Freq_MHz As Integer
    Public A, K, d As Single
End Class
