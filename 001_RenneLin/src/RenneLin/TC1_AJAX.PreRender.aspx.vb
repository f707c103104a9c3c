' Prepares the time-entry page just before it renders. It recomputes the project-control flag and,
' when session permissions restrict viewing, locks the user's own ID into the employee box. It
' then wires the lookup buttons to open frmList.aspx, passing the view mode, the current IDs and
' the session flags in the query string. Session settings and button state decide which time,
' hours, save and update controls show, and a cancel-all postback clears the entry fields.
' cmbViewBy decides the box layout: indices 0 and 2 keep the employee-side ID in txtEmpProj and
' the project in txtEmpProj2, while index 1 swaps them.
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.HttpContext
Imports System.Web.UI

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Runs after the postback's event handlers, so the textboxes, session flags and
    ''' _RequestingControl already reflect their outcome when the script strings below are built.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender

        If cmbViewBy.SelectedIndex = 1 Then
            If txtEmpProj.Text <> "" Then
                ' In view 1 txtEmpProj holds the project, so the flag is recomputed from that ID
                ' over the connection kept in Session("cnGlobal"). An empty box leaves the earlier
                ' flag unchanged.
                Session("UseProjectCtrl") = gf_IsProjectControlON(txtEmpProj.Text.Trim, CType(Session("cnGlobal"), OleDbConnection))

            End If
        End If

        ' The restrictions below apply only to a signed-in user other than SUPERVISOR, compared in
        ' upper case.
        If Session("gs_UserID") <> "" AndAlso Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

            If Session("giTERUDNUrTEs") = False Then
                'User could see all other employee's TE, will not be able to see other's TE, so lets default user's employee and project
                If Session("gi_TEAllow_RUD_EmpMNGR") <> True Then
                    ' Puts the user's ID into whichever box holds the employee-side ID for the
                    ' current view and makes it read-only, leaving the other box editable.
                    If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                        txtEmpProj.Text = Session("gs_UserID")
                        txtEmpProj.ReadOnly = True
                        txtEmpProj2.ReadOnly = False
                    Else
                        txtEmpProj2.Text = Session("gs_UserID")
                        txtEmpProj2.ReadOnly = True
                        txtEmpProj.ReadOnly = False
                    End If
                End If
            End If

            ' The flag is checked for Nothing first because it is only stored once a project has
            ' been evaluated.
            If Session("UseProjectCtrl") IsNot Nothing Then

                If Session("UseProjectCtrl") = True Then
                    'Because editing existing TE record (from browser's back button) by a navigation from normal edit of TE record should fill in project ctrl name
                    'But not fill in when creating a new TE record 
                    txtEmpProj_TextChanged(txtEmpProj, Nothing)
                End If
            End If
        End If


        Dim ls_empid As String = String.Empty
        Dim ls_projid As String = String.Empty

        ' Maps the two boxes back to employee and project IDs. For example, in view 1 with
        ' txtEmpProj "P100" and txtEmpProj2 "E7", ls_projid becomes "P100" and ls_empid becomes
        ' "E7".
        If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
            ls_empid = txtEmpProj.Text
            ls_projid = txtEmpProj2.Text
        Else
            ls_empid = txtEmpProj2.Text
            ls_projid = txtEmpProj.Text
        End If

        ' The IDs are escaped because they are spliced into a single-quoted URL inside an onclick
        ' attribute.
        ls_empid = ScriptQueryValue(ls_empid)
        ls_projid = ScriptQueryValue(ls_projid)

        ' In each view, txtBx tells the list page which box (1 or 2) to fill, ReqObj carries the
        ' view index, and reqtextbxName names the target textbox. SkipEmployeeControl is added
        ' only to the button whose box holds the project ID.
        If cmbViewBy.SelectedIndex = 0 Then

            lblEmpProj.Text = Session("gs_Employee_CusLabels_0")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"

            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & ls_empid & "&CRul=True" & "&cPID=" & ls_projid & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & ls_empid & "&CRul=True" & "&cPID=" & ls_projid & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")

        ElseIf cmbViewBy.SelectedIndex = 1 Then

            lblEmpProj.Text = Session("gs_Project_CusLabels_0")
            ' In view 1 the second box can hold an employee or a vendor, so its label joins both
            ' custom labels.
            lblEmpProj2.Text = Session("gs_Employee_CusLabels_0") & "/" & Session("VNDRCustonLabel") & ":"

            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=1&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & ls_empid & "&CRul=True" & "&cPID=" & ls_projid & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=2&ReqObj=1&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & ls_empid & "&CRul=True" & "&cPID=" & ls_projid & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")

        ElseIf cmbViewBy.SelectedIndex = 2 Then

            lblEmpProj.Text = Session("VNDRCustonLabel")
            lblEmpProj2.Text = Session("gs_Project_CusLabels_0") & ":"

            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & ls_empid & "&CRul=True" & "&cPID=" & ls_projid & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            lstcmbEmp2.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & ls_empid & "&CRul=True" & "&cPID=" & ls_projid & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj2&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
        End If

        ' The activity lookup fills box 3 and passes the raw view index. Its script sets
        ' skipWarning before opening the list and then sets the hidden field HdnDoPostBkActLst to
        ' 1.
        lstActivity.Attributes.Add("onclick", "javascript:skipWarning=true;OpenCustomizedPage('frmList.aspx?frm=tc1&txtBx=3&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & ls_empid & "&CRul=True" & "&cPID=" & ls_projid & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtActivity&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=580,scrollbars=1,resizable=0');document.getElementById('HdnDoPostBkActLst').value=1;")

        If Session("SHOW_START_STOP") = True Then
            ddStartTime.Visible = True
            ddStopTime.Visible = True
            Label1.Visible = True
            Label2.Visible = True
        Else
            ddStartTime.Visible = False
            ddStopTime.Visible = False
            Label1.Visible = False
            Label2.Visible = False
        End If

        If Session("ShowAHrs") = False Then
            txtaHours.Visible = False
            lblaHours.Visible = False
        Else
            txtaHours.Visible = True
            lblaHours.Visible = True
        End If

        If Session("ShowBHrs") = False Then
            txtTEHours.Visible = False
            lblTEHours.Visible = False
        Else
            txtTEHours.Visible = True
            lblTEHours.Visible = True
        End If

        ' This must follow the SHOW_START_STOP block: a visible ImgCover overrides the label
        ' visibility set there.
        If Me.ImgCover.Visible = True Then
            Me.Label1.Visible = False
            Me.Label2.Visible = False
        End If

        If _RequestingControl IsNot Nothing Then
            ' The ID is compared in upper case, so either cancel-all control matches regardless of
            ' casing. Clearing NewEntry and the fields here, after the event handlers, leaves the
            ' form blank for the next entry.
            If _RequestingControl.ID.ToString.ToUpper = "CMDCANCELALL" Or _RequestingControl.ID.ToString.ToUpper = "LNKCANCELALL" Then
                Me.Label1.Visible = False
                Me.Label2.Visible = False
                Session("NewEntry") = False

                ' In views 0 and 2 the project name and project box are cleared. In view 1 only
                ' txtEmpProj2 is cleared, because txtEmpProj holds the selected project there.
                If cmbViewBy.SelectedIndex = 0 Or cmbViewBy.SelectedIndex = 2 Then
                    txtProjectName.Text = String.Empty
                    txtEmpProj2.Text = String.Empty
                Else
                    txtEmpProj2.Text = String.Empty
                End If

                txtTEBillRate.Text = String.Empty
                txtTECostRate.Text = String.Empty
                txtTEDescription.Text = String.Empty
                txtTEMemo.Text = String.Empty
                txtTETax1.Text = String.Empty
                txtTETax2.Text = String.Empty
                txtTETax3.Text = String.Empty
                txtActivity.Text = String.Empty

            End If
        End If

        ' Visibility follows Enabled, so disabling cmdUpdate or cmdSave elsewhere also hides it
        ' together with its link counterpart.
        If cmdUpdate.Enabled = False Then
            cmdUpdate.Visible = False
            lnkUpdate.Visible = False
        Else
            cmdUpdate.Visible = True
            lnkUpdate.Visible = True
        End If

        If cmdSave.Enabled = False Then
            cmdSave.Visible = False
            lnkSave.Visible = False
        Else
            cmdSave.Visible = True
            lnkSave.Visible = True
        End If

    End Sub

    ''' <summary>
    ''' Pairs row i of _timeEntryTable with item i of gridTE, so it relies on the grid listing items
    ''' in table-row order. A row with a VendorBillID gets the vendor-bill icon, a tooltip and a
    ''' double-click that opens that bill in a new window. A row with DBNull has its image hidden
    ''' and the double-click handler removed.
    ''' </summary>
    Public Sub fp_Bind_VendorBillImage()
        Dim sSelect As String = ""
        For i As Integer = 0 To _timeEntryTable.Rows.Count - 1
            ' Stops when the grid has fewer items than the table has rows. For example, with 5
            ' rows and 3 items the loop exits at i = 3, leaving rows 3 and 4 unbound.
            If gridTE.Items.Count = i Then
                Exit For
            Else
                Dim VendorBillImg As Image = CType(Me.gridTE.Items(i).FindControl("imgVendorBill"), Image)
                If IsDBNull(_timeEntryTable.Rows(i).Item("VendorBillID")) = False Then
                    ' The template may lack imgVendorBill, so FindControl can return Nothing and
                    ' the row is skipped.
                    If VendorBillImg IsNot Nothing Then
                        VendorBillImg.ImageUrl = "~/images/Buttons/VendorBills.png"
                        VendorBillImg.ToolTip = "VendorBill"
                        VendorBillImg.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & ScriptQueryValue(_timeEntryTable.Rows(i).Item("VendorBillID").ToString) & "');Nwnd.focus();")
                    End If
                Else
                    If VendorBillImg IsNot Nothing Then
                        CType(Me.gridTE.Items(i).FindControl("imgVendorBill"), Image).Visible = False
                        VendorBillImg.Attributes.Remove("ondblclick")
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Nothing becomes an empty string. The value is URI-escaped first, so characters such as &amp;
    ''' or ' cannot split the query string, and then JavaScript-encoded so it fits inside a quoted
    ''' script literal.
    ''' </summary>
    Private Shared Function ScriptQueryValue(ByVal value As String) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(System.Uri.EscapeDataString(If(value, String.Empty)))
    End Function

End Class
End Namespace
