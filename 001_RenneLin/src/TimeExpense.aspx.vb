' On first load, the page fills the version and company labels from session values. If a "tabname"
' request value is present, it maps that value to a link id and a page url. It then registers a
' startup script that calls showListExplorerPages to open that tab.
Partial Public Class TimeExpense_TimeExpense
    Inherits System.Web.UI.Page

#Region "Page Methods"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs only on the initial request, not on postbacks.
        If Not IsPostBack Then
            lblVersion.Text = Session("ls_Version")
            lblCompany.Text = Session("gs_CoNameLoginInfo")
            ' When tabname is absent, Request returns Nothing, which Visual Basic compares as
            ' equal to "", so no script is registered.
            If Not Request("tabname") = "" Then
                Dim GetRequest As String = Request("tabname")
                Select Case GetRequest
                    Case "pnlTerms"
                        Call callJS("lnkTerms", "Terms.aspx")
                    Case "pnlTabActivity"
                        Call callJS("lnkActivity", "Activity/ActivityCodes.aspx")
                    Case "pnlTabExpense"
                        Call callJS("lnkExpense", "ExpenseCode.aspx")
                    Case "pnlTabClient"
                        Call callJS("lnkClient", "Client/Client.aspx")
                    Case "pnlTabClientContact"
                        Call callJS("LnkBtnCliContact", "Client/ClientContact.aspx")
                    Case "pnlProject"
                        Call callJS("lnkProject", "Project/Project.aspx")
                    Case "pnlTabReports"
                        Call callJS("lnkReports", "ReportsNavigator.aspx")
                    Case "pnlTabChartofAccounts"
                        Call callJS("lnkChartofAccounts", "ChartofAccounts/ChartofAccounts.aspx")
                    Case "pnlTabVendor"
                        Call callJS("lnkVendor", "Vendor/Vendor.aspx")
                    ' Any other non-empty value, such as "pnlTabXyz", opens
                    ' Employee/Employee.aspx.
                    Case Else
                        Call callJS("lnkEmployee", "Employee/Employee.aspx")
                End Select
            End If
        End If
    End Sub

    Private Sub callJS(ByVal objID As String, ByVal url As String)
        Dim myScript As String = "<script language='javascript'>showListExplorerPages('" + objID + "','" + url + "');</script>"
        ' The type and key pair is fixed, so only one such script registers per request. A repeat
        ' call with the same key is ignored.
        Me.Page.ClientScript.RegisterStartupScript(GetType([Object]), "SelectTabScript", myScript)
    End Sub

#End Region

End Class
