Imports System.Web

Namespace ASP
    ''' <summary>
    ''' The application class of the site.
    ''' </summary>
    Public Class global_asax
        Inherits HttpApplication
    End Class
End Namespace
