''' <summary>
''' Describes a reference polyline ("line zero") in UTM coordinates and converts track-relative
''' coordinates into UTM positions. Init turns 1-based point arrays into cumulative arc lengths and
''' per-segment direction cosines. GetMarkerId finds the segment for an arc length, and the position
''' routines rotate and translate an (along, across) pair from that segment's end vertex.
''' Longitudinal queries use a cached parallel polyline at lateral distance CurrentLCoord0, with
''' mitred then rounded corners, rebuilt when that distance changes or after Init. DefineGrid lays
''' out transverse and longitudinal scans, and SetNewGridTrajectory or GetGridTrajectory must set
''' direction, origins and inversion before GetUtmPosition is called.
''' </summary>
Public Class LineZero
    'Contiene i parametri geometrici della traccia che individua il centro dell'antenna, ed una serie di funzioni di 
    ' utilità per poter individuare il punto univocamente dato il numero progressivo di Marker.

    Public Camp As Integer
    ''' <summary>
    ''' "T" selects the transverse mapping in GetUtmPosition; any other value, including the default
    ''' "L", selects the longitudinal one.
    ''' </summary>
    Public CurrentDirection As String = "L"
    Public CurrentTCoord0 As Single
    Public CurrentLCoord0 As Single
    Public CurrentInversion As Boolean = False
    ''' <summary>
    ''' Vertices are 1-based: ReDim allocates index 0, but it is never used, and Camp holds the last
    ''' index.
    ''' </summary>
    Public X(), Y(), Z() As Double
    ''' <summary>
    ''' Xs(I) is the cumulative 3D distance from vertex 1 to vertex I; SinAlfa(I) and CosAlfa(I)
    ''' give the plan direction of the segment ending at vertex I.
    ''' </summary>
    Private Xs(), SinAlfa(), CosAlfa() As Single
    ''' <summary>
    ''' Either 1 or -1; it multiplies the progressive coordinate so an inverted scan runs backwards
    ''' from the same origin.
    ''' </summary>
    Private CoeffInv As Single
    Public Sub New()


    End Sub

    ''' <summary>
    ''' Builds a straight line of length 1000 along +X from the origin with no grid; setting NewInit
    ''' forces GetUtmPositionL to rebuild its cached parallel line.
    ''' </summary>
    Public Sub InitDefault()
        'Subroutine per generare il LineZero del GPRzero (chiamata dall'SCD)
        Dim I As Integer

        Camp = 2
        ReDim X(Camp)
        ReDim Y(Camp)
        ReDim Z(Camp)

        ReDim Xs(Camp)
        ReDim SinAlfa(Camp)
        ReDim CosAlfa(Camp)
        For I = 1 To Camp
            X(I) = 0
            Y(I) = 0
            Z(I) = 0
            Xs(I) = 0
            SinAlfa(I) = 0
            CosAlfa(I) = 1
        Next I

        X(2) = 1000
        Xs(2) = 1000

        CoeffInv = 1

        'Chiudo Griglia di Scan
        NScans = 0
        ' A bound of 0 leaves only the unused slot, so DefineGrid must run before
        ' GetGridTrajectory.
        ReDim Directions(NScans)
        ReDim RefCoord(NScans)

        NewInit = True

    End Sub

    ''' <summary>
    ''' Needs at least two points, because index 2 is read for the first direction; Xp, Yp and Zp
    ''' are read from index 1 to N_Camp.
    ''' </summary>
    Public Sub Init(ByVal N_Camp As Integer, ByVal Xp() As Double, ByVal Yp() As Double, ByVal Zp() As Double)
        'Subroutine che genera la linea zero: equazione parametrica della traccia che approssima il transetto DXI_Scan_Line
        Dim DeltaR As Double
        Dim I As Integer

        Camp = N_Camp
        ReDim X(Camp)
        ReDim Y(Camp)
        ReDim Z(Camp)

        For I = 1 To N_Camp
            X(I) = Xp(I)
            Y(I) = Yp(I)
            Z(I) = Zp(I)
        Next I


        ReDim Xs(Camp)
        ReDim SinAlfa(Camp)
        ReDim CosAlfa(Camp)

        For I = 1 To Camp
            If I > 1 Then
                ' For example, going from (0,0,0) to (3,4,0) gives DeltaR 5, so Xs grows by 5,
                ' SinAlfa is 0.8 and CosAlfa is 0.6; the 1e-9 gives coincident points sin and cos
                ' 0 instead of a division by zero.
                DeltaR = System.Math.Sqrt((X(I) - X(I - 1)) ^ 2 + (Y(I) - Y(I - 1)) ^ 2 + (Z(I) - Z(I - 1)) ^ 2)
                Xs(I) = Xs(I - 1) + DeltaR
                SinAlfa(I) = (Y(I) - Y(I - 1)) / (DeltaR + 0.000000001)
                CosAlfa(I) = (X(I) - X(I - 1)) / (DeltaR + 0.000000001)
            End If
        Next I

        ' Vertex 1 has no incoming segment, so it borrows segment 2's direction; this direction is
        ' used when GetMarkerId returns 1 for coordinates before the start.
        CosAlfa(1) = CosAlfa(2)
        SinAlfa(1) = SinAlfa(2)

        CoeffInv = 1

        NewInit = True

    End Sub
    Public Sub GetUtmPosition(ByVal Xps As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        If CurrentDirection = "T" Then
            GetUtmPositionT(Xps, Xh, Yh, Zh)
        Else
            GetUtmPositionL(Xps, Xh, Yh, Zh)
        End If

    End Sub
    ''' <summary>
    ''' Moves across the line: the along-track coordinate stays at CurrentTCoord0 while Xps shifts
    ''' the point sideways, and positive lateral values rotate 90 degrees counterclockwise from the
    ''' direction of travel.
    ''' </summary>
    Public Sub GetUtmPositionT(ByVal Xps As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        'Subroutine che, note le coordinate UTM di tutti gli N-1 Marker sulla retta, calcola la coppia di coordinate UTM del punto che sta sulla linea zero
        'passando per il punto della linea di trasetto corrente Xps:
        ' *XUTM,*YUTM: le coordinate UTM della proiezione del punto corrente sulla retta;
        ' *Zh: la coordinata UTM verticale della proiezione del punto corrente sulla retta pari alla quota assoluta di terreno del punto sulla retta.

        Dim I As Integer
        Dim X0d, Y0d As Double

        I = 1

        X0d = CurrentTCoord0
        Y0d = CurrentLCoord0 + CoeffInv * Xps


        ' GetMarkerId returns the end vertex of the containing segment, so X0d becomes a distance
        ' back from that vertex (zero or negative) before the rotation; Zh is that vertex's
        ' height, with no interpolation.
        I = GetMarkerId(X0d, Camp, Xs)
        X0d -= Xs(I)
        Xh = X0d * CosAlfa(I) - Y0d * SinAlfa(I) + X(I)
        Yh = X0d * SinAlfa(I) + Y0d * CosAlfa(I) + Y(I)
        Zh = Z(I)
    End Sub
    Private Sub GetUtmPositionStandard(ByVal T As Single, ByVal L As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        Dim I As Integer

        I = 1

        I = GetMarkerId(T, Camp, Xs)
        T -= Xs(I)
        Xh = T * CosAlfa(I) - L * SinAlfa(I) + X(I)
        Yh = T * SinAlfa(I) + L * CosAlfa(I) + Y(I)
        Zh = Z(I)

    End Sub
    ''' <summary>
    ''' Works on the passed arrays, which shadow the fields, and gives the point at distance T -
    ''' Xs(Id-1) from vertex Id-1 toward vertex Id; when Id is 1, Xh and Yh are left unchanged.
    ''' </summary>
    Private Sub GetUtmPositionOnZeroLine(ByVal Camp As Integer, ByVal X() As Double, ByVal Y() As Double, ByVal Xs() As Single, ByVal T As Single, ByRef Xh As Double, ByRef Yh As Double)
        Dim Id As Integer
        Id = 1
        Id = GetMarkerId(T, Camp, Xs)
        If Id > 1 Then
            ExtrapolatePoint(X(Id - 1), Y(Id - 1), X(Id), Y(Id), T - Xs(Id - 1), Xh, Yh)
        End If

    End Sub

    ''' <summary>
    ''' Init and InitDefault set this so the next longitudinal query rebuilds the cached line even
    ''' if CurrentLCoord0 has not changed.
    ''' </summary>
    Dim NewInit As Boolean = True
    ''' <summary>
    ''' Maps positions onto a polyline parallel to the line zero at lateral distance CurrentLCoord0;
    ''' the Static locals keep that polyline between calls and rebuild it only when the offset moves
    ''' by more than 0.01 or NewInit is set.
    ''' </summary>
    Public Sub GetUtmPositionL(ByVal Xps As Single, ByRef Xh As Double, ByRef Yh As Double, ByRef Zh As Double)
        'Subroutine che calcola la coordinata UTM della proiezione del punto (Xps,Yps) sulla linea zero che contiene gli N-1 punti di Marker
        Static II As Single = -1000
        Static NC As Integer
        Static X_LZ(), Y_LZ() As Double
        Static Xs_LZ(), SinAlfa_LZ(), CosAlfa_LZ() As Single

        Dim I As Integer
        Dim X0d, Y0d As Double
        Dim Nscans0 As Integer
        Dim ZH_LZ As Double
        Dim Xa, Ya, Xb, Yb, Xc, Yc, Xd, Yd, DeltaS As Double

        Nscans0 = 1



        If Math.Abs(CurrentLCoord0 - II) > 0.01 Or NewInit Then
            NewInit = False

            NC = Camp
            ReDim X_LZ(NC)
            ReDim Y_LZ(NC)
            ReDim Xs_LZ(NC)

            II = CurrentLCoord0

            GetUtmPositionStandard(Xs(1), II, X_LZ(1), Y_LZ(1), ZH_LZ)
            GetUtmPositionStandard(Xs(NC), II, X_LZ(NC), Y_LZ(NC), ZH_LZ)

            For I = 2 To NC - 1


                ' Each interior vertex is the intersection of the two offset segments meeting
                ' there: points 0.2 either side of the previous segment's midpoint define one
                ' line, and points around the next midpoint define the other.
                GetUtmPositionStandard((Xs(I) + Xs(I - 1)) / 2 - 0.2, II, Xa, Ya, ZH_LZ)
                GetUtmPositionStandard((Xs(I) + Xs(I - 1)) / 2 + 0.2, II, Xb, Yb, ZH_LZ)
                GetUtmPositionStandard((Xs(I) + Xs(I + 1)) / 2 - 0.2, II, Xc, Yc, ZH_LZ)
                GetUtmPositionStandard((Xs(I) + Xs(I + 1)) / 2 + 0.2, II, Xd, Yd, ZH_LZ)
                IntersectionPoint(Xa, Ya, Xb, Yb, Xc, Yc, Xd, Yd, X_LZ(I), Y_LZ(I))

            Next I

            ' These are the arc lengths of the mitred line, which RoundedCorners uses to find
            ' points one unit either side of each corner.
            For I = 1 To NC

                If I > 1 Then
                    DeltaS = System.Math.Sqrt((X_LZ(I) - X_LZ(I - 1)) ^ 2 + (Y_LZ(I) - Y_LZ(I - 1)) ^ 2)
                    Xs_LZ(I) = Xs_LZ(I - 1) + DeltaS
                End If
            Next I
            ' RoundedCorners replaces each interior vertex with 10 arc points and updates NC to 2
            ' + 10*(NC - 2), so 3 vertices become 12.
            RoundedCorners(NC, X_LZ, Y_LZ, Xs_LZ)

            ' Xs_LZ still has the old length, so it is reallocated and the lengths and directions
            ' are recomputed for the rounded polyline.
            ReDim Xs_LZ(NC)
            ReDim SinAlfa_LZ(NC)
            ReDim CosAlfa_LZ(NC)

            For I = 1 To NC
                If I > 1 Then
                    DeltaS = System.Math.Sqrt((X_LZ(I) - X_LZ(I - 1)) ^ 2 + (Y_LZ(I) - Y_LZ(I - 1)) ^ 2)
                    Xs_LZ(I) = Xs_LZ(I - 1) + DeltaS
                    SinAlfa_LZ(I) = (Y_LZ(I) - Y_LZ(I - 1)) / (DeltaS + 0.000000001)
                    CosAlfa_LZ(I) = (X_LZ(I) - X_LZ(I - 1)) / (DeltaS + 0.000000001)
                End If
            Next I

            CosAlfa_LZ(1) = CosAlfa_LZ(2)
            SinAlfa_LZ(1) = SinAlfa_LZ(2)
        End If

        I = 1
        ' The progressive coordinate is the origin plus Xps, reversed when inverted; the point is
        ' placed on the segment as in GetUtmPositionT but with no lateral term, and the height is
        ' 0.
        X0d = CurrentTCoord0 + CoeffInv * Xps

        X0d = CurrentTCoord0 + CoeffInv * Xps

        Y0d = CurrentLCoord0

        I = GetMarkerId(X0d, NC, Xs_LZ)

        X0d -= Xs_LZ(I)
        Xh = X0d * CosAlfa_LZ(I) + X_LZ(I)
        Yh = X0d * SinAlfa_LZ(I) + Y_LZ(I)
        Zh = 0
    End Sub
    ''' <summary>
    ''' Solves Ma*x+Qa = Mb*x+Qb for the two lines in slope-intercept form; for example, lines
    ''' through (0,0),(1,1) and (0,2),(1,1) give Ma=1, Qa=0, Mb=-1, Qb=2, so the result is X=1, Y=1.
    ''' The 1e-9 terms turn vertical lines into very steep ones instead of dividing by zero.
    ''' </summary>
    Private Sub IntersectionPoint(ByVal Xa1 As Double, ByVal Ya1 As Double, ByVal Xa2 As Double, ByVal Ya2 As Double, ByVal Xb1 As Double, ByVal Yb1 As Double, ByVal Xb2 As Double, ByVal Yb2 As Double, ByRef X As Double, ByRef Y As Double)
        'Subroutine per il calcolo del punto d'intersezione tra due rette parametriche uscenti dai punti (A1x,A1y)=(Xa1,Ya1) e (A2x,A2y)=(Xa2,Ya2) per la prima e
        '(B1x,B1y)=(Xb1,Yb1) e (B2x,B2y)=(Xb2,Yb2) per la seconda 

        Dim Ma, Mb, Qa, Qb As Double
        Ma = (Ya2 - Ya1) / (Xa2 - Xa1 + 0.000000001)
        Qa = Ya1 - Ma * Xa1
        Mb = (Yb2 - Yb1) / (Xb2 - Xb1 + 0.000000001)
        Qb = Yb1 - Mb * Xb1
        X = (Qa - Qb) / (Mb - Ma + 0.000000001)
        Y = Ma * X + Qa


    End Sub
    ''' <summary>
    ''' At each interior vertex it takes points A1 and A2 one unit before and after along the
    ''' polyline, and places a centre 8 units from the vertex toward the midpoint of A1 and A2. It
    ''' then puts 10 points on the circle through A2 about that centre, and returns the rebuilt
    ''' arrays with Camp ByRef.
    ''' </summary>
    Private Sub RoundedCorners(ByRef Camp As Integer, ByRef X() As Double, ByRef Y() As Double, ByVal Xs() As Single)
        'Subroutine per l'arrotondamento degli spigoli a seguito dell'icentitazione delle m+1/2 intersezioni (m=numero di scansioni nella griglia)
        Dim I, K, J As Integer
        Dim T, P As Single
        Dim XCol As New Collection
        Dim YCol As New Collection
        XCol.Add(X(1))
        YCol.Add(Y(1))
        Dim Xc, Yc, XA1, YA1, XA2, YA2, XB2, YB2, Xe, Ye, Re As Double
        Dim XAA() As Double
        Dim YAA() As Double
        ReDim XAA(Camp * 10)
        ReDim YAA(Camp * 10)


        J = 0
        For I = 2 To Camp - 1

            GetUtmPositionOnZeroLine(Camp, X, Y, Xs, Xs(I) - 1, XA1, YA1)
            GetUtmPositionOnZeroLine(Camp, X, Y, Xs, Xs(I) + 1, XA2, YA2)

            XB2 = (XA1 + XA2) / 2
            YB2 = (YA1 + YA2) / 2

            ExtrapolatePoint(X(I), Y(I), XB2, YB2, 8, Xc, Yc)

            Re = System.Math.Sqrt((XA1 - Xc) ^ 2 + (YA1 - Yc) ^ 2)


            Re = System.Math.Sqrt((XA2 - Xc) ^ 2 + (YA2 - Yc) ^ 2)
            ' As K runs from 9 down to 0, Xe moves along the chord from A1 (T=1) to A2 (T=0); each
            ' chord point is pushed out to radius Re from the centre, so the arc stays in travel
            ' order.
            For K = 9 To 0 Step -1
                J = J + 1
                T = K / 9
                P = 1 - T
                Xe = T * XA1 + P * XA2
                Ye = T * YA1 + P * YA2

                ExtrapolatePoint(Xc, Yc, Xe, Ye, Re, XAA(J), YAA(J))
                XCol.Add(XAA(J))
                YCol.Add(YAA(J))
            Next K

        Next I
        XCol.Add(X(Camp))
        YCol.Add(Y(Camp))

        Camp = XCol.Count
        ReDim X(Camp)
        ReDim Y(Camp)
        For I = 1 To Camp
            X(I) = CDbl(XCol(I))
            Y(I) = CDbl(YCol(I))
        Next I
    End Sub
    ''' <summary>
    ''' Returns the point at distance R from A along the direction from A to B; for A=(0,0), B=(3,4)
    ''' and R=10, T is 2 and the result is (6,8).
    ''' </summary>
    Private Sub ExtrapolatePoint(ByVal Xa As Double, ByVal Ya As Double, ByVal Xb As Double, ByVal Yb As Double, ByVal R As Single, ByRef X As Double, ByRef Y As Double)
        'Subroutine che estrapola le coordinate cartogarfiche di un punto che si trova alla distanza 'R' dalla retta  parametrica che passa per (A1x,A1y)=(Xa1,Ya1)
        ' (A2x,A2y)=(Xa2,Ya2); date queste ultime due coppia di coordinate cartografiche
        Dim DeltaX, DeltaY As Double
        Dim T As Single

        DeltaX = Xb - Xa
        DeltaY = Yb - Ya


        T = R / System.Math.Sqrt(DeltaX ^ 2 + DeltaY ^ 2)
        X = Xa + DeltaX * T
        Y = Ya + DeltaY * T

    End Sub
    ''' <summary>
    ''' Because N is incremented once more after the test succeeds, the function returns the end
    ''' index of the interval containing T; for Xs 0, 10, 25 and T 12, the match is at N=2, so it
    ''' returns 3. T before Xs(1) returns 1 and T past Xs(Camp) returns Camp, so callers extrapolate
    ''' along the first or last segment.
    ''' </summary>
    Private Function GetMarkerId(ByVal T As Single, ByVal Camp As Integer, ByVal Xs() As Single) As Integer
        'Funzione che restituisce il numero dell'I-esimo marker corrispondente all'intervallo [Marker(I),Marker(I+1)] che contiene il marker passato come coordinata curvilinea 'T'

        Dim N As Integer = 1
        Dim Done As Boolean


        If T < Xs(1) Then
            N = 1
        ElseIf T > Xs(Camp) Then
            N = Camp
        Else

            Done = False
            While Not Done
                Done = ((T >= Xs(N) And T <= Xs(N + 1)))
                N = N Mod Camp + 1
            End While
        End If


        Return N
    End Function

    ''' <summary>
    ''' The grid, filled by DefineGrid, is 1-based: Directions(N) is "T" or "L", and RefCoord(N) is
    ''' that scan's along-track or lateral coordinate.
    ''' </summary>
    Dim NScans As Integer
    Dim Directions() As String
    Dim RefCoord() As Single
    Dim StreetLenght As Single
    Dim StreetWidth As Single


    ''' <summary>
    ''' The Single ratios are converted to Integer by rounding to nearest, and both loops include 0;
    ''' for example, length 10 with step 3 gives T scans at 0, 3, 6 and 9, and the returned N equals
    ''' NScans.
    ''' </summary>
    Public Function DefineGrid(ByVal Street_Lenght As Single, ByVal Street_Width As Single, ByVal TCoordStep As Single, ByVal LCoordStep As Single) As Integer
        Dim TScans, LScans, N As Integer

        N = 0

        StreetLenght = Street_Lenght
        StreetWidth = Street_Width

        TScans = StreetLenght / TCoordStep
        LScans = StreetWidth / LCoordStep
        NScans = TScans + LScans + 2
        ReDim RefCoord(NScans)
        ReDim Directions(NScans)

        N = 0
        For I = 0 To TScans
            N += 1
            RefCoord(N) = I * TCoordStep
            Directions(N) = "T"
        Next I

        For I = 0 To LScans
            N += 1
            RefCoord(N) = I * LCoordStep
            Directions(N) = "L"
        Next I

        Return N
    End Function

    ''' <summary>
    ''' Sets the state that every position query reads; Direction is upper-cased, so "t" also
    ''' selects transverse.
    ''' </summary>
    Public Sub SetNewGridTrajectory(ByVal Direction As String, ByVal InvertedDirection As Boolean, ByVal TCoord As Single, ByVal LCoord As Single)
        CurrentTCoord0 = TCoord
        CurrentLCoord0 = LCoord
        CurrentInversion = InvertedDirection
        CurrentDirection = UCase(Direction)

        If CurrentInversion Then
            CoeffInv = -1
        Else
            CoeffInv = 1
        End If
    End Sub
    ''' <summary>
    ''' Samples scan IdTrajectory, from 1 to DefineGrid's result, into 1-based arrays, keeping
    ''' whatever CoeffInv is currently set.
    ''' </summary>
    Public Sub GetGridTrajectory(ByVal IdTrajectory As Integer, ByRef Direction As String, ByRef NPoints As Integer, ByRef XUTM() As Double, ByRef YUTM() As Double, ByRef ZUTM() As Double)
        Dim J As Integer
        Dim DeltaT As Single
        Dim Id As Long
        Dim TT As Collection
        Dim NDeltasinMarker As Integer

        CurrentDirection = UCase(Directions(IdTrajectory))
        If Directions(IdTrajectory) = "T" Then


            Direction = "T"
            CurrentLCoord0 = 0
            CurrentTCoord0 = RefCoord(IdTrajectory)


            ' Transverse scans run across the width every 0.1, so a width of 3 gives 31 points
            ' from 0 to 3.0.
            NPoints = StreetWidth / 0.1F + 1
            ReDim XUTM(NPoints)
            ReDim YUTM(NPoints)
            ReDim ZUTM(NPoints)


            For J = 1 To NPoints
                DeltaT = ((J - 1) * 0.1F)
                GetUtmPosition(DeltaT, XUTM(J), YUTM(J), ZUTM(J))

            Next J


        Else
            TT = New Collection

            NDeltasinMarker = 0
            Direction = "L"
            CurrentTCoord0 = 0
            CurrentLCoord0 = RefCoord(IdTrajectory)
            DeltaT = 0
            J = 2
            ' Samples the length every 0.1 and adds points 0.01 either side of each vertex that
            ' lies strictly inside a step, so the corners are kept; J advances only when a vertex
            ' is matched.
            While DeltaT <= StreetLenght
                TT.Add(DeltaT)
                If J <= Camp Then
                    If Xs(J) > DeltaT And Xs(J) < DeltaT + 0.1F Then
                        TT.Add(Xs(J) - 0.01)
                        TT.Add(Xs(J) + 0.01)
                        J += 1
                    End If
                End If
                DeltaT += 0.1F

            End While
            ' A sample past the length is dropped and the exact length is appended, so the last
            ' point falls at StreetLenght.
            If TT(TT.Count) > StreetLenght Then
                TT.Remove(TT.Count)
            End If

            If TT(TT.Count) < StreetLenght Then
                TT.Add(StreetLenght)
            End If

            NPoints = TT.Count
            ReDim XUTM(NPoints)
            ReDim YUTM(NPoints)
            ReDim ZUTM(NPoints)

            For J = 1 To NPoints
                DeltaT = CSng(TT(J))
                GetUtmPosition(DeltaT, XUTM(J), YUTM(J), ZUTM(J))
            Next J

        End If
        ' Assigning to the Long Id rounds to the nearest integer, which keeps coordinates to
        ' thousandths: 123.4567 becomes 123.457.
        Id = 1
        For J = 1 To NPoints
            Id = (XUTM(J) * 1000)
            XUTM(J) = Id * 0.001

            Id = (YUTM(J) * 1000)
            YUTM(J) = Id * 0.001
        Next J

    End Sub

    ''' <summary>
    ''' Makes LZ describe the current scan as its own line zero: for "T" it copies the polyline and
    ''' trajectory, and otherwise it samples the current parallel line so LZ can use lateral offset
    ''' 0.
    ''' </summary>
    Public Sub CreateSwathLineZero(ByVal LZ As LineZero)

        'LineZero per il Transetto
        LZ.InitDefault()

        If CurrentDirection = "T" Then
            LZ.Init(Camp, X, Y, Z)
            LZ.SetNewGridTrajectory(CurrentDirection, CurrentInversion, CurrentTCoord0, CurrentLCoord0)
        Else

            Dim CoeffInvOld As Single

            CoeffInvOld = CoeffInv
            ' Forcing CoeffInv to 1 makes GetUtmPosition(Xs - CurrentTCoord0) land at arc length
            ' Xs on the parallel line; the old value is restored at the end.
            CoeffInv = 1


            'LineZero per ogni scan dell'antenna

            Dim NC As Integer
            ' Keeps both ends plus points 0.01 either side of each interior vertex, so Camp 4
            ' gives 6; every height is 0, as GetUtmPositionL returns.
            NC = (Camp - 2) * 2 + 2
            Dim Xv(), Yv(), Zv() As Double
            ReDim Xv(NC)
            ReDim Yv(NC)
            ReDim Zv(NC)

            GetUtmPosition((Xs(1)) - CurrentTCoord0, Xv(1), Yv(1), Zv(1))
            GetUtmPosition((Xs(Camp)) - CurrentTCoord0, Xv(NC), Yv(NC), Zv(NC))

            Dim N As Integer
            N = 1
            For I = 2 To Camp - 1
                N += 1
                GetUtmPosition((Xs(I) - 0.01 - CurrentTCoord0), Xv(N), Yv(N), Zv(N))
                N += 1
                GetUtmPosition((Xs(I) + 0.01 - CurrentTCoord0), Xv(N), Yv(N), Zv(N))

            Next

            LZ.Init(NC, Xv, Yv, Zv)
            LZ.SetNewGridTrajectory(CurrentDirection, CurrentInversion, (CurrentTCoord0), 0)
            CoeffInv = CoeffInvOld
        End If
    End Sub

    ''' <summary>
    ''' Writes Camp and then one X, Y, Z record per point with sequential VB file output, and writes
    ''' nothing when the zone path is empty; Xs and the angles are not saved, as Init derives them
    ''' from the points.
    ''' </summary>
    Public Sub SaveOnFile()

        If MyVar.ZonePath <> "" Then

            Dim Filename As String
            Dim FN As Integer
            Dim Ii As Integer
            Filename = MyVar.ZonePath + "\" + "Zone.LineZero"

            FN = FreeFile()
            FileOpen(FN, Filename, OpenMode.Output)

            WriteLine(FN, Camp)
            For Ii = 1 To Camp
                WriteLine(FN, X(Ii), Y(Ii), Z(Ii))
            Next Ii

            FileClose(FN)

        End If


    End Sub
End Class
