' Saves a vendor bill from the page's header fields and builds the activity and expense pick list
' for its line items. A save click runs fp_SaveChanges and fp_ClearLineItem, sets the New and
' Submit controls from session permission flags, then looks up the bill's ID by its number and
' refills the grid. fp_AddinVendorBillTable turns the date dropdowns into provider-specific SQL
' literals and checks the bill date against the session closing date. It then updates the row if
' the bill number already exists, or inserts a new row with a fresh GUID. The page fields
' ls_VBdate, ls_VBduedate, VendorGuid and blnIsClosed carry state between these steps, while
' Session holds the shared connection, the provider name and the permission flags.
Namespace RenneLin
Partial Class frmVendorBills
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

    ''' <summary>
    ''' Both the image and link save buttons end here; sender and e are never read, which is why
    ''' lnkSave can pass Nothing for both.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, _
        ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click

        Dim ls_Id As String
        fp_SaveChanges()
        fp_ClearLineItem()
        ' After each save, the New and Submit buttons and their links take their enabled state
        ' from the session permission flags.
        cmdNew.Enabled = CBool(Session("giVB_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("giVB_AllowAddNew"))

        cmdSubmit.Enabled = CBool(Session("giVB_AllowSubmit"))
        lnkSubmit.Enabled = CBool(Session("giVB_AllowSubmit"))

        ' The bill ID is fetched by bill number because fp_fillGrid takes the ID; single quotes in
        ' the number are doubled so the SQL literal stays closed.
        ls_Id = gf_ExecuteQueryScalar("SELECT VendorBillID " & _
                       "FROM VendorBill " & _
                       "WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", _
                        CType(Session("cnGlobal"), OleDb.OleDbConnection))
        fp_fillGrid(ls_Id, 0)

    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles lnkSave.Click
        cmdSave_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Counts bills with the given number through a positional OleDb parameter, sending a null
    ''' number as an empty string; any count above zero raises a browser alert and returns True.
    ''' </summary>
    Private Function ff_IsDuplicateVBID(ByVal NewBillNo As String) As Boolean

        Dim ls_Sql As String = "SELECT Count(*) FROM VendorBill where BillNumber=?;"
        Dim LoFun_Cmd As New OleDb.OleDbCommand(ls_Sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        LoFun_Cmd.Parameters.AddWithValue("@BillNumber", If(NewBillNo, String.Empty))

        Try
            If LoFun_Cmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Bill ID. Bill ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        Finally
            ' Finally runs after either Return, so the command is disposed on every path.
            LoFun_Cmd.Dispose()
            LoFun_Cmd = Nothing
            ls_Sql = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Runs a statement whose ? placeholders are filled in the order the values are passed; OleDb
    ''' binds by position, so the "?" names are ignored and a value out of order lands in the wrong
    ''' column. Null values become empty strings.
    ''' </summary>
    Private Sub fp_ExecuteWithValues(ByVal as_Sql As String, ByVal ParamArray as_Values() As String)
        Dim lo_Cmd As New OleDb.OleDbCommand(as_Sql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Try
            For Each ls_Value As String In as_Values
                lo_Cmd.Parameters.AddWithValue("?", If(ls_Value, String.Empty))
            Next
            lo_Cmd.ExecuteNonQuery()
        Finally
            lo_Cmd.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Yields " NULL" when any of the three dropdowns still shows its placeholder. Otherwise it
    ''' yields a Jet #...# literal or a quoted literal, each ending with a comma so it can be
    ''' spliced straight into a column list. The result is also left in the ls_VBdate field.
    ''' </summary>
    Private Function VBill_Date() As String
        If ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY" Then
            ls_VBdate = " NULL"
        Else

            ls_VBdate = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, _
                ddYear.SelectedValue)
            If UCase(Session("gs_DataProvider")) = "JET" Then
                ls_VBdate = " #" & CDate(ls_VBdate) & "#, "
            Else
                ls_VBdate = "'" & CDate(ls_VBdate) & "',"
            End If
        End If
        Return ls_VBdate
    End Function

    Private Sub fp_AddinVendorBillTable()

        Dim ls_Sql As String
        Dim dt As DateTime = Now()

        Try

            ' A fresh GUID is drawn on every save, but only the insert branch writes it, as the
            ' new VendorBillID.
            VendorGuid = Guid.NewGuid()

            ls_VBdate = VBill_Date()

            ' When the grid already has rows, the closing-date check reads the date that the last
            ' successful save stored in Session; when the grid is empty, it checks the newly
            ' chosen date instead.
            If gridVendorBills.Items.Count > 0 Then

                If CDate(Session("ls_VBdate")) <= Session("gs_ClosingDate") Then

                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill date cannot be older than the closing date.'); </script>")
                    blnIsClosed = True
                    Exit Sub
                Else
                    blnIsClosed = False
                End If
            Else
                ' The quotes and comma added by VBill_Date are stripped before CDate. An unset
                ' date (" NULL") cannot be converted, so CDate throws and the Catch below reports
                ' a failed save.
                If gridVendorBills.Items.Count = 0 And CDate(ls_VBdate.Replace("'", "").Replace(",", "")) <= CDate(Session("gs_ClosingDate")) Then

                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Vendor Bill date cannot be older than the closing date.'); </script>")
                    blnIsClosed = True
                    Exit Sub
                Else
                    blnIsClosed = False
                End If
            End If

            'Check if Due Date is entered
            If ddDuemonth.SelectedValue = "MM" Or ddDueDay.SelectedValue = "DD" Or _
                ddDueYear.SelectedValue = "YYYY" Then
                ' Unlike the bill date, an unset due date is allowed and is written as SQL NULL;
                ' the trailing comma keeps the column list intact.
                ls_VBduedate = "NULL,"
            Else
                ls_VBduedate = gf_ConvertDateToString(ddDueDay.SelectedValue, ddDuemonth.SelectedValue, ddDueYear.SelectedValue)

                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_VBduedate = " #" & CDate(ls_VBduedate) & "#, "
                Else
                    ls_VBduedate = " '" & CDate(ls_VBduedate) & "',"
                End If
            End If

            'check if bill number already exist
            Dim ls_Str As String = "SELECT COUNT(*) FROM VendorBill where BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';"
            Dim ls_TotalItems As String = ""

            ' An empty result skips both the update and the insert, so nothing is saved and no
            ' alert is shown.
            ls_TotalItems = gf_ExecuteQueryScalar(ls_Str, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            If ls_TotalItems <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ' Both dates are rebuilt through MakeUSDATE from their already formatted text,
                    ' so the literal sent to the database has one fixed layout; a NULL due date is
                    ' left as it is.
                    ls_VBdate = "#" & MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "#,"
                    If ls_VBduedate <> "NULL," Then ls_VBduedate = "#" & MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "")), False) & "#,"
                Else
                    ls_VBdate = "'" & MakeUSDATE(CDate(ls_VBdate.Replace("'", "").Replace(",", "")), False) & "',"
                    If ls_VBduedate <> "NULL," Then ls_VBduedate = "'" & MakeUSDATE(CDate(ls_VBduedate.Replace("'", "").Replace(",", "")), False) & "',"
                End If
                ' A count above zero means the bill number exists, so the row is updated; zero
                ' takes the insert path.
                If CInt(ls_TotalItems) > 0 Then 'item found - update it
                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ls_Sql = "UPDATE VendorBill SET "
                        ls_Sql = ls_Sql & "BillDate= " & ls_VBdate & ""
                        ls_Sql = ls_Sql & "VendorID = ?, "
                        ls_Sql = ls_Sql & "BillMemo = ?, "
                        ls_Sql = ls_Sql & "BillRef = ?, "
                        ls_Sql = ls_Sql & "BillDueDate =" & ls_VBduedate & ""
                        ' LastUpdated is stamped with the current time converted to UTC.
                        ls_Sql = ls_Sql & "LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#"
                        ls_Sql = ls_Sql & " WHERE BillNumber = ?;"
                    Else
                        ls_Sql = "UPDATE VendorBill SET "
                        ls_Sql = ls_Sql & "BillDate= " & ls_VBdate & ""
                        ls_Sql = ls_Sql & "VendorID = ?, "
                        ls_Sql = ls_Sql & "BillMemo = ?, "
                        ls_Sql = ls_Sql & "BillRef = ?, "
                        ls_Sql = ls_Sql & "BillDueDate =" & ls_VBduedate & ""
                        ls_Sql = ls_Sql & "LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                        ls_Sql = ls_Sql & " WHERE BillNumber = ?;"
                    End If
                    ' The permission check runs after the SQL is built but before anything is
                    ' executed; a refusal also clears the memo box and ends the save.
                    If Session("giVB_AllowUpdate") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Update Record, Please contact your System Administrator.'); </script>")
                        txtMemo.Text = ""
                        blnIsClosed = True
                        Exit Sub
                    End If
                    ' The values follow the placeholder order VendorID, BillMemo, BillRef,
                    ' BillNumber; only the bill number is trimmed here.
                    fp_ExecuteWithValues(ls_Sql, txtVendorID.Text, txtMemo.Text, txtReference.Text, txtBillNo.Text.Trim)

                    'Write to Event Log
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "Modify", txtBillNo.Text)
                    ' The saved date is kept in Session in the form gf_ConvertDateToString
                    ' produces; it feeds the closing-date check on the next save while the grid
                    ' has rows.
                    Session("ls_VBdate") = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)

                Else ' insert new item
                    'check Duplicate VB ID
                    If ff_IsDuplicateVBID(txtBillNo.Text) = True Then Exit Sub

                    If UCase(Session("gs_DataProvider")) = "JET" Then
                        ' The placeholders here run BillNumber, VendorID, BillMemo, BillRef, with
                        ' the two date literals and the timestamp spliced in between them.
                        ls_Sql = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_Sql = ls_Sql & "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"
                        ' Jet takes the GUID wrapped in braces; the other provider gets it bare.
                        ls_Sql = ls_Sql & " VALUES ('{" & VendorGuid.ToString & "}',?," & ls_VBdate
                        ls_Sql = ls_Sql & "?,?," & ls_VBduedate
                        ls_Sql = ls_Sql & "?,#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
                    Else
                        ls_Sql = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_Sql = ls_Sql & "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"

                        ls_Sql = "INSERT INTO VendorBill(VendorBillID,BillNumber,BillDate, "
                        ls_Sql = ls_Sql & "VendorID,BillMemo,BillDueDate,BillRef,LastUpdated)"
                        ls_Sql = ls_Sql & " VALUES ( '" & VendorGuid.ToString & "',?," & ls_VBdate
                        ls_Sql = ls_Sql & "?,?," & ls_VBduedate
                        ls_Sql = ls_Sql & "?,'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
                    End If
                    If Session("giVB_AllowAddNew") = False Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permission to Add New record, Please contact your System Administrator.'); </script>")
                        blnIsClosed = True
                        Exit Sub
                    End If
                    ' The arguments match the insert's placeholder order: bill number, vendor,
                    ' memo, reference, all trimmed.
                    fp_ExecuteWithValues(ls_Sql, txtBillNo.Text.Trim, txtVendorID.Text.Trim, txtMemo.Text.Trim, txtReference.Text.Trim)

                    'save last Invoice Num saved if auto-num checked
                    gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "VB_LASTVBNUM", CStr(ViewState("VBInvNumFull")), False, "")

                    'Write to Event Log
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "New", txtBillNo.Text)

                    Session("ls_VBdate") = gf_ConvertDateToString(ddday.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
                    ' The journal link and image are enabled only after an insert succeeds.
                    lnklistProjJournal.Enabled = True
                    imgJournal.Enabled = True

                End If
            End If ' end duplicate check end now
        Catch ex As Exception
            ' Any exception in the steps above, such as a date CDate cannot read or a failed
            ' command, ends here with one generic alert and blnIsClosed set.
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Unable to save the vendor bill.'); </script>")
            blnIsClosed = True
        End Try

    End Sub

    ''' <summary>
    ''' Resets the header and line-item inputs for a new bill; units default to 1, and the grid is
    ''' refilled for an empty bill ID.
    ''' </summary>
    Sub fp_ClearControls()
        txtVendorID.Text = ""
        txtReference.Text = ""
        txtMemo.Text = ""

        txtReference.Text = ""
        txtProj.Text = ""
        txtActivity.Text = ""
        TxtDescription.Text = ""
        txtUnits.Text = "1"
        txtrate.Text = ""
        txtAmount.Text = ""
        txtNewMemo.Text = ""
        chkdServiceOrExp.Checked = False

        txtBillNo.Text = ""
        chkXtra.Checked = False
        chkBillable.Checked = False

        fp_fillGrid(String.Empty, 0)

    End Sub

    ''' <summary>
    ''' Builds one text column per row, made of ID, description, the word Service or Expense, and
    ''' cost joined by " |. ". Activities and expenses are combined by UNION, and the table is
    ''' stored in Session under VBActivityExpense.
    ''' </summary>
    Private Sub fp_FillActExpItems()
        Dim LocalTempDataTable As DataTable = New DataTable

        Dim ls_selectcommand As String

        ' Jet concatenates with & and replaces a null cost through iif/isnull; the other provider
        ' uses + with ISNULL, and CONVERT turns the cost into text so that + concatenates instead
        ' of adding.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_selectcommand = "SELECT Activity.ActivityID & ' |. ' & Activity.ActivityDescription & ' |. ' & 'Service' " & _
                " & ' |. ' & iif(isnull(Activity.AC_CostRate),'0',Activity.AC_CostRate) as ID " & _
                "FROM Activity "
        Else
            ls_selectcommand = "SELECT Activity.ActivityID + ' |. ' + Activity.ActivityDescription + ' |. ' + 'Service' " & _
                "+ ' |. ' + CONVERT(VARCHAR(40),ISNULL(Activity.AC_CostRate,0)) as ID" & _
                " FROM Activity  "
        End If

        'Skip where Employee is not assigned to the Activity
        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
        And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ' The restriction applies only when the skip flag is off, security is on and the user
            ' is not SUPERVISOR. In that case only activities linked to the user in
            ' EmployeeControl with ControlType 2 are listed; expenses use 3 below.
            ls_selectcommand = ls_selectcommand & " INNER JOIN EmployeeControl ON Activity.ActivityID= EmployeeControl.ControlID "
            ls_selectcommand += " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") _
            & "') AND (EmployeeControl.ControlType=2) "
            ls_selectcommand = ls_selectcommand & "AND (Activity.IsInActive<>-1)"
        Else
            ' Inactive rows, marked -1, are excluded in both branches, so each WHERE clause exists
            ' and the optional filter can begin with AND.
            ls_selectcommand = ls_selectcommand & "WHERE (Activity.IsInActive<>-1) "
        End If

        Dim ls_ActivityFilter As String = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), _
        "ACTIVITY_FILTERS", "", True, CStr(UCase(Session("gs_UserID"))))

        ' The per-user filter setting is inserted as it stands inside IN (...), so it must already
        ' be a valid SQL list; it is applied only when the Filters box is checked.
        If chkFilters.Checked AndAlso ls_ActivityFilter <> "" Then
            ls_selectcommand += " AND Activity.ActivityID IN (" & ls_ActivityFilter & ") "
        End If

        ' UNION also drops rows that come out identical in both halves.
        ls_selectcommand += " UNION "
        If UCase(Session("gs_DataProvider")) = "JET" Then
            ls_selectcommand = ls_selectcommand + "SELECT Expense.ExpID & ' |. ' & Expense.ExpDescription & ' |. ' & 'Expense' & ' |. ' " & _
                "& iif(isnull(Expense.ExpCost),'0',Expense.ExpCost) AS ID FROM Expense "
        Else
            ls_selectcommand = ls_selectcommand + "SELECT Expense.ExpID + ' |. ' + Expense.ExpDescription + ' |. ' + 'Expense' + " & _
                "' |. ' + CONVERT(VARCHAR(40),ISNULL(Expense.ExpCost,0)) AS ID FROM Expense "
        End If

        'Skip where Employee is not assigned to the Expense
        If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
        And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
            ls_selectcommand += " INNER JOIN EmployeeControl ON Expense.ExpID= EmployeeControl.ControlID "
            ls_selectcommand += " WHERE (EmployeeControl.EmployeeID='" & Replace(CStr(Session("gs_UserID")), "'", "''") _
            & "') AND (EmployeeControl.ControlType=3) "
            ls_selectcommand += "AND  (Expense.IsInActive<>-1) "

        Else
            ls_selectcommand += "WHERE (Expense.IsInActive<>-1)"
        End If

        Dim ls_ExpenseFilter As String = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), _
        "EXPENSE_FILTERS", "", True, CStr(UCase(Session("gs_UserID"))))

        If chkFilters.Checked AndAlso ls_ExpenseFilter <> "" Then
            ls_selectcommand += " AND Expense.ExpID IN (" & ls_ExpenseFilter & ") "
        End If

        'Generate ActivityExpense Data Table from database
        LocalTempDataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), ls_selectcommand, 1, 50, 1000, True)

        Session("VBActivityExpense") = LocalTempDataTable

    End Sub

End Class
End Namespace
