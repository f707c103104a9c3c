' Serves a prefix lookup as a JSON array of {"ID": value} objects, drawn from a DataTable held in
' the session under the key given by the SnName query value. Page_Load escapes the "ids" text for
' a DataView RowFilter and reads query-string and session settings. It then filters the cached
' table to IDs starting with that text and writes each match directly to the response output. It
' also reads the session's data provider name, which must be present. Output stops at the
' NOOFAJAXRECORDS count.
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

Public Class ServerEngines_ExpEngine
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    Private m_DataProvider As String
    ''' <summary>
    ''' Filled only from the session slot named by SnName; this page builds no rows.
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
        m_DataProvider = String.Empty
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
        m_InputDataString = Request.QueryString("ids")


        ' Blank or absent ids stops the page before any JSON is started.
        If m_InputDataString Is Nothing OrElse m_InputDataString.Trim = String.Empty Then
            Exit Sub
        Else
            ' Quotes are doubled because the text lands between single quotes in the RowFilter;
            ' it's becomes it''s.
            m_InputDataString = m_InputDataString.Replace("'", "''")
            ' Removing brackets first matters: the escapes added below wrap * and % in brackets,
            ' so stripping afterwards would undo them.
            m_InputDataString = m_InputDataString.Replace("[", "")
            m_InputDataString = m_InputDataString.Replace("]", "")
            ' Wildcard characters typed by the user are matched literally.
            m_InputDataString = m_InputDataString.Replace("*", "[*]")
            m_InputDataString = m_InputDataString.Replace("%", "[%]")
        End If

        ' After cleanup the text may be empty, for instance ids=][, in which case nothing is
        ' written.
        If m_InputDataString.Length > 0 Then


            ' Reading gs_DataProvider calls ToString on the session value, so the page throws if
            ' that entry is absent.
            m_DataProvider = Session("gs_DataProvider").ToString.ToUpper

            m_Cn = Session("cnGlobal")

            If Request.QueryString("flts") IsNot Nothing Then
                m_FiltersON = (Request.QueryString("flts")).Trim
            End If

            If Request.QueryString("cpid") IsNot Nothing Then
                m_projectID = (Request.QueryString("cpid")).Trim
            End If

            If Request.QueryString("pc") IsNot Nothing Then
                ' Implicit conversion to Boolean: pc must be text such as True or False, otherwise
                ' an InvalidCastException ends the request.
                m_ProjectControl = Request.QueryString("pc")
            End If

            If Request.QueryString("culi") IsNot Nothing Then
                m_currentUserLoggedIn = Request.QueryString("culi")
            End If

            m_MaxRecords = 1000
            SnName = Request.QueryString("SnName")
            If Session("MaximumRecords") IsNot Nothing Then
                m_MaxRecords = Session("MaximumRecords")
            End If


            If Session.Item(SnName) Is Nothing Then
                Session.Item(SnName) = m_dt
            Else
                m_dt = Session.Item(SnName)
            End If

            m_DV = New DataView(m_dt)
            ' Example: ids=7% is escaped to 7[%], giving ID Like '7[%]%', which matches IDs that
            ' begin with the literal characters 7%.
            m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"
            m_DV1 = m_DV
            Dim jsonwriter As New Jayrock.Json.JsonTextWriter(MyBase.Response.Output)
            jsonwriter.WriteStartArray()

            For i As Integer = 0 To m_DV1.Count - 1
                jsonwriter.WriteStartObject()
                jsonwriter.WriteMember("ID")
                Dim s As String
                ' DBNull IDs become empty strings, so the written value is always a JSON string.
                If Not IsDBNull(m_DV(i).Item("ID")) Then
                    s = CType(m_DV(i).Item("ID"), String)
                Else
                    s = String.Empty
                End If
                jsonwriter.WriteValue(s)
                jsonwriter.WriteEndObject()

                ' The limit test follows the write. Without NOOFAJAXRECORDS this stops after index
                ' 29, giving 30 entries. A session value that cannot be compared throws, the Try
                ' ignores it, and no limit applies.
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
            ' An empty match set still yields a well-formed [].
            jsonwriter.WriteEndArray()
        End If

    End Sub
End Class
