' Builds the setup-complete page in code: FrameworkInitialize calls BuildControlTree, which adds a
' doctype literal, the head, the body opening, the form and the closing tags to the page in
' document order. Each Build function creates one control or literal and returns it for its parent
' to add. Each named control is also stored in the matching field of setup_setupcomplete, so code
' in that class can reach it. The head carries the stylesheet, jQuery, title, an empty litHead
' literal and the client script. The form holds the Telerik script and AJAX managers, a panel with
' the completion text and two visible link buttons, and two hidden link buttons that client script
' clicks. Shared fields keep the wrapped file dependency list, which is built by the first
' constructor run.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Namespace ASP
    ''' <summary>
    ''' Subclasses setup_setupcomplete and assigns its fields litHead, Head1, form1,
    ''' RadScriptManager1, RadAjaxManager1, MainPanel, Image1 and the four link buttons, so the base
    ''' class must declare each with a compatible type.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class setup_setupcomplete_aspx
        Inherits Global.setup_setupcomplete

        ''' <summary>
        ''' Shared by every instance of the page; the first constructor sets it True so later
        ''' constructions skip rebuilding fileDependencies.
        ''' </summary>
        Private Shared initialized As Boolean
        ''' <summary>
        ''' Wrapped form of the markup and code-behind paths, kept across requests and registered
        ''' again on each request in FrameworkInitialize.
        ''' </summary>
        Private Shared fileDependencies As Object

        ''' <summary>
        ''' ASP.NET creates a new page object per request, so this runs each time; the app-relative
        ''' path is set first so later ~ paths resolve against this page.
        ''' </summary>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/setup/setupcomplete.aspx"
            If Not initialized Then
                ' An upper bound of 1 gives two slots: the markup at index 0 and the code-behind
                ' at index 1.
                Dim dependencies(1) As String
                dependencies(0) = "~/setup/setupcomplete.aspx"
                dependencies(1) = "~/setup/setupcomplete.aspx.vb"
                fileDependencies = GetWrappedFileDependencies(dependencies)
                initialized = True
            End If
            ' ScriptTimeout is in seconds, so 30000000 is about 347 days (30000000 / 86400); it is
            ' assigned on every construction, not only the first.
            Server.ScriptTimeout = 30000000
        End Sub

        ''' <summary>
        ''' False means methods such as Page_Load are not bound by name, so the base class must
        ''' attach its handlers explicitly, for example with Handles.
        ''' </summary>
        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Opens the html element; its closing tag comes from BuildClosingLiteral, so the two must
        ''' change together.
        ''' </summary>
        Private Function BuildDocTypeLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf &
                "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf)
            Return text
        End Function

        ''' <summary>
        ''' The ~ in Href is resolved against the application root when the link renders; rel and
        ''' type are written out as plain attributes.
        ''' </summary>
        Private Function BuildStyleSheetLink() As HtmlLink
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Return link
        End Function

        ''' <summary>
        ''' This script path is plain text inside a literal, so the page sends it exactly as
        ''' written, with no ~ resolution.
        ''' </summary>
        Private Function BuildJQueryLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf &
                "<script src=""/App_JScript/jquery-3.3.1.min.js"" type=""text/javascript""></script>" & vbCrLf & "    ")
            Return text
        End Function

        Private Function BuildTitleText() As LiteralControl
            Dim text As New LiteralControl("Passwordstate")
            Return text
        End Function

        ''' <summary>
        ''' The text is added as a parsed child, so it renders between the title tags.
        ''' </summary>
        Private Function BuildTitle() As HtmlTitle
            Dim title As New HtmlTitle()
            Dim text As LiteralControl = BuildTitleText()
            Dim parser As IParserAccessor = title
            parser.AddParsedSubObject(text)
            Return title
        End Function

        ''' <summary>
        ''' The Literal starts with no text; because litHead now points at it, code in the base
        ''' class can set its Text to add markup to the head.
        ''' </summary>
        Private Function BuildControllitHead() As Literal
            Dim control As New Literal()
            litHead = control
            control.ID = "litHead"
            Return control
        End Function

        ''' <summary>
        ''' Client functions used by the controls below: pageLoad runs after each load when a script
        ''' manager is on the page and calls goNav on the parent frame, so the page expects to sit
        ''' in a frame whose parent defines it. WindowCloseEvent and ClickExport2Button find
        ''' ExportButton and ExportButton2 by literal id, so those server IDs must keep rendering
        ''' unchanged. OpenZipWindow opens a 560 by 300 window through the top window and returns
        ''' false. StartButtonClicked restyles StartButton as disabled and moves the top window to
        ''' the site root.
        ''' </summary>
        Private Function BuildHeadScriptLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & vbCrLf &
                "<style type=""text/css"">" & vbCrLf &
                vbCrLf &
                "    .style1" & vbCrLf &
                "    {" & vbCrLf &
                "        width: 176px;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    </style>" & vbCrLf &
                "<script type=""text/javascript"">" & vbCrLf &
                vbCrLf &
                "    function pageLoad() {" & vbCrLf &
                "        parent.goNav('Setup Complete');" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function WindowCloseEvent() {" & vbCrLf &
                "        document.getElementById('ExportButton').click();" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function ClickExport2Button() {" & vbCrLf &
                "        document.getElementById('ExportButton2').click();" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function OpenZipWindow() {" & vbCrLf &
                "        var strURL = '/setup/zipwindow.aspx';" & vbCrLf &
                "        top.openMyRadWindow(strURL, 560, 300);" & vbCrLf &
                "        return false;" & vbCrLf &
                "    }" & vbCrLf &
                vbCrLf &
                "    function StartButtonClicked() {" & vbCrLf &
                "        document.getElementById('StartButton').className = 'aspNetDisabled stLink2_Disabled';" & vbCrLf &
                "        document.getElementById('StartButton').innerHTML = ""Please Wait..."";" & vbCrLf &
                "        top.document.location.href = '/';" & vbCrLf &
                "    }" & vbCrLf &
                "</script>" & vbCrLf)
            Return text
        End Function

        ''' <summary>
        ''' AddParsedSubObject order is render order: stylesheet, jQuery, title, litHead, then the
        ''' style and script block.
        ''' </summary>
        Private Function BuildControlHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim link As HtmlLink = BuildStyleSheetLink()
            Dim scriptText As LiteralControl
            Dim title As HtmlTitle
            Dim headLiteral As Literal
            Dim styleText As LiteralControl
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(link)
            scriptText = BuildJQueryLiteral()
            parser.AddParsedSubObject(scriptText)
            title = BuildTitle()
            parser.AddParsedSubObject(title)
            headLiteral = BuildControllitHead()
            parser.AddParsedSubObject(headLiteral)
            styleText = BuildHeadScriptLiteral()
            parser.AddParsedSubObject(styleText)
            Return head
        End Function

        Private Function BuildBodyOpenLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & "<body class=""helpBody"">" & vbCrLf & "    ")
            Return text
        End Function

        Private Function BuildFormStartLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & "     ")
            Return text
        End Function

        ''' <summary>
        ''' Placed first in the form by BuildControlform1, ahead of the AJAX manager and panel that
        ''' depend on a script manager.
        ''' </summary>
        Private Function BuildControlRadScriptManager1() As Telerik.Web.UI.RadScriptManager
            Dim manager As New Telerik.Web.UI.RadScriptManager()
            RadScriptManager1 = manager
            manager.ID = "RadScriptManager1"
            ' AsyncPostBackTimeout is in seconds, so partial postbacks may run for up to 3600
            ' seconds, one hour.
            manager.AsyncPostBackTimeout = 3600
            Return manager
        End Function

        Private Function BuildManagerSpacerLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & "    ")
            Return text
        End Function

        Private Function BuildControlRadAjaxManager1() As Telerik.Web.UI.RadAjaxManager
            Dim manager As New Telerik.Web.UI.RadAjaxManager()
            RadAjaxManager1 = manager
            ' The page's style sheet skin is applied before the other properties, so values set
            ' after this call override the skin.
            manager.ApplyStyleSheetSkin(Me)
            manager.ID = "RadAjaxManager1"
            ' Unlike on the script manager, the timeout is passed here as an untyped attribute
            ' string through IAttributeAccessor rather than as a typed property.
            CType(manager, IAttributeAccessor).SetAttribute("AsyncPostBackTimeout", "3600")
            Return manager
        End Function

        ''' <summary>
        ''' Opens outerPageContainer; BuildPanelEndLiteral closes it after MainPanel, so the panel
        ''' sits inside it.
        ''' </summary>
        Private Function BuildOuterContainerLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf &
                "     <div id=""outerPageContainer"" class=""outerPageContainer"">" & vbCrLf & "        ")
            Return text
        End Function

        ''' <summary>
        ''' Opens innerPageContainer, paddingContainer and the title div. The title div closes at
        ''' the start of BuildContentLiteral, after Image1 renders in it, and the other two close in
        ''' BuildContentEndLiteral.
        ''' </summary>
        Private Function BuildInnerContainerLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf &
                "            <div id=""innerPageContainer"" class=""innerPageContainer"" style=""overflow: visible;"">" & vbCrLf &
                "                <div id=""paddingContainer"" class=""paddingContainer"">" & vbCrLf &
                "         <div class=""title"">")
            Return text
        End Function

        Private Function BuildControlImage1() As Image
            Dim picture As New Image()
            Image1 = picture
            picture.ApplyStyleSheetSkin(Me)
            picture.ID = "Image1"
            ' The ~ in ImageUrl is resolved by the Image control at render time; Baseline aligns
            ' the icon with the title text.
            picture.ImageUrl = "~/images/black-checkbox-16.png"
            picture.ImageAlign = ImageAlign.Baseline
            Return picture
        End Function

        ''' <summary>
        ''' Starts inside the open title div and ends inside an open right-aligned table cell; the
        ''' two link buttons go into that cell, and BuildContentEndLiteral closes the cell, row and
        ''' table.
        ''' </summary>
        Private Function BuildContentLiteral() As LiteralControl
            Dim text As New LiteralControl("&nbsp;Setup Complete</div> " & vbCrLf &
                "    <div class=""line"" style=""width: 225px;""></div>  " & vbCrLf &
                "        <!-- Beginning of Content Area -->" & vbCrLf &
                vbCrLf &
                "                    <table>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                <br />" & vbCrLf &
                "                                You have successfully finished the initial setup, and Passwordstate is now ready for use." & vbCrLf &
                "                                <br />" & vbCrLf &
                "                                <br />" & vbCrLf &
                "                                Prior to allowing users to use the new version of Passwordstate, there are a few customizations you may wish to consider within the 'Administration' area of Passwordstate: " & vbCrLf &
                "                    <br />" & vbCrLf &
                "                                <br />" & vbCrLf &
                vbCrLf &
                "                                <b>Customizations</b><br />" & vbCrLf &
                "                                1. System Settings - there are many site wide settings here you should consider prior to making Passwordstate available to all users<br />" & vbCrLf &
                "                                2. Email Templates<br />" & vbCrLf &
                "                                3. Backup Settings - required before any upgrades can take place<br />" & vbCrLf &
                "                                <br />" & vbCrLf &
                "                                <br />" & vbCrLf &
                "                                <b>Backup Encryption Keys</b><br />" & vbCrLf &
                "                                Prior to using Passwordstate, you need to export your encryption keys to a password protected zip file. If you were to lose these 4 encryption keys (which are stored in the database and web.config file), you will no longer be able to use Passwordstate as encryption/decryption will not be possible." & vbCrLf &
                "                                <br /><br />" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td>" & vbCrLf &
                "                                <div class=""line""></div>" & vbCrLf &
                "                            </td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                        <tr>" & vbCrLf &
                "                            <td align=""right"">" & vbCrLf &
                "                                ")
            Return text
        End Function

        Private Function BuildExportKeysText() As LiteralControl
            Dim text As New LiteralControl("Export Encryption Keys")
            Return text
        End Function

        ''' <summary>
        ''' OnClientClick returns what OpenZipWindow returns, which is false, so the browser never
        ''' posts back and the button only opens the zip window.
        ''' </summary>
        Private Function BuildControlExportKeysButton() As LinkButton
            Dim button As New LinkButton()
            ExportKeysButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ExportKeysButton"
            button.CssClass = "stLink2"
            button.CausesValidation = False
            button.OnClientClick = "return OpenZipWindow();"
            Dim text As LiteralControl = BuildExportKeysText()
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(text)
            Return button
        End Function

        Private Function BuildButtonSpacerLiteral() As LiteralControl
            Dim text As New LiteralControl("&nbsp;" & vbCrLf & "                                ")
            Return text
        End Function

        Private Function BuildStartText() As LiteralControl
            Dim text As New LiteralControl("Start Passwordstate")
            Return text
        End Function

        ''' <summary>
        ''' The client script always ends with return false, so no postback happens; unlike
        ''' ExportKeysButton, CausesValidation keeps its default.
        ''' </summary>
        Private Function BuildControlStartButton() As LinkButton
            Dim button As New LinkButton()
            StartButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "StartButton"
            button.CssClass = "stLink2"
            button.OnClientClick = "StartButtonClicked(); return false;"
            Dim text As LiteralControl = BuildStartText()
            Dim parser As IParserAccessor = button
            parser.AddParsedSubObject(text)
            Return button
        End Function

        Private Function BuildContentEndLiteral() As LiteralControl
            Dim text As New LiteralControl("</td>" & vbCrLf &
                "                        </tr>" & vbCrLf &
                "                    </table>" & vbCrLf &
                vbCrLf &
                "        " & vbCrLf &
                "        <!-- End of Content Area -->" & vbCrLf &
                "        <br /><br />" & vbCrLf &
                "        </div>" & vbCrLf &
                "            </div>" & vbCrLf &
                "        ")
            Return text
        End Function

        ''' <summary>
        ''' Children are added in render order: container markup, Image1 in the title, the body
        ''' text, ExportKeysButton, a spacer, StartButton and the closing markup. The tags in these
        ''' literals open in one and close in another, so reordering or dropping one leaves the HTML
        ''' unbalanced.
        ''' </summary>
        Private Function BuildControlMainPanel() As Telerik.Web.UI.RadAjaxPanel
            Dim panel As New Telerik.Web.UI.RadAjaxPanel()
            MainPanel = panel
            panel.ApplyStyleSheetSkin(Me)
            panel.ID = "MainPanel"
            Dim containerText As LiteralControl
            Dim picture As Image
            Dim contentText As LiteralControl
            Dim exportKeys As LinkButton
            Dim spacerText As LiteralControl
            Dim start As LinkButton
            Dim endText As LiteralControl
            Dim parser As IParserAccessor
            ' A fresh 100 percent Unit is also built for Height, so the panel fills its container
            ' in both directions.
            Dim size As New Unit(100.0R, UnitType.Percentage)
            panel.Width = size
            size = New Unit(100.0R, UnitType.Percentage)
            panel.Height = size
            panel.CssClass = "mainPanel"
            ' Set as a raw attribute, so overflow: auto goes out as a style attribute on the
            ' panel.
            CType(panel, IAttributeAccessor).SetAttribute("style", "overflow: auto;")
            containerText = BuildInnerContainerLiteral()
            parser = panel
            parser.AddParsedSubObject(containerText)
            picture = BuildControlImage1()
            parser.AddParsedSubObject(picture)
            contentText = BuildContentLiteral()
            parser.AddParsedSubObject(contentText)
            exportKeys = BuildControlExportKeysButton()
            parser.AddParsedSubObject(exportKeys)
            spacerText = BuildButtonSpacerLiteral()
            parser.AddParsedSubObject(spacerText)
            start = BuildControlStartButton()
            parser.AddParsedSubObject(start)
            endText = BuildContentEndLiteral()
            parser.AddParsedSubObject(endText)
            Return panel
        End Function

        Private Function BuildPanelEndLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & "        </div>" & vbCrLf & "       ")
            Return text
        End Function

        ''' <summary>
        ''' Hidden with display: none instead of Visible = False, so it still renders and
        ''' WindowCloseEvent can find and click it. No click handler is attached here, so any server
        ''' handling must be wired in the base class.
        ''' </summary>
        Private Function BuildControlExportButton() As LinkButton
            Dim button As New LinkButton()
            ExportButton = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ExportButton"
            button.CausesValidation = False
            CType(button, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return button
        End Function

        Private Function BuildExportSpacerLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & "       ")
            Return text
        End Function

        ''' <summary>
        ''' Same hidden pattern as ExportButton, but clicked by ClickExport2Button; it has its own
        ''' ID so the two clicks can post back separately.
        ''' </summary>
        Private Function BuildControlExportButton2() As LinkButton
            Dim button As New LinkButton()
            ExportButton2 = button
            button.ApplyStyleSheetSkin(Me)
            button.ID = "ExportButton2"
            button.CausesValidation = False
            CType(button, IAttributeAccessor).SetAttribute("style", "display: none;")
            Return button
        End Function

        Private Function BuildFormEndLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & "    ")
            Return text
        End Function

        ''' <summary>
        ''' Render order: script manager first, then the AJAX manager, the outer container,
        ''' MainPanel and its closing div. The two hidden export buttons come last, outside the AJAX
        ''' panel.
        ''' </summary>
        Private Function BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim startText As LiteralControl = BuildFormStartLiteral()
            Dim export2 As LinkButton
            Dim endText As LiteralControl
            Dim scriptManager As Telerik.Web.UI.RadScriptManager
            Dim managerSpacer As LiteralControl
            Dim ajaxManager As Telerik.Web.UI.RadAjaxManager
            Dim outerText As LiteralControl
            Dim panel As Telerik.Web.UI.RadAjaxPanel
            Dim panelEndText As LiteralControl
            Dim export As LinkButton
            Dim exportSpacer As LiteralControl
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(startText)
            scriptManager = BuildControlRadScriptManager1()
            parser.AddParsedSubObject(scriptManager)
            managerSpacer = BuildManagerSpacerLiteral()
            parser.AddParsedSubObject(managerSpacer)
            ajaxManager = BuildControlRadAjaxManager1()
            parser.AddParsedSubObject(ajaxManager)
            outerText = BuildOuterContainerLiteral()
            parser.AddParsedSubObject(outerText)
            panel = BuildControlMainPanel()
            parser.AddParsedSubObject(panel)
            panelEndText = BuildPanelEndLiteral()
            parser.AddParsedSubObject(panelEndText)
            export = BuildControlExportButton()
            parser.AddParsedSubObject(export)
            exportSpacer = BuildExportSpacerLiteral()
            parser.AddParsedSubObject(exportSpacer)
            export2 = BuildControlExportButton2()
            parser.AddParsedSubObject(export2)
            endText = BuildFormEndLiteral()
            parser.AddParsedSubObject(endText)
            Return form
        End Function

        Private Function BuildClosingLiteral() As LiteralControl
            Dim text As New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf)
            Return text
        End Function

        ''' <summary>
        ''' Encryption mode and culture are set before any child control is built; the children are
        ''' then added to the page in the order doctype, head, body opening, form, closing tags.
        ''' </summary>
        Private Sub BuildControlTree(ctrl As setup_setupcomplete_aspx)
            ' Always encrypts view state whatever the controls themselves request.
            ctrl.ViewStateEncryptionMode = ViewStateEncryptionMode.Always
            InitializeCulture()
            Dim docType As LiteralControl = BuildDocTypeLiteral()
            Dim head As HtmlHead
            Dim bodyText As LiteralControl
            Dim form As HtmlForm
            Dim closingText As LiteralControl
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(docType)
            head = BuildControlHead1()
            parser.AddParsedSubObject(head)
            bodyText = BuildBodyOpenLiteral()
            parser.AddParsedSubObject(bodyText)
            form = BuildControlform1()
            parser.AddParsedSubObject(form)
            closingText = BuildClosingLiteral()
            parser.AddParsedSubObject(closingText)
        End Sub

        ''' <summary>
        ''' The base initialization runs first, then the control tree is built and the shared
        ''' dependencies are registered. ValidateInput then turns on request validation for the
        ''' form, query string and cookie values that later code reads.
        ''' </summary>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
            AddWrappedFileDependencies(fileDependencies)
            Request.ValidateInput()
        End Sub

        ''' <summary>
        ''' Returns a fixed constant instead of computing one, so the value stays the same for every
        ''' instance.
        ''' </summary>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 1888867311
        End Function

        ''' <summary>
        ''' Only defers to the base page, which runs the whole page life cycle, including
        ''' FrameworkInitialize.
        ''' </summary>
        Public Overrides Sub ProcessRequest(context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub
    End Class
End Namespace
