' Derives per-user permission flags into session state, proposes the next unused vendor bill
' number, and switches the page between its grid view and its edit view. The two security routines
' read a pipe-separated settings string and map its single-character fields onto a 24-slot byte
' array. When security is switched on, they clear session flags based on slots 6 and 21.
' ff_getVBNum reads the stored last-number template, falling back on ff_AddCurlyBrackets to wrap
' its numeric part in braces, then steps the braced number until no VendorBill row uses the
' result. The click handlers hand off to filter windows, the file attachment popup, or the delete
' and alert routines.
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports C1.Web.C1WebGrid
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Utils
Imports System.Web.HttpContext
Imports System.Web

Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page

    '*******************************************************************
    '
    ' Routine: fp_GetTimeCardUserSecurity
    '
    ' Abstract: Get timesheet access rights for current user
    '
    '*******************************************************************
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)

        Dim lasUserSecurity(23) As Byte   'Contains the security settings in binary & ASCII
        Dim liRowCount As Short
        Dim lsTemp As String
        Dim liStart As Short
        ' Both flags start granted, and the supervisor account leaves them that way.
        Session("giAllowToApproveTEs") = True
        Session("gi_TEAllowApproveOwnTime") = True
        ' The user ID is upper-cased before the comparison, so any casing of the supervisor name
        ' skips the lookup.
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then
        Else
            ' Every slot starts at 1 (the string "1" converts to byte 1), so any field the
            ' settings string does not reach counts as granted.
            For liRowCount = 0 To lasUserSecurity.Length - 1
                lasUserSecurity(liRowCount) = "1"
            Next

            'Get security settings for current user
            lsTemp = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True)
            ' Replace does not rescan its own output, so "|||" becomes "|1||" after one pass;
            ' repeating the pass fills runs of empty fields with "1", e.g. "|1||0|" becomes
            ' "|1|1|0|".
            lsTemp = lsTemp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Mid drops both the first and last characters, so "|1|0|1|" becomes "1|0|1" and each
            ' value sits at an even offset.
            If Microsoft.VisualBasic.Left(lsTemp, 1) = "|" Then
                lsTemp = Microsoft.VisualBasic.Mid(lsTemp, 2, lsTemp.Length - 2)
            End If

            'Remove the vertical dashes and convert string to binary array
            For liRowCount = 0 To Len(Trim(lsTemp)) - 1 Step 2
                ' The loop steps by two to skip the separators, so each field is taken as one
                ' character; liStart counts fields and starts at 0.
                Try
                    ' Pre-setting the slot to 1 means a character that CByte cannot convert leaves
                    ' the permission granted.
                    lasUserSecurity(liStart) = "1"                          ' Security column
                Catch
                End Try

                Try
                    ' Beyond slot 23 both assignments throw, and the empty Catch blocks drop the
                    ' extra fields.
                    lasUserSecurity(liStart) = CByte(lsTemp.Substring(liRowCount, 1))
                Catch
                End Try

                liStart += 1
            Next
            ' Slot 6 holding 0 withdraws approval of time entries, but only while the session's
            ' security switch is on.
            If Session("gb_SecurityOn") = True Then
                If lasUserSecurity(6) = 0 Then
                    Session("giAllowToApproveTEs") = False
                End If
            End If
            If Session("gb_SecurityOn") = True Then
                ' Slot 21 holding 0 withdraws approval of one's own time, under the same security
                ' switch.
                If lasUserSecurity(21) = 0 Then
                    Session("gi_TEAllowApproveOwnTime") = False
                End If
            End If
        End If


    End Sub

    ''' <summary>
    ''' Parses settings category 10 the same way as fp_GetTimeCardUserSecurity, driving the expense
    ''' log posting and own-approval session flags.
    ''' </summary>
    Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean

        Dim lasUserSecurity(23) As Byte   'Contains the security settings in binary & ASCII
        Dim liRowCount As Short
        Dim lsTemp As String

        Session("giELAllowPost") = True
        Session("gi_ELAllowApproveOwnTime") = True
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then

        Else
            For liRowCount = 0 To lasUserSecurity.Length - 1
                lasUserSecurity(liRowCount) = "1"
            Next
            'Get security settings for current user
            lsTemp = gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True)
            ' The even-offset scan below reads the string exactly as these Replace passes leave
            ' it, with no leading-pipe trim.
            lsTemp = lsTemp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            'Remove the vertical dashes and convert string to binary array
            Dim liStart As Short
            For liRowCount = 0 To Len(Trim(lsTemp)) - 1 Step 2
                Try
                    lasUserSecurity(liStart) = "1"                          ' Security column
                Catch ex As Exception
                End Try

                Try
                    lasUserSecurity(liStart) = CByte(lsTemp.Substring(liRowCount, 1))
                Catch ex As Exception
                End Try

                liStart = liStart + 1
            Next
            If Session("gb_SecurityOn") = True Then
                ' Slot 6 holding 0 turns off expense log posting when security is on.
                If lasUserSecurity(6) = 0 Then
                    Session("giELAllowPost") = False
                End If
            End If
            If Session("gb_SecurityOn") = True Then
                ' Slot 21 holding 0 turns off approving one's own expense entries when security is
                ' on.
                If lasUserSecurity(21) = 0 Then
                    Session("gi_ELAllowApproveOwnTime") = False
                End If
            End If

        End If


    End Function

    ''' <summary>
    ''' Each filter handler clears ReturnURL and then opens the lookup window for its category,
    ''' naming the text box that should receive the chosen value.
    ''' </summary>
    Protected Sub FilterEmpVen_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterEmpVen.Click

        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Employee", Me.Page, "txtVendorID")
    End Sub

    Protected Sub FilterProject_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterProject.Click

        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Project", Me.Page, "txtProj")
    End Sub

    Protected Sub FilterAct_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterAct.Click

        Session("ReturnURL") = ""
        gp_OpenFilterWindow("Activity", Me.Page, "txtActivity")
    End Sub

    Protected Sub FilterExp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles FilterExp.Click

        Session("ReturnURL") = ""
        ' The expense lookup fills the same txtActivity box as the activity lookup.
        gp_OpenFilterWindow("Expense", Me.Page, "txtActivity")
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAttachFiles.Click
        Dim lsScript As String
        Dim lsID As String = txtBillNo.Text


        ' The bill number is URL-encoded for the query string and then JavaScript-string-encoded
        ' so it can sit inside the single-quoted window.open argument.
        lsScript = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(lsID))
        lsScript = lsScript & "&Type=" & FileAttachmentEntryType.VendorBill & "'"
        ' With no bill number yet, no script is registered and the link does nothing.
        If lsID = "" Then

        Else
            ' The fixed type and key mean ClientScriptManager ignores a second registration of
            ' this block in the same request.
            Me.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "MyWin", lsScript & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkDelete.Click
        ' Delegates to the toolbar button's handler with empty sender and event arguments.
        cmdDelete_Click(Nothing, Nothing)
    End Sub


    ''' <summary>
    ''' Returns the next free bill number without braces and passes the braced template back through
    ''' ls_VBInvNumFull and ViewState; the stored setting itself is not written here.
    ''' </summary>
    Public Function ff_getVBNum(Optional ByRef ls_VBInvNumFull As String = "", Optional ByVal ReducebyOne As Boolean = False) As String
        Dim ls_VBInvNum As String
        Dim ls_VBLastInvNum As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "VB_LASTVBNUM", "{1000}", False, "")
        Dim li_Pos, li_Pos2, li_Digits As Integer

        ' A template without a closing brace after its first character is rebuilt by
        ' ff_AddCurlyBrackets.
        If ls_VBLastInvNum.IndexOf("}") > 0 Then
            'OK
        Else
            ls_VBLastInvNum = ff_AddCurlyBrackets(ls_VBLastInvNum, False)
        End If

        ' Each pass steps the braced counter once and keeps the new value in the template, so a
        ' taken number leads on to the next one.
        Do
            li_Pos = -1
            li_Pos2 = -1
            li_Digits = 0
            li_Pos = ls_VBLastInvNum.IndexOf("{")
            If li_Pos >= 0 Then
                li_Pos2 = ls_VBLastInvNum.IndexOf("}", li_Pos)
                If li_Pos2 > 0 And li_Pos2 > li_Pos Then
                    Dim lsPrefixNum, lsNum, lsNextNum, lsPostfixNum As String
                    Dim liNextNum As Integer
                    Dim liNumDigits As Integer

                    lsPrefixNum = ls_VBLastInvNum.Substring(0, li_Pos)
                    ' Example: "INV{0099}-A" gives prefix "INV", number "0099", postfix "-A" and a
                    ' width of 4.
                    lsNum = ls_VBLastInvNum.Substring(li_Pos + 1, li_Pos2 - li_Pos - 1)
                    lsPostfixNum = ls_VBLastInvNum.Substring(li_Pos2 + 1)
                    liNumDigits = lsNum.Length

                    If ReducebyOne Then
                        ' With ReducebyOne each pass steps down instead, so a collision pushes the
                        ' number further down.
                        liNextNum = CInt(lsNum) - 1
                    Else
                        liNextNum = CInt(lsNum) + 1
                    End If
                    lsNextNum = liNextNum.ToString
                    ' Padding keeps the original width: 100 becomes "0100", giving template
                    ' "INV{0100}-A" and bill number "INV0100-A"; a longer result such as 10000 is
                    ' kept whole.
                    If lsNextNum.Length < liNumDigits Then
                        'pad the string
                        lsNextNum = Space(liNumDigits - lsNextNum.Length) & lsNextNum
                        lsNextNum = lsNextNum.Replace(" ", "0")
                    End If

                    ls_VBLastInvNum = lsPrefixNum & "{" & lsNextNum & "}" & lsPostfixNum
                    ls_VBInvNum = lsPrefixNum + lsNextNum + lsPostfixNum
                    Dim BillCount As String

                    BillCount = String.Empty
                    ' Single quotes are doubled before the number is placed inside the SQL
                    ' literal.
                    BillCount = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM VendorBill WHERE BillNumber='" & ls_VBInvNum.ToString.Replace("'", "''") & "';", Session("CnGlobal"))

                    ' An empty or zero count means the number is unused and ends the search; any
                    ' other count sends the loop to the next value.
                    If BillCount = "" OrElse BillCount = "0" Then
                        Exit Do
                    End If

                Else
                    Exit Do
                End If
            Else
                Exit Do
            End If
        Loop
        ' The braced template goes back to the caller and into ViewState, which carries it across
        ' postbacks.
        ls_VBInvNumFull = ls_VBLastInvNum
        ViewState("VBInvNumFull") = ls_VBLastInvNum
        Return ls_VBInvNum

    End Function

    ''' <summary>
    ''' Turns a plain last number into a braced template, using either the leading digits or the
    ''' digits from the first digit onward as the counter. Blank input gives "{1000}", and an
    ''' exception returns Nothing.
    ''' </summary>
    Friend Function ff_AddCurlyBrackets(ByVal pLastInvNum As String, Optional ByVal lbUpdate As Boolean = True)

        Dim lrJL As DataRow
        Try
            'Test, validate and parse LastEstNumber.
            If Trim(pLastInvNum) = "" Then
                Return "{1000}"
            End If

            Dim lsChar As String
            Dim lsPrefix, lsPostfix As String                       'Prefix and postfix of last number
            Dim liLastNumber, liTempPos, liLksTemp As Short

            lsChar = Trim(pLastInvNum)
            ' liLastNumber ends up as the 1-based position of the earliest digit, or stays 9999 if
            ' there is none.
            liLastNumber = 9999                                     'Initialize to absurdly large number
            For liLksTemp = 0 To 9
                liTempPos = CShort(InStr(1, lsChar, CStr(liLksTemp)))
                If liTempPos < liLastNumber And liTempPos <> 0 Then liLastNumber = liTempPos
            Next liLksTemp

            Dim liFirstChar As Short                                'Position of first non-numeric character 
            liFirstChar = 9999
            ' The ASCII codes 33–47, 65–90 and 97–126 cover punctuation, upper-case letters, and
            ' lower-case letters with a few symbols; the earliest of these gives liFirstChar.
            ' Codes 58–64 and 91–96 are not scanned.
            For liLksTemp = 33 To 47
                liTempPos = CShort(InStr(1, lsChar, Chr(liLksTemp)))
                If liTempPos < liFirstChar And liTempPos <> 0 Then
                    liFirstChar = liTempPos
                End If
            Next

            For liLksTemp = 65 To 90
                liTempPos = CShort(InStr(1, lsChar, Chr(liLksTemp)))
                If liTempPos < liFirstChar And liTempPos <> 0 Then
                    liFirstChar = liTempPos
                End If
            Next

            For liLksTemp = 97 To 126
                liTempPos = CShort(InStr(1, lsChar, Chr(liLksTemp)))
                If liTempPos < liFirstChar And liTempPos <> 0 Then
                    liFirstChar = liTempPos
                End If
            Next

            ' With none of the scanned characters present, the input is treated as numeric, and
            ' Val drops leading zeros: "00123" becomes "{123}".
            If liFirstChar = 9999 Then  'All numbers
                pLastInvNum = "{" & Val(pLastInvNum) & "}"
            Else
                Select Case CInt(liLastNumber)
                    ' Example: "123ABC" has its first digit at position 1 and first letter at 4,
                    ' so prefix "123" and postfix "ABC" give "{123}ABC".
                    Case 1                              'If first number, then it's probably the easiest to do.
                        lsPostfix = Microsoft.VisualBasic.Right(lsChar, Len(Trim(pLastInvNum)) - liFirstChar + 1)
                        lsPrefix = Microsoft.VisualBasic.Left(lsChar, liFirstChar - 1)
                        lsPrefix = Val(lsPrefix)
                        pLastInvNum = "{" & lsPrefix & "}" & lsPostfix

                    Case Else
                        ' With no digit at all a "0" is appended and becomes the counter, so "ABC"
                        ' turns into "ABC{0}".
                        If liLastNumber = 9999 Then
                            lsChar = lsChar & "0"
                            pLastInvNum = lsChar
                            liLastNumber = Len(lsChar)
                        End If
                        lsPrefix = Microsoft.VisualBasic.Left(lsChar, liLastNumber - 1)
                        lsPostfix = Microsoft.VisualBasic.Right(lsChar, Len(Trim(pLastInvNum)) - liLastNumber + 1)
                        ' Example: in "INV-0042" the first digit is at 5, giving prefix "INV-" and
                        ' postfix "0042", which Val reduces to 42. The result is "INV-{42}" and
                        ' the padding width is lost. Val also stops at the first non-digit, so
                        ' text after the digits is dropped.
                        lsPostfix = Val(lsPostfix)
                        pLastInvNum = lsPrefix & "{" & lsPostfix & "}"
                End Select
            End If

            pLastInvNum = Trim(pLastInvNum)
            Return pLastInvNum

        Catch ex As Exception
        Finally
            lrJL = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Switches between grid mode ("Hide Edit Panel") and edit mode ("Hide Grid", the default); the
    ''' mode is matched after trimming and upper-casing, and any other value changes nothing.
    ''' </summary>
    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper

            Case "Hide Edit Panel".Trim.ToUpper
                PanelAdEditSFSdetail.Style.Add("display", "none")
                Panel2.Style.Add("display", "block")
                Panel2.Style.Add("top", "255px")

                gridVendorBills.Style.Add("display", "block")
                gridVendorBills.Style.Add("top", "262px")
                cmdSave.Enabled = False
                lnkSave.Enabled = False

                lnkClose.Text = "Close"
                lnkClose.ToolTip = "Close"
                cmdClose.ToolTip = "Close"

                LblDetails.Visible = False
                hrDetails.Style.Add("visibility", "hidden")

                ' In grid mode, delete follows the session's giVB_AllowDelete setting.
                cmdDelete.Enabled = Session("giVB_AllowDelete")
                lnkDelete.Enabled = Session("giVB_AllowDelete")
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/vendor_bills_grid_mode_.htm',false)")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/accounting/vendor_bills_grid_mode_.htm',false)")


            Case "Hide Grid".Trim.ToUpper
                lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/vendor_bills_new_edit_mode.htm',false)")
                cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/vendor_bills_new_edit_mode.htm',false)")
                PanelAdEditSFSdetail.Style.Add("display", "block")
                gridVendorBills.Style.Add("top", "529px")
                gridVendorBills.Style.Add("display", "none")
                Panel2.Style.Add("display", "none")
                Panel2.Style.Add("top", "520px")

                lnkClose.Text = "Return"
                lnkClose.ToolTip = "Back"
                cmdClose.ToolTip = "Back"

                LblDetails.Visible = True
                hrDetails.Style.Add("visibility", "visible")

                ' Save is enabled unless approved bills may not be edited and ApprovalStatusVB is
                ' "2"; in that case the save buttons keep whatever state they already had.
                If Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2" Then
                Else
                    cmdSave.Enabled = True
                    lnkSave.Enabled = True
                End If

                cmdDelete.Enabled = False
                lnkDelete.Enabled = False
        End Select

    End Sub

    ''' <summary>
    ''' Closes the alert, re-enables the panels and grid, then continues with btnDel_Click.
    ''' </summary>
    Protected Sub cmdAlertOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAlertOk.Click

        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        gridVendorBills.Enabled = True

        btnDel_Click(Nothing, Nothing)


    End Sub

    ''' <summary>
    ''' Re-enables the same controls as the OK handler but does not call btnDel_Click.
    ''' </summary>
    Protected Sub cmdAlertCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAlertCancel.Click

        PanelAlert.Visible = False
        pnlBottom.Enabled = True
        Panel1.Enabled = True
        PanelAdEditSFSdetail.Enabled = True
        gridVendorBills.Enabled = True


    End Sub

End Class
End Namespace
