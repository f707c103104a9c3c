' Serves the project journal web page: it first checks that the stored session ID matches the
' current session, then on the first request fills the journal type dropdown, applies the user's
' security and custom labels, and picks one of three start-up modes from the query string. A JType
' parameter opens the new-entry panel prefilled, and a ViewBy parameter selects a view and fills
' the grid. Otherwise both date ranges default to today before the grid is filled. On postback, a
' double-click in the report list is recognised through the postback target and prints the chosen
' report.
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Namespace RenneLin
Partial Class ProjectJournal
    Inherits System.Web.UI.Page

#Region "Page Load - Page Init"

    'Allows access to the Profile members
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return Context.Profile
        End Get
    End Property
    'Allows access to the ApplicationInstance members
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return Context.ApplicationInstance
        End Get
    End Property

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        'If the SessionID is Different from stored Session Variable, Redirect User to SessionExpire Page
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        Page.Title = Session("gs_Project_CusLabels_0") & " Journal"
        If Not (Page.IsPostBack) Then
            fp_FillDDJournal()
            'check permission 
            fp_GetProjectJournalSecurity(Session("gs_UserID").ToString)
            fp_GetProjectSecurity(Session("gs_UserID").ToString)
            'Add Client Security
            fp_ImplementClientSecurity()

            'Set Custom Labels
            fp_SetCustomLabels()
            'Get Setting for Max Record
            fs_MaxRecords = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"))
            'Set DropDown (Month/Day) Position for the from date
            gp_SetDDmonthDDdayLocation(ddFromMonth, ddFromDay)
            'Set DropDown(Month/Day) Position for the To date
            gp_SetDDmonthDDdayLocation(ddToMonth, ddToDay)

            gp_SetDDmonthDDdayLocation(cmbMonth, cmbDay)


            If Not (Request.QueryString("jProjectID") Is Nothing) Then
                ' A project ID passed in the query string prefills the textbox before the grid or
                ' new-entry panel is filled, so those fills can use it.
                txtProjectID.Text = Request.QueryString("jProjectID")
            End If

            'Com from Client Screen
            If Not (Request.QueryString("JType") Is Nothing) Then
                pnlProjJournal1.Visible = False
                pnlNewProjJoornal.Visible = True
                ' The new-entry panel takes the journal panel's left and top, so it appears in the
                ' same spot.
                pnlNewProjJoornal.Style("left") = pnlProjJournal1.Style("left")
                pnlNewProjJoornal.Style("top") = pnlProjJournal1.Style("top")
                ' Appending an empty string turns missing query values (Nothing) into empty
                ' strings before they are passed on.
                fp_fillControls(Request.QueryString("jProjectID") & "", _
                                Session("gs_UserID").ToString & "", _
                                Request.QueryString("jLinkID") & "", _
                                Request.QueryString("JType") & "")

            ElseIf Not (Request.QueryString("ViewBy") Is Nothing) Then
                fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
                fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)
                ' The ViewBy value is used as a position in ddViewBy, so it must be a numeric
                ' index within that list's item count.
                ddViewBy.SelectedIndex = Request.QueryString("ViewBy")
                fp_FillProjectID()
                fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
                ' For any view other than index 8, the list panel is hidden and the project ID
                ' textbox and list are shown.
                If ddViewBy.SelectedIndex <> 8 Then
                    PanList.Visible = False
                    txtProjectID.Visible = True
                    lstProjID.Visible = True
                End If
                ' Marks that the journal was opened in the ViewBy mode.
                Session("PJOpenedFrom") = "Project"
            Else
                fp_SetDateToToday(ddFromMonth, ddFromDay, ddFromYear)
                fp_SetDateToToday(ddToMonth, ddToDay, ddToYear)
                ' Last-user info is loaded only when no project ID came in the query string.
                If Request.QueryString("jProjectID") Is Nothing Then
                    'Grab UserID, time, date and eid
                    fp_GetLastUserInfo()
                End If

                'Populate the ProjectID
                fp_FillProjectID()
                fp_PopulateProjectJournalGrid(grdProjectJournal.CurrentPageIndex)
            End If

            ' A double-click posts back with lstReporttypes as the target and the selected value
            ' as the argument, which the postback branch below reads to print the report.
            lstReporttypes.Attributes.Add("ondblclick", "__doPostBack('lstReporttypes',this.value);")
            ' The delete buttons start disabled on each first load; this method never enables
            ' them.
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        Else
            'User Click On ReportType
            If Request.Form(postEventSourceID).Equals("lstReporttypes") Then
                'Print Report
                fp_PrintReport(Request.Form.Item(postEventArgumentID))
            End If
        End If
    End Sub

#End Region

#Region "Functions & Subroutines"
    ''' <summary>
    ''' Binds the active journal types, ordered by JType, to ddJournalType, showing Description and
    ''' storing JType as the value.
    ''' </summary>
    Private Sub fp_FillDDJournal()
        Dim dtJournaltype As DataTable = Nothing
        Dim drJournaltype As DataRow = Nothing
        Dim strSQLSelect As String

        ddJournalType.DataValueField = "JType"
        ddJournalType.DataTextField = "Description"

        strSQLSelect = "Select Description, JType from ProjectJournaltype where isInActive=0 order by JType"

        dtJournaltype = gf_GetDataTable(Session("CnGlobal"), strSQLSelect, 1, 10, Session("MaximumRecords"), True)
        ' Rows 6 to 8 are fixed positions in the ordered result, so this needs at least nine
        ' active types. Their descriptions are replaced with session custom labels before binding.
        dtJournaltype.Rows(6).Item("Description") = Session("TECustomLabel")
        dtJournaltype.Rows(7).Item("Description") = Session("ELCustomLabel")
        dtJournaltype.Rows(8).Item("Description") = Session("VNDRCustonLabel") & " Bill"

        ddJournalType.DataSource = dtJournaltype
        ddJournalType.DataBind()

    End Sub
#End Region

End Class
End Namespace
