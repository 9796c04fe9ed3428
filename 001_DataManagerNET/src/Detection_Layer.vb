''' <summary>
''' Builds a growing detection map from radar sweeps, with one row per channel and one column per
''' sweep, and follows tracks across it to produce pipe records. Init must run first: it sets the
''' grid origin and cell sizes from the channel positions, sizes the map and creates the track
''' slots. Each UpdateInnerData call appends the newly acquired sweeps as levels 0, 1 or 2 against
''' amplitude thresholds. It then advances either transverse or longitudinal tracks, depending on
''' polarization. GetNewTPipes and GetNewLPipes turn tracks into Detection_Pipe entries, and
''' FindDepth estimates their depth from the raw trace.
''' </summary>
Friend Class Detection_Layer

    ''' <summary>
    ''' Map capacity in sweep columns; MyBuffer holds Max__Sweeps*CampY cells plus index 0, which is
    ''' never used.
    ''' </summary>
    Private Const Max__Sweeps As Integer = 100000
    ''' <summary>
    ''' Number of track slots; MyTracks uses slots 1 to Max__Tracks and leaves index 0 empty.
    ''' </summary>
    Private Max__Tracks As Integer = 100

    ' DLL Declaration 
    Private Declare Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    ' Map 
    Public MyBuffer() As Byte

    ' Counters 
    Public LastCampX As Integer
    ''' <summary>
    ''' Number of columns filled so far in MyBuffer. Cells are stored column-major and 1-based at
    ''' (column-1)*CampY + row, holding 0, 1 or 2 from UpdateMap, or 3 where ResetMap marked a cell.
    ''' </summary>
    Public CampX As Integer
    ''' <summary>
    ''' Number of map rows, equal to the channel count.
    ''' </summary>
    Public CampY As Integer

    ' Geography 
    Public XMax, XMin, XCell As Single
    ''' <summary>
    ''' XMin is the X of column 1 and XCell the column step; YMin to YMax spans the channel Ys
    ''' values and YCell is their mean spacing.
    ''' </summary>
    Public YCell, YMin, YMax As Single

    Public YOffset() As Single

    ' Sensor 
    Public DepthMin As Single
    Public DepthMax As Single

    Public MyDirection As String = ""

    Public MyProcessingSettings As ProcessSettings

    Public MyTracks(Max__Tracks) As Detection_Track

    ' Miscellanea 
    Private IndexArray As Integer
    Private MyArraySystem As GPRConfigurationNET.GPR_SYSTEM_ChannelArray
    Private MySwath As Swath
    Private MyDetectionArray As Detection_Array

    ''' <summary>
    ''' Must run before any other method: stores the collaborators, derives the grid from the
    ''' channel positions, picks the track direction and clears the map and the tracks.
    ''' </summary>
    Public Sub Init(ByRef DetectionArray As Detection_Array, ByRef Swath As Swath, _
                    ByRef ArraySystem As GPRConfigurationNET.GPR_SYSTEM_ChannelArray, _
                    ProcessingSettings As ProcessSettings, _
                    Depth_Min As Single, Depth_Max As Single)

        MyDetectionArray = DetectionArray
        MySwath = Swath
        MyArraySystem = ArraySystem
        MyProcessingSettings = ProcessingSettings

        DepthMin = Depth_Min
        DepthMax = Depth_Max

        ' XMin ends as the largest Xs of all channels, so the offset (XMin - Xs)/XCell used to
        ' reach a channel's own sweep index is never negative.
        XMin = MyArraySystem.Channels(0).Xs
        YMin = MyArraySystem.Channels(0).Ys
        YMax = YMin

        CampX = 0
        CampY = MyArraySystem.Channels.Count
        For I = 1 To MyArraySystem.Channels.Count - 1
            XMin = Math.Max(XMin, MyArraySystem.Channels(I).Xs)
            YMin = Math.Min(YMin, MyArraySystem.Channels(I).Ys)
            YMax = Math.Max(YMax, MyArraySystem.Channels(I).Ys)
        Next
        XMax = XMin
        XCell = MyArraySystem.Channels(0).XCell
        ' Example: four channels at Ys 0, 0.1, 0.2 and 0.3 give YCell = 0.3/3 = 0.1.
        YCell = (YMax - YMin) / (CampY - 1)

        ' Get the respective Swath Index Array 
        IndexArray = MySwath.GetIndexArray(MyArraySystem.Freq_MHz, MyArraySystem.Polarization)

        ' VV selects longitudinal tracking ("L") and any other polarization selects transverse
        ' ("T"); UpdateInnerData branches on this value.
        If ArraySystem.Polarization = "VV" Then
            MyDirection = "L"
        Else
            MyDirection = "T"
        End If

        ' Reset Map 
        ReDim MyBuffer(Max__Sweeps * CampY)                ' Limite di 100000 scan per linea (40 Km)

        ' Reset Tracks 
        For I = 1 To Max__Tracks
            ' Every slot gets a fresh track in its reset state, so the slot searches start from a
            ' known state.
            MyTracks(I) = New Detection_Track
            MyTracks(I).Reset()
        Next
    End Sub

    ''' <summary>
    ''' The map must be extended first, because each track pass works only up to column CampX - 4,
    ''' and UpdateMap advances CampX.
    ''' </summary>
    Public Sub UpdateInnerData()

        UpdateMap()

        If MyDirection = "T" Then
            Update_T_Tracks()
        Else
            Update_L_Tracks()
        End If

    End Sub

    ''' <summary>
    ''' Appends each completed transverse track as a new pipe after the NPipes already in Pipes
    ''' (1-based), then resets the track. Once Max__Pipes is reached, the remaining completed tracks
    ''' are left as they are for a later call.
    ''' </summary>
    Public Sub GetNewTPipes(Max__Pipes As Integer, ByRef NPipes As Integer, ByRef Pipes() As Detection_Pipe)

        Dim NPts As Integer
        Dim VetIX(0) As Integer
        Dim VetIY(0) As Integer
        For It = 1 To Max__Tracks
            If (MyTracks(It).Status = Detection_Status_Completed) And (NPipes < Max__Pipes) Then
                NPipes += 1
                With Pipes(NPipes)
                    MyTracks(It).GetAllPoints(NPts, VetIX, VetIY)
                    CreateTPipe(Pipes(NPipes), MyTracks(It).Id, NPts, VetIX, VetIY)
                End With
                MyTracks(It).Reset()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Streams longitudinal tracks into pipes while they are still active. A pipe with the same Id
    ''' gets the track's points, otherwise a new pipe is created if there is room. Completed tracks
    ''' are only reset, because their points were passed on in earlier calls.
    ''' </summary>
    Public Sub GetNewLPipes(Max__Pipes As Integer, ByRef NPipes As Integer, ByRef Pipes() As Detection_Pipe)

        Dim NPts As Integer
        Dim VetIX(0) As Integer
        Dim VetIY(0) As Integer

        For It = 1 To Max__Tracks
            If (MyTracks(It).Status = Detection_Status_Active) And MyTracks(It).ValidPoints Then
                Dim Found As Boolean = False
                ' Linear search by Id; once Found is set, no later pipe is touched, so only the
                ' first pipe with that Id is extended.
                For IP = 1 To NPipes
                    If Not Found Then
                        If Pipes(IP).MyId = MyTracks(It).Id Then
                            Found = True
                            MyTracks(It).GetAllPoints(NPts, VetIX, VetIY)
                            ' All of the track's points are re-sent, but AddPointToThisPipe
                            ' accepts only columns beyond the pipe's MyMaxIndexX, so only the new
                            ' ones are added.
                            For ItP = 1 To NPts
                                AddPointToThisPipe(Pipes(IP), VetIX(ItP), VetIY(ItP))
                            Next
                        End If
                    End If
                Next
                If (Not Found) And (NPipes < Max__Pipes) Then
                    NPipes += 1
                    MyTracks(It).GetAllPoints(NPts, VetIX, VetIY)
                    Pipes(NPipes).Reset()
                    CreateLPipe(Pipes(NPipes), MyTracks(It).Id, NPts, VetIX, VetIY)
                End If

            ElseIf MyTracks(It).Status = Detection_Status_Completed Then
                MyTracks(It).Reset()

            End If
        Next

    End Sub

    ''' <summary>
    ''' Appends one map point to a pipe only when its column lies past MyMaxIndexX.
    ''' </summary>
    Private Sub AddPointToThisPipe(ByRef Pipe As Detection_Pipe, IndexX As Integer, IndexY As Integer)

        If IndexX > Pipe.MyMaxIndexX Then

            ' Column 1 lies at XMin, and each later column is one XCell further on.
            Dim TCoord As Single = (IndexX - 1) * XCell + XMin
            ' Shifts the map column to the channel's own sweep index. For example, XMin 1.0,
            ' channel Xs 0.8 and XCell 0.05 give an offset of 4 cells, so column 10 becomes sweep
            ' 14.
            Dim aIndexX As Integer = IndexX + ((XMin - MyArraySystem.Channels(IndexY - 1).Xs) / XCell)
            Dim Depth As Single = Pipe.MeanDepth
            ' The trace is measured only when the pipe's point count is a multiple of 5; other
            ' points reuse the pipe's mean depth, which limits the FindDepth calls.
            If Pipe.MyNPoints Mod 5 = 0 Then
                Depth = FindDepth(MyArraySystem.Channels(IndexY - 1).Id, aIndexX)
            End If

            Dim LCoord As Single = MyArraySystem.Channels(IndexY - 1).Ys
            Pipe.AddNewPoint(MyArraySystem.Channels(IndexY - 1).Id, _
                             IndexX, _
                             TCoord, _
                             LCoord, _
                             Depth)
        End If

    End Sub

    ''' <summary>
    ''' Builds or extends a longitudinal pipe from the tail of a track. Every point added gets one
    ''' shared averaged depth, and a point is kept only if its X lies beyond the pipe's last X.
    ''' </summary>
    Public Sub CreateLPipe(ByRef Pipe As Detection_Pipe, ByRef Id As Integer, ByRef NPoints As Integer, ByRef IndexX() As Integer, ByRef IndexY() As Integer)

        'Devo valutare anche l'origine della pipe
        Dim Direction As String
        Dim MaxII, Icount As Integer
        Dim NewIndexX As Integer
        Dim NewDepth As Single = 0

        ' Example: with a capacity of 100, NPoints 120 gives MaxII 70, so points 70 to 120 are
        ' used; NPoints 30 gives MaxII 1.
        MaxII = Math.Max(1, NPoints - MyVar.Detection_Max__points_L_Pipe / 2)
        Direction = "L"
        If NPoints > 0 Then
            For I = MaxII To NPoints
                NewIndexX = IndexX(I) + ((XMin - MyArraySystem.Channels(IndexY(I) - 1).Xs) / XCell)
                ' Only indices that are multiples of 5 feed the depth average. Math.Max below
                ' keeps the division valid, and the depth stays 0 when no index qualifies, for
                ' example when NPoints is below 5.
                If I Mod 5 = 0 Then
                    Icount += 1
                    NewDepth += FindDepth(MyArraySystem.Channels(IndexY(I) - 1).Id, NewIndexX)
                End If
            Next
            NewDepth /= Math.Max(1, Icount)
        End If

        ' An empty pipe is sized and initialised here once; a pipe that already has points keeps
        ' its Id and direction.
        If Pipe.MyNPoints = 0 Then
            Pipe.Resize(MyVar.Detection_Max__points_L_Pipe)
            Pipe.Init(Id, 0, Direction, 0)
        End If

        For I = MaxII To NPoints
            ' The strict comparison skips points in the same column as, or before, the pipe's last
            ' point, so X only increases along the pipe.
            If (IndexX(I) - 1) * XCell + XMin > Pipe.MyTCoord(Pipe.MyNPoints) Then
                ' When the pipe is full, Shift is called with half the capacity before the count
                ' grows past it.
                If Pipe.MyNPoints = MyVar.Detection_Max__points_L_Pipe Then Pipe.Shift(MyVar.Detection_Max__points_L_Pipe / 2)
                Pipe.MyNPoints += 1
                Pipe.MyIdChannel(Pipe.MyNPoints) = MyArraySystem.Channels(IndexY(I) - 1).Id
                Pipe.MyTCoord(Pipe.MyNPoints) = (IndexX(I) - 1) * XCell + XMin
                Pipe.MyLCoord(Pipe.MyNPoints) = MyArraySystem.Channels(IndexY(I) - 1).Ys
                Pipe.MyDepth(Pipe.MyNPoints) = NewDepth
                Pipe.MyPropVel(Pipe.MyNPoints) = MyVar.StandardPropVel
            End If
        Next

        ' Records the track's last column, which AddPointToThisPipe compares against in later
        ' calls.
        Pipe.MyMaxIndexX = IndexX(NPoints)
        If NPoints > 0 Then Pipe.ComputeMeanCoordinates()

    End Sub

    Public Sub CreateTPipe(ByRef Pipe As Detection_Pipe, ByRef Id As Integer, ByRef NPoints As Integer, ByRef IndexX() As Integer, ByRef IndexY() As Integer)

        'Devo valutare anche l'origine della pipe
        Dim Direction As String
        Dim MeanDepth As Single = 0
        Dim I, NewIndexX As Integer
        Direction = "T"
        If NPoints > 0 Then
            ' Unlike the longitudinal case, every point is sampled, and the sum is divided by
            ' NPoints only when NPoints > 0.
            For I = 1 To NPoints
                NewIndexX = IndexX(I) + ((XMin - MyArraySystem.Channels(IndexY(I) - 1).Xs) / XCell)
                MeanDepth += FindDepth(MyArraySystem.Channels(IndexY(I) - 1).Id, NewIndexX)
            Next
            MeanDepth /= NPoints
        End If

        Pipe.Resize(MyArraySystem.Channels.Count)
        Pipe.Init(Id, NPoints * 2, Direction, NPoints)
        For I = 1 To NPoints
            Pipe.MyIdChannel(I) = MyArraySystem.Channels(IndexY(I) - 1).Id
            Pipe.MyTCoord(I) = (IndexX(I) - 1) * XCell + XMin
            Pipe.MyLCoord(I) = MyArraySystem.Channels(IndexY(I) - 1).Ys
            Pipe.MyDepth(I) = MeanDepth
            Pipe.MyPropVel(I) = MyVar.StandardPropVel
        Next

        If NPoints > 0 Then Pipe.ComputeMeanCoordinates()

    End Sub

    ''' <summary>
    ''' Appends every sweep acquired since the last call as new map columns. Static locals keep, per
    ''' object, the next sweep to read, the output file and the running background estimate between
    ''' calls.
    ''' </summary>
    Private Sub UpdateMap()

        Static Ampl_Alta_Th_Ini As Single = 0.0
        Static Ampl_Media_Th_Ini As Single = 0.0
        Static Ampl_IntensityMean_Medium As Single = 0.0
        Static Ampl_NSupport_Medium As Integer = 0
        Static Ampl_NSupportTh As Integer = 100
        Static Camp_New As Boolean = False

        Static Ampl_W1 As Single
        Static Ampl_W2 As Single

        Static Ampl_IntensityThreshold_High As Single = 100.0
        Static Ampl_IntensityThreshold_Medium As Single = 100.0

        Static XCampIniz As Integer = 1

        Static FileNr As Integer = -1
        Static FileName As String = ""
        Static OutputString As String = ""

        Static Ampl_IntensityMean_Low As Single = 0.0
        Static Ampl_IntensityThreshold_Low As Single = 0.0
        Static Ampl_NSupport_Low As Single = 0.0

        Static Ampl_W1_Low As Single
        Static Ampl_W2_Low As Single

        ' It initiliazes dati_output 
        If MyVar.Detection_Output_Enabled And (FileNr = -1) Then
            ' FileNr -1 means the file is not yet open, so it is opened once, in append mode.
            FileNr = FreeFile()
            ' Depths are written as three-digit centimetres: DepthMin 0.5 gives 1050, and Mid from
            ' position 2 gives "050".
            FileName = MyVar.ZonePath & "\" & MyDetectionArray.MyPolarization & "_" & Mid(1000 + CInt(DepthMin * 100), 2) & "_" & Mid(1000 + CInt(DepthMax * 100), 2) & ".dat"
            FileOpen(FileNr, FileName, OpenMode.Append)
        End If

        ' Extract Data from the channels 
        Dim ValueVet(0) As Single
        Dim LastIdSweep As Integer = MySwath.GetLastIdSweep(IndexArray, 3)
        Dim Ncolon As Integer = 0
        ' XCampIniz is the first sweep not yet mapped. For example, XCampIniz 11 and LastIdSweep
        ' 15 give 5 new columns, and the next call starts at 16; with no new sweep, Ncolon stays 0
        ' and the loops below do nothing.
        If LastIdSweep >= XCampIniz Then
            ' Adesso estraggo i dati della/e finestre di nuova acquisizione 
            MySwath.GetCscan(IndexArray, 3, XCampIniz, LastIdSweep, DepthMin, DepthMax, ValueVet)
            MyDetectionArray.CheckCover(XCampIniz, LastIdSweep, ValueVet)

            ' ValueVet is read with CampY consecutive values per sweep, starting at index 1.
            Ncolon = LastIdSweep - XCampIniz + 1
            XCampIniz = LastIdSweep + 1
        End If

        ' Parameters are parsed while no background sample has been averaged; in fixed mode that
        ' count never grows, so they are reread on every call.
        If Ampl_NSupport_Medium = 0 Then
            ' Adaptive mode is chosen when parameter 1 starts with T in either case. Parameters 2
            ' and 3 are then the medium and high factors in dB; otherwise they are fixed amplitude
            ' thresholds.
            Camp_New = (UCase(Mid(MyProcessingSettings.DetectionParameters(1), 1, 1)) = "T")
            If Camp_New Then
                ' Ampl Threshold
                Dim AmplMediaTh As Single = Val(MyProcessingSettings.DetectionParameters(2))
                Dim AmplAltaTh As Single = Val(MyProcessingSettings.DetectionParameters(3))
                ' Ampl Camp
                Ampl_NSupportTh = MyProcessingSettings.DetectionThreshold_Camp
                Ampl_NSupportTh = MyProcessingSettings.DetectionParameters(4)
                ' Thresholds
                Ampl_Alta_Th_Ini = 10 ^ (AmplAltaTh / 20)
                ' Both factors convert dB to linear amplitude: 20 dB gives 10^(20/20) = 10, and 6
                ' dB gives about 2.
                Ampl_Media_Th_Ini = 10 ^ (AmplMediaTh / 20)
            Else
                Ampl_IntensityThreshold_High = Val(MyProcessingSettings.DetectionParameters(3))
                Ampl_IntensityThreshold_Medium = Val(MyProcessingSettings.DetectionParameters(2))
            End If
        End If

        Dim NCamp As Integer = 0
        If Camp_New Then
            ' An optional cap on background samples, used only for VV with the optimize flag. It
            ' is the RMS of all non-zero samples times the medium factor.
            If MyVar.Detection_L_Optimize_Threshold And (MyArraySystem.Polarization = "VV") Then
                NCamp = 0
                For K = 1 To Ncolon
                    For J = 1 To CampY
                        NCamp = NCamp + 1

                        ' Find Low Threshold
                        ValueVet(NCamp) = Math.Abs(ValueVet(NCamp))
                        ' Values are replaced in place by their magnitudes; the classification
                        ' below still works because it tests both signs.
                        If ValueVet(NCamp) > 0.001 Then
                            ' With n samples so far, W2 = (n-1)/n and W1 = 1/n give an exact mean.
                            ' Once n reaches Ampl_NSupportTh the weights freeze, for example at
                            ' 0.99 and 0.01 for 100, giving an exponential moving average.
                            If Ampl_NSupport_Low < Ampl_NSupportTh Then
                                Ampl_NSupport_Low += 1
                                Ampl_W2_Low = (Ampl_NSupport_Low - 1) / Ampl_NSupport_Low
                                Ampl_W1_Low = 1 - Ampl_W2_Low
                            End If
                            Ampl_IntensityMean_Low = Ampl_W2_Low * Ampl_IntensityMean_Low + Ampl_W1_Low * ValueVet(NCamp) * ValueVet(NCamp)
                        End If
                    Next J
                Next K

                ' Compute the thresholds (ie: values)
                Ampl_IntensityThreshold_Low = Math.Sqrt(Ampl_IntensityMean_Low) * Ampl_Media_Th_Ini

            Else
                ' A cap this large lets every non-zero sample feed the background average.
                Ampl_IntensityThreshold_Low = 1000000.0

            End If

            NCamp = 0
            For K = 1 To Ncolon
                For J = 1 To CampY
                    NCamp = NCamp + 1

                    ' Mean intensity below the low threshold
                    If (ValueVet(NCamp) > 0.001) And (ValueVet(NCamp) < Ampl_IntensityThreshold_Low) Then
                        ' Only samples above 0.001 and below the low cap feed the background, so
                        ' strong reflections do not raise it.
                        If Ampl_NSupport_Medium < Ampl_NSupportTh Then
                            Ampl_NSupport_Medium += 1
                            Ampl_W2 = CSng(Ampl_NSupport_Medium - 1) / Ampl_NSupport_Medium
                            Ampl_W1 = 1 - Ampl_W2
                        End If
                        Ampl_IntensityMean_Medium = Ampl_W2 * Ampl_IntensityMean_Medium + Ampl_W1 * ValueVet(NCamp) * ValueVet(NCamp)
                    End If

                Next J
            Next K

            ' Each threshold is the background RMS times a linear factor; for example, RMS 0.02
            ' with factor 10 gives a high threshold of 0.2.
            Ampl_IntensityThreshold_High = Math.Sqrt(Ampl_IntensityMean_Medium) * Ampl_Alta_Th_Ini
            Ampl_IntensityThreshold_Medium = Math.Sqrt(Ampl_IntensityMean_Medium) * Ampl_Media_Th_Ini

        End If

        Dim NCamp1 As Integer = 0
        ' NCampTot counts the cells already stored, so new cells go after the existing columns;
        ' NCamp1 keeps growing across the new columns.
        Dim NCampTot As Integer = CampY * CampX

        For K = 1 To Ncolon
            OutputString = ""
            For J = 1 To CampY
                NCamp1 = NCamp1 + 1
                ' Then update Ill map
                If (ValueVet(NCamp1) > Ampl_IntensityThreshold_High) Or (ValueVet(NCamp1) < -Ampl_IntensityThreshold_High) Then
                    ' Compared on magnitude: beyond ±high gives 2, beyond ±medium gives 1, and
                    ' anything else gives 0.
                    MyBuffer(NCamp1 + NCampTot) = 2
                Else
                    If (ValueVet(NCamp1) > Ampl_IntensityThreshold_Medium) Or (ValueVet(NCamp1) < -Ampl_IntensityThreshold_Medium) Then
                        MyBuffer(NCamp1 + NCampTot) = 1
                    Else
                        MyBuffer(NCamp1 + NCampTot) = 0
                    End If
                End If
                OutputString &= MyBuffer(NCamp1 + NCampTot) & " "
            Next
            ' Writes one text line per column, holding the CampY levels separated by spaces.
            If MyVar.Detection_Output_Enabled Then PrintLine(FileNr, OutputString)
            ' Next Column 
            CampX += 1

        Next K

        ' XMax becomes the X of the last mapped column.
        XMax = XMin + (CampX - 1) * XCell

    End Sub

    ''' <summary>
    ''' Offers each newly available column twice to a free track slot, once with the flag False and
    ''' once with True. XCampath, kept between calls, is the first column not yet offered, so the
    ''' newest four columns wait for later calls.
    ''' </summary>
    Private Sub Update_T_Tracks()

        Static XCampath As Integer = 1
        For P = XCampath To CampX - 4
            For J = 0 To 1
                Dim IT As Integer = 1
                Dim NTry As Integer = 0
                ' Cyclic search for a Null slot: IT runs 1, 2, ..., Max__Tracks and back to 1.
                ' After Max__Tracks tries without success, that pass for the column is skipped.
                Do While (MyTracks(IT).Status <> Detection_Status_Null) And (NTry < Max__Tracks)
                    IT = (IT Mod Max__Tracks) + 1
                    NTry += 1
                Loop
                If MyTracks(IT).Status = Detection_Status_Null Then MyTracks(IT).CheckTPipe(Me, P, (J = 1))
            Next J
        Next P

        XCampath = CampX - 3
        ' XMax trails the offered columns by ten cells and never falls below XMin; for example,
        ' XCampath 50 gives XMin + 40*XCell.
        XMax = Math.Max(XMin, XMin + (XCampath - 10) * XCell)

    End Sub

    ''' <summary>
    ''' For each newly available column, active tracks consume the column first. Then every level-2
    ''' cell not claimed by an active track within the Detection_Min_DX_Track and
    ''' Detection_Min_DY_Track limits starts a new track.
    ''' </summary>
    Private Sub Update_L_Tracks()

        Static XCampath As Integer = 1

        For IndexX = XCampath To CampX - 4
            ' Update valid existing tracks
            For I = 1 To Max__Tracks
                If MyTracks(I).Status = Detection_Status_Active Then

                    MyTracks(I).CheckLPipe(IndexX)
                End If
            Next

            ' Check if new track can be started
            For IndexY = 1 To CampY
                ' Only level-2 cells can start a track.
                If GetValue(False, IndexX, IndexY) = 2 Then

                    ' Check if it belongs to an existing (valid) track
                    Dim Found As Boolean = False
                    Dim ItT As Integer = 1
                    Do While (Not Found) And (ItT <= Max__Tracks)
                        If MyTracks(ItT).Status = Detection_Status_Active Then
                            Found = MyTracks(ItT).BelongToMe(IndexX, IndexY, _
                                                             MyVar.Detection_Min_DX_Track, MyVar.Detection_Min_DY_Track)
                        End If
                        ItT += 1
                    Loop

                    If Not Found Then
                        ' It does not belong, start a new track
                        ItT = 1
                        ' Takes the first Null slot in order; the search stops at the last slot.
                        Do While (MyTracks(ItT).Status <> Detection_Status_Null) And (ItT < Max__Tracks)
                            ItT += 1
                        Loop

                        MyTracks(ItT).CurrentIdTrack = ItT
                        MyTracks(ItT).StartLPipe(Me, IndexX, IndexY)
                    End If
                End If
            Next
        Next

        XCampath = CampX - 3

    End Sub

    ''' <summary>
    ''' Estimates the depth of the strongest reflection in one channel's sweep. It finds the largest
    ''' magnitude in the depth window, walks to the opposite-polarity lobes around it, then returns
    ''' the depth of a nearby zero crossing.
    ''' </summary>
    Private Function FindDepth(IdChannel As Integer, IdSweep As Integer) As Single

        Dim Data(0) As Single
        ' PropVel is the depth per sample: time step times propagation speed, halved because the
        ' path is two-way.
        Dim PropVel As Double = MyArraySystem.Channels(0).YtimeCell * MyVar.StandardPropVel / 2
        Dim IdSampleMin, IdSampleMax As Integer
        Dim Nc, I, IDmax As Integer
        Dim DataMax As Single
        Dim DataMaxRif As Single = 0

        ' Depth d maps to sample d/PropVel + 1, rounded by the Integer conversion; for example,
        ' PropVel 0.01 and DepthMin 0.5 give sample 51.
        IdSampleMin = DepthMin / PropVel + 1
        IdSampleMax = Math.Min(DepthMax / PropVel + 1, MyArraySystem.Channels(0).NSamples)
        Nc = IdSampleMax - IdSampleMin + 1

        ' Data is used as 1-based, with index i holding sample IdSampleMin + i - 1.
        MySwath.AcqScan.BScans(IdChannel).GetData(3, IdSweep, IdSweep, IdSampleMin, IdSampleMax, Data)
        ' Keeps the sample of largest magnitude; on ties the first one wins.
        For I = 1 To Nc
            If (Data(I) > DataMaxRif) Or (Data(I) < -DataMaxRif) Then
                DataMaxRif = Math.Abs(Data(I))
                DataMax = Data(I)
                IDmax = IdSampleMin + I - 1
            End If
        Next I

        ' A questo punto in DataMax ho il Valore massimo
        ' cerco ora di massimizzare il correlogramma
        Dim dId As Integer = 20
        Dim ddId As Integer = 2 * dId
        ' The second read covers ±20 samples around the peak, clipped to 1..NSamples; when
        ' unclipped, the peak sits at Data index 21.
        IdSampleMin = Math.Max(IDmax - dId, 1)
        IdSampleMax = Math.Min(IDmax + dId, MyArraySystem.Channels(0).NSamples)
        MySwath.AcqScan.BScans(IdChannel).GetData(3, IdSweep, IdSweep, IdSampleMin, IdSampleMax, Data)

        Dim I0 As Integer
        ' I0 starts two samples before the peak and walks backward while -Data*DataMax keeps
        ' rising, toward the strongest opposite-sign sample. The +1 steps back from the sample
        ' that stopped the loop.
        I0 = (IdSampleMax + IdSampleMin) / 2 - IdSampleMin - 1
        Dim VersVecchia As Single = -DataMax * DataMax
        Dim VersNuova As Single = VersVecchia * 0.999

        Do While (VersNuova > VersVecchia) And (I0 > 1)
            VersVecchia = VersNuova
            I0 = I0 - 1
            VersNuova = -Data(I0) * DataMax
        Loop
        I0 = I0 + 1

        Dim IFmax As Integer
        ' IFmax starts two samples after the peak (index 23 when unclipped) and walks forward the
        ' same way, bounded by 2*dId and the data length, then steps one further.
        IFmax = (IdSampleMax + IdSampleMin) / 2 - IdSampleMin + 3

        Dim Vold As Single = -DataMax * DataMax
        Dim Vnew As Single = Vold * 0.999

        Do While (Vnew > Vold) And (IFmax < ddId) And (IFmax < Data.Count - 2)
            Vold = Vnew
            IFmax = IFmax + 1
            Vnew = -Data(IFmax) * DataMax
        Loop
        IFmax = IFmax + 1

        ' Cerco lo Zero
        Dim I2 As Integer
        ' I2 starts one sample before the peak. If the two lobes differ in magnitude, it searches
        ' forward for a sign change between I2 and I2+1; otherwise it searches backward.
        I2 = (IdSampleMax + IdSampleMin) / 2 - IdSampleMin
        If Math.Abs(Data(IFmax)) - Math.Abs(Data(I0)) <> 0 Then
            Do While (Data(I2) * Data(I2 + 1) > 0) And (I2 < ddId) And (I2 < Data.Count - 2)
                I2 = I2 + 1
            Loop
        Else
            Do While (Data(I2) * Data(I2 - 1) > 0) And (I2 > 1)
                I2 = I2 - 1
            Loop
        End If

        ' Data index I2 is sample IdSampleMin + I2 - 1, whose depth is (sample - 1)*PropVel; for
        ' example, IdSampleMin 31, I2 25 and PropVel 0.01 give 0.54.
        FindDepth = (IdSampleMin + I2 - 2) * PropVel

    End Function

    ''' <summary>
    ''' Returns the map size and a new copy of the filled cells at indices 1 to CampX*CampY, in the
    ''' same column-major layout, with index 0 unused.
    ''' </summary>
    Public Sub GetData(ByRef Camp_X As Integer, _
                       ByRef Camp_Y As Integer, _
                       ByRef ByteBuffer() As Byte)

        Dim Ic, Jc As Integer
        Dim MaxCampioni As Integer = CampX * CampY
        Camp_X = CampX
        Camp_Y = CampY
        ReDim ByteBuffer(MaxCampioni)
        Dim Camp As Integer = 0
        For Jc = 1 To CampX
            For Ic = 1 To CampY
                Camp += 1
                ByteBuffer(Camp) = MyBuffer(Camp)
            Next Ic
        Next Jc

    End Sub

    ''' <summary>
    ''' Reverse counts rows from the far end. For example, with CampY 8, Reverse turns IndexY 2 into
    ''' row 7, so column 3 reads cell 2*8+7 = 23; cells outside the filled area read as 0.
    ''' </summary>
    Public Function GetValue(Reverse As Boolean, _
                             IndexX As Integer, _
                             IndexY As Integer) As Byte

        Dim Riga As Integer

        Dim Colonna = IndexX
        If Reverse Then
            Riga = CampY - IndexY + 1
        Else
            Riga = IndexY
        End If

        GetValue = 0
        If (Colonna > 0) And (Colonna <= CampX) And (Riga > 0) And (Riga <= CampY) Then
            GetValue = MyBuffer(CLng((Colonna - 1) * CampY + Riga))
        End If

    End Function

    ''' <summary>
    ''' Uses the same addressing as GetValue; positions outside the filled area are ignored.
    ''' </summary>
    Public Sub SetValue(Reverse As Boolean, _
                        IndexX As Integer, _
                        IndexY As Integer, _
                        value As Byte)

        Dim Riga As Integer

        Dim Colonna As Integer = IndexX
        If Reverse Then
            Riga = CampY - IndexY + 1
        Else
            Riga = IndexY
        End If

        If (Colonna > 0) And (Colonna <= CampX) And (Riga > 0) And (Riga <= CampY) Then
            MyBuffer(CLng((Colonna - 1) * CampY + Riga)) = value
        End If

    End Sub

    ''' <summary>
    ''' Coordinates are rounded to the nearest cell. For example, TCoord 2.0 with XMin 1.0 and XCell
    ''' 0.05 gives column 21; a position outside the filled map changes nothing.
    ''' </summary>
    Public Sub ResetMap(ByVal TCoord As Single, ByVal LCoord As Single)
        ' Viene usato per il riposizionamento della matrice in aree
        ' che sono state acquisite successivamente al lancio del dataManager
        ' (in tal caso e' come se venissero acquisiti degli scan verso il basso)
        ' Set Value = 3 per avvisare che il dato non e' valido
        Dim IndexX As Integer = (TCoord - XMin) / XCell + 1
        Dim IndexY As Integer = (LCoord - YMin) / YCell + 1
        SetValue(False, IndexX, IndexY, 3)
    End Sub

End Class
