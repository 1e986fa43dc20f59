''' <summary>
''' Displays caller-supplied text; the close button hides the form instead of closing it.
''' </summary>
Public Class frmSplashInfo

    Public Sub setText(thisText As String)
        txtInfo.Text = thisText
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Hide()
    End Sub
End Class
