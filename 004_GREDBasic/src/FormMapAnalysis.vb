''' <summary>
''' Shows a 64-by-64 grayscale window of B-scan data centred on a chosen sweep and sample, with
''' markers drawn over it. DrawBScan stores the centre and a point collection, fills the bitmap,
''' repaints, and clears the info list that AddComment appends to. SetRectangle and SetTop only
''' store sweep and sample indices, which the Paint handler converts to screen positions relative to
''' the same centre at six pixels per cell. Painting reads MyPoints, so DrawBScan must run before
''' the first repaint.
''' </summary>
Class FormMapAnalysis
    Dim Pict1 As Object = New Bitmap(64, 64)
    Dim MyPoints As Collection
    Dim IdSweepTop, IdSampleTop As Integer
    Dim IdSweep0, IdSample0 As Integer
    Dim IdSWeep1, IdSweep2 As Integer
    Dim IdSample1, IdSample2 As Integer

    Public Sub draw()
        PictureMap.Refresh()
    End Sub
    Public Sub SetRectangle(ByVal Id_SWeep1 As Integer, ByVal Id_Sweep2 As Integer, ByVal Id_Sample1 As Integer, ByVal Id_Sample2 As Integer)
        IdSWeep1 = Id_SWeep1
        IdSample1 = Id_Sample1
        IdSweep2 = Id_Sweep2
        IdSample2 = Id_Sample2
    End Sub
    Public Sub SetTop(ByVal IdSWeep As Integer, ByVal IdSample As Integer)
        IdSweepTop = IdSWeep
        IdSampleTop = IdSample
    End Sub
    Public Sub DrawBScan(ByVal Bscan As BScan_Basic_Functions, ByVal Points As Collection, ByVal IdSweep_0 As Integer, ByVal IdSample_0 As Integer)
        Me.Visible = False
        MyPoints = Points
        IdSweep0 = IdSweep_0
        IdSample0 = IdSample_0
        '
        OvalShape1.BorderColor = Color.Red
        OvalShape1.FillColor = OvalShape1.BorderColor
        OvalShape2.BorderColor = Color.Yellow
        OvalShape2.FillColor = OvalShape2.BorderColor
        OvalShape3.BorderColor = Color.Fuchsia
        OvalShape3.FillColor = OvalShape3.BorderColor
        OvalShape4.BorderColor = Color.Aquamarine
        OvalShape4.FillColor = OvalShape4.BorderColor
        OvalShape5.BorderColor = Color.Blue
        OvalShape5.FillColor = OvalShape5.BorderColor

        Me.Show()
        '
        Dim p, IdS As Long
        Dim IdSw As Integer
        Dim Single_D As Single = Bscan.DataSigma
        For p = 0 To 63
            ' The window is centred: p = 0 reads sweep IdSweep0 - 32 and p = 32 reads IdSweep0
            ' itself; samples follow the same rule.
            IdSw = IdSweep0 + p - 32
            For IdS = 0 To 63
                Dim idsam As Integer = IdSample0 + IdS - 32
                Dim value As Single
                value = Bscan.Data_GetValue(IdSw, idsam)
                ' Maps plus or minus 2.5 sigma onto 0 to 256 around mid-gray 128; for example,
                ' value = sigma gives 1 / 2.5 * 128 + 128 = 179.2, stored as 179, while +2.5 sigma
                ' gives 256 and is clamped to 255 below.
                Dim Gray_value As Int64 = value / Single_D / 2.5 * 128 + 128
                Gray_value = Math.Max(Gray_value, 0)
                Gray_value = Math.Min(Gray_value, 255)
                Pict1.SetPixel(p, IdS, Color.FromArgb(Gray_value, Gray_value, Gray_value))
            Next
        Next
        '
        PictureMap.Refresh()
        ' Comments added through AddComment therefore belong only to the B-scan drawn most
        ' recently.
        ListInfo.Items.Clear()
    End Sub
    Private Sub PictureMap_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureMap.Paint
        Static MyPen As Pen = New Pen(Color.Aquamarine, 1)
        Dim idsweep, idsample As Integer
        MyPen.Width = 1
        e.Graphics.DrawImage(Pict1, 0, 0, PictureMap.Width, PictureMap.Height)
        'print the points
        idsweep = (Me.IdSWeep1 - IdSweep0 + 32) * 6
        idsample = (IdSweep2 - IdSweep0 + 32) * 6
        Dim idsweep1, idsample1 As Integer
        idsweep1 = (Me.IdSample1 - IdSample0 + 32) * 6
        idsample1 = (IdSample2 - IdSample0 + 32) * 6
        MyPen.Color = Color.Aquamarine
        e.Graphics.DrawRectangle(MyPen, idsweep, idsweep1, idsample - idsweep, idsample1 - idsweep1)
        ' MyPoints is a 1-based Collection whose items are read late-bound through their Idsweep,
        ' Idsample and color members.
        For idsweep = 1 To MyPoints.Count
            ' Subtracting 3 centres the 6-by-6 ellipse on its cell.
            idsample = (MyPoints(idsweep).Idsweep - IdSweep0 + 32) * 6 - 3
            idsweep1 = (MyPoints(idsweep).Idsample - IdSample0 + 32) * 6 - 3
            MyPen.Color = MyPoints(idsweep).color
            e.Graphics.DrawEllipse(MyPen, idsample, idsweep1, 6, 6)
        Next
        'Print the top
        MyPen.Width = 3
        MyPen.Color = Color.Gold
        ' Subtracting 8 centres the 16-pixel gold circle.
        idsample = (IdSweepTop - IdSweep0 + 32) * 6 - 8
        idsweep1 = (IdSampleTop - IdSample0 + 32) * 6 - 8
        e.Graphics.DrawEllipse(MyPen, idsample, idsweep1, 16, 16)
        'print the cross
        MyPen.Color = Color.Red
        idsample = 6 * 32 - 8
        idsweep1 = 6 * 32 - 8
        ' The cross marks 6 * 32 = 192, the position of IdSweep0 and IdSample0.
        e.Graphics.DrawLine(MyPen, 6 * 32 - 8, 6 * 32, 6 * 32 + 8, 6 * 32)
        e.Graphics.DrawLine(MyPen, 6 * 32, 6 * 32 - 8, 6 * 32, 6 * 32 + 8)

    End Sub
    Public Sub AddComment(ByVal Comment As String)
        ListInfo.Items.Add(Comment)
    End Sub

End Class
