' Shows the invoice row selected in gridIR and acts on it, using the flat invoice table cached in
' Session("dtIR") and the OleDb connection in Session("cnGlobal"). fp_FloodSessionVariables copies
' the selected row into IR_* session keys, turns action buttons on or off by approval, void,
' draft, closing-date and permission rules, and picks the invoice report file, calling
' ff_GetInvoiceTemplate when no file is set. fp_UpdateInvNo renames the selected invoice in the
' database and in the cached row, and reports each outcome through an alert built with
' ff_JsStringLiteral. ff_funGetNextInvNo builds the next unused number in prefix{digits}postfix
' form. gp_SetFilterSettings and fp_GridSelectSavedRows restore list box filter selections from
' pipe-separated index strings.
Imports System.Web.Mail
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Configuration.ConfigurationSettings
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
    Partial Public Class InvReview
        Inherits System.Web.UI.Page


        'Declare Grid Objects

        Private Sub fp_FloodSessionVariables()

            ' Any failure here, such as no selected row, a missing column or a date that will not
            ' convert, skips only that statement. The rest of the sub still runs, so session keys
            ' and buttons may keep values from an earlier selection.
            On Error Resume Next

            Dim dtTemp As DataTable
            Dim drTemp() As DataRow
            Dim IsVoidInvoice As Boolean
            Dim IsDraftInv As Integer

            dtTemp = Session("dtIR")
            ' Cell 0 of the grid row holds the cached table's Row key. Only the first match,
            ' drTemp(0), is used from here on.
            drTemp = dtTemp.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(0).Text)

            ' ApprovalStatus "2" locks an invoice when approved-invoice editing is not allowed. It
            ' disables the number text box and the update, mark-printed and memo actions.
            If Session("AllowEditingofApprovedInvoice_IR") = False And drTemp(0).Item("ApprovalStatus").ToString = "2" Then
                CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceNo"), Global.System.Web.UI.WebControls.TextBox).Enabled = False
                lnkUpdateInvNo.Enabled = False
                cmdUpdateInvNo.Enabled = False
                lnkMarkPrinted.Enabled = False
                cmdMarkPrinted.Enabled = False
                lnkMemo.Enabled = False
                cmdMemo.Enabled = False
            End If

            ' IsDraft is read as an Integer and compared with -1, the value the database stores
            ' for a true flag.
            IsVoidInvoice = drTemp(0).Item("IsVoid")
            IsDraftInv = drTemp(0).Item("IsDraft")

            Session("IsVoidInv") = IsVoidInvoice
            Session("IsLateFeeInvoice") = CType(drTemp(0).Item("IsLateFeeInvoice"), Boolean)

            ' Only non-draft rows get here. Mark Printed is enabled exactly when the invoice is
            ' not void. Because this runs after the approval lock, it can turn those two controls
            ' back on, and only the permission check below has the last word.
            If IsDraftInv <> -1 Then
                cmdMarkPrinted.Enabled = IIf(IsVoidInvoice = True, False, True)
                lnkMarkPrinted.Enabled = IIf(IsVoidInvoice = True, False, True)
            End If

            ' Either missing permission disables Mark Printed, whatever the two earlier steps set.
            If Session("AllowUpdate_IR") = False Or Session("AllowToBill_BR") = False Then
                cmdMarkPrinted.Enabled = False
                lnkMarkPrinted.Enabled = False
            End If

            'Flood variables
            Session("IR_ContractType") = drTemp(0).Item("ProjectConType")
            Session("IR_InvNum") = drTemp(0).Item("Inv#")
            Session("IR_TransID") = drTemp(0).Item("TransactionID")
            Session("IR_IsJointInv") = drTemp(0).Item("TransactionJointInv")
            Session("IR_IsManualInv") = drTemp(0).Item("IsManualInv")
            ' Appending "" turns a DBNull type or file into an empty string, so the comparisons
            ' with "" further down work.
            Session("IR_ProjectInvoiceType") = drTemp(0).Item("InvType") & ""
            Session("IR_ProjectInvoiceFile") = drTemp(0).Item("InvFile") & ""

            'Apply no-edit on closed transactions
            Dim ClosedDateResult As Integer

            ' With no closing date set, no row counts as closed.
            If Session("gs_ClosingDate").ToString.Trim = "" Then
                ClosedDateResult = 0
            ElseIf CType([gridIR].Items([gridIR].SelectedIndex).Cells(3).Text, DateTime) > CType(Session("gs_ClosingDate"), DateTime) Then
                ClosedDateResult = 0
            Else
                ClosedDateResult = 1
            End If

            ' A row is locked if it lies in the closed period, or if it is billed ("B") and
            ' posted-invoice editing is not allowed. Locking disables number update, reverse, memo
            ' and late-fee calculation.
            If ClosedDateResult <> 0 _
            Or (drTemp(0).Item("TransactionInvSendBill").ToString.Trim.ToUpper = "B" And Session("AllowEditingOfPostedInvoice") <> True) Then
                cmdUpdateInvNo.Enabled = False
                lnkUpdateInvNo.Enabled = False
                cmdReverse.Enabled = False
                lnkReverse.Enabled = False
                cmdMemo.Enabled = False
                lnkMemo.Enabled = False
                lnkCalLateFee.Enabled = False
            End If

            ' Setting the type to "Standard" for late-fee invoices forces them through the file
            ' resolution below, even when a file is already stored.
            If Session("IsLateFeeInvoice") = True Then
                Session("IR_ProjectInvoiceType") = "Standard"
            End If

            ' The file is resolved only when no file is stored or the type is Standard, and only
            ' for rows that have a contract type. Every resolved row is then marked "Custom".
            If Session("IR_ProjectInvoiceFile") = "" Or Session("IR_ProjectInvoiceType") = "Standard" Then
                If Session("IR_ContractType") <> "" Then
                    Session("IR_ProjectInvoiceType") = "Custom"
                    If Session("IR_IsManualInv") = True Then
                        If Session("IsLateFeeInvoice") = True Then
                            ' A manual late-fee invoice always uses the fixed finance charge
                            ' report, whatever the manual-invoice setting holds.
                            Session("IR_ProjectInvoiceFile") = "Manual Invoices\Finance Charge Invoice.rpc"
                        Else
                            Session("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MANUALINV", "", False, "") & ""
                        End If
                        ' Exit Sub returns here, so the disposal at the end of the sub is skipped
                        ' for manual invoices.
                        Exit Sub
                    ElseIf Session("IR_IsJointInv") = True Then
                        ' Joint invoices take their file from the REPORTS_JOINTINV setting. The
                        ' trailing "" turns a null result into an empty string.
                        Session("IR_ProjectInvoiceFile") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_JOINTINV", "", False, "") & ""
                    Else
                        'Normal Project invoices, get it from the hidden field for commandname.
                        If Not gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate") Is Nothing Then
                            ' A non-blank txtInvoiceTemplate in the grid row wins over the
                            ' database lookup. A blank one, or a missing control, falls back to
                            ' ff_GetInvoiceTemplate.
                            If CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text.Trim = "" Then
                                Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(drTemp(0).Item("Project ID"), drTemp(0).Item("Inv#"))
                            Else
                                Session("IR_ProjectInvoiceFile") = CType(gridIR.Items(gridIR.SelectedIndex).FindControl("txtInvoiceTemplate"), TextBox).Text
                            End If
                        Else
                            Session("IR_ProjectInvoiceFile") = ff_GetInvoiceTemplate(drTemp(0).Item("Project ID"), drTemp(0).Item("Inv#"))
                        End If
                    End If
                End If
            End If

            dtTemp.Dispose()
            drTemp = Nothing

        End Sub

        ''' <summary>
        ''' Resolves a report path in three tiers: joint, then manual, then normal. Each tier first
        ''' returns the project's own file when its type is 'Custom' and the file is non-empty, and
        ''' otherwise falls back to a built-in or settings-based default. Any exception returns the
        ''' hourly default.
        ''' </summary>
        Private Function ff_GetInvoiceTemplate(ByVal pProjectID As String, ByVal pInvNum As String) As String
            'Invoice template processing was added to add these special
            'billing invoices after the report has been run in the
            'CreateInvoices function.
            Dim strTemplate As String = ""
            Dim strSQL As String = ""
            Dim strContractType As String = ""
            Dim strJointInv As String = ""
            Dim strManInv As String = ""

            'Note: Actually there is no validation for this custom invoice template that
            'it is up to user to assign a valid report file name. 

            strContractType = ""
            strTemplate = "Hourly Invoices\Hourly Invoice(acc sum).rpc"

            Try
                'Step 1: Is joint invoice
                strSQL = "SELECT TransactionJointInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                strSQL = strSQL & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"
                strJointInv = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                ' The flag comes back from the scalar query as text, so a true flag is matched as
                ' the string "-1".
                If strJointInv = "-1" Then
                    strSQL = "SELECT ProjectJointInvFile FROM Project WHERE (ProjectJointInvType = 'Custom') AND "
                    strSQL = strSQL & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                    strTemplate = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                    ' An empty result, meaning no project row with a 'Custom' joint type, gives
                    ' the built-in joint report.
                    If strTemplate <> "" Then
                        Return strTemplate
                    Else
                        Return "Joint Invoices\Joint Invoice.rpc"
                    End If

                Else
                    'Step 2: Is manual invoice
                    strSQL = "SELECT TransactionManInv FROM TransactionTable WHERE (PayID IS NULL) AND (ProjectID = '" & Replace(pProjectID, "'", "''") & "') "
                    strSQL = strSQL & "AND (TransactionInvNum = '" & Replace(pInvNum, "'", "''") & "');"

                    strManInv = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                    ' Reached only when the joint flag is not "-1". A manual flag of "-1" then
                    ' selects the project's custom manual file or the built-in manual report.
                    If strManInv = "-1" Then
                        strSQL = "SELECT ProjectMIFile FROM Project WHERE (ProjectMIType = 'Custom') AND "
                        strSQL = strSQL & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                        strTemplate = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                        If strTemplate <> "" Then
                            Return strTemplate
                        Else
                            Return "Manual Invoices\Manual Invoice.rpc"
                        End If

                    Else
                        'Step 3: Normal Invoices
                        'Get project custom invoice file first.
                        strSQL = "SELECT ProjectInvoiceFile FROM Project WHERE (ProjectInvoiceType = 'Custom') AND "
                        strSQL = strSQL & "(ProjectID = '" & Replace(pProjectID, "'", "''") & "');"
                        strTemplate = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                        ' A project with a non-empty 'Custom' invoice file returns it at once,
                        ' before the contract type is read.
                        If strTemplate <> "" Then
                            Return strTemplate

                        Else
                            'Get the system default invoice file.
                            'Get project contract type.
                            strSQL = "SELECT ProjectConType FROM Project WHERE ProjectID = '" & Replace(pProjectID, "'", "''") & "';"
                            strContractType = gf_ExecuteQueryScalar(strSQL, System.Web.HttpContext.Current.Session("cnGlobal"))

                            ' A project with no contract type gets the hourly accumulated-summary
                            ' report.
                            If strContractType = "" Then
                                Return "Hourly Invoices\Hourly Invoice(acc sum).rpc"
                            End If

                            ' The contract type is compared in upper case, so "Fixed" and "FIXED"
                            ' match the same case. Each case reads its own settings key and passes
                            ' the path shown as the third argument. The three recurring types
                            ' share REPORTS_FIXEDINV, and both cost-plus types share
                            ' REPORTS_COSTPLUSINV.
                            Select Case strContractType.ToUpper
                                Case "FIXED"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                                Case "HOURLY"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HOURLYINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
                                Case "HOURLY NOT TO EXCEED"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_HNTEINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
                                Case "MARKETING"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_MARKETINGINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
                                Case "OVERHEAD"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_OVERHEADINV", "Hourly Invoices\Hourly Invoice(acc sum).rpc", False, "")
                                Case "PERCENTAGE"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_PERCENTAGEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                                Case "RECURRING", "RECURRING WITH CAP", "RECURRING + EXPENSE"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_FIXEDINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                                Case "RETAINER"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_RNTEINV", "Fixed Invoices\Fixed Invoice.rpc", False, "")
                                Case "COST + FIXED FEE", "COST + PERCENTAGE"
                                    Return gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "REPORTS_COSTPLUSINV", "Cost Plus Invoices\Cost Plus(by emp title).rpc", False, "")
                                ' Any contract type not listed above falls back to the hourly
                                ' report.
                                Case Else
                                    Return "Hourly Invoices\Hourly Invoice(acc sum).rpc"
                            End Select
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any error in a lookup, including one from gf_GetSettings, yields the hourly
                ' report instead of propagating.
                Return "Hourly Invoices\Hourly Invoice(acc sum).rpc"
            End Try

        End Function

        ''' <summary>
        ''' Returns the next unused invoice number as prefix{digits}postfix. The parts come from the
        ''' project when UseCustomInvNum is -1, and otherwise from Session("LastInvNum"). Any
        ''' failure returns "".
        ''' </summary>
        Private Function ff_funGetNextInvNo(ByVal ProjectID As String) As String
            Dim sOldProInvNum As String = String.Empty
            Dim strNvNum As String = String.Empty

            Try

                ' Only projects with custom numbering turned on (UseCustomInvNum = -1) return a
                ' row here. Any other project uses the last-number fallback.
                Dim daProject As OleDbDataAdapter = New OleDbDataAdapter("SELECT InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID='" & Replace(ProjectID.Trim, "'", "''") & "' AND UseCustomInvNum=-1", CType(Session("cnGlobal"), OleDbConnection))
                Dim dtTempProject As DataTable = New DataTable("Project")

                daProject.Fill(dtTempProject)

                Dim sPrefix As String
                Dim sNum As String
                Dim sPostFix As String

                If dtTempProject.Rows.Count > 0 Then
                    sPrefix = dtTempProject.Rows(0)("InvPrefix").ToString
                    sNum = dtTempProject.Rows(0)("InvNum").ToString
                    sPostFix = dtTempProject.Rows(0)("InvPostFix").ToString
                Else 'Here we check last entered value in record and then starting from same ref no, we will increment
                    ' Session("LastInvNum") must look like prefix{num}postfix. For example,
                    ' "INV-{0041}-A" splits into "INV-", "0041" and "-A". A value without braces
                    ' makes Substring throw, so the function returns "".
                    sOldProInvNum = CStr(Session("LastInvNum"))
                    sPrefix = sOldProInvNum.Substring(0, sOldProInvNum.IndexOf("{"))
                    sNum = sOldProInvNum.Substring(sOldProInvNum.IndexOf("{") + 1, sOldProInvNum.IndexOf("}") - sOldProInvNum.IndexOf("{") - 1)
                    sPostFix = sOldProInvNum.Substring(sOldProInvNum.IndexOf("}") + 1)
                End If

                ' A blank counter counts as 0, so the first candidate number is 1.
                If sNum.Trim = "" Then sNum = "0"
                ' The original digit count is kept for zero padding. With "0041" the length is 4,
                ' so the next value 42 is padded to "0042".
                Dim lNumLength As Integer = sNum.Length
                Do
                    Dim lCurNum As Int64 = Convert.ToInt64(sNum) + 1 'For 1st time it will be 1 And for next times it will increment.

                    sNum = lCurNum.ToString
                    Dim sZero As String = ""

                    Dim iLoop As Int16
                    ' The loop adds as many zeros as the new number is short of the original
                    ' length. When the number grows past that length, for example "99" to 100, the
                    ' count goes negative and no zeros are added.
                    For iLoop = 0 To (lNumLength - sNum.Length) - 1
                        sZero = sZero & "0"
                    Next

                    'sNextNum :Number is for generating finally next invoiceNumber
                    Dim sNextNum As String = sPrefix & sNum & sPostFix 'When user not entered value in InvNum

                    Dim sNextNumWithZero As String = sPrefix & sZero & sNum & sPostFix 'with '0' also

                    ' A candidate counts as taken if TransactionTable holds it with or without
                    ' padding. The Do loop keeps incrementing until neither form exists.
                    Dim sInvSql As String = "SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & Replace(sNextNum, "'", "''") & "' OR TransactionInvNum ='" & Replace(sNextNumWithZero, "'", "''") & "';"
                    Dim sResult As String = gf_ExecuteQueryScalar(sInvSql, Session("cnGlobal"))

                    If sResult = "" Then
                        ' The free number keeps its braces around the padded digits, in the same
                        ' form that LastInvNum is parsed from.
                        strNvNum = sPrefix & "{" & sZero & sNum & "}" & sPostFix
                        Exit Do
                    End If

                Loop

                'Note:Here we have to update last invoice num entry in project table for given projectid

                If dtTempProject.Rows.Count > 0 Then
                    ' Only custom-numbering projects get their counter saved back. The value
                    ' stored is the unpadded last candidate, and the zero count is worked out
                    ' again from its length on the next call.
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), "UPDATE Project SET InvNum = '" & Replace(sNum, "'", "''") & "' WHERE ProjectID = '" & Replace(ProjectID.Trim, "'", "''") & "';")
                End If

                dtTempProject.Dispose()
                daProject.Dispose()

            Catch ex As Exception

            End Try

            ' strNvNum is still "" whenever an exception was caught, so callers receive an empty
            ' string on failure.
            Return strNvNum.Trim
        End Function

        ''' <summary>
        ''' Renames the selected invoice. The checks run in order: a row is selected, the number is
        ''' not blank, the number has changed, the invoice is unposted, and no payments exist. Then
        ''' the draft brackets are added, uniqueness is checked, the database is updated, and the
        ''' cached row is updated. Each rejection puts the old number back in the text box.
        ''' An exception shows an error message.
        ''' </summary>
        Private Sub fp_UpdateInvNo()
            Dim dtTemp As DataTable
            Dim drTemp() As DataRow
            Dim strSQL As String
            Dim strScalar As String
            Dim strNewInvNum As String

            Dim strMsg As String

            'Open flat transaction table.
            dtTemp = Session("dtIR")

            Try
                'Make sure there is a row selected.
                If gridIR.SelectedIndex < 0 Then
                    ' Exit Try leaves the block but still runs the Finally clause. drTemp has not
                    ' been assigned at this point.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Nothing Selected.'); </script>")
                    Exit Try
                End If

                'Get the selected row.
                drTemp = dtTemp.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(0).Text)

                'Get the new invoice number entered by user.
                strNewInvNum = ff_GetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo").Trim

                'Make sure a invoice number was entered by user.
                If strNewInvNum = "" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Invoice number cannot be blank.'); </script>")
                    fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", drTemp(0).Item("Inv#"))
                    Exit Try
                End If

                'Make sure the invoice number entered is different than the one displayed in grid.
                If drTemp(0).Item("Inv#") = strNewInvNum Then
                    drTemp = Nothing
                    dtTemp.Dispose()
                    Exit Try
                End If

                'Make sure the transaction has not posted yet.
                If drTemp(0).Item("TransactionInvSendBill").ToString <> "Y" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('You can not change invoice number on a posted invoice.'); </script>")
                    fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", drTemp(0).Item("Inv#"))
                    Exit Try
                End If

                'Make sure there is no payment associated with this invoice yet.
                Dim strTransID As String = drTemp(0).Item("TransactionID")

                ' The payment check looks for any TransactionTable row that carries the current
                ' number and has a non-null PayID.
                strSQL = "SELECT TransactionTable.TransactionID FROM TransactionTable "
                strSQL = strSQL & " WHERE ((TransactionTable.PayID Is Not Null) "
                strSQL = strSQL & " AND (TransactionTable.TransactionInvNum = '" & Replace(drTemp(0).Item("Inv#").ToString, "'", "''") & "'));"

                strScalar = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                If strScalar <> "" Then
                    'Payment associated with this invoice found.
                    strMsg = "Invoice #:" & drTemp(0).Item("Inv#") & " can not be changed because there are payment(s) "
                    strMsg = strMsg & "associated with this invoice."
                    ' The message includes invoice numbers typed by users, so it is escaped
                    ' through ff_JsStringLiteral before it goes into the quoted alert text.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('" & ff_JsStringLiteral(strMsg) & "'); </script>")
                    fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", drTemp(0).Item("Inv#"))
                    Exit Try
                End If

                'Add < > to invoice when draft invoice checkbox is checked.
                If chkDraftInv.Checked = True Then
                    If Left(strNewInvNum, 1) <> "<" Then
                        strNewInvNum = "<" & strNewInvNum
                    End If

                    If Right(strNewInvNum, 1) <> ">" Then
                        strNewInvNum = strNewInvNum & ">"
                    End If
                End If

                'Make sure the invoice number entered has not used before.
                strSQL = "SELECT COUNT(*) FROM TransactionTable "
                strSQL = strSQL & " WHERE (TransactionTable.TransactionInvNum = '" & Replace(strNewInvNum, "'", "''") & "');"

                strScalar = gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))

                If strScalar <> "0" Then
                    'Invoice number entered by user has used before.
                    strMsg = "Invoice #:" & drTemp(0).Item("Inv#") & " can not be changed because the new invoice number "
                    strMsg = strMsg & Trim(strNewInvNum) & " you are trying to assign is already in use."

                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('" & ff_JsStringLiteral(strMsg) & "'); </script>")
                    fp_SetTemplateCellValue(gridIR.SelectedIndex, "txtInvoiceNo", drTemp(0).Item("Inv#"))
                    Exit Try
                End If

                'Update the invoice number field in transaction table.
                strSQL = "UPDATE TransactionTable "
                strSQL = strSQL & " SET TransactionTable.TransactionInvNum = '" & Replace(Trim(strNewInvNum), "'", "''") & "' "
                strSQL = strSQL & " WHERE TransactionTable.TransactionInvNum = '" & Replace(drTemp(0).Item("Inv#").ToString, "'", "''") & "';"

                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strSQL)

                'Update flat data table.
                drTemp(0).BeginEdit()
                drTemp(0).Item("Inv#") = Trim(strNewInvNum)
                drTemp(0).EndEdit()

                'Save data table to session veriable.
                Session("dtIR") = dtTemp

                'Send the message.
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Invoice number was changed successfully!'); </script>")

            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('An error occurred while changing the invoice number. Please check the invoice number and try again.'); </script>")
            Finally
                dtTemp.Dispose()
                drTemp = Nothing
            End Try

        End Sub

        Private Shared Function ff_JsStringLiteral(ByVal value As String) As String
            Dim sb As New System.Text.StringBuilder()
            If value Is Nothing Then Return String.Empty
            For Each c As Char In value
                Dim code As Integer = AscW(c)
                If code < 32 OrElse c = "'"c OrElse c = """"c OrElse c = "\"c OrElse c = "<"c OrElse c = ">"c OrElse c = "&"c OrElse code = &H2028 OrElse code = &H2029 Then
                    sb.Append("\u").Append(code.ToString("x4"))
                Else
                    sb.Append(c)
                End If
            Next
            Return sb.ToString()
        End Function

        ''' <summary>
        ''' FindControl returns Nothing when the named control is absent, and the function then
        ''' returns an empty string. A found value is trimmed.
        ''' </summary>
        Private Function ff_GetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String) As String
            Dim txtBox As TextBox
            txtBox = gridIR.Items(rowID).FindControl(controlName)


            If Not txtBox Is Nothing Then
                Return txtBox.Text.Trim
            Else
                Return String.Empty
            End If

        End Function

        ''' <summary>
        ''' Sets the checkbox, restores the list box selection from lBoxSel, and fills txtBox with a
        ''' summary. Several selections show a count such as "3 Items Selected". One selection shows
        ''' either the whole item text or, by default, the part before "|. ". No selection clears
        ''' the box.
        ''' </summary>
        Public Sub gp_SetFilterSettings(ByRef chk As WebControls.CheckBox, ByRef lstBox As WebControls.ListBox, ByRef txtBox As WebControls.TextBox, ByVal chkVal As Boolean, ByVal lBoxSel As String, Optional ByVal SingleCol As Boolean = False)
            Dim MyCount As Integer = 0
            Dim iLoop As Int16
            Dim MyValue As Integer

            chk.Checked = chkVal
            fp_GridSelectSavedRows(lstBox, lBoxSel)

            'Count the number of items selected in the listbox
            For iLoop = 0 To lstBox.Items.Count - 1
                If lstBox.Items(iLoop).Selected = True Then
                    MyCount = MyCount + 1
                    ' MyValue keeps the index of the last selected item, which is the only one
                    ' used when exactly one is selected.
                    MyValue = iLoop
                End If
            Next

            If MyCount > 1 Then
                'If more than 1 item selected then display # of items selected
                txtBox.Text = MyCount & " Items Selected"

            ElseIf MyCount = 1 And SingleCol = False Then
                'If only one item selected then display item selected
                txtBox.Text = lstBox.Items(MyValue).Text.Substring(0, lstBox.Items(MyValue).Text.IndexOf("|. "))

            ElseIf MyCount = 1 And SingleCol = True Then
                'If only one item selected then display item selected
                txtBox.Text = lstBox.Items(MyValue).Text

            Else
                txtBox.Text = ""

            End If
        End Sub

        ''' <summary>
        ''' MyList holds list box indexes separated by pipes, such as "0|3|7". Each listed item is
        ''' selected, and items selected before are left selected. An empty list returns at once.
        ''' </summary>
        Friend Sub fp_GridSelectSavedRows(ByRef lstBox As WebControls.ListBox, ByVal MyList As String)
            Dim myArr As Array
            Dim iLoop As Int16

            If MyList = "" Then Exit Sub
            ' From here, an entry that is not a number or is out of range is skipped, and the
            ' other indexes are still applied.
            On Error Resume Next

            'Split original string into an array using the pipe as delim and convert to short
            myArr = Split(MyList, "|")

            For iLoop = 0 To myArr.Length - 1

                'Select appropriate index
                lstBox.Items(CInt(myArr(iLoop))).Selected = True
            Next iLoop

        End Sub

    End Class
End Namespace
