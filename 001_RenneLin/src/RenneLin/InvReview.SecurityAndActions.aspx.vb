' Loads the invoice review page's permissions and handles its toolbar actions. fp_GetIRSecurity
' turns stored security strings into per-feature Session flags, and later handlers read those
' flags, for example the late-fee link in chkShowLateFeeInv_CheckedChanged and Page_PreRender.
' Each image button and its matching link either call one shared private routine or repeat the
' same body, for memo display, approval, submission and memorizing. Approval updates
' TransactionTable row by row for checked, non-void invoices. Submission stores the quoted invoice
' numbers in Session and redirects to the submit form.
Imports System.Data.OleDb
Imports System.IO
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class InvReview
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "


#End Region

    'This is a class level variable so it can be accessible by ALL the  methods in this class

    Private Sub fp_GetIRSecurity(ByVal UID As String)
        'Code to get Security Info for the form
        Dim gsSecurity As String
        ' Seventeen slots, indexes 0 to 16, one per permission position. Assigning the string "1"
        ' to a slot converts it to the byte value 1.
        Dim byteSecurity(16) As Byte
        Dim intCount1 As Short = 0
        ' Defaults to 0, so the first parse writes from slot 0 without an explicit reset.
        Dim intCount2 As Short

        ' When the page's main flag is False, the permission message is written and Response.End
        ' stops the request, so nothing below runs.
        If Session("MainSecurity_IR") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Every flag starts as True, so when gb_SecurityOn is not True all features stay allowed
        ' and only these defaults apply.
        Session("AllowRead_IR") = True
        Session("AllowUpdate_IR") = True
        Session("AllowtoReverseInvs_IR") = True
        Session("AllowtoPrintPrevInvs_IR") = True
        Session("AllowEditMemo_IR") = True
        Session("AllowRUDAllEmpData_IR") = True
        Session("AllowEmailInvoices_IR") = True
        Session("AllowPrintStatements_IR") = True
        Session("AllowChangeInvNum_IR") = True
        Session("giIR_SkipEmployeeControl") = True
        Session("AllowEditingOfPostedInvoice") = True
        Session("AllowToBill_BR") = True
        Session("AllowToPostInvoices_IR") = True
        Session("AllowApprove_IR") = True
        Session("AllowEditingofApprovedInvoice_IR") = True
        Session("AllowCreateLateFeeInvoices_IR") = True

        ' Pre-fills every slot with 1, so a position the security string does not reach counts as
        ' allowed.
        For intCount1 = 0 To 16
            byteSecurity(intCount1) = "1"
        Next

        If Session("gb_SecurityOn") = True Then

            ' The first string, requested with 13, feeds all of this page's flags. The second one,
            ' requested with 4 further down, only feeds the billing flag.
            gsSecurity = ControlHoursChecker.gf_GetSecuritySettings(13, UID, Session("cnGlobal"), True)

            'The following lines replaces the "||" to "|1|" to indicate that 
            'full acccess is available. This change is effected if a new screen is added
            '(or existing one is deleted) after implementing the security for this screen.
            gsSecurity = gsSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Mid(s, 2, Length - 2) drops both the first and the last character. For example,
            ' "|1|0|1|" becomes "1|0|1". The three chained Replace calls are needed because one
            ' pass over "|||" gives "|1||", and the second pass gives "|1|1|".
            If Left(gsSecurity, 1) = "|" Then
                gsSecurity = Mid(gsSecurity, 2, gsSecurity.Length - 2)
            End If

            ' Steps by 2 to read only the value characters and skip the pipes, so each value must
            ' be one character. For example, "1|0|1" reads indexes 0, 2 and 4 into slots 0, 1 and
            ' 2 as 1, 0, 1.
            For intCount1 = 0 To Len(Trim(gsSecurity)) - 1 Step 2
                Try
                    ' Sets the slot to 1 first. If the next Substring or byte conversion throws,
                    ' the slot keeps this allowed value. The Try blocks also swallow writes past
                    ' slot 16.
                    byteSecurity(intCount2) = "1"
                Catch
                End Try

                Try
                    byteSecurity(intCount2) = gsSecurity.Substring(intCount1, 1)
                Catch
                End Try

                intCount2 = intCount2 + 1
            Next

            ' A 0 in slot 0 removes read access, and the check that follows then ends the
            ' response.
            If byteSecurity(0) = 0 Then
                Session("AllowRead_IR") = False
            End If

            If Session("AllowRead_IR") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            If byteSecurity(1) = 0 Then
                Session("AllowUpdate_IR") = False
            End If
            If byteSecurity(2) = 0 Then
                Session("AllowtoReverseInvs_IR") = False
            End If
            If byteSecurity(3) = 0 Then
                Session("AllowtoPrintPrevInvs_IR") = False
            End If

            If byteSecurity(4) = 0 Then
                Session("AllowEditMemo_IR") = False
            End If

            If byteSecurity(5) = 0 Then
                Session("AllowRUDAllEmpData_IR") = False
            End If
            If byteSecurity(6) = 0 Then
                Session("AllowEmailInvoices_IR") = False
            End If

            If byteSecurity(7) = 0 Then
                Session("AllowPrintStatements_IR") = False
            End If
            If byteSecurity(8) = 0 Then
                Session("AllowChangeInvNum_IR") = False
            End If

            ' With fewer than 5 paid users, employee control is always skipped. Otherwise slot 11
            ' decides: 0 becomes False and any other value becomes True.
            If gvi_NumOfPaidUsers < 5 Then
                Session("giIR_SkipEmployeeControl") = True
            Else
                Session("giIR_SkipEmployeeControl") = CBool(byteSecurity(11))
            End If

            If byteSecurity(12) = 0 Then
                Session("AllowEditingOfPostedInvoice") = False
            End If

            If byteSecurity(13) = 0 Then
                Session("AllowToPostInvoices_IR") = False
            End If

            If byteSecurity(14) = 0 Then
                Session("AllowApprove_IR") = False
            End If

            If byteSecurity(15) = 0 Then
                Session("AllowEditingofApprovedInvoice_IR") = False
            End If

            If byteSecurity(16) = 0 Then
                Session("AllowCreateLateFeeInvoices_IR") = False
            End If


            ' The second string is parsed into the same array from slot 0. Slots past its length
            ' keep the values from the first parse.
            gsSecurity = ControlHoursChecker.gf_GetSecuritySettings(4, UID, Session("cnGlobal"), True)

            'The following lines replaces the "||" to "|1|" to indicate that 
            'full acccess is available. This change is effected if a new screen is added
            '(or existing one is deleted) after implementing the security for this screen.
            gsSecurity = gsSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(gsSecurity, 1) = "|" Then
                gsSecurity = Mid(gsSecurity, 2, gsSecurity.Length - 2)
            End If

            ' Resets the slot index so the second string is written from the start of the array.
            intCount2 = 0
            For intCount1 = 0 To Len(Trim(gsSecurity)) - 1 Step 2
                Try
                    byteSecurity(intCount2) = "1"
                Catch
                End Try

                Try
                    byteSecurity(intCount2) = gsSecurity.Substring(intCount1, 1)
                Catch
                End Try

                intCount2 = intCount2 + 1
            Next

            ' Only slot 2 of the second string is used. A 0 there denies billing.
            If byteSecurity(2) = 0 Then
                Session("AllowToBill_BR") = False
            End If
        End If

    End Sub



    Protected Sub cmdMemo_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemo.Click
        ' With no selected row the user gets an alert. Otherwise the client-side ShowMemo function
        ' runs. Both scripts use the key "Alert Message", so only one of them is registered per
        ' request.
        If gridIR.SelectedIndex < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('No invoice selected'); </script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript>ShowMemo(); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Same behavior as cmdMemo_Click for the link version of the control.
    ''' </summary>
    Protected Sub lnkMemo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMemo.Click
        If gridIR.SelectedIndex < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('No invoice selected'); </script>")
        Else
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript>ShowMemo(); </script>")
        End If

    End Sub


    '**************************************************************************
    '** SUBROUTINE   : lnkColChooser_Click     
    '** PURPOSE      : Opens the column chooser window 
    '**************************************************************************
    Protected Sub lnkColChooser_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkColChooser.Click
        'Save column display settings of the screen.
        fp_SaveDisplaySettings()
        ' Builds the pipe-terminated header texts of the columns the chooser must keep, in the
        ' form "A|B|...|", from columns 0, 2, 3, 4, 6, 7, 8 and 9. Display settings are saved
        ' first, so the chooser opens on the current layout.
        Dim psMandColHdr As String = ""
        psMandColHdr = gridIR.Columns(0).HeaderText & "|" ' Row
        psMandColHdr = psMandColHdr & gridIR.Columns(2).HeaderText & "|" ' PrntDate
        psMandColHdr = psMandColHdr & gridIR.Columns(3).HeaderText & "|" ' Transaction Date
        psMandColHdr = psMandColHdr & gridIR.Columns(4).HeaderText & "|" ' Invoice No.
        psMandColHdr = psMandColHdr & gridIR.Columns(6).HeaderText & "|" ' InvAmt
        psMandColHdr = psMandColHdr & gridIR.Columns(7).HeaderText & "|" ' BalanceDue
        psMandColHdr = psMandColHdr & gridIR.Columns(8).HeaderText & "|" ' Early
        psMandColHdr = psMandColHdr & gridIR.Columns(9).HeaderText & "|" ' Late

        gp_OpenColumnChooser(gridIR, Session, Page, "IR", String.Empty, psMandColHdr)
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        Dim strTransID As String = ""
        Dim tblIR As DataTable
        Dim foundTransRows() As DataRow
        Try
            tblIR = Session("dtIR")
            If tblIR IsNot Nothing Then
                If tblIR.Rows.Count > 0 Then
                    ' Finds the cached row whose Row value equals the text of the selected grid
                    ' row's first cell. With SelectedIndex -1, Items throws
                    ' ArgumentOutOfRangeException, which shows the alert below. If Select returns
                    ' an empty array, indexing it throws, and the general Catch leaves the ID
                    ' empty.
                    foundTransRows = tblIR.Select("Row=" & gridIR.Items(gridIR.SelectedIndex).Cells(0).Text)
                    If foundTransRows IsNot Nothing Then
                        strTransID = foundTransRows(0)("TransactionID") & ""
                    End If
                End If
            End If

        Catch ex As System.ArgumentOutOfRangeException
            strTransID = ""
            Alert.Show("Please select a row from the grid.")
        Catch ex As Exception
            strTransID = ""
        End Try
        Dim sPath As String = strTransID
        Dim _windOpen As String = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?" & _
         "ID=" & sPath
        _windOpen = _windOpen & "&Type=" & CInt(FileAttachmentEntryType.Invoice) & "'"
        ' The attachment window opens only when a transaction ID was found. It passes the ID and
        ' the invoice attachment type as query values.
        If sPath <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(InvReview), "MyWin", _windOpen & _
            ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');" & _
            "Wnd.focus()</script>")
        End If

    End Sub

    Protected Sub cmdApprove_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApprove.Click
        fp_Approve()
    End Sub

    Protected Sub lnkApprove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkApprove.Click
        fp_Approve()
    End Sub

    ''' <summary>
    ''' Goes through every grid row. It skips unchecked rows (cell 27) and void rows (cell 22), and
    ''' each remaining row updates its invoice by number, only where PayID is null. Single quotes in
    ''' the user ID and the invoice number are doubled before being put into the SQL text. An event
    ''' log entry is written per row, after its update.
    ''' </summary>
    Private Sub fp_Approve()
        Try
            If gridIR.Items.Count = 0 Then
                Alert.Show("Please select at least one row.")
                Exit Sub
            End If
            Dim lsSQL As String = ""
            Dim StartPosition As Integer = 0
            Dim lngCtr As Short
            ' An exception partway through leaves the earlier rows already updated, because each
            ' row is its own statement.
            For lngCtr = StartPosition To gridIR.Items.Count - 1
                If CType(gridIR.Items(lngCtr).Cells(27).FindControl("chkSelected"), CheckBox).Checked = True Then
                    If CType(gridIR.Items(lngCtr).Cells(22).FindControl("chkIsVoid"), CheckBox).Checked = True Then
                        Continue For
                    Else
                        lsSQL = "UPDATE TransactionTable SET ApprovalStatus=2 ,  ApprovedBy='" & Session("gs_UserID").ToString.Trim.Replace("'", "''") & "' WHERE TransactionInvNum= '" & CType(gridIR.Items(lngCtr).FindControl("txtInvoiceNo"), TextBox).Text.Replace("'", "''") & "' AND (PayID IS NULL);"
                        gf_ExecuteQueryScalar(lsSQL, Session("cnGlobal"))
                        WriteToEventLogFile(Session("gs_UserID").ToString(), "Invoice Review", "Modify", CType(gridIR.Items(lngCtr).FindControl("txtInvoiceNo"), TextBox).Text.Trim)
                    End If
                Else
                    Continue For
                End If
            Next
            ' This message is also shown when no row was checked. Any exception skips it, and the
            ' Catch below shows an error message instead.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(InvReview), "Alert Message", "<script language=Javascript> alert('Invoices approved successfully.'); </script>")
        Catch ex As Exception
            Alert.Show("The invoices could not all be approved. Please try again.")
        End Try
    End Sub

    ' Returns false if null.
    Protected Function ff_IsNull(ByVal objParam As Object) As Boolean
        ' Returns False for DBNull and for any value that cannot be converted to Boolean.
        ' Otherwise it returns the converted Boolean.
        Try
            If IsDBNull(objParam) Then
                Return False
            Else
                Return CType(objParam, Boolean)
            End If
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Fills an array sized to the grid with the quoted invoice numbers, for example "'1001'", of
    ''' checked, non-void rows. It then shrinks the array to liCtr entries and stores it in Session
    ''' for SubmitForm.aspx.
    ''' </summary>
    Private Sub fp_Submit()
        Try
            If gridIR.Items.Count = 0 Then
                Alert.Show("Please select at least one row.")
                Exit Sub
            End If
            Session("IRInvoiceNos") = Nothing
            Session.Add("SubmitFromIR", True)
            Dim liCtr As Integer = 0
            Dim lsarrInvoiceNo(gridIR.Items.Count - 1) As String
            Dim lngCtr As Integer
            For lngCtr = 0 To gridIR.Items.Count - 1
                If CType(gridIR.Items(lngCtr).Cells(27).FindControl("chkSelected"), CheckBox).Checked = True Then
                    If CType(gridIR.Items(lngCtr).Cells(22).FindControl("chkIsVoid"), CheckBox).Checked = True Then
                        Continue For
                    Else
                        lsarrInvoiceNo(liCtr) = "'" & CType(gridIR.Items(lngCtr).FindControl("txtInvoiceNo"), TextBox).Text.Trim & "'"
                        liCtr += 1
                    End If
                End If
            Next
            ' With no qualifying rows liCtr is 0, so ReDim to -1 leaves an empty array and the
            ' Length check below stops the submit.
            ReDim Preserve lsarrInvoiceNo(liCtr - 1)
            If lsarrInvoiceNo.Length < 1 Then
                Alert.Show("Please select at least one row.")
                Exit Sub
            End If
            Session.Add("IRInvoiceNos", lsarrInvoiceNo)
            If Session("IRInvoiceNos") Is Nothing Then
                Alert.Show("Please select at least one row.")
                Exit Sub
            End If
            ' Redirect ends the request by raising ThreadAbortException. The Catch below lets that
            ' exception pass without an alert.
            Response.Redirect("..\TimeExpense\SubmitForm.aspx?pIR=InvoiceReview")
        Catch ex As Exception
            If Not TypeOf ex Is System.Threading.ThreadAbortException Then
                Alert.Show("The selected invoices could not be submitted. Please try again.")
            End If
        End Try
    End Sub

    Protected Sub cmdSubmit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click

        ' Sets the flag before the call, and fp_Submit sets it again with Session.Add.
        Session("SubmitFromIR") = True
        fp_Submit()


    End Sub

    Protected Sub lnkSubmit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSubmit.Click

        Session("SubmitFromIR") = True
        fp_Submit()
    End Sub


    Protected Sub chkShowLateFeeInv_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowLateFeeInv.CheckedChanged
        ' The checkbox is disabled while the handler runs and enabled again at the end.
        chkShowLateFeeInv.Enabled = False

        ' Showing late-fee invoices clears and locks the other filters and disables the late-fee
        ' link. Unchecking unlocks the filters but does not restore their earlier checked states.
        If chkShowLateFeeInv.Checked = True Then
            chkPrinted.Checked = False
            chkPrinted.Enabled = False
            chkUnprinted.Checked = False
            chkUnprinted.Enabled = False
            chkISC.Checked = False
            chkISC.Enabled = False
            chkISO.Checked = False
            chkISO.Enabled = False
            chkDraftInv.Checked = False
            chkDraftInv.Enabled = False
            lnkCalLateFee.Enabled = False
        Else
            chkPrinted.Enabled = True
            chkUnprinted.Enabled = True
            chkISC.Enabled = True
            chkISO.Enabled = True
            chkDraftInv.Enabled = True
            ' In this branch chkShowLateFeeInv is unchecked, so only chkDraftInv decides whether
            ' the link follows the late-fee permission.
            If chkDraftInv.Checked = True Or chkShowLateFeeInv.Checked = True Then
                lnkCalLateFee.Enabled = False
            Else
                lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
            End If

        End If
        chkShowLateFeeInv.Enabled = True
    End Sub

    ''' <summary>
    ''' PreRender runs after the event handlers, so the late-fee link's final state is decided here.
    ''' It is disabled when draft or late-fee invoices are shown, and otherwise it follows the late-fee
    ''' permission.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Added to set LateFeeButton enabled or Not Enabled, depending upon the Draft Invoices Checkbox
        If chkDraftInv.Checked = True Or chkShowLateFeeInv.Checked = True Then
            lnkCalLateFee.Enabled = False
        Else
            lnkCalLateFee.Enabled = Session("AllowCreateLateFeeInvoices_IR")
        End If
    End Sub

    Protected Sub cmdMemorize_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdMemorize.Click
        Dim dataString As String
        Dim KeyString As String
        ' Without a selected row, the redirect below would read a cell from an invalid index, so
        ' the handler stops here.
        If gridIR.SelectedIndex < 0 Then
            Alert.Show("Please select a row from the grid.")
            Exit Sub
        End If
        ' The check above makes sure a row is selected. Cell 6 supplies the bill amount, and the
        ' IDs come from session values set elsewhere.
        KeyString = "TransactionID=" & Session("IR_TransID") & "&TransactionInvNum=" & Session("IR_InvNum") & "&TransactionInvBillAmt=" & gridIR.Items(gridIR.SelectedIndex).Cells(6).Text & "&CalledFrom=IR"
        dataString = "MemorizedInvoicesMain.aspx?" & KeyString
        ' The relative URL resolves against the current page's folder. The query values are
        ' concatenated as they are, without encoding.
        Response.Redirect(dataString)
    End Sub

    ''' <summary>
    ''' Builds the same memorize URL as cmdMemorize_Click, for the link version of the control.
    ''' </summary>
    Protected Sub lnkMemorize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkMemorize.Click
        Dim dataString As String
        Dim KeyString As String
        If gridIR.SelectedIndex < 0 Then
            Alert.Show("Please select a row from the grid.")
            Exit Sub
        End If
        KeyString = "TransactionID=" & Session("IR_TransID") & "&TransactionInvNum=" & Session("IR_InvNum") & "&TransactionInvBillAmt=" & gridIR.Items(gridIR.SelectedIndex).Cells(6).Text & "&CalledFrom=IR"
        dataString = "MemorizedInvoicesMain.aspx?" & KeyString
        Response.Redirect(dataString)
    End Sub

    Public Sub gp_GetDefaultInvoiceNames()
        '****************************************************************
        '' Purpose: Set the session variables for report file name if values are empty
        '*****************************************************************
        Dim gsReportFileName As String = ""
        ' If a lookup raises an error, execution continues, and the variable keeps its earlier
        ' value, which is then stored in ViewState.
        On Error Resume Next
        ' Each lookup passes a settings key and a report path. The results are kept in ViewState,
        ' so they survive postbacks of this page only.
        gsReportFileName = gf_GetSettings(Session("cnGlobal"), "REPORTS_MANUALINV", "Manual Invoices\Manual Invoice.rpc")
        ViewState("gs_ManualInvDef") = gsReportFileName
        gsReportFileName = gf_GetSettings(Session("cnGlobal"), "REPORTS_JOINTINV", "Joint Invoices\Joint Invoice.rpc")
        ViewState("gs_JointInvDef") = gsReportFileName
    End Sub

End Class
End Namespace
