''' <summary>
''' Runs a fixed chain of filters over CampX traces of CampY samples each, stored trace after trace,
''' then places each trace into an angular sector matrix. The order is: optional band-pass, mean
''' trace, zero-offset shift, background subtraction, horizontal clearing, depth gain, sector
''' mapping, then optional polar migration with thresholding. Native kernel routines get the first
''' element of a slice ByRef and work on it in place. YZero and the polar masks live in Static
''' variables, so the first call fixes them for all later calls.
''' </summary>
Friend Class OrfeusRTProcess

    Public EnabledFIRY As Boolean = True, CalibrationCamp As Integer = 360, EnabledBackGroundRemoval As Boolean = False, EnabledClearX As Boolean = False
    Public EnabledSTC1 As Boolean = True, EnabledSoilSample As Boolean = True
    Public EnabledThreshold As Boolean = False, EnabledHilbert As Boolean = False, EnabledMigrationPolar As Boolean = False

    Public WNDClearX As Integer = 170, FirYFreqMin_MHz As Single = 500, FirYFreqMax_MHz As Single = 3000

    Private Angle_step As Single, LayerX() As Single, MeanValue() As Single, MeanPower() As Single, Stc() As Single

    ''' <summary>
    ''' Every native argument is ByRef, so passing an element such as Value(1 + ixc) hands the
    ''' routine that trace's first sample.
    ''' </summary>
    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ClearArray Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef CampWND As Integer, ByRef ArrayValue As Single)
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ShiftDataUp Lib "GredProcesKernelF6.DLL" (ByRef CampX As Integer, ByRef Campy As Integer, ByRef IdexYUp As Integer, ByRef Mat As Single)
    Private Declare Sub FilterHilbert Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub MeanPowerArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub StcSmoothCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub StcLinCoeff Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Ycell As Single, ByRef MeanPower As Single, ByRef STC As Single)
    Private Declare Sub ApplySTC Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef STC As Single)


    Public Sub Exe(ByVal CampX As Integer, ByVal CampY As Integer, ByVal YTimeCell As Single, ByVal YCell As Single, ByRef AnglesDeg() As Single, ByRef Value() As Single, ByVal NumSectors As Integer, ByRef CircleMat() As Single)
        Dim ix As Integer, ixc As Integer, iy As Integer, iyc As Integer, n As Integer, I As Integer, IndexY As Integer, iyw As Integer
        ' YZero stays -1 until the first call. That call sizes the mean and gain buffers and lets
        ' ZeroCross find the offset. Later calls reuse both, so CampY must not grow between calls.
        Static YZero As Integer = -1
        Dim aTempFrequencyMin As Single, aTempFrequencyMax As Single, Top As Single, LenWND As Single
        ' For example, 36 sectors give 10 degrees per sector; PolarMigration also reads this
        ' value.
        Angle_step = 360 / NumSectors
        ReDim LayerX(CampX)
        If YZero = -1 Then
            ReDim MeanValue(CampY)
            ReDim MeanPower(CampY)
            ReDim Stc(CampY)
        End If
        For iy = 1 To CampY
            MeanValue(iy) = 0
            MeanPower(iy) = 0
            Stc(iy) = 0
        Next
        For ix = 1 To CampX
            ' Trace ix occupies Value(ixc+1) through Value(ixc+CampY).
            ixc = (ix - 1) * CampY
            If EnabledFIRY Then
                ' Converts the MHz settings to Hz; for example, 500 MHz becomes 5e8.
                aTempFrequencyMin = FirYFreqMin_MHz * 1000000
                aTempFrequencyMax = FirYFreqMax_MHz * 1000000
                FilterFir(YTimeCell, aTempFrequencyMin, aTempFrequencyMax, CampY, Value(1 + ixc))
            End If
            For iy = 1 To CampY
                MeanValue(iy) = MeanValue(iy) + Value(iy + ixc)
            Next iy
        Next ix
        ' The averaged trace drives both zero detection and background subtraction.
        For iy = 1 To CampY
            MeanValue(iy) = MeanValue(iy) / CampX
        Next
        If EnabledSoilSample Then
            If YZero = -1 Then
                ZeroCross(YZero, CampY, MeanValue(1))
            End If
            ' The mean trace and every trace get the same YZero shift, so the subtraction below
            ' pairs aligned samples.
            ShiftDataUp(1, CampY, YZero, MeanValue(1))
            For ix = 1 To CampX
                ixc = (ix - 1) * CampY
                ShiftDataUp(1, CampY, YZero, Value(1 + ixc))
            Next
        End If
        If EnabledBackGroundRemoval Then
            For ix = 1 To CampX
                ixc = (ix - 1) * CampY
                For iy = 1 To CampY
                    Value(iy + ixc) = Value(iy + ixc) - MeanValue(iy)
                Next
            Next
        End If
        If EnabledClearX Then
            ' WNDClearX is reset on every call, capped at 170 or the trace count.
            WNDClearX = Math.Min(170, CampX)
            ixc = 0
            ' Each depth row is gathered across all traces into LayerX, cleared along the scan
            ' direction, then written back to the same positions.
            For iy = 1 To CampY
                For ix = 1 To CampX
                    I = (ix - 1) * CampY + iy + ixc
                    LayerX(ix) = Value(I)
                Next
                ClearArray(CampX, WNDClearX, LayerX(1))
                For ix = 1 To CampX
                    I = (ix - 1) * CampY + iy + ixc
                    Value(I) = LayerX(ix)
                Next
            Next
        End If
        If EnabledSTC1 Then
            n = 0
            For ix = 1 To CampX
                ixc = (ix - 1) * CampY
                n = n + 1
                ' n counts the traces passed so far; MeanPower collects the result across all
                ' traces.
                MeanPowerArray(n, CampY, Value(1 + ixc), MeanPower(1))
            Next
            StcLinCoeff(CampY, 1, YCell, MeanPower(1), Stc(1))
            LenWND = 0.15
            ' Window length in samples; for example, YCell=0.01 gives 15.
            iyw = LenWND / YCell
            Top = 1
            For iy = 1 To CampY
                ' All gains are halved first. The loop below then tapers the first iyw samples:
                ' sample iyw keeps its factor, iyw-1 is scaled by 0.9, iyw-2 by 0.81, and so on
                ' down to sample 1.
                Stc(iy) = Stc(iy) * 0.5
            Next
            iy = iyw
            While iy >= 1
                Stc(iy) = Stc(iy) * Top
                Top = Top * 0.9
                iy = iy - 1
            End While
            For ix = 1 To CampX
                ixc = (ix - 1) * CampY
                ApplySTC(CampY, Value(1 + ixc), Stc(1))
            Next
        End If
        ' ReDim clears the matrix. Sectors that receive no trace stay zero, and a later trace
        ' landing in the same sector overwrites an earlier one.
        ReDim CircleMat(NumSectors * CampY)
        For ixc = 1 To CampX
            ' CInt rounds to nearest, ties to even, and the result is clamped to 1..NumSectors.
            ' For example, 47 degrees with a 10-degree step gives 4.7, then 5, then offset
            ' 4*CampY. Angles below 5 give 0, which becomes sector 1.
            ix = Math.Min(CInt(AnglesDeg(ixc) / Angle_step), NumSectors)
            ix = (Math.Max(ix, 1) - 1) * CampY
            iy = (ixc - 1) * CampY
            For iyc = 1 To CampY
                CircleMat(ix + iyc) = Value(iy + iyc)
            Next
        Next
        If EnabledMigrationPolar Then
            PolarMigration(NumSectors, CampY, YCell, CircleMat)
            Dim Components As Single, NSample As Integer
            Components = 0
            NSample = 0
            For ix = 1 To NumSectors
                IndexY = (ix - 1) * CampY
                ' The RMS skips the first 31 and last 31 samples of each sector. The threshold is
                ' six times that RMS, and any sample below it, negatives included, is set to zero.
                For iy = 32 To CampY - 32
                    NSample = NSample + 1
                    Components = Components + CircleMat(IndexY + iy) * CircleMat(IndexY + iy)
                Next
            Next
            Components = Math.Sqrt(Components / NSample) * 6
            For ix = 1 To NumSectors
                IndexY = (ix - 1) * CampY
                For iy = 1 To CampY
                    If CircleMat(iy + IndexY) < Components Then CircleMat(iy + IndexY) = 0
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' For each sector and depth, sums the sample with the sample at row Row(n) of that depth's
    ''' mask in the sectors n steps to either side, wrapping around the circle. The total is scaled
    ''' by 1/(Num_Sectors+1). The masks, Hy's size and Ref_SECTOR_ are fixed on the first call.
    ''' </summary>
    Private Sub PolarMigration(ByVal Num_Sectors As Integer, ByVal Campy As Integer, ByVal YCell As Single, ByRef CircleMat() As Single)
        Static FirstMask As Boolean = True
        Static Hy(Campy) As Hyperbole
        Static Ref_SECTOR_ = (Num_Sectors / 4)
        Dim IndexD As Integer, n As Integer
        Dim iy As Integer, ix As Integer, IndexY As Integer, Index As Integer, Y As Single, fCopy() As Single, fsuma As Single
        Dim MaxP As Integer
        If FirstMask Then
            For iy = 1 To Campy
                Y = (iy - 1) * YCell
                Hy(iy) = New Hyperbole
                Hy(iy).ComputePolarMask(Y, 0.044, Angle_step, YCell, Ref_SECTOR_)
            Next iy
            FirstMask = False
        End If
        IndexD = 0
        MaxP = Num_Sectors * Campy
        fsuma = 1 / (Num_Sectors + 1)
        ReDim fCopy(MaxP)
        For ix = 1 To Num_Sectors
            For iy = 1 To Campy
                IndexD = IndexD + 1
                fCopy(IndexD) = CircleMat(IndexD)
                For n = 1 To Ref_SECTOR_
                    ' Wraps past the last sector; for example, with 36 sectors, ix=35 and n=3 give
                    ' 38, which becomes 2.
                    IndexY = n + ix
                    If IndexY > Num_Sectors Then
                        IndexY = IndexY - Num_Sectors
                    End If
                    Index = (IndexY - 1) * Campy + Hy(iy).Row(n)
                    ' Indices outside 1..MaxP-1 are skipped.
                    If Index < MaxP And Index > 0 Then
                        fCopy(IndexD) = fCopy(IndexD) + CircleMat(Index)
                    End If
                    IndexY = -n + ix
                    If IndexY < 1 Then
                        IndexY = Num_Sectors + IndexY
                    End If
                    Index = (IndexY - 1) * Campy + Hy(iy).Row(n)
                    If Index < MaxP And Index > 0 Then
                        fCopy(IndexD) = fCopy(IndexD) + CircleMat(Index)
                    End If
                Next
                fCopy(IndexD) = fCopy(IndexD) * fsuma
            Next
        Next
        ' Results are copied back only after all sums, so every sum reads unmigrated values.
        For iy = 1 To MaxP
            CircleMat(iy) = fCopy(iy)
        Next
        ReDim fCopy(0)
    End Sub

End Class
