Option Strict Off
Option Explicit On

Imports System.Data.OleDb
Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saves the vendor-bill time entry form as a TimeEntry row, reading the form controls, the
    ''' selected row of gridVendorBills and the session values cnGlobal, gs_DataProvider,
    ''' ls_GridVBGuid, ls_GridGuid and giVB_AllowUpdate. It first checks whether any TimeEntry row
    ''' already points at the session's vendor bill. If one does, it builds a positional-parameter
    ''' UPDATE whose SQL literal style depends on whether the provider is JET. If none does, it
    ''' fills a new DataRow and lets an OleDbCommandBuilder insert it. Rates, taxes and Other1–3
    ''' come from fp_getRatesfromSFS, fp_getELMarkup and ff_IsProjectTaxExempted. Passing
    ''' lb_IsEntryBilled while a grid row is selected clears the selection and hands off to
    ''' btnAdd_Click, so nothing is saved.
    ''' </summary>
    Private Sub fp_AddNew2TE(Optional ByVal lb_IsEntryBilled As Boolean = False)

        Try

            ' A billed entry is never edited in place: the selection is cleared and the add
            ' handler runs instead, and this method returns without touching the database.
            If gridVendorBills.SelectedIndex <> -1 Then
                If lb_IsEntryBilled = True Then
                    gridVendorBills.SelectedIndex = -1
                    btnAdd_Click(Nothing, Nothing)
                    Exit Sub
                End If
            End If

            ' AutoApproveTE for the typed project is read once and used later by both paths, where
            ' the string "-1" means auto-approve; the project ID is escaped by doubling single
            ' quotes.
            Dim ls_ATE As String = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & Replace(txtProj.Text, "'", "''") & "';", Session("cnGlobal"))

            Dim activitystr As String
            ' The activity box can hold "ID |. text" from a lookup; only the part before "|." is
            ' kept, so "A12 |. Design" becomes "A12". A separator at position 0 is not cut,
            ' because IndexOf must be greater than 0.
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                activitystr = txtActivity.Text
                txtActivity.Text = activitystr.Substring(0, activitystr.IndexOf("|.")).Trim
            End If
            ' The session GUIDs are rewritten in place into SQL literal form for the provider: JET
            ' gets braces around the bill GUID, and other providers get single quotes, with the
            ' entry GUID as '{...}'. The entry GUID is wrapped only when the bill GUID is present.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                If Session("ls_GridVBGuid") IsNot Nothing Then
                    Session("ls_GridVBGuid") = " {" & Session("ls_GridVBGuid").ToString & "} "
                    If Session("ls_GridGuid") IsNot Nothing Then
                        Session("ls_GridGuid") = "{" & Session("ls_GridGuid").ToString & "}"
                    End If
                End If
            Else
                If Session("ls_GridVBGuid") IsNot Nothing Then
                    Session("ls_GridVBGuid") = "'" & Session("ls_GridVBGuid").ToString & "' "
                    If Session("ls_GridGuid") IsNot Nothing Then
                        Session("ls_GridGuid") = "'{" & Session("ls_GridGuid").ToString & "}' "
                    End If
                End If
            End If

            Dim projstr As String
            ' The project box is cut at " |. " with surrounding spaces, so "P100 |. Main St"
            ' becomes "P100"; unlike the activity box, the result is not trimmed.
            If txtProj.Text.Length > 0 And txtProj.Text.IndexOf(" |. ") > 0 Then
                projstr = txtProj.Text
                txtProj.Text = projstr.Substring(0, projstr.IndexOf(" |. "))
            End If

            ' If any of the three date dropdowns is still on its placeholder, today's date is
            ' used. Otherwise the selected texts are passed in day, month, year order.
            If ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY" Then
                ls_VBdate = ControlHoursChecker.gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                ls_VBdate = ControlHoursChecker.gf_ConvertDateToString(ddday.SelectedItem.Text, ddMonth.SelectedItem.Text, ddYear.SelectedItem.Text)
            End If
            Dim lb_RatePresent As Boolean = False
            Dim ls_Activity As String = ""

            ' The first TEID linked to the session's vendor bill decides the path: a non-empty
            ' result means an update, and an empty one means an insert.
            Dim ls_Sub As String = "SELECT TEID from TimeEntry WHERE VendorBillID=" & Session("ls_GridVBGuid") & ";"
            Dim ls_tID As String = ControlHoursChecker.gf_ExecuteQueryScalar(ls_Sub, Session("cnGlobal"))

            If ls_tID.Trim <> "" Then
                ls_Sub = "SELECT * FROM TimeEntry WHERE  VendorBillID=" & Session("ls_GridVBGuid") & ";"
            Else
                ' A condition that is never true loads no rows but still gives the table the
                ' TimeEntry schema. NewRow then has every column, and the command builder can
                ' generate the INSERT from this SELECT.
                ls_Sub = "SELECT * FROM TimeEntry WHERE 1 = 2 ;"
            End If

            Dim adSubOrders As New OleDbDataAdapter(ls_Sub, CType(Session("cnGlobal"), OleDbConnection))
            Dim dtSubOrders As New DataTable
            Dim cbSubOrders As New OleDbCommandBuilder(adSubOrders)
            adSubOrders.Fill(dtSubOrders)
            'Creating the Row and adding it to the Table

            Dim drSubOrders As DataRow
            drSubOrders = dtSubOrders.NewRow

            ' Update path: the date is wrapped as #...# for JET or '...' otherwise, because it is
            ' concatenated into the SQL text.
            If ls_tID.Trim <> "" Then
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_VBdate = " #" & ControlHoursChecker.MakeUSDATE(ls_VBdate, False) & "# "
                Else
                    ls_VBdate = "'" & ControlHoursChecker.MakeUSDATE(ls_VBdate, False) & "'"
                End If

                ' OleDb binds "?" placeholders by position, not by name. Each AddWithValue must
                ' therefore follow the same order as its "?" in ls_Sub; inserting a clause with a
                ' placeholder anywhere else shifts every later value.
                Dim cmdUpdate As New OleDbCommand()
                If UCase(Session("gs_DataProvider")) = "JET" Then
                    ls_Sub = "UPDATE TimeEntry SET "
                    ls_Sub = ls_Sub & "EmployeeID = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", txtVendorID.Text)
                    ls_Sub = ls_Sub & "TEDescription = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", TxtDescription.Text)


                    ls_Sub = ls_Sub & "ActivityID = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", txtActivity.Text)

                    ' Rate text rules: a numeric, non-zero value such as "45.5" is written as a
                    ' US-format literal, and an empty box or "0" writes 0. Non-numeric text such
                    ' as "abc" adds no TECostRate clause, so the stored cost rate is kept.
                    If IsNumeric(txtrate.Text) AndAlso txtrate.Text <> "Infinity" AndAlso CDbl(txtrate.Text) <> 0 Then
                        If IsNumeric(CDec(txtrate.Text)) Then
                            ls_Sub = ls_Sub & "TECostRate = " & ControlHoursChecker.gf_ConvertNumToUSDecimal(CDec(txtrate.Text)) & ", "
                        End If
                    ElseIf txtrate.Text = "" OrElse (IsNumeric(txtrate.Text) AndAlso CDbl(txtrate.Text) = 0) Then
                        ls_Sub = ls_Sub & "TECostRate = 0 , "
                    End If


                    ' The selected row's activity, cell 4, is cut at "|." so it can be compared
                    ' with the edited activity. The cell text must contain "|.", since otherwise
                    ' IndexOf returns -1 and Substring throws.
                    ls_Activity = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim
                    ls_Sub = ls_Sub & "TEBill = " & IIf(chkBillable.Checked, -1, 0) & ", "


                    ls_Sub = ls_Sub & "TEHours = ?, "
                    ' Hours are cleaned and converted to US decimal text before binding, so a
                    ' locale comma decimal is not stored as typed.
                    cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(ControlHoursChecker.gf_ConvertNumToUSDecimal(ControlHoursChecker.gf_CleanString(txtUnits.Text))))

                    ls_Sub = ls_Sub & "isSub ='-1',"
                    ' CInt of a Boolean gives -1 for True and 0 for False, so the column receives
                    ' '-1' or '0'.
                    ls_Sub = ls_Sub & "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                    ls_Sub = ls_Sub & "VendorBillID = ?, "
                    ' The bill ID is looked up by bill number and bound wrapped in braces.
                    cmdUpdate.Parameters.AddWithValue("?", "{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}")
                    ls_Sub = ls_Sub & "ProjectID = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", txtProj.Text)
                    ls_Sub = ls_Sub & "ProjectName = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(ControlHoursChecker.gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(txtProj.Text, "'", "''") & "';", Session("cnGlobal"))))

                    ' With auto-approve on, the approval columns are left as they are. Otherwise
                    ' they are reset only when the grid's status cell, cell 16, is blank (rendered
                    ' as &nbsp;) or "0", and any other status is kept.
                    If ls_ATE.Trim = "-1" Then

                    ElseIf gridVendorBills.SelectedItem.Cells(16).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(16).Text.Trim = "0" Then
                        ' A blank status is written as 0. The approver becomes the project's
                        ' EmployeeID, and TEPosted is cleared.
                        ls_Sub = ls_Sub & "ApprovalStatus = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(IIf(gridVendorBills.SelectedItem.Cells(16).Text.Trim.Replace("&nbsp;", "") = "", 0, gridVendorBills.SelectedItem.Cells(16).Text.Trim)))
                        ls_Sub = ls_Sub & "ApprovedBy = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(ControlHoursChecker.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & Replace(txtProj.Text, "'", "''") & "';", Session("cnGlobal"))))
                        ls_Sub = ls_Sub & "TEPosted = 0 , "
                    End If
                    If txtNewMemo.Text.Trim <> "" Then
                        ls_Sub = ls_Sub & "TEMemo = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", txtNewMemo.Text)
                        ls_Sub = ls_Sub & "TEMemoExists ='-1',"
                    Else
                        ls_Sub = ls_Sub & "TEMemo = '', "
                        ls_Sub = ls_Sub & "TEMemoExists ='0',"
                    End If

                    Dim num_billRate As Double
                    Dim num_costRate As Double
                    ' The rate lookup fills num_billRate and num_costRate through ByRef arguments
                    ' and returns whether a rate was found; only the bill rate is used here.
                    lb_RatePresent = fp_getRatesfromSFS(txtProj.Text, txtVendorID.Text, ControlHoursChecker.gf_CleanString(txtActivity.Text), num_billRate, num_costRate)

                    ' A found bill rate is written only when the project or activity differs from
                    ' the selected grid row, so an unchanged entry keeps its stored bill rate.
                    ' Without a found rate, the typed rate follows the same text rules as the cost
                    ' rate, and only when the activity changed.
                    If lb_RatePresent = True Then
                        If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_Activity <> txtActivity.Text.Trim Then
                            ls_Sub = ls_Sub & "TEBillRate = " & num_billRate & ", "
                        End If
                    Else
                        If ls_Activity <> txtActivity.Text.Trim Then
                            If IsNumeric(txtrate.Text) AndAlso txtrate.Text <> "Infinity" AndAlso CDbl(txtrate.Text) <> 0 Then
                                If IsNumeric(CDec(txtrate.Text)) Then
                                    ls_Sub = ls_Sub & "TEBillRate = " & ControlHoursChecker.gf_ConvertNumToUSDecimal(CDec(txtrate.Text)) & ", "
                                End If
                            ElseIf txtrate.Text = "" OrElse (IsNumeric(txtrate.Text) AndAlso CDbl(txtrate.Text) = 0) Then
                                ls_Sub = ls_Sub & "TEBillRate = 0 , "
                            End If
                        End If
                    End If
                    ' For a tax-exempt project, the three taxes are zeroed only if the project
                    ' changed. For other projects, they are re-read from the Activity table only
                    ' if the activity changed.
                    If ff_IsProjectTaxExempted(txtProj.Text) Then
                        If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Then
                            ls_Sub = ls_Sub & "TETax1 = 0, "
                            ls_Sub = ls_Sub & "TETax2 = 0, "
                            ls_Sub = ls_Sub & "TETax3 = 0, "
                        End If
                    Else
                        If ls_Activity <> txtActivity.Text.Trim Then
                            ls_Sub = ls_Sub & "TETax1 = " & fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            ls_Sub = ls_Sub & "TETax2 = " & fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            ls_Sub = ls_Sub & "TETax3 = " & fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                        End If
                    End If
                    ' Other1–3 are re-read from the new activity only when the activity changed.
                    ' They are bound as strings through parameters, unlike the tax values, which
                    ' are concatenated.
                    If ls_Activity <> txtActivity.Text.Trim Then
                        ls_Sub = ls_Sub & "Other1 = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(fp_getELMarkup("Other1", "Activity", "ActivityID", txtActivity.Text)))
                        ls_Sub = ls_Sub & "Other2 = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(fp_getELMarkup("Other2", "Activity", "ActivityID", txtActivity.Text)))
                        ls_Sub = ls_Sub & "Other3 = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(fp_getELMarkup("Other3", "Activity", "ActivityID", txtActivity.Text)))
                    End If

                    ls_Sub = ls_Sub & "TEDate = " & ls_VBdate & ", "
                    ' LastUpdated is the current time converted to UTC and formatted in US form;
                    ' it is the last clause, so it carries no trailing comma.
                    ls_Sub = ls_Sub & "LastUpdated = '" & ControlHoursChecker.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    ' In the JET branch the entry GUID holds only braces, so quotes are added
                    ' here.
                    ls_Sub = ls_Sub & " WHERE TEID ='" & Session("ls_GridGuid").ToString & "';"
                Else
                    ' The non-JET statement has the same clauses and parameter order, except that
                    ' TEXtraWork comes before isSub. It also differs in the WHERE clause, whose
                    ' GUID already carries its quotes.
                    ls_Sub = "UPDATE TimeEntry SET "
                    ls_Sub = ls_Sub & "EmployeeID = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", txtVendorID.Text)
                    ls_Sub = ls_Sub & "TEDescription = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", TxtDescription.Text)


                    ls_Sub = ls_Sub & "ActivityID = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", txtActivity.Text)


                    If IsNumeric(txtrate.Text) AndAlso txtrate.Text <> "Infinity" AndAlso CDbl(txtrate.Text) <> 0 Then
                        If IsNumeric(CDec(txtrate.Text)) Then
                            ls_Sub = ls_Sub & "TECostRate = " & ControlHoursChecker.gf_ConvertNumToUSDecimal(CDec(txtrate.Text)) & ", "
                        End If
                    ElseIf txtrate.Text = "" OrElse (IsNumeric(txtrate.Text) AndAlso CDbl(txtrate.Text) = 0) Then
                        ls_Sub = ls_Sub & "TECostRate = 0 , "
                    End If


                    ls_Activity = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim
                    ls_Sub = ls_Sub & "TEBill = " & IIf(chkBillable.Checked, -1, 0) & ", "

                    ls_Sub = ls_Sub & "TEHours = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(ControlHoursChecker.gf_ConvertNumToUSDecimal(ControlHoursChecker.gf_CleanString(txtUnits.Text))))

                    ls_Sub = ls_Sub & "TEXtraWork ='" & CInt(chkXtra.Checked) & "',"
                    ls_Sub = ls_Sub & "isSub ='-1',"
                    ls_Sub = ls_Sub & "VendorBillID = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", "{" & ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal")) & "}")
                    ls_Sub = ls_Sub & "ProjectID = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", txtProj.Text)
                    ls_Sub = ls_Sub & "ProjectName = ?, "
                    cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(ControlHoursChecker.gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(txtProj.Text, "'", "''") & "';", Session("cnGlobal"))))

                    If ls_ATE.Trim = "-1" Then

                    ElseIf gridVendorBills.SelectedItem.Cells(16).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(16).Text.Trim = "0" Then
                        ls_Sub = ls_Sub & "ApprovalStatus = ? , "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(IIf(gridVendorBills.SelectedItem.Cells(16).Text.Trim.Replace("&nbsp;", "") = "", 0, gridVendorBills.SelectedItem.Cells(16).Text.Trim)))
                        ls_Sub = ls_Sub & "ApprovedBy = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(ControlHoursChecker.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & Replace(txtProj.Text, "'", "''") & "';", Session("cnGlobal"))))
                        ls_Sub = ls_Sub & "TEPosted = 0 , "
                    End If
                    If txtNewMemo.Text.Trim <> "" Then
                        ls_Sub = ls_Sub & "TEMemo = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", txtNewMemo.Text)
                        ls_Sub = ls_Sub & "TEMemoExists ='-1',"
                    Else
                        ls_Sub = ls_Sub & "TEMemo = '', "
                        ls_Sub = ls_Sub & "TEMemoExists ='0',"
                    End If

                    Dim num_billRate As Double
                    Dim num_costRate As Double
                    lb_RatePresent = fp_getRatesfromSFS(txtProj.Text, txtVendorID.Text, ControlHoursChecker.gf_CleanString(txtActivity.Text), num_billRate, num_costRate)

                    If lb_RatePresent = True Then
                        If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Or ls_Activity <> txtActivity.Text.Trim Then
                            ls_Sub = ls_Sub & "TEBillRate = " & num_billRate & ", "
                        End If
                    Else
                        If ls_Activity <> txtActivity.Text.Trim Then
                            If IsNumeric(txtrate.Text) AndAlso txtrate.Text <> "Infinity" AndAlso CDbl(txtrate.Text) <> 0 Then
                                If IsNumeric(CDec(txtrate.Text)) Then
                                    ls_Sub = ls_Sub & "TEBillRate = " & ControlHoursChecker.gf_ConvertNumToUSDecimal(CDec(txtrate.Text)) & ", "
                                End If
                            ElseIf txtrate.Text = "" OrElse (IsNumeric(txtrate.Text) AndAlso CDbl(txtrate.Text) = 0) Then
                                ls_Sub = ls_Sub & "TEBillRate = 0 , "
                            End If
                        End If
                    End If
                    If ff_IsProjectTaxExempted(txtProj.Text) Then
                        If gridVendorBills.SelectedItem.Cells(3).Text.Trim <> txtProj.Text.Trim Then
                            ls_Sub = ls_Sub & "TETax1 = 0, "
                            ls_Sub = ls_Sub & "TETax2 = 0, "
                            ls_Sub = ls_Sub & "TETax3 = 0, "
                        End If
                    Else
                        If ls_Activity <> txtActivity.Text.Trim Then
                            ls_Sub = ls_Sub & "TETax1 = " & fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            ls_Sub = ls_Sub & "TETax2 = " & fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                            ls_Sub = ls_Sub & "TETax3 = " & fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", txtActivity.Text) & ", "
                        End If
                    End If
                    If ls_Activity <> txtActivity.Text.Trim Then
                        ls_Sub = ls_Sub & "Other1 = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(fp_getELMarkup("Other1", "Activity", "ActivityID", txtActivity.Text)))
                        ls_Sub = ls_Sub & "Other2 = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(fp_getELMarkup("Other2", "Activity", "ActivityID", txtActivity.Text)))
                        ls_Sub = ls_Sub & "Other3 = ?, "
                        cmdUpdate.Parameters.AddWithValue("?", Convert.ToString(fp_getELMarkup("Other3", "Activity", "ActivityID", txtActivity.Text)))
                    End If
                    ls_Sub = ls_Sub & "TEDate = " & ls_VBdate & ", "
                    ls_Sub = ls_Sub & "LastUpdated = '" & ControlHoursChecker.MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'"
                    ' The session entry GUID already has the form '{...}' from the earlier
                    ' rewrite, so it is appended without extra quotes.
                    ls_Sub = ls_Sub & " WHERE TEID =" & Session("ls_GridGuid").ToString & ";"
                End If
                Try
                    ' When updates are not allowed, the method returns with nothing written and
                    ' the edit panel left as it is.
                    If Session("giVB_AllowUpdate") = False Then Exit Sub
                    Dim cnUpdate As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
                    cmdUpdate.Connection = cnUpdate
                    cmdUpdate.CommandText = ls_Sub
                    ' A connection that is closed here is opened for this one command and closed
                    ' in Finally even if the command fails. An already open shared connection is
                    ' left open.
                    If cnUpdate.State = ConnectionState.Closed Then
                        cnUpdate.Open()
                        Try
                            cmdUpdate.ExecuteNonQuery()
                        Finally
                            cnUpdate.Close()
                        End Try
                    Else
                        cmdUpdate.ExecuteNonQuery()
                    End If
                    ' The update path ends here and does not call HideControls.
                    Exit Sub
                Catch ex As Exception
                    Throw
                End Try

            Else
                ' Insert path: every new entry gets a fresh GUID key.
                drSubOrders.Item("TEID") = System.Guid.NewGuid

            End If

            drSubOrders.Item("EmployeeID") = txtVendorID.Text



            ' The activity is cut at "|." again before storing it, this time without trimming.
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then
                txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|."))
            End If
            drSubOrders.Item("ActivityID") = txtActivity.Text

            ' A tax-exempt project stores zero taxes. Otherwise each tax rate is read from the
            ' Activity row for the stored activity ID.
            If ff_IsProjectTaxExempted(txtProj.Text) Then
                drSubOrders.Item("TETax1") = 0
                drSubOrders.Item("TETax2") = 0
                drSubOrders.Item("TETax3") = 0
            Else
                drSubOrders.Item("TETax1") = fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", drSubOrders.Item("ActivityID"))
                drSubOrders.Item("TETax2") = fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", drSubOrders.Item("ActivityID"))
                drSubOrders.Item("TETax3") = fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", drSubOrders.Item("ActivityID"))
            End If

            drSubOrders.Item("TEDescription") = TxtDescription.Text
            ' Both rates start from the typed text. The bill rate is then replaced by the
            ' looked-up rate when one exists, while the cost rate always stays as typed.
            drSubOrders.Item("TEBillRate") = txtrate.Text
            drSubOrders.Item("TECostRate") = txtrate.Text


            Dim num_billRate1 As Double
            Dim num_costRate1 As Double
            lb_RatePresent = fp_getRatesfromSFS(txtProj.Text, drSubOrders.Item("EmployeeID"), drSubOrders.Item("ActivityID"), num_billRate1, num_costRate1)

            If lb_RatePresent = True Then
                drSubOrders.Item("TEBillRate") = num_billRate1
            Else
                drSubOrders.Item("TEBillRate") = txtrate.Text
            End If


            drSubOrders.Item("TEBill") = IIf(chkBillable.Checked, -1, 0)

            drSubOrders.Item("Other1") = fp_getELMarkup("Other1", "Activity", "ActivityID", drSubOrders.Item("ActivityID"))
            drSubOrders.Item("Other2") = fp_getELMarkup("Other2", "Activity", "ActivityID", drSubOrders.Item("ActivityID"))
            drSubOrders.Item("Other3") = fp_getELMarkup("Other3", "Activity", "ActivityID", drSubOrders.Item("ActivityID"))

            ' ls_VBdate was wrapped in # or quotes only on the update path, so here it is still
            ' the plain converted string that CDate parses.
            drSubOrders.Item("TEDate") = CDate(ls_VBdate)
            ' Both hour columns take the raw units text, and the DataTable column type converts it
            ' on assignment.
            drSubOrders.Item("aHours") = txtUnits.Text

            drSubOrders.Item("TEHours") = txtUnits.Text

            drSubOrders.Item("isSub") = -1
            ' Unlike the update statement, the bill ID is stored as returned by the lookup,
            ' without added braces.
            drSubOrders.Item("VendorBillID") = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))


            drSubOrders.Item("ProjectID") = txtProj.Text
            drSubOrders.Item("ProjectName") = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & Replace(txtProj.Text, "'", "''") & "';", Session("cnGlobal"))

            drSubOrders.Item("LastUpdated") = Date.UtcNow

            drSubOrders.Item("TEXtraWork") = CInt(chkXtra.Checked)
            drSubOrders.Item("WUD") = 1

            If ls_tID.Trim <> "" Then
            Else

                ' A new entry starts with bill status "N".
                drSubOrders.Item("TEBillStatus") = "N"

                ' An auto-approved project makes the entry approved (status 2) by the current user
                ' and posted. Otherwise it waits at status 0 with the project's EmployeeID as
                ' approver.
                If ls_ATE = "-1" Then
                    drSubOrders.Item("ApprovalStatus") = 2
                    drSubOrders.Item("ApprovedBy") = Session("gs_UserID")
                    drSubOrders.Item("TEPosted") = -1

                Else
                    drSubOrders.Item("ApprovalStatus") = 0
                    drSubOrders.Item("ApprovedBy") = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & Replace(txtProj.Text, "'", "''") & "';", Session("cnGlobal"))
                    drSubOrders.Item("TEPosted") = 0
                End If
            End If

            If txtNewMemo.Text.Trim <> "" Then
                drSubOrders.Item("TEMemo") = txtNewMemo.Text
                drSubOrders.Item("TEMemoExists") = -1
            Else
                drSubOrders.Item("TEMemoExists") = 0
            End If

            drSubOrders.Item("TEOT") = 0
            drSubOrders.Item("TEFlag1") = 0
            drSubOrders.Item("TEFlag2") = 0
            drSubOrders.Item("TEFlag3") = 0
            drSubOrders.Item("TECompTime") = 0

            ' Each stored setting is looked up with the default given here, "-1" or "0", and its
            ' result is used as a Boolean to set the -1/0 flags.
            If ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") Then
                drSubOrders.Item("ShowMemoOnInvoice") = -1
            Else
                drSubOrders.Item("ShowMemoOnInvoice") = 0
            End If

            If ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") Then
                drSubOrders.Item("ShowMemoOnJournal") = -1
            Else
                drSubOrders.Item("ShowMemoOnJournal") = 0
            End If

            ' CreatedOn uses local time, while LastUpdated above uses UTC.
            drSubOrders.Item("CreatedOn") = Now()


            ' The row must be added to the table before Update, so the adapter sees it as Added
            ' and runs the generated INSERT.
            dtSubOrders.Rows.Add(drSubOrders)
            ' When updates are not allowed, the row is dropped unsaved, but the edit panel is
            ' still hidden.
            If Session("giVB_AllowUpdate") = False Then HideControls("Hide Edit Panel") : Exit Sub
            adSubOrders.Update(dtSubOrders)

            'Cleaning up 
            adSubOrders.Dispose()
            dtSubOrders.Dispose()

            HideControls("Hide Edit Panel")
        Catch ex As Exception
            ' Throw alone rethrows with the original stack trace intact.
            Throw
        Finally
        End Try


    End Sub


End Class
End Namespace
