Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class EmployeeClone
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Dim dr As OleDbDataReader
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label


#Region " Web Form Designer Generated Code "

    '  This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '   CODEGEN: This method call is required by the Web Form Designer
        '   Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included. It stops expired sessions, prepares the clone
    ''' source only on the first load, and then reapplies the permission lock each time.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The session must hold its own SessionID under "ID". If it does not, the expiry message
        ' is written and Response.End stops the request, so none of the code below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' On postback the text box keeps its posted value, so the list is not rebuilt and the
        ' prefill is not repeated.
        If Not (Page.IsPostBack) Then


            ' The employee list is cached in Session("EmpCloneData") rather than bound to a
            ' control here.
            fp_PopulateCloneCombo()

            If Session("txtEmpID") <> "" Then

                ' Prefills the source box with Session("txtEmpID") only if that trimmed ID still
                ' matches a row. Any error inside the Try is swallowed and leaves the box as it
                ' was.
                Dim cmd As New OleDbCommand("SELECT Count(*) FROM Employee WHERE EmployeeID=?", Session("cnGlobal"))

                Try
                    cmd.Parameters.AddWithValue("?", Trim(Session("txtEmpID")))

                    ' For example, a count of 1 copies the session ID into the box, and a count of
                    ' 0 clears the box.
                    If cmd.ExecuteScalar > 0 Then
                        txtEmpClone.Text = Session("txtEmpID")
                    Else
                        txtEmpClone.Text = ""
                    End If

                Catch ex As Exception
                    'do nothing
                Finally
                    cmd.Dispose()
                    cmd = Nothing
                End Try
            End If

        End If

        txtCloneID.Focus()

        ' Users without the read/update/delete-all right may only clone their own record. The
        ' source box is fixed to their user ID, overriding any prefill above, and the list picker
        ' is disabled.
        If Session("AllowReadUpdateDeleteAll_Emp") = False Then
            txtEmpClone.Text = Session("gs_UserID")
            txtEmpClone.Enabled = False
            imgList.Enabled = False
        End If
        Call control_Attributes()

    End Sub

    ''' <summary>
    ''' Builds a display column "ID" as EmployeeID, last name and first name joined by " |. ". Rows
    ''' whose IsSub is -1 are left out.
    ''' </summary>
    Private Sub fp_PopulateCloneCombo()

        Dim ls_Sql As String

        ' The SQL branch wraps the names in coalesce because "+" concatenation turns the whole
        ' value NULL when a name is NULL. The other branch uses the "&" operator instead.
        If UCase(Session("gs_DataProvider")) = "SQL" Then
            ls_Sql = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
        Else
            ls_Sql = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End If

        ls_Sql = ls_Sql & " FROM Employee WHERE IsSub <>-1  "

        Session("EmpCloneData") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_Sql, 0, 10, Session("MaximumRecords"), True)

    End Sub

    ''' <summary>
    ''' The image button, lnkSave_Click and lnkSave_Click1 all run the same clone routine. Only this
    ''' handler and lnkSave_Click1 carry a Handles clause.
    ''' </summary>
    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        Call fp_CreateClone()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Call fp_CreateClone()
    End Sub


    ''' <summary>
    ''' Compares the trimmed ID against Employee. A match registers an alert and returns True.
    ''' Errors are rethrown, so fp_CreateClone's catch shows its "record not available" alert for
    ''' them too.
    ''' </summary>
    Private Function ff_IsDuplicateEmpID(ByVal NewEmpID As String) As Boolean

        Dim lscmd As OleDbCommand

        lscmd = New OleDbCommand("SELECT Count(*) FROM Employee WHERE EmployeeID=?", Session("cnGlobal"))

        Try
            lscmd.Parameters.AddWithValue("?", Trim(NewEmpID))

            If lscmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Employee ID. Employee ID must be a unique value.'); </script>")
                Return True


            Else
                Return False
            End If

        Catch ex As Exception
            Throw
        Finally
            lscmd.Dispose()
            lscmd = Nothing
        End Try

    End Function


    ''' <summary>
    ''' Checks run in a fixed order: ID format, then duplicates, then add permission. The source row
    ''' is then copied under the new ID, followed by the group-table update and the security rows.
    ''' Because Exit Sub inside Try still runs Finally, txtCloneID is cleared on every path,
    ''' including failed validation.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim ID As String
        Dim StrSelect As String

        Try
            ' Rejects an apostrophe, a period or a blank value. For example, "A.B" or "   "
            ' triggers the alert.
            If InStr(txtCloneID.Text, "'") > 0 Or InStr(txtCloneID.Text, ".") > 0 Or txtCloneID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language=Javascript> alert('Status: Please enter valid EmployeeID.') </script>")
                Exit Sub
            End If

            If ff_IsDuplicateEmpID(txtCloneID.Text.Trim) Then
                Exit Sub
            End If

            ' Permission is checked after the duplicate test, so a user without add rights still
            ' sees the duplicate alert first.
            If Session("AllowAddNew_Emp") = False Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language=Javascript> alert('You dont have security permission to Add New Employee.') </script>")
                Exit Sub
            End If

            ID = txtEmpClone.Text

            ' OleDbCommandBuilder derives the INSERT that da.Update uses from this single-table
            ' SELECT of the source row.
            StrSelect = "SELECT Employee.* FROM Employee WHERE EmployeeID=?;"

            Dim da As New OleDbDataAdapter(StrSelect, CType(Session("cnGlobal"), OleDbConnection))
            da.SelectCommand.Parameters.AddWithValue("?", ID & "")
            Dim dt As New DataTable
            Dim bldr As New OleDbCommandBuilder(da)
            da.Fill(dt)

            Dim cloneRow As DataRow
            cloneRow = dt.NewRow
            ' If the source ID matches no row, Rows(0) throws and the catch shows the "not
            ' available" alert. Otherwise every column is copied, then EmployeeID is replaced and
            ' BQUser is forced to False.
            cloneRow.ItemArray = dt.Rows(0).ItemArray
            cloneRow("EmployeeID") = txtCloneID.Text
            cloneRow("BQUser") = False
            dt.Rows.Add(cloneRow)
            ' Only the newly added row is inserted. The filled source row is unchanged, so Update
            ' does not touch it.
            da.Update(dt)

            da.Dispose()
            da = Nothing
            dt = Nothing
            bldr.Dispose()
            bldr = Nothing
            cloneRow = Nothing


            ' These steps run after the employee row is already saved. A failure here reaches the
            ' same catch and alert, but the inserted row remains.
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text.Trim, "Employee", Session("gs_DataProvider"), "")
            Call fp_SecuritySave(True, txtCloneID.Text)

            ' Closes the popup and asks the opener to refresh, if it can. The new ID is left in
            ' Session("NewECloneID").
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewECloneID") = txtCloneID.Text.Trim

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(EmployeeClone), "Alert Message", "<script language=Javascript> alert('Status: Record used for Cloning is not available in the  Database. It may be deleted by another user.') </script>")
        Finally
            txtCloneID.Text = ""
            StrSelect = Nothing
            ID = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' On key up, the source box is emptied if it contains "[", then GetItemsEmpClone runs. Browser
    ''' autocomplete is turned off, and leaving the box hides lstMatch.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        txtEmpClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsEmpClone(this,event)")
        txtEmpClone.Attributes.Add("autocomplete", "off")
        txtEmpClone.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpClone')")
    End Sub

    Protected Sub lnkSave_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        Call fp_CreateClone()
    End Sub

    ''' <summary>
    ''' Wires the client-side handlers on every request. The second onblur assignment for txtCloneID
    ''' replaces the first, so blur runs both CleanString and gf_HideListBox.
    ''' </summary>
    Sub control_Attributes()
        ' Opens the list form with reqtextbxName=txtEmpClone, so the chosen employee is returned
        ' into the source box.
        imgList.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=0&CRul=True&reqtextbxName=txtEmpClone&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
        txtCloneID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtCloneID.Attributes.Add("onblur", "javascript:CleanString(this);gf_HideListBox('lstMatch',this.id,'EmployeeClone.aspx',' |. ')")

        'Adding Control Attributes from the javascript file
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")

        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
    End Sub

    ''' <summary>
    ''' Writes default settings for module IDs 0 through 46, which is 47 rows, for the given
    ''' employee. The first failure throws with the returned message, and the modules written before
    ''' it stay saved.
    ''' </summary>
    Private Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)

        Dim strSecuritySettings As String = String.Empty
        Dim strMsg As String = String.Empty
        Dim IntModuleID As Integer

        For IntModuleID = 0 To 46
            strSecuritySettings = gf_getDefaultSecuritySettings(DoEncrypt(ls_EmpID), "H", IntModuleID)
            If ff_setSecuritySettings(IntModuleID, ls_EmpID, strSecuritySettings, strMsg) <> 0 Then Throw New Exception(strMsg)
        Next

    End Sub

    ''' <summary>
    ''' Inserts or updates one SecurityTable row for a module and employee. It returns 0 on success,
    ''' or 1 with the message and stack trace in strErrMsg. A trailing "|" is ensured, for example
    ''' "1|0" becomes "1|0|".
    ''' </summary>
    Public Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        Dim query As String
        Dim query2 As String
        Dim query3 As String
        Dim cmd As OleDbCommand
        Dim exists As OleDbDataReader

        If Not strSettings.EndsWith("|") Then strSettings = strSettings + "|"
        query = "Select * from SecurityTable where ModuleID="
        query = query & moduleID
        query = query & " and EmployeeId=?"
        query2 = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values("
        query2 = query2 & moduleID & ",?,?)"
        query3 = "Update SecurityTable set Settings=? where EmployeeId=? and ModuleID="
        query3 = query3 & moduleID & ""

        Try
            cmd = New OleDbCommand(query, Session("cnGlobal"))
            cmd.Parameters.AddWithValue("?", EmpId & "")
            exists = cmd.ExecuteReader()

            ' The reader is closed before the same command is reused, because the connection
            ' cannot run another command while a reader is open on it.
            If exists.Read Then
                exists.Close()
                cmd.CommandText = query3
                cmd.Parameters.Clear()
                ' OleDb parameters are positional, so they are added in the order the "?" marks
                ' appear: Settings first, then EmployeeId.
                cmd.Parameters.AddWithValue("?", strSettings)
                cmd.Parameters.AddWithValue("?", EmpId & "")
                Try
                    cmd.ExecuteNonQuery()
                    ff_setSecuritySettings = 0
                Catch ex As Exception
                    ff_setSecuritySettings = 1
                    strErrMsg = ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine
                End Try
            Else
                exists.Close()
                cmd.CommandText = query2
                cmd.Parameters.Clear()
                ' Here the INSERT column order puts EmployeeID before Settings, so the parameter
                ' order is reversed compared with the update.
                cmd.Parameters.AddWithValue("?", EmpId & "")
                cmd.Parameters.AddWithValue("?", strSettings)
                Try
                    cmd.ExecuteNonQuery()
                    ff_setSecuritySettings = 0
                Catch ex As Exception
                    ff_setSecuritySettings = 1
                    strErrMsg = ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine
                End Try
            End If
            cmd = Nothing
        Catch ex As Exception
            strErrMsg = ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine
            Return 1
        Finally
            ' Closes the reader and disposes the command on paths where they are still set,
            ' including errors thrown before or during the read.
            If Not exists Is Nothing Then exists.Close()
            If Not cmd Is Nothing Then cmd.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Chooses how the clone's security is built from the source employee's EmpNSS. A missing value
    ''' or "Default" applies defaults. "Custom" copies the source's module 0 row. Any other value is
    ''' used as a template name in EmpSecurityTemplate.
    ''' </summary>
    Private Sub fp_SecuritySave(ByVal explicitlyUpdate As Boolean, ByVal EmpID As String)

        Dim StrSql As String = String.Empty
        Dim StrSecurityName As String = String.Empty

        ' The source ID comes from txtEmpClone, while the security rows are written for the new
        ' ID.
        StrSql = "SELECT EmpNSS FROM Employee WHERE EmployeeID = '" & Replace(txtEmpClone.Text, "'", "''") & "';"

        StrSecurityName = gf_ExecuteQueryScalar(StrSql, Session("cnGlobal"))

        If StrSecurityName <> "" Then
            Select Case StrSecurityName
                Case "Default", ""
                    Call fp_AssignSecurityDefaults(txtCloneID.Text.Trim)
                Case "Custom"
                    Dim strOldCustom As String = String.Empty
                    Dim strNewCustom As String = String.Empty
                    Try
                        strOldCustom = gf_GetSecuritySettings(0, txtEmpClone.Text, Session("cnGlobal"), False)
                        If strOldCustom.Trim <> "" Then
                            ' Keeps everything from the first "|" onward and prefixes DoEncrypt of
                            ' the new ID. For example, "X|1|0|" becomes DoEncrypt(newID) followed
                            ' by "|1|0|". If the source settings are blank, strNewCustom stays
                            ' empty and an empty Settings value is inserted.
                            strOldCustom = strOldCustom.Remove(0, strOldCustom.IndexOf("|"))
                            strNewCustom = DoEncrypt(txtCloneID.Text) + strOldCustom
                        End If
                        StrSql = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values(0,'" & Replace(txtCloneID.Text, "'", "''") & "','" & Replace(strNewCustom, "'", "''") & "')"
                        ' A return of -1 from gf_ExecuteQuery is treated as failure. Only module 0
                        ' is copied for custom security.
                        If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), StrSql) = -1 Then Throw New Exception("Security settings not saved")
                    Catch ex As Exception
                        Throw
                    End Try
                Case Else
                    Dim strSecuritySettings As String = String.Empty
                    Dim strMsg As String = String.Empty
                    Dim cmd As New OleDbCommand
                    Dim ls_NewEmpSS As String = ""
                    Dim dtable As New DataTable
                    Dim da As OleDbDataAdapter = Nothing
                    Try
                        ' Keeps the first segment of any module 0 settings already stored for the
                        ' new ID, for example "K|1|0" becomes "K|". With none stored, the prefix
                        ' is built from DoEncrypt(EmpID).
                        StrSql = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
                        cmd.CommandText = StrSql
                        cmd.CommandType = CommandType.Text
                        cmd.Connection = Session("cnGlobal")
                        cmd.Parameters.AddWithValue("?", EmpID & "")
                        ls_NewEmpSS = cmd.ExecuteScalar & ""

                        If ls_NewEmpSS.Trim = "" Then
                            ls_NewEmpSS = DoEncrypt(EmpID) & "|"
                        Else
                            Dim tstr() As String
                            tstr = Split(ls_NewEmpSS, "|")
                            ls_NewEmpSS = tstr(0) & "|"
                        End If

                        StrSql = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName=?;"

                        da = New OleDbDataAdapter(StrSql, CType(Session("cnGlobal"), OleDbConnection))
                        da.SelectCommand.Parameters.AddWithValue("?", StrSecurityName)
                        da.Fill(dtable)
                        ' For a template row with module 0, its first segment is swapped for the
                        ' prefix, so "T|1|1|" becomes "K|1|1|".
                        For i = 0 To dtable.Rows.Count - 1
                            If CType(dtable.Rows(i)(0), Int16) = 0 Then
                                Dim strModuleSecuritySettings As String = dtable.Rows(i)(1) & ""
                                strModuleSecuritySettings = strModuleSecuritySettings.Substring(strModuleSecuritySettings.IndexOf("|") + 1)
                                strSecuritySettings = ls_NewEmpSS & strModuleSecuritySettings & ""
                            Else
                                ' The test is on the row position, not the module ID. The second
                                ' fetched row gets "1|" appended when it is shorter than 24
                                ' characters, and every other row is copied unchanged.
                                If i = 1 Then
                                    strSecuritySettings = dtable.Rows(i)(1) & ""
                                    If strSecuritySettings.Length < 24 Then
                                        strSecuritySettings += "1|"
                                    End If
                                Else
                                    strSecuritySettings = dtable.Rows(i)(1) & ""
                                End If

                            End If
                            ' Each row is written under the module ID taken from the template. The
                            ' first failure throws, and the rows already written remain.
                            If ff_setSecuritySettings(dtable.Rows(i)(0), EmpID, strSecuritySettings, strMsg) <> 0 Then Throw New Exception(strMsg)
                        Next
                    Catch ex As Exception
                        Throw
                    Finally
                        If da IsNot Nothing Then da.Dispose()
                        da = Nothing
                        dtable.Dispose()
                        dtable = Nothing
                        cmd.Dispose()
                        cmd = Nothing
                    End Try
            End Select
        Else
            ' An empty or NULL EmpNSS falls back to the default settings for all 47 modules.
            Call fp_AssignSecurityDefaults(txtCloneID.Text.Trim)
        End If
    End Sub


End Class
End Namespace
