' Sets up the vendor bill page's browser-side behaviour and toolbar, and saves its line items.
' Page_PreRender attaches client script to the inputs and turns each button's Enabled state into
' visibility. The click handlers only need to set Enabled flags and panel styles for that to work.
' Hidden fields HiddenField1, HiddenField2, HiddencDoPostBackProject and HiddnDoPostBkActivity act
' as flags: a list popup sets them, and the matching textbox's onfocus reads them to force a
' postback. Session carries the permission flags (giVB_*), the selected line's GUIDs, and the
' lookup tables that fp_FillList builds for the autocomplete keys used here. fp_SaveChanges runs
' its checks in order, deletes the old time or expense row, and re-adds the line.
#Region "Imports"
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports System.DateTime
Imports System.Math
Imports System.Double
Imports System.ComponentModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
#End Region

Namespace RenneLin

    Partial Public Class frmVendorBills
        Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

        ''' <summary>
        ''' Runs after the postback's click handlers, so the visibility set at the end reflects the
        ''' Enabled flags those handlers left behind.
        ''' </summary>
        Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

            ' The key 'VendorBillsVendor' is the same Session key fp_FillList fills with the
            ' vendor table. 'VendorBillsProject' below matches the project table in the same way.
            txtVendorID.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsVendor',true)")
            txtVendorID.Attributes.Add("autocomplete", "off")

            txtVendorID.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtVendorID')")
            txtProj.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsProject',true)")
            txtProj.Attributes.Add("autocomplete", "off")
            txtProj.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtProj')")
            txtActivity.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VBActivityExpense',true)")
            txtActivity.Attributes.Add("autocomplete", "off")
            txtActivity.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtActivity')")

            imgListVendorID.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListVendorID.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ' Concatenating chkFilters.Checked writes True or False into the flts query value.
            ' Setting HiddenField1 to 1 arms the txtVendorID onfocus handler, so focus returning
            ' from the popup posts back once. The closing return false keeps the image button
            ' itself from posting back.
            imgListVendorID.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&reqtextbxName=txtVendorID&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked() & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');document.getElementById('HiddenField1').value=1;Nwnd.focus();return false;")
            imgListPro.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListPro.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ' Unlike the vendor popup this ends without return false. It arms
            ' HiddencDoPostBackProject, which the txtProj onfocus handler checks. The Session skip
            ' flag is passed through as text.
            imgListPro.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtProj&EmpMNGR=True&status=1&CRul=False&flts=" & chkFilters.Checked() & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddencDoPostBackProject').value=1;")

            ImgListActivity.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            ImgListActivity.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ' Arms HiddnDoPostBkActivity, which the txtActivity onfocus handler reads.
            ImgListActivity.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=19&ReqObj=0&reqtextbxName=txtActivity&flts=" & chkFilters.Checked() & "&SkipEmployeeControl=" & Session("giVB_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkActivity').value=1;")
            'On the OnClicl event of the Activity Image the HiddnDoPostBkActivity is set to 1 
            'this is done so that if the user is not able to select the item from the list and come in the 
            'activity tesxtbox and rertypes somrthing the change event of the textbox will cause a postback
            'and activity will be fetched according to the text typed.

            txtUnits.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
            ' A keypress handler that returns false cancels the key, so only keys NumericOnly
            ' accepts reach the box.
            txtrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
            ' Blurring either units or rate runs CheckOverFlow before calcAmount, so the amount is
            ' recomputed on leaving either field.
            txtUnits.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount();")
            txtrate.Attributes.Add("onblur", "javascript:CheckOverFlow(this);javascript:calcAmount();")

            ' If the user cancels, confirm returns false and the delete postback never happens.
            ' lnkDelete below behaves the same way.
            cmdDelete.Attributes.Add("onclick", "javascript: return confirm(' Are you sure you want to delete the existing Vendor Bill? All the Time and Expense data linked to this bill will also be deleted ');")
            lnkDelete.Attributes.Add("onclick", "javascript: return confirm(' Are you sure you want to delete the existing Vendor Bill? All the Time and Expense data linked to this bill will also be deleted ');")
            ' The postback proceeds only when chkUnbilledRI returns true. The TE buttons below
            ' depend on chkUnbilledTE in the same way.
            cmdOk.Attributes.Add("onclick", "javascript:return chkUnbilledRI()")                     ' Checking for expense type wbs unbilled 
            lnkOk.Attributes.Add("onclick", "javascript:return chkUnbilledRI()")                     ' Checking for expense type wbs unbilled 
            btnOkTE.Attributes.Add("onclick", "javascript:return chkUnbilledTE()")                   ' Checking for time type wbs unbilled 
            lnkOkTE.Attributes.Add("onclick", "javascript:return chkUnbilledTE()")

            ' The flag is reset to 0 before __doPostBack, so one pick from the vendor popup causes
            ' exactly one postback. HiddenField2 works the same way for the bill number popup.
            txtVendorID.Attributes.Add("onfocus", "if(document.getElementById('HiddenField1').value==1){getElementById('HiddenField1').value=0;__doPostBack('txtVendorID','');}")
            txtBillNo.Attributes.Add("onfocus", "if(document.getElementById('HiddenField2').value==1){getElementById('HiddenField2').value=0;__doPostBack('txtBillNo','');}")

            txtBillNo.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            imgBillNo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgBillNo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            ' flts is fixed at false here, so the bill number list ignores chkFilters.
            ' HiddenField2 is set for the txtBillNo onfocus check.
            imgBillNo.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=21&ReqObj=0&reqtextbxName=txtBillNo&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');document.getElementById('HiddenField2').value=1;Nwnd.focus();return false;")

            btnHelpTE.Attributes.Add("onclick", "javascript:DisplayHelp('/unbilled_time_and_expense_details.htm',false);")
            lnkHelpTE.Attributes.Add("href", "javascript:DisplayHelp('/unbilled_time_and_expense_details.htm',false);")

            lnkPORecvHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/purchase_order.htm',false)")
            cmdPORecvHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/accounting/purchase_order.htm',false)")

            txtActivity.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkActivity').value==1) __doPostBack('txtActivity','');")
            txtProj.Attributes.Add("onfocus", "if(document.getElementById('HiddencDoPostBackProject').value==1) __doPostBack('txtProj','');")

            ' Submit is offered only while the grid is displayed as block. Otherwise the journal
            ' links are hidden as well, although the permission block below gets the final say on
            ' them.
            If gridVendorBills.Style("display").ToString.ToLower = "block" Then
                cmdSubmit.Visible = True
                lnkSubmit.Visible = True
            Else
                imgJournal.Visible = False
                lnklistProjJournal.Visible = imgJournal.Visible
                cmdSubmit.Visible = False
                lnkSubmit.Visible = False
            End If

            'control for all the buttons to find and toggle upon their server objects	
            cmdCancel.Visible = cmdCancel.Enabled
            ' The handlers set only Enabled. Here each toolbar pair becomes visible exactly when
            ' enabled, so a disabled button is hidden rather than greyed out.
            lnkCancel.Visible = lnkCancel.Enabled
            cmdSave.Visible = cmdSave.Enabled
            lnkSave.Visible = lnkSave.Enabled
            cmdDelete.Visible = cmdDelete.Enabled
            lnkDelete.Visible = lnkDelete.Enabled
            cmdPrint.Visible = cmdPrint.Enabled
            lnkPrint.Visible = lnkPrint.Enabled

            ' The checkbox state is written into the script as True or False at render time. The
            ' client function therefore sees the server's value, not a live one.
            chkBillable.Attributes.Add("onclick", "javascript:UnchkXtraForNonBillablItms('" & chkdServiceOrExp.Checked & "');")

            'Restrict preferences based on permissions.
            If PanelAdEditSFSdetail.Style("display").ToString.ToLower = "block" And (cmdSave.Visible = True) Then ' added save visible condition
                ' These run after the grid block above and override it. The attach and journal
                ' links appear only when the detail panel is shown and Save is visible, and then
                ' only if enabled.
                lnkAttachFiles.Visible = lnkAttachFiles.Enabled
                lnklistProjJournal.Visible = lnklistProjJournal.Enabled
                imgJournal.Visible = imgJournal.Enabled
            Else
                lnkAttachFiles.Visible = False
                lnklistProjJournal.Visible = False
                imgJournal.Visible = False
            End If


        End Sub
