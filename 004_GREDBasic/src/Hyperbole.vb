' Locates the apex of a hyperbola in a B-scan, starting from a picked cell, and can also estimate
' a propagation velocity there. FindTop draws a rectangle around the current centre and keeps the
' strongest sample of each sweep as a candidate in the shared Points collection. It then runs the
' enabled filters, which flag candidates invalid, and moves the centre to the mean of the
' candidates still valid. Filters only flag points, so later filters still see rejected points
' unless the matching ClearAfter flag removes them. The rectangle bounds, Lambda and MyBscan are
' fields that FindTop sets and the private helpers read, so those helpers only work after FindTop
' has set them.
Imports System.Drawing
Imports System.Math

Public Class Hyperbole
    ''' <summary>
    ''' Each Enabled flag switches one filter step in FindTop. The paired ClearAfter flag deletes
    ''' every point flagged invalid so far, right after that step.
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

    '****Variables****'
    Public CoeffThresholdAmplitude As Single = 0.4
    ''' <summary>
    ''' Scales PropVel / FreqTx into Lambda, the half-height of the search rectangle in samples
    ''' direction. CoeffThresholdAmplitude, just above, scales the amplitude threshold.
    ''' </summary>
    Public CoeffThresholdLambda As Single = 0.6
    ''' <summary>
    ''' Half-width of the search rectangle, in the units of XCell; DefineRectangle divides it by
    ''' XCell to get sweeps.
    ''' </summary>
    Public XTreshold As Single = 0.3

    ''' <summary>
    ''' Output of ComputePolarMask, filled from index 1; element 0 is left unused.
    ''' </summary>
    Public Row() As Integer
    Private MyBscan As BScan_Basic_Functions

    ''' <summary>
    ''' Inclusive rectangle bounds, written by DefineRectangle and read by FindMaxCollection,
    ''' FindTop and the drawing calls.
    ''' </summary>
    Private IdSWeep1 As Integer
    Private IdSweep2 As Integer
    Private IdSample1 As Integer
    Private IdSample2 As Integer
    ''' <summary>
    ''' One SinglePoint per sweep of the rectangle, indexed from 1. Removing an item shifts the
    ''' indices of every later item.
    ''' </summary>
    Private Points As Collection
    Private Lambda As Single

#Region "Stimate Function"
    ''' <summary>
    ''' Scans a 7 by 7 block of cells around the apex, hence the progress maximum of 49. Returns the
    ''' velocity whose migrated value is strongest over the whole block.
    ''' </summary>
    Private Function ExtimatePropVel(ByVal BScan As BScan_Basic_Functions, ByVal IdSweep As Integer, ByVal IdSample As Integer, ByVal MyFormMapAnalysis As FormMapAnalysis)
        MyFormMapAnalysis.ProgressBar1.Maximum = 49
        MyFormMapAnalysis.ProgressBar1.Value = 0

        ' If no cell gives a magnitude above zero, the B-scan's current PropVel is returned
        ' unchanged.
        ExtimatePropVel = BScan.PropVel
        Dim ID2 As Integer, ID1 As Integer
        Dim PropVel, Vmax As Single, MaxVmax As Single = 0
        For ID1 = IdSweep - 3 To IdSweep + 3
            For ID2 = IdSample - 3 To IdSample + 3
                FindPropVel(BScan, ID1, ID2, PropVel, Vmax)
                If Vmax > MaxVmax Then
                    MaxVmax = Vmax
                    ExtimatePropVel = PropVel
                End If
                MyFormMapAnalysis.ProgressBar1.Value += 1
            Next
        Next
    End Function
    ''' <summary>
    ''' Tries 111 candidate velocities and returns, through the ByRef arguments, the one with the
    ''' largest absolute migrated value and that value. Ties keep the lower velocity.
    ''' </summary>
    Private Sub FindPropVel(ByVal BScan As BScan_Basic_Functions, ByVal IdSweep As Integer, ByVal IdSample As Integer, ByRef PropVel As Single, ByRef Vmax As Single)

        Vmax = 0

        PropVel = BScan.PropVel
        ' Multiplied by 1e6 below, this spans 7e7 to 1.8e8, which is 7 to 18 cm/ns on the scale
        ' used in FindTop's report.
        For CurrentPropVel = 70 To 180
            Dim V As Single = CurrentPropVel * 1000000.0
            Dim CurrVmax As Single = Abs(BScan.Data_GetMigratedValue(V, IdSweep, IdSample))
            If CurrVmax > Vmax Then
                Vmax = CurrVmax
                PropVel = V
            End If
        Next

    End Sub

