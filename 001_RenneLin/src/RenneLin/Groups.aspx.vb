Imports System.Data.OleDb
Imports System.Web.UI

Namespace RenneLin
Partial Public Class Groups
    Inherits System.Web.UI.Page
    Dim dt As New DataTable
    Dim fs_DetailTable As String
    Dim fs_GID As String
    Dim fs_guidID As String
    Dim fs_ID As String
    Dim fb_SaveFailed As Boolean
#Region "Page Load"
    ''' <summary>
    ''' Every request must pass the session check. When Session("ID") does not match the current
    ''' session ID, the expiry message is written and the response ends before any other work.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID Then
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' This runs on every request, postbacks included, because it sets Session("GSQLQ") and the
        ' name length limit. fp_PopulateDD uses that query, both here and after a save on
        ' postback.
        fp_CheckPageTitle()
        If Not Page.IsPostBack Then

            Session("FrmGroups") = Nothing
            Session("ParentPageGroups") = Nothing


            ' The order matters. fp_getUserSecurity first resets and then narrows the session
            ' permission flags, and fp_ImlementSecurities acts on those flags, so swapping the two
            ' would enforce stale values.
            Call fp_getUserSecurity(Session("gs_UserID"))
            Call fp_ImlementSecurities()

            ' The query string is read only on first load here. On a postback the instance fields
            ' set by fp_BindLst start empty again, which is why fp_saveRecord calls it a second
            ' time before cloning.
            Call fp_BindLst()
            Call fp_PopulateDD(Session("GSQLQ"))
            Session("Grps_LastSortOrder") = "ASC"
            Call fp_NewGroups()
        End If
        Call fp_setControlAttributes()

    End Sub
#End Region
#Region "Custom Functions related to qbInterface Screen"
    ''' <summary>
    ''' Maps the VWBY query value to the parent page path and to the detail table and column names
    ''' that fp_CloneGroup uses. An unknown or missing VWBY leaves all four fields unset. Vendor
    ''' gets the same detail table and columns as Employee.
    ''' </summary>
    Public Sub fp_BindLst()
        Try

            Select Case Request.QueryString("VWBY")
                Case "Client"
                    Session("ParentPageGroups") = "Client/ClientGroup.aspx"
                    fs_DetailTable = "ClientGroupDetail"
                    fs_GID = "CGID"
                    fs_guidID = "CGDetailID"
                    fs_ID = "ClientID"
                Case "Employee"
                    Session("ParentPageGroups") = "Employee/EmployeeGroup.aspx"
                    fs_DetailTable = "EmployeeGroupDetail"
                    fs_GID = "EGID"
                    fs_guidID = "EGDetailID"
                    fs_ID = "EmployeeID"
                Case "Vendor"
                    Session("ParentPageGroups") = "Vendor/VendorGroup.aspx"
                    fs_DetailTable = "EmployeeGroupDetail"
                    fs_GID = "EGID"
                    fs_guidID = "EGDetailID"
                    fs_ID = "EmployeeID"
                Case "Project"
                    Session("ParentPageGroups") = "Project/ProjectGroup.aspx"
                    fs_DetailTable = "ProjectGroupDetail"
                    fs_GID = "PGID"
                    fs_guidID = "PGDetailID"
                    fs_ID = "ProjectID"
                Case "Activity"
                    Session("ParentPageGroups") = "Activity/ActivityGroup.aspx"
                    fs_DetailTable = "ActivityGroupDetail"
                    fs_GID = "AGID"
                    fs_guidID = "AGDetailID"
                    fs_ID = "ActivityID"
                Case "Expense"
                    Session("ParentPageGroups") = "ExpenseGroup.aspx"
                    fs_DetailTable = "ExpenseGroupDetail"
                    fs_GID = "XGID"
                    fs_guidID = "XGDetailID"
                    fs_ID = "ExpID"
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Loads the group list from the query that fp_CheckPageTitle built, then binds it to the
    ''' "based on" drop-down. Any failure is reported to the user through a script alert rather than
    ''' thrown.
    ''' </summary>
    Private Sub fp_PopulateDD(ByVal SSQL As String, Optional ByVal sortfield As String = "ORDER BY CGID;")
        Try
            dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SSQL, 0, 100, Session("MaximumRecords"), False)

            Dim dr As DataRow
            ' A blank row is inserted at index 0 so that the drop-down opens with an empty choice.
            ' Only the first column, GID, is filled in that row.
            dr = dt.NewRow
            dr(0) = ""
            dt.Rows.InsertAt(dr, 0)
            ' The list, blank row included, is also kept in session under GrpsDtable.
            Session("GrpsDtable") = dt
            ddBasedOnPrevGrps.DataSource = dt
            ddBasedOnPrevGrps.DataBind()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert List", "<script language=Javascript> alert('Group list could not be loaded.' ); </script>")
        Finally

        End Try


    End Sub
#End Region
    ''' <summary>
    ''' Picks the help page for the current VWBY for both the help button and the help link. An
    ''' unknown VWBY attaches no help handler, but Cancel is still wired to close the window on the
    ''' client.
    ''' </summary>
    Private Sub fp_setControlAttributes()
        Select Case Request.QueryString("VWBY")
            Case "Client"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_client_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_client_group.htm',false);")
            Case "Employee"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_employee_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_employee_group.htm',false);")
            Case "Vendor"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_vendor_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_vendor_group.htm',false);")
            Case "Project"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_project_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_project_group.htm',false);")
            Case "Activity"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_activity_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_activity_group.htm',false);")
            Case "Expense"
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_expense_group.htm',false);return false;")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_expense_group.htm',false);")

        End Select
        cmdCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
    End Sub
    ''' <summary>
    ''' Leaves the form ready for a new entry. OK stays enabled only while
    ''' Session("Groups_AllowAddNew") is true, so it agrees with fp_ImlementSecurities.
    ''' </summary>
    Private Sub fp_NewGroups()
        txtGrpID.Enabled = True
        txtGrpID.Focus()
        cmdOk.Enabled = Session("Groups_AllowAddNew")
        lnkOk.Enabled = Session("Groups_AllowAddNew")

    End Sub
    ''' <summary>
    ''' Sets the title, the name length limit and the list query for the current VWBY. The limit is
    ''' 35 characters, raised to 50 only for Activity. The query shows each group as its ID, the
    ''' text " |. ", and its name.
    ''' </summary>
    Sub fp_CheckPageTitle()

        Try
            txtGrpName.MaxLength = 35
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    Me.Page.Title = Session("Client_CustomLabel") & " Groups"
                    lblTitle.Text = Session("Client_CustomLabel") & " Groups"

                    ' The SQL provider joins strings with +, while every other provider uses &.
                    ' The result is the same, for example "A1 |. Sales".
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT CGID AS GID,CGID + ' |. ' + CGNAME AS GNAME,IsInActive from ClientGroup ;"
                        Case Else
                            Session("GSQLQ") = "SELECT CGID AS GID,CGID & "" |. ""  & CGNAME AS GNAME,IsInActive from ClientGroup ;"
                    End Select
                Case "Employee"
                    Me.Page.Title = Session("gs_Employee_CusLabels_0") & " Groups"
                    lblTitle.Text = Session("gs_Employee_CusLabels_0") & " Group"
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ' Employee groups and vendor groups share EmployeeGroup. Employee
                            ' lists rows with IsVendorGroup=0, while the Vendor case lists rows
                            ' with -1.
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID + ' |. ' + EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=0;"
                        Case Else
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID & "" |. ""  & EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=0;"
                    End Select

                Case "Vendor"
                    Me.Page.Title = Session("VNDRCustonLabel") & " Groups"
                    lblTitle.Text = Session("VNDRCustonLabel") & " Groups"
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID + ' |. ' + EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=-1;"
                        Case Else
                            Session("GSQLQ") = "SELECT EGID AS GID, EGID & "" |. ""  & EGNAME AS GNAME from EmployeeGroup where IsVendorGroup=-1;"
                    End Select

                Case "Project"
                    Me.Page.Title = Session("gs_Project_CusLabels_0") & " Groups"
                    lblTitle.Text = Session("gs_Project_CusLabels_0") & " Groups"
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT PGID AS GID, PGID + ' |. ' + PGNAME AS GNAME,IsInActive from ProjectGroup ;"
                        Case Else
                            Session("GSQLQ") = "SELECT PGID AS GID, PGID & "" |. ""  & PGNAME AS GNAME,IsInActive from ProjectGroup ;"
                    End Select

                Case "Activity"
                    txtGrpName.MaxLength = 50
                    Me.Page.Title = Session("Activity_CustomLabel") & " Groups"
                    lblTitle.Text = Session("Activity_CustomLabel") & " Groups"
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT AGID AS GID, AGID + ' |. ' + AGDesc AS GNAME,IsInActive from ActivityGroup ;"
                        Case Else
                            Session("GSQLQ") = "SELECT AGID AS GID, AGID & "" |. ""  & AGDesc AS GNAME,IsInActive from ActivityGroup ;"
                    End Select

                Case "Expense"
                    Me.Page.Title = Session("EC_CustomLabel") & " Groups"
                    lblTitle.Text = Session("EC_CustomLabel") & " Groups"
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            Session("GSQLQ") = "SELECT XGID AS GID,XGID + ' |. ' + XGNAME AS GNAME,IsInActive from ExpenseGroup ;"

                        Case Else
                            Session("GSQLQ") = "SELECT XGID AS GID,XGID & "" |. ""  & XGNAME AS GNAME,IsInActive from ExpenseGroup ;"
                    End Select
            End Select

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' A user without read permission gets the permission message and the response ends. Without
    ''' add-new permission, both OK controls are disabled. The update and delete checks have no
    ''' effect here.
    ''' </summary>
    Private Sub fp_ImlementSecurities()


        If Session("Groups_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("Groups_AllowUpdate") = False Then
        End If
        If Session("Groups_AllowDelete") = False Then
        End If
        If Session("Groups_AllowAddNew") = False Then
            Me.cmdOk.Enabled = False
            Me.lnkOk.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' All five permission flags are first set to true. fp_GetSecurity may then clear read, update,
    ''' delete or add-new according to the module and bit positions given for each VWBY. The print
    ''' flag is never cleared here.
    ''' </summary>
    Private Function fp_getUserSecurity(ByVal UID As String) As Boolean
        Session("Groups_AllowRead") = True
        Session("Groups_AllowUpdate") = True
        Session("Groups_AllowDelete") = True
        Session("Groups_AllowAddNew") = True
        Session("Groups_AllowPrint") = True

        Select Case Request.QueryString("VWBY")
            Case "Client"
                Call fp_GetSecurity(6, 4, 5, 6, 7)
            Case "Employee"
                Call fp_GetSecurity(9, 5, 6, 7, 8)
            Case "Vendor"
                Call fp_GetSecurity(29, 5, 6, 7, 8)
            Case "Project"
                Call fp_GetSecurity(16, 5, 6, 7, 8)
            Case "Activity"
                Call fp_GetSecurity(1, 5, 6, 7, 8)
            Case "Expense"
                Call fp_GetSecurity(21, 5, 6, 7, 8)
        End Select
    End Function
    ''' <summary>
    ''' Turns the stored settings string into a 21-slot array, with each slot defaulting to 1. The
    ''' four permissions are then cleared where their slot holds 0, but only while
    ''' Session("gb_SecurityOn") is true.
    ''' </summary>
    Sub fp_GetSecurity(ByVal ModID As Integer, ByVal SecBit1 As Int16, ByVal SecBit2 As Int16, ByVal SecBit3 As Int16, ByVal SecBit4 As Int16)

        Dim la_SecSettings(20) As Byte
        Dim i As Int16
        Dim SecSettings As String
        Dim SecBitCtr As Int16

        For i = 0 To 20
            ' The string "1" converts to the byte 1, so any slot not filled from the settings
            ' counts as allowed.
            la_SecSettings(i) = "1"
        Next i
        SecSettings = gf_GetSecuritySettings(ModID, Session("gs_UserID"), Session("cnGlobal"), True)
        ' Empty fields become "1". Replace does not rescan its own output, so runs of empties need
        ' several passes. For example, "0|||1" becomes "0|1||1" after one pass and "0|1|1|1" after
        ' two.
        SecSettings = SecSettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        SecBitCtr = 0
        ' Only every second character is read, which assumes single-character values separated by
        ' one delimiter. For example, "1|0|1" fills slot 0 with 1, slot 1 with 0 and slot 2 with
        ' 1.
        For i = 0 To Len(Trim(SecSettings)) - 1 Step 2
            Try
                ' The slot is reset to 1 first. If the next conversion fails on a non-digit
                ' character, or the counter passes slot 20, the error is swallowed and the default
                ' stays.
                la_SecSettings(SecBitCtr) = "1"
            Catch ex As Exception
            End Try
            Try
                la_SecSettings(SecBitCtr) = SecSettings.Substring(i, 1)
            Catch ex As Exception
            End Try
            SecBitCtr = SecBitCtr + 1
        Next i
        If Session("gb_SecurityOn") = True Then
            If la_SecSettings(SecBit1) = 0 Then Session("Groups_AllowRead") = False
            If la_SecSettings(SecBit2) = 0 Then Session("Groups_AllowUpdate") = False
            If la_SecSettings(SecBit3) = 0 Then Session("Groups_AllowDelete") = False
            If la_SecSettings(SecBit4) = 0 Then Session("Groups_AllowAddNew") = False
        End If
    End Sub

    ''' <summary>
    ''' A non-blank ID is saved, and the window closes and asks its opener to refresh only when the
    ''' save did not fail. The link click handler below repeats this same logic.
    ''' </summary>
    Protected Sub cmdOk_Click(sender As Object, e As ImageClickEventArgs) Handles cmdOk.Click
        If txtGrpID.Text.Trim <> "" Then
            fp_ChkAndSaveRec()
            If Not fb_SaveFailed Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            End If
        ElseIf txtGrpID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Blank GroupID can not be saved.' ); </script>")
        End If
    End Sub
    ''' <summary>
    ''' Each VWBY passes two queries. The first is a select that returns no rows, so the adapter
    ''' gets the table's columns for the insert. The second counts existing rows with the same ID.
    ''' An unknown VWBY saves nothing and leaves fb_SaveFailed false.
    ''' </summary>
    Sub fp_ChkAndSaveRec()
        Try
            Select Case Request.QueryString("VWBY")
                Case "Client"
                    fp_saveRecord("SELECT * FROM ClientGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ClientGroup WHERE CGID=?;")

                Case "Employee"
                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID=?;")

                Case "Vendor"
                    fp_saveRecord("SELECT * FROM EmployeeGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM EmployeeGroup WHERE EGID=?;")

                Case "Project"
                    fp_saveRecord("SELECT * FROM ProjectGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ProjectGroup WHERE PGID=?;")

                Case "Activity"
                    fp_saveRecord("SELECT * FROM ActivityGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ActivityGroup WHERE AGID=?;")

                Case "Expense"
                    fp_saveRecord("SELECT * FROM ExpenseGroup WHERE 1 = 2 ;", "SELECT Count(*) FROM ExpenseGroup WHERE XGID=?;")

            End Select

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Inserts the new group row, optionally copies the chosen group's members, then reloads the
    ''' list and logs the event. Any exception, including a rethrown duplicate-check error, sets
    ''' fb_SaveFailed, shows an alert and clears the session copies.
    ''' </summary>
    Private Sub fp_saveRecord(ByVal sSQL1 As String, ByVal SQLCount As String)

        Try
            ' For "ALL" or "ALL V", in any case and after trimming, nothing is checked or
            ' inserted. The method returns with fb_SaveFailed untouched, so the caller still
            ' closes the window.
            If txtGrpID.Text.Trim.ToUpper = "ALL" Or txtGrpID.Text.Trim.ToUpper = "ALL V" Then


            Else
                If ff_IsDuplicateID(SQLCount) Then
                    fb_SaveFailed = True
                    txtGrpID.Text = ""
                    txtGrpID.Focus()
                    Exit Sub
                End If

                Dim da As New OleDb.OleDbDataAdapter(sSQL1, CType(Session("CnGlobal"), OleDbConnection))
                Dim dt As New DataTable
                ' The command builder derives the INSERT from the adapter's select, which is why
                ' the empty-schema query must return the table's columns.
                Dim cb As New OleDbCommandBuilder(da)
                da.Fill(dt)
                Dim dr As DataRow
                dr = dt.NewRow
                Dim Msg As String = String.Empty
                ' The ID and name are written by position, so this relies on the group table's
                ' first two columns being the ID and the name.
                dr(0) = txtGrpID.Text.Trim
                ' The session keys are named CG for every VWBY kind, not just Client.
                Session("CGID") = txtGrpID.Text.Trim
                dr(1) = gf_ValidateConstraints(txtGrpName.Text.Trim, "String")
                Session("CGNAME") = txtGrpName.Text.Trim
                dr("IsInActive") = 0
                Session("CGIsInActive") = "0"
                ' IsVendorGroup is set only for Employee and Vendor. These values decide which of
                ' the two lists in fp_CheckPageTitle shows the new group.
                If Request.QueryString("VWBY") = "Employee" Then
                    dr("IsVendorGroup") = 0
                ElseIf Request.QueryString("VWBY") = "Vendor" Then
                    dr("IsVendorGroup") = -1
                End If
                dr("IncludesAll") = 0
                ' The update time is stored in UTC.
                dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                dt.Rows.Add(dr)
                da.Update(dt)

                ' Restores the detail table and column fields, which are empty on this postback.
                ' fp_CloneGroup needs them to build its queries.
                Call fp_BindLst()

                Session("New GrpCreated") = "True"
                'Based On functionality
                If chkBasedOn.Checked = True Then
                    ' Cloning runs after the group row is already saved. If it throws, the new
                    ' group row stays in the table, but the catch still marks the save as failed.
                    fp_CloneGroup()
                End If

                Call fp_PopulateDD(Session("GSQLQ"))
                Call WriteToEventLogFile(Session("gs_UserID").ToString, Request.QueryString("VWBY") + " Group", "New", txtGrpID.Text.Trim)
                Call fp_NewGroups()
            End If
        Catch ex As Exception
            fb_SaveFailed = True
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Group could not be saved.' ); </script>")
            Session("New GrpCreated") = "False"
            Session("CGID") = ""
            Session("CGNAME") = ""
            Session("CGIsInActive") = ""
        End Try


    End Sub
    ''' <summary>
    ''' Counts rows with the trimmed ID through OLE DB's positional ? parameter. A count above zero
    ''' shows an alert and returns true. A query error is rethrown, so fp_saveRecord's catch handles
    ''' it. The command is disposed in every case.
    ''' </summary>
    Private Function ff_IsDuplicateID(ByVal SQLcount As String) As Boolean
        Dim Msg As String = ""
        Dim cnLoc As OleDbConnection
        cnLoc = Session("cnGlobal")

        Dim cmCount As New OleDbCommand(SQLcount, cnLoc)
        cmCount.Parameters.AddWithValue("?", txtGrpID.Text.Trim)
        Try

            If cmCount.ExecuteScalar() > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Group already exists.' ); </script>")
                Return True
            Else
                Return False
            End If
        Catch Ex As Exception
            Throw
        Finally
            cmCount.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Copies every member row of the group chosen in the drop-down into the new group. Each copy
    ''' gets a fresh GUID key and the new group ID but keeps the member ID.
    ''' </summary>
    Sub fp_CloneGroup()
        Dim oDatatable As New DataTable
        ' The 1=3 condition returns no rows, so the table only provides the detail schema and the
        ' command builder's INSERT.
        Dim oDataAdapter As New OleDbDataAdapter("SELECT * FROM " & fs_DetailTable & " WHERE 1=3;", CType(Session("CnGlobal"), OleDbConnection))
        Dim oComBuilder As New OleDbCommandBuilder(oDataAdapter)
        oDataAdapter.Fill(oDatatable)

        ' Only the table and column names are joined into the SQL text, and they come from
        ' fp_BindLst's fixed values. The selected group ID is passed as a parameter.
        Dim Sqlstr As String = "SELECT * FROM " & fs_DetailTable
        Sqlstr = Sqlstr & " WHERE " & fs_GID & " = ?;"
        Dim mcd As New OleDbCommand(Sqlstr, Session("CnGlobal"))
        mcd.Parameters.AddWithValue("?", ddBasedOnPrevGrps.SelectedValue)
        Dim mdr As OleDbDataReader

        mdr = mcd.ExecuteReader()

        ' For example, if the chosen group has three members, three new rows are staged here and
        ' all three are inserted by the single Update call below.
        Do While mdr.Read()
            Dim Rw As DataRow
            Rw = oDatatable.NewRow()
            Rw(fs_guidID) = System.Guid.NewGuid()
            Rw(fs_GID) = txtGrpID.Text.Trim
            Rw(fs_ID) = mdr(fs_ID)
            oDatatable.Rows.Add(Rw)
        Loop
        ' The reader is closed before Update runs, so the connection is no longer busy with the
        ' reader when the inserts are sent.
        mdr.Close()
        mdr = Nothing
        mcd.Dispose()

        'Now Save the Data row
        oDataAdapter.Update(oDatatable)
        oDataAdapter.Dispose()
        oDatatable.Dispose()
    End Sub
    ''' <summary>
    ''' Same save-and-close logic as cmdOk_Click, for the link version of the OK control.
    ''' </summary>
    Protected Sub lnkOk_Click(sender As Object, e As EventArgs) Handles lnkOk.Click
        If txtGrpID.Text.Trim <> "" Then
            fp_ChkAndSaveRec()
            If Not fb_SaveFailed Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            End If
        ElseIf txtGrpID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Groups), "Alert Message", "<script language=Javascript> alert('Blank GroupID can not be saved.' ); </script>")
        End If
    End Sub
End Class
End Namespace
