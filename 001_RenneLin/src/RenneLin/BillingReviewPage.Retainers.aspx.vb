' Computes retainer figures and date-range defaults for the billing review page. One routine scans
' the grid and totals, for a client, how far the retainer amounts typed into its rows exceed each
' row's available retainer. Two others sum a project's retainer payments and applied retainer from
' TransactionTable through gf_ExecuteQueryScalar on the session connection. The remaining handlers
' refresh the ID range when the view mode changes, and turn the selected period into from/to dates
' that are written back to the date text boxes.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Only rows whose ClientID cell matches pClientID count. Each one adds the excess of its
    ''' txtRetainer entry over its RetAvail cell. For example, an entry of 500 against RetAvail 300
    ''' adds 200, while an entry of 250 adds nothing. The total is returned as a string, and "0" if
    ''' nothing matches.
    ''' </summary>
    Protected Function fp_GetClientRetainerUsed(ByVal pClientID As String) As String
        Dim vRetUsed As String = "0"
        Dim vCount As Integer = 0
        Dim vIndex As Integer
        Dim vRow As GridViewRow
        Dim vClientID As String
        For vIndex = vCount To gridBR.Rows.Count - 1
            vRow = gridBR.Rows(vIndex)
            vClientID = ControlHoursChecker.gp_GetCellText(vRow, "ClientID")
            If vClientID = pClientID Then
                Dim vRowRetAvail, vRowRetClientAvail As String
                vRow = gridBR.Rows(vIndex)
                vRowRetAvail = gp_GetCellText(vRow, "RetAvail")
                vRow = gridBR.Rows(vIndex)
                vRowRetClientAvail = gp_GetCellText(vRow, "ClientRetAvail")
                Dim vRowGridRet As String = CType(gridBR.Rows(vIndex).FindControl("txtRetainer"), TextBox).Text
                ' Both texts are converted with CType, so an empty or non-numeric retainer box or
                ' RetAvail cell raises a conversion exception instead of being skipped.
                If CType(vRowGridRet, Decimal) > CType(vRowRetAvail, Decimal) Then
                    vRetUsed = CType(vRetUsed, Decimal) + (CType(vRowGridRet, Decimal) - CType(vRowRetAvail, Decimal))
                End If
            End If
        Next
        Return vRetUsed
    End Function


    Protected Sub cmbViewBy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbViewBy.SelectedIndexChanged
        ' The from/to suggestion lists are refilled for the new view mode before the ID boxes are
        ' cleared, so no ID chosen under the old mode stays in the filter.
        fp_FillFromToAjaxText()
        Me.txtIDFrom.Text = ""
        Me.txtIDTo.Text = ""
    End Sub

    Public Function gf_GetProjectRetainerPaid(ByVal pProjectID As String) As Decimal
        Dim vSQLStr As String
        Dim vRetPaid As String


        vSQLStr = "SELECT  Sum(TransactionPayAmtApplied) AS RetPaid "
        vSQLStr = vSQLStr & " From TransactionTable "
        ' Only transactions whose invoice number is '0' are summed. The project filter is applied
        ' in HAVING on the grouped ProjectID, so at most one summed row comes back.
        vSQLStr = vSQLStr & " WHERE TransactionTable.TransactionInvNum = '0' GROUP BY TransactionTable.ProjectID"
        vSQLStr = vSQLStr & " HAVING (((TransactionTable.ProjectID)= '" & Replace(pProjectID, "'", "''") & "'));"

        vRetPaid = gf_ExecuteQueryScalar(vSQLStr, Session("CnGlobal"))
        ' An empty scalar, such as when the project has no matching transactions, is treated as
        ' zero before the Decimal conversion.
        If vRetPaid = "" Then vRetPaid = "0"
        Return CType(vRetPaid, Decimal)
    End Function

    Public Function gf_GetProjectRetainerApplied(ByVal pProjectID As String) As Decimal
        Dim vSQLStr As String
        Dim vRetAmtApp As String

        ' PRA is summed over every transaction of the project, with no invoice-number filter.
        vSQLStr = "SELECT Sum(TransactionTable.PRA) "
        vSQLStr = vSQLStr & "AS RetAmtApplied From TransactionTable "
        vSQLStr = vSQLStr & "WHERE "

        vSQLStr = vSQLStr & " (((TransactionTable.ProjectID)= '" & Replace(pProjectID, "'", "''") & "'));"
        vRetAmtApp = gf_ExecuteQueryScalar(vSQLStr, Session("CnGlobal"))
        If vRetAmtApp = "" Then vRetAmtApp = "0"
        Return CType(vRetAmtApp, Decimal)
    End Function

    Private Sub fp_FillDateTextBox()
        Dim vDateFrom As Date
        Dim vDateTo As Date

        Dim vPeriodType As String = cmbPeriod.SelectedValue.ToString.ToUpper
        Select Case vPeriodType
            Case "ALL"
                txtDateFrom.Text = gf_ConvertDateToString("1", "1", "1980")
                ' The end is the first of January of next year, but never earlier than 2020.
                txtDateTo.Text = gf_ConvertDateToString("1", "1", Math.Max(2020, Date.Today.Year + 1))
            Case "THIS MONTH"
                vDateFrom = Now.ToString
                vDateTo = Now.ToString
                ' vDay is the number of days since the first of the month. On day 17, vDay is 16,
                ' so stepping back 16 days lands on day 1.
                Dim vDay As Integer = Val(DatePart(DateInterval.Day, vDateFrom)) - 1
                vDateFrom = DateAdd(DateInterval.Day, -1 * vDay, vDateFrom)
                ' The month is added only after moving to day 1, so no month-end clamping happens.
                ' Subtracting one day then gives that month's last day, for example the 30th in a
                ' 30-day month.
                vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
                vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
            Case "LAST MONTH"
                vDateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
                vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                Dim vDay As Integer = Val(DatePart(DateInterval.Day, vDateFrom)) - 1
                vDateFrom = DateAdd(DateInterval.Day, -1 * vDay, vDateFrom)
                vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
                vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
            ' The range runs from 1980 up to the last day of the previous month.
            Case "AS OF LAST MONTH"
                vDateFrom = gf_ConvertDateToString("1", "1", "1980")
                vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                Dim vDay As Integer = Val(DatePart(DateInterval.Day, vDateTo)) - 1
                vDateTo = DateAdd(DateInterval.Day, -1 * vDay, vDateTo)
                vDateTo = DateAdd(DateInterval.Month, 1, vDateTo)
                vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
            Case "THIS YEAR TO DATE"
                ' Stepping back DayOfYear minus one days from today reaches the first of January.
                vDateFrom = DateAdd(DateInterval.Day, 1 - Today.DayOfYear, Today)
                vDateTo = Now.ToShortDateString
            Case "LAST 2 MONTHS"
                vDateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
                vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                Dim vDay As Integer = Val(DatePart(DateInterval.Day, vDateFrom)) - 1
                vDateFrom = DateAdd(DateInterval.Day, -1 * vDay, vDateFrom)
                vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
                vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
                ' The range first covers all of last month, then its start moves back one month,
                ' or two for the three-month case.
                vDateFrom = DateAdd(DateInterval.Month, -1, vDateFrom).ToString
            Case "LAST 3 MONTHS"
                vDateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
                vDateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                Dim vDay As Integer = Val(DatePart(DateInterval.Day, vDateFrom)) - 1
                vDateFrom = DateAdd(DateInterval.Day, -1 * vDay, vDateFrom)
                vDateTo = DateAdd(DateInterval.Month, 1, vDateFrom)
                vDateTo = DateAdd(DateInterval.Day, -1, vDateTo)
                vDateFrom = DateAdd(DateInterval.Month, -2, vDateFrom).ToString
            ' Custom dates are parsed from the boxes and then written back in
            ' gf_ConvertDateToString format below.
            Case "CUSTOM"
                vDateFrom = txtDateFrom.Text
                vDateTo = txtDateTo.Text
        End Select
        ' ALL has already filled the boxes, so only the other periods write the computed dates
        ' here, with arguments in day, month, year order.
        If cmbPeriod.SelectedValue.ToString.ToUpper <> "ALL" Then
            txtDateFrom.Text = gf_ConvertDateToString(vDateFrom.Day, vDateFrom.Month, vDateFrom.Year)
            txtDateTo.Text = gf_ConvertDateToString(vDateTo.Day, vDateTo.Month, vDateTo.Year)
        End If
    End Sub
End Class
End Namespace
