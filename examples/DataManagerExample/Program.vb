Imports System.IO
Imports DataManagerNET
Imports GPRConfigurationNET

''' <summary>
''' Records a small synthetic swath through DataManager (three channels, 200 sweeps each, a point
''' reflector under the middle of the line, GPS positions every ten sweeps), then reviews it: the
''' stored swaths, a B-scan, a T-scan and a C-scan between two GPS markers.
''' Usage: DataManagerExample [zone folder]   (default: a new folder under the temporary folder)
''' </summary>
Module Program

    Function Main(ByVal Args() As String) As Integer
        ' Without an argument this is a new, randomly named folder under the temporary folder.
        ' SetWorkingArea receives its parent folder and its own name separately.
        Dim Zone As String = If(Args.Length > 0, Args(0), Path.Combine(Path.GetTempPath(), "DataManagerExample_" & Path.GetRandomFileName()))
        Dim NChannels As Integer = 3, NSamples As Integer = 128, NSweeps As Integer = 200

        Dim Manager As New DataManager
        Manager.SetRadarConfiguration(SmallSystem(NChannels, NSamples))
        Manager.Init(AppDomain.CurrentDomain.BaseDirectory)
        Manager.SetWorkingArea(Path.GetDirectoryName(Zone), "Example", Zone, Path.GetFileName(Zone))

        ' --- record: the wheel advances one 0.04 m cell (20 counts) per sweep, the clock 0.02 s
        Manager.StartACQ()
        ' Pairs GPS time 1000 s with clock 100000, which is the clock of the first sweep. The GPS
        ' times sent below advance 0.02 s for every 2000 counts, so both stay on one time scale.
        Manager.SynchronizeClock(1000.0, 100000)
        For K As Integer = 0 To NSweeps - 1
            Dim Clock As Integer = 100000 + 2000 * K
            ' A UTM fix every tenth sweep, twenty in all (K = 0, 10, ..., 190). It moves east 0.04
            ' m per sweep, like the wheel, at a fixed northing.
            If K Mod 10 = 0 Then Manager.AddUTMPositionPoint(1000.0 + 0.02 * K, 500000.0 + 0.04 * K, 4000000.0, 100.0, 32, True, "")
            ' A hyperbola with its apex at sample 70 under sweep 100. 2.56 is the 0.04 m step
            ' divided by the 0.015625 m sample depth. For K = 110 the offset is 25.6, and
            ' sqrt(4900 + 655.36) rounds to 75. At K = 0 it gives 265, past the 128 samples, so no
            ' echo is written.
            Dim Reflector As Integer = CInt(Math.Sqrt(70 * 70 + ((K - NSweeps \ 2) * 2.56) ^ 2))
            For Ch As Integer = 1 To NChannels
                Dim Trace(NSamples) As Short
                Trace(8) = 12000 : Trace(9) = 20000 : Trace(10) = -20000 : Trace(11) = -12000
                If Reflector <= NSamples Then Trace(Reflector) = 8000
                ' Adding Ch keeps the channels' clocks distinct within one sweep. The position
                ' grows by 20 counts per sweep.
                Manager.AddSweep(Ch, 0, Clock + Ch, 20 * K, Trace)
            Next
            If K = NSweeps - 1 Then
                Dim XMin, XMax, CursorX As Single
                Manager.GetCurrentX(1, 1, XMin, XMax, CursorX)
                Console.WriteLine("Live: position {0:0.00} m, going forward {1}, channel 1 status {2}", CursorX, Manager.AmIGoingForward(), Manager.GetChannelStatus(1))
            End If
        Next
        Dim Stored As Integer = Manager.EndACQ()
        Console.WriteLine("Recorded swath in {0}: {1} sweeps on channel 1", Zone, Stored)
        For Each F As String In Directory.GetFiles(Zone)
            Console.WriteLine("  {0,-20} {1,10} bytes", Path.GetFileName(F), New FileInfo(F).Length)
        Next

        ' --- review
        Dim Ids As New ArrayList
        Manager.GetIdSwath(Ids)
        Console.WriteLine("Stored swaths: {0}", String.Join(", ", Ids.ToArray()))
        Manager.SelectSwath(Manager.GetLastIdSwath())
        Dim CampX, CampDepth As Integer, XFrom As Single = 3.0!, XTo As Single = 5.0!
        Dim Depth() As Single = Nothing, Values() As Short = Nothing
        For DataType As Integer = 1 To 3
            ' Reset on each pass so that every data type asks for the same 3 to 5 m window, since
            ' the range printed afterwards is read back from these variables.
            XFrom = 3.0! : XTo = 5.0!
            Manager.GetBscan(2, DataType, XFrom, XTo, 0, 10, CampX, CampDepth, Depth, Values)
            Dim Peak As Integer = 0, PeakAt As Integer = 0
            For I As Integer = 1 To CampX * CampDepth
                ' Values is 1-based and sweep-major, with CampDepth samples per sweep. The first
                ' 21 samples of each sweep are skipped to pass the direct wave at 8 to 11. CInt
                ' before Math.Abs keeps -32768 from overflowing a Short.
                If Math.Abs(CInt(Values(I))) > Peak And (I - 1) Mod CampDepth > 20 Then Peak = Math.Abs(CInt(Values(I))) : PeakAt = I
            Next
            ' With CampDepth 128, PeakAt = 2 * 128 + 71 gives sweep offset 2, that is 0.08 m past
            ' XFrom, and in-sweep sample 70, which Depth(2) scales into a depth.
            Console.WriteLine("B-scan channel 2, data type {0}: {1} sweeps x {2} samples from {3:0.00} to {4:0.00} m; strongest echo below the direct wave {5} at {6:0.00} m, {7:0.00} m deep",
                              DataType, CampX, CampDepth, XFrom, XTo, Peak, XFrom + ((PeakAt - 1) \ CampDepth) * 0.04, ((PeakAt - 1) Mod CampDepth) * Depth(2))
        Next
        Manager.GetTscan(1, 1, 4.0!, 0, 10, CampX, CampDepth, Depth, Values)
        Console.WriteLine("T-scan at 4.00 m: {0} channels x {1} samples", CampX, CampDepth)
        Dim FirstSweep() As Integer = Nothing, LastSweep() As Integer = Nothing
        Manager.GetSweepsBetweenMarkers(1, 1, 10, FirstSweep, LastSweep)
        Manager.GetCscan(1, 1, 3, 3, 4, 0, 2, CampX, Values)
        Console.WriteLine("C-scan between GPS markers 3 and 4: sweeps {0} to {1}, {2} per channel", FirstSweep(3), LastSweep(3), CampX)
        Return 0
    End Function

    ''' <summary>One antenna with one 600 MHz TX and NChannels RX 0.06 m apart, one channel each.</summary>
    Function SmallSystem(ByVal NChannels As Integer, ByVal NSamples As Integer) As GPR_System_Configuration
        Dim Config As New GPR_System_Configuration
        Config.Name = "EXAMPLE SYSTEM"
        Config.AddDAD(0, "127.0.0.1", 0, 0, 0, 400, 400, 100)
        Config.AddAntenna("EXAMPLE", 1, 0, 0, 0, 0, 0)
        Dim Antenna As GPR_SYSTEM_Antenna = Config.GetAntenna(1)
        Antenna.MyTx.Add(New GPR_SYSTEM_RTX With {.Type = "TX", .Id = 1, .Freq_MHz = 600})
        For I As Integer = 1 To NChannels
            Antenna.MyRx.Add(New GPR_SYSTEM_RTX With {.Type = "RX", .Id = I, .Freq_MHz = 600, .Ya = 0.06! * I})
        Next
        Antenna.SetGeometry()
        For I As Integer = 1 To NChannels
            ' With a 40 ns range over 128 samples and the default 1e8 m/s, CompleteData gives
            ' YCell = 0.3125 ns × 1e8 / 2 = 0.015625 m. That is the sample depth the reflector
            ' curve in Main assumes.
            Config.AddChannel(1, 1, 1, 1, I, 1, 0.04!, 40, NSamples)
        Next
        Config.SetGeometry()
        Return Config
    End Function

End Module
