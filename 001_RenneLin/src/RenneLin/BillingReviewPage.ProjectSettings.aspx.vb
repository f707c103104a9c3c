Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page

#Region " Variables "

#End Region

#Region " Controls "

#End Region

#Region "Backroom Radio button changes"
    '-----------------------------------------------------------------------------------------
    Private Sub fp_GetProjSettings(ByVal strFilter As String)
        '-----------------------------------------------------------------------------------------
        Dim cmd As OleDbCommand = New OleDbCommand
        ' The DataSet holds one table, "BillSched", that lives only for this call. The Finally
        ' block disposes it along with the adapter and the command, whether or not a statement
        ' fails.
        Dim ds As DataSet = New DataSet
        Dim ls_StartDate As String
        Dim ls_EndDate As String
        Dim ls_SQL As String
        Dim cmdSched As OleDbDataAdapter
        Dim i As Short

        Try
            With cmd
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With

            '-- Get the dates with the right format...
            ls_StartDate = MakeUSDATE(txtDateFrom.Text, False)
            ' Both bounds pass through MakeUSDATE with False. The same two strings feed every date
            ' filter below: they are quoted for the "SQL" provider and wrapped in # for the
            ' others.
            ls_EndDate = MakeUSDATE(txtDateTo.Text, False)

            '-- Load all the billing schedule detail for the projects meeting
            '-- the filter...
            ls_SQL = "SELECT BillingScheduleDetail.* "
            ' Only schedule lines whose status is null, 'N' or 'L' are read. strFilter is pasted
            ' inside parentheses, so it must be a complete condition over Project and
            ' BillingScheduleDetail. Ordering by bill number fixes the order of the array slots
            ' filled below.
            ls_SQL = ls_SQL & " FROM Project INNER JOIN BillingScheduleDetail ON"
            ls_SQL = ls_SQL & " Project.ProjectID = BillingScheduleDetail.ProjectID"
            ls_SQL = ls_SQL & " WHERE ((BillingScheduleDetail.BSDStatus Is Null) OR"
            ls_SQL = ls_SQL & " (BillingScheduleDetail.BSDStatus ='N') OR"
            ls_SQL = ls_SQL & " (BillingScheduleDetail.BSDStatus ='L')) AND"
            ls_SQL = ls_SQL & " (" & strFilter & ")"
            ls_SQL = ls_SQL & " ORDER BY BillingScheduleDetail.BSDBillNum;"

            '-- Load the data into the temp table...
            cmdSched = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            ' Fill names the table "BillSched", and every read below looks it up by that name.
            cmdSched.Fill(ds, "BillSched")
            fi_BillSchedCount = 0

            '-- How many records did we read...
            fi_BillSchedCount = ds.Tables("BillSched").Rows.Count

            '-- Clean up the arrays...
            fs_BillSchedProjects = Nothing
            ' These arrays are shared with other members of the page, so they are cleared and
            ' rebuilt from this read alone.
            fs_bsRetainer = Nothing
            fs_BillSchedAmount = Nothing
            fs_BSDCounterReal = Nothing
            fi_BSDInclExp = Nothing
            fi_BSDInclExtra = Nothing
            fs_BSDNotes = Nothing

            '-- Allocate the memory...
            ReDim fs_BillSchedProjects(fi_BillSchedCount)
            ' ReDim to the row count gives each array an upper bound equal to the count, so it has
            ' count + 1 slots and the last one is never filled. With zero rows, each array still
            ' has one empty slot.
            ReDim fs_bsRetainer(fi_BillSchedCount)
            ReDim fs_BillSchedAmount(fi_BillSchedCount)
            ReDim fs_BSDCounterReal(fi_BillSchedCount)
            ReDim fi_BSDInclExp(fi_BillSchedCount)
            ReDim fi_BSDInclExtra(fi_BillSchedCount)
            ReDim fs_BSDNotes(fi_BillSchedCount)

            '-- Load the values that we might change -------------
            i = -1
            ' The -1 is overwritten by the For. With no rows the body never runs, and every array
            ' slot stays empty.
            For i = 0 To (ds.Tables("BillSched").Rows.Count - 1) Step 1

                With ds.Tables("BillSched")
                    fs_BillSchedProjects(i) = .Rows(i)("ProjectID")
                    ' A null column concatenated with "" becomes "", so a missing amount or
                    ' retainer is read as "0".
                    Dim curBSDAmount As String = IIf(.Rows(i)("BSDAmount") & "" = "", "0", .Rows(i)("BSDAmount"))
                    Dim curBSDRetainerApplied As String = IIf(.Rows(i)("BSDRetainerAppliedAmt") & "" = "", "0", .Rows(i)("BSDRetainerAppliedAmt"))
                    ' This subtraction works on strings: both are converted to numbers and the
                    ' difference is stored back as a string. For example, an amount of 1000 with
                    ' 250 of retainer applied stores "750" as the schedule amount and "250" as the
                    ' retainer.
                    curBSDAmount = curBSDAmount - curBSDRetainerApplied
                    fs_bsRetainer(i) = curBSDRetainerApplied
                    fs_BillSchedAmount(i) = curBSDAmount

                    ' BSDCounter is kept per slot so that later code can find the same schedule
                    ' line again.
                    fs_BSDCounterReal(i) = .Rows(i)("BSDCounter")

                    ' A null include flag leaves that slot at its default rather than storing a
                    ' value.
                    If Not IsDBNull(.Rows(i)("BSDInclExp")) Then fi_BSDInclExp(i) = .Rows(i)("BSDInclExp")
                    If Not IsDBNull(.Rows(i)("BSDInclExtra")) Then fi_BSDInclExtra(i) = .Rows(i)("BSDInclExtra")

                    ' Notes are copied only when the show-on-invoice flag is present and true.
                    ' Otherwise the slot stays empty.
                    If Not IsDBNull(.Rows(i)("BSShowNotesonInv")) Then
                        If .Rows(i)("BSShowNotesonInv") Then
                            fs_BSDNotes(i) = .Rows(i)("BSDNotes") & ""
                        End If
                    End If
                End With

            Next i
            '-------------------------------------------------

            '----------------------------------------------------------
            'Filter by ProjectID instead of Billing Schedule Number
            '-----------------------------------------------------------
            'Expenses
            '-----------------
            '-- Marking all the transactions as we already read them...
            ls_SQL = "UPDATE ExpenseLog SET ELBilled = 'L' , BRID = "
            ' Expense lock, first pass. The "SQL" provider gets the session GUID as a quoted
            ' string in braces and quoted dates. Any other provider gets a {guid {...}} literal
            ' and #date# literals.
            Select Case UCase(Session.Item("gs_DataProvider"))
                Case "SQL"
                    ls_SQL = ls_SQL & " '{" & Session.Item("BR_SessionGUID").ToString & "}'"
                    ls_SQL = ls_SQL & " WHERE (ELDate BETWEEN '" & ls_StartDate & "' AND '" & ls_EndDate & "')"
                Case Else
                    ls_SQL = ls_SQL & " {guid {" & Session.Item("BR_SessionGUID").ToString & "}}"
                    ls_SQL = ls_SQL & " WHERE (ELDate BETWEEN #" & ls_StartDate & "# AND #" & ls_EndDate & "#)"
            End Select
            ' Only posted entries that are unbilled (status 'N', null or empty) and not yet
            ' claimed (BRID null) are marked 'L' and stamped with this session's GUID. Because
            ' BRID must be null, entries already claimed by another review session are skipped.
            ls_SQL = ls_SQL & " AND ((ElBilled = 'N') OR (ElBilled is Null) OR (ElBilled = '')) AND ((BRID is NULL)) "
            ls_SQL = ls_SQL & " AND (ELPosted <> 0) "

            '----------------------------------------------------------
            Select Case cmbViewBy.Text
                ' When the view-by choice equals the first project custom label, the scope is the
                ' reminder project list or else the ID range typed in the two text boxes. The
                ' reminder list is pasted as-is inside IN, so it must already be a quoted,
                ' comma-separated list. Any other view uses the caller's filter through a
                ' subquery. An empty filter adds no project restriction at all.
                Case Session.Item("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim() <> String.Empty Then
                        ls_SQL = ls_SQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        ls_SQL = ls_SQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If
                Case Else
                    If strFilter <> "" Then
                        ls_SQL = ls_SQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select
            '----------------------------------------------------------

            ls_SQL = ls_SQL & ";"

            ' The number of rows affected is not checked, so an update that matches nothing passes
            ' silently.
            With cmd
                .CommandText = ls_SQL
                .ExecuteNonQuery()
            End With

            '----------------------------------------------------------
            ls_SQL = "UPDATE ExpenseLog SET BRID = "
            ' Second expense pass. Entries already partly billed ('P') that have no TransactionID
            ' yet are only stamped with the session GUID. Their status stays 'P'.
            Select Case UCase(Session.Item("gs_DataProvider"))
                Case "SQL"
                    ls_SQL = ls_SQL & " '" & Session.Item("BR_SessionGUID").ToString & "'"
                    ls_SQL = ls_SQL & " WHERE (ELDate BETWEEN '" & ls_StartDate & "' AND '" & ls_EndDate & "')"
                Case Else
                    ls_SQL = ls_SQL & " {guid {" & Session.Item("BR_SessionGUID").ToString & "}}"
                    ls_SQL = ls_SQL & " WHERE (ELDate BETWEEN #" & ls_StartDate & "# AND #" & ls_EndDate & "#)"
            End Select
            ' The BRID-null test again keeps this pass from taking entries claimed by another
            ' session.
            ls_SQL = ls_SQL & " AND (ElBilled='P' AND TransactionID IS NULL) AND (BRID is NULL) "
            ls_SQL = ls_SQL & " AND (ELPosted <> 0)"

            '----------------------------------------------------------
            Select Case cmbViewBy.Text
                Case Session.Item("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim() <> String.Empty Then
                        ls_SQL = ls_SQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        ls_SQL = ls_SQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If
                Case Else
                    If strFilter <> "" Then
                        ls_SQL = ls_SQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select
            '----------------------------------------------------
            ls_SQL = ls_SQL & ";"

            With cmd
                .CommandText = ls_SQL
                .ExecuteNonQuery()
            End With

            '----------------------------------------------------------
            'Time entries
            '-----------------
            '-- Marking all the transactions as we already read them...
            ls_SQL = "UPDATE TimeEntry SET TEBillStatus = 'L', BRID = "
            ' Time entries follow the same two passes as expenses, using TEBillStatus, TEDate and
            ' TEPosted. The first pass locks unbilled entries as 'L'.
            Select Case UCase(Session.Item("gs_DataProvider"))
                Case "SQL"
                    ls_SQL = ls_SQL & " '" & Session.Item("BR_SessionGUID").ToString & "'"
                    ls_SQL = ls_SQL & " WHERE (TEDate BETWEEN '" & ls_StartDate & "' AND '" & ls_EndDate & "')"
                Case Else
                    ls_SQL = ls_SQL & " {guid {" & Session.Item("BR_SessionGUID").ToString & "}}"
                    ls_SQL = ls_SQL & " WHERE (TEDate BETWEEN #" & ls_StartDate & "# AND #" & ls_EndDate & "#)"
            End Select
            ' The status and claim rules match the expense lock: unbilled and unclaimed entries
            ' only, and only posted ones.
            ls_SQL = ls_SQL & " AND ((TEBillStatus = 'N') OR (TEBillStatus is Null) OR (TEBillStatus = '')) AND ((BRID is NULL))"
            ls_SQL = ls_SQL & " AND (TEPosted <> 0) "

            '----------------------------------------------------------
            Select Case cmbViewBy.Text
                Case Session.Item("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim() <> String.Empty Then
                        ls_SQL = ls_SQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        ls_SQL = ls_SQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If
                Case Else
                    If strFilter <> "" Then
                        ls_SQL = ls_SQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select
            '-----------------------------------------------------------------------------------------
            ls_SQL = ls_SQL & ";"

            With cmd
                .CommandText = ls_SQL
                .ExecuteNonQuery()
            End With

            '----------------------------------------------------------
            ls_SQL = "UPDATE TimeEntry SET BRID = "
            ' Second time pass. Partly billed entries with no transaction get the session GUID but
            ' keep status 'P'.
            Select Case UCase(Session.Item("gs_DataProvider"))
                Case "SQL"
                    ls_SQL = ls_SQL & " '" & Session.Item("BR_SessionGUID").ToString & "'"
                    ls_SQL = ls_SQL & " WHERE (TEDate BETWEEN '" & ls_StartDate & "' AND '" & ls_EndDate & "')"
                Case Else
                    ls_SQL = ls_SQL & " {guid {" & Session.Item("BR_SessionGUID").ToString & "}}"
                    ls_SQL = ls_SQL & " WHERE (TEDate BETWEEN #" & ls_StartDate & "# AND #" & ls_EndDate & "#)"
            End Select

            ' Only 'P' entries with no TransactionID and no BRID are stamped.
            ls_SQL = ls_SQL & " AND (TEBillStatus='P' AND TransactionID IS NULL) AND ((BRID is NULL))"
            ls_SQL = ls_SQL & " AND (TEPosted <> 0) "

            '----------------------------------------------------------
            Select Case cmbViewBy.Text
                Case Session.Item("gs_Project_CusLabels_0")
                    If ls_ProjectFromReminder.Trim() <> String.Empty Then
                        ls_SQL = ls_SQL & "AND (ProjectID IN(" & ls_ProjectFromReminder & "))"
                    Else
                        ls_SQL = ls_SQL & "AND (ProjectID BETWEEN '" & txtIDFrom.Text.Trim.Replace("'", "''") & "' AND '" & txtIDTo.Text.Trim.Replace("'", "''") & "') "
                    End If
                Case Else
                    If strFilter <> "" Then
                        ls_SQL = ls_SQL & " AND (ProjectID IN( SELECT ProjectID FROM Project Where " & strFilter & "))"
                    End If
            End Select
            '-----------------------------------------------------------------------------------------
            ls_SQL = ls_SQL & ";"

            With cmd
                .CommandText = ls_SQL
                .ExecuteNonQuery()
            End With

            '-------------------------------------------------------------------------
            'Update work up/down to 1 as time is already billed
            '-------------------------------------------------------------------------
            ls_SQL = "UPDATE TimeEntry SET TimeEntry.WUD = 1 "
            ' Time entries locked as 'L' by this session that have no WUD value get 1. Entries
            ' that already hold a value keep it.
            ls_SQL = ls_SQL & "WHERE (TimeEntry.WUD IS NULL) "
            ls_SQL = ls_SQL & "AND (TimeEntry.TEBillStatus='L')"

            ' Here the provider test is on "JET", which gets the {guid {...}} literal. Every other
            ' provider compares BRID with a quoted GUID in braces.
            Select Case UCase(Session.Item("gs_DataProvider"))
                Case "JET"
                    ls_SQL = ls_SQL & " AND (TimeEntry.BRID= {guid {" & Session.Item("BR_SessionGUID").ToString & "}});"
                Case Else
                    ls_SQL = ls_SQL & " AND (TimeEntry.BRID= '{" & Session.Item("BR_SessionGUID").ToString & "}');"
            End Select
            '-------------------------------------------------------------------------

            With cmd
                ' This must run after the time lock above, because it selects on TEBillStatus 'L'
                ' and on the session's BRID.
                .CommandText = ls_SQL
                .ExecuteNonQuery()
            End With
            '----------------------------------------------------------

        Catch ex As Exception
            ' The exception is rethrown unchanged, so the caller sees the original error after the
            ' Finally block runs.
            Throw
        Finally
            ' Clean up the temp table...
            ds.Dispose()
            ' The adapter is still Nothing if the failure came before it was created.
            If cmdSched IsNot Nothing Then cmdSched.Dispose()
            cmd.Dispose()
        End Try
    End Sub

    '----------------------------------------------------------------------------------
    Private Function fp_GetNextInvNo(Optional ByVal strProjID As String = "") As String
        '----------------------------------------------------------------------------------
        'This function returns the next invoice#
        'This function will return a string since the invoice# can contain text
        Dim ls_ToReturn As String = "{1000}"
        ' ls_ToReturn starts as "{1000}" and is returned unchanged if parsing fails or no free
        ' number is found.
        Dim ls_TempInv As String

        Dim ls_SQL As String
        Dim ldrSQL As DataRow

        Dim li_First As Integer
        Dim li_Last As Integer
        Dim ls_prefix As String
        Dim ls_num As String
        Dim ls_postfix As String
        Dim li_NumLength As Integer
        Dim ll_NextNum As Long
        Dim ls_Zeros As String
        Dim li_ZeroCount As Integer
        Dim i As Short
        Dim fl_doesExist As Boolean

        ' With no project, the result is plain "1000" without braces. The project path returns the
        ' number wrapped in braces between the prefix and postfix, for example "INV{0042}".
        If strProjID = "" Then
            fp_GetNextInvNo = "1000"
        Else
            ' Reads the project's numbering settings: the custom flag, prefix, last number and
            ' postfix.
            ls_SQL = "Select UseCustomInvNum, InvPrefix, InvNum, InvPostFix from Project where ProjectID = '" & strProjID.Replace("'", "''") & "'"

            ldrSQL = gf_GetDataTable(CType(Session.Item("cnGlobal"), OleDbConnection), ls_SQL, 1, 10, CInt(Session.Item("MaximumRecords")), True).Rows(0)

            If Not ldrSQL Is Nothing Then
                ' Builds a template of prefix{number}postfix. Doubled braces are collapsed so
                ' stored values that already contain braces leave one pair. For example, "INV",
                ' "0041" and "" give "INV{0041}". If all three are empty, the result "{}" becomes
                ' the project ID followed by "-{1000}".
                ls_TempInv = ldrSQL("InvPrefix") & "{" & ldrSQL("InvNum") & "}" & ldrSQL("InvPostfix")
                ls_TempInv = ls_TempInv.Replace("{{", "{")
                ls_TempInv = ls_TempInv.Replace("}}", "}")
                If ls_TempInv = "{}" Then
                    ls_TempInv = strProjID & "-{1000}"
                End If
            End If

            ' Any failure in parsing, conversion or the query is swallowed. The function then
            ' returns whatever ls_ToReturn already holds.
            Try

                'Attempt to locate the Prefix
                li_First = ls_TempInv.IndexOf("{")
                ' The prefix is the text before the first "{". The number is the text up to the
                ' next "}". The postfix is everything after that.
                If li_First >= 0 Then
                    li_Last = ls_TempInv.IndexOf("}", li_First)
                    If li_Last > 0 And li_Last > li_First Then
                        'Get the Prefix
                        ls_prefix = ls_TempInv.Substring(0, li_First)
                        'Get the number
                        ls_num = ls_TempInv.Substring((li_First + 1), (li_Last - li_First - 1))
                        'Remove the {}'s
                        ls_num = Replace(ls_num, "{", "")
                        ls_num = Replace(ls_num, "}", "")
                        'Attempt to locate the Postfix
                        ls_postfix = ls_TempInv.Substring(li_Last + 1)

                        ' A flag of -1 makes the raw prefix, number and postfix columns replace
                        ' the parsed parts. An empty number becomes "0", so the first invoice is
                        ' 1.
                        If ldrSQL("UseCustomInvNum") = -1 Then
                            ls_prefix = ldrSQL("InvPrefix") & ""
                            ls_num = ldrSQL("InvNum") & ""
                            If ls_num.Trim = "" Then ls_num = "0"
                            ls_postfix = ldrSQL("InvPostfix") & ""
                        End If

                        ' The width of the starting number is kept so that leading zeros can be
                        ' restored after incrementing.
                        li_NumLength = ls_num.Length

                        Dim strComplete, strNumOnly As String
                        ' Each pass adds one and left-pads with zeros to the original width. For
                        ' example, "0041" becomes 42 and then "0042". When the value grows wider,
                        ' as "99" to 100, no zeros are added. A non-numeric number makes
                        ' Convert.ToInt64 throw, and the result stays "{1000}".
                        Do
                            '-- Get the number and increment by one
                            ll_NextNum = Convert.ToInt64(ls_num) + 1
                            '-- Convert the value to string
                            ls_num = ll_NextNum.ToString
                            ls_Zeros = ""
                            '-- Calculate the new invoice number...
                            '-- This algorithm retains any 0 used for leading numbers...
                            '-- first calculate the number of 0's that we should add at
                            '-- the beginning of the number...
                            li_ZeroCount = (li_NumLength - ls_num.Length)
                            For i = 0 To (li_ZeroCount - 1) Step 1
                                ls_Zeros = ls_Zeros & "0"
                            Next i

                            ' Two candidates are checked: the unpadded "INV42" and the padded
                            ' "INV0042". Either one already in TransactionTable counts as taken.
                            strComplete = ls_prefix & ls_num & ls_postfix
                            strNumOnly = ls_prefix & ls_Zeros & ls_num & ls_postfix

                            ' The flag is reset on every pass, so the query always runs.
                            fl_doesExist = False
                            If fl_doesExist = False Then
                                Dim strValue As String
                                ' An empty scalar result means neither form is used. The padded
                                ' number is returned in braces and the loop ends. Otherwise the
                                ' loop tries the next number up.
                                strValue = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & strComplete.Replace("'", "''") & "' OR TransactionInvNum ='" & strNumOnly.Replace("'", "''") & "';", Session.Item("cnGlobal"))
                                'If the number is already used, try the next one
                                If (strValue = "") Then
                                    ls_ToReturn = ls_prefix & "{" & ls_Zeros & ls_num & "}" & ls_postfix
                                Else
                                    fl_doesExist = True
                                End If

                            End If
                        Loop Until fl_doesExist = False
                    End If
                End If

            Catch ex As Exception
            End Try

            ' On the project path this is the found number or the "{1000}" default.
            fp_GetNextInvNo = ls_ToReturn
        End If

    End Function

#End Region

#Region "Text Change Events"

    '----------------------------------------------------------------------------------------------------
    Protected Sub txtRetainer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '----------------------------------------------------------------------------------------------------
        Dim ls_Pos As String
        Dim li_RowIndex As Integer
        'get the id of the calling control
        ls_Pos = sender.clientid
        ' The row index comes from the client ID. For example, "gridBR_ctl05_txtRetainer" strips
        ' to "05", which is 5, and minus 2 gives row 3, so ctl02 maps to row 0. Any other ID shape
        ' makes CInt throw.
        ls_Pos = ls_Pos.Replace("gridBR_ctl", "")
        ls_Pos = ls_Pos.Replace("_txtRetainer", "")
        li_RowIndex = CInt(ls_Pos)
        li_RowIndex = li_RowIndex - 2

        ' The field name tells fp_UpdateRowTotals which input changed.
        fp_UpdateRowTotals(li_RowIndex, "Retainer")

    End Sub

    '----------------------------------------------------------------------------------------------------
    Protected Sub txtAmtNextDue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '----------------------------------------------------------------------------------------------------

        Dim ls_Pos As String
        Dim li_RowIndex As Integer
        'get the id of the calling control
        ls_Pos = sender.clientid
        ' Same row derivation as the retainer handler, using the amount-due text box suffix.
        ls_Pos = ls_Pos.Replace("gridBR_ctl", "")
        ls_Pos = ls_Pos.Replace("_txtAmtNextDue", "")
        li_RowIndex = CInt(ls_Pos)
        li_RowIndex = li_RowIndex - 2
        ' Recalculates the row totals starting from the amount-due input.
        fp_UpdateRowTotals(li_RowIndex, "AmtNextDue")

    End Sub

    '----------------------------------------------------------------------------------------------------
    Protected Sub txtPercentComplete_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '----------------------------------------------------------------------------------------------------
        Dim ls_Pos As String
        Dim li_RowIndex As Integer
        'get the id of the calling control
        ls_Pos = sender.clientid
        ' Same row derivation, using the percent-complete suffix.
        ls_Pos = ls_Pos.Replace("gridBR_ctl", "")
        ls_Pos = ls_Pos.Replace("_txtPercentComplete", "")
        li_RowIndex = CInt(ls_Pos)
        li_RowIndex = li_RowIndex - 2

        ' An empty percent is refused. The box gets focus and is refilled with the last good value
        ' kept in ViewState under its ClientID. If no value was ever kept, it is set to "0" and
        ' "0" is stored.
        If CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).Text = "" Then
            Alert.Show("Percent complete value is required. Please enter the necessary data.")
            CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).Focus()
            If Not ViewState(CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).ClientID) = Nothing Then
                CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).Text = ViewState(CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).ClientID)
            Else
                CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).Text = "0"
                ViewState(CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).ClientID) = "0"
            End If

        Else

            ' A non-empty entry becomes the last good value to fall back to if the box is later
            ' cleared.
            ViewState(CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).ClientID) = CType(gridBR.Rows(li_RowIndex).FindControl("txtPercentComplete"), TextBox).Text

        End If
        ' This page-wide ViewState flag stays set for later postbacks. No code shown here clears
        ' it.
        ViewState("fb_PercentageChanged") = True
        ' Percent totals are worked out first, and then amount-due totals, so that the values
        ' depending on the new percent follow in the same postback.
        fp_UpdateRowTotals(li_RowIndex, "PercentComplete")

        fp_UpdateRowTotals(li_RowIndex, "AmtNextDue")
    End Sub

    '----------------------------------------------------------------------------------------------------
    Protected Sub txtDiscount_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '----------------------------------------------------------------------------------------------------
        Dim ls_Pos As String
        Dim li_RowIndex As Integer
        'get the id of the calling control
        ls_Pos = sender.clientid
        ls_Pos = ls_Pos.Replace("gridBR_ctl", "")
        ls_Pos = ls_Pos.Replace("_txtDiscount", "")
        ' Same row derivation, using the discount suffix.
        li_RowIndex = CInt(ls_Pos)
        li_RowIndex = li_RowIndex - 2
        fp_UpdateRowTotals(li_RowIndex, "Discount")
    End Sub

    '----------------------------------------------------------------------------------------------------
    Protected Sub txtInvDate_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        '----------------------------------------------------------------------------------------------------
    End Sub
