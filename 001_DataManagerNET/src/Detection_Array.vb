''' <summary>
''' Gathers buried-target detections for one channel array of a swath, splitting the depth range
''' into Detection_Layer bands and merging what the bands report into one fixed-capacity, 1-based
''' Pipes list. Init must run first. Polarization "VV" selects direction "L" and anything else "T",
''' and this decides every later branch: T pipes are clustered and synthesized on each
''' UpdateInnerData, while L pipes are aged out and, when enabled, regrouped into at most four
''' synthetic pipes. GetTargets fills IdPipes, which GetTargetOfIndex then reads, so callers use
''' them in that order with the same range.
''' </summary>
Class Detection_Array
#Region "Data members"
    Public MyPolarization As String = ""
    Public Valid As Boolean = False

    Dim MYSwath As Swath
    Dim MyArraySystem As GPRConfigurationNET.GPR_SYSTEM_ChannelArray
    Dim MyDirection As String
    Dim MyProcessingSettings As ProcessSettings
    Dim NLayers As Integer
    ''' <summary>
    ''' Indexed 1 to NLayers; element 0 is never created.
    ''' </summary>
    Dim DetectionLayer() As Detection_Layer
    Dim CampY As Integer

    Const Max__Pipes As Integer = 512 'Numero massimo di  pipes rilevati sulla singola colonna
    Dim NPipes As Integer = 0 'Numero di pipes rilevati sulla singola colonna
    ''' <summary>
    ''' Slots 1 to NPipes are live. The array has Max__Pipes+1 elements, so index Max__Pipes is
    ''' valid.
    ''' </summary>
    Dim Pipes(Max__Pipes) As Detection_Pipe
    Dim IdPipes(Max__Pipes) As Integer


    Const Max__SyntheticPipes As Integer = 4
    Dim NSyntheticPipes As Integer
    Dim SyntheticPipes(Max__SyntheticPipes) As Detection_Pipe


#End Region
#Region "Init"
    Sub Init(ByRef Swath As Swath, ByRef ArraySystem As GPRConfigurationNET.GPR_SYSTEM_ChannelArray, ByRef ProcessingSettings As ProcessSettings, ByVal AcqRadarInvertedDirection As Boolean)
        Dim s As Integer

        MYSwath = Swath

        MyArraySystem = ArraySystem
        ' Channel count, used by CheckCover to size one C-scan as sweeps times channels.
        CampY = MyArraySystem.Channels.Count


        'Direzione
        If ArraySystem.Polarization = "VV" Then
            MyDirection = "L"
        Else
            MyDirection = "T"
        End If
        MyPolarization = ArraySystem.Polarization
        MyProcessingSettings = ProcessingSettings


        ' The Integer assignment rounds the quotient, so the last band can end past MaxDepth. For
        ' example, MaxDepth 2 with step 0.5 gives 4 layers (0–0.5 … 1.5–2), and a step of 0.4 with
        ' MaxDepth 3 gives 7.5, rounded to 8.
        NLayers = MyVar.MaxDepth / MyProcessingSettings.Detection_Depth_Step
        ReDim DetectionLayer(NLayers)

        For s = 1 To NLayers
            DetectionLayer(s) = New Detection_Layer()
            DetectionLayer(s).Init(Me, Swath, ArraySystem, ProcessingSettings, (s - 1) * ProcessingSettings.Detection_Depth_Step, s * ProcessingSettings.Detection_Depth_Step)
        Next


        ' Every slot is preallocated, so layers can fill existing objects and
        ' RemoveThisPipeFromTheList can copy between them.
        For s = 1 To Max__Pipes
            Pipes(s) = New Detection_Pipe()
        Next

        If MyDirection = "L" Then
            For s = 1 To Max__SyntheticPipes
                SyntheticPipes(s) = New Detection_Pipe()
            Next
        End If

        Valid = True
    End Sub

