''' <summary>
''' Form with an empty Load handler; it adds no behaviour of its own.
''' </summary>
Public Class FormBscanInformation

    Private Sub FormBscanInformation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub
End Class
