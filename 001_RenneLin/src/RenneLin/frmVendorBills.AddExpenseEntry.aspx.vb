' Saves the expense-log entry behind a vendor bill on the vendor-bills page. It works from the
' grid's selected row, the edit-panel controls and the GUIDs that other page code keeps in
' Session. A Session flag picks the SQL dialect: "JET" or any other provider. When the bill
' already has an ExpenseLog row, an UPDATE is built partly inline and partly with OLE DB
' parameters, then run on its own connection. Otherwise a schema-only adapter fill supplies a
' blank row, which is filled and inserted through a command builder.
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Net.Mail
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Security.Cryptography


Namespace RenneLin

Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Adds or updates the ExpenseLog entry for the vendor bill whose ID is in
    ''' Session("ls_GridVBGuid"). If that bill already has an entry, an UPDATE is built, run and the
    ''' method exits. Otherwise a new row is filled through the data adapter and inserted. Any
    ''' exception is passed on to the caller, and then nothing is saved.
    ''' </summary>
    Private Sub fp_AddNew2EL(Optional ByVal lb_IsEntryBilled As Boolean = False)
        Dim ls_exhid As String = String.Empty
        Dim lde_grandmarkup As Double = 0
        Dim lb_IsEFSRate As Boolean = False
        Dim ls_AccountID As String = ""
        Dim lb_isTaxedExempted As Boolean = False
        Dim ldec_rate, lde_BillRate, lde_TotMarkup, lde_Tax11, lde_Tax21, lde_Tax31 As Double
        Dim li_Reimbursable As Integer

        '** If No Activity Selected Add' Button Code is Executed
        '** Check if Any Invoice is Selected in Grid
        If gridVendorBills.SelectedIndex <> -1 AndAlso lb_IsEntryBilled <> False Then
            gridVendorBills.SelectedIndex = -1
            Call btnAdd_Click(Nothing, Nothing)
            Exit Sub
        End If

        Try
            ' The bill and entry GUIDs are rewritten in Session to the literal form each dialect
            ' needs: braces for Jet, and a quoted string with trailing space for other providers.
            ' The VendorBill GUID gets no braces there. Later queries paste these Session values
            ' straight into SQL, and other code reading these keys also sees the wrapped form.
            Select Case UCase(Session("gs_DataProvider"))
            Case "JET"
                If Not Session("ls_GridVBGuid") Is Nothing Then
                    Session("ls_GridVBGuid") = "{" & Session("ls_GridVBGuid").ToString & "}"
                    If Not Session("ls_GridGuid") Is Nothing Then Session("ls_GridGuid") = "{" & Session("ls_GridGuid").ToString & "}"
                End If
            Case Else
                If Not Session("ls_GridVBGuid") Is Nothing Then
                    Session("ls_GridVBGuid") = "'" & Session("ls_GridVBGuid").ToString & "' "
                    If Not Session("ls_GridGuid") Is Nothing Then Session("ls_GridGuid") = "'{" & Session("ls_GridGuid").ToString & "}' "
                End If
            End Select

            '** Remove ProjectName from txtProject
            If txtProj.Text.Length > 0 And txtProj.Text.IndexOf(" |. ") > 0 Then txtProj.Text = txtProj.Text.Substring(0, txtProj.Text.IndexOf(" |. "))
            '** Remove Activity Name from Activity
            If txtActivity.Text.Length > 0 And txtActivity.Text.IndexOf("|.") > 0 Then txtActivity.Text = txtActivity.Text.Substring(0, txtActivity.Text.IndexOf("|.")).Trim

            '** Check IF Valid Date.
            If (ddMonth.SelectedValue = "MM" Or ddday.SelectedValue = "DD" Or ddYear.SelectedValue = "YYYY") Then
                ls_VBdate = gf_ConvertDateToString(DateTime.Today.Day, DateTime.Today.Month, DateTime.Today.Year)
            Else
                ls_VBdate = gf_ConvertDateToString(ddday.SelectedItem.Text, ddMonth.SelectedItem.Text, ddYear.SelectedItem.Text)
            End If

            '** Get AutoApprove of Project
            Dim ls_AutoApproveEL As String = gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))

            ' A non-blank ELID here means the bill already has a log entry; this single result
            ' picks update or insert for the rest of the method.
            Dim strCheckQuery As String = "SELECT ELID from ExpenseLog WHERE VendorBillID=" & Session("ls_GridVBGuid") & ";"
            Dim ls_ExecuteCheckUpdateQuery As String = gf_ExecuteQueryScalar(strCheckQuery, Session("cnGlobal"))

            If ls_ExecuteCheckUpdateQuery.Trim <> "" Then
                strCheckQuery = "SELECT * FROM ExpenseLog WHERE  VendorBillID=" & Session("ls_GridVBGuid") & ";"
            Else
                ' "1 = 2" matches no rows but still returns the ExpenseLog column schema, so
                ' NewRow below gets every column and the command builder can derive an INSERT.
                strCheckQuery = "SELECT * FROM ExpenseLog WHERE 1 = 2 ;"
            End If

            Dim dsCheckCommand As New System.Data.OleDb.OleDbDataAdapter(strCheckQuery, CType(Session("cnGlobal"), OleDbConnection))

            Dim dataCheckTable As New DataTable

            Dim dsDataTable As New DataTable

            ' The builder is attached to the adapter and produces the INSERT command that
            ' dsCheckCommand.Update uses near the end.
            Dim dsDataCommand_builder As New System.Data.OleDb.OleDbCommandBuilder(dsCheckCommand)
            dsCheckCommand.Fill(dataCheckTable)

            Dim dsDataRow As DataRow = dataCheckTable.NewRow
            Dim lde_TotMarkup1 As Double

            If ls_ExecuteCheckUpdateQuery.Trim <> "" Then

                Select Case UCase(Session("gs_DataProvider"))
                Case "JET"
                    '*** Conversion for use the Datespan in the VS.NET tools!
                    ls_VBdate = " #" & MakeUSDATE(CDate(ls_VBdate)) & "# "
                Case Else
                    ls_VBdate = "'" & MakeUSDATE(CDate(ls_VBdate)) & "'"
                End Select

                '***********************RATES FROM EFS (BEGIN)******************
                Dim lde_Tax1, lde_Tax2, lde_Tax3 As Double
                ' A True result means rates were found for this project, vendor and activity, and
                ' the values in the variables passed in are used. Otherwise markup, reimbursable
                ' flag and taxes come from the Expense row for the activity.
                lb_IsEFSRate = fp_getRatesfromEFS(txtProj.Text, txtVendorID.Text, txtActivity.Text, ldec_rate, lde_BillRate, lde_TotMarkup, lde_Tax11, lde_Tax21, lde_Tax31, li_Reimbursable)

                If lb_IsEFSRate = True Then
                    lde_TotMarkup1 = lde_TotMarkup
                    li_Reimbursable = li_Reimbursable
                    lde_Tax1 = lde_Tax11
                    lde_Tax2 = lde_Tax21
                    lde_Tax3 = lde_Tax31
                Else
                    lde_TotMarkup1 = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", txtActivity.Text)
                    li_Reimbursable = fp_getReimbStatus("Reimbursable", "Expense", "ExpID", txtActivity.Text)
                    lde_Tax1 = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", txtActivity.Text)
                    lde_Tax2 = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", txtActivity.Text)
                    lde_Tax3 = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", txtActivity.Text)
                End If

                lde_TotMarkup1 = lde_TotMarkup1
                ' The markup percent becomes a multiplier, for example 10 becomes 1.10.
                lde_TotMarkup1 = 1 + (lde_TotMarkup1 / 100)
                Dim lde_rate1 = Val(txtrate.Text)
                Dim lde_units1 = Val(txtUnits.Text)
                lde_grandmarkup = lde_Tax1 + lde_Tax2 + lde_Tax3
                lde_grandmarkup = 1 + (lde_grandmarkup / 100)

                Dim lde_finalCharge As Double


                ' Example: rate 100, units 2, markup 10 and taxes 5+3+0 give 100*2*1.10*1.08 =
                ' 237.6. For a tax-exempt project the taxes are zeroed and the charge is
                ' 100*2*1.10 = 220.
                If ff_IsProjectTaxExempted(txtProj.Text) Then
                    lde_Tax1 = 0
                    lde_Tax2 = 0
                    lde_Tax3 = 0
                    lde_finalCharge = lde_rate1 * lde_units1 * lde_TotMarkup1
                    lb_isTaxedExempted = True
                Else
                    ' In this branch the taxes are those of the source chosen above.
                    lde_grandmarkup = lde_Tax1 + lde_Tax2 + lde_Tax3
                    lde_grandmarkup = 1 + (lde_grandmarkup / 100)

                    lde_finalCharge = lde_rate1 * lde_units1 * lde_TotMarkup1 * lde_grandmarkup
                    lb_isTaxedExempted = False
                End If

                ' OLE DB binds "?" placeholders by position, not by name. Each Add must stay in
                ' the same order as its "?" in the SQL text, the optional ELMemo last. Inserting a
                ' new "?" in the middle needs its parameter added at the matching point.
                Dim lo_UpdateParams As New System.Collections.Generic.List(Of OleDbParameter)

                Select Case UCase(Session("gs_DataProvider"))

                Case "JET"

                    strCheckQuery = "UPDATE ExpenseLog SET "

                    strCheckQuery = strCheckQuery & "EmployeeID = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@EmployeeID", txtVendorID.Text))
                    strCheckQuery = strCheckQuery & "ELDescription = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ELDescription", TxtDescription.Text))
                    strCheckQuery = strCheckQuery & "ExpID = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ExpID", txtActivity.Text))


                    ' ELCost is written inline through gf_ConvertNumToUSDecimal so the decimal
                    ' separator is fixed. An empty rate is stored as 0; other rate text that is not
                    ' a number leaves ELCost as it is.
                    If IsNumeric(txtrate.Text) AndAlso txtrate.Text <> "Infinity" AndAlso CDbl(txtrate.Text) <> 0 Then
                        If IsNumeric(CDec(txtrate.Text)) = True Then
                            strCheckQuery = strCheckQuery + "ELCost = " & gf_ConvertNumToUSDecimal(CStr(CDec(txtrate.Text))) & ", "
                        End If

                    ElseIf txtrate.Text = "" OrElse (IsNumeric(txtrate.Text) AndAlso CDbl(txtrate.Text) = 0) Then
                        strCheckQuery = strCheckQuery + "ELCost = 0 , "
                    End If

                    ' The account ID is the text before "|." in grid cell 4 of the selected row.
                    ' With no row selected, or no separator in the cell, this line throws and
                    ' nothing is updated.
                    ls_AccountID = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim
                    ' Booleans are stored as -1 for true and 0 for false, the same convention used
                    ' for isSub, ELMemoFlag and ELXtra.
                    strCheckQuery = strCheckQuery + "ELBillable = " & IIf(chkBillable.Checked = True, -1, 0) & ", "
                    strCheckQuery = strCheckQuery & "ELUnits = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ELUnits", gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text))))
                    strCheckQuery = strCheckQuery + "isSub ='-1',"
                    ' The VendorBillID written is looked up again from the bill number typed in
                    ' txtBillNo, not taken from Session, and is wrapped as '{...}'.
                    strCheckQuery = strCheckQuery & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal")) & "}', "
                    strCheckQuery = strCheckQuery + "ExpType ='0',"
                    strCheckQuery = strCheckQuery & "ProjectID = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ProjectID", txtProj.Text))

                    Dim ls_ReturnValue As String
                    ' The returned code decides which rate columns are rewritten.
                    ' "ExemptTaxReimbChrgAmnt" and "ReimbChrgAmnt" rewrite reimbursable, markup
                    ' and taxes. "ExemptTax" rewrites taxes only when the project differs from
                    ' grid cell 3. An empty string leaves them unchanged.
                    ls_ReturnValue = fp_CheckAllowUpdateTheseFileds(lb_IsEFSRate, txtProj.Text.Trim, txtActivity.Text.Trim, gridVendorBills.SelectedItem.Cells(3).Text.Trim, ls_AccountID, lb_isTaxedExempted)

                    If ls_ReturnValue = "ExemptTaxReimbChrgAmnt" OrElse ls_ReturnValue = "ReimbChrgAmnt" Then

                        strCheckQuery = strCheckQuery & "Reimbursable = " & li_Reimbursable & ", "
                        strCheckQuery = strCheckQuery & "ELMarkup = " & lde_TotMarkup & ", "
                        strCheckQuery = strCheckQuery & "ELTax1 = " & lde_Tax1 & ", "
                        strCheckQuery = strCheckQuery & "ELTax2 = " & lde_Tax2 & ", "
                        strCheckQuery = strCheckQuery & "ELTax3 = " & lde_Tax3 & ", "
                    ElseIf ls_ReturnValue = "ExemptTax" Then
                        If txtProj.Text.Trim <> gridVendorBills.SelectedItem.Cells(3).Text.Trim Then
                            strCheckQuery = strCheckQuery & "ELTax1 = " & lde_Tax1 & ", "
                            strCheckQuery = strCheckQuery & "ELTax2 = " & lde_Tax2 & ", "
                            strCheckQuery = strCheckQuery & "ELTax3 = " & lde_Tax3 & ", "
                        End If
                    ElseIf ls_ReturnValue = "" Then

                    End If
                    ' The charge follows the new units and rate whatever the item.
                    strCheckQuery = strCheckQuery & "ELChgAmt = " & lde_finalCharge & ", "

                    ' AutoApproveEL "-1" leaves the approval columns as they are. Otherwise an
                    ' entry whose grid cell 16 is blank ("&nbsp;") or "0" is reset to pending,
                    ' with the project's EmployeeID as approver.
                    If ls_AutoApproveEL.Trim = "-1" Then
                        ' do nothing
                    Else
                        If gridVendorBills.SelectedItem.Cells(16).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(16).Text.Trim = "0" Then
                            strCheckQuery = strCheckQuery + "ApprovalStatus ='0',"
                            strCheckQuery = strCheckQuery & "ApprovedBy = '" & gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal")) & "', "
                            strCheckQuery = strCheckQuery + "ELPosted ='0',"
                        End If
                    End If

                    ' An empty memo clears any stored memo and its flag, rather than leaving the
                    ' old text in place.
                    If txtNewMemo.Text.Trim <> "" Then
                        strCheckQuery = strCheckQuery & "ELMemo = ?, "
                        lo_UpdateParams.Add(New OleDbParameter("@ELMemo", txtNewMemo.Text))
                        strCheckQuery = strCheckQuery + "ELMemoFlag ='-1',"
                    Else
                        strCheckQuery = strCheckQuery + "ELMemo = '', "
                        strCheckQuery = strCheckQuery + "ELMemoFlag ='0',"
                    End If

                    ' CInt(True) is -1 in VB, so ELXtra becomes '-1' or '0'.
                    strCheckQuery = strCheckQuery & "ELXtra = '" & CInt(chkXtra.Checked) & "', "


                    ' Other1 to Other3 are refetched from the Expense row only when the activity
                    ' differs from the account shown in the grid, so an unchanged activity keeps
                    ' its stored values.
                    If ls_AccountID <> txtActivity.Text.Trim Then

                        strCheckQuery = strCheckQuery & "Other1 = '" & fp_getELMarkup("Other1", "Expense", "ExpID", txtActivity.Text) & "', "
                        strCheckQuery = strCheckQuery & "Other2 = '" & fp_getELMarkup("Other2", "Expense", "ExpID", txtActivity.Text) & "', "
                        strCheckQuery = strCheckQuery & "Other3 = '" & fp_getELMarkup("Other3", "Expense", "ExpID", txtActivity.Text) & "', "
                    End If
                    strCheckQuery = strCheckQuery & "ELDate = " & ls_VBdate & ", "
                    ' LastUpdated is stored in UTC, while the insert path also stamps CreatedOn in
                    ' local time.
                    strCheckQuery = strCheckQuery & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    ' For Jet the entry GUID in Session holds only braces, so quotes are added
                    ' here. The other dialect's WHERE at the end of the Case Else branch uses the
                    ' Session value as is, because it is already quoted.
                    strCheckQuery = strCheckQuery & " WHERE ELID ='" & Session("ls_GridGuid").ToString & "';"

                Case Else

                    ' This branch builds the same column list as the Jet branch. Only the ELID
                    ' literal in the WHERE clause differs, so a column change must be made in both
                    ' branches.
                    strCheckQuery = "UPDATE ExpenseLog SET "

                    strCheckQuery = strCheckQuery & "EmployeeID = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@EmployeeID", txtVendorID.Text))
                    strCheckQuery = strCheckQuery & "ELDescription = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ELDescription", TxtDescription.Text))
                    strCheckQuery = strCheckQuery & "ExpID = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ExpID", txtActivity.Text))


                    If IsNumeric(txtrate.Text) AndAlso txtrate.Text <> "Infinity" AndAlso CDbl(txtrate.Text) <> 0 Then
                        If IsNumeric(CDec(txtrate.Text)) = True Then
                            strCheckQuery = strCheckQuery + "ELCost = " & gf_ConvertNumToUSDecimal(CStr(CDec(txtrate.Text))) & ", "
                        End If

                    ElseIf txtrate.Text = "" OrElse (IsNumeric(txtrate.Text) AndAlso CDbl(txtrate.Text) = 0) Then
                        strCheckQuery = strCheckQuery + "ELCost = 0 , "
                    End If

                    ls_AccountID = gridVendorBills.SelectedItem.Cells(4).Text.Trim.Substring(0, gridVendorBills.SelectedItem.Cells(4).Text.Trim.IndexOf("|.")).Trim
                    strCheckQuery = strCheckQuery + "ELBillable = " & IIf(chkBillable.Checked = True, -1, 0) & ", "
                    strCheckQuery = strCheckQuery & "ELUnits = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ELUnits", gf_ConvertNumToUSDecimal(gf_CleanString(txtUnits.Text))))
                    strCheckQuery = strCheckQuery + "isSub ='-1',"
                    strCheckQuery = strCheckQuery & "VendorBillID = '{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal")) & "}', "
                    strCheckQuery = strCheckQuery + "ExpType ='0',"
                    strCheckQuery = strCheckQuery & "ProjectID = ?, "
                    lo_UpdateParams.Add(New OleDbParameter("@ProjectID", txtProj.Text))

                    Dim ls_ReturnValue As String
                    ls_ReturnValue = fp_CheckAllowUpdateTheseFileds(lb_IsEFSRate, txtProj.Text.Trim, txtActivity.Text.Trim, gridVendorBills.SelectedItem.Cells(3).Text.Trim, ls_AccountID, lb_isTaxedExempted)

                    If ls_ReturnValue = "ExemptTaxReimbChrgAmnt" OrElse ls_ReturnValue = "ReimbChrgAmnt" Then

                        strCheckQuery = strCheckQuery & "Reimbursable = " & li_Reimbursable & ", "
                        strCheckQuery = strCheckQuery & "ELMarkup = " & lde_TotMarkup & ", "
                        strCheckQuery = strCheckQuery & "ELTax1 = " & lde_Tax1 & ", "
                        strCheckQuery = strCheckQuery & "ELTax2 = " & lde_Tax2 & ", "
                        strCheckQuery = strCheckQuery & "ELTax3 = " & lde_Tax3 & ", "
                    ElseIf ls_ReturnValue = "ExemptTax" Then
                        If txtProj.Text.Trim <> gridVendorBills.SelectedItem.Cells(3).Text.Trim Then
                            strCheckQuery = strCheckQuery & "ELTax1 = " & lde_Tax1 & ", "
                            strCheckQuery = strCheckQuery & "ELTax2 = " & lde_Tax2 & ", "
                            strCheckQuery = strCheckQuery & "ELTax3 = " & lde_Tax3 & ", "
                        End If
                    ElseIf ls_ReturnValue = "" Then

                    End If
                    ' The charge follows the new units and rate whatever the item.
                    strCheckQuery = strCheckQuery & "ELChgAmt = " & lde_finalCharge & ", "

                    If ls_AutoApproveEL.Trim = "-1" Then
                        ' do nothing
                    Else
                        If gridVendorBills.SelectedItem.Cells(16).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(16).Text.Trim = "0" Then
                            strCheckQuery = strCheckQuery + "ApprovalStatus ='0',"
                            strCheckQuery = strCheckQuery & "ApprovedBy = '" & gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal")) & "', "
                            strCheckQuery = strCheckQuery + "ELPosted ='0',"
                        End If
                    End If

                    If txtNewMemo.Text.Trim <> "" Then
                        strCheckQuery = strCheckQuery & "ELMemo = ?, "
                        lo_UpdateParams.Add(New OleDbParameter("@ELMemo", txtNewMemo.Text))
                        strCheckQuery = strCheckQuery + "ELMemoFlag ='-1',"
                    Else
                        strCheckQuery = strCheckQuery + "ELMemo = '', "
                        strCheckQuery = strCheckQuery + "ELMemoFlag ='0',"
                    End If

                    strCheckQuery = strCheckQuery & "ELXtra = '" & CInt(chkXtra.Checked) & "', "

                    If ls_AccountID <> txtActivity.Text.Trim Then

                        strCheckQuery = strCheckQuery & "Other1 = '" & fp_getELMarkup("Other1", "Expense", "ExpID", txtActivity.Text) & "', "
                        strCheckQuery = strCheckQuery & "Other2 = '" & fp_getELMarkup("Other2", "Expense", "ExpID", txtActivity.Text) & "', "
                        strCheckQuery = strCheckQuery & "Other3 = '" & fp_getELMarkup("Other3", "Expense", "ExpID", txtActivity.Text) & "', "
                    End If
                    strCheckQuery = strCheckQuery & "ELDate = " & ls_VBdate & ", "
                    strCheckQuery = strCheckQuery & "LastUpdated = '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'"
                    strCheckQuery = strCheckQuery & " WHERE ELID =" & Session("ls_GridGuid").ToString & ";"
                End Select

                Try

                    '[08-08-06] - If allowed Update

                    If Session("giVB_AllowUpdate") = False Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have  permission to Update Record, Please contact your System Administrator.'); </script>")
                        Exit Sub
                    End If
                    '**Update Database
                    Using lo_Connection As New OleDbConnection(CType(Session("cnGlobal"), OleDbConnection).ConnectionString)
                        Using lo_Command As New OleDbCommand(strCheckQuery, lo_Connection)
                            lo_Command.Parameters.AddRange(lo_UpdateParams.ToArray())
                            lo_Connection.Open()
                            lo_Command.ExecuteNonQuery()
                        End Using
                    End Using
                    Exit Sub

                Catch ex As Exception
                    Throw
                End Try

            Else
                ' This is the insert path: the new entry gets a fresh GUID as its ELID.
                dsDataRow("ELID") = Guid.NewGuid
            End If
            dsDataRow("EmployeeID") = txtVendorID.Text

            dsDataRow("ExpID") = txtActivity.Text
            dsDataRow("ELDescription") = TxtDescription.Text

            ' ELCost and ELUnits are assigned as text, and the DataRow converts them to the column
            ' type. Non-numeric text throws, and the error is passed on before the insert.
            dsDataRow("ELCost") = txtrate.Text

            dsDataRow("ELBillable") = IIf(chkBillable.Checked = True, -1, 0)

            ' ls_VBdate still holds the plain date text here, because only the update path turns
            ' it into a SQL literal.
            dsDataRow("ELDate") = CDate(ls_VBdate)

            dsDataRow("ELUnits") = txtUnits.Text
            dsDataRow("isSub") = -1
            ' Unlike the update path, the looked-up VendorBillID is assigned without added braces.
            dsDataRow("VendorBillID") = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))
            dsDataRow("ExpType") = 0
            dsDataRow("ProjectID") = txtProj.Text
            dsDataRow("LastUpdated") = System.DateTime.UtcNow

            If ls_ExecuteCheckUpdateQuery.Trim <> "" Then
                '[08-13-06] - Removed Not for Required in If.
                If ls_AutoApproveEL.Trim = "-1" Then
                    ' do nothing
                Else
                    If gridVendorBills.SelectedItem.Cells(16).Text.Trim.Replace("&nbsp;", "") = "" OrElse gridVendorBills.SelectedItem.Cells(16).Text.Trim = "0" Then
                        dsDataRow("ApprovalStatus") = 0
                        dsDataRow("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
                        dsDataRow("ELPosted") = 0
                    End If
                End If
            Else
                ' A new entry starts unbilled. With AutoApproveEL "-1" it is approved at once
                ' (status 2) by the current user and posted. Otherwise it is pending (status 0),
                ' with the project's EmployeeID as approver.
                dsDataRow("ELBilled") = "N"
                If ls_AutoApproveEL.Trim = "-1" Then
                    dsDataRow("ApprovalStatus") = 2
                    dsDataRow("ApprovedBy") = Session("gs_UserID")
                    dsDataRow("ELPosted") = -1
                Else
                    dsDataRow("ApprovalStatus") = 0
                    dsDataRow("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & txtProj.Text.Replace("'", "''") & "';", Session("cnGlobal"))
                    dsDataRow("ELPosted") = 0
                End If
            End If

            If txtNewMemo.Text.Trim <> "" Then
                dsDataRow("ELMemo") = txtNewMemo.Text
                dsDataRow("ELMemoFlag") = -1
            Else
                ' Without a memo, ELMemo is left unassigned on the new row and only the flag is
                ' set.
                dsDataRow("ELMemoFlag") = 0
            End If

            ' This replaces the 0 assigned to ExpType above with the activity's expense type.
            dsDataRow("ExpType") = fp_getExpenseType(txtActivity.Text)

            Try
                ' Any error assigning ELXtra is swallowed, and the row goes on to be saved without
                ' it.
                dsDataRow("ELXtra") = IIf(chkXtra.Checked = True, -1, 0)

            Catch ex As Exception
            End Try

            dsDataRow("Other1") = fp_getELMarkup("Other1", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))
            dsDataRow("Other2") = fp_getELMarkup("Other2", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))
            dsDataRow("Other3") = fp_getELMarkup("Other3", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))

            ' The rates are looked up again from the row's EmployeeID and ExpID, which match the
            ' text boxes used in the update path.
            lb_IsEFSRate = fp_getRatesfromEFS(txtProj.Text, CType(dsDataRow("EmployeeID"), String), CType(dsDataRow("ExpID"), String), ldec_rate, lde_BillRate, lde_TotMarkup, lde_Tax11, lde_Tax21, lde_Tax31, li_Reimbursable)

            If lb_IsEFSRate = True Then
                dsDataRow("ELMarkup") = lde_TotMarkup
                dsDataRow("Reimbursable") = li_Reimbursable
                dsDataRow("ELTax1") = lde_Tax11
                dsDataRow("ELTax2") = lde_Tax21
                dsDataRow("ELTax3") = lde_Tax31
            Else
                dsDataRow("ELMarkup") = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))
                dsDataRow("Reimbursable") = fp_getReimbStatus("Reimbursable", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))
                dsDataRow("ELTax1") = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))
                dsDataRow("ELTax2") = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))
                dsDataRow("ELTax3") = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", CType(dsDataRow("ExpID"), String))
            End If

            ' The charge is derived from the values already in the row, so ELCost and ELUnits must
            ' convert to Double here. It uses the same formula as the update path: rate * units *
            ' (1 + markup/100) * (1 + taxes/100).
            lde_TotMarkup1 = CType(dsDataRow("ELMarkup"), Double)
            lde_TotMarkup1 = 1 + (lde_TotMarkup1 / 100)
            Dim lde_rate2 = CType(dsDataRow("ELCost"), Double)
            Dim lde_units2 = CType(dsDataRow("ELUnits"), Double)
            Dim lde_grandmarkup2 = CType(dsDataRow("ELTax1") + dsDataRow("ELTax2") + dsDataRow("ELTax3"), Double)
            lde_grandmarkup2 = 1 + (lde_grandmarkup2 / 100)

            If ff_IsProjectTaxExempted(txtProj.Text) Then
                dsDataRow("ELTax1") = 0
                dsDataRow("ELTax2") = 0
                dsDataRow("ELTax3") = 0
                dsDataRow("ELChgAmt") = lde_rate2 * lde_units2 * lde_TotMarkup1
            Else
                ' DBNull taxes count as 0 in the tax factor, so a missing tax rate adds nothing to
                ' the charge.
                lde_grandmarkup2 = IIf(dsDataRow("ELTax1") Is DBNull.Value, 0, dsDataRow("ELTax1")) + IIf(dsDataRow("ELTax2") Is DBNull.Value, 0, dsDataRow("ELTax2")) + IIf(dsDataRow("ELTax3") Is DBNull.Value, 0, dsDataRow("ELTax3"))
                lde_grandmarkup2 = 1 + (lde_grandmarkup2 / 100)
                dsDataRow("ELChgAmt") = lde_rate2 * lde_units2 * lde_TotMarkup1 * lde_grandmarkup2
            End If

            dsDataRow("ELFlag1") = 0
            dsDataRow("ELFlag2") = 0
            dsDataRow("ELFlag3") = 0

            ' The two stored settings decide whether the memo shows on invoices and on the
            ' journal. The defaults passed are "-1" for invoices and "0" for the journal.
            If gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") Then
                dsDataRow("ShowMemoOnInvoice") = -1
            Else
                dsDataRow("ShowMemoOnInvoice") = 0
            End If
            If gf_GetSettings(Session("cnGlobal"), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") Then
                dsDataRow("ShowMemoOnJournal") = -1
            Else
                dsDataRow("ShowMemoOnJournal") = 0
            End If

            dsDataRow("CreatedOn") = Now

            ' The row is added to the table before the permission check. When updates are blocked,
            ' Update is never reached, so the row is not saved, although the panel is still
            ' hidden.
            dataCheckTable.Rows.Add(dsDataRow)
            '[08-08-06] - If allowed Update
            If Session("giVB_AllowUpdate") = False Then
                Call HideControls("Hide Edit Panel")
                Exit Sub
            End If

            ' The adapter sends the single Added row through the builder's INSERT command, using
            ' the Session connection.
            dsCheckCommand.Update(dataCheckTable)


            ' Both objects are disposed only on success. When an exception is thrown they are left
            ' for the garbage collector.
            dsCheckCommand.Dispose()
            dataCheckTable.Dispose()

            '** Hide Edit Form
            Call HideControls("Hide Edit Panel")

        Catch ex As Exception
            Throw
        End Try
    End Sub


End Class

End Namespace
