Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Class PurchaseOrder_RecieveItemsCreateVendorBill
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Detail rows of the PO loaded by fp_BindGrid. A computed Amount column is added to it, and it
    ''' is cleared again once the grid has been bound.
    ''' </summary>
    Dim dtPoDet As DataTable
    Dim lsTemp As String
    Dim dt As DataTable
    Dim OldPNum As Object, msg As String = ""
    Dim sortfield As String = ""
    ''' <summary>
    ''' Sort direction for the grid: True sorts ascending, False descending. Being Shared, one value
    ''' is held for the whole application rather than per page instance, and each SortCommand flips
    ''' it.
    ''' </summary>
    Shared toggle As Boolean
    ''' <summary>
    ''' Holds the VendorBill, EL and TE tables that fp_GenerateBills, fp_GetEL and fp_GetTE create
    ''' with empty schemas. fp_AddinVendorBillTable, fp_AddNew2TE and fp_AddNew2EL add rows to them,
    ''' and the adapters below write those rows back. As an instance field it lasts one request, so
    ''' the tables must be built and saved in the same postback.
    ''' </summary>
    Private dsVendorBill As New DataSet
    ''' <summary>
    ''' Adapters created with command builders by fp_GenerateBills, fp_GetEL and fp_GetTE. Their
    ''' Update calls insert whatever rows were added to the matching dsVendorBill table.
    ''' </summary>
    Private daExpenseLog, daTimeEntry, daVendorBill As OleDbDataAdapter
    ''' <summary>
    ''' Key of the vendor bill created for the current receive. fp_GenerateBills sets it, and it is
    ''' stamped into the bill row, each new EL/TE row and each PurchaseOrderReceived row. It is set
    ''' back to Nothing after a save, a row update or an edit cancel. Being Shared, one value is
    ''' held for the whole application.
    ''' </summary>
    Shared VendorGuid As Guid
    ''' <summary>
    ''' Last bill number worked out by ff_getVBNum.
    ''' </summary>
    Dim OldVBNum As Object

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The session counts as live only when the stored ID equals the current SessionID.
        ' Otherwise the expiry message is written and the response ends before any other work.
        If Not Session("ID") = Session.SessionID Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        gp_AddGlobalClientVar(Page)

        ' On the first request: check permissions, load any PO named in the query string or left
        ' by the submit form, build the ship-to and PO lookup lists, and default the receive date
        ' to today. fp_showFirstRecordOnlOad runs before fp_FillPOAjaxDD so that the show-all
        ' state from the query string is already in Session when the lookup list is built.
        If Not IsPostBack Then
            fp_CheckSecurityRI(Session("gs_UserID").ToString)
            fp_getUserSecurity_VBill(Session("gs_UserID").ToString)
            ' ProjectID is the default sort. Because toggle starts as False, the first bind sorts
            ' it descending.
            Session("sortfield_PODetailRecieveItems") = "ProjectID"
            fp_showFirstRecordOnlOad()

            GridPODetail.EditItemIndex = -1
            fp_fillCombos()
            fp_attribs()
            Call fp_FillPOAjaxDD()

            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)

            Session("OprsnModePORecieveItems") = "new"
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            cmbYear.SelectedValue = Today.Year
            fp_SetControlAttributes()
        End If
    End Sub
    Sub fp_SetControlAttributes()
        ' The setting is read as a Boolean and passed to the PO list popup in the URL below.
        Dim blnApprovedPosOnly As Boolean = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, ""), Boolean)
        ' The preserved checkbox state is URL-encoded and then escaped for JavaScript, because it
        ' is placed inside a single-quoted literal in the onclick script.
        Dim sChkAllState As String = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(CStr(Session("Preserved_ChkAllState_RI"))))
        ' The popup writes the chosen PO into TxtBxAjxListPON. Setting the hidden flag to 1 marks
        ' that a pick is pending, so the onfocus handler below posts back once focus returns to
        ' the textbox, and TxtBxAjxPON_TextChanged then loads that PO.
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&ReceivePOS=true&ReceivePOSAll=" & sChkAllState & "&pblnAllowApprovedPOSonly=" & blnApprovedPosOnly & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/accounting/recieve_items.htm',false);")
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/accounting/recieve_items.htm',false);")
    End Sub

    Sub fp_CheckSecurityRI(ByVal UID As String)
        ' Byte slots filled from the security string for area 44. Only slot 5 (page access) and
        ' slot 4 (printing) are read. Unlike in fp_getUserSecurity_VBill, the array is not pre-set
        ' to 1, so slots past the end of the parsed string stay 0.
        Dim SecArray(7) As Byte
        ' The checks apply only when security is on and the user is not SUPERVISOR. Otherwise
        ' every control keeps its default state.
        If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
            Dim lsSecuritySettings As String = gf_GetSecuritySettings(44, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True)
            ' Empty fields between pipes are filled with 1. The replace is chained because one
            ' pass skips adjacent gaps: "|0|||" becomes "|0|1||" after the first pass and
            ' "|0|1|1|" after the second.
            lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            If Left(lsSecuritySettings, 1) = "|" Then
                ' Drops the first and last characters, which leaves the values separated by single
                ' pipes. For example, "|0|1|1|" (length 7) becomes Mid from 2 for 5 = "0|1|1".
                lsSecuritySettings = Mid(lsSecuritySettings, 2, lsSecuritySettings.Length - 2)
            End If
            Dim i As Short
            Dim j As Short = 0
            ' Steps by 2 so that only the value characters are read: "0|1|1" gives slots 0, 1 and
            ' 2 the values 0, 1 and 1. The first Try puts 1 in the slot, so a character that does
            ' not convert to a Byte leaves 1 there. Writes past the end of the array are dropped
            ' by the Catch blocks.
            For i = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                Try
                    SecArray(j) = "1"
                Catch
                End Try
                Try
                    SecArray(j) = lsSecuritySettings.Substring(i, 1)
                Catch
                End Try
                j = j + 1
            Next i
            ' Slot 5 = 0 ends the response with the permission message.
            If SecArray(5) = 0 Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' Slot 4 = 0 disables both print controls.
            If SecArray(4) = 0 Then
                cmdPrint.Enabled = False
                lnkPrint.Enabled = False
            End If
        End If
    End Sub
    Private Function fp_getUserSecurity_VBill(ByVal UID As String) As Boolean
        Dim SecurityArray(6) As Byte
        Dim iCount As Short
        ' Employee control is skipped by default. Only the branch below can turn it on, and
        ' fp_getBillableStatus2 reads this flag.
        Session("giVBRI_SkipEmployeeControl") = True
        Try
            ' Pre-setting every slot to 1 means any slot the security string does not reach counts
            ' as allowed.
            For iCount = 0 To 6
                SecurityArray(iCount) = "1"
            Next
            If Session("gb_SecurityOn") = True And Not Session("gs_UserID").ToString.ToUpper = "SUPERVISOR" Then
                Dim lsSecuritySettings As String
                ' Security area 46 is parsed the same way as in fp_CheckSecurityRI.
                lsSecuritySettings = gf_GetSecuritySettings(46, UID, CType(Session("cnGlobal"), OleDb.OleDbConnection), True)
                lsSecuritySettings = lsSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                If Left(lsSecuritySettings, 1) = "|" Then
                    lsSecuritySettings = Mid(lsSecuritySettings, 2, lsSecuritySettings.Length - 2)
                End If
                Dim iSkip As Short = 0
                For iCount = 0 To Len(Trim(lsSecuritySettings)) - 1 Step 2
                    Try
                        SecurityArray(iSkip) = "1"
                    Catch
                    End Try
                    Try
                        SecurityArray(iSkip) = lsSecuritySettings.Substring(iCount, 1)
                    Catch
                    End Try
                    iSkip += 1
                Next

                ' Slot 2 = 0 locks the create-bill checkbox, so no vendor bill can be generated
                ' from this page.
                If SecurityArray(2) = 0 Then ChkBxCreateVndrBill.Enabled = False
                ' With fewer than 5 paid users, employee control stays skipped. Otherwise slot 5 =
                ' 0 stores False ("do not skip"), which lets employee-level billable entries
                ' override in fp_getBillableStatus2.
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    Session("giVBRI_SkipEmployeeControl") = True
                Else
                    Session("giVBRI_SkipEmployeeControl") = If(SecurityArray(5) = 0, False, True)
                End If
            End If
        Catch ex As Exception

        End Try
    End Function
    Sub fp_showFirstRecordOnlOad()
        ' A ParamchkShowAll query value is kept in Session so that fp_FillPOAjaxDD and the popup
        ' URL use it on later requests.
        If Not IsNothing(Request.QueryString("ParamchkShowAll")) Then
            Session("Preserved_ChkAllState_RI") = Request.QueryString("ParamchkShowAll").ToString
        End If

        ' A PO number from the query string takes priority. Otherwise a number left in Session by
        ' cmdSubmit_Click is loaded once and then cleared, so later visits start empty. The
        ' text-changed handler is called directly with Nothing arguments to reuse its load path.
        If IsNothing(Request.QueryString("ParamPONumber")) Then
            If Not Session("FrmSubmitShowtheSubmitedOneRI") = Nothing Then
                TxtBxAjxListPON.Text = Session("FrmSubmitShowtheSubmitedOneRI")
                TxtBxAjxPON_TextChanged(Nothing, Nothing)
                Session("FrmSubmitShowtheSubmitedOneRI") = Nothing
            End If
        Else
            TxtBxAjxListPON.Text = Request.QueryString("ParamPONumber").ToString()
            TxtBxAjxPON_TextChanged(Nothing, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' Binds the PO's detail lines and their amount total. The grid's page index is set to
    ''' PageNumber, and the same number goes to gf_GetDataTable with a page size of 10.
    ''' </summary>
    Sub fp_BindGrid(ByVal PPOID As Object, Optional ByVal PageNumber As Integer = 0)
        Dim strSqlCommand As String = ""

        If PageNumber = 0 Then
            GridPODetail.CurrentPageIndex = 0
        Else
            GridPODetail.CurrentPageIndex = PageNumber
        End If

        GridPODetail.PageSize = 10

        ' The count uses the same filter as the row query (through ff_GetRICountQury), so
        ' VirtualItemCount matches the rows the grid can page through. A DBNull count is replaced
        ' by 1.
        Dim cmdTmp As New OleDbCommand(ff_GetRICountQury(PPOID), CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Dim iItemCount As Integer

        If Not IsDBNull(cmdTmp.ExecuteScalar) Then
            iItemCount = cmdTmp.ExecuteScalar
        Else
            iItemCount = 1
        End If

        cmdTmp.Dispose()

        GridPODetail.VirtualItemCount = iItemCount

        ' Jet needs the GUID in braces inside the quoted literal; other providers take it bare.
        ' With show-all off, only lines still owed are kept. For example, Units 10 with 4 received
        ' gives 6 and is shown, 10 received gives 0 and is hidden, and a line with no receipts has
        ' a null difference and is shown.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            strSqlCommand = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits FROM PurchaseOrderDetail LEFT JOIN "
            strSqlCommand += "(SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID where PurchaseOrderDetail.POID='{" & PPOID.ToString() & "}'  "
            If chkShowAll.Checked = False Then
                strSqlCommand += " and ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0 " &
                " or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
        Else
            strSqlCommand = "SELECT PurchaseOrderDetail.*, myPurchaseOrderReceivedTable.ReceivedUnits FROM PurchaseOrderDetail LEFT JOIN "
            strSqlCommand += "(SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID where PurchaseOrderDetail.POID='" & PPOID.ToString() & "'  "
            If chkShowAll.Checked = False Then
                strSqlCommand += " AND ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0 " &
                        " or (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If
        End If

        Try
            Me.dtPoDet = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), strSqlCommand, PageNumber, 10, 0, False)

            ' Amount is an expression column, so each row computes Units*Rate itself; for example,
            ' 3 units at 12.5 gives 37.5.
            Dim sExp As String = "Units*Rate"
            Dim CLmn As New DataColumn("Amount", Type.GetType("System.Double"), sExp)
            ' Adding a column whose name already exists in the table throws; the Try lets the bind
            ' continue in that case.
            Try

                dtPoDet.Columns.Add(CLmn)
            Catch ex As Exception

            End Try

            ' The total restarts at 0 on each bind and sums Amount over the rows gf_GetDataTable
            ' returned, then shows as currency.
            Session("TotAmtPORI") = 0
            For i As Integer = 0 To dtPoDet.Rows.Count - 1
                Session("TotAmtPORI") += dtPoDet.Rows(i).Item("Amount")
            Next
            lblAmount.Text = "Total: " & Format(Session("TotAmtPORI"), "C")
            Dim dv As DataView = dtPoDet.DefaultView
            ' An empty sort field leaves the view in query order.
            If Not Session("sortfield_PODetailRecieveItems") = "" Then
                If toggle Then
                    dv.Sort = Session("sortfield_PODetailRecieveItems") & " ASC"
                Else
                    dv.Sort = Session("sortfield_PODetailRecieveItems") & " DESC"
                End If
            End If
            GridPODetail.DataSource = dv
            GridPODetail.DataBind()
            ' The DataView is kept in Session. The later dtPoDet.Clear() empties the table behind
            ' it, while the grid items already built by DataBind keep their values.
            Session("dv") = dv
            ' Must run after DataBind, because it reformats the Amount labels that the bind
            ' created.
            fp_SetAmountTemplateCellValueFormat()
            dtPoDet.Clear()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds the COUNT query with the same filter as fp_BindGrid, including the Jet brace rule and
    ''' the show-all checkbox. On an error it returns "0".
    ''' </summary>
    Public Function ff_GetRICountQury(ByVal POID As String) As String
        Dim TmpString As String = ""
        Try
            TmpString = "SELECT COUNT(*)"
            TmpString += " FROM PurchaseOrderDetail LEFT JOIN (SELECT Sum(UnitsReceived) as ReceivedUnits, PODetailID FROM PurchaseOrderReceived "
            TmpString += " GROUP BY PODetailID) AS myPurchaseOrderReceivedTable ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID"
            If UCase(Session("gs_DataProvider")) = "JET" Then
                TmpString += " WHERE PurchaseOrderDetail.POID='{" & POID & "}' "
            Else
                TmpString += " WHERE PurchaseOrderDetail.POID='" & POID & "' "
            End If


            If chkShowAll.Checked = False Then
                TmpString += " AND ((PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits)>0 " &
                        "OR (PurchaseOrderDetail.Units - myPurchaseOrderReceivedTable.ReceivedUnits is null));"
            End If

        Catch ex As Exception
            Return "0"
        End Try

        Return TmpString
    End Function

    ''' <summary>
    ''' Rewrites each row's Amount label as currency with Session("No_Decimals") decimal places; for
    ''' example, "37.5" with 2 becomes 37.50 with the current culture's currency symbol. A label
    ''' that does not parse as a number stops the loop for the remaining rows.
    ''' </summary>
    Public Sub fp_SetAmountTemplateCellValueFormat()
        Dim txtValue As String
        Try
            For i As Integer = 0 To (GridPODetail.Items.Count - 1)
                txtValue = CType(GridPODetail.Items(i).FindControl("Amount"), Label).Text.Trim
                CType(GridPODetail.Items(i).FindControl("Amount"), Label).Text = FormatCurrency(CDbl(txtValue), CInt(Session("No_Decimals")))
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clears both checkboxes and reloads the PO from the database, discarding unsaved entries in
    ''' the grid. With no PO number it does nothing further.
    ''' </summary>
    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        ChkBxCreateVndrBill.Checked = False
        chkShowAll.Checked = False
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then Exit Sub
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            cmbShipTo.Enabled = False
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Loads the PO typed or picked in TxtBxAjxListPON: first the header fields, then the detail
    ''' grid at the current page. A blank number only raises a client alert.
    ''' </summary>
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            If Trim(TxtBxAjxListPON.Text) = "" Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> alert('PONumber cannot be left blank.'); </script>")
                Exit Sub
            End If
            fp_FillPurchaseOrder()
            fp_isAddNewMode("D")
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)

            ' On a postback, focus moves to whichever date combo comes first in tab order, so the
            ' receive date can be entered next.
            If IsPostBack = True Then
                If cmbMonth.TabIndex < cmbDay.TabIndex Then cmbMonth.Focus() Else cmbDay.Focus()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub GridPODetail_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.CancelCommand
        GridPODetail.EditItemIndex = -1
        ' The POID is looked up again from the PO number on every grid event rather than kept.
        ' Apostrophes are doubled so that a number such as O'1 stays inside the SQL literal.
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
        VendorGuid = Nothing
    End Sub

    ''' <summary>
    ''' Putting a row into edit mode also selects it, and ItemDataBound then focuses its units
    ''' textbox.
    ''' </summary>
    Protected Sub GridPODetail_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.EditCommand
        GridPODetail.EditItemIndex = e.Item.ItemIndex
        GridPODetail.SelectedIndex = e.Item.ItemIndex
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
    End Sub

    Sub fp_NewMode()
        fp_isAddNewMode("E")
    End Sub

    ''' <summary>
    ''' "E" resets the header for a new entry and empties the grid. "D" only locks the ship-to list.
    ''' Any other value does nothing.
    ''' </summary>
    Private Sub fp_isAddNewMode(ByVal sAction As String)

        Select Case sAction
            Case "E"
                lblAmount.Text = "Total Amount:0.0"
                TxtAjxVendor.Focus()
                TxtAjxVendor.ReadOnly = False
                TxtAjxVendor.Text = ""
                txtShipToAjx.Text = ""
                txtShipAddress.Text = ""
                cmbShipTo.SelectedIndex = 0
                cmbDay.SelectedValue = Today.Day
                cmbMonth.SelectedValue = Today.Month
                cmbYear.SelectedValue = Today.Year
                GridPODetail.DataSource = ""
                GridPODetail.DataBind()
            Case "D"
                cmbShipTo.Enabled = False
        End Select
    End Sub
    ''' <summary>
    ''' Builds the ship-to list with values 0 to 3. fp_FillPurchaseOrder selects by index using the
    ''' PO's ShipToType, so the order of these rows must match those type codes.
    ''' </summary>
    Private Sub fp_fillCombos()
        Dim rowItems(3) As String
        Dim dt As DataTable = New DataTable
        dt.Columns.Add("ShipTo", System.Type.GetType("System.String"))
        dt.Columns.Add("Val", System.Type.GetType("System.Int16"))
        Dim dr As DataRow

        dr = dt.NewRow
        dr.Item("Val") = 0
        dr.Item("ShipTo") = Session("Client_CustomLabel") & " Address"
        dt.Rows.Add(dr)

        dr = dt.NewRow
        dr.Item("Val") = 1
        dr.Item("ShipTo") = Session("ClientCon_CustomLabel") & " Address"
        dt.Rows.Add(dr)

        dr = dt.NewRow
        dr.Item("Val") = 2
        dr.Item("ShipTo") = Session("gs_Project_CusLabels_0") & " Address"
        dt.Rows.Add(dr)

        dr = dt.NewRow
        dr.Item("Val") = 3
        dr.Item("ShipTo") = "Custom Address"
        dt.Rows.Add(dr)

        Me.cmbShipTo.DataValueField = "Val"
        Me.cmbShipTo.DataSource = dt
        Me.cmbShipTo.DataBind()


    End Sub

    Sub fp_attribs()
    End Sub
    ''' <summary>
    ''' Builds the PO choices, each "PONumber |. VendorID", for active POs that have at least one
    ''' line still owed or not yet received. When the setting is True, only ApprovalStatus=2 is
    ''' kept; the condition follows the IN subquery, so it filters POs, not lines. When the
    ''' preserved show-all state is "True", fully received POs are added with a UNION. The table
    ''' goes into Session under the key that PreRender passes to the client GetItems call.
    ''' </summary>
    Public Sub fp_FillPOAjaxDD()
        Dim blnApprovedPosOnly As Boolean = False
        Try
            blnApprovedPosOnly = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, ""), Boolean)
            Dim strSQLcommand As String = "SELECT PONumber + ' |. ' + VendorID as ID FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID IN  (SELECT PurchaseOrderDetail.POID " &
                " FROM PurchaseOrderDetail LEFT JOIN  (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable " &
            "ON  PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " &
             " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
            If blnApprovedPosOnly Then
                strSQLcommand += " AND PurchaseOrder.ApprovalStatus=2"
            End If
            If Session("Preserved_ChkAllState_RI") = "True" Then
                strSQLcommand += " Union "
                strSQLcommand += "SELECT PONumber + ' |. ' + VendorID as ID FROM PurchaseOrder WHERE PurchaseOrder.IsInActive=0 and PurchaseOrder.POID NOT IN  (SELECT PurchaseOrderDetail.POID " &
                   " FROM PurchaseOrderDetail LEFT JOIN  (SELECT Sum(UnitsReceived) AS RecievedUnits, PODetailID FROM PurchaseOrderReceived GROUP BY PODetailID) AS myPurchaseOrderReceivedTable " &
               "ON  PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID  " &
                " WHERE ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits>0) OR ([PurchaseOrderDetail].[Units]-myPurchaseOrderReceivedTable.RecievedUnits) IS NULL)"
                If blnApprovedPosOnly Then
                    strSQLcommand += " AND PurchaseOrder.ApprovalStatus=2"
                End If
            End If
            Dim dtCmb As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDb.OleDbConnection), strSQLcommand, 1, 50, Session("MaximumRecords"), True)
            Session("POIDRecieveItemsTableAjax") = dtCmb
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Clears only the header fields; the grid and the date are left as they are.
    ''' </summary>
    Public Sub fp_ClearPurchaseOrder()
        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""

    End Sub
    ''' <summary>
    ''' Loads the header of the PO named in TxtBxAjxListPON and rebinds its grid. Jet is given a
    ''' {guid {...}} literal and SQL a quoted braced string. The values kept in ViewState are what
    ''' cmdSubmit_Click passes to the submit form. Any failure leaves the grid empty.
    ''' </summary>
    Public Sub fp_FillPurchaseOrder()
        fp_ClearPurchaseOrder()
        Dim DR As OleDbDataReader = Nothing
        Dim cmd As OleDbCommand = Nothing
        Dim sSQLCmd As String = String.Empty
        Dim tmpTrue As String = String.Empty
        Dim tmpFalse As String = String.Empty
        Dim tmpValue As String = String.Empty

        Try
            Session("POIDFromAjxListPORecieveItems") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & TxtBxAjxListPON.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString

            sSQLCmd = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & Session("POIDFromAjxListPORecieveItems") & "}};"
            If UCase(Session("gs_DataProvider")) = "SQL" Then _
                sSQLCmd = "SELECT * FROM PurchaseOrder WHERE POID = '{" & Session("POIDFromAjxListPORecieveItems") & "}';"

            cmd = New OleDbCommand(sSQLCmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            DR = cmd.ExecuteReader()

            While DR.Read()
                TxtAjxVendor.Text = DR("VendorID")
                TxtAjxVendor.ReadOnly = True

                ' ShipToType doubles as the list index set up by fp_fillCombos. It also chooses
                ' which ID column and label fill the ship-to box: 0 client, 1 contact, 2 project.
                cmbShipTo.SelectedIndex = DR("ShipToType")
                cmbShipTo.Enabled = False
                txtShipAddress.Text = DR("ShipToAddress")

                If DR("ShipToType") = 0 Then           '' get Company Address
                    txtShipToAjx.Text = DR("ClientID") & ""
                    lblShipTo.Text = Session("Client_CustomLabel") & " ID:"

                ElseIf DR("ShipToType") = 1 Then       '' Get the Contact Address.
                    txtShipToAjx.Text = DR("CliConID") & ""
                    lblShipTo.Text = Session("ClientCon_CustomLabel") & ":"

                ElseIf DR("ShipToType") = 2 Then        '' Get the Project Address
                    txtShipToAjx.Text = DR("ProjectID") & ""
                    lblShipTo.Text = Session("gs_Project_CusLabels_0") & " ID:"

                ElseIf cmbShipTo.SelectedIndex = 4 Then ''Others Address
                    txtShipToAjx.Text = ""
                    lblShipTo.Text = ""

                End If
                ' The approver is shown only for status "2"; any other status leaves the box
                ' blank.
                If (DR("ApprovalStatus") & "") = "2" Then
                    txtApprovedBy.Text = DR("ApprovedBy") & ""
                Else : txtApprovedBy.Text = ""
                End If

                Session("ls_PODateRI") = DR("PODATE")

                Me.ViewState("POID_RI") = Session("POIDFromAjxListPORecieveItems")
                Me.ViewState("ApprovalStatus_RI") = DR("ApprovalStatus") & ""
                Me.ViewState("ApprovedBy_RI") = DR("ApprovedBy")

                Me.ViewState("ShipToAdres_ProjCliOrCliCon_RI") = txtShipToAjx.Text

                fp_BindSubmitImages(CType(Me.ViewState("ApprovalStatus_RI"), String))

            End While
            ' Sets the session modes for header and details, then binds the grid here; callers
            ' rebind again afterwards.
            Session("POMODERI") = "EDIT"
            Session("PODETAILMODERCVITEMS") = "NEW"
            fp_BindGrid(Session("POIDFromAjxListPORecieveItems"), GridPODetail.CurrentPageIndex)

            DR.Close()
            DR = Nothing
        Catch exc As Exception
            GridPODetail.DataSource = ""
            GridPODetail.DataBind()
        Finally
            If Not DR Is Nothing Then
                DR.Close()
                DR = Nothing
            End If
            cmd = Nothing
            sSQLCmd = Nothing
            tmpTrue = Nothing
            tmpFalse = Nothing
            tmpValue = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Statuses "1" to "4" show the matching image ~/images/Buttons/N.png, so "3" uses 3.png. Any
    ''' other value, including empty, hides the image.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByVal pApprovalStatus As String)
        Dim lApprovalStatus As String = pApprovalStatus & ""
        Select Case lApprovalStatus
            Case "1", "2", "3", "4"
                imgSubmit.ImageUrl = "~/images/Buttons/" & pApprovalStatus & ".png"
                imgSubmit.Visible = True

            Case Else
                imgSubmit.Visible = False
        End Select
    End Sub
    ''' <summary>
    ''' Set on every request. Keystrokes call the client GetItems with the Session key filled by
    ''' fp_FillPOAjaxDD, leaving the box hides the match list, and browser autocomplete is turned
    ''' off.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDRecieveItemsTableAjax',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxListPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
    End Sub

    Protected Sub GridPODetail_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPODetail.ItemDataBound
        ' The row in edit mode gets focus and a client blur handler on its units box.
        If e.Item.ItemType = ListItemType.EditItem Then
            If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()
            End If
            Dim txtReceivedUnits As TextBox
            txtReceivedUnits = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
            txtReceivedUnits.Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
        Else
            ' Outside edit mode, the behaviour depends on CheckBox1. When it is unchecked, each
            ' row's units box is reset to 0. When it is checked, the first row gets focus, leaving
            ' a units box runs the client handler, and typing in it ticks that row's ChckApply
            ' box, which fp_Save uses to pick rows. Header and footer items have no units box, so
            ' FindControl returns Nothing and they are skipped.
            If CheckBox1.Checked = False And Not e.Item.ItemType = ListItemType.EditItem Then
                If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                    CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text = 0
                End If
            ElseIf CheckBox1.Checked = True And Not e.Item.ItemType = ListItemType.EditItem Then
                If Not IsNothing(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)) Then
                    If e.Item.ItemIndex = 0 Then
                        CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Focus()
                    End If
                    Dim txtReceivedUnits As TextBox
                    txtReceivedUnits = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox)
                    txtReceivedUnits.Attributes.Add("onblur", "javascript:OnReceivedUnits_Changed(this)")
                    Dim strCheckBoxId As String = CType(e.Item.FindControl("ChckApply"), CheckBox).ClientID
                    txtReceivedUnits.Attributes.Add("onkeyup", "javascript:document.getElementById('" & strCheckBoxId & "').checked=true;")
                    CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this)")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the receive date from the three combos as a string, using today's date if any combo
    ''' shows its placeholder (MM, DD, YYYY) or is blank. The parts are also stored in Session, and
    ''' callers convert the result with CType to Date.
    ''' </summary>
    Public Function ff_ReceiveDate() As String
        If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
            Session("PORIDateDay") = Today.Day
            Session("PORIDateMonth") = Today.Month
            Session("PORIDateYear") = Today.Year
        Else
            Session("PORIDateDay") = cmbDay.SelectedValue
            Session("PORIDateMonth") = cmbMonth.SelectedValue
            Session("PORIDateYear") = cmbYear.SelectedValue
        End If
        Return gf_ConvertDateToString(CType(Session("PORIDateDay"), String), CType(Session("PORIDateMonth"), String), CType(Session("PORIDateYear"), String))
    End Function
    ''' <summary>
    ''' Saves the units entered on the one row in edit mode; a blank units box returns without
    ''' saving. If a bill is requested, the bill is set up first, then the row's time or expense
    ''' entry is added, the bill, expense and time tables are written, and finally the
    ''' PurchaseOrderReceived row carrying the same VendorBillID is inserted.
    ''' </summary>
    Protected Sub GridPODetail_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles GridPODetail.UpdateCommand
        Dim DT As New DataTable

        Try
            If Trim(CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text) = "" Then Exit Sub
            If ChkBxCreateVndrBill.Checked = True Then fp_GenerateBills()
            ' WHERE 1=2 returns no rows but supplies the table's schema, so the command builder
            ' can generate the INSERT that Update runs for the new row.
            Dim strSQL As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            Dim objDataAdapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim cmdbldr As OleDbCommandBuilder = New OleDbCommandBuilder(objDataAdapter)
            ' 2. get RI for the selected Item of the PO.
            objDataAdapter.Fill(DT)
            ' 5. Insert the RI record for the selected Item of the PO.
            Dim objRow As DataRow = DT.NewRow()
            ' Each received row gets its own new key.
            Dim guidPOrCURow As Guid = Guid.NewGuid()
            objRow("POReceiveID") = guidPOrCURow
            objRow("PODetailID") = CType(e.Item.FindControl("PODetailID"), Label).Text
            objRow("UnitsReceived") = CType(e.Item.FindControl("TxtBxunitsRcvd"), TextBox).Text
            objRow("DateReceived") = CType(ff_ReceiveDate(), Date)
            objRow("LastUpdated") = DateTime.UtcNow
            If ChkBxCreateVndrBill.Checked = True Then
                objRow("VendorBillID") = VendorGuid
                ' A ticked ChckBxSrvcExp sends the line to TimeEntry as hours; otherwise it
                ' becomes an ExpenseLog entry in units.
                If CType(e.Item.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                    ' Add at TIme Entry
                    fp_AddNew2TE(e.Item)
                Else
                    ' Add at Expense 
                    fp_AddNew2EL(e.Item)
                End If
            End If
            ' These adapters exist only if fp_GenerateBills ran earlier in this same request,
            ' which the same checkbox test above ensures.
            If ChkBxCreateVndrBill.Checked = True Then
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))
            End If
            '3. Update the Purchase Order Received 
            DT.Rows.Add(objRow)
            objDataAdapter.Update(DT)

            GridPODetail.EditItemIndex = -1
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
            Call fp_FillPOAjaxDD()
            ' Once no rows remain to show, the PO box and header are cleared.
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If

        Catch ex As Exception

        Finally
            ' Cleared in Finally so that the next receive gets a new bill key.
            VendorGuid = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Prepares one vendor bill for a receive. In order, it creates the empty VendorBill schema and
    ''' its adapter, a new VendorGuid, the empty EL and TE schemas with their adapters, and then the
    ''' bill row. The guid must be set before fp_AddinVendorBillTable, which copies it.
    ''' </summary>
    Private Sub fp_GenerateBills()
        Dim strSQL As String = "SELECT VendorBill.* FROM VendorBill where 1=2"

        Try
            daVendorBill = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daVendorBill.Fill(Me.dsVendorBill, "VendorBill")
            Dim cmdbldr As OleDbCommandBuilder = New OleDbCommandBuilder(daVendorBill)

            VendorGuid = Guid.NewGuid()
            fp_GetEL()
            fp_GetTE()
            fp_AddinVendorBillTable()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The WHERE 1=2 select fixes the column list the command builder uses for the INSERT, so any
    ''' column that fp_AddNew2EL sets must appear here.
    ''' </summary>
    Private Sub fp_GetEL()
        Try
            Dim strSQL As String = "SELECT ELID, ProjectID, EmployeeID, ExpID, "
            strSQL += " ELDescription, ELCost, ELBillable, ELChgAmt, ELDate, "
            strSQL += " ELUnits, isSub, ApprovalStatus, ApprovedBy, VendorBillID, "
            strSQL += " Reimbursable,"
            strSQL += " ELMarkup, "
            strSQL += " Other1, Other2, Other3,"
            strSQL += " ELXtra ,"
            strSQL += " ExpType, ELPosted,ELMemo,ELMemoFlag, ELBilled, LastUpdated,CreatedOn,ELTax1, ELTax2, ELTax3,ShowMemoOnInvoice,ShowMemoOnJournal" +
                " FROM ExpenseLog WHERE 1=2;"
            daExpenseLog = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daExpenseLog.Fill(Me.dsVendorBill, "EL")
            Dim cmbldrExpLog As OleDbCommandBuilder = New OleDbCommandBuilder(daExpenseLog)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' The same applies to TimeEntry: every column that fp_AddNew2TE sets must be in this list.
    ''' </summary>
    Private Sub fp_GetTE()
        Try
            Dim strSQL As String = "SELECT TimeEntry.TEID, TimeEntry.EmployeeID, TimeEntry.ProjectID, TimeEntry.ProjectName, "
            strSQL += " TimeEntry.ActivityID,TimeEntry.TETax1,TimeEntry.TETax2,TimeEntry.TETax3, TimeEntry.TEHours, TimeEntry.TEDescription, TimeEntry.TEDate, "
            strSQL += " TimeEntry.TEBill, TimeEntry.TEBillRate, TimeEntry.TECostRate, TimeEntry.aHours, "
            strSQL += " TimeEntry.Other1, TimeEntry.Other2, TimeEntry.Other3,"
            strSQL += " TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus, TimeEntry.VendorBillID, TimeEntry.isSub, "
            strSQL += " TimeEntry.TEPosted,TimeEntry.TEMemo, TimeEntry.TEMemoExists, TimeEntry.TEBillStatus, "
            strSQL += " TimeEntry.LastUpdated,TimeEntry.TEXtraWork,CreatedOn,TimeEntry.TETaxFlag, ShowMemoOnInvoice, ShowMemoOnJournal FROM TimeEntry WHERE 1=2;"

            daTimeEntry = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            daTimeEntry.Fill(Me.dsVendorBill, "TE")
            Dim cmbldrTmeEntry As OleDbCommandBuilder = New OleDbCommandBuilder(daTimeEntry)

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' One bill row per receive, with the next free bill number, bill and due dates both equal to
    ''' the receive date, and the vendor from the header box.
    ''' </summary>
    Private Sub fp_AddinVendorBillTable()
        Try
            Dim row As Data.DataRow = dsVendorBill.Tables("VendorBill").NewRow
            row("VendorBillID") = VendorGuid
            row("BillNumber") = ff_getVBNum()
            row("BillDate") = CType(ff_ReceiveDate(), Date)
            row("VendorID") = TxtAjxVendor.Text

            row("BillDueDate") = CType(ff_ReceiveDate(), Date)
            row("LastUpdated") = DateTime.UtcNow
            dsVendorBill.Tables("VendorBill").Rows.Add(row)
        Catch ex As Exception
        End Try
    End Sub

    Private Function ff_getPONum() As String
        OldPNum = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", " ", False, "")
        If OldPNum Is String.Empty Then
            OldPNum = 1000
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "LASTPONUM", OldPNum, False, "")
            OldPNum = OldPNum + 1
        Else
            OldPNum = CType(OldPNum, Integer) + 1
        End If

        'Check if this number already exists
        Dim sSQLCmd As String
        Dim sCntVal As Object
        Do
            sSQLCmd = "Select Count(*) from PurchaseOrder where PONumber='" & OldPNum.ToString & "'"
            sCntVal = gf_ExecuteQueryScalar(sSQLCmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If Not sCntVal.ToString = "" And Not sCntVal.ToString = "0" Then
                OldPNum = CType(OldPNum, Integer) + 1
            Else : Exit Do
            End If
        Loop

        Return CType(OldPNum, String)

    End Function

    ''' <summary>
    ''' Next bill number: the VB_LASTVBNUM setting with braces removed. If it is empty, numbering
    ''' starts at 1000 and "{1000}" is written back; otherwise 1 is added. The loop then steps past
    ''' any number already used; for example, setting {1005} gives 1006, or 1007 if 1006 is already
    ''' on a bill.
    ''' </summary>
    Private Function ff_getVBNum() As String
        OldVBNum = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "VB_LASTVBNUM", " ", False, "").Replace("{", "").Replace("}", "")
        If OldVBNum Is String.Empty Then
            OldVBNum = 1000
            gf_WriteSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "VB_LASTVBNUM", "{" & OldVBNum & "}", False, "")
        Else
            OldVBNum = CType(OldVBNum, Integer) + 1
        End If

        'Check if this number already exists
        Dim sSQLCmd As String
        Dim sCntVal As Object
        Do
            sSQLCmd = "Select Count(*) from VendorBill where BillNumber='" & OldVBNum.ToString & "'"
            sCntVal = gf_ExecuteQueryScalar(sSQLCmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If Not sCntVal.ToString = "" And Not sCntVal.ToString = "0" Then
                OldVBNum = CType(OldVBNum, Integer) + 1
            Else : Exit Do
            End If
        Loop

        Return CType(OldVBNum, String)
    End Function

    Private Function fp_getBillableStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim lsSQLcmd As String
        Dim lsBillableStatus As String
        Try
            lsSQLcmd = ""
            lsSQLcmd = "Select " & returnField & " from " & tbl & " where " & pID & "='" & Replace(value, "'", "''") & "'"
            lsBillableStatus = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Catch exc As Exception
            Throw
        End Try
        Return lsBillableStatus
    End Function

    ''' <summary>
    ''' Adds a TimeEntry row for a received service line, linked to the bill by VendorGuid. The
    ''' vendor is stored as EmployeeID, the PO item as ActivityID, and the received units as both
    ''' aHours and TEHours.
    ''' </summary>
    Private Sub fp_AddNew2TE(ByVal gRow As DataGridItem, Optional ByVal sID As String = "")
        Dim row As Data.DataRow
        Try
            row = dsVendorBill.Tables("TE").NewRow
            row("TEID") = System.Guid.NewGuid()
            row("EmployeeID") = TxtAjxVendor.Text
            row("ActivityID") = CType(gRow.FindControl("ItemID"), Label).Text
            row("TEDescription") = CType(gRow.FindControl("Description"), Label).Text
            Dim costBillSFS As Boolean = False
            Dim billRate As Double
            Dim costRate As Double
            ' When the project's fee schedule has a rate for this activity and vendor, the
            ' schedule's cost rate is stored as TEBillRate; otherwise the PO line rate is used.
            ' TECostRate is the PO line rate in both cases.
            costBillSFS = fp_getRatesfromSFS(CType(gRow.FindControl("ProjectID"), Label).Text, CType(row("EmployeeID"), String), CType(row("ActivityID"), String), billRate, costRate)
            If costBillSFS = True Then
                row("TEBillRate") = costRate
            Else
                row("TEBillRate") = CType(gRow.FindControl("Rate"), Label).Text
            End If
            ' A tax-exempt project zeroes all three taxes. Otherwise each tax comes from the
            ' activity, with blanks read as 0 by fp_getELMarkup.
            If ff_IsProjectTaxExempted(CType(gRow.FindControl("ProjectID"), Label).Text) Then
                row("TETax1") = 0
                row("TETax2") = 0
                row("TETax3") = 0
            Else
                row("TETax1") = fp_getELMarkup("Tax1_Rate", "Activity", "ActivityID", CType(row("ActivityID"), String))
                row("TETax2") = fp_getELMarkup("Tax2_Rate", "Activity", "ActivityID", CType(row("ActivityID"), String))
                row("TETax3") = fp_getELMarkup("Tax3_Rate", "Activity", "ActivityID", CType(row("ActivityID"), String))
            End If
            row("TECostRate") = CType(gRow.FindControl("Rate"), Label).Text
            ' fp_getBillableStatus2 returns "0" or "-1", so CInt stores 0 or -1.
            row("TEBill") = CInt(fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Activity", CType(gRow.FindControl("ProjectID"), Label).Text))
            row("CreatedOn") = Now
            row("Other1") = fp_getELMarkup("Other1", "Activity", "ActivityID", CType(row("ActivityID"), String))
            row("Other2") = fp_getELMarkup("Other2", "Activity", "ActivityID", CType(row("ActivityID"), String))
            row("Other3") = fp_getELMarkup("Other3", "Activity", "ActivityID", CType(row("ActivityID"), String))
            row("TEDate") = CType(ff_ReceiveDate(), Date)
            row("aHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            row("TEHours") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            row("isSub") = -1
            row("VendorBillID") = VendorGuid
            row("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text
            row("ProjectName") = gf_ExecuteQueryScalar("SELECT ProjectName FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
            row("LastUpdated") = DateTime.UtcNow

            row("TEXtraWork") = 0

            ' If the project's AutoApproveTE is -1, the entry is posted and approved (status 2) by
            ' the current user. Otherwise it stays unposted, the project's EmployeeID becomes the
            ' approver, and ApprovalStatus is not set here.
            Dim intApproveTE As Integer = CType(gf_ExecuteQueryScalar("SELECT AutoApproveTE FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)), Integer)
            row("TEBillStatus") = "N"
            If intApproveTE = -1 Then
                row("ApprovalStatus") = 2
                row("ApprovedBy") = Session("gs_UserID")
                row("TEPosted") = -1
            Else
                row("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                row("TEPosted") = 0
            End If
            ' The setting value is converted to Boolean by If, with "-1" reading as True, and
            ' stored as -1 or 0.
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") Then
                row("ShowMemoOnInvoice") = -1
            Else
                row("ShowMemoOnInvoice") = 0
            End If
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") Then
                row("ShowMemoOnJournal") = -1
            Else
                row("ShowMemoOnJournal") = 0
            End If
            row("TEMemo") = DBNull.Value
            row("TEMemoExists") = 0
            dsVendorBill.Tables("TE").Rows.Add(row)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds an ExpenseLog row for a received goods line, linked to the bill by VendorGuid, with the
    ''' PO rate as ELCost and the received units as ELUnits.
    ''' </summary>
    Private Sub fp_AddNew2EL(ByVal gRow As DataGridItem, Optional ByVal sID As String = "")
        Dim row As Data.DataRow
        Try
            row = dsVendorBill.Tables("EL").NewRow
            row("ELID") = System.Guid.NewGuid()
            row("EmployeeID") = TxtAjxVendor.Text
            row("ExpID") = CType(gRow.FindControl("ItemID"), Label).Text
            row("ELDescription") = CType(gRow.FindControl("Description"), Label).Text
            row("ELCost") = CType(gRow.FindControl("Rate"), Label).Text
            row("ELBillable") = CInt(fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Expense", CType(gRow.FindControl("ProjectID"), Label).Text))
            row("ELDate") = CType(ff_ReceiveDate(), Date)
            row("ELUnits") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
            row("isSub") = -1
            row("VendorBillID") = VendorGuid
            row("ExpType") = fp_getExpenseType(CType(row("ExpID"), String))
            row("ProjectID") = CType(gRow.FindControl("ProjectID"), Label).Text
            row("LastUpdated") = DateTime.UtcNow
            Dim intApproveEL As Integer = CType(gf_ExecuteQueryScalar("SELECT AutoApproveEL FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection)), Integer)
            row("ELBilled") = "N"
            If intApproveEL = -1 Then
                row("ApprovalStatus") = 2
                row("ApprovedBy") = Session("gs_UserID")
                row("ELPosted") = -1
            Else
                row("ApprovedBy") = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "';", CType(Session("cnGlobal"), OleDb.OleDbConnection))
                row("ELPosted") = 0
            End If
            row("CreatedOn") = Now
            row("Other1") = fp_getELMarkup("Other1", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            row("Other2") = fp_getELMarkup("Other2", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            row("Other3") = fp_getELMarkup("Other3", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)

            Dim costBillSFE As Boolean = False
            Dim billRate As Double
            Dim costRate As Double
            Dim MU As Double
            Dim tAx1 As Double
            Dim tax2 As Double
            Dim tax3 As Double
            Dim Reimbur As Integer
            ' A fee-schedule match supplies the markup, reimbursable flag and taxes. Otherwise
            ' each is read from the Expense record, with blanks read as 0 and reimbursable as 0 or
            ' -1.
            costBillSFE = fp_getRatesfromEFS(CType(gRow.FindControl("ProjectID"), Label).Text, CType(row("EmployeeID"), String), CType(row("ExpID"), String), billRate, costRate, MU, tAx1, tax2, tax3, Reimbur)
            If costBillSFE = True Then
                row("ELMarkup") = MU
                row("Reimbursable") = Reimbur
                row("ELTax1") = tAx1
                row("ELTax2") = tax2
                row("ELTax3") = tax3
            Else
                row("ELMarkup") = fp_getELMarkup("ExpMarkup", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                row("Reimbursable") = fp_getReimbStatus("Reimbursable", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                row("ELTax1") = fp_getELMarkup("Tax1_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                row("ELTax2") = fp_getELMarkup("Tax2_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
                row("ELTax3") = fp_getELMarkup("Tax3_Rate", "Expense", "ExpID", CType(gRow.FindControl("ItemID"), Label).Text)
            End If

            ' Charge = cost × units × (1 + markup%) × (1 + total tax%). For example, cost 20, 3
            ' units, markup 10 and taxes 5+2+0 give 20 × 3 × 1.10 × 1.07 = 70.62. For a tax-exempt
            ' project the taxes are zeroed and the tax factor is left out, giving 66.
            Dim dblMU As Double = CType(row("ELMarkup"), Double)
            dblMU = 1 + (dblMU / 100)
            Dim dblCost As Double = CType(row("ELCost"), Double)
            Dim dblUnits As Double = CType(row("ELUnits"), Double)
            Dim dblTAXs As Double = CType(row("ELTax1") + row("ELTax2") + row("ELTax3"), Double)
            dblTAXs = 1 + (dblTAXs / 100)

            If ff_IsProjectTaxExempted(CType(gRow.FindControl("ProjectID"), Label).Text) Then
                row("ELTax1") = 0
                row("ELTax2") = 0
                row("ELTax3") = 0
                row("ELChgAmt") = (dblCost * dblUnits * dblMU)
            Else
                row("ELChgAmt") = (dblCost * dblUnits * dblMU * dblTAXs)
            End If
            Try
                ' When the project's ExpPartofContract is "-1", ELXtra is 0; otherwise it takes
                ' the item's billable status (0 or -1). If this lookup fails, ELXtra is left unset
                ' and the row is still added.
                Dim lsSQL As String = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & CType(gRow.FindControl("ProjectID"), Label).Text & "'"
                Dim strValue As String
                strValue = gf_ExecuteQueryScalar(lsSQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                If strValue = "-1" Then
                    row("ELXtra") = 0
                Else
                    row("ELXtra") = CInt(fp_getBillableStatus2(CType(gRow.FindControl("ItemID"), Label).Text, "Expense", CType(gRow.FindControl("ProjectID"), Label).Text))
                End If
            Catch ex As Exception

            End Try
            row("ELMemo") = DBNull.Value
            row("ELMemoFlag") = 0
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONINVOICES", "-1", False, "") Then
                row("ShowMemoOnInvoice") = -1
            Else
                row("ShowMemoOnInvoice") = 0
            End If
            If gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "FRMTIMECARDMEMO_MEMOONJOURNAL", "0", False, "") Then
                row("ShowMemoOnJournal") = -1
            Else
                row("ShowMemoOnJournal") = 0
            End If
            dsVendorBill.Tables("EL").Rows.Add(row)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True when the project's NoTax is anything other than 0; False when it is 0 or the lookup
    ''' throws.
    ''' </summary>
    Function ff_IsProjectTaxExempted(ByVal strProjectID As String) As Boolean
        Dim lsSQLcmd As String
        Dim lblTax As Boolean
        Try
            lsSQLcmd = "SELECT NoTax FROM Project WHERE ProjectID='" & strProjectID.Trim & "';"
            If gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection)) = 0 Then
                lblTax = False
            Else
                lblTax = True
            End If

        Catch ex As Exception
        End Try
        Return lblTax
    End Function
    ''' <summary>
    ''' Returns "0" only for a stored 0; any other result, blank included, becomes -1.
    ''' </summary>
    Private Function fp_getReimbStatus(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim lsSQLcmd As String
        Dim lsReimbStatus As String
        Try
            lsSQLcmd = ""
            lsSQLcmd = "Select " & returnField & " from " & tbl & " where " & pID & "='" & value & "'"
            lsReimbStatus = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If lsReimbStatus = "0" Then Return lsReimbStatus Else lsReimbStatus = -1
        Catch exc As Exception
        End Try
        Return lsReimbStatus
    End Function

    ''' <summary>
    ''' Reads one column for a key. Other1 to Other3 come back as stored; any other field that is
    ''' Nothing or blank becomes 0. If the query throws, the function returns Nothing.
    ''' </summary>
    Private Function fp_getELMarkup(ByVal returnField As String, ByVal tbl As String, ByVal pID As String, ByVal value As String) As String
        Dim lsSQLcmd As String
        Dim lsMarkup As String
        Try
            lsSQLcmd = ""
            lsSQLcmd = "Select " & returnField & " from " & tbl & " where " & pID & "='" & value & "'"
            lsMarkup = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            If returnField.Contains("Other") Then Return lsMarkup
            If lsMarkup Is Nothing Then lsMarkup = 0
            If lsMarkup.Trim = "" Then lsMarkup = 0
            Return lsMarkup
        Catch exc As Exception
        End Try

    End Function

    ''' <summary>
    ''' A blank expType becomes 0.
    ''' </summary>
    Private Function fp_getExpenseType(ByVal expID As String) As String
        Dim lssql As String = "select expType from expense where ExpID='" & expID & "';"
        Dim lsReturn As Object = gf_ExecuteQueryScalar(lssql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        If lsReturn = String.Empty Then Return 0
        Return lsReturn
    End Function
    ''' <summary>
    ''' Works out whether an activity (ControlType 2) or an expense (ControlType 3) is billable for
    ''' a project, returning "0" or "-1". If the project has any ProjectControl rows of that type,
    ''' this item's ProjectControl entry decides. If there is no entry for the item, or the project
    ''' has no controls, the item's own flag is used. Any non-zero value becomes -1.
    ''' </summary>
    Private Function fp_getBillableStatus2(ByVal pID As String, ByVal tbl As String, ByVal sProjectID As String) As String
        Dim lsSQLcmd As String = ""
        Dim blnFound As Boolean
        Dim blnEmpFound As Boolean
        Dim sValue As String

        Try
            Select Case tbl.ToUpper
                Case "ACTIVITY"
                    blnFound = True
                    'Check for activityControl in project level.
                    Dim ls_SQL As String
                    Dim ls_Value As String

                    ls_SQL = "SELECT Count(ProjectID) FROM ProjectControl "
                    ls_SQL &= "WHERE ProjectID = '" & sProjectID & "' AND "
                    ls_SQL &= "ControlType = 2;"
                    ls_Value = gf_ExecuteQueryScalar(ls_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                    ' A non-blank, non-zero count means the project sets its own billable flags
                    ' for this kind of item.
                    If Not ls_Value = "" And Not ls_Value = "0" Then
                        blnFound = True

                        lsSQLcmd = "SELECT ProjectControl.Billable FROM Activity INNER JOIN "
                        lsSQLcmd &= " ProjectControl ON Activity.ActivityID = ProjectControl.ControlID "
                        lsSQLcmd &= " WHERE (ProjectControl.ControlType=2 AND projectControl.ProjectID='" & sProjectID & "' AND "
                        lsSQLcmd &= "Activity.ActivityID='" & pID & "');"
                    Else
                        lsSQLcmd = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    End If
                Case "EXPENSE"
                    'Check for activityControl in project level.
                    Dim ls_SQL As String
                    Dim ls_Value As String

                    ls_SQL = "SELECT Count(ProjectID) FROM ProjectControl "
                    ls_SQL &= "WHERE ProjectID = '" & sProjectID & "' AND "
                    ls_SQL &= "ControlType = 3;"
                    ls_Value = gf_ExecuteQueryScalar(ls_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                    If Not ls_Value = "" And Not ls_Value = "0" Then
                        blnFound = True

                        lsSQLcmd = "SELECT ProjectControl.Billable FROM EXPENSE INNER JOIN "
                        lsSQLcmd &= " ProjectControl ON EXPENSE.ExpID = ProjectControl.ControlID "
                        lsSQLcmd &= " WHERE (ProjectControl.ControlType=3 AND ProjectControl.ProjectID='" & sProjectID & "' AND "
                        lsSQLcmd &= "EXPENSE.ExpID ='" & pID & "');"
                    Else
                        lsSQLcmd = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If
            End Select

            If blnFound Then
                sValue = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                ' A project with controls but no entry for this item falls back to the item's own
                ' flag.
                If sValue = "" Then
                    If tbl.ToUpper = "ACTIVITY" Then
                        lsSQLcmd = "Select ActivityBillable from Activity where ActivityID='" & pID & "'"
                    ElseIf tbl.ToUpper = "EXPENSE" Then
                        lsSQLcmd = "Select ExpBillable from expense where ExpID='" & pID & "'"
                    End If
                End If
            End If

            Dim lsBillableStatus As String = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("CnGlobal"), OleDb.OleDbConnection))
            If Not lsBillableStatus = "0" Then lsBillableStatus = -1

            ' Employee control can then override the result. When the flag from
            ' fp_getUserSecurity_VBill does not skip it, security is on and the user is not
            ' SUPERVISOR, an EmployeeControl entry for the current user and this item replaces the
            ' result. For example, a project entry of 0 and an employee entry of 1 return "-1".
            If Session("giVBRI_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                'Check Employee control if employee control applied block should return Employee control billable status overriding anyother billable status.
                Dim ls_SQL As String
                Dim ls_Value As String
                Select Case tbl.ToUpper
                    Case "ACTIVITY"
                        ls_SQL = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        ls_SQL &= "WHERE EmployeeID = '" & Session("gs_UserID") & "' AND "
                        ls_SQL &= "ControlType = 2;"
                        ls_Value = gf_ExecuteQueryScalar(ls_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))

                        If Not ls_Value = "" And Not ls_Value = "0" Then
                            blnEmpFound = True
                            lsSQLcmd = "SELECT EmployeeControl.Billable FROM Activity INNER JOIN "
                            lsSQLcmd &= " EmployeeControl ON Activity.ActivityID = EmployeeControl.ControlID "
                            lsSQLcmd &= " WHERE (EmployeeControl.ControlType=2 AND EmployeeControl.EmployeeID='" & Session("gs_UserID") & "' AND Activity.ActivityID='" & pID & "');"
                        End If
                    Case "EXPENSE"
                        ls_SQL = "SELECT Count(EmployeeID) FROM EmployeeControl "
                        ls_SQL &= "WHERE EmployeeID = '" & Session("gs_UserID") & "' AND "
                        ls_SQL &= "ControlType = 3;"
                        ls_Value = gf_ExecuteQueryScalar(ls_SQL, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                        If Not ls_Value = "" And Not ls_Value = "0" Then
                            blnEmpFound = True
                            lsSQLcmd = "SELECT EmployeeControl.Billable FROM EXPENSE INNER JOIN "
                            lsSQLcmd &= " EmployeeControl ON EXPENSE.ExpID = EmployeeControl.ControlID "
                            lsSQLcmd &= " WHERE (EmployeeControl.ControlType=3 AND EmployeeControl.EmployeeID='" & Session("gs_UserID") & "' AND EXPENSE.ExpID ='" & pID & "');"
                        End If
                End Select

                If blnEmpFound Then
                    ' A blank employee entry leaves the result from the project or item in place.
                    If Not gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("CnGlobal"), OleDb.OleDbConnection)) = "" Then
                        lsBillableStatus = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("CnGlobal"), OleDb.OleDbConnection))
                        If Not lsBillableStatus = "0" Then lsBillableStatus = -1

                        Return lsBillableStatus
                    End If
                End If
            End If
            Return lsBillableStatus

        Catch ex As Exception
        End Try
    End Function
    ''' <summary>
    ''' Stores the clicked column and flips the shared direction, so clicks alternate between
    ''' ascending and descending whichever column is clicked.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPODetail.SortCommand
        Try
            sortfield = e.SortExpression
            Session("sortfield_PODetailRecieveItems") = sortfield
            toggle = Not toggle
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & TxtBxAjxListPON.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)).ToString, GridPODetail.CurrentPageIndex)
        Catch exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Saves the checked rows, then registers the success message; lnkSave_Click saves without
    ''' showing it.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_Save()
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Data Updated successfully!'); </script>")
    End Sub

    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_Save()
    End Sub
    ''' <summary>
    ''' Clears the header fields and resets the date to today; used when the PO has no rows left to
    ''' show.
    ''' </summary>
    Private Sub fp_ClearControls()
        TxtAjxVendor.Text = ""
        cmbShipTo.SelectedIndex = 0
        txtShipToAjx.Text = ""
        txtShipAddress.Text = ""
        cmbDay.SelectedValue = Today.Day
        cmbMonth.SelectedValue = Today.Month
        cmbYear.SelectedValue = Today.Year
    End Sub
    ''' <summary>
    ''' CheckBox1 switches between two entry modes. When checked, grid column 0 is shown, column 1
    ''' is hidden, and the save controls are enabled for multi-row entry through fp_Save. When
    ''' unchecked, the columns swap back and saving goes through row edit and UpdateCommand. Edit
    ''' mode is cancelled and the grid rebound so that ItemDataBound applies the new mode.
    ''' </summary>
    Protected Sub CheckBox1_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBox1.CheckedChanged
        If CheckBox1.Checked = True Then
            GridPODetail.Columns(1).Visible = False
            GridPODetail.Columns(0).Visible = True
            cmdSave.Enabled = True
            lnkSave.Enabled = True
        Else
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            GridPODetail.Columns(1).Visible = True
            GridPODetail.Columns(0).Visible = False
        End If

        GridPODetail.EditItemIndex = -1
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
    End Sub

    Protected Sub GridPODetail_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GridPODetail.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Rebinds so that fp_BindGrid and ff_GetRICountQury read the new show-all state.
    ''' </summary>
    Protected Sub chkShowAll_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkShowAll.CheckedChanged
        fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
    End Sub

    ''' <summary>
    ''' The new index must be set before fp_BindGrid, which reads CurrentPageIndex.
    ''' </summary>
    Protected Sub GridPODetail_PageIndexChanged(ByVal source As System.Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles GridPODetail.PageIndexChanged
        Try
            GridPODetail.CurrentPageIndex = e.NewPageIndex
            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)

            GridPODetail.SelectedIndex = -1
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' On Error Resume Next keeps a failure here from stopping the close. When called from PO
    ''' history, only the client close script is registered. Otherwise the script is registered and,
    ''' if FROM_PO is True (cmdSubmit_Click sets it), the flag is cleared and the browser is sent to
    ''' the PO page.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        If Request.Params.Get("RIcaldFrm") <> Nothing Then
            If Request.Params.Get("RIcaldFrm") = "POHistry" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> LogoutNavigator(true); </script>")
                Exit Sub
            End If
        End If
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")

        If Session("FROM_PO") = True Then
            Session("FROM_PO") = Nothing
            Response.Redirect("../PurchaseOrder/PurchaseOrder.aspx")
        End If
    End Sub

    Protected Sub LnlClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        cmdClose_Click(Nothing, Nothing)
    End Sub
    ''' <summary>
    ''' Looks for rates in the project's fee schedule, counting it only when its status is not
    ''' 'InActive'. A detail row matches when its activity is this one directly or through an
    ''' activity group, and its employee is this vendor directly or through an employee group. The
    ''' first match sets both ByRef rates and returns True; GoTo leaves the Try, so Finally still
    ''' closes the reader. Without a match, the Activity table's rates are set and False is
    ''' returned.
    ''' </summary>
    Private Function fp_getRatesfromSFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ActivityId As String, ByRef billRate As Double, ByRef CostRate As Double) As Boolean
        'returns true is rates are found from the schedule, else returns false
        Dim flagCheckRates As Boolean
        Dim lsSQLcmd As String
        Dim objLoadCmd As OleDbCommand
        Dim ObjLDR As OleDbDataReader
        Try
            lsSQLcmd = " SELECT Project.FSID FROM Project INNER JOIN FeeSchedule "
            lsSQLcmd &= " ON (Project.FSID = FeeSchedule.FSID and FeeSchedule.status <> 'InActive' "
            lsSQLcmd &= " and Project.ProjectID='" & sProjectID & "') "
            Dim objFSID As Object = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' An empty result means the project has no usable schedule, so the code goes straight
            ' to the Activity rates.
            If Not objFSID = "" Then

                lsSQLcmd = " SELECT fsd.FSID, fsd.ActivityID, fsd.FSBillRate , fsd.FSCostRate, fsd.FSOTMulti, "
                lsSQLcmd &= "fsd.EmployeeID, fsd.FSDirectMulti, fsd.EGID, fsd.AGID, fsd.FSBRMarkup, fsd.FSMinHours, fsd.FSMemo,"
                lsSQLcmd &= "ActivityGroupDetail.ActivityID , EmployeeGroupDetail.EmployeeID, "
                lsSQLcmd &= "Employee.EmpBillRate, Employee.EmpCostRate*Employee.OverheadFactor AS EmpCostRate,  "
                lsSQLcmd &= "Employee.EmpOTBillRate, Employee_1.EmpBillRate, Employee_1.EmpOTCostRate*Employee_1.OverheadFactor AS EmpOTCostRate "
                lsSQLcmd &= " FROM Employee RIGHT JOIN (((FeeScheduleDetail AS fsd LEFT JOIN ActivityGroupDetail "
                lsSQLcmd &= "ON fsd.AGID = ActivityGroupDetail.AGID) LEFT JOIN EmployeeGroupDetail ON "
                lsSQLcmd &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                lsSQLcmd &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                lsSQLcmd &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                lsSQLcmd &= " WHERE ((FSID = '" & objFSID.ToString & "') "
                lsSQLcmd &= " AND ((fsd.ActivityID = '" & Trim(ActivityId) & "' OR "
                lsSQLcmd &= "ActivityGroupDetail.ActivityID = '" & Trim(ActivityId) & "') AND "
                lsSQLcmd &= "(fsd.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "' OR "
                lsSQLcmd &= "EmployeeGroupDetail.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "')));"

                objLoadCmd = New OleDbCommand(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                ObjLDR = objLoadCmd.ExecuteReader()
                While (ObjLDR.Read())
                    billRate = CType(ObjLDR("FSBillRate"), Double)
                    CostRate = CType(ObjLDR("FSCostRate"), Double)

                    flagCheckRates = True
                    GoTo B
                End While
                ObjLDR.Close()
            End If

            lsSQLcmd = "Select AC_CostRate, AC_BillRate from Activity where ActivityID='" & ActivityId & "'"
            objLoadCmd = New OleDbCommand(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ObjLDR = objLoadCmd.ExecuteReader()
            While (ObjLDR.Read())
                billRate = CType(ObjLDR("AC_BillRate"), Double)
                CostRate = CType(ObjLDR("AC_CostRate"), Double)
            End While
            flagCheckRates = False

        Catch exc As Exception
        Finally
            If ObjLDR IsNot Nothing Then ObjLDR.Close()
        End Try
B:      Return flagCheckRates
    End Function
    ''' <summary>
    ''' The same lookup for expenses, using the project's expense fee schedule; a match also sets
    ''' the markup, the three tax rates and Reimbursable, and returns True. The fallback reads cost,
    ''' markup and taxes from Expense but not Reimbursable, and returns False, so fp_AddNew2EL reads
    ''' those values again itself.
    ''' </summary>
    Private Function fp_getRatesfromEFS(ByVal sProjectID As String, ByVal sEmployeeID As String, ByVal ExpenseId As String, ByRef billRate As Double, ByRef CostRate As Double, ByRef MU As Double, ByRef TAx1 As Double, ByRef tax2 As Double, ByRef tax3 As Double, ByRef Reimbur As Integer) As Boolean
        'returns true is rates are found from the schedule, else returns false
        Dim flagCheckRates As Boolean
        Dim lsSQLcmd As String
        Dim objLoadCmd As OleDbCommand
        Dim ObjLDR As OleDbDataReader
        Try

            lsSQLcmd = " SELECT Project.FSExpID FROM Project INNER JOIN FeeScheduleExp "
            lsSQLcmd &= " ON (Project.FSExpID = FeeScheduleExp.FSExpID and FeeScheduleExp.status<>'inactive' "
            lsSQLcmd &= " and Project.ProjectID='" & sProjectID & "') "

            Dim objFSID As Object = gf_ExecuteQueryScalar(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))

            If Not objFSID = "" Then
                lsSQLcmd = "SELECT fsd.FSExpID, fsd.ExpID, fsd.ExpCost, fsd.Amount, fsd.FSExpMarkup, fsd.Reimbursable, "
                lsSQLcmd &= "fsd.EmployeeID, fsd.Tax1_Rate, fsd.Tax2_Rate, fsd.Tax3_Rate, fsd.EGID, fsd.XGID, "
                lsSQLcmd &= "ExpenseGroupDetail.ExpID , EmployeeGroupDetail.EmployeeID "
                lsSQLcmd &= " FROM Employee RIGHT JOIN (((FeeScheduleDetailExp AS fsd LEFT JOIN ExpenseGroupDetail "
                lsSQLcmd &= "ON fsd.XGID = ExpenseGroupDetail.XGID) LEFT JOIN EmployeeGroupDetail ON "
                lsSQLcmd &= "fsd.EGID = EmployeeGroupDetail.EGID) LEFT JOIN Employee AS Employee_1 ON "
                lsSQLcmd &= "fsd.EmployeeID = Employee_1.EmployeeID) ON "
                lsSQLcmd &= "Employee.EmployeeID = EmployeeGroupDetail.EmployeeID "
                lsSQLcmd &= " WHERE ((FSExpID = '" & objFSID.ToString & "') "
                lsSQLcmd &= " AND ((fsd.ExpID = '" & Trim(ExpenseId) & "' OR "
                lsSQLcmd &= "ExpenseGroupDetail.ExpID = '" & Trim(ExpenseId) & "') AND "
                lsSQLcmd &= "(fsd.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "' OR "
                lsSQLcmd &= "EmployeeGroupDetail.EmployeeID = '" & Trim(sEmployeeID).Replace("'", "''") & "')));"

                objLoadCmd = New OleDbCommand(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
                ObjLDR = objLoadCmd.ExecuteReader()
                While (ObjLDR.Read())
                    billRate = CType((ObjLDR("Amount")), Double)
                    CostRate = CType(ObjLDR("ExpCost"), Double)
                    MU = CType(ObjLDR("FSExpMarkup"), Double)
                    TAx1 = CType(ObjLDR("Tax1_Rate"), Double)
                    tax2 = CType(ObjLDR("Tax2_Rate"), Double)
                    tax3 = CType(ObjLDR("Tax3_Rate"), Double)
                    Reimbur = CType(ObjLDR("Reimbursable"), Integer)

                    flagCheckRates = True
                    GoTo B
                End While
                ObjLDR.Close()
            End If

            lsSQLcmd = "Select ExpCost, ExpMarkup, Tax1_Rate, Tax2_Rate, Tax3_Rate from Expense where ExpID='" & ExpenseId & "'"
            objLoadCmd = New OleDbCommand(lsSQLcmd, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ObjLDR = objLoadCmd.ExecuteReader()
            While (ObjLDR.Read())
                CostRate = CType(ObjLDR("ExpCost"), Double)
                MU = CType(ObjLDR("ExpMarkup"), Double)
                TAx1 = CType(ObjLDR("Tax1_Rate"), Double)
                tax2 = CType(ObjLDR("Tax2_Rate"), Double)
                tax3 = CType(ObjLDR("Tax3_Rate"), Double)
            End While
            flagCheckRates = False

        Catch exc As Exception
        Finally
            If ObjLDR IsNot Nothing Then ObjLDR.Close()
        End Try
B:      Return flagCheckRates
    End Function

    ''' <summary>
    ''' The report reads the PO number from Session.
    ''' </summary>
    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim()
        gp_OpenReport("Purchase Orders Received Details", Session, Page, True, False)
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim()
        gp_OpenReport("Purchase Orders Received Details", Session, Page, True, False)
    End Sub

    ''' <summary>
    ''' Saves every checked grid row with units in a single pass. A receive date on or before the
    ''' closing date is rejected, so a closing date of the 31st blocks a receive dated the 31st.
    ''' Nothing happens unless at least one ChckApply box is ticked. All rows saved together share
    ''' one vendor bill, because fp_GenerateBills runs once before the loop.
    ''' </summary>
    Private Sub fp_Save()

        Dim DT As New DataTable
        Dim objDataAdapter As OleDbDataAdapter = Nothing
        Dim blnchkchk As Boolean = False
        Try
            If CType(ff_ReceiveDate(), Date) <= Session("gs_ClosingDate") Then
                Page.ClientScript.RegisterStartupScript(GetType(PurchaseOrder_RecieveItemsCreateVendorBill), "Alert Message", "<script language=Javascript> alert('Receive Item date cannot be older than the closing date.'); </script>")
                Exit Sub
            End If
            For Each chkRow As DataGridItem In GridPODetail.Items
                If CType(chkRow.FindControl("ChckApply"), CheckBox).Checked Then
                    blnchkchk = True
                    Exit For
                End If
            Next
            If blnchkchk Then
                If ChkBxCreateVndrBill.Checked = True Then fp_GenerateBills()
            Else : Exit Sub
            End If
            Dim strSQL As String = "SELECT * FROM PurchaseOrderReceived WHERE 1=2;"
            objDataAdapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            Dim cmdbldr As OleDbCommandBuilder = New OleDbCommandBuilder(objDataAdapter)
            ' 2. get RI for the selected Item of the PO.
            objDataAdapter.Fill(DT)
            ' 5. Insert the RI record for the selected Item of the PO.
            Dim gRow As DataGridItem = Nothing
            For Each gRow In GridPODetail.Items
                ' Rows with a blank units box are skipped even when ticked.
                If Not (CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim = String.Empty Or CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text.Trim Is DBNull.Value) Then
                    If CType(gRow.FindControl("ChckApply"), CheckBox).Checked Then
                        Dim objRow As DataRow = DT.NewRow()
                        Dim guidPOrCURow As Guid = Guid.NewGuid()
                        objRow("POReceiveID") = guidPOrCURow
                        objRow("PODetailID") = CType(gRow.FindControl("PODetailID"), Label).Text
                        objRow("UnitsReceived") = CType(gRow.FindControl("TxtBxunitsRcvd"), TextBox).Text
                        objRow("DateReceived") = CType(ff_ReceiveDate(), Date)
                        objRow("LastUpdated") = DateTime.UtcNow
                        ' The memo goes only to the row whose PODetailID matches the hidden ID
                        ' box, with apostrophes removed.
                        If TxtBxID_Hidden.Text.Trim = CType(gRow.FindControl("PODetailID"), Label).Text.Trim Then objRow("PORMemo") = txtMemo.Text.Replace("'", "")
                        If ChkBxCreateVndrBill.Checked = True Then
                            objRow("VendorBillID") = VendorGuid
                            If CType(gRow.FindControl("ChckBxSrvcExp"), CheckBox).Checked Then
                                ' Add at TIme Entry
                                fp_AddNew2TE(gRow)
                            Else
                                ' Add at Expense 
                                fp_AddNew2EL(gRow)
                            End If
                        End If
                        DT.Rows.Add(objRow)
                    End If
                End If

            Next
            ' The bill, expense and time rows are written before the received rows that carry the
            ' bill key, and then the adapters are released.
            If ChkBxCreateVndrBill.Checked = True Then
                daVendorBill.Update(dsVendorBill.Tables("VendorBill"))
                daExpenseLog.Update(dsVendorBill.Tables("EL"))
                daTimeEntry.Update(dsVendorBill.Tables("TE"))
                daVendorBill.Dispose()
                daVendorBill = Nothing
                daExpenseLog.Dispose()
                daExpenseLog = Nothing
                daTimeEntry.Dispose()
                daTimeEntry = Nothing
            End If
            '3. Update the Purchase Order Received 
            objDataAdapter.Update(DT)
            ' Logging errors are ignored so that they do not interrupt a save that has already
            ' been written.
            Try
                ControlHoursChecker.WriteToEventLogFile(CType(Session("gs_UserID").ToString, String), "Received Items", "Modify", TxtBxAjxListPON.Text & " -- " & TxtAjxVendor.Text)
            Catch ex As Exception
            End Try
            ' Bill creation is unticked after each save, so a bill has to be requested again for
            ' the next receive.
            ChkBxCreateVndrBill.Checked = False
            GridPODetail.EditItemIndex = -1

            fp_BindGrid(gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & IIf(TxtBxAjxListPON.Text <> "", TxtBxAjxListPON.Text.Replace("'", "''"), TxtBxAjxListPON.Text.Replace("'", "''")) & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), GridPODetail.CurrentPageIndex)
            ' The PO lookup list is rebuilt because a fully received PO drops out of it unless
            ' show-all is set.
            Call fp_FillPOAjaxDD()
            If GridPODetail.Items.Count = 0 Then
                TxtBxAjxListPON.Text = ""
                fp_ClearControls()
            End If
            objDataAdapter.Dispose()
            objDataAdapter = Nothing
            DT.Dispose()
            DT = Nothing
            VendorGuid = Nothing
        Catch ex As Exception
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Sends the PO to the shared submit form with the values fp_FillPurchaseOrder stored in
    ''' ViewState. The PO number kept in Session lets fp_showFirstRecordOnlOad reload it on return,
    ''' and FROM_PO makes cmdClose_Click go back to the PO page.
    ''' </summary>
    Protected Sub cmdSubmit_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSubmit.Click
        Session("FrmSubmitShowtheSubmitedOneRI") = TxtBxAjxListPON.Text
        Session("FROM_PO") = True

        Response.Redirect("../TimeExpense/SubmitForm.aspx?pPOID=" & Me.ViewState("POID_RI") & "&pPO_ApprovalStatus=" & Me.ViewState("ApprovalStatus_RI") &
                           "&pPO_ApprovedBy=" & Me.ViewState("ApprovedBy_RI") & "&pShipToAdres_ProjCliOrCliCon=" & Me.ViewState("ShipToAdres_ProjCliOrCliCon_RI") &
                           "&pCalledFrmRI=" & "RI")

    End Sub

End Class
End Namespace
