' Locates the apex of a diffraction hyperbola in a GPR B-scan near a given position and depth, and
' estimates the propagation velocity there. GetTopHyperbole loads a window of samples around X
' into ValueStandard, picks the sample closest to the requested depth and hands that start point
' to FindTop. FindTop repeatedly builds a search rectangle, keeps the strongest sample of each
' sweep in Points, marks outliers invalid through a chain of optional filters and averages the
' survivors into a new apex. Once the apex sits at least 3 indexes from every rectangle edge,
' ExtimatePropVel scans its neighbourhood with a native hyperbolic mask and keeps the best
' velocity. The shared fields tie these steps together, so GetTopHyperbole must fill them before
' FindTop runs.
Option Strict Off
Option Explicit On

Public Class Hyperbole
    ''' <summary>
    ''' Each Enabled_ flag turns one filter stage in FindTop on; the matching ClearAfter_ flag
    ''' removes the invalid points right after that stage, so later stages see only survivors.
    ''' </summary>
    Public Enabled_FilteringTheAmplitude As Boolean = True
    Public ClearAfter_FilteringTheAmplitude As Boolean = False
    Public Enabled_FilteringTheSpikes As Boolean = True
    Public ClearAfter_FilteringTheSpikes As Boolean = False
    Public Enabled_FilteringThePhase As Boolean = True
    Public ClearAfter_FilteringThePhase As Boolean = False
    Public Enabled_FilteringTheDerivate As Boolean = True
    Public ClearAfter_FilteringTheDerivate As Boolean = False
    Public Enabled_FilteringTheDepth As Boolean = True
    Public ClearAfter_FilteringTheDepth As Boolean = False

    ''' <summary>
    ''' CoeffThresholdAmplitude scales the median absolute peak in FilteringTheAmplitude;
    ''' CoeffThresholdLambda scales the wavelength that sets the vertical half-height of the search
    ''' rectangle, XTreshold its horizontal half-width.
    ''' </summary>
    Public CoeffThresholdAmplitude As Single = 0.4
    Public CoeffThresholdLambda As Single = 0.6
    Public XTreshold As Single = 0.3 'in meter

    Private MyChannel As GPRConfigurationNET.GPR_SYSTEM_Channel
    ''' <summary>
    ''' The four rectangle bounds are written by DefineRectangle and read again by FindTop's
    ''' convergence test after AverageTop.
    ''' </summary>
    Private IdSWeep1 As Integer
    Private IdSweep2 As Integer
    Private IdSample1 As Integer
    Private IdSample2 As Integer
    Private Points As Collection
    Private Lambda As Single
    Private ValueStandard() As Single 'saved values
    Private Camp As Integer
    Private CampX As Integer
    Private CampDepth As Integer

#Region "Dll"
    ' Convert Int2 data into Single
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)
    'returns Mask
    Private Declare Sub GetMask Lib "GredProcesKernelF6.DLL" (ByRef IdSample As Integer, ByRef Camp As Integer, ByRef Hyp As Integer)
    'Compute The diffraction hyperbole for the specific metallic cylinder's outlines in the B-Scan image
    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Integer, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)
#End Region
    ''' <summary>
    ''' X and Depth are in/out: on return they hold the apex position. The window spans 0.8 either
    ''' side of X; with X=5.0 and XCell 0.05 it runs 4.2 to 5.8 and the start sweep is
    ''' CInt(0.8/0.05+1)=17.
    ''' </summary>
    Public Sub GetTopHyperbole(ByVal DataManager As DataManager, ByVal Channel As GPRConfigurationNET.GPR_SYSTEM_Channel, ByRef X As Single, ByRef Depth As Single, ByRef PropVel As Single)
        Dim XStart As Single
        Dim XStop As Single
        Dim samplesDepth() As Single
        Dim Col() As Short
        Dim IdSWeep As Integer
        Dim IDSample As Integer
        Dim DistMin As Single
        Dim DistX As Single
        Dim I As Integer

        MyChannel = Channel
        XStart = X - 0.8F
        XStop = X + 0.8F
        ReDim samplesDepth(0)
        ReDim Col(0)
        DataManager.GetBscan(Channel.Id, 2, XStart, XStop, 0, 3, CampX, CampDepth, samplesDepth, Col)
        Camp = CampX * CampDepth
        ReDim ValueStandard(Camp)
        ' Passing the first elements by reference lets the native routine write Camp consecutive
        ' values from index 1, so index 0 of ValueStandard stays unused.
        ConvInt2ToReal(Camp, Col(1), ValueStandard(1))
        IdSWeep = CInt((X - XStart) / Channel.XCell + 1)
        IDSample = 0
        DistMin = 1000
        ' Linear search for the depth sample closest to Depth; DistMin starts at 1000 so the first
        ' real distance replaces it.
        For I = 1 To CampDepth
            DistX = Math.Abs(samplesDepth(I) - Depth)
            If DistX < DistMin Then
                IDSample = I
                DistMin = DistX
            End If
        Next
        Dim Top As Marker = FindTop(IdSWeep, IDSample)
        ' Inverse of the start-sweep formula: with XStart 4.2, XCell 0.05 and apex sweep 19 this
        ' gives 4.2+18*0.05=5.1.
        X = XStart + (Top.IdSweep - 1) * Channel.XCell
        Depth = samplesDepth(Top.IdSample)
        ' Top.value is set only when FindTop accepted an apex; otherwise a non-positive value
        ' leaves the caller's PropVel unchanged.
        If Top.value > 0 Then PropVel = Top.value
    End Sub
    Public Function FindTop(ByVal IdSweep As Integer, ByVal IdSample As Integer) As Marker
        Dim Change As Single = 0
        Dim Top As New Marker
        Dim Iter As Integer
        Top.IdSweep = IdSweep
        Top.IdSample = IdSample
        Iter = 0
        ' At most three passes; the loop ends early once the apex lies at least 3 indexes from
        ' every edge of the rectangle it was found in.
        Do While Change < 3 And Iter < 3
            Iter += 1
            Points = New Collection
            Lambda = CoeffThresholdLambda * StandardPropVel / MyChannel.Freq_MHz * 0.000001
            ' Order matters: DefineRectangle sets the bounds FindMaxCollection reads, the filters
            ' only mark points, and AverageTop then uses only the valid ones.
            DefineRectangle(Top.IdSweep, Top.IdSample)
            FindMaxCollection()
            If Enabled_FilteringTheAmplitude Then FilteringTheAmplitude()
            If ClearAfter_FilteringTheAmplitude Then ClearCollection()
            If Enabled_FilteringTheSpikes Then FilteringTheSpikes()
            If ClearAfter_FilteringTheSpikes Then ClearCollection()
            If Enabled_FilteringThePhase Then FilteringThePhase()
            If ClearAfter_FilteringThePhase Then ClearCollection()
            If Enabled_FilteringTheDerivate Then FilteringTheDerivate()
            If ClearAfter_FilteringTheDerivate Then ClearCollection()
            If Enabled_FilteringTheDepth Then FilteringTheDepth()
            If ClearAfter_FilteringTheDepth Then ClearCollection()
            AverageTop(Top.IdSweep, Top.IdSample)
            ' Change is the smallest distance from the new apex to any bound: bounds sweeps 10..22
            ' and samples 40..60 with apex (16,45) give min(6,6,5,15)=5, so the apex is accepted.
            Change = Math.Abs(Top.IdSweep - IdSWeep1)
            Change = Math.Min(Change, Math.Abs(Top.IdSweep - IdSweep2))
            Change = Math.Min(Change, Math.Abs(Top.IdSample - IdSample1))
            Change = Math.Min(Change, Math.Abs(Top.IdSample - IdSample2))
            ' Lets pending window messages run during the search.
            System.Windows.Forms.Application.DoEvents()
            If Change >= 3 Then
                Top.value = ExtimatePropVel(MyChannel, Top.IdSweep, Top.IdSample)
                System.Windows.Forms.Application.DoEvents()
            End If
        Loop
        Return Top
    End Function
    ''' <summary>
    ''' Tries every point in a 7-by-7 block around the apex, each over the whole velocity range, and
    ''' returns the velocity of the single strongest response; StandardPropVel is kept when no
    ''' response is positive.
    ''' </summary>
    Private Function ExtimatePropVel(ByVal BScan As GPRConfigurationNET.GPR_SYSTEM_Channel, ByVal IdSweep As Integer, ByVal IdSample As Integer)
        Dim I As Integer
        Dim J As Integer
        Dim IdSweep1, IdSweep2, IdSample1, IdSample2 As Integer
        Dim TempPropVel As Single
        Dim TempVmax As Single
        Dim Vmax As Single

        ExtimatePropVel = StandardPropVel

        Vmax = 0
        IdSweep1 = IdSweep - 3
        IdSweep2 = IdSweep + 3
        For I = IdSweep1 To IdSweep2
            IdSample1 = IdSample - 3
            IdSample2 = IdSample + 3
            For J = IdSample1 To IdSample2
                FindPropVel(I, J, TempPropVel, TempVmax)
                If TempVmax > Vmax Then
                    Vmax = TempVmax
                    ExtimatePropVel = TempPropVel
                End If
            Next
        Next
    End Function
    ''' <summary>
    ''' Velocities run from 70e6 to 180e6 in steps of 1e6; since Vmax starts at 0 only a positive
    ''' response replaces the default 1e8.
    ''' </summary>
    Private Sub FindPropVel(ByVal IdSweep As Integer, ByVal IDSample As Integer, ByRef PropVel As Single, ByRef Vmax As Single)
        Dim IPropVel As Integer
        Dim ThisPropVel As Single
        Dim TVmax As Single

        Vmax = 0
        PropVel = 100000000
        For IPropVel = 70 To 180
            ThisPropVel = CDbl(IPropVel) * 1000000
            TVmax = Data_GetMigratedValue(ThisPropVel, IdSweep, IDSample)
            If TVmax > Vmax Then
                Vmax = TVmax
                PropVel = ThisPropVel
            End If
        Next
    End Sub
    ''' <summary>
    ''' ComputeMask prepares a hyperbola for the trial velocity and GetMask returns, for each of the
    ''' dTheta lateral offsets, the sample index the hyperbola reaches from IDSample. The centre
    ''' value plus the mirrored values on both sides are averaged, so with dTheta 24 the sum of 49
    ''' samples is divided by 49.
    ''' </summary>
    Private Function Data_GetMigratedValue(ByVal ThisPropVel As Single, ByVal IdSweep As Integer, ByVal IDSample As Integer) As Single
        Dim I As Integer
        Dim dTheta As Integer
        Dim Hyp() As Integer

        dTheta = 24

        dTheta = 24
        ComputeMask(dTheta, 1, CampDepth, 0, ThisPropVel, MyChannel.XCell, MyChannel.YCell, MyChannel.YTimeCell, MyChannel.MyTX.Xs, MyChannel.MyTX.Ys, MyChannel.MyRx.Xs, MyChannel.MyRx.Ys)

        'generate hyperbolic coefficients
        ReDim Hyp(dTheta)
        GetMask(IDSample, dTheta, Hyp(1))

        Data_GetMigratedValue = Data_GetValue(IdSweep, IDSample)

        For I = 1 To dTheta
            Data_GetMigratedValue = Data_GetMigratedValue + Data_GetValue(IdSweep - I, Hyp(I)) + Data_GetValue(IdSweep + I, Hyp(I))
        Next

        Data_GetMigratedValue = Data_GetMigratedValue / (2 * dTheta + 1)

    End Function
    ''' <summary>
    ''' Returns 0 for any flat index outside 1..Camp, so mask points beyond the buffer add nothing
    ''' to the sum.
    ''' </summary>
    Private Function Data_GetValue(ByVal IdSweep As Integer, ByVal IDSample As Integer) As Single
        Dim Index As Integer

        Index = (IdSweep - 1) * CampDepth + IDSample
        Data_GetValue = 0
        If Index <= Camp And Index > 0 Then
            Data_GetValue = ValueStandard(Index)
        End If
    End Function
    ''' <summary>
    ''' Walks backwards so each removal does not shift the indexes still to be visited.
    ''' </summary>
    Private Sub ClearCollection()
        Dim I As Integer
        For I = Points.Count To 1 Step -1
            If Not Points(I).valid Then Points.Remove(I)
        Next
    End Sub
    ''' <summary>
    ''' With XTreshold 0.3 and XCell 0.05 the rectangle spans 6 sweeps either side of the centre;
    ''' the low bounds are clamped to 1 and IdSample2 to NSamples.
    ''' </summary>
    Private Sub DefineRectangle(ByVal IdSweep As Integer, ByVal IdSample As Integer)
        IdSWeep1 = CInt(IdSweep - XTreshold / MyChannel.XCell)
        IdSweep2 = IdSweep + XTreshold / MyChannel.XCell
        IdSample1 = CInt(IdSample - Lambda / MyChannel.YCell)
        IdSample2 = IdSample + Lambda / MyChannel.YCell
        IdSWeep1 = Math.Max(IdSWeep1, 1)
        IdSample1 = Math.Max(IdSample1, 1)
        IdSample2 = Math.Min(IdSample2, MyChannel.NSamples)
    End Sub
    ''' <summary>
    ''' Stores one Marker per sweep holding the sample with the largest absolute amplitude, keeping
    ''' its sign for the phase filter.
    ''' </summary>
    Private Sub FindMaxCollection()
        Dim Max As Marker
        Dim I As Integer
        Dim J As Integer
        Dim IndexData As Integer
        Points.Clear()

        For I = IdSWeep1 To IdSweep2
            Max = New Marker
            Max.IdSweep = I
            Max.value = 0
            Max.Valid = True
            For J = IdSample1 To IdSample2
                IndexData = (I - 1) * CampDepth + J
                If Math.Abs(ValueStandard(IndexData)) > Math.Abs(Max.value) Then
                    Max.value = ValueStandard(IndexData)
                    Max.IdSample = J
                End If
            Next
            Points.Add(Max)
        Next
    End Sub

    ''' <summary>
    ''' Builds an ascending insertion-sorted copy of the absolute peaks and takes the middle one as
    ''' the median; with 12 points the 6th smallest times CoeffThresholdAmplitude is the threshold.
    ''' The colour records only the first filter that rejected a point.
    ''' </summary>
    Private Sub FilteringTheAmplitude()
        Dim I As Integer
        Dim Thresh As Single = 0
        Dim Sorted As New Collection
        Dim SortedValue() As Single
        ReDim SortedValue(Points.Count)
        For I = 1 To Points.Count
            SortedValue(I) = Math.Abs(Points(I).value)
            'inserted it in the right place
            If Sorted.Count = 0 Then
                Sorted.Add(SortedValue(I))
            ElseIf SortedValue(I) > Sorted(Sorted.Count) Then
                Sorted.Add(SortedValue(I))
            Else
                Dim exitloop As Integer = 1
                ' Stops at the first entry not smaller than the value; it cannot run past the end
                ' because the value is not above the last entry.
                Do While SortedValue(I) > Sorted(exitloop)
                    exitloop = exitloop + 1
                Loop
                Sorted.Add(SortedValue(I), , exitloop)
            End If
        Next
        Thresh = Sorted(Math.Max(Sorted.Count / 2, 1)) * CoeffThresholdAmplitude
        For I = Points.Count To 1 Step -1
            If Math.Abs(Points(I).value) < Thresh Then
                If (Points(I).Valid) Then
                    Points(I).Color = System.Drawing.Color.Red
                End If
                Points(I).Valid = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' A point is a spike when its slopes, in samples per sweep, to both neighbours are at least 3
    ''' and of opposite sign: samples 40,46,41 on consecutive sweeps give +6 and -5, so the middle
    ''' one is marked yellow. The first and last points are never tested.
    ''' </summary>
    Private Sub FilteringTheSpikes()
        Dim I As Integer
        Dim DerP As Single
        Dim DerP1 As Single
        For I = 2 To Points.Count - 1
            DerP = CSng(Points(I).IdSample - Points(I - 1).IdSample) / (Points(I).IdSweep - Points(I - 1).IdSweep)
            DerP1 = CSng(Points(I + 1).IdSample - Points(I).IdSample) / (Points(I + 1).IdSweep - Points(I).IdSweep)
            If Math.Abs(DerP) >= 3 And Math.Abs(DerP1) >= 3 And DerP * DerP1 < 0 Then
                If (Points(I).Valid) Then
                    Points(I).Color = System.Drawing.Color.Yellow
                End If
                Points(I).Valid = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Phase adds up the signs of all peaks, invalid ones included; points whose sign opposes the
    ''' majority are rejected, and a tie of 0 rejects none.
    ''' </summary>
    Private Sub FilteringThePhase()
        Dim I As Integer
        Dim Phase As Single
        For I = 1 To Points.Count
            Phase = Phase + Points(I).value / Math.Abs(Points(I).Value)
        Next
        For I = Points.Count To 1 Step -1
            If Points(I).Value * Phase < 0 Then
                If Points(I).Valid Then
                    Points(I).Color = System.Drawing.Color.Fuchsia
                End If
                Points(I).Valid = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' The left loop telescopes to IdSample(I)-IdSample(I-4), clamped at the first point: samples
    ''' 50,48,47,47,48 give 48-50=-2, which passes. The right loop telescopes to
    ''' IdSample(I+1)-IdSample(I+4), clamped at the last point. Any positive sum exceeds 0.1 and
    ''' rejects the point.
    ''' </summary>
    Private Sub FilteringTheDerivate()
        Dim I As Integer
        Dim J As Integer
        Dim ID As Integer
        Dim ID_1 As Integer
        Dim Phase As Single = 0
        For I = 1 To Points.Count
            Phase = 0
            J = 0
            Do While J <= 3
                ID = Math.Max(I - J, 1)
                ID_1 = Math.Max(ID - 1, 1)
                Phase = Phase + Points(ID).IdSample - Points(ID_1).IdSample
                J = J + 1
            Loop
            If Phase > 0.1 Then
                If Points(I).Valid Then
                    Points(I).Color = System.Drawing.Color.Aquamarine
                End If
                Points(I).Valid = False
            End If
            Phase = 0
            J = 1
            Do While J <= 3
                ID = Math.Min(I + J, Points.Count)
                ID_1 = Math.Min(ID + 1, Points.Count)
                Phase = Phase + Points(ID).IdSample - Points(ID_1).IdSample
                J = J + 1
            Loop
            If Phase > 0.1 Then
                If Points(I).Valid Then
                    Points(I).Color = System.Drawing.Color.Aquamarine
                End If
                Points(I).Valid = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only valid points set the shallowest sample, so every point deeper than it is rejected and
    ''' only points at that shallowest sample remain valid.
    ''' </summary>
    Private Sub FilteringTheDepth()
        'devo trovare il sample max fino al quale vado a cercare il top
        Dim I As Integer
        Dim maxSample As Integer = MyChannel.NSamples
        For I = 1 To Points.Count
            If Points(I).Valid Then
                maxSample = Math.Min(maxSample, Points(I).IdSample)
            End If
        Next
        For I = Points.Count To 1 Step -1
            If Points(I).IdSample > maxSample Then
                If Points(I).Valid Then
                    Points(I).Color = System.Drawing.Color.Blue
                End If
                Points(I).Valid = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' Averages the valid points with rounding back to Integer: sweeps 15,16,17 give 16. With no
    ''' valid points both outputs become 0, since the divisor is kept at least 1.
    ''' </summary>
    Private Sub AverageTop(ByRef IdSweep As Integer, ByRef IDSample As Integer)
        Dim I As Integer
        Dim Camp As Integer
        IdSweep = 0
        IDSample = 0
        Camp = 0
        For I = 1 To Points.Count
            If Points(I).valid Then
                IdSweep = IdSweep + Points(I).IdSweep
                IDSample = IDSample + Points(I).IDSample
                Camp = Camp + 1
            End If
        Next
        IdSweep = IdSweep / Math.Max(Camp, 1)
        IDSample = IDSample / Math.Max(Camp, 1)
    End Sub

End Class
