Imports System.Web.Security

''' <summary>
''' Stand-in for the site's sign-in page, which is not part of this program: it checks the users
''' kept as forms-authentication credentials in web.config and goes back to ReturnUrl.
''' </summary>
Public Class login
    Inherits System.Web.UI.Page

    Protected WithEvents UserName As TextBox
    Protected WithEvents Password As TextBox
    Protected WithEvents Login_Button As Button
    Protected WithEvents Message_Label As Label

    Protected Sub Login_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Login_Button.Click
        If FormsAuthentication.Authenticate(UserName.Text, Password.Text) Then
            FormsAuthentication.RedirectFromLoginPage(UserName.Text, False)
        Else
            Message_Label.Text = "The user name or password is wrong."
        End If
    End Sub
End Class