#End Region

        ''' <summary>
        ''' Builds the two lookup tables for the autocomplete boxes and stores them in Session under
        ''' VendorBillsVendor and VendorBillsProject. Each row is a single ID column with its fields
        ''' joined by ' |. '. For example, on SQL an employee V01 with no middle initial yields 'V01
        ''' |. Last |. First |.  |. Title'.
        ''' </summary>
        Private Sub fp_FillList()
            Dim l_Table As DataTable
            Dim ls_SqlStr As String
            Dim ls_empFilters As String
            ' The empty Catch swallows any failure. If the project query fails, the vendor table
            ' may already be replaced while the project table keeps its earlier value.
            Try
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SqlStr = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + ' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
                Else
                    ' Jet syntax: & joins the values instead of +, and it treats Null as an empty
                    ' string, so no coalesce is needed.
                    ls_SqlStr = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
                End If
                ls_SqlStr += " FROM Employee WHERE ( IsSub = -1 AND (Status IS NULL OR Status='Active')) "

                '*** Apply employee filters 
                ls_empFilters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session("gs_UserID")))
                ' Only one trailing comma is removed, so a setting of 'A,B,' becomes 'A,B' before
                ' it goes into the IN list.
                If ls_empFilters.EndsWith(",") Then
                    ls_empFilters = ls_empFilters.Substring(0, ls_empFilters.Length - 1)
                End If
                ' The employee filter applies only when chkFilters is checked and the setting is
                ' non-empty. Otherwise every matching employee is listed.
                If chkFilters.Checked = True AndAlso ls_empFilters <> "" Then
                    ls_SqlStr += " AND EmployeeID IN (" & ls_empFilters & ") "
                End If

                ls_SqlStr += " ORDER BY EmployeeID;"
                l_Table = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SqlStr, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("VendorBillsVendor") = l_Table

                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    ls_SqlStr = "SELECT ProjectID + ' |. ' + coalesce(ProjectName,'') AS ID FROM Project "
                Else
                    ls_SqlStr = "SELECT ProjectID & "" |. ""  & ProjectName AS ID FROM Project "
                End If

                ' The project list is limited to the user's EmployeeControl rows with ControlType
                ' 1. The limit is skipped when the skip flag is set, security is off, or the user
                ' is SUPERVISOR.
                If Session("giVB_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    ' Single quotes in the user ID are doubled so the literal stays intact.
                    ls_SqlStr += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    ls_SqlStr += " ON Project.ProjectID = EC.ControlID "
                End If

                ls_SqlStr += " WHERE (ProjectStatus IS NULL OR ProjectStatus='Active') "

                ls_empFilters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                If ls_empFilters.EndsWith(",") Then
                    ls_empFilters = ls_empFilters.Substring(0, ls_empFilters.Length - 1)
                End If
                If chkFilters.Checked = True AndAlso ls_empFilters <> "" Then
                    ' This fragment has no leading space and relies on the trailing space of the
                    ' WHERE clause added above, so that clause must stay before it.
                    ls_SqlStr += "AND ProjectID IN(" & ls_empFilters & ") "
                End If
                ls_SqlStr += "  ORDER BY ProjectID;"

                l_Table = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_SqlStr, 1, 10, CInt(Session("MaximumRecords")), True)
                Session("VendorBillsProject") = l_Table
            Catch oExcept As Exception
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Has two modes, chosen by lnkClose's caption. 'Return' means the edit panel is open: it
        ''' is hidden and the caption goes back to 'Close'. Otherwise the page asks LogoutNavigator
        ''' to leave.
        ''' </summary>
        Protected Sub cmdClose_Click(ByVal sender As Object, _
               ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
            Me.MaintainScrollPositionOnPostBack = False
            If lnkClose.Text = "Return" Then
                HideControls("Hide Edit Panel")
                lnkClose.Text = "Close"
            Else
                ' this check is added so that if close btn is selected on the BillSummary screenfrom 
                'logoutnavigator the screen should be not closed instead there should be postback 
                'done and camefrom combobox shld be set to spec

                If Request.Params("VBcaldFrm") <> Nothing Then
                    ' In VB, a string compared with Nothing treats Nothing as empty, so a missing
                    ' or empty VBcaldFrm both skip this check. Exit Sub keeps the second
                    ' LogoutNavigator script from also being registered.
                    If Request.Params("VBcaldFrm") = "POHistry" Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
                        Exit Sub
                    End If
                End If
                Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
            End If
        End Sub

        ''' <summary>
        ''' Mirrors cmdClose_Click step for step, so a change to one must be copied to the other.
        ''' </summary>
        Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
            Me.MaintainScrollPositionOnPostBack = False
            If lnkClose.Text = "Return" Then
                HideControls("Hide Edit Panel")
                lnkClose.Text = "Close"
            Else

                ' this check is added so that if close btn is selected on the BillSummary screenfrom 
                'logoutnavigator the screen should be not closed instead there should be postback 
                'done and camefrom combobox shld be set to spec

                If Request.Params("VBcaldFrm") <> Nothing Then
                    If Request.Params("VBcaldFrm") = "POHistry" Then
                        Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
                        Exit Sub
                    End If
                End If
                Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
            End If
        End Sub

        ''' <summary>
        ''' Returns the toolbar to browse mode. Delete, Submit and New follow the Session permission
        ''' flags, and CBool of a missing key gives False. Cancel is switched off and Save on.
        ''' </summary>
        Public Sub fp_CancelVB()
            CmdDelete.Enabled = CBool(Session("giVB_AllowDelete"))
            lnkDelete.Enabled = CBool(Session("giVB_AllowDelete"))
            cmdSubmit.Enabled = CBool(Session("giVB_AllowSubmit"))
            lnkSubmit.Enabled = CBool(Session("giVB_AllowSubmit"))
            cmdCancel.Enabled = False
            lnkCancel.Enabled = False
            cmdNew.Enabled = CBool(Session("giVB_AllowAddNew"))
            lnkNew.Enabled = CBool(Session("giVB_AllowAddNew"))
            lnkSave.Enabled = True
            cmdSave.Enabled = True
        End Sub

        ''' <summary>
        ''' Order matters: reset the toolbar, clear the form, then load the first bill the query
        ''' returns. It fetches that bill's details and VendorBillID, then fills the grid from that
        ''' ID.
        ''' </summary>
        Protected Sub cmdCancel_Click(ByVal sender As Object, _
                ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
            Dim ls_Str As String

            fp_CancelVB()
            fp_ClearControls()

            txtBillNo.Text = gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection)).ToString
            fp_VBDetails(txtBillNo.Text)
            ls_Str = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & txtBillNo.Text.Replace("'", "''") & "';", CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection))

            fp_fillGrid(ls_Str, 0)

            LnkBtnViewVB.Text = "Create New Bill"

            ' Restores the three bill number lookup attributes that the New handlers remove, so
            ' browse mode can search bills again.
            txtBillNo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsID',true)")
            txtBillNo.Attributes.Add("autocomplete", "off")
            txtBillNo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtBillNo')")


            txtVendorID.Enabled = False
            HideControls("Hide Edit Panel")

        End Sub

        Protected Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
            ' cmdCancel_Click never reads sender or e, so passing Nothing is enough.
            cmdCancel_Click(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Switches the form to add mode. It takes grid paging back to the first page, sets the
        ''' toolbar to Save and Cancel only, assigns a new bill number and sets both date sets to
        ''' today. Clearing the grid selection and GUIDs means fp_SaveChanges later skips its
        ''' paid-line and closing-date checks.
        ''' </summary>
        Private Sub fp_ClickNew()
            gridVendorBills.CurrentPageIndex = 0
            txtVendorID.Enabled = True
            imgListVendorID.Visible = True

            cmdSave.Enabled = True
            lnkSave.Enabled = True
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
            cmdSubmit.Enabled = False
            lnkSubmit.Enabled = False
            imgSubmitVB.Visible = False
            lnkAttachFiles.Visible = False
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
            txtVendorID.Focus()


            ' A Session value compared with False also matches a missing key, which disables the
            ' import buttons.
            If Session("giVB_AllowAddNew") = False Then
                cmdTD.Enabled = False
                lnkTD.Enabled = False
            Else
                cmdTD.Enabled = CBool(Session("giVB_AllowImport"))
                lnkTD.Enabled = CBool(Session("giVB_AllowImport"))
            End If
            txtBillNo.Text = ff_getVBNum(fs_VBInvNumFull, False)
            ' The Integer is converted to text, so on the 5th the lists need an item valued '5',
            ' not '05'.
            ddday.SelectedValue = Today.Day
            ddMonth.SelectedValue = Today.Month
            ddYear.SelectedValue = Today.Year
            ddDueDay.SelectedValue = Today.Day
            ddDuemonth.SelectedValue = Today.Month
            ddDueYear.SelectedValue = Today.Year
            lnklistProjJournal.Enabled = False
            imgJournal.Enabled = False
            gridVendorBills.SelectedIndex = -1
            ' With these cleared, fp_SaveChanges turns ls_GridGuid into an empty string, and its
            ' delete targets that empty ID.
            Session("ls_GridGuid") = Nothing
            Session("ls_GridVBGuid") = Nothing
            fp_AllowApprovedEdit(True)
            HideControls("Hide Grid")
            lnkClose.Text = "Close"
            ' Hiding the detail panel also makes Page_PreRender hide the attach and journal links.
            PanelAdEditSFSdetail.Style.Add("display", "none")
            LblDetails.Visible = False
            hrDetails.Style.Add("visibility", "hidden")
        End Sub

        ''' <summary>
        ''' fp_ClickNew runs after fp_ClearControls, so its defaults, such as the new bill number
        ''' and today's dates, are what remain. The lookup attributes are removed so a new bill
        ''' number can be typed freely.
        ''' </summary>
        Protected Sub cmdNew_Click(ByVal sender As Object, _
               ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
            fp_ClearControls()
            fp_ClickNew()
            txtBillNo.Attributes.Remove("onkeyup")
            txtBillNo.Attributes.Remove("autocomplete")
            txtBillNo.Attributes.Remove("onblur")
            txtVendorID.Enabled = True
            imgListVendorID.Visible = True
            fp_isAddNewMode("E")
            cmdNew.Enabled = CBool(Session("giVB_AllowAddNew"))
            lnkNew.Enabled = CBool(Session("giVB_AllowAddNew"))

        End Sub

        ''' <summary>
        ''' Identical to cmdNew_Click. Keep the two in step.
        ''' </summary>
        Protected Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
            fp_ClearControls()
            fp_ClickNew()
            txtBillNo.Attributes.Remove("onkeyup")
            txtBillNo.Attributes.Remove("autocomplete")
            txtBillNo.Attributes.Remove("onblur")
            txtVendorID.Enabled = True
            imgListVendorID.Visible = True
            fp_isAddNewMode("E")
            cmdNew.Enabled = CBool(Session("giVB_AllowAddNew"))
            lnkNew.Enabled = CBool(Session("giVB_AllowAddNew"))

        End Sub

        ''' <summary>
        ''' Checks run in a fixed order: paid status, vendor and bill, the fp_AddinVendorBillTable
        ''' call with the blnIsClosed stop, project and activity, then closing date. Only after all
        ''' of them is the old time or expense row deleted and the line added again.
        ''' </summary>
        Private Sub fp_SaveChanges()
            Dim ls_Str As String = String.Empty
            Dim ls_Err As String = String.Empty

            Dim lb_IsSelectedItemPaid As Boolean = False

            If gridVendorBills.SelectedIndex <> -1 Then
                If Not IsNothing(gridVendorBills.SelectedItem.Cells(18).Text.Replace("&nbsp;", "")) Then
                    ' A selected line whose column 18 holds P or L counts as paid. Its old row is
                    ' kept, and the flag is passed to the add routine.
                    If gridVendorBills.SelectedItem.Cells(18).Text.Trim = "P" Or gridVendorBills.SelectedItem.Cells(18).Text = "L" Then
                        lb_IsSelectedItemPaid = True
                    End If
                End If
            End If

            ' fp_AddinVendorBillTable runs even when project or activity is blank, because that
            ' check comes after it.
            If txtVendorID.Text = "" Or txtBillNo.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('Please Enter Vendor Id and Bill No '); </script>")
                Exit Sub
            End If
            fp_AddinVendorBillTable()
            If blnIsClosed = True Then
                Exit Sub
            End If

            If txtProj.Text = "" Or txtActivity.Text = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('Please Enter Project Id and Activity Id for New Line Item'); </script>")
                Exit Sub
            End If
            If gridVendorBills.SelectedIndex <> -1 Then
                ' The comparison is <=, so a line dated on the closing date itself is rejected
                ' too.
                If CDate(gridVendorBills.SelectedItem.Cells(17).Text.Trim) <= Session("gs_ClosingDate") Then
                    Page.ClientScript.RegisterStartupScript(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('Cannot Update! ,Line item date cannot be older than the closing date.'); </script>")
                    Exit Sub
                End If
            End If
            If chkdServiceOrExp.Checked = True Then 'Expense
                If Session("fs_isService") = "False" Then
                    Try
                        If Session("ls_GridGuid") Is Nothing Then
                            Session("ls_GridGuid") = ""
                        End If
                        If Session("giVB_AllowUpdate") = False Then
                            Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('You don\'t have permission to Update Record, Please contact your System Administrator.'); </script>")
                            Exit Sub
                        End If
                        ' Under JET the GUID is wrapped in braces. Other providers match the raw
                        ' text.
                        If Session("gs_DataProvider") = "JET" Then
                            ls_Str = "Delete from ExpenseLog where ELID='{" & Session("ls_GridGuid").ToString.Replace("'", "''") & "}'"
                        Else
                            ls_Str = "Delete from ExpenseLog where ELID='" & Session("ls_GridGuid").ToString.Replace("'", "''") & "'"
                        End If
                        ' A paid line's existing ExpenseLog row is left in place.
                        If lb_IsSelectedItemPaid = False Then
                            ls_Err = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), ls_Str)
                            ' On a delete error, the grid bill GUID is cleared. An exception stops
                            ' the save before a line is added below.
                            If ls_Err <> "" Then
                                Session("ls_GridVBGuid") = ""
                            End If
                        End If
                    Catch oExcept As Exception
                        Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('Unable to update the line item.'); </script>")
                        Exit Sub
                    End Try
                End If
                ' Runs whether or not a delete happened, including when fs_isService is not
                ' 'False'.
                fp_AddNew2TE(lb_IsSelectedItemPaid)

            Else    'Time
                ' Mirrors the branch above for TimeEntry rows, keyed by TEID.
                If Session("fs_isService") = "True" Then
                    Try
                        If Session("ls_GridGuid") Is Nothing Then
                            Session("ls_GridGuid") = ""
                        End If
                        If Session("giVB_AllowUpdate") = False Then
                            Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('You don\'t have permission to Update Record, Please contact your System Administrator.'); </script>")
                            Exit Sub
                        End If
                        If Session("gs_DataProvider") = "JET" Then
                            ls_Str = "Delete from TimeEntry where TEID='{" & Session("ls_GridGuid").ToString.Replace("'", "''") & "}'"
                        Else
                            ls_Str = "Delete from TimeEntry where TEID='" & Session("ls_GridGuid").ToString.Replace("'", "''") & "'"
                        End If
                        If lb_IsSelectedItemPaid = False Then
                            ls_Err = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), ls_Str)
                            If ls_Err <> "" Then
                                Session("ls_GridVBGuid") = ""
                            End If
                        End If
                    Catch oExcept As Exception
                        Page.ClientScript.RegisterClientScriptBlock(GetType(RenneLin.frmVendorBills), "Alert Message", "<script language=Javascript> alert('Unable to update the line item.'); </script>")
                        Exit Sub
                    End Try
                End If
                fp_AddNew2EL(lb_IsSelectedItemPaid)
            End If
            ' Logged as 'New' with the vendor ID after either branch. The early exits above skip
            ' the log.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Vendor Bills", "New", txtVendorID.Text)

        End Sub

    End Class
End Namespace
