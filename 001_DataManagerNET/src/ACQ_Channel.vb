''' <summary>
''' Holds one radar channel's sweeps in a circular buffer and turns wheel-counter readings and
''' sample buffers into positioned, processed traces. ACQ_AddSweep is the acquisition entry:
''' ComputeX converts the wheel count into a grid position and a cell step, AddSweep fills one or
''' more buffer slots, ApplyStandardProcess filters, shifts, removes background and applies gain to
''' the newest sweep, and DiagnosticTest periodically checks the signal. Init must run before
''' InitMemory, and both before acquisition, because the sample spacing and array sizes they set are
''' read everywhere afterwards. Sweep ids count from 1 and map to slots by ((id-1) Mod
''' StoredSWeeps)+1, and the SelectedSweep and Sweep fields are scratch references that most methods
''' overwrite. GetData, GetLayer and GetSweepValue read value arrays out of the buffer, while
''' ProcessLine and the 2D routines rework stored sweeps in place.
''' </summary>
Class ACQ_Channel
    Private Const Calibration_Lenght As Integer = 2
    '*******************************MODULES OF DATA MANAGER*********************************
    '1) Datamanager: manage the acquisition, processing and saving of data in a project
    '   a) Init: set the project path, the channel string and error = vbLog or vbStop or vbDebug
    '   2) Create_:  create a new project
    '   3) Channel_Data: handle the data for a specific channels:
    '       a) Channel_Data_NewValue
    '       b) SynthType(ChannelCode): compute a synthetic sweep for a specific channel
    '       c) GetLayer(ChannelCode,ProcessCode,DataType,XMin,XMax,Depth,IndexOffset,Layer[]):compute a layer of the selected synthetic sweeps
    '       4) AcqChannelData: handle the acquisition phase    
    '   5) PrjChannelData: handle the processing phase
    '           a) LoadSings 
    '           b) ApplySigleStep ...

    'DataManager components
    Public Valid As Boolean = True
    ''' <summary>
    ''' Sticky channel status: ACQ_AddSweep copies the first nonzero diagnostic result here and
    ''' returns it on every later acquiring call.
    ''' </summary>
    Public Status As Integer = 0
    Public IdDAD As Integer = 0
    Public IdChannel As Integer = 0
    Public Freq_MHz As Integer = 600
    Public Polarization As String = "HH"
    ''' <summary>
    ''' Count of sweeps acquired so far, and therefore the id of the newest sweep; ids keep growing
    ''' past StoredSWeeps while buffer slots are reused.
    ''' </summary>
    Public CampX As Integer
    ''' <summary>
    ''' Samples per sweep; every per-sample array is dimensioned 0 To CampY and used from index 1,
    ''' leaving element 0 idle.
    ''' </summary>
    Public CampY As Integer = 512
    Public Range_ns As Single = 60
    Public PropVel As Single = MyVar.StandardPropVel
    ''' <summary>
    ''' Along-track spacing between stored sweeps; positions, window widths in sweeps and the
    ''' wheel-to-cell conversion all divide by it, so it must be nonzero before acquisition or
    ''' processing.
    ''' </summary>
    Public XCell As Single
    Public IdTX As Integer
    Public IdAntennaTx As Integer
    Public IdRX As Integer
    Public IdAntennaRX As Integer
    Public XTx As Single = 0.0
    Public YTx As Single = 0.0
    Public XRx As Single = 0.0
    Public YRx As Single = 0.0
    Public Directory As String
    Public Direction As String = "L"
    Public CurrentTimeStamp As Double = 0
    Public LastTimeStamp_StndProcess As Double = 0
    Public WheelStep As Single = 0.02
    Public MaxCountForWheelStep As Integer = 65536
    ''' <summary>
    ''' Wheel counts that make up one XCell; ComputeX divides raw counter deltas by it, and twice it
    ''' minus 8 bounds the band of small deltas forced to exactly one cell.
    ''' </summary>
    Public WheelXCellCounter As Integer = 0
    Public YCell As Single
    ''' <summary>
    ''' Position of sweep 1; sweep n sits at XOffset + (n-1)*XCell.
    ''' </summary>
    Public XOffset As Single
    Public YOffset As Single
    Public DBistatic As Single
    ''' <summary>
    ''' Seconds per sample, set by Init from Range_ns and CampY.
    ''' </summary>
    Public YTimeCell As Single
    Public Name As String
    ''' <summary>
    ''' ProgressX(1) holds the X of the newest processed sweep; channel 1 compares each new position
    ''' with it to decide whether acquisition advances.
    ''' </summary>
    Public ProgressX(0 To 4) As Single
    ''' <summary>
    ''' Position computed for the previous wheel reading; channel 1 sets GoingForward when the new
    ''' position exceeds it.
    ''' </summary>
    Public RealTimeX As Single
    Public FullProcessed As Boolean
    Private XMax As Single
    Private AD_Offset As Single
    Private TSoilSample As Single
    Public ProcessSettings As New ProcessSettings

    Private IdScan As Integer
    'Data
    Private LastSavedSweep As Integer = 0
    ''' <summary>
    ''' Capacity of the circular sweep buffer, fixed by InitMemory.
    ''' </summary>
    Public StoredSWeeps As Integer = 0
    ''' <summary>
    ''' Slots 1..StoredSWeeps hold sweeps; slot 0 is never allocated.
    ''' </summary>
    Public MySweeps() As ACQ_Sweep 'matrix of sweeps
    ''' <summary>
    ''' Sweep and SelectedSweep are shared scratch references that GetMySweeps and most methods
    ''' overwrite, so a value read from them is meaningful only right after the call that set it.
    ''' </summary>
    Private Sweep As ACQ_Sweep
    Private SelectedSweep As ACQ_Sweep
    Private MigrCounter As Integer
    Private StcCounter As Integer
    Private MigrSweep() As Single
    Private Value() As Single
    Private IdSWeep1 As Integer
    Private IdSweep2 As Integer
    ''' <summary>
    ''' Slot numbers of the sweeps picked by the range-reading GetData; InitMemory sizes it to
    ''' StoredSWeeps.
    ''' </summary>
    Private IndexSweeps() As Integer
    'Processing
    Private LastCampX As Integer
    Private MaxAcqSweep As Integer
    ''' <summary>
    ''' Sample index of the zero crossing found during calibration; sweeps are shifted up by it, and
    ''' it stays fixed once calibration ends.
    ''' </summary>
    Private IndexYOffset As Integer
    Private MyTrajectoryManager As TrajectoryManager
    Private CampStc2 As Integer = 0
    ''' <summary>
    ''' Number of sweeps passed through ApplyStandardProcess; the value 1 triggers array
    ''' initialisation, and values below ProcessSettings.CalibrationCamp mark the calibration phase.
    ''' </summary>
    Private StndProcessCounter As Integer = 0
    ''' <summary>
    ''' Background reference subtracted from each sweep; it is filled from the calibration average
    ''' and refreshed later at the update rate.
    ''' </summary>
    Private MeanSweep() As Single
    ''' <summary>
    ''' Running mean of migrated sweeps used by the ClearX routines.
    ''' </summary>
    Private MeanSweep2() As Single
    ''' <summary>
    ''' Per-sample gain curve applied by dynamic compensation; ApplyStandardProcess starts it at 1
    ''' and recomputes it from mean power.
    ''' </summary>
    Private STC() As Single
    Private STC2() As Single
    Private MeanPower() As Single
    Private MeanPower2() As Single

    'ReadSTCFromHD37Filr
    Private CampCalibration As Integer = 0

    Private EnabledMonitoring As Boolean
    Private MyScan As ACQ_Scan
    Public EnabledAcq As Boolean = True
    Public EnabledProcessing As Boolean = False
    Public ReViewPhase As Boolean = False 'Vero se una fase è da ripassare 
    Public Processed As Boolean = False

    '****************************************************************************************
    'GRoudProbingRadarFunctions
    '****************************************************************************************

    '*******************************************************************************
    'FILE GESTITI
    '
    '   MyProject.DBD:
    '       1) id di Channel
    '       2) Parametri acquisiioni: NØ di punti, frequenza di compionamento,
    '          Vmax sul cavo di acquisizione, modalità di acquisizione
    '       3) Risultati del pre-process
    '           a) Calibration.DBD: campioni da inviare temp.DBD in modalità automatica   
    '           b) STC_T0.DBD:
    '       4) Parametri specifici dell'acquisizione della campagna di acquisizione 
    '           corrente: campi immessi dall'operatore
    '           BisDir: tipo di DAD utilizzato: b.static o monostatico
    '           LExtraction: metri compresi tra la fine delle prove e l'inizio dello scan
    '           TSTimeCell
    '           CampXCell
    '           DAD_ID
    '           
    '       5) Percorso di acquisizione
    '       Lettura e salvataggio:
    '           a) selectDir
    '           b) check if there is a projectDBD
    '           c) refreshModules
    '       Nuovo Progetto e salvataggio
    '           a) InitProj
    '   MyProject.DBD
    '       1) Variabili globali
    '           a) Numero di DADs
    '           b) Numero di canali
    '           c) NCamp  
    '
    '   Channel_ID.DBD
    '       1)Id_Channel
    '       2)Tipo di DAD
    '       3)Difetto antenna
    '      
    '   Scan_IdScan_Idcannel.DBD
    '       1)Alle 00:00 la data di acquisizione
    '       2)Scan_start,Scan_end: suono traslato dal primo suono di ogni prova.
    '         Il primo suono ha ts=0, xs=0 e posizione del centro del DAD
    '         all'istante della partenza del carrello
    '       3)IdSwat_test: Numero di prove
    '       4)NSwat: Numero di soil che hanno collegato i suoni della prova
    '       5)Codici suono
    '       6)Codici soil in corrispondent soil nei quali è avvenuto il salto
    '        
    '       7)Suoni della prima soil che menziona il salto tra prove: 
    '******************************************************************************

    'Corrisponde ad un canale di un DAD 

    'acq_init
    'acq_reset
    'selct_right_sing  ->dovrà saltare il sweep
    '

    '
    Public Sub Init(ByVal ProjectPath As String, ByRef Scan As ACQ_Scan)
        ' Geometry and sample spacing are derived from the public fields, so CampY, Range_ns,
        ' PropVel, XCell, XOffset and the antenna coordinates must be set beforehand; InitMemory
        ' should follow, since each sweep is sized from YTimeCell and CampY.
        MyScan = Scan
        Directory = ProjectPath
        '*************************************
        'DEFINIZIONI STANDARD DEL CANALE
        DBistatic = Math.Sqrt((XTx - XRx) ^ 2 + (YTx - YRx) ^ 2) 'To save in the channel parameters!
        '*************************************
        'DEFINIZIONI STANDARD DELLE MATRICI
        YTimeCell = ((Range_ns / CampY)) * 10 ^ -9
        ' Depth per sample uses half the propagation distance because the pulse travels down and
        ' back.
        YCell = YTimeCell * PropVel / 2

        'DEFINIZIONI STANDARD DEI DATI ACQUISITI
        '*************************************
        ProgressX(1) = -10000000
        ' Clearing the count makes the next ACQ_AddSweep treat its reading as the first sweep and
        ' take its offsets from it.
        CampX = 0
        ' Work arrays are rebuilt at CampY+1 elements here, so a changed CampY takes effect only
        ' after Init runs again.
        ReDim MeanSweep(0 To CampY)
        ReDim MeanSweep2(0 To CampY)
        ReDim STC(0 To CampY)
        ReDim STC2(0 To CampY)
        ReDim Value(0 To CampY)
        ReDim MeanPower(0 To CampY)
        ReDim MeanPower2(0 To CampY)
        ReDim MigrSweep(0 To CampY)
        StcCounter = 0

        EnabledProcessing = ACQ_StoreModule.EnabledProcessing(IdChannel)
        Valid = True
        ' All progress markers start one cell before XOffset, so the first sweep, placed at
        ' XOffset, is seen as a step forward.
        ProgressX(1) = XOffset - XCell
        ProgressX(2) = XOffset - XCell
        ProgressX(3) = XOffset - XCell
        ProgressX(4) = XOffset - XCell
    End Sub

    '******************************************************************************
    '****************************FUNZIONI DI GESTONE DEL FILE**********************
    Public Sub ResetData()
        Dim i As Integer
        ' Acts only when sweeps exist; it releases every slot and shrinks the work arrays to one
        ' element, so Init and InitMemory must run again before further acquisition.
        If CampX > 0 Then
            If Sweep IsNot Nothing Then Sweep.ResetData()
            If SelectedSweep IsNot Nothing Then SelectedSweep.ResetData()
            For i = 1 To StoredSWeeps
                MySweeps(i).ResetData()
                MySweeps(i) = Nothing
            Next
            ReDim MySweeps(0 To 0)
            ReDim MeanSweep(0 To 0)
            ReDim MeanSweep2(0 To 0)
            ReDim STC(0 To 0)
            ReDim STC2(0 To 0)
            ReDim Value(0 To 0)
            ReDim MeanPower(0 To 0)
            ReDim MeanPower2(0 To 0)
            ReDim MigrSweep(0 To 0)
            ReDim IndexSweeps(0 To 0)
        End If
    End Sub
    ''' <summary>
    ''' Caps the counter at 1, so the next standard-process call counts 2: the one-time array
    ''' initialisation is skipped but the calibration branch runs again and re-estimates the zero
    ''' crossing and the reference; a counter of 0 stays 0.
    ''' </summary>
    Public Sub ResetCalibration()
        StndProcessCounter = Math.Min(StndProcessCounter, 1)
    End Sub

    Public Sub InitMemory(ByVal NumSweeps As Integer)
        Dim i As Integer
        ' Allocates slots 1..NumSweeps, each prepared with this channel's id, YTimeCell and CampY,
        ' so Init must already have run.
        StoredSWeeps = NumSweeps
        ReDim MySweeps(0 To StoredSWeeps)
        ReDim IndexSweeps(0 To StoredSWeeps)
        For i = 1 To StoredSWeeps
            MySweeps(i) = New ACQ_Sweep()
            MySweeps(i).Data_Init(IdChannel, YTimeCell, CampY)
        Next
    End Sub

    '******************************************************************************
    '*********************************ACQUISITION**********************************
    '******************************************************************************

    Public Sub SetTrajectoryManager(ByVal TrajectoryManager As TrajectoryManager)
        ' AddSweep reads the marker count from this manager, so it must be set before acquisition
        ' starts.
        MyTrajectoryManager = TrajectoryManager
    End Sub

    Public Sub Reset()
        ' Only the sweep count is cleared; buffer contents and processing counters keep their
        ' values.
        CampX = 0 'verifiche per effettuare il reset
    End Sub

    Public Sub AddSweep(ByRef ClockCounter As Integer, _
                        ByRef TimeStamp As Single, _
                        ByRef Code As Integer, _
                        ByRef WheelStepCounter As Integer, _
                        ByRef Xs As Single, ByRef J2Buffer() As Short)
        ' The caller must already have incremented CampX; the sweep goes to slot ((CampX-1) Mod
        ' StoredSWeeps)+1, so with 1000 slots sweep 1001 overwrites slot 1. A CampX of 0 would
        ' give slot 0, which is never allocated.
        Dim IndexS As Integer
        'Memory management
        IndexS = ((CampX - 1) Mod StoredSWeeps) + 1 'nel caso di ricoprimento dei sweep
        'Funzione per inserire i parametri di acquisizione
        MySweeps(IndexS).Data_NewValue(ClockCounter, TimeStamp, _
                                       Code, WheelStepCounter, _
                                       Xs, YOffset, _
                                       J2Buffer)
        ' Each slot records the absolute id, so readers can tell which sweep a reused slot
        ' currently holds.
        MySweeps(IndexS).IndexSWeep = CampX
        MySweeps(IndexS).MaxDepth = MyVar.MaxDepth
        ' Tags the sweep with the marker count at the moment of acquisition.
        MySweeps(IndexS).IdMarker = MyTrajectoryManager.NMarkers
        CurrentTimeStamp = TimeStamp
        LastTimeStamp_StndProcess = TimeStamp
    End Sub

    '******************************************************************************
    '***********************************GROUP DATA*********************************

    Public Function ACQ_GetLastSweep(ByVal DataType As Integer, _
                                     ByRef Code As Integer, _
                                     ByRef ClockCounter As Integer, _
                                     ByRef WheelStepCounter As Integer, _
                                     ByRef J2Buffer() As Short) As Integer
        ' Values come from SelectedSweep, which is whichever sweep the last lookup left there and
        ' not necessarily the newest one; J2Buffer is reallocated to CampY+1 entries, and the
        ' function returns 0.
        Dim i As Integer = 0
        Dim j As Integer
        If SelectedSweep IsNot Nothing Then
            Code = SelectedSweep.Code
            ClockCounter = SelectedSweep.ClockCounter
            WheelStepCounter = SelectedSweep.WheelCounter
            ReDim J2Buffer(0 To CampY)
            For j = 1 To CampY
                J2Buffer(j) = SelectedSweep.RawData(j)
            Next
        End If

        Return i
    End Function


    ''' <summary>
    ''' Maps an absolute sweep id to its buffer slot and hands back that slot's object. An id of
    ''' zero or less leaves Sweep untouched. Ids differing by StoredSWeeps share a slot, so an old
    ''' id yields whichever sweep last filled it.
    ''' </summary>
    Public Sub GetMySweeps(ByVal IdSweep As Integer, ByRef Sweep As ACQ_Sweep)
        Dim IndexS As Integer
        'Memory management
        If IdSweep > 0 Then
            IndexS = ((IdSweep - 1) Mod StoredSWeeps) + 1
            Sweep = MySweeps(IndexS)
        End If

    End Sub

    ''' <summary>
    ''' Reports the time stamp of SelectedSweep, which depends on the last lookup rather than on
    ''' CampX; with no sweeps it returns 0.
    ''' </summary>
    Public Function GetTimeStamp() As Double
        Dim TimeStamp As Double = 0
        If CampX > 0 Then
            TimeStamp = SelectedSweep.TimeStamp
        End If
        Return TimeStamp
    End Function

    ''' <summary>
    ''' Rejects ids beyond the newest sweep, or any id when nothing is stored; otherwise it selects
    ''' the sweep and lets it fill Value for DataType. Ids of zero or less pass the check and leave
    ''' SelectedSweep as it was.
    ''' </summary>
    Public Function GetSweepValue(ByVal DataType As Integer, ByVal IdSweep As Integer, ByVal IndexOffset As Integer, ByRef Value() As Single) As Boolean
        If CampX = 0 Or (IdSweep > CampX) Then
            Return False
        Else
            GetMySweeps(IdSweep, SelectedSweep)
            SelectedSweep.Data_GetArray(DataType, IndexOffset, Value)
            Return True
        End If

    End Function
    ''' <summary>
    ''' Flattens a block of sweeps and samples into Value, sweep by sweep from index 1: sweeps 5..7
    ''' with samples 10..19 give 30 values, with sweep 5 filling 1..10. Only DataType 2 (standard
    ''' processed) and 3 (migrated) are read; any other type returns the zero-filled array.
    ''' </summary>
    Public Sub GetData(ByVal DataType As Integer, _
           ByVal IdSweepMin As Integer, ByVal IdSweepMax As Integer, _
           ByVal IdSampleMin As Integer, ByVal IdSampleMax As Integer, _
           ByRef Value() As Single)
        Dim IdSweep As Integer
        Dim IndexS As Integer
        Dim IdSamp As Integer
        Dim N As Integer = (IdSweepMax - IdSweepMin + 1) * (IdSampleMax - IdSampleMin + 1)
        ReDim Value(0 To N)

        N = 0
        Select Case DataType
            Case 2 '*** Stnd Process ****
                For IdSweep = IdSweepMin To IdSweepMax
                    IndexS = ((IdSweep - 1) Mod StoredSWeeps) + 1
                    For IdSamp = IdSampleMin To IdSampleMax
                        N += 1
                        Value(N) = MySweeps(IndexS).StndProcessedData(IdSamp)
                    Next
                Next
            Case 3 '*** Migration ****
                For IdSweep = IdSweepMin To IdSweepMax
                    IndexS = ((IdSweep - 1) Mod StoredSWeeps) + 1
                    For IdSamp = IdSampleMin To IdSampleMax
                        N += 1
                        Value(N) = MySweeps(IndexS).MigratedData(IdSamp)
                    Next
                Next
        End Select

    End Sub


    ''' <summary>
    ''' Finds the stored sweep nearest X on the XOffset + (n-1)*XCell grid, with CInt rounding half
    ''' to even: XOffset 0, XCell 0.5 and X 1.2 give 2.4, then 2, then id 3. Positions past the end
    ''' clamp to the newest sweep, and X below XOffset returns False.
    ''' </summary>
    Public Function GetMySweepAtX(ByVal X As Single, ByRef Sweep As ACQ_Sweep) As Boolean
        Dim IdSWeep As Integer
        Dim IndexS As Integer
        If CampX > 0 Then
            If X < XOffset Then Return False
            IdSWeep = CInt((X - XOffset) / XCell) + 1
            IdSWeep = Math.Max(1, Math.Min(CampX, IdSWeep))
            IndexS = ((IdSWeep - 1) Mod StoredSWeeps) + 1
            Sweep = MySweeps(IndexS)
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Stamps Alfa on sweeps whose time stamp lies in [T1, T2). The static c is kept per instance
    ''' and moves to the last matching id, so later calls resume from there and expect intervals in
    ''' ascending time.
    ''' </summary>
    Public Sub SetAlfa(ByVal T1 As Double, ByVal T2 As Double, ByVal Alfa As Double)
        Static c As Integer = 1
        Dim i As Integer
        Dim IndexSweep As Integer
        For i = c To CampX
            IndexSweep = (((i - 1) Mod StoredSWeeps) + 1)
            'Rimuove il punto di ZeroCross. Bisogna fare salvare anche questo dalla 
            '*** And SU TS PROVEWHEELS***************
            If T1 <= MySweeps(IndexSweep).TimeStamp And T2 > MySweeps(IndexSweep).TimeStamp Then
                c = i 'settare un id per il prossimo settamento obh TimeStampo1
                MySweeps(IndexSweep).Alfa = Alfa
                MySweeps(IndexSweep).GeoDataValid = True
            End If
        Next
    End Sub
    '******************************************************************************
    '*********************************PRE-PROCESS**********************************
    '******************************************************************************

    Public Function GetCampXinThisInterval(ByRef XMin As Single, ByRef XMax As Single) As Integer
        ' Counts stored sweeps with X in [XMin, XMax), scanning slots in buffer order, and narrows
        ' the bounds in place: XMin becomes the X of the first match found and XMax that of the
        ' last. With no match, XMax is set to the incoming XMin.
        Dim MinCampX As Integer = 0
        Dim i As Integer
        Dim j As Integer
        Dim CampInThisInterval As Integer
        Dim XMaxOK As Single
        CampInThisInterval = 0

        j = Math.Min(CampX, StoredSWeeps)
        XMaxOK = XMin
        For i = 1 To j
            If MySweeps(i).X >= XMin And MySweeps(i).X < XMax Then
                CampInThisInterval += 1
                If CampInThisInterval = 1 Then XMin = MySweeps(i).X
                XMaxOK = MySweeps(i).X
            End If
        Next
        XMax = XMaxOK
        Return CampInThisInterval
    End Function

    ''' <summary>
    ''' Returns through XMin and XMax the X extent of sweeps time-stamped in [TimeStamp1,
    ''' TimeStamp2); with no such sweep they stay at 1e9 and -1e9. The result is True when any
    ''' stored sweep already lies at or after TimeStamp2.
    ''' </summary>
    Public Function GetInterval(ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, _
                                ByRef XMin As Single, ByRef XMax As Single) As Boolean
        Dim J As Integer
        Dim i As Integer

        J = Math.Min(CampX, StoredSWeeps)
        XMin = 10 ^ 9
        XMax = -XMin

        GetInterval = False
        For i = 1 To J
            If MySweeps(i).TimeStamp >= TimeStamp1 And MySweeps(i).TimeStamp < TimeStamp2 Then
                If MySweeps(i).X < XMin Then XMin = MySweeps(i).X
                If MySweeps(i).X > XMax Then XMax = MySweeps(i).X
            End If
            If MySweeps(i).TimeStamp >= TimeStamp2 Then GetInterval = True
        Next

    End Function

    ''' <summary>
    ''' Copies time stamps of sweeps in [TimeStamp1, TimeStamp2) into TimeStamp from index 1,
    ''' stopping after Camp entries; the caller must size the array, and Camp is not changed to the
    ''' number found.
    ''' </summary>
    Public Sub GetTimeStamp(ByVal TimeStamp1 As Double, ByVal TimeStamp2 As Double, _
                            ByRef Camp As Integer, ByRef TimeStamp() As Double)
        Dim J As Integer
        Dim i As Integer
        Dim Camp0 As Integer

        J = Math.Min(CampX, StoredSWeeps)
        Camp0 = 0
        For i = 1 To J
            If MySweeps(i).TimeStamp >= TimeStamp1 And MySweeps(i).TimeStamp < TimeStamp2 Then
                Camp0 += 1
                If Camp0 <= Camp Then
                    TimeStamp(Camp0) = MySweeps(i).TimeStamp
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Resizes both output arrays to Camp entries and, for each of Camp positions stepping XCell
    ''' from XMin, looks up the nearest sweep into the shared Sweep field.
    ''' </summary>
    Public Sub GetCoordsFromMarkers(ByVal XMin As Single, ByVal XMax As Single, ByVal Camp As Integer, ByRef IdMarker() As Integer, ByRef RangeFromMarker() As Single)
        Dim X As Single
        Dim i As Integer
        'Controllo
        ReDim IdMarker(0 To Camp)
        ReDim RangeFromMarker(0 To Camp)
        For i = 1 To Camp
            X = XMin + (i - 1) * XCell
            GetMySweepAtX(X, Sweep)
        Next

    End Sub
    '******************************************************************************
    '******************************************************************************
    '*************FUNZIONI SPECIALIZZATE PER IL RILEVAMENTO DELLA GEOMETRIA********
    Public Sub SetUTM(ByVal IndexSweep As Integer, ByVal Xutm As Double, ByVal Yutm As Double)
        ' IndexSweep is used directly as a slot number, without the id-to-slot mapping, so it must
        ' lie in 1..StoredSWeeps.
        MySweeps(IndexSweep).XUtm = Xutm
        MySweeps(IndexSweep).YUtm = Yutm
        MySweeps(IndexSweep).GeoDataValid = True
    End Sub


    '*************FUNZIONI SPECIALIZZATE PER L'ELABORAZIONE A 3D*******************
    '******************************************************************************
    '********************************SingleChannelFunctions************************

    Public Function GetData(ByVal SynthType As Integer, _
                             ByVal DataType As Integer, _
                             ByRef XMin As Single, ByRef XMax As Single, _
                             ByVal DepthMin As Single, ByVal DepthMax As Single, _
                             ByRef Camp_X As Integer, _
                             ByRef CampDepth As Integer, _
                             ByVal IndexOffset As Integer, _
                             ByRef Depth() As Single, _
                             ByRef Value() As Single) As Integer

        ' Returns -1 once diagnostics have cleared Valid, and 0 otherwise. Only SynthType 0 builds
        ' output: sweeps up to half a cell outside [XMin, XMax) are selected, depths are clipped
        ' to 0..CampY*YCell and turned into sample indices, and Value is laid out sweep by sweep
        ' from index 1. For other types Camp_X stays 0 and XMax is set equal to XMin.
        Dim IdSWeep As Integer
        Dim Y As Integer
        Dim Camp0 As Integer
        Dim Y1 As Single
        Dim Y2 As Single

        Dim IndexXStart As Integer
        Dim IndexXEnd As Integer
        Dim IndexY1 As Integer
        Dim IndexY2 As Integer
        Dim i As Integer

        If Not Valid Then
            Return -1
        End If


        Camp_X = 0 'Number of X-sweep in the data
        Dim XMin0 As Single = 1000000000
        Dim XMax0 As Single = -XMin0
        If SynthType = 0 Then
            Y1 = Math.Max(0, DepthMin)
            Y2 = Math.Min(CampY * YCell, DepthMax)

            IndexXStart = Math.Min(CampX, StoredSWeeps)

            For IdSWeep = 1 To IndexXStart
                ' Half-cell margins catch sweeps whose grid X falls just outside the requested
                ' bounds.
                If MySweeps(IdSWeep).X >= XMin - XCell / 2 And MySweeps(IdSWeep).X < XMax + XCell / 2 Then
                    Camp_X += 1
                    If MySweeps(IdSWeep).X > XMax0 Then
                        XMax0 = MySweeps(IdSWeep).X
                    End If
                    If MySweeps(IdSWeep).X < XMin0 Then
                        XMin0 = MySweeps(IdSWeep).X
                    End If
                    ' IndexSweeps holds at most StoredSWeeps entries, matching the scan limit
                    ' above.
                    IndexSweeps(Camp_X) = IdSWeep
                End If
            Next
            ' Depth to sample index: 0 to 0.5 with YCell 0.1 gives indices 1 and 6, so CampDepth
            ' is 6 and Depth holds 0, 0.1, up to 0.5.
            IndexY1 = (Y1 / YCell) + 1
            IndexY2 = (Y2 / YCell) + 1
            CampDepth = IndexY2 - IndexY1 + 1
            ReDim Depth(0 To CampDepth)
            ReDim Value(0 To Camp_X * CampDepth)
            For i = 1 To CampDepth
                Depth(i) = Y1 + (i - 1) * YCell
            Next
            Camp0 = 0
            For IdSWeep = 1 To Camp_X
                For Y = IndexY1 To IndexY2
                    Camp0 += 1
                    Value(Camp0) = MySweeps(IndexSweeps(IdSWeep)).Data_GetValue(DataType, Y)
                Next
            Next

        End If
        ' The bounds are replaced by the actual X extent of the selected sweeps.
        If Camp_X > 0 Then
            XMin = XMin0
            XMax = XMax0
        Else
            XMax = XMin
        End If

        Return 0
    End Function


    ''' <summary>
    ''' Fills Camp_X entries of a caller-sized Value, from IndexOffset+1, with one value per XCell
    ''' step from XMin: SynthType 0 takes the sample at mid-depth, 1 the maximum and 2 the mean
    ''' between DepthMin and DepthMax. Positions before XOffset get MyVar.NullValue, positions past
    ''' the newest sweep repeat it, and other types leave entries untouched. Returns -1 when Valid
    ''' is False.
    ''' </summary>
    Public Function GetLayer(ByVal SynthType As Integer, _
                                   ByVal DataType As Integer, _
                                    ByVal XMin As Single, ByVal XMax As Single, _
                                    ByVal DepthMin As Single, ByVal DepthMax As Single, _
                                    ByVal Camp_X As Integer, _
                                    ByVal IndexOffset As Integer, _
                                    ByRef Value() As Single) As Integer

        'messaggio che indica che la funzione di calcolo layer è occupata
        'DATA STORE
        Static X As Single
        ' Static locals keep their last values between calls, so concurrent calls on one instance
        ' would share them.
        Static N As Integer
        Static Y As Integer
        Static CurrentSweep As ACQ_Sweep

        If Not Valid Then
            Return -1
        End If


        ' Mid-depth sample index: depths 0.2 to 0.4 with YCell 0.1 give 0.3/0.1 + 1 = 4.
        Y = (DepthMin + DepthMax) / 2 / YCell + 1
        With Me
            For N = 1 To Camp_X
                X = XMin + (N - 1) * XCell
                If GetMySweepAtX(X, CurrentSweep) Then
                    Select Case SynthType
                        Case 0
                            Value(N + IndexOffset) = CurrentSweep.Data_GetValue(DataType, Y)
                        Case 1
                            Value(N + IndexOffset) = CurrentSweep.Data_GetValueMax(DataType, DepthMin, DepthMax)
                        Case 2
                            Value(N + IndexOffset) = CurrentSweep.Data_GetValueMean(DataType, DepthMin, DepthMax)
                    End Select
                Else
                    Value(N + IndexOffset) = MyVar.NullValue
                End If
            Next
        End With

        Return 0
    End Function


    '*******************************************************************
    'FUnzioni di processamento
    Public Sub ProcessLine(ByVal Command As String)
        ' Runs one offline processing step over the stored sweeps, chosen by a case-insensitive
        ' prefix of Command; unknown commands do nothing. Most steps rewrite DataType 2 in place,
        ' so the order in which commands are issued determines the result.
        Dim I As Integer
        Dim FreqMin As Single
        Dim FreqMax As Single
        If UCase(Mid(Command, 1, 12)) = "FILTER_FIR_Y" Then
            FreqMin = ProcessSettings.FirYFreqMin
            FreqMax = ProcessSettings.FirYFreqMax
            For I = 1 To Math.Min(CampX, StoredSWeeps)
                ' Each sweep is prepared for processing right before the filter, the same pairing
                ' ApplyStandardProcess uses.
                MySweeps(I).Process_Init(2)
                MySweeps(I).Process_FIR(FreqMin, _
                                        FreqMax, _
                                        True)
            Next
        ElseIf UCase(Mid(Command, 1, 11)) = "SOIL_SAMPLE" Then
            For I = 1 To CampY
                MeanSweep(I) = 0
            Next
            For I = 1 To Math.Min(CampX, StoredSWeeps)
                MySweeps(I).Data_GetAverageArray(2, I, MeanSweep)
            Next
            ' ZeroCross writes the crossing sample into IndexYOffset; the mean and every sweep are
            ' then shifted up by it, so that sample lands at index 1.
            ZeroCross(IndexYOffset, CampY, MeanSweep(1))
            For I = IndexYOffset To CampY
                MeanSweep(I - IndexYOffset + 1) = MeanSweep(I)
            Next
            For I = 1 To Math.Min(CampX, StoredSWeeps)
                MySweeps(I).Process_ShiftUp(IndexYOffset, True)
            Next

        ElseIf UCase(Mid(Command, 1, 7)) = "CLEAR_X" Then
            For I = 1 To CampY
                MeanSweep(I) = 0
            Next
            For I = 1 To Math.Min(CampX, StoredSWeeps)
                MySweeps(I).Data_GetAverageArray(2, I, MeanSweep)
            Next
            For I = 1 To Math.Min(CampX, StoredSWeeps)
                MySweeps(I).Process_BackGroundRemoval(2, MeanSweep, True)
            Next
        ElseIf UCase(Mid(Command, 1, 7)) = "STC_LIN" Then
            ' Both STC commands rebuild the gain curve from ids 1..CampX before applying it to
            ' every stored sweep.
            ComputeSTCLin(1, CampX, STC)
            For I = 1 To Math.Min(CampX, StoredSWeeps)
                MySweeps(I).Process_DynamicCompensation(2, STC, True)
            Next
        ElseIf UCase(Mid(Command, 1, 10)) = "STC_SMOOTH" Then
            ComputeSTCSmooth(1, CampX, STC)
            For I = 1 To Math.Min(CampX, StoredSWeeps)
                MySweeps(I).Process_DynamicCompensation(2, STC, True)
            Next
        ElseIf UCase(Mid(Command, 1, 12)) = "MIGRATION_TD" Then
            ' The migration mask is prepared once, before every sweep id from 1 to CampX is
            ' migrated.
            ComputeMask(256, 1, CampY, 0, MyVar.StandardPropVel, 0.01, YCell, YTimeCell, 0, 0, 0, 0)
            For I = 1 To CampX
                ComputeMigration2D(True, I)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Accumulates mean power over the given id range, passing the running sweep count to
    ''' MeanPowerArray, derives a linear gain curve and scales it down by 1000. Arrays reach the
    ''' native routines through their element 1 passed by reference, so the kernel works on indices
    ''' 1..CampY.
    ''' </summary>
    Private Sub ComputeSTCLin(ByVal IdSWeep1 As Integer, ByVal IdSWeep2 As Integer, ByRef stc() As Single)
        Dim Camp As Integer
        Dim i As Integer
        Camp = 0
        For i = IdSWeep1 To IdSWeep2
            GetMySweeps(i, SelectedSweep)
            SelectedSweep.Data_GetArray(2, 0, Value)
            Camp += 1
            MeanPowerArray(Camp, CampY, Value(1), MeanPower(1))
        Next
        StcLinCoeff(CampY, 1, YCell, MeanPower(1), stc(1))
        For i = 1 To CampY
            stc(i) = stc(i) / 1000
        Next
    End Sub
    ''' <summary>
    ''' Same accumulation as ComputeSTCLin, but starting from a zeroed MeanPower and producing a
    ''' smoothed gain curve with no rescaling.
    ''' </summary>
    Private Sub ComputeSTCSmooth(ByVal IdSWeep1 As Integer, ByVal IdSWeep2 As Integer, ByRef stc() As Single)
        Dim Camp As Integer
        Dim i As Integer
        Camp = 0
        'Int=1 no TopStc
        For i = 1 To CampY
            MeanPower(i) = 0
        Next
        For i = IdSWeep1 To IdSWeep2
            GetMySweeps(i, SelectedSweep)
            SelectedSweep.Data_GetArray(2, 0, Value)
            Camp += 1
            MeanPowerArray(Camp, CampY, Value(1), MeanPower(1))
        Next
        StcSmoothCoeff(CampY, 1, MeanPower(1), stc(1))
    End Sub

    ''' <summary>
    ''' Migrates one sweep by summing contributions from neighbours within ProcessSettings.Wnd_Migr;
    ''' static locals persist per instance between calls. When disabled, the standard processed data
    ''' is copied into MigratedData unchanged.
    ''' </summary>
    Public Sub ComputeMigration2D(ByVal Enabled As Boolean, ByVal IdSWeep As Integer)
        Static N As Integer
        Static NSweepStart As Integer
        Static NSweepEnd As Integer
        Static IdS As Integer
        Static IdY As Integer
        Static NSweeps As Integer
        Static DX As Single
        Static LastTs As Single
        Static IdStart As Integer
        Static IdEnd As Integer
        Static W As Single
        GetMySweeps(IdSWeep, SelectedSweep)
        With SelectedSweep

            If Enabled Then
                ' Half-window in sweeps: Wnd_Migr 1.0 with XCell 0.02 gives 25, so sweep 100 of
                ' 200 uses ids 75 to 125, clamped to 1..CampX.
                N = ProcessSettings.Wnd_Migr / XCell / 2
                NSweepStart = Math.Max(1, IdSWeep - N)
                NSweepEnd = Math.Min(CampX, IdSWeep + N)
                NSweeps = 1
                LastTs = SelectedSweep.X
                ' The sweep's own processed data seeds the accumulator MigrSweep.
                SelectedSweep.Data_GetArray(2, 0, MigrSweep)
                IdStart = 1
                ' Only samples down to MyVar.MaxDepth are migrated.
                IdEnd = Math.Min(MyVar.MaxDepth / YCell + 1, CampY)
                ' The loop stops one short of NSweepEnd and includes the sweep itself at DX 0;
                ' each step adds one neighbour's processed data, offset by its X distance.
                For IdS = NSweepStart To NSweepEnd - 1
                    NSweeps += 1
                    GetMySweeps(IdS, Sweep)
                    DX = LastTs - Sweep.X
                    MigrationTDStep(CampY, IdStart, IdEnd, DX, Sweep.StndProcessedData(1), MigrSweep(1))
                Next
                ' Normalises by the square root of the count: ids 75..124 make NSweeps 51 and W
                ' about 0.14.
                W = 1 / Math.Sqrt(Math.Max(NSweeps, 1))
                CopyArray(CampY, W, MigrSweep(1), .MigratedData(1))
                For IdY = 1 To IdEnd
                    ' Migrated amplitudes are clipped to plus or minus 9.9 within the migrated
                    ' depth.
                    If .MigratedData(IdY) > 9.9 Then
                        .MigratedData(IdY) = 9.9
                    ElseIf .MigratedData(IdY) < -9.9 Then
                        .MigratedData(IdY) = -9.9
                    End If
                Next
                'clear the depth lower than 60 us
                For IdY = IdEnd To CampY
                    ' Samples from IdEnd down are zeroed, so nothing below MaxDepth survives.
                    .MigratedData(IdY) = 0
                Next
            Else
                .Data_GetArray(2, 0, .MigratedData)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Removes the along-track background from MigratedData using a mean over the last WndClearX
    ''' sweeps, updated incrementally. Static initialisers run on the first call per instance, so
    ''' ProcessSettings and XCell must be final by then.
    ''' </summary>
    Public Sub ComputeClearX2D_New(ByVal Enabled As Boolean, ByVal IdSWeep As Integer)
        Static WndClearX As Integer = ProcessSettings.Wnd_ClearX / XCell 'Integer 
        Static X_Step_Update_ClearX As Integer = ProcessSettings.X_Step_Update_ClearX / XCell - 1 'INt, update MeanSweep2 
        Static NewDim As Boolean = True
        Static MigrSw() As ACQ_Sweep
        Static CampWndClearX As Integer = 0
        Dim Camp As Integer
        Dim i As Integer
        Static OldWeight As Single = 0
        Static NewWeight As Single = 1
        'calcola mean sweep e salva num di sweeps, clean Y\X
        'temp.Xcell campionamento dello sweep in x
        If NewDim And Enabled Then
            ' The ring buffer of WndClearX migrated copies is allocated once, on the first enabled
            ' call.
            ReDim MigrSw(0 To WndClearX)
            For i = 1 To WndClearX
                MigrSw(i) = New ACQ_Sweep()
                MigrSw(i).IndexSWeep = 0
                ReDim MigrSw(i).MigratedData(0 To CampY)
            Next
            NewDim = False
        End If
        If Enabled Then
            CampWndClearX += 1
            GetMySweeps(IdSWeep, SelectedSweep)

            'Update Backscatter with new sweep in x
            'Buffer sweeps circolari
            i = CampWndClearX Mod WndClearX + 1
            ' Ring slots cycle 2, 3, up to WndClearX, then 1; with WndClearX 3 the fourth sweep
            ' lands in slot 2, replacing the first. While the window fills, the mean is cumulative
            ' (weights 1/n and (n-1)/n); afterwards the oldest sweep's share is swapped for the
            ' newest, with NewWeight staying at 1/WndClearX.
            If CampWndClearX <= WndClearX Then 'inserimento del nuovo sweep nella mediazione
                NewWeight = 1 / CampWndClearX
                OldWeight = (CampWndClearX - 1) / CampWndClearX
                MigrSw(i).IndexSWeep = IdSWeep
                For Camp = 1 To CampY
                    MeanSweep2(Camp) = OldWeight * MeanSweep2(Camp) + NewWeight * SelectedSweep.MigratedData(Camp)
                Next
            Else 'Aggiunta del nuovo sweep e rimozione del vecchio sweep all'interno della mediazione
                For Camp = 1 To CampY
                    MeanSweep2(Camp) = MeanSweep2(Camp) + (SelectedSweep.MigratedData(Camp) - MigrSw(i).MigratedData(Camp)) * NewWeight
                Next
            End If
            MigrSw(i).IndexSWeep = IdSWeep
            ' The stored copy is taken before background removal, so the window averages
            ' uncorrected data.
            CopyArray(CampY, 1.0F, SelectedSweep.MigratedData(1), MigrSw(i).MigratedData(1))
            ' Background removal works on the sweep's own MigratedData against the updated mean.
            BCKGRemoval(CampY, SelectedSweep.MigratedData(1), MeanSweep2(1))
        End If
    End Sub

    ''' <summary>
    ''' Stores each migrated sweep in ring slot (IdSWeep Mod WndClearX)+1 and rebuilds MeanSweep2
    ''' from all occupied slots only while the window is filling or every X_Step_Update_ClearX ids,
    ''' reusing the last mean between rebuilds.
    ''' </summary>
    Public Sub ComputeClearX2D(ByVal Enabled As Boolean, ByVal IdSWeep As Integer)
        Static WndClearX As Integer = ProcessSettings.Wnd_ClearX / XCell 'Integer 
        Static X_Step_Update_ClearX As Integer = ProcessSettings.X_Step_Update_ClearX / XCell - 1 'INt, update MeanSweep2 
        Static NewDim As Boolean = True
        Static MigrSw() As ACQ_Sweep
        Dim CampWndClearX As Integer
        Dim Camp As Integer
        Dim i As Integer
        'calcola mean sweep e salva num di sweeps, clean Y\X
        'temp.Xcell campionamento dello sweep in x
        If NewDim And Enabled Then
            ReDim MigrSw(0 To WndClearX)
            For i = 1 To WndClearX
                MigrSw(i) = New ACQ_Sweep()
                MigrSw(i).IndexSWeep = 0
                ReDim MigrSw(i).MigratedData(0 To CampY)
            Next
            NewDim = False
        End If
        If Enabled Then
            GetMySweeps(IdSWeep, SelectedSweep)
            'Update Backscatter with new sweep in x
            'Buffer sweeps circolari
            i = (IdSWeep Mod WndClearX) + 1

            MigrSw(i).IndexSWeep = IdSWeep
            CopyArray(CampY, 1.0F, SelectedSweep.MigratedData(1), MigrSw(i).MigratedData(1))
            ' Or does not short-circuit, so the Mod runs on every call, and an update step that
            ' rounds to zero raises a division-by-zero error. Wnd_ClearX 2 and
            ' X_Step_Update_ClearX 0.2 with XCell 0.02 give a 100-slot window rebuilt every 9 ids.
            If IdSWeep < WndClearX Or ((IdSWeep Mod X_Step_Update_ClearX) = 0) Then 'Boolean condition True --> Modify MeanSweep2
                CampWndClearX = 0 'Sweep number between WndClearX and TimeStamp
                For Camp = 1 To WndClearX
                    'Read sweeps stored in MyGing and compute the mean
                    If MigrSw(Camp).IndexSWeep > 0 Then
                        CampWndClearX += 1
                        MeanArray(CampWndClearX, CampY, MigrSw(Camp).MigratedData(1), MeanSweep2(1))
                    End If
                Next
            End If
            BCKGRemoval(CampY, SelectedSweep.MigratedData(1), MeanSweep2(1))
        End If
    End Sub

    ''' <summary>
    ''' Averages migrated data along track over WindowX and writes the result into the sweep
    ''' WndFilterY ids behind the current one, so output lags by half the window. WindowX is read
    ''' only on the first enabled call, which sizes the static ring buffer.
    ''' </summary>
    Public Sub LowPassFilterX(ByVal Enabled As Boolean, ByVal WindowX As Single, ByVal IdSWeep As Integer)
        Static WndFilterX As Integer = 0
        Static WndFilterY As Integer = 0
        Static FilterX As ACQ_Sweep()
        Dim CampFilterX As Integer
        Dim Camp As Integer
        Dim IdSW As Integer
        Dim IndexSw As Integer
        If Enabled Then
            'Filter
            If WndFilterX = 0 Then
                ' Window in sweeps: WindowX 0.2 with XCell 0.02 gives 10, and a lag of 5.
                WndFilterX = WindowX / XCell
                WndFilterY = WndFilterX / 2
                ReDim FilterX(0 To WndFilterX)
                For Camp = 1 To WndFilterX
                    FilterX(Camp) = New ACQ_Sweep()
                    ReDim FilterX(Camp).MigratedData(0 To CampY)
                    For IndexSw = 1 To CampY
                        FilterX(Camp).MigratedData(Camp) = 0
                        FilterX(Camp).Valid = False
                    Next
                Next
            End If
            GetMySweeps(IdSWeep, SelectedSweep)
            ' The current sweep goes to ring slot ((IdSWeep-1) Mod WndFilterX)+1.
            IdSW = (IdSWeep - 1) Mod WndFilterX + 1
            For IndexSw = 1 To CampY
                FilterX(IdSW).MigratedData(IndexSw) = SelectedSweep.MigratedData(IndexSw)
                FilterX(IdSW).Valid = True
            Next
            ' For early ids where IdSWeep - WndFilterY is zero or less, GetMySweeps leaves
            ' SelectedSweep on the current sweep, so the average is written there instead.
            GetMySweeps(IdSWeep - WndFilterY, SelectedSweep)
            CampFilterX = 0
            For Camp = 1 To WndFilterX
                If FilterX(Camp).Valid Then
                    CampFilterX += 1
                    MeanArray(CampFilterX, CampY, FilterX(Camp).MigratedData(1), SelectedSweep.MigratedData(1))
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Applies a second gain curve to DataType 3 of the given sweep, derived from mean power
    ''' gathered over the migrated data of successive sweeps. Static initialisers run once per
    ''' instance, using CampY, YCell and MyVar.MaxDepth as they are at the first call.
    ''' </summary>
    Public Sub ExeSTC2(ByRef SelectedSweep As ACQ_Sweep)
        Static STCIdSWeep1 As Integer = 0
        Static StcInfluenceCampY As Integer = System.Math.Min(MyVar.MaxDepth / YCell + 1, CampY) 'lunghezza dell'isola
        Static StcMeanSweep() As Single = New Single(CampY) {}
        Dim StcCampYOffset As Integer

        Dim Values() As Single
        Dim StcRawSweep() As Single

        Dim SweepThreshold() As Single

        Dim SweepMean() As Single
        ReDim Values(0 To CampY)
        ReDim SweepThreshold(0 To CampY)
        ReDim StcRawSweep(0 To CampY)
        ReDim SweepMean(0 To CampY)
        ' Starts once EnabledSTC2 is on and sample 3 of the migrated data is clearly nonzero;
        ' after two accepted sweeps the counter exceeds 1 and the amplitude check is no longer
        ' required.
        If ProcessSettings.EnabledSTC2 AndAlso _
            (Math.Abs(SelectedSweep.MigratedData(3)) > 0.0001 Or _
            STCIdSWeep1 > 1) Then
            ' The count handed to MeanPowerArray stops growing at 1000.
            STCIdSWeep1 = Math.Min(STCIdSWeep1 + 1, 1000)
            SelectedSweep.Data_GetArray(3, 1, Values)
            ' Power is averaged only over samples down to MaxDepth; StcSmooth2 then derives STC2
            ' over all CampY samples.
            MeanPowerArray(STCIdSWeep1, StcInfluenceCampY, Values(1), StcMeanSweep(1))
            StcSmooth2(CampY, StcMeanSweep(1), STC2(1))

            SelectedSweep.Process_DynamicCompensation(3, STC2, True)

            ' Samples deeper than the influence range are zeroed after compensation.
            For StcCampYOffset = StcInfluenceCampY + 1 To CampY
                SelectedSweep.MigratedData(StcCampYOffset) = 0
            Next
        End If
    End Sub


    '******************************************************************************
    '*************FUNZIONI SPECIALIZZATE PER LO SCAN********************************
    Private Function DiagnosticTest() As Integer
        ' Static scratch sweeps, loop counter and thresholds persist per instance. A check runs
        ' only every MyVar.DiagnosticLoop calls; in between, the function returns the status found
        ' by the last check.
        Static RawSweep0 As ACQ_Sweep = New ACQ_Sweep()
        Static RawSweep1 As ACQ_Sweep = New ACQ_Sweep()
        Static TestStatus As Integer = 0
        Static Loop0 As Integer = 0
        Static Threshold As Single = -1
        Static Threshold2 As Single = 0 'livello di attenuazione massima 
        Dim i As Integer
        Loop0 += 1
        Try
            'DIRECT WAVE THRESHOLD
            If Threshold < 0 Then
                ' Thresholds are derived once, from the frequency and the antenna separation; the
                ' second is 20% of the first.
                Threshold = MyVar.ComputeAmplitudeThreshold(Freq_MHz, DBistatic)
                Threshold2 = Threshold * 0.2
            End If
            If Loop0 = MyVar.DiagnosticLoop Then
                Loop0 = 0
                ' Compares the newest sweep with the one DiagnosticLoop-1 ids earlier; if that id
                ' is zero or less, Sweep keeps its previous reference, and a missing sweep ends in
                ' the Catch as Error_Data.
                GetMySweeps(CampX, SelectedSweep)
                'DE, Std, VnaSpecials, Drift
                GetMySweeps(CampX - MyVar.DiagnosticLoop + 1, Sweep)
                ' Both sweeps are loaded into the static scratch sweeps and filtered there with
                ' the acquisition FIR band.
                RawSweep0.Data_Init_From_Sweep(SelectedSweep)
                RawSweep0.Process_Init(2)
                RawSweep0.Process_ClearY(True)
                RawSweep0.Process_FIR(ProcessSettings.FirYFreqMin, _
                                      ProcessSettings.FirYFreqMax, True)
                RawSweep1.Data_Init_From_Sweep(Sweep)
                RawSweep1.Process_Init(2)
                RawSweep1.Process_ClearY(True)
                RawSweep1.Process_FIR(ProcessSettings.FirYFreqMin, _
                                      ProcessSettings.FirYFreqMax, True)
                TestStatus = Error_Data
                Dim POverThreshold As Boolean = False
                Dim NLessThreshold2 As Boolean = False
                Dim NOverThreshold As Boolean = False
                Dim PLessThreshold2 As Boolean = False
                With RawSweep0
                    ' The signal passes when the first half of the samples shows a strong swing
                    ' one way and a moderate swing the other: with Threshold 100, a peak of 150
                    ' with a trough below -20 passes, while a peak of 150 with nothing below -20
                    ' fails unless a trough under -100 pairs with a peak over 20.
                    For i = 1 To CampY / 2
                        If .StndProcessedData(i) > Threshold Then POverThreshold = True
                        If .StndProcessedData(i) < -Threshold2 Then NLessThreshold2 = True
                        If .StndProcessedData(i) < -Threshold Then NOverThreshold = True
                        If .StndProcessedData(i) > Threshold2 Then PLessThreshold2 = True
                    Next
                End With
                If (POverThreshold And NLessThreshold2) Or (NOverThreshold And PLessThreshold2) Then
                    TestStatus = NO_Error
                End If
                Dim IdChan As Integer = IdChannel
                ' The earlier sweep gets the same test only when the newest one failed.
                If TestStatus = Error_Data Then
                    'controllo sul secondo sweep
                    POverThreshold = False
                    NLessThreshold2 = False
                    NOverThreshold = False
                    PLessThreshold2 = False
                    With RawSweep1
                        For i = 1 To CampY / 2
                            If .StndProcessedData(i) > Threshold Then POverThreshold = True
                            If .StndProcessedData(i) < -Threshold2 Then NLessThreshold2 = True
                            If .StndProcessedData(i) < -Threshold Then NOverThreshold = True
                            If .StndProcessedData(i) > Threshold2 Then PLessThreshold2 = True
                        Next
                    End With
                    If (POverThreshold And NLessThreshold2) Or (NOverThreshold And PLessThreshold2) Then TestStatus = NO_Error
                End If

                ' *************************************
                If TestStatus = NO_Error Then
                    ' Time stamps differing by less than 1e-5 give Error_TimeStamp, and wheel
                    ' counters differing by less than 1 give Error_WheelCounter.
                    If Math.Abs(SelectedSweep.TimeStamp - Sweep.TimeStamp) < 0.00001 Then
                        TestStatus = Error_TimeStamp
                    End If
                End If

                ' *************************************
                If TestStatus = NO_Error Then
                    If Math.Abs(SelectedSweep.WheelCounter - Sweep.WheelCounter) < 1 Then
                        TestStatus = Error_WheelCounter
                    End If
                End If
            End If
            DiagnosticTest = TestStatus
        Catch
            ' Any exception during the check is reported as a data error.
            DiagnosticTest = Error_Data
        End Try
        ' A positive status clears Valid, making GetData and GetLayer return -1 from then on.
        If DiagnosticTest > 0 Then Valid = False
    End Function

    ''' <summary>
    ''' Main acquisition entry for one reading. Returns 0 when the reading does not advance
    ''' acquisition, and otherwise the channel's sticky Status.
    ''' </summary>
    Public Function ACQ_AddSweep(ByVal ClockCounter As Integer, _
                                 ByVal TimeStamp As Single, _
                                 ByVal Code As Integer, _
                                 ByVal WheelStepCounterRaw As Integer, _
                                 ByVal WheelStepCounter As Integer, _
                                 ByRef XsBaricentro As Single, _
                                 ByVal J2Buffer() As Short) As Integer
        Static Camp As Integer = 0
        Dim i As Integer
        Dim Xs As Single
        Dim XsSweep As Single
        Dim MultiSweepXCell As Integer

        Dim ClockOffsetPerSweep As Integer 'similarly in the channel we compute the initial time and the clock period
        Dim ClockOffset As Integer 'similarly in the channel we compute the initial time and the clock period
        Dim TimeStampOffsetPerSweep As Double 'similarly in the channel we compute the initial time and the clock period
        Dim TimeStampOffset As Double 'similarly in the channel we compute the initial time and the clock period
        Dim WheelCounterOffset As Integer 'similarly in the channel we compute the initial time and the clock period
        Dim WheelCounterOffsetPerSweep As Integer 'similarly in the channel we compute the initial time and the clock period
        Camp += 1 'counter of sweeps
        Dim MyCode As Integer
        Dim StatusSweep As Integer = 0  'x, y value
        ' ComputeX turns the wheel count into a position Xs and a number of whole cells advanced.
        ComputeX(WheelStepCounter, Xs, MultiSweepXCell)
        ' Only channel 1 updates the shared scan flags, and other channels read the values it last
        ' set. Acquisition advances when Xs passes the last processed position by more than half a
        ' cell and exceeds the previous reading.
        If IdChannel = 1 Then
            MyScan.DataAcquiring = (Xs > (ProgressX(1) + XCell / 2))
            MyScan.GoingForward = Xs > RealTimeX
        End If
        RealTimeX = Xs
        If MyScan.DataAcquiring And MyScan.GoingForward Then
            ' The first sweep takes the raw readings as its base, with zero increments.
            If CampX = 0 Then 'Initialization of first sweep
                ClockOffset = ClockCounter
                WheelCounterOffset = WheelStepCounterRaw
                TimeStampOffset = TimeStamp
                ClockOffsetPerSweep = 0
                TimeStampOffsetPerSweep = 0
                WheelCounterOffsetPerSweep = 0
            ElseIf MultiSweepXCell > 0 Then
                GetMySweeps(CampX, SelectedSweep)
                ClockOffset = SelectedSweep.ClockCounter
                TimeStampOffset = SelectedSweep.TimeStamp
                WheelCounterOffset = SelectedSweep.WheelCounter
                ClockOffsetPerSweep = (ClockCounter - ClockOffset) / MultiSweepXCell
                TimeStampOffsetPerSweep = (TimeStamp - TimeStampOffset) / MultiSweepXCell
                WheelCounterOffsetPerSweep = (WheelStepCounterRaw - WheelCounterOffset) / MultiSweepXCell
            End If
            ' Every interpolated sweep receives the same J2Buffer samples; only the last keeps the
            ' caller's Code, and the others get 2.
            For i = 1 To MultiSweepXCell
                ' With EnabledAcq off no sweep is stored, but the diagnostic below still runs.
                If EnabledAcq Then
                    CampX = CampX + 1
                    If IdChannel = 1 Then MyScan.MySwath.TrajectoryManager.LastIdSweep = CampX
                    If i = MultiSweepXCell Then
                        MyCode = Code
                    Else
                        MyCode = 2
                    End If
                    ' Sweeps are placed on the fixed grid from their id, not at the measured Xs.
                    XsSweep = (CampX - 1) * XCell + XOffset
                    AddSweep(ClockOffset + i * ClockOffsetPerSweep, _
                             TimeStampOffset + i * TimeStampOffsetPerSweep, _
                             MyCode, _
                             WheelCounterOffset + i * WheelCounterOffsetPerSweep, _
                             XsSweep, _
                             J2Buffer)
                    ' Each new sweep is processed immediately, in id order.
                    ApplyStandardProcess()
                End If
            Next
            StatusSweep = 0
            StatusSweep = DiagnosticTest()
            ' Status keeps the first nonzero diagnostic result.
            If Status = 0 And StatusSweep <> 0 Then Status = StatusSweep
            SelectedSweep.Status = StatusSweep
            StatusSweep = Status
        End If

        ' The returned position is relative to XOffset.
        XsBaricentro = Xs - XOffset
        Return StatusSweep
    End Function

    ''' <summary>
    ''' Converts a wheel counter reading into a grid position X and a signed step NStep in cells.
    ''' Static locals keep the previous counter and position per instance, and their initialisers
    ''' read XCell and WheelXCellCounter on the first call, so those must be set before acquisition.
    ''' </summary>
    Private Sub ComputeX(ByRef WheelCounter As Integer, ByRef X As Single, ByRef NStep As Integer)
        Static CurrentX As Single = 0
        Static LastWheelCounter As Integer = 0
        Static DeltaXCell As Single = XCell 'Spostamento effettivo tra due sweep ACQ
        Static MaxXStep As Single = 100 * XCell
        Static BCKGXCellCounter As Integer = 2 * WheelXCellCounter - 8
        Dim RawDeltaX As Integer
        Dim DeltaX As Single
        Dim ICellCounter As Integer
        DeltaX = 0
        ' The first reading places X at XOffset with one step and puts RealTimeX and ProgressX(1)
        ' one cell behind, so channel 1 sees forward motion and acquisition starts.
        If CampX = 0 Then
            X = XOffset
            NStep = 1
            DeltaXCell = DeltaX
            RealTimeX = X - XCell
            ProgressX(1) = X - XCell
        Else
            ' Differences beyond plus or minus 10000 are treated as 16-bit counter wraparound: a
            ' last value of 65530 and a new one of 4 give -65526, the last value is rebased to -6,
            ' and the delta becomes 10.
            RawDeltaX = WheelCounter - LastWheelCounter
            'WheeCounter < LastWheelCounter
            If RawDeltaX < -10000 Then
                LastWheelCounter = LastWheelCounter - 65536
                RawDeltaX = WheelCounter - LastWheelCounter
                'WHeelCounter>LastWheeCounter
            ElseIf RawDeltaX > 10000 Then
                LastWheelCounter = LastWheelCounter + 65536
                RawDeltaX = WheelCounter - LastWheelCounter
            End If
            MyVar.LogData(IdChannel, RawDeltaX)
            ' Deltas above 8 but below 2*WheelXCellCounter-8 count as exactly one cell; others are
            ' divided by WheelXCellCounter and rounded half to even. With WheelXCellCounter 10 the
            ' band is 9..11, and a delta of 16 gives 1.6, hence 2 cells.
            If RawDeltaX > 8 And RawDeltaX < BCKGXCellCounter Then
                'Rimuovi
                ICellCounter = 1
            Else
                ICellCounter = RawDeltaX / WheelXCellCounter
            End If
            DeltaX = ICellCounter * XCell
            ' Jumps of more than 100 cells are replaced by one cell forward or back from
            ' ProgressX(1), following the direction last set by channel 1.
            If Math.Abs(DeltaX) > MaxXStep Then
                If MyScan.GoingForward Then
                    NStep = 1 'staz.NStep
                    X = ProgressX(1) + XCell
                    DeltaXCell = XCell
                Else
                    NStep = -1
                    X = ProgressX(1) - XCell
                    DeltaXCell = -XCell
                End If
            Else
                NStep = DeltaX / XCell
                DeltaX = NStep * XCell
                X = CurrentX + DeltaX
                ' Forward motion past the newest stored sweep is measured from that sweep's grid
                ' position rather than from the previous X.
                If X > (CampX - 1) * XCell + XOffset Then 'L'avanzamento è oltre l'ultimo sweep
                    X = (CampX + NStep - 1) * XCell + XOffset
                End If
                DeltaXCell = DeltaX
            End If
        End If
        ' Position and counter are kept for the next delta.
        CurrentX = X
        LastWheelCounter = WheelCounter
    End Sub

    'PROCESSING
    '******************************************************************************


    '*********************FUNZIONI SPECIALIZZATE PER IL PRE-PROCESS****************
    Private Sub ApplyStandardProcess()
        ' Runs the real-time chain on the newest sweep: FIR, zero-cross shift, background removal
        ' and gain, then stores data types 1 and 2. Static Calibration is sized from CampY at the
        ' first call per instance.
        Static Calibration() As Single = New Single(CampY) {}
        Dim CalibrationClock As Integer
        Dim RefSweep() As Single
        Dim RefStart As Integer
        Dim I As Integer

        ReDim RefSweep(0 To CampY)
        StndProcessCounter += 1
        ' On the first counted sweep the reference arrays start at zero and the gain at 1.
        If StndProcessCounter = 1 Then
            For I = 1 To CampY
                Calibration(I) = 0.0
                MeanSweep(I) = 0.0
                STC(I) = 1
            Next
        End If
        RefStart = 1
        ' The averaging count grows with each sweep, up to ProcessSettings.AlfaBetaCamp.
        CalibrationClock = Math.Min(StndProcessCounter, ProcessSettings.AlfaBetaCamp)

        ' After calibration, references are refreshed only every UpdateCalibrationRate sweeps:
        ' with a rate of 10, updates fall on counts divisible by 10.
        If StndProcessCounter > ProcessSettings.CalibrationCamp Then
            RefStart = ProcessSettings.UpdateCalibrationRate
        End If

        GetMySweeps(CampX, SelectedSweep)
        With SelectedSweep
            'CHANGE OF DOMAIN (FROM X TO F) ONLY FOR REF TO CALCULATE THRESHOLD
            .Process_Init(2)
            'HLS PROCESS
            .Process_FIR(ProcessSettings.FirYFreqMin, _
                         ProcessSettings.FirYFreqMax, _
                         ProcessSettings.EnabledFIRY)
            'STD PROCESS
            If StndProcessCounter < ProcessSettings.CalibrationCamp Then
                ' During calibration the sweep joins the calibration average, the zero crossing is
                ' searched on that average, and MeanSweep becomes the average shifted up by
                ' IndexYOffset.
                .Data_GetAverageArray(2, CalibrationClock, Calibration)
                IndexYOffset = 0
                ZeroCross(IndexYOffset, CampY, Calibration(1))
                ' Time of the first sample kept: IndexYOffset 21 with 60 ns over 512 samples gives
                ' 20 times 0.117 ns, about 2.34 ns.
                TSoilSample = (IndexYOffset - 1) * YTimeCell
                For I = 1 To CampY
                    MeanSweep(I) = 0
                Next
                For I = IndexYOffset To CampY
                    MeanSweep(I - IndexYOffset + 1) = Calibration(I)
                Next
                .Process_ShiftUp(IndexYOffset, ProcessSettings.EnabledSoilSample)
            Else 'update of MeanSweep
                ' After calibration the last shift found is reused and no new zero crossing is
                ' searched.
                .Process_ShiftUp(IndexYOffset, ProcessSettings.EnabledSoilSample)
                'Update every CampY sweeps and don't compute the zero-cross yet
                If (StndProcessCounter Mod RefStart = 0) Then
                    .Data_GetAverageArray(2, CalibrationClock, MeanSweep)
                End If
            End If
            ' Background removal and the gain below are each gated by their ProcessSettings flag.
            .Process_BackGroundRemoval(2, MeanSweep, ProcessSettings.EnabledBackGroundRemoval)
            If (StndProcessCounter Mod RefStart = 0) Then 'computing of STC mean power with alfa-beta coefficients
                SelectedSweep.Data_GetArray(2, 0, Value)
                ' Mean power of the processed data feeds a smoothed gain curve, which is then
                ' halved.
                MeanPowerArray(CalibrationClock, CampY, Value(1), MeanPower(1)) 'computing of the Smooth array
                For I = 1 To CampY
                    RefSweep(I) = MeanPower(I)
                Next
                StcSmoothCoeff(SelectedSweep.ValidCamp, 1, RefSweep(1), STC(1))
                For I = 1 To CampY
                    STC(I) = STC(I) * 0.5
                Next
            End If

            'STC APPLICATION
            'Step 1 'APPLICA LA FINESTRA DI APODIZZAZIONE AL SEGNALE E VA A TROVARE LA MIGLIOR ORIGINE (COMINCIANDO DALLA SUPERFICIE NON PASSATA)
            .Process_DynamicCompensation(2, STC, ProcessSettings.EnabledSTC1)

            .ValidForDetection = True
            ' Moving ProgressX(1) to this sweep's X sets the reference channel 1 uses to judge
            ' whether the next reading advances.
            ProgressX(1) = .X
            ProgressX(2) = .X
            .DataTypeEnabled(1) = True
            .DataTypeEnabled(2) = True
            ' Raw and processed data are handed to the swath store.
            .StoreData(1, MyScan.MySwath)
            .StoreData(2, MyScan.MySwath)
            'PROVVISORIO CALIBRAZIONE
            If StndProcessCounter = ProcessSettings.CalibrationCamp Then
                ACQ_StoreModule.StoreCalibration(IdChannel, _
                                                 TSoilSample, IndexYOffset, CampY, _
                                                 MeanSweep, MeanPower, STC, MeanPower2, STC2)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Scales a block of 16-bit samples by the current STC gain: J2Buffer holds CampX sweeps of
    ''' CampDepth samples each, sweep by sweep from index 1, and is converted to reals, multiplied
    ''' and converted back in place. The CampX parameter hides the field of the same name.
    ''' </summary>
    Public Sub ApplySTC1toThisData(ByVal DepthMin As Single, _
                               ByVal CampX As Integer, _
                               ByVal CampDepth As Integer, _
                               ByRef J2Buffer() As Short)
        'This function modifies J2Buffer with STC1
        Dim i As Integer
        Dim y As Integer
        Dim IndexY1 As Integer
        Dim IndexY2 As Integer
        Dim n As Integer
        Dim ToT As Integer
        Dim Value() As Single
        If CampX > 0 And CampDepth > 0 Then
            ' DepthMin 0.3 with YCell 0.1 gives first index 4, so CampDepth 5 uses gains 4..8;
            ' when the range is clipped at CampY, the remaining samples of each sweep keep their
            ' value, since n restarts at every sweep boundary.
            IndexY1 = (DepthMin / YCell) + 1
            IndexY2 = System.Math.Min(IndexY1 + CampDepth - 1, CampY)
            ToT = CampX * CampDepth
            ReDim Value(0 To ToT)
            ConvInt2ToReal(ToT, J2Buffer(1), Value(1))
            n = 0
            For i = 1 To CampX
                n = (i - 1) * CampDepth
                For y = IndexY1 To IndexY2
                    n += 1
                    Value(n) = Value(n) * STC(y)
                Next
            Next
            ConvRealToInt2(ToT, J2Buffer(1), Value(1))
        End If

    End Sub

    ''' <summary>
    ''' Writes an STC1 block to an already open file number: the opening tag, a header with channel
    ''' id and CampY, one gain per sample, then the closing tag; a reader must expect exactly CampY
    ''' values.
    ''' </summary>
    Public Sub SaveSTC1(ByVal FileNumber As Integer)
        Dim i As Integer
        PrintLine(FileNumber, "<STC1>")
        WriteLine(FileNumber, IdChannel, CampY)
        For i = 1 To CampY
            WriteLine(FileNumber, STC(i))
        Next
        PrintLine(FileNumber, "</STC1>")
    End Sub

    '***************************************************************************
    '**************************************************************************
    Public Function GetTimeStamp(ByVal IdSWeep As Integer) As Double
        ' Ids of zero or less leave SelectedSweep as it was, so the time stamp of the last
        ' looked-up sweep is returned.
        Dim TS As Double
        GetMySweeps(IdSWeep, SelectedSweep)
        TS = SelectedSweep.TimeStamp
        Return TS
    End Function

    ''' <summary>
    ''' Native routines follow; every argument is passed by reference, arrays as their element 1, so
    ''' the native side receives addresses into contiguous data.
    ''' </summary>
    Private Declare Sub SetName Lib "GredDXIF6.DLL" (ByRef FileName As String, ByVal LenFileName As Integer)

    Private Declare Sub WriteFileDT Lib "GredDXIF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, _
                                ByRef XTx As Single, ByRef YTx As Single, _
                                ByRef XRx As Single, ByRef YRx As Single, _
                                ByRef FreqTx As Single, _
                                ByRef AlphaTx As Single, ByRef AlphaRx As Single, _
                                ByRef TCoord As Single, ByRef LCoord As Single, _
                                ByRef XOffset As Single, ByRef TSoilSample As Single, _
                                ByRef IdSwat As Integer, ByRef IdScan As Integer, _
                                ByRef IdChannel As Integer, ByRef PropVel As Single, _
                                ByRef XCell As Single, ByRef YTimeCell As Single, _
                                ByRef AD_Offset As Single, ByRef Value As Single)

    ''' <summary>
    ''' Callers read IndexYOffset after the call as the sample at which data is shifted up.
    ''' </summary>
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)

    Private Declare Function IdStartTime Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef Mat As Single) As Integer

    Private Declare Sub BCKGRemoval Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef Mean_Value As Single)

    Private Declare Sub ClearArray Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampWND As Integer, ByRef ArrayValue As Single)

    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, _
                                 ByRef FreqMax As Single, ByRef LenArray As Integer, _
                                 ByRef Value As Single)

    Private Declare Sub StcLinMat Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, _
                             ByRef IndexYOffset As Integer, ByRef YCell As Single, _
                             ByRef Mat As Single)

    Private Declare Sub StcSmoothMat Lib "GredProcesKernelF6.DLL" (ByRef XStcStep As Single, ByRef XOffset As Single, _
                              ByRef XMax As Single, ByRef XCell As Single, _
                              ByRef CampX As Integer, ByRef CampY As Integer, _
                              ByRef IndexYOffset As Integer, ByRef Mat As Single)

    ''' <summary>
    ''' Called with a running count as nStep while successive sweeps are gathered into Meanvalue.
    ''' </summary>
    Private Declare Sub MeanPowerArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)

    Private Declare Sub SmoothArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, _
                                   ByRef IndexYOffset As Integer, _
                                   ByRef JStar As Integer, _
                                   ByRef JEnd As Integer, _
                                   ByRef N__STC_Y_STEP As Integer, _
                                   ByRef MeanPower As Single, _
                                   ByRef STC As Single)

    Private Declare Sub CopyArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Coeff As Single, _
                             ByRef Array1 As Single, ByRef Array2 As Single)

    Private Declare Sub StcLinCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, _
                                        ByRef IndexYOffset As Integer, _
                                        ByRef Ycell As Single, _
                                        ByRef MeanPower As Single, _
                                        ByRef STC As Single)

    Private Declare Sub StcSmoothCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, _
                                        ByRef IndexYOffset As Integer, _
                                        ByRef MeanPower As Single, _
                                          ByRef STC As Single)

    Private Declare Sub StcSmooth2 Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, _
                                        ByRef MeanPower As Single, _
                                          ByRef STC As Single)

    Private Declare Sub LoadFromHD3File Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef Mat As Single)

    Private Declare Function SigmaArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single) As Single

    Private Declare Sub SetMigrParameters Lib "GredProcesKernelF6_New.DLL" (ByRef HAntenna As Single, ByRef Epsi As Single)

    ''' <summary>
    ''' ProcessLine passes literals here; VB copies each into a temporary so it can still go by
    ''' reference.
    ''' </summary>
    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, _
                                ByRef IndexYOffset As Integer, _
                                ByRef CampY As Integer, _
                                ByRef DBistatic As Single, _
                                ByRef PropVel As Single, _
                                ByRef XCell As Single, _
                                ByRef YCell As Single, _
                                ByRef YTimeCell As Single, _
                                ByRef XTx As Single, _
                                 ByRef YTx As Single, _
                                ByRef XRx As Single, _
                                 ByRef YRx As Single)

    Private Declare Sub GetMask Lib "GredProcesKernelF6.DLL" (ByRef IdSample As Integer, ByRef Camp As Integer, ByRef Hyp As Integer)

    Private Declare Sub MigrationTD Lib "GredProcesKernelF6.DLL" (ByRef Code As Integer, _
                                    ByRef IndexYOffset As Integer, _
                                    ByRef IdSweep As Integer, _
                                    ByRef CampX As Integer, _
                                    ByRef CampY As Integer, _
                                    ByRef LenArray As Integer, _
                                    ByRef Value As Single, _
                                    ByRef MigrValue As Single)

    ''' <summary>
    ''' ComputeMigration2D calls this once per neighbour, adding one offset sweep into MigrSWeep
    ''' over samples IdSample1..IdSample2.
    ''' </summary>
    Private Declare Sub MigrationTDStep Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, _
                                        ByRef IdSample1 As Integer, ByRef IdSample2 As Integer, _
                                        ByRef DX As Single, _
                                        ByRef Sweep As Single, ByRef MigrSWeep As Single)

    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    Private Declare Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Short, ByRef Value As Single)

    ''' <summary>
    ''' Used with a running count to build the window means in the ClearX and low-pass routines.
    ''' </summary>
    Private Declare Sub MeanArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
End Class
