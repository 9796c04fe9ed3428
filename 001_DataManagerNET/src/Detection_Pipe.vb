' Keeps one detected pipe track as parallel one-based arrays of points, read as ordered by TCoord,
' plus running means of TCoord, LCoord and Depth. AddNewPoint and AddPoint append or merge points.
' When the arrays fill up or Refresh trims old points, Shift moves the kept tail to index 1 and
' rebuilds the means. Callers can query half-open TCoord ranges, interpolate with GetPoint, or
' collapse the track to a fitted two-point line with TSynth.
Imports GPRConfigurationNET

Public Class Detection_Pipe
    Public MyId As Integer
    Public MyDirection As String
    Public MyScore As Integer = 0
    Public MyNPoints As Integer = 0
    ''' <summary>
    ''' Points sit at indices 1 to MyNPoints, and element 0 is never filled by the add methods; all
    ''' five arrays share one index per point.
    ''' </summary>
    Public MyTCoord() As Single = New Single(Detection_Max__points_L_Pipe) {}
    Public MyLCoord() As Single = New Single(Detection_Max__points_L_Pipe) {}
    Public MyDepth() As Single = New Single(Detection_Max__points_L_Pipe) {}
    Public MyPropVel() As Single = New Single(Detection_Max__points_L_Pipe) {}
    Public MyIdChannel() As Integer = New Integer(Detection_Max__points_L_Pipe) {}

    Public MeanTCoord As Single
    Public MeanLCoord As Single
    Public MeanDepth As Single

    ''' <summary>
    ''' Highest IndexX accepted so far; Reset does not clear it.
    ''' </summary>
    Public MyMaxIndexX As Integer = 0

    Dim IdPointSmooth As Integer = 0


    ''' <summary>
    ''' Arrays, means and MyMaxIndexX are untouched here, so nPoints is taken as matching whatever
    ''' the arrays already hold.
    ''' </summary>
    Sub Init(ByVal Id As Integer, ByVal Score As Integer, ByVal Direction As String, ByVal nPoints As Integer)

        Reset()

        MyId = Id
        MyNPoints = nPoints
        MyScore = Score
        MyDirection = Direction

    End Sub


    ''' <summary>
    ''' ReDim without Preserve clears every point but leaves MyNPoints as it was.
    ''' </summary>
    Sub Resize(ByVal MaxPoints As Integer)

        ReDim MyTCoord(MaxPoints)
        ReDim MyLCoord(MaxPoints)
        ReDim MyDepth(MaxPoints)
        ReDim MyPropVel(MaxPoints)
        ReDim MyIdChannel(MaxPoints)

    End Sub

    Sub Reset()
        MyId = 0
        MyNPoints = 0
        MyScore = 0
        MyDirection = ""
        IdPointSmooth = 0
    End Sub

    Sub AddNewPoint(ByVal IdChannel As Integer, ByVal IndexX As Integer, ByVal TCoord As Single, ByVal LCoord As Single, ByVal Depth As Single)


        ' A repeated or smaller IndexX is ignored without error.
        If IndexX > MyMaxIndexX Then
            MyMaxIndexX = IndexX

            ' If the capacity were 100, Shift(50) would keep points 50 to 100 as 1 to 51, so this
            ' add would become point 52.
            If MyNPoints = Detection_Max__points_L_Pipe Then
                Shift(Detection_Max__points_L_Pipe / 2)
            End If

            MyNPoints += 1

            ' The stored depth is the running mean, not the raw Depth: with 3 points averaging 1.0
            ' and a Depth of 2.0, point 4 gets (3 × 1.0 + 2.0) / 4 = 1.25.
            MeanDepth = ((MyNPoints - 1) * MeanDepth + Depth) / MyNPoints

            MyIdChannel(MyNPoints) = IdChannel
            MyTCoord(MyNPoints) = TCoord
            MyLCoord(MyNPoints) = LCoord
            MyDepth(MyNPoints) = MeanDepth
            MyPropVel(MyNPoints) = StandardPropVel

            MeanTCoord = ((MyNPoints - 1) * MeanTCoord + TCoord) / MyNPoints
            MeanLCoord = ((MyNPoints - 1) * MeanLCoord + LCoord) / MyNPoints


        End If


    End Sub


    ''' <summary>
    ''' Drops the leading points whose TCoord is at or below TCoordMin. Example: TCoords 1, 2, 3
    ''' with TCoordMin 2 stop at ic = 3, and Shift(3) keeps one point; if no point is above
    ''' TCoordMin, zero points remain.
    ''' </summary>
    Sub Refresh(ByVal TCoordMin As Single)

        Dim ic As Integer
        Dim Found As Boolean

        ic = 1
        Found = False
        While ic <= MyNPoints And Not Found
            Found = MyTCoord(ic) > TCoordMin
            If Not Found Then
                ic += 1
            End If

        End While

        If ic > 1 Then
            Shift(ic)
        End If


    End Sub

    ''' <summary>
    ''' N is the one-based index of the first point kept, so the new count is MyNPoints − N + 1, and
    ''' the means are rebuilt from the stored values.
    ''' </summary>
    Sub Shift(ByVal N As Integer)

        Dim c1 As Integer
        Dim c2 As Integer

        c1 = 0
        For c2 = N To MyNPoints
            c1 += 1

            MyTCoord(c1) = MyTCoord(c2)
            MyLCoord(c1) = MyLCoord(c2)
            MyDepth(c1) = MyDepth(c2)
            MyIdChannel(c1) = MyIdChannel(c2)
            MyPropVel(c1) = MyPropVel(c2)

        Next c2

        MyNPoints = c1

        ComputeMeanCoordinates()

    End Sub

    ''' <summary>
    ''' Resize restores full capacity whatever size TSynth left. The means and MyMaxIndexX are
    ''' copied after Init because Init leaves them alone.
    ''' </summary>
    Sub CopyThisTargetIntoMe(ByRef Pipe As Detection_Pipe)

        Dim ic As Integer

        Resize(Detection_Max__points_L_Pipe)

        Init(Pipe.MyId, Pipe.MyScore, Pipe.MyDirection, Pipe.MyNPoints)

        MeanTCoord = Pipe.MeanTCoord
        MeanLCoord = Pipe.MeanLCoord
        MeanDepth = Pipe.MeanDepth
        MyMaxIndexX = Pipe.MyMaxIndexX

        For ic = 1 To MyNPoints
            MyTCoord(ic) = Pipe.MyTCoord(ic)
            MyLCoord(ic) = Pipe.MyLCoord(ic)
            MyDepth(ic) = Pipe.MyDepth(ic)
            MyPropVel(ic) = Pipe.MyPropVel(ic)
            MyIdChannel(ic) = Pipe.MyIdChannel(ic)
        Next
    End Sub

    Function PointsInTheRange(ByVal TCoord1 As Single, ByVal TCoord2 As Single) As Integer

        Dim ic As Integer
        Dim r As Integer = 0

        For ic = 1 To MyNPoints
            If MyTCoord(ic) >= TCoord1 And MyTCoord(ic) < TCoord2 Then
                r += 1
            End If
        Next ic

        Return r

    End Function

    Sub GetPointsInTheRange(ByVal TCoord1 As Single, ByVal TCoord2 As Single, ByRef Id As Integer, ByRef Score As Integer, ByRef Direction As String, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)

        Dim ic As Integer
        Dim np As Integer

        Id = MyId
        Score = MyScore
        Direction = MyDirection

        nPoints = PointsInTheRange(TCoord1, TCoord2)

        ReDim IdChannel(nPoints)
        ReDim X(nPoints)
        ReDim Y(nPoints)
        ReDim Depth(nPoints)
        ReDim PropVel(nPoints)

        np = 0
        For ic = 1 To MyNPoints
            If MyTCoord(ic) >= TCoord1 And MyTCoord(ic) < TCoord2 Then
                np += 1
                IdChannel(np) = MyIdChannel(ic)
                X(np) = MyTCoord(ic)
                ' For direction "L", Y and Depth are averaged over the points within ±1 TCoord.
                ' That window always holds the point itself, so the -1000 no-data value never
                ' appears here.
                If MyDirection = "L" Then
                    Y(np) = GetMeanLCoord(MyTCoord(ic) - 1.0F, MyTCoord(ic) + 1.0F)
                    Depth(np) = GetMeanDepth(MyTCoord(ic) - 1.0F, MyTCoord(ic) + 1.0F)
                Else
                    Y(np) = MyLCoord(ic)
                    Depth(np) = MyDepth(ic)
                End If
                PropVel(np) = MyPropVel(ic)
            End If
        Next ic


    End Sub

    Sub ComputeMeanCoordinates()

        Dim ic As Integer

        MeanLCoord = 0
        MeanTCoord = 0
        MeanDepth = 0

        For ic = 1 To MyNPoints
            MeanTCoord += MyTCoord(ic)
            MeanLCoord += MyLCoord(ic)
            MeanDepth += MyDepth(ic)

        Next
        MeanTCoord /= MyNPoints
        MeanLCoord /= MyNPoints
        MeanDepth /= MyNPoints


    End Sub

    ''' <summary>
    ''' Mean over the half-open range [TCoord1, Tcoord2), summed in the function's own name; -1000
    ''' marks an empty range, and GetMeanDepth follows the same rule.
    ''' </summary>
    Function GetMeanLCoord(ByVal TCoord1 As Single, ByVal Tcoord2 As Single) As Single

        Dim ic As Integer
        Dim n As Integer

        GetMeanLCoord = 0
        For ic = 1 To MyNPoints
            If MyTCoord(ic) >= TCoord1 And MyTCoord(ic) < Tcoord2 Then
                n += 1
                GetMeanLCoord += MyLCoord(ic)
            End If
        Next ic
        If n > 0 Then
            GetMeanLCoord /= n
        Else
            GetMeanLCoord = -1000.0
        End If

    End Function

    Function GetMeanDepth(ByVal TCoord1 As Single, ByVal Tcoord2 As Single) As Single

        Dim ic As Integer
        Dim n As Integer

        GetMeanDepth = 0
        For ic = 1 To MyNPoints
            If MyTCoord(ic) >= TCoord1 And MyTCoord(ic) < Tcoord2 Then
                n += 1
                GetMeanDepth += MyDepth(ic)
            End If
        Next ic

        If n > 0 Then
            GetMeanDepth /= n
        Else
            GetMeanDepth = -1000.0
        End If
    End Function

    ''' <summary>
    ''' Interpolates linearly between the stored points on either side of TCoord, only inside the
    ''' span from the first to the last TCoord. Example: points at T 2 and 4 with L 10 and 20, and
    ''' TCoord 3.5, give c1 = 0.25, c2 = 0.75 and L = 17.5.
    ''' </summary>
    Function GetPoint(ByVal TCoord As Single, ByRef Point As Detection_Point) As Boolean

        Dim ic As Integer
        Dim c1 As Single
        Dim c2 As Single

        GetPoint = False
        If TCoord >= MyTCoord(1) And TCoord <= MyTCoord(MyNPoints) Then
            GetPoint = True
            ic = 1
            Do While TCoord > MyTCoord(ic)
                ic += 1
            Loop
            c1 = (MyTCoord(ic) - TCoord) / (MyTCoord(ic) - MyTCoord(ic - 1))
            c2 = 1 - c1
            Point = New Detection_Point
            Point.TCoord = TCoord
            Point.LCoord = c1 * MyLCoord(ic - 1) + c2 * MyLCoord(ic)
            Point.Depth = c1 * MyDepth(ic - 1) + c2 * MyDepth(ic)
            Point.IdTarget = MyId

            If c1 > c2 Then
                Point.IdChannel = MyIdChannel(ic - 1)
            Else
                Point.IdChannel = MyIdChannel(ic)
            End If
        End If

    End Function

    ''' <summary>
    ''' An empty pipe always takes the point. Otherwise the point must lie within 0.2 of the last
    ''' point in both Depth and LCoord before True is returned and the means are recomputed.
    ''' </summary>
    Function AddPoint(ByRef Point As Detection_Point) As Boolean

        AddPoint = False

        If MyNPoints > 0 Then
            If Math.Abs(Point.Depth - MyDepth(MyNPoints)) < 0.2F AndAlso Math.Abs(Point.LCoord - MyLCoord(MyNPoints)) < 0.2F Then
                AddPoint = True
                ' A TCoord within 0.01 of the last one together with a lower IdTarget overwrites
                ' the last point and adopts that id.
                If Math.Abs(Point.TCoord - MyTCoord(MyNPoints)) < 0.01 And Point.IdTarget < MyId Then
                    MyId = Point.IdTarget
                    MyLCoord(MyNPoints) = Point.LCoord
                    MyDepth(MyNPoints) = Point.Depth
                    MyIdChannel(MyNPoints) = Point.IdChannel
                ElseIf Point.TCoord - MyTCoord(MyNPoints) > 0.02 Then
                    MyId = Point.IdTarget
                    ' A full pipe drops its older half first, as in AddNewPoint.
                    If MyNPoints = Detection_Max__points_L_Pipe Then
                        Shift(Detection_Max__points_L_Pipe / 2)
                    End If
                    MyNPoints += 1
                    MyTCoord(MyNPoints) = Point.TCoord
                    MyLCoord(MyNPoints) = Point.LCoord
                    MyDepth(MyNPoints) = Point.Depth
                    MyIdChannel(MyNPoints) = Point.IdChannel
                    MyPropVel(MyNPoints) = StandardPropVel
                End If
                ComputeMeanCoordinates()
            End If

        Else
            MyId = Point.IdTarget
            MyNPoints += 1
            MyTCoord(MyNPoints) = Point.TCoord
            MyLCoord(MyNPoints) = Point.LCoord
            MyDepth(MyNPoints) = Point.Depth
            MyIdChannel(MyNPoints) = Point.IdChannel
            MyPropVel(MyNPoints) = StandardPropVel
            ComputeMeanCoordinates()
            AddPoint = True
        End If

    End Function

    ''' <summary>
    ''' Least-squares fit of T = cl × L + ct over all points, which needs two distinct LCoord values
    ''' for a finite slope. Example: points (L 0, T 1) and (L 1, T 2) give cl = (3 − 4) / (1 − 2) =
    ''' 1 and ct = 1.
    ''' </summary>
    Sub TSynth(ByRef ArraySystem As GPR_SYSTEM_ChannelArray)

        Dim ic As Integer
        Dim cl1 As Single = 0
        Dim ct1 As Single = 0
        Dim cl2 As Single = 0
        Dim ct_l As Single = 0
        Dim d1 As Single = 0
        Dim cl As Single
        Dim ct As Single

        For ic = 1 To MyNPoints
            cl1 += MyLCoord(ic)
            cl2 += MyLCoord(ic) * MyLCoord(ic)
            ct_l += MyTCoord(ic) * MyLCoord(ic)
            ct1 += MyTCoord(ic)
            d1 += MyDepth(ic)
        Next
        d1 /= MyNPoints
        cl = (ct1 * cl1 - MyNPoints * ct_l) / (cl1 * cl1 - MyNPoints * cl2)
        ct = (ct1 - cl1 * cl) / MyNPoints

        ' The old points are dropped and replaced by two points at the Ys of the array's first and
        ' last channel, placed on the fitted line, with the mean depth d1.
        MyNPoints = 2
        ReDim MyTCoord(MyNPoints)
        ReDim MyLCoord(MyNPoints)
        ReDim MyDepth(MyNPoints)
        ReDim MyIdChannel(MyNPoints)
        ReDim MyPropVel(MyNPoints)

        MyLCoord(1) = ArraySystem.Channels(0).Ys
        MyTCoord(1) = MyLCoord(1) * cl + ct
        MyDepth(1) = d1
        MyIdChannel(1) = ArraySystem.Channels(0).Id
        MyPropVel(1) = StandardPropVel

        MyLCoord(2) = ArraySystem.Channels(ArraySystem.Channels.Count - 1).Ys
        MyTCoord(2) = MyLCoord(2) * cl + ct
        MyDepth(2) = d1
        MyIdChannel(2) = ArraySystem.Channels(ArraySystem.Channels.Count - 1).Id
        MyPropVel(2) = StandardPropVel

    End Sub


End Class
