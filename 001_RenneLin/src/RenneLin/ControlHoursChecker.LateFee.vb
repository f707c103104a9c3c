' Computes a late fee for one transaction and, when one is due, records it as a new late-fee
' invoice row plus a single detail line. The transaction's date, invoice number, project and
' late-fee flag are read first, then the grace period is checked. Days are counted from the latest
' earlier late-fee invoice linked to the transaction, or from the invoice date if there is none,
' and the fee is prorated by 30-day periods. Client, contact and currency come from the project,
' and an unused invoice number is chosen before both inserts. Every query uses the session
' connection "cnGlobal", and the session data provider setting decides the GUID and date literal
' syntax.
#Region "Imports"
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports Microsoft.VisualBasic
#End Region

Namespace RenneLin
    Partial Public Module ControlHoursChecker


    #Region "Late Fee "

        ''' <summary>
        ''' Returns text in one of three forms: "0" when no fee applies, a message starting with
        ''' "Error:" when required data is missing or the header insert reports -1, or otherwise the
        ''' fee amount, so callers must tell them apart by content.
        ''' </summary>
        Public Function gf_CalculateLateFee(ByVal pTransactionID As String, ByVal pDateAsOf As Date, ByVal pGraceDays As Integer, ByVal pIRate As Decimal, ByVal pBalance As Decimal) As String
            ' 01/01/1900 marks "no date found" and is tested for again after the lookup.
            Dim lDate As Date = "01/01/1900"
            Dim lLateInvNum As String = ""
            Dim lInvoiceNum As String = ""

            Dim lProject As String = ""
            Dim lSQLStmt As String = ""
            Dim lIsLateFeeInvoice As String = ""
            Dim lLastInvNum As String

            'get invoice date  from pTransactionID
            'use invoice date if populated, otherwise use transaction date
            If pIRate = 0 Then
                ' A zero rate can never yield a fee, so all database work is skipped.
                Return "0"
            End If

            Dim lTransGuid As Guid
            ' The ID must parse as a GUID before it is placed into SQL text; a bad ID gives "0"
            ' rather than an error message.
            If Not Guid.TryParse(pTransactionID, lTransGuid) Then
                Return "0"
            End If

            lSQLStmt = "SELECT InvoiceDate, TransactionDate,TransactionInvNum, ProjectID, IsLateFeeInvoice FROM TransactionTable "
            ' The SQL provider takes a quoted, braced GUID string, while the other provider takes
            ' the {guid {...}} literal form; the same switch recurs for every GUID and date below.
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lSQLStmt += "WHERE (TransactionID = '{" & pTransactionID & "}');"
            Else
                lSQLStmt += "WHERE (TransactionID = {guid {" & pTransactionID & "}});"
            End If

            Dim lcnGlobal As OleDbConnection
            Dim lTrans As DataTable

            lcnGlobal = HttpContext.Current.Session.Item("cnGlobal")
            lTrans = gf_GetDataTable2(lcnGlobal, lSQLStmt)
            If Not lTrans Is Nothing Then
                If lTrans.Rows.Count > 0 Then
                    ' The invoice date is preferred and the transaction date is the fallback; if
                    ' both are null the 1900 sentinel remains and triggers the missing-data error.
                    If Not IsDBNull((lTrans.Rows(0).Item("InvoiceDate"))) Then
                        lDate = lTrans.Rows(0).Item("InvoiceDate")
                    ElseIf Not IsDBNull((lTrans.Rows(0).Item("TransactionDate"))) Then
                        lDate = lTrans.Rows(0).Item("TransactionDate")
                    End If
                    ' Concatenating with an empty string turns a DBNull column into "", which the
                    ' missing-data check then catches.
                    lInvoiceNum = lTrans.Rows(0).Item("TransactionInvNum") & ""
                    lProject = lTrans.Rows(0).Item("ProjectID") & ""
                    If Not IsDBNull(lTrans.Rows(0).Item("IsLateFeeInvoice")) Then
                        ' The flag is stored as text, so a stored -1 becomes "-1". When no row is
                        ' returned the flag stays "", which is not "0", so a missing transaction
                        ' also returns "0".
                        lIsLateFeeInvoice = CInt(lTrans.Rows(0).Item("IsLateFeeInvoice"))
                    Else
                        lIsLateFeeInvoice = "0"
                    End If
                End If
            End If

            lTrans = Nothing


            ' A row that is itself a late-fee invoice (the insert below writes -1) never accrues a
            ' further late fee.
            If lIsLateFeeInvoice <> "0" Then
                Return "0"

            ElseIf lDate = "01/01/1900" Or lInvoiceNum = "" Or lProject = "" Then
                'Return have not invoiced message instead
                Return "Error: Missing Invoice Date or Invoice Number or ProjectID for transactionid = " & pTransactionID
            End If

            Dim lLateDays As Integer


            ' Example: invoice dated 1 March and an as-of date of 15 April give 45 days; with 30
            ' grace days processing continues, and with 60 it returns "0".
            lLateDays = DateDiff(DateInterval.Day, lDate, pDateAsOf)
            If lLateDays <= pGraceDays Then
                Return "0"
            End If


            ' Finds the latest InvoiceDate among late-fee invoices already created for this
            ' transaction; the insert below stores the as-of date there, so a later run charges
            ' only the days after the previous one.
            lSQLStmt = "SELECT Max(InvoiceDate) FROM TransactionTable WHERE (IsLateFeeInvoice = -1) "
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lSQLStmt += "AND linkedTransactionID = '{" & pTransactionID & "}';"
            Else
                lSQLStmt += "AND linkedTransactionID = {guid {" & pTransactionID & "}};"
            End If

            ' lLastInvNum is reused as scratch for each scalar result; here an empty result means
            ' no earlier late fee exists.
            lLastInvNum = gf_ExecuteQueryScalar(lSQLStmt, HttpContext.Current.Session.Item("cnGlobal"))

            Dim lNextDate As Date
            If lLastInvNum = "" Then 'was never invoiced , simply calculate days from pDateAsOf - ldate
                lLateDays = DateDiff(DateInterval.Day, lDate, pDateAsOf)
                lNextDate = lDate
            Else
                ' Example: an earlier late fee as of 31 May and a new as-of date of 30 June give
                ' 30 days. The grace period is not applied again on this path.
                lLateDays = DateDiff(DateInterval.Day, CDate(lLastInvNum), pDateAsOf)
                lNextDate = lLastInvNum
            End If

            ' Zero or negative days occur when the as-of date is not after the last late-fee date,
            ' such as a second run on the same day.
            If lLateDays <= 0 Then
                Return "0"
            End If

            'OK , determine LateFee amount

            Dim lLateFeeAmt As Decimal
            ' Rate is a percent per 30 days and / is floating division, so partial periods
            ' prorate: balance 1000, rate 1.5 and 45 days give 1000 × 0.015 × 1.5 = 22.5.
            lLateFeeAmt = (pBalance * (pIRate / 100)) * (lLateDays / 30)


            'get clientid and cliconid ...get from project table

            Dim lClientID As String = ""
            Dim lCliConID As String = ""
            Dim lCurrencyID As String = ""

            ' The project's client, contact and currency are copied onto the new invoice.
            lSQLStmt = "SELECT ClientID, CliConID, CurrencyID FROM Project WHERE ProjectID = '" & gf_CleanString(lProject) & "';"


            lcnGlobal = HttpContext.Current.Session.Item("cnGlobal")
            lTrans = gf_GetDataTable2(lcnGlobal, lSQLStmt)
            If Not lTrans Is Nothing Then
                If lTrans.Rows.Count > 0 Then
                    lClientID = lTrans.Rows(0).Item("ClientID") & ""
                    lCliConID = lTrans.Rows(0).Item("CliConID") & ""
                    lCurrencyID = lTrans.Rows(0).Item("CurrencyID").ToString & ""
                End If
            End If

            lTrans = Nothing

            ' An empty ClientID covers both a missing project row and a project without a client.
            If lClientID = "" Then
                Return ("Error: Project not in Project table")
            End If

            Dim lCurrentMF As Single
            Dim lFormat As String = ""
            ' lCurrentMF and lFormat, as they stand after this call, are what the insert stores as
            ' CurrentMultiplier and CurrencyDataFormat.
            gp_subGetCurMF(lCurrencyID, lCurrentMF, lFormat)

            Dim lNewInvNumber As String
            Dim lCount As Integer = 0

            ' Numbering tries "LF-" plus the original number, then "LF1-", "LF2-" and so on until
            ' no row has that number: if INV100 already has LF-INV100, the next attempt is
            ' LF1-INV100. Each candidate is cut to 95 characters before it is checked.
            lNewInvNumber = "LF-" & lInvoiceNum
            While True
                If lNewInvNumber.Length > 95 Then
                    lNewInvNumber = lNewInvNumber.Substring(0, 95)
                End If

                ' Single quotes are doubled so the candidate stays a valid string literal.
                lSQLStmt = "SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum = '" & Replace(lNewInvNumber, "'", "''") & "';"
                lLastInvNum = gf_ExecuteQueryScalar(lSQLStmt, HttpContext.Current.Session.Item("cnGlobal"))
                If lLastInvNum = "" Then
                    Exit While
                End If

                lCount = lCount + 1
                lNewInvNumber = "LF" & lCount & "-" & lInvoiceNum

            End While


            Dim lNewTransID As String
            lNewTransID = Guid.NewGuid.ToString

            ' Values below are matched to this column list by position, so the list and the
            ' appended values must stay in the same order.
            lSQLStmt = "INSERT INTO TransactionTable(TransactionID,LinkedTransactionID,TransactionDate, TransactionInvDateFrom, TransactionInvDateTo,"
            lSQLStmt = lSQLStmt & "InvoiceDate, LastUpdated, ProjectID, TransactionInvBillAmt, TransactionInvNum, TransactionInvSendBillFlag,TransactionJointInv,"
            lSQLStmt = lSQLStmt & "TransactionManInv,ClientID,CliConID,EmployeeID,IsDraft,CurrentMultiplier,CurrencyDataFormat,IsLateFeeInvoice) "
            lSQLStmt = lSQLStmt & "VALUES("
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lNewTransID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(pTransactionID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","

            'now add transaction Date
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                ' TransactionDate and LastUpdated get the current UTC time; InvDateFrom gets the
                ' start of the charged period; InvDateTo and InvoiceDate get the as-of date, which
                ' the Max(InvoiceDate) lookup reads on the next run.
                lSQLStmt = lSQLStmt & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
                lSQLStmt = lSQLStmt & "'" & MakeUSDATE(lNextDate, False) & "',"
                lSQLStmt = lSQLStmt & "'" & MakeUSDATE(pDateAsOf, False) & "',"
                lSQLStmt = lSQLStmt & "'" & MakeUSDATE(pDateAsOf, False) & "',"
                lSQLStmt = lSQLStmt & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            Else
                lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
                lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(MakeUSDATE(lNextDate, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
                lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(MakeUSDATE(pDateAsOf, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
                lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(MakeUSDATE(pDateAsOf, False), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
                lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            End If

            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lProject, "String", "JET") & ","
            lSQLStmt = lSQLStmt & gf_ConvertNumToUSDecimal(lLateFeeAmt) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lNewInvNumber, "String", "JET") & ","

            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("P", "String", "JET") & "," 'send Flag
            ' Positional values: 0 for TransactionJointInv and -1 for TransactionManInv.
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("-1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","

            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lClientID, "String", "JET") & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lCliConID, "String", "JET") & ","
            ' EmployeeID is the session user; the two values after CurrencyID data are IsDraft 0
            ' and the multiplier.
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(HttpContext.Current.Session.Item("gs_UserID").ToString, "String", "JET") & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lCurrentMF, "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lFormat, "String", "JET") & ","

            ' IsLateFeeInvoice -1 is what lets both the self-check and the Max(InvoiceDate) lookup
            ' recognise this row later.
            lSQLStmt += gf_AppendSQLInsertString("-1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider")))
            lSQLStmt = lSQLStmt & ");"

            lLastInvNum = gf_ExecuteQueryScalar(lSQLStmt, HttpContext.Current.Session.Item("cnGlobal"))

            ' Only a scalar result of "-1" is treated as a failed insert; any other result goes on
            ' to the detail line.
            If lLastInvNum = "-1" Then
                Return ("Error: Problem creating Late Fee Invoice")
            End If

            'Next create a manual invoice line

            Dim lManInvDetailID As String
            lManInvDetailID = Guid.NewGuid.ToString

            ' The detail line points at the new invoice through lNewTransID; its amount, total and
            ' ItemRate all equal the fee.
            lSQLStmt = "INSERT INTO ManInvDetail(ManInvDetailID,TransactionID,ManInvDetailDesc,ManInvDetailAmt,ManInvDetailTot,ExpFlag,LastUpdated,"
            lSQLStmt = lSQLStmt & "ManInvLineNum,ManInvItemType,IsVoid,ItemUnits,ItemRate) "
            lSQLStmt = lSQLStmt & "VALUES("
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lManInvDetailID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(lNewTransID, "GUID", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("Late Fee for Invoice Number " & lInvoiceNum, "String", "JET") & ","
            lSQLStmt = lSQLStmt & gf_ConvertNumToUSDecimal(lLateFeeAmt) & ","
            lSQLStmt = lSQLStmt & gf_ConvertNumToUSDecimal(lLateFeeAmt) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","

            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "SQL" Then
                lSQLStmt = lSQLStmt & "'" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            Else
                lSQLStmt = lSQLStmt & gf_AppendSQLInsertString(MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True), "Date", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            End If

            ' Positional values in order: ManInvLineNum 1, ManInvItemType 1, IsVoid 0, ItemUnits
            ' 1, then ItemRate as the fee, so units × rate equals the total.
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & "," ' manucalInvlDetailLineNum
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & "," ' default to 'G'eneral
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("0", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_AppendSQLInsertString("1", "Number", UCase(HttpContext.Current.Session("gs_DataProvider"))) & ","
            lSQLStmt = lSQLStmt & gf_ConvertNumToUSDecimal(lLateFeeAmt) & ""
            lSQLStmt = lSQLStmt & ");"

            lLastInvNum = gf_ExecuteQueryScalar(lSQLStmt, HttpContext.Current.Session.Item("cnGlobal"))


            ' The fee is returned as text once both inserts have been issued; CStr formats it with
            ' the current culture.
            Return CStr(lLateFeeAmt)

        End Function

    #End Region

    End Module
End Namespace
