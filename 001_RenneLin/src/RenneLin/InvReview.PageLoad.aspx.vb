' Sets up the invoice review page and saves its per-user display settings. On first load it checks
' the session, attaches client-side script handlers, restores settings, optionally retrieves
' invoices into the grid and sets default control states. On postback it only calls
' fp_keepListsAlive for four lookup lists. Both paths then rebuild the list-popup click handlers
' and finish with fp_ImplementSecurity, so permissions decide the final enabled state of the
' action controls. fp_SaveDisplaySettings flattens the filter controls into one comma-separated
' string through ff_GetSettingsPattern.
#Region " Imports "
Imports System.Data.OleDb
Imports System.Web.UI.WebControls
#End Region

Namespace RenneLin
Partial Public Class InvReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Builds one comma-separated value in a fixed field order and writes it under
    ''' IR_DisplaySettings for the current user. The order is the format, so inserting or moving a
    ''' field shifts every later position. Any exception inside the Try is discarded, so a failed
    ''' save leaves no trace.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        ' This runs before the Try, so a missing user ID in session raises out of the method
        ' instead of being swallowed.
        Dim sUserID As String = Session("gs_UserID").ToUpper
        Dim cn As OleDbConnection
        Dim sValue As String

        Try
            sValue = ff_GetSettingsPattern(chkInv, lbInvNo)
            sValue = sValue & "," & ff_GetSettingsPattern(chkProj, lstMatch)
            sValue = sValue & "," & ff_GetSettingsPattern(chkClient, lbClient)
            sValue = sValue & "," & ff_GetSettingsPattern(chkCG, lbCG)
            sValue = sValue & "," & ff_GetSettingsPattern(chkPG, lbPG)
            sValue = sValue & "," & ff_GetSettingsPattern(chkPM, lbPM)

            sValue = sValue & "," & Me.ddFromDay.SelectedIndex
            sValue = sValue & "," & Me.ddFromMonth.SelectedIndex
            sValue = sValue & "," & Me.ddFromYear.SelectedIndex
            sValue = sValue & "," & Me.ddToDay.SelectedIndex
            sValue = sValue & "," & Me.ddToMonth.SelectedIndex
            sValue = sValue & "," & Me.ddToYear.SelectedIndex
            ' CInt of a Boolean gives -1 for True and 0 for False, so each checkbox flag is stored
            ' as "-1" or "0".
            sValue = sValue & "," & CInt(Me.chkISC.Checked)
            sValue = sValue & "," & CInt(Me.chkISO.Checked)
            sValue = sValue & "," & CInt(Me.chkUnprinted.Checked)
            sValue = sValue & "," & CInt(Me.chkPrinted.Checked)
            sValue = sValue & "," & CInt(Me.chkDraftInv.Checked)
            sValue = sValue & "," & Me.ddRows.SelectedIndex
            sValue = sValue & "," & CInt(Me.chkFilters.Checked)
            sValue = sValue & "," & Me.ddLFDay.SelectedIndex
            sValue = sValue & "," & Me.ddLFMonth.SelectedIndex
            sValue = sValue & "," & Me.ddLFYear.SelectedIndex
            sValue = sValue & "," & CInt(Me.chkLateFee.Checked)

            sValue = sValue & "," & ff_GetSettingsPattern(chkPM, lbPM)

            cn = Session("cnGlobal")
            gf_WriteSettings(cn, "IR_DisplaySettings", sValue, True, sUserID)
        Catch
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns the checkbox flag, a comma, then the selected item indexes joined by pipes. For
    ''' example, a checked box with items 0 and 2 selected becomes "-1,0|2|" and is trimmed to
    ''' "-1,0|2". With no selection the result is "0,N" whatever the checkbox state. The loop
    ''' counter is Int16, so a list longer than 32767 items would overflow.
    ''' </summary>
    Private Function ff_GetSettingsPattern(ByRef chk As CheckBox, ByRef lstBox As ListBox) As String
        Dim sPattern As String
        Dim bSeparate As Boolean = False
        ' The Integer -1 or 0 is implicitly converted to its string form here.
        sPattern = CInt(chk.Checked)

        For i As Int16 = 0 To lstBox.Items.Count - 1
            If lstBox.Items(i).Selected Then
                ' The comma is written only before the first index, separating the flag from the
                ' index list.
                If bSeparate = False Then
                    sPattern = sPattern & ","
                End If
                sPattern = sPattern & i.ToString & "|"
                bSeparate = True
            End If
        Next

        If bSeparate = True Then
            ' Drops the trailing pipe left by the last appended index.
            ff_GetSettingsPattern = sPattern.Substring(0, sPattern.Length - 1)
        Else
            ff_GetSettingsPattern = "0,N"
        End If
    End Function

    ''' <summary>
    ''' Copies three per-user sort-field settings from gf_GetSettings into session keys, passing
    ''' EmployeeID, ProjectID and ClientID as the third argument.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        Dim sUserID As String = UCase(Session("gs_UserID"))

        Session("IR_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "IR_EMP_SORTFLD", "EmployeeID", True, sUserID)
        Session("IR_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "IR_PROJ_SORTFLD", "ProjectID", True, sUserID)
        Session("IR_ClientListSortField") = gf_GetSettings(Session("cnGlobal"), "IR_CLIENT_SORTFLD", "ClientID", True, sUserID)
    End Sub

    ''' <summary>
    ''' Without update rights, every update action is disabled. With them, each action follows its
    ''' own permission. The assignments after the If run in both cases, so printing, late-fee
    ''' creation and mark-printed end up following their own session flags. The AllowToBill_BR
    ''' values set in the Else branch are then replaced by AllowToPostInvoices_IR.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        ' A missing session value compares equal to False under late binding, so that case also
        ' disables the update actions.
        If Session("AllowUpdate_IR") = False Then
            Me.cmdUpdateInvNo.Enabled = False
            Me.lnkUpdateInvNo.Enabled = False
            Me.cmdMarkPrinted.Enabled = False
            Me.lnkMarkPrinted.Enabled = False
            Me.cmdMemo.Enabled = False
            Me.lnkMemo.Enabled = False
            Me.cmdReverse.Enabled = False
            Me.lnkReverse.Enabled = False
            Me.lnkCalLateFee.Enabled = False
        Else
            Me.cmdUpdateInvNo.Enabled = Session("AllowChangeInvNum_IR")
            Me.lnkUpdateInvNo.Enabled = Session("AllowChangeInvNum_IR")
            Me.cmdMarkPrinted.Enabled = Session("AllowToBill_BR")
            Me.lnkMarkPrinted.Enabled = Session("AllowToBill_BR")
            Me.cmdMemo.Enabled = Session("AllowEditMemo_IR")
            Me.lnkMemo.Enabled = Session("AllowEditMemo_IR")
            Me.cmdReverse.Enabled = Session("AllowtoReverseInvs_IR")
            Me.lnkReverse.Enabled = Session("AllowtoReverseInvs_IR")
        End If

        Me.cmdPrint.Enabled = Session("AllowtoPrintPrevInvs_IR")
        Me.lnkPrint.Enabled = Session("AllowtoPrintPrevInvs_IR")
        Me.lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
        Me.lnkMarkPrinted.Enabled = Session("AllowToPostInvoices_IR")
        Me.cmdMarkPrinted.Enabled = Session("AllowToPostInvoices_IR")
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session ID that differs from the one stored at login ends the request. Response.End
        ' stops processing, so nothing below runs and only the expiry message is sent.
        If Session("ID") <> Me.Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Me.Page)
        ' Control attributes set here are kept in view state, so they are added only once and
        ' survive postbacks.
        If Not Page.IsPostBack Then
            fp_GetIRSecurity(Session("gs_UserID").ToString)
            lblCompany.Text = Session("gs_CoName")
            Session("ReturnURL") = "Billing/InvReview.aspx"
            Session("IsDraft") = False
            ' Each date triple gets today, next and previous links that drive the same three
            ' dropdowns through ChangeDate2.
            lnkFromToday.Attributes.Add("href", "javascript:ChangeDate2('ddFromDay','ddFromMonth','ddFromYear','today')")
            lnkFromNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddFromDay','ddFromMonth','ddFromYear','next')")
            lnkFromPrevDay.Attributes.Add("href", "javascript:ChangeDate2('ddFromDay','ddFromMonth','ddFromYear','previous')")
            lnkToToday.Attributes.Add("href", "javascript:ChangeDate2('ddToDay','ddToMonth','ddToYear','today')")
            lnkToNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddToDay','ddToMonth','ddToYear','next')")
            lnkToPrevDay.Attributes.Add("href", "javascript:ChangeDate2('ddToDay','ddToMonth','ddToYear','previous')")
            lnkLFToday.Attributes.Add("href", "javascript:ChangeDate2('ddLFDay','ddLFMonth','ddLFYear','today')")
            lnkLFNextDay.Attributes.Add("href", "javascript:ChangeDate2('ddLFDay','ddLFMonth','ddLFYear','next')")
            lnkLFPrevDay.Attributes.Add("href", "javascript:ChangeDate2('ddLFDay','ddLFMonth','ddLFYear','previous')")
            Me.lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_payments/invoice_review.htm',false)")
            Me.ddFromDay.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
            Me.ddFromMonth.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
            Me.ddFromYear.Attributes.Add("onchange", "javascript:validateDates2('ddFromDay','ddFromMonth','ddFromYear')")
            Me.ddToDay.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
            Me.ddToMonth.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
            Me.ddToYear.Attributes.Add("onchange", "javascript:validateDates2('ddToDay','ddToMonth','ddToYear')")
            Me.ddLFDay.Attributes.Add("onchange", "javascript:validateDates2('ddLFDay','ddLFMonth','ddLFYear')")
            Me.ddLFMonth.Attributes.Add("onchange", "javascript:validateDates2('ddLFDay','ddLFMonth','ddLFYear')")
            Me.ddLFYear.Attributes.Add("onchange", "javascript:validateDates2('ddLFDay','ddLFMonth','ddLFYear')")
            Me.lstproj.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            Me.lstproj.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            Me.lstemp.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            Me.lstemp.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            Me.lstclient.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            Me.lstclient.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            'If BillingReversal module is disabled, don't display voiding
            Dim bEnabled As Boolean = gf_GetSettings(Session("cnGlobal"), "FRMINVREV_VOIDINVOICES", "0", False, "")
            ' When the void setting is on, only the labels and tooltips of the reverse action
            ' change to Void; the controls stay the same.
            If bEnabled = True Then
                lnkReverse.Text = "Void"
                lnkReverse.ToolTip = "Void Selected Invoice"
                cmdReverse.ToolTip = "Void Selected Invoice"
            End If
            ' Clears any earlier sort choice so the first grid sort starts from descending order.
            Session("IR_LastSortField") = ""
            Session("IR_LastSortOrder") = "DESC"
            'Set Client-side sizes
            fp_SetControlSizes()
            'Create Invoice grid table and get last settings
            fp_CreateGridTable()
            ' fp_GetOtherSettings and fp_GetLastUserInfo run after fp_CreateGridTable and before
            ' the page size is read, so ddRows is taken after both settings calls.
            fp_GetOtherSettings()
            fp_GetLastUserInfo()
            'Enable/Disable DraftInv Checkbox based on system settings
            fp_ToggleDraftInv()
            gridIR.PageSize = CInt(ddRows.SelectedValue)
            ' A ShowSubmitted request preloads the invoice number filter. In the draft case only
            ' the draft box is ticked; otherwise the invoice filter is ticked, and a number
            ' containing "LF-" also ticks the late-fee box.
            If Session("ShowSubmitted") = True Then
                If Session("ShowDraftOnly") = True Then
                    If Session("ShowDraftOnly") = True Then
                        chkDraftInv.Checked = True
                        txtInvNo.Text = Session("ShowSubmittedInvNum")
                    End If
                ElseIf Session("ShowSubmittedInvNum").ToString.Length > 0 Then
                    chkInv.Checked = True
                    txtInvNo.Text = Session("ShowSubmittedInvNum")
                    If Session("ShowSubmittedInvNum").ToString.Contains("LF-") Then
                        chkShowLateFeeInv.Checked = True
                    End If
                    'Check Draft Checkbox if needed:
                    If Session("ShowDraftOnly") = True Then
                        chkDraftInv.Checked = True
                    End If
                End If
                Session("ApprovedBy") = " (ApprovedBy='" & Session("gs_UserID") & "') "
                ' Clearing the flag makes the draft-only preselection apply to this load only.
                Session("ShowDraftOnly") = False
            End If
            'Set Default InvoiceNames
            gp_GetDefaultInvoiceNames()
            'Retrieve invoices if necessary and bind to grid
            If chkInv.Checked = True Or chkProj.Checked = True Or chkClient.Checked = True Then
                fp_RetrieveInvoices(False)
            End If
            fp_ImplementCustomLabels()
            'Only fill the gridcolumn with values for the invoiceNumber
            fp_FillInvNoGridColumn()
            fp_ApplyColorCode()
            txtProj.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lstMatch',event)")
            txtPM.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbPM',event)")
            txtClient.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbClient',event)")
            txtInvNo.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbInvNo',event)")
            txtPG.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbPG',event)")
            txtCG.Attributes.Add("onkeyup", "javascript:GetItemsIR(this,'lbCG',event)")
            ' The late-fee date is set to today after the settings calls, so any late-fee date
            ' those calls selected is replaced by today.
            ddLFMonth.SelectedValue = Today.Month
            ddLFDay.SelectedValue = Today.Day
            ddLFYear.SelectedValue = Today.Year
            ' The suggestion lists start hidden, and the onkeyup handlers above call GetItemsIR
            ' with each list as the user types.
            lbPM.Style("visibility") = "hidden"
            lbCG.Style("visibility") = "hidden"
            lbPG.Style("visibility") = "hidden"
            lbInvNo.Style("visibility") = "hidden"
            lstMatch.Style("visibility") = "hidden"
            lbClient.Style("visibility") = "hidden"
            'Hide additional not bound columns until we fill them
            gridIR.Columns(11).Visible = False
            gridIR.Columns(12).Visible = False
            gridIR.Columns(13).Visible = False
            gridIR.Columns(14).Visible = False
            gridIR.Columns(15).Visible = False
            gridIR.Columns(16).Visible = False
            gp_SetDDmonthDDdayLocation(Me.ddFromMonth, Me.ddFromDay)
            gp_SetDDmonthDDdayLocation(Me.ddToMonth, Me.ddToDay)
            gp_SetDDmonthDDdayLocation(Me.ddLFMonth, Me.ddLFDay)
            'Display Login Message if exists
            gp_MessageAlert(0, Me.Page, False)
        Else
            ' On postback only fp_keepListsAlive runs for these four lists. lbCG and lbPG are not
            ' passed to it.
            fp_keepListsAlive("lstMatch")
            fp_keepListsAlive("lbPM")
            fp_keepListsAlive("lbClient")
            fp_keepListsAlive("lbInvNo")
        End If

        ' These handlers are rebuilt on every request because the popup URL embeds the current
        ' chkFilters state as True or False.
        lstemp.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtPM&flts=" & chkFilters.Checked & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        lstproj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&CRul=True&reqtextbxName=txtProj&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giIR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        lstclient.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&CRul=True&reqtextbxName=txtClient&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giIR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        gp_SetColumnChooserSettings(Me.gridIR, Session, "IR")
        ' Runs last so the permission checks decide the final enabled state of the action controls
        ' on every request.
        fp_ImplementSecurity()
    End Sub

End Class
End Namespace
