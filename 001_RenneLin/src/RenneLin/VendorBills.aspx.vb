' Shows the expense and time entries attached to one vendor bill in a paged grid, with a page
' total, row colouring and approval icons. fp_fillGrid builds one UNION ALL query over ExpenseLog
' and TimeEntry, with syntax that depends on the session's data provider. It runs that query once
' to count the rows and again to load a single page, then adds a computed Amount column and binds
' the grid. After binding it calls fp_BindSubmitImages and then fp_ColorCoding, and both of those
' read the grid items the bind just created. The connection, provider name, record cap and running
' total all live in Session.
Imports System.Web.UI.WebControls

#Region "Imports"
Namespace RenneLin
Partial Public Class frmVendorBills
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Vars"
    Protected WithEvents imgSubmitVB As Global.System.Web.UI.WebControls.Image
    Protected WithEvents chkBillable As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents gridVendorBills As Global.System.Web.UI.WebControls.DataGrid
    Protected WithEvents lblTotAmt As Global.System.Web.UI.WebControls.Label
#End Region

#Region "Vendor Bill Grid"

    Private Sub fp_fillGrid(ByVal sVendorBillID As String, Optional ByVal PageNumber As Integer = 0)
        ' The total is cleared first so that it sums only the rows of the page loaded below.
        Session("VBTotAmt") = Nothing

        ' Parsing through Guid puts the ID into canonical form, so only that form is ever
        ' concatenated into the SQL. Any text that is not a GUID becomes empty and later produces
        ' a query that returns no rows.
        Dim gVendorBillID As Guid
        If Guid.TryParse(sVendorBillID, gVendorBillID) Then
            sVendorBillID = gVendorBillID.ToString()
        Else
            sVendorBillID = ""
        End If

        Dim sSelString As String = String.Empty

        ' JET joins strings with &, and other providers use +. Both branches must keep the same
        ' columns, order and aliases, because the UNION ALL below pairs columns by position.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            sSelString = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID & ' |. '& 'Expense' as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            sSelString = sSelString & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            sSelString = sSelString & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            sSelString = sSelString & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type, ExpenseLog.ELBillable as Billable,ExpenseLog.ELXtra AS Xtra,ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID  "
            sSelString = sSelString & "FROM ExpenseLog "
        Else
            sSelString = "SELECT ExpenseLog.ELID as gID, ExpenseLog.ExpID + ' |. '+ 'Expense' as ItemID,'0' as IsService, ExpenseLog.ProjectID as ProjectID, "
            sSelString = sSelString & "ExpenseLog.ELDescription as Description, ExpenseLog.ELCost as Cost, "
            sSelString = sSelString & "ExpenseLog.ELDate as dDate, ExpenseLog.ELUnits as Units, ExpenseLog.ELBilled AS BillStatus,  "
            sSelString = sSelString & "ExpenseLog.VendorBillID as VendorBillID, ExpenseLog.ELMemo as bMemo,'0' AS Type,ExpenseLog.ELBillable as Billable, ExpenseLog.ELXtra AS Xtra, ApprovedBy,ApprovalStatus, ELPosted as Approved, EmployeeID  "
            sSelString = sSelString & "FROM ExpenseLog "
        End If
        ' WHERE 1=2 keeps the statement valid and its column shape intact while matching nothing.
        If sVendorBillID = "" Then
            sSelString = sSelString & "WHERE 1=2 "
        Else
            sSelString = sSelString & "WHERE ExpenseLog.VendorBillID ="
            ' The SQL provider gets a quoted braced literal. The other providers get the {guid
            ' {...}} escape form.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSelString = sSelString & "'{" & sVendorBillID & "}' "
            Else
                sSelString = sSelString & "{guid {" & sVendorBillID & "}} "
            End If
        End If

        ' This is the TimeEntry half of the union. Its rows are marked '1' in IsService and Type,
        ' where expenses use '0'. For these rows Cost comes from TECostRate and Units comes from
        ' TEHours.
        If UCase(Session("gs_DataProvider")) = "JET" Then
            sSelString = sSelString & "UNION ALL "
            sSelString = sSelString & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID & ' |. '& 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as "
            sSelString = sSelString & "ProjectID, TimeEntry.TEDescription as Description,  "
            sSelString = sSelString & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            sSelString = sSelString & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            sSelString = sSelString & "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEBill as Billable,TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID FROM  "
            sSelString = sSelString & "TimeEntry "
        Else
            sSelString = sSelString & "UNION ALL "
            sSelString = sSelString & "SELECT TimeEntry.TEID as gID, TimeEntry.ActivityID + ' |. '+ 'Service' as ItemID,'1' as IsService,TimeEntry.ProjectID as "
            sSelString = sSelString & "ProjectID, TimeEntry.TEDescription as Description,  "
            sSelString = sSelString & "TimeEntry.TECostRate as Cost, TimeEntry.TEDate as dDate, "
            sSelString = sSelString & "TimeEntry.TEHours as Units, TimeEntry.TEBillStatus AS BillStatus, "
            sSelString = sSelString & "TimeEntry.VendorBillID as  VendorBillID, TimeEntry.TEMemo as bMemo, '1' AS Type, TimeEntry.TEBill as Billable,TimeEntry.TEXtraWork AS Xtra,ApprovedBy, ApprovalStatus, TEPosted as Approved,EmployeeID FROM  "
            sSelString = sSelString & "TimeEntry "
        End If

        If sVendorBillID = "" Then
            sSelString = sSelString & "WHERE 1=2;"
        Else
            sSelString = sSelString & "WHERE TimeEntry.VendorBillID ="
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSelString = sSelString & "'{" & sVendorBillID & "}' "
            Else
                sSelString = sSelString & "{guid {" & sVendorBillID & "}};"
            End If
        End If

        Dim dt As New DataTable
        ' The grid's page index follows the requested page, and the default of 0 means the first
        ' page.
        If PageNumber = 0 Then
            gridVendorBills.CurrentPageIndex = 0
        Else
            gridVendorBills.CurrentPageIndex = PageNumber
        End If
        gridVendorBills.PageSize = 10
        ' The full query runs once only to count its rows. That count becomes VirtualItemCount, so
        ' the pager reflects every match while dt holds just one page of 10.
        Dim recsCount As Integer = ControlHoursChecker.gf_GetDataTable2(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), sSelString).Rows.Count
        Dim iItemCount As Integer
        If Not IsNothing(recsCount) Or recsCount < 1 Then iItemCount = recsCount Else iItemCount = 1
        gridVendorBills.VirtualItemCount = iItemCount
        ' This loads page PageNumber with 10 rows per page, limited by the session's
        ' MaximumRecords. When it returns Nothing, the method exits and leaves the grid and total
        ' untouched.
        dt = ControlHoursChecker.gf_GetDataTable(CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), sSelString, PageNumber, 10, Session("MaximumRecords"), False)

        If dt Is Nothing Then Exit Sub
        ' Amount is an expression column, worked out per row as Units times Cost. For example, 2.5
        ' hours at a cost rate of 40 gives 100.
        Dim dcAmount As New DataColumn("Amount", Type.GetType("System.Double"), "Units*Cost")
        dt.Columns.Add(dcAmount)
        Dim i As Integer
        ' Session("VBTotAmt") starts as Nothing, so the first late-bound addition yields that
        ' row's Amount. The label therefore totals only the rows on this page.
        For i = 0 To dt.Rows.Count - 1
            Session("VBTotAmt") += dt.Rows(i).Item("Amount")
        Next i
        lblTotAmt.Text = "Total Amount: " & Format(Session("VBTotAmt"), "C")
        gridVendorBills.DataSource = dt
        gridVendorBills.DataBind()
        ' Both helpers index gridVendorBills.Items, which exist only after DataBind, so these
        ' calls must stay after it.
        fp_BindSubmitImages(dt)
        fp_ColorCoding()

    End Sub
    ''' <summary>
    ''' Non-billable rows get one colour. For billable rows, the text in cell 18 decides. "N", "L"
    ''' or an empty cell (rendered as &amp;nbsp;) keeps the default colour, and any other value
    ''' marks the row as billed and adds a tooltip.
    ''' </summary>
    Private Sub fp_ColorCoding()
        Dim intCount As Integer = gridVendorBills.Items.Count
        For h As Int16 = 0 To intCount - 1
            Dim bill As Boolean = CType(gridVendorBills.Items(h).FindControl("chkBillable"), CheckBox).Checked
            If bill = False Then
                gridVendorBills.Items(h).ForeColor = gColor_NonBillableGridRowTextColor
            Else
                ' Cell 18 is a fixed position in the grid's column layout, so adding or removing
                ' columns before it changes which value is read here.
                Dim bill2 As String = gridVendorBills.Items(h).Cells(18).Text
                If bill2 = "N" Or bill2 = "L" Or bill2 = "&nbsp;" Then
                    gridVendorBills.Items(h).ForeColor = gColor_DefaultGridRowTextColor
                Else
                    gridVendorBills.Items(h).ForeColor = gColor_BilledGridRowTextColor
                    gridVendorBills.Items(h).ToolTip = "Billed Entry"
                End If
            End If
        Next


    End Sub


    ''' <summary>
    ''' Appending "" turns Nothing into an empty string, which falls to Case Else and hides the
    ''' image. Statuses 1 to 4 pick an image file named after the status.
    ''' </summary>
    Private Sub fp_BindShowSubmitImageForVB(ByVal pApprovalStatus As String)
        Select Case pApprovalStatus & ""
            Case "1", "2", "3", "4"
                imgSubmitVB.ImageUrl = "~/images/Buttons/" & pApprovalStatus & ".png"
                imgSubmitVB.Visible = True

            Case Else
                imgSubmitVB.Visible = False

        End Select
    End Sub
    ''' <summary>
    ''' Data rows and grid items are matched by the same index i, which holds only while dt is the
    ''' exact source just bound. The loop stops early if the grid has fewer items than dt has rows.
    ''' </summary>
    Private Sub fp_BindSubmitImages(ByRef dt As DataTable)
        Dim imgName As String = ""
        For i As Integer = 0 To dt.Rows.Count - 1
            If gridVendorBills.Items.Count = i Then Exit For
            Dim img As Image = gridVendorBills.Items(i).FindControl("imgSubmit")
            ' A DBNull status concatenated with "" becomes an empty string, so rows with no
            ' approval status go to Case Else and have their icon hidden.
            Select Case dt.Rows(i).Item("ApprovalStatus") & ""
                Case "1", "2", "3", "4"
                    If Not (img Is Nothing) Then
                        img.ImageUrl = "../images/Buttons/" & dt.Rows(i).Item("ApprovalStatus") & "" & ".png"

                        ' This inner Select compares the raw column value against integers to pick
                        ' the tooltip, while the outer Select compared its string form.
                        Select Case dt.Rows(i).Item("ApprovalStatus")
                            Case 1
                                img.ToolTip = "Submitted Line Item"
                            Case 2
                                img.ToolTip = "Approved Line Item"
                            Case 3
                                img.ToolTip = "Forwarded Line Item"
                            Case 4
                                img.ToolTip = "Rejected Line Item"
                        End Select

                    End If
                Case Else
                    If Not (img Is Nothing) Then
                        CType(gridVendorBills.Items(i).FindControl("imgSubmit"), Image).Visible = False
                    End If
            End Select
        Next
    End Sub
#End Region

End Class

End Namespace
#End Region
