''' <summary>
''' The popup of a printed report (WebiReports/Report_View.aspx): shows the report that
''' gp_PrintReportNET left in Session("RptInEmail"), exported as PDF.
''' </summary>
Public Class Report_View
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        CType(Session("RptInEmail"), CrystalDecisions.CrystalReports.Engine.ReportDocument).ExportToHttpResponse(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, Response, False, "")
    End Sub
End Class
