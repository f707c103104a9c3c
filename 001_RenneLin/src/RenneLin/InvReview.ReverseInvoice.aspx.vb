' Handles reversing, posting and coloring invoices on the invoice review grid. Each grid row is
' matched back to the session DataTable "dtIR" by the key in cell 0 against its Row column, and
' that row supplies the invoice number, transaction ID, joint flag and status. fp_ReverseInvoice
' checks permission, selection and linked late-fee transactions, then ff_Reverse removes or
' archives the transaction rows and resets billing data through separate statements on the session
' connection "cnGlobal". SQL text changes with the session value gs_DataProvider, mostly in how
' GUID literals are written. After data changes fp_RetrieveInvoices rebinds the grid, and
' fp_MarkPrinted then runs fp_ApplyColorCode, which must come after the rebind because it reads
' the new grid items.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Namespace RenneLin
Partial Public Class InvReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Walks every grid row, finds its dtIR row by the cell 0 key, then sets the row color and the
    ''' project journal link. On Error Resume Next skips any failing statement, such as a row with
    ''' no dtIR match or a missing control, and the loop carries on.
    ''' </summary>
    Private Sub fp_ApplyColorCode()
        'method used to apply color coding to datagrid according to the column TransactionInvSendBill
        On Error Resume Next

        Dim lb_chkShowLateFeeInv As Boolean = chkShowLateFeeInv.Checked

        ' Reloads the class-level dtIR from session, so every row lookup below uses the table the
        ' grid was last bound from.
        dtIR = CType(Session("dtIR"), DataTable)

        Dim inCounter As Integer

        For inCounter = 0 To gridIR.Items.Count - 1

            Dim sel() As DataRow
            ' Builds a filter such as "Row=7" from cell 0 and expects exactly one match, which is
            ' read as sel(0).
            sel = dtIR.Select("Row=" & gridIR.Items(inCounter).Cells(0).Text)

            ' Voided rows get the default text color here. The billed color below is only applied
            ' to rows that are not voided, so void wins over billed.
            If CType(gridIR.Items(inCounter).FindControl("chkIsVoid"), CheckBox).Checked Then
                gridIR.Items(inCounter).ForeColor = gColor_DefaultGridRowTextColor
            End If

            ' Links and billed coloring are only set up when the AllowUpdate_IR session flag is
            ' True; otherwise rows keep only the void coloring.
            If Session("AllowUpdate_IR") = True Then
                Dim ls_InvNo As String = CType(gridIR.Items(inCounter).FindControl("txtInvoiceNo"), TextBox).Text()

                ' Opens ProjectJournal in a popup with the project ID from cell 4, the row's
                ' invoice number as jLinkID and JType=2.
                CType(gridIR.Items(inCounter).FindControl("lstProjJournal"), LinkButton).Attributes("href") = "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" & gridIR.Items(inCounter).Cells(4).Text & "&jLinkID=" & ls_InvNo & "&JType=2','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=930,height=260,scrollbars=0,resizable=0');Nwnd.focus();"
                ' Appending "" turns a DBNull status into an empty string, so only a literal "B"
                ' counts as billed.
                If (sel(0)("TransactionInvSendBill") & "") = "B" Then
                    If Not CType(gridIR.Items(inCounter).FindControl("chkIsVoid"), CheckBox).Checked Then
                        gridIR.Items(inCounter).ForeColor = gColor_BilledGridRowTextColor
                    End If
                    ' For billed rows, when editing of posted invoices is not allowed, the link
                    ' set above is disabled and its href removed, so the popup cannot open.
                    If Session("AllowEditingOfPostedInvoice") = False Then
                        CType(gridIR.Items(inCounter).FindControl("lstProjJournal"), LinkButton).Enabled = False
                        CType(gridIR.Items(inCounter).FindControl("lstProjJournal"), LinkButton).Attributes.Remove("href")
                    End If
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Returns the invoice date plus the grace days of a payment term. The term comes from the
    ''' project when isJoint is False and from the client when True. With no term ID the default is
    ''' 30 days; for example, 1 March with GraceDays 15 gives 16 March.
    ''' </summary>
    Private Function ff_getDueDate(ByVal isJoint As Boolean, ByVal Proj As String, ByVal client As String, ByVal invDate As System.DateTime) As DateTime
        'method used to calculate the PaymentDueDate value
        Dim jVal As Boolean = True
        Dim dCmd As New OleDbCommand
        ' ExecuteScalar runs straight away, so the session connection must already be open.
        dCmd.Connection = Session("cnGlobal")
        If isJoint = False Then
            dCmd.CommandText = "Select TermID from Project Where ProjectID=?"
            ' If(Proj, "") replaces Nothing with an empty string before it is bound to the
            ' positional "?" parameter.
            dCmd.Parameters.AddWithValue("@ProjectID", If(Proj, ""))
        ElseIf isJoint = jVal Then
            dCmd.CommandText = "Select TermID from Client Where ClientID=?"
            dCmd.Parameters.AddWithValue("@ClientID", If(client, ""))
        End If
        ' A DBNull TermID turns into "" through ToString, which selects the 30-day default below.
        Dim tID As String = dCmd.ExecuteScalar.ToString()
        Dim graceDays As Integer
        Dim rDate As DateTime
        If tID <> "" Then
            ' The parameter from the first query is cleared because the second query puts the term
            ' ID directly into the SQL text.
            dCmd.Parameters.Clear()
            ' Jet takes the term ID as an unquoted braced GUID; other providers take it as a
            ' quoted string with braces.
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                dCmd.CommandText = "Select GraceDays from TermsTable Where TermID={" & tID & "}"
            Else
                dCmd.CommandText = "Select GraceDays from TermsTable Where TermID='{" & tID & "}'"
            End If
            graceDays = CInt(dCmd.ExecuteScalar)
            rDate = DateAdd(DateInterval.Day, graceDays, DateTime.Parse(invDate))
        Else
            rDate = DateAdd(DateInterval.Day, 30, DateTime.Parse(invDate))
        End If
        Return rDate
    End Function

    ''' <summary>
    ''' Clears dtIR and every IR_ session key this page uses, saves display settings, then emits
    ''' script that calls LogoutNavigator on the client. Errors are skipped through On Error Resume
    ''' Next.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        Session("dtIR") = Nothing
        Session("IR_ProjectID") = Nothing
        Session("IR_ContractType") = Nothing
        Session("IR_InvNum") = Nothing
        Session("IR_TransID") = Nothing

        Session("IR_IsJointInv") = Nothing
        Session("IR_IsManualInv") = Nothing
        Session("IR_EmployeeListSortField") = Nothing
        Session("IR_ProjectListSortField") = Nothing
        Session("IR_ClientListSortField") = Nothing
        Session("IR_LastSortField") = Nothing
        Session("IR_LastSortOrder") = Nothing
        Session("IR_ProjectInvoiceType") = Nothing
        Session("IR_ProjectInvoiceFile") = Nothing
        fp_SaveDisplaySettings()
        ' Turns off scroll restoring so the next page does not reuse this page's scroll position.
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")


    End Sub

    ''' <summary>
    ''' Copies each row's Inv# from dtIR into its txtInvoiceNo textbox, matching rows by the cell 0
    ''' key as fp_ApplyColorCode does; fp_ApplyColorCode later reads that textbox to build the
    ''' journal link.
    ''' </summary>
    Private Sub fp_FillInvNoGridColumn()

        Dim dtIR As DataTable = CType(Session("dtIR"), DataTable)
        Dim inCounter As Integer

        For inCounter = 0 To gridIR.Items.Count - 1
            Dim sel() As DataRow
            sel = dtIR.Select("Row=" & gridIR.Items(inCounter).Cells(0).Text)
            fp_SetTemplateCellValue(inCounter, "txtInvoiceNo", sel(0)("Inv#"))
        Next
    End Sub


    ''' <summary>
    ''' Reverses the selected invoice after checking the reverse permission and that a row is
    ''' selected. It refuses when any transaction is linked to this invoice's transaction. Otherwise
    ''' it calls ff_Reverse, and on success reloads the grid, selects the first row and reports
    ''' Voided or Reversed.
    ''' </summary>
    Private Sub fp_ReverseInvoice()
        'Deletes invoice
        If Session("AllowtoReverseInvs_IR") = False Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('You don\'t have Web Suite Permission to Reverse Invoice(s).'); </script>")
            Exit Sub
        End If
        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Nothing selected.'); </script>")
            Exit Sub
        End If


        Dim lb_Reversed As Boolean = False
        Dim lb_HasLateFee As Boolean = False


        Dim dtIR As DataTable = CType(Session("dtIR"), DataTable)
        Dim sel() As DataRow
        Dim projID As String = ""
        sel = dtIR.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(0).Text)

        Dim stat As String = sel(0)("TransactionInvSendBill") & ""
        Dim invnum As String = sel(0)("Inv#") & ""
        Dim tID As String = sel(0)("TransactionID") & ""
        Dim jointInv As String = sel(0)("TransactionJointInv") & ""
        ' CBool needs IsManualInv to hold a value; it is passed on so ff_Reverse also clears
        ' ManInvDetail rows.
        Dim isManualInv As Boolean = CBool(sel(0)("IsManualInv"))
        projID = sel(0)("Project ID")


        ' An empty joint flag becomes "0", so CBool(jointInv) below gives False instead of failing
        ' on an empty string.
        If jointInv.Trim = "" Then jointInv = "0"

        lb_Reversed = False
        ' Counts transactions whose LinkedTransactionID points at this one; any count above zero
        ' is treated as an attached late-fee invoice that must be reversed first.
        Dim sSql As String = "SELECT COUNT(TransactionID) FROM TransactionTable "
        ' SQL Server takes the GUID as a quoted braced string; other providers take the {guid
        ' {...}} literal form.
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            sSql += "WHERE LinkedTransactionID = '{" & tID & "}';"
        Else
            sSql += "WHERE LinkedTransactionID = {guid {" & tID & "}};"
        End If

        Dim lnLateFee As String
        Try
            lnLateFee = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            Dim strLateFeeMessage As String = ""

            ' An empty scalar result counts as zero. If the query throws, the empty Catch leaves
            ' lb_HasLateFee False and the reversal goes ahead.
            If lnLateFee = "" Then lnLateFee = "0"
            If CDec(lnLateFee) > 0 Then
                strLateFeeMessage = "The following invoice was not reversed because there is an associated late fee" _
                            & "\n" _
                            & "invoice. Please reverse the late fee invoice first for the following invoice:" _
                            & "\n" _
                            & "\n"
                strLateFeeMessage += invnum.Trim & "\n"

                lb_HasLateFee = True
                Alert.Show(strLateFeeMessage)
            Else
                lb_HasLateFee = False
            End If

        Catch
        End Try



        If Not lb_HasLateFee Then

            ' CheckPayment is passed as 0; ff_Reverse does its own payment check and reports its
            ' own failures, so a False result just ends here.
            lb_Reversed = ff_Reverse(0, invnum, tID, CBool(jointInv), isManualInv, projID)
            If lb_Reversed = True Then
                fp_RetrieveInvoices(False)
                ' The grid is rebound after the delete, so the old selected index may no longer
                ' exist; it resets to the first row when any rows remain.
                If gridIR.Items.Count > 0 Then
                    gridIR.SelectedIndex = 0
                End If

                ' The message follows the link caption: any text other than "Reverse" reports the
                ' invoices as voided.
                If lnkReverse.Text.Trim <> "Reverse" Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Selected Invoice(s) were Voided  Successfully!'); </script>")
                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Selected Invoice(s) were Reversed Successfully!'); </script>")
                End If
                Exit Sub
            Else
                Exit Sub
            End If
        End If
    End Sub
    ''' <summary>
    ''' Puts a value into a TextBox inside a template column of the given grid row; a control that
    ''' FindControl cannot find is skipped.
    ''' </summary>
    Private Sub fp_SetTemplateCellValue(ByVal rowID As Integer, ByVal controlName As String, ByVal value As Object)
        'Used for setting values from template column controls

        Dim d As TextBox

        d = CType(gridIR.Items(rowID).FindControl(controlName), TextBox)

        If Not d Is Nothing Then
            d.Text = value
        End If
    End Sub

    ''' <summary>
    ''' Reverses one invoice. It stops if any transaction with this invoice number has a payment. It
    ''' builds sFilter, a WHERE clause for TransactionTable, and sFilter2, a plain condition on
    ''' TransactionIDs for related tables. It may archive the rows first, then deletes them, resets
    ''' billing, schedule, time and expense links, renames journal links, and may roll back the
    ''' project's invoice counter. It returns True only when every step runs.
    ''' </summary>
    Private Function ff_Reverse(ByVal CheckPayment As Integer, ByVal InvNum As String, ByVal TransactionID As String, ByVal Joint As Boolean, ByVal IsManualInv As Boolean, ByVal ProjectID As String) As Boolean

        ' Any error jumps to L0, which tells the user and returns False. Statements already run
        ' before the error stay applied, because each one executes on its own with no surrounding
        ' transaction.
        On Error GoTo L0

        Dim sSql As String = String.Empty
        Dim sFilter As String = String.Empty
        Dim sMessage As String = String.Empty
        Dim sFilter2 As String = String.Empty
        Dim wrkReader As OleDb.OleDbDataReader = Nothing
        Dim wrkCmd As OleDb.OleDbCommand = Nothing

        Dim blShowLateFeeInv As Boolean = False
        ' This checkbox decides whether the billing schedule, expense and time entries get their
        ' billed status reset further down.
        If chkShowLateFeeInv.Checked = True Then
            blShowLateFeeInv = True
        Else
            blShowLateFeeInv = False
        End If

        Dim reversed As Boolean = False

        'Check for payments first
        sSql = "SELECT TransactionTable.PayID FROM TRansactionTable "
        If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
            ' SQL Server converts PayID to text so it can be compared with an empty string.
            sSql = sSql & " WHERE ((CONVERT(VARCHAR(40),TransactionTable.PayID) <> '') AND (TransactionTable.PayID Is Not Null) "
        Else
            sSql = sSql & " WHERE ((TransactionTable.PayID <> '') AND (TransactionTable.PayID Is Not Null) "
        End If
        ' Matches on invoice number, not transaction ID, so a payment on any transaction of a
        ' joint invoice blocks the reversal.
        sSql = sSql & " AND (TransactionTable.TransactionInvNum = '" & ff_SqlText(InvNum.Trim) & "'));"


        wrkCmd = New OleDb.OleDbCommand(sSql, Session("cnGlobal"))
        wrkReader = wrkCmd.ExecuteReader
        If wrkReader.Read Then
            sMessage = "Invoice #:" & InvNum.Trim & " can not be reversed until you delete the payments " _
                       & "associated with this invoice."
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('" & sMessage & "'); </script>")
            wrkReader.Close()
            wrkReader = Nothing
            wrkCmd = Nothing
            ' Returns False; the payment message is the only feedback the caller gets.
            Return reversed
        End If
        wrkReader.Close()
        wrkReader = Nothing
        Dim sTmpTransID As String = ""

        Dim bShowMethods As Boolean = False
        Dim bCheckUsedWUD As String

        If Not Joint Then
            ' For a single invoice both filters select just the passed TransactionID.
            sFilter2 = " (TransactionID = '{" & TransactionID.Trim & "}')"
            sFilter = " WHERE (TransactionTable.TransactionID = '{" & TransactionID.Trim & "}') "
            sTmpTransID = TransactionID.Trim
            sTmpTransID = sTmpTransID.Replace("{", "")
            sTmpTransID = sTmpTransID.Replace("}", "")
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                bCheckUsedWUD = "SELECT UsedWUD FROM TransactionTable WHERE TransactionID = '{" & TransactionID.Trim & "}';"
            Else
                bCheckUsedWUD = "SELECT UsedWUD FROM TransactionTable WHERE TransactionID = {guid {" & TransactionID.Trim & "}};"
            End If
            ' An empty result from the UsedWUD scalar leaves bShowMethods False; otherwise the
            ' text is converted with CBool.
            bCheckUsedWUD = gf_ExecuteQueryScalar(bCheckUsedWUD, Session("cnGlobal"))

            If bCheckUsedWUD <> "" Then
                bShowMethods = CBool(bCheckUsedWUD)
            End If
        Else
            If Joint = True Then
                ' wrkCmd, created for the payment check, is reused for this query and every later
                ' statement, so that creation must stay ahead of both branches.
                sSql = "SELECT TransactionTable.TransactionID, UsedWUD FROM TransactionTable WHERE TransactionInvNum = '" & ff_SqlText(InvNum.Trim) & "';"
                wrkCmd.CommandText = sSql
                wrkReader = wrkCmd.ExecuteReader
                Do While wrkReader.Read
                    If sFilter2 <> "" Then sFilter2 += " OR "
                    ' Builds an OR list such as "(TransactionID = '{A}') OR (TransactionID =
                    ' '{B}')", used later in the deletes and updates of ManInvDetail,
                    ' BillingScheduleDetail, ExpenseLog and TimeEntry.
                    sFilter2 += "(TransactionID = '{" & wrkReader("TransactionID").ToString & "}')"
                    If bShowMethods = False Then
                        If Not IsDBNull(wrkReader("UsedWUD")) Then
                            bShowMethods = CBool(wrkReader("UsedWUD"))
                        End If
                    End If
                Loop
                wrkReader.Close()
                wrkReader = Nothing
                ' For joint invoices the delete filter selects every row with the invoice number
                ' whose PayID is null.
                sFilter = " WHERE (TransactionTable.TransactionInvNum = '" & ff_SqlText(Trim(InvNum)) & "' "
                sFilter += " AND (TransactionTable.PayID is Null))"
            End If
        End If
        ' When the FRMINVREV_VOIDINVOICES setting is on (default "0"), rows are copied to
        ' TransactionArchive before the delete and the project invoice counter is left untouched.
        Dim bIsArchiveInvSet As Boolean = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMINVREV_VOIDINVOICES", "0", False, ""))
        If bIsArchiveInvSet = True Then
            ' With archiving on, a row already marked void returns False and nothing is deleted.
            If CType(gridIR.SelectedItem.FindControl("chkIsVoid"), CheckBox).Checked = False Then
                If Not ff_CopyInvoice(sFilter) Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('The invoice could not be archived and was not reversed.'); </script>")
                    Return reversed
                End If
                ' LastUpdated is written as an ISO date string for SQL Server and as a decimal
                ' date for other providers.
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), "UPDATE TransactionArchive SET LastUpdated='" & gf_ConvertDateToISOFormat(Date.UtcNow) & "' WHERE TransactionInvNum = '" & ff_SqlText(InvNum.Trim) & "';")
                Else
                    gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), "UPDATE TransactionArchive SET LastUpdated=" & gf_GetDecimalDate(Date.UtcNow) & " WHERE TransactionInvNum = '" & ff_SqlText(InvNum.Trim) & "';")
                End If

            Else
                Return reversed
            End If
        End If

        sSql = "DELETE FROM TransactionTable "
        sSql = sSql & sFilter & ";"

        ' For a voided row, Replace swaps every "TransactionTable" in the statement, including
        ' names in the filter, so the delete runs on TransactionArchive. Billing, time and expense
        ' entries are then left as they are.
        If CType(gridIR.SelectedItem.FindControl("chkIsVoid"), CheckBox).Checked = True Then
            sSql = Replace(sSql, "TransactionTable", "TransactionArchive")
            wrkCmd.CommandText = sSql
            wrkCmd.ExecuteNonQuery()

            If IsManualInv Then
                sSql = "DELETE FROM ManInvDetail  WHERE " & sFilter2 & ";"
                wrkCmd.CommandText = sSql
                wrkCmd.ExecuteNonQuery()
            End If
        Else
            wrkCmd.CommandText = sSql
            wrkCmd.ExecuteNonQuery()

            If IsManualInv Then
                sSql = "DELETE FROM ManInvDetail  WHERE " & sFilter2 & ";"
                wrkCmd.CommandText = sSql
                wrkCmd.ExecuteNonQuery()
            End If

            ' The recurring schedule is deleted unless the session IsVoidInv flag is True, and it
            ' is keyed on the single TransactionID passed in.
            If Session("IsVoidInv") = False Then
                'Delete the recurring schedule
                sSql = "DELETE FROM RecurringSchedules WHERE TransactionID="
                If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                    sSql += "'{" & TransactionID.Trim & "}';"
                Else
                    sSql += "{guid {" & TransactionID.Trim & "}};"
                End If
                wrkCmd.CommandText = sSql
                wrkCmd.ExecuteNonQuery()
            End If
            'If user chose to reverse the late fee invoice also then we don't reset the billed status of expenselog, Timeentry and Billing schedule entries.
            If blShowLateFeeInv = False Then
                ' Frees every billing schedule entry tied to any of the invoice's transactions so
                ' it can be invoiced again.
                sSql = "UPDATE BillingScheduleDetail "
                sSql = sSql & " SET TransactionID = Null, BSDStatus = Null "
                sSql = sSql & " WHERE (" & sFilter2 & ");"
                wrkCmd.CommandText = sSql
                wrkCmd.ExecuteNonQuery()
            End If
            If blShowLateFeeInv = False Then

                sSql = "UPDATE ExpenseLog "
                sSql = sSql & " SET ELBilled = 'N', TransactionID = Null "
                sSql = sSql & " WHERE (" & sFilter2 & ");"
                wrkCmd.CommandText = sSql
                wrkCmd.ExecuteNonQuery()

            End If
            If blShowLateFeeInv = False Then
                sSql = "UPDATE TimeEntry "
                sSql = sSql & " SET TEBillStatus = 'N', TransactionID = NULL "
                ' When FRMINVREV_REVERSE_WUD is anything other than "0", the freed time entries
                ' also get WUD=1.
                If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMINVREV_REVERSE_WUD", "0", False, "") <> "0" Then
                    sSql = sSql & ",WUD=1 "
                End If
                sSql = sSql & " WHERE (" & sFilter2 & ");"
                wrkCmd.CommandText = sSql
                wrkCmd.ExecuteNonQuery()

            End If

        End If

        ' Journal entries linked to the invoice get a "REV-" prefix, e.g. "1005" becomes
        ' "REV-1005", so they no longer match the invoice number.
        sSql = "UPDATE ProjectJournal Set LinkID='REV-" & ff_SqlText(InvNum.Trim) & "' WHERE LinkID='" & ff_SqlText(InvNum) & "'"
        wrkCmd.CommandText = sSql
        wrkCmd.ExecuteNonQuery()

        ' For joint invoices the passed ProjectID is replaced by the project whose prefix, number
        ' and postfix join to the invoice number, e.g. "P-" + "0042" + "" = "P-0042". COALESCE
        ' (SQL) or IIF (other providers) turns null parts into empty strings.
        If Joint Then
            sSql = "SELECT ProjectID FROM Project WHERE ("
            If Session("gs_DataProvider").ToString.Trim.ToUpper = "SQL" Then
                sSql += "COALESCE(InvPrefix, '') + COALESCE(InvNum,'') + COALESCE(InvPostFix,'')"
            Else
                sSql += "IIF(InvPrefix = NULL ,'',InvPrefix) & IIF(InvNum = NULL ,'',InvNum) & IIF(InvPostFix = NULL ,'',InvPostFix)"
            End If
            sSql = sSql & ")='" & ff_SqlText(InvNum) & "'"
            ProjectID = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))

        End If



        'auto decrement invoice number by one from the project table if it's the last Invoice created  
        Dim dtProject As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix FROM Project WHERE ProjectID='" & ff_SqlText(ProjectID) & "'", 0, 10, CInt(Session("MaximumRecords")), True)


        ' The counter only rolls back when archiving is off, and only when the project row was
        ' found.
        If bIsArchiveInvSet = False Then
            If dtProject.Rows.Count > 0 Then
                ' With custom numbering, the counter drops by one only if this invoice is the
                ' project's current number: for "P-0042", InvNum becomes '41'.
                If dtProject.Rows(0)("UseCustomInvNum") = True Then
                    If InvNum.Trim = dtProject.Rows(0)("InvPrefix").ToString.Trim & dtProject.Rows(0)("InvNum").ToString.Trim & dtProject.Rows(0)("InvPostFix").ToString.Trim Then
                        gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), "UPDATE Project SET InvNum = '" & CLng(dtProject.Rows(0)("InvNum")) - 1 & "' WHERE ProjectID = '" & ff_SqlText(ProjectID.Trim) & "';")
                    End If
                Else
                    ' Otherwise the session LastInvNum, with braces stripped, is compared
                    ' case-insensitively with the invoice number, and on a match it is passed to
                    ' gf_AutoIncrement with True.
                    Dim sLastInvNum As String = Replace(Replace(CStr(Session("LastInvNum")), "{", ""), "}", "")
                    If sLastInvNum.ToUpper = InvNum.ToUpper Then gf_AutoIncrement(CType(Session("LastInvNum"), String), "LastInvNum", True, "INV")
                End If
            End If
        End If

        reversed = True
        ' The log action is "Voided" only when the link text is exactly "Void"; otherwise it is
        ' "Reverse".
        WriteToEventLogFile(CStr(Session("gs_UserID")), "Invoice Review", IIf(lnkReverse.Text = "Void", "Voided", "Reverse"), InvNum.Trim)
        wrkCmd = Nothing
        Return reversed
