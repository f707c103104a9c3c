' Fills the project journal page's lookup lists and restores each user's saved filter choices,
' reading the database connection, provider name, user ID and security flags from Session.
' fp_FillProjectID builds a lookup query for the entity chosen in ddViewBy. It caches that table
' in Session, then builds a second, project-only query that feeds both its own Session entry and
' gridProjectList. fp_QuoteIdList turns the per-user PROJ_FILTERS setting into a quoted list for
' the project queries' IN clause. fp_GetLastUserInfo splits a saved comma-separated setting back
' into the filter controls, including ddViewBy, which fp_FillProjectID reads to pick its query.
Imports Jayrock.Json

Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Namespace RenneLin
Partial Public Class ProjectJournal
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Each branch selects two columns, ProjectID as the key and ID as the key joined to a name by
    ''' " |. ", so every view yields a table of the same shape. ReqTxtBox and ReqObj are only passed
    ''' on in the frmList popup's query string. Any exception ends the method through the empty
    ''' Catch, leaving the Session entries and grid as they were.
    ''' </summary>
    Private Sub fp_FillProjectID()
        Dim ls_LookupSql As String
        Dim ReqTxtBox As Integer
        Dim ReqObj As Integer
        Try
            Dim cnAR As OleDbConnection
            ' Indexes 0 to 8 each pick one query; any other index leaves ls_LookupSql unset and
            ' ReqTxtBox and ReqObj at 0.
            If Me.ddViewBy.SelectedIndex = 0 Then
                ' It is select View by Client ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  ClientID AS ProjectID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT ClientID AS ProjectID, ClientID & "" |. "" & ClientFName  as ID "
                End If
                ls_LookupSql = ls_LookupSql & " FROM Client WHERE Status = 'Active';"
                ReqTxtBox = 5
                ReqObj = 0

            ElseIf Me.ddViewBy.SelectedIndex = 1 Then
                ' It is select View by Group ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  CGID AS ProjectID, CGID + ' |. ' + coalesce(CGName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT CGID AS ProjectID, CGID & "" |. "" & CGName  as ID "
                End If
                ls_LookupSql = ls_LookupSql & " FROM ClientGroup WHERE IsInActive = 0;"
                ReqTxtBox = 10
                ReqObj = 0

            ElseIf Me.ddViewBy.SelectedIndex = 2 Then
                ' It is select View by Employee ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                End If
                ' Views 2 and 6 both read Employee and differ only by IsSub, 0 here and -1 in view
                ' 6.
                ls_LookupSql = ls_LookupSql & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                ReqTxtBox = 1
                ReqObj = 0

            ElseIf Me.ddViewBy.SelectedIndex = 3 Then
                ' It is select View by Employee group ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                End If
                ' Views 3 and 7 both read EmployeeGroup and differ only by IsVendorGroup, 0 here
                ' and -1 in view 7.
                ls_LookupSql = ls_LookupSql & " FROM EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=0;"
                ReqTxtBox = 6
                ReqObj = 0

            ElseIf Me.ddViewBy.SelectedIndex = 4 Then
                ' It is select View by Project ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                End If
                ls_LookupSql += " FROM Project "

                ' The inner join applies only when the skip flag is False, security is on and the
                ' user is not SUPERVISOR. It keeps only projects whose ID appears as a ControlType
                ' 1 ControlID for this user. Apostrophes in the user ID are doubled so they stay
                ' inside the string literal.
                If Session.Item("giProject_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_LookupSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl " &
                                    "WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') EC "
                    ls_LookupSql += " ON Project.ProjectID = EC.ControlID "
                End If

                ' Projects whose status is Main or Inactive are left out of every project list
                ' built here.
                ls_LookupSql += " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

                cnAR = CType(Session.Item("cnGlobal"), OleDbConnection)
                Dim projids As String
                ' PROJ_FILTERS holds a per-user comma list, so "P1,P2," is trimmed to "P1,P2",
                ' quoted to "'P1','P2'" and appended as " AND ProjectID IN('P1','P2')". An empty
                ' setting adds no filter.
                projids = gf_GetSettings(cnAR, "PROJ_FILTERS", "", True, UCase(Session.Item("gs_UserID")))
                If projids.EndsWith(",") Then
                    projids = projids.Substring(0, projids.Length - 1)
                End If
                projids = fp_QuoteIdList(projids)
                If projids <> "" Then
                    ls_LookupSql += " AND ProjectID IN(" & projids & ") "
                End If

                ls_LookupSql += " ORDER BY ProjectID;"
                ReqTxtBox = 1
                ReqObj = 1

            ElseIf Me.ddViewBy.SelectedIndex = 5 Then
                ' It is select View by Project group ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  PGID AS ProjectID, PGID + ' |. ' + coalesce(PGName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT PGID AS ProjectID, PGID & "" |. "" & PGName  as ID "
                End If
                ls_LookupSql = ls_LookupSql & " FROM ProjectGroup WHERE IsInActive = 0;"
                ReqTxtBox = 9
                ReqObj = 0

            ElseIf Me.ddViewBy.SelectedIndex = 6 Then
                ' It is select View by posted by ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                End If
                ls_LookupSql = ls_LookupSql & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"
                ReqTxtBox = 1
                ReqObj = 2

            ElseIf Me.ddViewBy.SelectedIndex = 7 Then
                ' It is select View by Vendor group ID
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  EGID AS ProjectID, EGID + ' |. ' + coalesce(EGName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT EGID AS ProjectID, EGID & "" |. "" & EGName  as ID "
                End If
                ls_LookupSql = ls_LookupSql & " From EmployeeGroup WHERE IsInActive = 0 AND IsVendorGroup=-1;"
                ReqTxtBox = 26
                ReqObj = 0

            ElseIf Me.ddViewBy.SelectedIndex = 8 Then
                ' It is select View by Project Control
                If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                    ls_LookupSql = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                Else
                    ls_LookupSql = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                End If
                ls_LookupSql += " FROM Project "
                ' The Project Control view builds the same query and the same ReqTxtBox and ReqObj
                ' values as view 4.
                If Session.Item("giProject_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ls_LookupSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl " &
                                    "WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') EC "
                    ls_LookupSql += " ON Project.ProjectID = EC.ControlID "
                End If

                ls_LookupSql += " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

                cnAR = CType(Session.Item("cnGlobal"), OleDbConnection)
                Dim projids As String
                projids = gf_GetSettings(cnAR, "PROJ_FILTERS", "", True, UCase(Session.Item("gs_UserID")))
                If projids.EndsWith(",") Then
                    projids = projids.Substring(0, projids.Length - 1)
                End If
                projids = fp_QuoteIdList(projids)
                If projids <> "" Then
                    ls_LookupSql += " AND ProjectID IN(" & projids & ") "
                End If

                ls_LookupSql += " ORDER BY ProjectID;"
                ReqTxtBox = 1
                ReqObj = 1
            End If

            ' Link button for new field
            lstProjID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & ReqTxtBox & "&ReqObj=" & ReqObj & "&reqtextbxName=txtProjectID&flts=True&SkipEmployeeControl=" & Session.Item("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")

            ' The view-specific table is stored in Session only and is not bound to any control in
            ' this method.
            cnAR = CType(Session.Item("CnGlobal"), OleDbConnection)

            ' The row limit comes from the MaximumRecords session value, converted with CInt.
            Dim MyDtTable As DataTable = gf_GetDataTable(cnAR, ls_LookupSql, 1, 10, CInt(Session.Item("MaximumRecords")), True)

            Session.Item("ProjectJournalTableAjax") = MyDtTable

            ' The label follows the selected view's value, so a value of Client gives "Client
            ' ID:".
            Me.lblProjectID.Text = Me.ddViewBy.SelectedValue & " ID:"
            ' Whatever the view, a second query always lists projects with the same security join,
            ' status and PROJ_FILTERS rules as view 4.
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                ls_LookupSql = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
            Else
                ls_LookupSql = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
            End If

            ls_LookupSql = ls_LookupSql & " FROM Project "

            If Session.Item("giProject_SkipEmployeeControl") = False And Session.Item("gb_SecurityOn") = True And Session.Item("gs_UserID").ToUpper <> "SUPERVISOR" Then
                ls_LookupSql += " INNER JOIN (SELECT ControlID FROM EmployeeControl " &
                                "WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session.Item("gs_UserID")), "'", "''") & "') EC "
                ls_LookupSql += " ON Project.ProjectID = EC.ControlID "
            End If

            ls_LookupSql += " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "

            cnAR = CType(Session.Item("cnGlobal"), OleDbConnection)
            Dim newProjIds As String
            newProjIds = gf_GetSettings(cnAR, "PROJ_FILTERS", "", True, UCase(Session.Item("gs_UserID")))
            If newProjIds.EndsWith(",") Then
                newProjIds = newProjIds.Substring(0, newProjIds.Length - 1)
            End If
            newProjIds = fp_QuoteIdList(newProjIds)
            If newProjIds <> "" Then
                ls_LookupSql += " AND ProjectID IN(" & newProjIds & ") "
            End If

            ls_LookupSql += " ORDER BY ProjectID;"

            'New Projects
            lstNewProjID.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProjID&flts=True&SkipEmployeeControl=" & Session.Item("giProject_SkipEmployeeControl") & "&ShowActiveClientsOnly=yes','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden2').value=1;")

            ' The new-project popup fixes txtBx=1 and ReqObj=1, the same values view 4 sends.
            Dim cnProj As OleDbConnection = CType(Session.Item("CnGlobal"), OleDbConnection)

            MyDtTable = gf_GetDataTable(cnProj, ls_LookupSql, 1, 10, CInt(Session.Item("MaximumRecords")), True)

            ' A separate Session key lets this project table sit alongside the view-specific table
            ' cached above.
            Session.Item("NewProjectJournalTableAjax") = MyDtTable

            ' The grid always shows this project table, not the table for the selected view.
            gridProjectList.DataSource = MyDtTable
            gridProjectList.DataBind()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Splits on commas, trims each item, removes one surrounding pair of single or double quotes
    ''' and undoes the doubled quote inside, then wraps each item in single quotes with apostrophes
    ''' doubled. Empty items are dropped, so " 'O''Neil' , "A" ,, B" becomes "'O''Neil','A','B'",
    ''' and an empty input returns an empty string.
    ''' </summary>
    Private Function fp_QuoteIdList(ByVal ids As String) As String
        Dim parts As New System.Collections.Generic.List(Of String)
        For Each item As String In ids.Split(","c)
            Dim id As String = item.Trim()
            ' The length check keeps a lone quote character from counting as a wrapped item; "'"
            ' is kept and written as "''''".
            If id.Length >= 2 AndAlso id.StartsWith("'") AndAlso id.EndsWith("'") Then
                id = id.Substring(1, id.Length - 2).Replace("''", "'")
            ElseIf id.Length >= 2 AndAlso id.StartsWith("""") AndAlso id.EndsWith("""") Then
                id = id.Substring(1, id.Length - 2).Replace("""""", """")
            End If
            If id <> "" Then
                parts.Add("'" & id.Replace("'", "''") & "'")
            End If
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' The saved setting is read in this order: project ID, journal type index, period index, rows
    ''' index, active flag, from date, to date and view index.
    ''' </summary>
    Private Sub fp_GetLastUserInfo()
        Try
            Dim sUserName As String = UCase(Session.Item("gs_UserID"))
            Dim astr() As String
            Dim strArrSearch As String

            Try
                Dim cnProj As OleDbConnection = CType(Session.Item("cnGlobal"), OleDbConnection)

                strArrSearch = gf_GetSettings(cnProj, "ProjectJ_Settings", "0", True, sUserName)
            Catch ex As Exception
                ' If the setting cannot be read, "0" is used, which has too few fields to restore
                ' anything.
                strArrSearch = "0"
            End Try

            astr = Split(strArrSearch, ",")
            ' UBound greater than 6 means at least eight fields; any extra fields are ignored.
            If UBound(astr) > 6 Then
                Me.txtProjectID.Text = astr(0)
                Me.ddJournalType.SelectedIndex = CType(astr(1), Integer)
                Me.ddPeriod.SelectedIndex = CType(astr(2), Integer)
                Me.ddRows.SelectedIndex = CType(astr(3), Integer)
                ' The integer is converted to Boolean, so any nonzero value checks the box.
                Me.chkActiveJournals.Checked = CType(astr(4), Integer)
                ' The date is parsed with CType, and its day, month and year are each selected by
                ' value as unpadded numbers, such as 5 rather than 05. A value missing from a list
                ' throws, and the outer Catch then leaves the remaining fields unrestored.
                With CType(astr(5), Date)
                    Me.ddFromDay.SelectedValue = .Day
                    Me.ddFromMonth.SelectedValue = .Month
                    Me.ddFromYear.SelectedValue = .Year
                End With
                With CType(astr(6), Date)
                    Me.ddToDay.SelectedValue = .Day
                    Me.ddToMonth.SelectedValue = .Month
                    Me.ddToYear.SelectedValue = .Year
                End With
                ' The view index is restored last and the label is refreshed to match it.
                Me.ddViewBy.SelectedIndex = CType(astr(7), Integer)
                Me.lblProjectID.Text = Me.ddViewBy.SelectedValue & " ID:"
            End If
            ' This runs even when nothing was restored. View 8 shows PanList in place of the text
            ' box and popup link, and every other view shows the text box and link.
            If Me.ddViewBy.SelectedIndex = 8 Then
                PanList.Visible = True
                txtProjectID.Visible = False
                lstProjID.Visible = False
            Else
                PanList.Visible = False
                txtProjectID.Visible = True
                lstProjID.Visible = True
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
