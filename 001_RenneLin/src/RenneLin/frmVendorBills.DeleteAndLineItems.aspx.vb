Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    '*****************************************************************
    '   Name:               VendorBills.aspx.vb
    '
    '   Description:        Code behind file for this page.  WebForms code
    '                       AppCode.VendorBills to vendor bills (Purchases)
    '                       journal entries including VB#, Vendor, Address, Memo
    '                       Reference and Acct#.  THis form also allows them
    '                       to add journal entry heads from here
    '*****************************************************************

	#Region " Web Forms Designer Generated Code "

	Protected WithEvents imgJournal As System.Web.UI.WebControls.Image
    Protected WithEvents lnklistProjJournal As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmdPrint As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkPrint As System.Web.UI.WebControls.LinkButton

    Protected WithEvents cmdSubmit As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSubmit As System.Web.UI.WebControls.LinkButton

    Protected WithEvents cmdDelete As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkDelete As System.Web.UI.WebControls.LinkButton

    Protected WithEvents lnkClose As System.Web.UI.WebControls.LinkButton

    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents txtVendorID As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReference As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtBillNo As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents LnkBtnViewVB As System.Web.UI.WebControls.LinkButton
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Prompt panel for received purchase items that have no bill. txtVendorID_TextChanged
    ''' positions it, shows it and disables the other panels.
    ''' </summary>
    Protected WithEvents Panel3 As System.Web.UI.WebControls.Panel
    Protected WithEvents txtrate As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtUnits As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtProj As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtActivity As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtAmount As System.Web.UI.WebControls.TextBox
    Protected WithEvents TxtDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtNewMemo As System.Web.UI.WebControls.TextBox
    Protected WithEvents chkdServiceOrExp As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkXtra As System.Web.UI.WebControls.CheckBox
    Protected WithEvents PanelAdEditSFSdetail As System.Web.UI.WebControls.Panel
    Protected WithEvents LblMsgUnbilledTendEl As Label
    ''' <summary>
    ''' Prompt panel for approved, unbilled time and expense entries. It is shown only when Panel3
    ''' is not visible on the same postback.
    ''' </summary>
    Protected WithEvents PnlUnbilledTes As Panel
    ''' <summary>
    ''' txtVendorID_TextChanged shows Panel3 only when this holds 0. Any other value is written back
    ''' as 1 and the panel stays closed.
    ''' </summary>
    Protected WithEvents hdnCancel As HiddenField
    ''' <summary>
    ''' Plays the same role as hdnCancel, but for PnlUnbilledTes.
    ''' </summary>
    Protected WithEvents hdnCancel2 As HiddenField
    Protected WithEvents lblAlertTextDesc As Label
    ''' <summary>
    ''' Delete confirmation panel. gridVendorBills_SelectedIndexChanged opens it for the "Delete"
    ''' action, and cmdAlertOk_Click or cmdAlertCancel_Click close it and re-enable the page.
    ''' </summary>
    Protected WithEvents PanelAlert As Panel
    Protected WithEvents LblDetails As Label
    Protected WithEvents hrDetails As System.Web.UI.HtmlControls.HtmlGenericControl
#End Region

    ''' <summary>
    ''' Copies the selected grid row into the line-item editor. Cells 3 to 9 hold project, activity,
    ''' description, units, rate, amount and memo. Cells 10 and 11 hold the line and bill GUIDs,
    ''' which go to Session for fp_deleteLineItem and btnAdd_Click. Buttons are then enabled from
    ''' the session rights. Last, ViewState("action") chooses between the delete prompt and the edit
    ''' view.
    ''' </summary>
    Protected Sub gridVendorBills_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridVendorBills.SelectedIndexChanged
        '   non-service items should be able to select Customer Billed

        txtProj.Text = gridVendorBills.SelectedItem.Cells(3).Text
        txtActivity.Text = gridVendorBills.SelectedItem.Cells(4).Text

        ' chkXtra is enabled in both branches, so only the service checkbox depends on the row.
        If CType(gridVendorBills.SelectedItem.FindControl("chkService"), CheckBox).Checked = True Then
            chkdServiceOrExp.Checked = True
            chkXtra.Enabled = True
        Else
            chkXtra.Enabled = True
            chkdServiceOrExp.Checked = False
        End If

        ' An empty grid cell renders as "&nbsp;". It is stripped here and mapped to "" for the
        ' memo. Units, rate and amount are copied exactly as rendered.
        TxtDescription.Text = gridVendorBills.SelectedItem.Cells(5).Text.Replace("&nbsp;", "")
        txtUnits.Text = gridVendorBills.SelectedItem.Cells(6).Text
        txtrate.Text = gridVendorBills.SelectedItem.Cells(7).Text
        txtAmount.Text = gridVendorBills.SelectedItem.Cells(8).Text
        txtNewMemo.Text = IIf(gridVendorBills.SelectedItem.Cells(9).Text = "&nbsp;", "", gridVendorBills.SelectedItem.Cells(9).Text)


        ' The Boolean Checked is compared with the strings "True" and "False" after conversion, so
        ' the two branches cover both states.
        If (CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkXtrag"), CheckBox).Checked = "True") Then
            chkXtra.Checked = True
        ElseIf (CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkXtrag"), CheckBox).Checked = "False") Then
            chkXtra.Checked = False
        End If

        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")

        cmdSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")

        ' fp_deleteLineItem builds its delete from this key. A Nothing value there means no line
        ' is selected.
        Session("ls_GridGuid") = gridVendorBills.SelectedItem.Cells(10).Text
        Session("ls_GridVBGuid") = gridVendorBills.SelectedItem.Cells(11).Text

        lnkPrint.Enabled = Session("giVB_AllowPrint")
        cmdPrint.Enabled = Session("giVB_AllowPrint")

        lnklistProjJournal.Enabled = True

        imgJournal.Enabled = True


        ' Make sure we only allow journal entries while you are in edit mode
        lnklistProjJournal.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" + gridVendorBills.SelectedItem.Cells(3).Text + "&jLinkID=" + System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(txtBillNo.Text.Trim)) + "&JType=9','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=940,height=540,scrollbars=0,resizable=0');Nwnd.focus();")


        ' Both journal triggers open the same window with JType=9. The bill number is URL-encoded,
        ' then escaped for the single-quoted script. The project ID is inserted as the text of
        ' cell 3.
        imgJournal.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../Project/ProjectJournal.aspx?jProjectID=" + gridVendorBills.SelectedItem.Cells(3).Text + "&jLinkID=" + System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(txtBillNo.Text.Trim)) + "&JType=9','ProjectJournal','status=0,top=200,left=50,toolbar=0,width=940,height=540,scrollbars=0,resizable=0');Nwnd.focus();")
        ' The update right overrides the True values set just above.
        If Session("giVB_AllowUpdate") = False Then
            lnklistProjJournal.Enabled = False
            imgJournal.Enabled = False
        Else
            lnklistProjJournal.Enabled = True
            imgJournal.Enabled = True
        End If
        '   avoid service line item to delete if not already billed line item
        If (CType(gridVendorBills.SelectedItem.Cells(12).FindControl("chkService"), CheckBox).Checked = "True") Then
            ' Cell 12 holds the service checkbox. Its state is kept in Session("fs_isService"),
            ' which btnAdd_Click resets to an empty string.
            Session("fs_isService") = True
        ElseIf (CType(gridVendorBills.SelectedItem.Cells(12).FindControl("chkService"), CheckBox).Checked = "False") Then
            Session("fs_isService") = False
        End If

        ' The row's delete button asks for browser confirmation. Returning false from confirm
        ' cancels the postback.
        CType(gridVendorBills.SelectedItem.FindControl("btnDel"), ImageButton).Enabled = True
        CType(gridVendorBills.SelectedItem.FindControl("btnDel"), ImageButton).OnClientClick = "return confirm('Are you sure you want to delete the existing Vendor Bill Time or Expense data linked to this bill ');"

        ' An approved bill ("2") opened without the edit-approved right gets a disabled journal
        ' link. Both onClick handlers are removed, so neither trigger opens the journal window.
        If (Session("giVB_AllowEditApproved") = False) And (Session("ApprovalStatusVB") = "2") Then
            lnklistProjJournal.Enabled = False
            lnklistProjJournal.Attributes.Remove("onClick")
            imgJournal.Attributes.Remove("onClick")
        End If

        ' chkBillable is read from cell 13, the same cell as chkXtrag.
        If (CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkBillable"), CheckBox).Checked = "True") Then
            chkBillable.Checked = True
        ElseIf (CType(gridVendorBills.SelectedItem.Cells(13).FindControl("chkBillable"), CheckBox).Checked = "False") Then
            chkBillable.Checked = False
        End If

        ' The panels and grid stay disabled until one of the alert buttons re-enables them. OK
        ' then runs btnDel_Click.
        If Me.ViewState("action") = "Delete" Then
            lblAlertTextDesc.Text = "Are you sure you want to delete "
            lblAlertTextDesc.Text &= "the existing Vendor Bill Time or "
            lblAlertTextDesc.Text &= "Expense data linked to this bill."
            PanelAlert.Visible = True
            Panel1.Enabled = False
            pnlBottom.Enabled = False
            gridVendorBills.Enabled = False
        End If

        ' Switches to the edit view. HideControls already sets the "Return" caption; this line
        ' sets it again.
        If Me.ViewState("action") = "Select" Then
            HideControls("Hide Grid")
            lnkClose.Text = "Return"
        End If
    End Sub

    ''' <summary>
    ''' Disables the btnDel2 button in each row that the grid currently holds. Each row must contain
    ''' a control with that ID, because setting Enabled on a Nothing result throws.
    ''' </summary>
    Private Sub fp_DisableDeleteImages()
        '***************************************************************************
        '*     Name:           fp_DisableDeleteImages
        '*     Description:    Scroll through invoices until you find the buttons and
        '*                      nav buttons, if find the delete button disable it
        '*     Date Modified:  03/17/04
        '***************************************************************************
        Dim ls_ERRString As String = ""

        For i As Integer = 0 To gridVendorBills.Items.Count - 1
            CType(gridVendorBills.Items(i).FindControl("btnDel2"), ImageButton).Enabled = False

        Next

    End Sub

#Region " Delete Record "
    ''' <summary>
    ''' Checks the bill date first, then calls fp_DeleteVb, logs the delete and clears the form. It
    ''' then reloads the list of bill numbers into Session("VendorBillsID") and calls
    ''' LnkBtnViewVB_Click with a caption chosen by whether any bills remain. lnkDelete_Click calls
    ''' this with Nothing arguments, so neither argument is used.
    ''' </summary>
    Protected Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        '**************************************************************************
        '*  Name        :   cmdDelete_Click
        '*  Parameters  :   sender - Command button Object, e - event arguments
        '*
        '*  Description :   Delete the vendor bill and its line items from the DB
        '*
        '*  Return      :   None
        '*
        '*  Created     :   8/8/04
        '**************************************************************************

        If (CDate(Session("ls_VBdate")) <= Session("gs_ClosingDate")) Then
            ' A bill dated on the closing date itself also counts as locked, because the test is
            ' <=.
            Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                                "Alert Message", "<script language=Javascript> alert('Vendor Bill with date prior to the closing date cannot be deleted..'); </script>")
        Else
            ' fp_DeleteVb registers its own alert on failure, so this only stops.
            If Not fp_DeleteVb() Then Exit Sub
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "Delete", txtBillNo.Text)
            fp_ClearControls()
            txtBillNo.Text = ""
            Dim _sSQL As String = ""
            Dim dtBillNumbers As DataTable = Nothing


            Try
                ' Both providers get the same SELECT text.
                Select Case UCase(Session("gs_DataProvider"))
                    Case "SQL"
                        _sSQL = "SELECT BillNumber  as ID"
                    Case Else
                        _sSQL = "SELECT BillNumber as ID"
                End Select
                _sSQL = _sSQL & " FROM VendorBill  "
                _sSQL = _sSQL & " ORDER BY BillNumber;"
                dtBillNumbers = gf_GetDataTable(Session("cnGlobal"), _sSQL, 1, 10, 1000, True)
                Session("VendorBillsID") = dtBillNumbers
            Catch ex As Exception

            End Try
            ' The caption is set before LnkBtnViewVB_Click runs. That handler then sees "View
            ' Previous Bills" when bills remain and "Create New Bill" when none do.
            If dtBillNumbers.Rows.Count > 0 Then
                LnkBtnViewVB.Text = "View Previous Bills"
                LnkBtnViewVB_Click(Nothing, Nothing)
            Else
                LnkBtnViewVB.Text = "Create New Bill"
                LnkBtnViewVB_Click(Nothing, Nothing)
            End If
        End If

    End Sub

    ''' <summary>Deletes the vendor bill and its lines; returns True once they are deleted.</summary>
    Protected Function fp_DeleteVb() As Boolean
        ' Becomes True only after all three DELETE statements have run. An exception before that
        ' point returns False.
        Dim lb_Deleted As Boolean = False
        Try

            Dim ls_SQL As String 'SQL statement for command object
            Dim _linkCount As Integer

            'We can delete if none of its line items are date locked out
            Dim _billID As String = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & _
                                                txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))


            ls_SQL = "SELECT COUNT(*) FROM TimeExpense "
            ls_SQL = ls_SQL & "WHERE VendorBillID = "

            ' The GUID literal depends on the provider. For an ID X, the "SQL" provider gets '{X}'
            ' and any other provider gets {guid {X}}.
            If Session("gs_DataProvider") = "SQL" Then
                ls_SQL = ls_SQL & "'{" & _billID & "}' "
            Else
                ls_SQL = ls_SQL & "{guid {" & _billID & "}} "
            End If

            ' Only TimeExpense rows with a TransactionID count as billed.
            ls_SQL = ls_SQL & "AND (TransactionID IS NOT NULL);"


            Dim _linesBilled As String = gf_ExecuteQueryScalar(ls_SQL, Session("CnGlobal"))


            ' An empty or "0" count allows the delete. The SUPERVISOR account skips this check
            ' entirely. The "\n" in msg becomes a line break in the browser alert.
            If _linesBilled.Trim() <> "" AndAlso _linesBilled <> "0" AndAlso Session("gs_UserID") <> "SUPERVISOR" Then
                Dim msg As String = "You can not delete this  Bill because some of the items on \n"
                msg = msg & "this bill have already been billed."

                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), _
                        "Alert Message", "<script language=Javascript> alert('" & msg & "'); </script>")

                Return False
            End If


            ' Line rows go first and the header goes last. If a statement fails partway, the
            ' VendorBill row remains and the delete can be run again.
            If Session("gs_DataProvider") = "SQL" Then

                ls_SQL = "DELETE FROM TimeEntry "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "

                ls_SQL = ls_SQL & "'{" & _billID & "}' "
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)


                ls_SQL = "DELETE FROM ExpenseLog "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "

                ls_SQL = ls_SQL & "'{" & _billID & "}' "
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)


                ls_SQL = "DELETE FROM VendorBill "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "

                ls_SQL = ls_SQL & "'{" & _billID & "}' "
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

            Else

                ls_SQL = "DELETE FROM TimeEntry "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "

                ls_SQL = ls_SQL & "{guid {" & _billID & "}} "
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)


                ls_SQL = "DELETE FROM ExpenseLog "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "

                ls_SQL = ls_SQL & "{guid {" & _billID & "}} "
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)


                ls_SQL = "DELETE FROM VendorBill "
                ls_SQL = ls_SQL & "WHERE VendorBillID = "

                ls_SQL = ls_SQL & "{guid {" & _billID & "}} "
                gf_ExecuteQuery(Session("cnGlobal"), ls_SQL)

            End If

            lb_Deleted = True
            ' The deleted bill number is kept so that attached files can still be counted after
            ' txtBillNo is cleared by the caller.
            Me.ViewState("VBNumberDeletd") = txtBillNo.Text

            gf_GetLinkFilesCount(FileAttachmentEntryType.VendorBill, Me.ViewState("VBNumberDeletd"), _linkCount)

            If _linkCount > 0 Then
                ' "\" & "n" builds a literal \n, which becomes a line break inside the script.
                JS.Confirm("There are one or more files linked." & "\" & "nThe links to the file(s) will be removed. ", "hid_f")
            End If

        Catch ex As Exception
            ' A failure after the rows are deleted, such as in the link count, shows no alert, and
            ' True is still returned.
            If Not lb_Deleted Then
                Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                        "Alert Message", "<script language=Javascript> alert('The Vendor Bill could not be deleted.'); </script>")
            End If
        End Try
        Return lb_Deleted
    End Function

#End Region

#Region " Line item add/edit/delete "

#Region " Delete Button "
    ''' <summary>
    ''' cmdAlertOk_Click calls this with Nothing arguments. Permission is checked here before any
    ''' row is touched.
    ''' </summary>
    Protected Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        If Session("giVB_AllowDelete") = True Then
            fp_deleteLineItem()
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), _
                        "Alert Message", "<script language=Javascript> alert('You do not have permission to delete items, please contact your Administrator'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' When the grid holds a single item, the whole bill is deleted through fp_DeleteVb. Otherwise
    ''' the selected line is checked for its date and billed status, then deleted from TimeEntry or
    ''' ExpenseLog by the GUID in Session("ls_GridGuid"). The grid is then refilled at the same page
    ''' index. Errors become a "could not be deleted" alert.
    ''' </summary>
    Protected Sub fp_deleteLineItem()
        '***************************************************************************
        '*  Name        :   fp_deleteLineItem
        '*  Description :   Delete a record from the Grid and DB
        '*  Parameters  :   None
        '*
        '*  Return      :   None
        '***************************************************************************

        Try
            If Session("ls_GridGuid") Is Nothing Then Exit Sub 'This user chose not to delete, do nothing.
            Dim ls_SQL As String = ""                           'Sql Statement for command object
            Dim _sTemp As String

            'If This is the only line item, delete the whole bill header.
            If gridVendorBills.Items.Count = 1 Then
                ' Items.Count is the number of rows the grid currently holds. Deleting the last of
                ' them removes the header too, so the bill date is checked first.
                If CDate(Session("ls_VbDate")) <= Session("gs_ClosingDate") Then
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                                        "Alert Message", "<script language=Javascript> alert('Vendor Bill with date prior to the closing date cannot be deleted..'); </script>")
                    Exit Sub
                End If

                If Not fp_DeleteVb() Then Exit Sub


                ' The bill was just deleted, so this lookup runs for a bill number whose row is
                ' gone, and fp_fillGrid gets that result.
                _sTemp = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & _
                            txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))

                fp_fillGrid(_sTemp, gridVendorBills.CurrentPageIndex)
                fp_ClearLineItem()
                txtBillNo.Text = ""
                txtVendorID.Text = ""
                txtMemo.Text = ""
                txtReference.Text = ""
            Else

                'we can't delete transactions which are locked

                If CDate(gridVendorBills.SelectedItem.Cells(17).Text.Trim()) <= Session("gs_ClosingDate") Then
                    ' Cell 17 holds the line date. A line dated on the closing day is also
                    ' blocked.
                    Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                                        "Alert Message", "<script language=Javascript> alert('Line item with date prior to the closing date cannot be deleted..'); </script>")
                    Exit Sub

                End If

                ' For users other than SUPERVISOR, a status of "P" or "L" in cell 18 blocks the
                ' delete. For example, "L" stops it and "N" lets it through. An exception while
                ' reading the cell is swallowed and the delete goes on.
                Try
                    Dim flgChk As Boolean = False
                    If Session("gs_UserID") <> "SUPERVISOR" Then
                        '   we can not delete billed line items. 
                        If gridVendorBills.SelectedItem.Cells(18).Text.Trim() <> "" AndAlso (gridVendorBills.SelectedItem.Cells(18).Text.Trim() = "P" Or gridVendorBills.SelectedItem.Cells(18).Text.Trim() = "L") Then
                            flgChk = True
                        End If
                        If flgChk Then
                            Dim msg As String = "You cannot delete billed Line Item,Please! contact administrator."

                            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), _
                                    "Alert Message", "<script language=Javascript> alert('" & msg & "'); </script>")

                            Exit Sub
                        End If
                    End If
                Catch ex As Exception

                End Try

                Dim _sGridGuid As String
                ' For a GUID X, the JET provider gets "{X}" and other providers get the bare text.
                If Session("gs_DataProvider") = "JET" Then
                    _sGridGuid = "{" & Session("ls_GridGuid").ToString & "}"
                Else
                    _sGridGuid = Session("ls_GridGuid").ToString
                End If

                ' The service checkbox was loaded from the selected row. Checked means a TimeEntry
                ' row keyed by TEID; unchecked means an ExpenseLog row keyed by ELID. The two
                ' branches cover both states, so ls_SQL is always set.
                If chkdServiceOrExp.Checked Then
                    '   If this is Service or time entry,  delete the timeentry record.

                    ls_SQL = "Delete from TimeEntry where TEID=?"
                ElseIf chkdServiceOrExp.Checked = False Then
                    '   If this is Expense,  delete the ExpenseLog record.

                    ls_SQL = "Delete from ExpenseLog where ELID=?"

                End If

                Dim delComm As New OleDbCommand(ls_SQL, Session("CnGlobal"))
                ' OLE DB binds "?" placeholders by position, so the parameter name has no effect.
                delComm.Parameters.AddWithValue("?", _sGridGuid)
                delComm.ExecuteNonQuery()


                ' Looks up the bill ID again so the grid reloads the remaining lines on the same
                ' page.
                _sTemp = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & _
                            txtBillNo.Text.Replace("'", "''") & "';", Session("cnGlobal"))

                fp_fillGrid(_sTemp, gridVendorBills.CurrentPageIndex)
                fp_ClearLineItem()

                WriteToEventLogFile(Session("gs_UserID").ToString(), "Vendor Bills", "Delete", txtBillNo.Text)
            End If
        Catch ex As Exception
            '   tell the user the line item was not deleted
            Page.ClientScript.RegisterStartupScript(GetType(frmVendorBills), _
                    "Alert Message", "<script language=Javascript> alert('The line item could not be deleted.'); </script>")
        End Try
    End Sub
#End Region

#Region " Add Button "
    ''' <summary>
    ''' Resets the selected line state in Session, clears the editor and switches to the edit view
    ''' for a new line item.
    ''' </summary>
    Protected Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
        Session("fs_isService") = ""
        txtProj.Focus()
        '   clear line item input fields
        fp_ClearLineItem()
        Session("ls_GridVBGuid") = ""

        HideControls("Hide Grid")


    End Sub
#End Region

#Region " Print Button "

    ''' <summary>
    ''' Session("BillNumber") carries the bill to the report. It holds the trimmed bill number
    ''' unless the link reads "View Previous Bills", in which case it is empty.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        If LnkBtnViewVB.Text <> "View Previous Bills" Then
            Session("BillNumber") = txtBillNo.Text.Trim
        Else
            Session("BillNumber") = ""
        End If
        gp_OpenReport("VendorBills", Session, Page, True, False)
    End Sub
#End Region


    Protected Sub fp_ClearLineItem()
        '***************************************************************************
        '*  Name        :   fp_ClearLineItem
        '*  Description :   Clear the line item input fields.
        '*                  To add, follow the pattern already present
        '*
        '*   Date       :   03/04/04
        '***************************************************************************

        txtProj.Text = ""
        txtActivity.Text = ""

        TxtDescription.Text = ""
        ' Units resets to "1", not to an empty string, unlike the other fields.
        txtUnits.Text = "1"
        txtrate.Text = ""
        txtAmount.Text = ""
        txtNewMemo.Text = ""
        chkdServiceOrExp.Checked = False
        chkXtra.Checked = False
        chkBillable.Checked = False


    End Sub
#End Region


    Protected Sub txtVendorID_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtVendorID.Load
    End Sub
    ''' <summary>
    ''' Clears ApprovalStatusVB, so the approved-bill check in HideControls no longer blocks Save.
    ''' It then checks for received purchase items without a bill and shows Panel3 if any exist.
    ''' Only when Panel3 stays hidden does it run ff_unbilledTE and show PnlUnbilledTes. The edit
    ''' panel is shown at the end either way.
    ''' </summary>
    Protected Sub txtVendorID_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtVendorID.TextChanged
        '**************************************************************************
        '*  Name        :   txtVendorID_TextChanged
        '*  Parameters  :   sender - text box object
        '*                      e - event arguments
        '*
        '*  Description :   This event fires when the vendor ID changes.  It checks
        '*                  for items received without a bill and for approved,
        '*                  unbilled time and expense entries of the vendor.
        '************************************************************************** 
        Session("ApprovalStatusVB") = ""
        ' Without the add-new right the handler stops here, after the approval status has already
        ' been cleared.
        If Session("giVB_AllowAddNew") = False Then Exit Sub

        If fp_ItemReceivedWithoutBill(txtVendorID.Text) Then
            If hdnCancel.Value = 0 Then
                Panel3.Style.Add("top", "170px")
                Panel3.Style.Add("left", "246px")
                Panel3.Visible = True
                Panel1.Enabled = False
                PanelAdEditSFSdetail.Enabled = False
                pnlBottom.Enabled = False
                PnlUnbilledTes.Visible = False
            Else
                hdnCancel.Value = 1
            End If
        Else
            txtBillNo.Focus()
        End If
        ' When Panel3 is visible, the unbilled-entries check is not run on this postback, so at
        ' most one prompt opens.
        If Not Panel3.Visible Then
            If ff_unbilledTE(txtVendorID.Text) Then
                Dim _msg As String = ""
                ' The wording comes from the custom labels held in Session.
                _msg = "There are approved and unbilled " & Session("TECustomLabel") & " and " & Session("ELCustomLabel") & " Entries for this " & Session("VNDRCustonLabel") & ""
                _msg = _msg + " Would you like to review and include them?"
                LblMsgUnbilledTendEl.Text = _msg
                If hdnCancel2.Value = 0 Then
                    PnlUnbilledTes.Style.Add("top", "170px")
                    PnlUnbilledTes.Style.Add("left", "270px")
                    PnlUnbilledTes.Visible = True
                    Panel1.Enabled = False
                    PanelAdEditSFSdetail.Enabled = False
                    pnlBottom.Enabled = False
                    Panel3.Visible = False
                Else
                    hdnCancel2.Value = 1
                End If
            Else
                txtBillNo.Focus()
            End If
        End If
        ' The edit panel and details header are shown whichever prompt opened.
        PanelAdEditSFSdetail.Style.Add("display", "block")
        LblDetails.Visible = True
        hrDetails.Style.Add("visibility", "visible")
    End Sub

    ''' <summary>
    ''' Returns True when the vendor has posted time or expense entries that are on no vendor bill
    ''' and whose status is null, '' or 'N'. Before counting, it changes those entries' 'L' status
    ''' to 'N', so the data changes on every call. If an exception occurs, it returns False.
    ''' </summary>
    Private Function ff_unbilledTE(ByVal _vendorID As String) As Boolean
        Try
            ' The two UPDATE statements read the vendor ID from txtVendorID, while the count uses
            ' the argument. The only caller passes txtVendorID.Text, so the two match.
            Dim str As String = "UPDATE TimeEntry SET TEBillStatus = 'N' WHERE "
            str &= "TimeEntry.EmployeeID='" & txtVendorID.Text.Replace("'", "''") & "' AND (TimeEntry.TEBillStatus='L') "
            str &= "AND TimeEntry.TEPosted<>0 AND TimeEntry.VendorBillID is null"
            gf_ExecuteQuery(Session("cnGlobal"), str)
            str = "UPDATE ExpenseLog SET ELBilled = 'N' WHERE "
            str &= "ExpenseLog.EmployeeID ='" & txtVendorID.Text.Replace("'", "''") & "' "
            str &= " AND (ExpenseLog.ELBilled='L')"
            str &= " AND ExpenseLog.ELPosted<>0 "
            str &= " AND ExpenseLog.VendorBillID is null ;"
            gf_ExecuteQuery(Session("cnGlobal"), str)
            ' UNION ALL keeps every row from both tables. For example, 2 expense rows and 3 time
            ' rows count as 5, which returns True.
            str = "SELECT COUNT(*) FROM  (SELECT ExpenseLog.ELID as gID "
            str &= "FROM ExpenseLog "
            str &= "WHERE ExpenseLog.EmployeeID ='" & _vendorID.Replace("'", "''") & "' AND (ExpenseLog.ELBilled is null OR ExpenseLog.ELBilled='' OR ExpenseLog.ELBilled='N') AND ExpenseLog.ELPosted<>0 AND ExpenseLog.VendorBillID is null "
            str &= "UNION ALL "
            str &= "SELECT TimeEntry.TEID as gID FROM  "
            str &= "TimeEntry "
            str &= "WHERE TimeEntry.EmployeeID ='" & _vendorID.Replace("'", "''") & "' AND (TimeEntry.TEBillStatus is null OR TimeEntry.TEBillStatus='' OR TimeEntry.TEBillStatus='N') AND TimeEntry.TEPosted<>0  AND TimeEntry.VendorBillID is null)  as temp"
            Dim dbComm As New OleDbCommand(str, Session("cnGlobal"))
            Dim _count As Object = dbComm.ExecuteScalar
            If _count = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Counts the vendor's purchase orders that have a detail line with received units summing
    ''' above zero in a receipt group with no VendorBillID. Receipts are grouped by detail and bill,
    ''' so a line with 5 billed units and 3 unbilled units still counts through its 3-unit group. If
    ''' an exception occurs, it returns False.
    ''' </summary>
    Private Function fp_ItemReceivedWithoutBill(ByVal _vendorID As String) As Boolean
        Try

            Dim str As String = ""
            str = "SELECT Count(*) FROM PurchaseOrder WHERE  " _
                       & "PurchaseOrder.POID in " _
                       & "(Select PurchaseOrderDetail.POID from PurchaseOrderDetail LEFT JOIN  " _
                       & " (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID,VendorBillID  FROM PurchaseOrderReceived GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable" _
                       & " ON   PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID" _
                       & " WHERE ( (myPurchaseOrderReceivedTable.RecievedUnits>0)  AND (myPurchaseOrderReceivedTable.VendorBillID  is   null))) and PurchaseOrder.VendorID='" & _vendorID.Replace("'", "''") & "';"


            Dim dbComm As New OleDbCommand(str, Session("cnGlobal"))
            Dim _count As Object = dbComm.ExecuteScalar
            ' The count is of purchase orders, not detail lines, so any order with at least one
            ' matching line gives True.
            If _count = 0 Then
                Return False
            Else
                Return True
            End If


        Catch ex As Exception

        End Try


    End Function
End Class
End Namespace
