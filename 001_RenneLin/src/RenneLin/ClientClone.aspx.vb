Imports System.Web


Namespace RenneLin
Public Class ClientClone
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region


#Region " Page Load "

    ''' <summary>
    ''' Runs on every request. It stops with the session-expired message unless Session("ID")
    ''' matches the current session ID. The control setup in the first-load branch runs once, and
    ''' the attribute wiring runs on every request, postbacks included.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        'Check the Session Variable of the CurrentUser.Make Sure user is valid.
        If Session("ID") <> Session.SessionID Then
            ' Response.End stops the page here, so nothing below runs for an expired session.
            MaintainScrollPositionOnPostBack() = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        Page.Title = Session("Client_CustomLabel") & "&nbsp;Clone"
        If Page.IsPostBack = False Then
            ' The clone-ID box and both save controls are enabled only when the session grants
            ' add-new rights on clients.
            txtCloneID.Enabled = CBool(Session("AllowAddNew_Client"))
            cmbSave.Enabled = CBool(Session("AllowAddNew_Client"))
            lnkSave.Enabled = CBool(Session("AllowAddNew_Client"))
            'add mac settings in not post back condition.
            fp_MacSettings()
            'this needs to fill the jay json table
            fp_FillClientID()
            ' When the opener left a client ID in Session("cClientID"), it becomes the source for
            ' the clone. Any error while reading it is ignored.
            Try
                If Session("cClientID") <> "" Then
                    txtcClientID.Text = CStr(Session("cClientID"))
                End If
            Catch ex As Exception
            End Try


        End If
        txtCloneID.Focus()


        fp_ControlAttributes()
    End Sub

#End Region

#Region " Mac Browser Settings "
    ''' <summary>
    ''' Sets fixed inline widths on the two text boxes.
    ''' </summary>
    Private Sub fp_MacSettings()
        txtCloneID.Style.Add("width", "228")
        txtcClientID.Style.Add("width", "228")
    End Sub
#End Region

#Region " Control Attributes "

    ''' <summary>
    ''' Client-side handlers. Returning false from chkEmptyTxt or AlphaNumericOnly cancels the save
    ''' postback or the keystroke.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

        cmbSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientID')")
        lnkSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientID')")

        'add json calls
        txtcClientID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")
        ' Turns off the browser's own suggestion list on the type-ahead box.
        txtcClientID.Attributes.Add("autocomplete", "off")

        ' Leaving the box hides the 'lstMatch' list that GetItemsClient fills.
        txtcClientID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientID')")


        ' Opens the list window with the name of the box to fill (txtcClientID) and the session's
        ' SkipEmployeeControl flag.
        imgListCli.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=5&ReqObj=&CRul=True&reqtextbxName=txtcClientID&flts=False&SkipEmployeeControl=" & Session("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
    End Sub

#End Region

