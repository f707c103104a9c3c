Partial Class CustomLabel
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The page is served only when the session's stored ID matches the current SessionID;
        ' otherwise the expiry message is the whole response, because Response.End stops all
        ' further page processing.
        If Session("ID") <> Session.SessionID Then
            Response.Write(ControlHoursChecker.gs_SessionExpireMessage)
            Response.End()
        End If
        ' A false MainSecurity_CL flag likewise ends the response with the permission message
        ' before any control setup below runs.
        If Session("MainSecurity_CL") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' The link forms of delete and update check whether the matching button is disabled, so a
        ' link acts only while its button is enabled. In every case a false return from
        ' chkIsGlobal cancels the click, and with it the postback.
        lnkDelete.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdDelete').disabled==true){ return false; } else{  return chkIsGlobal('reset');}")
        lnkUpdate.Attributes.Add("onclick", "javascript:if(document.getElementById('cmdUpdate').disabled==true){ return false; } else{return chkIsGlobal('update');}")
        cmdUpdate.Attributes.Add("onclick", "javascript:return chkIsGlobal('update')")
        cmdDelete.Attributes.Add("onclick", "javascript:return chkIsGlobal('reset')")
        ' The mask text box and the mask list share the MaskItems key-up handler, and clicking the
        ' list calls FillMask; these handlers are attached again on every request, postbacks
        ' included.
        txtMask.Attributes.Add("onkeypress", "javascript:return GetItemsCL(event)")
        txtMask.Attributes.Add("onkeyup", "javascript:return MaskItems(event)")
        cmbMask.Attributes.Add("onkeyup", "javascript:return MaskItems(event)")
        cmbMask.Attributes.Add("onclick", "javascript:FillMask()")
        ' Order matters on the first request. fp_getUserSecurityACtivity writes the giCL_AllowRead
        ' and giCL_AllowUpdate session flags that fp_ImlementSecurities reads next.
        ' fp_setControlAttributes then disables the editing controls before the lists and the tree
        ' are filled.
        If Not IsPostBack Then
            fp_getUserSecurityACtivity(Session("gs_UserID"))
            fp_ImlementSecurities()
            ' The tooltip lists the characters a custom mask may contain, one per line.
            Dim strMsg As String = "Use these characters to create custom masks:"
            strMsg &= vbLf & " (  - Left Parenthesis."
            strMsg &= vbLf & " )  - Right Parenthesis."
            strMsg &= vbLf & "&&&  - Ampersand: For Alpha Numeric characters."
            strMsg &= vbLf & " ?  - Question Mark: For Alpha characters."
            strMsg &= vbLf & " 9  - Number Nine: For Numeric characters."
            strMsg &= vbLf & " -  - Hypen."
            strMsg &= vbLf & " :  - Colon."
            txtMask.ToolTip = strMsg
            fp_setControlAttributes()
            fillDataTypeCombo()
            fillPreDefinedMasks()
            getCustomLabelStatus()
            trvCustomLabel.Attributes.Add("onclick", "javascript:return GetTreeVwNodeId(event)")
        End If
        ' Focus goes to the tree on every request, not only the first.
        trvCustomLabel.Focus()
    End Sub

    ''' <summary>
    ''' Puts the editor into its idle state. The help button and link open the custom labels help
    ''' page, the caption, data type and mask inputs and the update and delete buttons start
    ''' disabled, and no message is shown.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/settings/custom_labels.htm',false);return false;")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/settings/custom_labels.htm',false)")
        txtMask.Enabled = False
        cmbMask.Enabled = False
        cmbDataType.Enabled = False
        txtcaption.Enabled = False
        cmdDelete.Enabled = False
        cmdUpdate.Enabled = False
        lblMsg.Text = ""
    End Sub

    ''' <summary>
    ''' Binds the four data types a label can take; fp_saveCustomLabel stores the selected text as
    ''' cFieldType.
    ''' </summary>
    Private Sub fillDataTypeCombo()
        Dim strDataType() As String = {"String", "Numeric", "Date", "Currency"}
        cmbDataType.DataSource = strDataType
        cmbDataType.DataBind()
    End Sub

    ''' <summary>
    ''' Fills the mask list with the built-in masks, followed by each distinct non-empty mask
    ''' already stored in CustomLabel that is not one of them, so masks saved earlier can be picked
    ''' again.
    ''' </summary>
    Private Sub fillPreDefinedMasks()
        Dim strMaskItems() As String = {"None(Default)",
        "999-99-9999", "99-999-9999", "9-9999-9999", "999-999-999", "99-9999-999",
        "999.99.9999", "99.999.9999", "999.999.999",
        "(999)-999-9999", "(99)-999-9999", "(9)-999-9999", "9-999-9999", "999-999-9999",
        "9.999.9999", "9-999-9999",
        "999-9999", "99-9999999",
        "&&&", "&&-&", "??-?", "???", "?-??", "&-&&", "&-&-&", "?-?-?"}
        Dim rsUserDefinedMasks As New OleDb.OleDbCommand
        ' intCount tracks the used length of strAllMaskItems. It starts at the 26 built-in entries
        ' and grows by one for each stored mask that is new.
        Dim intCount As Integer = strMaskItems.Length
        ' strAllMaskItems starts as the same array as strMaskItems. The first ReDim Preserve gives
        ' it a new, larger copy, so the IndexOf test below keeps checking only the built-in list.
        Dim strAllMaskItems() As String = strMaskItems
        Dim drrUserDefinedMasks As OleDb.OleDbDataReader
        Dim strSql As String
        ' If the query fails, the empty catch skips DataBind, so the list keeps whatever items it
        ' already had.
        cmbMask.DataSource = Nothing
        Try
            strSql = "Select Distinct cFieldMask from CustomLabel where cFieldMask is Not Null And cFieldMask <> ''"
            rsUserDefinedMasks = New OleDb.OleDbCommand(strSql, Session("cnGlobal"))
            drrUserDefinedMasks = rsUserDefinedMasks.ExecuteReader
            While drrUserDefinedMasks.Read
                ' The query is Distinct, so only matches against the built-in list need filtering
                ' here. Example: stored masks "999-99-9999" and "99/99" add one entry. intCount
                ' goes from 26 to 27, the array grows to 27 slots, and "99/99" lands at index 26.
                If Array.IndexOf(strMaskItems, drrUserDefinedMasks("cFieldMask")) = -1 Then
                    intCount += 1
                    ReDim Preserve strAllMaskItems(intCount - 1)
                    strAllMaskItems.SetValue(drrUserDefinedMasks("cFieldMask"), intCount - 1)
                End If
            End While
            cmbMask.DataSource = strAllMaskItems
            cmbMask.DataBind()

        Catch ex As Exception
        Finally
            ' The reader is closed before the command is disposed, whether or not the query
            ' failed.
            If drrUserDefinedMasks IsNot Nothing AndAlso drrUserDefinedMasks.IsClosed = False Then drrUserDefinedMasks.Close()
            If (Not rsUserDefinedMasks Is Nothing) Then
                rsUserDefinedMasks.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Marks which nodes of the page's tree already have a stored label, and wires each node's
    ''' client click. The whole CustomLabel table is read into memory once and then filtered per
    ''' node, so the tree costs one database round trip.
    ''' </summary>
    Private Sub getCustomLabelStatus()
        Dim rsTemp As New DataTable
        Dim adpCustomLable As OleDb.OleDbDataAdapter
        Try
            Dim strSQL As String = "SELECT cFieldCaption, cFieldMask, cFieldName, cFieldType, cTableName, CustomLabelID FROM CustomLabel"
            adpCustomLable = New OleDb.OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            adpCustomLable.Fill(rsTemp)
            Dim pnode As TreeNode
            Dim child As TreeNode
            Dim st_text As String
            Dim st_ParentText As String
            Dim strActPos As String
            ' Only three levels are visited: the first root node, its table nodes, and the field
            ' nodes under each table node.
            pnode = trvCustomLabel.Nodes(0)
            ' Clicking the root clears the editor under the title "Custom Label".
            pnode.NavigateUrl = "javascript:clearControls(""Custom Label"",this)"
            Dim i As Integer = 0, j As Integer = 0
            For i = 0 To pnode.ChildNodes.Count - 1
                Dim cnode As TreeNode = pnode.ChildNodes(i)
                cnode.ToolTip = cnode.Text
                For j = 0 To cnode.ChildNodes.Count - 1
                    child = cnode.ChildNodes(j)
                    st_text = child.Text
                    st_ParentText = child.Parent.Text
                    ' Field nodes whose text starts with "Custom", in any letter case, are stored
                    ' under "Other". Replace itself is case-sensitive, so only the exact spelling
                    ' "Custom" is rewritten; for example, "Custom 1" is looked up as "Other 1".
                    ' fp_saveCustomLabel and fp_deleteCustomLabel apply the same rewrite, so all
                    ' three routines use the same cFieldName.
                    If st_text.ToUpper.StartsWith("CUSTOM") Then
                        st_text = st_text.Replace("Custom", "Other")
                    End If
                    ' Single quotes are doubled so that a node text containing an apostrophe stays
                    ' a valid DataTable filter.
                    Dim arrFound() As DataRow = rsTemp.Select("cTableName = '" & cnode.Text.Trim.Replace("'", "''") & "' And cFieldName ='" & st_text.Trim.Replace("'", "''") & "'")
                    If arrFound.Length > 0 Then
                        child.ImageUrl = "Check.gif"
                        ' Items 0, 1 and 3 follow the SELECT column order: caption, mask and type.
                        ' A row with caption "Client Name", mask "99-999" and type "String" gives
                        ' "Client Name||99-999||String". A field with no row gets an empty string
                        ' and no check image.
                        strActPos = arrFound(0).Item(0).ToString & "||" & arrFound(0).Item(1).ToString & "||" & arrFound(0).Item(3).ToString
                    Else
                        strActPos = ""
                        child.ImageUrl = ""
                    End If
                    ' The second argument joins the table node text and the unrewritten field node
                    ' text with "||", for example "Client||Custom 1".
                    st_ParentText = st_ParentText & "||" & child.Text
                    ' Both strings are encoded before being placed inside single quotes in the
                    ' javascript: URL, so quotes or backslashes in a caption cannot break the
                    ' script call.
                    child.NavigateUrl = "javascript:fillCustomLabels('" & fp_jsEncode(strActPos) & "','" & fp_jsEncode(st_ParentText) & "','" & trvCustomLabel.ClientID & "')"
                    child.ToolTip = child.Text
                Next j
                cnode.NavigateUrl = "javascript:clearControls('" & cnode.Text & "',this)"
            Next i
        Catch ex As Exception
            ' A failure part way through leaves the nodes already handled updated, and shows a
            ' single message.
            lblMsg.Text = "Unable to load custom labels."
        Finally
        End Try
    End Sub

    Private Function fp_jsEncode(ByVal s As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(s).Replace("%", "\u0025")
    End Function

    ''' <summary>
    ''' Without read permission the page ends with the permission message. Without update
    ''' permission, both the button and link forms of update and delete are disabled. This runs only
    ''' on the first request, so the save and delete routines check giCL_AllowUpdate again
    ''' themselves.
    ''' </summary>
    Private Sub fp_ImlementSecurities()
        If Session("giCL_AllowRead") = False Then Me.MaintainScrollPositionOnPostBack = False : Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage) : Response.End()
        If Session("giCL_AllowUpdate") = False Then cmdUpdate.Enabled = False : lnkUpdate.Enabled = False : cmdDelete.Enabled = False : lnkDelete.Enabled = False

    End Sub


    ''' <summary>
    ''' Turns the security settings string for setting 30 into the read and update flags kept in
    ''' session. Both flags start as allowed, and one is cleared only when gb_SecurityOn is true and
    ''' its digit is 0.
    ''' </summary>
    Private Function fp_getUserSecurityACtivity(ByVal UID As String) As Boolean
        ' Three slots, indexes 0 to 2, each starting at 1; the string "1" converts to the byte 1.
        Dim SecurityACtivity(2) As Byte
        Session("giCL_AllowRead") = True
        Session("giCL_AllowUpdate") = True
        Dim i As Short
        For i = 0 To 2
            SecurityACtivity(i) = "1"
        Next

        Dim sSplitString As String = ControlHoursChecker.gf_GetSecuritySettings(30, Session("gs_UserID"), Session("cnGlobal"), True)
        ' Empty positions between pipes are filled with 1, so that every position holds one
        ' character. One Replace pass fills only every other empty slot in a run of them, hence
        ' the repeats. Example: "0||1" becomes "0|1|1".
        sSplitString = sSplitString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        Dim y As Int16
        ' Reads every second character, which assumes one-character values separated by single
        ' pipes; "0|1|1" yields 0, 1 and 1 for slots 0, 1 and 2, with y starting at 0. A fourth or
        ' later value fails the array index and the empty catches skip it, so only the first three
        ' are kept. A character that cannot convert to a byte leaves that slot at 1.
        For i = 0 To Len(Trim(sSplitString)) - 1 Step 2
            Try
                SecurityACtivity(y) = "1"
            Catch ex As Exception
            End Try
            Try
                SecurityACtivity(y) = sSplitString.Substring(i, 1)
            Catch ex As Exception
            End Try
            y = y + 1
        Next
        If Session("gb_SecurityOn") = True Then
            ' Slot 0 holds the read right and slot 1 the update right; slot 2 is filled but not
            ' read here.
            If SecurityACtivity(0) = 0 Then Session("giCL_AllowRead") = False
            If SecurityACtivity(1) = 0 Then Session("giCL_AllowUpdate") = False
        End If

    End Function

    ''' <summary>
    ''' After a successful save, the tree and the mask list are rebuilt so that the new check image
    ''' and any new mask appear; the success message is set last.
    ''' </summary>
    Protected Sub cmdUpdate_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        If fp_saveCustomLabel() = True Then
            getCustomLabelStatus()
            fillPreDefinedMasks()
            lblMsg.Text = "Data Updated Successfully"
        End If
    End Sub

    ''' <summary>
    ''' Inserts or updates CustomLabel rows from the editor, using the posted hidden fields
    ''' hidoprstatus, lblFieldName and lblTableName. Returns True only after the database update and
    ''' the session refresh have run. Errors inside the Try set a message and return False.
    ''' </summary>
    Private Function fp_saveCustomLabel() As Boolean
        If Session("giCL_AllowUpdate") = False Then Return False
        ' A hidoprstatus of "1" applies the field to a fixed set of tables; any other value saves
        ' a single table and field.
        Dim stractiontype As String = Request.Form("hidoprstatus")
        Dim stFieldName As String = Request.Form("lblFieldName")
        Dim stTableName As String = Request.Form("lblTableName")
        Dim stCaption As String = txtcaption.Text.Trim
        Dim stFieldtype As String = cmbDataType.Text
        Dim stMask As String = txtMask.Text.Trim
        If stFieldName.ToUpper.StartsWith("CUSTOM") Then
            stFieldName = stFieldName.Replace("Custom", "Other")
        End If
        Dim strSQL As String
        strSQL = "SELECT * FROM CustomLabel;"
        ' The whole table is loaded, and the OleDbCommandBuilder derives the INSERT and UPDATE
        ' commands from this SELECT, so Update later writes only the rows added or changed in
        ' memory. Fill runs before the Try, so a load failure is not caught here.
        Dim cmdCustomLabel As New System.Data.OleDb.OleDbDataAdapter(strSQL, CType(Session("CnGlobal"), System.Data.OleDb.OleDbConnection))
        Dim rsCustomLabel As New DataTable
        Dim cmdbCustomLabel As New System.Data.OleDb.OleDbCommandBuilder(cmdCustomLabel)
        cmdCustomLabel.Fill(rsCustomLabel)
        Try
            If stractiontype = "1" Then
                Dim arrgCompany() As String
                ' Ten empty slots. Each case copies its table list to the front, and CompanyCount
                ' holds the last used index. A field name that matches no case leaves CompanyCount
                ' at 0, so the loop runs once with an empty table name.
                Dim arrCompany() As String = {"", "", "", "", "", "", "", "", "", ""}
                Dim CompanyCount As Integer = 0
                Select Case stFieldName
                    Case "State Label"
                        arrgCompany = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    Case "Zip Label"
                        arrgCompany = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    Case "State"
                        arrgCompany = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    Case "Zip"
                        arrgCompany = {"Project", "Employee", "Client", "Vendor", "Client Contact", "Company"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    ' Example: "Phone" copies Employee, Client and Vendor, CompanyCount becomes 2,
                    ' and the loop below writes the same field to those three tables.
                    Case "Phone"
                        arrgCompany = {"Employee", "Client", "Vendor"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    Case "Fax"
                        arrgCompany = {"Employee", "Client", "Vendor", "Company"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    Case "FedID Label"
                        arrgCompany = {"Client"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    Case "SSN Label"
                        arrgCompany = {"Employee"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                    Case "CoTaxID"
                        arrgCompany = {"Company"}
                        arrgCompany.CopyTo(arrCompany, 0)
                        CompanyCount = arrgCompany.Length - 1
                End Select
                ' For each target table, the existing row is updated, or a new row is added with a
                ' fresh GUID key.
                For j As Integer = 0 To CompanyCount
                    Dim arrFound() As DataRow = rsCustomLabel.Select("cTableName = '" & arrCompany(j).Trim & "' And cFieldName ='" & stFieldName.Trim & "'")
                    If arrFound.Length = 0 Then
                        Dim rowNew As DataRow
                        rowNew = rsCustomLabel.NewRow()
                        With rowNew
                            .Item("CustomLabelID") = Guid.NewGuid
                            .Item("cTableName") = arrCompany(j).Trim
                            .Item("cFieldName") = stFieldName
                            ' An empty input leaves its column unset on a new row and untouched on
                            ' an existing one. The mask "None(Default)" is never stored, so
                            ' choosing it keeps any mask already saved on an existing row.
                            If stFieldtype <> "" Then .Item("cFieldtype") = stFieldtype
                            If stCaption <> "" Then .Item("cFieldCaption") = stCaption
                            If stMask <> "" And stMask <> "None(Default)" Then .Item("cFieldMask") = stMask
                        End With
                        rsCustomLabel.Rows.Add(rowNew)
                    Else
                        If stFieldtype <> "" Then arrFound(0).Item("cFieldtype") = stFieldtype
                        If stCaption <> "" Then arrFound(0).Item("cFieldCaption") = stCaption
                        If stMask <> "" And stMask <> "None(Default)" Then arrFound(0).Item("cFieldMask") = stMask
                    End If
                Next j
            Else
                ' Single-table save, with the table name taken from the posted lblTableName.
                Dim arrFound() As DataRow = rsCustomLabel.Select("cTableName = '" & stTableName.Trim & "' And cFieldName ='" & stFieldName.Trim & "'")
                If arrFound.Length = 0 Then
                    Dim rowNew As DataRow
                    rowNew = rsCustomLabel.NewRow()
                    With rowNew
                        .Item("CustomLabelID") = Guid.NewGuid
                        .Item("cTableName") = stTableName
                        .Item("cFieldName") = stFieldName
                        If stFieldtype <> "" Then .Item("cFieldtype") = stFieldtype
                        If stCaption <> "" Then .Item("cFieldCaption") = stCaption
                        If stMask <> "" And stMask <> "None(Default)" Then .Item("cFieldMask") = stMask
                    End With
                    rsCustomLabel.Rows.Add(rowNew)
                Else
                    If stFieldtype <> "" Then arrFound(0).Item("cFieldtype") = stFieldtype
                    If stCaption <> "" Then arrFound(0).Item("cFieldCaption") = stCaption
                    If stMask <> "" And stMask <> "None(Default)" Then arrFound(0).Item("cFieldMask") = stMask
                End If
            End If
            ' Writes all added and modified rows in one call.
            cmdCustomLabel.Update(rsCustomLabel)
            ' Brings the cached session captions in line with what was just saved; a global save
            ' also passes the posted table name here.
            fp_updateCustomSession(stTableName.Trim, stFieldName.Trim, stCaption)
            ' The return value is set before the event log write, so a failure while logging still
            ' returns True.
            fp_saveCustomLabel = True
            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Modify", "Custom Label")
        Catch ex As Exception
            lblMsg.Text = "Unable to save custom label."
        End Try
    End Function


    ''' <summary>
    ''' Keeps the label captions cached in session in step with CustomLabel, keyed by table name and
    ''' field name, both compared in upper case. A non-empty newValue becomes the caption, and an
    ''' empty one restores the built-in default, which is how deletes reset them. Example:
    ''' ("Vendor", "Caption", "Supplier") sets VNDRCustonLabel to "Supplier", and ("Vendor",
    ''' "Caption", "") sets it back to "Vendor". Combinations not listed change nothing, and errors
    ''' are ignored.
    ''' </summary>
    Private Sub fp_updateCustomSession(ByVal sParentText As String, ByVal sText As String, ByVal newValue As String)
        Try
            Select Case UCase(sParentText.Trim)
                Case UCase("COMPANY")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION"
                            If newValue <> "" Then
                                Session("CompanyCustomLabel") = newValue
                            Else
                                Session("CompanyCustomLabel") = "Company"
                            End If
                        Case "MAIN EXPENSE TAX (MET)"
                            If newValue <> "" Then
                                Session("CMainExpenseTax") = newValue
                            Else
                                Session("CMainExpenseTax") = "Main Expense Tax"
                            End If
                        Case "MAIN SERVICE TAX (MST)"
                            If newValue <> "" Then
                                Session("CMainServiceTax") = newValue
                            Else
                                Session("CMainServiceTax") = "Main Service Tax"
                            End If
                        ' Restores all three company captions, as a delete of the whole Company
                        ' table requires.
                        Case "ALL"
                            Session("CompanyCustomLabel") = "Company"
                            Session("CMainExpenseTax") = "Main Expense Tax"
                            Session("CMainServiceTax") = "Main Service Tax"
                    End Select
                Case UCase("EMPLOYEE")
                    Select Case UCase(sText.Trim)
                        ' "ALL" reaches the same branch as "CAPTION"; a table delete passes an
                        ' empty value, so the default is restored.
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("gs_Employee_CusLabels_0") = newValue
                            Else
                                Session("gs_Employee_CusLabels_0") = "Employee"
                            End If
                    End Select
                Case UCase("Time Entry")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION"
                            If newValue <> "" Then
                                Session("TECustomLabel") = newValue
                            Else
                                Session("TECustomLabel") = "Time Entry"
                            End If
                        Case "FLAG1"
                            If newValue <> "" Then
                                Session("TECustomLabelFlag1") = newValue
                            Else
                                Session("TECustomLabelFlag1") = "Flag 1"
                            End If
                        Case "FLAG2"
                            If newValue <> "" Then
                                Session("TECustomLabelFlag2") = newValue
                            Else
                                Session("TECustomLabelFlag2") = "Flag 2"
                            End If
                        Case "FLAG3"
                            If newValue <> "" Then
                                Session("TECustomLabelFlag3") = newValue
                            Else
                                Session("TECustomLabelFlag3") = "Flag 3"
                            End If
                        Case "ALL"
                            Session("TECustomLabel") = "Time Entry"
                            Session("TECustomLabelFlag1") = "Flag 1"
                            Session("TECustomLabelFlag2") = "Flag 2"
                            Session("TECustomLabelFlag3") = "Flag 3"
                    End Select
                Case UCase("Vendor")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("VNDRCustonLabel") = newValue
                            Else
                                Session("VNDRCustonLabel") = "Vendor"
                            End If
                    End Select
                Case UCase("Expense Log")
                    Select Case UCase(sText.Trim)
                        ' A table-wide reset here restores only the Expense Log caption; the three
                        ' flag captions keep their values.
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("ELCustomLabel") = newValue
                            Else
                                Session("ELCustomLabel") = "Expense Log"
                            End If
                        Case "FLAG1"
                            If newValue <> "" Then
                                Session("ELCustomLabelFlag1") = newValue
                            Else
                                Session("ELCustomLabelFlag1") = "Flag1"
                            End If
                        Case "FLAG2"
                            If newValue <> "" Then
                                Session("ELCustomLabelFlag2") = newValue
                            Else
                                Session("ELCustomLabelFlag2") = "Flag2"
                            End If
                        Case "FLAG3"
                            If newValue <> "" Then
                                Session("ELCustomLabelFlag3") = newValue
                            Else
                                Session("ELCustomLabelFlag3") = "Flag3"
                            End If
                    End Select
                Case UCase("Project")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("gs_Project_CusLabels_0") = newValue
                            Else
                                Session("gs_Project_CusLabels_0") = "Project"
                            End If
                    End Select
                Case UCase("Expense Code")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("EC_CustomLabel") = newValue
                            Else
                                Session("EC_CustomLabel") = "Expense"
                            End If
                    End Select
                Case UCase("Client")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Client_CustomLabel") = newValue
                            Else
                                Session("Client_CustomLabel") = "Client"
                            End If
                    End Select
                Case UCase("Activity Code")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Activity_CustomLabel") = newValue
                            Else
                                Session("Activity_CustomLabel") = "Activity"
                            End If
                    End Select
                Case UCase("Budget")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Budget_CustomLabel") = newValue
                            Else
                                Session("Budget_CustomLabel") = "Budget"
                            End If
                    End Select
                Case UCase("Estimate")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("Estimate_CustomLabel") = newValue
                            Else
                                Session("Estimate_CustomLabel") = "Estimate"
                            End If
                    End Select
                Case UCase("Purchase Order")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("PurchaseOrder_CustomLabel") = newValue
                            Else
                                Session("PurchaseOrder_CustomLabel") = "Purchase Order"
                            End If
                    End Select
                Case UCase("Client Contact")
                    Select Case UCase(sText.Trim)
                        Case "CAPTION", "ALL"
                            If newValue <> "" Then
                                Session("ClientCon_CustomLabel") = newValue
                            Else
                                Session("ClientCon_CustomLabel") = "Client Contact"
                            End If
                    End Select
                ' Table name "ALL", sent when every label is deleted, restores each default listed
                ' here; the Expense Log flag captions are not among them.
                Case UCase("ALL")
                    Session("CompanyCustomLabel") = "Company"
                    Session("CMainExpenseTax") = "Main Expense Tax"
                    Session("CMainServiceTax") = "Main Service Tax"
                    Session("gs_Employee_CusLabels_0") = "Employee"
                    Session("TECustomLabel") = "Time Entry"
                    Session("TECustomLabelFlag1") = "Flag 1"
                    Session("TECustomLabelFlag2") = "Flag 2"
                    Session("TECustomLabelFlag3") = "Flag 3"
                    Session("VNDRCustonLabel") = "Vendor"
                    Session("ELCustomLabel") = "Expense Log"
                    Session("gs_Project_CusLabels_0") = "Project"
                    Session("EC_CustomLabel") = "Expense"
                    Session("Client_CustomLabel") = "Client"
                    Session("Activity_CustomLabel") = "Activity"
                    Session("Budget_CustomLabel") = "Budget"
                    Session("Estimate_CustomLabel") = "Estimate"
                    Session("ClientCon_CustomLabel") = "Client Contact"
                    Session("PurchaseOrder_CustomLabel") = "Purchase Order"
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Works like cmdUpdate_Click, except that the success text is set before the refresh, so a
    ''' load failure message from getCustomLabelStatus replaces it.
    ''' </summary>
    Protected Sub lnkUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        If fp_saveCustomLabel() = True Then
            lblMsg.Text = "Data Updated Successfully"
            getCustomLabelStatus()
            fillPreDefinedMasks()
        End If
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Emits a script block that calls the client function LogoutNavigator. ClientScript keeps
        ' one block per type and key, and both close controls use the key "Alert Message".
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CustomLabel), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(CustomLabel), "Alert Message", "<script language=Javascript>  LogoutNavigator(); </script>")
    End Sub

    ''' <summary>
    ''' The tree and the mask list are rebuilt even when the delete fails or is refused.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        If fp_deleteCustomLabel() = True Then lblMsg.Text = "Data Deleted Successfully"
        getCustomLabelStatus()
        fillPreDefinedMasks()
    End Sub

    ''' <summary>
    ''' Builds one DELETE for the posted operation, runs it, and then resets the matching session
    ''' captions to their defaults. A hidoprstatus of "1" removes a field from a fixed list of
    ''' tables, "0" removes one table's field, "2" removes every row, and "3" removes every field of
    ''' one table. Any other value leaves strSql empty.
    ''' </summary>
    Private Function fp_deleteCustomLabel() As Boolean
        If Session("giCL_AllowUpdate") = False Then Return False
        Dim stractiontype As String = Request.Form("hidoprstatus")
        Dim strSql As String = String.Empty
        Dim stFieldName As String = Request.Form("lblFieldName")
        Dim stTableName As String = Request.Form("lblTableName")
        If stFieldName.ToUpper.StartsWith("CUSTOM") Then
            stFieldName = stFieldName.Replace("Custom", "Other")
        End If
        Dim strTableName As String = String.Empty
        Dim cnGlobal As OleDb.OleDbConnection
        Try
            Select Case stractiontype
                Case "1"
                    Select Case stFieldName
                        Case "State Label"
                            ' These table lists match those in fp_saveCustomLabel, so a global
                            ' delete reaches the same tables a global save writes to.
                            strTableName = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Zip Label"
                            strTableName = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "State"
                            strTableName = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Zip"
                            strTableName = "'Project','Employee','Client','Vendor','Client Contact','Company'"
                        Case "Phone"
                            strTableName = "'Employee','Client','Vendor'"
                        Case "Fax"
                            strTableName = "'Employee','Client','Vendor','Company'"
                        Case "FedID Label"
                            strTableName = "'Client'"
                        Case "SSN Label"
                            strTableName = "'Employee'"
                        Case "CoTaxID"
                            strTableName = "'Company'"
                    End Select
                    ' Example: "Fax" gives WHERE cTableName IN
                    ' ('Employee','Client','Vendor','Company') AND cFieldName = 'Fax'. The field
                    ' name has its single quotes doubled, and the table list is a fixed literal.
                    strSql = "DELETE FROM CustomLabel WHERE cTableName IN (" & strTableName & ") AND cFieldName = '" & Replace(stFieldName, "'", "''") & "'"
                Case "0"
                    strSql = "DELETE FROM CustomLabel WHERE cTableName = '" & Replace(stTableName, "'", "''") & "' AND cFieldName = '" & Replace(stFieldName, "'", "''") & "'"
                Case "2"
                    strSql = "DELETE FROM CustomLabel"
                    ' Table and field names of "ALL" make fp_updateCustomSession reset every
                    ' cached caption.
                    stTableName = "ALL"
                    stFieldName = "ALL"
                Case "3"
                    strSql = "DELETE FROM CustomLabel WHERE cTableName='" & Replace(stTableName, "'", "''") & "'"
                    ' A field name of "ALL" resets the cached captions of this one table.
                    stFieldName = "ALL"
            End Select
            cnGlobal = Session("cnGlobal")
            gf_ExecuteQuery(cnGlobal, strSql)
            ' An empty new value restores the default caption for each affected session key.
            fp_updateCustomSession(stTableName.Trim, stFieldName.Trim, "")
            fp_deleteCustomLabel = True
            WriteToEventLogFile(Session("gs_UserID").ToString, "Settings", "Delete", "Custom Label")
        Catch ex As Exception
            lblMsg.Text = "Unable to delete custom label."
        End Try
    End Function

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        If fp_deleteCustomLabel() = True Then lblMsg.Text = "Data Deleted Successfully"
        getCustomLabelStatus()
        fillPreDefinedMasks()
    End Sub

    ''' <summary>
    ''' Both print controls open the same "Custom Labels File(List)" report through gp_OpenReport.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Custom Labels File(List)", Session, Me.Page, True, False)
    End Sub
    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Custom Labels File(List)", Session, Me.Page, True, False)
    End Sub
End Class