#End Region
#Region "Check"
    Sub CheckCover(IdSweep1 As Integer, IdSweep2 As Integer, ByRef Value() As Single)
        ' Static locals keep the last sweep range and its flags, so the C-scan is re-read only
        ' when IdSweep1 or IdSweep2 changes.
        Static SweepS1, SweepS2 As Integer
        Static Point() As Single
        Static ZeroPoint() As Boolean
        Dim s As Integer
        Static Np As Integer

        If SweepS1 <> IdSweep1 Or SweepS2 <> IdSweep2 Then
            SweepS1 = IdSweep1
            SweepS2 = IdSweep2
            MYSwath.GetCscan(MyArraySystem.Id, 2, SweepS1, SweepS2, 0, 0.1, Point)
            ' Sweeps 10 to 19 with 16 channels give 160 points, indexed from 1. Value must hold at
            ' least Np+1 elements.
            Np = (SweepS2 - SweepS1 + 1) * CampY
            ReDim ZeroPoint(Np)
            For s = 1 To Np
                ' A point whose absolute value is 3 or more gets flagged, and the matching Value
                ' entry is set to zero on every call, including calls that hit the cache.
                If Math.Abs(Point(s)) >= 3 Then
                    ZeroPoint(s) = True
                Else
                    ZeroPoint(s) = False
                End If
            Next

        End If

        For s = 1 To Np
            If ZeroPoint(s) Then Value(s) = 0
        Next
    End Sub
#End Region
#Region "Update"
    Sub UpdateInnerData()
        Dim s As Integer
        ' Layers refresh first, so the pipes collected below come from current data.
        For s = 1 To NLayers
            DetectionLayer(s).UpdateInnerData()
        Next

        If MyDirection = "T" Then
            'Acquisisce i nuovi Tpipes da ciascun layer
            For s = 1 To NLayers
                ' Each layer receives the shared list, its count and its capacity, and the new
                ' pipes are merged into the same Pipes array.
                DetectionLayer(s).GetNewTPipes(Max__Pipes, NPipes, Pipes)
            Next


            'Riduzione dei cluster di Tpipes
            If MyVar.Detection_T_Cluster_Enabled Then TClustersReduction()

            'Sintetizza i Tpipes
            If MyVar.Detection_T_PipeSynth_Enabled Then TPipeSynth()
        Else
            'Acquisisce i nuovi Lpipes da ciascun layer
            For s = 1 To NLayers
                DetectionLayer(s).GetNewLPipes(Max__Pipes, NPipes, Pipes)
            Next

        End If
    End Sub
#End Region
#Region "Clusters Reduction (T pipes only)"
    Private Sub TClustersReduction()
        Dim s, a As Integer

        ' Two pipes within 0.5 in mean T coordinate and 0.2 in mean depth form a cluster. The
        ' deeper one is emptied by zeroing MyNPoints, and on equal depth the earlier one is
        ' emptied. For example, pipes at depth 1.0 and 1.1 with T 3.2 and 3.4 lose the 1.1 one.
        For s = 1 To NPipes
            For a = s + 1 To NPipes
                If Math.Abs(Pipes(s).MeanTCoord - Pipes(a).MeanTCoord) < 0.5 And Math.Abs(Pipes(s).MeanDepth - Pipes(a).MeanDepth) < 0.2 Then
                    If Pipes(s).MeanDepth < Pipes(a).MeanDepth Then
                        Pipes(a).MyNPoints = 0
                    Else
                        Pipes(s).MyNPoints = 0
                    End If
                End If
            Next
        Next

        s = 0
        ' NPipes shrinks during removal, so s is stepped back and the entry shifted into the same
        ' index is checked too.
        While s < NPipes
            s = s + 1
            If Pipes(s).MyNPoints = 0 Then
                'Elimina il pipe dalla lista
                RemoveThisPipeFromTheList(s)
                s = s - 1
            End If
        End While

    End Sub
#End Region
#Region "Pipes sinthesis (T pipes only)"
    Private Sub TPipeSynth()
        Dim s As Integer

        For s = 1 To NPipes
            ' Only pipes holding more than two points are synthesized.
            If Pipes(s).MyNPoints > 2 Then
                Pipes(s).TSynth(MyArraySystem)
            End If
        Next


    End Sub
#End Region
#Region "Remove This Pipe from the list"
    Private Sub RemoveThisPipeFromTheList(ByVal Index As Integer)
        Dim s As Integer

        ' Later entries are shifted down one place by copying, which keeps the order. The old last
        ' slot keeps a copy but lies beyond the new NPipes.
        For s = Index + 1 To NPipes
            Pipes(s - 1).CopyThisTargetIntoMe(Pipes(s))

        Next
        NPipes = NPipes - 1

    End Sub
