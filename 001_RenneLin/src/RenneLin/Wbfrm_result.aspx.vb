Imports System.Data.OleDb
Imports System.Web.UI
Imports System.Web.UI.WebControls
Namespace RenneLin
Partial Public Class Wbfrm_result
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Holds the view bound on first load. It is also stored in session under "dv_Find", because
    ''' this field is empty again on every later request, so paging reads the session copy instead.
    ''' </summary>
    Dim dv As DataView

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Runs its work only on the first request: it builds the query from session text, loads the
    ''' rows, binds the grid and shows either the grid panel or the no-results message. Postbacks
    ''' rely on the session view and on the handlers below.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If Not (Page.IsPostBack) Then

            ' Makes the print button call the client-side script function PrintMe.
            cmdPrint.Attributes.Add("onclick", "javascript:PrintMe()")

            Dim dt As System.Data.DataTable
            dt = New DataTable
            Dim ls_sql_string As String
            ls_sql_string = String.Empty
            ls_sql_string = Session("sSQl")
            Dim ls_criteria As String
            ls_criteria = Session("ls_criteria")
            ' The query is the session SQL, a space, the session criteria and a closing semicolon,
            ' so "A" and "B" give "A B;".
            ls_sql_string = ls_sql_string + " " + ls_criteria + ";"
            dt = ControlHoursChecker.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), ls_sql_string, 0, 20, Session("MaximumRecords"), True)
            If Not IsNothing(dt) Then
                ' Page size shrinks to the row count only for 1 to 19 rows, so 7 rows show as one
                ' page of 7. Zero rows, or 20 and more, keep the grid's configured size.
                If dt.Rows.Count > 0 AndAlso dt.Rows.Count < 20 Then
                    gridResults.PageSize = dt.Rows.Count
                End If
                dv = New DataView(dt)
                gridResults.DataSource = dv
                gridResults.DataBind()
                ' Stored so that a page change can rebind without querying again.
                Session("dv_Find") = dv

                ' Both Visible and the CSS display style are set on the message and the panel, in
                ' each branch, so the two always show opposite states.
                If dt.Rows.Count = 0 Then
                    lblMessage.InnerText = "No matching records were found based on the keyword and selected criteria. Please click on 'New Search'  and type another keyword."
                    lblMessage.Visible = True
                    lblMessage.Style.Add("display", "block")
                    pnlGridResults.Visible = False
                    pnlGridResults.Style.Add("display", "none")
                Else
                    lblMessage.InnerText = ""
                    lblMessage.Visible = False
                    lblMessage.Style.Add("display", "none")
                    pnlGridResults.Visible = True
                    pnlGridResults.Style.Add("display", "block")
                End If
            Else
                ' When no table comes back, the grid and the session view are both cleared, so
                ' later paging has nothing old to show.
                gridResults.DataSource = Nothing
                gridResults.DataBind()
                Session("dv_Find") = Nothing
                lblMessage.InnerText = "No matching records were found based on the keyword and selected criterio. Please click on 'New Search'  and type another keyword."
                lblMessage.Visible = True
                lblMessage.Style.Add("display", "block")
                pnlGridResults.Visible = False
                pnlGridResults.Style.Add("display", "none")
            End If

        End If

    End Sub

#Region "Events"
    Private Sub lnkNewSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNewSearch.Click
        ' Scroll restoration is turned off before leaving for the search page.
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("Wbfrm_Find.aspx")
    End Sub
    ''' <summary>
    ''' Rebinds from the session view, which after a sort holds the sorted rows.
    ''' </summary>
    Private Sub gridResults_PageIndexChanged(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridResults.PageIndexChanged
        With gridResults
            .CurrentPageIndex = e.NewPageIndex
            .DataSource = CType(Session("dv_Find"), DataView)
            .DataBind()
        End With
    End Sub
    ''' <summary>
    ''' Does the same as the text link, for the image button.
    ''' </summary>
    Protected Sub cmdNewSearch_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNewSearch.Click
        Me.MaintainScrollPositionOnPostBack = False
        Response.Redirect("Wbfrm_Find.aspx")
    End Sub
    ''' <summary>
    ''' A repeat click on the same column flips the direction, and a new column starts ascending.
    ''' For example, Name gives "Name ASC", Name again gives "Name DESC", and then Date gives "Date
    ''' ASC". The last field and order are kept in ViewState.
    ''' </summary>
    Protected Sub gridResults_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridResults.SortCommand
        Try
            Dim dt As DataTable = New DataTable()
            Dim sortExpression As String
            If (Me.ViewState("LastSortField_Find") = e.SortExpression.ToString()) Then
                If (Me.ViewState("LastSortOrder_Find") = "ASC") Then
                    sortExpression = e.SortExpression.ToString() + " DESC"
                    Me.ViewState("LastSortOrder_Find") = "DESC"
                Else
                    sortExpression = e.SortExpression.ToString() + " ASC"
                    Me.ViewState("LastSortOrder_Find") = "ASC"
                End If
            Else
                sortExpression = e.SortExpression.ToString() + " ASC"
                Me.ViewState("LastSortOrder_Find") = "ASC"
            End If
            Me.ViewState("LastSortField_Find") = e.SortExpression.ToString()
            Dim ls_sql_string As String
            ls_sql_string = Session("sSQl")
            ls_sql_string += " " & Session("ls_criteria") & ";"
            ' Loads the data again through gf_GetDataTable2 rather than reusing the stored view.
            dt = ControlHoursChecker.gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), ls_sql_string)
            dt.DefaultView.Sort = sortExpression
            ' ToTable copies the rows in sorted order, so both the grid and the session view keep
            ' the new order.
            dt = dt.DefaultView.ToTable()
            Session("dv_Find") = dt.DefaultView
            gridResults.DataSource = dt
            gridResults.DataBind()
        Catch ex As Exception
            lblMessage.InnerText = "The results could not be sorted. Please click on 'New Search' and try again."
            lblMessage.Visible = True
            lblMessage.Style.Add("display", "block")
        End Try
    End Sub
#End Region

End Class
End Namespace
