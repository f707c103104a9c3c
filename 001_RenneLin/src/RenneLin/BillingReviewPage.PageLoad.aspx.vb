
Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID does not match the current session ID gets the expiry message,
        ' and Response.End stops the page there.
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' Both ceilings are read on every request, postbacks included. Val turns a non-numeric
        ' setting into 0.
        decMSTCeil = Val(gf_GetSettings(Session("cnGlobal"), "MSTCEILING", "0", False, ""))
        decMETCeil = Val(gf_GetSettings(Session("cnGlobal"), "METCEILING", "0", False, ""))
        If Not Page.IsPostBack Then
            'The batch of time and expense entries this session locks for billing
            If Session("BR_SessionGUID") Is Nothing Then Session("BR_SessionGUID") = System.Guid.NewGuid()
            fp_GetBRSecurity(Session("gs_UserID").ToString)
            ViewState("GSMinimumBillAmount") = gf_GetSettings(Session("cnGlobal"), "FRMBILLREV_MINAMT", "0", False, "")
            subInitiliazeForm()
            fp_GetLastUserInfo()
            fp_FillFromToAjaxText()
        ElseIf Request.Form("hid_f") = "1" AndAlso ViewState("MarkProjectsCompleted") & "" <> "" Then
            'The user confirmed marking the projects billed 100% as Completed
            For Each ls_ProjID As String In Split(ViewState("MarkProjectsCompleted").ToString.TrimEnd(","c), ",")
                ' Each list item is quoted, as in 'A', so Substring drops the first and last
                ' characters to get the bare ID. The trailing comma is trimmed first so no empty
                ' item reaches Substring.
                Dim lcmd As New OleDbCommand("UPDATE Project SET ProjectStatus = 'Completed' WHERE ProjectID = ?", Session("cnGlobal"))
                lcmd.Parameters.AddWithValue("?", ls_ProjID.Substring(1, ls_ProjID.Length - 2))
                lcmd.ExecuteNonQuery()
            Next
            ' Clearing the list stops a later postback with hid_f set to "1" from repeating these
            ' updates.
            ViewState("MarkProjectsCompleted") = ""
        End If
        fp_FillDateTextBox()
    End Sub

    Private Sub fp_InitializeDataAdapter()
        ' This WHERE clause matches no rows, so the fill loads only the table's columns, ready for
        ' new transaction rows.
        f_cmdTranSel = New OleDbCommand("SELECT * FROM TransactionTable WHERE TransactionID IS NULL", Session("cnGlobal"))
        f_daTransaction = New OleDbDataAdapter(f_cmdTranSel)
        ' The builder gives the adapter the insert and update commands that later calls to
        ' f_daTransaction.Update rely on.
        Dim lcb As New OleDbCommandBuilder(f_daTransaction)
        f_daTransaction.Fill(f_dsTransaction, "Transaction")
    End Sub

    Private Sub fp_ReFillArrarys()
        'The arrays last one request: read the bills of the grid's projects again, then take what the user changed in the grid
        Dim ls_Filter As String = ""
        ' Grid rows are keyed by decoded project ID. A duplicate ID keeps the last grid row.
        Dim lrows As New Dictionary(Of String, GridViewRow)
        For Each lrow As GridViewRow In gridBR.Rows
            Dim ls_ID As String = HttpUtility.HtmlDecode(gp_GetCellText(lrow, "ProjectID"))
            lrows(ls_ID) = lrow
            ' Single quotes are doubled so each ID stays a valid string literal inside the IN
            ' list.
            ls_Filter &= ",'" & Replace(ls_ID, "'", "''") & "'"
        Next
        ' With an empty grid the arrays are left as they were.
        If ls_Filter = "" Then Exit Sub
        ls_Filter = " (Project.ProjectID IN (" & ls_Filter.Substring(1) & ")) "
        ' The structure is rebuilt first, and then the next three calls fill the parallel arrays
        ' and fi_Rows from the filter.
        fp_CreateDataStructure()
        fp_GetProjSettings(ls_Filter)
        fp_RetrieveBills(ls_Filter)
        fp_AddRecurringProjects(ls_Filter)
        ' Projects missing from the grid keep the values just read. For grid rows, the user's
        ' entries replace them, and each checkbox becomes "-1" or "0".
        For li As Integer = 0 To fi_Rows - 1
            If lrows.ContainsKey(fs_ProjID(li)) Then
                Dim lrow As GridViewRow = lrows(fs_ProjID(li))
                fs_Bill(li) = IIf(CType(lrow.FindControl("chkBill"), CheckBox).Checked, "-1", "0")
                fs_Joint(li) = IIf(CType(lrow.FindControl("chkJoint"), CheckBox).Checked, "-1", "0")
                fs_AmtNextDue(li) = CDec(CType(lrow.FindControl("txtAmtNextDue"), TextBox).Text)
                fs_Retainer(li) = CDec(CType(lrow.FindControl("txtRetainer"), TextBox).Text)
                fs_Discount(li) = CDec(CType(lrow.FindControl("txtDiscount"), TextBox).Text)
                fs_PercentComplete(li) = gf_ConvertUSNumToGlobalDecimal(CType(lrow.FindControl("txtPercentComplete"), TextBox).Text)
                fs_InvDate(li) = CType(lrow.FindControl("txtInvDate"), TextBox).Text
                fs_ServiceAmt(li) = CDec(gp_GetCellText(lrow, "ServiceAmt"))
                fs_ServiceTaxAmt(li) = CDec(gp_GetCellText(lrow, "ServiceTaxAmt"))
                fs_MainServiceTaxAmt(li) = CDec(gp_GetCellText(lrow, "MainServiceTaxAmt"))
                fs_MainExpenseTaxAmt(li) = CDec(gp_GetCellText(lrow, "MainExpenseTaxAmt"))
                fs_RetainageAmt(li) = CDec(gp_GetCellText(lrow, "RetainageAmt"))
            End If
        Next
        ' The grid is rebound to the reloaded data.
        gridBR.DataSource = f_dtBillingReview
        gridBR.DataBind()
    End Sub

End Class
End Namespace