#End Region
#Region "Potential Point Functions"
    ''' <summary>
    ''' Runs at most three passes. Each pass re-centres the rectangle on the previous averaged top,
    ''' and a pass stops the loop once the top lies at least 3 cells from every rectangle edge.
    ''' </summary>
    Public Function FindTop(ByVal BScan As BScan_Basic_Functions, ByVal IdSweep As Integer, ByVal IdSample As Integer) As SinglePoint
        Dim Treshhold As Single = 0
        MyBscan = BScan
        Dim Center As New SinglePoint
        Center.IdSWeep = IdSweep
        Center.idsample = IdSample
        Dim Count As Integer = 0
        While Treshhold < 3 And Count < 3
            Count += 1

            Points = New Collection

            Dim MyAnalysis As New FormMapAnalysis


            ' Example: with a coefficient of 0.6, PropVel 1e8 and FreqTx 400, Lambda = 0.6 * 1e8 /
            ' 400 * 1e-6 = 0.15, reported in metres.
            Lambda = CoeffThresholdLambda * MyBscan.PropVel / MyBscan.FreqTx * 0.000001

            DefineRectangle(Center.IdSWeep, Center.IdSample)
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

            ' Each pass opens its own FormMapAnalysis window, so the steps can be compared side by
            ' side.
            MyAnalysis.DrawBScan(BScan, Points, Center.IdSWeep, Center.idsample)
            MyAnalysis.AddComment("STEP: " & Count)
            MyAnalysis.AddComment("Start Point: " & Center.IdSWeep & " " & Center.IdSample)
            MyAnalysis.AddComment("Selected area: (" & IdSWeep1 & " " & IDSample1 & ") ; (" & IdSweep2 & " " & IDSample2 & ")")
            MyAnalysis.SetRectangle(IdSWeep1, IdSweep2, IDSample1, IDSample2)
            MyAnalysis.AddComment("Points: " & Points.Count)
            MyAnalysis.AddComment("Lambda (m): " & LimitedText(4, Lambda))

            AverageTop(Center.IdSWeep, Center.idsample)

            ' Example: with sweeps 40..52, samples 90..110 and a top at (42, 100), the edge
            ' distances are 2, 10, 10 and 10. The minimum, 2, triggers another pass around (42,
            ' 100).
            Treshhold = Abs(Center.IdSWeep - IdSWeep1)
            Treshhold = Min(Treshhold, Abs(Center.IdSWeep - IdSweep2))
            Treshhold = Min(Treshhold, Abs(Center.IdSample - IDSample1))
            Treshhold = Min(Treshhold, Abs(Center.IdSample - IDSample2))
            MyAnalysis.SetTop(Center.IdSWeep, Center.IdSample)
            MyAnalysis.AddComment("Top Point: " & Center.IdSWeep & " " & Center.IdSample)
            MyAnalysis.AddComment("Distance from the border: " & Treshhold)
            MyAnalysis.draw()
            Application.DoEvents()

            ' The velocity is estimated only on the pass that ends the loop, not when the loop
            ' ends by reaching the third pass.
            If Treshhold >= 3 Then
                Dim PropVel As Single = ExtimatePropVel(BScan, Center.IdSWeep, Center.IdSample, MyAnalysis)
                Center.PropVel = PropVel
                MyAnalysis.AddComment("Extimated PropVel (cm/ns): " & LimitedText(4, PropVel * 0.0000001))
                Application.DoEvents()
            End If
        End While

        Return Center
    End Function
    ''' <summary>
    ''' Walks backwards so that removing item i does not shift the items still to be visited.
    ''' </summary>
    Private Sub ClearCollection()
        For i = Points.Count To 1 Step -1
            If Not Points(i).valid Then Points.Remove(i)
        Next
    End Sub
    ''' <summary>
    ''' Example: with XTreshold 0.3 and XCell 0.05, the rectangle spans 6 sweeps each side.
    ''' Assigning a Single to an Integer rounds the result.
    ''' </summary>
    Private Sub DefineRectangle(ByVal IdSweep As Integer, ByVal IdSample As Integer)
        IdSWeep1 = IdSweep - XTreshold / MyBscan.XCell
        IdSweep2 = IdSweep + XTreshold / MyBscan.XCell
        IDSample1 = IdSample - Lambda / MyBscan.YCell
        IdSample2 = IdSample + Lambda / MyBscan.YCell

        ' Clamps the bounds to the 1-based data extent CampX by CampY.
        IdSWeep1 = Max(IdSWeep1, 1)
        IdSweep2 = Min(IdSweep2, MyBscan.CampX)

        IDSample1 = Max(IDSample1, 1)
        IdSample2 = Min(IdSample2, MyBscan.CampY)
    End Sub
    ''' <summary>
    ''' Keeps, for each sweep, the sample of greatest magnitude. A sweep whose samples are all zero
    ''' keeps Value 0 and gets no IdSample from this loop.
    ''' </summary>
    Private Sub FindMaxCollection()
        Points.Clear()

        Dim CurrSweepMax As Single
        Dim ID As Integer
        Dim CurrPoint As SinglePoint

        For NewCurSweep = IdSWeep1 To IdSweep2
            CurrPoint = New SinglePoint
            CurrPoint.IdSWeep = NewCurSweep
            CurrPoint.Value = 0
            CurrPoint.Valid = True

            For NewID = IDSample1 To IdSample2
                CurrSweepMax = MyBscan.Data_GetValue(NewCurSweep, NewID)
                ' The strict comparison keeps the smallest sample index when magnitudes tie.
                If Abs(CurrSweepMax) > Abs(CurrPoint.Value) Then
                    CurrPoint.Value = CurrSweepMax
                    CurrPoint.IdSample = NewID
                End If
            Next
            Points.Add(CurrPoint)
        Next
    End Sub

    ''' <summary>
    ''' Sorts the absolute values into ascending order, takes the element near the middle position,
    ''' and rejects points weaker than CoeffThresholdAmplitude times that value.
    ''' </summary>
    Private Sub FilteringTheAmplitude()
        Dim With3() As Single = {0}
        Dim Tmp As Single = 0
        Dim ModeFromHistogramColl As New Collection
        ReDim With3(Points.Count())

        Dim i, j As Integer
        For i = 1 To Points.Count
            With3(i) = Abs(Points(i).value)
            If ModeFromHistogramColl.Count = 0 Then
                ModeFromHistogramColl.Add(With3(i))
            ElseIf With3(i) > ModeFromHistogramColl(ModeFromHistogramColl.Count) Then
                ModeFromHistogramColl.Add(With3(i))
            Else
                j = 1
                ' Stops at the first stored value not smaller than the new one and inserts before
                ' it, which keeps the list ascending.
                While With3(i) > ModeFromHistogramColl(j)
                    j += 1
                End While
                ModeFromHistogramColl.Add(With3(i), , j)
            End If
        Next

        ' Example: sorted values 1, 3, 6 and 9 give index 2, so the value is 3 and the threshold
        ' is 3 * 0.4 = 1.2. Only the point with value 1 is rejected.
        Tmp = ModeFromHistogramColl(ModeFromHistogramColl.Count() / 2) * CoeffThresholdAmplitude

        For i = Points.Count To 1 Step -1
            If Abs(Points(i).value) < Tmp Then
                ' Colour is set only while the point is still valid, so a point keeps the colour
                ' of the first filter that rejected it.
                If Points(i).Valid Then Points(i).Color = Color.Red
                Points(i).Valid = False
            End If
        Next

    End Sub
    ''' <summary>
    ''' Flags a point as a spike when the slopes to both neighbours are at least 3 sample indices
    ''' per sweep and have opposite signs. The first and last points are never tested.
    ''' </summary>
    Private Sub FilteringTheSpikes()

        Dim Prec, Succ As Single
        Dim Coeff As Single = 3

        For i = 2 To Points.Count - 1
            ' Dividing by the sweep gap keeps the slope right when cleared points leave gaps
            ' between sweeps.
            Prec = CSng(Points(i).IdSample - Points(i - 1).IdSample) / (Points(i).IdSweep - Points(i - 1).IdSweep)
            Succ = CSng(Points(i + 1).IdSample - Points(i).IdSample) / (Points(i + 1).IdSweep - Points(i).IdSweep)

            ' Example: samples 10, 15, 10 on consecutive sweeps give Prec 5 and Succ -5, so the
            ' middle point is flagged.
            If Abs(Prec) >= Coeff And Abs(Succ) >= Coeff And Prec * Succ < 0 Then
                If Points(i).Valid Then Points(i).Color = Color.Yellow
                Points(i).Valid = False
            End If
        Next

        For i = Points.Count To 1 Step -1
        Next
    End Sub
    ''' <summary>
    ''' Rejects the points whose sign disagrees with the majority of the candidates.
    ''' </summary>
    Private Sub FilteringThePhase()
        Dim Tmp As Single = 0
        Dim Coefficent As Single

        For i = 1 To Points.Count
            ' Coefficent ends as the count of positive values minus the count of negative values;
            ' zero values and already-invalid points are counted too.
            If Points(i).Value <> 0 Then Coefficent += Points(i).value / Abs(Points(i).Value)
        Next

        For i = Points.Count To 1 Step -1
            Tmp = Points(i).Value * Coefficent
            ' A balanced count gives Coefficent 0, so nothing is rejected; zero-valued points are
            ' never rejected.
            If Tmp < 0 Then
                If Points(i).Valid Then Points(i).Color = Color.Fuchsia
                Points(i).Valid = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Each loop's sum telescopes. The first gives IdSample(i) - IdSample(i-4) and the second gives
    ''' IdSample(i+1) - IdSample(i+4), with indices clamped to 1..Count so clamped terms add
    ''' nothing. Either result above 0.1 rejects point i.
    ''' </summary>
    Private Sub FilteringTheDerivate()

        Dim With3 As Single = 0

        Dim ID As Integer = 0

        For i = 1 To Points.Count
            With3 = 0
            ID = 0
            Dim ID1, ID2 As integer
            ' Example: IdSample 10 at i and 8 at i-4 gives a sum of 2, so point i is rejected.
            Do
                ID1 = Max(i - ID, 1)
                ID2 = Max(ID1 - 1, 1)
                With3 = With3 + Points(ID1).IdSample - Points(ID2).IdSample
                ID += 1
            Loop While ID <= 3

            If With3 > 0.1 Then
                If Points(i).Valid Then Points(i).Color = Color.Aquamarine
                Points(i).Valid = False
            End If

            With3 = 0
            ID = 1
            Do
                ID1 = Min(i + ID, Points.Count)
                ID2 = Min(ID1 + 1, Points.Count)
                With3 = With3 + Points(ID1).IdSample - Points(ID2).IdSample
                ID += 1
            Loop While ID <= 3

            If With3 > 0.1 Then
                If Points(i).Valid Then Points(i).Color = Color.Aquamarine
                Points(i).Valid = False
            End If
        Next

    End Sub
    ''' <summary>
    ''' Finds the smallest IdSample among valid points and rejects every point lying below it. With
    ''' no valid point, MaxDepth stays CampY.
    ''' </summary>
    Private Sub FilteringTheDepth()
        Dim MaxDepth As Integer = MyBscan.CampY

        For i = 1 To Points.Count
            If Points(i).Valid Then
                MaxDepth = Math.Min(MaxDepth, Points(i).IdSample)
            End If
        Next

        ' Example: valid samples 12, 14 and 12 give MaxDepth 12, so the point at 14 is rejected.
        For i = Points.Count To 1 Step -1
            If Points(i).IdSample > MaxDepth Then
                If Points(i).Valid Then
                    Points(i).Color = Color.Blue
                End If
                Points(i).Valid = False
            End If
        Next
    End Sub
    ''' <summary>
    ''' Replaces the caller's centre with the mean position of the valid points.
    ''' </summary>
    Private Sub AverageTop(ByRef IdSweep As Integer, ByRef IDSample As Integer)
        Dim OldSweep As Integer = IdSweep
        Dim OldSample As Integer = IDSample
        IdSweep = 0
        IDSample = 0
        Dim Count As Integer = 0
        Dim i As Integer
        For i = 1 To Points.Count
            If Points(i).valid Then
                IdSweep += Points(i).IdSweep
                IDSample += Points(i).IDSample
                Count += 1
            End If
        Next

        ' Integer fields: the quotient is rounded to the nearest cell. With no valid point the
        ' previous apex is kept.
        If Count = 0 Then
            IdSweep = OldSweep
            IDSample = OldSample
            Return
        End If
        IdSweep /= Max(Count, 1)
        IDSample /= Max(Count, 1)
    End Sub

#End Region

#Region "Current Point Functions"
    ''' <summary>
    ''' For each angle step i*DegCell, computes the distance from a point on a circle of the given
    ''' Radius to a point Radius+Depth along the Y axis. Row(i) stores that distance as a 1-based
    ''' sample index.
    ''' </summary>
    Public Sub ComputePolarMask(ByVal Depth As Single, ByVal Radius As Single, ByVal DegCell As Single, ByVal YCell As Single, ByVal MaskWidth As Integer)
        ReDim Row(MaskWidth)
        Dim Theta, AngleRad, PosX, PosY As Single
        Dim i As Integer
        For i = 1 To MaskWidth
            Theta = i * DegCell * 3.1415926 / 180
            PosY = Radius * Math.Cos(Theta)
            PosX = Radius * Math.Sin(Theta)

            AngleRad = Math.Sqrt((PosY - Radius - Depth) * (PosY - Radius - Depth) + PosX * PosX)
            ' Example: at Theta 0 the distance equals Depth, so Depth 0.5 and YCell 0.01 give Row
            ' 51.
            Row(i) = AngleRad / YCell + 1
        Next
    End Sub

#End Region
End Class
