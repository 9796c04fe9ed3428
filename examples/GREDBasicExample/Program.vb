' Writes a small B-scan with File_WriteData, opens it, runs a processing macro, saves the
' processed copy and reopens it, printing each step.
Module Program

    Sub Main(ByVal Args() As String)
        ' The application folder holds the temp folder where the undo snapshots go.
        Dim AppFolder As String = If(Args.Length > 0, Args(0), Path.Combine(Path.GetTempPath(), "gred_example"))
        Directory.CreateDirectory(Path.Combine(AppFolder, "temp"))
        Dim Project As String = Path.Combine(AppFolder, "project")
        Directory.CreateDirectory(Project)

        ' 40 sweeps of 256 samples (0.1 ns, 0.02 m): a direct wave at sample 20 and a point
        ' reflector under sweep 20 at 0.4 m, on a 5 ns wobble.
        Dim CampX As Integer = 40, CampY As Integer = 256
        ' The array is 1-based and sweep-major: sample j of sweep i sits at (i - 1) * CampY + j,
        ' and index 0 is unused.
        Dim Values(CampX * CampY) As Single
        For i As Integer = 1 To CampX
            Dim X As Double = (i - 20) * 0.02
            ' This is the two-way time to a reflector 0.4 m deep (0.16 = 0.4²) at 1e8 m/s, in 0.1
            ' ns samples, counted from the direct wave at sample 20. Sweep 20 gives 20 + 80 = 100,
            ' and sweep 30, 0.2 m off, gives 20 + 89 = 109.
            Dim S As Integer = 20 + CInt(2 * Math.Sqrt(X * X + 0.16) / 100000000.0 / 0.0000000001)
            For j As Integer = 1 To CampY
                Dim V As Double = 0.3 * Math.Sin(2 * Math.PI * j / 50.0)
                If j = 20 Then V += 5
                If j = 21 Then V -= 3
                If j = S Then V += 1
                Values((i - 1) * CampY + j) = CSng(V)
            Next
        Next

        Dim Writer As New GRED_Basic.BScan_Basic_Functions
        Writer.Init(AppFolder)
        Writer.Data_InitFromData(Project, 1, 1, "HH", 600, 0, 0, 0, 0, 0.02!, 0.0000000001!, 100000000.0!, CampX, CampY, Values)
        Writer.File_WriteData("DT")
        ' The path is rebuilt from Writer.Name and the extension given to File_WriteData.
        Dim DtFile As String = Path.Combine(Project, Writer.Name & ".DT")
        Console.WriteLine("Wrote " & DtFile & ": " & CampX & " sweeps of " & CampY & " samples")

        Dim BScan As New GRED_Basic.BScan_Basic_Functions
        BScan.Init(AppFolder)
        BScan.File_Open(DtFile)
        BScan.File_LoadAllData()
        Console.WriteLine("Opened " & BScan.Name & ": XCell " & BScan.XCell & " m, YCell " & BScan.YCell & " m, " & BScan.FreqTx & " MHz")

        Dim Macro As String = Path.Combine(Project, "example.mcr")
        ' One macro command per line. ProcessCommands is printed afterwards as the list of applied
        ' steps.
        File.WriteAllLines(Macro, {"SOIL_SAMPLE", "CLEAR_Y", "FILTER_FIR_Y 100 1500", "SUBTRACT_MEAN_X 0.4 0 2", "MIGRATION_TD"})
        BScan.Process_Macro_Exe(Macro)
        For Each Command As String In BScan.ProcessCommands
            Console.WriteLine("Processed: " & Command)
        Next
        Dim Best As Single = 0, BestSweep, BestSample As Integer
        For i As Integer = 1 To BScan.CampX
            For j As Integer = 10 To BScan.CampY
                If Math.Abs(BScan.Data_GetValue(i, j)) > Best Then Best = Math.Abs(BScan.Data_GetValue(i, j)) : BestSweep = i : BestSample = j
            Next
        Next
        Console.WriteLine("Strongest reflection: sweep " & BestSweep & " at " & BScan.Depth(BestSample).ToString("0.000") & " m")

        ' Saved with the suffix "01", which is read back below through the .V01 extension of the
        ' same name.
        BScan.File_SaveHD3("01")
        Dim Copy As New GRED_Basic.BScan_Basic_Functions
        Copy.Init(AppFolder)
        Copy.File_Open(DtFile)
        Copy.File_ReOpenWithThisExtension("V01")
        Copy.File_LoadAllData()
        ' The reopened value is printed beside the in-memory one, so any change made by saving and
        ' reloading shows up.
        Console.WriteLine("Reopened " & Copy.Name & ".V01 with " & Copy.ProcessCommands.Count & " commands; value at the reflection " &
                          Copy.Data_GetValue(BestSweep, BestSample).ToString("0.000") & " (saved " & BScan.Data_GetValue(BestSweep, BestSample).ToString("0.000") & ")")
    End Sub

End Module
