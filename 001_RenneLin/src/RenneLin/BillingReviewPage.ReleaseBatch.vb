Imports Microsoft.VisualBasic
Imports System
Imports System.Net.Mail
Imports System.Resources
Imports System.Data.OleDb
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Cancels the current session's batch: loaded time and expense rows go back to unbilled, then
    ''' every row linked to the batch loses its batch link.
    ''' </summary>
    Protected Sub fp_SetLtoN()
        '/// Revert records Loaded to records shipped.
        Dim ls_SQL As String = ""

        ' Any failure skips the remaining updates and is rethrown to the caller.
        Try '//++

            '/// Set Time
            ls_SQL = "UPDATE TimeEntry SET TEBillStatus = 'N' "
            '/// Prevent double posting for the same batch, primarily by the same user
            ls_SQL = ls_SQL & "WHERE (TEBillStatus = 'L')"
            ' Jet takes the batch key as a {guid {...}} literal; other providers compare it as a
            ' braced string.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET" : ls_SQL = ls_SQL & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else : ls_SQL = ls_SQL & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)

            '/// Set Expense
            ls_SQL = "UPDATE ExpenseLog SET ELBilled = 'N' "
            '/// Prevent double posting for the same batch, primarily by the same user
            ls_SQL = ls_SQL & "WHERE (ELBilled = 'L')"
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET" : ls_SQL = ls_SQL & " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else : ls_SQL = ls_SQL & " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)

            '/// Clear BRID
            ls_SQL = "UPDATE TimeEntry SET BRID = NULL "
            ' Must run after both status resets, which find the batch's rows by BRID; clearing
            ' BRID first would leave them at 'L' with no link. This clears BRID whatever the row's
            ' status.
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET" : ls_SQL = ls_SQL & " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else : ls_SQL = ls_SQL & " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)

            '/// Clear BRID
            ls_SQL = "UPDATE ExpenseLog SET BRID = NULL "
            Select Case UCase(Session("gs_DataProvider"))
                Case "JET" : ls_SQL = ls_SQL & " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                Case Else : ls_SQL = ls_SQL & " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
            End Select
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), ls_SQL)

        Catch ex As Exception
            '//-- [0]
            '//++ <RenneLinGenerated>

            ' USER ERROR TRAPPING.

            '//-- </RenneLinGenerated>
            Throw
        End Try

    End Sub

End Class
End Namespace
