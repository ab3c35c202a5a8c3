' Stand-in for the Telerik.Web.UI control library, which no registry serves: plain controls with
' only the members the navigation shell uses. The library's client-side script API is not rebuilt.
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace Telerik.Web.UI

    Public Enum SplitterPaneScrolling
        None
    End Enum

    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    Public Class RadAjaxManager
        Inherits WebControl
    End Class

    Public Class RadSplitter
        Inherits WebControl

        Public Property PanesBorderSize As Integer
        Public Property BorderSize As Integer
        Public Property Orientation As Orientation
        Public Property Skin As String
        Public Property VisibleDuringInit As Boolean

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub
    End Class

    Public Class RadPane
        Inherits WebControl

        Public Property Scrolling As SplitterPaneScrolling

        Public Sub New()
            MyBase.New(HtmlTextWriterTag.Div)
        End Sub
    End Class

End Namespace
