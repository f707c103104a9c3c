Imports System.Data.OleDb

Namespace RenneLin
Partial Public Class ClientContactClone
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs only on the first request, from Page_Load, and gives the new-ID box and the
    ''' source-contact box the same fixed width.
    ''' </summary>
    Private Sub fp_MacSettings()

        txtCloneID.Style.Add("width", "228")
        txtcClientConID.Style.Add("width", "228")

    End Sub
    ''' <summary>
    ''' Called at the end of every Page_Load, postbacks included, so these client-side handlers are
    ''' attached again on each response.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
        ' A return value from an onclick handler decides the postback: when chkEmptyTxt returns
        ' false the Save click never reaches cmbSave_Click or lnkSave_Click.
        cmbSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientConID')")
        lnkSave.Attributes.Add("onclick", "javascript:return chkEmptyTxt('txtcClientConID')")

        ' Any text containing '[' is wiped before GetItemsClient runs on the keystroke.
        txtcClientConID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")
        txtcClientConID.Attributes.Add("autocomplete", "off")
        txtcClientConID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientConID')")

        ' The list window gets the target box name txtcClientConID in its query string.
        imgListCli.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=12&ReqObj=&CRul=True&reqtextbxName=txtcClientConID&flts=False','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

    End Sub

    ''' <summary>
    ''' Builds one ID column per contact, joining CliConID, company, last name and first name with '
    ''' |. ', for example "C01 |. X |. Y |. Z", and stores the table in the session key that both
    ''' Cancel handlers remove.
    ''' </summary>
    Private Sub fp_FillClientConID()
        Dim ls_SQL As String
        Dim lo_DB As DataTable

        Try
            ' Only the SQL branch wraps the parts in coalesce, so a null company or name becomes
            ' an empty piece there.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ls_SQL = "SELECT  CliConID + ' |. ' + coalesce(CliConCompany,'')  + ' |. ' + coalesce(CliConLName,'')  + ' |. ' + coalesce(CliConFName,'') as ID "
            Else
                ls_SQL = "SELECT  CliConID & ' |. ' & CliConCompany  & ' |. ' & CliConLName  & ' |. ' & CliConFName as ID "
            End If

            ls_SQL &= " FROM ClientContact ORDER BY CliConID;"

            ' If this call throws, the session entry below is left as it was.
            lo_DB = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SQL, 1, 10, Session("MaximumRecords"), True)

            Session("cClientConTableAjax") = lo_DB

        Catch Ex As Exception

        Finally

        End Try
    End Sub
    Private Sub fp_CreateClone()
        Dim ls_SQL As String = String.Empty

        Try
            ' A new ID is rejected when it is blank after trimming or contains an apostrophe or a
            ' period, so "A.1" goes no further; Exit Sub still runs the Finally block, which
            ' clears the box.
            If InStr(txtCloneID.Text, "'") > 0 Or InStr(txtCloneID.Text, ".") > 0 Or txtCloneID.Text.Trim = "" Then
                txtCloneID.Focus()
                Exit Sub
            End If

            ' Uses the trimmed ID; on a duplicate the helper has already queued the alert.
            If ff_IsDuplicateClientConID(txtCloneID.Text.Trim) Then
                txtCloneID.Focus()
                Exit Sub
            End If

            ls_SQL = "SELECT ClientContact.* " & _
                "FROM ClientContact " & _
                "WHERE CliConID=?;"

            Dim adapter = New OleDbDataAdapter(ls_SQL, CType(Session("cnGlobal"), OleDbConnection))
            adapter.SelectCommand.Parameters.AddWithValue("?", txtcClientConID.Text.Trim)
            Dim pk_table = New DataTable
            ' The builder derives the INSERT that adapter.Update needs from this single-table
            ' SELECT.
            Dim pk_builder = New OleDbCommandBuilder(adapter)
            Dim pk_row As DataRow

            adapter.Fill(pk_table)
            pk_row = pk_table.NewRow()
            ' Copies every column of the first fetched row; if the source ID matches no row,
            ' Rows(0) throws and the Catch shows the failure alert.
            pk_row.ItemArray = pk_table.Rows(0).ItemArray
            ' The copy keeps the source's other values but takes the session's client, the new ID,
            ' a CliConMain of 0 and a UTC timestamp.
            pk_row.Item("ClientID") = Session("mClientID")
            pk_row.Item("CliConID") = txtCloneID.Text.Trim
            pk_row.Item("CliConMain") = 0
            pk_row.Item("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            pk_table.Rows.Add(pk_row)
            ' The new row is in the Added state, so Update sends it as an insert.
            adapter.Update(pk_table)

            pk_table = Nothing

            ' Closes the popup and asks the opener to refresh, closing anyway if the opener has no
            ' RefreshOpener.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientContactClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

            ' Reached only after the insert succeeded.
            Session("NewCCloneConID") = txtCloneID.Text.Trim
        Catch Ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ClientContactClone), "Alert Message", "<script language=Javascript> alert('Status: Clone not successfull!. ') </script>")
        Finally
            ' Runs on success, failure and the early exits alike, so the new-ID box is always
            ' emptied.
            txtCloneID.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Counts rows already using the trimmed ID and returns True when the count is above zero.
    ''' </summary>
    Private Function ff_IsDuplicateClientConID(ByVal NewCliConID As String) As Boolean
        Dim cmdDuplicate As OleDbCommand

        cmdDuplicate = New OleDbCommand("SELECT Count(*) FROM ClientContact WHERE CliConID=?", Session("cnGlobal"))
        cmdDuplicate.Parameters.AddWithValue("?", Trim(NewCliConID))
        Try
            If cmdDuplicate.ExecuteScalar() > 0 Then
                Me.Page.ClientScript.RegisterStartupScript(GetType(ClientContactClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("ClientCon_CustomLabel") & " ID." & Session("ClientCon_CustomLabel") & " ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch Excep As Exception
            ' Rethrown errors land in fp_CreateClone's Catch, which shows the failure alert.
            Throw

        Finally
            cmdDuplicate.Dispose()
        End Try
    End Function

    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub

    Protected Sub cmbCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbCancel.Click
        ' Only clears the session table; closing the window is done by the client-side onclick.
        Session.Remove("cClientConTableAjax")
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        Session.Remove("cClientConTableAjax")
    End Sub

    ''' <summary>
    ''' Clears the same session table and writes a script that closes the window.
    ''' </summary>
    Protected Sub RemoveAjaxTable()
        Session.Remove("cClientConTableAjax")
        Response.Write("<script>window.close();</script>")
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' When the stored ID does not match the current session ID, the expiry message is written
        ' and the response ends before anything else runs.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        ' Falls back to "Client Contact" when no label is stored; appending "" turns a stored
        ' value into a string.
        Session("ClientCon_CustomLabel") = IIf(IsNothing(Session("ClientCon_CustomLabel")), "Client Contact", Session("ClientCon_CustomLabel") & "")
        Page.Title = Session("ClientCon_CustomLabel")

        If Not Page.IsPostBack Then
            ' The three controls follow the session add-new permission, set only on the first
            ' request.
            txtCloneID.Enabled = Session("AllowAddNew_ClientCon")
            cmbSave.Enabled = Session("AllowAddNew_ClientCon")
            lnkSave.Enabled = Session("AllowAddNew_ClientCon")

            fp_MacSettings()
            fp_FillClientConID()
            Try
                ' Preselects the contact to clone from the session; the Try absorbs a failed
                ' comparison.
                If Session("CliConID") <> "" Then
                    txtcClientConID.Text = Session("CliConID")
                End If
            Catch Ex As Exception

            End Try
        End If

        txtCloneID.Focus()
        fp_ControlAttributes()
    End Sub

End Class
End Namespace
