Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports System.Math
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace RenneLin
Partial Public Class Vendor_Vendor
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Holds the table most recently bound to gridEmp during the current request; each grid refresh
    ''' (populate, search, page, sort) overwrites it before passing it to fp_BindGrid.
    ''' </summary>
    Private dt As DataTable = New DataTable  ' declare at top as a module variable.
    ''' <summary>
    ''' Set only by fp_GetEmployeeSettings, which runs on the first load. A new page instance is
    ''' created for every request, so on postbacks this keeps its default of 0 when
    ''' fp_PopulateEmpGrid passes it to gf_GetDataTable.
    ''' </summary>
    Private fs_MaxRecords As Integer 'variable to hold maximum records to display in grid
    Dim todayDate As Date
    Dim TempDate() As String
    Private ls_empHireDate As Date
    Private ls_empRaiseDate As String
    Private ls_empReleaseDate As String
    Private ls_empDate As String
    Private ls_empImpDate As String
    Private designerPlaceholderDeclaration As System.Object

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    End Sub
    'To get hidden securities
    Private Sub fp_GetVendorSecurity(ByVal UID As String)
        ' Acs holds one flag per permission slot (indexes 0 to 5, six in all). Each slot starts at
        ' 1 (allowed), so a slot the stored settings do not cover stays permitted.
        Dim Acs(5) As Byte
        Dim Acss As String
        Dim i As Int16
        Dim Y As Int16
        ' Every permission starts out granted. If gb_SecurityOn is not True, the block below is
        ' skipped and these grants stand.
        Session.Item("AllowRead_Vendor") = True
        Session.Item("AllowUpdate_Vendor") = True
        Session.Item("AllowDelete_Vendor") = True
        Session.Item("AllowAddNew_Vendor") = True
        Session.Item("AllowReadUpdateDel_For_Emp") = True
        For i = 0 To Acs.Length - 1
            Acs(i) = "1"
        Next
        If Session.Item("gb_SecurityOn") = True Then
            ' The settings come back as a "|"-delimited list of single-character flags. Empty
            ' fields show up as "||" and are filled with "1" below.
            Acss = ControlHoursChecker.gf_GetSecuritySettings(29, UID, Session.Item("cnGlobal"), True)
            ' One Replace pass cannot fill adjacent empty fields, because matches do not overlap.
            ' For "|||" the first pass gives "|1||" and the second gives "|1|1|". The three passes
            ' fill runs of up to three consecutive empty fields.
            Acss = Acss.Replace("||", "|1|")
            'The second replacement is to replace MD delimited number
            Acss = Acss.Replace("||", "|1|")
            Acss = Acss.Replace("||", "|1|")
            ' When the list starts with "|", Mid drops both the first and the last character. For
            ' example, "|1|0|1|" becomes "1|0|1", so the flags sit at even offsets.
            If Left(Acss, 1) = "|" Then
                Acss = Mid(Acss, 2, Acss.Length - 2)
            End If
            Try
                ' Stepping by 2 reads only the flag characters. For "1|0|1|1|1", offsets 0, 2, 4,
                ' 6 and 8 yield Acs = 1, 0, 1, 1, 1. Y counts flags read and starts at 0 by
                ' default.
                For i = 0 To ((Len(Trim(Acss))) - 1) Step 2
                    Try
                        ' Each slot is reset to 1 before being overwritten. Once Y passes 5, both
                        ' assignments throw and the empty Catch blocks discard the extra flags.
                        Acs(Y) = "1"
                    Catch
                    End Try
                    Try
                        ' The one-character string converts to a Byte, so "0" becomes 0 and "1"
                        ' becomes 1. A non-digit character throws, and the slot keeps the 1 set
                        ' just above.
                        Acs(Y) = Acss.Substring(i, 1)
                    Catch
                    End Try
                    Y = Y + 1
                Next
            Catch ex As Exception
            End Try
            '"V", "Vendor", "Vendor Maintenance", "Read,Update,Delete,Add New,ReadUpdateDeleteAll_For_Emp"
            If Acs(0) = 0 Then
                Session.Item("AllowRead_Vendor") = False
            End If
            ' Without read permission the request stops here: the permission message is written
            ' and Response.End ends the response, so no later code in the page lifecycle runs.
            If Session.Item("AllowRead_Vendor") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' Slots 1 to 4 map in order to update, delete, add-new and the own-record-only flag
            ' that fp_PopulateEmpGrid uses to restrict the grid to the user's own ID.
            If Acs(1) = 0 Then
                Session.Item("AllowUpdate_Vendor") = False
            End If
            If Acs(2) = 0 Then
                Session.Item("AllowDelete_Vendor") = False
            End If
            If Acs(3) = 0 Then
                Session.Item("AllowAddNew_Vendor") = False
            End If
            If Acs(4) = 0 Then
                Session.Item("AllowReadUpdateDel_For_Emp") = False
            End If

        End If

    End Sub
    Private Sub fp_ImplementVendorSecurity()
        ' Links the New image button and the New link to the add-new permission. Page_Load,
        ' fp_CancelCP and gridEmp_SelectedIndexChanged apply the same rule again.
        cmdNew.Enabled = Session.Item("AllowAddNew_Vendor")
        lnkNew.Enabled = Session.Item("AllowAddNew_Vendor")
    End Sub
    'To get employee settings from DB
    Private Sub fp_GetEmployeeSettings()
        ' The per-user sort setting defaults to "EmployeeID", so fs_EmpOrderBy normally becomes
        ' "ORDER BY EmployeeID". gridEmp_SortCommand writes this setting back, which restores the
        ' user's last sort on their next visit.
        Session.Item("fs_EmpOrderBy") = "ORDER BY " & ControlHoursChecker.gf_GetSettings(Session.Item("cnGlobal"), "EMP_GRID_SORTFLD", "EmployeeID", True, Session.Item("gs_UserID").ToUpper)
        fs_MaxRecords = ControlHoursChecker.gf_GetSettings(Session.Item("cnGlobal"), "MAX_RECORDS", Session.Item("MaximumRecords"), False, "")
        ' The stored "0" or "1" string converts to False or True, so the active-only filter the
        ' user last chose (saved by chk_Status_CheckedChanged) is restored before the grid is
        ' first filled.
        chk_Status.Checked = ControlHoursChecker.gf_GetSettings(Session.Item("cnGlobal"), "SHOW_ACTIVE_VENDOR", "0", True, Session.Item("gs_UserID").ToUpper)
    End Sub
    'To get Vendor custom label
    Private Sub fp_GetVendorCustomLabel()
        Dim dr As OleDb.OleDbDataReader = Nothing
        'Custom Labels

        Session.Item("gs_Vendor_CusLabels_1") = "Custom 1"
        Session.Item("gs_Vendor_CusLabels_2") = "Custom 2"
        Session.Item("gs_Vendor_CusLabels_3") = "Custom 3"
        Session.Item("gs_Vendor_CusLabels_4") = "Custom 4"
        Session.Item("gs_Vendor_CusLabels_5") = "Custom 5"
        Session.Item("gs_Vendor_CusLabels_6") = "Ded Amt 1"
        Session.Item("gs_Vendor_CusLabels_7") = "Ded Amt 2"
        Session.Item("gs_Vendor_CusLabels_8") = "Other Hours 1"
        Session.Item("gs_Vendor_CusLabels_9") = "Other Hours 2"
        Session.Item("gs_Vendor_CusLabels_10") = "State"
        Session.Item("gs_Vendor_CusLabels_11") = "Zip"
        Session.Item("gs_Vendor_CusLabels_12") = "Pension"

        ' The type strings for OTHER1 to OTHER5 start empty and are filled only from CustomLabel
        ' rows. They pair with the caption keys 1 to 5 and act as the type list a validator such
        ' as fp_ValidateProjectOther checks entries against.
        Session.Item("VenOther1Type") = ""
        Session.Item("VenOther2Type") = ""
        Session.Item("VenOther3Type") = ""
        Session.Item("VenOther4Type") = ""
        Session.Item("VenOther5Type") = ""

        Dim ls_SQL As String
        ls_SQL = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Vendor'"

        Dim myCommand As New OleDb.OleDbCommand(ls_SQL, Session.Item("cnGlobal"))
        Dim tmpstring As String

        Try

            dr = myCommand.ExecuteReader
            While dr.Read()
                ' Field names are upper-cased before matching, so the stored name's case does not
                ' matter. Unknown field names fall through the Select and are ignored.
                tmpstring = CStr(dr.Item("cFieldName")).ToUpper
                Select Case tmpstring
                    Case "OTHER1"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_1") = dr.Item("cFieldCaption")
                        End If
                        ' Appending "" turns a DBNull type into an empty string. The type is
                        ' copied even when the caption is null, while the caption keeps its
                        ' default in that case.
                        Session.Item("VenOther1Type") = dr.Item("cFieldType") & ""
                    Case "OTHER2"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_2") = dr.Item("cFieldCaption")
                        End If
                        Session.Item("VenOther2Type") = dr.Item("cFieldType") & ""
                    Case "OTHER3"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_3") = dr.Item("cFieldCaption")
                        End If
                        Session.Item("VenOther3Type") = dr.Item("cFieldType") & ""
                    Case "OTHER4"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_4") = dr.Item("cFieldCaption")
                        End If
                        Session.Item("VenOther4Type") = dr.Item("cFieldType") & ""
                    Case "OTHER5"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_5") = dr.Item("cFieldCaption")
                        End If
                        Session.Item("VenOther5Type") = dr.Item("cFieldType") & ""

                    Case "DEDUCT1AMT"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_6") = dr.Item("cFieldCaption")
                        End If
                    Case "DEDUCT2AMT"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_7") = dr.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS1"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_8") = dr.Item("cFieldCaption")
                        End If
                    Case "OTHERHRS2"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_9") = dr.Item("cFieldCaption")
                        End If
                    Case "STATE LABEL"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_10") = dr.Item("cFieldCaption")
                        End If
                    Case "ZIP LABEL"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_11") = dr.Item("cFieldCaption")
                        End If

                    Case "PENSIONPERC"
                        If Not IsDBNull(dr.Item("cFieldCaption")) Then
                            Session.Item("gs_Vendor_CusLabels_12") = dr.Item("cFieldCaption")
                        End If

                End Select
            End While
        Catch ex As Exception
        Finally
            ' The reader is closed in Finally so the shared session connection is free for the
            ' next command. Any read error has already been discarded by the empty Catch.
            If dr IsNot Nothing Then
                dr.Close()
            End If
            dr = Nothing
            myCommand.Dispose()
            myCommand = Nothing
            ls_SQL = Nothing

        End Try

    End Sub
    Private Sub fp_HideShowControls()

    End Sub
    'To give controls attributes
    Private Sub fp_ControlAttributes()
        ' The client handler opens the help page and returns false, which stops the image button
        ' and link from posting back.
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/vendor/vendor_list.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/vendor/vendor_list.htm',false);return false;")
        ' Clicking the search box empties it, clearing hint text such as "Search Item.." that
        ' Page_Load and gridEmp_SortCommand put there. Blur and keypress run the client-side
        ' cleaners on the typed text.
        txtFind.Attributes.Add("onclick", "javascript:document.getElementById('txtFind').value='';")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' Added for print
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnVendorFocus').value=1;")

    End Sub
    'Fill datagrid control with Vendor data
    Private Sub fp_PopulateEmpGrid(Optional ByVal PageNumber As Integer = 0)
        Dim ls_sql As String
        Dim li_RecordCount As Integer
        Dim ls_OrderBy As String

        ' Page 0 and any other number are both copied into CurrentPageIndex. The same PageNumber
        ' is also passed to gf_GetDataTable below.
        If PageNumber = 0 Then
            gridEmp.CurrentPageIndex = 0
        Else
            gridEmp.CurrentPageIndex = PageNumber
        End If

        'Read the Page size value from the dropdown and populate the pagesize of the grid with that value
        gridEmp.PageSize = CType(ddRows.SelectedValue, Int32)

        'For updating virtual item count, fast process
        ls_sql = "SELECT COUNT(*) FROM Employee WHERE IsSub =-1;"
        ' The count covers every IsSub = -1 row. The own-ID restriction and the Status filter
        ' applied to the select below are not part of it.
        Dim myCommand As New OleDb.OleDbCommand(ls_sql, Session.Item("cnGlobal"))


        Try
            ' ExecuteScalar runs twice, once for the null test and once for the value. A null
            ' result sets the count to 1 instead.
            If Not IsDBNull(myCommand.ExecuteScalar) Then
                li_RecordCount = CInt(myCommand.ExecuteScalar)
            Else
                li_RecordCount = 1
            End If
            myCommand.Dispose()
            myCommand = Nothing

            ' VirtualItemCount tells the DataGrid how many rows exist in total, so its pager can
            ' offer pages beyond the single page of rows that is bound.
            gridEmp.VirtualItemCount = li_RecordCount
            If li_RecordCount > 0 Then
                gridEmp.Visible = True
            End If

            ' When the own-record flag is off, only the row whose EmployeeID equals the logged-in
            ' user's ID is selected, and chk_Status has no effect.
            If Session.Item("AllowReadUpdateDel_For_Emp") = False Then
                ls_sql = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status FROM Employee WHERE Employee.EmployeeID = '" & Replace(Session.Item("gs_UserID"), "'", "''") & "' AND IsSub = -1 "
            Else
                ls_sql = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub =-1 "
                If chk_Status.Checked = True Then
                    ls_sql = "SELECT Employee.EmployeeID,Employee.EmpCompany,Employee.EmpFName,Employee.EmpLName,Employee.EmpTitle,Employee.Status FROM Employee WHERE IsSub=-1 AND Status = 'Active' "
                End If
            End If
            ' fs_EmpSelect keeps the select without ORDER BY. cmdFind_Click and
            ' gridEmp_SortCommand rebuild fs_EmpsSQL from it as select + where + order.
            Session.Item("fs_EmpSelect") = ls_sql

            ' Every select above ends with a space, so appending "ORDER BY ..." from fs_EmpOrderBy
            ' still forms valid SQL. The LastUpdated ordering is used only when no stored order
            ' exists.
            If Session.Item("fs_EmpOrderBy") <> "" Then
                ls_OrderBy = Session.Item("fs_EmpOrderBy")
            Else
                ls_OrderBy = " ORDER BY LastUpdated DESC"
            End If

            Session.Item("fs_EmpsSQL") = ls_sql & ls_OrderBy & ";"
            ' fs_EmpsSQL is kept in session so gridEmp_PageIndexChanged can fetch other pages of
            ' the same query. The grid's page number, the page size from ddRows and fs_MaxRecords
            ' are passed along with it.
            dt = gf_GetDataTable(Session.Item("cnGlobal"), Session.Item("fs_EmpsSQL"), PageNumber, ddRows.SelectedValue, fs_MaxRecords, True)
            fp_BindGrid(gridEmp, dt)

        Catch ex As Exception

        Finally
            ls_sql = Nothing
            ls_OrderBy = Nothing
            li_RecordCount = Nothing
        End Try


    End Sub
    Private Sub fp_BindGrid(ByVal gridEmp As DataGrid, ByVal pDT As DataTable)
        ' Every grid refresh goes through here, so the session hashtable of IDs always matches the
        ' rows that were last bound.
        Call BindGrid(gridEmp, pDT)
        fp_CopyVenIDToHashtable(pDT)
    End Sub

    'This function copies the Vendor ID to the Hashtable...for manager drop down details
    Private Sub fp_CopyVenIDToHashtable(ByVal pdt As DataTable)
        ' Keys are "VenID" plus the row index, for example "VenID0" and "VenID1". A row with a
        ' blank ID is skipped, which leaves a gap in the numbering. Each call replaces the session
        ' entry entirely.
        Dim hstVenTable As New Hashtable
        For i As Integer = 0 To pdt.Rows.Count - 1
            If pdt.Rows(i).Item("EmployeeID") & "" <> "" Then
                hstVenTable.Add("VenID" & i, pdt.Rows(i).Item("EmployeeID"))
            End If
        Next
        Session.Item("hashtableVenID") = hstVenTable
    End Sub

    Protected Sub gridEmp_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridEmp.DeleteCommand
        ' Cell 1 holds the vendor ID. It is stored in txtEmpID because fp_DeleteCP reads the
        ' target ID from session rather than taking a parameter.
        Session.Item("txtEmpID") = e.Item.Cells(1).Text
        fp_DeleteCP()
    End Sub

    Protected Sub gridEmp_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridEmp.ItemDataBound
        ' Cell 4 holds the Status text. Rows marked "Inactive" get a tooltip and a grey fore
        ' colour.
        If e.Item.Cells(4).Text = "Inactive" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
        ' Header, footer and pager items have no delete button, so only data rows are wired up.
        If e.Item.ItemType = ListItemType.Item Or _
                         e.Item.ItemType = ListItemType.EditItem Or _
                         e.Item.ItemType = ListItemType.AlternatingItem Then
            'Assign client script to delete
            CType(e.Item.FindControl("imgDeleteButton"), WebControls.ImageButton).Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete the current record?');")

            'For Security Reason, "Delete" link in the grid will be disabled if the permission is set to FALSE by user.
            If Not Session.Item("AllowDelete_Vendor") Then
                ' When delete permission is missing, the button is disabled and shows a tooltip,
                ' but it is still rendered.
                CType(e.Item.FindControl("imgDeleteButton"), WebControls.ImageButton).Enabled = False
                CType(e.Item.FindControl("imgDeleteButton"), WebControls.ImageButton).ToolTip = "Delete disabled due to security reason"
            End If
        End If
    End Sub
    Private Sub gridEmp_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridEmp.SelectedIndexChanged
        ' The New controls are re-enabled according to permission before the selection is loaded.
        cmdNew.Enabled = Session.Item("AllowAddNew_Vendor")
        lnkNew.Enabled = Session.Item("AllowAddNew_Vendor")

        ' The selected ID is stored for later handlers, then passed to fp_ProcessSessionVariables,
        ' which loads that record's fields.
        Session.Item("txtEmpID") = gridEmp.SelectedItem.Cells(1).Text
        Dim lsSelected As String
        lsSelected = gridEmp.SelectedItem.Cells(1).Text

        fp_ProcessSessionVariables(True, True, lsSelected)
        Session.Item("EmpMode") = "Edit"
    End Sub

    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        ' pDoReset returns the session to "New" mode with no security template chosen. pDoFlood
        ' with a non-empty pID loads that record's ID and first name into session and switches to
        ' "Edit".
        Dim dr As OleDb.OleDbDataReader
        Dim lsSql As String
        Dim myCommand As OleDb.OleDbCommand
        '** process the empgrid session variables.

        If pDoReset Then
            Session.Item("EmpMode") = "New"
            Session.Item("ddEmpSecurity") = ""
        End If


        If pDoFlood = True Then
            Session.Item("txtEmpID") = pID
            If pID <> "" Then

                ' The ID is passed as an OleDb positional parameter, so quotes inside it need no
                ' escaping.
                lsSql = "SELECT * FROM Employee WHERE EmployeeID = ?;"
                myCommand = New OleDb.OleDbCommand(lsSql, Session.Item("CnGlobal"))
                myCommand.Parameters.AddWithValue("@EmployeeID", pID)
                Try
                    dr = myCommand.ExecuteReader
                    While dr.Read()
                        ' EmpMode becomes "Edit" only when a matching row is read. An unknown ID
                        ' leaves the "New" mode set by the reset.
                        Session.Item("EmpMode") = "Edit"
                        Session.Item("txtVenID") = dr.Item("EmployeeID") & ""
                        Session.Item("txtVenFName") = dr.Item("EmpFName") & ""
                    End While
                    dr.Close()
                    dr = Nothing
                Catch ex As Exception
                Finally
                    lsSql = Nothing
                    myCommand = Nothing
                End Try
            End If
        End If

    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub
    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub
    Private Sub fp_NavigateToHome()
        ' Any error in the steps below is skipped, so the client-side logout script is still
        ' registered even if clearing state fails.
        On Error Resume Next
        dt = Nothing
        'setting session variables to nothing
        fp_KillSessionVariables()
        Me.MaintainScrollPositionOnPostBack = False
        ' The registered script calls LogoutNavigator in the browser, which handles the
        ' navigation. This method does not redirect on the server.
        Me.Page.ClientScript.RegisterClientScriptBlock(Me.GetType, "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")

    End Sub
    Private Sub fp_KillSessionVariables()
        ' Removes every per-record key the vendor and employee edit screens keep in session.
        ' Removing a key that is absent does nothing, so this can run at any time.
        Session.Remove("txtEmpID")
        Session.Remove("IsVendor")


        Session.Remove("txtEmpSS")
        Session.Remove("ddEmpName")
        Session.Remove("txtEmpFName")
        Session.Remove("txtEmpMI")
        Session.Remove("txtEmpLName")
        Session.Remove("ddEmpDep")
        Session.Remove("ddEmpTitle")

        Session.Remove("txtEmpStreet")
        Session.Remove("txtEmpstreet2")

        Session.Remove("txtEmpCity")
        Session.Remove("txtEmpState")
        Session.Remove("txtEmpZip")
        Session.Remove("txtEmpCountry")
        Session.Remove("txtEmpPhone")
        Session.Remove("txtMobNo")
        Session.Remove("txtEmpExt")
        Session.Remove("txtEmpFax")
        Session.Remove("txtEmpEmail")
        Session.Remove("txtEmpOther1")
        Session.Remove("txtEmpOther2")
        Session.Remove("ddEmpManager")
        Session.Remove("ddEmpStatus")

        Session.Remove("ddEmpSecurity")
        Session.Remove("chkEmpBQUser")
        Session.Remove("txtEmpMemo")

        Session.Remove("ddEmpRole")
        Session.Remove("ddSubmitTo")
        Session.Remove("txtEmpBR")
        Session.Remove("txtEmpBROT")
        Session.Remove("txtEmpCR")
        Session.Remove("txtEmpCROT")

        Session.Remove("txtOverHeadMult")
        Session.Remove("ddEmpPayPeriod")
        Session.Remove("txtEmpPayAmt")
        Session.Remove("chkEmpAutoDep")
        Session.Remove("txtEmpAccNo")
        Session.Remove("txtEmpBankRoute")

        Session.Remove("ddHireMonth")
        Session.Remove("ddHireDay")
        Session.Remove("ddHireYear")

        Session.Remove("ddRaiseMonth")
        Session.Remove("ddRaiseDay")
        Session.Remove("ddRaiseYear")

        Session.Remove("ddReleaseMonth")
        Session.Remove("ddReleaseDay")
        Session.Remove("ddReleaseYear")

        Session.Remove("txtEmpPensPerc")
        Session.Remove("txtEmpPensAmt")
        Session.Remove("txtEmpMedPens")
        Session.Remove("txtEmpMedAmt")
        Session.Remove("txtEmpDentalPens")
        Session.Remove("txtEmpDentalAmt")
        Session.Remove("txtEmpVisionPerc")
        Session.Remove("txtEmpVisionAmt")
        Session.Remove("txtEmpDeferPerc")
        Session.Remove("txtEmpDeferAmt")
        Session.Remove("txtEmpCafPerc")
        Session.Remove("txtEmpCafAmt")
        Session.Remove("txtEmpDedAmt1Perc")
        Session.Remove("txtEmpDedAmt1Amt")
        Session.Remove("txtEmpDedAmt2Perc")
        Session.Remove("txtEmpDedAmt2Amt")
        Session.Remove("txtEmpFedStatus")
        Session.Remove("txtEmpFedAllow")
        Session.Remove("txtEmpFedExtra")
        Session.Remove("chkEmpDeffered")
        Session.Remove("chkEmpFuta")
        Session.Remove("chkEmpIncTax")
        Session.Remove("chkEmpMEdicare")
        Session.Remove("chkEmpSocSec")
        Session.Remove("chkEmpPension")

        Session.Remove("txtEmpStateStatus")
        Session.Remove("txtEmpStateAllow")
        Session.Remove("txtEmpStateExtra")
        Session.Remove("txtEmpStateDI")
        Session.Remove("txtStateUnemp")
        Session.Remove("txtEmpStateW2")
        Session.Remove("txtStateWith")
        Session.Remove("txtEmpLocalStatus")
        Session.Remove("txtEmpLocalAllow")
        Session.Remove("txtEmpLocalW2")
        Session.Remove("txtEmpStateDis")
        Session.Remove("txtEmpStateUnemp")
        Session.Remove("txtEmpStateWith")
        Session.Remove("txtEmpStateMisc")

        Session.Remove("txtEmpDetFName")
        Session.Remove("txtempRelation")
        Session.Remove("txtEmpPh")



        Session.Remove("txtEmpVacc")
        Session.Remove("txtEmpHol")
        Session.Remove("txtEmpSick")
        Session.Remove("txtEmpOthHour1")
        Session.Remove("txtEmpOthHour2")
        Session.Remove("txtEmpPerDay")
        Session.Remove("txtEmpPerWeek")
        Session.Remove("chkEmpAutoOvertime")
        Session.Remove("chkEmpDate")
        Session.Remove("ddRemindMonth")
        Session.Remove("ddRemindDay")
        Session.Remove("ddRemindYear")
        Session.Remove("ddNxtRemindMonth")
        Session.Remove("ddNxtRemindDay")
        Session.Remove("ddNxtRemindYearh")
        Session.Remove("chkEmpRemind")
        Session.Remove("txtEmpRemindMess")

        Session.Remove("txtEmpOther3")
        Session.Remove("txtEmpOther4")
        Session.Remove("txtEmpOther5")

        Session.Remove("EmpMode")
        Session.Remove("txtCTHrs")
        Session.Remove("ddCTFreq")

        'Custom Labels
        Session.Remove("gs_Employee_CusLabels_1")
        Session.Remove("gs_Employee_CusLabels_2")
        Session.Remove("gs_Employee_CusLabels_3")
        Session.Remove("gs_Employee_CusLabels_4")
        Session.Remove("gs_Employee_CusLabels_5")
        Session.Remove("gs_Employee_CusLabels_6")
        Session.Remove("gs_Employee_CusLabels_7")
        Session.Remove("gs_Employee_CusLabels_8")
        Session.Remove("gs_Employee_CusLabels_9")
        Session.Remove("gs_Employee_CusLabels_10")
        Session.Remove("gs_Employee_CusLabels_11")
        Session.Remove("gs_Employee_CusLabels_12")

        Session.Remove("AllowReadUpdateDeleteAll_Emp")


    End Sub
    Public Sub fp_CancelCP()
        ' Returns the list to its starting state: permission-based New controls, grid page 0, no
        ' selection, and "New" mode with an empty current ID.
        cmdNew.Enabled = Session.Item("AllowAddNew_Vendor")
        lnkNew.Enabled = Session.Item("AllowAddNew_Vendor")

        ' Passing 0 resets CurrentPageIndex inside fp_PopulateEmpGrid.
        fp_PopulateEmpGrid(0)
        gridEmp.SelectedIndex = -1
        fp_ProcessSessionVariables(True)
        Session.Item("EmpMode") = "New"
        Session.Item("txtEmpID") = ""
    End Sub

    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ' Clears any selection and puts session in "New" mode before VendorEdit.aspx reads it.
        fp_ClickNew()

        cmdNew.Enabled = False
        lnkNew.Enabled = False

        ' Response.Redirect ends the current response, so the edit page starts from the session
        ' state prepared just above.
        Response.Redirect("VendorEdit.aspx")
    End Sub
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        fp_ClickNew()

        cmdNew.Enabled = False
        lnkNew.Enabled = False

        Response.Redirect("VendorEdit.aspx")

    End Sub
    Private Sub fp_ClickNew()
        ' fp_CancelCP already performs the same reset and also rebinds the grid at page 0. The
        ' lines below repeat its session reset.
        fp_CancelCP()
        fp_ProcessSessionVariables(True)
        Session.Item("EmpMode") = "New"
        Session.Item("txtEmpID") = ""
    End Sub
    'To delete record from DB and Grid
    Private Sub fp_DeleteCP()
        ' A vendor is deleted only when it has no Vendor Bill, no Purchase Order and no Client or
        ' Project manager link. Each blocked case registers an alert and deletes nothing.
        Dim rtnCode As Int16 = 0

        Dim ls_sql As String = String.Empty
        ' gf_ExecuteQueryScalar returns a string, and an empty string means no linked row was
        ' found.
        ls_sql = "SELECT VendorID FROM VendorBill WHERE VendorID = '" & Replace(Session.Item("txtEmpID").ToString.Trim, "'", "''") & "';"
        Dim ls_EmpID As String = ControlHoursChecker.gf_ExecuteQueryScalar(ls_sql, Session.Item("cnGlobal"))
        If ls_EmpID <> "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('The Vendor is currently associated with Vendor Bills.It is recommended that you make this vendor as Inactive instead of deleting the record.'); </script>")
        Else
            ' The Purchase Order check runs only after the Vendor Bill check passes. Because both
            ' alerts share the "Alert Message" key, only the first registered alert on a request
            ' is rendered.
            ls_sql = "SELECT VendorID FROM PurchaseOrder WHERE VendorID = '" & Replace(Session.Item("txtEmpID").ToString.Trim, "'", "''") & "';"
            ls_EmpID = ControlHoursChecker.gf_ExecuteQueryScalar(ls_sql, Session.Item("cnGlobal"))

            If ls_EmpID <> "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('The Vendor is currently associated with purchase Order.It is recommended that you make this vendor as Inactive instead of deleting the record.'); </script>")
            Else
                ' Exit Sub inside this Try still runs the Finally, so fp_CancelCP refreshes the
                ' grid even when the manager check blocks the delete.
                Try
                    'to make sure there are no project records linked to this vendor
                    If Not lf_IsNotEmpManager(Session.Item("txtEmpID")) Then Exit Sub

                    ' A return code of 0 from gf_DeleteRecord triggers an immediate grid reload at
                    ' the current page. The dependent deletes below run whatever the code is.
                    rtnCode = ControlHoursChecker.gf_DeleteRecord(Session.Item("txtEmpID").ToString, "EmployeeID", "Employee", Session.Item("gs_DataProvider"), Session.Item("cnGlobal"))
                    If rtnCode = 0 Then
                        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex) 'reload empGrid
                        gridEmp.SelectedIndex = -1
                    End If
                    ' Login rows in WebUsers are matched on both the ID and the session's ProdCode
                    ' in Misc1.
                    ls_sql = "Delete from WebUsers Where EmployeeID = ? AND Misc1=?"
                    Dim command As OleDbCommand = New OleDbCommand(ls_sql, Session.Item("cnGlobal"))
                    command.Parameters.AddWithValue("@EmployeeID", Session.Item("txtEmpID").ToString.Trim)
                    command.Parameters.AddWithValue("@Misc1", Session.Item("ProdCode").Trim)
                    command.ExecuteNonQuery()

                    ' Security rows and group membership for the ID are removed next. Their return
                    ' codes are overwritten and not checked.
                    rtnCode = ControlHoursChecker.gf_DeleteRecord(Session.Item("txtEmpID"), "EmployeeID", "SecurityTable", Session.Item("gs_DataProvider"), Session.Item("cnGlobal"))
                    rtnCode = ControlHoursChecker.gf_DeleteRecord(Session.Item("txtEmpID"), "EmployeeID", "EmployeeGroupDetail", Session.Item("gs_DataProvider"), Session.Item("cnGlobal"))
                    Try
                        ' The log write has its own empty Catch, so a logging failure cannot skip
                        ' the Finally below.
                        ControlHoursChecker.WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Vendor", "Delete", Session.Item("txtEmpID").ToString.Trim & " ")
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                Finally
                    ' Finally always resets the list and clears the current ID, whether the delete
                    ' succeeded, failed or was blocked.
                    rtnCode = 0
                    fp_CancelCP()
                    Session.Item("txtEmpID") = ""
                End Try
            End If
        End If
    End Sub
    'Check whether the Vendor ID is referenced as a manager in a Client or Project
    Private Function lf_IsNotEmpManager(ByVal strID As String) As Boolean
        ' Returns False, and registers an alert, when the ID appears in Client or in Project. Both
        ' cases use the same alert text. Returns True only when neither table references it.
        Dim ls_SQL As String
        Dim ls_EmpID As String

        ls_SQL = "SELECT EmployeeID FROM Client WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        ls_EmpID = ControlHoursChecker.gf_ExecuteQueryScalar(ls_SQL, Session.Item("cnGlobal"))

        If ls_EmpID <> "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('The Vendor is assigned as a Project Manager.Before deleting the vendor,you should first assign a new project manager.'); </script>")
            Return False
        End If

        ls_SQL = "SELECT EmployeeID FROM Project WHERE EmployeeID = '" & Replace(strID, "'", "''") & "';"
        ls_EmpID = ControlHoursChecker.gf_ExecuteQueryScalar(ls_SQL, Session.Item("cnGlobal"))

        If ls_EmpID <> "" Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('The Vendor is assigned as a Project Manager.Before deleting the vendor,you should first assign a new project manager.'); </script>")
            Return False
        End If

        Return True
    End Function
    Private Sub ddRows_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        ' Changing the page size restarts at page 0, since the old page index may not exist under
        ' the new size.
        gridEmp.CurrentPageIndex = 0
        gridEmp.PageSize = CType(ddRows.SelectedValue, Int32)
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)
        fp_ProcessSessionVariables(True)

    End Sub
    'Search functionality
    Private Sub cmdFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        ' The search filters on the current sort column, EmpSortField, set by gridEmp_SortCommand.
        ' When no sort has been chosen, it searches EmployeeID.
        Dim ls_Count As String
        Dim myCommand As OleDb.OleDbCommand
        Dim iSearchCount As Integer
        If Session.Item("EmpSortField") = "" Then
            'if no sort field is selected then search through employeeid
            Session.Item("EmpSortField") = "EmployeeID"
        End If

        'clear session var EmpMode
        Session.Item("EmpMode") = ""

        ' A lone "[" or "'" is treated as an empty search.
        If txtFind.Text = "[" Or txtFind.Text = "'" Then
            txtFind.Text = ""
        End If
        ' The where fragment is kept in session so sorting and paging reuse it. For a sort on
        ' EmpLName and a search of "Sm", it becomes " AND (EmpLName Like '%Sm%') ".
        If txtFind.Text <> "" Then
            Session.Item("fs_EmpWhere") = " AND (" & Session.Item("EmpSortField") & " Like '%" & Replace(txtFind.Text, "'", "''") & "%') "
        Else
            Session.Item("fs_EmpWhere") = ""
        End If


        ' The count checks Active or Inactive rows matching the search. It does not apply the
        ' IsSub filter used by fs_EmpSelect.
        ls_Count = "SELECT COUNT(*) FROM Employee Where (Status = 'Active' OR Status = 'Inactive')" & Session.Item("fs_EmpWhere")
        myCommand = New OleDb.OleDbCommand(ls_Count, Session.Item("cnGlobal"))

        Try
            'returns 0 if no record exists else returns value >=1
            If Not IsDBNull(myCommand.ExecuteScalar) Then
                ' A zero count shows an alert and rebinds the unfiltered select with the current
                ' order. fs_EmpWhere itself stays set in session.
                iSearchCount = CInt(myCommand.ExecuteScalar)
                If (iSearchCount = 0) Then
                    myCommand.Dispose()
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                    Session.Item("fs_EmpsSQL") = Session.Item("fs_EmpSelect") & Session.Item("fs_EmpOrderBy") & ";"

                    gridEmp.CurrentPageIndex = 0
                    dt = gf_GetDataTable(Session.Item("cnGlobal"), Session.Item("fs_EmpsSQL"), 0, ddRows.SelectedValue, Session.Item("MaximumRecords"), False)
                    fp_BindGrid(gridEmp, dt)

                    gridEmp.SelectedIndex = -1
                    txtFind.Text = ""
                    Exit Sub
                End If
                'SET THE VIRTUAL ITEM COUNT

                gridEmp.VirtualItemCount = iSearchCount

                'Build the Select SQL String
                Session.Item("fs_EmpsSQL") = Session.Item("fs_EmpSelect") & Session.Item("fs_EmpWhere") & Session.Item("fs_EmpOrderBy") & ";"
                ' The filtered query is stored in fs_EmpsSQL so later paging uses the same
                ' results. Both its count and its rows restart from page 0.
                gridEmp.CurrentPageIndex = 0
                dt = gf_GetDataTable(Session.Item("cnGlobal"), Session.Item("fs_EmpsSQL"), 0, ddRows.SelectedValue, Session.Item("MaximumRecords"), False)
                ' The count above and the filtered select can disagree. An empty result here shows
                ' the same alert but still binds the empty table.
                Dim RECORD_COUNT As Int16 = dt.Rows.Count
                If RECORD_COUNT = 0 Then
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
                End If
                fp_BindGrid(gridEmp, dt)

                gridEmp.SelectedIndex = -1

            Else
                ' A null count is treated as a single row for paging, and the no-data alert is
                ' shown.
                iSearchCount = 1
                gridEmp.VirtualItemCount = iSearchCount
                gridEmp.SelectedIndex = -1
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If

            myCommand.Dispose()
            myCommand = Nothing

        Catch ex As Exception

        End Try


    End Sub
    Private Sub gridEmp_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridEmp.PageIndexChanged
        ' The page index is stored in session. The grid re-fetches that page of the stored
        ' fs_EmpsSQL, so any search and sort stay in effect.
        gridEmp.CurrentPageIndex = e.NewPageIndex

        'storing page no
        Session.Item("emp_PageNumber") = e.NewPageIndex

        dt = gf_GetDataTable(Session.Item("cnGlobal"), Session.Item("fs_EmpsSQL"), e.NewPageIndex, ddRows.SelectedValue, Session.Item("MaximumRecords"), False)
        fp_BindGrid(gridEmp, dt)
        gridEmp.SelectedIndex = -1
        fp_ProcessSessionVariables(True)

    End Sub
    Private Sub gridEmp_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridEmp.SortCommand
        Dim ls_SortExpression As String
        ' Only a SortExpression declared on one of gridEmp's columns reaches the ORDER BY text
        ' and, through EmpSortField, the search's LIKE clause. Any other value ends the handler
        ' without changes.
        If Not lf_IsGridSortField(e.SortExpression.ToString) Then Exit Sub
        ' Clicking the same column again flips its direction, while a new column starts ascending.
        ' For example, EmpLName gives "EmpLName ASC" and then "EmpLName DESC".
        If Session.Item("fs_EmpLastSortField") = e.SortExpression.ToString Then
            If Session.Item("fs_EmpLastSortOrder") = "ASC" Then
                ls_SortExpression = e.SortExpression.ToString & " DESC"
                Session.Item("fs_EmpLastSortOrder") = "DESC"
            Else
                ls_SortExpression = e.SortExpression.ToString & " ASC"
                Session.Item("fs_EmpLastSortOrder") = "ASC"
            End If
        Else
            ls_SortExpression = e.SortExpression.ToString & " ASC"
            Session.Item("fs_EmpLastSortOrder") = "ASC"
        End If
        'for setting default text value in Search text box
        Session.Item("EmpSortField") = e.SortExpression.ToString
        ' The search box shows a hint for the column that cmdFind_Click will now search. Any other
        ' column, including EmployeeID, shows "Search ID".
        Select Case Session.Item("EmpSortField")
            Case "EmpCompany"
                txtFind.Text = "Search Company Name"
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

        ' The rebuilt query keeps the current select and search filter, and only the order
        ' changes.
        Session.Item("fs_EmpOrderBy") = " ORDER BY " & ls_SortExpression
        Session.Item("fs_EmpsSQL") = Session.Item("fs_EmpSelect") & Session.Item("fs_EmpWhere") & Session.Item("fs_EmpOrderBy") & ";"

        ' Sorting keeps the current page index rather than returning to page 0.
        dt = gf_GetDataTable(Session.Item("cnGlobal"), Session.Item("fs_EmpsSQL"), gridEmp.CurrentPageIndex, ddRows.SelectedValue, Session.Item("MaximumRecords"), False)
        fp_BindGrid(gridEmp, dt)
        Session.Item("fs_EmpLastSortField") = e.SortExpression.ToString
        gridEmp.SelectedIndex = -1
        ' The full sort expression is saved per user, so fp_GetEmployeeSettings restores it, for
        ' example as "ORDER BY EmpLName DESC".
        gf_WriteSettings(Session.Item("cnGlobal"), "EMP_GRID_SORTFLD", ls_SortExpression, True, Session.Item("gs_UserID").ToUpper)
        fp_ProcessSessionVariables(True)


    End Sub
    'Checks that the sort field is one of the grid's own column sort expressions
    Private Function lf_IsGridSortField(ByVal pField As String) As Boolean
        ' The comparison is ordinal and case-sensitive. Columns without a SortExpression never
        ' match, so an empty pField returns False.
        For Each col As DataGridColumn In gridEmp.Columns
            If col.SortExpression <> "" AndAlso String.Equals(col.SortExpression, pField, StringComparison.Ordinal) Then
                Return True
            End If
        Next
        Return False
    End Function
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' The print button and print link open the same report with the same options.
        ControlHoursChecker.gp_OpenReport("VendorReport", Session, Me.Page, True, False)
    End Sub
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        ControlHoursChecker.gp_OpenReport("VendorReport", Session, Me.Page, True, False)

    End Sub
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdHelp.Click
        Session.Item("EmpMode") = ""
    End Sub
    Private Sub lnkHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkHelp.Click
        Session.Item("EmpMode") = ""

    End Sub

    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        ' fp_CancelCP already rebinds at page 0 with the new checkbox state. The call below binds
        ' it again.
        fp_CancelCP()
        gridEmp.CurrentPageIndex = 0
        fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)

        ' Saving "1" or "0" per user lets fp_GetEmployeeSettings restore the checkbox on the next
        ' first load.
        If chk_Status.Checked = True Then
            ControlHoursChecker.gf_WriteSettings(Session.Item("cnGlobal"), "SHOW_ACTIVE_VENDOR", "1", True, UCase(Session.Item("gs_UserID")))
        Else
            ControlHoursChecker.gf_WriteSettings(Session.Item("cnGlobal"), "SHOW_ACTIVE_VENDOR", "0", True, UCase(Session.Item("gs_UserID")))
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session whose stored ID differs from the current SessionID is treated as expired. The
        ' expiry message is written and Response.End stops the request.
        If Session.Item("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SessionExpireMessage)
            Response.End()
        End If

        ' Page-level access is checked on every request before any state is prepared.
        If Session.Item("MainSecurity_Vendor") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
            Response.End()
        End If
        ControlHoursChecker.gp_AddGlobalClientVar(Me.Page)
        ' On first load, permissions and client attributes are prepared first. Settings are read
        ' before the grid is filled, because fp_PopulateEmpGrid reads fs_EmpOrderBy, fs_MaxRecords
        ' and chk_Status, which fp_GetEmployeeSettings sets.
        If Not Me.Page.IsPostBack Then
            Session.Item("EmpMode") = ""
            Session.Item("fs_EmpWhere") = ""

            'Get security settings from DB
            fp_GetVendorSecurity(Session.Item("gs_UserID").ToString)
            'Implement security settings in the application
            Call fp_ImplementVendorSecurity()

            'Added this to implement search functionality
            Call fp_ControlAttributes()
            ' Sort toggling in gridEmp_SortCommand compares against this stored direction.
            Session.Item("fs_EmpLastSortOrder") = "ASC"
            fp_GetVendorCustomLabel()

            'Vendor custom label in grid column
            If Session.Item("VNDRCustonLabel") & "" <> "" Then
                ' A non-empty custom vendor label replaces the ID column header, for example
                ' "Supplier" becomes "Supplier ID:".
                gridEmp.Columns(1).HeaderText = Session.Item("VNDRCustonLabel") & " ID:"
            End If

            fp_GetEmployeeSettings()
            fp_HideShowControls()

            fp_PopulateEmpGrid(gridEmp.CurrentPageIndex)

            ' fp_ClickNew leaves the page in "New" mode with no selection and binds the grid again
            ' at page 0.
            fp_ClickNew()
            ControlHoursChecker.gp_MessageAlert(5, Me.Page, False)
            txtFind.Text = "Search Item.."
        End If
        ' Runs on every request, so the New controls always match the session permission after any
        ' handler that changed them.
        cmdNew.Enabled = Session.Item("AllowAddNew_Vendor")
        lnkNew.Enabled = Session.Item("AllowAddNew_Vendor")
        Dim intDecimal_Places As Int16
        ' Zero decimal places is not allowed and falls back to 2. A non-numeric stored value
        ' throws here.
        intDecimal_Places = ControlHoursChecker.gf_GetSettings(Session.Item("cnGlobal"), "MODULE_MISC_DECIMAL_PLACES", "2", False, "")
        If intDecimal_Places <> 0 Then
            Session.Item("Decimal_Places") = intDecimal_Places
        Else
            Session.Item("Decimal_Places") = 2
        End If
        ' The manager list is rebuilt on every request, including postbacks.
        fp_FillList()

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender


    End Sub


    'Checks for a duplicate vendor ID.
    Private Function ff_IsDuplicateEmployeeID(ByVal NewEmpID As String) As Boolean
        ' The check uses the ID in session, not NewEmpID. It matches both the upper-cased and the
        ' as-entered forms, so "v100" checks "V100" and "v100".
        Dim ls_sqlcheck As String = "SELECT Count(*) FROM Employee WHERE EmployeeID=? OR EmployeeID=?"
        Dim myCommand As New OleDbCommand(ls_sqlcheck, Session.Item("cnGlobal"))
        myCommand.Parameters.AddWithValue("@EmployeeID", Trim(Session.Item("txtEmpID").ToUpper))
        myCommand.Parameters.AddWithValue("@EmployeeID2", Trim(Session.Item("txtEmpID")))
        Dim ls_sqlquery As String = NewEmpID
        Try
            ' A count above zero registers the duplicate alert and returns True. A database error
            ' is discarded, and the function returns its default of False.
            If myCommand.ExecuteScalar > 0 Then
                'A vendor with this ID exists.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Vendor ID. Vendor ID must be a unique value.'); </script>")
                ff_IsDuplicateEmployeeID = True
            Else
                ff_IsDuplicateEmployeeID = False
            End If
        Catch ex As Exception
        Finally
            myCommand.Dispose()
            myCommand = Nothing
            ls_sqlquery = Nothing
        End Try
    End Function
    Sub gp_SaveEmployeeSecurity()
        'save security
        If Session.Item("ddEmpSecurity") = "Default" Then
            ' The "Default" choice writes the built-in defaults for every module through
            ' fp_AssignSecurityDefaults. Any other choice copies a named template below.
            Call fp_AssignSecurityDefaults(Session.Item("txtEmpID").ToString)
        Else
            Dim strValue As String = String.Empty
            Dim strReturn As String = String.Empty

            Dim sqlcmd As OleDb.OleDbCommand = Nothing
            Dim ls_sql As String = String.Empty
            Dim PrefAttr As String = String.Empty
            Dim dtSECSettings As New System.Data.DataTable
            Dim daSECSettings As OleDb.OleDbDataAdapter = Nothing

            Try
                ' Module 0's existing settings are read to keep their leading segment, the text
                ' before the first "|".
                ls_sql = "SELECT Settings FROM SecurityTable WHERE ModuleID=0 AND EmployeeID = ?"
                sqlcmd = New OleDbCommand(ls_sql, Session.Item("cnGlobal"))
                sqlcmd.Parameters.AddWithValue("@EmployeeID", Session.Item("txtEmpID").ToString)
                PrefAttr = (sqlcmd.ExecuteScalar & "")
                ' With no module 0 row, the DoEncrypt result of the ID is used as the leading
                ' segment.
                If PrefAttr.Trim = "" Then
                    PrefAttr = ControlHoursChecker.DoEncrypt(Session.Item("txtEmpID").ToString) & "|"
                Else
                    ' Only the first segment is kept. For example, "ABC|1|0" leaves the prefix
                    ' "ABC|".
                    Dim adminSplit() As String = Split(PrefAttr, "|")
                    PrefAttr = adminSplit(0) & "|"
                End If


                ' Each row of the chosen template holds one module's settings.
                ls_sql = "SELECT ModuleID, Settings From EmpSecurityTemplate Where SettingName=?;"
                daSECSettings = New OleDbDataAdapter(ls_sql, CType(Session.Item("cnGlobal"), OleDbConnection))
                daSECSettings.SelectCommand.Parameters.AddWithValue("@SettingName", Session.Item("ddEmpSecurity") & "")
                daSECSettings.Fill(dtSECSettings)
                For i As Integer = 0 To dtSECSettings.Rows.Count - 1
                    ' For module 0, the template's own first segment is replaced by the user's
                    ' prefix. For example, prefix "ABC|" and template "XYZ|1|1" give "ABC|1|1".
                    ' Other modules are copied unchanged.
                    If CType(dtSECSettings.Rows(i)(0), Int16) = 0 Then
                        Dim strTmp As String = dtSECSettings.Rows(i)(1) & ""
                        strTmp = strTmp.Substring(strTmp.IndexOf("|") + 1)
                        strValue = PrefAttr & strTmp & ""
                    Else
                        strValue = dtSECSettings.Rows(i)(1) & ""
                    End If
                    ' Each module is upserted on its own. Any error text goes into strReturn,
                    ' which is not read afterwards.
                    ff_setSecuritySettings(dtSECSettings.Rows(i)(0), Session.Item("txtEmpID").ToString, strValue, strReturn)
                Next

            Catch ex As Exception
            Finally
                If Not daSECSettings Is Nothing Then
                    daSECSettings.Dispose()
                    daSECSettings = Nothing
                End If
                If Not dtSECSettings Is Nothing Then
                    dtSECSettings.Dispose()
                    dtSECSettings = Nothing
                End If
                If Not sqlcmd Is Nothing Then
                    sqlcmd.Dispose()
                    sqlcmd = Nothing
                End If

                ' The chosen template name is recorded even when the copy failed partway.
                Session.Item("LastEmpSecurity") = Session.Item("ddEmpSecurity")

            End Try
        End If
    End Sub

    Public Sub fp_AssignSecurityDefaults(ByVal ls_EmpID As String)
        Dim strValue As String = String.Empty
        Dim strReturn As String = String.Empty
        ' Module IDs 0 through 46 each receive their default string, built from the encrypted ID.
        For moduleID As Integer = 0 To 46
            strValue = ControlHoursChecker.gf_getDefaultSecuritySettings(ControlHoursChecker.DoEncrypt(ls_EmpID), "H", moduleID)
            ff_setSecuritySettings(moduleID, ls_EmpID, strValue, strReturn)
        Next

    End Sub

    Public Function ff_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        Dim cmd As OleDbCommand = Nothing
        Dim dtr As OleDbDataReader = Nothing
        Dim str As String = String.Empty
        Dim actionStr As String = String.Empty
        Dim strUpdate As String = String.Empty
        ' Stored settings always end with "|", so "1|0" is saved as "1|0|".
        If Not strSettings.EndsWith("|") Then
            strSettings = strSettings & "|"
        End If
        ' The existing row for this module and ID decides whether to update or insert. Quotes in
        ' the ID and settings are doubled for the SQL literals.
        str = "Select * from SecurityTable where ModuleID="
        str = str & moduleID
        str = str & " and EmployeeId='" & Replace(EmpId, "'", "''") & "'"
        actionStr = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values("
        actionStr = actionStr & moduleID & ",'"
        actionStr = actionStr & Replace(EmpId, "'", "''") & "','"
        actionStr = actionStr & Replace(strSettings, "'", "''") & "')"
        strUpdate = "Update SecurityTable set Settings='"
        strUpdate = strUpdate & Replace(strSettings, "'", "''") & "' where EmployeeId='"
        strUpdate = strUpdate & Replace(EmpId, "'", "''") & "' and ModuleID="
        strUpdate = strUpdate & moduleID & ""


        Try
            cmd = New OleDbCommand(str, Session.Item("cnGlobal"))
            dtr = cmd.ExecuteReader()
            ' The reader is closed before the same command and connection run the update, because
            ' the connection cannot execute another command while the reader is open.
            If dtr.Read() Then
                dtr.Close()
                cmd.CommandText = strUpdate
                Try
                    cmd.ExecuteNonQuery()
                    ' Returns 0 on success and 1 on failure, with the message and stack trace
                    ' placed in strErrMsg.
                    ff_setSecuritySettings = 0
                Catch e As Exception
                    ff_setSecuritySettings = 1
                    strErrMsg = e.Message & vbNewLine & "(" & e.StackTrace & ")" & vbNewLine
                End Try
            Else
                dtr.Close()
                cmd.CommandText = actionStr
                Try
                    cmd.ExecuteNonQuery()
                    ff_setSecuritySettings = 0
                Catch e As Exception
                    ff_setSecuritySettings = 1
                    strErrMsg = e.Message & vbNewLine & "(" & e.StackTrace & ")" & vbNewLine
                End Try
            End If
            cmd = Nothing
        Catch ex As Exception
            strErrMsg = ex.Message & vbNewLine & "(" & ex.StackTrace & ")" & vbNewLine
            Return 1
        Finally
            ' The reader may already be closed. Closing it again is harmless.
            If Not dtr Is Nothing Then
                dtr.Close()
            End If
            If Not cmd Is Nothing Then
                cmd.Dispose()
            End If
        End Try
    End Function

    Private Function ff_IsEmpAssociatedWithProj() As Boolean
        Dim ls_SQL As String = String.Empty
        ' Returns True when no Project row references the ID in txtEmpID. Otherwise it registers
        ' an alert and returns False.
        ls_SQL = "SELECT EmployeeID FROM Project WHERE  EmployeeID = ?;"
        Dim myCommand As New OleDb.OleDbCommand(ls_SQL, Session.Item("cnGlobal"))
        myCommand.Parameters.AddWithValue("@EmployeeID", Session.Item("txtEmpID") & "")


        ' ExecuteScalar returns Nothing when the query yields no rows, which is the only case that
        ' returns True.
        If myCommand.ExecuteScalar = Nothing Then
            Return True
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Employee ID Associated with Project. Cant be set to Inactive.'); </script>")


            Return False

        End If
    End Function

    'Fill Manager DDs upon load with Employee data
    Private Sub fp_FillList()

        Try
            Dim strSql As String = String.Empty
            ' Each ID is built as one display string, "ID |. Last |. First |. MI |. Title". For
            ' the SQL provider, coalesce turns null name parts into empty text so the +
            ' concatenation does not become null.
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                strSql = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                ' The other provider uses the & operator, with doubled quotes inside the VB string
                ' forming the " |. " literal.
                strSql = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            ' Rows with no Status are treated as active and included.
            strSql = strSql & " FROM Employee WHERE ( (Status IS NULL OR Status='Active')) "
            Dim strfilter As String = ControlHoursChecker.gf_GetSettings(Session.Item("cnGlobal"), "EMP_FILTERS", "", True, UCase(Session.Item("gs_UserID")))
            If strfilter.EndsWith(",") Then
                strfilter = strfilter.Substring(0, strfilter.Length - 1)
            End If

            strSql = strSql & " ORDER BY EmployeeID;"

            ' The resulting table is kept in session as VenManagerData for the manager drop-downs.
            Session.Item("VenManagerData") = gf_GetDataTable(Session.Item("cnGlobal"), strSql, 1, 10, Session.Item("MaximumRecords"), True)

        Catch ex As Exception
        Finally

        End Try

    End Sub
    Private Function fp_ValidateProjectOther(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim other As Int16
        Try
            Dim tmpstring As String

            ' txtOther and othertype are parallel arrays, so entry i of othertype gives the type
            ' of box i. Empty boxes and unrecognised types pass.
            For other = 0 To txtOther.Length - 1
                If Not txtOther(other).Text = "" Then
                    tmpstring = othertype(other).ToUpper
                    Select Case tmpstring
                        Case "NUMERIC"
                            ' A non-numeric entry is cleared, an alert is registered, and
                            ' validation stops at the first failing box.
                            If Not IsNumeric(txtOther(other).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(other).Text = ""
                                Return False
                            End If
                        Case "DATE"

                            ' A value IsDate cannot parse is cleared in the same way.
                            If Not IsDate(txtOther(other).Text.Trim) Then
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(other).Text = ""
                                Return False
                            End If


                        Case "CURRENCY"

                            Try
                                ' A currency value is parsed with currency symbols and grouping
                                ' allowed, then rewritten in the current culture's Currency
                                ' format. A parse failure clears the box and returns False.
                                txtOther(other).Text = Convert.ToString(Double.Parse(txtOther(other).Text.Trim, NumberStyles.Currency))
                                txtOther(other).Text = Format(txtOther(other).Text.Trim, "Currency")
                            Catch ex As Exception
                                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Vendor_Vendor), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(other).Text = ""
                                Return False
                            End Try

                    End Select

                End If
            Next
            Return True
        Catch ex As Exception
            ' Errors other than the handled validation failures, such as a type array shorter than
            ' the box array, reach the caller.
            Throw ex

        End Try
    End Function

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
        cmdNew.Enabled = True
    End Sub

End Class
End Namespace
