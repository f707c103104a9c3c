Option Strict Off

Imports System.Data.DataTable
Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Wires the page's client-side behaviour: help and date links, key filters, blur postbacks
    ''' that drive recalculation, a one-time confirm on the time/expense refresh, the project list
    ''' popup and the project journal links. What it attaches depends on the current total, the
    ''' chosen previous invoice, chkFilters and the project box.
    ''' </summary>
    Private Sub fp_AddControlAttributes()

        'Help
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/billing_and_payments/manual_invoice.htm',false)")

        'Date Buttons
        lnkdtToday.Attributes.Add("href", "javascript:ChangeDate2('ddday','ddMonth','ddYear','today')")
        ' Each date link passes the day, month and year list IDs, then 'today', 'next' or
        ' 'previous'.
        lnkdtNext.Attributes.Add("href", "javascript:ChangeDate2('ddday','ddMonth','ddYear','next')")
        lnkdtPrev.Attributes.Add("href", "javascript:ChangeDate2('ddday','ddMonth','ddYear','previous')")
        lnkTEFromToday.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom','today')")
        lnkTEFromNext.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom','next')")
        lnkTEFromPrev.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayFrom','ddTEMonthFrom','ddTEYearFrom','previous')")
        lnkTEToToday.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayTo','ddTEMonthTo','ddTEYearTo','today')")
        lnkTEToNext.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayTo','ddTEMonthTo','ddTEYearTo','next')")
        lnkTEToPrev.Attributes.Add("href", "javascript:ChangeDate2('ddTEDayTo','ddTEMonthTo','ddTEYearTo','previous')")

        'Check onkeypress
        lblClient.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        mskDisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskMisc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskPaidToday.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        mskRetainer.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtInv.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        ' The name passed to GetItems is the same as the session key of the cached project table;
        ' autocomplete is turned off and blur hides lstMatch.
        txtProjectID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'MInvdtProject',true)")
        txtProjectID.Attributes.Add("autocomplete", "off")
        txtProjectID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProjectID')")
        imgListProjectID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListProjectID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        'Check onblur
        mskMisc.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Misc','');")
        ' Like the Misc handler, each blur handler posts back with a target that starts
        ' "calTotalAmt_", which Page_Load matches with Like "calTotalAmt_*". A new target must
        ' keep that prefix to reach fp_RecalcAmountDue.
        mskDisc.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Disc','');")
        mskRetainer.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Retainer','');")
        mskPaidToday.Attributes.Add("onblur", "__doPostBack('calTotalAmt_PaidToday','');")
        txtRetainage.Attributes.Add("onblur", "__doPostBack('calTotalAmt_Retainage','');")

        'TE Refresh
        Dim WarningMsg As String
        WarningMsg = ""
        ' If CDbl cannot read lblTotal.Text, the exception is swallowed and the refresh controls
        ' keep whatever attributes they had.
        Try
            Dim i_IsBalanced As Integer
            ' i_IsBalanced is 1 only for a positive total: 250 gives 1, while an empty box or 0
            ' gives 0.
            If lblTotal.Text = "" OrElse CDbl(lblTotal.Text) <= 0 Then
                i_IsBalanced = 0
            Else
                i_IsBalanced = 1
            End If

            ' Integer And Boolean is bitwise here: 1 And True (-1) is 1, which counts as True, and
            ' 0 And anything is 0. So the confirm is attached only for a positive total, with no
            ' warning shown yet and no previous invoice chosen.
            If i_IsBalanced And Me.fb_WarningDisplayed = False And ddPrevInvoice.Text.Trim = "" Then

                ' The "\n" stays literal in VB and becomes a line break only inside the JavaScript
                ' confirm string. The text sits in single quotes, so it must contain no
                ' apostrophe.
                WarningMsg = "Creating a Manual Invoice from Time and Expense data will\n"
                WarningMsg &= "delete the contents of this invoice and fill it with matching "
                WarningMsg &= "time and expense data.\n"
                WarningMsg &= "Are you sure you want to do that?"
                ' While this flag stays True, later calls take the Else branch and remove the
                ' onclick confirm.
                Me.fb_WarningDisplayed = True
                'Separated the Refresh from cmd and lnk Refresh
                cmdRefreshTE.Attributes.Add("onclick", "return confirm('" & WarningMsg & "')")
                lnkRefreshTE.Attributes.Add("onclick", "return confirm('" & WarningMsg & "')")
            Else
                'Separated the Refresh from cmd and lnk Refresh
                cmdRefreshTE.Attributes.Remove("onclick")
                lnkRefreshTE.Attributes.Remove("onclick")
                ' A chosen previous invoice locks the page through DisableManualInvoice(False).
                If ddPrevInvoice.Text.Trim <> "" Then
                    DisableManualInvoice(False)
                End If
            End If
        Catch Ex As Exception
        End Try
        memoTimeStamp.Attributes.Add("onclick", "javascript:insertTimeStamp('txtMemo','" & Session("ShortDateTimePattern") & "')")
        ' The list popup sets Hidden2 to 1. When focus returns to the project box, the page then
        ' posts back with txtProjectID as the event target.
        txtProjectID.Attributes.Add("onfocus", "if( document.getElementById('Hidden2').value==1) __doPostBack('txtProjectID','');")
        ' The two branches differ only in flts=True or False, taken from chkFilters. Both pass the
        ' session's SkipEmployeeControl flag to the list page.
        If chkFilters.Checked = True Then
            imgListProjectID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&flts=True&MIProjStat=True&status=False&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
        Else
            imgListProjectID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjectID&flts=False&MIProjStat=True&status=False&SkipEmployeeControl=" & Session("giBR_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")
        End If

        ' Journal links are built only when a project is entered. An invoice without a number uses
        ' the link ID "ManInv{}", the same ID that fp_NewMInvoice and DisableManualInvoice delete
        ' journal entries by.
        If txtProjectID.Text <> "" Then
            Dim InvNum As String
            If txtInv.Text.Trim = "" Then
                InvNum = "ManInv{}"
            Else
                InvNum = txtInv.Text.Trim
            End If
            ' The button's script ends with return false, so it opens the journal window without
            ' posting back. The link does the same through its href.
            cmdProjJournal.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & fs_UrlQueryValue(txtProjectID.Text) & "&jLinkID=" & fs_UrlQueryValue(InvNum) & "&JType=5','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();return false;")
            lnkProjJournal.Attributes.Add("href", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & fs_UrlQueryValue(txtProjectID.Text) & "&jLinkID=" & fs_UrlQueryValue(InvNum) & "&JType=5','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();")
        End If

    End Sub

    ''' <summary>
    ''' The URL sits inside a single-quoted JavaScript string. UrlEncode handles the query
    ''' characters and leaves the apostrophe, so it is replaced by hand: "O'Neil 1" becomes
    ''' "O%27Neil+1".
    ''' </summary>
    Private Shared Function fs_UrlQueryValue(ByVal value As String) As String
        Return System.Web.HttpUtility.UrlEncode(value).Replace("'", "%27")
    End Function

    ''' <summary>
    ''' Edit mode is turned off in ViewState before the reset, and focus goes to the project box for
    ''' the new invoice.
    ''' </summary>
    Protected Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        Me.ViewState("EditModeMI") = False
        fp_NewMInvoice()
        txtProjectID.Focus()
    End Sub

    ''' <summary>
    ''' Loads a saved manual invoice into the page. It reads the header and detail rows of all
    ''' manual invoices, keeps this transaction's lines in line-number order, and rebuilds the
    ''' parallel lists and grid rows. A second read of the header row fills the page fields and
    ''' client block. Any exception is rethrown to the caller.
    ''' </summary>
    Private Sub fp_GetOldInv(ByVal TransactionID As Guid)
        Dim MIMasterTable As New DataTable("Trans")
        Dim cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand
        Dim oRd As OleDb.OleDbDataReader = Nothing
        Try
            '---------------------------
            'Fill tableview with current
            '---------------------------
            Dim CurTransactionID As Guid = TransactionID
            Dim qsTrans As String
            qsTrans = "SELECT TransactionTable.TransactionID, TransactionTable.TransactionInvNum, "
            qsTrans = qsTrans & "TransactionTable.InvoiceDate, TransactionTable.ProjectID,TransactionTable.TransactionManInv, "
            qsTrans = qsTrans & "TransactionTable.TransactionManInvMiscAmt, TransactionTable.TransactionManInvPaidToday, "
            qsTrans = qsTrans & "TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionInvDiscount, ManInvDetail.ManInvDetailDesc, "
            qsTrans = qsTrans & "ManInvDetail.ManInvDetailAmt, ManInvDetail.PercentComplete, ManInvDetail.ManInvDetailTaxPerc, "
            qsTrans = qsTrans & "ManInvDetail.ManInvDetailTaxAmt, ManInvDetail.ManInvDetailTot, ManInvDetail.ManInvItemID, ManInvDetail.ManInvItemType,ItemUnits,ItemRate,"
            qsTrans = qsTrans & "TransactionTable.FixedFee,TransactionTable.MainserviceTaxamt,TransactionTable.MainexpenseTaxamt, "
            qsTrans = qsTrans & "TransactionTable.ServiceAmt, TransactionTable.ServiceTaxAmt, TransactionTable.ExpAmt, TransactionTable.ExpTaxAmt, "
            qsTrans = qsTrans & "ManInvDetail.ExpFlag, ManInvDetail.ManInvLineNum, TransactionTable.TransactionMemo "
            qsTrans = qsTrans & "FROM TransactionTable INNER JOIN ManInvDetail ON TransactionTable.TransactionID = ManInvDetail.TransactionID "
            ' Only headers with TransactionManInv = -1 are read here, while fp_FillInvCombo also
            ' lists 1. A header stored as 1 therefore appears in the list but gives no lines here.
            qsTrans = qsTrans & "WHERE (TransactionTable.TransactionManInv= -1) ;"

            With cmd
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                .CommandText = qsTrans
            End With
            MIMasterTable.Clear()
            MIMasterTable.Load(cmd.ExecuteReader)
            ' Sorting by ManInvLineNum makes list index i the line's position, and ArrayNum stores
            ' that index in the grid row.
            Dim CurTransRows() As DataRow = MIMasterTable.Select("TransactionID = '" & CurTransactionID.ToString & "'", "ManInvLineNum ASC")
            If CurTransRows.Length > 0 Then
                ' An invoice dated on or before the closing date raises an alert and locks the
                ' page, but it still loads. For example, a closing date and invoice date both of
                ' 31 March lock it. The check is skipped when either date is blank.
                If CurTransRows(0)("InvoiceDate").ToString <> "" Then
                    If Session("gs_ClosingDate").ToString.Trim <> "" Then
                        If CDate(CurTransRows(0)("InvoiceDate").ToString) <= CDate(Session("gs_ClosingDate")) Then
                            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "AlertMsg", "<script language=Javascript> alert('Invoice with date prior to the closing date cannot be updated.')</script>")
                            DisableManualInvoice(False)
                        End If
                    End If
                End If

            End If
            ' Passing False clears the time/expense flags and counters as well, the same as
            ' calling with no argument.
            fp_ResetGlobalVariables(False)

            myTable = Session("MInvmyTable") 'used to set myTable = new datatable this caused amount total to be wrong
            myTable.Clear()

            For i As Integer = 0 To CurTransRows.Length - 1

                Dim CurItemRow As DataRow = CurTransRows(i)

                ' fp_AddListEntry appends one slot to every parallel list, so index i exists in
                ' each list before it is assigned.
                Call fp_AddListEntry() 'add field to Array

                fs_MIDescription(i) = CurItemRow("ManInvDetailDesc") & ""
                fs_ItemID(i) = CurItemRow("ManInvItemID") & ""
                fs_ItemType(i) = CurItemRow("ManInvItemType") & ""
                InvoiceAmounts(i) = CurItemRow("ManInvDetailAmt") & ""
                ' A null tax rate, tax amount or total becomes CDbl(""), which throws. The outer
                ' Catch then rethrows it, so each line needs these values.
                InvoiceTaxRates(i) = CDbl(CurItemRow("ManInvDetailTaxPerc") & "")
                InvoiceTaxAmounts(i) = CDbl(CurItemRow("ManInvDetailTaxAmt") & "")
                InvoiceTotals(i) = CDbl(CurItemRow("ManInvDetailTot") & "")
                If Not IsDBNull(CurItemRow("ItemUnits")) Then
                    fd_Units(i) = CDbl(CurItemRow("ItemUnits") & "")
                Else
                    fd_Units(i) = 1
                End If
                If Not IsDBNull(CurItemRow("ItemRate")) Then
                    fd_Rate(i) = CDbl(CurItemRow("ItemRate") & "")
                Else
                    fd_Rate(i) = 0
                End If
                ' With a percent complete, the billed part is amount times percent / 100: an
                ' amount of 2,000 at 40 gives 800. Without one, the whole amount counts, or 0 for
                ' an empty amount.
                If (CurItemRow("PercentComplete") & "") <> "" Then
                    fs_PercentComplete(i) = CDbl(CurItemRow("PercentComplete") & "")
                    fd_MIPercentCompleteToTal(i) = CDbl(InvoiceAmounts(i)) * (CDbl(fs_PercentComplete(i)) / 100)
                Else
                    fs_PercentComplete(i) = ""
                    If (CStr(InvoiceAmounts(i)) & "") <> "" Then
                        fd_MIPercentCompleteToTal(i) = CDbl(InvoiceAmounts(i))
                    Else
                        fd_MIPercentCompleteToTal(i) = 0
                    End If
                End If
                ' CBool of a null ExpFlag is CBool(""), which throws, so each line needs the flag.
                fb_ExpFlag(i) = CBool(CurItemRow("ExpFlag") & "")
                fb_Memo(i) = CurItemRow("TransactionMemo") & ""

                'add values to datagrid
                Dim mRow As DataRow = myTable.NewRow
                mRow("Description") = CurItemRow("ManInvDetailDesc")
                mRow("Amount") = CurItemRow("ManInvDetailAmt")
                mRow("PercentComplete") = CurItemRow("PercentComplete")
                mRow("Taxpercent") = CurItemRow("ManInvDetailTaxPerc")
                mRow("TaxAmt") = CurItemRow("ManInvDetailTaxAmt")
                mRow("TotalAmt") = CurItemRow("ManInvDetailTot")
                mRow("ArrayNum") = i
                mRow("ExpFlag") = CurItemRow("ExpFlag")
                mRow("ItemUnits") = CurItemRow("ItemUnits")
                mRow("ItemRate") = CurItemRow("ItemRate")
                ' Lines with no stored item type get one from ExpFlag: 0 for expense lines, 1 for
                ' the others.
                If IsDBNull(CurItemRow("ManInvItemType")) Then
                    If CurItemRow("ExpFlag") = True Then
                        mRow("ManInvItemType") = 0
                    Else
                        mRow("ManInvItemType") = 1
                    End If
                Else
                    mRow("ManInvItemType") = CurItemRow("ManInvItemType")
                End If
                mRow("ManInvItemID") = CurItemRow("ManInvItemID") & ""

                ' The memo comes from the header through the join, so every pass writes the same
                ' text. If CRTF2Text fails, the box keeps its previous text.
                Try
                    txtMemo.Text = CRTF2Text(CurItemRow("TransactionMemo") & "")
                Catch ex As Exception
                End Try

                ' After the loop, both counters equal the line count: 3 lines leave them at 3.
                ' With no lines, they stay at the 0 set by the reset.
                fi_LastRowNum = i + 1
                fi_RowNum = i + 1
                myTable.Rows.Add(mRow)

            Next

            sortField = ""

            fp_PopulateManualInvoiceGrid(0, False)
            grdManualInv.SelectedIndex = -1

            Session("MInvmyTable") = myTable

            '-------------------------------------
            'Fill static values
            '-------------------------------------
            cmd.CommandText = "SELECT * FROM TransactionTable WHERE TransactionID ='" & CurTransactionID.ToString & "';"
            ' The header is read again with SELECT * for ClientID, CliConID, retainage and
            ' retainer applied, which the join above does not return.
            MIMasterTable.Clear()
            MIMasterTable.Load(cmd.ExecuteReader)
            If MIMasterTable.Rows.Count > 0 Then

                txtProjectID.Text = MIMasterTable.Rows(0)("ProjectID")
                txtFixedFee.Text = MIMasterTable.Rows(0)("FixedFee") & ""
                txtMST.Text = MIMasterTable.Rows(0)("MainserviceTaxamt") & ""
                txtMET.Text = MIMasterTable.Rows(0)("MainexpenseTaxamt") & ""
                txtInv.Text = MIMasterTable.Rows(0)("TransactionInvNum") & ""
                ' The date goes through text to Date, so a null InvoiceDate throws here. Day,
                ' month and year are set as unpadded numbers, as in fp_SetDateToToday.
                Dim mDate As Date = MIMasterTable.Rows(0)("InvoiceDate") & ""
                ddday.SelectedValue = mDate.Day
                ddMonth.SelectedValue = mDate.Month
                ddYear.SelectedValue = mDate.Year
                mskMisc.Text = Format(MIMasterTable.Rows(0)("TransactionManInvMiscAmt") & "", "currency")
                mskDisc.Text = Format(MIMasterTable.Rows(0)("TransactionInvDiscount") & "", "currency")
                mskPaidToday.Text = Format(MIMasterTable.Rows(0)("TransactionManInvPaidToday") & "", "currency")
                ' The header's ClientID and CliConID choose the address source. A blank CliConID
                ' reads the Client row.
                fp_GetClientInfo(MIMasterTable.Rows(0)("ClientID") & "", MIMasterTable.Rows(0)("CliConID") & "")
                fs_CurrClientID = MIMasterTable.Rows(0)("ClientID") & ""
                fs_CurrCliConID = MIMasterTable.Rows(0)("CliConID") & ""
                txtRetainage.Text = Format(MIMasterTable.Rows(0)("RetainageAmount") & "", "currency")
                mskRetainer.Text = Format(MIMasterTable.Rows(0)("InvRetainerAmtApplied") & "", "currency")
            End If
            ' A blank ClientID on the header replaces the address block with a notice.
            If fs_CurrClientID.Trim = "" Then
                lblClient.Text = " Missing Client Info"
            End If
            fs_getSelProjectDetail()

        Catch ex As Exception
            'possible issue when gs_ClosingDate has no value in db
            Throw
        Finally
        End Try

    End Sub

    ''' <summary>
    ''' PreRender runs after the postback's event handlers, so the lock requested by
    ''' ddPrevInvoice_SelectedIndexChanged is applied last. Clearing the flag makes it apply once.
    ''' </summary>
    Protected Sub ddPrevInvoice_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPrevInvoice.PreRender
        If mblnEnableDisableControls = True Then
            DisableManualInvoice(False)
            mblnEnableDisableControls = False
        End If
    End Sub

    ''' <summary>
    ''' A blank choice starts a new invoice but keeps the typed project ID, which fp_NewMInvoice
    ''' would clear. Any other choice loads the invoice and asks PreRender to lock the page.
    ''' </summary>
    Protected Sub ddPrevInvoice_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddPrevInvoice.SelectedIndexChanged
        If Trim(ddPrevInvoice.SelectedValue) = "" Then
            Dim t As String = txtProjectID.Text.Trim
            fp_NewMInvoice()
            txtProjectID.Text = t
            mblnEnableDisableControls = False
        Else
            ' The number is looked up in the cached invoice table. If several rows share it, the
            ' first one found supplies the TransactionID.
            Dim CurTransRows() As DataRow = CType(Session("MInvdtInvoice"), DataTable).Select("TransactionInvNum = '" & ddPrevInvoice.SelectedValue.Trim & "'")
            fp_GetOldInv(CurTransRows(0)("TransactionID"))
            mblnEnableDisableControls = True
        End If
        Call fp_SetPannelLoadFromVisible()
    End Sub

    ''' <summary>
    ''' Sets every action control to the given state and clears the budget and estimate choices.
    ''' With False, links and amount boxes also get scripts that do nothing, and the memo becomes
    ''' read-only. With True, those scripts are not removed here.
    ''' </summary>
    Private Sub DisableManualInvoice(ByVal EnableDisable As Boolean)
        Dim ls_SQL As String
        ddBudget.SelectedValue = ""
        ddEstimate.SelectedValue = ""
        fb_IsInvByBudget = EnableDisable
        fb_IsInvByEstimate = EnableDisable
        cmdProcess.Enabled = EnableDisable
        cmdRefreshTE.Enabled = EnableDisable
        cmdRefresh.Enabled = EnableDisable
        grdManualInv.Enabled = EnableDisable
        cmdTD.Enabled = EnableDisable
        cmdExpDetails.Enabled = EnableDisable
        cmdPrint.Enabled = EnableDisable
        cmdProjJournal.Enabled = EnableDisable
        lnkProcess.Enabled = EnableDisable
        lnkRefreshTE.Enabled = EnableDisable
        lnkRefresh.Enabled = EnableDisable
        lnkTD.Enabled = EnableDisable
        lnkPrint.Enabled = EnableDisable
        lnkExpDetails.Enabled = EnableDisable
        lnkProjJournal.Enabled = EnableDisable
        If EnableDisable = False Then

            ' The disabled links get an onclick that returns false, so clicking them does nothing
            ' in the browser.
            lnkProcess.Attributes.Add("onclick", "javascript:return false;")
            lnkRefreshTE.Attributes.Add("onclick", "javascript:return false;")
            lnkRefresh.Attributes.Add("onclick", "javascript:return false;")
            lnkTD.Attributes.Add("onclick", "javascript:return false;")
            lnkExpDetails.Attributes.Add("onclick", "javascript:return false;")
            lnkPrint.Attributes.Add("onclick", "javascript:return false;")
            lnkProjJournal.Attributes.Add("onclick", "javascript:return false;")
            lnkProjJournal.Attributes.Add("onclick", "javascript:return false;")

            ' Attributes.Add replaces the recalculation postbacks set in fp_AddControlAttributes,
            ' so leaving these boxes no longer posts back.
            mskMisc.Attributes.Add("onblur", "javascript:return false;")
            mskDisc.Attributes.Add("onblur", "javascript:return false;")
            mskRetainer.Attributes.Add("onblur", "javascript:return false;")
            mskPaidToday.Attributes.Add("onblur", "javascript:return false;")
            txtRetainage.Attributes.Add("onblur", "javascript:return false;")

        End If

        txtMemo.ReadOnly = Not EnableDisable 'disable memo box

        ' As in fp_NewMInvoice, journal entries under the placeholder link ID "ManInv{}" are
        ' deleted once, and the flag is cleared.
        If fb_DeleteJournalEntries = True Then
            ls_SQL = "DELETE FROM ProjectJournal WHERE LinkID Like 'ManInv{}'"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), ls_SQL)
            fb_DeleteJournalEntries = False
        End If
    End Sub

    ''' <summary>
    ''' Claims the project's posted, unbilled time entries for this session: status becomes 'L' and
    ''' BRID becomes the session GUID, which fp_ProcessTEELforN later returns to 'N'. The date range
    ''' is inclusive at both ends and applies only when startDate is given, so endDate must then be
    ''' given too.
    ''' </summary>
    Private Sub fp_CurrTEProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")

        Dim cmd As New OleDb.OleDbCommand
        Try
            With cmd
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                Dim qs As String

                ' The SQL provider gets quoted date literals and TEPosted -1 or 1. Every other
                ' provider gets Jet syntax with # date delimiters, the TE alias and True. Dates go
                ' in as text, so they must already be in a form the provider reads.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        qs = "UPDATE TimeEntry SET TEBillStatus = 'L', "
                        qs &= "BRID='" & Session("ManInv_SessionGUID").ToString & "'  "
                        ' Entries with a null, empty or 'N' status are taken. Entries already in
                        ' 'L', including ones held by another session, are left alone.
                        qs &= "WHERE (((TEBillStatus) IS NULL Or (TEBillStatus)='' "
                        qs &= "Or (TEBillStatus)='N') AND "
                        If startDate <> "" Then qs = qs & "((TEDate >= '" & startDate & "') AND (TEDate <= '" & endDate & "')) AND "
                        qs = qs & "((ProjectID)= ?) AND "
                        qs &= "(TEPosted = -1 or TEPosted = 1));"
                    Case Else
                        qs = "UPDATE TimeEntry AS TE SET TE.TEBillStatus = 'L' ,"
                        qs = qs & "TE.BRID='" & Session("ManInv_SessionGUID").ToString & "' "
                        qs &= "WHERE (((TE.TEBillStatus) Is Null Or (TE.TEBillStatus)='' "
                        qs &= "Or (TE.TEBillStatus)='N') AND "
                        If startDate <> "" Then qs = qs & "((TEDate >= #" & startDate & "#) AND (TEDate <= #" & endDate & "#)) AND "
                        qs = qs & "((TE.ProjectID)= ?) AND "
                        qs &= "((TE.TEPosted)=True or TE.TEPosted = 1));"
                End Select
                .CommandText = qs
                ' The dates are written into the text, so the ProjectID placeholder is the only
                ' positional parameter.
                .Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)
                .ExecuteNonQuery()
            End With

        Catch Ex As Exception
            ' The failure is rethrown to the caller, and Finally still disposes the command.
            Throw
        Finally
            cmd.Dispose()
        End Try

    End Sub

End Class
End Namespace
