' Code-behind for a weekly timesheet page: it builds a grid table with row-level project columns
' and seven blocks of per-day columns, and lets the user step back one week. The previous-week
' click may first save or refresh pending entries, depending on the posted event argument and the
' browser. It then moves the day, month and year dropdowns back seven days and refreshes from
' them, so those dropdowns carry the current week between postbacks.
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Configuration.ConfigurationManager
Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Protected WithEvents ddMonth As DropDownList
    Protected WithEvents ddDay As DropDownList
    Protected WithEvents ddYear As DropDownList
#Region "Set data table"
    ''' <summary>
    ''' Adds five row-level columns, then eight columns for each day offset 0 to 6, giving 5 + 7 × 8
    ''' = 61 String columns; calling it twice on the same table throws DuplicateNameException.
    ''' </summary>
    Private Sub DefineDataTable()
        dtNew.Columns.Add("ProjectID")
        dtNew.Columns.Add("ProjectName")
        dtNew.Columns.Add("ActivityID")
        dtNew.Columns.Add("TEDescription")
        dtNew.Columns.Add("RowTotal")
        ' Offset 0 adds TEPosted0 last, while offsets 1 to 6 add TEPosted right after
        ' TEBillStatus, so ordinal positions differ for day 0 but lookups by name do not.
        dtNew.Columns.Add("H0") : dtNew.Columns.Add("TEID0") : dtNew.Columns.Add("TEBill0") : dtNew.Columns.Add("TEBillStatus0") : dtNew.Columns.Add("TEMemo0") : dtNew.Columns.Add("TEOT0") : dtNew.Columns.Add("TEXtraWork0") : dtNew.Columns.Add("TEPosted0")
        dtNew.Columns.Add("H1") : dtNew.Columns.Add("TEID1") : dtNew.Columns.Add("TEBill1") : dtNew.Columns.Add("TEBillStatus1") : dtNew.Columns.Add("TEPosted1") : dtNew.Columns.Add("TEMemo1") : dtNew.Columns.Add("TEOT1") : dtNew.Columns.Add("TEXtraWork1")
        dtNew.Columns.Add("H2") : dtNew.Columns.Add("TEID2") : dtNew.Columns.Add("TEBill2") : dtNew.Columns.Add("TEBillStatus2") : dtNew.Columns.Add("TEPosted2") : dtNew.Columns.Add("TEMemo2") : dtNew.Columns.Add("TEOT2") : dtNew.Columns.Add("TEXtraWork2")
        dtNew.Columns.Add("H3") : dtNew.Columns.Add("TEID3") : dtNew.Columns.Add("TEBill3") : dtNew.Columns.Add("TEBillStatus3") : dtNew.Columns.Add("TEPosted3") : dtNew.Columns.Add("TEMemo3") : dtNew.Columns.Add("TEOT3") : dtNew.Columns.Add("TEXtraWork3")
        dtNew.Columns.Add("H4") : dtNew.Columns.Add("TEID4") : dtNew.Columns.Add("TEBill4") : dtNew.Columns.Add("TEBillStatus4") : dtNew.Columns.Add("TEPosted4") : dtNew.Columns.Add("TEMemo4") : dtNew.Columns.Add("TEOT4") : dtNew.Columns.Add("TEXtraWork4")
        dtNew.Columns.Add("H5") : dtNew.Columns.Add("TEID5") : dtNew.Columns.Add("TEBill5") : dtNew.Columns.Add("TEBillStatus5") : dtNew.Columns.Add("TEPosted5") : dtNew.Columns.Add("TEMemo5") : dtNew.Columns.Add("TEOT5") : dtNew.Columns.Add("TEXtraWork5")
        dtNew.Columns.Add("H6") : dtNew.Columns.Add("TEID6") : dtNew.Columns.Add("TEBill6") : dtNew.Columns.Add("TEBillStatus6") : dtNew.Columns.Add("TEPosted6") : dtNew.Columns.Add("TEMemo6") : dtNew.Columns.Add("TEOT6") : dtNew.Columns.Add("TEXtraWork6")

    End Sub

#End Region

#Region "Global Search Procedure"
    Protected Sub cmdPrevious_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        ' Non-IE browsers save on the first "Save" postback; IE saves only on a second one, the
        ' first just refreshing and setting the session flag.
        If Request.Browser.Browser.ToString().ToUpper() <> "IE" Then
            If Request(postEventArgumentID) = "Save" Then
                fp_Save()
            End If
        Else
            ' When the session entry is missing, comparing it to True yields False, so the refresh
            ' branch runs.
            If Request(postEventArgumentID) = "Save" And Session("STC_IEDoublePostBackProblem") = True Then
                Session("STC_IEDoublePostBackProblem") = False
                fp_Save()
            ElseIf Request(postEventArgumentID) = "Save" Then
                fp_Refresh()
                Session("STC_IEDoublePostBackProblem") = True
            End If
        End If
        ' Runs after any save or refresh, so every click moves back one week.
        fp_PreviousWeek()
    End Sub
#End Region

#Region "Proedure to perform checking update of timesheet information before click to previous week"
    Private Sub fp_PreviousWeek()
        Dim vDay As String = ControlHoursChecker.gf_ConvertDateToString(ddDay.SelectedValue, ddMonth.SelectedValue, ddYear.SelectedValue)
        ' Subtracting seven days crosses month and year boundaries, e.g. day 3 becomes day 24 to
        ' 27 of the previous month depending on its length.
        Dim nPreviousTimeSheetDate As Date = DateAdd(DateInterval.Day, -7, DateValue(vDay))
        ' Values carry no leading zero (e.g. "3") and must exist among the dropdown's items, or
        ' ASP.NET throws ArgumentOutOfRangeException.
        ddDay.SelectedValue = CStr(Day(nPreviousTimeSheetDate))
        ddMonth.SelectedValue = CStr(Month(nPreviousTimeSheetDate))
        ddYear.SelectedValue = CStr(Year(nPreviousTimeSheetDate))

        fp_Refresh()
    End Sub
#End Region

End Class
