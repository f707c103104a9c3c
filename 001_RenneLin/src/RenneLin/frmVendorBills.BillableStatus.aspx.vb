Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.IO.Path
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Selects one column from the named table where the key column equals value. Only value has
    ''' its quotes doubled; returnField, tbl and pID go into the SQL as given. The caller gets back
    ''' "0" or "-1".
    ''' </summary>
    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim SQL As String = ""
            Dim Results As String
            SQL = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            Results = ControlHoursChecker.gf_ExecuteQueryScalar(SQL, Session("cnGlobal"))

            ' Any result other than "0", including an empty one, becomes -1, and that becomes "-1"
            ' on return. For example, "5" gives "-1" and "0" stays "0".
            If Results <> "0" Then Results = -1

            fp_getBillableStatus = Results
        Catch ex As Exception
            Throw
        End Try
    End Function

End Class
End Namespace
