Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports DataManagerNET

''' <summary>
''' DataManager jobs 7-10 (issue 9): trajectory and grid, processing parameters, velocity and
''' hyperbola, automatic detection. Each test records its own small synthetic swath.
''' </summary>
Public Class DataManagerGridDetectionTests

    Private Const NSamples As Integer = 128
    Private Const NSweeps As Integer = 160
    Private Const ApexSweep As Integer = 80
    Private Const ApexSample As Integer = 50

    ''' <summary>A DataManager on a fresh zone folder, without GPS (internal positioning).</summary>
    Private Shared Function NewManager(ByVal NChannels As Integer, ByRef Zone As String) As DataManager
        Dim Folder As String = NewTempFolder()
        Zone = Path.Combine(Folder, "Zone1")
        Dim Dm As New DataManager
        Dm.Init(Folder)
        Dm.SetWorkingArea(Folder, "P", Zone, "Zone1")
        Dm.SetRadarConfiguration(NewConfiguration(NChannels, "TEST SYSTEM", NSamples))
        Return Dm
    End Function

    ''' <summary>
    ''' One sweep of the synthetic swath: a direct wave at the top and a point reflector whose
    ''' echo draws a diffraction hyperbola with its apex at ApexSweep, ApexSample.
    ''' </summary>
    Private Shared Function SyntheticSweep(ByVal IdSweep As Integer) As Short()
        Dim Buffer(NSamples) As Short
        Dim I As Integer
        For I = 3 To 6
            Buffer(I) = CShort(If(I Mod 2 = 0, 12000, -12000))
        Next
        Dim DX As Double = (IdSweep - ApexSweep) * 0.04 / 0.0125
        Dim Echo As Integer = CInt(Math.Sqrt(ApexSample * ApexSample + DX * DX))
        For I = -2 To 2
            If Echo + I >= 1 And Echo + I <= NSamples Then Buffer(Echo + I) = CShort(9000 * Math.Cos(I * Math.PI / 2))
        Next
        Return Buffer
    End Function

    ''' <summary>Starts a recording and feeds every channel NSweeps wheel steps of one cell.</summary>
    Private Shared Sub RecordSweeps(ByVal Dm As DataManager, ByVal NChannels As Integer, Optional ByVal Last As Integer = NSweeps)
        Dim IdSweep, Ch As Integer
        For IdSweep = 1 To Last
            Dim Buffer As Short() = SyntheticSweep(IdSweep)
            For Ch = 1 To NChannels
                Dm.AddSweep(Ch, 0, IdSweep * 1000, IdSweep * 20, Buffer)
            Next
        Next
    End Sub

    <Fact>
    Public Sub GridTrajectoryIsAppliedToTheRecordedSwath()
        Dim Zone As String = Nothing
        Dim Dm As DataManager = NewManager(2, Zone)
        Dim X() As Double = {0, 1000, 1000}
        Dim Y() As Double = {0, 2000, 2010}
        Dim Z() As Double = {0, 0, 0}
        Dm.SetLineZero(2, X, Y, Z)
        Assert.True(Dm.DefineGrid(10, 4, 1, 1) >= 0)
        Dm.SetDirection("l")
        Dim X0, Y0, Z0, Vx, Vy, Vz As Double
        Dm.SetNewGridTrajectory("L", False, 1.0!, 0.0!, X0, Y0, Z0, Vx, Vy, Vz)
        Dim Direction As String = Nothing
        Dim NPoints As Integer
        Dim XU() As Double = Nothing, YU() As Double = Nothing, ZU() As Double = Nothing
        Dm.GetGridTrajectory(1, Direction, NPoints, XU, YU, ZU)
        Assert.True(NPoints > 0)

        Dm.EnableInternalPositioning(True)
        Dm.StartACQ()
        RecordSweeps(Dm, 2)
        Dim NMarkers As Integer
        Dim Codes() As Integer = Nothing
        Dim Times() As Double = Nothing, XM() As Double = Nothing, YM() As Double = Nothing, ZM() As Double = Nothing
        Dim UtmZone As Integer, North As Boolean
        Dm.GetTrajectory(NMarkers, Codes, Times, XM, YM, ZM, UtmZone, North)
        Dm.EndACQ()
        Dm.SelectSwath(1)

        Dim T0, L0 As Single
        Dm.GetLineZeroInfo(Direction, T0, L0)
        Dim Inverted, Modified As Boolean
        Dim TC, LC As Single
        Assert.Equal(0, Dm.GetCurrentSwathInfo(False, Direction, Inverted, TC, LC, Modified))
        Assert.Equal(0, Dm.ApplyNewGridTrajectoryToCurrentSwath("T", False, 2.0!, 3.0!, 5.0!))
        Assert.Equal(0, Dm.GetCurrentSwathInfo(False, Direction, Inverted, TC, LC, Modified))
        Assert.Equal("T", Direction)
        Assert.True(Modified)
        Dm.RestoreCurrentSwathInfo()
        Dm.GetCurrentSwathInfo(False, Direction, Inverted, TC, LC, Modified)
        Assert.False(Modified)
        Dim TS, XL, YL, ZL As Double
        Dm.GetLastPosition(TS, XL, YL, ZL, UtmZone, North)
    End Sub

End Class
