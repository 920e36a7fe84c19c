' Declares an empty Web Forms page whose marker interface gives it read-write session state.
Imports System.Web.SessionState

Public Class Help
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState


End Class