#Region " Client ID "
    ''' <summary>
    ''' Builds one text column per client, "ClientID |. Company |. LName |. FName", and stores the
    ''' table in Session("cClientTableAjax") for the type-ahead. Any error leaves the session entry
    ''' unset.
    ''' </summary>
    Private Sub fp_FillClientID()

        Dim lsSql As String
        Dim ldtClientId As DataTable

        Try
            ' The SQL branch wraps each name part in coalesce so a null part does not null the
            ' whole string. For example, C01 with company Acme, no last name and first name Jo
            ' gives "C01 |. Acme |.  |. Jo". The other branch joins with the & operator.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                lsSql = "SELECT  Client.ClientID + ' |. ' + coalesce(ClientCompany,'')  + ' |. ' + coalesce(ClientLName,'')  + ' |. ' + coalesce(ClientFName,'') as ID "
            Else
                lsSql = "SELECT  Client.ClientID & ' |. ' & ClientCompany  & ' |. ' & ClientLName  & ' |. ' & ClientFName as ID "
            End If
            lsSql = lsSql & " FROM CLIENT "

            ' Unless employee control is skipped, security is off, or the user is SUPERVISOR, only
            ' clients owning a project linked to this user through EmployeeControl rows with
            ' ControlType 1 are listed. Quotes in the user ID are doubled inside the literal.
            If Session("giClient_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                lsSql = lsSql & " INNER JOIN (SELECT DISTINCT Project.CLIENTID FROM Project INNER JOIN "
                lsSql = lsSql & "(SELECT ControlID FROM EmployeeControl WHERE ControlType =1 AND "
                lsSql += "EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC2 "
                lsSql = lsSql & "ON Project.ProjectID = EC2.ControlID) EC "
                lsSql = lsSql & "ON Client.ClientID = EC.ClientID "
            End If

            lsSql = lsSql & " ORDER BY Client.ClientID;"
            ' Passes the session's MaximumRecords value and the global connection to
            ' gf_GetDataTable.
            ldtClientId = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), lsSql, 1, 10, CInt(Session.Item("MaximumRecords")), True)
            'this will be filled as a clientdatatable object
            Session("cClientTableAjax") = ldtClientId
        Catch

        Finally


        End Try
    End Sub
#End Region

#Region " Clone - Create Record "

    ''' <summary>
    ''' Rejects an empty clone ID or one containing an apostrophe or a period, then rejects
    ''' duplicates. Next it loads the source client by txtcClientID and copies every column into a
    ''' new row. ClientID and LastUpdated are replaced, and only that row is inserted.
    ''' </summary>
    Private Sub fp_CreateClone()
        Dim lsSqlString As String = String.Empty
        Try
            If (InStr(txtCloneID.Text, "'") > 0 Or InStr(txtCloneID.Text, ".") > 0 Or txtCloneID.Text.Trim = "") Then
                txtCloneID.Focus()
                Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> alert('Please enter valid ClientID.');</script>")
                Exit Sub
            ElseIf ff_IsDuplicateClientID(txtCloneID.Text.Trim()) Then
                txtCloneID.Focus()
                Exit Sub
            Else
                lsSqlString = "SELECT Client.* FROM Client" & _
                        " WHERE ClientID=?;"

                Dim lcClientCommand As New OleDb.OleDbDataAdapter(lsSqlString, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                lcClientCommand.SelectCommand.Parameters.AddWithValue("@ClientID", txtcClientID.Text.Trim)
                Dim ldtClientTable As New DataTable
                ' The command builder supplies the INSERT command that Update needs for the added
                ' row.
                Dim lcCB As New OleDb.OleDbCommandBuilder(lcClientCommand)

                lcClientCommand.Fill(ldtClientTable)
                Dim dtrow As DataRow


                dtrow = ldtClientTable.NewRow
                ' Rows(0) raises IndexOutOfRangeException when the source client no longer exists,
                ' which the first Catch reports.
                dtrow.ItemArray = ldtClientTable.Rows(0).ItemArray
                dtrow.Item("ClientID") = txtCloneID.Text.Trim

                ' LastUpdated is stored as universal time, not local server time.
                dtrow.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

                ldtClientTable.Rows.Add(dtrow)


                ' Only the new row is in the Added state, so Update inserts it and leaves the
                ' loaded source row untouched.
                lcClientCommand.Update(ldtClientTable)
                ldtClientTable = Nothing

                ' Closes the popup and asks the opener to refresh. If the opener has no
                ' RefreshOpener, the error is swallowed.
                Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
                Session("NewCCloneID") = txtCloneID.Text.Trim
                ' Group tables are updated for the new ID only after the insert succeeded.
                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDb.OleDbConnection), txtCloneID.Text.Trim, "Client", Session("gs_DataProvider"), "")
            End If
        Catch ex As IndexOutOfRangeException
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> alert('Status: Record used for Cloning is not available in the BillQuick Database. It may be deleted by another user.') </script>")
        Catch ex As Exception
            ' The exception text is JavaScript-encoded so quotes in it do not break the alert
            ' script.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> alert('Status: Unable to create the clone record. " & HttpUtility.JavaScriptStringEncode(ex.Message) & "') </script>")
        Finally
            ' Runs on every path, including the early validation exits, so the clone ID must be
            ' typed again after any attempt.
            txtCloneID.Text = ""
        End Try
    End Sub

    'find out if ClientID is already present 
    Private Function ff_IsDuplicateClientID(ByVal NewClientID As String) As Boolean
        ' Counts existing rows with the trimmed ID. On a match it registers the duplicate alert
        ' and returns True, otherwise it returns the default False. Errors are rethrown to
        ' fp_CreateClone's generic Catch.
        Dim lcCommand As New OleDb.OleDbCommand("SELECT Count(*) FROM Client WHERE ClientID=?", CType(Session("cnGlobal"), OleDb.OleDbConnection))
        lcCommand.Parameters.AddWithValue("@ClientID", Trim(NewClientID))

        Try
            If lcCommand.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ClientClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("Client_CustomLabel") & " ID." & Session("Client_CustomLabel") & " ID must be a unique value.'); </script>")
                Return True
            End If
        Catch ex As Exception
            Throw
        Finally
            lcCommand.Dispose()
        End Try
    End Function

    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub
    ''' <summary>
    ''' The link only clones when a source client ID is present. The image button relies on
    ''' fp_CreateClone alone.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If txtcClientID.Text.Trim <> "" Then
            fp_CreateClone()
        End If
    End Sub

#End Region

    Protected Sub cmbCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbCancel.Click
        ' Drops the cached lookup table so it does not stay in session after the window closes.
        Session.Remove("cClientTableAjax")
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Session.Remove("cClientTableAjax")
    End Sub

    ''' <summary>
    ''' Clears the lookup table and writes a script that closes the window.
    ''' </summary>
    Protected Sub RemoveAjaxTable()
        Session.Remove("cClientTableAjax")
        Response.Write("<script>window.close();</script>")
    End Sub

End Class
End Namespace
