Option Strict On
Option Explicit On


Partial Public Class Help

    '''<summary>
    '''IFRAME1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents IFRAME1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