#End Region
#Region "Get Targets"
    Function GetTargets(ByRef TCoord1 As Single, ByRef TCoord2 As Single) As Integer
        ' Pruning runs before the search, with the range start as the current position.
        ChekData(TCoord1)

        Dim Np As Integer = 0
        Dim s As Integer

        ' IdPipes holds indices into SyntheticPipes in this branch and into Pipes otherwise.
        ' GetTargetOfIndex tests the same condition to pick the matching list.
        If MyDirection = "L" And MyVar.Detection_L_Cluster_Enabled Then
            'Create Synthetic pipes
            CreateSynthPipes(TCoord1, TCoord2)
            For s = 1 To NSyntheticPipes
                If SyntheticPipes(s).PointsInTheRange(TCoord1, TCoord2) > 0 Then
                    Np += 1
                    IdPipes(Np) = s
                End If
            Next
        Else
            For s = 1 To NPipes
                If Pipes(s).PointsInTheRange(TCoord1, TCoord2) > 0 Then
                    Np += 1
                    IdPipes(Np) = s
                End If
            Next
        End If

        Return Np

    End Function

    Private Sub ChekData(ByVal TCoord As Single)
        Dim s As Integer

        'Elimina i pipes senza punti
        For s = NPipes To 1 Step -1
            If Pipes(s).MyNPoints = 0 Then
                RemoveThisPipeFromTheList(s)
            End If
        Next

        'Elimina i Pipes che hanno terminato i loro punti
        For s = NPipes To 1 Step -1
            ' Reads the pipe's last point, which relies on empty pipes having been removed above.
            ' A last point at 12.0 with TCoord 17.5 trails by 5.5, so the pipe is dropped.
            If TCoord - Pipes(s).MyTCoord(Pipes(s).MyNPoints) > 5 Then
                RemoveThisPipeFromTheList(s)
            End If
        Next

        If MyDirection = "L" Then
            'Elimina i punti meno recenti di 5 metri
            For s = NPipes To 1 Step -1
                Pipes(s).Refresh(TCoord - 5.0)
            Next
        End If
    End Sub
#Region "Create Synthetic Pipes"
    Private Sub CreateSynthPipes(ByVal TCoord1 As Single, ByVal TCoord2 As Single)
        Static DataPoint As New Detection_Point
        Dim s, a As Integer
        ' Never reset, so each call resumes sampling where the previous one stopped. Positions
        ' below TCoord1 are stepped over, and a range that starts behind the cursor is sampled
        ' only from the cursor on.
        Static TCoordFor As Single = 0 'Variabile di scorrimento della coordinata TCoord



        'Resetta tutti i pipes presenti
        For s = 1 To NSyntheticPipes
            SyntheticPipes(s).Reset()
        Next
        NSyntheticPipes = 0

        While (TCoordFor < TCoord2)
            If TCoordFor >= TCoord1 Then


                'Prendi i punti più vicini
                For s = 1 To NPipes
                    'Prendi i punti più vicini al TCoord
                    If Pipes(s).GetPoint(TCoordFor, DataPoint) Then
                        Dim FlgAdded As Boolean = False

                        'Ciclo per aggiungere il dato ad un PipeSintetico preesistente
                        a = 1
                        ' First fit: the point goes to the first synthetic pipe whose AddPoint
                        ' accepts it.
                        Do While Not FlgAdded And a <= NSyntheticPipes
                            FlgAdded = SyntheticPipes(a).AddPoint(DataPoint)
                            a += 1
                        Loop

                        'Nel caso non trovi pipelines ai quali appendere questo punto ed 
                        'è ancora possibile creare una nuova linea...
                        If Not FlgAdded And NSyntheticPipes < Max__SyntheticPipes Then
                            NSyntheticPipes += 1
                            SyntheticPipes(NSyntheticPipes) = New Detection_Pipe
                            SyntheticPipes(NSyntheticPipes).Init(DataPoint.IdTarget, 0, "L", 0)
                            SyntheticPipes(NSyntheticPipes).AddPoint(DataPoint)
                        End If
                    End If
                Next
            End If

            ' The cursor advances in 0.1 steps, so a range of 10.0 to 12.0 is sampled about 20
            ' times.
            TCoordFor += 0.1
        End While
    End Sub
#End Region

