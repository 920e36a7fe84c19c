Option Strict On
Option Explicit On


Partial Public Class SearchTypeResult

    '''<summary>
    '''btnCallRep control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCallRep As Global.Telerik.Web.UI.RadButton

    '''<summary>
    '''grdCartable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grdCartable As Global.Telerik.Web.UI.RadGrid

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()

    End Sub

    '''<summary>
    '''lblUnRead control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblUnRead As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