#End Region

#Region " Toolbar button processing "

    '------------------------------------------------------------------------------------------------------------------------------------
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        '------------------------------------------------------------------------------------------------------------------------------------
        '-- Terminate...
        fp_Close()
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------
    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        '------------------------------------------------------------------------------------------------------------------------------------
        '-- Terminate...
        fp_Close()
    End Sub

    '------------------------------------------------------------------------------------------------------------------------------------
    Protected Sub fp_Close()
        '------------------------------------------------------------------------------------------------------------------------------------
        Dim msg As String

        ' Display settings are saved and fp_SetLtoN runs before the session flag is cleared and
        ' the logout script is queued.
        fp_SaveDisplaySettings()
        fp_SetLtoN()

        ' The ResetTEEL session flag is cleared on every close.
        Session.Item("ResetTEEL") = False
        'Remove the Maintain Scroll Position
        MaintainScrollPositionOnPostBack = False

        msg = "<script language=Javascript> LogoutNavigator()" + "; " + "</" + "script>"
        ' Registers a script that calls LogoutNavigator when the page renders. Because the key is
        ' fixed under this page type, a second registration with the same key in one request is
        ' ignored.
        Page.ClientScript.RegisterClientScriptBlock(GetType(BillingReviewPage), "Alert Message", msg)

    End Sub

#End Region

End Class
End Namespace