L0:
        On Error Resume Next
        ' Inside the handler Resume Next does not hold a second error, which would escape the
        ' function as a server error page; so the reader is closed only while it is still set.
        If Not wrkReader Is Nothing AndAlso Not wrkReader.IsClosed Then wrkReader.Close()
        Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('An error stopped the reversal of the invoice. Changes made before the error were kept: please check the invoice and its time and expense entries.'); </script>")

        Return reversed
    End Function

    ''' <summary>
    ''' Copies the TransactionTable rows matched by ls_filter into TransactionArchive with SELECT *,
    ''' so the two tables need matching column order. Returns True only if the insert ran without an
    ''' exception.
    ''' </summary>
    Private Function ff_CopyInvoice(ByVal ls_filter As String) As Boolean
        Dim ls_sql As String
        Dim inv_con As OleDb.OleDbConnection
        Dim lb_success As Boolean

        Try
            ls_sql = "Insert into TransactionArchive  SELECT * FROM TransactionTable " & ls_filter & ";"

            inv_con = Session("cnGlobal")

            ' gf_ExecuteQuery swallows errors, so the copy runs on its own command and a failure
            ' reaches the Catch below.
            Dim inv_cmd As New OleDb.OleDbCommand(ls_sql, inv_con)
            inv_cmd.ExecuteNonQuery()
            lb_success = True
        Catch ex As Exception
            lb_success = False
        End Try
        Return lb_success

    End Function

    ''' <summary>
    ''' Nothing becomes an empty string; "O'Neil" becomes "O''Neil".
    ''' </summary>
    Private Shared Function ff_SqlText(ByVal value As String) As String
        'doubles single quotes so the value stays inside a SQL string literal
        If value Is Nothing Then Return String.Empty
        Return value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Posts the selected invoice. If its number starts with "&lt;", every transaction with that
    ''' number gets the project's next invoice number and IsDraft is cleared. Otherwise its
    ''' transactions get TransactionInvSendBillFlag 'B'. Either way the grid is then reloaded and
    ''' recolored.
    ''' </summary>
    Private Sub fp_MarkPrinted()

        Dim lb_temp As Boolean = True
        Dim sFilter As String = String.Empty
        Dim InvoiceNo As String = String.Empty


        If gridIR.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Nothing selected.'); </script>")
            Exit Sub
        End If

        Dim updateFinished As Boolean = False

        Dim dtIR As DataTable = CType(Session("dtIR"), DataTable)
        Dim sel() As DataRow
        sel = dtIR.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(0).Text)

        Dim stat As String = sel(0)("TransactionInvSendBill") & ""
        InvoiceNo = sel(0)("Inv#") & ""
        Dim tID As String = sel(0)("TransactionID") & ""
        ' An empty joint flag means not joint; any other value goes through CBool.
        Dim jointInv As Boolean = If((sel(0)("TransactionJointInv") & "").Trim = "", False, CBool(sel(0)("TransactionJointInv") & ""))

        Dim flagPosted As Boolean = False

        ' Only the first character is checked: a leading "<" sends the invoice to the renumbering
        ' branch.
        If InvoiceNo.Substring(0, 1) = "<" Then
            flagPosted = True
        Else
            flagPosted = False
        End If

        Dim sSql As String

        If Not flagPosted Then
            If Not jointInv Then
                sFilter = " WHERE (TransactionTable.TransactionID = '{" & tID & "}') "
            Else
                If jointInv = lb_temp Then
                    ' A joint invoice posts every transaction with its number that has no payment,
                    ' with PayID either null or empty.
                    sFilter = " WHERE (TransactionTable.TransactionInvNum = '" & ff_SqlText(InvoiceNo.Trim) & "' "
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        sFilter += " AND (TransactionTable.PayID is Null or CONVERT(VARCHAR(40),TransactionTable.PayID) ='')" _
                        + ")"
                    Else
                        sFilter += " AND (TransactionTable.PayID is Null or TransactionTable.PayID ='')" _
                        + ")"
                    End If
                End If
            End If

            sSql = "UPDATE TransactionTable "
            sSql = sSql & "SET TransactionTable.TransactionInvSendBillFlag = 'B' "
            sSql = sSql & sFilter & ";"

            ' The success alert is shown only in this branch; the renumbering branch ends without
            ' a message.
            updateFinished = True
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql)

        Else
            ' Asks ff_funGetNextInvNo for the project's next number and strips braces before it
            ' replaces the draft number on every matching transaction.
            Dim CurrentInvoiceNumber As String = ff_funGetNextInvNo(sel(0)("Project ID"))
            CurrentInvoiceNumber = Replace(Replace(CurrentInvoiceNumber, "{", ""), "}", "")


            sSql = "UPDATE TransactionTable SET TransactionInvNum = '" & ff_SqlText(CurrentInvoiceNumber) & "', IsDraft = 0 WHERE "
            sSql = sSql & "TransactionInvNum = '" & ff_SqlText(InvoiceNo) & "';"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql)
        End If


        If updateFinished = True Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Selected Invoice(s) were successfully Posted!'); </script>")
        End If

        ' The grid must be rebound before fp_ApplyColorCode, because coloring reads the current
        ' grid items and their dtIR rows.
        fp_RetrieveInvoices(False)
        fp_ApplyColorCode()
    End Sub

End Class
End Namespace
