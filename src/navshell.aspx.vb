Imports System.Web
Public Class navshell
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs only on first load, so postbacks never reset the session's PasswordListID.
        If Page.IsPostBack = False Then
            Passwordstate.Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = System.Environment.NewLine + Passwordstate.Common.ReturnCSSStyling()

            If Request.QueryString("ViewPassword") = "true" Or Request.QueryString("ViewPasswordList") = "true" Or Request.QueryString("ViewFolder") = "true" Then
                ' Do Nothing - This is to stop the code below stomping the session variables if we need them later in the code
            Else
                Session("PasswordListID") = Session("HP_PasswordListID")  ' When we first load the page and a hompage is specified, set the PasswordListID as a session object, so the first time the view my password page is loaded, we show the first home page.
            End If

            GetHomePageOptions()
        End If
    End Sub


    Sub GetHomePageOptions()
        Dim _PasswordListIsFolder As Boolean = False
        Dim _PasswordListID As Object = Session("HP_PasswordListID")

        ' A missing home list or an ID of "0" is treated as a folder, so no list lookup is made.
        If _PasswordListID = Nothing Or _PasswordListID = "0" Then
            _PasswordListIsFolder = True
        Else
            Dim dt As New DataTable
            Dim strColumns(0) As String
            strColumns(0) = Session("HP_PasswordListID").ToString()

            dt = Passwordstate.PasswordList.QueryPasswordLists(strColumns)
            For Each dr As DataRow In dt.Rows
                ' With no matching row the flag stays False; with several rows the last row's
                ' Folder value wins.
                _PasswordListIsFolder = dr("Folder").ToString()
            Next
            dt.Dispose()
        End If

        Session("HomePageIsFolder") = _PasswordListIsFolder
    End Sub

End Class
