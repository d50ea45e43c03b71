Partial Public Class setup_zipwindow

    '''<summary>
    '''Head1 control.
    '''</summary>
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead

    '''<summary>
    '''PasswordTextBox control.
    '''</summary>
    Protected WithEvents PasswordTextBox As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''OKButton control.
    '''</summary>
    Protected WithEvents OKButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''MessageLabel control.
    '''</summary>
    Protected WithEvents MessageLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''form1 control.
    '''</summary>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

End Class
