Imports System.IO
Imports DataManagerNET

''' <summary>
''' Records a small synthetic swath through DataManager as an acquisition program does: a few
''' channels, one sweep per channel for each cell the wheel advances, a direct wave near the top and
''' a point reflector, a diffraction hyperbola whose apex lies at sample ReflectorSample under the
''' middle step. With GPS the clock is synchronised first and one UTM position is sent every ten
''' steps along a straight line; without GPS the line zero positions the swath.
''' </summary>
Public Module AcquisitionSupport

    Public Const ReflectorSample As Integer = 70
    Public Const ClockPerStep As Integer = 2000
    Public Const ClockStart As Integer = 100000
    Public Const GpsTime0 As Double = 1000.0

    ''' <summary>A DataManager set up on a fresh zone folder with a small radar system.</summary>
    Public Function NewManager(ByRef ZoneFolder As String, Optional ByVal NChannels As Integer = 3,
                               Optional ByVal NSamples As Integer = 128) As DataManager
        Dim Folder As String = NewTempFolder()
        ZoneFolder = Path.Combine(Folder, "Zone1")
        Dim Manager As New DataManager
        Manager.SetRadarConfiguration(NewConfiguration(NChannels, "TEST SYSTEM", NSamples))
        Manager.Init(Folder & "/")
        Manager.SetWorkingArea(Folder, "Project", ZoneFolder, "Zone1")
        Return Manager
    End Function

    ''' <summary>The reflector's sample at a step (0.04 m steps, 0.015625 m samples).</summary>
    Public Function ReflectorAt(ByVal StepIndex As Integer, ByVal NSteps As Integer) As Integer
        Dim Offset As Double = (StepIndex - NSteps \ 2) * 0.04 / 0.015625
        Return CInt(Math.Sqrt(ReflectorSample * ReflectorSample + Offset * Offset))
    End Function

    ''' <summary>One synthetic trace: a direct wave at samples 8-11 and the reflector at sample At.</summary>
    Public Function SyntheticSweep(ByVal NSamples As Integer, ByVal Amplitude As Short, ByVal At As Integer) As Short()
        Dim J2Buffer(NSamples) As Short
        For I As Integer = 1 To NSamples
            J2Buffer(I) = CShort(200 * Math.Sin(I * 0.9))
        Next
        J2Buffer(8) = 12000 : J2Buffer(9) = 20000 : J2Buffer(10) = -20000 : J2Buffer(11) = -12000
        If At + 2 <= NSamples Then
            For I As Integer = -2 To 2
                J2Buffer(At + I) = CShort(Amplitude * Math.Cos(I * Math.PI / 2.5))
            Next
        End If
        Return J2Buffer
    End Function

    ''' <summary>
    ''' StartACQ, NSteps cells of sweeps on every channel, EndACQ; returns EndACQ's result. WithGps
    ''' also feeds SynchronizeClock and AddUTMPositionPoint. EachStep runs after every step.
    ''' </summary>
    Public Function RecordSwath(ByVal Manager As DataManager, ByVal NChannels As Integer, ByVal NSamples As Integer,
                                ByVal NSteps As Integer, ByVal WithGps As Boolean,
                                Optional ByVal EachStep As Action(Of Integer) = Nothing) As Integer
        Dim Counts As Integer = 20 ' 0.04 m cells over 0.002 m wheel steps
        Manager.StartACQ()
        Manager.ResetCalibration()
        If WithGps Then Manager.SynchronizeClock(GpsTime0, ClockStart)
        For StepIndex As Integer = 0 To NSteps - 1
            Dim Clock As Integer = ClockStart + StepIndex * ClockPerStep
            If WithGps And StepIndex Mod 10 = 0 Then
                Manager.AddUTMPositionPoint(GpsTime0 + (Clock - ClockStart) * 0.00001, 500000.0 + StepIndex * 0.04, 4000000.0, 100.0, 32, True, "")
            End If
            For IdChannel As Integer = 1 To NChannels
                Dim J2Buffer() As Short = SyntheticSweep(NSamples, 8000, ReflectorAt(StepIndex, NSteps))
                Manager.AddSweep(IdChannel, 0, Clock + IdChannel, StepIndex * Counts, J2Buffer)
            Next
            If EachStep IsNot Nothing Then EachStep(StepIndex)
        Next
        Return Manager.EndACQ()
    End Function

End Module
