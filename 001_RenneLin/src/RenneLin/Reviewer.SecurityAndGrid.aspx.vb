' Works out what the signed-in user may do in the time-card and expense-log modules and fills the
' reviewer grid based on that. Both security readers start by granting every right in Session.
' Unless the user is SUPERVISOR, they then parse a pipe-delimited string of one-character flags
' from ControlHoursChecker and clear the rights whose flag is 0. fp_PopulateTEReviewerGrid uses
' the resulting TEAllowRead and ELAllowRead values to pick the time query, the expense query or
' both, then binds a page of rows. The image binders must run after DataBind, because they read
' _reviewTable rows and grid items by the same index.
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
    Partial Public Class Reviewer
        Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

#End Region

#Region "Fetch Time Cards User Security"
        ''' <summary>
        ''' Builds the time-card rights in Session, and one cost-rate flag in ViewState, and then
        ''' reads the project-control rights. Every right is granted first. Stored flags can only
        ''' clear a right, with one exception: position 26 sets the hide-cost-rates flag.
        ''' </summary>
        Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
            'set all user security to true. 
            Dim bySettings As Byte()
            ' ReDim to 27 gives 28 entries, indices 0 to 27.
            ReDim bySettings(27)
            ' These grants are the result for anything not cleared below, and the full result for
            ' SUPERVISOR or when gb_SecurityOn is not True.
            Session("giAllowToUseTC") = True
            Session("giTEAllowUpdate") = True
            Session("giTEAllowDelete") = True
            Session("giTEAllowAddNew") = True
            Session("giTERUDNUrTEs") = True

            Session("giAllowToApproveTEs") = True
            Session("giAllowBN_NB") = True
            Session("giTEAllowPrint") = True
            Session("giTEAdjustDateBeyondSystemSettings") = True
            Session("gi_TEAllowBilledEdit") = True
            Session("giTEAllowMemo") = True
            Session("gi_TEShowBill_CostRates") = True
            ' Unlike the other flags, this one lives in ViewState, so it belongs to this page only
            ' and not to the session.
            ViewState("gi_TEHideCostRates") = False
            Session("gi_TEAllowPostedEdit") = True
            Session("gi_TEAllowDescriptionEdit") = True
            Session("gi_TEAllow_RUD_EmpMNGR") = True
            Session("gi_TEAllow_OT") = True
            Session("giTEAccesTopEval") = True
            Session("gi_TEAllowApproveOwnTime") = True

            Session("TEAllowRead") = True

            ' SUPERVISOR leaves here with every grant in place and never reaches the
            ' project-control block, so gi_AllowProjectControl is not touched for that user.
            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then 'with all security
                Exit Sub
            End If

            'set allow to true for all securities in array
            Dim y As Short
            ' The string "1" converts to the byte 1, so any position the stored string does not
            ' reach counts as granted.
            For y = 0 To bySettings.Length - 1
                bySettings(y) = "1"
            Next

            Dim ls_TESecurity As String

            ls_TESecurity = ControlHoursChecker.gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True)

            ' An empty field between pipes becomes 1, which means granted. Replace does not
            ' overlap matches, so one pass turns "|||" into "|1||" and the second pass gives
            ' "|1|1|".
            ls_TESecurity = ls_TESecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Mid from 2 with a length of Length-2 drops both the first and the last character.
            ' For example, "|1|0|1|" becomes "1|0|1".
            If Left(ls_TESecurity, 1) = "|" Then
                ls_TESecurity = Mid(ls_TESecurity, 2, ls_TESecurity.Length - 2)
            End If

            Dim lyChk As Short 'check every other one starting at zero
            ' Only even positions are read, each as one flag character. For "1|0|1", y takes 0, 2
            ' and 4, which gives bySettings(0)=1, bySettings(1)=0 and bySettings(2)=1. Values
            ' longer than one character would shift every later flag.
            For y = 0 To Len(Trim(ls_TESecurity)) - 1 Step 2
                Try
                    ' Setting 1 first means that a character which fails the Byte conversion on
                    ' the next line leaves the position granted. The Catch also swallows the index
                    ' error once lyChk passes 27.
                    bySettings(lyChk) = "1"
                Catch
                End Try

                Try
                    bySettings(lyChk) = ls_TESecurity.Substring(y, 1)
                Catch
                End Try

                lyChk = lyChk + 1
            Next

            ' Stored flags take effect only when gb_SecurityOn is True. The project-control block
            ' below runs either way.
            If Session("gb_SecurityOn") = True Then
                'Assign 1 or 0 as security is on

                If bySettings(0) = 0 Then
                    Session("giAllowToUseTC") = False
                End If

                ' Each check only clears a right. Positions 5, 8, 11, 20, 22 to 25 and 27 are
                ' parsed but not consulted here.
                If bySettings(1) = 0 Then
                    Session("giTEAllowUpdate") = False
                End If

                If bySettings(2) = 0 Then
                    Session("giTEAllowDelete") = False
                End If

                If bySettings(3) = 0 Then
                    Session("giTEAllowAddNew") = False
                End If

                If bySettings(4) = 0 Then
                    Session("giTERUDNUrTEs") = False
                End If

                If bySettings(6) = 0 Then
                    Session("giAllowToApproveTEs") = False
                End If
                If bySettings(7) = 0 Then
                    Session("giAllowBN_NB") = False
                End If

                If bySettings(9) = 0 Then
                    Session("giTEAccesTopEval") = False
                End If

                If bySettings(10) = 0 Then
                    Session("giTEAllowPrint") = False
                End If

                If bySettings(12) = 0 Then
                    Session("giTEAdjustDateBeyondSystemSettings") = False
                End If

                If bySettings(13) = 0 Then
                    Session("gi_TEAllowBilledEdit") = False
                End If

                If bySettings(14) = 0 Then
                    Session("giTEAllowMemo") = False
                End If

                If bySettings(15) = 0 Then
                    Session("gi_TEShowBill_CostRates") = False
                End If

                If bySettings(16) = 0 Then
                    Session("gi_TEAllowPostedEdit") = False
                End If

                If bySettings(17) = 0 Then
                    Session("gi_TEAllowDescriptionEdit") = False
                End If

                If bySettings(18) = 0 Then
                    Session("gi_TEAllow_RUD_EmpMNGR") = False
                End If

                If bySettings(19) = 0 Then
                    Session("gi_TEAllow_OT") = False
                End If

                If bySettings(21) = 0 Then
                    Session("gi_TEAllowApproveOwnTime") = False
                End If

                ' This position works the other way: a 1 hides cost rates, and anything else
                ' leaves them shown.
                If bySettings(26) = 1 Then
                    ViewState("gi_TEHideCostRates") = True
                End If

                'If either the user or activiy setting is OFF for the TE module
                'then turn the display of TS screen off
                If Session("giAllowToUseTC") = False Or Session("MainSecurity_TC") = False Then
                    ' The time screen is readable only when both the user's own right and
                    ' MainSecurity_TC allow it.
                    Session("TEAllowRead") = False
                End If
            End If

            'Read Project COntrols users rights
            Dim bySecProjContrUser(4) As Byte

            ' Five project-control flags, all defaulting to 1.
            For y = 0 To bySecProjContrUser.Length - 1
                bySecProjContrUser(y) = CByte("1")
            Next

            ' The string is cleaned and parsed exactly like the time-card string above.
            ls_TESecurity = ControlHoursChecker.gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True)

            ls_TESecurity = ls_TESecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(ls_TESecurity, 1) = "|" Then
                ls_TESecurity = Mid(ls_TESecurity, 2, ls_TESecurity.Length - 2)
            End If

            ' lyChk still holds the count from the first parse, so it must restart at 0.
            lyChk = 0
            For y = 0 To Len(Trim(ls_TESecurity)) - 1 Step 2
                Try
                    bySecProjContrUser(lyChk) = "1"
                Catch
                End Try

                Try
                    bySecProjContrUser(lyChk) = ls_TESecurity.Substring(y, 1)
                Catch
                End Try

                lyChk = lyChk + 1
            Next

            'Assign 1 or 0 as security is on

            If bySecProjContrUser(0) = 0 Then
                ' A 0 at position 0 or 1 clears gi_AllowProjectControl. Nothing here sets it to
                ' True, so otherwise it keeps whatever value it already had.
                Session("gi_AllowProjectControl") = False
            End If

            If bySecProjContrUser(1) = 0 Then
                Session("gi_AllowProjectControl") = False
            End If

            'End setting up for Read Project Constrol user's rights

        End Sub
#End Region

#Region "Expense Log User Security"
        ''' <summary>
        ''' Fills the expense-log rights in Session, using the same grant-then-clear pattern as the
        ''' time-card reader but with its own position layout.
        ''' </summary>
        Private Function fp_GetExpenseLogUserSecurity(ByVal UID As String) As Boolean
            ' 24 entries, indices 0 to 23.
            Dim bySettings(23) As Byte

            'set all user security to true. 
            Session("giAllowToUseEL") = True
            Session("giELAllowUpdate") = True
            Session("giELAllowDelete") = True
            Session("giELReadAllEmpData") = True
            Session("giELAccesTopEval") = True
            Session("giELAllowPrint") = True
            Session("giELAccesBillCol") = True
            Session("giELAllowRemb") = True
            Session("giELAllowMarkPaid") = True
            Session("giELAllowPost") = True
            Session("giELAllowMemo") = True
            Session("gi_ELAllowBilledEdit") = True
            Session("gi_ELAllowPostedEdit") = True
            Session("giELAllowAddNew") = True
            ' Unlike the others, these two start False. A SUPERVISOR exits below with them still
            ' False.
            Session("giELAllowAdjustDate") = False
            Session("giELPostWhenEmpIsMgr") = False
            Session("gi_ELAllowDescriptionEdit") = True
            Session("gi_ELAllow_RUD_EmpMNGR") = True
            Session("gi_ELAllowApproveOwnTime") = True

            Session("ELAllowRead") = True

            If Session("gs_UserID").ToUpper = "SUPERVISOR" Then 'with all security
                Exit Function
            End If

            'set allow to true for all securities in array
            Dim y As Short
            For y = 0 To bySettings.Length - 1
                bySettings(y) = "1"
            Next

            Dim ls_ELSecurity As String

            ls_ELSecurity = ControlHoursChecker.gf_GetSecuritySettings(10, UID, Session("cnGlobal"), True)

            ls_ELSecurity = ls_ELSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Unlike the time-card parse, no leading pipe is removed here, so even positions are
            ' counted from the first character as returned.
            Dim lyChk As Short 'check every other one starting at zero
            For y = 0 To Len(Trim(ls_ELSecurity)) - 1 Step 2
                Try
                    bySettings(lyChk) = "1"
                Catch ex As Exception
                End Try

                Try
                    bySettings(lyChk) = ls_ELSecurity.Substring(y, 1)
                Catch ex As Exception
                End Try

                lyChk += 1S
            Next

            ' Positions differ from the time-card layout; for example, print is checked at 17 here
            ' instead of 10. Positions 8, 11, 20, 22 and 23 are not consulted.
            If Session("gb_SecurityOn") = True Then
                'Assign 1 or 0 as security is on

                If bySettings(0) = 0 Then
                    Session("giAllowToUseEL") = False
                End If

                If bySettings(1) = 0 Then
                    Session("giELAllowUpdate") = False
                End If

                If bySettings(2) = 0 Then
                    Session("giELAllowDelete") = False
                End If

                If bySettings(3) = 0 Then
                    Session("giELAllowAddNew") = False
                End If

                If bySettings(4) = 0 Then
                    Session("giELReadAllEmpData") = False
                End If

                If bySettings(5) = 0 Then
                    Session("giELPostWhenEmpIsMgr") = False
                End If

                If bySettings(6) = 0 Then
                    Session("giELAllowPost") = False
                End If

                If bySettings(7) = 0 Then
                    Session("giELAccesBillCol") = False
                End If

                If bySettings(9) = 0 Then
                    Session("giELAllowRemb") = False
                End If

                If bySettings(10) = 0 Then
                    Session("giELAllowMarkPaid") = False
                End If

                If bySettings(12) = 0 Then
                    Session("giELAccesTopEval") = False
                End If


                ' This is the only position assigned both ways, because its default is False and a
                ' 1 must turn it on.
                If bySettings(13) = 0 Then
                    Session("giELAllowAdjustDate") = False
                Else
                    Session("giELAllowAdjustDate") = True
                End If

                If bySettings(14) = 0 Then
                    Session("gi_ELAllowBilledEdit") = False
                End If

                If bySettings(15) = 0 Then
                    Session("gi_ELAllowPostedEdit") = False
                End If

                If bySettings(16) = 0 Then
                    Session("giELAllowMemo") = False
                End If

                If bySettings(17) = 0 Then
                    Session("giELAllowPrint") = False
                End If

                If bySettings(18) = 0 Then
                    Session("gi_ELAllowDescriptionEdit") = False
                End If

                If bySettings(19) = 0 Then
                    Session("gi_ELAllow_RUD_EmpMNGR") = False
                End If

                If bySettings(21) = 0 Then
                    Session("gi_ELAllowApproveOwnTime") = False
                End If

                If Session("giAllowToUseEL") = False Or Session("MainSecurity_EL") = False Then
                    ' As with time cards, read access needs both the user's right and
                    ' MainSecurity_EL.
                    Session("ELAllowRead") = False
                End If
            End If
        End Function
#End Region

#Region "Populate TE EL Reviewer Grid"
        ''' <summary>
        ''' Builds the SQL from the read rights and checkbox state, loads one page into
        ''' _reviewTable, sorts it, binds grdReviewer and then decorates each row. The total row
        ''' count is computed only on first load or when lb_AllRows is set; other calls reuse
        ''' Session("VirtualItemCount").
        ''' </summary>
        Public Sub fp_PopulateTEReviewerGrid(Optional ByVal PageNumber As Integer = 0, Optional ByVal lb_AllRows As Boolean = False)
            Dim ls_sql As String = String.Empty
            Try
                If PageNumber = 0 Then
                    grdReviewer.CurrentPageIndex = 0
                Else
                    grdReviewer.CurrentPageIndex = PageNumber
                End If
                ' The page size from ddRows is also passed as the page size to gf_GetDataTable
                ' below, so the grid and the fetch agree.
                grdReviewer.PageSize = CInt(ddRows.SelectedValue)

                ' When both rights are False, the TEAllowRead branch applies, leaving the expense
                ' checkbox enabled.
                If Session("TEAllowRead") = True And Session("ELAllowRead") = True Then
                    Chck_ShowTEntryOnly.Enabled = True
                    Chck_ShowExpenseEntryOnly.Enabled = True
                ElseIf Session("TEAllowRead") = False Then
                    Chck_ShowTEntryOnly.Enabled = False
                    Chck_ShowExpenseEntryOnly.Enabled = True
                ElseIf Session("ELAllowRead") = False Then
                    Chck_ShowTEntryOnly.Enabled = True
                    Chck_ShowExpenseEntryOnly.Enabled = False
                End If

                If Session("TEAllowRead") = True And Session("ELAllowRead") = True Then

                    ' Both checkboxes checked, or neither, gives the UNION ALL of both queries, so
                    ' their column lists must line up.
                    If Chck_ShowTEntryOnly.Checked = True And Chck_ShowExpenseEntryOnly.Checked = False Then
                        ls_sql = ff_getTEQuery()
                    ElseIf Chck_ShowExpenseEntryOnly.Checked = True And Chck_ShowTEntryOnly.Checked = False Then
                        ls_sql = ff_getELQuery()
                    Else
                        ls_sql = ff_getTEQuery() & " UNION ALL " & ff_getELQuery()
                    End If

                ElseIf Session("TEAllowRead") = False Then
                    ' Without time read rights, the expense query is used only while the time-only
                    ' box is unchecked.
                    If Chck_ShowTEntryOnly.Checked = False And Session("ELAllowRead") = True Then
                        ls_sql = ff_getELQuery()
                    End If
                ElseIf Session("ELAllowRead") = False Then
                    If Chck_ShowExpenseEntryOnly.Checked = False Then
                        ls_sql = ff_getTEQuery()
                    End If
                End If

                ' No query means the grid is not rebound and keeps whatever it showed before.
                If ls_sql = String.Empty Then
                    Exit Sub
                End If

                Dim li_TotalRecords As Integer
                ' The full result is fetched here only to count its rows. The count is kept in
                ' Session so later postbacks skip this query.
                If lb_AllRows Or Page.IsPostBack = False Then
                    _reviewTable = Nothing
                    _reviewTable = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_sql)
                    li_TotalRecords = _reviewTable.Rows.Count

                    If Not IsNothing(li_TotalRecords) Or li_TotalRecords < 1 Then
                        Session("VirtualItemCount") = li_TotalRecords
                    Else
                        Session("VirtualItemCount") = 1
                    End If

                    ' The rows actually shown come from this call, which takes the page number,
                    ' the page size and fs_MaxRecords.
                    _reviewTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, False)
                Else
                    _reviewTable = Nothing
                    _reviewTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql, PageNumber, CShort(ddRows.SelectedValue), fs_MaxRecords, False)
                End If

                ' The grid's total for the pager comes from Session, with 1 when nothing is stored
                ' yet.
                grdReviewer.VirtualItemCount = CInt(IIf(Session("VirtualItemCount") Is Nothing, 1, Session("VirtualItemCount")))

                Dim dv As DataView = Nothing
                dv = _reviewTable.DefaultView
                ' Rows sort by dDate newest first unless a sort column has been chosen.
                dv.Sort = "dDate DESC "
                If sortField <> "" Then 'this is if sorting is clicked, dv is sorted by date desc (default)
                    dv.Sort = ""
                    If bToggle = True Then
                        dv.Sort = sortField & " DESC "
                    Else
                        dv.Sort = sortField & " ASC "
                    End If
                    ' bToggle flips on every call made while sortField is set, so the next call
                    ' sorts the same column the other way.
                    bToggle = Not bToggle 'change value of bToggle with each sort column click
                End If

                grdReviewer.DataSource = Nothing
                _reviewTable = Nothing
                ' ToTable copies the rows in sorted order. This keeps _reviewTable row N matching
                ' grid item N, which the image binders rely on.
                _reviewTable = dv.ToTable()
                grdReviewer.DataSource = _reviewTable
                grdReviewer.DataBind()

                'Page load is taking for ever to load the time when the review grid is full 
                'Used to resolve performance issue
                fp_BindSubmitImages()
                ' These binders index _reviewTable and grdReviewer.Items together, so they must
                ' run after DataBind and after the sorted copy above.
                fp_BindTypeImages()
                fp_Bind_VendorBillImage()
                fp_Bind_LinkFileImage()

            Catch ex As Exception
                ' The exception is rethrown unchanged to the caller.
                Throw
            Finally

            End Try
        End Sub
#End Region

#Region "Bind VendorBill Image"
        ''' <summary>
        ''' For each bound row, shows a vendor-bill icon that opens that bill on double-click, or
        ''' hides the icon when the row has no VendorBillID.
        ''' </summary>
        Public Sub fp_Bind_VendorBillImage()
            Dim li_i As Integer
            For li_i = 0 To _reviewTable.Rows.Count - 1
                ' Stops once the grid runs out of items, so a table with more rows than the grid
                ' does not go out of range.
                If grdReviewer.Items.Count = li_i Then
                    Exit For
                End If
                Dim img_Edit As Image
                img_Edit = grdReviewer.Items(li_i).FindControl("imgVendorBill")

                If Not IsDBNull(_reviewTable.Rows(li_i).Item("VendorBillID")) Then
                    If Not img_Edit Is Nothing Then
                        img_Edit.ImageUrl = "~/images/Buttons/VendorBills.png"
                        img_Edit.ToolTip = "Double click to open Vendor Bill screen"
                        ' The new window gets the row's VendorBillID plus the trimmed text of cell
                        ' 3 as teVendorID.
                        img_Edit.Attributes.Add("ondblclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & _reviewTable.Rows(li_i).Item("VendorBillID").ToString() & "&teVendorID=" & grdReviewer.Items(li_i).Cells(3).Text.Trim() & "');Nwnd.focus();")
                        img_Edit.Attributes.Add("onmouseover", "this.style.cursor='hand'")
                    End If
                Else
                    If Not img_Edit Is Nothing Then
                        ' Rows without a vendor bill have their icon hidden.
                        CType(grdReviewer.Items(li_i).FindControl("imgVendorBill"), Image).Visible = False
                    End If
                End If
            Next
        End Sub
#End Region

#Region "Bind Time/Expense Type images"
        ''' <summary>
        ''' Marks time rows with a timer icon and an activity tooltip on cell 4. Every other row
        ''' counts as an expense: its type icon is hidden and cells 4 and 17 get the expense
        ''' tooltip.
        ''' </summary>
        Public Sub fp_BindTypeImages()
            Dim li_i As Integer
            For li_i = 0 To _reviewTable.Rows.Count - 1
                If grdReviewer.Items.Count = li_i Then
                    Exit For
                End If
                Dim img_Edit As Image
                img_Edit = grdReviewer.Items(li_i).FindControl("imgType")
                ' Appending "" turns a DBNull Type into an empty string, so null rows fall into
                ' the expense branch.
                Dim lstype As Object = _reviewTable.Rows(li_i).Item("Type") & ""
                Select Case lstype
                    ' Only an exact "Time" match counts as time; any other value takes Case Else.
                    Case "Time"
                        If Not img_Edit Is Nothing Then
                            img_Edit.ImageUrl = "~/images/Buttons/timer_75x75.png"
                            img_Edit.ToolTip = "Time"
                            ' A non-empty custom label from Session replaces the default
                            ' "Activity" tooltip.
                            If Session("Activity_CustomLabel") & "" <> "" Then
                                grdReviewer.Items(li_i).Cells(4).ToolTip = Session("Activity_CustomLabel") & ""
                            Else
                                grdReviewer.Items(li_i).Cells(4).ToolTip = "Activity"
                            End If
                        End If
                    Case Else
                        If Not img_Edit Is Nothing Then
                            CType(grdReviewer.Items(li_i).FindControl("imgType"), Image).Visible = False
                        End If
                        ' The expense tooltips likewise use EC_CustomLabel when it is set, and
                        ' "Expense" otherwise.
                        If Session("EC_CustomLabel") & "" <> "" Then
                            grdReviewer.Items(li_i).Cells(17).ToolTip = Session("EC_CustomLabel") & ""
                            grdReviewer.Items(li_i).Cells(4).ToolTip = Session("EC_CustomLabel") & ""
                        Else
                            grdReviewer.Items(li_i).Cells(17).ToolTip = "Expense"
                            grdReviewer.Items(li_i).Cells(4).ToolTip = "Expense"
                        End If

                End Select
            Next
        End Sub
