' Binds a Crystal report to the session's database: non-JET providers are handed to
' Use_in_proc_RAS, while for JET the session database name and password are applied to every table
' before the report is verified.
Imports System
Imports System.IO.Directory
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
Imports System.Web.HttpContext
Imports Microsoft.VisualBasic
'*******************************************************************************************
Partial Public Class MoreReports
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


    Private Sub fp_VerifyCrystalDB(ByRef pRpt As CrystalDecisions.CrystalReports.Engine.ReportDocument, ByRef pArcStr As String)
        Dim connectionInfo As New CrystalDecisions.Shared.ConnectionInfo
        Dim tableLogonInfo As New CrystalDecisions.Shared.TableLogOnInfo
        Dim tbl As CrystalDecisions.CrystalReports.Engine.Table
        Dim crTables As CrystalDecisions.CrystalReports.Engine.Tables
        Try 'OK
            If Session("gs_DataProvider") <> "JET" Then 'OK
                Use_in_proc_RAS(pRpt, "")
            Else 'OK
                With connectionInfo
                    .ServerName = Session("DBName")
                    ' The session password is sent with a leading line-feed character, not as
                    ' stored.
                    .Password = ControlChars.Lf + Session("Password")
                End With

                crTables = pRpt.Database.Tables

                For Each tbl In crTables 'OK
                    ' Each table keeps its own logon details; only the connection part is replaced
                    ' before it is applied back.
                    tableLogonInfo = tbl.LogOnInfo
                    tableLogonInfo.ConnectionInfo = connectionInfo
                    tbl.ApplyLogOnInfo(tableLogonInfo)
                Next

                ' Verification runs after every table has the new logon.
                pRpt.VerifyDatabase()
            End If

        Catch
            Throw
        End Try
    End Sub


End Class
