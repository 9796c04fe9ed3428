''' <summary>
''' Holds the processing parameters for a B-scan and the user-defined gain curve. Init fills the
''' defaults, and part of them comes from the B-scan passed in. The gain points are read from or
''' written to an already open file number as plain text, and their depths are snapped to the sample
''' grid. ComputeStcUD turns the decibel points into a linear gain for each sample, so the points
''' should be loaded before it is called; with no points it gives unit gain.
''' </summary>
Public Class ProcessSettings
    Public AutomaticSoilSample As Boolean = True
    Public TSoilSample_nsec As Double = 0
    Public FirYFreqMin_MHz As Single
    Public FirYFreqMax_MHz As Single
    Public NotchFreqMin_MHz As Single
    Public NotchFreqMax_MHz As Single
    Public FirXXMin As Single
    Public FirXXMax As Single
    Public ClearXWndEnabled As Boolean
    Public ClearXWnd As Single
    Public ClearXDepthMin As Single
    Public ClearXDepthMax As Single
    Public XStep_StcSmooth As Single
    Public XStep_StcLin As Single
    Public StcUDPoints As New Collection
    Public MigrationWnd As Integer
    Public MigrationPropVel As Single
    Public HAntenna As Single = 0
    Public TapsX(16) As Integer
    Public TapsY(16) As Integer

    Public Sub Init(ByVal Bscan As BScan_Basic_Functions)
        FirYFreqMin_MHz = 100
        FirYFreqMax_MHz = 1900
        NotchFreqMin_MHz = 200
        NotchFreqMax_MHz = 600
        FirXXMin = 0.1
        FirXXMax = 3
        XStep_StcSmooth = 2
        XStep_StcLin = 40
        ClearXWndEnabled = False
        ClearXWnd = 5
        ClearXDepthMin = 0
        ClearXDepthMax = 10
        MigrationPropVel = Bscan.PropVel
        ' Gives the number of X cells that span 0.7, capped at 256; for example XCell 0.01 gives
        ' 70, while XCell 0.002 would give 350 and is cut to 256.
        MigrationWnd = CInt(Math.Min(CLng(0.7 / Bscan.XCell), 256))
        ' Both 17-element kernels become zero except for index 7 = -1 and index 8 = 1, which is a
        ' first difference of adjacent samples.
        For Index = 0 To 16
            If Index = 8 Then
                TapsX(Index) = 1
                TapsY(Index) = 1
            ElseIf Index = 7 Then
                TapsX(Index) = -1
                TapsY(Index) = -1
            Else
                TapsX(Index) = 0 : TapsY(Index) = 0
            End If
        Next Index
    End Sub

    Public Sub LoadStcUSPoints(ByVal FileNumber As Integer, ByVal YCell As Single, ByVal Campy As Integer)
        Dim BpF As Single
        Dim CP As Integer

        StcUDPoints.Clear()
        ' The file holds a count followed by Depth, Value pairs; the array and the collection are
        ' used from index 1, so slot 0 stays empty.
        Input(FileNumber, CP)
        Dim PointArr(CP) As SinglePoint
        For Index = 1 To CP
            PointArr(Index) = New SinglePoint
            Input(FileNumber, PointArr(Index).Depth)
            Input(FileNumber, PointArr(Index).Value)
            ' Snaps the depth to a 1-based sample index and then rewrites Depth to lie exactly on
            ' that sample; with YCell 0.05 and depth 0.12, 2.4 + 1 = 3.4 rounds to 3, and the
            ' depth becomes 0.10.
            PointArr(Index).IdSample = CInt(PointArr(Index).Depth / YCell + 1)
            PointArr(Index).Depth = (PointArr(Index).IdSample - 1) * YCell
            StcUDPoints.Add(PointArr(Index))
        Next Index
    End Sub

    Public Sub SaveStcUSPoints(ByVal FileNumber As Integer, ByVal YCell As Single)
        Dim BpF As Single
        WriteLine(FileNumber, StcUDPoints.Count)
        For Index = 1 To StcUDPoints.Count
            ' The depth is rebuilt from IdSample rather than taken from the stored Depth, so a
            ' saved file reloads to the same sample indices when YCell is the same.
            BpF = (StcUDPoints(Index).IdSample - 1) * YCell
            WriteLine(FileNumber, BpF, StcUDPoints(Index).Value)
        Next Index
    End Sub

    Public Sub ComputeStcUD(ByVal Camp As Integer, ByRef Stc() As Single)
        Dim Index As Integer
        If StcUDPoints.Count > 0 Then
            Dim TSmp(StcUDPoints.Count) As Single
            Dim GStc(StcUDPoints.Count) As Single
            For Index = 1 To StcUDPoints.Count
                TSmp(Index) = StcUDPoints(Index).IdSample
                ' Converts decibels to a linear amplitude; 20 dB gives 10 and 6 dB gives about
                ' 1.995.
                GStc(Index) = 10 ^ (StcUDPoints(Index).Value / 20)
            Next Index
            For Index = 1 To Camp
                ' Interpolates the gains against the sample index, so Stc must have room for
                ' indices 1 to Camp.
                Stc(Index) = Utility.LinearInterpolation(StcUDPoints.Count, TSmp, GStc, Index)
            Next Index
        Else
            For Index = 1 To Camp
                Stc(Index) = 1
            Next Index
        End If
    End Sub
End Class
