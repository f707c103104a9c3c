' Keeps invoice bookkeeping for the billing review page, using the OleDb connection held in
' session under cnGlobal. A duplicate check counts matching invoice numbers in TransactionTable. A
' totals routine reads a project's transaction, payment, time and expense rows, sums billed, paid,
' credited and written-off amounts plus pending hours and billable value, and writes them into the
' matching row of a caller's DataTable saved through f_daTransaction. Another routine takes the
' numeric core of each given invoice number and raises the braced counter inside gs_LastInvNum
' when a higher number appears. The last routine writes the page-level project ID and percent
' arrays to PROJECT row by row, so those arrays must be filled before it runs.
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Paired with fs_PercentComplete by index: entry n here is the ProjectID whose PercentComplete
    ''' is written from entry n of the other array, and a blank entry ends the list for
    ''' UpdateProjectPercentages.
    ''' </summary>
    Dim fs_ProjID() As String               'Array that stores the project ID
    Dim fs_PercentComplete() As String      'Array that stores the percent complete

    ''****************************Calc*************************************************
    ''ff_IsDuplicateInvoice
    ''Returns true if Invoice Number exists in Transaction File.  This number should be
    ''a unique number.
    ''***********************************************************************
    Private Function ff_IsDuplicateInvoice(ByVal strInvNum As String) As Boolean

        Dim cmdInv As New OleDbCommand
        Dim strSQL As String
        Dim vresult As String

        Try
            ' The session connection is used as is, and nothing here opens it, so ExecuteScalar
            ' needs it already open.
            cmdInv.Connection = Session("cnGlobal")
            cmdInv.CommandType = CommandType.Text

            strSQL = "SELECT count(*) FROM TransactionTable "
            ' Rows with TransactionJointInv = -1 are not counted, so a number that appears only on
            ' such rows is not reported as a duplicate.
            strSQL = strSQL & "WHERE TransactionInvNum = ? AND TransactionJointInv <> -1;"
            cmdInv.CommandText = strSQL
            ' OleDb binds "?" placeholders by position, so the parameter name does not matter; the
            ' number is trimmed so surrounding spaces do not cause a miss.
            cmdInv.Parameters.AddWithValue("?", Trim(strInvNum))
            vresult = cmdInv.ExecuteScalar
            ' The count comes back as an object held in a string and is compared numerically, e.g.
            ' "2" > 0 gives True.
            If vresult > 0 Then
                ff_IsDuplicateInvoice = True
                Exit Function
            End If
        Catch ex As Exception
        Finally
            cmdInv.Dispose()
        End Try
        ' Reached when the count is zero or when the query throws, since the empty Catch falls
        ' through to here; both cases return False.
        ff_IsDuplicateInvoice = False
    End Function

    '*****************************Calc*********************************************
    'fp_CalcInvTotals
    'Calculates the Payments to Date, Credits to Date and Hours Worked

    'transaction is the TransactionID
    'project is the ProjectID
    '********************************************************************************
    Private Sub fp_CalcInvTotals(ByRef transaction As System.Guid, ByRef project As String, ByRef rsTrans2 As DataTable)
        Dim cmdTrans As New OleDbCommand
        Dim strSQL As String
        Dim sl_WrittenOff As Double       'Total Written Off Amount For Transaction
        Dim sl_HoursWorked As Double      'Total Hours Worked for Transaction
        Dim sl_NetPaidAmt As Double       'Total amount paid toward billing
        Dim sl_AmtBilledToDate As Double 'Total amount Billed for Transaction
        Dim sl_LastBillAmt As Double      'Amount of most recent bill
        Dim sl_LastBillPayAmt As Double   'Amount of most recent bill that was paid
        Dim dtmLastBillDate As String 'Date of most recent bill'
        Dim sl_TotRetAmtApplied As Double
        Dim sl_AmtOwedToDate As Double      'Total amount owed for Transaction
        Dim sl_Credit As Double           'invoice credit amount
        Dim sl_AmtBillable As Double      'billable time and expense amount
        Dim lngResult As Double
        Dim paymethod As String
        Dim paydate As String
        Dim lastinvnum As String            'the most recent invoice number
        Dim currinvdate As String           'the date of the most recent invoice
        Dim paidinvdate As String           'the date of the most recent payment
        Dim payID As System.Guid
        Dim lastPayID As System.Guid
        Dim rows() As DataRow
        Dim TransRows As DataRow()
        Dim ds As DataSet = New DataSet()
        Dim da As OleDbDataAdapter
        ' Commas in the session number format become dots before it is spliced into the FORMAT
        ' expression used below for non-SQL providers.
        Dim strNumFormat As String = CType(Session("NumberFormat"), String).Replace(",", ".")
        Try

            sl_AmtBilledToDate = 0
            sl_NetPaidAmt = 0
            sl_Credit = 0
            sl_WrittenOff = 0
            sl_AmtOwedToDate = 0
            sl_HoursWorked = 0
            sl_LastBillAmt = 0
            sl_LastBillPayAmt = 0
            dtmLastBillDate = CType(0, String)
            sl_TotRetAmtApplied = 0
            sl_AmtBillable = 0
            lastinvnum = CType(0, String)

            With cmdTrans
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")
            End With

            Dim lastinv_row As Integer = -1

            'get payment infofrom payment table
            'need to do this to get the method used by transaction payers.
            paymethod = "5"
            lastinvnum = CType(0, String)
            ' The 1800 dates act as floors: the first invoice or payment row with any later date
            ' replaces them.
            paidinvdate = "1/1/1800"
            currinvdate = "1/1/1800"
            ' The empty string replaces the earlier "0" and tells the write-back step that no
            ' invoice row was found.
            dtmLastBillDate = ""

            ' The whole Payment table is loaded once so that each payment row below can be matched
            ' in memory by PayID without another query.
            strSQL = "SELECT PayID, PayMethod, PayDate FROM Payment;"
            da = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            da.Fill(ds, "Payment")

            'get invoice pays
            strSQL = "SELECT * FROM TransactionTable"
            strSQL = strSQL & " WHERE ProjectID = ? And "
            ' Rows for the transaction being totalled are left out, as are rows whose invoice
            ' number is '0'; the totals come from the project's other transaction rows.
            strSQL = strSQL & "(TransactionID <> '{" & transaction.ToString & "}') And TransactionInvNum <> '0';"
            cmdTrans.CommandText = strSQL
            cmdTrans.Parameters.AddWithValue("?", If(project, ""))
            ' The same adapter is reused. Its select command is swapped to the parameterised query
            ' before the second Fill, and the parameters are cleared afterwards so the command can
            ' carry the later queries.
            da.SelectCommand = cmdTrans
            da.Fill(ds, "Trans")
            cmdTrans.Parameters.Clear()
            Dim dtTrans As DataTable = ds.Tables("Trans")
            Dim strPayID As String
            Dim m_pay As String
            Dim m_bill, m_retain As String
            Dim i As Integer
            For i = 0 To ds.Tables("Trans").Rows.Count - 1
                ' An empty PayID marks an invoice row; otherwise the Guid text is used, and the
                ' Select Case below splits invoice rows from payment rows on it.
                If IsDBNull(dtTrans.Rows(i)("PayID")) Then
                    strPayID = ""
                Else
                    payID = dtTrans.Rows(i)("PayID")
                    strPayID = payID.ToString
                End If
                m_pay = strPayID
                Select Case (m_pay)
                    Case "", "0"        'invoice
                        m_bill = dtTrans.Rows(i)("TransactionInvBillAmt") & ""
                        If m_bill = "" Then
                            m_bill = "0"
                        End If
                        ' Each invoice row adds to the billed total, whether or not it becomes the
                        ' latest invoice.
                        sl_AmtBilledToDate = sl_AmtBilledToDate + CType(m_bill, Double)

                        'get last invoice paid and invoice pay
                        If CType(currinvdate, Date) < ds.Tables("Trans").Rows(i)("InvoiceDate") _
                                Or (currinvdate = CType(ds.Tables("Trans").Rows(i)("InvoiceDate"), String) _
                                And UCase(lastinvnum) <= UCase(ds.Tables("Trans").Rows(i)("TransactionInvNum"))) Then
                            ' A row becomes the latest invoice when its date is later, or the date
                            ' is equal and its number is not lower in a case-insensitive text
                            ' comparison; e.g. two rows with the same date numbered A100 then A101
                            ' leave A101 as the last invoice.
                            lastinvnum = dtTrans.Rows(i)("TransactionInvNum")
                            currinvdate = CType(dtTrans.Rows(i)("InvoiceDate"), String)
                            m_bill = dtTrans.Rows(i)("TransactionInvBillAmt") & ""
                            If m_bill = "" Then
                                m_bill = "0"
                            End If
                            ' Holds the amount of whichever invoice is latest so far, so after the
                            ' loop it is the last invoice's billed amount.
                            sl_LastBillAmt = CType(m_bill, Double)
                            dtmLastBillDate = currinvdate
                        End If
                    Case Else
                        ' Payment rows add their retainer amount applied to the retainer total.
                        m_retain = dtTrans.Rows(i)("InvRetainerAmtApplied") & ""
                        If m_retain = "" Then
                            m_retain = "0"
                        End If
                        sl_TotRetAmtApplied = sl_TotRetAmtApplied + CType(m_retain, Double)

                        ' The Payment lookup runs only when the PayID differs from the one last
                        ' seen; consecutive rows sharing a PayID reuse the method and date already
                        ' found.
                        If Not lastPayID.Equals(dtTrans.Rows(i)("PayID")) Then
                            lastPayID = dtTrans.Rows(i)("PayID")
                            rows = ds.Tables("Payment").Select("PayID = '" & lastPayID.ToString & "'")
                            If rows.Length > 0 Then
                                paymethod = rows(0)("PayMethod") & ""
                                ' An empty method gets the same "5" default used before any
                                ' lookup.
                                If paymethod = "" Then paymethod = "5"  'if not cash as default
                                paydate = rows(0)("PayDate")
                            End If
                        End If
                        'get last invoice paid and invoice pay
                        If CType(paidinvdate, Date) <= CType(paydate, Date) Then
                            ' Because the test uses <=, a later row with the same payment date
                            ' still wins, so the last such row supplies the most recent payment
                            ' amount.
                            paidinvdate = paydate
                            lastPayID = dtTrans.Rows(i)("PayID")
                            sl_LastBillPayAmt = CType(dtTrans.Rows(i)("TransactionPayAmtApplied"), Double)
                        End If

                        ' m_pay is reused here for the applied amount, with a blank value treated
                        ' as zero.
                        m_pay = dtTrans.Rows(i)("TransactionPayAmtApplied") & ""
                        If m_pay = "" Then
                            m_pay = "0"
                        End If
                        ' Routes the applied amount by method: codes 1, 2, 5, 6, 7, 8, 9 and A add
                        ' to the paid total, 3 to credits and 4 to the written-off total; any
                        ' other code adds to none of them.
                        Select Case paymethod
                            Case "1", "2", "5", "7", "8", "9", "A"   'payment NOT an adjustment or write off
                                sl_NetPaidAmt = sl_NetPaidAmt + CType(m_pay, Double)
                            Case "3" '(credit)
                                sl_Credit = sl_Credit + CType(m_pay, Double)
                            Case "4" '(non-deductible)
                                sl_WrittenOff = sl_WrittenOff + CType(m_pay, Double)
                            Case "6" '(write off)
                                sl_NetPaidAmt = sl_NetPaidAmt + CType(m_pay, Double)
                        End Select
                End Select
            Next
            dtTrans = Nothing

            ' The balance owed is the billed total minus everything applied; e.g. billed 1000,
            ' paid 600, credited 50 and written off 25 gives 325.
            sl_AmtOwedToDate = sl_AmtBilledToDate - (sl_NetPaidAmt + sl_Credit + sl_WrittenOff)


            'Get hours worked
            strSQL = "SELECT Sum(TimeEntry.TEHours) AS SumOfTEHours "
            strSQL = strSQL & "From Timeentry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"
            cmdTrans.CommandText = strSQL
            ' SUM returns DBNull when no entries match, and lngResult then keeps its starting
            ' value of zero.
            If Not IsDBNull(cmdTrans.ExecuteScalar) Then
                lngResult = cmdTrans.ExecuteScalar
            End If
            sl_HoursWorked = 0
            If Not IsDBNull(lngResult) Then
                sl_HoursWorked = lngResult
            Else
                sl_HoursWorked = 0
            End If

            ' Each entry is rounded to two decimals before summing, by CAST and ROUND for the SQL
            ' provider and by FORMAT with the session number format for the others; e.g. WUD 1,
            ' 2.5 hours at rate 80 gives 200.00 for that entry.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    strSQL = "SELECT SUM(ROUND(CAST((TimeEntry.WUD)*TEHours*TEBillRate AS Decimal(14,4)),2)) AS AmtBillabletoDate "
                Case Else
                    strSQL = "SELECT SUM(FORMAT((TimeEntry.WUD)*TEHours*TEBillRate,'" & strNumFormat & "')) AS AmtBillabletoDate "
            End Select
            strSQL = strSQL & "FROM TimeEntry "
            strSQL = strSQL & "WHERE (((TimeEntry.TransactionID)= '" & transaction.ToString & "') AND "
            strSQL = strSQL & "((TimeEntry.TEBillStatus)='P'));"

            cmdTrans.CommandText = strSQL
            If Not IsDBNull(cmdTrans.ExecuteScalar) Then
                ' The sum is formatted to two decimals and converted back to a Double, so e.g.
                ' 200.004 becomes 200.
                lngResult = FormatNumber(cmdTrans.ExecuteScalar, 2)
                sl_AmtBillable = lngResult
            Else
                sl_AmtBillable = 0
            End If

            strSQL = "SELECT SUM(ELChgAmt) AS AmtBillabletoDate "
            strSQL = strSQL & "From ExpenseLog "
            strSQL = strSQL & "WHERE (((ExpenseLog.TransactionID)= '" & transaction.ToString & "') AND "
            ' Pending expense charges ('P') are added on top of the time value only when their sum
            ' is not DBNull.
            strSQL = strSQL & "((ExpenseLog.ElBilled)='P'));"
            cmdTrans.CommandText = strSQL

            If Not IsDBNull(cmdTrans.ExecuteScalar) Then
                lngResult = cmdTrans.ExecuteScalar
                sl_AmtBillable = sl_AmtBillable + lngResult
            End If
            'add amt billed to date amt paid amt written offamt credited to
            TransRows = rsTrans2.Select("TransactionID = '" & transaction.ToString & "'")
            If TransRows.Length > 0 Then
                TransRows(0)("calcAmtBilledtoDate") = sl_AmtBilledToDate
                TransRows(0)("calcAmtPaidtoDate") = sl_NetPaidAmt
                TransRows(0)("calcAmtCreditedtoDate") = sl_Credit
                TransRows(0)("calcAmtWriteOfftoDate") = sl_WrittenOff
                ' The adapter runs after the first four totals and again after the rest, so the
                ' caller's table is saved twice in this block.
                f_daTransaction.Update(rsTrans2)
                TransRows(0)("calcAmtOwedToDate") = sl_AmtOwedToDate
                TransRows(0)("calcHoursWorked") = sl_HoursWorked
                TransRows(0)("calcLastBillAmt") = sl_LastBillAmt
                TransRows(0)("calcLastBillPayAmt") = sl_LastBillPayAmt
                ' The last bill date is set only when an invoice row was found; otherwise the row
                ' keeps its existing value.
                If Not (dtmLastBillDate = "") Then
                    TransRows(0)("calcLastBillDate") = CType(dtmLastBillDate, Date)
                End If
                TransRows(0)("calcTotRetAmtApplied") = sl_TotRetAmtApplied
                TransRows(0)("calcLastBillInvNum") = lastinvnum
                f_daTransaction.Update(rsTrans2)
            End If
        Catch ex As Exception
            'just ignore error
        Finally
            rows = Nothing
            TransRows = Nothing
            ds.Dispose()
            da.Dispose()
        End Try

    End Sub

    '*****************************File*********************************************
    'subUpdateLastInvNum
    'Takes the highest numeric part of the given invoice numbers and, if it is
    'higher than the last invoice number, stores it as the new last invoice number.
    'INPUT: strInv - array that contains InvoiceNum
    '********************************************************************************

    Private Sub subUpdateLastInvNum(ByVal strInv() As String)


        ' Holds one numeric value per input invoice number, at the same index as in strInv.
        Dim lngInvNum(strInv.GetUpperBound(0)) As Long
        Dim bln_Chars As Boolean
        Dim int_i, int_j, int_line As Integer
        Dim int_char, int_first, int_last, int_middle As Integer
        Dim ex As Exception
        Dim lng_tempInvNum As Long
        Dim int_k As Integer
        Dim str_delim1, str_delim2, str_delim3 As String
        Dim int_delim1, int_delim2 As Integer

        Dim sstr_numeric As String
        Dim int_counter As Short
        Dim int_numlen As Short
        Dim str_new As String

        Try
            'First strip out letter characters and just return the number value.
            For int_i = 0 To strInv.GetUpperBound(0)
                bln_Chars = False
                ' A string counts as purely numeric only if every character is an ASCII digit 0-9;
                ' any other character, a space included, sends it to the extraction branch.
                For int_j = 0 To strInv(int_i).Length - 1
                    int_char = Microsoft.VisualBasic.Asc(strInv(int_i).Substring(int_j, 1))
                    If int_char < 48 Or int_char > 57 Then
                        bln_Chars = True
                        Exit For
                    End If
                Next int_j
                If bln_Chars = False Then
                    lngInvNum(int_i) = Convert.ToInt64(strInv(int_i).Trim)
                Else
                    '(found out, transaction #S contain both numbers and letters, remove letters)
                    int_middle = CInt((strInv(int_i).Length - 1) / 2)
                    int_first = -1
                    For int_line = int_middle To 0 Step -1
                        int_char = Microsoft.VisualBasic.Asc(strInv(int_i).Substring(int_line, 1))
                        If int_char < 48 Or int_char > 57 Then
                            int_first = int_line
                            Exit For
                        End If
                    Next int_line

                    int_last = 0
                    For int_line = int_middle To strInv(int_i).Length - 1
                        int_char = Microsoft.VisualBasic.Asc(strInv(int_i).Substring(int_line, 1))
                        If int_char < 48 Or int_char > 57 Then
                            int_last = int_line
                            Exit For
                        End If
                    Next int_line
                    ' If the middle character is itself a non-digit, both scans stop there and the
                    ' end becomes the string length, so the digits after it are used; e.g. "12-34"
                    ' yields 34.
                    int_first = int_first + 1
                    If int_last < int_first Then
                        int_last = strInv(int_i).Length
                    End If
                    If int_last < int_first Then
                        lngInvNum(int_i) = 0
                    Else
                        Try
                            lngInvNum(int_i) = Convert.ToInt64(strInv(int_i).Substring(int_first, int_last - int_first))
                        Catch ex
                            lngInvNum(int_i) = 0
                        End Try
                    End If
                End If
            Next int_i

            'Get the highest value number of all invoices in memory.
            lng_tempInvNum = lngInvNum(0)
            For int_k = 0 To lngInvNum.GetUpperBound(0)
                If lng_tempInvNum < lngInvNum(int_k) Then
                    lng_tempInvNum = lngInvNum(int_k)
                End If
            Next
            'now need to strip out the delimiteres from the gs_LastInvNum string
            'already have the lng_InvNum variable.
            int_delim1 = gs_LastInvNum.IndexOf("{")
            If int_delim1 >= 0 Then
                int_delim2 = gs_LastInvNum.IndexOf("}", int_delim1)
                If int_delim2 > 0 And int_delim2 > int_delim1 Then
                    str_delim1 = gs_LastInvNum.Substring(0, int_delim1)        'the prefix
                    str_delim2 = gs_LastInvNum.Substring((int_delim1 + 1), (int_delim2 - int_delim1 - 1))   'the numeric part of the invoice number.
                    str_delim3 = gs_LastInvNum.Substring(int_delim2 + 1)       'postfix
                End If
            End If

            ' Example: gs_LastInvNum "INV-{00042}-A" with a highest number of 57 gives prefix
            ' "INV-", digits "00042" and suffix "-A"; 57 > 42, so the result is "INV-{00057}-A".
            If lng_tempInvNum > CType(str_delim2, Long) Then 'if invnums were different from lastinvnum
                'then change lastinvnum to highest in transaction file (processed here)
                'all invoice numbers passed into this subroutine will have been processed to remove delimiters

                str_new = ""
                ' The padding keeps the stored digit width. When the new number has more digits
                ' than that width, the count is negative, no zeros are added and the number is
                ' written in full.
                int_numlen = CType(str_delim2.Length _
                                - Convert.ToString(lng_tempInvNum).Length, Short)
                For int_counter = 0 To int_numlen - 1
                    str_new = str_new & "0"
                Next
                sstr_numeric = str_delim1 & "{" & str_new & _
                    lng_tempInvNum & "}" & str_delim3
            Else 'invnums were same as lastinvnum, do nothing
                ' When no number is higher, the string is rebuilt from its own parts, so the
                ' stored value is written back unchanged through the update call below.
                sstr_numeric = str_delim1 & "{" & str_delim2 & "}" & str_delim3
            End If

            'Update_LastInvNum to tables
            Call gp_UpdateInvoiceNum(Session, "INV", sstr_numeric)


        Catch exUpdate As Exception
        Finally
        End Try

    End Sub

    '*****************************File**********************************************
    'UpdateProjectPercentages
    'Purpose: Updates the percent complete field in the Project file.
    'Uses: fs_ProjID() Project Number
    'fs_PercentComplete() Percent Complete
    '*******************************************************************************
    Private Sub UpdateProjectPercentages()
        Try

            Dim strSQL As String
            Dim cmd As OleDbCommand = New OleDbCommand
            Dim sh_count As Short

            With cmd
                .Connection = Session("cnGlobal")
                .CommandType = CommandType.Text
            End With

            ' Walks the paired arrays from index 0 to at most 2000 and stops at the first blank or
            ' Nothing project ID, since Trim of Nothing gives "".
            For sh_count = 0 To 2000
                If Trim(fs_ProjID(sh_count)) = "" Then
                    Exit For
                End If
                strSQL = "UPDATE PROJECT SET PercentComplete = ? WHERE "
                strSQL = strSQL & "ProjectID = ?;"
                With cmd
                    .CommandText = strSQL
                    ' The parameters are cleared on each pass because OleDb binds them by
                    ' position, and the percent is added before the ID to match the order of the
                    ' placeholders.
                    .Parameters.Clear()
                    .Parameters.AddWithValue("?", Convert.ToDouble(fs_PercentComplete(sh_count)))
                    .Parameters.AddWithValue("?", fs_ProjID(sh_count))
                    .ExecuteNonQuery()
                End With
            Next

        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
