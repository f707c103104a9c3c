' Runs a pop-up page that creates a new estimate row in the Budget table and, if asked, copies
' another estimate's activity and expense rows into it. Page_Load checks the session, then fills
' the source drop-down with active estimates. The OK image or link calls fp_SaveEstimate, which
' validates the ID and rejects duplicates through ff_DuplicatebudgetID. It then inserts the row
' and copies child rows with fp_Add_Estimate_Services_Expenses. All queries run on the shared
' OleDb connection held in Session("cnGlobal"). Results go back to the browser as registered
' script blocks that show an alert or close the window.
Namespace RenneLin
Public Class NewEstimate
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region
    ''' <summary>
    ''' Page-level fields reused by several methods. ff_DuplicatebudgetID creates and disposes cmd
    ''' before fp_SaveEstimate creates its own, so the two never hold it at the same time.
    ''' </summary>
    Private sSql As String
    Private dt As DataTable
    Private dr As DataRow
    Private cmd As OleDb.OleDbCommand

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A request whose stored session ID does not match the current one gets the expiry
        ' message, and the response ends before any other work.
        If Session("ID") <> Me.Session.SessionID Then
            MaintainScrollPositionOnPostBack = False : Response.Write(gs_SessionExpireMessage) : Response.End()
        End If
        If Not IsPostBack Then
            fp_fillCombo()
            ' The custom label, when set, replaces the default wording in the checkbox text and
            ' the title.
            If Session("Estimate_CustomLabel") & "" <> "" Then
                chkBasedOn.Text = " Base " & Session("Estimate_CustomLabel") & " On"
                lblTitle.Text = "Create New " & Session("Estimate_CustomLabel")
            End If

            fp_MacSettings()

            cmdNewHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/new_estimate.htm',false)")
            lnkNewHelp.Attributes.Add("href", "javascript:DisplayHelp('/new_estimate.htm',false)")
            txtID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
            txtID.Attributes.Add("onblur", "javascript:CleanString(this)")

            cmdNewCancel.Attributes.Add("onclick", "javascript:window.close()")
            lnkNewCancel.Attributes.Add("onclick", "javascript:window.close()")

            txtID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        End If
    End Sub

    Private Sub fp_MacSettings()
        txtID.Style.Add("width", "266")
        txtDesc.Style.Add("width", "266")
        ddBasedOn.Style.Add("width", "266")
    End Sub

    ''' <summary>
    ''' Builds the source list of active estimates, with the text showing the ID and then the
    ''' description.
    ''' </summary>
    Private Sub fp_fillCombo()
        ' The SQL provider joins strings with +, while any other provider uses the & operator of
        ' Access-style SQL.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL" : sSql = "Select BudgetID,  BudgetID + ' |. ' + BudgetGroupDesc as myText  "
            Case Else : sSql = "SELECT BudgetID, BudgetID & "" |. "" & BudgetGroupDesc  as myText  "
        End Select
        sSql = sSql & " from Budget WHERE Status ='Active' and IsEstimate = -1"
        ddBasedOn.DataValueField = "BudgetID"
        ddBasedOn.DataTextField = "myText"
        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDb.OleDbConnection), sSql, 1, 10, Session("MaximumRecords"), True)
        'add a blank item to the datalist to enable the placeholder selection
        dr = dt.NewRow
        ' The first selected column is BudgetID, so the inserted row becomes an empty-valued first
        ' entry. fp_SaveEstimate treats that empty value as "no source chosen".
        dr(0) = ""
        dt.Rows.InsertAt(dr, 0)

        ddBasedOn.DataSource = dt
        ddBasedOn.DataBind()
    End Sub

    Private Sub cmdNewOk_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewOk.Click
        fp_SaveEstimate()
    End Sub

    Private Sub lnkNewOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNewOk.Click
        fp_SaveEstimate()
    End Sub

    Private Sub fp_SaveEstimate()
        ' An ID that is blank or contains a dot is rejected before any database call.
        If InStr(txtID.Text, ".") > 0 Or txtID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language=Javascript> alert('Status: Please enter valid " & Session("Estimate_CustomLabel") & " ID.') </script>")
            Exit Sub
        End If
        If ff_DuplicatebudgetID(txtID.Text.Trim) Then Exit Sub
        ' EmployeeID is looked up from the estimate chosen in the drop-down, and the new row is
        ' marked Active with IsEstimate -1. Single quotes are doubled so they stay inside the SQL
        ' literals.
        sSql = "insert into Budget(BudgetID,BudgetGroupDesc,Status,IsEstimate,EmployeeID) values('" & Replace(txtID.Text.Trim, "'", "''") & "','" & Replace(txtDesc.Text, "'", "''") & "','Active',-1,'" & Replace(gf_ExecuteQueryScalar("select EmployeeID from Budget where BudgetID='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'", CType(Session("cnGlobal"), OleDb.OleDbConnection)), "'", "''") & "')"
        Try
            cmd = New OleDb.OleDbCommand(sSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            cmd.ExecuteNonQuery()

            ' Copying runs only when the box is ticked and a real estimate, not the blank first
            ' entry, is selected.
            If chkBasedOn.Checked And ddBasedOn.SelectedValue <> "" Then
                sSql = "Select * from BudgetActivity where BudgetID ='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'"
                fp_Add_Estimate_Services_Expenses(sSql)

                sSql = "Select * from BudgetExpense where BudgetID ='" & Replace(ddBasedOn.SelectedValue, "'", "''") & "'"
                fp_Add_Estimate_Services_Expenses(sSql)
            End If

            ' The drop-down is refilled so the new estimate appears in it. The script then closes
            ' the pop-up and asks the opener to refresh, if the opener provides RefreshOpener.
            fp_fillCombo()
            Session("EstimateMode") = "New Activity"
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            Session("NewEstimateID") = txtID.Text.Trim
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language=Javascript> alert('Status: Unable to create the new " & Session("Estimate_CustomLabel") & ". Please try again.') </script>")
        Finally
            cmd.Dispose()
            cmd = Nothing
            ' The inputs are cleared whether the save succeeded or failed.
            txtID.Text = "" : txtDesc.Text = "" : chkBasedOn.Checked = False : ddBasedOn.SelectedValue = ""
        End Try
    End Sub

    ''' <summary>
    ''' Duplicates every row returned by sSql under the new ID. The command builder derives the
    ''' INSERT statement from the SELECT, and da.Update sends only the added rows. For example, 3
    ''' source rows grow the table to 6, and 3 inserts are issued.
    ''' </summary>
    Sub fp_Add_Estimate_Services_Expenses(ByVal sSql As String)
        Dim da As New OleDb.OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
        Dim dt As New DataTable
        Dim cb As New OleDb.OleDbCommandBuilder(da)
        da.Fill(dt)
        ' The count is taken before any rows are added, so the loop copies only the original rows.
        Dim l_RowNo As Integer = dt.Rows.Count
        If l_RowNo > 0 Then
            For i As Integer = 0 To l_RowNo - 1
                Dim dr As DataRow = dt.NewRow
                dr.ItemArray = dt.Rows(i).ItemArray
                ' The first column gets a fresh GUID so that each copy has its own key.
                dr(0) = System.Guid.NewGuid
                dr("BudgetID") = txtID.Text.Trim
                dt.Rows.Add(dr)
            Next
            da.Update(dt)
        End If
        dt = Nothing
    End Sub
    Function ff_DuplicatebudgetID(ByVal lv_NewId As String) As Boolean
        sSql = "Select count(*) from Budget where BudgetID ='" & Replace(lv_NewId, "'", "''") & "'"
        Try
            cmd = New OleDb.OleDbCommand(sSql, CType(Session("cnGlobal"), OleDb.OleDbConnection))
            ' Any count above zero means the ID already exists; the alert is shown and True stops
            ' the save.
            If cmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("Estimate_CustomLabel") & " ID. " & Session("Estimate_CustomLabel") & "  ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(NewEstimate), "Alert Message", "<script language=Javascript> alert('Status: Unable to check the " & Session("Estimate_CustomLabel") & " ID. Please try again.') </script>")
            ' A failed check also returns True, so no insert is attempted.
            Return True
        Finally
            cmd.Dispose()
            cmd = Nothing
        End Try
    End Function

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Added on every render, postbacks included, so the browser does not offer remembered ID
        ' values.
        txtID.Attributes.Add("autocomplete", "off")
    End Sub
End Class
End Namespace
