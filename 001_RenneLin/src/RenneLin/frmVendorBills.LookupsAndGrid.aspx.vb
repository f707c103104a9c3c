' Lookup and grid helpers for the vendor bill page. Scalar queries on the session connection
' Session("cnGlobal") return reimbursement status, project tax exemption, expense type and markup
' or other fields. A routine moves the page from new-bill entry back to browsing saved bills.
' Loading a bill follows one path: a bill number in txtBillNo goes to fp_VBDetails, which fills
' the header and locks or unlocks editing by approval status. Its VendorBillID is then looked up
' by BillNumber and passed to fp_fillGrid. Session keys carry state between postbacks: the
' connection, the giVB_Allow* permission flags, the VendorBillsID autocomplete table, CurrentVbID
' and ApprovalStatusVB.
Imports System.Web
Imports System.Web.SessionState
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.OleDb
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState
    ''' <summary>
    ''' Builds a string of field names by appending to an empty string. For example, a tax-exempt
    ''' project with bFSExists True and a changed project gives "ExemptTaxReimbChrgAmnt". The same
    ''' case with nothing changed gives "ExemptTax". A non-exempt project with bFSExists False and
    ''' the same activity gives "".
    ''' </summary>
    Private Function fp_CheckAllowUpdateTheseFileds(ByVal bFSExists As Boolean, ByVal pProjectID As String, ByVal pItemExpACTID As String, ByVal pgridProjectID As String, ByVal pgridItemExpACTID As String, ByVal pbProjExemptTax As Boolean) As String
        Dim sFilter As String = ""
        If pbProjExemptTax = True Then ' Project is tax exempted
            sFilter = "ExemptTax"
        End If

        ' When bFSExists is True, a change in either the project or the activity makes
        ' ReimbChrgAmnt updatable.
        If bFSExists = True And (pProjectID <> pgridProjectID Or pItemExpACTID <> pgridItemExpACTID) Then
            sFilter &= "ReimbChrgAmnt"

        ElseIf bFSExists = True And pItemExpACTID = pgridItemExpACTID And pItemExpACTID = pgridItemExpACTID Then
            ' Nothing is appended here, so only the ExemptTax part, if any, remains.
            sFilter &= ""

        ElseIf bFSExists = False And pItemExpACTID <> pgridItemExpACTID Then
            ' When bFSExists is False, only an activity change appends ReimbChrgAmnt. A project
            ' change on its own adds nothing.
            sFilter &= "ReimbChrgAmnt"

        End If

        fp_CheckAllowUpdateTheseFileds = sFilter

    End Function

    ''' <summary>
    ''' The column, table and key names are put into the SQL as given, and only the key value has
    ''' its quotes doubled. If nothing throws, any result other than "0" is replaced by -1, which
    ''' the String return turns into "-1". Callers therefore see either "0" or "-1". If something
    ''' throws, the empty catch leaves the default Nothing.
    ''' </summary>
    Private Function fp_getReimbStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim sSql As String = ""
            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            fp_getReimbStatus = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            If fp_getReimbStatus <> "0" Then fp_getReimbStatus = -1
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Reads Project.NoTax through CDbl. Zero means the project is not exempt, and any other number
    ''' means it is exempt. If the query or the conversion throws, the function returns the Boolean
    ''' default, False.
    ''' </summary>
    Function ff_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean

        Try

            Dim strSQL As String
            strSQL = "SELECT NoTax FROM Project WHERE ProjectID='" & Replace(strProjectID.Trim, "'", "''") & "';"

            If CDbl(gf_ExecuteQueryScalar(strSQL, Session("cnGlobal"))) = 0 Then
                ff_IsProjectTaxExempted = False
            Else
                ff_IsProjectTaxExempted = True
            End If
        Catch ex As Exception
        End Try
    End Function

    Private Function fp_getExpenseType(ByVal expID As String) As String
        Dim ssql As String
        ssql = "select expType from expense where ExpID='" & Replace(expID, "'", "''") & "';"
        Dim sresult As Object = gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))
        ' sresult is an Object, so this comparison is late-bound, and a result equal to an empty
        ' string returns the Integer 0. The String return type turns that into "0".
        If sresult = String.Empty Then
            Return 0
        Else
            Return sresult
        End If
    End Function

    ''' <summary>
    ''' Text fields whose column name contains "Other" are returned exactly as read, which may be
    ''' Nothing or blank. Any other field that is Nothing or blank is turned into "0", so callers
    ''' get a value they can treat as a number.
    ''' </summary>
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim sSql As String = ""
            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            fp_getELMarkup = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            If returnField.Contains("Other") Then
                Exit Function
            End If
            ' The Nothing check must come before the Trim call, because Trim on Nothing would
            ' throw. The empty catch would then leave the return value unset.
            If fp_getELMarkup Is Nothing Then fp_getELMarkup = 0
            If fp_getELMarkup.Trim = "" Then fp_getELMarkup = 0
        Catch ex As Exception

        End Try
    End Function

    ''' <summary>
    ''' Same lookup and defaulting rules as fp_getELMarkup: columns containing "Other" are returned
    ''' raw, and any other Nothing or blank result becomes "0".
    ''' </summary>
    Private Function fp_getOtherFields(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Try
            Dim sSql As String = ""
            sSql = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            fp_getOtherFields = gf_ExecuteQueryScalar(sSql, Session("cnGlobal"))
            If returnField.Contains("Other") Then
                Exit Function
            End If
            If fp_getOtherFields Is Nothing Then fp_getOtherFields = 0
            If fp_getOtherFields.Trim = "" Then fp_getOtherFields = 0
        Catch ex As Exception

        End Try
    End Function
    'Restore the mode
    Private Sub fp_SetPreviousMode()
        ' Returns the page from new-bill entry to browsing saved bills. The bill number becomes
        ' selectable again, the vendor field is locked, and the buttons follow the giVB_Allow*
        ' session flags.
        imgBillNo.Visible = True
        txtVendorID.Enabled = False
        imgListVendorID.Visible = False
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        cmdSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        cmdTD.Enabled = Session("giVB_AllowImport")
        lnkTD.Enabled = Session("giVB_AllowImport")
        ' Clears the controls before fp_isAddNewMode("D") relabels the toggle link to "Create New
        ' Bill", which the click handler reads as browse mode.
        fp_ClearControls()
        fp_isAddNewMode("D")
        Try
            Dim ssql As String
            ' Both provider branches produce the same SELECT text.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ssql = "SELECT BillNumber  as ID"
                Case Else
                    ssql = "SELECT BillNumber as ID"
            End Select
            ssql = ssql & " FROM VendorBill  "
            ssql = ssql & " ORDER BY BillNumber;"
            Dim dt_vendorBillsID As DataTable
            dt_vendorBillsID = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ssql, 1, 10, 1000, True)
            ' The bill numbers are stored under the session key that the client-side GetItems call
            ' below names, 'VendorBillsID'. This table feeds the autocomplete list.
            Session("VendorBillsID") = dt_vendorBillsID
            txtBillNo.Text = ""
            txtBillNo.Focus()

            lnkPrint.Enabled = Session("giVB_AllowPrint")
            cmdPrint.Enabled = Session("giVB_AllowPrint")
            cmdDelete.Enabled = Session("giVB_AllowDelete")
            lnkDelete.Enabled = Session("giVB_AllowDelete")
            cmdSubmit.Enabled = Session("giVB_AllowSubmit")
            lnkSubmit.Enabled = Session("giVB_AllowSubmit")
            If Session("giVB_AllowUpdate") = True Then
                lnklistProjJournal.Enabled = True
                imgJournal.Enabled = True
            Else
                lnklistProjJournal.Enabled = False
                imgJournal.Enabled = False
            End If

        Catch ex As Exception

        Finally

        End Try
        ' Adds back the autocomplete handlers that LnkBtnViewVB_Click removes when new-bill mode
        ' starts.
        txtBillNo.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'VendorBillsID',true)")
        txtBillNo.Attributes.Add("autocomplete", "off")
        txtBillNo.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtBillNo')")
        ' A bill number saved in CurrentVbID is used once and then cleared. Without one, the first
        ' row returned by "top 1" is shown. That query has no ORDER BY, so the database chooses
        ' the row.
        If Session("CurrentVbID") = "" Then
            txtBillNo.Text = gf_ExecuteQueryScalar("select top 1 BillNumber from VendorBill ", Session("cnGlobal")).ToString
        Else
            txtBillNo.Text = Session("CurrentVbID")
            Session("CurrentVbID") = ""
        End If

        ' When another screen passes a VendorBillID, that bill is loaded instead of the one picked
        ' above.
        If Request.QueryString("VendorBillIDFrmOtherScreen") <> Nothing Then
            Dim ssql As String
            ssql = "SELECT BillNumber FROM VendorBill WHERE VendorBillID= "
            Dim sVBIDFrmOther As String = Request.QueryString("VendorBillIDFrmOtherScreen")
            Dim gVBIDFrmOther As Guid
            ' Text that does not parse as a GUID is replaced with Guid.Empty, so only GUID-shaped
            ' text reaches the SQL literal.
            If Not Guid.TryParse(sVBIDFrmOther, gVBIDFrmOther) Then sVBIDFrmOther = Guid.Empty.ToString
            ' SQL Server takes a quoted braced GUID. Other providers get the ODBC {guid {...}}
            ' escape.
            Select Case UCase(Session("gs_DataProvider"))
                Case "SQL"
                    ssql = ssql & "'{" + sVBIDFrmOther & "}' "
                Case Else
                    ssql = ssql & "{guid {" + sVBIDFrmOther & "}} "
            End Select
            txtBillNo.Text = gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))
            fp_VBDetails(txtBillNo.Text)

            ' The grid takes the VendorBillID from the query string as given and starts on page 0.
            fp_fillGrid(Request.QueryString("VendorBillIDFrmOtherScreen"), 0)
            HideControls("Hide Edit Panel")
        Else
            ' Loads the header by bill number, looks up that bill's VendorBillID, and fills the
            ' grid from page 0.
            fp_VBDetails(txtBillNo.Text)
            Dim VendorBillID As String
            VendorBillID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))
            fp_fillGrid(VendorBillID, 0)
            HideControls("Hide Edit Panel")
        End If
    End Sub

    ''' <summary>
    ''' The link caption acts as the mode flag. "View Previous Bills", set in new-bill mode, sends
    ''' the page back to browsing. Any other caption starts a new bill.
    ''' </summary>
    Protected Sub LnkBtnViewVB_Click(ByVal sender As Object, ByVal e As EventArgs) Handles LnkBtnViewVB.Click
        If LnkBtnViewVB.Text = "View Previous Bills" Then
            fp_SetPreviousMode()
            Exit Sub
        End If
        ' Removes the autocomplete handlers so a new bill number can be typed freely.
        txtBillNo.Attributes.Remove("onkeyup")
        txtBillNo.Attributes.Remove("autocomplete")
        txtBillNo.Attributes.Remove("onblur")
        txtVendorID.Enabled = True
        imgListVendorID.Visible = True

        ' The mode is set first, then the controls are cleared, then fp_ClickNew runs for the new
        ' bill.
        fp_isAddNewMode("E")
        fp_ClearControls()
        fp_ClickNew()
        cmdNew.Enabled = Session("giVB_AllowAddNew")
        lnkNew.Enabled = Session("giVB_AllowAddNew")
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        HideControls("Hide Grid")
        lnkClose.Text = "Close"
        PanelAdEditSFSdetail.Style.Add("display", "none")
        LblDetails.Visible = False
        hrDetails.Style.Add("visibility", "hidden")
    End Sub
    ''' <summary>
    ''' "E" enters new-bill mode and "D" restores browsing. Any other value changes nothing. The
    ''' caption set here is read again by LnkBtnViewVB_Click and fp_AllowApprovedEdit.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)
        Select Case sAction
            Case "E" ' Enter into add new mode
                LnkBtnViewVB.Text = "View Previous Bills"
                imgBillNo.Visible = False
                lnkAttachFiles.Visible = False
            Case "D" ' Default
                LnkBtnViewVB.Text = "Create New Bill"
                imgBillNo.Visible = True
                lnkAttachFiles.Visible = True
        End Select

    End Sub
    ''' <summary>
    ''' On each change of bill number, the bill's ID is looked up, the header and grid page 0 are
    ''' reloaded, the line item is cleared and the button rights are applied again.
    ''' </summary>
    Protected Sub txtBillNo_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtBillNo.TextChanged
        Dim VendorBillID As String
        VendorBillID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))
        fp_VBDetails(txtBillNo.Text)
        fp_fillGrid(VendorBillID, 0)
        fp_ClearLineItem()
        cmdDelete.Enabled = Session("giVB_AllowDelete")
        lnkDelete.Enabled = Session("giVB_AllowDelete")
        cmdSubmit.Enabled = Session("giVB_AllowSubmit")
        lnkSubmit.Enabled = Session("giVB_AllowSubmit")
        HideControls("Hide Edit Panel")
    End Sub
    ''' <summary>
    ''' False locks every header and detail input and hides the pickers. True unlocks them and
    ''' applies the Submit and Import rights from the session again.
    ''' </summary>
    Private Sub fp_AllowApprovedEdit(ByVal Allow As Boolean)
        Dim txtboxStatus As Boolean = True

        If Allow = False Then
            txtVendorID.ReadOnly = True
            ddday.Enabled = False
            ddMonth.Enabled = False
            ddYear.Enabled = False
            ddDueDay.Enabled = False
            ddDuemonth.Enabled = False
            ddDueYear.Enabled = False
            ImgCalendar.Disabled = True
            Img1.Disabled = True
            txtReference.ReadOnly = True
            txtMemo.ReadOnly = True
            lnkAttachFiles.Enabled = False
            PanelAdEditSFSdetail.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            imgListPro.Visible = False
            ImgListActivity.Visible = False
            imgListVendorID.Visible = False
            lnklistProjJournal.Enabled = False
            imgJournal.Enabled = False
        ElseIf Allow = txtboxStatus Then
            txtVendorID.ReadOnly = False
            ddday.Enabled = True
            ddMonth.Enabled = True
            ddYear.Enabled = True
            ddDueDay.Enabled = True
            ddDuemonth.Enabled = True
            ddDueYear.Enabled = True
            ImgCalendar.Disabled = False
            Img1.Disabled = False
            txtReference.ReadOnly = False
            txtMemo.ReadOnly = False
            lnkAttachFiles.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            cmdSave.Enabled = True
            lnkSave.Enabled = True
            cmdSubmit.Enabled = Session("giVB_AllowSubmit")
            lnkSubmit.Enabled = Session("giVB_AllowSubmit")

            cmdTD.Enabled = Session("giVB_AllowImport")
            lnkTD.Enabled = Session("giVB_AllowImport")

            ' A user without add-new rights who is in new-bill mode keeps Import disabled, even
            ' when the import flag allows it.
            If Session("giVB_AllowAddNew") = False Then
                If LnkBtnViewVB.Text.Trim = "View Previous Bills" Then
                    cmdTD.Enabled = False
                    lnkTD.Enabled = False
                End If
            End If

            imgListPro.Visible = True
            ImgListActivity.Visible = True
            imgListVendorID.Visible = True
        End If
    End Sub
    ''' <summary>
    ''' The command binds txtBillNo.Text rather than sBillNo. Every caller in this file passes
    ''' txtBillNo.Text. OLE DB matches the ? placeholders by position, so the parameter name has no
    ''' effect.
    ''' </summary>
    Protected Sub fp_VBDetails(ByVal sBillNo As String)
        Dim sqlCommand As String = "SELECT * FROM VendorBill WHERE BillNumber = ?;"
        Dim cmdVendorBill As New OleDbCommand(sqlCommand, Session("CnGlobal"))
        cmdVendorBill.Parameters.AddWithValue("@BillNumber", txtBillNo.Text)
        Try
            Dim myReader As OleDbDataReader = cmdVendorBill.ExecuteReader()
            ' If several bills share a number, every row is applied in turn and the last row's
            ' values remain.
            While myReader.Read()
                txtVendorID.Text = myReader("VendorID") & ""
                Dim strBillMemo As String
                strBillMemo = myReader("BillMemo") & ""
                txtMemo.Text = CRTF2Text(strBillMemo)
                txtReference.Text = myReader("BillRef") & ""
                ' A null date leaves the dropdowns as they were. A value missing from a dropdown's
                ' list makes SelectedValue throw, and the empty catch then skips the rest of the
                ' fields.
                If Not IsDBNull(myReader("BillDate")) Then
                    Dim mydate As Date = CDate(myReader("BillDate"))
                    Session("ls_VBdate") = mydate
                    ddMonth.SelectedValue = mydate.Month
                    ddday.SelectedValue = mydate.Day
                    ddYear.SelectedValue = mydate.Year
                End If
                If Not IsDBNull(myReader("BillDueDate")) Then
                    Dim mydate As Date = CDate(myReader("BillDueDate"))
                    ddDuemonth.SelectedValue = mydate.Month
                    ddDueDay.SelectedValue = mydate.Day
                    ddDueYear.SelectedValue = mydate.Year
                End If
                ' The approval status is kept in the session so other handlers can read it after
                ' this reader is closed.
                fp_BindShowSubmitImageForVB(myReader("ApprovalStatus") & "")
                Session("ApprovalStatusVB") = myReader("ApprovalStatus") & ""
                'Disable edit on VB after approval
                If (Session("giVB_AllowEditApproved") = False) And (Session("ApprovalStatusVB") = "2") Then
                    ' Status "2" locks editing unless the session grants giVB_AllowEditApproved.
                    fp_AllowApprovedEdit(False)
                Else
                    fp_AllowApprovedEdit(True)
                End If
            End While
            myReader.Close()
            myReader = Nothing
        Catch e As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Only the "SelectRow" and "DeleteRow" command arguments set ViewState("action"). Any other
    ''' argument leaves the previous value in place.
    ''' </summary>
    Protected Sub gridVendorBills_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridVendorBills.ItemCommand
        Dim ActiveRowCommand As String = e.CommandArgument.ToString

        If ActiveRowCommand = "SelectRow" Then
            ViewState("action") = "Select"
        ElseIf ActiveRowCommand = "DeleteRow" Then
            ViewState("action") = "Delete"
        End If
    End Sub
    Protected Sub gridVendorBills_ItemDataBound(ByVal sender As Object, ByVal e As DataGridItemEventArgs) Handles gridVendorBills.ItemDataBound
    End Sub
    ''' <summary>
    ''' The grid does not keep its data between postbacks, so each page change finds the
    ''' VendorBillID again from the bill number and refills the grid at the new page.
    ''' </summary>
    Protected Sub gridVendorBills_PageIndexChanged(ByVal [source] As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridVendorBills.PageIndexChanged
        gridVendorBills.CurrentPageIndex = e.NewPageIndex
        Dim VendorBillID As String
        VendorBillID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" & Replace(txtBillNo.Text, "'", "''") & "';", Session("cnGlobal"))
        fp_fillGrid(VendorBillID, gridVendorBills.CurrentPageIndex)
    End Sub
End Class
End Namespace
