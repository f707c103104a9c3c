Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ' ======================================================================
    ' fp_CurrExpProcessedForL - Set ELBilled status to "L" in ExpenseLog
    ' ======================================================================
    Private Sub fp_CurrExpProcessedForL(Optional ByVal startDate As String = "", Optional ByVal endDate As String = "")
        ' The command is created before the Try so the Finally block can dispose it whether the
        ' statement is built, executed or fails partway.
        Dim cmdExpUpdate As OleDbCommand = New OleDbCommand()
        Try
            Dim ls_SqlStatement As String

            ' Update Expense File
            Select Case UCase(Session("gs_DataProvider"))
                ' Both branches set the same columns. This one uses quoted date literals and
                ' accepts ELPosted as -1 or 1. The Else branch uses the EL alias, #...# date
                ' delimiters and True for the posted flag.
                Case "SQL"
                    ' Unbilled expense rows (ELBilled null, empty or 'N') are set to 'L' and
                    ' stamped with this session's ManInv_SessionGUID in BRID, so the rows marked
                    ' by this invoice session can be picked out by that value.
                    ls_SqlStatement = "UPDATE ExpenseLog SET ELBilled = 'L', "
                    ls_SqlStatement = ls_SqlStatement & "BRID='" & Session("ManInv_SessionGUID").ToString() & "' "
                    ls_SqlStatement = ls_SqlStatement & "WHERE (((ELBilled) Is Null Or (ELBilled)='' "
                    ls_SqlStatement = ls_SqlStatement & "Or (ELBilled)='N') AND "
                    ' endDate is read only when startDate is non-empty. Both are spliced into the
                    ' text exactly as given, so callers must pass them already in the provider's
                    ' date format.
                    If startDate <> "" Then
                        ls_SqlStatement = ls_SqlStatement & "((ELDate >= '" & startDate & "') AND (ElDate <= '" & endDate & "')) AND "
                    End If
                    ' ProjectID is the only placeholder. OLE DB binds "?" by position, so the name
                    ' "@ProjectID" given at execution time plays no part in matching.
                    ls_SqlStatement = ls_SqlStatement & "((ProjectID)= ?) AND "
                    ls_SqlStatement = ls_SqlStatement & "((ELPosted)= -1 Or (ELPosted)=1 ));"
                Case Else
                    ls_SqlStatement = "UPDATE ExpenseLog AS EL SET EL.ELBilled = 'L' ,"
                    ls_SqlStatement = ls_SqlStatement & "EL.BRID='" & Session("ManInv_SessionGUID").ToString() & "' "
                    ls_SqlStatement = ls_SqlStatement & "WHERE (((EL.ELBilled) Is Null Or (EL.ELBilled)='' "
                    ls_SqlStatement = ls_SqlStatement & "Or (EL.ELBilled)='N') AND "
                    If startDate <> "" Then
                        ls_SqlStatement = ls_SqlStatement & "((ELDate >= #" & startDate & "#) AND (ElDate <= #" & endDate & "#)) AND "
                    End If
                    ls_SqlStatement = ls_SqlStatement & "((EL.ProjectID)= ?) AND "
                    ls_SqlStatement = ls_SqlStatement & "((EL.ELPosted)=True Or (EL.ELPosted)=1 ));"
            End Select
            With cmdExpUpdate
                ' The command runs on the shared session connection. Nothing here opens it, so it
                ' must already be open or ExecuteNonQuery fails and the exception is rethrown.
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
                .CommandText = ls_SqlStatement
                .Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            ' The exception goes back to the caller unchanged; the Finally still disposes the
            ' command first.
            Throw
        Finally
            cmdExpUpdate.Dispose()
        End Try
    End Sub
    ''' <summary>
    ''' Fills myTable and the parallel arrays from TimeEntry rows already marked 'L' for this
    ''' session's BRID inside the chosen date range. With lb_FromBS False it clears the table and
    ''' numbers rows from 0. With True it appends from fi_RowNum, keeps only extra-work entries and
    ''' puts an "Extra Time" heading row before the first result. Any exception is swallowed, so the
    ''' table can be left partly filled.
    ''' </summary>
    Private Sub fp_PopupateGridTE(Optional ByVal lb_FromBS As Boolean = False)

        Dim lo_Data As OleDbDataReader = Nothing
        Dim lo_DataCommand As New OleDbCommand
        Dim ls_Description As String
        ls_Description = ""
        Dim ls_StartDate As String
        Dim ls_EndDate As String
        Dim lb_ExtraWorkAdded As Boolean = False
        Dim lo_Row As DataRow

        ' With no project there is nothing to query; myTable and fi_RowNum are left as they were.
        If txtProjectID.Text.Trim = "" Then
            Exit Sub
        End If
        Try
            ' Retrieve Date Parameters
            ls_StartDate = ControlHoursChecker.gf_ConvertDateToString(Me.ddTEDayFrom.SelectedValue, Me.ddTEMonthFrom.SelectedValue, Me.ddTEYearFrom.SelectedValue)
            ls_EndDate = ControlHoursChecker.gf_ConvertDateToString(Me.ddTEDayTo.SelectedValue, Me.ddTEMonthTo.SelectedValue, Me.ddTEYearTo.SelectedValue)
            ' The day, month and year drop-downs are joined, parsed with CDate and reformatted. An
            ' impossible date such as day 31 in a 30-day month makes CDate throw, and the outer
            ' Catch then exits without touching the table.
            ls_StartDate = ControlHoursChecker.MakeUSDATE(CDate(ls_StartDate), False)
            ls_EndDate = ControlHoursChecker.MakeUSDATE(CDate(ls_EndDate), False)
            Dim lsSQL As String
            ' Detail mode returns one row per time entry.
            If Me.chkGroupbyItem.Checked = False Then
                lsSQL = "SELECT TEDate as pTEDate, TEBill as pTEBill, TEHours as pTEHours, TEDescription as pTEDescription,ActivityID as pActivityID, "
                lsSQL = lsSQL & "TEBillRate as pTEBillRate, TETax1 as pTETax1, TETax2 as pTETax2, TETax3 as pTETax3, WUD as pWUD, "
                ' pChargeAmount = hours × rate × (1 + sum of the three tax percents / 100) × WUD,
                ' with null taxes counted as 0. Example: 2 h at 50, taxes 5 and 8, WUD 1 gives 2 ×
                ' 50 × 1.13 = 113.
                lsSQL = lsSQL & " (TEHours*TEBillRate*(1+("
                If Session("gs_DataProvider").ToString().Trim().ToUpper() = "SQL" Then
                    lsSQL = lsSQL & "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                Else
                    lsSQL = lsSQL & "IIF(TETax1 = NULL ,0,TETax1) + IIF(TETax2 = NULL ,0,TETax2) + IIF(TETax3 = NULL ,0,TETax3)"
                End If
                ' Multiply by the quantity (WUD) to get the actual amount.
                lsSQL = lsSQL & ")/100))*WUD AS pChargeAmount "
                ' Only posted entries (TEPosted = -1) for this project with status 'L' are read,
                ' i.e. those locked for billing.
                lsSQL = lsSQL & "FROM TimeEntry WHERE TEBillStatus='L' AND ProjectID=? AND TEPosted=-1 AND (TEDate BETWEEN "
                Select Case Session("gs_DataProvider").ToString().ToUpper
                    Case "SQL"
                        lsSQL = lsSQL & "'" & ls_StartDate & "' AND '" & ls_EndDate & "') "
                        lsSQL = lsSQL & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString() & "}'"
                    Case Else
                        lsSQL = lsSQL & "#" & ls_StartDate & "# AND #" & ls_EndDate & "#) "
                        lsSQL = lsSQL & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString() & "}}"
                End Select
                ' Append mode restricts to extra-work entries.
                If lb_FromBS Then
                    lsSQL = lsSQL & "AND TimeEntry.TEXtraWork=-1  "
                End If
                ' Unchecked means billable entries only. When checked, non-billable entries
                ' (TEBill 0) also come back and become "(No Charge)" lines below.
                If Me.chkNonBilllableItems.Checked = False Then
                    lsSQL = lsSQL & "AND (TEBill=-1 or TEBill = 1)"
                End If
                lsSQL = lsSQL & " ORDER BY TEDate;"
            Else
                ' Grouped mode makes one row per ActivityID and TEBill. Hours are already
                ' multiplied by WUD, so pWUD is fixed at 1. The rate is hours-weighted: 2 h at 50
                ' plus 1 h at 80 gives (100 + 80) / 3 = 60. Each tax is weighted by amount, and
                ' NULLIF/IIF return null instead of dividing by a zero group amount.
                lsSQL = "SELECT MAX(TEDate) as pTEDate, TEBill as pTEBill, SUM(TEHours*WUD) as pTEHours, MAX(TEDescription) as pTEDescription,ActivityID as pActivityID, "
                If Session("gs_DataProvider").ToString().Trim().ToUpper() = "SQL" Then
                    lsSQL = lsSQL & "(SUM(TEBillRate*TEHours)/SUM(TEHours)) as pTEBillRate, (SUM(TETax1*TEHours*TEBillRate)/NULLIF(SUM(TEHours*TEBillRate),0)) as pTETax1, "
                    lsSQL = lsSQL & "(SUM(TETax2*TEHours*TEBillRate)/NULLIF(SUM(TEHours*TEBillRate),0)) as pTETax2, (SUM(TETax3*TEHours*TEBillRate)/NULLIF(SUM(TEHours*TEBillRate),0)) as pTETax3, 1 as pWUD, "
                Else
                    lsSQL = lsSQL & "(SUM(TEBillRate*TEHours)/SUM(TEHours)) as pTEBillRate, IIF(SUM(TEHours*TEBillRate)=0,Null,SUM(TETax1*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) as pTETax1, "
                    lsSQL = lsSQL & "IIF(SUM(TEHours*TEBillRate)=0,Null,SUM(TETax2*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) as pTETax2, IIF(SUM(TEHours*TEBillRate)=0,Null,SUM(TETax3*TEHours*TEBillRate)/SUM(TEHours*TEBillRate)) as pTETax3, 1 as pWUD, "
                End If
                ' The summed charge including tax is used below to recover the group's effective
                ' tax percent.
                lsSQL = lsSQL & " SUM((TEHours*TEBillRate*(1+("
                If Session("gs_DataProvider").ToString().Trim().ToUpper() = "SQL" Then
                    lsSQL = lsSQL & "COALESCE(TETax1, 0) + COALESCE(TETax2, 0) + COALESCE(TETax3, 0)"
                Else
                    lsSQL = lsSQL & "IIF(TETax1 = NULL ,0,TETax1) + IIF(TETax2 = NULL ,0,TETax2) + IIF(TETax3 = NULL ,0,TETax3)"
                End If
                lsSQL = lsSQL & ")/100))*WUD) AS pChargeAmount "
                lsSQL = lsSQL & "FROM TimeEntry WHERE TEBillStatus='L' AND ProjectID=? AND TEPosted=-1 AND (TEDate BETWEEN "
                Select Case Session("gs_DataProvider").ToString().ToUpper
                    Case "SQL"
                        lsSQL = lsSQL & "'" & ls_StartDate & "' AND '" & ls_EndDate & "') "
                        lsSQL = lsSQL & " AND BRID = '{" & Session("ManInv_SessionGUID").ToString() & "}'"

                    Case Else
                        lsSQL = lsSQL & "#" & ls_StartDate & "# AND #" & ls_EndDate & "#) "
                        lsSQL = lsSQL & " AND BRID = {guid {" & Session("ManInv_SessionGUID").ToString() & "}}"
                End Select
                If lb_FromBS Then
                    lsSQL = lsSQL & "AND TimeEntry.TEXtraWork=-1  "
                End If
                If Me.chkNonBilllableItems.Checked = False Then
                    lsSQL = lsSQL & "AND (TEBill=-1 or TEBill = 1)"
                End If

                lsSQL = lsSQL & "GROUP BY ActivityID, TEBill "
                ' Groups are ordered by their latest entry date.
                lsSQL = lsSQL & " ORDER BY MAX(TEDate);"
            End If

            ' Same single positional ProjectID parameter as in the expense update.
            lo_DataCommand = New OleDbCommand(lsSQL, Session("cnGlobal"))
            lo_DataCommand.Parameters.AddWithValue("@ProjectID", txtProjectID.Text.Trim)
            lo_Data = lo_DataCommand.ExecuteReader()

            ' Add Rows to myTable
            If lb_FromBS = False Then
                ' Only a fresh fill clears the table; append mode keeps the rows added earlier.
                If Not myTable Is Nothing Then
                    myTable.Clear()
                End If
            End If
            Dim li_RowNum As Integer
            If lb_FromBS Then
                ' Appending continues from fi_RowNum so each new row's ArrayNum keeps indexing the
                ' right slot in the parallel arrays.
                li_RowNum = fi_RowNum
            Else
                li_RowNum = 0
            End If
            Dim tempdate As String
            While lo_Data.Read()
                If chkShowDates.Checked = True Then
                    ' The date prefix is left-padded to 19 characters so descriptions line up when
                    ' dates are shown.
                    tempdate = DateValue(lo_Data.Item("pTEDate")) & " - "
                    tempdate = tempdate.PadLeft(19, Chr(32))
                Else
                    tempdate = ""
                End If

                ' Runs once per append call, and only if at least one entry was returned.
                ' ls_Description is still empty here, so the row reads "Extra Time" and the array
                ' keeps an empty description.
                If ((lb_ExtraWorkAdded = False) And (lb_FromBS = True)) Then
                    lo_Row = myTable.NewRow()
                    lo_Row.Item("Description") = ls_Description + "Extra Time"
                    lo_Row.Item("Amount") = 0
                    lo_Row.Item("PercentComplete") = DBNull.Value
                    lo_Row.Item("Taxpercent") = 0
                    lo_Row.Item("TaxAmt") = 0
                    lo_Row.Item("ArrayNum") = li_RowNum
                    lo_Row.Item("ExpFlag") = False
                    lo_Row.Item("ManInvItemID") = ""
                    lo_Row.Item("ManInvItemType") = 1
                    myTable.Rows.Add(lo_Row)
                    fs_MIDescription(li_RowNum) = ls_Description
                    InvoiceAmounts(li_RowNum) = 0
                    fs_PercentComplete(li_RowNum) = ""
                    InvoiceTaxRates(li_RowNum) = 0
                    InvoiceTaxAmounts(li_RowNum) = 0
                    InvoiceTotals(li_RowNum) = 0
                    fd_MIPercentCompleteToTal(li_RowNum) = 0
                    fb_ExpFlag(li_RowNum) = False
                    li_RowNum = li_RowNum + 1
                    lb_ExtraWorkAdded = True

                End If
                ls_Description = tempdate & lo_Data.Item("pTEDescription")
                ' Non-billable entries produce a zero-valued line with every amount, rate and unit
                ' set to 0.
                If lo_Data.Item("pTEBill") = 0 Then

                    lo_Row = myTable.NewRow()
                    lo_Row.Item("Description") = ls_Description + " (No Charge)"
                    lo_Row.Item("Amount") = 0
                    lo_Row.Item("PercentComplete") = DBNull.Value
                    lo_Row.Item("Taxpercent") = 0
                    lo_Row.Item("TaxAmt") = 0
                    lo_Row.Item("ArrayNum") = li_RowNum
                    lo_Row.Item("ExpFlag") = False
                    lo_Row.Item("ManInvItemID") = lo_Data.Item("pActivityID") & ""
                    lo_Row.Item("ManInvItemType") = "1"
                    lo_Row.Item("ItemRate") = 0
                    lo_Row.Item("ItemUnits") = 0
                    myTable.Rows.Add(lo_Row)
                    ' fp_AddListEntry is called once for each item row added from the reader.
                    fp_AddListEntry()
                    fs_MIDescription(li_RowNum) = ls_Description
                    InvoiceAmounts(li_RowNum) = 0
                    fs_PercentComplete(li_RowNum) = ""
                    InvoiceTaxRates(li_RowNum) = 0
                    InvoiceTaxAmounts(li_RowNum) = 0
                    InvoiceTotals(li_RowNum) = 0
                    fd_Rate(li_RowNum) = 0
                    fd_Units(li_RowNum) = 0
                    fd_MIPercentCompleteToTal(li_RowNum) = 0
                    fb_ExpFlag(li_RowNum) = False
                    fs_ItemID(li_RowNum) = lo_Data.Item("pActivityID") & ""
                    fs_ItemType(li_RowNum) = "1"
                Else

                    ' Amount = hours × rate × WUD. In grouped mode WUD is 1 and the hours already
                    ' include it.
                    Dim ldAmount As Double
                    ldAmount = lo_Data.Item("pTehours") * lo_Data.Item("pTeBillRate")
                    ldAmount = ldAmount * lo_Data.Item("pWUD")
                    Dim ldTax1 As Double
                    Dim ldTax1Amt As Double
                    ' A group with no amount (zero rate) gets no tax, as below.
                    If Me.chkGroupbyItem.Checked = True And ldAmount <> 0 Then
                        ldTax1 = ((lo_Data.Item("pChargeAmount") - ldAmount) / ldAmount) * 100

                    Else
                        ldTax1 = 0
                        If lo_Data.Item("pTETax1").ToString <> "" Then
                            ldTax1 = ldTax1 + lo_Data.Item("pTETax1")
                        End If
                        If lo_Data.Item("pTETax2").ToString <> "" Then
                            ldTax1 = ldTax1 + lo_Data.Item("pTETax2")
                        End If
                        If lo_Data.Item("pTETax3").ToString <> "" Then
                            ldTax1 = ldTax1 + lo_Data.Item("pTETax3")
                        End If
                    End If
                    ' The tax amount comes from the percent, and the percent is then recomputed
                    ' from it. A zero amount forces the percent to 0. Example: 10% of 180 gives 18
                    ' and a stored rate of 10.
                    ldTax1Amt = ldTax1 * 0.01 * ldAmount
                    If ldAmount = 0 Then
                        ldTax1 = 0
                    Else
                        ldTax1 = (ldTax1Amt / ldAmount) * 100
                    End If
                    ' FormatNumber returns a string rounded by the regional number settings;
                    ' assigning it back to the Double stores the rounded value.
                    ldAmount = FormatNumber(ldAmount, , , , )
                    ldTax1Amt = FormatNumber(ldTax1Amt, , , , )
                    lo_Row = myTable.NewRow()
                    lo_Row.Item("Description") = ls_Description
                    lo_Row.Item("Amount") = ldAmount
                    lo_Row.Item("PercentComplete") = DBNull.Value
                    ' The displayed tax percent uses the session's No_Decimals digit count, while
                    ' the arrays keep the unformatted ldTax1.
                    lo_Row.Item("Taxpercent") = FormatNumber(ldTax1, Session("No_Decimals"), , , )
                    lo_Row.Item("TaxAmt") = ldTax1Amt
                    lo_Row.Item("TotalAmt") = ldAmount + ldTax1Amt
                    lo_Row.Item("ArrayNum") = li_RowNum
                    lo_Row.Item("ExpFlag") = False
                    lo_Row.Item("ManInvItemID") = lo_Data.Item("pActivityID") & ""
                    lo_Row.Item("ManInvItemType") = "1"
                    myTable.Rows.Add(lo_Row)
                    fp_AddListEntry()
                    ' The row is already in the table, so these assignments update it in place.
                    lo_Row.Item("ItemRate") = lo_Data.Item("pTEBillRate")
                    fd_Rate(li_RowNum) = lo_Data.Item("pTEBillRate")
                    lo_Row.Item("ItemUnits") = lo_Data.Item("pTEHours")
                    fd_Units(li_RowNum) = lo_Data.Item("pTEHours")
                    lo_Row.Item("ItemRate") = lo_Data.Item("pTEBillRate")
                    fd_Rate(li_RowNum) = lo_Data.Item("pTEBillRate")
                    lo_Row.Item("ItemUnits") = lo_Data.Item("pTEHours")
                    fd_Units(li_RowNum) = lo_Data.Item("pTEHours")
                    fs_MIDescription(li_RowNum) = ls_Description
                    ' Each array slot at li_RowNum mirrors the row whose ArrayNum is li_RowNum.
                    InvoiceAmounts(li_RowNum) = ldAmount
                    fs_PercentComplete(li_RowNum) = ""
                    InvoiceTaxRates(li_RowNum) = ldTax1
                    InvoiceTaxAmounts(li_RowNum) = ldTax1Amt
                    InvoiceTotals(li_RowNum) = ldAmount + ldTax1Amt
                    ' The percent-complete total for a time line holds its pre-tax amount.
                    fd_MIPercentCompleteToTal(li_RowNum) = ldAmount
                    fb_ExpFlag(li_RowNum) = False
                    fs_ItemID(li_RowNum) = lo_Data.Item("pActivityID") & ""
                    fs_ItemType(li_RowNum) = "1"

                End If
                ' The counter advances for both no-charge and billed rows.
                li_RowNum = li_RowNum + 1
            End While
            ' Saved so that a later append call continues numbering after these rows.
            fi_RowNum = li_RowNum
            fi_LastRowNum = fi_RowNum
            Exit Sub
        Catch ex As Exception
            ' Errors end the fill silently; fi_RowNum keeps its previous value even if some rows
            ' were already added.
            Exit Sub
        Finally
            ' The Finally runs after Exit Sub too, so the reader is closed and then the command
            ' disposed on every exit path.
            If Not (lo_Data Is Nothing) Then
                lo_Data.Close()
            End If
            If Not (lo_DataCommand Is Nothing) Then
                lo_DataCommand.Dispose()
            End If
            lo_Row = Nothing
        End Try
    End Sub

End Class
End Namespace