#End Region
#Region "Get Targets on the Range"
    Sub GetTargetOfIndex(ByVal TCoord1 As Single, ByVal Tcoord2 As Single, ByVal IndexOfTheList As Integer, ByRef Id As Integer, ByRef Credits As Integer, ByRef Direction As String, ByRef nPoints As Integer, ByRef IdChannel() As Integer, ByRef X() As Single, ByRef Y() As Single, ByRef Depth() As Single, ByRef PropVel() As Single)

        ' IndexOfTheList runs from 1 to the count returned by the last GetTargets.
        Dim IndexTarget As Integer = IdPipes(IndexOfTheList)

        If MyDirection = "L" And MyVar.Detection_L_Cluster_Enabled Then
            SyntheticPipes(IndexTarget).GetPointsInTheRange(TCoord1, Tcoord2, Id, Credits, Direction, nPoints, IdChannel, X, Y, Depth, PropVel)
        Else
            Pipes(IndexTarget).GetPointsInTheRange(TCoord1, Tcoord2, Id, Credits, Direction, nPoints, IdChannel, X, Y, Depth, PropVel)
        End If

    End Sub
#End Region
#Region "Get Info"
    Private Sub GetInfo(ByVal LCoord As Single, ByVal TCoord As Single, ByRef IdChannel As Integer, ByRef IdSweep As Integer)
        Dim Cc As GPRConfigurationNET.GPR_SYSTEM_Channel = MyArraySystem.Channels(0)
        Dim CBest As GPRConfigurationNET.GPR_SYSTEM_Channel = MyArraySystem.Channels(0)
        Dim MinDistY As Single = Cc.Ys
        IdChannel = Cc.Id

        Dim s As Integer
        For s = 1 To MyArraySystem.Channels.Count - 1


            Cc = MyArraySystem.Channels(s)
            ' Strict less-than means the earlier channel wins a tie in lateral distance.
            If Math.Abs(Cc.Ys - LCoord) < Math.Abs(MinDistY - LCoord) Then
                MinDistY = Cc.Ys
                CBest = Cc
                IdChannel = Cc.Id
            End If

        Next

        ' Sweep index is the 1-based cell of TCoord along the best channel. With Xs 0, XCell 0.05
        ' and TCoord 1.0, it gives 21.
        IdSweep = (TCoord - CBest.Xs) / CBest.XCell + 1
    End Sub

#End Region
#Region "Get"
    Function GetXmax() As Single
        Dim r As Single = 0

        ' Taken from the first layer only; it stays 0 when there are no layers.
        If NLayers > 0 Then r = DetectionLayer(1).XMax

        Return r
    End Function

#End Region
#Region "Get Channel"
    Function GetChannelId(ByRef LCoord As Single) As Integer
        Dim MinDistY As Single
        Dim BestCampY As Integer
        Dim s As Integer


        BestCampY = 0
        ' Starts with channel 0 and keeps the nearest Ys. Ties stay with the lower index.
        MinDistY = Math.Abs(MyArraySystem.Channels(0).Ys - LCoord)
        For s = 1 To MyArraySystem.Channels.Count - 1
            Dim TmpMinDistY As Single = Math.Abs(MyArraySystem.Channels(s).Ys - LCoord)

            If TmpMinDistY < MinDistY Then
                BestCampY = s
                MinDistY = TmpMinDistY
            End If
        Next

        GetChannelId = MyArraySystem.Channels(BestCampY).Id
        ' LCoord is snapped to the chosen channel's Ys. With channels at 0.0, 0.1 and 0.2, an
        ' LCoord of 0.14 picks index 1 and becomes 0.1.
        LCoord = MyArraySystem.Channels(BestCampY).Ys

        Return GetChannelId
    End Function
#End Region
#Region "Get Data"
    Sub GetData(ByVal Depth As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef ByteBuffer() As Byte)
        Dim s As Integer
        Dim IndexLayer As Integer = 1

        For s = 1 To NLayers
            ' Adjacent bands share their edges, so the later layer wins. Depth 1.0 with step 0.5
            ' matches layers 2 and 3 and picks 3. A depth outside every band falls back to layer
            ' 1.
            If Depth >= DetectionLayer(s).DepthMin And Depth <= DetectionLayer(s).DepthMax Then IndexLayer = s
        Next

        DetectionLayer(IndexLayer).GetData(CampX, CampY, ByteBuffer)
    End Sub
#End Region

End Class
