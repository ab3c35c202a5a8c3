' Stand-in for the sign-in page, which is not part of this code (src/Web.config maps it at
' signin.ashx). It checks no password: it stores the query values that the navigation shell reads
' from the session, then redirects to ReturnUrl, else to navshell.aspx.
Imports System.Collections.Specialized
Imports System.Web
Imports System.Web.SessionState

Public Class SignIn
    Implements IHttpHandler, IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim query As NameValueCollection = context.Request.QueryString
        If String.IsNullOrEmpty(query("UserID")) Then
            context.Response.StatusCode = 400
            context.Response.ContentType = "text/plain"
            context.Response.Write("A UserID is needed to sign in.")
            Return
        End If
        For Each key As String In New String() {"UserID", "HP_PasswordListID", "HostsTabPermissions", "SelectedNavTab"}
            context.Session(key) = query(key)
        Next
        context.Response.Redirect(If(query("ReturnUrl"), "~/navshell.aspx"), False)
    End Sub

End Class
