Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Math
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms

''' <summary>
''' Sweeps, samples, markers and buffers are all indexed from 1, and element 0 is left unused. With
''' Option Strict Off, a Single or Double stored into an Integer is rounded, with ties going to the
''' even integer, so counts such as CampX / 2 or (XClipMax - XClipMin) / XCell + 1 are rounded
''' rather than truncated, and FormBscan is called late-bound.
''' </summary>
Public Class BScan_Basic_Functions
    ''' <summary>
    ''' Set by Init. The routines that call the native DLLs first make it the current directory with
    ''' ChDir.
    ''' </summary>
    Public ApplicationPath As String
    ''' <summary>
    ''' Full path given to File_Open. File_LoadAllData passes it to SetName so the native reader
    ''' opens this exact file.
    ''' </summary>
    Public FileSection As String
    ''' <summary>
    ''' Folder part of the path, without the trailing separator. Every companion file name is built
    ''' as Directory, a backslash, Name, a dot and an extension.
    ''' </summary>
    Public Directory As String
    Public Name As String
    ''' <summary>
    ''' Text after the last dot of the file name. An extension starting with "V" makes
    ''' File_LoadAllData use the HD3 reader instead of the DT reader.
    ''' </summary>
    Public Ext As String
    ''' <summary>
    ''' "HDR_" plus the last two characters of Ext; this is the header File_Open reads. "V01" gives
    ''' "HDR_01" and "DT" gives "HDR_DT".
    ''' </summary>
    Public ExtHdr As String
    ''' <summary>
    ''' File_Open sets it to the first letter of the file name, upper-cased, and Data_InitFromData
    ''' sets it to "L". "T" or "L" decides which of the transversal and longitudinal coordinates
    ''' receives the mounting offsets on output and in Geo_RadarCoord.
    ''' </summary>
    Public Direction As String
    ''' <summary>
    ''' GetHeader stores only the X separation of the antennas, while Data_InitFromData stores their
    ''' full planar distance. ComputeMask receives it for migration.
    ''' </summary>
    Public DBistatic As Single
    ''' <summary>
    ''' GetHeader recomputes X0 and Y0 from the antenna positions. Z0 is only copied and written out
    ''' here.
    ''' </summary>
    Public X0, Y0, Z0 As Single ' Defined as the barycenter
    Public IdScan As Integer
    Public IdDAD As Integer
    Public IdSwath As Integer
    Public IdTx As Integer
    ''' <summary>
    ''' Antenna positions relative to the reference point. GetHeader negates them for an inverted
    ''' profile, and they feed X0, Y0, DBistatic and the migration mask.
    ''' </summary>
    Public XTx, YTx, AlphaTx As Single
    ''' <summary>
    ''' In MHz. GetHeader multiplies header values below 1 by 1000.
    ''' </summary>
    Public FreqTx As Single
    Public IdRx As Integer
    Public XRx, YRx As Single
    Public AlphaRx As Single
    Public FreqRx As Single
    Public IdChannel As Integer
    Public IdSwat As Integer
    ''' <summary>
    ''' Set only when the header holds an &lt;INVERTED_DIRECTION&gt; tag. GetHeader then mirrors the
    ''' antenna layout and the markers, and the loaders reverse the sweep order so that sweep 1 is
    ''' always the one shown first.
    ''' </summary>
    Public InvertedDirection As Boolean = False
    Public NRecData As Integer
    ''' <summary>
    ''' CampX sweeps of CampY samples, and CampAll is their product. ValidCampY is the last sample
    ''' before the trailing run of zeros; 0 means not yet computed, which the filters test before
    ''' recomputing it.
    ''' </summary>
    Public CampX, CampY, ValidCampY, CampAll As Integer
    ''' <summary>
    ''' XCell is the distance between sweeps and YTimeCell the sample interval in seconds. YCell is
    ''' the matching depth step, YTimeCell * PropVel / 2 for the two-way path: 1E-10 s at 1E8 m/s
    ''' gives 0.005.
    ''' </summary>
    Public XCell, YCell, YTimeCell As Single
    ''' <summary>
    ''' Metres per second. Overwritten by the header, then by PVel.Dat in GetPropVel.
    ''' </summary>
    Public PropVel As Single = 100000000.0!
    ''' <summary>
    ''' Arrival time of the ground reflection. IndexYOffset is derived from it as TSoilSample /
    ''' YTimeCell + 1.
    ''' </summary>
    Public TSoilSample As Single
    ''' <summary>
    ''' Sample taken as time and depth zero by Depth, Delay, Data_GetValue and the clearing
    ''' routines. The start-time routines shift the data and set it back to 1.
    ''' </summary>
    Public IndexYOffset As Integer
    Public YOffset As Single ' Offset Rx or Tx 
    ''' <summary>
    ''' GetHeader sets it to XOffsetMounting + X0, which is the X of sweep 1; X(IdSweep) steps from
    ''' it by XCell.
    ''' </summary>
    Public XOffset As Single ' Offset First Rx or Tx 
    Public YOffsetMounting As Single ' valore contenuto nel campo <REFCOORD> del file .hd
    Public XOffsetMounting As Single ' valore contenuto nel campo <XOFFSET> del file .hd
    ''' <summary>
    ''' X of the last sweep, XOffset + (CampX - 1) * XCell.
    ''' </summary>
    Public XMax As Single
    Public HAntenna As Single = 0.0
    Public Polarization As String
    Public AD_Offset As Single
    ''' <summary>
    ''' Plain strings. Data_CopyHeaderFronThis rebuilds it as a new collection, so the two objects
    ''' keep separate lists.
    ''' </summary>
    Public Operations As New Collection
    Public FileGeoX As String
    Public GeoDataLoaded As Boolean
    ''' <summary>
    ''' Root mean square of the loaded samples: two samples of 3 and 4 give the square root of 12.5,
    ''' about 3.54.
    ''' </summary>
    Public DataSigma As Double ' Normalization Coefficient
    ''' <summary>
    ''' SinglePoint items kept in ascending sweep order by AddMarker and by the mirroring in
    ''' GetHeader. DistanceFromTheClosestMarkers relies on that order.
    ''' </summary>
    Public Markers As New Collection
    Public ProcessSettings As New ProcessSettings ' used to store the settings of individual scans
    ''' <summary>
    ''' Sweep-major layout: sample s of sweep w sits at (w - 1) * CampY + s, so with 512 samples per
    ''' sweep, sample 10 of sweep 3 is element 1034. Native routines receive Data(1) by reference.
    ''' </summary>
    Public Data() As Single
    ''' <summary>
    ''' One marker code per sweep at indexes 1 to CampX, filled from the DT file or from Markers.
    ''' The native writers receive it from element 1 onward.
    ''' </summary>
    Private MkrByte() As Byte
    Public Geographical As New Geographic_Info

    ' Undo Management
    Private MyCurrentData As New DataStore ' Used to store the current data in the <MyDataLog>
    Private FullData As Boolean = False ' Full data <T>, Partial Data <F>
    ''' <summary>
    ''' Process_Manager adds one snapshot for each command it records, and Process_Undo removes the
    ''' last one.
    ''' </summary>
    Private MyDataStore As New Collection ' Collection of "DataStore" used to store the current datas saved in the collection <MyDataLog>
    ''' <summary>
    ''' Created on the first GetGpsMarkers call and reused by later calls.
    ''' </summary>
    Private GPS As GpsManager


    ''' <summary>
    ''' Command strings in the order they were applied: the &lt;PROCESS&gt; entries of the header
    ''' first, then each command recorded by Process_Manager.
    ''' </summary>
    Public ProcessCommands As New Collection
    ''' <summary>
    ''' Count of the commands read from the header. Process_Macro_Save writes only the commands
    ''' after them.
    ''' </summary>
    Public NInheritedCommands As Integer = 0
    Public Graphic_Zoom As Single
    Public Graphic_Sweep_Step As Single = 1.0! ' Step on which plotting BScans 
    Public Visible As Boolean
    Public Selected As Boolean
    Public Checked As Boolean
    Public ExtensionExists As Boolean
    ''' <summary>
    ''' Rebuilt with bare extensions by FillExtensions and with full file names by CheckExtensions.
    ''' </summary>
    Public DataExtList As Collection
    Public SRSApplication As Boolean = False

    ' Partial Data Read Placeholders
    Public PartialRead As Boolean = False
    ''' <summary>
    ''' X window set by File_SetXClip and clamped to the profile by GetHeader. IdSweepClipMin and
    ''' IDSWeepClipMax are its sweep numbers in the full file.
    ''' </summary>
    Public XClipMin As Single
    Public XClipMax As Single
    Public IdSweepClipMin As Integer
    Public IDSWeepClipMax As Integer
    ''' <summary>
    ''' Full-file XOffset and CampX, saved by GetHeader before a clip replaces them.
    ''' File_LoadAllData compares CampX with CampX0 to decide whether to copy a window.
    ''' </summary>
    Public XOffset0 As Single
    Public CampX0 As Integer
    ' End Partial Data Read PlaceHolders

    Public LCoord As Single
    ''' <summary>
    ''' LCoord and TCoord are set from YOffsetMounting by File_WritePartialFile according to
    ''' Direction; the other one of the pair keeps its earlier value. WriteChannelData writes
    ''' LCoord.
    ''' </summary>
    Public TCoord As Single
    Public RefCoord As Single

    ' Variables used to retrieve more information about the profile
    Public TxRxWay As Integer
    Public SweepTime As Single 
    Public TSweepMin As Single
    Public TSweepMax As Single
    Public MaxSweep As Integer
    Public Comments As Collection  ' Frame 49 data
    Public MarkerQuantum As Single ' Measured in time, quantum of time betweeen two subsequent markers.
    Private NMarker As Integer     ' Number of Markers
    Public IdStrip As Integer

    Private SweepMkr() As Integer
    ''' <summary>
    ''' Edited in place by HyperboleTopSetting and copied into a new Hyperbole on every HyperboleTop
    ''' call.
    ''' </summary>
    Private MyHyperboleTopSettings As New Hyperbole

    ''' <summary>
    ''' FormBscan is an untyped form on which only SetProgressBar is called. Each call is guarded by
    ''' FormBscanActive, which only SetFormBscan sets, so the class also runs without a form.
    ''' </summary>
    Private FormBscanActive As Boolean = False
    Private FormBscan As Object 'FormBScan
    ''' <summary>
    ''' ImageProcessing objects, one for each IMAGE_PROCESSING command applied. Process_Undo drops
    ''' the last one, and Process_Macro_Save writes them in the order their commands appear.
    ''' </summary>
    Private ImgProcs As New Collection

    ' Declaration of DLL Subroutine

    'temporaneo per la procedura FORTRAN
    Dim MacroActive As Boolean = False

#Region "DLL Reference"

    ''' <summary>
    ''' String arguments are passed by value with their length as a separate argument. Callers pass
    ''' element 1 of their one-based arrays by reference, which gives each routine the start of the
    ''' buffer; the count travels as its own argument.
    ''' </summary>
    Private Declare Sub WriteHeaderDT Lib "GredDXIF6.DLL" (ByVal FileName As String, ByVal LenFileName As Integer)
    ''' <summary>
    ''' Names the file used by the next native read or write. Each caller sets it just before that
    ''' call.
    ''' </summary>
    Private Declare Sub SetName Lib "GredDXIF6.DLL" (ByVal FileName As String, ByVal LenFileName As Integer)

    ''' <summary>
    ''' Fills Value with the sweeps IdSWeep1 to IdSWeep2, reading LenArray values.
    ''' </summary>
    Private Declare Sub LoadDataDTFromZero Lib "GredDXIF6.DLL" (ByRef IdSWeep1 As Integer, ByRef IdSWeep2 As Integer, ByRef Value As Single, ByRef LenArray As Integer)
    ''' <summary>
    ''' Fills LenArray marker codes, one per sweep, from element 1 of the array passed.
    ''' </summary>
    Private Declare Sub LoadMarkersFromDT Lib "GredDXIF6.DLL" (ByRef MkrCode As Byte, ByRef LenArray As Integer)

    Private Declare Sub LoadDataFromDT Lib "GredDXIF6.DLL" (ByRef IdSWeep1 As Integer, ByRef IdSWeep2 As Integer, ByRef Value As Single, ByRef LenArray As Integer)
    Private Declare Sub WriteDataHD3File Lib "GredDXIF6.DLL" (ByRef Campx As Integer, ByRef Campy As Integer, ByRef Value As Single)
    Private Declare Sub LoadFromHD3File Lib "GredDXIF6.DLL" (ByRef Campx As Integer, ByRef Campy As Integer, ByRef Value As Single)

    ''' <summary>
    ''' WriteFileDT and WriteFileDTMkrs take the whole header plus the samples. The Mkrs form also
    ''' takes one marker code per sweep.
    ''' </summary>
    Private Declare Sub WriteFileDT Lib "GredDXIF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef XTx As Single, ByRef YTx As Single, _
                                    ByRef XRx As Single, ByRef YRx As Single, ByRef FreqTx As Single, _
                                    ByRef AlphaTx As Single, ByRef AlphaRx As Single, _
                                    ByRef TCoord As Single, ByRef LCoord As Single, ByRef XOffset As Single, ByRef TSoilSample As Single, _
                                    ByRef IdSwat As Integer, ByRef IdScan As Integer, ByRef IdChannel As Integer, _
                                    ByRef PropVel As Single, ByRef XCell As Single, _
                                    ByRef YTimeCell As Single, ByRef AD_Offset As Single, ByRef Value As Single)

    Private Declare Sub WriteFileDTMkrs Lib "GredDXIF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef XTx As Single, ByRef YTx As Single, _
                                    ByRef XRx As Single, ByRef YRx As Single, ByRef FreqTx As Single, _
                                    ByRef AlphaTx As Single, ByRef AlphaRx As Single, _
                                    ByRef TCoord As Single, ByRef LCoord As Single, ByRef XOffset As Single, ByRef TSoilSample As Single, _
                                    ByRef IdSwat As Integer, ByRef IdScan As Integer, ByRef IdChannel As Integer, _
                                    ByRef PropVel As Single, ByRef XCell As Single, _
                                    ByRef YTimeCell As Single, ByRef AD_Offset As Single, ByRef MkrCode As Byte, ByRef Value As Single)

    ''' <summary>
    ''' Returns the sample index that the start-time routines treat as time zero.
    ''' </summary>
    Private Declare Function IdStartTime Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef Mat As Single) As Integer
    Private Declare Sub ShiftDataUp Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef IdexYUp As Integer, ByRef Mat As Single)
    Private Declare Sub ShiftDataUp1 Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef IdexYUp As Integer, ByRef Mat As Single)
    Private Declare Sub Dewow Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef ArrayValue As Single)

    Private Declare Sub ClearArray Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampWND As Integer, ByRef ArrayValue As Single)

    Private Declare Sub FilterHilbert Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single)

    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub FilterNotch Lib "GredProcesKernelF6.DLL" (ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef Cell As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub FilterUDinit Lib "GredProcesKernelF6.DLL" (ByVal Command As String, ByVal LenCommand As Integer)
    Private Declare Sub FilterMax Lib "GredProcesKernelF6.DLL" (ByRef HalfWindow As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub FilterUD Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single)

    Private Declare Sub StcLinMat Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampY As Integer, ByRef IndexYOffset As Integer, ByRef YCell As Single, ByRef Mat As Single)
    Private Declare Sub StcSmoothMat Lib "GredProcesKernelF6.DLL" (ByRef XStcStep As Single, ByRef XOffset As Single, ByRef XMax As Single, ByRef XCell As Single, ByRef CampX As Integer, ByRef CampY As Integer, ByRef IndexYOffset As Integer, ByRef Mat As Single)
    ''' <summary>
    ''' Every caller here runs ComputeMask before MigrationTD, MigrationTDStep or GetMask, and runs
    ''' SetMigrParameters before the migration routines.
    ''' </summary>
    Private Declare Sub MigrationTD Lib "GredProcesKernelF6.DLL" (ByRef Code As Integer, ByRef IndexYOffset As Integer, ByRef IdSweep As Integer, ByRef CampX As Integer, ByRef CampY As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef MigrValue As Single)
    Private Declare Sub MigrationTDStep Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef IdSample1 As Integer, ByRef IdSample2 As Integer, ByRef DX As Single, ByRef Sweep As Single, ByRef MigrSWeep As Single)
    Private Declare Sub GetMask Lib "GredProcesKernelF6.DLL" (ByRef IdSample As Integer, ByRef Camp As Integer, ByRef Hyp As Integer)
    Private Declare Sub ComputeMask Lib "GredProcesKernelF6.DLL" (ByRef WndWidth As Integer, ByRef IndexYOffset As Integer, ByRef CampY As Integer, ByRef DBistatic As Single, ByRef PropVel As Single, ByRef XCell As Single, ByRef YCell As Single, ByRef YTimeCell As Single, ByRef XTx As Single, ByRef YTx As Single, ByRef XRx As Single, ByRef YRx As Single)
    Private Declare Sub SetMigrParameters Lib "GredProcesKernelF6.DLL" (ByRef HAntenna As Single, ByRef Epsi As Single)

    Private Declare Sub MeanPowerArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub SmoothArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef JStar As Integer, ByRef JEnd As Integer, ByRef N__STC_Y_STEP As Integer, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub StcLinCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Ycell As Single, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub computeStcEvi Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef STC As Single, ByRef CoeffNorm As Single)
    Private Declare Sub OverSampling Lib "GredProcesKernelF6.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub SubSampling Lib "GredProcesKernelF6.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ShiftSoilcalibration Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Value As Single)
    ' lettura file acquisito con drive SCANNER
    Private Declare Function OpenInFileScan Lib "GredDXIF6.DLL" (ByRef CampY As Integer, ByVal FileName As String, ByVal LenFileName As Integer) As Integer
    ''' <summary>
    ''' ReadHeaderScan and ReadLineScan read the scanner file one record at a time. FileScan_Open
    ''' stops when ReadLineScan returns a negative NRec.
    ''' </summary>
    Private Declare Sub ReadHeaderScan Lib "GredDXIF6.DLL" (ByRef Version As Integer, ByRef NRec As Integer, ByRef Code As Integer)
    Private Declare Sub ReadLineScan Lib "GredDXIF6.DLL" (ByRef NRec As Integer, ByRef IdChannel As Integer, ByRef Code As Integer, ByRef TimeStamp As Single, ByRef WheelCounter As Integer, ByRef JBuffer As Short)
    Private Declare Sub CloseInFileScan Lib "GredDXIF6.DLL" ()
    ' seleziona velocita' (metri/sec)
    Private Declare Sub SetPropVel Lib "GPRFunctionF6.DLL" (ByRef PropVel As Single, ByVal FileName As String, ByVal LenFile As Integer)
    Private Declare Function PathInverted Lib "GPRFunctionF6.DLL" () As Long

