' Runs the budget page's request start-up. It first checks that the session belongs to this
' browser and that the user holds budget permission, and it stops the response if either check
' fails. On first load it sets up the grids, buttons, combos, sort clauses, the selected budget
' and client-side handlers. On postback it acts on Session flags left by earlier requests, either
' opening a new estimate window or reselecting a newly created budget. Session and ViewState keys
' carry this state between requests.
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Math
Imports System.Data.OleDb
Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page


#Region "DropDown Events"
    ''******************************************* INITIALIZE COMPONENTS ***********************************************
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        ''CODEGEN: This method call is required by the Web Form Designer 
        ''Do not modify it using the code editor.
        InitializeComponent()

    End Sub

    ''******************************************** END OF INITIALIZE COMPONENTS ***************************************

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the request here, so nothing below runs for an expired or foreign
        ' session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_BUDGET") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' This runs on every request, postbacks included, so client scripts always see the user's
        ' decimal-place setting in the hidden field.
        txtDecPlaces.Value = Session("No_Decimals")
        ControlHoursChecker.gp_AddGlobalClientVar(Me.Page)
        If Not IsPostBack Then
            GridExpense.Visible = False
            gridService.Visible = True
            cmdCancel.Enabled = False
            lnkCancel.Enabled = False
            fp_BudgetSecurity(Session("gs_UserID").ToString())
            ' The assign button and link below are enabled from the same ViewState entry used in
            ' this call, so the call must come first.
            ControlHoursChecker.fp_GetSecurityForAssignModule(52, "BUDGET", Me.ViewState("AllowAssigntoProjects_Budget"))
            cmdAssign.Enabled = Me.ViewState("AllowAssigntoProjects_Budget")
            lnkAssign.Enabled = Me.ViewState("AllowAssigntoProjects_Budget")
            fp_FillCombos()
            ' The whole "ORDER BY field" clause is stored in Session. It uses the user's saved
            ' grid sort field, with ExpID for expenses and ActivityID for services as the defaults
            ' passed in.
            Session("fs_BudgExpOrderBy") = "ORDER BY " & ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGEXP_GRID_SORTFLD", "ExpID", True, Session("gs_UserID").ToUpper)
            Session("fs_BudgServOrderBy") = "ORDER BY " & ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "BUDGSERV_GRID_SORTFLD", "ActivityID", True, Session("gs_UserID").ToUpper)
            ' Combos and both sort clauses are set up before the budget details are selected.
            fp_SelectBudgetDetails()
            HideShowCombos()
            fp_BudgetCustomLabel()
            fp_JavascriptValadation()
            Session("BudgetMode") = "New Activity"
            ' The combos are refilled before the new ID from the query string is selected. An
            ' ASP.NET list throws when SelectedValue names an item that isn't in it.
            If Request.QueryString("NewBudgetIDCreatedFromEstimate") <> "" Then
                fp_FillCombos()
                ddBudgetId.SelectedValue = Request.QueryString("NewBudgetIDCreatedFromEstimate")
                fp_SelectBudgetDetails()
            End If
            HideControls("Hide Edit Panel", "Edit")
        Else
            ' The flag is set by an earlier request. The script closes the opener, if any, and
            ' opens the estimate page with the new ID. Clearing the flag afterwards makes this
            ' happen once.
            If Session("NewCreatdEstimateIDFrmBudget") <> "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Budget), "MyWin", "<script language=Javascript>try{window.opener.close();}catch(e){};var Nwnd= window.open('../Estimate/Estimate.aspx?NewEstimateIDCreatedFromBudget=" & Session("NewCreatdEstimateIDFrmBudget") & "&EstCalledFrm=Budget','CreateNewEstimateFromBudget','status=0,top=300,left=250,toolbar=0,height=600,scrollbars=1,resizable=1, width=900');Nwnd.focus(); </script>")
                Session("NewCreatdEstimateIDFrmBudget") = ""
            End If
            ' ChkApprovedOnly is unchecked before the combos are refilled and the new budget is
            ' selected. Any error is swallowed. If it happens before the flag is cleared, the flag
            ' stays set and the whole step runs again on the next postback.
            If Session("NewBudgetID") <> "" Then
                Try
                    ChkApprovedOnly.Checked = False
                    fp_FillCombos()
                    ddBudgetId.SelectedValue = Session("NewBudgetID")
                    fp_SelectBudgetDetails()
                    Session("NewBudgetID") = ""
                Catch ex As Exception
                End Try
            End If
        End If
        ' With no budgets in the list, every add control for activities and expenses is disabled.
        If ddBudgetId.Items.Count < 1 Then
            lnkAddNewAct.Enabled = False
            lnkAddNewExp.Enabled = False
            imgaddAct.Enabled = False
            imgaddExp.Enabled = False
        End If
        ' The hidden field "hid_f" set to "1" deletes the attached files of the budget whose ID is
        ' held in ViewState("budgIdSelItem").
        If Request.Form("hid_f") <> Nothing AndAlso Request.Form("hid_f") = "1" Then
            ControlHoursChecker.gp_DeleteAttachedFiles(Me.ViewState("budgIdSelItem"), "Budget", ControlHoursChecker.FileAttachmentEntryType.Budget)
        End If
    End Sub

    ''' <summary>
    ''' Fixed widths give dropdowns and textboxes the same size across browsers, as the original
    ''' comment says.
    ''' </summary>
    Private Sub fp_MacSettings()
        ''To Maintain Same Size of DropDown And Textbox for Mac and IE
        ddBudgetId.Style.Add("width", "190px")
        txtCreatedby.Style.Add("width", "185px")
        ddSFS.Style.Add("width", "190px")
        txtBudgetDesc.Style.Add("width", "200px")
        ddStatus.Style.Add("width", "200px")
        ddEFS.Style.Add("width", "200px")
        Label9.Style.Add("width", "134px")
        Label12.Style.Add("width", "134px")
        txtLabTotal.Style.Add("width", "96px")
        txtExpTotal.Style.Add("width", "96px")
        txtMiscAmt.Style.Add("width", "96px")
        txtTotal.Style.Add("width", "96px")
        lnkCreateEst.Style.Add("width", "38")
        ddEmpGroupId.Style.Add("width", "110px")
        txtact.Style.Add("width", "110px")
        ddAGID.Style.Add("width", "110px")
        txtDesc.Style.Add("width", "110px")
        txtDone.Style.Add("width", "110px")
        txtHrs.Style.Add("width", "110px")
        txtRate.Style.Add("width", "110px")
        txtMU.Style.Add("width", "110px")
        txtTax1.Style.Add("width", "110px")
        txtTax2.Style.Add("width", "110px")
        txtTax3.Style.Add("width", "110px")
        txtExp.Style.Add("width", "110px")
        ddXGID.Style.Add("width", "110px")
        txtUnit.Style.Add("width", "110px")
        txtCost.Style.Add("width", "110px")
    End Sub

    ''' <summary>
    ''' onblur handlers recompute the amount and total-cost fields. onkeypress handlers filter
    ''' keystrokes to numeric or alphanumeric input. This runs only on first load.
    ''' </summary>
    Private Sub fp_JavascriptValadation()
        txtHrs.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onblur", "javascript:amount()")
        txtRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        TxtCostRate.Attributes.Add("onblur", "javascript:amount()")
        TxtCostRate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtUnit.Attributes.Add("onblur", "javascript:totalcost()")
        txtUnit.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtCost.Attributes.Add("onblur", "javascript:totalcost()")
        txtCost.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtMU.Attributes.Add("onblur", "javascript:totalcost()")
        txtDone.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtBudgetDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtMiscAmt.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtBudget_ItemMemo.Attributes.Add("onblur", "javascript:CleanString(this)")
    End Sub

#End Region

End Class
End Namespace
