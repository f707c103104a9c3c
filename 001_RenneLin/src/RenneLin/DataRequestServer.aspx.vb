Namespace RenneLin
Partial Public Class ServerEnginesRpt_getProjects
    Inherits System.Web.UI.Page
    Private m_ProjectControl As Boolean = False
    Private m_FiltersON As Boolean = False
    Private m_ProjectStatus As Boolean = False
    Private m_InputDataString As String = String.Empty
    Private m_sql As String = String.Empty
    Private m_CurrentEmployeeID As String = String.Empty
    Private m_ProjectFilterList As String = String.Empty
    Private m_currentUserLoggedIn As String = String.Empty
    Private m_cn As OleDb.OleDbConnection
    Private m_DV As DataView
    Private m_DV1 As DataView
    Private m_dt As DataTable
    Private SnName As String = String.Empty
    Private m_MaxRecords As Integer

    '-- Ajax returns a pipe delimited String (if more than one value is returned)
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        m_InputDataString = Request.QueryString("ids")
        ' With no typed text the page returns an empty body, not an empty JSON array.
        If m_InputDataString Is Nothing OrElse m_InputDataString.Trim = String.Empty Then
            Exit Sub
        End If

        SnName = Request.QueryString("SnName")

        If Not Request.QueryString("flts") Is Nothing Then
            m_FiltersON = Request.QueryString("flts")
        End If

        If Not Request.QueryString("psts") Is Nothing Then
            m_ProjectStatus = Request.QueryString("psts")
        End If

        If Not Request.QueryString("ceid") Is Nothing Then
            m_CurrentEmployeeID = Request.QueryString("ceid")
        End If

        If Not Request.QueryString("culi") Is Nothing Then
            m_currentUserLoggedIn = Request.QueryString("culi")
        End If

        m_cn = CType(Session.Item("cnGlobal"), OleDb.OleDbConnection)

        '--- Check the session for the dataTable with the Instance SnName
        If Session.Item(SnName) Is Nothing Then
            Session.Item(SnName) = m_dt
        Else
            m_dt = Session.Item(SnName)
        End If

        '--- Set up a DataView that we can use to get a filtered View by ID
        m_DV = New DataView(m_dt)
        ' Doubling single quotes keeps the typed text inside the filter's string literal, and the
        ' trailing % makes this a prefix match, so "AB" becomes ID Like 'AB%'.
        m_DV.RowFilter = ("ID Like '" _
         & (m_InputDataString.Replace("'", "''") + "%'"))
        m_DV1 = m_DV

        '-- Set up the Start of the Array tag
        Dim jWriter As Jayrock.Json.JsonTextWriter = New Jayrock.Json.JsonTextWriter(Response.Output)
        jWriter.WriteStartArray()

        '-- Populate with the records filtered by the ID sent up from the main Screen
        Dim iloop As Integer
        Dim iPipe As String
        For iloop = 0 To m_DV1.Count - 1

            jWriter.WriteStartObject()
            jWriter.WriteMember("ID")
            ' A row with a null ID still produces an entry, holding an empty string.
            If Not IsDBNull(m_DV(iloop).Item("ID")) Then
                iPipe = m_DV(iloop).Item("ID")
            Else
                iPipe = String.Empty
            End If
            jWriter.WriteValue(iPipe)
            jWriter.WriteEndObject()

            '-- If user has auto complete null; then set a cap of 30 results
            Try
                ' The limit is checked after the row is written, so the loop stops after index
                ' NOOFAJAXRECORDS (29 with no session value): 30 entries with the default 29.
                If Not Session("NOOFAJAXRECORDS") Is Nothing Then
                    ' If the session value cannot be compared as a number, the exception is
                    ' swallowed and the loop goes on with no cap.
                    If iloop >= Session("NOOFAJAXRECORDS") Then
                        Exit For
                    End If
                Else
                    If iloop >= 29 Then
                        Exit For
                    End If
                End If
            Catch
            End Try

        Next

        '-- Set up the End of the Array tag
        jWriter.WriteEndArray()
    End Sub
End Class
End Namespace
