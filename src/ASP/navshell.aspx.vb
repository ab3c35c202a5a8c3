' Builds and renders a page whose body is a form holding a Telerik script manager, an AJAX manager
' and a full-window splitter with a single pane, followed by a long client script driven by
' query-string and session values. The constructor loads a shared string resource and a
' file-dependency list once for the type. FrameworkInitialize then points the page at that
' resource and assembles the control tree through the Build functions, each of which creates one
' control, stores it in its field and returns it for its parent to attach. At render time
' RenderForm1 interleaves the form's child controls with script text, much of it copied from the
' shared resource by offset, and inserts the client IDs of the splitter and pane so the script can
' locate them.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Namespace ASP
    Public Class navshell_aspx
        Inherits Global.navshell

        ''' <summary>
        ''' Shared by every instance, so the resource read and dependency setup in the constructor
        ''' run only for the first instance created.
        ''' </summary>
        Private Shared initialized As Boolean
        ''' <summary>
        ''' Holds the string resource whose byte ranges RenderForm1 writes out. It must be loaded
        ''' before FrameworkInitialize hands it to SetStringResourcePointer.
        ''' </summary>
        Private Shared stringResource As Object
        ''' <summary>
        ''' Dependency list built from the page and its code file, registered on each instance in
        ''' FrameworkInitialize.
        ''' </summary>
        Private Shared wrappedFileDependencies As Object

        ''' <summary>
        ''' Sets the virtual path before the shared setup runs. ScriptTimeout is assigned on every
        ''' instance, not only the first.
        ''' </summary>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/navshell.aspx"
            If Not initialized Then
                stringResource = Me.ReadStringResource()
                Dim dependencies(1) As String
                dependencies(0) = "~/navshell.aspx"
                dependencies(1) = "~/navshell.aspx.vb"
                wrappedFileDependencies = GetWrappedFileDependencies(dependencies)
                initialized = True
            End If
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' Returning False stops the page from wiring lifecycle handlers automatically by method
        ''' name, so only explicitly attached handlers run.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildDocumentStart() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.0 Transitional//EN"" ""http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd"">" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            Return literal
        End Function

        Private Function BuildHeadScripts() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "<script src=""/App_JScript/jquery-1.9.1.min.js"" type=""text/javascript""></script>" & vbCrLf & "    ")
            Return literal
        End Function

        Private Function BuildTitle() As HtmlTitle
            Dim title As New HtmlTitle()
            Return title
        End Function

        ''' <summary>
        ''' Creates the empty head literal and stores it in litHead, so page code can later fill in
        ''' its Text before rendering.
        ''' </summary>
        Private Function BuildLitHead() As Literal
            Dim literal As New Literal()
            litHead = literal
            literal.ID = "litHead"
            Return literal
        End Function

        Private Function BuildHeadStyle() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "    <style type=""text/css"">" & vbCrLf & "    html, body, form " & vbCrLf & "    {" & vbCrLf & vbTab & "    height:100%;" & vbCrLf & vbTab & "    margin:0;" & vbCrLf & vbTab & "    padding:0;" & vbCrLf & vbTab & "    overflow:hidden;" & vbCrLf & "    }" & vbCrLf & "</style>" & vbCrLf)
            Return literal
        End Function

        ''' <summary>
        ''' Children are added in output order: the jQuery script tag, title, litHead, then the
        ''' inline style. The style makes html, body and form fill the window without scrollbars,
        ''' which the 100% splitter relies on.
        ''' </summary>
        Private Function BuildHead() As HtmlHead
            Dim head As New HtmlHead("head")
            Dim scripts As LiteralControl = BuildHeadScripts()
            Dim title As HtmlTitle
            Dim headLiteral As Literal
            Dim style As LiteralControl
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(scripts)
            title = BuildTitle()
            parser.AddParsedSubObject(title)
            headLiteral = BuildLitHead()
            parser.AddParsedSubObject(headLiteral)
            style = BuildHeadStyle()
            parser.AddParsedSubObject(style)
            Return head
        End Function

        Private Function BuildBodyStart() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    ")
            Return literal
        End Function

        ''' <summary>
        ''' The script manager is added to the form first, so it is Controls(0) when RenderForm1
        ''' writes it.
        ''' </summary>
        Private Function BuildRadScriptManager1() As RadScriptManager
            Dim manager As New RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            ' Allows partial postbacks to run for up to 3600 seconds before the client gives up.
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        Private Function BuildRadAjaxManager1() As RadAjaxManager
            Dim manager As New RadAjaxManager()
            RadAjaxManager1 = manager
            manager.ApplyStyleSheetSkin(Me)
            manager.ID = "RadAjaxManager1"
            ' The timeout is applied as a plain attribute through IAttributeAccessor with the
            ' string "3600", rather than through a typed property.
            DirectCast(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            Return manager
        End Function

        Private Function BuildSplitterLeadingSpace() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbTab & vbTab)
            Return literal
        End Function

        Private Function BuildPaneContent() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbTab & vbTab & vbTab & "<!-- Navigation Content -->" & vbCrLf & vbTab & vbTab)
            Return literal
        End Function

        ''' <summary>
        ''' The pane fills the whole splitter with scrolling off; its only content is a placeholder
        ''' comment. The client script later uses its ClientID to reach the iframe it hosts.
        ''' </summary>
        Private Function BuildTopLeftPane() As RadPane
            Dim pane As New RadPane()
            topLeftPane = pane
            pane.ApplyStyleSheetSkin(Me)
            pane.ID = "topLeftPane"
            Dim content As LiteralControl
            Dim parser As IParserAccessor
            pane.Width = New Unit(100.0, UnitType.Percentage)
            pane.Height = New Unit(100.0, UnitType.Percentage)
            pane.Scrolling = SplitterPaneScrolling.None
            content = BuildPaneContent()
            parser = pane
            parser.AddParsedSubObject(content)
            Return pane
        End Function

        Private Function BuildSplitterTrailingSpace() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & vbTab)
            Return literal
        End Function

        ''' <summary>
        ''' Borders are zeroed and the size set to 100% so the splitter covers the full window. Its
        ''' children are whitespace, the pane, then whitespace, in that order.
        ''' </summary>
        Private Function BuildRadSplitter1() As RadSplitter
            Dim splitter As New RadSplitter()
            RadSplitter1 = splitter
            splitter.ApplyStyleSheetSkin(Me)
            splitter.ID = "RadSplitter1"
            splitter.BorderStyle = System.Web.UI.WebControls.BorderStyle.None
            splitter.PanesBorderSize = 0
            splitter.BorderSize = 0
            Dim leadingSpace As LiteralControl
            Dim pane As RadPane
            Dim trailingSpace As LiteralControl
            Dim parser As IParserAccessor
            splitter.Height = New Unit(100.0, UnitType.Percentage)
            splitter.Width = New Unit(100.0, UnitType.Percentage)
            splitter.Orientation = System.Web.UI.WebControls.Orientation.Horizontal
            splitter.Skin = "Metro"
            ' Keeps the splitter hidden on the client until it has finished initializing, so it
            ' does not flash at an interim size.
            splitter.VisibleDuringInit = False
            leadingSpace = BuildSplitterLeadingSpace()
            parser = splitter
            parser.AddParsedSubObject(leadingSpace)
            pane = BuildTopLeftPane()
            parser.AddParsedSubObject(pane)
            trailingSpace = BuildSplitterTrailingSpace()
            parser.AddParsedSubObject(trailingSpace)
            Return splitter
        End Function

        ''' <summary>
        ''' The form is added after head and body-start, so it renders inside body. Its three
        ''' children are attached in a fixed order that RenderForm1 depends on.
        ''' </summary>
        Private Function BuildForm1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim scriptManager As RadScriptManager = BuildRadScriptManager1()
            Dim ajaxManager As RadAjaxManager
            Dim splitter As RadSplitter
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(scriptManager)
            ajaxManager = BuildRadAjaxManager1()
            parser.AddParsedSubObject(ajaxManager)
            splitter = BuildRadSplitter1()
            parser.AddParsedSubObject(splitter)
            ' With this delegate set, the form renders through RenderForm1 instead of writing its
            ' children itself. Changing the child order above would make RenderForm1 output the
            ' wrong control at each position.
            form.SetRenderMethodDelegate(AddressOf RenderForm1)
            Return form
        End Function

        Private Sub RenderForm1(writer As HtmlTextWriter, parameterContainer As Control)
            writer.Write(vbCrLf & "        ")
            ' Controls(0) is the script manager and Controls(1) the AJAX manager, matching the
            ' order in which BuildForm1 added them.
            parameterContainer.Controls(0).RenderControl(writer)
            writer.Write(vbCrLf & "        ")
            parameterContainer.Controls(1).RenderControl(writer)
            ' Opens a pageLoad function, which the client framework calls after each load, and
            ' starts declaring its link variables from the query string.
            writer.Write(vbCrLf & "    <script type=""text/javascript"">" & vbCrLf & "        function pageLoad() {" & vbCrLf & "            var viewPasswordLink = '")
            ' Each query value is written inside a single-quoted literal. JavaScriptStringEncode
            ' escapes quotes and backslashes so the value cannot close that literal, and a missing
            ' key writes an empty string.
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("ViewPassword")))
            writer.Write("';" & vbCrLf & "            var viewPasswordListLink = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("ViewPasswordList")))
            writer.Write("';" & vbCrLf & "            var viewFolderLink = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("ViewFolder")))
            writer.Write("';" & vbCrLf & "            var viewHostFolderLink = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("ViewHostFolder")))
            writer.Write("';" & vbCrLf & "            var viewHostLink = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("ViewHost")))
            writer.Write("';" & vbCrLf & "            var HostTabPermissions = '")
            writer.Write(Session("HostsTabPermissions"))
            ' Each resource call copies a slice of the shared resource, and every slice starts
            ' where the previous one ended. For example, 0 + 960 = 960, then 960 + 680 = 1640,
            ' then 1640 + 307 = 1947, so changing any length shifts every later offset.
            Me.WriteUTF8ResourceString(writer, 0, 960, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("MenuID")))
            writer.Write(""";" & vbCrLf & "                        var SelectedNavTab = '';" & vbCrLf & vbCrLf & "                        if (MenuID != '')" & vbCrLf & "                            SelectedNavTab = ""0""" & vbCrLf & "                        else" & vbCrLf & "                            SelectedNavTab = '")
            writer.Write(Session("SelectedNavTab"))
            Me.WriteUTF8ResourceString(writer, 960, 680, True)
            ' The splitter's ClientID is inserted wherever the script looks up the splitter on the
            ' client, so the lookup keeps working if naming containers change the ID.
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 1640, 307, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("ViewHostFolder")))
            writer.Write("';" & vbCrLf & "            var viewHostLink = '")
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("ViewHost")))
            writer.Write("';" & vbCrLf & vbCrLf & "             //Then we set the Navigation Panel URL" & vbCrLf & "            var splitter = $find(""")
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 1947, 1398, True)
            writer.Write(Session("HP_PasswordListID"))
            writer.Write(""";" & vbCrLf & "            var HomePageIsFolder = """)
            writer.Write(Session("HomePageIsFolder"))
            writer.Write(""";" & vbCrLf & "            var MenuID = """)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString("MenuID")))
            Me.WriteUTF8ResourceString(writer, 3345, 956, True)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 4301, 644, True)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 4945, 427, True)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 5372, 1816, False)
            ' Backslashes in the user ID are replaced with ¿ before HTML encoding, so a value such
            ' as "a\b" is written as "a¿b" in encoded form.
            writer.Write(HttpUtility.HtmlEncode(Session("UserID").Replace("\", "¿")))
            Me.WriteUTF8ResourceString(writer, 7188, 681, False)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 7869, 367, True)
            writer.Write(topLeftPane.ClientID)
            Me.WriteUTF8ResourceString(writer, 8236, 273, True)
            writer.Write(topLeftPane.ClientID)
            Me.WriteUTF8ResourceString(writer, 8509, 327, True)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 8836, 290, True)
            ' The entire raw query string is encoded as one JavaScript string, so the script can
            ' pass all of the original parameters on.
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString.ToString()))
            Me.WriteUTF8ResourceString(writer, 9126, 307, True)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 9433, 312, True)
            writer.Write(HttpUtility.JavaScriptStringEncode(Request.QueryString.ToString()))
            Me.WriteUTF8ResourceString(writer, 9745, 316, True)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 10061, 406, True)
            writer.Write(RadSplitter1.ClientID)
            Me.WriteUTF8ResourceString(writer, 10467, 605, True)
            writer.Write(topLeftPane.ClientID)
            Me.WriteUTF8ResourceString(writer, 11072, 295, True)
            writer.Write(topLeftPane.ClientID)
            Me.WriteUTF8ResourceString(writer, 11367, 390, True)
            writer.Write(topLeftPane.ClientID)
            Me.WriteUTF8ResourceString(writer, 11757, 507, True)
            writer.Write(topLeftPane.ClientID)
            Me.WriteUTF8ResourceString(writer, 12264, 286, True)
            writer.Write(topLeftPane.ClientID)
            Me.WriteUTF8ResourceString(writer, 12550, 408, True)
            writer.Write(topLeftPane.ClientID)
            ' Closes the script by calling refreshPasswordResetNodes inside the window of the top
            ' pane's iframe. That call only works once the pane has loaded a page that defines the
            ' function.
            writer.Write(""");" & vbCrLf & "            var iframe = topLeftPane.getExtContentElement();" & vbCrLf & "            var contentWindow = iframe.contentWindow;" & vbCrLf & "            contentWindow.refreshPasswordResetNodes(SelectNode);" & vbCrLf & "        }" & vbCrLf & "    </script>" & vbCrLf & "    ")
            ' Controls(2) is the splitter, rendered after the script that references it by
            ' ClientID.
            parameterContainer.Controls(2).RenderControl(writer)
            writer.Write(vbCrLf & vbCrLf & "    ")
        End Sub

        Private Function BuildDocumentEnd() As LiteralControl
            Dim literal As New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
            Return literal
        End Function

        ''' <summary>
        ''' Adds the document start, head, body start, form and document end in output order.
        ''' Culture is initialized before any child control is built.
        ''' </summary>
        Private Sub BuildControlTree(ctrl As navshell_aspx)
            ' Forces view state to be encrypted for this page regardless of the site-wide setting.
            ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim documentStart As LiteralControl = BuildDocumentStart()
            Dim head As HtmlHead
            Dim bodyStart As LiteralControl
            Dim form As HtmlForm
            Dim documentEnd As LiteralControl
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(documentStart)
            head = BuildHead()
            parser.AddParsedSubObject(head)
            bodyStart = BuildBodyStart()
            parser.AddParsedSubObject(bodyStart)
            form = BuildForm1()
            parser.AddParsedSubObject(form)
            documentEnd = BuildDocumentEnd()
            parser.AddParsedSubObject(documentEnd)
        End Sub

        ''' <summary>
        ''' The resource pointer must be set before the tree is built and rendered, because
        ''' RenderForm1 reads from it by offset.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            Me.SetStringResourcePointer(stringResource, 0)
            BuildControlTree(Me)
            AddWrappedFileDependencies(wrappedFileDependencies)
            ' Turns on request validation for the query string, form and cookies, which applies
            ' when those collections are next read, including the QueryString reads in
            ' RenderForm1.
            Request.ValidateInput()
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return 465042200
        End Function

        ''' <summary>
        ''' Adds no behavior of its own and hands the whole request to the base page pipeline.
        ''' </summary>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
