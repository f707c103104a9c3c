Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class Employee_Employee
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Shows employees in a paged DataGrid, gated by per-user permission flags. On first load,
    ''' security settings are parsed into Session flags, then custom labels and user settings are
    ''' read. fp_PopulateEmpGrid then builds a SELECT whose WHERE clause depends on those flags and
    ''' the active-only checkbox. The query's select, filter and order-by parts are kept in Session
    ''' keys (fs_EmpSelect, fs_EmpWhere, fs_EmpOrderBy), and the full statement in fs_EmpsSQL. The
    ''' find, sort and paging handlers reassemble these parts and fetch one page through
    ''' ControlHoursChecker.gf_GetDataTable. Deleting a row first checks project-manager references,
    ''' then removes the employee and its related rows.
    ''' </summary>
    Dim dt As New DataTable
    ''' <summary>
    ''' Filled from the MAX_RECORDS setting by fp_GetEmployeeSettings and read only by
    ''' fp_PopulateEmpGrid. A new page instance is created for every request, so on postbacks where
    ''' fp_GetEmployeeSettings did not run, this starts at zero.
    ''' </summary>
    Dim fs_MaxRecords As Integer
    Dim todayDate As DateTime
    Dim TempDate() As String
    Dim ls_empHireDate, ls_empRaiseDate, ls_empReleaseDate As String
    Dim ls_empDate As String
    Dim ls_empImpDate As String
    Dim fsLastNSS As String

#Region " Web Form Designer Generated Code "

    'NOTE: The following procedure is required by the Web Form Designer
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Protected WithEvents Form2 As System.Web.UI.HtmlControls.HtmlForm

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub

#End Region

    ''' <summary>
    ''' Leaves Session("AllowAddNew_Vend") True unless security is on and the fourth field of the
    ''' vendor permission string is 0. The parsing is the same as in fp_GetEmployeeSecurity.
    ''' </summary>
    Private Sub fp_GetVendorSecurity(ByVal UID As String)

        ' Fourteen one-digit flags (indexes 0 to 13). All start at 1, so any field the settings
        ' string does not supply counts as allowed.
        Dim Perm(13) As Byte
        Dim ls_SecLevel As String
        Dim lnintIDx, lnintIDx2 As Short

        ' This is the default, and it is kept whenever Session("gb_SecurityOn") is not True.
        Session("AllowAddNew_Vend") = True

        For lnintIDx = 0 To 13
            Perm(lnintIDx) = CType("1", Byte)
        Next

        If Session("gb_SecurityOn") = True Then
            ls_SecLevel = gf_GetSecuritySettings(29, UID, Session("cnGlobal"), True)
            ' Empty fields become 1. Replace resumes after each match, so a run of empties needs
            ' repeated passes. For example "|||" becomes "|1||" after the first pass and "|1|1|"
            ' after the second.
            ls_SecLevel = ls_SecLevel.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Strings.Left(ls_SecLevel, 1) = "|" Then
                ' Mid drops the first and last characters. For example "|1|0|1|" (length 7)
                ' becomes Mid(s, 2, 5) = "1|0|1", which puts every digit at an even offset for the
                ' Step 2 loop.
                ls_SecLevel = Mid(ls_SecLevel, 2, ls_SecLevel.Length - 2)
            End If
            'set No=0 as Default
            For lnintIDx = 0 To Len(Trim(ls_SecLevel)) - 1 Step 2
                Try
                    ' Pre-setting 1 means a failed conversion below still leaves the field
                    ' allowed. The Catch also absorbs an index past 13 when the string has more
                    ' than fourteen fields.
                    Perm(lnintIDx2) = CType("1", Byte)
                Catch
                End Try
                Try
                    ' A "0" character gives 0 (denied). Any non-numeric character throws, and the
                    ' throw is swallowed.
                    Perm(lnintIDx2) = CType(ls_SecLevel.Substring(lnintIDx, 1), Byte)
                Catch

                End Try
                ' This counts fields, not characters. It has no initializer, so it starts at 0.
                ' Tracing "1|0|1": Perm(0)=1, Perm(1)=0, Perm(2)=1.
                lnintIDx2 = lnintIDx2 + 1
            Next

            'AllowAddNew
            If Perm(3) = 0 Then
                ' Only the fourth field decides vendor add-new permission.
                Session("AllowAddNew_Vend") = False
            End If

        End If
    End Sub
    ''' <summary>
    ''' Defaults eleven Session flags to True, then clears each one whose mapped field in the
    ''' employee permission string is 0. Fields 8, 9 and 13 are parsed but never mapped to a flag.
    ''' If field 0 is 0, the response ends here with the permission message.
    ''' </summary>
    Private Sub fp_GetEmployeeSecurity(ByVal UID As String)

        Dim Perm(13) As Byte
        Dim ls_SecLevel As String
        Dim lnintIDx, lnintIDx2 As Short

        ' With security off, every one of these stays True and the user sees and can change all
        ' employees.
        Session("AllowToUse_Emp") = True
        Session("AllowUpdate_Emp") = True
        Session("AllowDelete_Emp") = True
        Session("AllowAddNew_Emp") = True
        Session("AllowReadUpdateDeleteAll_Emp") = True
        Session("AllowGroupToUse_Emp") = True
        Session("AllowGroupUpdate_Emp") = True
        Session("AllowGroupDelete_Emp") = True
        Session("AllowReminders_Emp") = True
        Session("AllowReadRate_Emp") = True
        Session("AllowReadUpdate_Emp_whomIManage") = True

        For lnintIDx = 0 To 13
            Perm(lnintIDx) = CType("1", Byte)
        Next

        If Session("gb_SecurityOn") = True Then
            ' The returned string is normalised and parsed exactly as in fp_GetVendorSecurity.
            ls_SecLevel = gf_GetSecuritySettings(9, UID, Session("cnGlobal"), True)
            ls_SecLevel = ls_SecLevel.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Strings.Left(ls_SecLevel, 1) = "|" Then
                ls_SecLevel = Mid(ls_SecLevel, 2, ls_SecLevel.Length - 2)
            End If
            'set No=0 as Default
            For lnintIDx = 0 To Len(Trim(ls_SecLevel)) - 1 Step 2
                Try
                    Perm(lnintIDx2) = CType("1", Byte)
                Catch
                End Try
                Try
                    Perm(lnintIDx2) = CType(ls_SecLevel.Substring(lnintIDx, 1), Byte)
                Catch

                End Try
                lnintIDx2 = lnintIDx2 + 1
            Next

            'AllowToUse
            If Perm(0) = 0 Then
                Session("AllowToUse_Emp") = False
            End If
            ' Response.End stops the request at this point, so nothing later in Page_Load runs for
            ' a user without field 0.
            If Session("AllowToUse_Emp") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            ElseIf Session("AllowToUse_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = True Then    ''-------- has no access for PR but may have access for master module employees whom he manages
                'do nothing
            End If

            'AllowUpdate
            If Perm(1) = 0 Then
                Session("AllowUpdate_Emp") = False
            End If

            'AllowDelete
            If Perm(2) = 0 Then
                Session("AllowDelete_Emp") = False
            End If

            'AllowAddNew
            If Perm(3) = 0 Then
                Session("AllowAddNew_Emp") = False
            End If

            'AllowReadUpdateDeleteAll
            If Perm(4) = 0 Then
                Session("AllowReadUpdateDeleteAll_Emp") = False
            End If

            'AllowGroupToUse
            If Perm(5) = 0 Then
                Session("AllowGroupToUse_Emp") = False
            End If

            'AllowGroupUpdate
            If Perm(6) = 0 Then
                Session("AllowGroupUpdate_Emp") = False
            End If

            'AllowGroupDelete
            If Perm(7) = 0 Then
                Session("AllowGroupDelete_Emp") = False
            End If

            'AllowReminders
            If Perm(10) = 0 Then
                ' Field 10 is read next; fields 8 and 9 are skipped.
                Session("AllowReminders_Emp") = False
            End If

            'AllowReadRate
            If Perm(11) = 0 Then
                Session("AllowReadRate_Emp") = False
            End If

            'AllowReadUpdate_whomIManage
            If Perm(12) = 0 Then
                ' Field 12 limits listing to the user's own row and the employees they manage;
                ' fp_PopulateEmpGrid reads it.
                Session("AllowReadUpdate_Emp_whomIManage") = False
            End If


        End If
    End Sub

    ''' <summary>
    ''' Page_Load repeats these two assignments on every request, so the add-new controls track
    ''' AllowAddNew_Emp on postbacks too.
    ''' </summary>
    Private Sub fp_ImplementEmployeeSecurity()
        'AddNew
        cmdNew.Enabled = Session("AllowAddNew_Emp")
        lnkNew.Enabled = Session("AllowAddNew_Emp")
    End Sub


    ''' <summary>
    ''' Must run before fp_PopulateEmpGrid, which reads fs_EmpOrderBy, fs_MaxRecords and chk_Status.
    ''' </summary>
    Private Sub fp_GetEmployeeSettings()

        ' The per-user value is what gridEmp_SortCommand saves, such as "EmpLName DESC", which
        ' gives "ORDER BY EmpLName DESC". If nothing is saved, the result is "ORDER BY
        ' EmployeeID".
        Session("fs_EmpOrderBy") = "ORDER BY " & (gf_GetSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", "EmployeeID", True, Session("gs_UserID").ToUpper))

        ' This is a global setting (no user key), and it falls back to Session("MaximumRecords").
        fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        ' The stored "1" or "0" converts implicitly to Boolean, so a user with no saved value
        ' starts with the box unchecked. chk_Status_CheckedChanged writes this value back.
        chk_Status.Checked = gf_GetSettings(Session("cnGlobal"), "SHOW_ACTIVE_EMPLOYEE", "0", True, Session("gs_UserID").ToUpper)

    End Sub

    ''' <summary>
    ''' Sets default captions for thirteen labels and blank field types for five custom fields. It
    ''' then overrides them from CustomLabel rows for the Employee table, matching cFieldName
    ''' case-insensitively against a fixed list. Rows with other names are ignored.
    ''' </summary>
    Private Sub fp_GetEmployeeCustomLabel()

        Dim lnctCommand As OleDb.OleDbCommand
        Dim lsSQLStatement As String
        Dim lnpReader As OleDb.OleDbDataReader = Nothing
        Dim ls_ColumnName As String

        'Initialize the Labels with Default Values
        Session("gs_Employee_CusLabels_1") = "Custom 1"
        Session("gs_Employee_CusLabels_2") = "Custom 2"
        Session("gs_Employee_CusLabels_3") = "Custom 3"
        Session("gs_Employee_CusLabels_4") = "Custom 4"
        Session("gs_Employee_CusLabels_5") = "Custom 5"
        Session("gs_Employee_CusLabels_6") = "Ded Amt 1"
        Session("gs_Employee_CusLabels_7") = "Ded Amt 2"
        Session("gs_Employee_CusLabels_8") = "Other Hours 1"
        Session("gs_Employee_CusLabels_9") = "Other Hours 2"
        Session("gs_Employee_CusLabels_10") = "State"       '-------stateLabel should be StateSubDivision1
        Session("gs_Employee_CusLabels_11") = "Zip"         '-------zipLabel should be ZipCode
        Session("gs_Employee_CusLabels_12") = "Pension"    '-------pensionPercLabel is not used in HeaderDetail table(Client has PensionPerc)
        Session("gs_Employee_CusLabels_13") = "SSN"

        ''--------EmpOther1Type is (F,N,L,B)
        Session("ProOther1Type") = ""
        Session("ProOther2Type") = ""
        Session("ProOther3Type") = ""
        Session("ProOther4Type") = ""
        Session("ProOther5Type") = ""

        lsSQLStatement = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType" & _
                " FROM CustomLabel WHERE cTableName = " & ("'Employee'")
        lnctCommand = New OleDb.OleDbCommand(lsSQLStatement, Session("cnGlobal"))

        ' Any database error is swallowed, leaving the defaults set above in place.
        Try
            lnpReader = lnctCommand.ExecuteReader

            While lnpReader.Read
                ls_ColumnName = CStr(lnpReader.Item("cFieldName")).ToUpper

                Select Case ls_ColumnName
                    Case "OTHER1"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_1") = lnpReader.Item("cFieldCaption")
                        ' Concatenating "" turns a DBNull type into an empty string, so each type
                        ' key always holds a string.
                        Session("ProOther1Type") = lnpReader.Item("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_2") = lnpReader.Item("cFieldCaption")
                        Session("ProOther2Type") = lnpReader.Item("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_3") = lnpReader.Item("cFieldCaption")
                        Session("ProOther3Type") = lnpReader.Item("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_4") = lnpReader.Item("cFieldCaption")
                        Session("ProOther4Type") = lnpReader.Item("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_5") = lnpReader.Item("cFieldCaption")
                        Session("ProOther5Type") = lnpReader.Item("cFieldType") & ""
                    Case "DEDUCT1AMT"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_6") = lnpReader.Item("cFieldCaption")
                    Case "DEDUCT2AMT"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_7") = lnpReader.Item("cFieldCaption")
                    Case "OTHERHRS1"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_8") = lnpReader.Item("cFieldCaption")
                    Case "OTHERHRS2"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_9") = lnpReader.Item("cFieldCaption")
                    Case "STATE LABEL"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_10") = lnpReader.Item("cFieldCaption")
                    Case "ZIP LABEL"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_11") = lnpReader.Item("cFieldCaption")
                    Case "PENSIONPERC"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_12") = lnpReader.Item("cFieldCaption")
                    Case "SSN LABEL"
                        If Not IsDBNull(lnpReader.Item("cFieldCaption")) Then Session("gs_Employee_CusLabels_13") = lnpReader.Item("cFieldCaption")
                End Select
            End While

        Catch ex As Exception
            ' There is no need for the app to panic. So don't do any thing just let the by Default Labels Shound On the Grid Lable.
        Finally
            ' The reader is Nothing when ExecuteReader threw, hence the check before Close.
            If lnpReader IsNot Nothing Then lnpReader.Close()
            lnpReader = Nothing
            lnctCommand.Dispose()
            lnctCommand = Nothing
            lsSQLStatement = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Wires client-side handlers onto the help controls and the search box. Only attributes are
    ''' added; no server events are involved.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/employee/employee_list.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/employee/employee_list.htm',false);return false;")

        ' Clicking the box clears any placeholder text, such as "Search ID" set by
        ' gridEmp_SortCommand. This relies on the rendered element id being txtFind.
        txtFind.Attributes.Add("onclick", "javascript:document.getElementById('txtFind').value='';")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")

    End Sub

    ''' <summary>
    ''' Resets the page and page size, sets the grid's virtual count, and builds the
    ''' permission-scoped SELECT. It saves that SELECT as fs_EmpSelect and the full statement as
    ''' fs_EmpsSQL, then binds the requested page. fs_EmpWhere is not appended here, so calls from
    ''' delete, page-size or checkbox changes list employees without the find filter.
    ''' </summary>
    Private Sub fp_PopulateEmpGrid(Optional ByVal PageNumber As Integer = 0)
        Dim ls_Query As String
        Dim i As Integer
        Dim RecCount As Integer
        Dim OrderByStatement As String
        Dim lobjCommand As OleDb.OleDbCommand

        If PageNumber = 0 Then
            gridEmp.CurrentPageIndex = 0
        Else
            gridEmp.CurrentPageIndex = PageNumber
        End If
        ' The drop-down value is converted implicitly to the page size; gf_GetDataTable below
        ' receives the same value.
        gridEmp.PageSize = ddRows.SelectedValue

        ''''''''''''''''''Fetching the Total No. Of Records form the DataBase''''''''''''''''''
        ls_Query = "SELECT COUNT(*) FROM Employee WHERE IsSub <> -1;"

        ' The count covers all non-sub employees, ignoring the active filter and permission scope.
        ' The pager can therefore show more pages than the scoped query fills.
        lobjCommand = New OleDb.OleDbCommand(ls_Query, Session("cnGlobal"))

        ' Any exception from here on is discarded, and the grid keeps whatever it was bound to
        ' before.
        Try
            If Not IsDBNull(lobjCommand.ExecuteScalar) Then
                ' A DBNull count falls back to 1, so the pager always has at least one item.
                RecCount = lobjCommand.ExecuteScalar
            Else
                RecCount = 1
            End If
            lobjCommand.Dispose()
            lobjCommand = Nothing

            gridEmp.VirtualItemCount = RecCount


            If RecCount > 0 Then
                ' The grid is only ever made visible here, never hidden.
                gridEmp.Visible = True
            End If

            ' UCase makes the check case-insensitive. This user sees every non-sub employee,
            ' filtered only by the active checkbox.
            If UCase(Session("gs_UserID")) = "SUPERVISOR" Then
                If chk_Status.Checked Then
                    ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                               " FROM Employee" & _
                               " WHERE IsSub <> -1 AND Status = 'Active' "
                Else
                    ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                          " FROM Employee" & _
                          " WHERE IsSub <> -1  "
                End If
            Else    'I can not access to PR (Employee module but I can access master module employee form 
                ' The three blocks after this one together cover every combination of
                ' AllowReadUpdateDeleteAll_Emp and AllowReadUpdate_Emp_whomIManage. Since each
                ' overwrites ls_Query, the last one that matches decides the query.
                If Session("AllowToUse_Emp") = True And UCase(Session("gs_UserID")) <> "SUPERVISOR" Then
                    ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                   " FROM Employee" & _
                   " WHERE IsSub <>  -1   "
                    If chk_Status.Checked Then
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                     " FROM Employee" & _
                     " WHERE IsSub <>  -1 AND Status = 'Active'   "
                    End If
                Else
                    If chk_Status.Checked Then
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                     " FROM Employee" & _
                     " WHERE IsSub <> -1 AND Status = 'Active' "
                    Else
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                                " FROM Employee" & _
                                " WHERE IsSub <> -1  "
                    End If
                End If

                ' Manager scope: for user ABC with active-only checked, the filter is IsSub <> -1
                ' AND Status = 'Active' AND (EmpManager='ABC' OR Employee.EmployeeID ='ABC').
                If Session("AllowReadUpdate_Emp_whomIManage") = True And Session("AllowReadUpdateDeleteAll_Emp") = False Then
                    If chk_Status.Checked Then
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                    " FROM Employee WHERE IsSub <> -1 AND Status = 'Active' AND  (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')"
                    Else
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                   " FROM Employee WHERE IsSub <> -1 AND (EmpManager='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' OR Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "')"
                    End If
                End If

                ' Full access wins over the manager scope above, because this block runs later and
                ' overwrites ls_Query.
                If Session("AllowReadUpdateDeleteAll_Emp") = True Then
                    If chk_Status.Checked Then
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                                   " FROM Employee" & _
                                   " WHERE  IsSub <> -1 AND Status = 'Active' "
                    Else
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" & _
                          " FROM Employee" & _
                          " WHERE  IsSub <> -1  "
                    End If
                End If
                ' With neither flag set, the user sees only the row whose EmployeeID equals their
                ' own user ID.
                If Session("AllowReadUpdateDeleteAll_Emp") = False And Session("AllowReadUpdate_Emp_whomIManage") = False Then
                    If chk_Status.Checked Then
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" &
                " FROM Employee WHERE Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub <> -1  AND Status = 'Active' "
                    Else
                        ls_Query = "SELECT Employee.EmployeeID,Employee.EmpFName,Employee.EmpLName,Employee.EmpDepartment,Employee.EmpTitle,Employee.Status" &
                " FROM Employee WHERE Employee.EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND IsSub <> -1  "
                    End If
                End If
            End If

            ' The SELECT is stored without a filter or ordering, so cmdFind_Click and
            ' gridEmp_SortCommand can append fs_EmpWhere and fs_EmpOrderBy to it.
            Session("fs_EmpSelect") = ls_Query

            If Session("fs_EmpOrderBy") <> "" Then
                OrderByStatement = Session("fs_EmpOrderBy")
            Else
                ' Used only when no ordering was loaded or chosen for the session.
                OrderByStatement = " ORDER BY LastUpdated DESC"
            End If


            Session("fs_EmpsSQL") = ls_Query & OrderByStatement & ";"

            ' The page index, page size and fs_MaxRecords are passed along; paging itself happens
            ' inside ControlHoursChecker.
            dt = ControlHoursChecker.gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)

            Me.fp_BindGrid(gridEmp, dt)

        Catch ex As Exception

        Finally
            ls_Query = Nothing
            OrderByStatement = Nothing
            RecCount = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Every place that binds gridEmp goes through here, so the Session ID table always matches the
    ''' page just bound.
    ''' </summary>
    Private Sub fp_BindGrid(gridEmp As System.Web.UI.WebControls.DataGrid, pDT As DataTable)
        Call ControlHoursChecker.BindGrid(gridEmp, pDT)

        fp_CopyEmpIDToHashtable(pDT)
    End Sub

    ''' <summary>
    ''' Keys are "EmpID" plus the row index within the bound page. For example, rows E10 and E11
    ''' give EmpID0 to E10 and EmpID1 to E11. Null or empty IDs (null &amp; "" is "") are skipped,
    ''' leaving a gap in the key numbers. A fresh table replaces the previous one on each call.
    ''' </summary>
    Private Sub fp_CopyEmpIDToHashtable(pdt As DataTable)
        Dim hashtableEmpID As New Hashtable
        For i As Int32 = 0 To pdt.Rows.Count - 1
            If pdt.Rows(i)("EmployeeID") & "" <> "" Then
                hashtableEmpID.Add("EmpID" & i, pdt.Rows(i)("EmployeeID"))
            End If
        Next i
        Session("hashtableEmpID") = hashtableEmpID
    End Sub


    Protected Sub gridEmp_DeleteCommand(ByVal source As Object, ByVal e As DataGridCommandEventArgs) Handles gridEmp.DeleteCommand
        ' Cells(1) is assumed to hold the employee ID, so this depends on the column order in the
        ' grid markup. fp_DeleteCP reads the ID from Session rather than from a parameter.
        Session("txtEmpID") = e.Item.Cells(1).Text
        fp_DeleteCP()
    End Sub
    Protected Sub gridEmp_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridEmp.ItemDataBound

        ' Cells(6) is compared as the status text. Inactive and Terminated rows are both shown in
        ' grey (128,128,128) with a matching tooltip.
        If e.Item.Cells(6).Text = "Inactive" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
        If e.Item.Cells(6).Text = "Terminated" Then
            e.Item.ToolTip = "Terminated"
            e.Item.ForeColor = Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
        ' Only data and edit rows contain imgDeleteButton. When the browser confirm returns false,
        ' the postback is cancelled.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")

            ' Without delete permission, the button is disabled on each row, so
            ' gridEmp_DeleteCommand cannot be raised from it.
            If Not Session("AllowDelete_Emp") Then
                CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), System.Web.UI.WebControls.ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Selecting a row only records the ID and Edit mode in Session; there is no navigation here.
    ''' </summary>
    Private Sub gridEmp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmp.SelectedIndexChanged

        'AddNew
        cmdNew.Enabled = Session("AllowAddNew_Emp")
        lnkNew.Enabled = Session("AllowAddNew_Emp")

        Dim EmpID As String

        EmpID = gridEmp.SelectedItem.Cells(1).Text

        Session("txtEmpID") = EmpID
        Session("EmpMode") = "Edit"

    End Sub
    Private Sub fp_NavigateToHome()
        ' Every error in this method is ignored.
        On Error Resume Next

        dt = Nothing
        MaintainScrollPositionOnPostBack = False
        ' RegisterClientScriptBlock emits only the first block for a given type and key per
        ' request. Every alert in this class shares the "Alert Message" key, so the first one
        ' registered in a request is the one sent.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    ''' <summary>
    ''' Runs the delete steps in order: project-manager check, Employee row, grid refresh, WebUsers,
    ''' ProjectControl, SecurityTable, EmployeeGroupDetail, then the event log. The related deletes
    ''' run whatever the first delete returned.
    ''' </summary>
    Private Sub fp_DeleteCP()

        Dim lnintRes As Short   'Holds the Returned Value from the Delete

        ' No transaction wraps these steps. An exception stops the remaining deletes, but those
        ' already executed stay, and no message is shown.
        Try
            ' If the employee is referenced in Client or Project, the alert has already been
            ' queued and nothing is deleted.
            If Me.lf_IsNotEmpManager(Session("txtEmpID")) = False Then
                Exit Sub
            End If
            lnintRes = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "Employee", Session("gs_DataProvider"), Session("cnGlobal"))

            ' The grid is refreshed, on its current page, only when gf_DeleteRecord returns 0.
            If lnintRes = 0 Then
                'The value 0 represents gblnFALSE and -1 represents  gblnTRUE
                fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
                gridEmp.SelectedIndex = -1

            End If

            '-----Delete EmployeeID by ProductCode in WebUsers Table------
            Dim ls_SQL As String = "Delete from WebUsers Where EmployeeID = ? AND Misc1=?"
            ' OleDb binds ? placeholders by position, not by name, so the order of AddWithValue
            ' calls must match the order of the placeholders.
            Dim lcmdASQL As New OleDb.OleDbCommand(ls_SQL, Session("cnGlobal"))
            lcmdASQL.Parameters.AddWithValue("@EmployeeID", Session("txtEmpID").Trim)
            ' Only WebUsers rows whose Misc1 equals the session's ProdCode are removed.
            lcmdASQL.Parameters.AddWithValue("@Misc1", Session("ProdCode").Trim)
            lcmdASQL.ExecuteNonQuery()

            ' Removes ProjectControl rows of ControlType 1 whose ControlID is this employee ID.
            ls_SQL = "DELETE FROM ProjectControl WHERE ControlType=1 AND ControlID = ?"
            lcmdASQL = New OleDb.OleDbCommand(ls_SQL, Session("cnGlobal"))
            lcmdASQL.Parameters.AddWithValue("@ControlID", Session("txtEmpID").Trim)
            lcmdASQL.ExecuteNonQuery()

            ' lnintRes is overwritten by each of these deletes, so only the EmployeeGroupDetail
            ' result is checked below.
            lnintRes = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "SecurityTable", Session("gs_DataProvider"), Session("cnGlobal"))

            lnintRes = gf_DeleteRecord(Session("txtEmpID"), "EmployeeID", "EmployeeGroupDetail", Session("gs_DataProvider"), Session("cnGlobal"))

            If lnintRes = 0 Then
                'The value 0 represents gblnFALSE and -1 represents  gblnTRUE
            End If

            ' Logging failures are caught here so they do not reach the outer Catch.
            Try

                ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString(), "Employee", "Delete", Session("txtEmpID").Trim & " ")
            Catch ex1 As Exception

            End Try

        Catch ex As Exception   '---------Can not be (employee is assigned as project manager )

        Finally
            lnintRes = Nothing

        End Try
    End Sub

    ''' <summary>
    ''' Returns False when the ID appears as EmployeeID in Client or in Project, queuing the same
    ''' alert for both cases. Any non-empty scalar result counts as a match.
    ''' </summary>
    Private Function lf_IsNotEmpManager(ByVal strID As String) As Boolean
      
        Dim strSQL As String = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) <> "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('The Employee is assigned as a Project Manager.Before deleting the employee,you should first assign a new project manager.'); </script>")
            Return False
        Else
            strSQL = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
            If gf_ExecuteQueryScalar(strSQL, Session("cnGlobal")) <> "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('The Employee is assigned as a Project Manager.Before deleting the employee,you should first assign a new project manager.'); </script>")
                Return False
            Else
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Changing rows-per-page always returns to the first page. fp_PopulateEmpGrid sets PageSize
    ''' again from the same value.
    ''' </summary>
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged


        gridEmp.CurrentPageIndex = 0
        gridEmp.PageSize = ddRows.SelectedValue
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' Builds a LIKE filter on the current sort column and counts matches among Active and Inactive
    ''' employees. With no matches, it shows an alert, rebinds the unfiltered list and clears the
    ''' box. Otherwise it sets the pager count and binds page 0 of the permission-scoped select plus
    ''' the filter and ordering.
    ''' </summary>
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim i As Int32
        Dim ls_EmpID As String

        ' EmpSortField is set by gridEmp_SortCommand; until a column is sorted, the search runs on
        ' EmployeeID.
        If Session("EmpSortField") = "" Then
            Session("EmpSortField") = "EmployeeID"
        End If

        If Session("EmpSortField") = "" Then
            Session("EmpSortField") = "EmployeeID"
        End If

        'set Mode to blank as user is doing find opertion not save operation
        Session("EmpMode") = ""

        ' A lone "[" or single quote is treated as an empty search and clears the filter.
        If txtFind.Text = "[" Or txtFind.Text = "'" Then
            txtFind.Text = ""
        End If

        If txtFind.Text <> "" Then
            ' With sort field EmpLName and text "smi", this gives " AND (EmpLName Like '%smi%') ".
            ' The leading AND lets it follow both the count query's WHERE and fs_EmpSelect's
            ' WHERE.
            Session("fs_EmpWhere") = " AND (" & Session("EmpSortField") & " Like '%" & Replace(txtFind.Text, "'", "''") & "%') "
        Else
            Session("fs_EmpWhere") = ""
        End If

        ' This count restricts to Active or Inactive status rather than using the
        ' permission-scoped select, so it can differ from the rows the grid query returns.
        Dim ls_Query As String = "SELECT COUNT(*) FROM Employee where (Status = 'Active' OR Status = 'Inactive')" & Session("fs_EmpWhere")
        Dim lcmdCheck As New OleDb.OleDbCommand(ls_Query, Session("cnGlobal"))

        Try
            If Not IsDBNull(lcmdCheck.ExecuteScalar) Then
                i = lcmdCheck.ExecuteScalar

                If i = 0 Then

                    lcmdCheck.Dispose()
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")

                    ' The unfiltered list is rebuilt, but fs_EmpWhere still holds the filter, and
                    ' gridEmp_SortCommand appends it on the next sort.
                    Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpOrderBy") & ";"   '' for fp_PopulateEmpGrid

                    gridEmp.CurrentPageIndex = 0
                    dt = ControlHoursChecker.gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)

                    Me.fp_BindGrid(gridEmp, dt)
                    gridEmp.SelectedIndex = -1
                    txtFind.Text = ""
                    Exit Sub
                Else
                    ' The pager count comes from the status-restricted count above, not from the
                    ' rows the scoped query returns.
                    gridEmp.VirtualItemCount = i
                End If

                ' The statement is saved so that gridEmp_PageIndexChanged pages through the same
                ' filtered, ordered result.
                Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpWhere") & Session("fs_EmpOrderBy") & ";"

                gridEmp.CurrentPageIndex = 0
                dt = ControlHoursChecker.gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), 0, ddRows.SelectedValue, Session("MaximumRecords"), False)
                Dim rowcount As Int16
                ' An empty page can still occur here because the count and the scoped query use
                ' different WHERE clauses.
                rowcount = dt.Rows.Count

                If rowcount = 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                End If

                Me.fp_BindGrid(gridEmp, dt)
                gridEmp.SelectedIndex = -1
            Else
                ' A DBNull count keeps a one-item pager and only shows the alert; the grid is not
                ' rebound.
                Dim RecCount As Integer = 1
                gridEmp.VirtualItemCount = RecCount
                gridEmp.SelectedIndex = -1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Employee_Employee), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

            lcmdCheck.Dispose()
            lcmdCheck = Nothing

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Re-queries with the stored fs_EmpsSQL, so the current filter and ordering carry across
    ''' pages. The new index is also kept in Session("emp_PageNumber").
    ''' </summary>
    Private Sub gridEmp_PageIndexChanged(ByVal source As Object, ByVal e As DataGridPageChangedEventArgs) Handles gridEmp.PageIndexChanged
        gridEmp.CurrentPageIndex = e.NewPageIndex

        Session("emp_PageNumber") = e.NewPageIndex

        dt = ControlHoursChecker.gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), e.NewPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)

        Me.fp_BindGrid(gridEmp, dt)
        gridEmp.SelectedIndex = -1

    End Sub

    ''' <summary>
    ''' Clicking the column that was sorted last flips its direction; any other column starts
    ''' ascending. For example, clicking EmpLName twice gives "EmpLName ASC" and then "EmpLName
    ''' DESC". The result becomes the ordering for find and paging, and it is saved as the user's
    ''' default.
    ''' </summary>
    Private Sub gridEmp_SortCommand(ByVal source As Object, ByVal e As DataGridSortCommandEventArgs) Handles gridEmp.SortCommand
        Dim ls_Query As String
        Dim ls_SortText As String
        Dim ls_NewSortOrder As String

        If Session("fs_EmpLastSortField") = e.SortExpression.ToString Then
            If Session("fs_EmpLastSortOrder") = "ASC" Then
                ls_SortText = e.SortExpression.ToString & " DESC"
                Session("fs_EmpLastSortOrder") = "DESC"
            Else
                ls_SortText = e.SortExpression.ToString & " ASC"
                Session("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            ls_SortText = e.SortExpression.ToString & " ASC"
            Session("fs_EmpLastSortOrder") = "ASC"
        End If

        ' This sets the column that cmdFind_Click searches, so sorting also changes what Find
        ' matches.
        Session("EmpSortField") = e.SortExpression.ToString

        ''Aiming to avoid ugly a lot code this based on user confirmation to leave it death 
        Select Case CStr(Session("EmpSortField"))
            ' The find box text becomes a placeholder naming the searched column; any other sort
            ' field shows "Search ID".
            Case "EmpLName"
                txtFind.Text = "Search Last Name"
            Case "EmpFName"
                txtFind.Text = "Search First Name"
            Case "EmpDepartment"
                txtFind.Text = "Search Department"
            Case "EmpTitle"
                txtFind.Text = "Search Title"
            Case Else
                txtFind.Text = "Search ID"
        End Select

        Session("fs_EmpOrderBy") = " ORDER BY " & ls_SortText
        ' The current filter is kept, and the query below fetches the current page index rather
        ' than returning to page 0.
        Session("fs_EmpsSQL") = Session("fs_EmpSelect") & Session("fs_EmpWhere") & Session("fs_EmpOrderBy") & ";"


        dt = ControlHoursChecker.gf_GetDataTable(Session("cnGlobal"), Session("fs_EmpsSQL"), gridEmp.CurrentPageIndex, ddRows.SelectedValue, Session("MaximumRecords"), False)
        Me.fp_BindGrid(gridEmp, dt)

        ' Recorded only after the rebind, so the next click compares against this column. The sort
        ' text is then saved per user under EMP_GRID_SORTFLD and reloaded by
        ' fp_GetEmployeeSettings.
        Session("fs_EmpLastSortField") = e.SortExpression.ToString
        gridEmp.SelectedIndex = -1

        ''Grid Suttings of SortField Update through User Level.
        gf_WriteSettings(Session("cnGlobal"), "EMP_GRID_SORTFLD", ls_SortText, True, Session("gs_UserID").ToUpper)

    End Sub

    ''' <summary>
    ''' Rebinds from page 0 with the new checkbox state, then saves "1" or "0" per user, which
    ''' fp_GetEmployeeSettings reads back on the next first load.
    ''' </summary>
    Protected Sub chk_Status_CheckedChanged(sender As Object, e As EventArgs) Handles chk_Status.CheckedChanged

        gridEmp.CurrentPageIndex = 0
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)

        ''Grid Suttings of !show all Update through User Level.       
        If chk_Status.Checked Then
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EMPLOYEE", "1", True, UCase(Session("gs_UserID")))
        Else
            gf_WriteSettings(Session("cnGlobal"), "SHOW_ACTIVE_EMPLOYEE", "0", True, UCase(Session("gs_UserID")))
        End If

    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A stored ID that does not match the current SessionID, including one that is missing,
        ' ends the request with the expiry message.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The module-level flag is checked on every request, before any of the page's own
        ' permission parsing.
        If Session("MainSecurity_EMPLOYEE") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        ' The hidden field passes the session's decimal count to client script.
        txtDecPlaces.Value = Session("No_Decimals")

        gp_AddGlobalClientVar(Me.Page)

        ' The Session flags and query parts set in this block are what later postback handlers
        ' rely on.
        If Not Me.Page.IsPostBack Then

            Session("EmpMode") = ""
            Session("fs_EmpWhere") = ""

            ' The two security parsers must run before fp_ImplementEmployeeSecurity and
            ' fp_PopulateEmpGrid, which read the flags they set. The employee parser can end the
            ' response itself.
            fp_GetEmployeeSecurity(Session("gs_UserID").ToString)
            fp_GetVendorSecurity(Session("gs_UserID").ToString)
            fp_ImplementEmployeeSecurity()
            fp_ControlAttributes()

            Session("fs_EmpLastSortOrder") = "ASC"
            fp_GetEmployeeCustomLabel()

            'Fill Custom Label Values
            If Session("gs_Employee_CusLabels_0") & "" <> "" Then
                ' This runs only when Session holds a non-empty index-0 caption;
                ' fp_GetEmployeeCustomLabel assigns indexes 1 to 13.
                gridEmp.Columns(1).HeaderText = Session("gs_Employee_CusLabels_0") & " ID:"
                txtFind.Text = "Search Item.."

            End If

            ' Settings are loaded before the first populate because they supply the ordering, the
            ' record limit and the checkbox state it uses.
            fp_GetEmployeeSettings()
            fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)

            gp_MessageAlert(5, Me.Page, False)

        End If

        ' This runs on every request, so the add-new controls match AllowAddNew_Emp after any
        ' handler, such as gridEmp_SelectedIndexChanged.
        cmdNew.Enabled = Session("AllowAddNew_Emp")
        lnkNew.Enabled = Session("AllowAddNew_Emp")

        Dim i As Short

        ' A stored 0 falls back to 2. For example, a setting of "3" gives 3, and "0" gives 2.
        i = gf_GetSettings(Session("cnGlobal"), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        If i <> 0 Then
            Session("Decimal_Places") = i
        Else
            Session("Decimal_Places") = 2
        End If

    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers, so the print controls reflect the final
    ''' AllowToUse_Emp for the request.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        cmdPrint.Enabled = Session("AllowToUse_Emp")
        lnkPrint.Enabled = Session("AllowToUse_Emp")
    End Sub

    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
        cmdNew.Enabled = True
        lnkNew.Enabled = True
    End Sub

    ''' <summary>
    ''' EmpMode is left as it is: Edit after a row selection, or empty after load or Find.
    ''' </summary>
    Protected Sub cmdNew_Click(sender As Object, e As ImageClickEventArgs) Handles cmdNew.Click
        Response.Redirect("EmployeeView.aspx")
    End Sub

    Protected Sub lnkNew_Click(sender As Object, e As EventArgs) Handles lnkNew.Click
        Response.Redirect("EmployeeView.aspx")
    End Sub

    ''' <summary>
    ''' The report is looked up by this exact name, so the string must match the report's registered
    ''' name.
    ''' </summary>
    Protected Sub cmdPrint_Click(sender As Object, e As ImageClickEventArgs) Handles cmdPrint.Click
        ''Report Name as in the ReportLB
        gp_OpenReport("Employee Master File(Details)", Session, Me.Page, True, False)
    End Sub

    Protected Sub lnkPrint_Click(sender As Object, e As EventArgs) Handles lnkPrint.Click
        ''Report Name as in the ReportLB
        gp_OpenReport("Employee Master File(Details)", Session, Me.Page, True, False)
    End Sub

    ''' <summary>
    ''' Clears ViewBYAssign before the client-side logout navigation is registered.
    ''' </summary>
    Protected Sub lnkClose_Click(sender As Object, e As EventArgs) Handles lnkClose.Click
        Session("ViewBYAssign") = ""
        fp_NavigateToHome()
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As ImageClickEventArgs) Handles cmdClose.Click
        Session("ViewBYAssign") = ""
        fp_NavigateToHome()
    End Sub


End Class
End Namespace
