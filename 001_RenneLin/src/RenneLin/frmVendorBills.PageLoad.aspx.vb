Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Shadows ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected Shadows ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Session("ID") is compared with the current SessionID. A mismatch writes the expiry
        ' message and ends the response, so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If


        ' Page-level gate, checked on every request before any permission flags are worked out.
        If Session("MainSecurity_VendorBill") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        gp_AddGlobalClientVar(Me.Page)
        ' Runs only on the first load. The giVB_* permission flags must be set before fp_FillList
        ' and fp_ClickNew, because both read them (giVB_SkipEmployeeControl, giVB_AllowAddNew,
        ' giVB_AllowImport).
        If Not Page.IsPostBack Then
            fp_getUserSecurity_VB(CStr(Session("gs_UserID")))
            fp_GetTimeCardUserSecurity(CStr(Session("gs_UserID")))
            fp_GetExpenseLogUserSecurity(CStr(Session("gs_UserID")))

            fp_FillList()
            fp_FillActExpItems()
            ' The form opens in new-bill mode. FP_VBillIcon_OnClickedFromOthers runs later, so a
            ' bill passed in from another screen replaces that mode.
            fp_ClickNew()
            fp_fillGrid("", 0)
            fp_SetCustomLabels()
            FP_VBillIcon_OnClickedFromOthers()
            gp_SetDDmonthDDdayLocation(ddMonth, ddday)
            gp_SetDDmonthDDdayLocation(ddDuemonth, ddDueDay)
            fp_SetControlAttributes()

            gp_MessageAlert(7, Page, False)

        End If
        ' Returning false from onclick cancels every click in the browser, so this checkbox can
        ' only be changed from server code.
        chkdServiceOrExp.Attributes.Add("onclick", "javascript:return false;")

        ' Set on every request and after the first-load setup. Print availability therefore
        ' follows the session flag, even though fp_ClickNew disabled these controls.
        lnkPrint.Enabled = CBool(Session("giVB_AllowPrint"))
        cmdPrint.Enabled = CBool(Session("giVB_AllowPrint"))

        Try

            ' Coming back from the filter page re-runs the filter handler once, then clears the
            ' flag. Control_ID, if set, gets focus in the browser and is then cleared. Any
            ' exception here is swallowed.
            If Session("FromFilterPage") = True Then
                chkFilters_CheckedChanged(Nothing, Nothing)
                Session("FromFilterPage") = False
                If Session("Control_ID") <> "" Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), "Alert Message", "<script language=Javascript>try{document.getElementById('" & Session("Control_ID") & "').focus();}catch(e){}</script>")
                    Session("Control_ID") = ""
                End If
            End If
        Catch ex As Exception
        End Try

        ' A stored current bill ID restores that bill. Otherwise a hid_f value of "1" marks a
        ' delete, and the attachments of the bill number kept in ViewState are removed.
        If Session("CurrentVbID") <> "" Then
            fp_SetPreviousMode()
        ElseIf Request.Form("hid_f") <> Nothing AndAlso Request.Form("hid_f") = "1" Then 'Deleted
            gp_DeleteAttachedFiles(ViewState("VBNumberDeletd"), "Vendor Bills", FileAttachmentEntryType.VendorBill)
        End If

    End Sub

    Private Sub fp_SetControlAttributes()
    End Sub

    Public Sub fp_SetCustomLabels()
        ' Each label falls back to a fixed text when its custom label in the session is empty. For
        ' example, an empty VNDRCustonLabel gives "Vendor ID:".
        lblVendorID.Text = CStr(IIf(Session("VNDRCustonLabel") = "", "Vendor ID:", Session("VNDRCustonLabel") & " ID:"))
        Lblproject.Text = CStr(IIf(Session("gs_Project_CusLabels_0") = "", "Project ID:", Session("gs_Project_CusLabels_0") & " ID:"))
        gridVendorBills.Columns(3).HeaderText = CStr(IIf(Session("gs_Project_CusLabels_0") = "", "Project ID", Session("gs_Project_CusLabels_0") & " ID"))
        ' Rebinding the grid makes the changed column 3 header show on the rendered page.
        gridVendorBills.DataBind()
        FilterAct.Text = "Filters (" & Session("Activity_CustomLabel") & ") /"
        FilterExp.Text = " (" & Session("EC_CustomLabel") & ")"
        cmdDelete.ToolTip = "Delete " & Session("VNDRCustonLabel") & " Bill"
        lnkDelete.ToolTip = "Delete " & Session("VNDRCustonLabel") & " Bill"
        '''' for define unbilled and Title texts '''' 
        lblTitle.Text = Session("PurchaseOrder_CustomLabel") & " Without Bill"
        Label3.Text = "Unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel")


    End Sub


    Private Sub FP_VBillIcon_OnClickedFromOthers()
        ' Only whether the query string key is present matters here, not its value.
        If Not IsNothing(Request.QueryString("VendorBillIDFrmOtherScreen")) Then

            fp_SetPreviousMode()
        End If
    End Sub


    ''' <summary>
    ''' Fills the giVB_* session flags from the user's group security string. Each flag starts as
    ''' True, so they all stay True when security is off or the user is SUPERVISOR.
    ''' </summary>
    Private Function fp_getUserSecurity_VB(ByVal UID As String) As Boolean

        Dim baStates(12) As Byte ' Holds User Permissions [State array]
        Dim sAllowed As String ' Composite from DB
        Dim i As Int16 ' Loop Counter
        Dim iStateIndex As Int16 ' Index into baStates

        Session("giVB_AllowRead") = True
        Session("giVB_AllowUpdate") = True
        Session("giVB_AllowAddNew") = True
        Session("giVB_AllowDelete") = True
        Session("giVB_AllowPrint") = True
        Session("giVB_AllowImport") = True
        Session("giVB_AllowSubmit") = True
        Session("giVB_AllowApprove") = True
        Session("giVB_AllowEditApproved") = True
        Session("giVB_AllowDelete") = True
        Session("giVB_AllowPrint") = True
        Session("giVB_SkipEmployeeControl") = True

        Try
            ' Preset all to 1
            For i = 0 To 12
                ' Every state defaults to allowed, so positions missing from the security string
                ' count as 1.
                baStates(i) = CByte("1")
            Next i

            If Session("gb_SecurityOn") = True And Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                ' Get settings for User's Group
                sAllowed = gf_GetSecuritySettings(46, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True)
                ' An empty slot between pipes becomes "1". Replace does not handle overlapping
                ' matches, so the call is repeated: "|||" becomes "|1||" after one pass and
                ' "|1|1|" after two.
                sAllowed = sAllowed.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' Strips the first and last character. For example, "|1|0|" becomes "1|0".
                If Left(sAllowed, 1) = "|" Then sAllowed = Mid(sAllowed, 2, sAllowed.Length - 2)

                ' Start by setting to user's level

                For i = 0 To CShort(Len(Trim(sAllowed)) - 1) Step 2
                    Try
                        ' Pre-set to 1 so that a character CByte cannot convert leaves the state
                        ' allowed. When the index passes 12, both assignments throw and are
                        ' ignored.
                        baStates(iStateIndex) = CByte("1")
                    Catch
                    End Try
                    Try
                        ' Reads one character at each even position. For "1|0", i=0 gives 1 and
                        ' i=2 gives 0, so each value must be a single character.
                        baStates(iStateIndex) = CByte(sAllowed.Substring(i, 1))
                    Catch
                    End Try

                    iStateIndex = CShort(iStateIndex + 1)
                Next i

                If baStates(0) = 0 Then ' Read
                    Session("giVB_AllowRead") = False
                End If
                ' Without read permission the response ends here, and the flags below are never
                ' evaluated.
                If Session("giVB_AllowRead") = False Then
                    Me.MaintainScrollPositionOnPostBack = False
                    Response.Write(gs_SecurityPermissionMessage)
                    Response.End()
                End If
                If baStates(1) = 0 Then ' Update
                    Session("giVB_AllowUpdate") = False
                End If
                If baStates(2) = 0 Then ' Add New
                    Session("giVB_AllowAddNew") = False
                End If
                If baStates(3) = 0 Then ' Delete
                    Session("giVB_AllowDelete") = False
                End If
                If baStates(4) = 0 Then ' Print
                    Session("giVB_AllowPrint") = False
                End If
                ' Import permission also enables or disables the cmdTD and lnkTD controls
                ' directly.
                If baStates(7) = 0 Then ' Import
                    Session("giVB_AllowImport") = False
                    cmdTD.Enabled = False
                    lnkTD.Enabled = False
                Else
                    cmdTD.Enabled = True
                    lnkTD.Enabled = True
                End If
                If baStates(8) = 0 Then ' Submit
                    Session("giVB_AllowSubmit") = False
                End If
                If baStates(9) = 0 Then ' Approve
                    Session("giVB_AllowApprove") = False
                End If
                If baStates(10) = 0 Then ' Edit Approved
                    Session("giVB_AllowEditApproved") = False
                End If

                ' With fewer than 5 paid users, employee control is always skipped. Otherwise
                ' state 5 decides.
                If gvi_NumOfPaidUsers < 5 Then
                    Session("giVB_SkipEmployeeControl") = True
                Else
                    Session("giVB_SkipEmployeeControl") = baStates(5) <> 0
                End If
            End If
        Catch ex As Exception When Not TypeOf ex Is System.Threading.ThreadAbortException
            ' This block is never reached for the ThreadAbortException that Response.End raises,
            ' so a read-denied exit is not turned into this path. Any other failure denies
            ' everything and ends the response.
            Session("giVB_AllowRead") = False
            Session("giVB_AllowUpdate") = False
            Session("giVB_AllowAddNew") = False
            Session("giVB_AllowDelete") = False
            Session("giVB_AllowPrint") = False
            Session("giVB_AllowImport") = False
            Session("giVB_AllowSubmit") = False
            Session("giVB_AllowApprove") = False
            Session("giVB_AllowEditApproved") = False
            Session("giVB_SkipEmployeeControl") = False
            cmdTD.Enabled = False
            lnkTD.Enabled = False
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End Try

    End Function

End Class
End Namespace
