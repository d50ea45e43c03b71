Namespace Passwordstate
    Public Class Common

        ''' <summary>
        ''' The styling that every page adds to its head, after the site's stylesheet.
        ''' </summary>
        Public Shared Function ReturnCSSStyling() As String
            Return "<style type=""text/css"">body { font-family: Arial, Helvetica, sans-serif; font-size: 13px; }</style>"
        End Function

    End Class
End Namespace
