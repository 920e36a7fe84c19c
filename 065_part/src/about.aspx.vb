' Fills lblVersion's text with Automation.GlVariables.SoftwareVersion on every page load,
' postbacks included.
Partial Public Class About
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblVersion.Text = Automation.GlVariables.SoftwareVersion

    End Sub

End Class
