''' <summary>
''' The sign-in dialog: the service's authorise page in an embedded browser, and a box for the
''' PIN that the page shows. Cancelled stays True unless OK is pressed.
''' </summary>
Public Class frmBrowser

    Public Cancelled As Boolean = True

    Public Sub NavigateTo(URL As String)
        wbSignIn.Navigate(URL)
    End Sub

    Private Sub btnOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        Cancelled = False
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
