Public Class BScanData
    Public NSamplers As Integer     'Number of samplers for sweep
    Public IdSweepMin As Integer    'Minimum value for Sweep Id
    Public IdSweepMax As Integer    'Maximum value for Sweep Id
    Public J2Buffer() As Int16      'Data
    Public TimeStamp() As Double
    Public ClockCounter() As Integer
    Public Encoder() As Integer
    Public IdOffset As Integer       'the first elemnt in TimeStamp and similar has Id = 1

    ''' <summary>
    ''' IdSweepMax is raised to IdSweepMin if lower, so there is always at least one sweep. Example:
    ''' Ids 100..199 with 512 samplers gives 100 sweeps and 51200 samples. Arrays are sized count+1.
    ''' </summary>
    Public Sub Init(ByVal N_Samplers As Integer, ByVal Id_SweepMin As Integer, ByVal Id_SweepMax As Integer)
        Dim NumSweeps As Integer
        Dim NumSamples As Long

        NSamplers = N_Samplers
        IdSweepMin = Id_SweepMin
        IdSweepMax = Math.Max(Id_SweepMax, IdSweepMin)
        IdOffset = 0
        NumSweeps = IdSweepMax - IdSweepMin + 1
        NumSamples = NumSweeps * NSamplers
        ReDim TimeStamp(NumSweeps)
        ReDim Encoder(NumSweeps)
        ReDim ClockCounter(NumSweeps)
        ReDim J2Buffer(NumSamples)
    End Sub
End Class
