Option Explicit On
Option Strict Off

Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Namespace RenneLin
''' <summary>
''' Lets a user manage named security templates for the employee whose id is held in Session
''' "SUser": apply one to that employee's per-module SecurityTable rows, or delete a non-standard
''' one. Page_Load rejects requests whose session check fails, fills the cmdTemplate list on first
''' load, and reloads l_user from the session on every request. The Load buttons run fp_LoadTemp and
''' the Delete buttons run fp_deleteSecTempl. All database work goes through the OleDbConnection
''' stored in the session, and the outcome reaches the browser as registered alert or window
''' scripts. The ModuleID 0 Settings value is treated as two parts split at the first "|": the
''' employee keeps the part before it, and a template supplies the rest.
''' </summary>
Public Class NamedSecuritySettingsPage
    Inherits System.Web.UI.Page
    Dim dr As OleDbDataReader
    ''' <summary>
    ''' Target employee id, copied from Session "SUser" in Page_Load on every request because a new
    ''' page instance is built for each postback and this field starts empty.
    ''' </summary>
    Dim l_user As String = String.Empty
    Dim lsTemp As String = String.Empty
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The page only proceeds when Session "ID" equals the current SessionID; otherwise it
        ' writes the expiry message and Response.End stops all further processing, including the
        ' handlers.
        If (Session.Item("ID") <> Session.SessionID) Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Not Page.IsPostBack Then
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/security/named_security_settings.htm',false)")
            btnHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/security/named_security_settings.htm',false)")
            ' Appending the user id only on the first request keeps the label from gaining the id
            ' again on each postback, since the label keeps its text between postbacks.
            l_user = CStr(Session.Item("SUser"))
            lbl_three.Text = lbl_three.Text & "  " & l_user
            fp_PopulateNSSCombo()
        Else
            l_user = CStr(Session.Item("SUser"))
        End If
        ' Both attribute methods run on first load and on postbacks, after l_user is set.
        AddControlAttributes()
        control_Attributes()
    End Sub
    ''' <summary>
    ''' Builds the employee list stored in Session "EmpCloneData", one row per employee whose IsSub
    ''' is not -1, with an ID column such as "EMP1 |. Last |. First". The SQL Server branch joins
    ''' with + and uses coalesce so a null name part becomes empty text; the other branch joins with
    ''' &amp;.
    ''' </summary>
    Private Sub fp_PopulateCloneCombo()
        Dim SQL As String

        If UCase(Session("gs_DataProvider")) = "SQL" Then
            SQL = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
        Else
            SQL = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End If

        SQL = SQL & " FROM Employee WHERE IsSub <>-1  "

        Session.Item("EmpCloneData") = fp_GetDataTable(SQL)
    End Sub

    ''' <summary>
    ''' Runs a query on the session connection and returns the filled table. An error from Fill is
    ''' rethrown with its stack, and the adapter is disposed in Finally either way.
    ''' </summary>
    Private Function fp_GetDataTable(ByVal SQL As String) As DataTable
        Dim lo_adp As OleDbDataAdapter
        Dim lo_dt As DataTable

        lo_adp = New OleDbDataAdapter(SQL, CType(Session.Item("CnGlobal"), OleDb.OleDbConnection))
        lo_dt = New DataTable

        Try
            lo_adp.Fill(lo_dt)
        Catch Exception As System.Exception

            Throw
        Finally
            lo_adp.Dispose()
            lo_dt.Dispose()
        End Try

        Return lo_dt
    End Function
    ''' <summary>
    ''' Copies every SecurityTable row of l_user into EmpSecurityTemplate under the name typed in
    ''' cmdTemplate. Rows are matched on ModuleID plus SettingName: a match gets its Settings
    ''' overwritten, and otherwise a new row is added. The supervisor is skipped without a message,
    ''' and any exception ends the method with nothing shown.
    ''' </summary>
    Private Sub fp_SaveTemp() 'Save as Template
        Dim objCMd As New OleDbCommand
        Dim dr As OleDbDataReader
        Dim SQLstring As String

        If l_user.ToString.ToUpper = "SUPERVISOR" Then

            Exit Sub
        End If

        Try
            Dim cn As New OleDbConnection
            objCMd.Connection = CType(Session.Item("cnGlobal"), OleDbConnection)
            SQLstring = "SELECT SecurityTable.* FROM SecurityTable WHERE EmployeeID=?;"
            objCMd.CommandText = SQLstring
            objCMd.Parameters.AddWithValue("@EmployeeID", l_user)
            dr = objCMd.ExecuteReader

            SQLstring = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate"
            Dim OleDbDatAdap As OleDbDataAdapter = New OleDbDataAdapter(SQLstring, CType(Session.Item("CnGlobal"), OleDb.OleDbConnection))
            Dim oleDbDatTbl As DataTable = New DataTable()
            ' The command builder supplies the INSERT and UPDATE commands that Update needs,
            ' derived from the SELECT on this adapter.
            Dim oleDbCmdBld As OleDb.OleDbCommandBuilder = New OleDbCommandBuilder(OleDbDatAdap)
            OleDbDatAdap.Fill(oleDbDatTbl)

            Do While dr.Read

                ' Single quotes in the template name are doubled for the Select filter, so A'B is
                ' matched as 'A''B'.
                Dim drFound() As DataRow = oleDbDatTbl.Select("ModuleID=" & dr("ModuleId") & " and SettingName='" & Replace(cmdTemplate.Text.Trim(), "'", "''") & "'")
                If drFound.Length > 0 Then
                    drFound(0)("Settings") = dr("Settings")
                Else
                    Dim NewRow As DataRow
                    NewRow = oleDbDatTbl.NewRow()
                    ' Fills columns by position, so the table's column order is taken to be
                    ' ModuleID, SettingName, Settings.
                    NewRow(0) = dr("ModuleID")
                    NewRow(1) = cmdTemplate.Text.Trim()
                    NewRow(2) = dr("Settings")
                    oleDbDatTbl.Rows.Add(NewRow)
                End If
            Loop
            OleDbDatAdap.Update(oleDbDatTbl)

        Catch ex As Exception

        Finally

        End Try
    End Sub
    Public Sub control_Attributes()
        btnClose.Attributes.Add("onclick", "javascript:window.close()")
        lnkClose.Attributes.Add("href", "javascript:window.close()")

    End Sub

    Protected Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSave.Click
    End Sub
    ''' <summary>
    ''' Applies the template named in cmdTemplate to l_user. Each template row is matched to the
    ''' employee's SecurityTable row by ModuleID: it overwrites Settings or adds a new row.
    ''' Employee.EmpNSS is then set to the trimmed template name. On success the popup closes and
    ''' asks its opener to refresh. The supervisor account is refused with an alert and a logout
    ''' script.
    ''' </summary>
    Public Sub fp_LoadTemp()
        Dim objCMd As New OleDbCommand
        Dim SQLstring As String
        Dim dr As OleDbDataReader
        Dim Npart As String = String.Empty
        Dim Opart As String = String.Empty

        If l_user.ToString.ToUpper = "SUPERVISOR" Then
            Me.MaintainScrollPositionOnPostBack = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Cannot Change Security for SUPERVISOR.'); </script>")
            Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "Logout Message", "<script language=Javascript> LogoutNavigator(); </script>")
            Exit Sub
        End If


        Try
            Dim cn As New OleDbConnection
            objCMd.Connection = CType(Session.Item("cnGlobal"), OleDbConnection)
            SQLstring = "SELECT EmpSecurityTemplate.* FROM EmpSecurityTemplate WHERE SettingName=?;"
            objCMd.CommandText = SQLstring  'Fill by Template
            ' The lookup uses the untrimmed list text, while the name saved to EmpNSS later is
            ' trimmed.
            objCMd.Parameters.AddWithValue("@SettingName", cmdTemplate.Text)
            SQLstring = String.Empty
            dr = objCMd.ExecuteReader

            ' Loads all of SecurityTable so the rows of l_user can be found with DataTable.Select
            ' and written back in one Update.
            SQLstring = "SELECT SecurityTable.* FROM SecurityTable"
            Dim OleDbDatAdap As OleDbDataAdapter = New OleDbDataAdapter(SQLstring, CType(Session.Item("CnGlobal"), OleDb.OleDbConnection))
            Dim oleDbDatTbl As DataTable = New DataTable()
            Dim oleDbCmdBld As OleDb.OleDbCommandBuilder = New OleDbCommandBuilder(OleDbDatAdap)
            OleDbDatAdap.Fill(oleDbDatTbl)

            Do While dr.Read
                Dim drFound() As DataRow = oleDbDatTbl.Select("ModuleID=" & dr("ModuleId") & " and EmployeeID='" & Replace(l_user, "'", "''") & "'")
                If drFound.Length > 0 Then
                    ' For ModuleID 0 the employee's part before the first "|" is kept, and the
                    ' template supplies the rest from its first "|" on. For example, a current
                    ' "abc|x" and a template "def|y" give "abc" and "|y", so "abc|y".
                    If dr("ModuleId") = 0 Then

                        If drFound(0)("Settings") <> "" Then

                            ' A non-empty value with no "|" makes IndexOf return -1, so Substring
                            ' throws. The Catch then shows the load-error alert, and nothing has
                            ' been written yet because Update has not run.
                            Npart = drFound(0)("Settings").Substring(0, drFound(0)("Settings").IndexOf("|"))
                        End If


                        If dr("Settings") <> "" Then

                            Opart = CStr(dr("Settings"))
                            Opart = Opart.Remove(0, Opart.IndexOf("|"))
                        End If

                        ' If either side is empty, its part adds nothing; for example, an empty
                        ' template value leaves only the employee's prefix.
                        drFound(0)("Settings") = Npart & Opart

                    Else
                        drFound(0)("Settings") = dr("Settings")
                    End If
                Else
                    Dim NewRow As DataRow
                    NewRow = oleDbDatTbl.NewRow()
                    NewRow(0) = dr("ModuleID")
                    NewRow(1) = l_user
                    NewRow(2) = dr("Settings")
                    oleDbDatTbl.Rows.Add(NewRow)
                End If
            Loop
            OleDbDatAdap.Update(oleDbDatTbl)
            ' The reader is closed before the same command and connection run the Employee update.
            dr.Close()
            SQLstring = String.Empty
            SQLstring = "Update Employee SET EmpNSS=? WHERE EmployeeID=?;"
            objCMd.CommandText = SQLstring
            ' OleDb binds ? markers by position, so the old SettingName parameter is cleared
            ' before the two new ones are added in statement order.
            objCMd.Parameters.Clear()
            objCMd.Parameters.AddWithValue("@EmpNSS", cmdTemplate.Text.Trim())
            objCMd.Parameters.AddWithValue("@EmployeeID", l_user)
            objCMd.ExecuteNonQuery()
        Catch ex As Exception
            Me.MaintainScrollPositionOnPostBack = False
            Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "Load Error", "<script language=Javascript> alert('Unable to load the Security Template.'); </script>")
            Exit Sub
        Finally
            ' Closes the reader when an exception left it open.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
        End Try
        Me.MaintainScrollPositionOnPostBack = False
        ' Runs only after success, because the Catch exits before it.
        Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
    End Sub
    ''' <summary>
    ''' Refuses the standard template names, compared case-insensitively after trimming, and an
    ''' empty selection. Otherwise it deletes the template's rows and resets l_user's SecurityTable
    ''' rows from the "Default" template, keeping the employee's ModuleID 0 prefix. Finally it moves
    ''' every employee whose EmpNSS names the deleted template onto "Default".
    ''' </summary>
    Public Sub fp_deleteSecTempl() 'Delete Template
        Dim objCMd As New OleDbCommand
        Dim objDt As New DataTable
        Dim objAdp As OleDbDataAdapter
        Dim l_Str As String = String.Empty

        Dim l_NPerson As String = "Default"
        Dim l_cnt As Integer
        Dim SQLstring As String

        Select Case cmdTemplate.Text.Trim().ToUpper
            Case "BILLING ONLY", "DEFAULT", "FULL ACCESS", "MANAGER LEVEL ACCESS", "PRINCIPAL", "TIME AND EXPENSE ONLY", "TIME ENTRY ONLY"
                Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Cannot delete the standard Security Template .'); </script>")
            Case String.Empty
                Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "Alert Message", "<script language=Javascript> alert('Please select a Security Template you want to delete.'); </script>")
            Case Else
                Try
                    objCMd.Connection = CType(Session.Item("cnGlobal"), OleDbConnection)
                    SQLstring = "SELECT COUNT(*) FROM EmpSecurityTemplate WHERE SettingName=?;"
                    objCMd.CommandText = SQLstring
                    objCMd.Parameters.AddWithValue("@SettingName", cmdTemplate.Text)

                    ' A count of zero skips the DELETE. Each pass reuses the @SettingName
                    ' parameter still bound from the count query, and the first pass already
                    ' removes every row with that name.
                    l_cnt = CType(objCMd.ExecuteScalar, Integer)

                    For i As Integer = 0 To l_cnt - 1

                        SQLstring = "DELETE FROM EmpSecurityTemplate WHERE SettingName=?;"
                        objCMd.CommandText = SQLstring  'Deleted by Template
                        objCMd.ExecuteNonQuery()
                    Next

                    Dim DefSetting As String = String.Empty
                    Dim NPersonSettings As String = String.Empty
                    Dim OPersonSettings As String = ""
                    SQLstring = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
                    objCMd.CommandText = SQLstring
                    objCMd.Parameters.Clear()
                    objCMd.Parameters.AddWithValue("@EmployeeID", l_user)
                    ' Appending "" turns a DBNull or missing result into empty text before CStr.
                    OPersonSettings = CStr(objCMd.ExecuteScalar & "")
                    If OPersonSettings.Trim = "" Then
                        ' When the employee has no ModuleID 0 value, the prefix is built from
                        ' DoEncrypt of the user id followed by "|".
                        OPersonSettings = DoEncrypt(l_user) & "|"
                    Else

                        Dim slip() As String = Split(OPersonSettings, "|")
                        ' Keeps only the text before the first "|", so "abc|x|y" becomes "abc|".
                        OPersonSettings = slip(0) & "|"
                    End If

                    SQLstring = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName='" & l_NPerson & "';"
                    objAdp = New OleDbDataAdapter(SQLstring, CType(Session.Item("cnGlobal"), OleDbConnection))

                    objAdp.Fill(objDt)
                    For i As Integer = 0 To objDt.Rows.Count - 1
                        ' With Option Strict Off, the ModuleID value is compared to "0" with a
                        ' conversion at run time.
                        If objDt.Rows(i).Item(0) = "0" Then

                            l_Str = CStr(objDt.Rows(i).Item(1) & "")

                            ' Takes the Default value after its first "|"; with the prefix "abc|"
                            ' and a Default value of "t|z", the result is "abc|z".
                            l_Str = l_Str.Substring(l_Str.IndexOf("|") + 1)
                            NPersonSettings = OPersonSettings & l_Str & ""

                        Else
                            NPersonSettings = CStr(objDt.Rows(i).Item(1) & "")
                        End If
                        SQLstring = String.Empty
                        ' Only updates rows that already exist for l_user. A module in Default
                        ' with no SecurityTable row for the employee gains no row here.
                        SQLstring = "UPDATE SecurityTable SET Settings='" & Replace(NPersonSettings, "'", "''") & "' WHERE ModuleID=" & objDt.Rows(i).Item(0) & "  AND EmployeeID='" & Replace(l_user, "'", "''") & "';"

                        ControlHoursChecker.gf_ExecuteQuery(CType(Session.Item("cnGlobal"), OleDbConnection), SQLstring)
                    Next
                    SQLstring = String.Empty
                    ' This changes every employee assigned the deleted template, not just l_user.
                    SQLstring = "UPDATE Employee SET EmpNSS=? WHERE  EmpNSS=?;"
                    objCMd.CommandText = SQLstring
                    objCMd.Parameters.Clear()
                    objCMd.Parameters.AddWithValue("@NewEmpNSS", l_NPerson)
                    objCMd.Parameters.AddWithValue("@OldEmpNSS", cmdTemplate.Text)
                    objCMd.ExecuteNonQuery()

                Catch ex As Exception
                    Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "Delete Error", "<script language=Javascript> alert('Unable to delete the Security Template.'); </script>")
                Finally
                    objAdp = Nothing
                    objDt.Dispose()
                    objDt = Nothing
                    objCMd.Dispose()
                    objCMd = Nothing
                End Try
        End Select
    End Sub
    Protected Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnClose.Click

    End Sub

    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click

    End Sub
    ''' <summary>
    ''' Binds cmdTemplate to the distinct template names with "Custom" inserted first, then selects
    ''' the current assignment: "Full Access" for the supervisor, otherwise Employee.EmpNSS for
    ''' l_user. Both provider branches use the same query.
    ''' </summary>
    Public Sub fp_PopulateNSSCombo()
        Dim l_SQLstring As String = ""

        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                l_SQLstring = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate "
            Else
                l_SQLstring = "SELECT DISTINCT SettingName as myText FROM EmpSecurityTemplate "
            End If

            Dim lo_dt As DataTable
            lo_dt = fp_GetDataTable(l_SQLstring)
            Dim l_row_item As DataRow

            l_row_item = lo_dt.NewRow()
            l_row_item(0) = "Custom"
            ' Inserting at index 0 places "Custom" at the top of the list.
            lo_dt.Rows.InsertAt(l_row_item, 0)

            cmdTemplate.DataSource = lo_dt
            cmdTemplate.DataTextField = "myText"
            cmdTemplate.DataValueField = "myText"
            cmdTemplate.DataBind()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(NamedSecuritySettingsPage), "Combo Error", "<script language=Javascript> alert('Unable to load the Security Templates.'); </script>")
        End Try

        Try
            ' If the stored name is not in the list, setting SelectedValue throws and the empty
            ' Catch leaves the default selection; a DBNull EmpNSS skips the selection.
            If l_user.ToUpper.Trim = "SUPERVISOR" Then
                cmdTemplate.SelectedValue = "Full Access"
            Else
                l_SQLstring = "SELECT EmpNSS FROM Employee WHERE EmployeeID=?"
                Dim objCmd As New OleDbCommand(l_SQLstring, CType(Session.Item("cnGlobal"), OleDbConnection))
                objCmd.Parameters.AddWithValue("@EmployeeID", l_user.Trim())
                Dim SetTemp As String = String.Empty
                If Not IsDBNull(objCmd.ExecuteScalar()) Then
                    SetTemp = CStr(objCmd.ExecuteScalar())
                    cmdTemplate.SelectedValue = SetTemp
                End If
                objCmd.Dispose()
                objCmd = Nothing
            End If
        Catch ex As Exception

        End Try

    End Sub
#Region " Add Control Attributes "
    '------------------------------------------------------------------------
    ' ADD CONTROL ATTRIBUTES
    '------------------------------------------------------------------------
    Public Sub AddControlAttributes()

    End Sub
#End Region

    ''' <summary>
    ''' The Delete link and the Delete button both route to fp_deleteSecTempl.
    ''' </summary>
    Protected Sub lnkDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkDel.Click
        fp_deleteSecTempl()

    End Sub

    Protected Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnDel.Click
        fp_deleteSecTempl()
    End Sub

    ''' <summary>
    ''' The Load image button and the Load link both route to fp_LoadTemp.
    ''' </summary>
    Protected Sub cmbLoad_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbLoad.Click
        fp_LoadTemp()

    End Sub

    Protected Sub lnkLoad_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkLoad.Click
        fp_LoadTemp()

    End Sub

    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click

    End Sub
End Class
End Namespace
