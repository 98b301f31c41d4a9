' A stand-in for the EMR's sign-in service, which this project does not rebuild. It serves the
' sign-in address that the setting LoginUrl names (/Login.aspx): a form that takes a user name,
' asks again for an empty one, puts the user into the session under "UserID", the key that
' GenFunction.CheckSession reads, and returns to the ReturnUrl. It checks no password.
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI

Namespace Stubs
    Public Class SignInPage
        Inherits Page
        Implements IRequiresSessionState

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Request.HttpMethod = "POST" AndAlso Not String.IsNullOrWhiteSpace(Request.Form("UserName")) Then
                Session("UserID") = Request.Form("UserName").Trim()
                Response.Redirect(If(Request.QueryString("ReturnUrl"), "~/"))
            End If
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<!DOCTYPE html><html><head><title>Sign in</title></head><body><form method=""post"">" &
                         If(Request.HttpMethod = "POST", "<p>Enter a user name.</p>", "") &
                         "<label>User name <input type=""text"" name=""UserName"" /></label> " &
                         "<input type=""submit"" value=""Sign in"" /></form></body></html>")
        End Sub
    End Class
End Namespace
