Imports System.Web.UI.HtmlControls

Namespace ASP
    ''' <summary>
    ''' Page class for ~/setup/zipwindow.aspx, the window that asks for the zip file's password. It
    ''' builds the markup into a control tree and fills the fields inherited from setup_zipwindow.
    ''' </summary>
    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class setup_zipwindow_aspx
        Inherits Global.setup_zipwindow

        Public Sub New()
            Me.AppRelativeVirtualPath = "~/setup/zipwindow.aspx"
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                Return False
            End Get
        End Property

        Private Function BuildControlHead1() As HtmlHead
            Dim head As New HtmlHead("head")
            Head1 = head
            head.ID = "Head1"
            Dim link As New HtmlLink()
            link.Href = "~/App_Themes/stylesheet-8000.css"
            CType(link, IAttributeAccessor).SetAttribute("rel", "stylesheet")
            CType(link, IAttributeAccessor).SetAttribute("type", "text/css")
            Dim title As New HtmlTitle()
            CType(title, IParserAccessor).AddParsedSubObject(New LiteralControl("Export Encryption Keys"))
            Dim parser As IParserAccessor = head
            parser.AddParsedSubObject(link)
            parser.AddParsedSubObject(title)
            Return head
        End Function

        Private Function BuildControlform1() As HtmlForm
            Dim form As New HtmlForm()
            form1 = form
            form.ID = "form1"
            Dim textBox As New TextBox()
            PasswordTextBox = textBox
            textBox.ID = "PasswordTextBox"
            textBox.TextMode = TextBoxMode.Password
            Dim button As New Button()
            OKButton = button
            button.ID = "OKButton"
            button.Text = "Export"
            button.CssClass = "stLink2"
            Dim label As New Label()
            MessageLabel = label
            label.ID = "MessageLabel"
            label.CssClass = "errorText"
            Dim parser As IParserAccessor = form
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<div class=""paddingContainer"">" & vbCrLf &
                "<div class=""title"">Export Encryption Keys</div>" & vbCrLf &
                "<p>Please specify a password to protect the zip file of your encryption keys.</p>" & vbCrLf &
                "Password: "))
            parser.AddParsedSubObject(textBox)
            parser.AddParsedSubObject(New LiteralControl("&nbsp;"))
            parser.AddParsedSubObject(button)
            parser.AddParsedSubObject(New LiteralControl("<br />" & vbCrLf))
            parser.AddParsedSubObject(label)
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</div>" & vbCrLf))
            Return form
        End Function

        Private Sub BuildControlTree(ctrl As setup_zipwindow_aspx)
            Dim parser As IParserAccessor = ctrl
            parser.AddParsedSubObject(New LiteralControl("<!DOCTYPE html>" & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
            parser.AddParsedSubObject(BuildControlHead1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body class=""helpBody"">" & vbCrLf))
            parser.AddParsedSubObject(BuildControlform1())
            parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
        End Sub

        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            BuildControlTree(Me)
        End Sub

        Public Overrides Function GetTypeHashCode() As Integer
            Return 1307412913
        End Function

    End Class
End Namespace
