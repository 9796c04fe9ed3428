''' <summary>
''' Wraps a text box holding one integer weight, colouring it by its value and setting Valid to say
''' whether the entry can be used. Resize fits the cell around the box with a 2-pixel margin.
''' </summary>
Friend Class ImageCell
    Public IdSweep As Integer, IdSample As Integer, Valid As Boolean = False

    Public Sub Resize()
        Text.Left = 2
        Text.Top = 2
        Me.Width = Text.Width + 4
        Me.Height = Text.Height + 4
    End Sub

    Private Sub Text_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Text.TextChanged
        Valid = True
        If Text.Text = "" Then
            Text.BackColor = Color.White
            Valid = False
        Else
            Text.BackColor = Color.LightGreen
            Dim ValueI As Integer
            ' Text that will not convert to Integer raises an error and jumps to L0, which turns
            ' the box red. Zero counts as not valid and turns white; negatives stay valid but turn
            ' yellow.
            On Error GoTo L0
            ValueI = Text.Text
            If ValueI = 0 Then
                Text.BackColor = Color.White
                Valid = False
            End If
            If ValueI < 0 Then Text.BackColor = Color.Yellow
            Exit Sub
L0:         Text.BackColor = Color.Red
            Valid = False
        End If

    End Sub
End Class