#End Region

    ''' <summary>
    ''' Must run before any file or native call, since those calls ChDir to ApplicationPath. Utility
    ''' receives the same path.
    ''' </summary>
    Public Sub Init(ByVal Application_Path As String)
        ApplicationPath = Application_Path
        Utility.ApplicationPath = ApplicationPath
    End Sub

    ''' <summary>
    ''' Turns on progress reporting for the Process_ loops.
    ''' </summary>
    Public Sub SetFormBscan(ByRef Form_BScan As Object)
        FormBscan = Form_BScan
        FormBscanActive = True
    End Sub

#Region "DATA MANAGEMENT"

    ' gestione lettura scrittura Data[]
    Public Sub Data_Reset()
        ' Two elements remain, so Data(1) stays addressable. Snapshots and commands are dropped
        ' together, so undo cannot return to data from before the reset.
        ReDim Data(1)
        MyDataStore.Clear()
        ProcessCommands.Clear()
    End Sub

    ' azzera dati
    Public Sub Data_Clear()
        ' Zeroes elements 1 to CampAll only. Data must already hold CampAll + 1 elements.
        Dim IdSweep, IdSample As Integer

        For IdSample = 1 To CampAll
            Data(IdSample) = 0.0!
        Next
    End Sub

    ' Assign one sweep defined by IdSweep 
    Public Sub Data_SetSweep(ByVal IdSWeep As Integer, ByVal Sweep() As Single)
        Dim IdSample As Integer
        Dim Kad1 As Integer

        ' Sweep must hold CampY + 1 elements, with the samples from index 1. The offset skips the
        ' IdSWeep - 1 sweeps stored before this one: sweep 4 with 200 samples starts after element
        ' 600.
        Kad1 = (IdSWeep - 1) * CampY

        ' If Data Is ordered from 1 to IdSample
        For IdSample = 1 To CampY
            Data(IdSample + Kad1) = Sweep(IdSample)
        Next

    End Sub

    ' Retrieve one sweep defined by IdSweep from (IdMin) to Idmax
    Public Sub Data_GetSweep(ByVal IdSWeep As Integer, ByVal IdSampleMin As Integer, ByVal IdSampleMax As Integer, ByRef Sweep() As Single)
        Dim IdSample As Integer
        Dim Kad1, IdSampleOut As Integer

        ' The output is rebuilt one-based, so sample IdSampleMin lands in Sweep(1): asking for
        ' samples 100 to 199 fills Sweep(1) to Sweep(100). The indexes are not checked against the
        ' size of Data.
        ReDim Sweep(IdSampleMax - IdSampleMin + 1)

        Kad1 = (IdSWeep - 1) * CampY
        IdSampleOut = 0

        For IdSample = IdSampleMin To IdSampleMax
            IdSampleOut += 1
            Sweep(IdSampleOut) = Data(IdSample + Kad1)
        Next

    End Sub

    ''' <summary>
    ''' Replaces sweeps IdSWeep1 to IdSWeep2 with a linear blend of the sweeps just outside them,
    ''' and returns True. It returns False and changes nothing when the range touches sweep 1 or
    ''' sweep CampX, or is reversed, because a bordering sweep is needed on both sides.
    ''' </summary>
    Public Function Data_InterpolateSweeps(ByVal IdSWeep1 As Integer, ByVal IdSWeep2 As Integer) As Boolean
        Dim DeltaT, DeltaB As Single
        Dim Interpol As Boolean
        Dim IdX, IdSweepT, IdSweepB, IdSample As Integer
        Dim SweepT(0), SweepB(0) As Single ' Over Under
        Dim Sweep(0) As Single ' Under

        Interpol = False

        ' Check Idx's
        If IdSWeep1 = 1 Or IdSWeep2 = CampX Or IdSWeep1 > IdSWeep2 Then
        Else

            Interpol = True
            IdSweepT = IdSWeep1 - 1
            IdSweepB = IdSWeep2 + 1

            Call Data_GetSweep(IdSweepT, 1, CampY, SweepT)
            Call Data_GetSweep(IdSweepB, 1, CampY, SweepB)

            ReDim Sweep(CampY)
            For IdX = IdSWeep1 To IdSWeep2

                ' Create the weights
                DeltaT = (IdSweepB - IdX) / (IdSweepB - IdSweepT)
                ' DeltaT is the weight of the upper bordering sweep and falls linearly with
                ' distance from it. With bordering sweeps 4 and 8, sweep 5 takes 0.75 of sweep 4
                ' and 0.25 of sweep 8.
                DeltaB = 1.0! - DeltaT 

                ' For each sample
                For IdSample = 1 To CampY
                    Sweep(IdSample) = DeltaT * SweepT(IdSample) + DeltaB * SweepB(IdSample)
                Next
                Call Data_SetSweep(IdX, Sweep)
            Next
        End If

        Return Interpol

    End Function

    ' Average of the Sweeps from IdSweep1 to Idsweep2
    Public Sub Data_GetAverageSweep(ByVal IdSWeep1 As Integer, ByVal IdSWeep2 As Integer, ByRef Sweep() As Single)
        ' Sweep is not resized here, so the caller must size it to at least CampY + 1.
        Dim PartialSweep(CampY) As Single
        Dim IdSweep, IdSample As Integer
        Dim NCount As Integer

        ' set sweep = 0
        For IdSample = 1 To CampY
            Sweep(IdSample) = 0.0!
        Next

        ' Mean count
        NCount = 0
        ' Sweeps outside 1 to CampX are skipped and not counted, so a window near an end averages
        ' fewer sweeps: the range 1 - 6 to 1 + 6 averages sweeps 1 to 7.
        For IdSWeep = IdSWeep1 To IdSWeep2
            If IdSWeep >= 1 And IdSWeep <= CampX Then
                NCount += 1
                Call Data_GetSweep(IdSWeep, 1, CampY, PartialSweep)
                For IdSample = 1 To CampY
                    Sweep(IdSample) = Sweep(IdSample) + PartialSweep(IdSample)
                Next
            End If
        Next

        ' Mean evaluation
        NCount = Math.Max(NCount, 1)
        ' NCount was floored at 1 just above, so a range lying wholly outside the profile returns
        ' zeros instead of dividing by zero.
        For IdSample = 1 To CampY
            Sweep(IdSample) = Sweep(IdSample) / NCount
        Next
    End Sub

    ' Retrieve one sweep defined by the coordinate X more close
    Public Sub Data_GetSweepAtThisCoord(ByVal X As Single, ByRef Sweep() As Single)
        Dim IdSample As Integer
        Dim Kad1, IdSWeep As Integer

        ReDim Sweep(CampY)

        ' Picks the nearest sweep by rounding: with XOffset 2, XCell 0.1 and X 2.26, the index is
        ' CInt(3.6) = 4, the sweep at 2.3. Outside the profile, Sweep stays all zeros.
        IdSWeep = CInt((X - XOffset) / XCell + 1)
        If IdSWeep > 0 And IdSWeep <= CampX Then
            Kad1 = (IdSWeep - 1) * CampY
            For IdSample = 1 To CampY
                Sweep(IdSample) = Data(IdSample + Kad1)
            Next
        End If
    End Sub

    ' Assign one data layer defined by IdSample 
    Public Sub Data_SetDataLayer(ByVal IdSample As Integer, ByVal HLayer() As Single)
        Dim IdSWeep, Kad1 As Integer

        ' If Data Is ordered from 1 to IdSample
        For IdSWeep = 1 To CampX
            ' A layer is one sample taken across all sweeps, so the index steps by CampY. HLayer
            ' is read at indexes 1 to CampX.
            Kad1 = (IdSWeep - 1) * CampY + IdSample
            Data(Kad1) = HLayer(IdSWeep)
        Next

    End Sub

    ' Retrieve one data layer defined by IdSample 
    Public Sub Data_GetDataLayer(ByVal IdSample As Integer, ByRef HLayer() As Single)
        ' HLayer is not resized here and must already hold CampX + 1 elements.
        Dim IdSWeep, Kad1 As Integer

        For IdSWeep = 1 To CampX
            Kad1 = (IdSWeep - 1) * CampY + IdSample
            HLayer(IdSWeep) = Data(Kad1)
        Next

    End Sub


    ' Retrieve one value to sweep and sample defined by IdSweep and IdSample 
    Public Function Data_GetValue(ByVal IdSWeep As Integer, ByVal IdSample As Integer) As Single
        Dim Kad1, IdAllSample As Integer
        Dim Value As Single

        Value = 0.0!
        ' Samples before IndexYOffset, and indexes outside the profile, read as 0.
        ' Data_GetMigratedValue relies on this when its mask reaches past the edges.
        If IdSWeep > 0 And IdSWeep <= CampX And IdSample >= IndexYOffset And IdSample <= CampY Then
            Kad1 = (IdSWeep - 1) * CampY
            IdAllSample = Kad1 + IdSample
            Value = Data(IdAllSample)
        End If
        Return Value

    End Function

    ' Average Power for Portion of a finite number of sweeps, the mean power between IdSweepMin and IdSweepMax 
    Public Sub Data_GetTraceAveragePower(ByVal IdSweepMin As Integer, ByVal IdSweepMax As Integer, ByRef Power() As Single)
        Dim IdSWeep, IdSample, Kad1, Bugerone, IdSweepMin1, IdSweepMax1 As Integer
        Dim NewValue As Single

        ' Limits of the sweep indexes
        IdSweepMin1 = Math.Max(1, IdSweepMin)
        IdSweepMin1 = Math.Min(IdSweepMin1, CampX)

        IdSweepMax1 = Math.Max(IdSweepMin1, IdSweepMax)
        IdSweepMax1 = Math.Min(IdSweepMax1, CampX)

        ' Definizione dello spazio dei dati
        ReDim Power(CampY)

        ' Step -> 1: BackGround Value
        For IdSWeep = IdSweepMin1 To IdSweepMax1
            ' ReDim has zeroed Power, so the sums start at 0 and samples before IndexYOffset stay
            ' 0 in the result.
            Kad1 = (IdSWeep - 1) * CampY
            For IdSample = IndexYOffset To CampY
                Power(IdSample) = Power(IdSample) + Data(Kad1 + IdSample) * Data(Kad1 + IdSample)
            Next
        Next

        ' Step -> 3: Localization
        For IdSample = IndexYOffset To CampY
            ' Dividing by the number of sweeps gives the mean power per sample. After clamping,
            ' that number is at least 1.
            Power(IdSample) = Power(IdSample) / (IdSweepMax1 - IdSweepMin1 + 1)
        Next

    End Sub

    ' Assign one value to sweep and sample defined by IdSweep and IdSample 
    Public Sub Data_SetValue(ByVal IdSWeep As Integer, ByVal IdSample As Integer, ByVal NewValue As Single)
        Dim Kad1 As Integer

        ' Writes accept samples from 1, whereas Data_GetValue reads only from IndexYOffset.
        If IdSWeep > 0 And IdSWeep <= CampX And IdSample >= 1 And IdSample <= CampY Then
            Kad1 = (IdSWeep - 1) * CampY + IdSample
            Data(Kad1) = NewValue
        End If

    End Sub

    ' Retrieve all radar data
    Public Sub Data_GetAll(ByRef DataSigmaOut As Single, ByRef DataOut() As Single)
        Dim IdSample As Integer

        ' Copies the samples into a new one-based array, so the caller can change it without
        ' touching Data.
        ReDim DataOut(CampAll)
        For IdSample = 1 To CampAll
            DataOut(IdSample) = Data(IdSample)
        Next
        DataSigmaOut = DataSigma
    End Sub

    ''' <summary>
    ''' Copies header and geometry fields only; Data, Markers and ProcessCommands are not taken.
    ''' FileScan_Open uses this to take a template's geometry before reading its own samples.
    ''' </summary>
    Public Sub Data_CopyHeaderFronThis(ByVal BScan As BScan_Basic_Functions)
        Dim IdSwath As Integer
        Dim StrFileIn() As String

        FileSection = BScan.FileSection
        Directory = BScan.Directory
        Name = BScan.Name
        Ext = BScan.Ext
        ExtHdr = BScan.ExtHdr
        Direction = BScan.Direction
        InvertedDirection = BScan.InvertedDirection

        DBistatic = BScan.DBistatic
        X0 = BScan.X0
        Y0 = BScan.Y0
        Z0 = BScan.Z0

        IdScan = BScan.IdScan
        IdTx = BScan.IdTx
        XTx = BScan.XTx
        YTx = BScan.YTx
        AlphaTx = BScan.AlphaTx
        FreqTx = BScan.FreqTx

        IdRx = BScan.IdRx
        XRx = BScan.XRx
        YRx = BScan.YRx
        AlphaRx = BScan.AlphaRx
        FreqRx = BScan.FreqRx

        IdChannel = BScan.IdChannel
        IdSwat = BScan.IdSwat
        NRecData = BScan.NRecData
        CampX = BScan.CampX
        CampY = BScan.CampY
        CampAll = BScan.CampAll
        XCell = BScan.XCell
        YCell = BScan.YCell
        YTimeCell = BScan.YTimeCell
        PropVel = BScan.PropVel
        TSoilSample = BScan.TSoilSample
        IndexYOffset = BScan.IndexYOffset

        YOffset = BScan.YOffset
        XOffset = BScan.XOffset
        YOffsetMounting = BScan.YOffsetMounting ' valore contenuto nel campo <REFCOORD> del file .hd
        XOffsetMounting = BScan.XOffsetMounting ' valore contenuto nel campo <XOFFSET> del file .hd
        XMax = BScan.XMax

        Polarization = BScan.Polarization
        AD_Offset = BScan.AD_Offset
        FileGeoX = BScan.FileGeoX
        GeoDataLoaded = BScan.GeoDataLoaded

        ' A new collection holding the same strings, so later changes to one object's Operations
        ' do not reach the other.
        Operations = New Collection
        ReDim StrFileIn(BScan.Operations.Count)
        For IdSwath = 1 To BScan.Operations.Count
            StrFileIn(IdSwath) = BScan.Operations.Item(IdSwath)
            Operations.Add(StrFileIn(IdSwath))
        Next

    End Sub

    ' Assign Data
    Public Sub Data_InitFromData(ByVal ProjectPath As String, ByVal Id_Channel As Integer, ByVal Id_Scan As Integer, ByVal PolarizationIn As String, ByVal Freq_MHz As Integer, _
                                 ByVal X_Tx As Single, ByVal Y_Tx As Single, ByVal X_Rx As Single, ByVal Y_Rx As Single, ByVal X_Cell As Single, ByVal Y_TimeCell As Single, ByVal Prop_Vel As Single, _
                                 ByVal Camp_X As Integer, ByVal Camp_Y As Integer, ByVal Values() As Single)
        ' Builds a profile from samples in memory. Values must hold CampAll + 1 elements with the
        ' first sample at index 1, and XOffset becomes the antenna midpoint with no mounting
        ' offset.
        Dim IdSweep, IdSample, Kad1 As Integer

        IdChannel = Id_Channel
        IdScan = Id_Scan

        Polarization = PolarizationIn

        XTx = X_Tx
        YTx = Y_Tx
        XRx = X_Rx
        YRx = Y_Rx

        XCell = X_Cell
        PropVel = Prop_Vel
        YTimeCell = Y_TimeCell
        ' The path is two-way, so one sample covers half the distance the wave travels in
        ' YTimeCell.
        YCell = YTimeCell * PropVel / 2.0!

        XOffset = (XTx + XRx) / 2.0!
        YOffset = (YTx + YRx) / 2.0!
        ' The full planar Tx-Rx distance here, whereas GetHeader keeps only the X separation.
        DBistatic = Math.Sqrt((XTx - XRx) ^ 2 + (YTx - YRx) ^ 2)

        Directory = ProjectPath
        ' The channel is encoded in two digits and the scan in four, by taking digits from a
        ' padded number: channel 3 and scan 27 give "LM030027".
        Name = "LM" & Mid(100 + IdChannel, 2, 2) & Mid(10000 + IdScan, 2, 4)
        Direction = "L"

        FreqTx = Freq_MHz
        FreqRx = Freq_MHz

        CampX = Camp_X
        CampY = Camp_Y
        CampAll = CampX * CampY
        TSoilSample = 0.0!
        IndexYOffset = 1

        XMax = XOffset + (CampX - 1) * XCell

        Operations = New Collection

        ReDim Data(CampAll)

        ' DataSigma is the root mean square of all samples. With no samples it stays 0.
        DataSigma = 0.0
        For IdSample = 1 To CampAll
            Data(IdSample) = Values(IdSample)
            DataSigma = DataSigma + Data(IdSample) * Data(IdSample)
        Next
        If CampAll > 0 Then
            DataSigma = Math.Sqrt(DataSigma / CampAll)
        End If

    End Sub

#End Region

