' Drives the reviewer page for time and expense entries. Page_Load checks the session and the
' reviewer permission. On the first request it sets approval rights, the date and view drop-downs,
' the column headers and the grid. On later requests it acts on a report chosen from the list.
' fp_GetReviewerUserSecurity stores a managed-only view flag in ViewState. fp_SetCustumLabels uses
' the view options that fp_FillCombos builds.
Imports System.Data.OleDb
Imports System.Drawing.Color
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace RenneLin
Partial Public Class Reviewer
    Inherits System.Web.UI.Page

#Region " Page Load "
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Response.End stops the request here, so nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        If Session("MainSecurity_Reviewer") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Not Page.IsPostBack Then
            fp_GetTimeCardUserSecurity(Session.Item("gs_UserID"))
            fp_GetExpenseLogUserSecurity(Session.Item("gs_UserID"))
            fp_GetReviewerUserSecurity(Session.Item("gs_UserID"))
            ' The buttons start from the approve-TE right, fall back to the approve-own-time
            ' right, and the check at the end overrides both. For example, with TE approval False,
            ' own time True and EL post False, they end up disabled.
            cmdApprove.Enabled = Session("giAllowToApproveTEs")
            lnkApprove.Enabled = Session("giAllowToApproveTEs")
            If Not cmdApprove.Enabled Then
                If Session("gi_TEAllowApproveOwnTime") = True Then
                    cmdApprove.Enabled = True
                    lnkApprove.Enabled = True
                Else
                    cmdApprove.Enabled = False
                    lnkApprove.Enabled = False
                End If
            End If
            If Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False Then
                cmdApprove.Enabled = False
                lnkApprove.Enabled = False
            End If
            ' The combo must be filled before fp_SetCustumLabels, because that method reads
            ' cmbViewBy.SelectedIndex.
            fp_FillCombos()
            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)
            fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
            fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)
            fp_GetLastUserInfo()
            fp_SetCustumLabels()
            fp_FillFromToCombos()
            txtFrom.Text = CStr(Session("TERevEmpFrom"))
            txtTo.Text = CStr(Session("TERevEmpTo"))
            fp_PopulateTEReviewerGrid(grdReviewer.CurrentPageIndex, False)

            imgListFrom.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListFrom.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
            imgListTo.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
            imgListTo.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

            '***************************************** ListBox ReportForms **************************************************************
            lstReporttypes.Attributes.Add("onClick", "if (document.getElementById('lstReporttypes').value=='Cancel'){__doPostBack('lstReporttypes',this.value);}")
            ' A double-click posts back lstReporttypes with the selected value as the event
            ' argument; the onClick handler does the same only for 'Cancel'. The postback branch
            ' below reads both.
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
            gp_MessageAlert(9, Page, False)
        Else
            ' On a postback raised by the report list, the posted argument is the chosen report
            ' value.
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                fp_PrintReport(Request.Form(postEventArgumentID))
            End If
        End If
        ' Everything from here runs on every request, so the column visibility set here is applied
        ' again after gp_SetColumnChooserSettings.
        fs_MaxRecords = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, "")
        gp_SetColumnChooserSettings(grdReviewer, Session, "Reviewer")
        ' Without bill/cost rates, columns 7 and 8 are hidden; with them, the ViewState flag can
        ' still hide column 7 alone.
        If Session("gi_TEShowBill_CostRates") = False Then
            grdReviewer.Columns(7).Visible = False
            grdReviewer.Columns(8).Visible = False
        Else
            If ViewState("gi_TEHideCostRates") = True Then
                grdReviewer.Columns(7).Visible = False
            End If
        End If
        ' HidenFocus names the field that last had focus, and focus moves on to the next one.
        ' After txtTo, it goes to whichever From drop-down comes first in tab order.
        If HidenFocus.Value = "txtFrom" Then
            txtTo.Focus()
        ElseIf HidenFocus.Value = "txtTo" Then
            If ddFromDay.TabIndex < ddFromMonth.TabIndex Then
                ddFromDay.Focus()
            Else
                ddFromMonth.Focus()
            End If
        ElseIf HidenFocus.Value = "" Then

        End If
    End Sub
