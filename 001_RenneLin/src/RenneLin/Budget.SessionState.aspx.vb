Imports System.Web.UI.WebControls

Namespace RenneLin
    Partial Public Class Budget
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

    End Class
End Namespace