#Region "Operations On File"

    ''' <summary>
    ''' Takes effect at the next File_Open, because GetHeader applies the clip while reading the
    ''' header. PartialRead stays True afterwards.
    ''' </summary>
    Public Sub File_SetXClip(XMin As Single, XMax As Single)
        XClipMin = XMin
        XClipMax = XMax
        PartialRead = True
    End Sub

    'Assign the pointer to the geographical coordinate 
    Public Sub File_LoadGeographical()
        ' Gives Geographical the profile geometry so it can map sweeps to coordinates. Export does
        ' the same when the data is not yet loaded.
        Geographical.Init(ApplicationPath, Directory, Name, CampX, XOffset, YOffset, XCell, InvertedDirection)
        GeoDataLoaded = True
    End Sub

    ' file di data (.DT or .VXX)
    Public Sub File_Open(ByVal FileName As String)
        ' Walks back from the end of the path to the last separator and notes the first dot met,
        ' so only the last dot splits the name from the extension. "D:\Work\T0012.V01" gives
        ' Directory "D:\Work", Name "T0012", Ext "V01", Direction "T" and ExtHdr "HDR_01". The
        ' path must contain a separator.
        Dim LenChar, PointPos As Integer

        FileSection = FileName

        LenChar = Len(FileName)
        PointPos = 0
        Do While Mid(FileSection, LenChar, 1) <> "\" And Mid(FileSection, LenChar, 1) <> "/"
            If Mid(FileSection, LenChar, 1) = "." And PointPos = 0 Then
                PointPos = LenChar
            End If
            LenChar -= 1
        Loop
        Direction = UCase(Mid(FileSection, LenChar + 1, 1))
        Name = Mid$(FileSection, LenChar + 1, PointPos - LenChar - 1)
        Ext = Mid$(FileSection, PointPos + 1)
        ExtHdr = "HDR_" & Mid(Ext, Len(Ext) - 1)
        Directory = Mid$(FileSection, 1, LenChar - 1)

        ChDir(ApplicationPath)
        Dim DirTmp, DirHD3 As String
        Dim IdSwath As Integer
        ' For a processed extension, the DT header is read first, and is created from the DT file
        ' when missing. GetHeader keeps most fields whose tags it does not find, so values absent
        ' from the extension's own header come from the DT header.
        If UCase(Ext) <> "DT" Then
            ' If the .dt file exists, if the .hdr file not exists, then I will create a standard .hdr file
            DirTmp = Directory & "\" & Name & ".DT"
            DirHD3 = Directory & "\" & Name & ".HDR_DT"
            If My.Computer.FileSystem.FileExists(DirHD3) = False And My.Computer.FileSystem.FileExists(DirTmp) Then
                WriteHeaderDT(DirTmp, Len(DirTmp))
            End If

            ' imposta header
            Call GetHeader(DirHD3)

        End If
        ' If this extension has no header, one is generated from the data file itself before it is
        ' read.
        If My.Computer.FileSystem.FileExists(Directory & "\" & Name & "." & ExtHdr) = False Then
            WriteHeaderDT(FileName, Len(FileName))
        End If

        Call GetHeader(Directory & "\" & Name & "." & ExtHdr)
        ' ProcessSettings.Init receives this object once the header is loaded. GetPropVel runs
        ' last, so a velocity from PVel.Dat, with its YCell, overrides the header's.
        Call ProcessSettings.Init(Me)

        ' Set the propagation velocity peculiar of the environment
        Call GetPropVel()
    End Sub

    ' Verify all present markers
    Public Sub GetMarkersCode()
        ' Refills MkrByte with one code per sweep from the native reader. For an inverted profile
        ' the codes are reversed to match the displayed sweep order.
        Dim IdSweep, IdSample, Kad1 As Integer

        ' Codes are written from index 1, one per sweep, in the order the sweeps show.
        ReDim MkrByte(CampX)
        Call LoadMarkersFromDT(MkrByte(1), CampX)
        ' Reverses only elements 1 to CampX, leaving element 0 in place.
        If InvertedDirection Then Array.Reverse(MkrByte, 1, CampX)
        ' visualizzazione mkr
        For IdSweep = 1 To CampX
            If MkrByte(IdSweep) > 0 Then
                MkrByte(IdSweep) = MkrByte(IdSweep)
            End If
        Next
    End Sub

    ' File in acquisizione
    Public Function FileScan_Open(ByVal FileName As String, ByVal NumChannels As Integer, ByVal CodeOP As Integer, ByVal BScan As BScan_Basic_Functions) As Boolean
        ' Reads one channel of a scanner acquisition. The template BScan supplies the geometry,
        ' the file's channel table places the channel's first sweep, and only records of this
        ' channel with code CodeOP become sweeps. Returns True when more than 8 sweeps were read.
        Dim IdCh, NReadOK, NRec As Integer
        Dim CodeRead As Short
        Dim IdChannelRead, JStartSweep As Short
        Dim SweepInit, IdSweep, IdSample, KAD As Integer
        Dim CodeScan() As Integer
        Dim JBuffer() As Short
        Dim IsOK As Boolean
        Dim TimeStamp As Short
        Dim WheelCounter As Integer

        ChDir(ApplicationPath)

        ' copia i vari parametri da file esterno per consentire il Read(Idchannel) dei dati
        Data_CopyHeaderFronThis(BScan)
        Call OpenInFileScan(CampY, FileName, Len(FileName))

        ReDim CodeScan(CInt(CampY / 2 + 8))
        NRec = 0
        ' CodeScan(1) receives the number of channels, followed by a triple per channel read here
        ' as channel id, first sweep and last sweep. The triple of channel IdCh starts at (IdCh -
        ' 1) * 3 + 2, so channel 2 uses entries 5, 6 and 7.
        ReadHeaderScan(SweepInit, NRec, CodeScan(1))

        For IdCh = 1 To Math.Min(CodeScan(1), NumChannels)
            IdSweep = (IdCh - 1) * 3 + 2
            If CodeScan(IdSweep) = IdChannel And CodeRead = 0 Then
                ' messo qui perche' cosi' presente una sola volta
                CampX = CodeScan(IdSweep + 2) - CodeScan(IdSweep + 1) + 1
                ' The channel's first sweep moves the start: a first sweep of 11 with XCell 0.1
                ' adds 1.0 to XOffset.
                XOffset = XOffset + (CodeScan(IdSweep + 1) - 1) * XCell
                JStartSweep = CodeScan(IdSweep + 1) - 1
            End If
        Next

        XMax = XOffset + (CampX - 1) * XCell
        ' Data gets room for 100 sweeps beyond the table's count, and CampX then restarts at 0 to
        ' count the records actually stored.
        CampAll = (CampX + 100) * CampY
        ReDim Data(CampAll)
        DataSigma = 0.0

        NReadOK = 0
        ReDim JBuffer(CampY)
        NRec += 1
        CampX = 0
        Do While NRec > 0
            ' NRec is the running record number. A negative value closes the file and ends the
            ' loop.
            ReadLineScan(NRec, IdChannelRead, CodeRead, TimeStamp, WheelCounter, JBuffer(1))
            If NRec < 0 Then
                CloseInFileScan()
            ElseIf IdChannelRead = IdChannel And CodeRead = CodeOP Then
                CampX += 1
                JStartSweep += 1
                For IdSample = 1 To CampY
                    KAD = (CampX - 1) * CampY + IdSample
                    NReadOK += 1
                    ' Each 16-bit sample is scaled so the full Short range spans about -10 to 10:
                    ' 16384 becomes 5.0.
                    Data(KAD) = JBuffer(IdSample) * (10.0 / 32768.0)
                    DataSigma += Data(KAD) * Data(KAD)
                Next
            End If
            If NRec > 0 Then
                NRec += 1
            End If
        Loop
        ' Root mean square over the samples stored, with the count floored at 1 for an empty
        ' channel.
        DataSigma = Math.Sqrt(DataSigma / Math.Max(NReadOK, 1))
        Call ProcessSettings.Init(Me)
        IsOK = CampX > 8
        ' ValidCampY is set to the full sweep length, and CampAll drops the spare room to match
        ' the sweeps actually read.
        ValidCampY = CampY
        CampAll = CampX * CampY
        Return IsOK
    End Function


    ' file di data (.DT or .VXX)
    Public Function File_ReOpenWithThisExtension(ByVal Ext As String) As Boolean
        ' Reopens this profile with another extension, but only when that file exists; otherwise
        ' it returns False and leaves every field as it was. The parameter hides the Ext field,
        ' which File_Open sets anew.
        Dim FileNameData As String

        File_ReOpenWithThisExtension = False
        FileNameData = Directory & "\" & Name & "." & Ext
        If My.Computer.FileSystem.FileExists(FileNameData) Then
            Call File_Open(FileNameData)
            File_ReOpenWithThisExtension = True
        End If
    End Function

#End Region

#Region "Radargram Information"

    ' Loads the Header File including extension
    ' file di header (ad es. .h2a, .HD3, .hdr_v1)
    Private Sub GetHeader(ByRef FileHeader As String)
        ' Reads a tagged text header in which each tag line is followed by its values, read with
        ' Input; unknown lines are skipped. Fields whose tag is absent keep their current values,
        ' except InvertedDirection, the process commands and the markers, which start empty.
        ' Afterwards it derives the offsets, cell sizes, clip window and polarization.
        Dim I, Param As Integer
        Dim FileNumber As Short
        Dim SinglPointIn As String
        Dim CharIn As String
        Dim Buffer(64) As String
        Dim NPoint As Integer
        Dim SingPointIntent As SinglePoint
        Dim CoordOutLab As String
        Dim FixedCode As Integer
        Dim IsFixedCode, IsOld As Boolean
        Dim LenChar As Single
        Dim FileTmp As String

        ' definisce i valori di default delle variabili
        IsFixedCode = False
        InvertedDirection = False

        ' apre file di header
        If My.Computer.FileSystem.FileExists(FileHeader) Then
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileHeader, OpenMode.Input)

            ' Loads the Process Commands
            ProcessCommands = New Collection
            Param = 0
            Markers.Clear()
            Do While EOF(FileNumber) = False
                SinglPointIn = LineInput(FileNumber)
                CoordOutLab = UCase(SinglPointIn)

                If CoordOutLab = "<VERSION>" Then
                    ' The version number is read only to move past it.
                    Input(FileNumber, I)
                ElseIf CoordOutLab = "<CAMP>" Then
                    Input(FileNumber, CampX)
                    Input(FileNumber, CampY)
                    CampAll = CampX * CampY
                ElseIf CoordOutLab = "<INVERTED_DIRECTION>" Then
                    InvertedDirection = True
                ElseIf CoordOutLab = "<X_CELL>" Then
                    Input(FileNumber, XCell)
                ElseIf CoordOutLab = "<Y_TIME_CELL>" Then
                    Input(FileNumber, YTimeCell)
                ElseIf CoordOutLab = "<PROP_VEL>" Then
                    Input(FileNumber, PropVel)
                ElseIf CoordOutLab = "<T_SOIL_SAMPLE>" Then
                    Input(FileNumber, TSoilSample)
                    ' The stored time is consumed and then forced to 0, so the IndexYOffset
                    ' computed below comes out as 1 for a header carrying this tag.
                    TSoilSample = 0.0!
                ElseIf CoordOutLab = "<ID_SWAT>" Then
                    Input(FileNumber, IdSwat)
                ElseIf CoordOutLab = "<ID_SCAN>" Then
                    Input(FileNumber, IdScan)
                ElseIf CoordOutLab = "<ID_CHANNEL>" Then
                    Input(FileNumber, IdChannel)
                ElseIf CoordOutLab = "<X_OFFSET>" Then
                    ' The mounting offsets are kept apart from XOffset and YOffset, which add the
                    ' antenna midpoint to them at the end.
                    Input(FileNumber, XOffsetMounting)

                ElseIf CoordOutLab = "<REF_COORD>" Then
                    Input(FileNumber, YOffsetMounting)

                ElseIf CoordOutLab = "<TX>" Then
                    Input(FileNumber, IdTx)
                    Input(FileNumber, XTx)
                    Input(FileNumber, YTx)
                    Input(FileNumber, AlphaTx)
                    Input(FileNumber, FreqTx)
                    ' Frequencies below 1 are read as GHz and turned to MHz; 0.6 becomes 600.
                    If FreqTx < 1.0! Then
                        FreqTx = FreqTx * 1000.0
                    End If

                ElseIf CoordOutLab = "<RX>" Then
                    Input(FileNumber, IdRx)
                    Input(FileNumber, XRx)
                    Input(FileNumber, YRx)
                    Input(FileNumber, AlphaRx)
                    Input(FileNumber, FreqRx)
                    If FreqRx < 1.0! Then
                        FreqRx = FreqRx * 1000.0
                    End If
                ElseIf CoordOutLab = "<N_REC_DATA>" Then
                    Input(FileNumber, NRecData)
                ElseIf CoordOutLab = "<AD_OFFSET>" Then
                    Input(FileNumber, AD_Offset)

                ElseIf CoordOutLab = "<PROCESS>" Then
                    Param += 1
                    ' The command is on the line after its tag. Buffer doubles when full.
                    If Param > UBound(Buffer) Then ReDim Preserve Buffer(2 * UBound(Buffer))
                    Buffer(Param) = LineInput(FileNumber)
                    ProcessCommands.Add(Buffer(Param))

                ElseIf CoordOutLab = "<MARKER>" Then
                    ' ReadMarker2 adds its markers with code 9, and File_SaveHD3 writes every
                    ' marker into the header. A header holding any code 9 marker therefore skips
                    ' ReadMarker2 below, so the text markers are not added twice.
                    SingPointIntent = New SinglePoint

                    Input(FileNumber, SingPointIntent.IdSWeep)
                    Input(FileNumber, SingPointIntent.Code)

                    If SingPointIntent.Code = 9 Then
                        IsFixedCode = True
                    End If

                    Markers.Add(SingPointIntent)
                End If
            Loop

            ' Closes the Radargram Header
            FileClose(FileNumber)
        End If

        ' Number of the command inherited by other scans
        NInheritedCommands = ProcessCommands.Count

        ' The file name of the .txt header file where any marker is present in
        If IsFixedCode = False Then

            ' The text markers go through AddMarker, which places each one by sweep among the
            ' header markers.
            Call ReadMarker2()

        End If

        ' Set the Depth Time 0
        IndexYOffset = CInt(TSoilSample / YTimeCell + 1)

        ' definisce altri parametri
        YCell = YTimeCell * PropVel / 2.0!
        ' An inverted profile mirrors the antenna layout and moves the mounting offset back by the
        ' profile length. Example: offset 2 with 101 sweeps of 0.1 gives -8. Its markers move with
        ' their sweeps and stay sorted: stored sweep 3 of 10 shows as sweep 8.
        If InvertedDirection = True Then
            For I = 1 To Markers.Count
                SingPointIntent = Markers(I)
                SingPointIntent.IdSWeep = CampX - SingPointIntent.IdSWeep + 1
                Markers.Remove(I)
                Markers.Add(SingPointIntent, , 1)
            Next
            XTx = -XTx
            YTx = -YTx
            XRx = -XRx
            YRx = -YRx

            X0 = (XTx + XRx) / 2.0!
            Y0 = (YTx + YRx) / 2.0!
            XOffsetMounting = XOffsetMounting - (CampX - 1) * XCell
        End If
        X0 = (XTx + XRx) / 2.0!
        Y0 = (YTx + YRx) / 2.0!
        ' Only the X separation counts here.
        DBistatic = Abs(XTx - XRx)
        ' XOffset is the X of sweep 1: a mounting offset of 2 with antennas at 0.1 and 0.3 gives
        ' 2.2, and 101 sweeps of 0.1 then put XMax at 12.2.
        XOffset = XOffsetMounting + X0
        XMax = XOffset + (CampX - 1) * XCell

        ' memorizza dati zoom x se previsto
        If PartialRead = True Then
            ' The clip is clamped to the profile, the full-file values are saved, and the profile
            ' is redefined as the window. A profile from 0 to 10 with XCell 0.1, midpoint 0 and
            ' clip 2 to 5 gives CampX 31 and full-file sweeps 21 to 51. CampAll keeps the full
            ' size here; File_LoadAllData recomputes it.
            XClipMin = Math.Max(XClipMin, XOffset)
            XClipMax = Math.Min(XClipMax, XMax)
            CampX0 = CampX
            XOffset0 = XOffset

            XOffsetMounting = XClipMin - X0
            CampX = (XClipMax - XClipMin) / XCell + 1
            XOffset = XOffsetMounting + X0
            XMax = XOffset + (CampX - 1) * XCell

            IdSweepClipMin = CInt((XClipMin - XOffset0) / XCell + 1)
            IDSWeepClipMax = IdSweepClipMin + CampX - 1
        End If

        ' YOffset adds the antenna midpoint to the mounting reference coordinate.
        YOffset = YOffsetMounting + Y0
        ' Angles within 0.001 of 0, or both at 180, give HH; both at 89 or more in magnitude give
        ' VV; the mixed cases give VH or HV, so Tx at 90 with Rx at 0 is VH. The 180 test comes
        ' before the VV test, which 180 would also pass. Other angle pairs leave Polarization
        ' unchanged.
        If Math.Abs(AlphaTx) <= 0.001 And Math.Abs(AlphaRx) <= 0.001 Then
            Polarization = "HH"
        ElseIf Math.Abs(AlphaTx - 180.0!) <= 0.001 And Math.Abs(AlphaRx - 180.0!) <= 0.001 Then
            Polarization = "HH"
        ElseIf Math.Abs(AlphaTx) >= 89.0! And Math.Abs(AlphaRx) >= 89.0! Then
            Polarization = "VV"
        ElseIf Math.Abs(AlphaTx) >= 89.0! And Math.Abs(AlphaRx) <= 0.001 Then
            Polarization = "VH"
        ElseIf Math.Abs(AlphaTx) <= 0.001 And Math.Abs(AlphaRx) >= 89.0! Then
            Polarization = "HV"
        End If
    End Sub

    ' Loads the markers in text files
    Private Sub ReadMarker2()
        ' Reads user markers from "Mark", plus characters 5 to 8 of Name, plus ".txt": Name
        ' "LM030027" gives "Mark0027.txt".
        Dim IdMarker, IdSWeep, IdChannel As Integer
        Dim Depth As Single

        Dim FileIn, SingPointIn As String
        Dim FileNumber As Integer
        Dim MarkerName As String
        Dim NFields As Integer

        Dim Buffer() As String

        FileIn = Directory & "\Mark" & Mid(Name, 5, 4) & ".txt"

        ' apre file markers in formato testo
        If My.Computer.FileSystem.FileExists(FileIn) Then
            FileNumber = FreeFile()
            FileOpen(FileNumber, FileIn, OpenMode.Input)
            SingPointIn = LineInput(FileNumber)
            ' An optional leading <VERSION> block is skipped up to its closing tag.
            If SingPointIn = "<VERSION>" Then
                Do While SingPointIn <> "</VERSION>"
                    SingPointIn = LineInput(FileNumber)
                Loop
            End If

            Do While EOF(FileNumber) = False
                SingPointIn = LineInput(FileNumber)

                ' The line after each <USER MARKER> tag holds the channel, sweep, depth and an
                ' optional name, separated by commas. Lines with fewer than three fields are
                ' ignored, and the depth is rounded to a whole number.
                If SingPointIn = "<USER MARKER>" Then
                    SingPointIn = LineInput(FileNumber)
                    ReDim Buffer(0)
                    Utility.ParserString(SingPointIn, ",", NFields, Buffer)
                    If NFields >= 3 Then
                        IdChannel = CInt(Buffer(1))
                        IdSWeep = CInt(Buffer(2))
                        Depth = CInt(Buffer(3))
                        MarkerName = ""
                        If NFields = 4 Then
                            MarkerName = Buffer(4)
                        End If
                        ' Every text marker gets code 9, the code that makes GetHeader skip this
                        ' file once the markers have been saved into the header.
                        AddMarker(9, IdChannel, IdSWeep, Depth, MarkerName) 'piastra metallica
                    End If
                End If

            Loop
            FileClose(FileNumber)
        End If

    End Sub

    ' Adds a marker to the collection, ordered by sweep position
    Private Sub AddMarker(ByVal Code As Integer, ByVal IdChannel As Integer, ByVal IdSWeep As Integer, ByVal Depth As Single, ByRef Name As String)
        Dim PointInCand As New SinglePoint
        Dim i As Integer

        ' block position
        PointInCand.IdSWeep = IdSWeep
        PointInCand.Code = Code
        ' TCoord is the marker's X: sweep 21 with XOffset 1 and XCell 0.05 gives 2.0.
        PointInCand.TCoord = (IdSWeep - 1) * XCell + XOffset
        PointInCand.Depth = Depth
        PointInCand.Name = Name
        PointInCand.IdChannel = IdChannel

        ' A marker past the last one goes at the end. Otherwise it is inserted before the first
        ' marker at the same or a later sweep: with markers at 10, 20 and 30, a new marker for
        ' sweep 20 goes to position 2, ahead of the existing 20.
        If Markers.Count = 0 Then
            Markers.Add(PointInCand)
        ElseIf PointInCand.IdSWeep > Markers(Markers.Count).IdSWeep Then
            Markers.Add(PointInCand)
        Else
            i = 1
            Do While PointInCand.IdSWeep > Markers(i).IdSWeep
                i += 1
            Loop
            Markers.Add(PointInCand, , i)
        End If
    End Sub

    ''' <summary>
    ''' Writes the samples with the native HD3 writer to "V" &amp; ExtId, and the header to "HDR_"
    ''' &amp; ExtId; "01" gives ".V01" and ".HDR_01", the pair File_Open derives from the data
    ''' extension. The header uses the tags GetHeader reads, and WriteLine produces output that
    ''' Input reads back.
    ''' </summary>
    Public Sub File_SaveHD3(ByVal ExtId As String)
        Dim FileNumberHDR_, FileNumberHD3_ As Integer ' Number file HDR_ e HD3_
        Dim FileNameDataHDR_, FileNameDataHD3_, FileNameData As String ' nome files
        Dim IdSWeep, IdSinglePoint, Divideloverlap, IVer, IdSampleMarker As Integer

        IdSampleMarker = 0

        ' Define the output file name
        FileNameDataHD3_ = "V" & ExtId
        FileNameDataHDR_ = "HDR_" & ExtId

        ' scrive dati nel file da BSCAN .HD3
        FileNameData = Directory & "\" & Name & "." & FileNameDataHD3_

        ChDir(ApplicationPath)
        Call SetName(FileNameData, Len(FileNameData))
        Call WriteDataHD3File(CampX, CampY, Data(1))

        ' scrive header nel file da BSCAN .HD3
        FileNumberHDR_ = FreeFile()

        FileOpen(FileNumberHDR_, Directory & "\" & Name & "." & FileNameDataHDR_, OpenMode.Output)

        ' scrive info varie da BSCAN .HDR
        PrintLine(FileNumberHDR_, "<VERSION>")
        WriteLine(FileNumberHDR_, 1)
        PrintLine(FileNumberHDR_, "<CAMP>")
        WriteLine(FileNumberHDR_, CampX, CampY)
        PrintLine(FileNumberHDR_, "<X_CELL>")
        WriteLine(FileNumberHDR_, XCell)
        PrintLine(FileNumberHDR_, "<Y_TIME_CELL>")
        WriteLine(FileNumberHDR_, YTimeCell)
        PrintLine(FileNumberHDR_, "<PROP_VEL>")
        WriteLine(FileNumberHDR_, PropVel)
        PrintLine(FileNumberHDR_, "<T_SOIL_SAMPLE>")
        WriteLine(FileNumberHDR_, TSoilSample)

        PrintLine(FileNumberHDR_, "<ID_SWAT>")
        WriteLine(FileNumberHDR_, IdSwat)
        PrintLine(FileNumberHDR_, "<ID_SCAN>")
        WriteLine(FileNumberHDR_, IdScan)
        PrintLine(FileNumberHDR_, "<ID_CHANNEL>")
        WriteLine(FileNumberHDR_, IdChannel)

        PrintLine(FileNumberHDR_, "<X_OFFSET>")
        ' The mounting offsets and antenna positions are written as held in memory, which for an
        ' inverted profile are already mirrored, and no <INVERTED_DIRECTION> tag is written.
        WriteLine(FileNumberHDR_, XOffsetMounting)
        PrintLine(FileNumberHDR_, "<REF_COORD>")
        WriteLine(FileNumberHDR_, YOffsetMounting)
        PrintLine(FileNumberHDR_, "<TX>")
        WriteLine(FileNumberHDR_, IdTx, XTx, YTx, AlphaTx, FreqTx)
        PrintLine(FileNumberHDR_, "<RX>")
        WriteLine(FileNumberHDR_, IdRx, XRx, YRx, AlphaRx, FreqRx)
        PrintLine(FileNumberHDR_, "<N_REC_DATA>")
        WriteLine(FileNumberHDR_, NRecData)
        PrintLine(FileNumberHDR_, "<AD_OFFSET>")
        WriteLine(FileNumberHDR_, AD_Offset)

        ' markers
        For IdSinglePoint = 1 To Markers.Count
            PrintLine(FileNumberHDR_, "<MARKER>")
            ' Markers are written in list order, with their current sweep numbers.
            WriteLine(FileNumberHDR_, Markers(IdSinglePoint).IdSWeep, Markers(IdSinglePoint).Code)
        Next

        ' process commands applied to the scan
        For IVer = 1 To ProcessCommands.Count
            ' Each command goes on the line after its tag, as GetHeader reads it, so reopening the
            ' file inherits the commands.
            PrintLine(FileNumberHDR_, "<PROCESS>")
            PrintLine(FileNumberHDR_, CStr(ProcessCommands(IVer)))
        Next
        FileClose(FileNumberHDR_)

    End Sub

    ''' <summary>
    ''' Writes the whole profile as a DT-format file with Ext_DT as its extension, then has
    ''' WriteHeaderDT build the file's header.
    ''' </summary>
    Public Sub File_WriteData(ByVal Ext_DT As String)
        Dim DirR As String
        Dim LrCoord, TrCoord As Single

        ' Direction "L" writes the X mounting offset as the transversal coordinate and the Y
        ' reference as the longitudinal one; any other direction swaps them.
        If Direction = "L" Then
            TrCoord = XOffsetMounting
            LrCoord = YOffsetMounting
        Else
            TrCoord = YOffsetMounting
            LrCoord = XOffsetMounting
        End If

        DirR = Directory & "\" & Name & "." & Ext_DT

        ChDir(ApplicationPath)
        Call SetName(DirR, Len(DirR))

        ' The Y antenna coordinates go into the XTx and XRx slots and the X ones into the YTx and
        ' YRx slots, the same order File_WritePartialFile and File_WriteReductedFile use.
        Call WriteFileDT(CampX, CampY, YTx, XTx, _
            YRx, XRx, FreqTx, _
            AlphaTx, AlphaRx, _
            TrCoord, LrCoord, XOffsetMounting, TSoilSample, _
            IdSwat, IdScan, IdChannel, _
            PropVel, XCell, _
            YTimeCell, AD_Offset, Data(1))

        ' scrive header nel file da BSCAN .HDR
        Call WriteHeaderDT(DirR, Len(DirR))
    End Sub

    ''' <summary>
    ''' Loads the samples after File_Open. The file is read straight into Data when no clip is
    ''' active (CampX0 is 0) or the clip covers the whole file; otherwise the whole file is read
    ''' into Data0 and the window is copied out. DataSigma is then recomputed, and an inverted
    ''' profile is mirrored.
    ''' </summary>
    Public Sub File_LoadAllData()
        Dim IdDepth, IdSwat, NCorr1, IdSampleT As Integer
        Dim IdSWeepIn1, IdSWeepIn2, IdSWeepOut2 As Integer
        Dim RIdSWeepIn1, RIdSWeepIn2, RIdSWeepOut2, IdSample, IdSWeepIn1R, IdSWeepOut2R As Integer
        Dim IdSWeep, KAD, KAD1, KADOut1, KadOut2, KAD0, GoNext As Integer
        Dim Camp0, IdSample0, KAD00 As Integer
        Dim SoilCorr As Single
        Dim SoilCorr_Old As Single
        Dim Data0() As Single
        Dim IdStart, IdEnd, Temp As Integer
        Dim Power() As Single


        ChDir(ApplicationPath)

        Call SetName(FileSection, Len(FileSection))

        If CampX = CampX0 Or CampX0 = 0 Then
            ReDim Data(CampAll)
            IdSWeepIn1 = 1
            IdSWeepIn2 = CampX
            If UCase(Mid(Ext, 1, 1)) = "V" Then
                Call LoadFromHD3File(CampX, CampY, Data(1))

            Else
                ' For the full range the mirrored bounds are again 1 and CampX: with 100 sweeps,
                ' 100 - 100 + 1 = 1 and 100 - 1 + 1 = 100.
                If InvertedDirection Then
                    Temp = IdSWeepIn1
                    IdEnd = IdSWeepIn2
                    IdSWeepIn1 = CampX - IdEnd + 1
                    IdSWeepIn2 = CampX - Temp + 1

                End If
                Call LoadDataDTFromZero(IdSWeepIn1, IdSWeepIn2, Data(1), CampAll)

            End If
        Else

            ' CampAll is recomputed for the window, since GetHeader left it at the full size.
            CampAll = CampX * CampY
            Camp0 = CampY * CampX0
            ReDim Data0(Camp0)
            ReDim Data(CampAll)
            If UCase(Mid(Ext, 1, 1)) = "V" Then
                Call LoadFromHD3File(CampX0, CampY, Data0(1))
            Else
                Call LoadDataDTFromZero(1, CampX0, Data0(1), Camp0)
            End If

            ' Whole sweeps to skip before the window, never negative: XOffset0 0, XOffset 2 and
            ' XCell 0.1 skip 20 sweeps, so the copy starts at full-file sweep 21.
            IdSWeepIn1 = Math.Max(CInt((XOffset - XOffset0) / XCell), 0)
            ' An inverted profile is stored last sweep first: the window is counted from the end,
            ' and DataInversion below puts it in order.
            If InvertedDirection Then IdSWeepIn1 = CampX0 - CampX - IdSWeepIn1
            ' The copy moves CampAll consecutive values, which are whole sweeps because CampAll is
            ' CampX * CampY. For an inverted profile with 101 stored sweeps, a 31-sweep window and
            ' 20 to skip, copying starts after stored sweep 50.
            KAD = 0
            KAD0 = IdSWeepIn1 * CampY
            For IdSample = 1 To CampAll
                KAD += 1
                KAD0 += 1
                Data(KAD) = Data0(KAD0)
            Next

            ' Releases the full-file buffer.
            ReDim Data0(0) 'basta cancellare i dati
        End If

        ' Root mean square over the samples from IndexYOffset on, in every sweep. The mirroring
        ' done afterwards does not change it.
        DataSigma = 0.0!
        NCorr1 = 0
        For IdSWeep = 1 To CampX
            For IdSample = IndexYOffset To CampY
                KAD = (IdSWeep - 1) * CampY + IdSample

                NCorr1 += 1
                DataSigma += Data(KAD) * Data(KAD)
            Next
        Next
        DataSigma = Math.Sqrt(DataSigma / NCorr1)

        If InvertedDirection Then
            DataInversion()
        End If

    End Sub

    ''' <summary>
    ''' Swaps sweep 1 with sweep CampX, sweep 2 with sweep CampX - 1, and so on, reversing the order
    ''' in place.
    ''' </summary>
    Private Sub DataInversion()
        Dim n As Integer
        Dim Sweep1, Sweep2 As Integer
        Dim IdSample, KadS1, KadS2 As Integer
        Dim DataBuffer As Single

        ' CampX / 2 is rounded on assignment with ties to even, so for an odd count the middle
        ' sweep may be included and swapped with itself. 7 sweeps give n = 4 and the pairs 1-7,
        ' 2-6, 3-5 and 4-4, while 5 sweeps give n = 2.
        n = CampX / 2
        For Sweep1 = 1 To n
            Sweep2 = CampX - Sweep1 + 1
            KadS1 = (Sweep1 - 1) * CampY
            KadS2 = (Sweep2 - 1) * CampY
            For IdSample = 1 To CampY
                DataBuffer = Data(KadS1 + IdSample)
                Data(KadS1 + IdSample) = Data(KadS2 + IdSample)
                Data(KadS2 + IdSample) = DataBuffer
            Next
        Next
    End Sub

#End Region

#Region "File_Write"

    ' Write total data
    Public Sub File_WritePartialFile(ByVal FileName As String, ByVal IdSweep1 As Integer, ByVal IdSweep2 As Integer)
        ' Writes sweeps IdSweep1 to IdSweep2 as a new DT file with their marker codes, then cuts
        ' the matching info and GPS files. Pieces must be written starting with IdSweep1 = 1,
        ' because that call loads Data and MkrByte, which the later calls for the same profile
        ' reuse.
        Dim FileTmp As String
        Dim IdSWeep, IdSample, NCorr1, CampUsed, IdSample0, Length, KAD0, KADOut0, NIdsample, IVer As Integer
        Dim SweepInit1 As Integer
        Dim SweepOut(), JStartSweep As Single
        Dim Informations As String
        Dim IdStrp As Integer
        Dim FileNumber1, FileNumber2 As Short

        ' A Static local in an instance method lives per object across calls. Once a code 7 marker
        ' has been seen, it stays True.
        Static CanCopyInfoFile As Boolean = False
        Dim FileInfo, NewFileInfo As String


        'GEO FILE
        Dim FileGeo, FileGeoPartial As String

        ' È uno dei primi files... (FileShot 1) sennò significa che sta inglobando.
        If IdSweep1 = 1 Then
            ' Reloads the samples and the per-sweep marker codes; the codes are reversed for an
            ' inverted profile, like the samples.
            Call File_LoadAllData()
            ReDim MkrByte(CampX)
            LoadMarkersFromDT(MkrByte(1), CampX)
            If InvertedDirection Then Array.Reverse(MkrByte, 1, CampX)

            For IdSWeep = 1 To CampX
                If MkrByte(IdSWeep) = 7 Then
                    CanCopyInfoFile = True
                End If
            Next
        End If

        CampUsed = (IdSweep2 - IdSweep1 + 1)
        Length = CampUsed * CampY
        ' Mounting offset of the first sweep written, passed as the X offset of the piece;
        ' reopening adds the Tx-Rx midpoint. Example: IdSweep1 101, offset 0 and XCell 0.05 give 5.0.
        JStartSweep = (IdSweep1 - 1) * XCell + XOffsetMounting
        ' SweepOut takes the piece's samples in the same sweep-major order, starting at index 1.
        ReDim SweepOut(Length)
        NIdsample = 0
        KAD0 = (IdSweep1 - 1) * CampY
        For IdSWeep = IdSweep1 To IdSweep2
            For IdSample = 1 To CampY
                KAD0 += 1
                NIdsample += 1
                SweepOut(NIdsample) = Data(KAD0)
            Next
        Next

        ChDir(ApplicationPath)
        SetName(FileName, Len(FileName))

        ' Only the coordinate matching Direction is updated from the reference; the other keeps
        ' its previous value.
        If Direction = "T" Then
            TCoord = YOffsetMounting
        Else
            LCoord = YOffsetMounting
        End If
        ' MkrByte(IdSweep1) hands the writer the marker codes from the piece's first sweep onward,
        ' one per written sweep.
        WriteFileDTMkrs(CampUsed, CampY, YTx, XTx, YRx, XRx, FreqTx, AlphaTx, AlphaRx, TCoord, LCoord, JStartSweep, TSoilSample, IdSwat, IdScan, IdChannel, PropVel, XCell, YTimeCell, AD_Offset, MkrByte(IdSweep1), SweepOut(1))

        WriteHeaderDT(FileName, Len(FileName))

        ' anche il file info va spezzato cosi' come il markers fisso.
        ' Deve entrare solo per il canale 1
        If IdChannel = 1 Then
            ' The new info name takes the four characters just before a two-character extension of
            ' FileName: "LM010005.DT" gives "Info0005.txt".
            FileInfo = Directory & "\Info" & Mid(Name, 5, 4) & ".txt"
            NewFileInfo = Directory & "\Info" & Mid(FileName, Len(FileName) - 6, 4) & ".txt"

            If My.Computer.FileSystem.FileExists(FileInfo) Then
                Call WriteInfoFile(FileInfo, NewFileInfo, IdSweep1, IdSweep2)
            End If


        End If


        FileGeo = Directory & "\" & Name & ".gps"

        ' The GPS piece is FileName with its last two characters replaced by "gps", so a ".DT"
        ' piece gets a ".gps" file beside it.
        FileGeoPartial = Mid(FileName, 1, Len(FileName) - 2) & "gps"


        If My.Computer.FileSystem.FileExists(FileGeo) Then

            If CanCopyInfoFile = True Then ' at least one marker found
                ' Cut the GPS file
                Dim IdSweepPrev, IdSweepPrev1, IdSweepRead As Integer
                Dim SinglPointIn As String
                Dim FileNumberPrev, FileNumberNew As Integer  ' Number of the input and output file

                IdSweepPrev = 0
                IdSweepPrev1 = 0
                SinglPointIn = ""

                For IVer = 1 To IdSweep2

                    If MkrByte(IVer) = 7 Then
                        IdSweepPrev += 1

                        If IdSweepPrev1 = 0 And IVer >= IdSweep1 Then
                            IdSweepPrev1 = IdSweepPrev
                        End If
                    End If

                Next

                FileNumberPrev = FreeFile()
                FileNumberNew = FileNumberPrev + 1
                FileOpen(FileNumberPrev, FileGeo, OpenMode.Input)
                FileOpen(FileNumberNew, FileGeoPartial, OpenMode.Output)

                IdSweepRead = 0

                Do While EOF(FileNumberPrev) = False
                    SinglPointIn = LineInput(FileNumberPrev)
                    IdSweepRead += 1

                    If IdSweepRead >= IdSweepPrev1 And IdSweepRead <= IdSweepPrev Then
                        PrintLine(FileNumberNew, SinglPointIn)
                    End If

                Loop


                FileClose(FileNumberPrev)
                FileClose(FileNumberNew)

            Else
                My.Computer.FileSystem.CopyFile(FileGeo, FileGeoPartial)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Copies the first line, then keeps each ';'-separated line whose second field, the sweep,
    ''' lies in IdSweep1 to IdSweep2, renumbering it from 1: with the range 101 to 200, sweep 150
    ''' becomes 50. The remaining fields follow unchanged.
    ''' </summary>
    Private Sub WriteInfoFile(ByVal FileInfo As String, ByVal NewFileInfo As String, ByVal IdSweep1 As Integer, ByVal IdSweep2 As Integer)
        Dim IdxSweep, IdSweepRead, IdSweepWrite, [Type], FileNumber1 As Integer
        Dim lineRead As String
        Dim lineWrite As String
        Dim FileNumberPrev, FileNumberNew As Integer  ' Number of the input and output file
        Dim Parsed() As String

        ReDim Parsed(0)

        FileNumberPrev = FreeFile()
        FileNumberNew = FileNumberPrev + 1
        FileOpen(FileNumberPrev, FileInfo, OpenMode.Input)
        FileOpen(FileNumberNew, NewFileInfo, OpenMode.Output)


        'Solo a scopo illustrativo.
        lineRead = LineInput(FileNumberPrev)

        PrintLine(FileNumberNew, lineRead)

        Do While EOF(FileNumberPrev) = False
            lineRead = LineInput(FileNumberPrev)

            Utility.ParserString(lineRead, ";", FileNumber1, Parsed)

            IdSweepRead = CInt(Parsed(2)) ' IdSweep

            If IdSweepRead >= IdSweep1 And IdSweepRead <= IdSweep2 Then
                lineWrite = Parsed(1) & ";" & IdSweepRead - IdSweep1 + 1
                For IdxSweep = 3 To FileNumber1
                    lineWrite = lineWrite & ";" & Parsed(IdxSweep)
                Next
                PrintLine(FileNumberNew, lineWrite)
            End If
        Loop

        FileClose(FileNumberPrev)
        FileClose(FileNumberNew)
    End Sub


    ' Write Reducted File dividing the number of data with ReductionCoeff 
    Public Sub File_WriteReductedFile(ByVal FileName As String, ByVal ReductionCoeff As Integer)
        ' Averages each block of ReductionCoeff consecutive sweeps into one sweep and writes the
        ' result, with its marker codes and a cell of XCell * ReductionCoeff. For channel 1 it
        ' also converts the info and marker files. Data is released afterwards, so the profile
        ' must be reloaded before further use.
        Dim Ratio, ValueOffset, CampYReduction, ValueMarker As Single
        Dim IdSWeep, IdSample, Step1, LastPoint, CampUsed, IdSampleD As Integer
        Dim IdSampleMin, IdSampleMax, KAD, KAD0, KADOut0, NIdsample, IVer As Integer
        Dim SweepOut(), XCellReduction As Single
        Dim ValueMark() As Byte
        Dim MarkOut() As Byte
        Dim CampXReduction As Integer
        Dim FileInfo As String
        Dim NewFileInfo As String
        Dim MarkerFile As String
        Dim NewMarkerFile As String


        CampYReduction = CampY * ReductionCoeff
        ' The block count is rounded. 1003 sweeps with a coefficient of 4 give 251 blocks, the
        ' last averaging sweeps 1001 to 1003, while 1001 sweeps give 250 blocks and leave sweep
        ' 1001 out.
        CampXReduction = CampX / ReductionCoeff
        ReDim SweepOut(CampXReduction * CampY)
        ReDim ValueMark(CampXReduction)
        XCellReduction = XCell * ReductionCoeff

        Call File_LoadAllData()

        ReDim MkrByte(CampX)

        ' The codes come from Markers rather than from the DT file, so text-file markers count as
        ' well.
        For IdSWeep = 1 To CampX
            MkrByte(IdSWeep) = 0
        Next
        For IVer = 1 To Markers.Count
            MkrByte(Markers(IVer).IdSWeep) = CByte(Markers(IVer).Code)
        Next

        ' Build the sub-sweep
        KAD = 0
        ' KAD runs through Data without being reset. The blocks cover consecutive sweeps starting
        ' at sweep 1, so KAD always points at sample IdSample of sweep IdSWeep.
        For IdSampleD = 1 To CampXReduction
            IdSampleMin = (IdSampleD - 1) * ReductionCoeff + 1
            IdSampleMax = Math.Min(IdSampleD * ReductionCoeff, CampX)
            LastPoint = (IdSampleMax - IdSampleMin + 1)
            ' Each sweep is weighted by 1 / LastPoint, the size of its block, so a short last
            ' block of 3 sweeps still gives a true average.
            Ratio = 1 / LastPoint

            ' Azzera data di out
            KAD0 = (IdSampleD - 1) * CampY
            For IdSWeep = IdSampleMin To IdSampleMax
                For IdSample = 1 To CampY
                    KAD += 1
                    SweepOut(IdSample + KAD0) = SweepOut(IdSample + KAD0) + Ratio * Data(KAD)
                Next
            Next

            For IdSWeep = IdSampleMin To IdSampleMax
                ' The block keeps its largest code: codes 0, 9, 0 and 7 give 9.
                ValueMark((IdSampleD)) = Math.Max(ValueMark((IdSampleD)), MkrByte(IdSWeep)) ' Marker assigned to the centroid beams
                If ValueMark((IdSampleD)) > 0 Then
                    ValueMark((IdSampleD)) = ValueMark((IdSampleD))
                End If
            Next

        Next
        ChDir(ApplicationPath)
        SetName(FileName, Len(FileName))
        ' XOffsetMounting is written unchanged, so the reduced profile starts where the original
        ' does.
        WriteFileDTMkrs(CampXReduction, CampY, YTx, XTx, YRx, XRx, FreqTx, AlphaTx, AlphaRx, TCoord, LCoord, XOffsetMounting, TSoilSample, IdSwat, IdScan, IdChannel, PropVel, XCellReduction, YTimeCell, AD_Offset, ValueMark(1), SweepOut(1))
        WriteHeaderDT(FileName, Len(FileName))

        ReDim SweepOut(0)
        ReDim Data(0)
        ReDim MkrByte(0)
        ReDim ValueMark(0)

        ' Anche qui deve essere copiato il file info
        If IdChannel = 1 Then
            FileInfo = Directory & "\Info" & Mid(Name, 5, 4) & ".txt"
            ' The converted info and marker files keep their base names with a ".dat" extension,
            ' leaving the originals in place.
            NewFileInfo = Directory & "\Info" & Mid(Name, 5, 4) & ".dat"

            If My.Computer.FileSystem.FileExists(FileInfo) Then
                Call WriteInfoFile(FileInfo, NewFileInfo, ReductionCoeff)
            End If


            MarkerFile = Directory & "\Mark" & Mid(Name, 5, 4) & ".txt"
            NewMarkerFile = Directory & "\Mark" & Mid(Name, 5, 4) & ".dat"

            If My.Computer.FileSystem.FileExists(MarkerFile) Then
                Call WriteMarkFile(MarkerFile, NewMarkerFile, ReductionCoeff)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Keeps the first line and every line whose sweep is 1, 1 + ReductionCoeff, 1 + 2 *
    ''' ReductionCoeff and so on, renumbered as the reduced sweep that averages it.
    ''' Example with 4: sweeps 1, 5 and 9 become 1, 2 and 3.
    ''' </summary>
    Private Sub WriteInfoFile(ByVal FileInfo As String, ByVal NewFileInfo As String, ByVal ReductionCoeff As Integer)
        Dim IdLineRead, IdLineWrite, [Type], FileNumber1 As Integer
        Dim lineRead As String
        Dim lineWrite As String
        Dim FileNumberPrev, FileNumberNew As Integer  ' Number of the input and output file
        Dim Parsed() As String

        ReDim Parsed(0)

        FileNumberPrev = FreeFile()
        FileNumberNew = FileNumberPrev + 1
        FileOpen(FileNumberPrev, FileInfo, OpenMode.Input)
        FileOpen(FileNumberNew, NewFileInfo, OpenMode.Output)

        'Solo a scopo illustrativo.
        lineRead = LineInput(FileNumberPrev)
        PrintLine(FileNumberNew, lineRead)

        Do While EOF(FileNumberPrev) = False
            lineRead = LineInput(FileNumberPrev)

            Utility.ParserString(lineRead, ";", FileNumber1, Parsed)

            IdLineRead = CInt(Parsed(2)) ' IdSweep

            If (IdLineRead - 1) Mod ReductionCoeff = 0 Then
                IdLineWrite = (IdLineRead - 1) \ ReductionCoeff + 1
                lineWrite = Parsed(1) & ";" & IdLineWrite
                For [Type] = 3 To FileNumber1
                    lineWrite = lineWrite & ";" & Parsed([Type])
                Next
                PrintLine(FileNumberNew, lineWrite)
            End If
        Loop

        FileClose(FileNumberPrev)
        FileClose(FileNumberNew)
    End Sub

    ''' <summary>
    ''' Every marker line is kept; only the sweep is renumbered as the reduced sweep that averages
    ''' it. Example with 4: sweep 10 becomes 3 and sweep 14 becomes 4.
    ''' </summary>
    Private Sub WriteMarkFile(ByVal FileInfo As String, ByVal NewFileInfo As String, ByVal ReductionCoeff As Integer)
        Dim IdLineRead, IdLineWrite, [Type], FileNumber1 As Integer
        Dim lineRead As String
        Dim lineWrite As String
        Dim FileNumberPrev, FileNumberNew As Integer  ' Number of the input and output file
        Dim Parsed() As String

        ReDim Parsed(0)

        FileNumberPrev = FreeFile()
        FileNumberNew = FileNumberPrev + 1
        FileOpen(FileNumberPrev, FileInfo, OpenMode.Input)
        FileOpen(FileNumberNew, NewFileInfo, OpenMode.Output)

        'Solo a scopo illustrativo.
        lineRead = LineInput(FileNumberPrev)
        PrintLine(FileNumberNew, lineRead)

        Do While EOF(FileNumberPrev) = False
            lineRead = LineInput(FileNumberPrev)

            Utility.ParserString(lineRead, ";", FileNumber1, Parsed)

            IdLineRead = CInt(Parsed(2)) ' IdSweep

            IdLineWrite = (IdLineRead - 1) \ ReductionCoeff + 1
            lineWrite = Parsed(1) & ";" & IdLineWrite
            For [Type] = 3 To FileNumber1
                lineWrite = lineWrite & ";" & Parsed([Type])
            Next
            PrintLine(FileNumberNew, lineWrite)

        Loop

        FileClose(FileNumberPrev)
        FileClose(FileNumberNew)
    End Sub

#End Region

    ' Write Layer
    Public Sub File_WriteLayer(ByVal Code As String, ByVal Ext_Layer As String, ByVal LayerValue() As Single)
        ' Writes a text layer file with the code between <CODE> and <!CODE>, and one value per
        ' sweep, from LayerValue(1) to LayerValue(CampX), between <DATA> and <!DATA>.
        Dim FileNumber As Integer
        Dim FileNameLayer As String
        Dim IdSWeep As Integer

        'inizializza Dir file output
        FileNameLayer = Directory & "\" & Name & "." & Ext_Layer

        FileNumber = FreeFile()
        FileOpen(FileNumber, FileNameLayer, OpenMode.Output)

        PrintLine(FileNumber, "<CODE>")
        PrintLine(FileNumber, Code)
        PrintLine(FileNumber, "<!CODE>")

        PrintLine(FileNumber, "<DATA>")

        For IdSWeep = 1 To CampX
            WriteLine(FileNumber, LayerValue(IdSWeep))
        Next

        PrintLine(FileNumber, "<!DATA>")
        FileClose(FileNumber)
    End Sub


#Region "Processing Data"

    ''' <summary>
    ''' Returns the result of the settings dialog's View, which receives this object's
    ''' ProcessSettings and the object itself.
    ''' </summary>
    Public Function Process_Edit() As Boolean
        Dim Ft As New FormProcessSettings
        Process_Edit = Ft.View(Me.ProcessSettings, Me)
        Ft.Dispose()
    End Function


    ' processamento dati
    Public Function Process_Manager(ByRef ProcessType As String) As Integer
        ' Runs one processing command such as "FILTER_FIR_Y 100 800": the first word picks the
        ' routine and the words after it are its numbers. Returns 0 when the command was recorded,
        ' and 1 when the image-processing dialog was cancelled.
        Dim [Type] As Integer
        Dim NTypes As Integer
        Dim TempTypeIn(32) As String

        Dim IdProcess As Integer
        Dim FiltersTaps(16) As Integer

        ' Save the state of the data so that undo is possible
        Dim MyData As New DataStore()
        ' The snapshot is taken before any change, so undo restores the data as it was before this
        ' command.
        Call MyData.Save(CampAll, Data, ProcessCommands)

        ChDir(ApplicationPath)

        IdProcess = 0

        ' command parse 
        Call Process_Parser(ProcessType, NTypes, TempTypeIn)

        ' Missing parameter words stay empty and Val turns them into 0. Process_Parser upper-cases
        ' ProcessType through the ByRef chain, so the command recorded below is in capitals.
        Select Case TempTypeIn(1)

            Case "SUBTRACT_MEAN_X"
                IdProcess = Process_BackGroundRemoval_WND(Val(TempTypeIn(2)), Val(TempTypeIn(3)), Val(TempTypeIn(4)))

            Case "CLEAR_X"
                ' The window is the profile length plus one cell: XOffset 0, XMax 9.9 and XCell
                ' 0.1 give 10, which is 100 sweeps, all of them.
                IdProcess = Process_BackGroundRemoval_WND(XMax - XOffset + XCell, Val(TempTypeIn(2)), Val(TempTypeIn(3)))

            ' dewowing y 
            Case "CLEAR_Y"
                IdProcess = Process_Dewow()

            ' times 0 risposta terra 
            Case "SOIL_SAMPLE"
                IdProcess = Process_MoveStartTime()

            Case "APPLY_SOIL_SAMPLE"
                IdProcess = Process_ManualStartTime(Val(TempTypeIn(2)))

            Case "PROFILE_SOIL_SAMPLE"
                IdProcess = Process_ProfileStartTime()

            Case "SECOND_SOIL_SAMPLE_EXT"

            Case "SECOND_SOIL_SAMPLE_APPLY"
                IdProcess = Process_MoveSecondStartTime()

            ' filtri max y 
            Case "MAX_Y"
                IdProcess = Process_FilterMaxY(Val(TempTypeIn(2)))

            ' filtro fir y
            Case "FILTER_FIR_Y"
                IdProcess = Process_FilterFirY(Val(TempTypeIn(2)), Val(TempTypeIn(3)))

            Case "FILTER_NOTCH_Y"
                IdProcess = Process_FilterNotch(Val(TempTypeIn(2)), Val(TempTypeIn(3)))

            ' filters custom y 
            Case "FILTER_USER_Y"
                ' carica il vettore di coefficienti user
                For [Type] = 0 To 16
                    ' Tokens 2 to 18 supply taps 0 to 16, 17 taps in all.
                    FiltersTaps([Type]) = CInt(TempTypeIn([Type] + 2))
                Next
                IdProcess = Process_FilterUDY(FiltersTaps)

            ' filters custom x
            Case "FILTER_USER_X"
                ' carica il vettore di coefficienti user
                For [Type] = 0 To 16
                    FiltersTaps([Type]) = CInt(TempTypeIn([Type] + 2))
                Next
                IdProcess = Process_FilterUDX(FiltersTaps)

            ' filtro hilbert y
            Case "FILTER_HILBERT"
                IdProcess = Process_FilterHilbert()

            ' filtro fir x 
            Case "FILTER_FIR_X"
                IdProcess = Process_FilterFirX(Val(TempTypeIn(2)), Val(TempTypeIn(3)))

            ' sky calibration 
            Case "SKY_CALIBRATION"
                IdProcess = Process_SkyCalibration()

            ' guadagni lineari
            Case "STC_LIN"
                IdProcess = Process_StcLin((Val(TempTypeIn(2))))

            ' guadagni smooth evi 
            Case "STC_SMOOTH"
                IdProcess = Process_StcSmooth(Val(TempTypeIn(2)))

            ' guadagni user defined 
            Case "STC_UD"
                IdProcess = Process_StcUserDefined()

            ' Migration
            Case "MIGRATION_TD"
                IdProcess = Process_MigrationTD_step()

            ' Image processing
            Case "IMAGE_PROCESSING"
                IdProcess = Process_ImageProcessing()

            Case "RT_PROCESSING_ORFEUS"
                ' processamento real time serie di immagini 
                Dim RTP As New RTProcess
                ' Hands the samples, geometry and settings to RTProcess. The command is recorded
                ' like any other.
                RTP.ExeOrfeus(Directory, Name, CampX, CampY, YTimeCell, YCell, ProcessSettings, Data)
                IdProcess = 0
                RTP = Nothing


            Case Else

        End Select

        ' update collections
        ' The command is appended even when its Case did nothing or was unknown, but not when the
        ' image-processing dialog was cancelled (IdProcess 1). This keeps one snapshot per
        ' recorded command, so ProcessCommands and MyDataStore grow together and Process_Undo can
        ' remove one of each.
        If IdProcess = 0 Then
            ProcessCommands.Add(ProcessType)
            MyDataStore.Add(MyData)
        End If

        Return IdProcess

    End Function

    ' Command parse 
    Private Function Process_Parser(ByRef CommandIn As String, ByRef NCommands As Integer, ByRef CommandOut() As String) As Integer
        ' Splits the upper-cased command on spaces into CommandOut(1) onward and adds the count to
        ' NCommands, which the caller must pass as 0. KAD holds the position of the last non-space
        ' character, so "FILTER_FIR_Y 100 800" yields three tokens and a run of spaces yields
        ' none.
        Dim Offset, IdSWeep, KDelta, KAD As Integer

        CommandIn = UCase(CommandIn)
        KDelta = Len(CommandIn)
        Offset = 1

        For IdSWeep = 1 To KDelta

            ' A space with no character since the last token (a run of spaces) opens no token.
            ' Otherwise the last character always closes the final token, even when it is a
            ' space. The loop below trims such trailing spaces.
            If Mid(CommandIn, IdSWeep, 1) = " " And KAD < Offset Then
                Offset = IdSWeep + 1
            ElseIf IdSWeep = KDelta Then
                NCommands += 1
                KAD = IdSWeep
                CommandOut(NCommands) = Mid(CommandIn, Offset, (KAD - Offset + 1))
                Offset = IdSWeep + 1
            ElseIf Mid(CommandIn, IdSWeep, 1) = " " Or IdSWeep = KDelta Then
                NCommands += 1
                CommandOut(NCommands) = Mid(CommandIn, Offset, KAD - Offset + 1)
                Offset = IdSWeep + 1
            Else
                KAD = IdSWeep
            End If
        Next

        ' elimina spazi finali da Command
        For IdSWeep = 1 To NCommands
            ' Trims the trailing spaces that can be left on the final token.
            KDelta = Len(CommandOut(IdSWeep))
            Do While Mid(CommandOut(IdSWeep), KDelta, 1) = " "
                KDelta -= 1
            Loop
            CommandOut(IdSWeep) = Mid(CommandOut(IdSWeep), 1, KDelta)
        Next

        Return 0

    End Function

#Region "Macro"

    ' Manager Macro
    Public Function Process_Macro_Exe(ByVal FileMacro As String) As Integer
        ' Replays a macro file line by line, passing each upper-cased line to Process_Manager.
        ' STC_UD lines first load their points, and IMAGE_PROCESSING lines their options, from the
        ' lines that follow. ImgProcs is cleared first, so only the macro's image steps remain.
        ' The routine sets the MacroActive flag while it runs and always returns 0.
        MacroActive = True
        Dim Line As String
        Dim num As Integer
        Dim o As ImageProcessing

        Dim MacroUnit_In As Integer
        MacroUnit_In = FreeFile()
        FileOpen(MacroUnit_In, FileMacro, OpenMode.Input)

        ImgProcs.Clear()
        While EOF(MacroUnit_In) = False
            Line = UCase(LineInput(MacroUnit_In))

            'Automatic Gain Control, Stc loaded from file 
            If UCase(Mid(Line, 1, 6)) = "STC_UD" Then
                ' Extra words on the line are dropped. The points follow on the next lines and are
                ' read into ProcessSettings before the command runs.
                Line = "STC_UD"
                Call ProcessSettings.LoadStcUSPoints(MacroUnit_In, YCell, CampY)
            End If

            ' Load the options image processing 
            If Line = "IMAGE_PROCESSING" Then
                o = New ImageProcessing

                ' The options are read from the lines that follow, and the object is queued so
                ' Process_ImageProcessing runs it while the macro is active.
                o.LoadMacro(MacroUnit_In)

                ImgProcs.Add(o)
            End If
            ' processamento 
            num = Process_Manager(Line)
        End While
        FileClose(MacroUnit_In)

        num = 0

        MacroActive = False
        Return num
    End Function

    ' Macro Save
    Public Function Process_Macro_Save(ByVal FileMacro As String) As Integer
        ' Writes the commands added since the header was loaded, in the format Process_Macro_Exe
        ' reads back. STC_UD is followed by its points, and each IMAGE_PROCESSING by the options
        ' of the next ImgProcs entry. Always returns 0.
        Dim IVer As Integer
        Dim MacroUnit_Out As Integer
        Dim FakeError As Integer = 0

        Dim ImgProcPosition As Integer

        MacroUnit_Out = FreeFile()
        FileOpen(MacroUnit_Out, FileMacro, OpenMode.Output)

        ImgProcPosition = 0

        ' processing solo da macro
        For IVer = NInheritedCommands + 1 To ProcessCommands.Count
            PrintLine(MacroUnit_Out, CStr(ProcessCommands(IVer)))

            If CStr(ProcessCommands(IVer)) = "STC_UD" Then
                Call ProcessSettings.SaveStcUSPoints(MacroUnit_Out, YCell)
            End If

            ' If Processing that will be followed by Image Processing then I write the macro too
            If CStr(ProcessCommands(IVer)) = "IMAGE_PROCESSING" Then
                ' The position advances once per IMAGE_PROCESSING command and stops at the last
                ' entry.
                ImgProcPosition = Math.Min(ImgProcPosition + 1, ImgProcs.Count)

                ImgProcs.Item(ImgProcPosition).SaveMacro(MacroUnit_Out)
            End If

        Next

        FileClose(MacroUnit_Out)

        Return FakeError
    End Function

#End Region

#Region "Const Scale Gain"

    ''' <summary>
    ''' Runs the native dewow on each sweep, then zeroes the samples past ValidCampY, computing that
    ''' limit first if it is still 0.
    ''' </summary>
    Public Function Process_Dewow() As Integer
        ' Principal Function
        Dim IdampX, IdampY, NCorr As Integer
        Dim SweepOut() As Single

        ReDim SweepOut(CampY)
        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        For IdampX = 1 To CampX
            ' Progress is reported every 20 sweeps and at the last sweep.
            If FormBscanActive And (IdampX Mod 20 = 0 Or IdampX = CampX) Then
                FormBscan.SetProgressBar(IdampX, CampX)
            End If
            Call Data_GetSweep(IdampX, 1, CampY, SweepOut)
            Call Dewow(CampY, SweepOut(1))
            NCorr = ValidCampY + 1
            For IdampY = NCorr To CampY
                SweepOut(IdampY) = 0.0!
            Next
            Call Data_SetSweep(IdampX, SweepOut)
        Next
        Return 0

    End Function


    ''' <summary>
    ''' Band-pass filter along time, with the limits converted from MHz to Hz: 100 and 800 MHz
    ''' become 1E8 and 8E8. YTimeCell is passed as the sample interval in seconds.
    ''' </summary>
    Public Function Process_FilterFirY(ByVal FirYFreqMin_MHz As Single, ByVal FirYFreqMax_MHz As Single) As Integer
        Dim IdampX, IdampY As Integer
        Dim SweepOut() As Single
        Dim FirYFreqMin_Hz, FirYFreqMax_Hz As Single

        ReDim SweepOut(CampY)

        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        FirYFreqMin_Hz = FirYFreqMin_MHz * 1000000.0
        FirYFreqMax_Hz = FirYFreqMax_MHz * 1000000.0
        For IdampX = 1 To CampX
            If FormBscanActive And (IdampX Mod 20 = 0 Or IdampX = CampX) Then
                FormBscan.SetProgressBar(IdampX, CampX)
            End If
            Call Data_GetSweep(IdampX, 1, CampY, SweepOut)
            Call FilterFir(YTimeCell, FirYFreqMin_Hz, FirYFreqMax_Hz, CampY, SweepOut(1))
            Call Data_SetSweep(IdampX, SweepOut)
        Next
        Return 0

    End Function

    Public Function Process_FilterMaxY(ByVal DepthStep As Single) As Integer
        Dim IdampX, IdampY, HalfWindow As Integer
        Dim SweepOut() As Single

        ReDim SweepOut(CampY)

        ' The depth window becomes half a window in samples: 0.1 with YCell 0.005 gives 20 samples
        ' and a HalfWindow of 10.
        HalfWindow = CInt((DepthStep / YCell) / 2.0!)
        For IdampX = 1 To CampX
            If FormBscanActive And (IdampX Mod 20 = 0 Or IdampX = CampX) Then
                FormBscan.SetProgressBar(IdampX, CampX)
            End If
            Call Data_GetSweep(IdampX, 1, CampY, SweepOut)
            Call FilterMax(HalfWindow, CampY, SweepOut(1))
            Call Data_SetSweep(IdampX, SweepOut)
        Next
        Return 0

    End Function

    ''' <summary>
    ''' Same flow as the FIR filter, but FilterNotch takes the two frequencies before the cell, and
    ''' the samples past ValidCampY are zeroed afterwards.
    ''' </summary>
    Public Function Process_FilterNotch(ByVal FirYFreqMin_MHz As Single, ByVal FirYFreqMax_MHz As Single) As Integer
        ' definizione variabili
        Dim IdampX, IdampY, NCorr As Integer
        Dim SweepOut() As Single
        Dim FirYFreqMin_Hz, FirYFreqMax_Hz As Single

        ReDim SweepOut(CampY)

        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        FirYFreqMin_Hz = FirYFreqMin_MHz * 1000000.0
        FirYFreqMax_Hz = FirYFreqMax_MHz * 1000000.0
        For IdampX = 1 To CampX
            If FormBscanActive And (IdampX Mod 20 = 0 Or IdampX = CampX) Then
                FormBscan.SetProgressBar(IdampX, CampX)
            End If
            Call Data_GetSweep(IdampX, 1, CampY, SweepOut)
            Call FilterNotch(FirYFreqMin_Hz, FirYFreqMax_Hz, YTimeCell, CampY, SweepOut(1))
            NCorr = ValidCampY + 1
            For IdampY = NCorr To CampY
                SweepOut(IdampY) = 0.0!
            Next
            Call Data_SetSweep(IdampX, SweepOut)
        Next
        Return 0

    End Function

    ''' <summary>
    ''' Removes a reference signal from each sweep. The sweep is oversampled threefold, aligned by
    ''' its zero crossing, has the reference subtracted sample by sample, and is subsampled back.
    ''' The reference file starts with a count followed by that many values, and must hold at least
    ''' 3 * CampY of them.
    ''' </summary>
    Private Function Process_SkyCalibration() As Integer
        Dim IdSampleZero, NCorr2, IVer, Num, IdSWeep As Integer
        Dim SkySignal() As Single
        Dim SweepIn(), SweepOut() As Single
        Dim FileNumber As Integer
        Dim FileSkySignal As String
        Dim IdSampleFir As Integer

        ' init
        NCorr2 = 0

        ' legge segnale cielo
        FileSkySignal = "C:\Dati Utente\user01\Measure\RealTime\GPR Scout\OutputData\Sky.dat"

        FileNumber = FreeFile()
        FileOpen(FileNumber, FileSkySignal, OpenMode.Input)
        Input(FileNumber, Num)
        ReDim SkySignal(Num)
        For IVer = 1 To Num
            Input(FileNumber, SkySignal(IVer))
        Next
        FileClose(FileNumber)

        ' over campion dello sky
        IdSampleFir = CampY * 3
        ReDim SweepOut(IdSampleFir)
        ReDim SweepIn(CampY)
        For IVer = 1 To CampX
            If FormBscanActive And (IVer Mod 20 = 0 Or IVer = CampX) Then
                FormBscan.SetProgressBar(IVer, CampX)
            End If
            ' NCorr2 starts at 0 for each sweep and is passed to ZeroCross and then to
            ' ShiftSoilcalibration.
            NCorr2 = 0
            Call Data_GetSweep(IVer, 1, CampY, SweepIn)
            ' over, zeroing 
            Call OverSampling(CampY, IdSampleFir, SweepIn(1), SweepOut(1))
            ' zero
            Call ZeroCross(NCorr2, IdSampleFir, SweepOut(1))
            ' setta
            Call ShiftSoilcalibration(IdSampleFir, NCorr2, SweepOut(1))

            ' es calibrazione soil
            For IdSWeep = 1 To IdSampleFir
                SweepOut(IdSWeep) = SweepOut(IdSWeep) - SkySignal(IdSWeep)
            Next

            ' sub campion dello sky 
            Call SubSampling(IdSampleFir, CampY, SweepOut(1), SweepIn(1))
            Call Data_SetSweep(IVer, SweepIn)
        Next
        Return 0

    End Function


    ''' <summary>
    ''' The 17 taps are joined with spaces, so taps 1, 2 and 1 followed by zeros start "1 2 1 0",
    ''' and the string is given once to FilterUDinit. FilterUD then filters each sweep, and the tail
    ''' past ValidCampY is zeroed.
    ''' </summary>
    Public Function Process_FilterUDY(ByRef Taps() As Integer) As Integer
        Dim IdampX, IdampY, NCorr, Indx As Integer
        Dim Command As String
        Dim SweepOut() As Single

        ReDim SweepOut(CampY)

        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        'Make the string command "imput" for the routines FilterUDinit and FilterUD.
        Command = Taps(0)
        For Indx = 1 To 16
            Command = Command & " " & Taps(Indx)
        Next

        Call FilterUDinit(Command, Len(Command))

        For IdampX = 1 To CampX
            If FormBscanActive And (IdampX Mod 20 = 0 Or IdampX = CampX) Then
                FormBscan.SetProgressBar(IdampX, CampX)
            End If
            Call Data_GetSweep(IdampX, 1, CampY, SweepOut)
            Call FilterUD(CampY, SweepOut(1))
            NCorr = ValidCampY + 1
            For IdampY = NCorr To CampY
                SweepOut(IdampY) = 0.0!
            Next
            Call Data_SetSweep(IdampX, SweepOut)
        Next
        Return 0

    End Function


    ''' <summary>
    ''' Applies the native Hilbert filter to each sweep and zeroes the tail past ValidCampY.
    ''' </summary>
    Public Function Process_FilterHilbert() As Integer
        Dim IdampX, IdampY, NCorr As Integer
        Dim SweepOut() As Single

        ReDim SweepOut(CampY)

        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        For IdampX = 1 To CampX
            If FormBscanActive And (IdampX Mod 20 = 0 Or IdampX = CampX) Then
                FormBscan.SetProgressBar(IdampX, CampX)
            End If
            Call Data_GetSweep(IdampX, 1, CampY, SweepOut)
            Call FilterHilbert(CampY, SweepOut(1))
            NCorr = ValidCampY + 1
            For IdampY = NCorr To CampY
                SweepOut(IdampY) = 0.0!
            Next
            Call Data_SetSweep(IdampX, SweepOut)
        Next
        Return 0

    End Function


    ''' <summary>
    ''' Filters along the profile: each layer, one sample across all sweeps, is filtered with XCell
    ''' in the cell slot, so FMin and FMax refer to the sweep spacing rather than to time.
    ''' </summary>
    Public Function Process_FilterFirX(ByVal FMin As Single, ByVal FMax As Single) As Integer
        Dim IdampX, IdampY As Integer
        Dim Layer() As Single

        ReDim Layer(CampX)

        For IdampY = 1 To CampY
            If FormBscanActive And (IdampY Mod 20 = 0 Or IdampY = CampY) Then
                FormBscan.SetProgressBar(IdampY, CampY)
            End If
            Call Data_GetDataLayer(IdampY, Layer)
            Call FilterFir(XCell, FMin, FMax, CampX, Layer(1))
            Call Data_SetDataLayer(IdampY, Layer)
        Next
        Return 0

    End Function

    ''' <summary>
    ''' Applies the same taps as Process_FilterUDY, but to each layer across the sweeps instead of
    ''' along each sweep.
    ''' </summary>
    Public Function Process_FilterUDX(ByRef Taps() As Integer) As Integer
        Dim IdampX, IdampY, Indx As Integer
        Dim Layer() As Single
        Dim Command As String

        ReDim Layer(CampX)

        'Make the string command "imput" for the routines FilterUDinit and FilterUD.
        Command = Taps(0)
        For Indx = 1 To 16
            Command = Command & " " & Taps(Indx)
        Next

        Call FilterUDinit(Command, Len(Command))

        For IdampY = 1 To CampY
            If FormBscanActive And (IdampY Mod 20 = 0 Or IdampY = CampY) Then
                FormBscan.SetProgressBar(IdampY, CampY)
            End If
            Call Data_GetDataLayer(IdampY, Layer)
            Call FilterUD(CampX, Layer(1))
            Call Data_SetDataLayer(IdampY, Layer)
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Undoes the last recorded command. It removes no command itself; the command list goes to
    ''' ReLoad together with CampAll and Data. Returns 1 when there is nothing to undo.
    ''' </summary>
    Public Function Process_Undo() As Integer
        If MyDataStore.Count > 0 Then


            ' After a start-time command ValidCampY is cleared, so the next filter measures it
            ' again.
            If InStr(ProcessCommands.Item(ProcessCommands.Count), "SOIL_SAMPLE") > 0 Then
                ValidCampY = 0
            End If

            ' Undoing an image-processing command also drops its ImageProcessing entry, keeping
            ' ImgProcs in step for Process_Macro_Save.
            If Mid(ProcessCommands.Item(ProcessCommands.Count), 1, 4) = "IMAG" Then
                If ImgProcs.Count > 0 Then ' Remove the last image processing filter
                    ImgProcs.Remove(ImgProcs.Count)
                End If
            End If

            ' Reload the last saved state
            MyDataStore.Item(MyDataStore.Count).ReLoad(CampAll, Data, ProcessCommands)

            ' removes the last saved state
            MyDataStore.Remove(MyDataStore.Count)

            Return 0
        Else
            Return 1
        End If
    End Function

    ''' <summary>
    ''' Finds time zero with IdStartTime, one sample earlier but never below 1, and shifts every
    ''' sweep up so that sample becomes sample 1. IndexYOffset is reset to 1, TSoilSample to 0, and
    ''' ValidCampY is then measured on the shifted data.
    ''' </summary>
    Public Function Process_MoveStartTime() As Integer
        'Determinazione SoilIndex, CampY ValidY
        IndexYOffset = Math.Max(IdStartTime(CampX, CampY, Data(1)) - 1, 1)
        ValidCampY = CampY - IndexYOffset + 1
        TSoilSample = (IndexYOffset - 1) * YTimeCell

        ShiftDataUp(CampX, CampY, IndexYOffset, Data(1))
        IndexYOffset = 1
        TSoilSample = 0.0!

        Call Process_ComputeValidCampY()
        Return 0

    End Function

    ''' <summary>
    ''' Same as Process_MoveStartTime, but uses the sample IdStartTime returns without stepping back
    ''' one.
    ''' </summary>
    Public Function Process_ProfileStartTime() As Integer
        'Determinazione SoilIndex, CampY ValidY
        IndexYOffset = IdStartTime(CampX, CampY, Data(1))
        ValidCampY = CampY - IndexYOffset + 1
        TSoilSample = (IndexYOffset - 1) * YTimeCell

        ShiftDataUp(CampX, CampY, IndexYOffset, Data(1))
        IndexYOffset = 1
        TSoilSample = 0.0!

        Call Process_ComputeValidCampY()
        Return 0

    End Function

    ''' <summary>
    ''' Uses a delay given in ns instead of the automatic search: 5 ns at 0.1 ns per sample gives
    ''' sample 51. The sample is clamped to at least 1 and at most half the sweep length, 256 for
    ''' 512 samples.
    ''' </summary>
    Public Function Process_ManualStartTime(ByVal Delay_ns As Single) As Integer
        TSoilSample = Delay_ns * 0.000000001

        IndexYOffset = CInt(TSoilSample / YTimeCell + 1)
        IndexYOffset = Math.Max(IndexYOffset, 1)
        IndexYOffset = CInt(Math.Min(IndexYOffset, CampY / 2))
        ValidCampY = CampY - IndexYOffset + 1
        TSoilSample = (IndexYOffset - 1) * YTimeCell

        ShiftDataUp(CampX, CampY, IndexYOffset, Data(1))
        IndexYOffset = 1
        TSoilSample = 0.0!

        Call Process_ComputeValidCampY()
        Return 0

    End Function

    ''' <summary>
    ''' Finds a second time zero for each sweep and shifts each sweep by its own amount. Each sweep
    ''' is averaged with up to six neighbours on each side. The 51 samples from IdSampleZ_1 are
    ''' searched for the largest drop to the sample IdSweept_1 further on. From there the index
    ''' advances while the average stays positive, then steps back one. With no positive drop, the
    ''' search start is kept.
    ''' </summary>
    Public Function Process_MoveSecondStartTime() As Integer
        Dim IdSampleZ_1, IdSampleZ_2, IdSweept_1, IdSweept_2, IdSWeep, IdSWeep_1, IdSWeep_2 As Integer
        Dim IdSamplet, Memo2() As Integer
        Dim SweepR(), Maxi As Single


        ReDim Memo2(CampX)
        IdSampleZ_1 = CInt(5.6E-10! / YTimeCell)

        IdSweept_1 = CInt(2.2E-10! / YTimeCell)
        ReDim SweepR(CampY)
        For IdSWeep = 1 To CampX
            If FormBscanActive And (IdSWeep Mod 20 = 0 Or IdSWeep = CampX) Then
                FormBscan.SetProgressBar(IdSWeep, CampX)
            End If
            IdSWeep_1 = Math.Max(1, (IdSWeep - 6))
            IdSWeep_2 = Math.Min(CampX, (IdSWeep + 6))

            Call Data_GetAverageSweep(IdSWeep_1, IdSWeep_2, SweepR)

            Maxi = 0.0
            Memo2(IdSWeep) = IdSampleZ_1
            For IdSamplet = IdSampleZ_1 To IdSampleZ_1 + 50
                If (SweepR(IdSamplet) - SweepR((IdSamplet + IdSweept_1))) > Maxi Then
                    Memo2(IdSWeep) = IdSamplet
                    Maxi = SweepR(IdSamplet) - SweepR((IdSamplet + IdSweept_1))
                End If
            Next

            Do While SweepR(Memo2(IdSWeep)) > 0.0!
                Memo2(IdSWeep) += 1
            Loop
            Memo2(IdSWeep) -= 1

        Next

        ' Shift the data so that the Point memo2 is on a base 0 
        Call ShiftDataUp1(CampX, CampY, Memo2(1), Data(1))
        Return 0
    End Function


    ''' <summary>
    ''' Measures ValidCampY on the middle sweep, stepping back from the last sample while the
    ''' magnitude is under 1E-8 and stopping at 1; if samples 481 to 512 are zero it gives 480. That
    ''' one sweep stands for all of them.
    ''' </summary>
    Public Sub Process_ComputeValidCampY()
        Dim SweepR(CampY) As Single

        Call Data_GetSweep(CampX / 2, 1, CampY, SweepR)
        ValidCampY = CampY
        Do While Math.Abs(SweepR(ValidCampY)) < 0.00000001 And ValidCampY > 1
            ValidCampY -= 1
        Loop

    End Sub

    ''' <summary>
    ''' Removes the background over the depth range DepthMin to DepthMax by running ClearArray on
    ''' each layer. The window is WndX / XCell sweeps, clamped to 1 to CampX. Depths are measured
    ''' from IndexYOffset: 0.1 with YCell 0.005 and IndexYOffset 1 gives sample 21.
    ''' </summary>
    Public Function Process_BackGroundRemoval_WND(ByVal WndX As Single, ByVal DepthMin As Single, ByVal DepthMax As Single) As Integer
        Dim IdSWeepMin, IdSWeepMax, IdSample, Idsampmax, IdSWeep As Integer
        Dim HLayer() As Single

        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        IdSWeepMin = CInt(WndX / XCell)
        IdSWeepMin = Math.Max(1, IdSWeepMin)
        IdSWeepMin = Math.Min(CampX, IdSWeepMin)

        IdSample = IndexYOffset + CInt(DepthMin / YCell)
        IdSample = Math.Max(IdSample, 1)
        IdSample = Math.Min(IdSample, CampY)

        Idsampmax = IndexYOffset + CInt(DepthMax / YCell)
        Idsampmax = Math.Max(Idsampmax, 1)
        Idsampmax = Math.Min(Idsampmax, CampY)

        ReDim HLayer(CampX)
        For IdSWeep = 1 To CampX
            HLayer(IdSWeep) = 1.0!
        Next

        Call ClearArray(CampX, IdSWeepMin, HLayer(1))

        ' IdSample is reused as the loop counter, starting from the clamped lower bound.
        For IdSample = IdSample To Idsampmax
            Call Data_GetDataLayer(IdSample, HLayer)
            Call ClearArray(CampX, IdSWeepMin, HLayer(1))
            Call Data_SetDataLayer(IdSample, HLayer)
        Next

        Return 0

    End Function


    ''' <summary>
    ''' With ClearOut True, everything outside IdSample1 to IdSample2 is zeroed. With False, only
    ''' the samples strictly between them are zeroed and both ends are kept: for 21 and 41, True
    ''' keeps 21 to 41 and False zeroes 22 to 40.
    ''' </summary>
    Public Function Process_ClearLayer(ByVal Depth1 As Single, ByVal Depth2 As Single, ByVal ClearOut As Boolean) As Integer
        Dim IdSample1, IdSample2, IdSweep, IdSample, KAD As Integer
        Dim Condition As Boolean

        IdSample1 = CLng(Depth1 / YCell) + IndexYOffset
        IdSample2 = CLng(Depth2 / YCell) + IndexYOffset

        KAD = 0
        For IdSweep = 1 To CampX
            If FormBscanActive And (IdSweep Mod 20 = 0 Or IdSweep = CampX) Then
                FormBscan.SetProgressBar(IdSweep, CampX)
            End If
            For IdSample = 1 To CampY
                Condition = ((IdSample < IdSample1 Or IdSample > IdSample2) And ClearOut = True) Or (IdSample > IdSample1 And IdSample < IdSample2 And ClearOut = False)
                ' KAD walks Data in storage order, matching the sweep and sample loops.
                KAD += 1
                If Condition Then
                    Data(KAD) = 0.0!
                End If
            Next
        Next
        Return 0

    End Function

    ' Approximate logarithm of the mean power of the trace
    Public Function Process_StcLin(ByVal XWnd As Single) As Integer
        ' Applies a gain curve computed per block of XWnd / XCell sweeps, at least 1 and at most
        ' CampX; 1 with XCell 0.05 gives blocks of 20. Each block's mean power feeds
        ' ComputeSTCLin, and the block's sweeps are amplified up to ValidCampY.
        Dim IdSWeep, IdSample, NMean, IdY As Integer
        Dim CoeffNorm As Single = 1.0
        Dim NAvergage, NCorr As Integer
        Dim MeanPower(), STC() As Single
        Dim Stc_zero() As Single
        Dim XStcStep As Integer
        Dim SweepOut() As Single

        ReDim SweepOut(CampY)
        ReDim MeanPower(CampY)
        ReDim STC(CampY)

        ' Recalculate ValidCampY if it has not been evaluated yet
        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        XStcStep = CInt(Math.Max(XWnd / XCell, 1.0!))
        XStcStep = Math.Min(XStcStep, CampX)

        For IdSWeep = 1 To CampX Step XStcStep
            If FormBscanActive And (IdSample Mod 20 = 0 Or IdSample = CampX) Then
                FormBscan.SetProgressBar(IdSample, CampX)
            End If
            NMean = IdSWeep + XStcStep - 1
            NMean = Math.Min(NMean, CampX)
            NAvergage = 0
            For IdSample = IdSWeep To NMean
                Call Data_GetSweep(IdSample, 1, CampY, SweepOut)
                NAvergage += 1
                ' MeanPowerArray receives the running count with each sweep of the block.
                Call MeanPowerArray(NAvergage, CampY, SweepOut(1), MeanPower(1))
            Next
            Call ComputeSTCLin((ValidCampY), MeanPower, STC)
            For IdSample = IdSWeep To NMean
                Call Data_GetSweep(IdSample, 1, CampY, SweepOut)
                ' The tail is filled with the value at ValidCampY before the gain is applied, and
                ' zeroed after it.
                NCorr = ValidCampY + 1
                For IdY = NCorr To CampY
                    SweepOut(IdY) = SweepOut(ValidCampY)
                Next
                Call computeStcEvi(ValidCampY, SweepOut(1), STC(1), CoeffNorm)
                NCorr = ValidCampY + 1
                For IdY = NCorr To CampY
                    SweepOut(IdY) = 0.0!
                Next
                Call Data_SetSweep(IdSample, SweepOut)
            Next
        Next

        If FormBscanActive Then
            FormBscan.SetProgressBar(CampX, CampX)
        End If

        Return 0

    End Function


    ' Approximate logarithm of the mean power of the trace
    Private Sub ComputeSTCLin(ByVal Camp As Integer, ByRef MeanPower() As Single, ByRef Stc() As Single)
        ' Builds a gain per sample from the block's mean power, working in log10 power averaged
        ' over five samples at three anchors: CampY / 6, and CampY / 8 on either side of it, so
        ' CampY 480 gives 20, 80 and 140. From the middle anchor the curve runs back to sample 1
        ' with the slope between the first two anchors, and forward with the slope between the
        ' last two. The forward part is floored at the mean log power of the 32 samples before the
        ' last valid one. The anchors read up to the third anchor plus 2, so ValidCampY must reach
        ' that far.
        Dim Memo1() As Single
        Dim IdSample, IdSampleZ_1, IdSampleZ_2, NMean As Integer
        Dim SlopeLoc, SlopeGlo As Single
        Dim IdSampleZ_3 As Double
        Dim OffsetPower As Single

        ReDim Memo1(Camp)

        ' Logaritmic mean power
        For IdSample = 1 To Camp
            Memo1(IdSample) = Math.Log10(MeanPower(IdSample))
        Next

        ' Offset of field
        OffsetPower = 0.0!
        NMean = 0
        For IdSample = Camp - 32 To Camp - 1
            OffsetPower += Memo1(IdSample)
            NMean += 1
        Next
        OffsetPower /= NMean

        ReDim Stc(CampY)
        IdSampleZ_1 = CInt(CampY / 6)
        IdSampleZ_2 = CInt(IdSampleZ_1 - CampY / 8)
        IdSampleZ_3 = IdSampleZ_1 + CampY / 8
        Stc(IdSampleZ_1) = (Memo1((IdSampleZ_1 - 2)) + Memo1((IdSampleZ_1 - 1)) + Memo1(IdSampleZ_1) + Memo1((IdSampleZ_1 + 1)) + Memo1((IdSampleZ_1 + 2))) / 5.0!
        Stc(IdSampleZ_2) = (Memo1((IdSampleZ_2 - 2)) + Memo1((IdSampleZ_2 - 1)) + Memo1(IdSampleZ_2) + Memo1((IdSampleZ_2 + 1)) + Memo1((IdSampleZ_2 + 2))) / 5.0!
        Stc(IdSampleZ_3) = (Memo1((IdSampleZ_3 - 2)) + Memo1((IdSampleZ_3 - 1)) + Memo1(IdSampleZ_3) + Memo1((IdSampleZ_3 + 1)) + Memo1((IdSampleZ_3 + 2))) / 5.0!

        SlopeLoc = (Stc(IdSampleZ_2) - Stc(IdSampleZ_1)) / (IdSampleZ_1 - IdSampleZ_2 + 1)

        ' prima linea 0--> idsamplez-1
        For IdSample = IdSampleZ_1 - 1 To 1 Step -1
            Stc(IdSample) = Stc(IdSample + 1) + SlopeLoc
        Next

        ' seconda linea idz1--> idz3
        SlopeLoc = (Stc(IdSampleZ_1) - Stc((IdSampleZ_3))) / (IdSampleZ_3 - IdSampleZ_1 + 1)
        For IdSample = IdSampleZ_1 + 1 To CampY
            Stc(IdSample) = Math.Max(Stc(IdSample - 1) - SlopeLoc, OffsetPower)
        Next

        ' trasforma in scala guadagni lineare
        For IdSample = 1 To Camp
            ' Stc holds log10 power, so 10^(-Stc/2) is the inverse of the RMS amplitude: a log
            ' power of -4 gives a gain of 100.
            Stc(IdSample) = 10.0! ^ (-Stc(IdSample) / 2.0!)
        Next

    End Sub

    ''' <summary>
    ''' Mirrors each sweep around ValidCampY so the tail continues the signal, runs the native
    ''' smoothing gain over the whole matrix, then zeroes the tail again. With ValidCampY 400,
    ''' sample 401 takes the value of 399 and 402 takes 398. Returns 0.
    ''' </summary>
    Public Function Process_StcSmooth(ByVal XStep As Single) As Integer
        Dim IdSWeep, IdSample, NCorr As Integer
        Dim Length, KAD, KAD1 As Integer
        Dim Informations As String
        Dim Idx As Integer

        Process_StcSmooth = 0

        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If

        For IdSWeep = 1 To CampX
            If FormBscanActive And (IdSWeep Mod 20 = 0 Or IdSWeep = CampX) Then
                FormBscan.SetProgressBar(IdSWeep, CampX)
            End If
            KAD = (IdSWeep - 1) * CampY
            KAD1 = 0
            For IdSample = ValidCampY + 1 To CampY
                KAD1 += 1
                If KAD + ValidCampY - KAD1 > 0 Then
                    Data(KAD + IdSample) = Data(KAD + ValidCampY - KAD1)
                Else
                    Data(KAD + IdSample) = 0.0!
                End If
            Next
        Next

        Call StcSmoothMat(XStep, XOffset, XMax, XCell, CampX, CampY, 1, Data(1))

        For IdSWeep = 1 To CampX
            KAD = (IdSWeep - 1) * CampY
            For IdSample = ValidCampY + 1 To CampY
                Data(KAD + IdSample) = 0.0!
            Next
        Next
        Return Process_StcSmooth

    End Function


    ''' <summary>
    ''' Applies the gain curve that ProcessSettings builds from the user points to each sweep up to
    ''' ValidCampY, and zeroes the tail.
    ''' </summary>
    Public Function Process_StcUserDefined() As Integer
        Dim IdSWeep, IdSample, NCorr As Integer
        Dim CoeffNorm As Single = 1.0!
        Dim SweepOut() As Single
        Dim StcUD() As Single

        If ValidCampY = 0 Then
            Call Process_ComputeValidCampY()
        End If
        ReDim SweepOut(CampY)
        ReDim StcUD(CampY)

        ' Compute the user defined STC
        Call ProcessSettings.ComputeStcUD(CampY, StcUD)
        For IdSWeep = 1 To CampX
            If FormBscanActive And (IdSWeep Mod 20 = 0 Or IdSWeep = CampX) Then
                FormBscan.SetProgressBar(IdSWeep, CampX)
            End If
            Call Data_GetSweep(IdSWeep, 1, CampY, SweepOut)
            Call computeStcEvi(ValidCampY, SweepOut(1), StcUD(1), CoeffNorm)
            NCorr = ValidCampY + 1
            For IdSample = NCorr To CampY
                SweepOut(IdSample) = 0.0!
            Next
            Call Data_SetSweep(IdSWeep, SweepOut)
        Next

        Return 0

    End Function

#End Region


    ' Migration 
    Public Function Process_MigrationTD() As Integer
        ' Migrates the whole matrix with one native call per sweep, writing into DataOut so that
        ' every call reads the unmigrated samples, then copies the result back. The velocity and
        ' window come from ProcessSettings; the local PropVel hides the field. The MIGRATION_TD
        ' command in Process_Manager runs Process_MigrationTD_step instead.
        Dim CodeMigr, IdSWeep As Integer
        Dim MigrWnd As Integer
        Dim NewValue As Single
        Dim IdSWeepS As Integer
        Dim LenData As Integer = CampX * CampY
        Dim DataOut(LenData) As Single
        Dim PropVel As Single

        MigrWnd = ProcessSettings.MigrationWnd
        PropVel = ProcessSettings.MigrationPropVel
        ' CodeMigr=0 (lineare come PropVel)
        NewValue = (300000000.0! / PropVel) ^ 2
        ' (300000000 / v)^2 is passed as the Epsi argument: 1E8 m/s gives 9.
        Call SetMigrParameters(HAntenna, NewValue)
        Call ComputeMask(MigrWnd, IndexYOffset, CampY, DBistatic, PropVel, XCell, YCell, YTimeCell, XTx, YTx, XRx, YRx)

        For IdSWeepS = 1 To CampX
            If FormBscanActive And (IdSWeep Mod 20 = 0 Or IdSWeep = CampX) Then
                FormBscan.SetProgressBar(IdSWeep, CampX)
            End If
            Call MigrationTD(CodeMigr, IndexYOffset, IdSWeepS, CampX, CampY, LenData, Data(1), DataOut(1))
        Next

        For IdSWeep = 1 To LenData
            Data(IdSWeep) = DataOut(IdSWeep)
        Next
        Process_MigrationTD = 0

    End Function


    ''' <summary>
    ''' Migrates sweep by sweep. Each output sweep starts from its own samples, and MigrationTDStep
    ''' adds the contribution of each neighbour in the window, at a distance of the sweep offset
    ''' times XCell. The sum is scaled by 1 / sqrt of the number of sweeps used, counting the sweep
    ''' itself, and written to DataOut so later sweeps still read unmigrated data.
    ''' </summary>
    Public Function Process_MigrationTD_step() As Integer
        Dim CodeMigr, HalfWindow, IdSampleYLocalMin, IdSampleYLocalMax As Integer
        Dim DXcampx, DSigma, PropVel_migr, NewValue As Single
        Dim Kad, IdSWeepS, IdSampleY, IdSample, IdSWeep, NAverage, NCorr As Integer
        Dim IdSampleY_ As Integer
        Dim LenData As Integer
        Dim DataTemp() As Single
        Dim DataOut() As Single
        Dim DataSweepIn() As Single
        Dim DataSweepOut() As Single
        Dim DirSampling As Single

        DirSampling = 0.005! 'cm sampling migration routine fortran
        ' The second assignment wins: the mask step is half the sweep spacing.
        DirSampling = XCell / 2.0!
        LenData = CampX * CampY
        ReDim DataSweepIn(CampY)
        ReDim DataSweepOut(CampY)
        ReDim DataOut(LenData)

        PropVel_migr = ProcessSettings.MigrationPropVel ' Get the speed 
        ' The window is capped at 256 sweeps before it is doubled.
        HalfWindow = ProcessSettings.MigrationWnd ' Get the half-width window

        ' aumento la risoluzione 
        HalfWindow = 2 * Math.Min(HalfWindow, 256)
        ' Same Epsi as in Process_MigrationTD, from the migration velocity: 1E8 m/s gives 9.
        NewValue = (300000000.0! / PropVel_migr) ^ 2 ' velocita di propagazione dell'onda
        ' The antenna height set in the settings becomes the instance's own.
        HAntenna = ProcessSettings.HAntenna

        Call SetMigrParameters(HAntenna, NewValue)
        ' The mask runs in steps of DirSampling, half a sweep, so it holds twice the window.
        ' Example: a window of 35 sweeps gives a mask half-width of 70.
        Call ComputeMask(HalfWindow, IndexYOffset, CampY, DBistatic, PropVel_migr, DirSampling, YCell, YTimeCell, XTx, YTx, XRx, YRx)
        ' Aperture in sweeps each side, the settings' window. Example: 35 sweeps, so up to 71
        ' sweeps contribute.
        IdSampleY_ = HalfWindow \ 2

        For IdSWeepS = 1 To CampX
            If FormBscanActive And (IdSWeep Mod 20 = 0 Or IdSWeep = CampX) Then
                FormBscan.SetProgressBar(IdSWeep, CampX)
            End If

            ' Average
            IdSampleYLocalMin = Math.Max(1, IdSWeepS - IdSampleY_)
            ' Near the ends the window is cut: sweep 1 with a window of 35 uses sweeps 1 to 36.
            IdSampleYLocalMax = Math.Min(CampX, IdSWeepS + IdSampleY_)

            'Get the sweeps to migrate defined by IdSWeepS 
            For IdSample = 1 To CampY
                DataSweepOut(IdSample) = Data(((IdSWeepS - 1) * CampY) + IdSample)
            Next

            NAverage = 0
            For IdSWeep = IdSampleYLocalMin To IdSampleYLocalMax
                NAverage += 1

                ' Get the sweeps to migrate defined by IdSWeep 
                For IdSample = 1 To CampY
                    DataSweepIn(IdSample) = Data(((IdSWeep - 1) * CampY) + IdSample)
                Next

                ' Migration dataswepout
                DXcampx = Math.Abs(IdSWeepS - IdSWeep) * XCell

                ' Calculate the migration of a single sample and layers, passing all sweeps of the interval
                If DXcampx > 0.0001 Then
                    ' Samples from IndexYOffset to CampY are migrated. The sweep itself, at
                    ' distance 0, is skipped.
                    Call MigrationTDStep(CampY, IndexYOffset, CampY, DXcampx, DataSweepIn(1), DataSweepOut(1))
                End If

            Next

            ' media aritmetica 
            DSigma = 1.0! / Math.Sqrt(NAverage)
            ' 71 sweeps give a scale of about 0.119.
            For IdSample = 1 To CampY
                Kad = (IdSWeepS - 1) * CampY + IdSample
                DataOut(Kad) = DataSweepOut(IdSample) * DSigma
            Next

        Next

        'riposizionamento  dati in output
        For IdSWeep = 1 To LenData
            Data(IdSWeep) = DataOut(IdSWeep)
        Next

        Process_MigrationTD_step = 0

    End Function

    ''' <summary>
    ''' Builds the native mask with a fixed half window of 24 and this instance's velocity and cell
    ''' sizes.
    ''' </summary>
    Public Function Process_ComputeMask() As Integer
        Dim HalfWindow As Integer

        HalfWindow = 24

        ComputeMask(HalfWindow, IndexYOffset, CampY, DBistatic, PropVel, XCell, YCell, YTimeCell, XTx, YTx, XRx, YRx)
        Process_ComputeMask = 0

    End Function


    ''' <summary>
    ''' Averages the sample with 24 pairs of samples on either side, along the mask ComputeMask
    ''' builds for ThisPropVel. It always divides by 49, even where neighbours fall outside the
    ''' profile and read as 0 through Data_GetValue. The mask is rebuilt on every call.
    ''' </summary>
    Public Function Data_GetMigratedValue(ByVal ThisPropVel As Single, ByVal IdSweep As Integer, ByVal IdSample As Integer) As Single
        Dim IdxY As Integer
        Dim HalfWindow As Integer
        Dim Mask() As Integer
        Dim Value As Single

        HalfWindow = 24

        HalfWindow = 24 ' definito per processing standard
        Call ComputeMask(HalfWindow, IndexYOffset, CampY, DBistatic, ThisPropVel, XCell, YCell, YTimeCell, _
                     XTx, YTx, XRx, YRx)
        ReDim Mask(HalfWindow)

        ' Mask(k) receives, for IdSample, the sample index to read at a distance of k sweeps.
        Call GetMask(IdSample, HalfWindow, Mask(1))

        ' effettua media lungo la maschera prima e dopo la traccia di riferimento 
        Value = Data_GetValue(IdSweep, IdSample)
        For IdxY = 1 To HalfWindow
            Value = Value + Data_GetValue(IdSweep - IdxY, Mask(IdxY)) + Data_GetValue(IdSweep + IdxY, Mask(IdxY))
        Next
        Value /= (2 * HalfWindow + 1)
        Return Value

    End Function

#End Region

#Region "Image Processing"

    ' Image processing 
    Public Function Process_ImageProcessing() As Integer
        ' While a macro runs, the last ImgProcs entry, which Process_Macro_Exe just loaded, runs
        ' without a dialog and the result is 0. Otherwise the dialog configures a new object,
        ' which runs and is kept only if the dialog is confirmed; a cancel returns 1, so
        ' Process_Manager records nothing.
        Dim o As ImageProcessing
        Dim f As FormImageProcessingSetting

        If MacroActive = True Then
            Process_ImageProcessing = 0
            ImgProcs.Item(ImgProcs.Count).Exe(CampX, CampY, Data)
        Else
            f = New FormImageProcessingSetting
            Process_ImageProcessing = 1
            o = New ImageProcessing
            If f.View(o) Then
                Process_ImageProcessing = 0
                o.Exe(CampX, CampY, Data)
                ImgProcs.Add(o)
            End If
            f.Dispose()
        End If

    End Function

#End Region

#Region "Geo Coordinate"

    ' coordinate radar
    Public Sub Geo_RadarCoord(ByVal IdSWeep As Integer, ByVal IdSample As Integer, _
                              ByRef TCoord As Single, ByRef LCoord As Single, ByRef Delay_sec As Single)
        ' Outside the profile the outputs are left untouched. For Direction "T" the sweep position
        ' is the longitudinal coordinate and YOffset the transversal one; for other directions it
        ' is the reverse.
        If IdSWeep > 0 And IdSWeep <= CampX And IdSample > 0 And IdSample <= CampY Then
            If Direction = "T" Then
                LCoord = X(IdSWeep)
                TCoord = YOffset
            Else
                TCoord = X(IdSWeep)
                LCoord = YOffset
            End If
            Delay_sec = Delay(IdSample)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Sweep 11 with XOffset 2.2 and XCell 0.1 lies at 3.2.
    ''' </summary>
    Public Function X(ByVal IdSWeep As Integer) As Double
        X = XOffset + (IdSWeep - 1) * XCell
    End Function

    ''' <summary>
    ''' Depth measured from time zero: sample 101 with IndexYOffset 1 and YCell 0.005 lies at 0.5.
    ''' Samples before IndexYOffset give negative depths.
    ''' </summary>
    Public Function Depth(ByVal IdSample As Integer) As Double
        Dim IdSampleI As Integer

        IdSampleI = Math.Max(IdSample, IndexYOffset)
        IdSampleI = Math.Min(IdSample, CampY)
        Depth = (IdSample - IndexYOffset) * YCell

    End Function

    ' Adjusted to the depth of the non zero bistatic
    Public Function BistaticDepth(ByVal IdSample As Integer) As Double
        ' Treats Depth plus half the antenna separation H as the slant distance and returns the
        ' vertical leg. Depth 0.5 with H 0.2 gives the square root of 0.36 - 0.01, about 0.592.
        ' With H at 0 it equals Depth for non-negative depths.
        Dim DepthI, H As Single

        H = Math.Sqrt((XTx - XRx) * (XTx - XRx) + (YTx - YRx) * (YTx - YRx))
        DepthI = Depth(IdSample) + H / 2.0!
        BistaticDepth = Math.Sqrt(DepthI * DepthI - H * H / 4.0!)

    End Function

    ''' <summary>
    ''' Seconds after time zero.
    ''' </summary>
    Public Function Delay(ByVal IdSample As Integer) As Double
        Delay = (IdSample - IndexYOffset) * YTimeCell
    End Function

    ''' <summary>
    ''' Sample 51 with IndexYOffset 1 and 0.1 ns per sample gives 5.
    ''' </summary>
    Public Function Delay_ns(ByVal IdSample As Integer) As Double
        Delay_ns = (IdSample - IndexYOffset) * YTimeCell * 1000000000.0
    End Function

    ''' <summary>
    ''' The parameter hides the Ext field; the test builds the name from Directory, Name and the
    ''' parameter.
    ''' </summary>
    Public Function DoesThisExtExist(ByRef Ext As String) As Boolean
        Dim FileNameData As String

        FileNameData = Directory & "\" & Name & "." & Ext
        DoesThisExtExist = My.Computer.FileSystem.FileExists(FileNameData)
    End Function

    ''' <summary>
    ''' One comma-delimited WriteLine record. Readers must take the fields in this order.
    ''' </summary>
    Public Sub WriteArrayData(ByVal FileNumber As Integer)
        WriteLine(FileNumber, Direction, Polarization, FreqTx, FreqRx, DBistatic, CampX, CampY, XCell, YCell, YTimeCell, XOffset, XMax)
    End Sub

    ''' <summary>
    ''' Same format for the channel record. LCoord is the value last set by File_WritePartialFile.
    ''' </summary>
    Public Sub WriteChannelData(ByVal FileNumber As Integer)
        WriteLine(FileNumber, Name, IdChannel, X0, Y0, Z0, IdTx, IdRx, LCoord, PropVel)
    End Sub

    ' Fill extensions present in directory
    Public Sub FillExtensions(ByVal ListExt As Collection)
        ' "DT" is always listed first, then each listed extension whose "Name.D" file exists, so
        ' "01" is checked as "Name.D01". Bare extensions are stored.
        Dim I As Integer
        Dim Name_WExt As String
        Dim ExistFile As Boolean

        ' DataExtList
        DataExtList = New Collection
        DataExtList.Clear()
        DataExtList.Add("DT")
        For I = 1 To ListExt.Count
            Name_WExt = Name + ".D" + ListExt.Item(I)
            ExistFile = My.Computer.FileSystem.FileExists(Directory & "\" & Name_WExt)
            If ExistFile Then
                DataExtList.Add(ListExt.Item(I))
            End If
        Next

    End Sub

    ' Verify if extension present in directory
    Public Sub CheckExtensions(ByVal ListExt As Collection)
        ' Stores the names of the files found: "DT" as it is, extensions starting with "L" after
        ' ".V", and others after ".D", so "L1" checks "Name.VL1". ExtensionExists is True only
        ' when the list is non-empty and every file exists.
        Dim I As Integer
        Dim Name_WExt As String
        Dim ExistFile As Boolean

        ' DataExtList 
        DataExtList = New Collection
        DataExtList.Clear()
        ExtensionExists = ListExt.Count > 0
        For I = 1 To ListExt.Count
            If UCase(ListExt.Item(I)) = "DT" Then
                Name_WExt = Name & "." + "DT"
            Else
                If Mid(UCase(ListExt.Item(I)), 1, 1) = "L" Then
                    Name_WExt = Name + ".V" + ListExt.Item(I)
                Else
                    Name_WExt = Name + ".D" + ListExt.Item(I)
                End If
            End If
            ExistFile = My.Computer.FileSystem.FileExists(Directory & "\" & Name_WExt)
            If ExistFile Then
                DataExtList.Add(Name_WExt)
            End If
            ExtensionExists = ExtensionExists And ExistFile
        Next

    End Sub

    ''' <summary>
    ''' Writes a &lt;BSCAN&gt; block with the name and a point list: the first geographic point,
    ''' every NMeters-th point from 2, and the last point, each shifted by the given origin. NMeters
    ''' is the number of sweeps per metre, 20 for XCell 0.05. The counting loop mirrors the writing
    ''' loop so &lt;POINTS&gt; matches the lines written: 100 points with a step of 20 write 2, 22,
    ''' 42, 62 and 82, so n is 7.
    ''' </summary>
    Public Sub Export(ByVal FileNumber As Long, ByVal X0_UTM As Double, ByVal Y0_UTM As Double, ByVal Z0_UTM As Double)
        Dim n, NMeters, I As Integer
        Dim XE, YE, ZE As Double

        ' carica il pointer to geografical coordinate
        If GeoDataLoaded = False Then
            Geographical.Init(ApplicationPath, Directory, Name, CampX, XOffset, YOffset, XCell, InvertedDirection)
            GeoDataLoaded = True
        End If

        ' Number of points to be written, one every meter
        NMeters = CInt(1.0 / XCell)
        n = 2
        For I = 2 To Geographical.NMarkers - 1 Step NMeters
            n += 1
        Next
        PrintLine(FileNumber, "<BSCAN>")

        PrintLine(FileNumber, "<NAME>")
        PrintLine(FileNumber, Name)
        PrintLine(FileNumber, "<POINTS>")
        WriteLine(FileNumber, n)

        XE = Geographical.X(1) + X0_UTM
        YE = Geographical.Y(1) + Y0_UTM
        ZE = Geographical.Alt(1) + Z0_UTM
        WriteLine(FileNumber, XE, YE, ZE)
        For I = 2 To Geographical.NMarkers - 1 Step NMeters
            XE = Geographical.X(I) + X0_UTM
            YE = Geographical.Y(I) + Y0_UTM
            ZE = Geographical.Alt(I) + Z0_UTM
            WriteLine(FileNumber, XE, YE, ZE)
        Next
        XE = Geographical.X(Geographical.NMarkers) + X0_UTM
        YE = Geographical.Y(Geographical.NMarkers) + Y0_UTM
        ZE = Geographical.Alt(Geographical.NMarkers) + Z0_UTM
        WriteLine(FileNumber, XE, YE, ZE)
    End Sub

    Public Sub GetPropVel()
        ' Reads the.txt file and resets PropVel, also YCell must be reset as the depth sampling changes
        Dim FileIn, SingPointIn As String
        Dim FileNumber As Integer
        Dim IdSample As Integer
        Dim VelOld As Single

        FileIn = Directory & "\PropVel\PVel.Dat"

        ' Without the file, the header velocity stays.
        If My.Computer.FileSystem.FileExists(FileIn) = False Then
            Exit Sub
        End If

        FileNumber = FreeFile()
        FileOpen(FileNumber, FileIn, OpenMode.Input)

        ' In each <PROP_VEL> block, the first two values are read and dropped and the third
        ' becomes PropVel; the last block wins. The migration velocity and YCell follow it.
        Do While EOF(FileNumber) = False
            SingPointIn = LineInput(FileNumber)

            If SingPointIn = "<PROP_VEL>" Then
                Input(FileNumber, IdSample)
                Input(FileNumber, VelOld)
                Input(FileNumber, PropVel)
                ProcessSettings.MigrationPropVel = PropVel
                YCell = PropVel * YTimeCell / 2.0!
            End If
        Loop

        FileClose(FileNumber)

    End Sub

    ''' <summary>
    ''' Fills the info dialog from the header fields, each label being a text from
    ''' Utility.Interpreter.Keys followed by its value. The range is YTimeCell * CampY in ns, so 512
    ''' samples of 0.1 ns show 51. The table lists the process commands, with one spare row.
    ''' </summary>
    Public Sub ShowInfo()
        Dim IdSWeep As Integer

        Dim f As New FormBscanInformation

        f.LabelName.Text = Utility.Interpreter.Keys(24) & Name
        f.LabelPath.Text = Utility.Interpreter.Keys(25) & Directory
        f.LabelIdChannel.Text = Utility.Interpreter.Keys(26) & IdChannel
        f.LabelIdScan.Text = Utility.Interpreter.Keys(27) & IdScan
        f.LabelCampX.Text = Utility.Interpreter.Keys(28) & CampX
        f.LabelCampY.Text = Utility.Interpreter.Keys(29) & CampY
        f.LabelXcell.Text = Utility.Interpreter.Keys(30) & Utility.NEW_X_AXIS & ": " & Utility.ConvXToNewSTND(4, XCell)
        f.LabelDepthCell.Text = Utility.Interpreter.Keys(31) & Utility.NEW_DEPTH_AXIS & ": " & Utility.ConvDepthToNewSTND(4, YCell)
        f.LabelRange.Text = Utility.Interpreter.Keys(32) & Utility.Interpreter.KEY_ns & CLng(YTimeCell * CampY * (10 ^ 9))

        f.LabelAntennaTx.Text = Utility.Interpreter.Keys(33) & CStr(IdTx)
        f.LabelAntennaRX.Text = Utility.Interpreter.Keys(34) & CStr(IdRx)
        f.LabelFreq_MHz.Text = Utility.Interpreter.Keys(35) & Utility.Interpreter.KEY_MHz & CStr(FreqTx)
        f.LabelXYZ.Text = Utility.Interpreter.Keys(36) & Utility.NEW_X_AXIS & ":   " & Utility.ConvXToNewSTND(3, X0) & " ; " & Utility.ConvXToNewSTND(3, Y0) & " ; " & Utility.ConvXToNewSTND(3, Z0)

        f.Tab1.Columns(0).HeaderText = Utility.Interpreter.Keys(37)
        f.Tab1.RowCount = ProcessCommands.Count + 1
        For IdSWeep = 1 To ProcessCommands.Count
            f.Tab1.Item(0, IdSWeep - 1).Value = ProcessCommands(IdSWeep)
        Next

        f.ShowDialog()
        f.Dispose()
    End Sub

    ''' <summary>
    ''' Copies the stored settings into a new Hyperbole and runs its search on this object around
    ''' the given sweep and sample.
    ''' </summary>
    Public Function HyperboleTop(ByVal IdSweep As Integer, ByVal IdSample As Integer) As SinglePoint
        Dim Fu As New Hyperbole

        ' Setting parameters of the hyperbole
        Fu.XTreshold = MyHyperboleTopSettings.XTreshold
        Fu.CoeffThresholdLambda = MyHyperboleTopSettings.CoeffThresholdLambda
        Fu.CoeffThresholdAmplitude = MyHyperboleTopSettings.CoeffThresholdAmplitude
        Fu.ClearAfter_FilteringTheAmplitude = MyHyperboleTopSettings.ClearAfter_FilteringTheAmplitude
        Fu.ClearAfter_FilteringTheDepth = MyHyperboleTopSettings.ClearAfter_FilteringTheDepth
        Fu.ClearAfter_FilteringTheDerivate = MyHyperboleTopSettings.ClearAfter_FilteringTheDerivate
        Fu.ClearAfter_FilteringThePhase = MyHyperboleTopSettings.ClearAfter_FilteringThePhase
        Fu.ClearAfter_FilteringTheSpikes = MyHyperboleTopSettings.ClearAfter_FilteringTheSpikes
        Fu.Enabled_FilteringTheAmplitude = MyHyperboleTopSettings.Enabled_FilteringTheAmplitude
        Fu.Enabled_FilteringTheDepth = MyHyperboleTopSettings.Enabled_FilteringTheDepth
        Fu.Enabled_FilteringTheDerivate = MyHyperboleTopSettings.Enabled_FilteringTheDerivate
        Fu.Enabled_FilteringThePhase = MyHyperboleTopSettings.Enabled_FilteringThePhase
        Fu.Enabled_FilteringTheSpikes = MyHyperboleTopSettings.Enabled_FilteringTheSpikes
        HyperboleTop = Fu.FindTop(Me, IdSweep, IdSample)
        Fu = Nothing

    End Function

    ''' <summary>
    ''' The dialog edits the stored settings object in place. Always returns 0.
    ''' </summary>
    Public Function HyperboleTopSetting() As Integer
        Dim Ft As New FormSetFindTopHyperbole

        Ft.View(MyHyperboleTopSettings)
        Ft.Dispose()
        HyperboleTopSetting = 0
    End Function


    ' returns the zeroCross
    Private Function JZero(ByVal IdSweep As Integer, ByVal IdSample As Integer) As Integer
        ' Steps from IdSample in the direction of its sign, towards later samples for a positive
        ' value and earlier ones otherwise. It stops when it meets a sign change with the next
        ' sample, reaches CampY or has taken 6 steps, and returns the index reached.
        Dim KAD As Long
        Dim K1 As Integer
        Dim J, L As Integer
        Dim JS(2), KSTART(2) As Integer
        Dim VSAMPLE(2) As Single

        KAD = (IdSweep - 1) * CampY + IdSample

        If Data(KAD) > 0 Then
            L = 1
        Else
            L = -1
        End If

        J = IdSample
        K1 = 0

        ' cerca inizio segnale spostandosi in su 
        Do While Data(KAD) * Data(KAD + 1) >= 0 And J < CampY And K1 < 6 '6 valore "decisionale da parametrizzare"
            J = J + L
            KAD = (IdSweep - 1) * CampY + J
            K1 = K1 + 1
        Loop

        Return J
    End Function


    ' tracking phase of a single sweep
    Private Function TrackPhase(ByVal IdSweepP As Integer, ByVal IdSampleP As Integer, ByVal IdSweep As Integer) As Integer
        ' Takes the reference value at sample IdSampleP of sweep IdSweepP. In sweep IdSweep it
        ' then walks up and down from IdSampleP while the samples keep the reference's sign and
        ' exceed Limit, and returns the rounded middle of that lobe: edges 98 and 105 give
        ' CInt(101.5) = 102, ties going to even.
        Dim Eis, Ees, KAD, K1, JZ As Integer
        Dim VCampX, Limit, VSAMPLE As Single

        ' risale linea da centro verso alto sino a zero crossing
        Eis = IdSampleP
        Ees = IdSampleP

        'cerca inizio segnale spostandosi in su 
        KAD = (IdSweepP - 1) * CampY + IdSampleP
        VCampX = Data(KAD)
        Limit = 0.2 * Math.Abs(Data(KAD) - 1)

        VSAMPLE = VCampX
        ' decisional parameter
        Do While VSAMPLE * VCampX > 0 And Math.Abs(VSAMPLE) > Limit
            Eis = Eis - 1
            VSAMPLE = Data((IdSweep - 1) * CampY + Eis)
        Loop

        ' cerca fine segnale spostandosi in giu 
        VSAMPLE = VCampX
        Do While VSAMPLE * VCampX > 0 And Math.Abs(VSAMPLE) > Limit
            Ees = Ees + 1
            VSAMPLE = Data((IdSweep - 1) * CampY + Ees)
        Loop

        JZ = CInt((Eis + Ees) / 2)

        Return JZ

    End Function

    ' reads the data file 
    Public Sub GetGpsMarkers(ByVal FileGps As String, ByVal RTK As Boolean, ByVal Min_Satellites As Integer, ByVal Max_AngularVariation As Single, ByVal Max_Speed As Single, ByVal Min_Distance As Single, ByVal Delay_Time_Stamp As Single, ByVal Key_Sweep_Markers As Integer, ByRef OutMarkers As Collection)
        ' The GpsManager is created and initialised with this object once, and later calls reuse
        ' it. OutMarkers receives its Markers after the search.
        If GPS Is Nothing Then
            GPS = New GpsManager
            GPS.Init(Me)
        End If

        GPS.GetMarkers(FileGps, RTK, Min_Satellites, Max_AngularVariation, Max_Speed, Min_Distance, Delay_Time_Stamp, Key_Sweep_Markers)
        OutMarkers = GPS.Markers
    End Sub

    ''' <summary>
    ''' Distance1 is the distance back to the nearest marker before IdSweep, and Distance2 the
    ''' distance forward to the next marker at or after it, in the units of XCell. Both are 0
    ''' outside the profile or when there are no markers. Markers at 10 and 30 with XCell 0.1 give
    ''' sweep 25 a Distance1 of 1.5 and a Distance2 of 0.5. Before the first marker only Distance2
    ''' is set; at or after the last, only Distance1.
    ''' </summary>
    Public Sub DistanceFromTheClosestMarkers(ByVal Code As Integer, ByVal IdSweep As Integer, ByRef Distance1 As Double, ByRef Distance2 As Double)
        Dim I As Integer

        Distance1 = 0
        Distance2 = 0
        If IdSweep < 1 Or IdSweep > CampX Then Exit Sub
        If Markers.Count < 1 Then Exit Sub

        If Markers(1).IdSweep >= IdSweep Then
            Distance2 = (Markers(1).IdSweep - IdSweep) * XCell
        ElseIf IdSweep >= Markers(Markers.Count).IdSweep Then
            Distance1 = (IdSweep - Markers(Markers.Count).IdSweep) * XCell
        Else
            I = 1
            Do While Markers(I).IdSweep < IdSweep
                I += 1
            Loop
            Distance2 = (Markers(I).IdSweep - IdSweep) * XCell
            Distance1 = (IdSweep - Markers(I - 1).IdSweep) * XCell
        End If
    End Sub

End Class
