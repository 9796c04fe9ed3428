' Holds one acquired trace (sweep) of a channel: its header values, the raw Int16 samples and
' Single buffers for standard-processed, migrated and SndData values, all indexed from 1 to Camp.
' Data_Init or Data_Init_From_Sweep sizes the buffers, and Data_NewValue loads a new raw trace and
' resets Status. The Process_ methods then change the buffers in place, mostly through native
' routines. Process_Init fills the standard buffer from the raw samples, so it comes before the
' other steps on that buffer, and Process_ShiftUp sets the ValidCamp that background removal
' needs. The Data_Get methods and StoreData pick a buffer by a DataType code: 1 raw, 2 standard, 3
' migrated, 4 detection layers, 5 SndData.
Option Strict Off
Option Explicit On
Friend Class ACQ_Sweep
    ''' <summary>
    ''' Only Status 0 lets StoreData write the real trace; any other value makes it write a zero
    ''' trace instead. Data_NewValue sets it back to 0 for each new sweep.
    ''' </summary>
    Public Status As Integer = 0           '0 No receivedd, 1 Header ReceiveFd, 2 Data Received
    ''' <summary>
    ''' Samples per trace. Each per-sample buffer is allocated with Camp+1 elements and filled from
    ''' index 1 to Camp; the loops and native calls here leave element 0 unused.
    ''' </summary>
    Public Camp As Integer
    Public ValidCamp As Integer            'number of valid samples after removing the antenna couplig area
    ' Header
    Public IdDAD As Integer
    Public IdChannel As Integer
    Public IndexSWeep As Integer
    Public YTimeCell As Single
    Public WheelCounter As Integer
    Public X As Single
    Public YOffset As Single             'Number of Samples To vertically Move the signal
    Public TimeStamp As Single
    Public ClockCounter As Integer
    'Computed Data
    Public YCell As Single               'Vertical sampling step (m)
    Public Code As Integer                 'codice associato al sample
    Public Valid As Boolean                'TRUE se Code =0
    Public ValidForDetection As Boolean    'TRUE se Valid = TRUE e Code Soil Calibration
    Public MaxValue As Single
    'Code valid for Detection and the sample is out of the Antenna coupling area
    Public MarkerCode As Integer           'Code associated to the Sweep
    Public XUtm As Double                  'X in UTM coordinates
    Public YUtm As Double                  'Y in UTM coordinates
    Public ZUtm As Double                  'Elevation in UTM coordinates
    Public Alfa As Single                  'Direction
    Public SynthValue As Single            'Temporay Value  for Displaying
    Public MaxDepth As Single = 2          'Max Depth (m)
    Public GeoDataValid As Boolean = False 'TRUE if marker Position is Valid
    Public IdMarker As Integer            'Number of the associated Marker
    Public Saved As Boolean = False       'TRUE when the file has been saved to disk
    Public RawData() As Int16
    Public StndProcessedData() As Single   'Values for Standard Processing from Acquisition
    Public MigratedData() As Single       'Vaues for Functional Profiling from acquisition
    Public SndData() As Single            'Values for processing from Processed Data
    'For Automatinc DEtection
    Public SamplesForLayer As Integer
    ''' <summary>
    ''' Indexed from 1 to MyVar.NumLayersForDetection(IdChannel), so that count must stay at or
    ''' below 256 for the loops in StoreData and Data_GetValue.
    ''' </summary>
    Public MaxForLayer() As Single = New Single(256) {}
    Public DetectionLayer() As Single = New Single(256) {}
    'TEMPORARY BUFFER TO BE USED INTERNALLY FOR STORING VALUES TO SAVE
    Public JBuffer1() As Int16            'used for converting from short to float and viceversa
    Public JBuffer2() As Int16            'Jbuffer reference taken before the filter of lo freq. filter, is used when remove background is enabled
    ''' <summary>
    ''' Indices 1 to 4 match the DataType codes passed to StoreData, which stores a type only when
    ''' its entry is True; Data_NewValue turns on entry 1 for each new raw trace.
    ''' </summary>
    Public DataTypeEnabled(4) As Boolean  'TRUE if the DataType (RawData, Processed data ...) is going to be acquired or processed

    ''' <summary>
    ''' Arrays reach these native routines by passing their element 1 by reference together with a
    ''' length, so each caller must have at least that many values allocated from index 1 on.
    ''' </summary>
    Private Declare Sub FilterFirA Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub FilterFir Lib "GredProcesKernelF6.DLL" (ByRef Cell As Single, ByRef FreqMin As Single, ByRef FreqMax As Single, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub OverSampling Lib "GredProcesKernelF6_new.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub SubSampling Lib "GredProcesKernelF6_new.DLL" (ByRef CampIn As Integer, ByRef CampOut As Integer, ByRef VIn As Single, ByRef VOut As Single)
    Private Declare Sub FilterHilbert Lib "GredProcesKernelF6_new.DLL" (ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ZeroCross Lib "GredProcesKernelF6.DLL" (ByRef IndexYOffset As Integer, ByRef LenArray As Integer, ByRef Value As Single)
    Private Declare Sub ShiftSoilcalibration Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef IndexYOffset As Integer, ByRef Value As Single)
    Private Declare Sub BCKGRemoval Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef Mean_Value As Single)
    Private Declare Sub ComputeSTC Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef STC As Single)
    Private Declare Sub CopyArray Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Coeff As Single, ByRef Array1 As Single, ByRef Array2 As Single)
    Private Declare Sub ApplySTC Lib "GredProcesKernelF6.DLL" (ByRef LenArray As Integer, ByRef Value As Single, ByRef STC As Single)
    Private Declare Function ArraySum Lib "GredProcesKernelF6.DLL" (ByRef Code As Integer, ByRef LenArray As Integer, ByRef Value As Single) As Single
    Private Declare Sub MeanArray Lib "GredProcesKernelF6.DLL" (ByRef nStep As Integer, ByRef LenArray As Integer, ByRef Value As Single, ByRef Meanvalue As Single)
    Private Declare Sub MigrationTDStep Lib "GredProcesKernelF6.DLL" (ByRef Camp As Integer, ByRef IndexYOffset As Integer, ByRef DX As Single, ByRef Sweep As Single, ByRef MigrSWeep As Single)
    Private Declare Sub ConvInt2ToReal Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Int16, ByRef Value As Single)
    Private Declare Sub ConvRealToInt2 Lib "GredDXIF6.DLL" (ByRef Camp As Integer, ByRef J2Buffer As Int16, ByRef Value As Single)
    Private Declare Sub ConvRealToByte Lib "GredDXIF6.DLL" (ByRef DataType As Integer, ByRef Camp As Integer, ByRef VMin As Single, ByRef VMax As Single, ByRef Realvalues As Single, ByRef Bytes As Byte)

    ''' <summary>
    ''' Sets the channel and sampling step and allocates fresh, zero-filled buffers of Camp+1
    ''' elements. It must run before any other method here that touches a per-sample buffer.
    ''' </summary>
    Public Sub Data_Init(ByVal Id_Channel As Integer, ByVal Y_Time_Cell As Single, ByVal New_Camp As Integer)
        IdChannel = Id_Channel
        YTimeCell = Y_Time_Cell
        ' Worked example: YTimeCell = 1E-10 with StandardPropVel 1E8 gives YCell = 0.005 m per sample.
        YCell = YTimeCell * MyVar.StandardPropVel / 2.0#
        Camp = New_Camp
        ReDim RawData(Camp)
        ReDim StndProcessedData(Camp)
        ReDim MigratedData(Camp)
        ' SndData exists only when automatic detection is on; DataType 5 reads and
        ' Process_Copy_Stnd_into_Snd_Data depend on it being allocated.
        If AutomaticDetectionEnabled Then
            ReDim SndData(Camp)
        End If
        Code = 0
    End Sub
    ''' <summary>
    ''' Shrinks every buffer to one element but keeps Camp, so the accessors fail for indices above
    ''' 0 until Data_Clear or Data_Init allocates them again.
    ''' </summary>
    Public Sub ResetData()
        ReDim RawData(0)
        ReDim StndProcessedData(0)
        ReDim MigratedData(0)
        ReDim JBuffer1(0)
        ReDim JBuffer2(0)
        If AutomaticDetectionEnabled Then
            ReDim SndData(0)
        End If
    End Sub

    ''' <summary>
    ''' Copies the header and all sample buffers from another sweep into freshly allocated arrays,
    ''' so later changes to either sweep do not affect the other. Fields not assigned here, such as
    ''' YCell, Status and ValidCamp, keep this instance's own values.
    ''' </summary>
    Public Sub Data_Init_From_Sweep(ByRef Sweep As ACQ_Sweep)
        Dim I As Integer
        IdDAD = Sweep.IdDAD
        IdChannel = Sweep.IdChannel
        YTimeCell = Sweep.YTimeCell
        YTimeCell = Sweep.YTimeCell
        Camp = Sweep.Camp
        IndexSWeep = Sweep.IndexSWeep
        WheelCounter = Sweep.WheelCounter
        X = Sweep.X
        YOffset = Sweep.YOffset
        TimeStamp = Sweep.TimeStamp
        ClockCounter = Sweep.ClockCounter
        ReDim RawData(Camp)
        ReDim StndProcessedData(Camp)
        ReDim MigratedData(Camp)
        ' Sweep's arrays must hold at least Camp+1 elements, or this loop runs past their end.
        For I = 1 To Camp
            RawData(I) = Sweep.RawData(I)
            StndProcessedData(I) = Sweep.StndProcessedData(I)
            MigratedData(I) = Sweep.MigratedData(I)
        Next I
        For I = 1 To 4
            DataTypeEnabled(I) = Sweep.DataTypeEnabled(I)
        Next I
        Code = Sweep.Code
        If AutomaticDetectionEnabled Then
            ReDim SndData(Camp)
            For I = 1 To Camp
                SndData(I) = Sweep.SndData(I)
            Next I
        End If
    End Sub

    ''' <summary>
    ''' Reallocates the buffers at the current Camp, which zeroes all samples; JBuffer1 and JBuffer2
    ''' are not touched.
    ''' </summary>
    Public Sub Data_Clear()
        ReDim RawData(Camp)
        ReDim StndProcessedData(Camp)
        ReDim MigratedData(Camp)
        If AutomaticDetectionEnabled Then
            ReDim SndData(Camp)
        End If
    End Sub

    ''' <summary>
    ''' Loads a newly received trace: header values plus Camp raw samples copied from J2Buffer,
    ''' which must hold at least Camp+1 elements and be 1-based like RawData.
    ''' </summary>
    Public Sub Data_NewValue(ByRef Clock_Counter As Integer, ByRef Time_Stamp As Single, ByRef Code_ As Integer, ByRef Wheel_Counter As Integer, ByRef Xs As Single, ByRef Y_Offset As Single, ByRef J2Buffer() As Int16)
        Dim I As Integer
        ClockCounter = Clock_Counter
        TimeStamp = Time_Stamp
        ' The one input code feeds both MarkerCode and Code.
        MarkerCode = Code_
        Code = Code_
        WheelCounter = Wheel_Counter
        X = Xs
        YOffset = Y_Offset
        For I = 1 To Camp
            RawData(I) = J2Buffer(I)
        Next I
        DataTypeEnabled(1) = True
        ' Detection and position flags from the previous sweep are cleared so they cannot carry
        ' over to this one.
        ValidForDetection = False
        GeoDataValid = False
        Status = 0
    End Sub
    ''' <summary>
    ''' Sends one buffer of this sweep to the Swath as Int16 values and returns True only when real
    ''' data was sent. Data types 2 to 4 are converted from Single through a per-instance scratch
    ''' buffer; when Status is not 0, a zero trace is sent under the same sweep index and the
    ''' function returns False.
    ''' </summary>
    Function StoreData(ByVal DataType As Integer, ByVal Swath As Swath) As Boolean
        ' Static locals keep their values between calls on the same instance, so Jbuffer is
        ' allocated once, on the first call, with the Camp current at that moment.
        Static Jbuffer() As Int16
        Static I As Integer
        Static BufferEnabled As Boolean = True

        StoreData = False
        If IdChannel <= MaxIdChannelToSave Or True Then 'Temporaneo
            If BufferEnabled Then
                ReDim Jbuffer(Camp)
                BufferEnabled = False
            End If
            If (Status = 0) And EnabledBuffering And DataTypeEnabled(DataType) Then
                StoreData = True
                Select Case DataType
                    Case 1
                        Swath.StoreSweep(DataType, IdChannel, IndexSWeep, Code, ClockCounter, WheelCounter, X, RawData)
                    Case 2
                        ConvRealToInt2(Camp, Jbuffer(1), StndProcessedData(1))
                        Swath.StoreSweep(DataType, IdChannel, IndexSWeep, Code, ClockCounter, WheelCounter, X, Jbuffer)
                    Case 3
                        ConvRealToInt2(Camp, Jbuffer(1), MigratedData(1))
                        Swath.StoreSweep(DataType, IdChannel, IndexSWeep, Code, ClockCounter, WheelCounter, X, Jbuffer)
                    Case 4
                        ' Only the first NumLayersForDetection values are converted; each nonzero
                        ' layer flag is then replaced by its layer number counted from the bottom.
                        ConvRealToInt2(MyVar.NumLayersForDetection(IdChannel), Jbuffer(1), DetectionLayer(1))
                        For I = 1 To MyVar.NumLayersForDetection(IdChannel)
                            If Jbuffer(I) <> 0 Then
                                ' Example: with 8 layers, a set flag at I = 3 is stored as 8 - 3 +
                                ' 1 = 6.
                                Jbuffer(I) = MyVar.NumLayersForDetection(IdChannel) - I + 1
                            End If
                        Next I
                        Swath.StoreSweep(DataType, IdChannel, IndexSWeep, Code, ClockCounter, WheelCounter, X, Jbuffer)
                End Select

            Else
                ' Writes zeros over 1 to Camp, so the Swath still gets a trace for this sweep
                ' index when Status is not 0.
                If EnabledBuffering And DataTypeEnabled(DataType) Then
                    For I = 1 To Camp
                        Jbuffer(I) = 0
                    Next I
                    Swath.StoreSweep(DataType, IdChannel, IndexSWeep, Code, ClockCounter, WheelCounter, X, Jbuffer)
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' For an active layer, searches its block of SamplesForLayer samples for the largest absolute
    ''' migrated value and turns that sample's depth into a byte-range code counting down from 255
    ''' in 0.02 m steps; inactive layers give 0.
    ''' </summary>
    Private Function EncodeDepth(ByVal IndexLayer As Integer) As Int16
        Dim IdStart, IdEnd, Id2 As Integer
        Dim YValue As Integer
        Dim Tempo As Single
        If DetectionLayer(IndexLayer) > 0 Then
            IdStart = (IndexLayer - 1) * SamplesForLayer + 1
            IdEnd = IndexLayer * SamplesForLayer
            Tempo = 0
            For Id2 = IdStart To IdEnd
                If Math.Abs(MigratedData(Id2)) > Tempo Then
                    YValue = Id2
                    Tempo = Math.Abs(MigratedData(Id2))
                End If
            Next Id2
            ' Example: YCell 0.005 and YValue 100 give a depth of 0.5 m, which is 25 steps, so the
            ' code is 255 - 25 = 230. If every value in the block is 0, YValue stays 0 and the
            ' code is 255.
            EncodeDepth = 255 - CInt(YValue * YCell / 0.02)
        Else
            EncodeDepth = 0
        End If
    End Function

    ''' <summary>
    ''' Returns one sample by DataType, or 0 when Id is above Camp. For DataType 4, Id is ignored
    ''' and the result summarises the detection layers.
    ''' </summary>
    Public Function Data_GetValue(ByVal DataType As Integer, ByVal Id As Integer) As Single

        Data_GetValue = 0
        If Id <= Camp Then
            Select Case DataType
                Case 1
                    ' Raw Int16 values are scaled to about plus or minus 10: 32767 gives about
                    ' 9.9997 and -32768 gives -10.
                    Data_GetValue = RawData(Id) * 0.00030517578F
                Case 2
                    Data_GetValue = StndProcessedData(Id)
                Case 3
                    Data_GetValue = MigratedData(Id)
                Case 5
                    Data_GetValue = SndData(Id)
                Case 4
                    Data_GetValue = 0
                    ' The loop runs from the last layer to the first, so the lowest-numbered layer
                    ' above 0.5 wins. Example: 8 layers with 3 and 6 set give 3 at I = 6, then 6
                    ' at I = 3, which is the result.
                    For I As Integer = MyVar.NumLayersForDetection(IdChannel) To 1 Step -1
                        If DetectionLayer(I) > 0.5 Then
                            Data_GetValue = MyVar.NumLayersForDetection(IdChannel) + 1 - I
                        End If
                    Next
            End Select
        End If
    End Function
    Public Function Data_GetValueMax(ByVal DataType As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single) As Single
        ' Converts metres to sample indices with CInt rounding. Example: YCell 0.005, DepthMin 0.1
        ' and DepthMax 1.0 give indices 21 and 201. Only the end is capped at Camp, so DepthMin
        ' must keep the start inside the buffer.
        Data_GetValueMax = Data_GetValueMax(DataType, CInt(DepthMin / YCell + 1), CInt(Math.Min(DepthMax / YCell + 1, Camp)))
    End Function
    Public Function Data_GetValueMax(ByVal DataType As Integer, ByVal Id1 As Integer, ByVal Id2 As Integer) As Single
        Dim I As Integer
        Data_GetValueMax = 0
        Data_GetValueMax = 0
        Select Case DataType
            Case 1
                For I = Id1 To Id2
                    ' Math.Abs on an Int16 of -32768 throws an OverflowException, so that value is
                    ' counted as 32767, the largest magnitude an Int16 can have.
                    If RawData(I) = -32768 Then
                        Data_GetValueMax = 32767.0#
                    Else
                        Data_GetValueMax = Math.Max(Data_GetValueMax, Math.Abs(RawData(I)))
                    End If
                Next I
            Case 2
                For I = Id1 To Id2
                    Data_GetValueMax = Math.Max(Data_GetValueMax, Math.Abs(StndProcessedData(I)))
                Next I
            Case 3
                For I = Id1 To Id2
                    Data_GetValueMax = Math.Max(Data_GetValueMax, Math.Abs(MigratedData(I)))
                Next I
            Case 5
                For I = Id1 To Id2
                    Data_GetValueMax = Math.Max(Data_GetValueMax, Math.Abs(SndData(I)))
                Next I
        End Select
    End Function

    ''' <summary>
    ''' Averages one buffer between two depths. Raw samples are summed as stored, without the scale
    ''' factor that Data_GetValue applies.
    ''' </summary>
    Public Function Data_GetValueMean(ByVal DataType As Integer, ByVal DepthMin As Single, ByVal DepthMax As Single) As Single
        Dim I, Id1, Id2 As Integer
        Data_GetValueMean = 0.0#
        ' With Option Strict Off, the Single result is rounded implicitly to the Integer index,
        ' with the same effect as CInt.
        Id1 = DepthMin / YCell + 1
        Id2 = Math.Min(DepthMax / YCell + 1, Camp)
        Data_GetValueMean = 0.0#
        Select Case DataType
            Case 1
                For I = Id1 To Id2
                    Data_GetValueMean = Data_GetValueMean + RawData(I)
                Next I
            Case 2
                For I = Id1 To Id2
                    Data_GetValueMean = Data_GetValueMean + StndProcessedData(I)
                Next I

            Case 3
                For I = Id1 To Id2
                    Data_GetValueMean = Data_GetValueMean + MigratedData(I)
                Next I
            Case 5
                For I = Id1 To Id2
                    Data_GetValueMean = Data_GetValueMean + SndData(I)
                Next I
        End Select
        ' The divisor is at least 1, so an empty or inverted range returns 0 instead of dividing
        ' by zero.
        Data_GetValueMean = Data_GetValueMean / Math.Max(1, (Id2 - Id1 + 1))
    End Function


    ''' <summary>
    ''' Copies Camp samples into ArrayValue starting at 1 + IndexOffset, so the caller's array needs
    ''' at least Camp + IndexOffset + 1 elements. Raw values are copied unscaled.
    ''' </summary>
    Public Sub Data_GetArray(ByVal DataType As Integer, ByVal IndexOffset As Integer, ByRef ArrayValue() As Single)
        Select Case DataType
            Case 1
                For I As Integer = 1 To Camp
                    ArrayValue(I + IndexOffset) = RawData(I)
                Next
            Case 2
                CopyArray(Camp, 1.0, StndProcessedData(1), ArrayValue(1 + IndexOffset))
            Case 3
                CopyArray(Camp, 1.0, MigratedData(1), ArrayValue(1 + IndexOffset))
            Case 5
                CopyArray(Camp, 1.0, SndData(1), ArrayValue(1 + IndexOffset))
        End Select
    End Sub

    ''' <summary>
    ''' Same as the other overload but copies only MaxCamp samples, so MaxCamp must not exceed Camp.
    ''' </summary>
    Public Sub Data_GetArray(ByVal DataType As Integer, ByVal IndexOffset As Integer, ByVal MaxCamp As Integer, ByRef ArrayValue() As Single)
        Select Case DataType
            Case 1
                For I As Integer = 1 To MaxCamp
                    ArrayValue(I + IndexOffset) = RawData(I)
                Next
            Case 2
                CopyArray(MaxCamp, 1.0, StndProcessedData(1), ArrayValue(1 + IndexOffset))
            Case 3
                CopyArray(MaxCamp, 1.0, MigratedData(1), ArrayValue(1 + IndexOffset))
            Case 5
                CopyArray(MaxCamp, 1.0, SndData(1), ArrayValue(1 + IndexOffset))
        End Select
    End Sub

    ''' <summary>
    ''' With nStep 1, the samples are copied unchanged at offset 0. Other steps pass the buffer to
    ''' MeanArray, which writes into ArrayValue from element 1.
    ''' </summary>
    Public Sub Data_GetAverageArray(ByVal DataType As Integer, ByVal nStep As Integer, ByRef ArrayValue() As Single)
        If nStep = 1 Then
            Data_GetArray(DataType, 0, ArrayValue)
        Else
            Select Case DataType
                Case 1
                    ' The native routine takes Single values, so raw samples are first widened
                    ' into a temporary Single array.
                    Dim RawAsSingle(Camp) As Single
                    For I As Integer = 1 To Camp
                        RawAsSingle(I) = RawData(I)
                    Next
                    MeanArray(nStep, Camp, RawAsSingle(1), ArrayValue(1))
                Case 2
                    MeanArray(nStep, Camp, StndProcessedData(1), ArrayValue(1))
                Case 3
                    MeanArray(nStep, Camp, MigratedData(1), ArrayValue(1))
                Case 5
                    MeanArray(nStep, Camp, SndData(1), ArrayValue(1))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Only DataType 2 does anything here: the raw samples are converted into StndProcessedData,
    ''' which starts the standard-processing chain; other codes leave the buffers unchanged.
    ''' </summary>
    Public Sub Process_Init(ByVal DataType As Integer)
        Select Case DataType
            Case 2
                ConvInt2ToReal(Camp, RawData(1), StndProcessedData(1))
        End Select
    End Sub
    ''' <summary>
    ''' Subtracts the average of samples 1 to Camp from each of them, so the trace ends up with a
    ''' zero mean. Example: 1, 2, 3 have mean 2 and become -1, 0, 1.
    ''' </summary>
    Public Sub Process_ClearY(ByVal Enabled As Boolean)
        Dim I As Integer
        Dim Media As Single
        If Enabled Then
            Media = 0.0#
            For I = 1 To Camp
                Media = Media + StndProcessedData(I)
            Next I
            ' With Camp 0, this is a Single division 0/0, which gives NaN rather than an
            ' exception, and the loop below does not run.
            Media = Media / Camp
            For I = 1 To Camp
                StndProcessedData(I) = StndProcessedData(I) - Media
            Next I
        End If
    End Sub
    Public Sub Process_FIR(ByVal FreqMin As Single, ByVal FreqMax As Single, ByVal Enabled As Boolean)

        If Enabled Then
            ' YTimeCell is passed as the sample step, with FreqMin and FreqMax handed over
            ' unchanged.
            FilterFirA(YTimeCell, FreqMin, FreqMax, Camp, StndProcessedData(1))
        End If
    End Sub

    ''' <summary>
    ''' Acts only on DataType 2 or 3; other codes are ignored even when the step is enabled.
    ''' </summary>
    Public Sub Process_Hilbert(ByVal DataType As Integer, ByVal Enabled As Boolean)
        If Enabled Then
            Select Case DataType
                Case 2
                    FilterHilbert(Camp, StndProcessedData(1))
                Case 3
                    FilterHilbert(Camp, MigratedData(1))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' ValidCamp is set only here: the whole trace with the step off; with it on, for example Camp
    ''' 512 and IndexYOffset 41 give ValidCamp 472.
    ''' </summary>
    Public Sub Process_ShiftUp(ByVal IndexYOffset As Integer, ByVal Enabled As Boolean)
        ValidCamp = Camp
        If Enabled Then
            ShiftSoilcalibration(Camp, IndexYOffset, StndProcessedData(1))
            ValidCamp = Camp - IndexYOffset + 1
        End If
    End Sub

    ''' <summary>
    ''' Uses ValidCamp, so Process_ShiftUp must have run first. MeanSweep must hold ValidCamp+1
    ''' elements.
    ''' </summary>
    Public Sub Process_BackGroundRemoval(ByVal DataType As Integer, ByVal MeanSweep() As Single, ByVal Enabled As Boolean)
        If Enabled Then
            Select Case DataType
                Case 2
                    ' Only the first ValidCamp samples are passed, so the length follows the
                    ' current setting of the shift step.
                    BCKGRemoval(ValidCamp, StndProcessedData(1), MeanSweep(1))
                Case 3
                    BCKGRemoval(ValidCamp, MigratedData(1), MeanSweep(1))
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Hands the chosen buffer and the STC array, which needs at least Camp+1 elements, to
    ''' ApplySTC, then limits every sample to the range -9.9 to 9.9.
    ''' </summary>
    Public Sub Process_DynamicCompensation(ByVal DataType As Integer, ByRef STC() As Single, ByVal Enabled As Boolean)
        Dim I As Integer
        If Enabled Then
            Select Case DataType
                Case 2
                    ApplySTC(Camp, StndProcessedData(1), STC(1))
                    For I = 1 To Camp
                        ' Example: 12.3 becomes 9.9, -10.5 becomes -9.9, and 4.0 stays unchanged.
                        If StndProcessedData(I) > 9.9 Then
                            StndProcessedData(I) = 9.9
                        ElseIf StndProcessedData(I) < -9.9 Then
                            StndProcessedData(I) = -9.9
                        End If
                    Next I
                Case 3
                    ApplySTC(Camp, MigratedData(1), STC(1))
                    For I = 1 To Camp
                        If MigratedData(I) > 9.9 Then
                            MigratedData(I) = 9.9
                        ElseIf MigratedData(I) < -9.9 Then
                            MigratedData(I) = -9.9
                        End If
                    Next I
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Needs SndData allocated with Camp+1 elements, which Data_Init and Data_Init_From_Sweep do
    ''' only when automatic detection is enabled.
    ''' </summary>
    Public Sub Process_Copy_Stnd_into_Snd_Data()
        CopyArray(Camp, 1.0, StndProcessedData(1), SndData(1))
    End Sub

End Class
