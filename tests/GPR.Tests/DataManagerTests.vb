Imports System.IO
Imports System.Windows.Forms
Imports Xunit
Imports DataManagerNET

''' <summary>
''' DataManager's jobs as an acquisition program calls them, on small synthetic swaths recorded by
''' AcquisitionSupport (three channels of 128 samples, a point reflector).
''' </summary>
Public Class DataManagerTests

    Private Const NCh As Integer = 3
    Private Const NSamp As Integer = 128

    ''' <summary>
    ''' The loop starts at 1 to skip the unused index 0. Each value is widened to Integer before
    ''' Math.Abs, so -32768 does not overflow. An empty array gives 0.
    ''' </summary>
    Private Shared Function MaxAbs(ByVal V() As Short) As Integer
        Dim M As Integer = 0
        For I As Integer = 1 To V.Length - 1
            M = Math.Max(M, Math.Abs(CInt(V(I))))
        Next
        Return M
    End Function

    <Fact> Public Sub RecordingWithoutGpsWritesTheZoneFilesWithProcessedData()
        Dim Zone As String = ""
        Dim Manager As DataManager = NewManager(Zone, NCh, NSamp)
        Manager.EnableInternalPositioning(True)
        ' RecordSwath returns the number of sweeps recorded, so all 200 must have been stored.
        Assert.Equal(200, RecordSwath(Manager, NCh, NSamp, 200, False))
        For Each Name As String In {"RAW_000001.Scan", "PRC_000001.Scan", "PRC_000002.Scan", "Swath_0001.pos", "Swath_0001.prcs", "TS_0001_1.txt", "Zone.LineZero"}
            Assert.True(File.Exists(Path.Combine(Zone, Name)), Name)
        Next
        ' Internal positioning must leave the GPS tag out of the position file.
        Assert.DoesNotContain("<GPS ENABLED>", File.ReadAllText(Path.Combine(Zone, "Swath_0001.pos")))
        ' the processed (2) and migrated (3) data hold the processed reflector, not zeros
        Manager.SelectSwath(1)
        For DataType As Integer = 1 To 3
            Dim CampX, CampD As Integer, XMin As Single = 3, XMax As Single = 5, Depth() As Single = Nothing, V() As Short = Nothing
            Manager.GetBscan(2, DataType, XMin, XMax, 0, 10, CampX, CampD, Depth, V)
            ' The window x = 3..5 at 0.04 per sweep spans 50 steps, so it holds 51 columns, both
            ' ends included.
            Assert.Equal(51, CampX)
            Assert.True(MaxAbs(V) > 1000, "data type " & DataType)
        Next
    End Sub

    <Fact> Public Sub LiveStatusPositionAndScansDuringAGpsRecording()
        Dim Zone As String = ""
        Dim Manager As DataManager = NewManager(Zone, NCh, NSamp)
        Dim Checked As Boolean = False
        ' The callback runs at every step, but the checks run only once, at step 250, while
        ' acquisition is still live.
        RecordSwath(Manager, NCh, NSamp, 300, True,
            Sub(StepIndex)
                If StepIndex <> 250 Then Return
                Checked = True
                Assert.Equal(0, Manager.GetChannelStatus(1))
                Assert.True(Manager.AmIGoingForward())
                ' The expected time stamp is the clock count at step 250 plus one, scaled by
                ' 0.00001.
                Assert.Equal((250 * ClockPerStep + 1) * 0.00001, Manager.GetTimeStamp(1), 4)
                Dim XMin, XMax, CursorX As Single
                Manager.GetCurrentX(1, 1, XMin, XMax, CursorX)
                ' After 250 steps of 0.04 the cursor, the current X and the last marker all sit at
                ' 10.0.
                Assert.Equal(10.0!, CursorX, 3)
                Assert.Equal(10.0!, Manager.GetCursorX(1), 3)
                Assert.Equal(10.0!, Manager.GetMarkerPosition(), 3)
                Dim X As Single, IdSweep As Integer
                ' Sweep 101 maps to x = (101 - 1) × 0.04 = 4.0, and the reverse lookup from 4.0
                ' must give sweep 101.
                Assert.True(Manager.GetXFromSweep(1, 101, X))
                Assert.Equal(4.0!, X, 3)
                Assert.True(Manager.GetSweepFromX(1, 4.0!, IdSweep))
                Assert.Equal(101, IdSweep)
                Assert.True(Manager.GetCScanSweepFromX(2, 4.0!, IdSweep))
                Assert.Equal(1, Manager.GetIndexArray(600, "HH"))
                ' The last sweep id may trail the feed, but it must lie between 200 and 251.
                Assert.InRange(Manager.GetLastIdSweep(1, 1), 200, 251)
                Dim IdChannel, Code, Clock, Wheel As Integer, J2(NSamp) As Short
                Manager.GetLastSweep(1, IdChannel, Code, Clock, Wheel, J2)
                ' Channels are fed in order within a step, so the last sweep stored belongs to the
                ' last channel, NCh.
                Assert.Equal(NCh, IdChannel)
                Assert.Equal(20000S, J2(9))
                ' B-scan and its extent
                Dim CampX, CampD As Integer, XCell, DMin, DCell As Single, Depth() As Single = Nothing, V() As Short = Nothing
                Manager.GetBscanInfo(1, 1, CampX, XMin, XCell, CampD, DMin, DCell)
                ' There is one column per sweep recorded so far (251), 0.04 wide, and one depth
                ' cell per sample.
                Assert.Equal(251, CampX) : Assert.Equal(0.04!, XCell, 4) : Assert.Equal(NSamp, CampD)
                XMin = 0 : XMax = 4
                ' The window x = 0..4 holds 101 columns, and the first column's sample 9 is 20000.
                Manager.GetBscan(1, 1, XMin, XMax, 0, 1, CampX, CampD, Depth, V)
                Assert.Equal(101, CampX)
                Assert.Equal(20000S, V(9))
                ' The buffer holds sweeps 100 through 110, which is 11 traces of NSamp values.
                Dim Values(NSamp * 11) As Single
                Manager.GetBscan(1, 1, 100, 110, 1, NSamp, Values)
                Manager.GetTScanInfo(1, 1, CampX, XMin, XCell, CampD, DMin, DCell)
                Assert.Equal(251, CampX)
                Manager.GetTscan(1, 1, 4.0!, 0, 1, CampX, CampD, Depth, V)
                ' A T-scan at one position gives one column per channel.
                Assert.Equal(NCh, CampX)
                ' C-scans between the GPS markers (one every 0.2 s), then their time stamps
                Dim IdMarker As Integer = 1
                ' A request from marker 1 gives status 2, while one over markers 2..5 gives 0.
                Assert.Equal(2, Manager.GetCscan(1, 1, 1, IdMarker, 0, 1, CampX, V))
                Assert.Equal(0, Manager.GetCscan(1, 1, 1, 2, 5, 0, 1, CampX, V))
                ' Markers 2 to 5 span three intervals of ten sweeps, so 30 sweeps.
                Assert.Equal(30, CampX)
                Dim Stamps() As Double = Nothing, NStamps As Integer
                Manager.GetTimeStamps(1, 1, 2, 5, NStamps, Stamps)
                Assert.Equal(30, NStamps)
                Assert.Equal(0.2, Stamps(1), 2)
                ' The 30 stamps step by 0.02: 0.2 + 29 × 0.02 = 0.78.
                Assert.Equal(0.78, Stamps(30), 2)
                Dim CS(NCh * 11) As Single
                Manager.GetCscan(1, 1, 10, 20, 0, 1, CS)
                Assert.True(CS(1) <> 0)
                Dim MarkerId, Between As Integer, Coeff As Single
                Manager.GetMarker(1, 4.0!, MarkerId, Coeff, Between)
                ' With a marker every ten sweeps starting at sweep 1, marker 11 falls on sweep
                ' 101, which lies at x = 4.0.
                Assert.Equal(11, MarkerId)
            End Sub)
        ' Checked proves the callback actually reached step 250. Without it, every assertion
        ' inside could be skipped without a failure.
        Assert.True(Checked)
        Assert.Contains("<GPS ENABLED>", File.ReadAllText(Path.Combine(Zone, "Swath_0001.pos")))
    End Sub

    <Fact> Public Sub StoredSwathsAreListedSelectedReviewedAndDeleted()
        Dim Zone As String = ""
        Dim Manager As DataManager = NewManager(Zone, NCh, NSamp)
        RecordSwath(Manager, NCh, NSamp, 300, True)
        Dim Ids As New ArrayList
        Manager.GetIdSwath(Ids)
        Assert.Equal({1}, Ids.ToArray().Cast(Of Integer)())
        Assert.Equal(1, Manager.GetLastIdSwath())
        Manager.SelectSwath(1)
        Assert.Equal(1, Manager.GetIdCurrentSwath())
        ' The swath's C-scan file is in its own folder by the time the swath has been selected.
        Assert.True(File.Exists(Path.Combine(Zone, "Swath_0001", "CScan_01.CScan")))
        Dim CampX, CampD As Integer, XMin As Single = 1, XMax As Single = 3, XCell, DMin, DCell As Single
        Dim Depth() As Single = Nothing, V() As Short = Nothing
        Manager.GetBscan(2, 1, XMin, XMax, 0, 10, CampX, CampD, Depth, V)
        Assert.Equal(51, CampX)
        Assert.Equal(20000S, V(CampD * 10 + 9))
        XMin = 1 : XMax = 3
        ' The extra leading argument selects the other GetBscan overload, which reads data type 3
        ' here.
        Manager.GetBscan(1, 3, 1, XMin, XMax, 0, 10, CampX, CampD, Depth, V)
        Assert.Equal(20000S, V(9))
        Manager.GetTScanInfo(1, 1, CampX, XMin, XCell, CampD, DMin, DCell)
        Assert.Equal(300, CampX)
        Manager.GetTscan(1, 1, 2.0!, 0, 10, CampX, CampD, Depth, V)
        Assert.Equal(NCh, CampX)
        ' Index CampD + 9 is sample 9 of the second column, that is, of the second channel.
        Assert.Equal(20000S, V(CampD + 9))
        ' markers every ten sweeps: the window of markers 3..4 starts at the 21st sweep
        Dim S1() As Integer = Nothing, S2() As Integer = Nothing
        Assert.Equal(0, Manager.GetSweepsBetweenMarkers(1, 1, 10, S1, S2))
        Assert.Equal({1, 11, 21}, {S1(1), S1(2), S1(3)})
        Dim All() As Short = Nothing, Window() As Short = Nothing, N1, N2 As Integer
        ' All holds markers 1..10 and Window holds markers 3..4 (10 sweeps). The first window
        ' value must match All(21).
        Manager.GetCscan(1, 1, 3, 1, 10, 0, 2, N1, All)
        Manager.GetCscan(1, 1, 3, 3, 4, 0, 2, N2, Window)
        Assert.Equal(10, N2)
        Assert.Equal(All(21), Window(1))

        ' a swath recorded after this review is read too, and deleting takes every file of it
        Manager.ResetCache()
        RecordSwath(Manager, NCh, NSamp, 100, True)
        Manager.SelectSwath(2)
        XMin = 1 : XMax = 2
        Manager.GetBscan(1, 1, XMin, XMax, 0, 10, CampX, CampD, Depth, V)
        Assert.Equal(20000S, V(9))
        Manager.DeleteSwath(1)
        Manager.GetIdSwath(Ids)
        Assert.Equal({2}, Ids.ToArray().Cast(Of Integer)())
        Assert.Empty(Directory.GetFileSystemEntries(Zone, "*0001*"))
        ' Rebuilding C-scans for the deleted swath must not bring its folder back.
        Manager.MakeCScanFiles(1)
        Assert.False(Directory.Exists(Path.Combine(Zone, "Swath_0001")))
    End Sub

    <Fact> Public Sub FirstStoredCscanRequestStartsAtMarker3()
        Dim Zone As String = ""
        Dim Manager As DataManager = NewManager(Zone, NCh, NSamp)
        For IdSwath As Integer = 1 To 3
            RecordSwath(Manager, NCh, NSamp, 100, True)
        Next
        ' swath 3: no earlier test has made a C-scan request on it
        Manager.SelectSwath(3)
        Dim Window() As Short = Nothing, All() As Short = Nothing, N1, N2 As Integer
        ' Markers 3..6 span three intervals of ten sweeps, so 30 sweeps.
        Assert.Equal(0, Manager.GetCscan(1, 1, 3, 3, 6, 0, 2, N1, Window))
        Assert.Equal(30, N1)
        Manager.GetCscan(1, 1, 3, 1, 10, 0, 2, N2, All)
        Assert.Equal(All(21), Window(1))
    End Sub

    <Fact> Public Sub StoredCscanPlanesAreReadWhereTheWriterPutThem()
        ' 3 sweeps of 2 channels in 3 planes (0.5 m apart); a value is 100 * plane + 10 * sweep + channel.
        Dim FileName As String = Path.Combine(NewTempFolder(), "CScan_01.CScan")
        Dim Cs As New DXI_In
        Cs.WriteHeaderCScan(FileName, 3, 2, 3, 0.04!, 0.06!, 0.5!, New Single() {0, 1, 2, 3})
        For Plane As Integer = 1 To 3
            Dim J(6) As Short
            For K As Integer = 1 To 6
                ' For each value index K, the sweep is (K - 1) \ 2 + 1 and the channel is (K - 1)
                ' Mod 2 + 1. For example, K = 4 gives sweep 2, channel 2, which is 122 in plane 1.
                J(K) = CShort(100 * Plane + 10 * ((K - 1) \ 2 + 1) + (K - 1) Mod 2 + 1)
            Next
            Cs.WriteFileCScan(FileName, 3, 2, 3, J)
        Next
        ' These are plane 3's values for sweeps 2 and 3 on both channels.
        Dim Expected As Short() = {321, 322, 331, 332}
        Dim NSweeps As Integer = 2, Values() As Short = Nothing
        Cs.GetCScan(FileName, 3, 2, NSweeps, 0.5!, 0.5!, Values)
        ' Skip(1) passes over the unused index 0.
        Assert.Equal(Expected, Values.Skip(1).Take(4).ToArray())
        ' planes 2 and 3 together give the larger values, plane 3's
        Cs.GetCScan(FileName, 3, 2, NSweeps, 0, 0.5!, Values)
        Assert.Equal(Expected, Values.Skip(1).Take(4).ToArray())
    End Sub

    <Fact> Public Sub LongRecordingFillsMoreThan512Scans()
        Dim Here As String = Directory.GetCurrentDirectory()
        Directory.SetCurrentDirectory(NewTempFolder())
        Try
            ' MAX_SWEEPS 1 with 128 samples makes a scan of 4 sweeps, so 2100 sweeps fill 525 scans.
            File.WriteAllLines("OneVision.Login", {"<MAX_SWEEPS>", "1"})
            Dim Zone As String = ""
            Dim Manager As DataManager = NewManager(Zone, 1, NSamp)
            Manager.EnableInternalPositioning(True)
            Assert.Equal(2100, RecordSwath(Manager, 1, NSamp, 2100, False))
            Assert.True(Directory.GetFiles(Zone, "PRC_*.Scan").Length > 1024)
            Manager.MakeCScanFiles(1)
            Assert.True(File.Exists(Path.Combine(Zone, "Swath_0001", "CScan_01.CScan")))
            Manager.SelectSwath(1)
            Dim CampX, CampD As Integer, XMin As Single = 80, XMax As Single = 82, Depth() As Single = Nothing, V() As Short = Nothing
            ' The window x = 80..82 lies near the end of the 2100 sweeps, which end at 83.96, so
            ' the last scans must be readable.
            Manager.GetBscan(1, 1, XMin, XMax, 0, 10, CampX, CampD, Depth, V)
            Assert.Equal(51, CampX)
            Assert.True(MaxAbs(V) > 1000)
        Finally
            ' The larger sweep limit is written back, and a new manager is built so it reads the
            ' restored file before the directory is changed back.
            File.WriteAllLines("OneVision.Login", {"<MAX_SWEEPS>", "16000"})
            NewManager(Nothing, 1, NSamp)
            Directory.SetCurrentDirectory(Here)
        End Try
    End Sub

    <Fact> Public Sub ProcessThisSwathReplaysTheRawSweeps()
        Dim Zone As String = ""
        Dim Manager As DataManager = NewManager(Zone, NCh, NSamp)
        RecordSwath(Manager, NCh, NSamp, 200, True)
        ' Deleting the processing file makes ProcessThisSwath rebuild it from the raw sweeps.
        File.Delete(Path.Combine(Zone, "Swath_0001.prcs"))
        Dim Fresh As DataManager = NewManager(Nothing, NCh, NSamp)
        Fresh.SetWorkingArea(Path.GetDirectoryName(Zone), "Project", Zone, "Zone1")
        Fresh.ProcessThisSwath(1)
        Assert.True(File.Exists(Path.Combine(Zone, "Log0001.txt")))
        Assert.True(File.Exists(Path.Combine(Zone, "Swath_0001.prcs")))
        Assert.True(File.Exists(Path.Combine(Zone, "Swath_0001", "CScan_01.CScan")))
        ' Replaying the swath must not write a second raw file.
        Assert.Single(Directory.GetFiles(Zone, "RAW_*"))
    End Sub

    <Fact> Public Sub ProcessingSettingsDialogOpensWithOnePagePerChannelGroup()
        Dim Config = NewConfiguration(2, "TEST SYSTEM", NSamp)
        Dim Antenna = Config.GetAntenna(1)
        Dim Tx As New GPRConfigurationNET.GPR_SYSTEM_RTX
        Tx.Type = "TX" : Tx.Id = 2 : Tx.Freq_MHz = 200
        ' A second transmitter at 200 MHz on the same antenna, with its own channel added below,
        ' creates a second channel group, so the dialog is expected to show two tab pages.
        Antenna.MyTx.Add(Tx)
        Antenna.SetGeometry()
        Config.AddChannel(1, 1, 2, 1, 1, 1, 0.04!, 40, NSamp)
        Config.SetGeometry()
        Dim Folder As String = NewTempFolder()
        Dim Manager As New DataManager
        Manager.SetRadarConfiguration(Config)
        Manager.Init(Folder)
        Manager.SetWorkingArea(Folder, "Project", Path.Combine(Folder, "Zone1"), "Zone1")
        Dim Pages As Integer = -1
        Dim Closer As New Timer With {.Interval = 100}
        AddHandler Closer.Tick,
            Sub()
                For Each F As Form In Application.OpenForms
                    If F.GetType().Name = "ACQ_Form_Process_Setting" Then
                        Closer.Stop()
                        Dim Tabs As TabControl = F.Controls.Find("Tab", True).OfType(Of TabControl)().First()
                        Pages = Tabs.TabPages.Count
                        CType(F.Controls.Find("CommandClose", True)(0), Button).PerformClick()
                        Exit For
                    End If
                Next
            End Sub
        Closer.Start()
        Manager.EditProcessingParameters()
        Closer.Dispose()
        Assert.Equal(2, Pages)
    End Sub

    <Fact> Public Sub DebugFormShowsTheSweepCounts()
        ' The debug form is not public, so it is created through reflection with non-public
        ' access, and its methods are called late-bound through CallByName.
        Dim DebugForm As Form = CType(Activator.CreateInstance(GetType(DataManager).Assembly.GetType("DataManagerNET.FormDebug"), True), Form)
        CallByName(DebugForm, "Init", CallType.Method)
        CallByName(DebugForm, "addSweep", CallType.Method, 2, True)
        ' DoEvents lets the form process the pending messages for its display and update before
        ' the grid is read.
        Application.DoEvents()
        Dim Grid As DataGridView = DebugForm.Controls.OfType(Of DataGridView)().First()
        Assert.True(DebugForm.Visible)
        Assert.Equal("1", CStr(Grid.Rows(1).Cells(2).Value))
        DebugForm.Close()
    End Sub

End Class