#End Region

#Region "Security Settings"

    Private Function fp_GetReviewerUserSecurity(ByVal UID As String) As Boolean
        Dim j As Short
        Dim iDefaultPermission As Byte() = New Byte(2) {}
        Dim siPermission As Short = 0
        ' The flag is reset to False in both branches; SUPERVISOR leaves with it False and skips
        ' the permission lookup.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
            ViewState("giAllowViewManagedOnlyRevwr") = False
            Exit Function
        Else
            ViewState("giAllowViewManagedOnlyRevwr") = False
        End If
        ' Each permission defaults to 1 before the stored string is read.
        For j = 0 To iDefaultPermission.Length - 1
            iDefaultPermission(j) = CByte("1")
        Next
        Dim sUserPermission As String = gf_GetSecuritySettings(50, UID, CType(Session.Item("cnGlobal"), System.Data.OleDb.OleDbConnection), True)

        ' One Replace pass leaves some adjacent empty fields unfilled, so it runs three times. For
        ' example, "1|||0" becomes "1|1||0" and then "1|1|1|0".
        sUserPermission = sUserPermission.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        ' Stepping by 2 reads one-character values between the separators. For example, "0|1|1"
        ' gives permissions 0, 1 and 1. An index past the three-slot array throws inside the Try
        ' and is ignored.
        For j = 0 To Len(Trim(sUserPermission)) - 1 Step 2
            Try
                iDefaultPermission(siPermission) = CByte("1")
            Catch ex As Exception

            End Try
            Try
                iDefaultPermission(siPermission) = CByte(sUserPermission.Substring(j, 1))
            Catch ex As Exception
            End Try
            siPermission = CShort(siPermission + 1)
        Next
        ' An empty string leaves the flag False.
        If sUserPermission = "" Then Exit Function
        If Session("gb_SecurityOn") = True Then
            ' Only the first permission is used, and only when security is on.
            If iDefaultPermission(0) = 1 Then ViewState("giAllowViewManagedOnlyRevwr") = True
        End If
    End Function

#End Region

#Region " Fill Combos "
    Private Sub fp_FillCombos()
        ' The order of these seven entries sets the indexes that fp_SetCustumLabels tests.
        Dim sArrView() As String = New String() {"All " & Session("gs_Employee_CusLabels_0") & "s and " & Session("VNDRCustonLabel") & "s", _
         Session("gs_Employee_CusLabels_0") & "s Only", _
         Session("VNDRCustonLabel") & "s Only", _
        Session("gs_Employee_CusLabels_0") & " Groups", _
         Session("VNDRCustonLabel") & " Groups", _
         Session("gs_Project_CusLabels_0") & "s", _
        Session("gs_Project_CusLabels_0") & " Groups"}
        cmbViewBy.DataSource = sArrView
        cmbViewBy.DataBind()
    End Sub
    Private Sub fp_SetCustumLabels()
        ' Indexes 2 and 4 are the vendor views, so they label the ID column with the vendor label;
        ' all other views use the employee label.
        Select Case cmbViewBy.SelectedIndex
            Case 0, 1, 3, 5, 6
                ' Appending "" turns a missing session value into "", so an unset label keeps the
                ' existing header.
                If Session("gs_Employee_CusLabels_0") & "" <> "" Then grdReviewer.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") & " ID"
                Exit Select
            Case 2, 4
                If Session("VNDRCustonLabel") & "" <> "" Then grdReviewer.Columns(2).HeaderText = Session("VNDRCustonLabel") & " ID"
                Exit Select
        End Select
        If Session("gs_Project_CusLabels_0") & "" <> "" Then grdReviewer.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        If Session("gs_Project_CusLabels_0") & "" <> "" Then grdReviewer.Columns(3).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
    End Sub
#End Region

End Class
End Namespace
