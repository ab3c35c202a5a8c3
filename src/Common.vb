Imports System.Web

Namespace Passwordstate
    Public Class Common

        ''' <summary>
        ''' Sends a request whose session holds no UserID (never signed in, or expired) to the
        ''' sign-in page, which returns to the path afterwards, and ends the request there.
        ''' </summary>
        Public Shared Sub QuerySessionStatus(ByVal path As String)
            Dim context As HttpContext = HttpContext.Current
            If context.Session("UserID") Is Nothing Then
                context.Response.Redirect("~/signin.ashx?ReturnUrl=" + HttpUtility.UrlEncode(path), True)
            End If
        End Sub

        ''' <summary>
        ''' The markup that links the site's stylesheet into a page's head.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<link href=""" + VirtualPathUtility.ToAbsolute("~/navshell.css") + """ rel=""stylesheet"" type=""text/css"" />"
        End Function

    End Class
End Namespace
