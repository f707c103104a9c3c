' Answers a type-ahead lookup with a JSON array of the IDs in a session-cached DataTable that
' begin with the text passed as "ids". Page_Load does all the work. It escapes the input for a
' DataView RowFilter, reads further query-string and session settings, and takes the table stored
' in the session under the key named by "SnName". It then filters that table by prefix and writes
' each match as an {"ID": value} object straight into the response. The session value
' NOOFAJAXRECORDS caps the number of entries written.
Imports System
Imports System.Data
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebParts
Imports System.Web.UI.HtmlControls
Imports System.Web.SessionState
Imports System.IO.StringWriter
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports RenneLin
Imports Jayrock.Json
Imports System.Configuration.ConfigurationManager


Public Class ServerEngines_ActEngine
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Never filled by this page; its rows come only from the session entry named by SnName.
    ''' </summary>
    Private m_dt As DataTable
    Private m_InputDataString As String
    Private m_Sql As String
    Private m_lsCount As String
    Private m_budgetID As String
    Private m_projectID As String
    Private m_CurrentUserLogedIn As String
    Private m_FilterList As String
    Private m_FiltersON As Boolean
    Private m_ProjectControl As Boolean
    Private m_MaxRecords As Integer
    Private m_currentUserLoggedIn As String
    Private m_TableName As String
    Private m_Cn As OleDbConnection
    Private m_DV As DataView
    Private m_DV1 As DataView
    Private SnName As String

    Public Sub New()
        m_InputDataString = String.Empty
        m_Sql = String.Empty
        m_lsCount = String.Empty
        m_budgetID = String.Empty
        m_projectID = String.Empty
        m_CurrentUserLogedIn = String.Empty
        m_FilterList = String.Empty
        m_FiltersON = False
        m_ProjectControl = False
        m_currentUserLoggedIn = String.Empty
        m_TableName = String.Empty
        SnName = String.Empty
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim jsonwriter As Jayrock.Json.JsonTextWriter

        m_Cn = Session("cnGlobal")


        m_InputDataString = Request.QueryString("ids")


        ' A missing or blank ids value ends the request with nothing written, not even an empty
        ' array.
        If m_InputDataString Is Nothing OrElse m_InputDataString.Trim = String.Empty Then
            Exit Sub
        Else
            ' Doubled quotes keep the input inside the quoted filter literal: O'B gives ID Like
            ' 'O''B%'.
            m_InputDataString = m_InputDataString.Replace("'", "''")
            ' Brackets are removed before the wildcard escapes are added; the reverse order would
            ' strip the [*] and [%] produced next.
            m_InputDataString = m_InputDataString.Replace("[", "")
            m_InputDataString = m_InputDataString.Replace("]", "")
            ' Wildcard characters typed by the user are matched literally.
            m_InputDataString = m_InputDataString.Replace("*", "[*]")
            m_InputDataString = m_InputDataString.Replace("%", "[%]")
        End If

        ' Cleanup can leave nothing, as with ids=[], and then no output is produced.
        If m_InputDataString.Length > 0 Then
            m_MaxRecords = 1000
            SnName = Request.QueryString("SnName")
            If Request.QueryString("flts") IsNot Nothing Then
                ' The trimmed text is converted to Boolean on assignment, so values other than
                ' True or False throw.
                m_FiltersON = (Request.QueryString("flts")).Trim
            End If

            If Request.QueryString("cpid") IsNot Nothing Then
                m_projectID = (Request.QueryString("cpid")).Trim
            End If

            If Request.QueryString("pc") IsNot Nothing Then
                m_ProjectControl = Request.QueryString("pc")
            End If

            If Request.QueryString("culi") IsNot Nothing Then
                m_currentUserLoggedIn = Request.QueryString("culi")
            End If

            If Session("MaximumRecords") IsNot Nothing Then
                m_MaxRecords = Session("MaximumRecords")
            End If


            If Session.Item(SnName) Is Nothing Then
                Session.Item(SnName) = m_dt
            Else
                m_dt = Session.Item(SnName)
            End If

            m_DV = New DataView(m_dt)

            ' Prefix match: ids=AB gives ID Like 'AB%', which keeps AB12 and drops XAB.
            m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"

            ' Both names refer to the same view, so the loop bound taken from m_DV1 matches the
            ' rows read through m_DV.
            m_DV1 = m_DV


            jsonwriter = New Jayrock.Json.JsonTextWriter(MyBase.Response.Output)
            jsonwriter.WriteStartArray()

            For i As Integer = 0 To m_DV1.Count - 1
                jsonwriter.WriteStartObject()
                jsonwriter.WriteMember("ID")
                Dim s As String
                ' Each ID is written as a string, empty for a null ID, giving output such as
                ' [{"ID":"AB12"},{"ID":"AB13"}].
                If Not IsDBNull(m_DV(i).Item("ID")) Then
                    s = CType(m_DV(i).Item("ID"), String)
                Else
                    s = String.Empty
                End If
                jsonwriter.WriteValue(s)
                jsonwriter.WriteEndObject()

                ' The cap is checked after the row is written, so the loop stops after index
                ' NOOFAJAXRECORDS (29 with no session value): 30 entries with the default 29.
                ' A comparison that throws is ignored and the loop carries on.
                Try
                    If Session("NOOFAJAXRECORDS") Is Nothing Then
                        If i >= 29 Then
                            Exit For
                        End If
                    ElseIf i >= Session("NOOFAJAXRECORDS") Then
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
            ' With no matching rows the response is just [].
            jsonwriter.WriteEndArray()
        End If

    End Sub
End Class
