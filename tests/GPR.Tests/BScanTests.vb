Imports System.IO
Imports GRED_Basic
Imports Xunit

''' <summary>
''' BScan files: DT written by File_WriteData and read by File_Open / File_LoadAllData, processed
''' copies, partial and reduced files, raw .scan files written by 001's DXI_Out.
''' </summary>
Public Class BScanTests

    ' 10 sweeps of 32 samples; sample j of sweep i is 100 i + j.
    Private Shared Function Written(Optional ByVal FreqTx As Single = 600) As BScan_Basic_Functions
        Dim B = BScanProcessingTests.NewBScan(10, 32, 0.05!, Function(i, j) 100.0! * i + j)
        B.XTx = -0.1! : B.YTx = 0.05! : B.XRx = 0.1! : B.YRx = 0.15!
        B.FreqTx = FreqTx
        B.File_WriteData("DT")
        Return B
    End Function

    Private Shared Function Opened(ByVal Folder As String, ByVal FileName As String, Optional ByVal Load As Boolean = True) As BScan_Basic_Functions
        Dim B As New BScan_Basic_Functions
        B.Init(Folder)
        B.File_Open(Path.Combine(Folder, FileName))
        If Load Then B.File_LoadAllData()
        Return B
    End Function

    Private Shared Sub AppendToHeader(ByVal W As BScan_Basic_Functions, ByVal ParamArray Lines() As String)
        File.AppendAllLines(Path.Combine(W.Directory, W.Name & ".HDR_DT"), Lines)
    End Sub

    <Fact>
    Public Sub WrittenDTOpensWithItsValuesAndGeometry()
        Dim W = Written()
        Dim B = Opened(W.Directory, "LM010001.DT")
        Assert.Equal("LM010001", B.Name)
        Assert.Equal("L", B.Direction)
        Assert.Equal(10, B.CampX)
        Assert.Equal(32, B.CampY)
        Assert.Equal(0.05!, B.XCell)
        Assert.Equal(0.0000000001!, B.YTimeCell)
        Assert.Equal(0.005!, B.YCell, 6)
        Assert.Equal({-0.1!, 0.05!, 0.1!, 0.15!}, {B.XTx, B.YTx, B.XRx, B.YRx})
        Assert.Equal(600.0!, B.FreqTx)
        Assert.Equal(0.2!, B.DBistatic, 5)
        For i As Integer = 1 To 10
            Assert.Equal(100.0! * i + 7, B.Data_GetValue(i, 7))
        Next
        ' Geometry of sweeps and samples.
        Assert.Equal(0.45, B.X(10), 5)
        Assert.Equal(0.05, B.Depth(11), 5)
        Assert.Equal(1.0, B.Delay_ns(11), 5)
        Dim H As Double = Math.Sqrt(0.05), Di As Double = 0.05 + H / 2
        Assert.Equal(Math.Sqrt(Di * Di - H * H / 4), B.BistaticDepth(11), 4)
        Dim T, L, D As Single
        B.Geo_RadarCoord(10, 32, T, L, D)
        Assert.Equal(0.45!, T, 5)
        Assert.Equal(0.0000000031!, D, 12)
        ' Extensions present beside the file.
        Assert.True(B.DoesThisExtExist("DT"))
        Assert.False(B.DoesThisExtExist("V01"))
        B.CheckExtensions(New Collection From {"DT", "01"})
        Assert.False(B.ExtensionExists)
        B.FillExtensions(New Collection From {"20"})
        Assert.Equal(1, B.DataExtList.Count)
    End Sub

    <Fact>
    Public Sub HeaderFrequencyBelowOneIsGHz()
        Dim W = Written(0.6!)
        Assert.Equal(600.0!, Opened(W.Directory, "LM010001.DT", False).FreqTx, 3)
    End Sub

    <Fact>
    Public Sub ProcessedCopyIsSavedAndReopened()
        Dim W = Written()
        Dim B = Opened(W.Directory, "LM010001.DT")
        B.Process_Manager("CLEAR_Y")
        B.File_SaveHD3("01")
        Dim R = Opened(W.Directory, "LM010001.DT")
        Assert.True(R.File_ReOpenWithThisExtension("V01"))
        R.File_LoadAllData()
        Assert.Equal(B.Data_GetValue(3, 5), R.Data_GetValue(3, 5))
        Assert.Equal(-15.5!, R.Data_GetValue(3, 1))
        Assert.Equal(1, R.NInheritedCommands)
        Assert.Equal("CLEAR_Y", CStr(R.ProcessCommands(1)))
        Assert.False(R.File_ReOpenWithThisExtension("V02"))
        ' A copy saved after more than 64 commands reopens with all of them.
        For k As Integer = 1 To 64
            B.Process_Manager("CLEAR_Y")
        Next
        B.File_SaveHD3("02")
        R = Opened(W.Directory, "LM010001.DT", False)
        Assert.True(R.File_ReOpenWithThisExtension("V02"))
        Assert.Equal(65, R.ProcessCommands.Count)
    End Sub

    <Fact>
    Public Sub InvertedProfileIsMirroredOnceAlsoInItsProcessedCopyAndClip()
        Dim W = Written()
        AppendToHeader(W, "<INVERTED_DIRECTION>")
        Dim B = Opened(W.Directory, "LM010001.DT")
        Assert.Equal(1007.0!, B.Data_GetValue(1, 7))
        Assert.Equal(0.1!, B.XTx)
        B.File_SaveHD3("01")
        Dim R = Opened(W.Directory, "LM010001.V01")
        Assert.Equal(1007.0!, R.Data_GetValue(1, 7))
        Assert.Equal(0.1!, R.XTx)
        Assert.Equal(B.XOffset, R.XOffset, 5)

        ' A clip of three sweeps from the second shows sweeps 9, 8, 7 of the file.
        Dim C As New BScan_Basic_Functions
        C.Init(W.Directory)
        C.File_SetXClip(B.X(2), B.X(4))
        C.File_Open(Path.Combine(W.Directory, "LM010001.DT"))
        C.File_LoadAllData()
        Assert.Equal(3, C.CampX)
        Assert.Equal({907.0!, 807.0!, 707.0!}, {C.Data_GetValue(1, 7), C.Data_GetValue(2, 7), C.Data_GetValue(3, 7)})
    End Sub

    <Fact>
    Public Sub ReducedAndPartialFilesKeepTheirMarkers()
        Dim W = Written()
        AppendToHeader(W, "<MARKER>", "3,7", "<MARKER>", "8,5")
        File.WriteAllLines(Path.Combine(W.Directory, "Info0001.txt"), {"Time;Sweep;Value", "0.1;1;a", "0.2;3;b", "0.3;4;c", "0.4;5;d"})
        Dim B = Opened(W.Directory, "LM010001.DT", False)
        B.File_WriteReductedFile(Path.Combine(W.Directory, "LM010002.DT"), 2)
        ' Info lines of the first sweep of each pair, renumbered as the reduced sweep.
        Assert.Equal({"Time;Sweep;Value", "0.1;1;a", "0.2;2;b", "0.4;3;d"}, File.ReadAllLines(Path.Combine(W.Directory, "Info0001.dat")))

        Dim R = Opened(W.Directory, "LM010002.DT")
        Assert.Equal(5, R.CampX)
        Assert.Equal(0.1!, R.XCell, 5)
        Assert.Equal(150.0! + 7, R.Data_GetValue(1, 7))
        Assert.Equal({2, 4}, {R.Markers(1).IdSweep, R.Markers(2).IdSweep})
        Assert.Equal({7, 5}, {R.Markers(1).Code, R.Markers(2).Code})
        Dim D1, D2 As Double
        R.DistanceFromTheClosestMarkers(0, 3, D1, D2)
        Assert.Equal({0.1, 0.1}, {Math.Round(D1, 5), Math.Round(D2, 5)})

        ' The second piece of the reduced profile, written after reading its markers.
        R.GetMarkersCode()
        R.File_WritePartialFile(Path.Combine(W.Directory, "LM010003.DT"), 4, 5)
        Dim P = Opened(W.Directory, "LM010003.DT")
        Assert.Equal(2, P.CampX)
        Assert.Equal(750.0! + 7, P.Data_GetValue(1, 7))
        Assert.Equal(1, P.Markers.Count)
        Assert.Equal(1, P.Markers(1).IdSweep)
        Assert.Equal(5, P.Markers(1).Code)
    End Sub

    <Fact>
    Public Sub PiecesReopenAtThePositionOfTheirSweeps()
        ' 40 sweeps; the Tx-Rx midpoint lies at X 0.1, Y 0.03.
        Dim W = BScanProcessingTests.NewBScan(40, 32, 0.05!, Function(i, j) 100.0! * i + j)
        W.XTx = 0 : W.YTx = 0 : W.XRx = 0.2! : W.YRx = 0.06!
        W.File_WriteData("DT")
        Dim B = Opened(W.Directory, "LM010001.DT", False)
        B.File_WritePartialFile(Path.Combine(W.Directory, "LM010002.DT"), 1, 20)
        B.File_WritePartialFile(Path.Combine(W.Directory, "LM010003.DT"), 21, 40)
        B.File_WriteReductedFile(Path.Combine(W.Directory, "LM010004.DT"), 2)
        For Each Piece In {Tuple.Create("LM010002.DT", 0.1), Tuple.Create("LM010003.DT", 1.1), Tuple.Create("LM010004.DT", 0.1)}
            Dim P = Opened(W.Directory, Piece.Item1, False)
            Assert.Equal(Piece.Item2, P.X(1), 4)
            Assert.Equal(0.03!, P.YOffset, 4)
        Next
    End Sub

    <Fact>
    Public Sub InvertedProfileMarkersStayOnTheSweepsOfTheirData()
        Dim W = Written()
        AppendToHeader(W, "<MARKER>", "3,7", "<MARKER>", "8,5")
        ' A copy holding the markers as bytes on stored sweeps 3 and 8; both then marked inverted.
        Opened(W.Directory, "LM010001.DT", False).File_WriteReductedFile(Path.Combine(W.Directory, "LM010002.DT"), 1)
        AppendToHeader(W, "<INVERTED_DIRECTION>")
        File.AppendAllLines(Path.Combine(W.Directory, "LM010002.HDR_DT"), {"<INVERTED_DIRECTION>"})

        Dim B = Opened(W.Directory, "LM010001.DT")
        Assert.Equal({3, 8}, {B.Markers(1).IdSweep, B.Markers(2).IdSweep})
        Assert.Equal({5, 7}, {B.Markers(1).Code, B.Markers(2).Code})
        Assert.Equal(807.0!, B.Data_GetValue(3, 7))
        ' The marker bytes, cut into a piece of the copy as it shows.
        Dim R = Opened(W.Directory, "LM010002.DT")
        R.GetMarkersCode()
        R.File_WritePartialFile(Path.Combine(W.Directory, "LM010003.DT"), 1, 10)
        Dim P = Opened(W.Directory, "LM010003.DT")
        Assert.Equal({3, 8}, {P.Markers(1).IdSweep, P.Markers(2).IdSweep})
        Assert.Equal({5, 7}, {P.Markers(1).Code, P.Markers(2).Code})
        Assert.Equal(807.0!, P.Data_GetValue(3, 7))
    End Sub

    <Fact>
    Public Sub RawScanFromTheAcquisitionWriterIsRead()
        Dim Folder As String = NewTempFolder()
        Dim Out As New DataManagerNET.DXI_Out
        Out.Init(Folder, 2, {0, 1, 2}, {0, 16, 16}, 2, "TEST", 1, 1, New Collection)
        For Sweep As Integer = 1 To 12
            For Ch As Integer = 1 To 2
                Dim J(16) As Short
                For k As Integer = 1 To 16
                    J(k) = CShort(1000 * Ch + 10 * Sweep + k)
                Next
                Out.AddSweep(False, Ch, Sweep, Sweep * 100, Sweep, J)
            Next
        Next
        Out.WriteEndAcq()

        Dim Template = BScanProcessingTests.NewBScan(1, 16, 0.05!, Function(i, j) 0)
        Template.IdChannel = 2
        Dim B As New BScan_Basic_Functions
        B.Init(Folder)
        Assert.True(B.FileScan_Open(Path.Combine(Folder, "RAW_000001.scan"), 2, 0, Template))
        Assert.Equal(12, B.CampX)
        Assert.Equal(12 * 16, B.CampAll)
        Assert.Equal((2000 + 10 * 5 + 3) * 10.0! / 32768, B.Data_GetValue(5, 3), 5)

        ' The same from a swath recorded through DataManager's acquisition (its own writer).
        Dim Zone As String = Nothing
        Dim Manager = AcquisitionSupport.NewManager(Zone, 2, 128)
        Manager.EnableInternalPositioning(True)
        AcquisitionSupport.RecordSwath(Manager, 2, 128, 30, False)
        Dim FromAcquisition As New BScan_Basic_Functions
        FromAcquisition.Init(Folder)
        Template = BScanProcessingTests.NewBScan(1, 128, 0.05!, Function(i, j) 0)
        Template.IdChannel = 2
        Assert.True(FromAcquisition.FileScan_Open(Path.Combine(Zone, "RAW_000001.Scan"), 2, 0, Template))
        Assert.Equal(30, FromAcquisition.CampX)
        Assert.Equal(AcquisitionSupport.SyntheticSweep(128, 8000, 99)(9) * 10.0! / 32768, FromAcquisition.Data_GetValue(5, 9), 5)
    End Sub

    <Fact>
    Public Sub LayerIsWrittenOneValueASweep()
        Dim B = Written()
        B.File_WriteLayer("TOP", "LY1", {0, 1, 2, 3, 4, 5, 6, 7, 8, 9, 10})
        Dim Lines = File.ReadAllLines(Path.Combine(B.Directory, "LM010001.LY1"))
        Assert.Equal({"<CODE>", "TOP", "<!CODE>", "<DATA>", "1"}, Lines.Take(5).ToArray())
        Assert.Equal({"10", "<!DATA>"}, Lines.Skip(13).ToArray())

    End Sub

End Class
