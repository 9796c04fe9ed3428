Imports System.IO
Imports System.Windows.Forms
Imports GRED_Basic
Imports Xunit

''' <summary>
''' 004 image processing (the FormImageProcessingSetting grid, ImageProcessing and its macro lines),
''' the Orfeus real-time processing and Utility.
''' </summary>
Public Class GredImageUtilityTests

    ''' <summary>
    ''' The cell size is fixed at 0.05, so callers only give the sizes and the fill.
    ''' </summary>
    Private Shared Function NewBScan(ByVal CampX As Integer, ByVal CampY As Integer, ByVal Fill As Func(Of Integer, Integer, Single)) As BScan_Basic_Functions
        Return BScanProcessingTests.NewBScan(CampX, CampY, 0.05!, Fill)
    End Function

    <Fact>
    Public Sub ImageProcessingGridKernelIsAppliedSavedAsMacroAndReplayed()
        ' `D(i, j) = i * j`, which makes each filtered sample easy to work out by hand.
        Dim Fill As Func(Of Integer, Integer, Single) = Function(i, j) CSng(i * j)
        Dim B = NewBScan(5, 6, Fill)
        Dim Colours As New List(Of Drawing.Color)
        ' Cells are created sweep by sweep (-5..5), sample by sample (-5..5): the centre is cell 60.
        Dim T As New Timer With {.Interval = 100}
        ' This uses the same polling approach as in the dialog tests, inlined here. The timer
        ' reaches the modal grid while `Process_Manager` blocks.
        AddHandler T.Tick, Sub()
                               For Each F As Form In Application.OpenForms
                                   If TypeOf F Is FormImageProcessingSetting AndAlso F.Visible Then
                                       T.Stop()
                                       ' Indexing depends on the cells being in `Controls` in
                                       ' creation order. Cell 71 is 6*11+5 (next sweep, same
                                       ' sample) and cell 49 is 4*11+5 (previous sweep, same
                                       ' sample).
                                       Dim Cells = F.Controls.OfType(Of UserControl)().ToList()
                                       Dim Box = Function(c As Integer) CType(Cells(c).Controls.Find("Text", True)(0), TextBox)
                                       Box(71).Text = "-1"
                                       Box(49).Text = "x"
                                       ' The colours are read after the edits, so they show how
                                       ' each entry was judged.
                                       Colours.AddRange({Box(60).BackColor, Box(71).BackColor, Box(49).BackColor})
                                       CType(F.Controls.Find("CommandApply", True)(0), Button).PerformClick()
                                       Exit For
                                   End If
                               Next
                           End Sub
        T.Start()
        ' After Apply, the command is expected to return 0.
        Assert.Equal(0, B.Process_Manager("IMAGE_PROCESSING"))

        ' Centre 1 (green), next sweep -1 (yellow), previous sweep "x" (red, left out): weights
        ' 1 and -1 over sqrt(2), so a sample becomes (D(i) - D(i + 1)) / sqrt(2), 0 past the end.
        Assert.Equal({Drawing.Color.LightGreen, Drawing.Color.Yellow, Drawing.Color.Red}, Colours.ToArray())
        Dim K As Single = CSng(1 / Math.Sqrt(2))
        ' (D(2,3) - D(3,3)) / sqrt(2) = (6 - 9)K = -3K.
        Assert.Equal(-3 * K, B.Data_GetValue(2, 3), 4)
        ' Sweep 5 is the last, so the next-sweep term is 0: 30K.
        Assert.Equal(5 * 6 * K, B.Data_GetValue(5, 6), 4)

        Dim Macro As String = Path.Combine(NewTempFolder(), "ip.mcr")
        ' The saved macro is expected to hold four lines: the command name, then "2", then two
        ' more.
        B.Process_Macro_Save(Macro)
        Dim Lines As String() = File.ReadAllLines(Macro)
        Assert.Equal({"IMAGE_PROCESSING", "2"}, Lines.Take(2).ToArray())
        Assert.Equal(4, Lines.Length)
        ' A fresh scan with the same fill must reach the same values by replaying the macro alone.
        Dim R = NewBScan(5, 6, Fill)
        R.Process_Macro_Exe(Macro)
        For i As Integer = 1 To 5
            For j As Integer = 1 To 6
                Assert.Equal(B.Data_GetValue(i, j), R.Data_GetValue(i, j), 5)
            Next
        Next
    End Sub

    <Fact>
    Public Sub OrfeusRealTimeProcessingWorksMarkerGroupByMarkerGroup()
        ' Six traces of a 1 GHz tone, each louder than the last, behind a strong direct wave.
        Dim B = NewBScan(6, 64, Function(i, j) CSng(If(j <= 3, 5, 0) + (1 + 0.1 * i) * Math.Sin(2 * Math.PI * 0.1 * j)))
        ' Markers close the groups 1-3 and 4-6; traces 4 and 5 share the 99-102 degree sector.
        File.WriteAllLines(Path.Combine(B.Directory, B.Name & ".Olog"), {"<MKRS>", "2", "3", "6", "<SWEEPS>", "6",
            "0,0,10", "0,0,50", "0,0,90", "0,0,99", "0,0,100", "0,0,200"})
        ' The raw value is kept so the check below can prove that trace 4 was replaced.
        Dim Raw4 As Single = B.Data_GetValue(4, 20)

        B.Process_Manager("RT_PROCESSING_ORFEUS")

        ' Every trace of the second group is replaced by its sector's trace: 4 and 5 alike.
        For j As Integer = 1 To 64
            ' Traces 4 and 5 must match at every one of the 64 samples.
            Assert.Equal(B.Data_GetValue(5, j), B.Data_GetValue(4, j))
        Next
        Assert.NotEqual(Raw4, B.Data_GetValue(4, 20))
        ' Trace 6 is in another sector, so it must differ from trace 4 somewhere, and trace 4 must
        ' not be all zeros.
        Assert.True(Enumerable.Range(1, 64).Any(Function(j) B.Data_GetValue(4, j) <> B.Data_GetValue(6, j)))
        Assert.True(Enumerable.Range(1, 64).Any(Function(j) B.Data_GetValue(4, j) <> 0))
    End Sub

    <Fact>
    Public Sub UnitsConvertAndFormat()
        ' The unit settings are shared state, so `Finally` puts both back to metres for the other
        ' tests.
        Utility.Init(NewTempFolder())
        Try
            ' decimals past the kept ones are cut; only a run of nines rounds up
            Assert.Equal("5.99", Utility.ConvXToNewSTND(2, 5.991))
            Assert.Equal("5.99", Utility.LimitedText(2, 5.991!))
            ' 5.9999 cut to two decimals would give 5.99. Only the run of nines rounds it up to
            ' "6".
            Assert.Equal("6", Utility.ConvXToNewSTND(2, 5.9999))
            Utility.InitXUnits("FT")
            Assert.Equal("[ft]", Utility.NEW_X_AXIS)
            ' 1 m is 3.28084 ft, which is cut to "3.28".
            Assert.Equal("3.28", Utility.ConvXToNewSTND(2, 1.0))
            ' An altitude is converted once, like any X value.
            Assert.Equal("3.28", Utility.ConvAltitudeToNewSTND(2, 1.0))
            Assert.Equal(1.0, Utility.ConvNewSTNDToX("3.28084"), 5)
            Utility.InitDepthUnits("IN")
            Assert.Equal("[in/ns]", Utility.NEW_VEL_AXIS)
            ' 1.23456 m is 48.6046 in, which becomes "48.6" at one decimal.
            Assert.Equal("48.6", Utility.ConvDepthToNewSTND(1, 1.23456))
            ' 1 m is 3.2808 ft, that is 3 ft 3.37 in, which shows as 3 ft 3 in with no decimals.
            Assert.Equal("3 ' 3 ''", Utility.ConvDimToFoot(0, 1.0))
            ' 5 ft 6 in is 66 in × 0.0254 = 1.6764 m. A leading minus sign carries through.
            Assert.Equal(1.6764, Utility.ConvFootToDim("5 ' 6 ''"), 6)
            Assert.Equal(-1.6764, Utility.ConvFootToDim("-5 ' 6 ''"), 6)
            ' 0.7128° × 60 = 42.768', and 0.768' × 60 = 46.08''.
            Assert.StartsWith("40° 42' 46.0", Utility.ConvLatitudeToNewSTND(40.7128))
            Assert.EndsWith("'' S", Utility.ConvLatitudeToNewSTND(-40.7128))
            Assert.Equal("74° 0' 0", Utility.ConvLongitudeToNewSTND(-74.0).Substring(0, 8))
            Assert.EndsWith("'' W", Utility.ConvLongitudeToNewSTND(-74.0))
        Finally
            ' Both unit settings are reset even if an assert fails.
            Utility.InitXUnits("M")
            Utility.InitDepthUnits("M")
        End Try
    End Sub

    <Fact>
    Public Sub InterpolationParsingAnglesAndColours()
        ' The arrays are read from index 1 (index 0 is unused) with 2 points, so x=4 gives 40.
        ' x=12 lies beyond the points and is extrapolated to 120.
        Assert.Equal(40.0!, Utility.LinearInterpolation(2, New Single() {0, 0, 10}, New Single() {0, 0, 100}, 4.0!))
        Assert.Equal(120.0, Utility.LinearInterpolation(2, New Double() {0, 0, 10}, New Double() {0, 0, 100}, 12.0), 6)
        ' With a single point, the `Single` overload is expected to return that point's y, while
        ' the `Double` overload returns 0.
        Assert.Equal(7.0!, Utility.LinearInterpolation(1, New Single() {0, 3}, New Single() {0, 7}, 5.0!))
        Assert.Equal(0.0, Utility.LinearInterpolation(1, New Double() {0, 3}, New Double() {0, 7}, 5.0))

        Dim N As Integer, S As String() = Nothing
        ' The empty field is kept, so `N` is 4. The fields start at index 1, so skipping two
        ' elements leaves b, "", c.
        Utility.ParserString("a;b;;c", ";", N, S)
        Assert.Equal(4, N)
        Assert.Equal({"b", "", "c"}, S.Skip(2).ToArray())

        ' (1,0) against (0,2) gives 90°, and (1,0) against (-1,1) gives 135°. A zero-length first
        ' vector gives 0.
        Assert.Equal(90.0, Utility.AngBetweenVectors(0, 0, 1, 0, 5, 5, 5, 7), 6)
        Assert.Equal(135.0, Utility.AngBetweenVectors(0, 0, 1, 0, 0, 0, -1, 1), 6)
        Assert.Equal(0.0, Utility.AngBetweenVectors(0, 0, 0, 0, 0, 0, 1, 1))

        Dim R, G, Bl As Integer
        ' The low byte is read as red: 0x40 gives 64, 0x80 gives 128 for green, and 0xFF gives 255
        ' for blue.
        Utility.ComputeRGB(&HFF8040, R, G, Bl)
        Assert.Equal({64, 128, 255}, {R, G, Bl})
    End Sub

End Class
