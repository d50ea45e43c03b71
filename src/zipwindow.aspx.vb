' The plain form of the setup wizard's window that asks for the zip password, a page of the larger
' program that this code does not hold.
Partial Class setup_zipwindow
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Keeps the password for the setup-complete page's export and closes the window, which runs
    ''' that page's WindowCloseEvent(). An empty password is refused and the window stays open.
    ''' </summary>
    Protected Sub OKButton_Click(sender As Object, e As EventArgs) Handles OKButton.Click
        If PasswordTextBox.Text = "" Then
            MessageLabel.Text = "Please enter a password for the zip file."
        Else
            Session("ZipProtection") = PasswordTextBox.Text
            ClientScript.RegisterStartupScript(Me.GetType(), "JavaScript", "window.close();", True)
        End If
    End Sub

End Class
