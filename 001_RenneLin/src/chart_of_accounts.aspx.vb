Imports System.Data.OleDb
Imports System.Web.UI.WebControls
Imports ControlHoursChecker

Partial Public Class ChartOfAccounts_ChartOfAccounts
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Page-level DataSet that holds the "AccountTypes" and "SubAccount" tables for the two
    ''' drop-downs. A new page object is built for each request, so these tables live for one
    ''' request only. Fill adds to an existing table, which is why every refill clears the table
    ''' first.
    ''' </summary>
    Dim dsAccList As DataSet = New DataSet()
    ''' <summary>
    ''' Timestamp literal built in fp_update. It already carries its provider-specific delimiters
    ''' and is pasted directly into the UPDATE statements.
    ''' </summary>
    Dim strLastUpdated As String = ""

    ''' <summary>
    ''' On the first GET, the steps run in a fixed order: check the session, check the menu
    ''' permission, load the per-action rights into Session, apply them to the buttons, reset the
    ''' form to a new account, build the tree, then attach client handlers. The last four lines run
    ''' on every request, postbacks included.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then
            ' A stored session ID that differs from the current one stops the request here.
            ' Response.End ends execution, so nothing later in the page runs.
            If Session("ID") <> Session.SessionID Then
                Response.Write(gs_SessionExpireMessage) : Response.End()
            End If

            If Session("MainSecurity_CHARTOFACCOUNTS") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' The rights must be written to Session before fp_ImplementSecurities reads them, and
            ' before fp_NewAccount uses giCOA_AllowAddNew to enable Save.
            fp_getUserSecurityChartOfAccounts(Session("gs_UserID"))
            fp_ImplementSecurities()
            fp_NewAccount()
            PopulateRootLevel()
            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)
            FP_ControlAttributesCOA()
        End If
        txtDecPlaces.Value = CStr(Session("No_Decimals"))
        gp_AddGlobalClientVar(Page)
        ' Web control attributes persist across postbacks. Clearing the update confirm here,
        ' before event handlers run, means DDAcctype_SelectedIndexChanged can re-add it only for
        ' the response in which the account type changed under an account that has children.
        cmdUpdate.Attributes.Remove("onclick")
        lnkUpdate.Attributes.Remove("onclick")
    End Sub
    ''' <summary>
    ''' Starts with every right granted, then parses a pipe-delimited flag string by reading every
    ''' second character. For example, "1|0|1|1|0" yields flags 1,0,1,1,0, which with security on
    ''' revokes Update and Print. The first five slots map to Read, Update, New, Delete and Print.
    ''' </summary>
    Private Function fp_getUserSecurityChartOfAccounts(ByVal UID As String) As Boolean
        ' The bound 5 gives six slots, 0 to 5. Each is preset to 1 (granted) so that missing
        ' fields never revoke a right.
        Dim ArrUserSecurities(5) As Byte

        Session("giCOA_AllowRead") = True
        Session("giCOA_AllowUpdate") = True
        Session("giCOA_AllowAddNew") = True
        Session("giCOA_AllowDelete") = True
        Session("giCOA_AllowPrint") = True

        Dim i As Short = 0
        For i = 0 To 5
            ArrUserSecurities(i) = "1"
        Next i
        Dim ssecurity As String = gf_GetSecuritySettings(MENU_OPTION.CHARTOFACCOUNTS, Session("gs_UserID"), Session("cnGlobal"), True)

        ' Empty fields are filled with 1. Replace does not rescan its own output, so one pass
        ' turns "1|||0" into "1|1||0". The second pass completes it as "1|1|1|0". The third
        ' handles longer runs of empty fields.
        ssecurity = ssecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Dim start As Integer = 0
        Dim ii As Short
        ' Step 2 assumes single-character flags separated by single delimiters. The second counter
        ' ii starts at 0 and fills the array in order.
        For i = start To Len(Trim(ssecurity)) - 1 Step 2
            ' The Try blocks swallow the index error once more than six fields appear, so extra
            ' fields are ignored. A character that cannot convert to Byte leaves the slot at the
            ' preset 1.
            Try : ArrUserSecurities(ii) = "1" : Catch : End Try

            Try : ArrUserSecurities(ii) = ssecurity.Substring(i, 1) : Catch : End Try
            ii += 1
        Next i

        ' Rights are revoked only when the global security switch is on. Otherwise all stay True
        ' from the defaults above.
        If (Session("gb_SecurityOn") = True) Then
            If ArrUserSecurities(0) = 0 Then 'Open/Selections
                Session("giCOA_AllowRead") = False
            End If
            If ArrUserSecurities(1) = 0 Then 'Update
                Session("giCOA_AllowUpdate") = False
            End If
            If ArrUserSecurities(2) = 0 Then 'New
                Session("giCOA_AllowAddNew") = False
            End If
            If ArrUserSecurities(3) = 0 Then 'Delete
                Session("giCOA_AllowDelete") = False
            End If
            If ArrUserSecurities(4) = 0 Then 'Print
                Session("giCOA_AllowPrint") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' A denied Read right ends the response. Each other denied right disables both the image
    ''' button and the link version of that action. Save is governed by the AddNew right.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If (Session("giCOA_AllowRead") = False) Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If (Session("giCOA_AllowUpdate") = False) Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
        If (Session("giCOA_AllowDelete") = False) Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If
        If (Session("giCOA_AllowAddNew") = False) Then
            cmdNew.Enabled = False
            LnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If
        If (Session("giCOA_AllowPrint") = False) Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Attaches client-side handlers: a date re-check when any of the three date combos changes,
    ''' numeric-only and alphanumeric-only key filtering, a 95-character limit on the description
    ''' both while typing and on leaving the field, and the help page link.
    ''' </summary>
    Public Sub FP_ControlAttributesCOA()
        cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        txtaccBlnc.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtaccBlnc.Attributes.Add("onblur", "javascript:RatesEdited('txtaccBlnc');")
        txtaccBlnc.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtaccname.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtaccno.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtaccDescrpsn.Attributes.Add("onkeyup", "javascript:textLimit(this, 95)")
        txtaccDescrpsn.Attributes.Add("onblur", "javascript:textLimit(this, 95)")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/accounting/chart_of_accounts.htm',false);")
        LnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/chart_of_accounts.htm',false);")
    End Sub

