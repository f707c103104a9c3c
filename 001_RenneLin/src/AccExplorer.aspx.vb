' Guards against expired sessions by comparing the session ID stored under "ID" with the current
' one, writing a notice and ending the response when they differ. On first load it fills the
' version and company labels from session, then maps a non-empty tabname request value to a link
' id and page URL. It registers a startup script that calls the client function
' showAccExplorerPages, which opens that tab.
Partial Public Class AccExplorer
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Session("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write("<center><font face=Arial><b>Session has been expired<br>Please login again.")
            ' Response.End stops the request here, so nothing below runs for an expired session.
            Response.End()
        End If

        If IsPostBack = False Then
            lblVersion.Text = Session("ls_Version")
            lblCompany.Text = Session("gs_CoNameLoginInfo")
            ' Request searches the query string, form, cookies and server variables; a missing
            ' value compares equal to "" in VB, so no tab script is registered.
            If Request("tabname") <> "" Then
                Select Case Request("tabname")
                    Case "pnlVB"
                        Call callJS("lnkVB", "VendorBills/frmVendorBills.aspx")
                    Case "pnlRI"
                        Call callJS("lnkRI", "PurchaseOrder/ShowReceiveItems.aspx")
                    Case "pnlPO"
                        Call callJS("lnkPO", "PurchaseOrder/PurchaseOrder.aspx")
                    ' Any unrecognised non-empty tab name opens the chart of accounts.
                    Case Else
                        Call callJS("lnkCOA", "ChartofAccounts/ChartofAccounts.aspx")
                End Select
            End If
        End If
    End Sub

    Private Sub callJS(ByVal objID As String, ByVal url As String)

        Dim scr As String = "<script language='javascript'>" & _
                                "showAccExplorerPages('" & objID & "','" & url & "');" & _
                            "</script>"
        ' The fixed key and type allow one tab script per page; a second registration under the
        ' same key is ignored.
        Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", scr)
    End Sub
End Class
