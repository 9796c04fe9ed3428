Imports System.Drawing
Imports System.Windows.Forms
Imports GRED_Basic
Imports Xunit

''' <summary>
''' 004 dialogs under Xvfb: settings, hyperbola-top picking, information.
''' </summary>
Public Class GredDialogsTests

    ''' <summary>Runs Act on the first visible form of type T once a modal dialog shows it.</summary>
    Private Shared Function WhenShown(Of T As Form)(ByVal Act As Action(Of T)) As Timer
        ' A WinForms timer is used because the test thread is blocked inside the dialog's modal
        ' loop, and that loop still pumps the timer's 100 ms ticks. Polling
        ' `Application.OpenForms` is how the running dialog is reached.
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F As Form In Application.OpenForms
                                    If TypeOf F Is T AndAlso F.Visible Then
                                        ' The timer is stopped before `Act` runs, so `Act` runs
                                        ' only once, even if it pumps messages or closes the form
                                        ' while the timer could still tick.
                                        Tm.Stop()
                                        Act(CType(F, T))
                                        Exit For
                                    End If
                                Next
                            End Sub
        Tm.Start()
        Return Tm
    End Function

    Private Shared Function Find(Of C As Control)(ByVal F As Control, ByVal Name As String) As C
        ' The search covers all nested children. If no control has that name, indexing the empty
        ' result throws, and the test fails there.
        Return CType(F.Controls.Find(Name, True)(0), C)
    End Function

    ''' <summary>Whether the named shape container paints a pixel of the colour.</summary>
    Private Shared Function Paints(ByVal F As Form, ByVal Container As String, ByVal Colour As Color) As Boolean
        Dim S = Find(Of Control)(F, Container)
        ' The container is rendered off-screen at its own size. Colours are compared with
        ' `ToArgb`, so alpha must match too. The scan stops at the first matching pixel.
        Using Bmp As New Bitmap(S.Width, S.Height)
            S.DrawToBitmap(Bmp, New Rectangle(0, 0, S.Width, S.Height))
            For x As Integer = 0 To S.Width - 1
                For y As Integer = 0 To S.Height - 1
                    If Bmp.GetPixel(x, y).ToArgb() = Colour.ToArgb() Then Return True
                Next
            Next
        End Using
        Return False
    End Function

    <Fact>
    Public Sub FindTopSettingsShowColouredDotsAndApply()
        Dim H As New Hyperbole
        Dim Red, Blue As Boolean
        ' The timer is started before `View`, so it is already running when the dialog blocks this
        ' thread. The colours are sampled before any control is changed.
        Using Tm = WhenShown(Of FormSetFindTopHyperbole)(
            Sub(F)
                Red = Paints(F, "ShapeContainer1", Color.Red)
                Blue = Paints(F, "ShapeContainer5", Color.Blue)
                Find(Of TextBox)(F, "TextXThr").Text = "0.5"
                Find(Of CheckBox)(F, "CheckSpikeFilter").Checked = False
                ' The asserts below read their values back from `H`, which shows that Apply stores
                ' the edited threshold and the spike-filter flag into the object passed to `View`.
                Find(Of Button)(F, "CommandApply").PerformClick()
            End Sub)
            Using F As New FormSetFindTopHyperbole
                F.View(H)
            End Using
        End Using
        Assert.True(Red And Blue)
        Assert.Equal(0.5!, H.XTreshold)
        Assert.False(H.Enabled_FilteringTheSpikes)

        ' Through the B-scan: a cancelled dialog.
        Using Tm = WhenShown(Of FormSetFindTopHyperbole)(Sub(F) Find(Of Button)(F, "CommandCancel").PerformClick())
            ' This `Using` holds a second timer that presses Cancel, and the setting call is then
            ' expected to return 0.
            Assert.Equal(0, New BScan_Basic_Functions().HyperboleTopSetting())
        End Using
    End Sub

    <Fact>
    Public Sub HyperboleTopFindsTheApexAndItsVelocityInTheAnalysisWindow()
        Dim B = BScanProcessingTests.NewBScan(100, 120, 0.02!,
            Function(i, j)
                Dim X As Double = (i - 50) * 0.02, Z As Double = 0.295
                ' `S` is the sample where the echo peaks: the two-way path `2*sqrt(X²+Z²)` divided
                ' by 1e8 and then by 1e-10, plus 1. At sweep 50, X=0, so S = 1 + 0.59/1e8/1e-10 =
                ' 60. That is why the apex is expected within sweeps 49..51 and samples 59..61.
                Dim S As Double = 1 + 2 * Math.Sqrt(X * X + Z * Z) / 100000000.0 / 0.0000000001
                ' A Gaussian two samples wide, centred on `S`, gives each sweep a single
                ' hyperbola-shaped bright band.
                Return CSng(Math.Exp(-((j - S) / 2) ^ 2))
            End Function)
        Dim Top As SinglePoint = B.HyperboleTop(48, 63)
        Dim Analysis As Form = Nothing
        For Each F As Form In Application.OpenForms
            ' The analysis form is found by its type name among the open forms. It must be
            ' red-painted before it is closed.
            If F.GetType().Name = "FormMapAnalysis" Then Analysis = F
        Next
        Assert.NotNull(Analysis)
        Assert.True(Paints(Analysis, "ShapeContainer1", Color.Red))
        ' `ToList` takes a copy first, because closing a form removes it from `OpenForms` while
        ' the loop is running.
        For Each F As Form In Application.OpenForms.Cast(Of Form).ToList()
            If F.GetType().Name = "FormMapAnalysis" Then F.Close()
        Next
        Assert.InRange(Top.IdSWeep, 49, 51)
        Assert.InRange(Top.IdSample, 59, 61)
        ' The velocity estimate, one of the 70..180 cm/ns (x 1e6 m/s) tried, comes back with the top.
        Assert.InRange(Top.PropVel, 70000000.0!, 180000000.0!)
    End Sub

    <Fact>
    Public Sub ProcessEditSettingsReachTheMigration()
        ' Only sample 30 is non-zero on each of the 20 sweeps.
        Dim B = BScanProcessingTests.NewBScan(20, 64, 0.02!, Function(i, j) If(j = 30, 1.0!, 0.0!))
        Dim Depth As Single
        Using Tm = WhenShown(Of FormProcessSettings)(
            Sub(F)
                Find(Of CheckBox)(F, "CheckAntennaHeight").Checked = True
                Find(Of TextBox)(F, "TextHAntenna").Text = "0.3"
                ' Index 9 is expected to come back as a migration window of 10 (see the assert
                ' below).
                Find(Of ComboBox)(F, "ComboMigrWnd").SelectedIndex = 9
                ' A click on the gain picture adds a user gain point.
                Dim P = Find(Of PictureBox)(F, "PictureStcUD")
                ' `OnMouseUp` is protected, so it is called by reflection to simulate a left click
                ' with no real mouse. x lies a tenth of the way across the picture's width beyond
                ' 50 pixels, and y is 20.
                GetType(Control).GetMethod("OnMouseUp", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).
                    Invoke(P, {New MouseEventArgs(MouseButtons.Left, 1, 50 + (P.Width - 50) \ 10, 20, 0)})
                Find(Of Button)(F, "CommandApply").PerformClick()
            End Sub)
            ' `Process_Edit` is called inside the `Using`, so the timer stays alive while the
            ' modal settings dialog is open. Apply is expected to make it return True.
            Assert.True(B.Process_Edit())
        End Using
        Assert.Equal(0.3!, B.ProcessSettings.HAntenna, 5)
        Assert.Equal(10, B.ProcessSettings.MigrationWnd)
        Dim Pt As SinglePoint = B.ProcessSettings.StcUDPoints(1)
        ' The point's sample counts from 1, as the macro files store it.
        Assert.Equal(CInt(Pt.Depth / B.YCell + 1), Pt.IdSample)
        ' Running the migration must copy the edited antenna height from the settings into the
        ' B-scan itself.
        B.Process_Manager("MIGRATION_TD")
        Assert.Equal(0.3!, B.HAntenna, 5)
    End Sub

    <Fact>
    Public Sub ShowInfoListsTheScanAndItsCommands()
        Dim B = BScanProcessingTests.NewBScan(20, 64, 0.02!, Function(i, j) j)
        ' One processing command is applied, so the information dialog has a command to list.
        B.Process_Manager("CLEAR_Y")
        Dim CampXText As String = "", Rows As Integer
        Using Tm = WhenShown(Of FormBscanInformation)(
            Sub(F)
                CampXText = Find(Of Label)(F, "LabelCampX").Text
                Rows = Find(Of DataGridView)(F, "Tab1").RowCount
                ' Closing the form inside the tick ends the modal `ShowInfo`, so the call below
                ' returns.
                F.Close()
            End Sub)
            B.ShowInfo()
        End Using
        ' The label is expected to end with the sweep count, 20.
        Assert.EndsWith("20", CampXText)
        Assert.Equal(2, Rows)
    End Sub

End Class
