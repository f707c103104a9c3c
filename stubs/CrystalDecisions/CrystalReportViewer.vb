' Stand-in for the Crystal Reports renderer: CrystalDecisions.Web's viewer, which shows the report's data as
' HTML tables.
Namespace CrystalDecisions.Web

    Public Class CrystalReportViewer
        Inherits System.Web.UI.Control

        Public Property ReportSource As Object

        Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
            Dim lo_Report As CrystalReports.Engine.ReportDocument = TryCast(ReportSource, CrystalReports.Engine.ReportDocument)
            If lo_Report IsNot Nothing Then writer.Write(lo_Report.fs_HtmlBody())
        End Sub
    End Class

End Namespace
