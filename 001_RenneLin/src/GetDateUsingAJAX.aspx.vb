' Answers a request for a named date range, such as "THIS MONTH" or "LAST 3 MONTHS", given in the
' "value" query parameter. It works out the start and end dates and writes them back as plain text
' in the form "start###end". Every range is built from the current server time. Optional dateFrom
' and dateTo parameters give the defaults, and they are kept for CUSTOM or an unrecognised value.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class Billing_GetDateUsingAJAX
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A missing or empty dateFrom means 1 Jan 1980; the arguments go in day, month, year
        ' order, as used below. Any other text is converted to Date implicitly, so text that
        ' cannot be parsed throws.
        Dim dateFrom As Date = IIf(Request.QueryString("dateFrom") = "", gf_ConvertDateToString("1", "1", "1980"), Request.QueryString("dateFrom"))
        ' The default end is 1 Jan of next year, but never earlier than 2020; for example, in 2024
        ' it gives 1 Jan 2025.
        Dim dateTo As Date = IIf(Request.QueryString("dateTo") = "", gf_ConvertDateToString("1", "1", Math.Max(2020, Date.Today.Year + 1)), Request.QueryString("dateTo"))
        ' The "value" parameter is required, since ToUpper is called on it directly.
        Dim filterType As String = Request.QueryString("value").ToUpper

        Select Case filterType
            Case "ALL"
                dateFrom = gf_ConvertDateToString("1", "1", "1980")
                dateTo = gf_ConvertDateToString("1", "1", Math.Max(2020, Date.Today.Year + 1))

            Case "THIS MONTH"
                Dim valReturn As Integer

                dateFrom = Now.ToString
                dateTo = Now.ToString
                ' This is the number of days since the 1st, so subtracting it gives the first day
                ' of the month; for example, 15 March gives 14, so the start becomes 1 March.
                valReturn = Val(DatePart(DateInterval.Day, dateFrom)) - 1
                dateFrom = DateAdd(DateInterval.Day, -1 * valReturn, dateFrom)
                ' Adding one month and then taking away one day gives the last day of that month:
                ' 1 April minus a day is 31 March.
                dateTo = DateAdd(DateInterval.Month, 1, dateFrom)
                dateTo = DateAdd(DateInterval.Day, -1, dateTo)
            Case "LAST MONTH"
                Dim valReturn As Integer

                ' If the earlier month is shorter, DateAdd moves to its last day: 31 March gives
                ' 28 or 29 February.
                dateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
                dateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                valReturn = Val(DatePart(DateInterval.Day, dateFrom)) - 1
                dateFrom = DateAdd(DateInterval.Day, -1 * valReturn, dateFrom)
                dateTo = DateAdd(DateInterval.Month, 1, dateFrom)
                dateTo = DateAdd(DateInterval.Day, -1, dateTo)
            Case "AS OF LAST MONTH"
                Dim valReturn As Integer

                dateFrom = gf_ConvertDateToString("1", "1", "1980")
                dateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                valReturn = Val(DatePart(DateInterval.Day, dateTo)) - 1
                dateTo = DateAdd(DateInterval.Day, -1 * valReturn, dateTo)
                dateTo = DateAdd(DateInterval.Month, 1, dateTo)
                dateTo = DateAdd(DateInterval.Day, -1, dateTo)
            Case "THIS YEAR TO DATE"
                ' For 15 March in a non-leap year, DayOfYear is 74, so 73 days are taken away,
                ' which gives 1 January.
                dateFrom = DateAdd(DateInterval.Day, -1 * Today.DayOfYear + 1, Today)
                dateTo = Now.ToShortDateString

            Case "LAST 2 MONTHS"
                Dim valReturn As Integer

                dateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
                dateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                valReturn = Val(DatePart(DateInterval.Day, dateFrom)) - 1
                dateFrom = DateAdd(DateInterval.Day, -1 * valReturn, dateFrom)
                dateTo = DateAdd(DateInterval.Month, 1, dateFrom)
                dateTo = DateAdd(DateInterval.Day, -1, dateTo)
                ' The start moves back one more month; in March this gives 1 January to the end of
                ' February.
                dateFrom = DateAdd(DateInterval.Month, -1, dateFrom).ToString

            Case "LAST 3 MONTHS"
                Dim valReturn As Integer

                dateFrom = DateAdd(DateInterval.Month, -1, Now).ToString
                dateTo = DateAdd(DateInterval.Month, -1, Now).ToString
                valReturn = Val(DatePart(DateInterval.Day, dateFrom)) - 1
                dateFrom = DateAdd(DateInterval.Day, -1 * valReturn, dateFrom)
                dateTo = DateAdd(DateInterval.Month, 1, dateFrom)
                dateTo = DateAdd(DateInterval.Day, -1, dateTo)
                dateFrom = DateAdd(DateInterval.Month, -2, dateFrom).ToString

            Case "CUSTOM"
                dateFrom = dateFrom
                dateTo = dateTo
        End Select
        ' Only the day, month and year are rebuilt here, which drops the time of day that came
        ' from Now.
        If Request.QueryString("value").ToUpper <> "ALL" Then
            dateFrom = gf_ConvertDateToString(dateFrom.Day, dateFrom.Month, dateFrom.Year)
            dateTo = gf_ConvertDateToString(dateTo.Day, dateTo.Month, dateTo.Year)
        End If
        Response.Write(dateFrom & "###" & dateTo)
    End Sub

End Class
