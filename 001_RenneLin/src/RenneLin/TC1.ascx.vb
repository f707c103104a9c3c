Imports System.Math
Imports System.Diagnostics
Imports System.Web.UI

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region " Functions to check the Time Entry for Overtime "

    '--------------------------------------------------------------------
    ' Check Comp and OT Hours
    ' - Daily Hours
    '   - If AutoOTCheck is set on the Employee then
    '     check Daily Hours.
    ' - Weekly Hours
    '   - If AutoOTCheck is set on the Employee then
    '     check Weekly Hours.
    Private Sub fp_CompOTCheck(ByVal ls_TEDate As Date, ByVal pEmployeeID As String, ByVal pHours As Decimal, ByVal pActivityID As String)

        Dim ls_SQL As String = String.Empty
        Dim lr_Command As New OleDb.OleDbCommand
        Dim lf_StandardDayHours As Single
        Dim ls_AutoOTCheck As String = String.Empty
        Dim ls_StandardHours As String = String.Empty
        Dim lf_StandardHours As Single
        Dim lf_TotalHours As Single
        Dim ls_TEWeekStart As Date
        Dim ls_TEWeekEnd As Date
        Dim lf_PrevHours As Single
        Dim ls_EmployeeID As String = Replace(pEmployeeID, "'", "''")

        '--------------------------------------------------------------------
        ' Does the user want to know if this was an over time record

        lr_Command.Connection = Session("cnGlobal")
        ls_SQL = "SELECT AutoOTCheck FROM Employee WHERE EmployeeID = '" & ls_EmployeeID & "';"
        lr_Command.CommandText = ls_SQL
        If Not IsDBNull(lr_Command.ExecuteScalar) Then
            ls_AutoOTCheck = lr_Command.ExecuteScalar
        End If

        '--------------------------------------------------------------------
        ' Get employee's Standard Hours
        ls_SQL = "SELECT StandardHours FROM Employee WHERE EmployeeID = '" & ls_EmployeeID & "';"
        ls_StandardHours = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
        If ls_StandardHours = "" Then ls_StandardHours = "0"
        lf_StandardHours = CSng(ls_StandardHours)

        '----------------------------------------------------------------
        'The user wants to know if this was an over time record
        '----------------------------------------------------------------
        If ls_AutoOTCheck <> "" AndAlso CBool(ls_AutoOTCheck) Then

            '--------------------------------------------------------------------
            ' Get employee's Standard Day Hours
            ls_SQL = "SELECT StandardDayHours FROM Employee WHERE EmployeeID = '" & ls_EmployeeID & "';"
            ls_StandardHours = gf_ExecuteQueryScalar(ls_SQL, Session("cnGlobal"))
            If ls_StandardHours = "" Then ls_StandardHours = "0"
            lf_StandardDayHours = CSng(ls_StandardHours)

            '--------------------------------------------------------------------
            If lf_StandardDayHours > 0 Then

                '--------------------------------------------------------------------
                ' Sum up prev hours for the date
                '--------------------------------------------------------------------
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmployeeID & "' AND TimeEntry.TEDate = '" & ls_TEDate & "';"
                Else
                    ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmployeeID & "' AND TimeEntry.TEDate = #" & ls_TEDate & "#;"
                End If

                lr_Command.CommandText = ls_SQL
                If Not IsDBNull(lr_Command.ExecuteScalar) Then
                    lf_TotalHours = lr_Command.ExecuteScalar
                End If

                lf_PrevHours = lf_TotalHours

                '----------------------------------------------------------------
                ' Add the current hours to the total hours
                lf_TotalHours += pHours
                '----------------------------------------------------------------
                ' Exclude default activity leaves 1-pay based, holidays
                If lf_TotalHours > lf_StandardDayHours And (pActivityID <> Session("gs_DefaultGENVAC") And pActivityID <> Session("gs_DefaultGENSICK") And pActivityID <> Session("gs_DefaultGENHOL") And pActivityID <> Session("gs_DefaultGENCOMP")) Then
                    '--------------------------------------------------------------------
                    ' In day leave time added to this day put user over max hours
                    If lf_TotalHours > lf_StandardDayHours Then
                        _overtimeFlag = True
                    End If
                End If
            End If

            '--------------------------------------------------------------------
            If lf_StandardHours > 0 Then

                ls_TEWeekStart = ls_TEDate
                If Weekday(ls_TEWeekStart) <> CInt(Session("FirstDayOfWeek")) Then
                    Dim li_Weekdays As Short
                    li_Weekdays = (-1 * (Weekday(ls_TEWeekStart) - CInt(Session("FirstDayOfWeek"))))
                    ls_TEWeekStart = DateAdd(DateInterval.Day, li_Weekdays, ls_TEWeekStart)
                    If li_Weekdays > 0 Then ls_TEWeekStart = DateAdd(DateInterval.Day, -7, ls_TEWeekStart)
                End If

                ls_TEWeekEnd = DateAdd("d", 6, ls_TEWeekStart)

                '--------------------------------------------------------------------
                ' Sum up prev hours for the week
                '--------------------------------------------------------------------
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_TEWeekStart = FormatDateTime(ls_TEWeekStart, vbGeneralDate)
                    ls_TEWeekEnd = FormatDateTime(ls_TEWeekEnd, vbGeneralDate)
                    ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmployeeID & "' AND TimeEntry.TEDate BETWEEN '" & ls_TEWeekStart & "' AND '" & ls_TEWeekEnd & "';"
                Else
                    ls_TEWeekStart = FormatDateTime(ls_TEWeekStart, vbShortDate)
                    ls_TEWeekEnd = FormatDateTime(ls_TEWeekEnd, vbShortDate)
                    ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmployeeID & "' AND TimeEntry.TEDate BETWEEN #" & ls_TEWeekStart & "# AND #" & ls_TEWeekEnd & "#;"
                End If

                lr_Command.CommandText = ls_SQL
                lf_TotalHours = 0
                If Not IsDBNull(lr_Command.ExecuteScalar) Then
                    lf_TotalHours = lr_Command.ExecuteScalar
                End If

                lf_PrevHours = lf_TotalHours

                '--------------------------------------------------------------------
                ' Add the current hours to the total hours
                lf_TotalHours += pHours
                '--------------------------------------------------------------------
                ' Exclude default activity leaves 1-pay based, holidays
                If lf_TotalHours > lf_StandardHours And (pActivityID <> Session("gs_DefaultGENVAC") And pActivityID <> Session("gs_DefaultGENSICK") And pActivityID <> Session("gs_DefaultGENHOL") And pActivityID <> Session("gs_DefaultGENCOMP")) Then
                    '--------------------------------------------------------------------
                    ' In week leave time added to this week put user over max hours
                    If lf_TotalHours > lf_StandardHours Then
                        If ls_AutoOTCheck Then
                            _overtimeFlag = True
                        Else
                            _overtimeFlag = False
                        End If
                    End If
                End If
            End If
        End If

        '----------------------------------------------------------------
        'Now we'll check for OVERTIME According to Hours Per 
        'Week.  If they put us above Hours Per Week, they
        'owe us comp time.

        '--------------------------------------------------------------------
        If lf_StandardHours > 0 Then

            '--------------------------------------------------------------------
            ' Get a date in the same week of the year of the entry date, 
            ' but could be any date(even in a previous year).
            '--------------------------------------------------------------------
            ls_TEWeekStart = ls_TEDate
            If Weekday(ls_TEWeekStart) <> CInt(Session("FirstDayOfWeek")) Then
                Dim li_Weekdays As Short
                li_Weekdays = (-1 * (Weekday(ls_TEWeekStart) - CInt(Session("FirstDayOfWeek"))))
                ls_TEWeekStart = DateAdd(DateInterval.Day, li_Weekdays, ls_TEWeekStart)
                If li_Weekdays > 0 Then ls_TEWeekStart = DateAdd(DateInterval.Day, -7, ls_TEWeekStart)
            End If

            ls_TEWeekEnd = DateAdd("d", 6, ls_TEWeekStart)

            '--------------------------------------------------------------------
            ' Sum up prev hours for the week
            '--------------------------------------------------------------------
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_TEWeekStart = FormatDateTime(ls_TEWeekStart, vbGeneralDate)
                ls_TEWeekEnd = FormatDateTime(ls_TEWeekEnd, vbGeneralDate)
                ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmployeeID & "' AND TimeEntry.TEDate BETWEEN '" & ls_TEWeekStart & "' AND '" & ls_TEWeekEnd & "';"
            Else
                ls_TEWeekStart = FormatDateTime(ls_TEWeekStart, vbShortDate)
                ls_TEWeekEnd = FormatDateTime(ls_TEWeekEnd, vbShortDate)
                ls_SQL = "SELECT SUM(TimeEntry.aHours) FROM TimeEntry WHERE EmployeeID = '" & ls_EmployeeID & "' AND TimeEntry.TEDate BETWEEN #" & ls_TEWeekStart & "# AND #" & ls_TEWeekEnd & "#;"
            End If

            lr_Command.CommandText = ls_SQL
            lf_TotalHours = 0
            If Not IsDBNull(lr_Command.ExecuteScalar) Then
                lf_TotalHours = lr_Command.ExecuteScalar
            End If

            lf_PrevHours = lf_TotalHours

            '--------------------------------------------------------------------
            ' Add the current hours to the total hours
            lf_TotalHours += pHours
            '--------------------------------------------------------------------
            ' Exclude default activity leaves 1-pay based, holidays
            If lf_TotalHours >= lf_StandardHours And (pActivityID <> Session("gs_DefaultGENVAC") And pActivityID <> Session("gs_DefaultGENSICK") And pActivityID <> Session("gs_DefaultGENHOL") And pActivityID <> Session("gs_DefaultGENCOMP")) Then
                '--------------------------------------------------------------------
                ' In week leave time added to this week put user over max hours
                If lf_TotalHours > lf_StandardHours Then
                    fi_isComp = True
                End If
            End If
        End If

        lr_Command.Dispose()

    End Sub

#End Region


End Class
End Namespace
