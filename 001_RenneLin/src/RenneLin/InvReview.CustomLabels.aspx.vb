' Sets the page's captions from two session values and adjusts the invoice filter controls when
' the draft option is ticked. The custom label routine reads the session values, writes them into
' labels, grid headers and filter links, and then rebinds the grid.
Imports System.Data.common
Imports System.Drawing.Printing
Imports System.Data.SqlClient

Namespace RenneLin
Partial Public Class InvReview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

#End Region

#Region " Private procedures "

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Calling ToString on a session value that is missing throws, so both session keys must be set
    ''' before this runs.
    ''' </summary>
    Private Sub fp_ImplementCustomLabels()
        Label1.Text = Session("gs_Project_CusLabels_0").ToString & ":"
        Label2.Text = Session("Client_CustomLabel").ToString & ":"
        Label5.Text = Session("Client_CustomLabel").ToString & " Group:"
        Label4.Text = Session("gs_Project_CusLabels_0").ToString & " Group:"
        Label3.Text = Session("gs_Project_CusLabels_0").ToString & " Mgr:"

        ' Grid columns are addressed by position, so reordering columns 4, 5 or 10 would put these
        ' captions on the wrong headers.
        gridIR.Columns(4).HeaderText = Session("gs_Project_CusLabels_0").ToString & " ID"
        gridIR.Columns(5).HeaderText = Session("gs_Project_CusLabels_0").ToString & " Name"

        gridIR.Columns(10).HeaderText = Session("Client_CustomLabel").ToString & " ID"


        lnkClientFilters.Text = Session("Client_CustomLabel").ToString & " Filter"
        lnkProjFilter.Text = Session("gs_Project_CusLabels_0").ToString & " Filter"

        ' A SelectedIndex of -1 clears any selected row before the grid is rebound.
        gridIR.SelectedIndex = -1
        gridIR.DataBind()
    End Sub
    ''' <summary>
    ''' This only acts when the draft box is checked. Unchecking it leaves the four status boxes
    ''' disabled and keeps the process captions until other code resets them.
    ''' </summary>
    Private Sub fp_ToggleDraftInv()
        If chkDraftInv.Checked = True Then
            chkPrinted.Checked = False
            chkPrinted.Enabled = False
            chkUnprinted.Checked = False
            chkUnprinted.Enabled = False
            chkISC.Checked = False
            chkISC.Enabled = False
            chkISO.Checked = False
            chkISO.Enabled = False

            cmdMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"
            lnkMarkPrinted.Text = "Process Inv"
            lnkMarkPrinted.ToolTip = "Click to Process Selected Draft Invoice(s)"
        End If
    End Sub

#End Region


End Class
End Namespace
