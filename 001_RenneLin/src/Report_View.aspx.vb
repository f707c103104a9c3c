''' <summary>
''' The popup of a printed report (WebiReports/Report_View.aspx): shows the report that
''' gp_PrintReportNET left in Session("RptInEmail"), exported as PDF in its frame
''' (Report_View.aspx?Export=PDF), and mails it through frmGlobalEmail.aspx in the chosen format.
''' </summary>
Public Class Report_View
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents ddEmailType As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lnkEmail As Global.System.Web.UI.WebControls.HyperLink

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim lo_Report As CrystalDecisions.CrystalReports.Engine.ReportDocument = CType(Session("RptInEmail"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
        If Request.QueryString("Export") <> "" Then
            lo_Report.ExportToHttpResponse(CrystalDecisions.Shared.ExportFormatType.PortableDocFormat, Response, False, "")
        End If

        ' The mail page reads the format (0 PDF, 1 Excel, 2 Word), the attachment's name, the
        ' subject and the report file.
        Dim ls_Name As String = Path.GetFileNameWithoutExtension(lo_Report.FileName.Substring(lo_Report.FileName.LastIndexOf("\") + 1))
        lnkEmail.Attributes.Add("onclick", "javascript:var Nwnd=window.open('frmGlobalEmail.aspx?EmailType=' + document.getElementById('ddEmailType').value + '&FileName=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(ls_Name)) & "&EasyName=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(ls_Name)) & "&FullFileName=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(lo_Report.FileName)) & "','Email','status=0,top=100,left=200,toolbar=0,height=480,scrollbars=1,resizable=1,width=720');Nwnd.focus();return false;")
    End Sub
End Class
