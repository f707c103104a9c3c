' Builds an accounting navigator page whose four image buttons open tabbed pages through client
' script and swap to glow images on hover. On every load it first compares the stored session ID
' with the current one, and if they differ it writes an expiry message and ends the response. Only
' on the first request does it fill the labels from session values, attach the client handlers and
' then apply per-module security.
Imports System.Web.UI
Public Class AccNavigator
    Inherits System.Web.UI.Page
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        ' A missing or stale Session("ID") fails this test, and Response.End stops the rest of the
        ' page from rendering.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SessionExpireMessageRoot)
            Response.End()
        End If
        If Not IsPostBack Then
            lblPO.Text = Session("PurchaseOrder_CustomLabel")
            lblVB.Text = Session("VNDRCustonLabel") & " Bills"
            ' Each OpenTabbedPage call passes the target page, a page identifier and the panel
            ' name to show.
            imgPO.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','PurchaseOrder','pnlPO')")
            imgRI.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','ShowReceiveItems','pnlRI')")
            imgVB.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','frmVendorBills','pnlVB')")
            imgChartofAccounts.Attributes.Add("onclick", "javascript:OpenTabbedPage('AccExplorer.aspx','ChartofAccounts','pnlTabChartofAccounts')")

            ' The same btn_onmouseover function serves both events, and only the image path
            ' differs between the glow and normal images.
            imgVB.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/VendorBill_75x75_Glow.jpg')")
            imgVB.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/VendorBill_75x75.jpg')")

            imgPO.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/PO_75x75_Glow.jpg')")
            imgPO.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/PO_75x75.jpg')")

            imgRI.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/RI_75x75_Glow.jpg')")
            imgRI.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/RI_75x75.jpg')")

            imgChartofAccounts.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'images/Navigator/ChartofAccounts_75x75_Glow.jpg')")
            imgChartofAccounts.Attributes.Add("onmouseout", "javascript:btn_onmouseover(this,'images/Navigator/ChartofAccounts_75x75.jpg')")

            fp_ImplementMainSecurity()

        End If
    End Sub
    ''' <summary>
    ''' Each icon and its label are enabled from the same session flag, so a module's image and
    ''' caption always agree.
    ''' </summary>
    Private Sub fp_ImplementMainSecurity()
        If Session("gb_SecurityOn") = False Then
            Exit Sub
        End If

        imgChartofAccounts.Enabled = Session("MainSecurity_CHARTOFACCOUNTS")
        lblChartofAccounts.Enabled = Session("MainSecurity_CHARTOFACCOUNTS")

        imgPO.Enabled = Session("MainSecurity_PurchaseOrder")
        lblPO.Enabled = Session("MainSecurity_PurchaseOrder")

        imgRI.Enabled = Session("MainSecurity_ReceiveItems")
        lblRI.Enabled = Session("MainSecurity_ReceiveItems")

        imgVB.Enabled = Session("MainSecurity_VendorBill")
        lblVB.Enabled = Session("MainSecurity_VendorBill")

    End Sub
End Class
