Imports System.Net
Imports System.Net.Http
Imports System.Web
Imports Npgsql
Imports Xunit

''' <summary>
''' Reaches navshell.aspx as a browser does, on the site that serve.sh starts.
''' </summary>
Public Class NavshellTests

    Private Const Site As String = "http://127.0.0.1:8080/"

    ''' <summary>A client that keeps its session cookie and does not follow redirects.</summary>
    Private Shared Function NewClient() As HttpClient
        Dim handler As New HttpClientHandler With {.CookieContainer = New CookieContainer(), .AllowAutoRedirect = False}
        Return New HttpClient(handler) With {.BaseAddress = New Uri(Site)}
    End Function

    Private Shared Function SignedIn(ByVal query As String) As HttpClient
        Dim client As HttpClient = NewClient()
        Assert.Equal(HttpStatusCode.Redirect, client.GetAsync("signin.ashx?" & query).Result.StatusCode)
        Return client
    End Function

    Private Shared Function GetPage(ByVal client As HttpClient, ByVal url As String) As String
        Dim response As HttpResponseMessage = client.GetAsync(url).Result
        Assert.Equal(HttpStatusCode.OK, response.StatusCode)
        Return response.Content.ReadAsStringAsync().Result
    End Function

    <Fact>
    Public Sub SignedInPageWritesTheWholeDocument()
        Dim client As HttpClient = SignedIn("UserID=ann&HP_PasswordListID=0&HostsTabPermissions=RW&SelectedNavTab=2")
        Dim page As String = GetPage(client, "navshell.aspx?MenuID=3&ViewHost=a'b")

        Assert.Contains("<!DOCTYPE html", page)
        Assert.Matches("<head>\s*<script src=""/App_JScript/jquery-1.9.1.min.js""", page)
        Assert.Contains("<form method=""post""", page)
        Assert.Contains("'RadScriptManager1'", page)
        Assert.Contains("function pageLoad()", page)
        Assert.Contains("var viewHostLink = 'a\u0027b';", page)
        Assert.Contains("var HostTabPermissions = 'RW", page)
        Assert.Contains("SelectedNavTab = '2", page)
        Assert.Contains("0"";" & vbCrLf & "            var HomePageIsFolder", page)
        Assert.Contains("var MenuID = ""3", page)
        Assert.Matches("<div id=""RadSplitter1""[^>]*>\s*<div id=""topLeftPane""", page)
        Assert.Equal(HttpStatusCode.OK, client.GetAsync("App_JScript/jquery-1.9.1.min.js").Result.StatusCode)
    End Sub

    <Fact>
    Public Sub MarkupInTheQueryIsRefused()
        Dim response As HttpResponseMessage = SignedIn("UserID=ann").GetAsync("navshell.aspx?MenuID=<script>").Result
        Assert.Equal(HttpStatusCode.InternalServerError, response.StatusCode)
        Assert.DoesNotContain("function pageLoad()", response.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub SignedOutIsSentToTheSignIn()
        Dim response As HttpResponseMessage = NewClient().GetAsync("navshell.aspx").Result
        Assert.Equal(HttpStatusCode.Redirect, response.StatusCode)
        Dim location As New Uri(New Uri(Site), response.Headers.Location)
        Assert.Equal("/signin.ashx", location.AbsolutePath)
        Assert.Equal("/navshell.aspx", HttpUtility.ParseQueryString(location.Query)("ReturnUrl"))
        Assert.DoesNotContain("<!DOCTYPE", response.Content.ReadAsStringAsync().Result)
    End Sub

    <Fact>
    Public Sub SignedInUserIsWrittenEncodedBesideTheStylesheet()
        Dim client As HttpClient = SignedIn("UserID=" & Uri.EscapeDataString("DOM\ann&co"))
        Dim page As String = GetPage(client, "navshell.aspx")
        ' HtmlEncode writes the "¿" that stands for the backslash as a character reference.
        Assert.Contains("DOM&#191;ann&amp;co", page)
        Assert.Matches("<link href=""/navshell.css"" rel=""stylesheet""[^>]*>\s*<style", page)
        Assert.Equal(HttpStatusCode.OK, client.GetAsync("navshell.css").Result.StatusCode)
    End Sub

    <Fact>
    Public Sub SignInWithoutUserIdIsRefused()
        Dim client As HttpClient = NewClient()
        Assert.Equal(HttpStatusCode.BadRequest, client.GetAsync("signin.ashx?HP_PasswordListID=7").Result.StatusCode)
        Assert.Equal(HttpStatusCode.Redirect, client.GetAsync("navshell.aspx").Result.StatusCode)
    End Sub

    <Fact>
    Public Sub HomePageIsFolderFollowsTheHomeList()
        Using conn As New NpgsqlConnection("Host=127.0.0.1;Database=navshell;Username=navshell;Password=navshell")
            conn.Open()
            Using cmd As New NpgsqlCommand("INSERT INTO PasswordLists (PasswordListID, Folder) VALUES (7, true), (8, false) " &
                                           "ON CONFLICT (PasswordListID) DO UPDATE SET Folder = EXCLUDED.Folder; " &
                                           "DELETE FROM PasswordLists WHERE PasswordListID = 404", conn)
                cmd.ExecuteNonQuery()
            End Using
        End Using

        For Each homeList In {("7", "True"), ("8", "False"), ("0", "True"), ("404", "False")}
            Dim page As String = GetPage(SignedIn("UserID=ann&HP_PasswordListID=" & homeList.Item1), "navshell.aspx")
            Assert.Contains("var HomePageIsFolder = """ & homeList.Item2 & """;", page)
        Next
    End Sub

End Class