#Region "TREE STARTS"
    ''' <summary>
    ''' Binds the account types to DDAcctype. It then binds the parent-account candidates with type
    ''' ID 0 to DDSubAcctOf, shown as "ID |. Name". The list for another type is loaded later, when
    ''' the type changes.
    ''' </summary>
    Private Sub fp_FillAccountTypesCombo()
        Dim sSQL As String, AccCommand As OleDbCommand
        Dim dtrReader As OleDbDataReader, accDataAdaptor As OleDbDataAdapter
        Try
            sSQL = String.Empty
            sSQL = "SELECT AccountTypeID,AccountTypeName FROM AccountTypeList"
            accDataAdaptor = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))

            ' The table is cleared before Fill because Fill would otherwise append to rows left
            ' from an earlier call within the same request.
            If Not dsAccList.Tables("AccountTypes") Is Nothing Then
                dsAccList.Tables("AccountTypes").Clear()
            End If

            accDataAdaptor.Fill(dsAccList, "AccountTypes")

            DDAcctype.DataSource = dsAccList.Tables("AccountTypes")
            DDAcctype.DataBind()
            DDAcctype.DataValueField = "AccountTypeID"
            DDAcctype.DataTextField = "AccountTypeName"

            sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=0"
            accDataAdaptor.SelectCommand.CommandText = sSQL
            If Not dsAccList.Tables("SubAccount") Is Nothing Then
                dsAccList.Tables("SubAccount").Clear()
            End If

            accDataAdaptor.Fill(dsAccList, "SubAccount")

            DDSubAcctOf.DataSource = dsAccList.Tables("SubAccount")
            DDSubAcctOf.DataBind()
            DDSubAcctOf.DataValueField = "AccountID"
            DDSubAcctOf.DataTextField = "Name"
            ' The blank item is added after binding and then selected. Both saving and updating
            ' treat a blank parent as "no parent" and store NULL.
            DDSubAcctOf.Items.Add("")
            DDSubAcctOf.SelectedValue = ""

        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the whole tree from the root accounts, meaning those whose ParentAccountID is NULL
    ''' or an empty string. The two provider branches produce identical SQL. Node text is "ID ( Name
    ''' )"; for example, account 1000 named Cash shows as "1000 ( Cash )". The childnodecount
    ''' subquery tells PopulateNodes which nodes can be expanded. Save, update and delete all call
    ''' this afterwards, so the tree shows the latest names and parents.
    ''' </summary>
    Private Sub PopulateRootLevel()
        Dim sSQL As String = ""
        Dim dtbAccList As New DataTable

        Dim sADPTSQL As String = "", daAdp As OleDbDataAdapter
        Try
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sADPTSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  as TText, IsInactive, (SELECT count(*) FROM AccountList "
                sADPTSQL &= " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE ParentAccountID IS NULL OR ParentAccountID='' "
            Else
                sADPTSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  as TText, IsInactive, (SELECT count(*) FROM AccountList "
                sADPTSQL &= " WHERE ParentAccountID=AL.AccountID) AS childnodecount FROM AccountList AL WHERE ParentAccountID IS NULL OR ParentAccountID='' "

            End If
            daAdp = New OleDbDataAdapter(sADPTSQL, CType(Session("cnGlobal"), OleDbConnection))
            daAdp.Fill(dtbAccList)

            If dtbAccList.Rows.Count > 0 Then
                TreeView1.Nodes.Clear()
                PopulateNodes(dtbAccList, TreeView1.Nodes)
                TreeView1.ExpandAll()
                TreeView1.ExpandDepth = 10
            Else
                ' With no root rows, the tree is left empty rather than keeping nodes from view
                ' state.
                TreeView1.Nodes.Clear()
            End If


        Catch ex As Exception
            gp_ExceptionHandler(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Looks up one type name by ID. Any query error is swallowed and the empty default is
    ''' returned.
    ''' </summary>
    Private Function Fp_GetAccoutTypeName(ByVal AccountTypeID As String)
        Dim sAccountTypeName As String = ""
        Dim cmdCommand As OleDbCommand = Nothing
        Try
            Dim sSQL As String = "SELECT AccountTypeName FROM AccountTypeList WHERE AccountTypeID = " & AccountTypeID & ";"
            cmdCommand = New OleDbCommand(sSQL, Session("CnGlobal"))
            sAccountTypeName = cmdCommand.ExecuteScalar
        Catch Ex As Exception
        Finally
            cmdCommand.Dispose()
        End Try
        Return sAccountTypeName
    End Function

    ''' <summary>
    ''' Loads the direct children of one account into the given node. Single quotes are doubled
    ''' inside the literal, so a parent ID of A'1 is matched as 'A''1'. Errors are swallowed,
    ''' leaving the node with no children.
    ''' </summary>
    Private Sub PopulateSubLevel(ByVal parentid As String, ByVal parentNode As TreeNode)
        Dim dtbChild As New DataTable
        Dim sSQL As String = ""
        If UCase(Session("gs_DataProvider")) = "JET" Then
            sSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName + ' ) '   AS TText,IsInactive,(SELECT count(*) FROM AccountList "
            sSQL &= " WHERE ParentAccountID=AL.AccountID) as childnodecount FROM AccountList AL WHERE ParentAccountID='" & parentid.Replace("'", "''") & "'"
        Else
            sSQL = "SELECT AccountID, AccountID + ' ( ' + AccountName  + ' ) '  AS TText,IsInactive,(SELECT count(*) FROM AccountList "
            sSQL &= " WHERE ParentAccountID=AL.AccountID) as childnodecount FROM AccountList AL WHERE ParentAccountID='" & parentid.Replace("'", "''") & "'"
        End If

        Try
            Dim da As New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
            da.Fill(dtbChild)
            PopulateNodes(dtbChild, parentNode.ChildNodes)
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Converts each row into a node: Text is the formatted label and Value is the AccountID, which
    ''' later handlers read back as the account key. A node is marked for on-demand population only
    ''' when its row reports at least one child. Leaves therefore get no expand marker, and children
    ''' load through TreeView1_TreeNodePopulate only when needed. An exception partway through keeps
    ''' the nodes already added.
    ''' </summary>
    Private Sub PopulateNodes(ByVal dt As DataTable, ByVal nodes As TreeNodeCollection)
        Try
            For Each dr As DataRow In dt.Rows
                Dim tn As New TreeNode()
                tn.Text = dr("TText").ToString()
                tn.Value = dr("AccountID").ToString()
                nodes.Add(tn)


                tn.PopulateOnDemand = (CInt(dr("childnodecount")) > 0)
            Next
        Catch ex As Exception
        End Try
    End Sub

    'After complete populate all nodes call this procedure to assign tooltip value 
    Protected Sub TreeView1_TreeNodeDataBound(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles TreeView1.TreeNodeDataBound

        If e.Node.Checked Then
            e.Node.ToolTip.Insert(0, "InActive Account")
        Else
            e.Node.ToolTip = "Active Account"
        End If
    End Sub

    ''' <summary>
    ''' Raised for nodes marked PopulateOnDemand when they are expanded. The node's Value is the
    ''' AccountID that PopulateSubLevel uses as the parent key.
    ''' </summary>
    Protected Sub TreeView1_TreeNodePopulate(ByVal sender As Object, ByVal e As TreeNodeEventArgs) Handles TreeView1.TreeNodePopulate

        Try
            PopulateSubLevel(e.Node.Value, e.Node)

        Catch Ex As Exception
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Reacts to a type change in one of three ways. In edit mode with no tree node selected, it
    ''' shows an alert. In edit mode with a node, it rebuilds the parent list, excluding the account
    ''' and its descendants, and adds a confirm to Update when the account has children, because
    ''' fp_update also moves every descendant to the new type. In new mode, it lists the accounts of
    ''' the chosen type as possible parents.
    ''' </summary>
    Protected Sub DDAcctype_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DDAcctype.SelectedIndexChanged
        Dim sSQL As String = String.Empty
        Dim sSQL_Count As String = "", cmdCommand As OleDbCommand, dtAdp As OleDbDataAdapter
        ' The adapter is created with empty SQL. The query text and parameter are assigned only on
        ' the branch that fills it.
        dtAdp = New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        If Session("ACC_MODE") = "EDIT" AndAlso IsNothing(TreeView1.SelectedNode) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('To change the account type \nPlease! select your Account ID.' ); </script>")
        ElseIf Session("ACC_MODE") = "EDIT" Then
            fp_setSubAccoutnOfCombo()
            If Not IsNothing(TreeView1.SelectedNode) AndAlso TreeView1.SelectedNode.ChildNodes.Count > 0 Then
                cmdUpdate.Attributes.Add("onclick", "javascript: return confirm('There are some sub Accounts under this Account \n Would you Like to Update the Record \n and change the Subaccounts too?');")
                lnkUpdate.Attributes.Add("onclick", "javascript: return confirm('There are some sub Accounts under this Account \n Would you Like to Update the Record \n and change the Subaccounts too?');")
            End If
        Else
            Try
                sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=? "
                ' The count runs first, so a type with no accounts leaves the list fully empty
                ' instead of showing only a blank item.
                sSQL_Count = "SELECT COUNT(AccountID) from accountlist where accounttypeid=? "
                cmdCommand = New OleDbCommand(sSQL_Count, Session("cnGlobal"))
                ' OleDb binds "?" placeholders by position, so the parameter name is not used.
                ' Only the order in which parameters are added matters.
                cmdCommand.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                If (cmdCommand.ExecuteScalar > 0) Then
                    dtAdp.SelectCommand.CommandText = sSQL
                    dtAdp.SelectCommand.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                    If Not dsAccList.Tables("SubAccount") Is Nothing Then
                        dsAccList.Tables("SubAccount").Clear()
                    End If
                    dtAdp.Fill(dsAccList, "SubAccount")
                    DDSubAcctOf.DataSource = Nothing
                    DDSubAcctOf.DataSource = dsAccList.Tables("SubAccount")
                    DDSubAcctOf.DataBind()
                    DDSubAcctOf.DataValueField = "AccountID"
                    DDSubAcctOf.DataTextField = "Name"
                    DDSubAcctOf.Items.Add("")
                    DDSubAcctOf.SelectedValue = ""
                Else
                    ' With no candidates, the list is emptied. The blank SelectedValue then makes
                    ' the save routines store no parent.
                    DDSubAcctOf.Items.Clear()
                    DDSubAcctOf.DataSource = Nothing
                    DDSubAcctOf.DataBind()
                End If
                txtaccname.Focus()
            Catch ex As Exception
                gp_ExceptionHandler(ex)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Walks the account hierarchy breadth-first from the given ID and returns every descendant
    ''' (not the account itself) as quoted, comma-separated SQL literals. myArraylist works as a
    ''' queue, and myCount is a one-based cursor into it. Each pass queries the children of the
    ''' entry at the cursor and appends them to both the queue and the output. The walk ends when
    ''' the cursor passes the last queued ID. For example, A with children B and C, where B has
    ''' child D, gives "'B','C','D'". An account with no children gives an empty string.
    ''' </summary>
    Public Function ff_GetAllChildNodes(ByVal pSelectedAccID As String) As String
        Dim sSQL As String = String.Empty
        Dim dbRcdSet As OleDbDataReader = Nothing
        Dim cmdCommand As OleDbCommand = New OleDbCommand
        cmdCommand.Connection = Session("cnGlobal")
        Dim sAccList As String = pSelectedAccID.Trim
        Dim sbApparentNodeList As New System.Text.StringBuilder

        Dim myCount As Integer = 1
        Dim myArraylist As New ArrayList
        myArraylist.Add(sAccList)

        Try
            Do While myArraylist.Count >= myCount
                sSQL = "SELECT AccountID from AccountList WHERE ParentAccountID = '" & CStr(myArraylist(myCount - 1)).Replace("'", "''") & "';"
                cmdCommand.CommandText = sSQL
                ' The reader is closed at the end of each pass because the same command and
                ' connection run the next pass's query.
                dbRcdSet = cmdCommand.ExecuteReader
                Do While dbRcdSet.Read()
                    myArraylist.Add(dbRcdSet("AccountID"))
                    sbApparentNodeList.Append("'" & CStr(dbRcdSet("AccountID")).Replace("'", "''") & "',")
                Loop
                myCount = myCount + 1
                dbRcdSet.Close()
            Loop
            ' Only a non-empty result has a trailing comma to strip. The result is pasted into IN
            ' (...) lists by fp_update and fp_setSubAccoutnOfCombo.
            If sbApparentNodeList.Length <> 0 Then
                'Remove the last comma from the string
                sbApparentNodeList = sbApparentNodeList.Remove(sbApparentNodeList.Length - 1, 1)
            End If
            Return sbApparentNodeList.ToString
        Catch ex As Exception
            ' After an error the function ends without a Return and so yields Nothing, which VB
            ' string comparison treats as equal to "".
            gp_ExceptionHandler(ex)
        Finally
            If Not dbRcdSet Is Nothing Then
                If dbRcdSet.IsClosed = False Then dbRcdSet.Close()
            End If
            cmdCommand = Nothing
        End Try

    End Function

    Protected Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        ' The three required fields are checked before any database work. Focus goes to the first
        ' empty field in the order type, name, number.
        If txtaccno.Text.Trim = "" Or txtaccname.Text.Trim = "" Or DDAcctype.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account Type, Account Number and Account Name are required fields. '); </script>")
            If DDAcctype.Text.Trim = "" Then
                DDAcctype.Focus()
            ElseIf txtaccname.Text.Trim = "" Then
                txtaccname.Focus()
            ElseIf txtaccno.Text.Trim = "" Then
                txtaccno.Focus()
            End If
            Exit Sub
        End If
        ' The "1 = 2" query returns no rows but gives the table its AccountList columns, which
        ' lets the command builder in fp_saveRecord generate the INSERT. The second query counts
        ' existing rows with the typed account number.
        Call fp_saveRecord("SELECT * FROM AccountList WHERE 1 = 2 ;", "SELECT COUNT(AccountID) FROM AccountList WHERE AccountID = '" & txtaccno.Text.Trim.Replace("'", "''") & "';")
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        ' Same check as cmdSave_Click, but here focus moves to the account number before the name.
        If txtaccno.Text.Trim = "" Or txtaccname.Text.Trim = "" Or DDAcctype.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account Type, Account Number and Account Name are required fields. '); </script>")
            If DDAcctype.Text.Trim = "" Then
                DDAcctype.Focus()
            ElseIf txtaccno.Text.Trim = "" Then
                txtaccno.Focus()
            ElseIf txtaccname.Text.Trim = "" Then
                txtaccname.Focus()
            End If
            Exit Sub
        End If

        Call fp_saveRecord("SELECT * FROM AccountList WHERE 1 = 2 ;", "SELECT COUNT(AccountID) FROM AccountList WHERE AccountID = '" & txtaccno.Text.Trim.Replace("'", "''") & "';")
    End Sub

    ''' <summary>
    ''' Saves edits to the account in txtaccno. It resolves the opening-balance date, builds a UTC
    ''' timestamp literal for the provider, moves all descendants to the chosen account type, then
    ''' updates the account's own row, writes the event log entry and rebuilds the tree. A failure
    ''' in the descendant step stops here before the row itself is touched. A failure in the row
    ''' update is reported, but the log entry and tree rebuild still run.
    ''' </summary>
    Public Sub fp_update()
        Dim sSQL1 As String = ""
        If txtaccname.Text = "" Or IsNothing(txtaccname.Text) Or txtaccno.Text = "" Or IsNothing(txtaccno.Text) Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account Type, Account Number and Account Name are required fields. ' ); </script>")
            txtaccname.Focus()
            Exit Sub
        End If
        ' A date combo left on a placeholder ("MM", "DD", "YYYY") or blank replaces the whole date
        ' with today. For example, a chosen day and year with month "MM" still give today's full
        ' date.
        If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
            Session("AccountBlncDay") = Today.Day
            Session("AccountBlncMonth") = Today.Month
            Session("AccountBlncYear") = Today.Year
        Else
            Session("AccountBlncDay") = cmbDay.SelectedValue
            Session("AccountBlncMonth") = cmbMonth.SelectedValue
            Session("AccountBlncYear") = cmbYear.SelectedValue
        End If

        Dim dtmAccBalance
        If Session("AccountBlncMonth").ToString = "MM" Or Session("AccountBlncDay").ToString = "DD" Or Session("AccountBlncYear").ToString = "YYYY" Then
            dtmAccBalance = gf_ConvertDateToString(Today.Day, Today.Month, Today.Year)
        Else
            dtmAccBalance = gf_ConvertDateToString(Session("AccountBlncDay"), Session("AccountBlncMonth"), Session("AccountBlncYear"))
        End If
        Try
            Dim sAccLastUpdated As String = ""
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                ' An "SQL" provider takes a quoted string date. Any other provider gets the #...#
                ' date literal used by Jet.
                strLastUpdated = "'" & MakeUSDATE(System.DateTime.UtcNow, True) & "'"
            Else
                strLastUpdated = " #" & MakeUSDATE(System.DateTime.UtcNow, True) & "# "
            End If

            'Get Child Recored and update the account type 
            If ff_GetAllChildNodes(txtaccno.Text) <> "" Then
                sSQL1 = "UPDATE AccountList SET AccountTypeID = ?,LastUpdated=" & strLastUpdated & ""
                sSQL1 = sSQL1 & " WHERE ParentAccountID='" & txtaccno.Text.Replace("'", "''") & "';"
                Dim cmdChildType As OleDbCommand = New OleDbCommand(sSQL1, Session("cnGlobal"))
                cmdChildType.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                cmdChildType.ExecuteNonQuery()

                'To finding to mulatiple child Account
                Dim sChildAccIDList = ff_GetAllChildNodes(txtaccno.Text)
                If sChildAccIDList <> "" Or Not IsNothing(sChildAccIDList) Then
                    sSQL1 = "UPDATE AccountList SET AccountTypeID = ?,LastUpdated=" & strLastUpdated & ""
                    sSQL1 = sSQL1 & " WHERE ParentAccountID IN (" & sChildAccIDList & ");"
                    Dim cmdDescType As OleDbCommand = New OleDbCommand(sSQL1, Session("cnGlobal"))
                    cmdDescType.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                    cmdDescType.ExecuteNonQuery()
                End If
            Else
                'If the Selected Account does not have sub account too
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
            Exit Sub
        End Try

        sSQL1 = "UPDATE accountlist set "
        sSQL1 = sSQL1 & "AccountTypeID=?,"
        ' The type is the first "?" parameter. The name, description and balance are spliced in
        ' after gf_CleanString, removing the currency symbol and passing the result through
        ' gf_ConvertNumToUSDecimal.
        sSQL1 = sSQL1 & "accountname='" & gf_CleanString(txtaccname.Text) & "',OpenBalance=" & gf_ConvertNumToUSDecimal(txtaccBlnc.Text.Replace(gs_decCurrSym, "")) & ", AccountDesc='" & gf_CleanString(txtaccDescrpsn.Text.Trim) & "',"

        ' A blank parent writes NULL, which makes the account a root that PopulateRootLevel lists.
        ' A chosen parent adds a second "?" whose parameter is added after the type, matching
        ' placeholder order.
        If DDSubAcctOf.SelectedValue = "" Then
            sSQL1 = sSQL1 & "ParentAccountID=NULL,"
        Else
            sSQL1 = sSQL1 & "ParentAccountID=?,"
        End If
        If UCase(Session("gs_DataProvider")) = "JET" Then 'Accomodate SQL Server and MS-ACCESS date
            sSQL1 = sSQL1 & "OpenBalanceDate = #" & MakeUSDATE(dtmAccBalance, False) & "#, "
        Else
            sSQL1 = sSQL1 & "OpenBalanceDate = '" & MakeUSDATE(dtmAccBalance, False) & "',"
        End If
        ' Inactive is stored as -1, the Jet/VB value for True, and active as 0. fp_EditMode reads
        ' it back with CBool, so any non-zero value shows as checked.
        If chkinactive.Checked = True Then
            sSQL1 = sSQL1 & " IsInactive=-1"
        Else
            sSQL1 = sSQL1 & " IsInactive=0"
        End If
        sSQL1 = sSQL1 & ",LastUpdated = " & strLastUpdated & ""
        sSQL1 = sSQL1 & " WHERE AccountID='" & txtaccno.Text.Replace("'", "''") & "';"

        Try
            Dim command As OleDbCommand = New OleDbCommand(sSQL1, Session("cnGlobal"))
            command.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
            If DDSubAcctOf.SelectedValue <> "" Then
                command.Parameters.AddWithValue("@ParentAccountID", DDSubAcctOf.SelectedValue)
            End If
            command.ExecuteNonQuery()
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        Finally

        End Try
        WriteToEventLogFile(Session("gs_UserID").ToString, "Chart of Accounts", "Modify", gf_CleanString(txtaccno.Text.Trim))
        If TreeView1.SelectedValue <> "" Then TreeView1.SelectedNode.Selected = True
        PopulateRootLevel()
    End Sub

    ''' <summary>
    ''' Inserts a new account. If the count query returns 1, the account number already exists, so
    ''' the user is alerted and nothing is written. Otherwise an empty AccountList table is filled
    ''' for its schema, one row is built, and the command builder's INSERT writes it through Update.
    ''' The tree is then rebuilt and the form reset for the next entry. Any error, including a
    ''' failed insert, is shown as an alert carrying the exception message, JavaScript-encoded so
    ''' quotes in it cannot break the script.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)
        Dim blnConf As Boolean
        Try


            If gf_ExecuteQueryScalar(SQLCount, Session("cnGlobal")) = 1 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Account No. already exists.' ); </script>")
                txtaccno.Focus()
                Exit Sub
            End If

            Dim daAccMaster As New OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
            Dim dtbData As New DataTable
            Dim objCommand As OleDbCommandBuilder = New OleDbCommandBuilder(daAccMaster)
            daAccMaster.Fill(dtbData)
            Dim dtrow As DataRow = dtbData.NewRow
            Dim strTableName As String = String.Empty
            dtrow("AccountID") = gf_CleanString(txtaccno.Text.Trim)
            ' Positional indexes assume the AccountList column order: 1 type, 4 description, 5
            ' balance, 6 opening-balance date. fp_EditMode reads the row by the same positions.
            ' The type value is stored upper-cased.
            dtrow(1) = DDAcctype.SelectedValue.ToUpper
            dtrow("AccountName") = gf_CleanString(txtaccname.Text.Trim)
            ' A blank parent becomes DBNull, so the new account is a root node.
            dtrow("ParentAccountID") = IIf(DDSubAcctOf.SelectedValue = "", DBNull.Value, DDSubAcctOf.SelectedValue)
            dtrow(4) = gf_CleanString(txtaccDescrpsn.Text.Trim)
            dtrow(5) = txtaccBlnc.Text.Replace(gs_decCurrSym, "")

            Dim AccountOpenBalanceDate
            ' Uses the same placeholder fallback to today's date as fp_update.
            If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
                Session("AccountBlncDay") = Today.Day
                Session("AccountBlncMonth") = Today.Month
                Session("AccountBlncYear") = Today.Year
            Else
                Session("AccountBlncDay") = cmbDay.SelectedValue
                Session("AccountBlncMonth") = cmbMonth.SelectedValue
                Session("AccountBlncYear") = cmbYear.SelectedValue
            End If

            If Session("AccountBlncMonth").ToString = "MM" Or Session("AccountBlncDay").ToString = "DD" Or Session("AccountBlncYear").ToString = "YYYY" Then
                AccountOpenBalanceDate = gf_ConvertDateToString(Today.Day, Today.Month, Today.Year)
            Else
                AccountOpenBalanceDate = gf_ConvertDateToString(Session("AccountBlncDay"), Session("AccountBlncMonth"), Session("AccountBlncYear"))
            End If

            dtrow(6) = AccountOpenBalanceDate
            If chkinactive.Checked Then
                dtrow("IsInActive") = -1
            Else
                dtrow("IsInActive") = 0
            End If
            ' Converts the server's local time to UTC, matching the UtcNow timestamp that
            ' fp_update writes.
            dtrow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
            dtbData.Rows.Add(dtrow)
            blnConf = daAccMaster.Update(dtbData)
            WriteToEventLogFile(Session("gs_UserID").ToString, "Chart of Accounts", "New", gf_CleanString(txtaccno.Text.Trim))
            PopulateRootLevel()
            fp_NewAccount()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ex.Message.ToString) & "'); </script>")
        End Try
    End Sub


    Protected Sub TreeView1_SelectedNodeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.SelectedNodeChanged
        ' Selecting a node loads that account into the form for editing.
        fp_EditMode()
    End Sub

    ''' <summary>
    ''' Rebuilds the parent choices for the account selected in the tree. It lists accounts of the
    ''' type in DDAcctype, excluding the account itself and every descendant, so an account can
    ''' never become a child of its own subtree. The query has two forms because an empty descendant
    ''' list would produce an empty "NOT IN()" clause. For example, editing B with descendant D
    ''' leaves both B and D out.
    ''' </summary>
    Public Sub fp_setSubAccoutnOfCombo()
        Dim sSQL As String = String.Empty, sSQL_Count As String = ""
        Dim accDataAdaptor As New OleDbDataAdapter(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        Try

            Dim ChildNodesIDList As String 'This strign contain all child account ID to exculding veiew in sub account drop down in edit mode
            ChildNodesIDList = ff_GetAllChildNodes(TreeView1.SelectedNode.Value)
            If ChildNodesIDList.Trim.Length > 0 Then
                sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=? "
                sSQL = sSQL & " and AccountID <> ? AND AccountID NOT IN(" & ChildNodesIDList & ")"
                'COUNt
                sSQL_Count = "SELECT COUNT(AccountID) from accountlist where accounttypeid=? "
                sSQL_Count = sSQL_Count & "and AccountID <> ? AND AccountID NOT IN(" & ChildNodesIDList & ")"
            Else
                sSQL = "SELECT AccountID,AccountID + ' |. ' + AccountName as NAME from accountlist where accounttypeid=? "
                sSQL = sSQL & "and AccountID <> ? "
                sSQL_Count = "SELECT COUNT(AccountID) from accountlist where accounttypeid=? "
                sSQL_Count = sSQL_Count & " and AccountID <> ? "
            End If

            ' Both queries bind the type first and the account ID second, matching the order of
            ' their "?" placeholders.
            Dim cmdCommand As OleDbCommand = New OleDbCommand(sSQL_Count, Session("cnGlobal"))
            cmdCommand.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
            cmdCommand.Parameters.AddWithValue("@AccountID", TreeView1.SelectedNode.Value)
            If (cmdCommand.ExecuteScalar > 0) Then

                accDataAdaptor.SelectCommand.CommandText = sSQL
                accDataAdaptor.SelectCommand.Parameters.AddWithValue("@AccountTypeID", DDAcctype.SelectedValue)
                accDataAdaptor.SelectCommand.Parameters.AddWithValue("@AccountID", TreeView1.SelectedNode.Value)
                If Not dsAccList.Tables("SubAccount") Is Nothing Then
                    dsAccList.Tables("SubAccount").Clear()
                End If

                accDataAdaptor.Fill(dsAccList, "SubAccount")
                DDSubAcctOf.Items.Clear()
                DDSubAcctOf.DataSource = Nothing
                DDSubAcctOf.DataSource = dsAccList.Tables("SubAccount")
                DDSubAcctOf.DataBind()
                DDSubAcctOf.DataValueField = "AccountID"
                DDSubAcctOf.DataTextField = "Name"
                DDSubAcctOf.Items.Add("")
                DDSubAcctOf.SelectedValue = ""
            Else
                DDSubAcctOf.Items.Clear()

                DDSubAcctOf.DataSource = Nothing
                DDSubAcctOf.DataBind()
            End If
        Catch ex As Exception
            gp_ExceptionHandler(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to edit mode and loads the selected account's row into the controls. Save
    ''' is disabled, Update follows the update right, and the account number is locked because it is
    ''' the key every later UPDATE matches on. Any error, including a value missing from a
    ''' drop-down, is shown as an alert.
    ''' </summary>
    Public Sub fp_EditMode()
        Dim sSQL As String, cmdCommand As OleDbCommand
        Dim drAccDeatils As OleDbDataReader = Nothing

        Try
            Session("ACC_MODE") = "EDIT"

            sSQL = "SELECT * FROM AccountList WHERE AccountID = '" & TreeView1.SelectedNode.Value.Replace("'", "''") & "';"
            cmdCommand = New OleDbCommand(sSQL, Session("CnGlobal"))
            drAccDeatils = cmdCommand.ExecuteReader

            Do While drAccDeatils.Read
                ' The type must be set before fp_setSubAccoutnOfCombo runs, because it filters the
                ' parent list by DDAcctype.SelectedValue. The stored parent has to be in that list
                ' before it can be selected.
                DDAcctype.SelectedValue = drAccDeatils.Item(1)

                fp_setSubAccoutnOfCombo()
                txtaccno.Text = drAccDeatils.Item(0) & ""
                txtaccname.Text = drAccDeatils.Item(2) & ""
                ' ListControl throws when SelectedValue names an item that is not in the list. A
                ' NULL parent maps to the blank item.
                DDSubAcctOf.SelectedValue = IIf(IsDBNull(drAccDeatils.Item(3)), "", drAccDeatils.Item(3))
                txtaccDescrpsn.Text = drAccDeatils.Item(4) & ""
                txtaccBlnc.Text = FormatCurrency(drAccDeatils.Item(5) & "")
                ' The stored flag goes through CBool to a "True"/"False" string, which then
                ' converts back to Boolean for Checked.
                chkinactive.Checked = CStr(CBool(drAccDeatils.Item("IsInActive")) & "")

                If Not IsDBNull(drAccDeatils.Item("OpenBalanceDate")) Then
                    Dim tempDate As Date = drAccDeatils.Item("OpenBalanceDate")
                    'Fix for date format as dd-MM-yyyy convention for DD-MM-yyyy. 
                    cmbDay.SelectedValue = tempDate.Day
                    cmbMonth.SelectedValue = tempDate.Month
                    ' Day and month are selected directly by number. The year goes through
                    ' gf_HandleMissingComboItem.
                    gf_HandleMissingComboItem(cmbYear, tempDate.Year.ToString)
                Else
                    cmbDay.SelectedValue = "DD"
                    cmbMonth.SelectedValue = "MM"
                    cmbYear.SelectedValue = "YYYY"
                End If
            Loop
            drAccDeatils.Close()
            drAccDeatils = Nothing
            '''' Initializes Field values hence Attributes need to be set after initialization
            fp_SetControlAttributesWhileEdit()

            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = Session("giCOA_AllowUpdate")
            lnkUpdate.Enabled = Session("giCOA_AllowUpdate")
            txtaccno.Enabled = False
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(ex.Message.ToString) & "'); </script>")
        Finally
            If Not drAccDeatils Is Nothing AndAlso Not drAccDeatils.IsClosed Then drAccDeatils.Close()
        End Try

    End Sub

    ''' <summary>
    ''' The delete confirm is cleared first, so a disabled Delete carries no leftover prompt. It is
    ''' re-added only while Delete is enabled.
    ''' </summary>
    Public Sub fp_SetControlAttributesWhileEdit()
        cmdDelete.Attributes.Remove("onclick")
        lnkDelete.Attributes.Remove("onclick")
        If cmdDelete.Enabled Then
            cmdDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")
            lnkDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the selected row?');")

        End If
    End Sub


    Protected Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        fp_NewAccount()
    End Sub

    Protected Sub LnkNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnkNew.Click
        fp_NewAccount()
    End Sub

    ''' <summary>
    ''' Resets the form to new-account mode: it reloads both drop-downs, deselects any tree node,
    ''' clears the fields, sets the date to today and the balance to 0, and clears the parent and
    ''' inactive flag. Save follows the AddNew right, Update is disabled, and the account number is
    ''' editable again. Errors are swallowed. It runs on the first load, after a save, after a
    ''' delete, and from both New controls.
    ''' </summary>
    Public Sub fp_NewAccount()
        Try

            Session("ACC_MODE") = "NEW"
            fp_FillAccountTypesCombo()
            If TreeView1.SelectedValue <> "" Then TreeView1.SelectedNode.Selected = False
            txtaccno.Text = "" : txtaccname.Text = "" : txtaccDescrpsn.Text = ""
            ' Day and month are assigned as plain integers, so the combos must contain matching
            ' values such as 5 rather than 05.
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            cmbYear.SelectedValue = Today.Year
            txtaccBlnc.Text = "0"
            DDSubAcctOf.SelectedValue = "" : chkinactive.Checked = False
            txtaccname.Focus()
            cmdSave.Enabled = Session("giCOA_AllowAddNew")
            lnkSave.Enabled = Session("giCOA_AllowAddNew")

            If cmdDelete.HasAttributes Then
                cmdDelete.Attributes.Remove("onclick")
                lnkDelete.Attributes.Remove("onclick")
            End If
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            txtaccno.Enabled = True
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Deletes the account selected in the tree. It refuses while any account still names it as
    ''' parent, so a hierarchy must be removed from the leaves upward. A return value of 0 from
    ''' gf_DeleteRecord sets a status-bar message. After deleting, it writes the event log entry
    ''' with the number shown in txtaccno, which fp_EditMode loaded from the same node, then
    ''' rebuilds the tree and resets the form. Errors in the delete step end the method silently.
    ''' </summary>
    Private Sub fp_DeleteAccount()
        Dim sSQL1 As String = String.Empty, intPosn As Short = 0
        If TreeView1.SelectedValue = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Select a record to delete'); </script>")
            Exit Sub
        End If
        Dim strID As String = TreeView1.SelectedNode.Value
        If strID = "" Then Exit Sub
        sSQL1 = "SELECT COUNT(ParentAccountID) FROM AccountList WHERE ParentAccountID = '" & strID.Trim.Replace("'", "''") & "';"

        ' The scalar count is compared with the string "0", relying on VB's late-bound conversion.
        If gf_ExecuteQueryScalar(sSQL1, Session("CnGlobal")) <> "0" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript> alert('Cannot delete Account because Of Assocaited sub-accounts.\n Delete the sub account(s) first.'); </script>")
            Exit Sub
        End If

        Try
            intPosn = gf_DeleteRecord(strID.Trim, "AccountID", "AccountList", Session("gs_DataProvider"), Session("cnGlobal"))
            If intPosn = 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Alert Message", "<script language=Javascript>window.status='Data Deleted Successfully';</script>")
            End If

            WriteToEventLogFile(Session("gs_UserID").ToString, "Chart of Accounts", "Delete", gf_CleanString(txtaccno.Text.Trim))
            PopulateRootLevel()
            fp_NewAccount()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The image button reselects the tree node after updating. The link version does not.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_update()
        If TreeView1.SelectedValue <> "" Then TreeView1.SelectedNode.Selected = True
    End Sub

    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_update()
    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        fp_DeleteAccount()
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        fp_DeleteAccount()
    End Sub

    Protected Sub CmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles CmdClose.Click
        ' Both close controls emit a client call to LogoutNavigator rather than ending anything on
        ' the server.
        Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(ChartOfAccounts_ChartOfAccounts), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' Both print controls open the same list report.
        gp_OpenReport("Chart Of Accounts File(List)", Session, Page, True, False)
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Chart Of Accounts File(List)", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' PreRender runs after all event handlers, so visibility reflects the final enabled state.
    ''' Each link's visibility follows its image button's state, not its own.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled

    End Sub

End Class
