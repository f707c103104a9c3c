Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Namespace RenneLin
	Partial Public Class ManualInvoice
		Inherits System.Web.UI.Page
		Implements System.Web.SessionState.IRequiresSessionState

    End Class
End Namespace
