' Imports received purchase order items that have no vendor bill yet into the current vendor bill.
' cmdPnlOk_Click opens the PO panel, and fp_displayRecivedItems lists the vendor's POs with
' unbilled receipts. cmdOk_Click or lnkOk_Click then checks permissions and joins the checked
' POIDs into provider-specific GUID literals for fp_fillItemReceivedWithoutBill. That method adds
' each received detail line as an expense or activity line, then stamps its receipts with the
' bill's VendorBillID. Every step shares the Session connection, the "gs_DataProvider" setting,
' the blnIsClosed flag and the edit form's text boxes, which hold each line's values before it is
' added.
Imports System.Data.OleDb
Imports System.Math
Imports System.Web.HttpContext
Imports System.Web.UI.WebControls

Namespace RenneLin
    Partial Public Class frmVendorBills
        Inherits System.Web.UI.Page
        Implements System.Web.SessionState.IRequiresSessionState

        ''' <summary>
        ''' POIDsSelected must be a comma-separated list of ready-made GUID literals, because it is
        ''' spliced directly into the IN clause. Callers build it in the provider's own literal
        ''' form.
        ''' </summary>
        Private Sub fp_fillItemReceivedWithoutBill(ByVal POIDsSelected As String)

            Try
                Dim strSql As String = ""
                Dim strSql1 As String = ""
                Dim mystrPODetailIDs As String = ""
                ' The subquery sums only receipts whose VendorBillID is NULL, so units already on
                ' a bill are left out. For example, unbilled receipts of 3 and 2 on one detail
                ' line give Units 5. The RecievedUnits > 0 filter drops lines with nothing
                ' pending. The constant columns give each row the same shape as a bill line row.
                strSql1 = "SELECT [PurchaseOrderDetail].[PODetailID],'NULL' AS gID, " & _
                         "[PurchaseOrderDetail].[ItemID] AS ItemID, [PurchaseOrderDetail].[ProjectID], " & _
                         "[PurchaseOrderDetail].[Description], [PurchaseOrderDetail].[Rate] AS cost, " & _
                         "'' AS dDate, myPurchaseOrderReceivedTable.RecievedUnits AS Units, '0' AS BillNumber, " & _
                         "'NULL' AS VendorBillID, '' AS bMemo ,'' as IsService,0 AS Xtra, " & _
                         "ItemType as Type, 1 as ApprovalStatus,'' as BillStatus,'' as ApprovedBy, '' as approved,'' as EmployeeID " & _
                         "FROM PurchaseOrderDetail " & _
                         "LEFT JOIN (SELECT Sum(UnitsReceived) as RecievedUnits, PODetailID, VendorBillID " & _
                         "FROM PurchaseOrderReceived where PurchaseOrderReceived.VendorBillID is NULL " & _
                         "GROUP BY PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable " & _
                         "ON PurchaseOrderDetail.PODetailID=myPurchaseOrderReceivedTable.PODetailID " & _
                         "where PurchaseOrderDetail.POID in (" & POIDsSelected & ")" & _
                         " AND RecievedUnits > 0 "


                Dim ds As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql1, 1, 10, CInt(Session("MaximumRecords")), True)
                Dim strColExp As String = "Units*Cost"
                ' The expression column computes Units times cost per row, so 5 units at a rate of
                ' 12.5 give an Amount of 62.5.
                Dim ColExp As New DataColumn("Amount", Type.GetType("System.Double"), strColExp)
                ds.Columns.Add(ColExp)


                ' When fp_AddinVendorBillTable leaves blnIsClosed set, the method returns before
                ' any line is added or any receipt is linked.
                Call fp_AddinVendorBillTable()
                If blnIsClosed Then
                    Exit Sub
                End If
                Dim sVendorBillID As String
                Dim i As Integer
                For i = 0 To ds.Rows.Count - 1
                    ' ItemType picks the route: 0 adds the row as an expense line and 1 as an
                    ' activity line. Rows with any other type are skipped, and their receipts stay
                    ' unlinked.
                    Dim TypeID As Integer = ds.Rows(i).Item("Type")
                    ds.Rows(i).Item("IsService") = TypeID

                    If (TypeID = 0) Then
                        ' The row's values are loaded into the edit controls ahead of the
                        ' fp_AddNew2EL call below, so these assignments must come first.
                        txtActivity.Text = ds.Rows(i).Item("ItemID")
                        TxtDescription.Text = ds.Rows(i).Item("Description")
                        txtrate.Text = ds.Rows(i).Item("cost")
                        ' Assigning DBNull.Value to a String Text property fails, so a null count
                        ' is written back as 0 first.
                        If ds.Rows(i).Item("Units") Is DBNull.Value Then
                            ds.Rows(i).Item("Units") = 0
                        End If
                        txtUnits.Text = ds.Rows(i).Item("Units")
                        txtProj.Text = ds.Rows(i).Item("ProjectID")
                        Dim strSqlpc As String
                        strSqlpc = "SELECT ExpPartofContract from PROJECT WHERE PROJECTID='" & Replace(txtProj.Text, "'", "''") & "'"
                        ' When the project's ExpPartofContract comes back as "-1", Xtra is
                        ' cleared. Otherwise Xtra follows the expense's billable status on this
                        ' project.
                        If gf_ExecuteQueryScalar(strSqlpc, CType(Session("CnGlobal"), OleDbConnection)) = "-1" Then
                            chkXtra.Checked = False
                        Else
                            If fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text) Then
                                chkXtra.Checked = True
                            Else
                                chkXtra.Checked = False
                            End If
                        End If
                        chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Expense", txtProj.Text)
                        Call fp_AddNew2EL(False)
                        strSql = ""
                        Try
                            ' Column 0 of the query is PODetailID, and this line-level ID decides
                            ' which receipts are linked.
                            Dim sGuidPODetailID As String = ds.Rows(i)(0).ToString()

                            ' JET gets a {guid {...}} literal; other providers get a quoted,
                            ' braced string. The leading space keeps the literal apart from the
                            ' "=" it follows.
                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                mystrPODetailIDs = " {guid {" & sGuidPODetailID & "}}"
                            Else
                                mystrPODetailIDs = " '{" & sGuidPODetailID & "}'"
                            End If

                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                ' The bill's ID is looked up by the bill number in txtBillNo. The
                                ' update text is the same for both providers; only the PODetailID
                                ' literal built above differs. The "VendorBillID is NULL"
                                ' condition leaves receipts already linked to a bill untouched.
                                strSql = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" + Replace(txtBillNo.Text, "'", "''") + "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & mystrPODetailIDs & " AND VendorBillID is NULL"
                            Else
                                strSql = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" + Replace(txtBillNo.Text, "'", "''") + "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & mystrPODetailIDs & " AND VendorBillID is NULL"
                            End If

                            ' An error while linking is caught and shown in an alert. The line added
                            ' above stays on the bill even if its receipts were not linked.
                            If gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strSql) = -1 Then Throw New Exception("Receipts not linked")
                        Catch ex As Exception
                            ' The script is registered under a fixed type and key.
                            ' ClientScriptManager ignores a second registration with the same
                            ' pair, so several failures in one request show a single alert.
                            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Unable to link the received items to the vendor bill.'); </script>")
                        Finally
                        End Try
                    ElseIf (TypeID = 1) Then
                        txtActivity.Text = ds.Rows(i).Item("ItemID")
                        TxtDescription.Text = ds.Rows(i).Item("Description")
                        txtrate.Text = ds.Rows(i).Item("cost")
                        If ds.Rows(i).Item("Units") Is DBNull.Value Then
                            ds.Rows(i).Item("Units") = 0
                        End If
                        txtUnits.Text = ds.Rows(i).Item("Units")
                        txtProj.Text = ds.Rows(i).Item("ProjectID")
                        chkXtra.Checked = False
                        chkBillable.Checked = fp_getBillableStatus2(txtActivity.Text, "Activity", txtProj.Text)

                        ' As with expenses, the text boxes filled above hold the line's values
                        ' when fp_AddNew2TE is called.
                        Call fp_AddNew2TE(False)
                        strSql = ""
                        Try
                            Dim sGuidPODetailID As String = ds.Rows(i)(0).ToString()

                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                mystrPODetailIDs = " {guid {" & sGuidPODetailID & "}}"
                            Else
                                mystrPODetailIDs = " '{" & sGuidPODetailID & "}'"
                            End If

                            If UCase(Session("gs_DataProvider")) = "JET" Then
                                strSql = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" + Replace(txtBillNo.Text, "'", "''") + "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & mystrPODetailIDs & " AND VendorBillID is NULL"
                            Else
                                strSql = "Update PurchaseOrderReceived set VendorBillID='{" & gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" + Replace(txtBillNo.Text, "'", "''") + "';", CType(Session("cnGlobal"), OleDbConnection)) & "}' Where PODetailID=" & mystrPODetailIDs & " AND VendorBillID is  NULL"
                            End If

                            If gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), strSql) = -1 Then Throw New Exception("Receipts not linked")
                        Catch ex As Exception
                            Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('Unable to link the received items to the vendor bill.'); </script>")
                        Finally
                        End Try
                    End If
                Next
                ' After all rows are processed, the bill ID is looked up again by bill number and
                ' the grid is refilled so the new lines appear.
                sVendorBillID = gf_ExecuteQueryScalar("SELECT VendorBillID FROM VendorBill WHERE BillNumber='" + Replace(txtBillNo.Text, "'", "''") + "';", CType(Session("cnGlobal"), OleDbConnection))
                Call fp_fillGrid(sVendorBillID, 0)
            Catch ex As Exception
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Places the PO panel and disables the bill panels so only the PO list can be used. It
        ''' then lists the vendor's unbilled POs and reruns the vendor change handler.
        ''' </summary>
        Protected Sub cmdPnlOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPnlOk.Click

            pnlPODetails.Style.Add("top", "130px")
            pnlPODetails.Style.Add("left", "245px")
            Panel3.Visible = False
            pnlPODetails.Visible = True
            Panel1.Enabled = False
            PanelAdEditSFSdetail.Enabled = False
            pnlBottom.Enabled = False
            Call fp_displayRecivedItems(txtVendorID.Text)
            txtVendorID_TextChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Lists a vendor's POs that have at least one detail line with an unbilled receipt group.
        ''' Receipts are grouped by PODetailID and VendorBillID, and the WHERE keeps the NULL-bill
        ''' group. A line with 4 units billed and 2 not billed therefore still shows its PO.
        ''' </summary>
        Private Sub fp_displayRecivedItems(ByVal sVendorID As String)
            Dim strSql As String
            strSql = "SELECT [PurchaseOrder].[POID],[PurchaseOrder].[PODate], "
            strSql = strSql & " [PurchaseOrder].[PONumber] FROM PurchaseOrder WHERE "
            strSql = strSql & " PurchaseOrder.POID IN (SELECT PurchaseOrderDetail.POID "
            strSql = strSql & " FROM PurchaseOrderDetail LEFT JOIN "
            strSql = strSql & "(SELECT Sum(UnitsReceived)  AS RecievedUnits,PODetailID,"
            strSql = strSql & "VendorBillID  FROM PurchaseOrderReceived  GROUP BY "
            strSql = strSql & "PODetailID,VendorBillID) AS myPurchaseOrderReceivedTable  ON   "
            strSql = strSql & "PurchaseOrderDetail.PODetailID = myPurchaseOrderReceivedTable.PODetailID "
            strSql = strSql & " WHERE ( (myPurchaseOrderReceivedTable.RecievedUnits>0)  AND "
            strSql = strSql & " (myPurchaseOrderReceivedTable.VendorBillID IS NULL))) AND "
            strSql = strSql & " PurchaseOrder.VendorID='" & Replace(sVendorID, "'", "''") & "';"

            Dim ds As DataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSql, 1, 10, CInt(Session("MaximumRecords")), True)
            gridPORecv.DataSource = ds
            gridPORecv.DataBind()
            ' The first PO is selected and its checkbox ticked, so pressing OK without changes
            ' imports that PO.
            If gridPORecv.Items.Count > 0 Then
                gridPORecv.SelectedIndex = 0
                CType(gridPORecv.Items(0).FindControl("chkSel"), CheckBox).Checked = True
            End If

        End Sub

        ''' <summary>
        ''' Restores the bill panels, hides Panel3 and sets hdnCancel to 1. It then reruns the
        ''' vendor change handler and returns focus to the vendor box.
        ''' </summary>
        Protected Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
            Panel3.Visible = False
            hdnCancel.Value = 1
            txtVendorID_TextChanged(Nothing, Nothing)
            txtVendorID.Focus()
        End Sub

        ''' <summary>
        ''' Closes the PO panel and shows and enables the bill panels again. It sets hdnCancel and
        ''' refreshes the vendor data without importing anything.
        ''' </summary>
        Protected Sub cmdPORecvClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPORecvClose.Click
            PanelAdEditSFSdetail.Visible = True
            Panel1.Visible = True
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
            Panel3.Visible = False
            pnlPODetails.Visible = False
            hdnCancel.Value = 1
            txtVendorID_TextChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' Does the same closing steps as cmdPORecvClose_Click, for the link control.
        ''' </summary>
        Protected Sub lnkPORecvClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPORecvClose.Click
            PanelAdEditSFSdetail.Visible = True
            Panel1.Visible = True
            Panel1.Enabled = True
            PanelAdEditSFSdetail.Enabled = True
            pnlBottom.Enabled = True
            Panel3.Visible = False
            pnlPODetails.Visible = False
            hdnCancel.Value = 1
            txtVendorID_TextChanged(Nothing, Nothing)
        End Sub

        ''' <summary>
        ''' The import is refused when the user may not import, or when the bill is approved (status
        ''' "2") and the user may not edit approved bills.
        ''' </summary>
        Protected Sub cmdOk_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdOk.Click
            If Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            Else
                Dim i As Integer = 0
                Panel1.Enabled = True
                PanelAdEditSFSdetail.Enabled = True
                pnlBottom.Enabled = True
                Panel3.Visible = False
                pnlPODetails.Visible = False
                PanelAdEditSFSdetail.Visible = True
                Dim strPOIDsSelected As String = ""
                ' Only a "True" value leads to collecting POs. "False" just sets hdnCancel, and
                ' any other value does neither.
                If HiddenFieldUnReceivedPOs.Value = "True" Then
                    For i = 0 To gridPORecv.Items.Count - 1
                        If CType(gridPORecv.Items(i).Cells(0).FindControl("chkSel"), CheckBox).Checked Then
                            ' For SQL, the grid's POID cell text is quoted and braced directly.
                            ' For other providers, fp_FormatPOID parses it first, and cells that
                            ' are not a GUID are skipped.
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                strPOIDsSelected = strPOIDsSelected & "'{" & Replace(gridPORecv.Items(i).Cells(3).Text, "'", "''") & "}'" & ","
                            Else
                                Dim sPOID As String = fp_FormatPOID(gridPORecv.Items(i).Cells(3).Text)
                                If sPOID IsNot Nothing Then
                                    strPOIDsSelected = strPOIDsSelected & "{guid {" & sPOID & "}}" & ","
                                End If
                            End If
                        End If
                    Next
                    ' The test is true whenever at least one POID was appended. Each POID ends
                    ' with a comma, so removing the last character turns "'{a}','{b}'," into
                    ' "'{a}','{b}'".
                    If Not (strPOIDsSelected.Trim = "") Or Not (strPOIDsSelected.Length = 0) Then
                        strPOIDsSelected = strPOIDsSelected.Remove((strPOIDsSelected.Length - 1), 1)
                        fp_fillItemReceivedWithoutBill(strPOIDsSelected)
                    End If
                ElseIf HiddenFieldUnReceivedPOs.Value = "False" Then
                    hdnCancel.Value = 1
                End If

                ' The vendor data is refreshed and btnAdd_Click runs only after something was
                ' imported.
                If Not (strPOIDsSelected.Trim = "") Or Not (strPOIDsSelected.Length = 0) Then
                    Call txtVendorID_TextChanged(Nothing, Nothing)
                    Call btnAdd_Click(Nothing, Nothing)
                End If

                ' If the bill turned out to be closed during the import, the closed-bill message
                ' panel is dismissed through its cancel handler.
                If blnIsClosed Then
                    Call BtnCancelPnlMsgOnbilled_Click(Nothing, Nothing)
                End If

                Call HideControls("Hide Edit Panel")
            End If

        End Sub

        ''' <summary>
        ''' Runs the same checks and import steps as cmdOk_Click, for the link control.
        ''' </summary>
        Protected Sub lnkOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkOk.Click
            If Session("giVB_AllowImport") = False Or (Session("giVB_AllowEditApproved") = False And Session("ApprovalStatusVB") = "2") Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(frmVendorBills), "Alert Message", "<script language=Javascript> alert('You do not have permission to Import or Updating an Approved Vendor Bill, Please contact your System Administrator.'); </script>")
            Else
                Dim i As Integer = 0
                Panel1.Enabled = True
                PanelAdEditSFSdetail.Enabled = True
                pnlBottom.Enabled = True
                Panel3.Visible = False
                pnlPODetails.Visible = False
                PanelAdEditSFSdetail.Visible = True
                Dim strPOIDsSelected As String = ""
                If HiddenFieldUnReceivedPOs.Value = "True" Then
                    For i = 0 To gridPORecv.Items.Count - 1
                        If CType(gridPORecv.Items(i).Cells(0).FindControl("chkSel"), CheckBox).Checked Then
                            If UCase(Session("gs_DataProvider")) = "SQL" Then
                                strPOIDsSelected = strPOIDsSelected & "'{" & Replace(gridPORecv.Items(i).Cells(3).Text, "'", "''") & "}'" & ","
                            Else
                                Dim sPOID As String = fp_FormatPOID(gridPORecv.Items(i).Cells(3).Text)
                                If sPOID IsNot Nothing Then
                                    strPOIDsSelected = strPOIDsSelected & "{guid {" & sPOID & "}}" & ","
                                End If
                            End If
                        End If
                    Next
                    If Not (strPOIDsSelected.Trim = "") Or Not (strPOIDsSelected.Length = 0) Then
                        strPOIDsSelected = strPOIDsSelected.Remove((strPOIDsSelected.Length - 1), 1)
                        fp_fillItemReceivedWithoutBill(strPOIDsSelected)
                    End If
                ElseIf HiddenFieldUnReceivedPOs.Value = "False" Then
                    hdnCancel.Value = 1
                End If

                If Not (strPOIDsSelected.Trim = "") Or Not (strPOIDsSelected.Length = 0) Then
                    Call txtVendorID_TextChanged(Nothing, Nothing)
                    Call btnAdd_Click(Nothing, Nothing)
                End If

                If blnIsClosed Then
                    Call BtnCancelPnlMsgOnbilled_Click(Nothing, Nothing)
                End If

                Call HideControls("Hide Edit Panel")
            End If

        End Sub

        ''' <summary>
        ''' Returns 0 when sID is an expense, 1 when it is an activity, and -1 when it is neither.
        ''' Expense is checked first, so an ID found in both tables counts as an expense. If a query
        ''' throws, the exception is passed on to the caller.
        ''' </summary>
        Private Function fp_ExpenseOrService(ByVal sID As String) As Integer
            Try
                Dim strSQL As String = ""
                Dim ExpOrService As Integer = -1
                Dim Tcount As Object
                ' Single quotes in sID are doubled so the ID stays inside its string literal.
                strSQL = "Select count(expID) from Expense where ExpID='" & Replace(sID, "'", "''") & "'"

                Tcount = gf_ExecuteQueryScalar(strSQL, CType(Session("CnGlobal"), OleDbConnection))
                ' Tcount is an Object holding the count, so the comparison with 0 is resolved at
                ' run time.
                If Tcount > 0 Then
                    ExpOrService = 0
                    Return ExpOrService
                End If

                strSQL = "Select count(ActivityID) from Activity where ActivityID='" & Replace(sID, "'", "''") & "'"

                Tcount = gf_ExecuteQueryScalar(strSQL, CType(Session("CnGlobal"), OleDbConnection))
                If Tcount > 0 Then
                    ExpOrService = 1
                    Return ExpOrService
                End If
                Return ExpOrService
            Catch ex As Exception
                Throw
            End Try
        End Function

        ''' <summary>
        ''' Normalizes a POID to the "D" form: hyphenated hex with no braces, because the caller
        ''' adds its own braces. Input that is already braced, such as "{...}", comes back bare.
        ''' Text that is not a GUID, or Nothing, makes the Guid constructor throw, and the function
        ''' returns Nothing.
        ''' </summary>
        Private Function fp_FormatPOID(ByVal sText As String) As String
            Try
                Return New Guid(sText.Trim()).ToString("D")
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Class
End Namespace
