Imports System
Imports System.Web
Imports System.Web.SessionState
Imports System.Data.OleDb


Namespace ASP
Public Class global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        
    End Sub

    ''' <summary>
    ''' Under Mono a Response.Redirect or Response.End that a page's own Catch takes may leave the thread's abort
    ''' pending when the request ends; a later request on that thread would then fail. It is released here.
    ''' </summary>
    Sub Application_EndRequest(ByVal sender As Object, ByVal e As EventArgs)
        If (Threading.Thread.CurrentThread.ThreadState And Threading.ThreadState.AbortRequested) <> 0 Then Threading.Thread.ResetAbort()
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application ends
        
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session is started

    End Sub

    ''' <summary>
    ''' Runs without a request, so only Session state is available to find the user's row and
    ''' connection.
    ''' </summary>
    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the session ends
        Dim ls_IPAdd As String

        Try
            ls_IPAdd = CType(Session("gs_ClientIPAddress"), String)
            ' With no stored client IP no row is deleted or reset, but the global connection is
            ' still closed below.
            If ls_IPAdd <> "" Then
                Dim cnMySession As New OleDbConnection
                Dim cmMySession As New OleDbCommand
                Dim ls_sql As String

                cnMySession = CType(Session("cnGlobal"), OleDbConnection)

                ' The IP is doubled for quotes here and undoubled for the parameter, so "a'b" is
                ' stored as "a''b" and matched as "a'b".
                ls_IPAdd = ls_IPAdd.Replace("'", "''")
                Session("gs_ClientIPAddress") = ls_IPAdd

                'Removes the user's session row
                ls_sql = "DELETE FROM BQUsers WHERE (BQUsers.Misc1=?) AND (BQUsers.Misc2=?);"

                cmMySession.Connection = cnMySession
                cmMySession.CommandText = ls_sql
                ' OLE DB binds by the order of the ? marks, not by name, so these two must stay in
                ' Misc1, Misc2 order.
                cmMySession.Parameters.AddWithValue("@Misc1", "" & Session("ProdCode"))
                cmMySession.Parameters.AddWithValue("@Misc2", ls_IPAdd.Replace("''", "'"))
                cmMySession.ExecuteNonQuery()
                cmMySession.Parameters.Clear()

                If Session("ResetTEEL") = True Then
                    'This is necessary because there was an error
                    Dim ls_UpdateTE As String = "UPDATE TimeEntry SET TEBillStatus = 'N' "
                    ' Only locked entries with no BRID are returned to 'N'.
                    ls_UpdateTE = ls_UpdateTE & "WHERE ((TEBillStatus = 'L') AND (BRID IS NULL));"
                    cmMySession.CommandText = ls_UpdateTE
                    cmMySession.ExecuteNonQuery()

                    Dim ls_UpdateEL As String = "UPDATE ExpenseLog SET ELBilled = 'N' "
                    ls_UpdateEL = ls_UpdateEL & "WHERE ((ELBilled = 'L') AND (BRID IS NULL));"
                    cmMySession.CommandText = ls_UpdateEL
                    cmMySession.ExecuteNonQuery()
                End If

                cmMySession = Nothing
                cnMySession.Close()
                cnMySession = Nothing

            End If

            ' Any failure above skips this close; the Finally block closes the connection then.
            CType(Session("cnGlobal"), OleDbConnection).Close()
            Session("cnGlobal") = Nothing
        Catch ex As Exception
            'Don't throw error on session end
        Finally
            Dim cnGlobal As OleDbConnection = TryCast(Session("cnGlobal"), OleDbConnection)
            If cnGlobal IsNot Nothing Then cnGlobal.Close()
        End Try

        ' Runs whether or not the cleanup succeeded.
        Session.Clear()

    End Sub

    End Class
End Namespace