#End Region

#Region "Bind Submit Image"
        ''' <summary>
        ''' Sets each row's approval icon and tooltip from ApprovalStatus. Codes 0 to 4 each have
        ''' their own image, and any other value hides the icon.
        ''' </summary>
        Private Sub fp_BindSubmitImages()

            Dim value As String
            ' Maps each status code to the tooltip shown on its icon.
            Dim imageTitles As New Hashtable
            imageTitles.Add("0", "Un Submitted")
            imageTitles.Add("1", "Submitted")
            imageTitles.Add("2", "Approved")
            imageTitles.Add("3", "Rejected")
            imageTitles.Add("4", "Forwarded")
            Dim li_i As Integer
            For li_i = 0 To _reviewTable.Rows.Count - 1
                If grdReviewer.Items.Count = li_i Then
                    Exit For
                End If
                Dim img_Edit As Image
                img_Edit = grdReviewer.Items(li_i).FindControl("imgSubmit")
                ' A null status is shown as code 0, "Un Submitted".
                If IsDBNull(_reviewTable.Rows(li_i).Item("ApprovalStatus")) Then
                    value = "0"
                Else
                    value = _reviewTable.Rows(li_i).Item("ApprovalStatus")
                End If

                Select Case value & ""
                    Case "1", "2", "3", "4", "0"
                        If Not img_Edit Is Nothing Then
                            ' The file name is the code itself. For example, status 2 gives
                            ' "~/images/Buttons/2.png" with the tooltip "Approved".
                            img_Edit.ImageUrl = "~/images/Buttons/" & value & ".png"
                            img_Edit.ToolTip = imageTitles(value)
                        End If
                    Case Else
                        If Not img_Edit Is Nothing Then
                            ' Status values outside 0 to 4 have no image, so the icon is hidden.
                            CType(grdReviewer.Items(li_i).FindControl("imgSubmit"), Image).Visible = False
                        End If
                End Select

            Next
        End Sub
#End Region


    End Class
End Namespace
