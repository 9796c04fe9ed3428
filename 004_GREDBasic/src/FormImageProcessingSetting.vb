''' <summary>
''' Shows an 11 by 11 grid of ImageCell controls, centred on offset (0,0), as a modal dialog. On
''' Apply it copies the valid cells' sweep and sample offsets and values into the ImageProcessing
''' passed in, then calls its Compute. View rebuilds the grid on each call. The Apply and Cancel
''' handlers set OK and hide the form, which ends ShowDialog and lets View continue.
''' </summary>
Public Class FormImageProcessingSetting
    Private OK As Boolean
    Private Const HalfWidth As Integer = 5
    Private Cell() As ImageCell

    Private Sub FormImageProcessingSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Public Function View(ByRef ImageProcessing As ImageProcessing) As Boolean
        Dim CellCounter As Integer
        Dim i As Integer, j As Integer

        Text = Interpreter.Keys(354)
        CommandCancel.Text = Interpreter.Keys(1) 'Cancel
        CommandApply.Text = Interpreter.Keys(2)  'Apply

        ' Cells from a previous View are disposed before the array is replaced; index 0 is never
        ' used.
        If Cell IsNot Nothing Then
            For CellCounter = 1 To UBound(Cell)
                If Cell(CellCounter) IsNot Nothing Then Cell(CellCounter).Dispose()
            Next CellCounter
        End If

        ReDim Cell((2 * HalfWidth + 1) * (2 * HalfWidth + 1))

        CellCounter = 0
        ' Cell (i,j) sits at index (i+5)*11+(j+5)+1, so the centre is 61.
        For i = -HalfWidth To HalfWidth
            For j = -HalfWidth To HalfWidth
                CellCounter += 1
                Cell(CellCounter) = New ImageCell
                Cell(CellCounter).Resize()
                Cell(CellCounter).IdSample = j
                Cell(CellCounter).IdSweep = i
                Cell(CellCounter).Parent = Me
                ' Rows follow the sample offset j and columns the sweep offset i.
                Cell(CellCounter).Top = (j + HalfWidth) * Cell(CellCounter).Height
                Cell(CellCounter).Left = (i + HalfWidth) * Cell(CellCounter).Width
                ' The centre cell starts with the value 1 and a blue background.
                If i = 0 And j = 0 Then
                    Cell(CellCounter).Text.Text = "1"
                    Cell(CellCounter).BackColor = Drawing.Color.Blue
                End If
            Next j
        Next i

        OK = False
        ShowDialog()

        If OK = True Then
            With ImageProcessing
                .NCells = 0
                CellCounter = 0
                For i = -HalfWidth To HalfWidth
                    For j = -HalfWidth To HalfWidth
                        CellCounter += 1
                        ' Cells are visited in the same order they were built, so CellCounter
                        ' matches; Val turns non-numeric text into 0.
                        If Cell(CellCounter).Valid Then
                            .NCells += 1
                            .IdSample(.NCells) = Cell(CellCounter).IdSample
                            .IdSweep(.NCells) = Cell(CellCounter).IdSweep
                            .Value(.NCells) = Val(Cell(CellCounter).Text.Text)
                        End If
                    Next j
                Next i
                .Compute()
            End With
        End If


        Return OK
    End Function

    Private Sub CommandApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandApply.Click
        OK = True
        ' Hiding the form ends the modal ShowDialog in View.
        Visible = False
    End Sub

    Private Sub CommandCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CommandCancel.Click
        OK = False
        Visible = False
    End Sub

End Class
