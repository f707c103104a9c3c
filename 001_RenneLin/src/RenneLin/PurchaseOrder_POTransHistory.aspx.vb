' Shows the receiving, billing and payment history of one purchase order, picked by number in an
' autocomplete textbox. Page_Load checks the session, then on first load applies custom labels,
' takes a PO number from the query string and caches the PO list for the client-side autocomplete.
' Entering a number, refreshing or toggling the active filter all go through
' TxtBxAjxPON_TextChanged, which loads the header with fp_FillPurchaseOrder and the grid with
' fp_fillGrid. fp_fillGrid runs a UNION query, adds payment rows through fp_fillPayments,
' recomputes running unit balances, binds the grid, then wires per-row popups and colours.
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Namespace RenneLin
Partial Class PurchaseOrder_POTransHistory
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Held only as instance fields, so these values last for one request; anything needed across
    ''' postbacks is kept in ViewState or Session instead.
    ''' </summary>
    Private dtPoDet As DataTable
    Private lsTemp As String
    Private dt As DataTable
    Private msg As String = ""
    ''' <summary>
    ''' Set by the sort handler just before fp_fillGrid runs; on every other postback it stays
    ''' empty, so no sort is applied.
    ''' </summary>
    Private sortfield As String = ""
    ''' <summary>
    ''' Shared, so this ascending/descending flip belongs to the class and is common to every
    ''' request of every user, not to one page instance.
    ''' </summary>
    Private Shared toggle As Boolean
    Private strSQL As String = ""
    ''' <summary>
    ''' Escaped PO number written by fp_fillGrid and read afterwards by fp_fillPayments, so
    ''' fp_fillPayments depends on fp_fillGrid having set it first.
    ''' </summary>
    Private sPONo As String = ""
    Private PageNumber As Short

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A mismatch between the stored ID and the current session ID ends the response, so none
        ' of the loading below runs.
        If Session("ID") <> Session.SessionID Then 'this was added for security purposes
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        Page.Title = Session("PurchaseOrder_CustomLabel") & " History"
        gp_AddGlobalClientVar(Page)

        ' Initial load only; later postbacks rebuild the grid through the event handlers.
        If Not IsPostBack Then
            fp_SetCustomLabels()
            fp_DisplayPOHistory()
            GridPOHistory.EditItemIndex = -1
            fp_FillPOAjaxList()
            fp_SetControlAttributes()
        End If
    End Sub
    Public Sub fp_DisplayPOHistory()
        ' A passed show-all flag is kept in ViewState under its own key so it outlives this first
        ' request.
        If Not IsNothing(Request.QueryString("ParamchkShowAll")) Then
            ViewState("Preserved_ChkAllState_RI") = Request.QueryString("ParamchkShowAll").ToString
        End If
        If Not IsNothing(Request.QueryString("ParamPONumber")) Then
            TxtBxAjxListPON.Text = Request.QueryString("ParamPONumber").ToString()
            ' Reuses the same handler as typing a number, so a PO passed in the URL loads its
            ' header and grid straight away.
            TxtBxAjxPON_TextChanged(Nothing, Nothing)
        End If
    End Sub
    Protected Sub TxtBxAjxPON_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TxtBxAjxListPON.TextChanged
        Try
            ' A blank number exits before the focus call, and the grid is rebound without any rows
            ' being loaded here.
            If Trim(TxtBxAjxListPON.Text) = "" Then
                GridPOHistory.DataBind()
                Exit Sub
            ElseIf (Trim(TxtBxAjxListPON.Text)) <> "" Then
                ' The current page index is stored in the field, but fp_fillGrid is then called
                ' without an argument, so it defaults to 0 and shows the first page.
                PageNumber = GridPOHistory.CurrentPageIndex
                fp_FillPurchaseOrder()
                fp_fillGrid()
            End If
            txtReciveDate.Focus()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Builds the lookup list read by the client GetItems script, which Page_PreRender wires to the
    ''' same session key, POIDTableAjax_POHist.
    ''' </summary>
    Public Sub fp_FillPOAjaxList()

        Try
            Dim dt As DataTable
            Dim strSQL As String
            ' Each entry joins the PO number and vendor ID with the literal " |. " separator.
            strSQL = "SELECT PONumber + ' |. ' + VendorID as ID"
            ' With the active-only box checked, rows whose IsInActive equals -1 are left out of
            ' the list.
            If ChkShowActive.Checked Then
                strSQL += " FROM PurchaseOrder where IsInActive<>-1 order by PONumber Asc"
            Else
                strSQL += " FROM PurchaseOrder order by PONumber "
            End If
            dt = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), strSQL, 1, 50, 1000, True)
            Session("POIDTableAjax_POHist") = dt
        Catch ex As Exception
        Finally

        End Try
    End Sub
    Public Sub fp_ClearPurchaseOrder()
        TxtVendor.Text = ""
        txtMemo.Text = ""
        txtVendorAddress.Text = ""
        txtReciveDate.Text = ""
    End Sub
    ''' <summary>
    ''' Fills the header fields for the PO number typed in the textbox, and sets the ViewState
    ''' values that fp_fillGrid and the checkbox handler read later.
    ''' </summary>
    Public Sub fp_FillPurchaseOrder()
        ' Clearing first means that a failed lookup or a missing PO leaves blank fields rather
        ' than values from the previous PO.
        fp_ClearPurchaseOrder()
        Dim rsData As OleDbDataReader = Nothing
        Dim dbcmd As OleDbCommand = Nothing
        Dim strSQL As String = String.Empty
        Dim DaT As String = String.Empty
        Dim sAmnt As String = String.Empty
        Dim sNewDate As String = String.Empty
        Try
            ' Single quotes are doubled so that a number containing an apostrophe still forms a
            ' valid string literal.
            ViewState("POID") = gf_ExecuteQueryScalar("select POID from PurchaseOrder where PONumber='" & TxtBxAjxListPON.Text.Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection)).ToString
            ' The default query writes the GUID in the Access-style {guid {...}} literal; on the
            ' SQL provider it is replaced by a quoted, braced string.
            strSQL = "SELECT * FROM PurchaseOrder WHERE POID = {guid {" & ViewState("POID") & "}};"

            If (UCase(Session.Item("gs_DataProvider"))) = "SQL" Then
                strSQL = "SELECT * FROM PurchaseOrder WHERE POID = '{" & ViewState("POID") & "}';"
            End If

            dbcmd = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            rsData = dbcmd.ExecuteReader

            ' If several rows come back, the controls and ViewState end up holding the values of
            ' the last one.
            Do While rsData.Read()
                TxtVendor.Text = CType(rsData("VendorID"), String)
                TxtVendor.ReadOnly = True
                ' The memo is passed through CRTF2Text before display; appending "" turns a DBNull
                ' memo into an empty string.
                txtMemo.Text = CRTF2Text((rsData("POMemo") & ""))
                txtVendorAddress.Text = CType(rsData("ShipToAddress"), String)
                txtReciveDate.Text = (rsData("PODATE"))
                ViewState("POID_RI") = ViewState("POID")
                ViewState("ApprovalStatus_RI") = rsData("ApprovalStatus") & ""
                ViewState("ApprovedBy_RI") = rsData("ApprovedBy")
                fp_BindSubmitImages(ViewState("ApprovalStatus_RI"))
                ' Read later by fp_fillGrid to decide whether the receive link is offered, and by
                ' the checkbox handler to decide whether to clear the textbox.
                ViewState("IsPOInActive") = CBool(rsData("IsInActive"))
            Loop
            rsData.Close()
            rsData = Nothing
        Catch Exp As Exception
        Finally
            If Not rsData Is Nothing Then
                rsData.Close()
                rsData = Nothing
            End If
            dbcmd = Nothing
            strSQL = Nothing
            DaT = Nothing
            sAmnt = Nothing
            sNewDate = Nothing
        End Try
    End Sub
    Private Sub fp_BindSubmitImages(ByVal pApprovalStatus As String)
        ' Concatenating with "" turns Nothing into an empty string, so a missing status falls to
        ' Case Else.
        Select Case String.Concat(pApprovalStatus, "")
            ' Statuses 1 to 4 each show an image named after the status, for example "3" loads
            ' ~/images/Buttons/3.png.
            Case "1", "2", "3", "4"
                imgApprovalStatus.ImageUrl = "~/images/Buttons/" & pApprovalStatus & ".png"
                imgApprovalStatus.Visible = True
            Case Else
                imgApprovalStatus.Visible = False
        End Select
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Added on every request, because these attributes are not rebuilt from the event handlers
        ' that run before rendering.
        TxtBxAjxListPON.Attributes.Add("onkeyup", "javascript:GetItems(this,event,'POIDTableAjax_POHist',true)")
        TxtBxAjxListPON.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','TxtBxAjxListPON')")
        TxtBxAjxListPON.Attributes.Add("autocomplete", "off")
    End Sub

    Protected Sub GridPOHistory_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles GridPOHistory.ItemDataBound
        ' Header and footer rows have no LnkMemo control, so the lookup is limited to data rows.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            CType(e.Item.FindControl("LnkMemo"), LinkButton).Attributes.Add("onclick", "javascript:return SimpleTEOnFocus22(this)")
        End If
    End Sub

    ''' <summary>
    ''' Sorting reloads the whole grid; fp_fillGrid reads sortfield and flips the shared toggle, so
    ''' repeated clicks alternate between DESC and ASC.
    ''' </summary>
    Protected Sub GridPODetail_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles GridPOHistory.SortCommand
        Try

            sortfield = e.SortExpression
            ' Passing the current page index keeps the grid on its page; an index of 0 is treated
            ' the same as no argument.
            fp_fillGrid(GridPOHistory.CurrentPageIndex)

        Catch Exp As Exception
        End Try
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Both close handlers register the same script under the same key, so it is emitted only
        ' once per response.
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POTransHistory), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    Protected Sub LnlClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles LnlClose.Click
        On Error Resume Next
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(PurchaseOrder_POTransHistory), "Close Window", "<script language=Javascript> LogoutNavigator(true); </script>")
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' The report reads the PO number from Session, so it must be stored before gp_OpenReport
        ' is called.
        Session("PONumber") = TxtBxAjxListPON.Text.Trim
        gp_OpenReport("Purchase Orders History", Session, Me.Page, True, False)
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        Session("PONumber") = TxtBxAjxListPON.Text.Trim
        gp_OpenReport("Purchase Orders History", Session, Me.Page, True, False)
    End Sub

    Private Sub fp_SetCustomLabels()
        ' Appending "" turns a missing session value into an empty string, so the default headers
        ' stay unless a custom label is set.
        If Session("gs_Project_CusLabels_0") & "" <> "" Then
            GridPOHistory.Columns(2).HeaderText = Session("gs_Project_CusLabels_0") & " ID"
        End If
        If (Session("VNDRCustonLabel") & "") <> "" Then
            lblVendorID.Text = Session("VNDRCustonLabel") & " ID:"
            lblAddress.Text = Session("VNDRCustonLabel") & " Address:"
        End If
    End Sub
    ''' <summary>
    ''' Loads every receive, bill and payment row for the current PO number, recomputes running
    ''' balances, binds the grid, then adds a click action and tooltip to the first cell of each row
    ''' by its type.
    ''' </summary>
    Private Sub fp_fillGrid(Optional ByVal PageNumber As Integer = 0)

        sPONo = TxtBxAjxListPON.Text.Trim.Replace("'", "''")
        If PageNumber = 0 Then
            GridPOHistory.CurrentPageIndex = 0
        Else
            GridPOHistory.CurrentPageIndex = PageNumber
        End If
        GridPOHistory.PageSize = 10

        ' First part of the UNION: one "Received" row per receipt line of the PO, with Remaining
        ' computed as ordered units minus units received.
        strSQL = "SELECT 'Received' AS [Type], PurchaseOrder.POID, PurchaseOrderReceived.LastUpdated AS [LastUpdated], PurchaseOrderReceived.DateReceived AS [Date], "
        strSQL += "PurchaseOrderDetail.ProjectID AS [Project ID], PurchaseOrderDetail.Units AS [Units/Hrs (Actual)], (PurchaseOrderDetail.Units-PurchaseOrderReceived.UnitsReceived) AS Remaining, "
        strSQL += "PurchaseOrderDetail.ItemType AS [ItemType], PurchaseOrderDetail.ItemID AS [Item ID], PurchaseOrderReceived.UnitsReceived AS [Units/Hrs (Recieved/Billed)], "
        strSQL += "PurchaseOrderReceived.VendorBillID,PurchaseOrderDetail.PODetailID, PurchaseOrderReceived.POReceiveID, "
        If (UCase(Session.Item("gs_DataProvider"))) = "SQL" Then
            ' On SQL Server the memo is converted to VARCHAR so that it can take part in UNION,
            ' which compares every column to drop duplicate rows.
            strSQL += "CONVERT(VARCHAR,PurchaseOrderReceived.PORMemo) "
        Else
            strSQL += "PurchaseOrderReceived.PORMemo "
        End If
        strSQL += "AS [liMemo] FROM PurchaseOrder INNER JOIN (PurchaseOrderDetail INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID) "
        strSQL += "ON PurchaseOrder.POID = PurchaseOrderDetail.POID WHERE PurchaseOrder.PONumber ='" & sPONo & "'"
        strSQL += " UNION "
        ' Second part: receipts whose VendorBillID matches time entries appear as "Billed", with
        ' the time entry memo.
        strSQL += "SELECT 'Billed' AS Type, PurchaseOrder.POID, PurchaseOrderReceived.LastUpdated AS LastUpdated, PurchaseOrderReceived.DateReceived AS [Date], "
        strSQL += "PurchaseOrderDetail.ProjectID AS [Project ID], PurchaseOrderDetail.Units AS [Units/Hrs (Actual)], (PurchaseOrderDetail.Units-PurchaseOrderReceived.UnitsReceived) AS Remaining, "
        strSQL += "PurchaseOrderDetail.ItemType AS ItemType, PurchaseOrderDetail.ItemID AS [Item ID], PurchaseOrderReceived.UnitsReceived AS [Units/Hrs (Recieved/Billed)], PurchaseOrderReceived.VendorBillID, "
        strSQL += "PurchaseOrderDetail.PODetailID, PurchaseOrderReceived.POReceiveID, "
        If (UCase(Session.Item("gs_DataProvider"))) = "SQL" Then
            strSQL += "CONVERT(VARCHAR,TimeEntry.TEMemo) AS [liMemo]"
        Else
            strSQL += "TimeEntry.TEMemo AS [liMemo]"
        End If
        strSQL += "FROM PurchaseOrder INNER JOIN (PurchaseOrderDetail INNER JOIN (PurchaseOrderReceived INNER JOIN TimeEntry ON PurchaseOrderReceived.VendorBillID = TimeEntry.VendorBillID) "
        strSQL += "ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID) ON PurchaseOrder.POID = PurchaseOrderDetail.POID "
        strSQL += "WHERE (((PurchaseOrder.PONumber)='" & sPONo & "')) "
        strSQL += "UNION "
        ' Third part: the same "Billed" rows for expense log entries; the ORDER BY on LastUpdated
        ' applies to the combined result.
        strSQL += "SELECT 'Billed' AS Type, PurchaseOrder.POID, PurchaseOrderReceived.LastUpdated AS LastUpdated, PurchaseOrderReceived.DateReceived AS [Date], "
        strSQL += "PurchaseOrderDetail.ProjectID AS [Project ID], PurchaseOrderDetail.Units AS [Units/Hrs (Actual)], (PurchaseOrderDetail.Units-PurchaseOrderReceived.UnitsReceived) AS Remaining, "
        strSQL += "PurchaseOrderDetail.ItemType AS ItemType, PurchaseOrderDetail.ItemID AS [Item ID], PurchaseOrderReceived.UnitsReceived AS [Units/Hrs (Recieved/Billed)], PurchaseOrderReceived.VendorBillID, "
        strSQL += "PurchaseOrderDetail.PODetailID, PurchaseOrderReceived.POReceiveID, "
        If (UCase(Session.Item("gs_DataProvider"))) = "SQL" Then
            strSQL += "CONVERT(VARCHAR,ExpenseLog.ELMemo) AS [liMemo]"
        Else
            strSQL += "ExpenseLog.ELMemo AS [liMemo]"
        End If
        strSQL += "FROM PurchaseOrder INNER JOIN (PurchaseOrderDetail INNER JOIN (PurchaseOrderReceived INNER JOIN ExpenseLog ON PurchaseOrderReceived.VendorBillID = ExpenseLog.VendorBillID) "
        strSQL += "ON PurchaseOrderDetail.PODetailID = PurchaseOrderReceived.PODetailID) ON PurchaseOrder.POID = PurchaseOrderDetail.POID "
        strSQL += "WHERE (((PurchaseOrder.PONumber)='" & sPONo & "')) ORDER BY Lastupdated"

        Dim dt As DataTable
        Dim db As OleDbConnection
        Try
            Dim InvoiceNo As DataColumn = New DataColumn("InvoiceNo", System.Type.GetType("System.String"))
            InvoiceNo.DefaultValue = 0

            db = CType(Session("cnGlobal"), OleDbConnection)
            dt = gf_GetDataTable(db, strSQL, PageNumber, 10, 5000, False)

            ' Adds "Paid" rows to the table before the balance loop, so those rows are also
            ' grouped by project and item.
            fp_fillPayments(dt)

            ' Each distinct Project ID is paired with each distinct Item ID, and every row of the
            ' table is scanned once for each pair.
            Dim dvProject As New DataView(dt)
            Dim dvItems As New DataView(dt)
            For Each dvP As DataRow In dvProject.ToTable(True, "Project ID").Rows
                For Each dvI As DataRow In dvItems.ToTable(True, "Item ID").Rows
                    ' Here -1 means that no row of that type has been seen yet for the current
                    ' project/item pair, so a real value of -1 is treated the same way.
                    Dim previousUnitActualReceived As Double = -1
                    Dim nextUnitActualReceived As Double = -1
                    Dim previousUnitActualBilled As Double = -1
                    Dim nextUnitActualBilled As Double = -1
                    Dim previousUnitActualPaid As Double = -1
                    Dim nextUnitActualPaid As Double = -1
                    For Each dr As DataRow In dt.Rows
                        ' The Type is compared in upper case after trimming against "ITEM
                        ' RECIEVED", "BILLED" and "PAID"; a row that matches none of these keeps
                        ' the Actual value it came with.
                        If dr("Project ID").trim = dvP("Project ID").trim And dr("Item ID").trim = dvI("Item ID").trim And dr("Type").ToString.ToUpper.Trim = "ITEM RECIEVED" Then
                            Dim previousUnitActual As Double
                            If previousUnitActualReceived <> -1 Then
                                previousUnitActual = previousUnitActualReceived
                                previousUnitActualReceived = dr("Units/Hrs (Recieved/Billed)")
                            Else
                                previousUnitActual = dr("Units/Hrs (Recieved/Billed)")
                                previousUnitActualReceived = dr("Units/Hrs (Recieved/Billed)")
                            End If
                            If nextUnitActualReceived <> -1 Then
                                nextUnitActualReceived = nextUnitActualReceived - previousUnitActual
                            Else
                                nextUnitActualReceived = dr("Units/Hrs (Actual)")
                            End If
                            dr("Units/Hrs (Actual)") = nextUnitActualReceived
                        ElseIf dr("Project ID").trim = dvP("Project ID").trim And dr("Item ID").trim = dvI("Item ID").trim And dr("Type").ToString.ToUpper.Trim = "BILLED" Then
                            Dim previousUnitActual As Double
                            If previousUnitActualBilled <> -1 Then
                                previousUnitActual = previousUnitActualBilled
                                previousUnitActualBilled = dr("Units/Hrs (Recieved/Billed)")
                            Else
                                previousUnitActual = dr("Units/Hrs (Recieved/Billed)")
                                previousUnitActualBilled = dr("Units/Hrs (Recieved/Billed)")
                            End If
                            If nextUnitActualBilled <> -1 Then
                                nextUnitActualBilled = nextUnitActualBilled - previousUnitActual
                            Else
                                nextUnitActualBilled = dr("Units/Hrs (Actual)")
                            End If
                            dr("Units/Hrs (Actual)") = nextUnitActualBilled
                        ElseIf dr("Project ID").trim = dvP("Project ID").trim And dr("Item ID").trim = dvI("Item ID").trim And dr("Type").ToString.ToUpper.Trim = "PAID" Then
                            Dim previousUnitActual As Double
                            If previousUnitActualPaid <> -1 Then
                                previousUnitActual = previousUnitActualPaid
                                previousUnitActualPaid = dr("Units/Hrs (Recieved/Billed)")
                            Else
                                previousUnitActual = dr("Units/Hrs (Recieved/Billed)")
                                previousUnitActualPaid = dr("Units/Hrs (Recieved/Billed)")
                            End If
                            If nextUnitActualPaid <> -1 Then
                                nextUnitActualPaid = nextUnitActualPaid - previousUnitActual
                            Else
                                nextUnitActualPaid = dr("Units/Hrs (Actual)")
                            End If
                            dr("Units/Hrs (Actual)") = nextUnitActualPaid
                        End If
                    Next
                Next
            Next
        Catch ex As Exception

        End Try

        Dim DV As DataView
        DV = dt.DefaultView
        ' Sorting happens on the view, so dt2 below gets the rows in the same order the grid shows
        ' them.
        If Not sortfield = "" Then
            If toggle Then
                DV.Sort = sortfield & " DESC "
            Else
                DV.Sort = sortfield & " ASC "
            End If
            toggle = Not toggle
        End If

        GridPOHistory.DataSource = DV
        GridPOHistory.DataBind()
        Dim dt2 As DataTable
        Dim db2 As OleDbConnection

        ' dt2 copies the sorted view, and its row i is read alongside grid item i, so the two must
        ' stay in the same order.
        dt2 = DV.ToTable

        db2 = CType(Session("cnGlobal"), OleDbConnection)

        ' With this setting on, the receive link needs an active, approved (ApprovalStatus=2) PO;
        ' with it off, it only needs the PO not to be flagged inactive.
        Dim blnApprovedPosOnly As Boolean = gf_GetSettings(db2, "FRMPURCHASEORDER_ALLOWRECEIVEUNAPPROVEDPO", "0", False, "")
        Dim POValue As String = ""
        If blnApprovedPosOnly Then
            Dim sSQL As String = "select count(*) from PurchaseOrder where poNumber=  '" & TxtBxAjxListPON.Text.Trim.Replace("'", "''") & "' and IsInActive <> -1 and ApprovalStatus=2"
            POValue = gf_ExecuteQueryScalar(sSQL, CType(Session("cnGlobal"), OleDbConnection))
        Else
            ' If fp_FillPurchaseOrder found no PO, this ViewState value is Nothing, so Not Nothing
            ' is True and POValue becomes "1".
            If Not ViewState("IsPOInActive") Then
                POValue = "1"
            End If
        End If
        Dim i As Integer
        For i = 0 To (dt2.Rows.Count - 1)
            Dim sType As String = dt2.Rows.Item(i).Item(0).ToString().ToUpper
            If sType = "RECEIVED" Then

                Dim sPONumber As String = System.Web.HttpUtility.UrlEncode(TxtBxAjxListPON.Text.Trim)

                ' A count of "0", or an empty value, means that no PO qualifies, so the cell only
                ' gets a tooltip explaining why.
                If POValue <> "0" And POValue <> "" Then
                    GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../PurchaseOrder/RecieveItemsCreateVendorBill.aspx?ParamPONumber=" & sPONumber & "&RIcaldFrm=POHistry','ReceiveItem','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                    GridPOHistory.Items(i).Cells(0).ToolTip = "Item Received"
                Else
                    GridPOHistory.Items(i).Cells(0).ToolTip = "cannot open receive items screen ,purchase order either inactive or unapproved"
                End If

            ElseIf sType = "BILLED" Then
                GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../VendorBills/frmVendorBills.aspx?VendorBillIDFrmOtherScreen=" & System.Web.HttpUtility.UrlEncode(dt2.Rows(i)("VendorBillID").ToString()) & "&VBcaldFrm=POHistry','VendorBills','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                GridPOHistory.Items(i).Cells(0).ToolTip = "Item Invoiced"
            ElseIf sType = "PAID" Then
                ' Users without payment rights get an alert in place of the popup, while the
                ' tooltip stays the same.
                If Session("MainSecurity_PAYMENT") = False Then
                    GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:alert('You do not have security right to view payment.Please contact your system administrator.');")
                    GridPOHistory.Items(i).Cells(0).ToolTip = "Payment received for the item"
                Else
                    ' Column 8 is Item ID, which holds the invoice number on rows added by
                    ' fp_fillPayments.
                    GridPOHistory.Items(i).Cells(0).Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Payments/Payment.aspx?pViewPaymentFrmPOHistory=true&pItemID=" & System.Web.HttpUtility.UrlEncode(dt2.Rows(i)(8).ToString()) & "&PaymntcaldFrm=POHistry','Payments','status=0,top=200,left=50,toolbar=0,width=930,height=500,scrollbars=1,resizable=1');Nwnd.focus();")
                    GridPOHistory.Items(i).Cells(0).ToolTip = "Payment received for the item"
                End If
            End If
        Next
        fp_ApplyGridRowColorTheme(dt2)
        ' The message is shown only when the bound page has no rows.
        If GridPOHistory.Items.Count = 0 Then
            txtMsg.Visible = True
        Else
            txtMsg.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' Colours grid rows by comparing the values in grid cells 4 and 5 and checking how many rows
    ''' of the same type share the row's PODetailID.
    ''' </summary>
    Private Sub fp_ApplyGridRowColorTheme(ByVal dtPOHistory As DataTable)
        For i = 0 To GridPOHistory.Items.Count - 1
            ' Cell text is converted to Double implicitly, so a non-numeric cell throws here.
            Dim UnitActual As Double = GridPOHistory.Items(i).Cells(4).Text.Trim
            Dim UnitActualBud As Double = GridPOHistory.Items(i).Cells(5).Text.Trim

            If UnitActual <= UnitActualBud AndAlso GridPOHistory.Items(i).Cells(0).Text.ToString.ToUpper = "RECEIVED" Then
                ' Column 11 of the table is PODetailID. Example: a Received row where 5 <= 8 whose
                ' detail has exactly one Received row gets the billed colour; two or more Received
                ' rows give the default colour.
                Dim dtrTemp() As DataRow = dtPOHistory.Select("PODetailID = '" & dtPOHistory.Rows(i)(11).ToString() & "' and Type = 'Received'")
                If dtrTemp.Length = 1 Then
                    GridPOHistory.Items(i).ForeColor = gColor_BilledGridRowTextColor
                Else
                    GridPOHistory.Items(i).ForeColor = gColor_DefaultGridRowTextColor
                End If
            ElseIf UnitActual = UnitActualBud AndAlso GridPOHistory.Items(i).Cells(0).Text.ToString.ToUpper = "BILLED" Then
                Dim dtrTemp() As DataRow = dtPOHistory.Select("PODetailID = '" & dtPOHistory.Rows(i)(11).ToString() & "' and Type = 'Billed'")
                If dtrTemp.Length = 1 Then
                    GridPOHistory.Items(i).ForeColor = gColor_BilledGridRowTextColor
                Else
                    GridPOHistory.Items(i).ForeColor = gColor_DefaultGridRowTextColor
                End If
            ElseIf UnitActual = UnitActualBud AndAlso GridPOHistory.Items(i).Cells(0).Text.ToString.ToUpper = "PAID" Then
                GridPOHistory.Items(i).ForeColor = gColor_BilledGridRowTextColor
            End If
        Next
    End Sub
    ''' <summary>
    ''' Appends a "Paid" row to dt for each payment transaction linked, through time entries or
    ''' expense log entries, to vendor bills of this PO's receipts.
    ''' </summary>
    Private Sub fp_fillPayments(ByVal dt As DataTable)
        Dim ds As DataSet = New DataSet()
        Dim da As OleDbDataAdapter = New OleDbDataAdapter()

        ' Groups by TransactionID so that each time-entry transaction is looked up once.
        strSQL = "SELECT TransactionID FROM TimeEntry WHERE VendorBillID IN"
        strSQL += " (SELECT PurchaseOrderReceived.VendorBillID FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID ="
        strSQL += " PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID ="
        strSQL += " PurchaseOrderReceived.PODetailID where PurchaseOrder.PONumber= '" & sPONo & "') and TimeEntry.TransactionID is not null"
        strSQL += " group by TransactionID"
        da = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        da.Fill(ds, "TimeEntry")

        strSQL = "SELECT TransactionID FROM ExpenseLog WHERE VendorBillID IN"
        strSQL += " (SELECT PurchaseOrderReceived.VendorBillID FROM (PurchaseOrder INNER JOIN PurchaseOrderDetail ON PurchaseOrder.POID ="
        strSQL += " PurchaseOrderDetail.POID) INNER JOIN PurchaseOrderReceived ON PurchaseOrderDetail.PODetailID ="
        strSQL += " PurchaseOrderReceived.PODetailID where PurchaseOrder.PONumber= '" & sPONo & "') and ExpenseLog.TransactionID is not null"
        strSQL += " group by TransactionID"
        da = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        da.Fill(ds, "ExpenseLog")

        ' Loads every transaction with no PO filter; the rows are matched in memory by
        ' TransactionID and then by invoice number.
        strSQL = "SELECT TransactionTable.TransactionID, TransactionTable.TransactionDate AS [Date], TransactionTable.ProjectID AS [Project ID], "
        strSQL += "TransactionTable.PayId, TransactionTable.TransactionInvBillAmt, TransactionTable.TransactionInvNum, "
        strSQL += "TransactionTable.TransactionPayAmtApplied AS AmtPaid, Payment.PayMemo FROM TransactionTable LEFT JOIN "
        strSQL += "Payment ON TransactionTable.PayID = Payment.PayID ORDER BY TransactionTable.TransactionInvBillAmt DESC"
        da = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
        da.Fill(ds, "TransactionTable")

        Dim TotalInvBill As Double = 0
        Dim TotalInvBillExpense As Double = 0

        ' For each transaction, all rows sharing its invoice number are scanned; a row with a bill
        ' amount sets the running total, and a row without one becomes a Paid row carrying that
        ' total as Actual.
        For Each dr As DataRow In ds.Tables("TimeEntry").Rows
            Dim drt() As DataRow = ds.Tables("TransactionTable").Select("TransactionID='" & dr("TransactionID").ToString & "'")
            For Each drtrans As DataRow In drt
                Dim drtrans2() As DataRow = ds.Tables("TransactionTable").Select("TransactionInvNum='" & drtrans("TransactionInvNum").ToString & "'")
                For Each drTest As DataRow In drtrans2
                    If drTest("TransactionInvBillAmt") IsNot System.DBNull.Value Then
                        ' The scan order of these rows follows the descending sort on
                        ' TransactionInvBillAmt in the query above, and that order decides which
                        ' total each payment row picks up.
                        TotalInvBill = drTest("TransactionInvBillAmt")
                    Else
                        Dim newdr As DataRow = dt.NewRow()
                        newdr("Type") = "Paid"
                        newdr("Units/Hrs (Actual)") = TotalInvBill
                        newdr("Date") = drTest("Date")
                        newdr("Project ID") = drTest("Project ID")
                        ' The invoice number is stored as Item ID, so the balance loop in
                        ' fp_fillGrid groups Paid rows by invoice.
                        newdr("Item ID") = drTest("TransactionInvNum")
                        newdr("Units/Hrs (Recieved/Billed)") = drTest("AmtPaid")
                        newdr("liMemo") = drTest("PayMemo")
                        dt.Rows.Add(newdr)
                    End If
                Next
            Next
        Next
        ' Same pass for expense log transactions, with its own running total, so time and expense
        ' totals do not mix.
        For Each dre As DataRow In ds.Tables("ExpenseLog").Rows
            Dim drt() As DataRow = ds.Tables("TransactionTable").Select("TransactionID='" & dre("TransactionID").ToString & "'")
            For Each drtrans As DataRow In drt
                Dim drtransExpense() As DataRow = ds.Tables("TransactionTable").Select("TransactionInvNum='" & drtrans("TransactionInvNum").ToString & "'")
                For Each drTestExpense As DataRow In drtransExpense
                    If drTestExpense("TransactionInvBillAmt") IsNot System.DBNull.Value Then
                        TotalInvBillExpense = drTestExpense("TransactionInvBillAmt")
                    Else
                        Dim newdre As DataRow = dt.NewRow()
                        newdre("Type") = "Paid"
                        newdre("Units/Hrs (Actual)") = TotalInvBillExpense
                        newdre("Date") = drTestExpense("Date")
                        newdre("Project ID") = drTestExpense("Project ID")
                        newdre("Item ID") = drTestExpense("TransactionInvNum")
                        newdre("Units/Hrs (Recieved/Billed)") = drTestExpense("AmtPaid")
                        newdre("liMemo") = drTestExpense("PayMemo")
                        dt.Rows.Add(newdre)
                    End If
                Next
            Next

        Next
    End Sub
    ''' <summary>
    ''' Wires the list-picker popup and the postback that follows choosing a PO from it.
    ''' </summary>
    Public Sub fp_SetControlAttributes()
        ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&pShowActiveOnly=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        If ChkShowActive.Checked Then
            ' Adding onclick again replaces the value set above, so pShowActiveOnly follows the
            ' checkbox.
            ImgListPONOS.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=20&ReqObj=0&reqtextbxName=TxtBxAjxListPON&flts=false&pShowActiveOnly=true','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('HiddnDoPostBkPONO').value=1;")
        End If
        ' The popup sets the hidden flag to 1, so focus returning to the textbox posts back and
        ' loads the chosen PO.
        TxtBxAjxListPON.Attributes.Add("onfocus", "if(document.getElementById('HiddnDoPostBkPONO').value==1) __doPostBack('TxtBxAjxListPON','');")
    End Sub
    Protected Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click
        TxtBxAjxPON_TextChanged(Nothing, Nothing)
    End Sub
    Protected Sub ChckShowAllPOS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ChkShowActive.CheckedChanged
        Try
            ' Switching to active-only while an inactive PO is shown stashes its number and blanks
            ' the box; unchecking restores it only if the box is still empty.
            If ChkShowActive.Checked = True And ViewState("IsPOInActive") = True Then
                ViewState("LastPONumber") = TxtBxAjxListPON.Text
                TxtBxAjxListPON.Text = ""
            ElseIf ChkShowActive.Checked = False Then
                If TxtBxAjxListPON.Text = "" Then
                    TxtBxAjxListPON.Text = ViewState("LastPONumber")
                End If
            End If
            ' The list, the picker URL and the grid are all rebuilt so that they match the new
            ' filter; a blanked number leaves the grid with no rows loaded.
            fp_FillPOAjaxList()
            fp_SetControlAttributes()
            TxtBxAjxPON_TextChanged(Nothing, Nothing)
        Catch ex As Exception

        End Try

    End Sub

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        TxtBxAjxPON_TextChanged(Nothing, Nothing)
    End Sub
End Class
End Namespace
