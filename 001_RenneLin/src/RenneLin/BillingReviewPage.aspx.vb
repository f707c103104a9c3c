Imports System.Data
Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared


Namespace RenneLin
Partial Public Class BillingReviewPage
	Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    '''<summary>
    '''Profile property.
    '''</summary>
    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

	Private Sub subInitiliazeForm()
		'Intialize form
		Try
			fp_CreateDataStructure()
			
			'set default to last month for the billing through dates and enable query button
			If cmbPeriod.Text.Trim = "Billing Through" Then
                cmbPeriod.Text = "Last Month"		'set to last month
			End If
			If cmbPeriod.Text <> "Custom" Then
				'populate dates
			End If
            Dim cnGlobal As OleDb.OleDbConnection = Session("cnGlobal")
            ' FRMBILLREV_BILLINGTHROUGH defaults to "FALSE". When it is "TRUE", the period becomes
            ' "Billing Up To" and only the end date can be edited. This runs after the default
            ' above, so it overrides it.
            If ControlHoursChecker.gf_GetSettings(cnGlobal, "FRMBILLREV_BILLINGTHROUGH", "FALSE", False, "").ToUpper() = "TRUE" Then
                cmbPeriod.Text = "Billing Up To"
                txtDateFrom.Enabled = False
                txtDateTo.Enabled = True
            End If

		Catch ex As Exception
		
		End Try
	End Sub
	


	''' <summary>
	''' Every Billing Review right in session is first reset to allowed. Only when security is on,
	''' each right whose slot in the stored bar-delimited string is 0 is cleared, and the matching
	''' buttons are disabled. A slot left empty counts as allowed. This can end the response.
	''' </summary>
	Private Sub fp_GetBRSecurity(ByVal UID As String)
		Dim lsSecurity As String
		Dim liStart As Short
		' Upper bound 13 gives 14 slots, indices 0 to 13.
		Dim bPermission(13) As Byte
        Dim liCurrPos As Short
		
		' Response.End stops the request here, so a user without main Billing Review access never
		' gets the defaults below.
		If Session("MainSecurity_BR") = False Then
			'do not continue record not found, no need to show message 
			MaintainScrollPositionOnPostBack = False
			Response.Write(gs_SecurityPermissionMessage)
			Response.End()
		End If
		
		'UPGRADE_WARNING: Lower bound of array bPermission was changed from 1 to 0. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0F1C9FAF-F93F-476D-89AE-8B7D2542E2A5"'
		
		'by default all are available
		'Billing Review(1)
		Session("AllowToUse_BR") = True
		
		'Billing Review(2) - Allow to update in grid
		Session("AllowUpdate_BR") = True
		
		'Billing Review(3)
		Session("AllowToBill_BR") = True
		
		'Billing Review(4)
		Session("ViewTD_BR") = True
		
		'Billing Review(5)
		Session("AllowBillOtherMgrs_BR") = True
		
		'Billing Review(6)
		Session("ViewExpDetails_BR") = True
		
		'Billing Review(7)
		Session("UpdateMemo_BR") = True
		
		'Billing Review(8)
		Session("AllowPrintProc_BR") = True
		'Billing Review(9)
		Session("AllowPrint_BR") = True
		'Billing Review(10)
		Session("ApplyRetainer_BR") = True
		'Billing Review(11)
		Session("ApplyDiscount_BR") = True
		'Billing Review(12)
		Session("AllowCreateDraftInv_BR") = True
		
		'Billing Review(13)
		Session("giBR_SkipEmployeeControl") = True
		
		'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
		For liStart = 0 To 13
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			bPermission(liStart) = "1"
		Next liStart		
		
		'If there is no record then let the person see all - so locked person does not become locked forever
		If Session("gb_SecurityOn") = True Then
			'for all the rest compare to get permission in string 0-disabled  and 1 enabled
			lsSecurity = ControlHoursChecker.gf_GetSecuritySettings(4, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True)
			
			'None of the Screen Security is set Allow the Employee to see the Full Information
            lsSecurity = lsSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
			
			If Left(lsSecurity, 1) = "|" Then
				' By here the Replace chain has turned empty slots into "1", three passes because
				' one pass fills only every other slot of a run: "|||" becomes "|1||", then
				' "|1|1|". Mid from position 2 for Length - 2 characters strips both outer bars,
				' so "|1|0|1|" (7 characters) becomes "1|0|1". A string that starts with a bar is
				' taken to end with one.
				lsSecurity = Mid(lsSecurity, 2, lsSecurity.Length - 2)
			End If
			
			'start disabling its right here the right
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			For liStart = 0 To (Len(Trim(lsSecurity)) - 1) Step 2

                Try
                    ' Reset to allowed before the read below, so a failed read leaves the flag on.
                    ' Past index 13 both assignments throw and are swallowed, so extra flags are
                    ' dropped.
                    bPermission(liCurrPos) = CByte("1")
                Catch ex As Exception
                End Try
                ' One character per flag, read at offsets 0, 2, 4 and so on, so every flag must be
                ' a single digit. A non-digit makes CByte throw and the flag keeps its 1. Any
                ' nonzero digit counts as allowed.
                Try
                    bPermission(liCurrPos) = CByte(lsSecurity.Substring(liStart, 1))
                Catch ex As Exception
                End Try
                liCurrPos += 1

            Next liStart
			
			' Slot 0 gates the whole page. The check below ends the response before any later flag
			' is applied.
			If bPermission(0) = 0 Then
				'Allow to use
				Session("AllowToUse_BR") = False
			End If
			
			If Session("AllowToUse_BR") = False Then
				'do not continue record not found, no need to show message 
				MaintainScrollPositionOnPostBack = False
				Response.Write(gs_SecurityPermissionMessage)
				Response.End()
			End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(1) = 0 Then
                'Allow to update in grid
                Session("AllowUpdate_BR") = False
            End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(2) = 0 Then
				'Access billing when use Cmd21
				Session("AllowToBill_BR") = False
			End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(3) = 0 Then
				'Allow to see time (so they can't see time using Cmd17
				Session("ViewTD_BR") = False
			End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(4) = 0 Then
				'Allow to process other manager's bill
				Session("AllowBillOtherMgrs_BR") = False
			End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(5) = 0 Then
				'Allow to see expense details (so they can't see time using Cmd18
				Session("ViewExpDetails_BR") = False
			End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(6) = 0 Then
				'Allow to update validate memo - UpdateMemo
				Session("UpdateMemo_BR") = False
			End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(7) = 0 Then
				Session("AllowPrintProc_BR") = False
			End If
			
			'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
			If bPermission(8) = 0 Then
                Session("AllowPrint_BR") = False
            End If

            'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If bPermission(9) = 0 Then
                Session("ApplyRetainer_BR") = False
            End If

            'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If bPermission(10) = 0 Then
                Session("ApplyDiscount_BR") = False
            End If

            'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
            If bPermission(11) = 0 Then
                Session("AllowCreateDraftInv_BR") = False
            End If

            ' With fewer than 5 paid users, flag 12 is ignored and employee control stays skipped.
            ' Slot 13 is filled but never read.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giBR_SkipEmployeeControl") = True
            Else
                'UPGRADE_WARNING: Couldn't resolve default property of object bPermission(). Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="6A50421D-15FE-4896-8A1B-2EC21E9037B2"'
                Session("giBR_SkipEmployeeControl") = (bPermission(12) <> 0)
            End If

            'disable all functionality based on the user security has disable
            If Session("AllowToBill_BR") = False Then
                ' When billing is denied, the process buttons and links for final and draft runs
                ' are disabled.
                cmdProcess.Enabled = False
                lnkProcess.Enabled = False
                cmdProcessDraft.Enabled = False
                lnkProcessDraft.Enabled = False
            End If

            ' Printing is disabled separately from processing. Slot 8 controls it.
            If Session("AllowPrint_BR") = False Then
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If

            If Session("AllowCreateDraftInv_BR") = False Then
                cmdProcessDraft.Enabled = False
                lnkProcessDraft.Enabled = False
            ElseIf Session("AllowToBill_BR") <> False Then
                cmdProcessDraft.Enabled = True
                lnkProcessDraft.Enabled = True
            End If

        End If 'If gb_SecurityOn = True Then

	End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Browser autocomplete is turned off so its suggestions do not compete with the lstMatch
        ' list. The onblur handler hides that list.
        txtIDFrom.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        txtIDFrom.Attributes.Add("autocomplete", "off")
        txtIDFrom.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtIDFrom')")

        txtIDTo.Attributes.Add("onkeyup", "javascript:GetItemsBR(this,'cmbViewBy',event)")
        txtIDTo.Attributes.Add("autocomplete", "off")
        txtIDTo.Attributes.Add("onblur", "javascript:hideListboxBR('lstMatch','txtIDTo')")

        ' View index 7 makes both links toggle their box between '*' and empty and rerun the match
        ' lookup. Other views open a list instead.
        If cmbViewBy.SelectedIndex = 7 Then
            lnkListIDFrom.Attributes.Add("onclick", "javascript:if(document.getElementById('txtIDFrom').value=='*') document.getElementById('txtIDFrom').value=''; else{ document.getElementById('txtIDFrom').value='*'; document.getElementById('txtIDFrom').focus();} GetItemsBR(document.getElementById('txtIDFrom'),'cmbViewBy',event);")
            lnkListIDTo.Attributes.Add("onclick", "javascript:if(document.getElementById('txtIDTo').value=='*') document.getElementById('txtIDTo').value=''; else{ document.getElementById('txtIDTo').value='*';document.getElementById('txtIDTo').focus();} GetItemsBR(document.getElementById('txtIDTo'),'cmbViewBy',event)")
            lnkListIDFrom.ImageUrl = "../images/Buttons/dd.gif"
            lnkListIDTo.ImageUrl = "../images/Buttons/dd.gif"
        Else
            ' The session flag is concatenated into the script as text, e.g. 'True' or 'False',
            ' and is empty if it was never set.
            lnkListIDTo.Attributes.Add("onclick", "javascript:SetList('txtIDTo','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "')")
            lnkListIDFrom.Attributes.Add("onclick", "javascript:SetList('txtIDFrom','cmbViewBy','" & Session("giBR_SkipEmployeeControl") & "')")
            lnkListIDFrom.ImageUrl = "../images/Buttons/list.gif"
            lnkListIDTo.ImageUrl = "../images/Buttons/list.gif"
        End If
    End Sub

    ''' <summary>
    ''' Both refresh controls rebuild the grid through cmdBegin_Click.
    ''' </summary>
    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdRefresh.Click
		'reload the grid
        cmdBegin_Click()
	End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        cmdBegin_Click()
    End Sub

    ''' <summary>
    ''' Rebuilds the billing grid from scratch. Unapproved time and expense counts are collected
    ''' into a message, and security is reapplied.
    ''' </summary>
    Public Sub cmdBegin_Click()
        txtBufferState.Value = "-1"
        ' A new table is created so rows from the previous run are not kept. The structure is
        ' rebuilt before bills are generated into it.
        f_dtBillingReview = Nothing
        f_dtBillingReview = New DataTable
        gridBR.DataSource = Nothing
        Session("ResetTEEL") = True
        Session("BR_TEDProjectID") = Nothing
        fp_CreateDataStructure()
        fp_GenerateBills()
        gridBR.DataSource = f_dtBillingReview
        gridBR.DataBind()

        Dim lsMessage As String = ""
        ' A count of "" or "0" means none were found.
        If fs_UnApprovedTE = "" Or fs_UnApprovedTE = "0" Then
        Else
            lsMessage = "Web Suite found " & fs_UnApprovedTE & " Un-Approved Time Record(s) that are within the time" & vbCrLf
            lsMessage &= "period that you are billing for. Time entries must be Approved before they can be" & vbCrLf
            lsMessage &= "processed for billing." & vbCrLf
            fs_UnApprovedTE = ""
        End If

        ' Without a time message the expense text stands alone. After a time message, a shorter
        ' "also found" paragraph is appended instead.
        If fs_UnApprovedEL = "" Or fs_UnApprovedEL = "0" Then
        ElseIf lsMessage = "" Then
            lsMessage = "Web Suite found " & fs_UnApprovedEL & " Un-Approved Expense Record(s) that are within the time" & vbCrLf
            lsMessage &= "period that you are billing for. Expense entries must be Approved before they can be" & vbCrLf
            lsMessage &= "processed for billing." & vbCrLf
        Else
            lsMessage &= vbCrLf
            lsMessage = lsMessage & "Web Suite also found " & fs_UnApprovedEL & " Un-Approved Expense Record(s) that are within the time" & vbCrLf
            lsMessage &= "period that you are billing for." & vbCrLf
        End If
        ' Counts are cleared so the next refresh does not report them again.
        fs_UnApprovedTE = ""
        fs_UnApprovedEL = ""
        If lsMessage <> "" Then Alert.Show(lsMessage.Replace(vbCrLf, "\n"))

        ' Security is reapplied only when the grid has rows. It can end the response for a user
        ' without access.
        If gridBR.Rows.Count > 0 Then
            fp_GetBRSecurity(CStr(Session("gs_UserID")))
        End If

        fb_TEDetailsClicked = False
        fb_ELDetailsClicked = False

        ' Removes journal rows whose LinkID ends with "{}".
        If fb_DeleteJournalEntries Then
            Dim lsSQL As String = "DELETE FROM ProjectJournal WHERE LinkID Like '%{}'"
            Dim cnGlobal As OleDb.OleDbConnection = Session("cnGlobal")
            ControlHoursChecker.gf_ExecuteQuery(cnGlobal, lsSQL)
        End If
    End Sub

End Class
End Namespace
