' Stand-in for the commercial Telerik.Web.UI library, which no registry here serves: only the
' three controls that the setup pages build, with the members they use.
Namespace Telerik.Web.UI

    ''' <summary>
    ''' The page's script manager. ASP.NET's own renders the client script that starts
    ''' Sys.Application and so calls the page's pageLoad().
    ''' </summary>
    Public Class RadScriptManager
        Inherits ScriptManager
    End Class

    ''' <summary>
    ''' Takes its settings as attributes and renders nothing.
    ''' </summary>
    Public Class RadAjaxManager
        Inherits Control
        Implements IAttributeAccessor

        Private ReadOnly attributes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Function GetAttribute(key As String) As String Implements IAttributeAccessor.GetAttribute
            Dim value As String = Nothing
            attributes.TryGetValue(key, value)
            Return value
        End Function

        Public Sub SetAttribute(key As String, value As String) Implements IAttributeAccessor.SetAttribute
            attributes(key) = value
        End Sub

        Protected Overrides Sub Render(writer As HtmlTextWriter)
        End Sub
    End Class

    ''' <summary>
    ''' A panel; its postbacks are full postbacks here.
    ''' </summary>
    Public Class RadAjaxPanel
        Inherits Panel
    End Class

End Namespace
