' Returns project IDs matching typed text as a JSON array of {"ID": value} objects, searching a
' DataTable cached in the session under the key named by the SnName query value. Page_Load escapes
' the "ids" text, reads flags from the query string and builds a DataView filter. By default the
' filter matches IDs starting with the text; when matchbyname is true, it matches IDs containing "
' |. " followed by the text. Matches are streamed to the response output, capped by the session
' value NOOFAJAXRECORDS.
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

Namespace RenneLin
    Partial Public Class ServerEngines_getProjects
        Inherits System.Web.UI.Page
        Implements IRequiresSessionState

        Private m_ProjectControl As Boolean
        Private m_FiltersON As Boolean
        Private m_ProjectStatus As Boolean
        Private m_MatchbyName As Boolean
        Private m_InputDataString As String
        Private m_sql As String
        Private m_CurrentEmployeeID As String
        Private m_ProjectFilterList As String
        Private m_currentUserLoggedIn As String
        Private m_cn As OleDbConnection
        Private m_DV As DataView
        Private m_DV1 As DataView
        ''' <summary>
        ''' Comes only from the session entry under SnName; no rows are loaded here.
        ''' </summary>
        Private m_dt As DataTable
        Private SnName As String

        Private m_MaxRecords As Integer


        Public Sub New()
            m_ProjectControl = False
            m_FiltersON = False
            m_ProjectStatus = False
            m_MatchbyName = False
            m_InputDataString = String.Empty
            m_sql = String.Empty
            m_CurrentEmployeeID = String.Empty
            m_ProjectFilterList = String.Empty
            m_currentUserLoggedIn = String.Empty
            SnName = String.Empty
        End Sub

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load



            m_InputDataString = Request.QueryString("ids")


            ' Absent or whitespace-only ids ends the request with an empty response.
            If m_InputDataString Is Nothing OrElse m_InputDataString.Trim = String.Empty Then
                Exit Sub
            Else
                ' Doubling apostrophes stops the text from closing the quoted filter literal
                ' early.
                m_InputDataString = m_InputDataString.Replace("'", "''")
                ' Brackets are removed before * and % are wrapped in them; reversing the steps
                ' would erase those escapes.
                m_InputDataString = m_InputDataString.Replace("[", "")
                m_InputDataString = m_InputDataString.Replace("]", "")
                ' Wildcard characters typed by the user are matched literally.
                m_InputDataString = m_InputDataString.Replace("*", "[*]")
                m_InputDataString = m_InputDataString.Replace("%", "[%]")
            End If

            ' The cleaned text can be empty, as with ids=[], and then no array is written.
            If m_InputDataString.Length > 0 Then
                SnName = Request.QueryString("SnName")
                If Request.QueryString("flts") IsNot Nothing Then
                    ' Query values assigned to Boolean fields are converted from text, so each of
                    ' flts, psts, pc and matchbyname must read as True or False or the request
                    ' fails.
                    m_FiltersON = Request.QueryString("flts")
                End If


                If Request.QueryString("psts") IsNot Nothing Then
                    m_ProjectStatus = Request.QueryString("psts")
                End If

                If Request.QueryString("pc") IsNot Nothing Then
                    m_ProjectControl = Request.QueryString("pc")
                End If

                If Request.QueryString("ceid") IsNot Nothing Then
                    m_CurrentEmployeeID = Request.QueryString("ceid")
                End If

                If Request.QueryString("culi") IsNot Nothing Then
                    m_currentUserLoggedIn = Request.QueryString("culi")
                End If

                If Request.QueryString("matchbyname") IsNot Nothing Then
                    m_MatchbyName = Request.QueryString("matchbyname")
                Else
                    ' Without matchbyname the prefix filter below is used.
                    m_MatchbyName = False
                End If


                m_cn = Session("cnGlobal")

                If Session.Item(SnName) Is Nothing Then
                    Session.Item(SnName) = m_dt
                Else
                    m_dt = Session.Item(SnName)
                End If

                m_DV = New DataView(m_dt)

                If m_MatchbyName Then
                    ' Name match: the ID must contain " |. " followed by the text, so ids=Al finds
                    ' P01 |. Alpha but not Alpha. Both % signs sit at the ends, the only places
                    ' the filter syntax allows them.
                    m_DV.RowFilter = "ID Like '% |. " & m_InputDataString & "%'"
                Else
                    ' Code match: ids=P0 gives ID Like 'P0%', keeping IDs that begin with P0.
                    m_DV.RowFilter = "ID Like '" & m_InputDataString & "%'"
                End If
                ' Both fields share one view, so the count from m_DV1 is the count of rows read
                ' through m_DV.
                m_DV1 = m_DV


                Dim jsonwriter As New Jayrock.Json.JsonTextWriter(MyBase.Response.Output)
                jsonwriter.WriteStartArray()

                For i As Integer = 0 To m_DV1.Count - 1
                    jsonwriter.WriteStartObject()
                    jsonwriter.WriteMember("ID")
                    Dim s As String

                    ' A DBNull ID is emitted as an empty string, so every ID value in the output
                    ' is a JSON string.
                    If Not IsDBNull(m_DV(i).Item("ID")) Then
                        s = CType(m_DV(i).Item("ID"), String)
                    Else
                        s = String.Empty
                    End If

                    jsonwriter.WriteValue(s)
                    jsonwriter.WriteEndObject()
                    ' The limit is tested after writing, so the loop stops after index
                    ' NOOFAJAXRECORDS (29 with no session value): 30 entries with the default 29.
                    ' Any exception in the test is swallowed and the loop continues.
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
                ' With no matches the body is [].
                jsonwriter.WriteEndArray()
            End If

        End Sub
    End Class
End Namespace
