Imports System.Web.Mail
Imports OleClient = System.Data.OleDb

Namespace RenneLin
''' <summary>
''' Page where the user decides what happens to entries chosen on another screen: unsubmit, approve,
''' reject, or submit them to a manager or to an employee picked from cmbEmp. Page_Load sets up the
''' choices from session flags on the first request. The OK buttons run fp_OK, which picks a submit
''' routine by session flag and then redirects back to the calling screen. Each routine works out
''' new ApprovalStatus and ApprovedBy values, gathers recipient IDs through ff_BuildEmailList and
''' passes them to fp_SendNotification.
''' </summary>
Public Class SubmitForm
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents imgbtnOK As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkOK As System.Web.UI.WebControls.LinkButton
    Protected WithEvents imgbtnCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents rbReject As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbApprove As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbUnSubmit As System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' Checking rbSubmitTo makes the approver the employee picked in cmbEmp. The three manager
    ''' radios instead look the approver up in the database for each entry, and cmbEmp is enabled
    ''' only while rbSubmitTo is checked.
    ''' </summary>
    Protected WithEvents rbSubmitTo As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbEmpManager As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbClientmanager As System.Web.UI.WebControls.RadioButton
    Protected WithEvents rbProjManager As System.Web.UI.WebControls.RadioButton
    ''' <summary>
    ''' Holds items of the form "ID |. First Last |. EMP" (VEN for rows with IsSub -1), followed by
    ''' a final SUPERVISOR item. The submit routines keep only the text before "|. ", so that
    ''' separator must stay in the query of ff_Build_ddTables.
    ''' </summary>
    Protected WithEvents cmbEmp As System.Web.UI.WebControls.DropDownList
    Protected WithEvents Label35 As System.Web.UI.WebControls.Label
    Protected WithEvents chk_ShowVendors As System.Web.UI.WebControls.CheckBox
    Protected WithEvents Label55 As System.Web.UI.WebControls.Label
    Protected WithEvents Panel1 As System.Web.UI.WebControls.Panel
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Private _ReqPage As Integer = 0   'Indicates TimeCardsView (0) and ElView (1)
    ''' <summary>
    ''' Because this is a field, it keeps the owner of the last approved or rejected row across loop
    ''' passes. It also carries over between the two submit calls that fp_OK makes in one request
    ''' for the reviewer and vendor-bill screens.
    ''' </summary>
    Private ls_EmpEntryBelongTo As String = ""  'To add records to bucket for approval notifications

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property


    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region 'Web Form Designer Generated Code

    ''' <summary>
    ''' Doubles every single quote so a value can sit inside a single-quoted SQL literal; for
    ''' example O'Neil becomes O''Neil. Convert.ToString turns Nothing and DBNull into an empty
    ''' string, so a missing value is written as ''.
    ''' </summary>
    Private Shared Function SqlText(ByVal value As Object) As String
        Return Convert.ToString(value).Replace("'", "''")
    End Function

#Region "Page Events"
    ''' <summary>
    ''' Runs its setup only on the first request, because later requests are postbacks of this same
    ''' page. It picks a branch from the session flags that the calling screen left behind, enables
    ''' Approve and Reject according to the matching permission flag, and sets the data source of
    ''' cmbEmp. It then chooses the default destination radio and attaches the client scripts.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ls_Query As String

        If Not Page.IsPostBack Then
            cmbEmp.Enabled = False
            ' These three-flag combinations (TC2 weekly view, TC1 sheet view, EL1 list) are tested
            ' in the same form in fp_OK and fp_Cancel. A new calling screen therefore has to be
            ' added in all three places to get matching setup and a matching return target.
            If (Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True) Or (Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False) Then
                ' For the time screens, Approve and Reject depend on giAllowToApproveTEs, the flag
                ' for approving other employees' time.
                If Session("giAllowToApproveTEs") = False Then ' added condition 'giAllowToApproveTEs' to validate whether the Supervisor can approve/reject TCs of other employees or not. 
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If

                _ReqPage = 0
                ' Only the data source is set inside these branches. Binding happens once after
                ' them, and chk_ShowVendors_CheckedChanged rebuilds the list again at the end of
                ' the first load. The final items therefore depend on the vendor check box and the
                ' TCSV project and employee IDs.
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
            ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                If Session("giELAllowPost") = False Then ' added condition 'giELAllowPost' to validate whether the Supervisor can approve/reject ELs of other employees or not.
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If
                _ReqPage = 1
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("EL_CurrentProjectID")), CStr(Session("EL_CurrentEmployeeID")), True)
            ElseIf Session("AJAX") = True Or Session("SIMPLETE") = True Then
                If Session("giAllowToApproveTEs") = False Then  ' added condition 'giAllowToApproveTEs' to validate whether the Supervisor can approve/reject TCs of other employees or not. 
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If

                _ReqPage = 0
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
            ElseIf Session("AJAX") = True Or Session("SIMPLEEL") = True Then
                ' Simple expense list: it uses the expense permission like the EL1 branch, but
                ' keeps _ReqPage at 0 and passes the ELST project and employee IDs.
                If Session("giELAllowPost") = False Then ' added condition 'giELAllowPost' to validate whether the Supervisor can approve/reject ELs of other employees or not.
                    rbApprove.Enabled = False
                    rbReject.Enabled = False
                Else
                    rbApprove.Enabled = True
                    rbReject.Enabled = True
                End If
                _ReqPage = 0
                cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("ELST_CurrentProjectID")), CStr(Session("ELST_CurrentEmployeeID")), True)
            Else
                ' When no calling-screen flag is set, the page falls back to query-string markers.
                ' VB compares a String with Nothing as if Nothing were an empty string, so a
                ' parameter that is present but empty counts as absent here.
                If Request.QueryString("PSubmit") <> Nothing Then
                    If Request.QueryString("PSubmit").Trim.ToUpper = "FRMREVEIWER" Then
                        ' For the reviewer marker, Approve and Reject stay enabled if either the
                        ' time or the expense permission is granted. They are disabled only when
                        ' both flags are False.
                        If Session("giAllowToApproveTEs") = False And Session("giELAllowPost") = False Then ' added condition 'giELAllowPost' to validate whether the Supervisor can approve/reject ELs of other employees or not.
                            rbApprove.Enabled = False
                            rbReject.Enabled = False
                        Else
                            rbApprove.Enabled = True
                            rbReject.Enabled = True
                        End If

                        _ReqPage = 0
                        cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
                    ElseIf Request.QueryString("PSubmit").Trim.ToUpper = "FRMVENDORBILL" Then
                        ' Vendor bills opened through PSubmit get Approve and Reject enabled
                        ' without checking any permission flag.
                        rbApprove.Enabled = True
                        rbReject.Enabled = True

                        _ReqPage = 0
                        cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
                    End If
                ElseIf Request.QueryString("pCalledFrmPO") <> Nothing Then
                    If Request.QueryString("pCalledFrmPO").Trim.ToUpper = "PO" Then
                        ' For purchase orders only Approve is gated, by
                        ' giPurchaseOrder_AllowApprove; Reject is not changed here.
                        If Session("giPurchaseOrder_AllowApprove") = False Then
                            rbApprove.Enabled = False
                        Else
                            rbApprove.Enabled = True
                        End If

                        _ReqPage = 0
                        cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
                    End If
                ElseIf Request.QueryString("pCalledFrmVB") <> Nothing Then
                    If Request.QueryString("pCalledFrmVB").Trim.ToUpper = "VB" Then
                        If Session("giVB_AllowApprove") = False Then
                            rbApprove.Enabled = False
                        Else
                            rbApprove.Enabled = True
                        End If

                        _ReqPage = 0
                        cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
                    End If
                ElseIf Request.QueryString("pIR") <> Nothing Then
                    ' Unlike the other markers, this value is trimmed but not upper-cased, so it
                    ' has to match InvoiceReview in exact case.
                    If Request.QueryString("pIR").Trim = "InvoiceReview" Then
                        If Session("AllowApprove_IR") = False Then
                            rbApprove.Enabled = False
                        Else
                            rbApprove.Enabled = True
                        End If

                        _ReqPage = 0
                        cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
                    End If
                End If
            End If

            ' Value and text both come from the single ID column, so SelectedValue carries the
            ' whole composite string. SUPERVISOR is appended after binding as the last item and
            ' has no "|. " separator, so the submit routines test for it by name.
            cmbEmp.DataValueField = "ID"
            cmbEmp.DataTextField = "ID"
            cmbEmp.DataBind()
            cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")
            Dim l_Submit As String
            ' A pending SubmitTowhome session value overrides the employee's stored preference and
            ' is cleared here, so it applies to one load only. A SUPERVISOR user also takes this
            ' branch even when the value is empty, and so lands on the cmbEmp choice.
            If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
                l_Submit = Session("SubmitTowhome")
                Session("SubmitTowhome") = ""
            Else
                ' Otherwise the default destination is the SubmitTo column of the logged-in
                ' employee's own row.
                l_Submit = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))
            End If

            ' Maps the destination code to a default radio. Code 0 or empty selects rbSubmitTo and
            ' enables cmbEmp, 1 the client manager, 2 the project manager and 3 the employee
            ' manager. Any other value leaves every destination unchecked, which Page_PreRender
            ' turns into a "please specify" alert on OK. For example, a stored 2 checks
            ' rbProjManager and keeps cmbEmp disabled.
            Select Case l_Submit
                Case 0, ""
                    rbSubmitTo.Checked = True
                    cmbEmp.Enabled = True
                Case 1
                    rbClientmanager.Checked = True
                Case 2
                    rbProjManager.Checked = True
                Case 3
                    rbEmpManager.Checked = True
            End Select

            ' Purchase orders and vendor bills cannot be sent to the project manager from this
            ' screen, so that radio is unchecked and disabled even if the stored code selected it.
            If Session("FROM_PO") Or Session("FROM_VB") Then
                rbProjManager.Checked = False
                rbProjManager.Enabled = False
            End If

            ' This call must come after the radio defaults are set. It rebuilds cmbEmp and enables
            ' the list only when rbSubmitTo is checked, so calling it earlier would leave the list
            ' state out of step with the chosen radio.
            chk_ShowVendors_CheckedChanged(Nothing, Nothing)

            ' Runs only on the first load. WebControl attributes are saved in view state, so the
            ' scripts stay attached on postbacks.
            addattributes()

        End If
    End Sub


#Region " Control Tabs per VendorBill, PO "

    ''' <summary>
    ''' Chooses the default destination for a purchase order or vendor bill and enables the manager
    ''' radios. It first maps the stored SubmitTo code to a radio, the same way Page_Load does. It
    ''' then checks whether the relevant employee has an EmpManager: the current user, or the vendor
    ''' when the code is 1 or 2.
    ''' </summary>
    Private Sub fp_controlTabsForPOVB(Optional ByVal pModule As String = "PO")
        Dim lsSubmitTo As String = ""
        Dim lsSubmitToEmp As String = Nothing
        lsSubmitToEmp = Session("gs_UserID")

        If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
            lsSubmitTo = CStr(Session("SubmitTowhome"))
            Session("SubmitTowhome") = ""
        Else
            lsSubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))
        End If

        ' IIf evaluates both request reads and returns the one that matches pModule. Any module
        ' other than "PO" reads the vendor bill parameter.
        Dim lsVendor As String = IIf(pModule = "PO", Request.Params("pVendorIDPO"), Request.Params("pVB_VendorID"))

        ' For codes 1 and 2, lsSubmitToEmp is switched to the vendor, so the EmpManager lookup
        ' below runs against the vendor instead of the current user.
        Select Case lsSubmitTo
            Case 0, ""
                rbSubmitTo.Checked = True
                cmbEmp.Enabled = True
            Case 1
                rbClientmanager.Checked = True
                lsSubmitToEmp = lsVendor
            Case 2
                rbProjManager.Checked = True
                lsSubmitToEmp = lsVendor
            Case 3  ' EMPMANAGER
                rbEmpManager.Checked = True
        End Select
        'The following code checks the Control rbEmpManager and hence the OK button becomes visible for Supervisor

        Dim lsSubEmp As String = gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = '" & SqlText(lsSubmitToEmp) & "';", CType(Session("cnGlobal"), OleClient.OleDbConnection))

        ' If that employee has an EmpManager, all three manager radios are enabled, except that
        ' code 1 keeps the employee manager disabled. With no EmpManager, all three are disabled
        ' and unchecked, so only rbSubmitTo remains usable.
        If lsSubEmp.Trim <> "" Then
            rbProjManager.Enabled = True
            rbEmpManager.Enabled = True
            rbClientmanager.Enabled = True
            If lsSubmitTo = "1" Then
                rbEmpManager.Enabled = False
                rbClientmanager.Enabled = True
            End If
        Else
            rbProjManager.Enabled = False
            rbEmpManager.Enabled = False
            rbClientmanager.Enabled = False
            rbProjManager.Checked = False
            rbEmpManager.Checked = False
            rbClientmanager.Checked = False
        End If
    End Sub

    ''' <summary>
    ''' Sets the destination radios for a purchase order from its ship-to target (pShipToAdressTO)
    ''' and the stored SubmitTo code. ff_DisableTabsPO looks up who owns that target, and its ByRef
    ''' results decide whether cmbEmp is enabled and whether a manager radio can be the default.
    ''' </summary>
    Private Sub fp_ControlOptionsForPO()
        Dim ls_SubmitTo As String

        If Session("SubmitTowhome") <> "" Or Session("gs_UserID") = "SUPERVISOR" Then
            ls_SubmitTo = Session("SubmitTowhome")
            Session("SubmitTowhome") = ""
        Else
            ls_SubmitTo = gf_ExecuteQueryScalar("SELECT SubmitTo FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))
        End If

        'The following code checks the Control rbEmpManager and hence the OK button becomes visible for Supervisor
        If gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", CType(Session("cnGlobal"), OleClient.OleDbConnection)).Trim <> "" Then
            ' The employee manager radio is enabled when the current user has an EmpManager.
            ' Without one it is disabled, except for a PROJECT ship-to, where ff_DisableTabsPO
            ' decides it from the project instead.
            rbEmpManager.Enabled = True
        Else
            If Request.Params("pShipToAdressTO") <> "PROJECT" Then
                rbEmpManager.Enabled = False
            End If
        End If

        ' Both flags are filled by ff_DisableTabsPO through ByRef and start False. That function's
        ' Case Else leaves the list flag untouched, so an unknown ship-to type keeps cmbEmp
        ' disabled.
        Dim lb_EnableEmpToSpecify, lhasManager As Boolean

        ' Unlike Page_Load, the codes are compared as strings here, so a stored value must be
        ' exactly "0" to "3". Any other value, including an empty string, leaves every radio
        ' unchecked and skips ff_DisableTabsPO.
        Select Case ls_SubmitTo
            Case "0"
                ff_DisableTabsPO(lb_EnableEmpToSpecify, lhasManager, ls_SubmitTo)
                cmbEmp.Enabled = lb_EnableEmpToSpecify
                rbSubmitTo.Checked = True
            Case "1"
                ff_DisableTabsPO(lb_EnableEmpToSpecify, lhasManager, ls_SubmitTo)
                cmbEmp.Enabled = lb_EnableEmpToSpecify
                ' The client manager becomes the default only when an owning employee was found
                ' and the PO ships to a client or client contact. For example, code 1 with a
                ' PROJECT ship-to leaves no radio checked.
                If lhasManager = True And (Request.Params("pShipToAdressTO") = "CLIENT" Or Request.Params("pShipToAdressTO") = "CLICONTACT") Then
                    rbClientmanager.Checked = True
                End If
            Case "2"
                ff_DisableTabsPO(lb_EnableEmpToSpecify, lhasManager, ls_SubmitTo)
                cmbEmp.Enabled = lb_EnableEmpToSpecify
                ' Likewise, the project manager is the default only for a PROJECT ship-to whose
                ' owner was found.
                If lhasManager = True And Request.Params("pShipToAdressTO") = "PROJECT" Then
                    rbProjManager.Checked = True
                End If
            Case "3"
                ' Code 3 still runs ff_DisableTabsPO to enable or disable the radios, but leaves
                ' cmbEmp's enabled state as it was. It checks the employee manager only if the
                ' user has an EmpManager.
                ff_DisableTabsPO(lb_EnableEmpToSpecify, lhasManager, ls_SubmitTo)
                If gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", CType(Session("cnGlobal"), OleClient.OleDbConnection)).Trim <> "" Then
                    rbEmpManager.Checked = True
                Else
                    If Request.Params("pShipToAdressTO") <> "PROJECT" Then
                        rbEmpManager.Checked = False
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Finds the employee who owns the PO's ship-to target, using the type in pShipToAdressTO
    ''' (CLIENT, PROJECT, CLICONTACT or CUSTOM) and the ID in pShipToAdres_ProjCliOrCliCon. It
    ''' reports back through the ByRef flags: phasManager is True when an owner exists, and
    ''' plb_EnableEmpToSpecify is True when none does and the user must pick someone from cmbEmp. It
    ''' also disables the manager radios that have nobody behind them.
    ''' </summary>
    Private Sub ff_DisableTabsPO(ByRef plb_EnableEmpToSpecify As Boolean, ByRef phasManager As Boolean, ByVal pSubmitTo As String)
        'Populated in Purchase order 
        Dim pl_ShipToAddressTo, l_ShipToAddress_ProjectCLientOrClient, ls_EmployeeID As String
        pl_ShipToAddressTo = Request.Params("pShipToAdressTO")
        l_ShipToAddress_ProjectCLientOrClient = Request.Params("pShipToAdres_ProjCliOrCliCon")

        ls_EmployeeID = ""
        ' pShipToAdressTO has to be present: ToUpper on a missing parameter raises a
        ' NullReferenceException, and the callers do not catch it.
        Select Case pl_ShipToAddressTo.ToUpper()
            Case "CLIENT"
                ' For a client ship-to, the owner is the client's EmployeeID. The project manager
                ' radio is disabled in both outcomes; when no owner is found, the client manager
                ' radio is disabled too.
                ls_EmployeeID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Client WHERE ClientID='" & SqlText(l_ShipToAddress_ProjectCLientOrClient) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))

                If ls_EmployeeID.Trim <> "" Then
                    rbProjManager.Enabled = False
                    plb_EnableEmpToSpecify = False
                    phasManager = True
                Else
                    rbProjManager.Enabled = False
                    rbClientmanager.Enabled = False
                    plb_EnableEmpToSpecify = True
                    phasManager = False
                End If

            Case "PROJECT"
                ' For a project ship-to, the project's own EmployeeID decides whether an owner
                ' exists. The client manager radio then depends separately on the owner of the
                ' project's client, found through the LEFT JOIN.
                ls_EmployeeID = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & SqlText(Trim(l_ShipToAddress_ProjectCLientOrClient)) & "';", CType(Session("cnGlobal"), OleClient.OleDbConnection))
                If ls_EmployeeID.Trim <> "" Then
                    plb_EnableEmpToSpecify = False
                    phasManager = True

                    ls_EmployeeID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & SqlText(Trim(l_ShipToAddress_ProjectCLientOrClient)) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))
                    If ls_EmployeeID.Trim <> "" Then
                        rbClientmanager.Enabled = True
                    Else
                        rbClientmanager.Enabled = False
                    End If

                    ' For ordinary users, the employee manager radio follows the user's
                    ' EmpManager. For SUPERVISOR the code repeats the project-owner lookup, which
                    ' already returned a non-empty value to reach this branch, so with unchanged
                    ' data the radio ends up enabled.
                    If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        If gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", CType(Session("cnGlobal"), OleClient.OleDbConnection)).Trim <> "" Then
                            rbEmpManager.Enabled = True
                        Else
                            rbEmpManager.Enabled = False
                        End If
                    ElseIf Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                        ls_EmployeeID = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & SqlText(Trim(l_ShipToAddress_ProjectCLientOrClient)) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))
                        If ls_EmployeeID.Trim <> "" Then
                            rbEmpManager.Enabled = True
                        Else
                            rbEmpManager.Enabled = False
                        End If
                    End If
                Else
                    rbProjManager.Enabled = False
                    rbClientmanager.Enabled = False
                    plb_EnableEmpToSpecify = True
                    phasManager = False
                End If
            Case "CLICONTACT"
                ' For a client contact, the owner is the EmployeeID of the client the contact
                ' belongs to. The outcomes match the CLIENT case.
                ls_EmployeeID = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Client LEFT JOIN ClientContact ON Client.ClientID=ClientContact.ClientID where ClientContact.CliConID='" & SqlText(l_ShipToAddress_ProjectCLientOrClient) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))
                If ls_EmployeeID.Trim <> "" Then
                    rbProjManager.Enabled = False
                    plb_EnableEmpToSpecify = False
                    phasManager = True
                Else
                    rbProjManager.Enabled = False
                    rbClientmanager.Enabled = False
                    plb_EnableEmpToSpecify = True
                    phasManager = False
                End If
            ' A custom address has no owner to look up: the project and client manager radios are
            ' disabled and the user must choose from cmbEmp.
            Case "CUSTOM"
                rbProjManager.Enabled = False
                rbClientmanager.Enabled = False
                plb_EnableEmpToSpecify = True
                phasManager = False
            ' Any other ship-to value only clears phasManager. plb_EnableEmpToSpecify and every
            ' radio keep their earlier state.
            Case Else
                phasManager = False
        End Select

    End Sub

#End Region

    ''' <summary>
    ''' Adds client-side onclick scripts to each destination radio. Clicking a radio replaces the
    ''' onclick of the OK image button and link with a confirm whose text names that action, then
    ''' calls the page script EnableRB. The scripts find the buttons by the ids imgbtnOK and lnkOK,
    ''' so the rendered client IDs must equal the server IDs. These handlers replace the ones
    ''' Page_PreRender sets from the radio that is checked when the page renders.
    ''' </summary>
    Private Sub addattributes()
        '======================================
        '==============================ADDING ATTRIBUTES
        '======================================
        rbApprove.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Do you want to approve the entries?')};document.getElementById('lnkOK').onclick=function(){return confirm('Do you want to approve the entries?')};EnableRB()")
        rbClientmanager.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Do you want to submit to Client Manager?')};document.getElementById('lnkOK').onclick=function(){return confirm('Do you want to submit to Client Manager?')};EnableRB()")
        rbEmpManager.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Do you want to submit to Employee Manager?')};document.getElementById('lnkOK').onclick=function(){return confirm('Do you want to submit to Employee Manager?')};EnableRB()")
        rbProjManager.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Do you want to submit to Project Manager?')};document.getElementById('lnkOK').onclick=function(){return confirm('Do you want to submit to Project Manager?')};EnableRB()")
        rbSubmitTo.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Do you want to submit the entries?')};document.getElementById('lnkOK').onclick=function(){return confirm('Do you want to submit the entries?')};EnableRB()")

        ' Any exception while reading the status parameters or adding the Reject and Unsubmit
        ' scripts is discarded. Those two radios then have no script, while the other radios keep
        ' theirs.
        Try

            ' For a purchase order whose passed status is 1, the Reject and Unsubmit scripts ask
            ' whether the user wants to give a reason. They store 1 or 0 in the HiddenShowReminder
            ' field and return true either way, so the postback goes ahead. fp_OK reads that field
            ' to decide whether to open the message composer. An empty status already failed the
            ' outer test, and any other status, for example 3, gets a plain confirm that can
            ' cancel the postback.
            If Request.Params("pPO_ApprovalStatus") <> Nothing Then
                If Request.Params("pPO_ApprovalStatus") <> "2" And (Request.Params("pPO_ApprovalStatus") = "" Or Request.Params("pPO_ApprovalStatus") = "1") Then
                    rbReject.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){if (confirm('Would you like to give reason for rejection?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};document.getElementById('lnkOK').onclick=function(){if (confirm('Would you like to give reason for rejection?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){if (confirm('Would you like to give reason for Unsubmit?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};document.getElementById('lnkOK').onclick=function(){if (confirm('Would you like to give reason for UnSubmit?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};EnableRB()")
                Else
                    rbReject.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};EnableRB()")
                End If
            ElseIf Request.Params("pVB_ApprovalStatus") <> Nothing Then
                ' The vendor bill status gets the same treatment as the purchase order status
                ' above.
                If Request.Params("pVB_ApprovalStatus") <> "2" And (Request.Params("pVB_ApprovalStatus") = "" Or Request.Params("pVB_ApprovalStatus") = "1") Then
                    rbReject.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){if (confirm('Would you like to give reason for rejection?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};document.getElementById('lnkOK').onclick=function(){if (confirm('Would you like to give reason for rejection?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){if (confirm('Would you like to give reason for Unsubmit?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};document.getElementById('lnkOK').onclick=function(){if (confirm('Would you like to give reason for UnSubmit?')){document.getElementById('HiddenShowReminder').value = 1; return true} else{document.getElementById('HiddenShowReminder').value = 0; return true}};EnableRB()")
                Else
                    rbReject.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};EnableRB()")
                    rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};EnableRB()")
                End If
            Else
                ' Without either status parameter, as on the time and expense screens, Reject and
                ' Unsubmit get plain confirms and the hidden field is left alone.
                rbReject.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to Reject the Entries ?')};EnableRB()")
                rbUnSubmit.Attributes.Add("onclick", "javascript:document.getElementById('imgbtnOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};document.getElementById('lnkOK').onclick=function(){return confirm('Are you sure you want to UnSubmit the Entries ?')};EnableRB()")
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Procedures"

    ''' <summary>
    ''' Returns the rows for cmbEmp as a single column named ID, built in SQL. The query text is
    ''' built from pDataProvider and ShowVndrs, and CN supplies the connection that gf_GetDataTable
    ''' reads through.
    ''' </summary>
    Public Function ff_Build_ddTables(ByVal FiltersOn As Boolean, ByVal pUserID As String, ByVal MaxRecords As Integer, ByVal pDataProvider As String, ByRef CN As OleClient.OleDbConnection, ByVal pProjectID As String, ByVal pEmployeeID As String, Optional ByVal ShowVndrs As Boolean = False) As DataTable
        Dim dt As New DataTable
        Dim ls_Query As String
        ' Jet needs IIF and one-argument ISNULL, while other providers get two-argument ISNULL and
        ' CASE. Both build "EmployeeID |. First Last |. EMP", with VEN when IsSub is -1. For
        ' example, ID E07 with first name A, last name B and IsSub 0 gives "E07 |. A B |. EMP"; a
        ' null first name gives "E07 |.  B |. EMP".
        If pDataProvider = "JET" Then
            ls_Query = "SELECT EmployeeID + ' |. ' + IIF(ISNULL(EmpFName),'',EmpFName) + ' ' +  IIF(ISNULL(EmpLName),'',EmpLName) + ' |. ' + IIf(Employee.IsSub=-1,'VEN','EMP') as ID FROM Employee "
        Else
            ls_Query = "SELECT EmployeeID + ' |. ' + ISNULL(EmpFName,'') + ' ' + ISNULL(EmpLName,'') + ' |. ' + (CASE WHEN Employee.IsSub='-1' then 'VEN' ELSE 'EMP' END) as ID FROM Employee "
        End If
        ' An active row has Status Active or null. When vendors are hidden, rows must also have
        ' IsSub 0.
        If ShowVndrs Then
            ls_Query = ls_Query + " WHERE (Status='Active' OR Status IS NULL) "
        Else
            ls_Query = ls_Query + " WHERE (Status='Active' OR Status IS NULL) and IsSub = 0 "
        End If

        dt = gf_GetDataTable(CN, ls_Query, 0, 10, 0, True)
        Return dt
    End Function

    ''' <summary>
    ''' Applies the chosen action to the expense entries whose IDs are in SubmitELIDs. It loads
    ''' ExpenseLog rows through the listing screen's WHERE text and changes the matching rows in
    ''' memory. It then writes all modified rows back in one adapter Update and sends a single
    ''' notification to every recipient queued along the way.
    ''' </summary>
    Friend Sub cmdSubmit_ClickEL(ByVal conn As OleClient.OleDbConnection)
        Dim ls_SQL As String = ""
        Dim Query As String = ""
        ' The selected IDs come from the SubmitELIDs session array filled by the calling screen.
        ' If that array is missing, the loop below fails when it reads Length.
        Dim l_strSelectIDs() As String = CType(Session("SubmitELIDs"), String())
        Dim dataEL As New DataSet()
        Dim dataAdapterTE As OleClient.OleDbDataAdapter
        Dim dataCmdBuilder As OleClient.OleDbCommandBuilder
        Dim l_strstatus As String
        Dim lb_ApprovalStatus As Boolean

        ls_SQL = "SELECT ExpenseLog.ELID, ExpenseLog.EmployeeID, ExpenseLog.ProjectID, ExpenseLog.ExpID, ExpenseLog.ELDescription, " & _
                 "ExpenseLog.ELCost, ExpenseLog.ELMarkup, ExpenseLog.ELBillable, ExpenseLog.ELChgAmt, ExpenseLog.ELMemo, " & _
                 "ExpenseLog.ELBilled, ExpenseLog.ELBilled, ExpenseLog.ELDate, ExpenseLog.TransactionID, ExpenseLog.ELUnits, " & _
                 "ExpenseLog.TransNumOld, ExpenseLog.ELMemoFlag, ExpenseLog.ELPosted, ExpenseLog.ELFlag1, ExpenseLog.ELFlag2, " & _
                 "ExpenseLog.ELFlag3, ExpenseLog.ELTax1, ExpenseLog.ELTax2, ExpenseLog.ELTax3, ExpenseLog.ELTaxFlag, " & _
                 "ExpenseLog.Reimbursable, ExpenseLog.ELPaid, ExpenseLog.IsProduct, ExpenseLog.isSub, ExpenseLog.LastUpdated, ExpenseLog.ApprovedBy, ExpenseLog.ApprovalStatus " & _
                 "FROM ExpenseLog "

        ' The filter is the listing screen's own WHERE text: ELRevSqlWhere when TEReviewer is set,
        ' ELST_Where otherwise. It is appended unchanged, so it must be a complete clause (or
        ' empty) that fits right after FROM ExpenseLog. It also decides which rows the IDs can be
        ' found in.
        If Session("TEReviewer") = False Then
            ls_SQL = ls_SQL + Session("ELST_Where")
        Else
            ls_SQL = ls_SQL + Session("ELRevSqlWhere")
        End If

        dataAdapterTE = New OleClient.OleDbDataAdapter(ls_SQL, conn)
        ' The command builder derives the UPDATE used at the end from this SELECT. The table's key
        ' column therefore has to stay in the column list, and the query has to stay on the single
        ' ExpenseLog table.
        dataCmdBuilder = New OleClient.OleDbCommandBuilder(dataAdapterTE)
        dataAdapterTE.Fill(dataEL, "DataEL")

        Dim cnt As Integer
        Dim l_strMsgBox As String
        Dim rowsTODO() As DataRow = Nothing
        Dim lobj_drTodo As DataRow = Nothing
        Dim ls_EmpEntryBelongsTo As String
        Dim lsArrsEmails() As String
        Dim MsgType As String = ""

        l_strMsgBox = "Selected entries were successfully Submitted for Approval"

        ' Each selected ID is looked up in the loaded table. A null ID, or one outside the
        ' filtered rows, is skipped without notice.
        For cnt = 0 To l_strSelectIDs.Length - 1

            If l_strSelectIDs(cnt) IsNot Nothing Then
                ' The ID is quoted inside a DataTable filter expression, and only the first
                ' matching row is processed.
                rowsTODO = dataEL.Tables("DataEL").Select("ELID='" & l_strSelectIDs(cnt).ToString & "'")
            Else
                rowsTODO = Nothing
            End If
            If rowsTODO Is Nothing = False Then
                If rowsTODO.Length > 0 Then
                    ' Only entries with ELPosted 0 are changed. Approval sets ELPosted to -1, so
                    ' approved entries are left alone by later unsubmits, rejects and submits, and
                    ' only change the summary text.
                    If rowsTODO(0)("ELPosted") = 0 Then
                        ' The checked radio decides the action, tested in this order: unsubmit,
                        ' approve, reject, and otherwise submit to the chosen destination.
                        If rbUnSubmit.Checked Then
                            ' Unsubmit resets the status to 0 only for a null status or status 1;
                            ' other statuses stay as they are.
                            If IsDBNull(rowsTODO(0)("ApprovalStatus")) OrElse rowsTODO(0)("ApprovalStatus") = 1 Then
                                rowsTODO(0).BeginEdit()
                                rowsTODO(0)("ApprovalStatus") = 0
                                rowsTODO(0).EndEdit()
                            End If

                        ElseIf rbApprove.Checked Then
                            ' An entry is approved if it is the user's own and
                            ' gi_ELAllowApproveOwnTime is set, or otherwise if giELAllowPost is
                            ' not False. With giELAllowPost False nothing changes. For example, an
                            ' own entry with the own-time flag off and giELAllowPost True is still
                            ' approved by the last branch. Approval sets status 2 and ELPosted -1
                            ' and queues the entry's owner for the approval mail.
                            If Session("gi_ELAllowApproveOwnTime") = True And rowsTODO(0)("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper Then
                                rowsTODO(0).BeginEdit()
                                rowsTODO(0)("ApprovalStatus") = 2
                                rowsTODO(0)("ELPosted") = -1
                                l_strstatus = rowsTODO(0)("ApprovedBy") & ""
                                ls_EmpEntryBelongTo = rowsTODO(0)("EmployeeID") & ""
                                rowsTODO(0).EndEdit()
                                ' ff_BuildEmailList returns False only when it throws. MsgType is
                                ' overwritten on every row, so the single mail at the end uses the
                                ' kind of the last row that set it.
                                If Not ff_BuildEmailList(lsArrsEmails, ls_EmpEntryBelongTo.Trim) Then
                                    MsgType = ""
                                Else
                                    MsgType = "Approve Expense"
                                End If
                            ElseIf Session("giELAllowPost") = False Then  'added condition 'giELAllowPost' to if approve condition. It validates the condition when supervisor approves/rejects ELs of other employees
                            Else
                                rowsTODO(0).BeginEdit()
                                rowsTODO(0)("ApprovalStatus") = 2
                                rowsTODO(0)("ELPosted") = -1
                                l_strstatus = rowsTODO(0)("ApprovedBy") & ""
                                ls_EmpEntryBelongTo = rowsTODO(0)("EmployeeID") & ""
                                rowsTODO(0).EndEdit()
                                If Not ff_BuildEmailList(lsArrsEmails, ls_EmpEntryBelongTo.Trim) Then
                                    MsgType = ""
                                Else
                                    MsgType = "Approve Expense"
                                End If
                            End If
                        ElseIf rbReject.Checked = True Then
                            ' Reject applies only to status 1 or 3: it sets 4 and queues the
                            ' owner. Null and other statuses are left alone.
                            If IsDBNull(rowsTODO(0)("ApprovalStatus")) = False Then
                                If rowsTODO(0)("ApprovalStatus") = 1 Or rowsTODO(0)("ApprovalStatus") = 3 Then
                                    rowsTODO(0).BeginEdit()
                                    rowsTODO(0)("ApprovalStatus") = 4
                                    l_strstatus = rowsTODO(0)("ApprovedBy") & ""
                                    ls_EmpEntryBelongTo = rowsTODO(0)("EmployeeID") & ""
                                    rowsTODO(0).EndEdit()
                                    If Not ff_BuildEmailList(lsArrsEmails, ls_EmpEntryBelongTo.Trim) Then
                                        MsgType = ""
                                    Else
                                        MsgType = "Reject Expense"
                                    End If
                                End If
                            End If
                        Else
                            ' Submit path. The edit opened here is closed by the EndEdit after
                            ' LastUpdated is stamped below.
                            rowsTODO(0).BeginEdit()
                            Dim lsApprovedEmp As String = ""
                            ' Manager destinations resolve the approver from the entry's project.
                            ' Client manager uses the EmployeeID of the project's client and falls
                            ' back to the project's own EmployeeID. Project manager uses the
                            ' project's EmployeeID. Employee manager uses the user's EmpManager,
                            ' falling back to the project's EmployeeID when that is empty or the
                            ' user is SUPERVISOR.
                            If rbClientmanager.Checked = True Or rbProjManager.Checked = True Or rbEmpManager.Checked = True Then
                                If rbClientmanager.Checked = True Then
                                    lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", CType(Session("cnGlobal"), OleClient.OleDbConnection))
                                    If lsApprovedEmp.Trim = "" Then
                                        lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", conn)
                                    End If
                                End If
                                If rbProjManager.Checked = True Then
                                    lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", conn)
                                End If
                                If rbEmpManager.Checked = True Then
                                    If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                                        lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", CType(Session("cnGlobal"), OleClient.OleDbConnection))
                                    End If

                                    If lsApprovedEmp.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                                        lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", conn)
                                    End If
                                End If

                                ' Status changes on submit: null, 0 and 4 become 1 with the new
                                ' approver. Status 1 becomes 3 when the approver changes, and
                                ' ApprovedBy is updated either way. Other statuses keep their
                                ' status and approver. For example, status 1 with ApprovedBy E07
                                ' submitted to E09 becomes status 3 with ApprovedBy E09.
                                If IsDBNull(rowsTODO(0)("ApprovalStatus")) Then
                                    rowsTODO(0)("ApprovalStatus") = 1
                                    rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                Else
                                    If rowsTODO(0)("ApprovalStatus") = 0 Then
                                        rowsTODO(0)("ApprovalStatus") = 1
                                        rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                    ElseIf rowsTODO(0)("ApprovalStatus") = 1 Then
                                        If lsApprovedEmp <> rowsTODO(0)("ApprovedBy") Then
                                            rowsTODO(0)("ApprovalStatus") = 3
                                        End If
                                        rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                    ElseIf rowsTODO(0)("ApprovalStatus") = 4 Then
                                        rowsTODO(0)("ApprovalStatus") = 1
                                        rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                    End If
                                End If
                                ' The resolved approver, not the entry's owner, is queued for the
                                ' submit mail.
                                If Not ff_BuildEmailList(lsArrsEmails, lsApprovedEmp) Then
                                    MsgType = ""
                                Else
                                    MsgType = "Submit Expense"
                                End If
                            End If
                            ' When submitting to a named person, an empty cmbEmp list ends the
                            ' method at once, before the update and the notification. No change
                            ' made earlier in this call is saved.
                            If rbSubmitTo.Checked Then
                                If cmbEmp.Items.Count = 0 Then
                                    Exit Sub
                                End If
                                Dim l_strsubmitTo As String
                                ' The selected value is cut at the "|. " separator unless it is
                                ' SUPERVISOR. For example, "E07 |. A B |. EMP" gives index 4,
                                ' Substring(0, 4) is "E07 ", and Trim leaves E07.
                                l_strsubmitTo = cmbEmp.SelectedValue.ToString.ToUpper.Trim
                                If l_strsubmitTo <> "SUPERVISOR" Then
                                    l_strsubmitTo = l_strsubmitTo.Substring(0, (l_strsubmitTo.IndexOf("|. "))).Trim
                                End If
                                ' Same status changes as for the manager destinations, with the
                                ' picked ID as the approver.
                                If IsDBNull(rowsTODO(0)("ApprovalStatus")) Then
                                    rowsTODO(0)("ApprovalStatus") = 1
                                    rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                ElseIf rowsTODO(0)("ApprovalStatus") = 0 Then
                                    rowsTODO(0)("ApprovalStatus") = 1
                                    rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                ElseIf rowsTODO(0)("ApprovalStatus") = 1 Then
                                    If l_strsubmitTo <> rowsTODO(0)("ApprovedBy") Then
                                        rowsTODO(0)("ApprovalStatus") = 3
                                    End If
                                    rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                ElseIf rowsTODO(0)("ApprovalStatus") = 4 Then
                                    rowsTODO(0)("ApprovalStatus") = 1
                                    rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                End If
                                ' The picked ID is kept in view state and read back from there as
                                ' the mail recipient.
                                ViewState("Specified_ID") = l_strsubmitTo.Trim

                                If Not ff_BuildEmailList(lsArrsEmails, ViewState("Specified_ID")) Then
                                    MsgType = ""
                                Else
                                    MsgType = "Submit Expense"
                                End If
                            End If
                        End If
                        ' Stamped on every unposted entry reached, even when the chosen action
                        ' left its status unchanged, so such rows also count as modified and are
                        ' written back. ToUniversalTime converts the server's local time to UTC.
                        rowsTODO(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        rowsTODO(0).EndEdit()

                    Else
                        l_strMsgBox = "Some of the Entries were skipped because they were already Approved"
                    End If
                End If
            End If
        Next
        'Updating datable in data adapter
        If dataEL.HasChanges(DataRowState.Modified) Then
            ' Only rows in the ModifiedCurrent state are sent, in one Update call after the loop.
            ' An error from it ends the method before any mail goes out.
            dataAdapterTE.Update(dataEL.Tables("DataEL").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
        End If
        rowsTODO = Nothing
        ' One notification covers every queued recipient. It runs only when MsgType, as left by
        ' the last row that set it, is not empty. For example, approving rows of E02 and E05
        ' queues both IDs, and each gets an Approve Expense mail.
        If MsgType <> "" And Not IsNothing(lsArrsEmails) AndAlso lsArrsEmails.Length > 0 Then
            fp_SendNotification(lsArrsEmails, CType(Session("gs_UserID"), String), MsgType, conn, "Submit")
        End If

    End Sub

    ''' <summary>
    ''' Time entry counterpart of cmdSubmit_ClickEL. It loads TimeEntry rows through the listing
    ''' screen's WHERE text, applies the checked action to each ID in SubmitTEIDs, writes the
    ''' modified rows back through a command builder and sends one notification. It differs in the
    ''' permission flags used for approval, and in leaving ApprovedBy unchanged when a submit at
    ''' status 1 names the same approver.
    ''' </summary>
    Friend Sub cmdSubmit_ClickTC(ByVal conn As OleClient.OleDbConnection)

        Dim strSelectIDs() As String = CType(Session("SubmitTEIDs"), String())
        Dim dataset1 As New DataSet()
        Dim TE_AdapterCur As OleClient.OleDbDataAdapter
        Dim TE_lsbcurrent As OleClient.OleDbCommandBuilder
        Dim SQLQuery As String
        Dim l_strMsgBox As String = ""
        Dim lsArrsEmails() As String
        Dim Query As String
        Dim logPrev, logPrevAppStatus As String
        Dim MsgType As String = ""

        Query = "SELECT TimeEntry.ProjectID, TimeEntry.EmployeeID,TimeEntry.TEPosted, TimeEntry.LastUpdated,TimeEntry.TEBillStatus,TimeEntry.TEID,TimeEntry.ApprovedBy, TimeEntry.ApprovalStatus FROM TimeEntry "

        ' The filter comes from the first flag that is set among FROM_TCSV, FROM_TCWV, SIMPLETE
        ' and TEReviewer. With none set, the SELECT has no WHERE and every TimeEntry row is
        ' loaded; lookups by TEID still work on that full table.
        If Session("FROM_TCSV") = True Then
            Query = Query + Session("TCSV_Where")
        ElseIf Session("FROM_TCWV") = True Then
            Query = Query + Session("TCWV_Where")
        ElseIf Session("SIMPLETE") = True Then
            Query = Query + Session("TCST_Where")
        ElseIf Session("TEReviewer") = True Then
            Query = Query + Session("TERevSqlWhere")
        End If


        TE_AdapterCur = New OleClient.OleDbDataAdapter(Query, conn)
        TE_lsbcurrent = New OleClient.OleDbCommandBuilder(TE_AdapterCur)
        ' EnforceConstraints is off, so Fill does not check key or unique constraints on the
        ' loaded rows.
        dataset1.EnforceConstraints = False
        TE_AdapterCur.Fill(dataset1, "dataTE")
        Try

            Dim ls_EmpEntryBelongsTo As String


            l_strMsgBox = "Selected entries were successfully Submitted for Approval"

            Dim cnt As Integer

            Dim rowsTODO() As DataRow = Nothing
            Dim lobj_drTodo As DataRow = Nothing
            For cnt = 0 To strSelectIDs.Length - 1
                If strSelectIDs(cnt) IsNot Nothing Then
                    rowsTODO = dataset1.Tables("dataTE").Select("TEID='" & strSelectIDs(cnt).ToString & "'")
                Else
                    rowsTODO = Nothing
                End If
                If rowsTODO Is Nothing = False Then
                    If rowsTODO.Length > 0 Then

                        ' Only rows with TEPosted 0 change, and approval sets TEPosted to -1,
                        ' mirroring ELPosted in the expense routine.
                        If rowsTODO(0)("TEPosted") = 0 Then
                            If rbUnSubmit.Checked Then
                                If IsDBNull(rowsTODO(0)("ApprovalStatus")) OrElse rowsTODO(0)("ApprovalStatus") = 1 Then
                                    rowsTODO(0).BeginEdit()
                                    rowsTODO(0)("ApprovalStatus") = 0
                                    rowsTODO(0).EndEdit()
                                End If
                            Else
                                If rbApprove.Checked Then
                                    ' Approval works as in the expense routine, but uses
                                    ' gi_TEAllowApproveOwnTime for the user's own entries and
                                    ' giAllowToApproveTEs for other employees' entries.
                                    If Session("gi_TEAllowApproveOwnTime") = True And rowsTODO(0)("EmployeeID").ToString.ToUpper = Session("gs_UserID").ToUpper Then
                                        rowsTODO(0).BeginEdit()
                                        rowsTODO(0)("ApprovalStatus") = 2
                                        rowsTODO(0)("TEPosted") = -1
                                        logPrevAppStatus = rowsTODO(0)("ApprovedBy") & ""
                                        ls_EmpEntryBelongTo = rowsTODO(0)("EmployeeID") & ""
                                        rowsTODO(0).EndEdit()
                                        If Not ff_BuildEmailList(lsArrsEmails, ls_EmpEntryBelongTo.Trim) Then
                                            MsgType = ""
                                        Else
                                            MsgType = "Approve Time"
                                        End If
                                    ElseIf Session("giAllowToApproveTEs") = False Then 'added condition 'giAllowToApproveTEs' to if approve condition. It validates the condition when supervisor approves/rejects Time of other employees
                                    Else
                                        rowsTODO(0).BeginEdit()
                                        rowsTODO(0)("ApprovalStatus") = 2
                                        rowsTODO(0)("TEPosted") = -1
                                        logPrevAppStatus = rowsTODO(0)("ApprovedBy") & ""
                                        ls_EmpEntryBelongTo = rowsTODO(0)("EmployeeID") & ""
                                        rowsTODO(0).EndEdit()
                                        If Not ff_BuildEmailList(lsArrsEmails, ls_EmpEntryBelongTo.Trim) Then
                                            MsgType = ""
                                        Else
                                            MsgType = "Approve Time"
                                        End If
                                    End If
                                ElseIf rbReject.Checked = True Then
                                    If IsDBNull(rowsTODO(0)("ApprovalStatus")) = False Then
                                        If rowsTODO(0)("ApprovalStatus") = 1 Or rowsTODO(0)("ApprovalStatus") = 3 Then
                                            rowsTODO(0).BeginEdit()
                                            rowsTODO(0)("ApprovalStatus") = 4
                                            logPrevAppStatus = rowsTODO(0)("ApprovedBy") & ""
                                            ls_EmpEntryBelongTo = rowsTODO(0)("EmployeeID") & ""
                                            rowsTODO(0).EndEdit()
                                            If Not ff_BuildEmailList(lsArrsEmails, ls_EmpEntryBelongTo.Trim) Then
                                                MsgType = ""
                                            Else
                                                MsgType = "Reject Time"
                                            End If
                                        End If
                                    End If
                                Else
                                    rowsTODO(0).BeginEdit()
                                    Dim lsApprovedEmp As String = ""
                                    ' The approver lookups match the expense routine, but every
                                    ' query here goes through the passed connection.
                                    If rbClientmanager.Checked = True Or rbProjManager.Checked = True Or rbEmpManager.Checked = True Then
                                        If rbClientmanager.Checked = True Then
                                            lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", conn)
                                            If lsApprovedEmp.Trim = "" Then
                                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", conn)
                                            End If
                                        End If
                                        If rbProjManager.Checked = True Then
                                            lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", conn)
                                        End If
                                        If rbEmpManager.Checked = True Then
                                            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", conn)
                                            End If
                                            If lsApprovedEmp.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Project.EmployeeID FROM Project WHERE Project.ProjectID ='" & SqlText(Trim(rowsTODO(0)("ProjectID"))) & "'", conn)
                                            End If
                                        End If

                                        If IsDBNull(rowsTODO(0)("ApprovalStatus")) Then
                                            rowsTODO(0)("ApprovalStatus") = 1
                                            rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                        ElseIf rowsTODO(0)("ApprovalStatus") = 0 Then
                                            rowsTODO(0)("ApprovalStatus") = 1
                                            rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                        ElseIf rowsTODO(0)("ApprovalStatus") = 1 Then
                                            If lsApprovedEmp <> rowsTODO(0)("ApprovedBy") Then
                                                rowsTODO(0)("ApprovalStatus") = 3
                                                rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                            End If
                                        ElseIf rowsTODO(0)("ApprovalStatus") = 4 Then
                                            rowsTODO(0)("ApprovalStatus") = 1
                                            rowsTODO(0)("ApprovedBy") = lsApprovedEmp
                                        End If
                                        If Not ff_BuildEmailList(lsArrsEmails, lsApprovedEmp) Then
                                            MsgType = ""
                                        Else
                                            MsgType = "Submit Time"
                                        End If
                                    End If

                                    If rbSubmitTo.Checked Then
                                        If cmbEmp.Items.Count = 0 Then
                                            Exit Sub
                                        End If
                                        Dim l_strsubmitTo As String
                                        l_strsubmitTo = cmbEmp.SelectedValue.ToString.ToUpper.Trim
                                        If l_strsubmitTo <> "SUPERVISOR" Then
                                            ' Same cut at the "|. " separator as in the expense
                                            ' routine, so "E07 |. A B |. EMP" yields E07.
                                            l_strsubmitTo = l_strsubmitTo.Substring(0, (l_strsubmitTo.IndexOf("|. "))).Trim
                                        End If
                                        If IsDBNull(rowsTODO(0)("ApprovalStatus")) Then
                                            rowsTODO(0)("ApprovalStatus") = 1
                                            rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                        ElseIf rowsTODO(0)("ApprovalStatus") = 0 Then
                                            rowsTODO(0)("ApprovalStatus") = 1
                                            rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                        ElseIf rowsTODO(0)("ApprovalStatus") = 1 Then
                                            If l_strsubmitTo <> rowsTODO(0)("ApprovedBy") Then
                                                rowsTODO(0)("ApprovalStatus") = 3
                                            End If
                                            rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                        ElseIf rowsTODO(0)("ApprovalStatus") = 4 Then
                                            rowsTODO(0)("ApprovalStatus") = 1
                                            rowsTODO(0)("ApprovedBy") = l_strsubmitTo
                                        End If

                                        ViewState("Specified_ID") = l_strsubmitTo.Trim

                                        If Not ff_BuildEmailList(lsArrsEmails, ViewState("Specified_ID")) Then
                                            MsgType = ""
                                        Else
                                            MsgType = "Submit Time"
                                        End If
                                    End If

                                End If
                            End If
                            ' As in the expense routine, this stamp marks every unposted row
                            ' reached as modified, so all of them are written back.
                            rowsTODO(0)("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                            rowsTODO(0).EndEdit()

                        Else
                            l_strMsgBox = "Some of the Time Entries were skipped because they were already Approved"
                        End If
                    End If
                End If
            Next

            If dataset1.HasChanges(DataRowState.Modified) Then
                TE_AdapterCur.Update(dataset1.Tables("dataTE").Select(Nothing, Nothing, DataViewRowState.ModifiedCurrent))
            End If
            rowsTODO = Nothing


            If MsgType <> "" And Not IsNothing(lsArrsEmails) AndAlso lsArrsEmails.Length > 0 Then
                fp_SendNotification(lsArrsEmails, CType(Session("gs_UserID"), String), MsgType, conn, "Submit")
            End If

        Catch ex As Exception
            ' The message is copied into a local, and Throw rethrows the exception unchanged, so
            ' the caller sees the original stack.
            Dim ls_strCAption As String = ex.Message
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Both OK controls call the same fp_OK, so the image button and the link behave identically.
    ''' </summary>
    Private Sub imgbtnok_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnOK.Click
        fp_OK()
    End Sub

    Private Sub lnkOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkOK.Click
        fp_OK()
    End Sub

    ''' <summary>
    ''' Handles the OK click using session flags set by the calling screen, tested in a fixed order
    ''' so the first flag that is True wins. Each branch runs the matching submit routine, clears
    ''' its own flag and redirects back. Response.Redirect ends the response, so nothing after a
    ''' redirect in this method runs.
    ''' </summary>
    Private Sub fp_OK()
        Dim ls_Submit As String
        Const c_strItemExceeds As String = "The total amount of ProjectID review is greater than the Invoice Amount; are you sure you want to submit?"
        Dim lo_cnGlobal As OleClient.OleDbConnection = CType(Session("cnGlobal"), OleClient.OleDbConnection)

        ' Each flag is cleared only after its routine ran, because cmdSubmit_ClickTC reads
        ' SIMPLETE and TEReviewer, and cmdSubmit_ClickEL reads TEReviewer, to choose their
        ' filters.
        If Session("SIMPLEEL") = True Then
            cmdSubmit_ClickEL(lo_cnGlobal)
            Session("SIMPLEEL") = False
            Response.Redirect("..\TimeExpense\SimpleEL.aspx")

        ElseIf Session("SIMPLETE") = True Then
            cmdSubmit_ClickTC(lo_cnGlobal)
            Session("SIMPLETE") = False
            Response.Redirect("..\TimeExpense\SimpleTE.aspx")

        ElseIf Session("AJAX") = True Then
            cmdSubmit_ClickTC(lo_cnGlobal)
            Session("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")

        ElseIf Session("TEVB") = True Then
            ' The vendor bill and reviewer screens submit both kinds: time entries first, then
            ' expense entries, each from its own session ID array.
            cmdSubmit_ClickTC(lo_cnGlobal)
            cmdSubmit_ClickEL(lo_cnGlobal)
            Session("TEVB") = False
            Response.Redirect("..\VendorBills\frmVendorBills.aspx")

        ElseIf Session("TEReviewer") = True Then
            cmdSubmit_ClickTC(lo_cnGlobal)
            cmdSubmit_ClickEL(lo_cnGlobal)
            Session("TEReviewer") = False
            Response.Redirect("..\TimeExpense\Reviewer.aspx")

        ElseIf Session("FROM_PO") = True Then
            fp_SubmitPO(lo_cnGlobal)
            Session("FROM_PO") = False
            ' If the user chose to give a reason (HiddenShowReminder is 1, set by the Reject and
            ' Unsubmit scripts), a script is written that sends the parent frame to the message
            ' composer. The submitter from the request is kept in session for it; otherwise the
            ' browser returns to the purchase order page. A call from receiving items returns to
            ' that page without the reason check. With neither marker, no redirect happens and
            ' this page renders again.
            If Request.Params("pCalledFrmPO") = "PO" Then
                If Request.Form("HiddenShowReminder") = "1" Then
                    Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>" & "javascript:" & "parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=PO&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';" & "</SCRIPT>")
                    Session("pSubmittedBy") = Request.Params("pPO_SubmittedBy")
                Else
                    Response.Redirect("..\PurchaseOrder\PurchaseOrder.aspx")
                End If
            ElseIf Request.Params("pCalledFrmRI") = "RI" Then
                Response.Redirect("..\PurchaseOrder\RecieveItemsCreateVendorBill.aspx")
            End If

        ElseIf Session("FROM_VB") = True Then
            fp_SubmitVB(lo_cnGlobal)
            Session("FROM_VB") = False
            ' Vendor bills use the same reason check, but always return to the vendor bill list
            ' when no reason is requested.
            If Request.Form("HiddenShowReminder") = "1" Then
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>" & "javascript:" & "parent.location.href='../wbFrmMain.aspx?pageLink=Message/MessageCompose.aspx?CalledFrm=VB&currentTabStrip=ts_home&pagetitle=Message&currentBtn=btnhome&currentTabButton=tab_message';" & "</SCRIPT>")
                Session("pSubmittedBy") = Request.Params("pVB_SubmittedBy")
            Else
                Response.Redirect("..\VendorBills\frmVendorBills.aspx")
            End If

        ElseIf Session("SubmitFromIR") = True Then
            fp_SubmitIR(lo_cnGlobal)
            Session("SubmitFromIR") = False
            Response.Redirect("..\Billing\InvReview.aspx")

        ElseIf Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then
            cmdSubmit_ClickTC(lo_cnGlobal)
            Response.Redirect("..\TimeExpense\TC2.aspx")

        ElseIf Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then
            cmdSubmit_ClickTC(lo_cnGlobal)
            Response.Redirect("..\TimeExpense\TC1.aspx")

        ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
            cmdSubmit_ClickEL(lo_cnGlobal)
            Response.Redirect("..\TimeExpense\EL1.aspx")

        End If


    End Sub

    ''' <summary>
    ''' Applies the chosen action to the invoices selected on the invoice review screen. Invoice
    ''' numbers arrive as a String array in IRInvoiceNos, and the matching unpaid TransactionTable
    ''' rows are loaded. Each row's new status, submitter and approver are worked out in memory and
    ''' written with its own UPDATE statement; one notification is sent at the end.
    ''' </summary>
    Private Sub fp_SubmitIR(ByVal conn As OleClient.OleDbConnection)
        '**************************************************************************************************************
        '* Purpose:  Submit function
        '*
        '* Inputs: conn  - connection
        '* Returns: nothing
        '**************************************************************************************************************
        Try

            Dim lb_AllEntriesCanSubmit As Boolean = True

            ' An empty selection shows an alert on this page and stops before any database access.
            If Session("IRInvoiceNos") Is Nothing Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Alert Message", "<script language=Javascript> alert('Please select at least one row '); </script>")
                Exit Sub
            End If
            Dim l_strSubmitTo As String = Nothing
            ' For a named submit, the approver is the selected text before "|. ", or SUPERVISOR as
            ' it stands. The test is > 0, so text that starts with the separator leaves the
            ' approver as Nothing.
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                l_strSubmitTo = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                l_strSubmitTo = cmbEmp.SelectedItem.Text
            End If

            Dim strApprovedText As String = ""
            Dim row As DataRow

            Dim Tables() As Integer
            Dim lb_IsError As Boolean = False

            Dim lb_EntryChanged As Boolean = False
            Dim lb_ChangedStatus As Boolean = False
            Dim lb_PopMsg As Boolean = False

            Dim l_strSelectIDs() As String = CType(Session("IRInvoiceNos"), String())
            Dim i As Integer
            ' The session entry is replaced by the comma-joined numbers that the IN clause below
            ' needs. From here on it holds a String, and fp_Cancel sets it to Nothing.
            Session("IRInvoiceNos") = String.Join(",", CType(Session("IRInvoiceNos"), String()))

            Dim dataTE As New DataSet()
            Dim SQLQuery As String

            Dim l_strMsgBox As String
            l_strMsgBox = "Selected entries are successfully Submitted for Approval"

            Dim dataAdapterTE As OleClient.OleDbDataAdapter
            Dim dataCmdBuilder As OleClient.OleDbCommandBuilder
            SQLQuery = ""
            ' The numbers are placed in the IN list without quotes, so they must be numeric. Rows
            ' with a PayID are excluded and cannot be changed here.
            SQLQuery = "SELECT TransactionTable.TransactionInvNum,TransactionTable.ApprovalStatus,TransactionTable.SubmittedBy,TransactionTable.ApprovedBy,TransactionTable.ProjectID FROM TransactionTable WHERE TransactionInvNum IN (" & Session("IRInvoiceNos") & ")AND (PayID IS NULL);"
            dataAdapterTE = New OleClient.OleDbDataAdapter(SQLQuery, conn)
            dataCmdBuilder = New OleClient.OleDbCommandBuilder(dataAdapterTE)
            dataTE.EnforceConstraints = False
            dataAdapterTE.Fill(dataTE, "dataIR")

            Dim U As Integer
            Dim rowOfInvNo As DataRow() = Nothing
            Dim ls_EmpEntryBelongsTo As String
            Dim lsArrsEmails() As String

            Dim MsgType As String = ""
            MsgType = ""
            Dim strProjAppBy As String
            Dim blnProjAppUpdated As Boolean

            For Each TabRow As String In l_strSelectIDs
                If TabRow Is Nothing = True Or TabRow = "" Then
                    rowOfInvNo = Nothing
                    Continue For
                Else
                    ' The filter compares TransactionInvNum with the bare number, and only the
                    ' first matching row is used.
                    rowOfInvNo = dataTE.Tables("dataIR").Select("TransactionInvNum" & "=" & TabRow.ToString & "")
                End If
                If rowOfInvNo Is Nothing = False AndAlso rowOfInvNo.Length > 0 Then
                    ' A null status becomes 0 in memory before any test, so the later IsDBNull
                    ' checks do not fire and a null-status invoice behaves exactly like status 0.
                    ' For example, Unsubmit leaves it at 0, while a submit moves it to 1.
                    If rowOfInvNo(0).Item("ApprovalStatus") Is DBNull.Value Then
                        rowOfInvNo(0).Item("ApprovalStatus") = 0 'no value to 0
                    End If

                    ' Approved invoices (status 2) skip every action. The UPDATE after this block
                    ' still runs for every row found and writes back the current values; a null
                    ' SubmittedBy or ApprovedBy is written as an empty string because of ToString.
                    If rowOfInvNo(0).Item("ApprovalStatus") <> 2 Then

                        '------------------------------------------------------
                        'SUBMIT

                        If rbUnSubmit.Checked = True Then
                            ' Unsubmit from status 1 clears both submitter and approver and resets
                            ' the status to 0.
                            If IsDBNull(rowOfInvNo(0)("ApprovalStatus")) = True Or rowOfInvNo(0)("ApprovalStatus") = 1 Then
                                rowOfInvNo(0)("SubmittedBy") = ""
                                rowOfInvNo(0)("ApprovalStatus") = 0
                                rowOfInvNo(0)("ApprovedBy") = ""
                                lb_ChangedStatus = True
                            End If
                        ElseIf rbApprove.Checked = True Then

                            ' Approve sets status 2, with the current user as ApprovedBy, for any
                            ' status other than 2. Its only gate is the enabled state of rbApprove
                            ' set up in Page_Load from AllowApprove_IR.
                            If lb_AllEntriesCanSubmit Then
                                rowOfInvNo(0)("ApprovalStatus") = 2
                                rowOfInvNo(0)("ApprovedBy") = Session("gs_UserID")
                            End If

                        ElseIf rbReject.Checked = True Then
                            If IsDBNull(rowOfInvNo(0)("ApprovalStatus")) = False Then
                                ' Reject turns status 1 or 3 into 4 and records the current user
                                ' as ApprovedBy.
                                If rowOfInvNo(0)("ApprovalStatus") = 1 Or rowOfInvNo(0)("ApprovalStatus") = 3 Then
                                    rowOfInvNo(0)("ApprovalStatus") = 4
                                    rowOfInvNo(0)("ApprovedBy") = Session("gs_UserID")
                                    blnProjAppUpdated = True

                                End If
                            End If
                        ElseIf rbSubmitTo.Checked = False Then
                            ' Manager destinations use the same lookups as the time and expense
                            ' routines. If no radio is checked at all, lsApprovedEmp stays empty,
                            ' and the status changes below still run with an empty approver.
                            Dim lsApprovedEmp As String = ""
                            If rbClientmanager.Checked = True Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Project LEFT JOIN Client ON Project.ClientID = Client.ClientID WHERE Project.ProjectID ='" & SqlText(Trim(rowOfInvNo(0)("ProjectID").ToString)) & "'", conn)
                                If lsApprovedEmp.Trim = "" Then
                                    lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & SqlText(rowOfInvNo(0)("ProjectID").ToString) & "';", conn)
                                End If
                            ElseIf rbProjManager.Checked = True Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & SqlText(rowOfInvNo(0)("ProjectID").ToString) & "';", conn)
                            ElseIf rbEmpManager.Checked = True Then
                                If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                                    lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", conn)
                                End If
                                If lsApprovedEmp.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                                    lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & SqlText(rowOfInvNo(0)("ProjectID").ToString) & "';", conn)
                                End If
                            End If

                            ' Every submit change also records the current user as SubmittedBy. At
                            ' status 1 the approvers are compared case-insensitively, and a match
                            ' changes nothing.
                            If IsDBNull(rowOfInvNo(0)("ApprovalStatus")) Then
                                rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                rowOfInvNo(0)("ApprovalStatus") = 1
                                rowOfInvNo(0)("ApprovedBy") = lsApprovedEmp
                            ElseIf rowOfInvNo(0)("ApprovalStatus") = 0 Then
                                rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                rowOfInvNo(0)("ApprovalStatus") = 1
                                rowOfInvNo(0)("ApprovedBy") = lsApprovedEmp
                            ElseIf rowOfInvNo(0)("ApprovalStatus") = 1 Then
                                If lsApprovedEmp.ToUpper <> rowOfInvNo(0)("ApprovedBy").ToString.ToUpper Then
                                    rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                    rowOfInvNo(0)("ApprovalStatus") = 3
                                    rowOfInvNo(0)("ApprovedBy") = lsApprovedEmp
                                End If
                            ElseIf rowOfInvNo(0)("ApprovalStatus") = 4 Then
                                rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                rowOfInvNo(0)("ApprovalStatus") = 1
                                rowOfInvNo(0)("ApprovedBy") = lsApprovedEmp
                            End If
                            If Not ff_BuildEmailList(lsArrsEmails, lsApprovedEmp) Then
                                MsgType = ""
                            Else
                                MsgType = "Submit Invoice"
                            End If
                        Else
                            ' A named submit uses the ID taken from cmbEmp. At status 1 a
                            ' different ID gives status 3, and ApprovedBy becomes the new ID in
                            ' both cases. l_strSubmitTo must not be Nothing here, or Trim throws.
                            If IsDBNull(rowOfInvNo(0)("ApprovalStatus")) Then
                                rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                rowOfInvNo(0)("ApprovalStatus") = 1
                                rowOfInvNo(0)("ApprovedBy") = l_strSubmitTo
                            ElseIf rowOfInvNo(0)("ApprovalStatus") = 0 Then
                                rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                rowOfInvNo(0)("ApprovalStatus") = 1
                                rowOfInvNo(0)("ApprovedBy") = l_strSubmitTo
                            ElseIf rowOfInvNo(0)("ApprovalStatus") = 1 Then
                                If l_strSubmitTo.Trim <> rowOfInvNo(0)("ApprovedBy") Then
                                    rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                    rowOfInvNo(0)("ApprovalStatus") = 3
                                End If
                                rowOfInvNo(0)("ApprovedBy") = l_strSubmitTo
                            ElseIf rowOfInvNo(0)("ApprovalStatus") = 4 Then
                                rowOfInvNo(0)("SubmittedBy") = Session("gs_UserID")
                                rowOfInvNo(0)("ApprovalStatus") = 1
                                rowOfInvNo(0)("ApprovedBy") = l_strSubmitTo
                            End If

                            If Not ff_BuildEmailList(lsArrsEmails, l_strSubmitTo) Then
                                MsgType = ""
                            Else
                                MsgType = "Submit Invoice"
                            End If

                        End If
                    End If


                    '******************************************************************************************        


                    SQLQuery = "Update TransactionTable set ApprovalStatus=" & SqlText(rowOfInvNo(0)("ApprovalStatus").ToString) _
                    & ", SubmittedBy='" & SqlText(rowOfInvNo(0)("SubmittedBy").ToString) _
                    & "',  ApprovedBy='" & SqlText(rowOfInvNo(0)("ApprovedBy").ToString) _
                    & "' WHERE TransactionInvNum= '" & SqlText(rowOfInvNo(0)("TransactionInvNum").ToString) _
                    & "' AND (PayID IS NULL);"
                    'Executes row by row for each Ids in list.
                    gf_ExecuteQuery(conn, SQLQuery)
                End If
            Next


            ' One notification goes out for all queued approvers, using the kind set by the last
            ' row that set MsgType.
            If MsgType <> "" And Not IsNothing(lsArrsEmails) AndAlso lsArrsEmails.Length > 0 Then
                fp_SendNotification(lsArrsEmails, CType(Session("gs_UserID"), String), MsgType, conn, "Submit")
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Private Sub imgbtnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles imgbtnCancel.Click
        fp_Cancel()
    End Sub

    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_Cancel()
    End Sub

    ''' <summary>
    ''' Returns to the calling screen without changing any data; only the time-entry selection is
    ''' removed from session. The checks run in sequence and the first Response.Redirect reached
    ''' ends the response, so when several flags are set the earliest check decides. The simple,
    ''' reviewer, PO, vendor-bill and invoice flags are cleared before redirecting; the three
    ''' list-screen flag sets are left as they are.
    ''' </summary>
    Private Sub fp_Cancel()
        Session.Remove("SubmitTEIDs")

        If Session("AJAX") = True Then
            Session("AJAX") = False
            Response.Redirect("..\TimeExpense\TC1_AJAX.aspx")
        Else
            If Session("FROM_TCSV2") = False And Session("FROM_EL2") = False And Session("FROM_TCWV2") = True Then
                Response.Redirect("..\TimeExpense\TC2.aspx")

            ElseIf Session("FROM_TCSV1") = True And Session("FROM_EL1") = False And Session("FROM_TCWV1") = False Then
                Response.Redirect("..\TimeExpense\TC1.aspx")

            ElseIf Session("FROM_TCSV3") = False And Session("FROM_EL3") = True And Session("FROM_TCWV3") = False Then
                Response.Redirect("..\TimeExpense\EL1.aspx")
            End If

            If Session("SIMPLETE") = True Then
                Session("SIMPLETE") = False
                Response.Redirect("..\TimeExpense\SimpleTE.aspx")
            Else
                If Session("TEReviewer") = True Then
                    Session("TEReviewer") = False
                    Response.Redirect("..\TimeExpense\Reviewer.aspx")
                End If

                If Session("TEVB") = True Then
                    Session("TEVB") = False
                    Response.Redirect("..\VendorBills\frmVendorBills.aspx")
                End If

                ' Session keys are case-insensitive, so SimpleEL here is the same flag that fp_OK
                ' tests as SIMPLEEL.
                If Session("SimpleEL") = True Then
                    Session("SimpleEL") = False
                    Response.Redirect("..\TimeExpense\SimpleEL.aspx")
                End If

                If Session("FROM_PO") = True Then
                    Session("FROM_PO") = False
                    Response.Redirect("..\PurchaseOrder\PurchaseOrder.aspx")
                End If

                If Session("FROM_VB") = True Then
                    Session("FROM_VB") = False
                    Response.Redirect("..\VendorBills\frmVendorBills.aspx")
                End If

                If Session("SubmitFromIR") = True Then
                    ' Invoice review also drops its saved selection before returning.
                    Session("IRInvoiceNos") = Nothing
                    Session("SubmitFromIR") = False
                    Response.Redirect("..\Billing\InvReview.aspx")
                End If
            End If
        End If

    End Sub
#End Region

    ''' <summary>
    ''' Rebuilds cmbEmp with or without vendor rows depending on chk_ShowVendors, using the TCSV
    ''' project and employee IDs in both cases. It re-appends SUPERVISOR as the last item and
    ''' enables the list only while rbSubmitTo is checked. Page_Load also calls it directly, passing
    ''' Nothing for sender and e.
    ''' </summary>
    Protected Sub chk_ShowVendors_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_ShowVendors.CheckedChanged
        If chk_ShowVendors.Checked Then
            cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), True)
        Else
            cmbEmp.DataSource = ff_Build_ddTables(CBool(Session("SubmitFilterOn")), CStr(UCase(Session("gs_UserID"))), CInt(Session("MaximumRecords")), CStr(UCase(Session("gs_DataProvider"))), CType(Session("cnGlobal"), OleClient.OleDbConnection), CStr(Session("TCSV_CurrentProjectID")), CStr(Session("TCSV_CurrentEmployeeID")), False)

        End If
        cmbEmp.DataValueField = "ID"
        cmbEmp.DataTextField = "ID"
        cmbEmp.DataBind()
        cmbEmp.Items.Insert(cmbEmp.Items.Count, "SUPERVISOR")
        If rbSubmitTo.Checked Then
            cmbEmp.Enabled = True
        Else
            cmbEmp.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Sets the initial onclick of both OK controls from the radio that is checked when the page
    ''' renders, so the first click gets a confirm that matches the current choice. The radio
    ''' scripts from addattributes replace it when the user picks another radio. With no radio
    ''' checked, OK shows an alert and returns false, which blocks the postback. A DropDownList
    ''' reports index 0 once it has items, and SUPERVISOR is appended on every bind, so the outer
    ''' test passes whenever the list was bound.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        '================================ 
        'ADDING ATTRIBUTES 
        '================================

        If cmbEmp.SelectedIndex <> -1 Then
            If rbReject.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to reject the entries?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to reject the entries?');")
            ElseIf rbUnSubmit.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure, you want to Unsubmit the entries?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to Unsubmit the entries?');")
            ElseIf rbApprove.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to approve the entries?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to approve the entries?');")
            ElseIf rbClientmanager.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit to the Client Manager?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit to the Client Manager ?');")
            ElseIf rbEmpManager.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit to the Employee Manager?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit to the Employee Manager?');")
            ElseIf rbProjManager.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit to the Project Manager?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit to the Project Manager?');")
            ElseIf rbSubmitTo.Checked Then
                imgbtnOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit the entries ?');")
                lnkOK.Attributes.Add("onclick", "javascript:return confirm('Are you sure you want to submit the entries ?');")
            Else
                imgbtnOK.Attributes.Add("onclick", "javascript:alert('Please specify whom to submit the entries to');return false;")
                lnkOK.Attributes.Add("onclick", "javascript:alert('Please specify whom to submit the entries to');return false;")
            End If
        End If
    End Sub

#Region "Purchase Order"

    ''' <summary>
    ''' Works out the new status of a single purchase order from the status, approver, client,
    ''' project and vendor passed in the request. It then writes the result with one UPDATE keyed on
    ''' pPOID and sends a submit notification. The status codes follow the same scheme as the entry
    ''' routines, but the current values come from request parameters instead of a loaded row.
    ''' </summary>
    Private Sub fp_SubmitPO(ByVal conn As OleClient.OleDbConnection)
        '**************************************************************************************************************
        '* Purpose:  Submit function
        '*
        '* Inputs: conn  - connection
        '* Returns: nothing
        '**************************************************************************************************************
        Try

            Dim lb_AllEntriesCanSubmit As Boolean = True

            If lb_AllEntriesCanSubmit = False Then
                Exit Sub
            End If

            Dim lobj_LastStatus() As DataRow = Nothing
            Dim lsProjAppBy As String = Nothing
            Dim l_strSubmitTo As String = Nothing
            Dim ls_SubmitToEmpID As String = ""     'Stores man id of submitted by

            Dim l_strPOIDs As String
            Dim ls_POApprovalStatus As String = ""
            Dim ls_POApprovedBy As String = ""
            Dim ls_NewApprovedBy As String
            Dim ls_ShipToAddrProjCliOrCLCon As String = ""
            Dim ls_VendorIDPO As String = ""
            Dim pl_ClientID As String = ""
            Dim pl_ProjectID As String = ""
            Dim lsCmbEmp As String = Nothing
            ' cmbEmp.SelectedItem must exist. The named approver is the text before "|. ", or
            ' SUPERVISOR as it stands, and Nothing otherwise.
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                lsCmbEmp = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                lsCmbEmp = cmbEmp.SelectedItem.Text
            End If

            Dim blnApprove As Boolean = True
            Dim strMsgBox As String = "Selected entries are successfully Submitted for Approval"
            Dim lb_IsError As Boolean = False
            Dim lb_EntryHasChanged As Boolean = False  'to check if reason for rejection or reason for unsubmision
            Dim lb_ChangedStatus As Boolean = False
            Dim lb_PopMsg As Boolean = False
            ' istatuscode starts at 0 and ls_NewApprovedBy at Nothing. Any path that sets neither
            ' writes status 0 and an empty ApprovedBy, because SqlText turns Nothing into an empty
            ' string.
            Dim istatuscode As Integer
            Dim l_strMsgBox As String

            Dim lsQry As String = ""
            Dim arr_Status() As String
            Dim ldrowsPONum As DataRow()
            Dim MsgType As String = ""

            ls_ShipToAddrProjCliOrCLCon = Request.Params("pShipToAdres_ProjCliOrCliCon")
            ls_VendorIDPO = Request.Params("pVendorIDPO")
            pl_ClientID = Request.Params("pClientID")
            pl_ProjectID = Request.Params("pProjectID")
            ' The current status and approver come from the request, so the page that opens this
            ' screen must pass them for the state changes below to be correct.
            ls_POApprovalStatus = Request.Params("pPO_ApprovalStatus")
            ls_POApprovedBy = Request.Params("pPO_ApprovedBy")

            l_strSubmitTo = Trim(Request.Params("pSubmitToEMP"))
            l_strPOIDs = Request.Params("pPOID")
            Dim lsArrsEmails() As String
            Dim lsArrsStatusEmails() As String

            If ls_POApprovalStatus = "" Then
                istatuscode = 0
            End If

            'status code is changed from arr_status (to) istatuscode in 24-01-06 and elsewhere
            'to make it similar to the Vendor bill

            If ls_POApprovalStatus <> "2" Then

                '===============================================
                'UNSUBMIT
                '===============================================
                If rbUnSubmit.Checked = True Then
                    ' Unsubmit from an empty status or status 1 sets status 0 and records the
                    ' current user as ApprovedBy.
                    If ls_POApprovalStatus = "" Or ls_POApprovalStatus = "1" Then

                        istatuscode = 0
                        ls_NewApprovedBy = Session("gs_UserID")
                        lb_ChangedStatus = True
                    End If

                    '===============================================
                    'APPROVE
                    '===============================================
                ElseIf rbApprove.Checked = True Then
                    ' Approve sets status 2 and keeps the incoming approver. The vendor ID is
                    ' queued in lsArrsStatusEmails, which is a different array from the one passed
                    ' to fp_SendNotification below.
                    If blnApprove = True Then
                        istatuscode = 2
                        ls_NewApprovedBy = ls_POApprovedBy
                        If Not ff_BuildEmailList(lsArrsStatusEmails, ls_VendorIDPO.Trim) Then
                            MsgType = ""
                        Else
                            MsgType = "Approve PO"
                        End If
                    End If

                    '===============================================
                    'REJECT
                    '===============================================
                ElseIf rbReject.Checked = True Then
                    If ls_POApprovalStatus <> "" Then

                        ' Reject turns status 1 or 3 into 4, keeps the incoming approver, and
                        ' marks the entry as changed for the reason prompt text.
                        If ls_POApprovalStatus = "1" Or ls_POApprovalStatus = "3" Then
                            istatuscode = 4
                            ls_NewApprovedBy = ls_POApprovedBy
                            lb_EntryHasChanged = True
                            If Not ff_BuildEmailList(lsArrsStatusEmails, ls_VendorIDPO.Trim) Then
                                MsgType = ""
                            Else
                                MsgType = "Reject PO"
                            End If

                        End If
                    End If
                Else
                    If rbSubmitTo.Checked = False Then
                        '********************************

                        Dim lsApprovedEmp As String = ""

                        If rbClientmanager.Checked = True Then
                            ' Client manager: the owner of the PO's client, falling back to the
                            ' owner of the PO's project when the client has none.
                            lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Client.EmployeeID FROM Client WHERE Client.ClientID = '" & SqlText(Trim(pl_ClientID)) & "';", conn)

                            If lsApprovedEmp.Trim = "" Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & SqlText(Trim(pl_ProjectID)) & "';", conn)
                            End If
                        ElseIf rbProjManager.Checked = True Then
                            ' Project manager: the owner of the PO's project, falling back to the
                            ' user's EmpManager when there is no owner or the user is SUPERVISOR.
                            ' This is the reverse of the employee-manager fallback used in the
                            ' entry routines.
                            lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmployeeID FROM Project WHERE ProjectID = '" & SqlText(Trim(pl_ProjectID)) & "';", conn)

                            If lsApprovedEmp.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", conn)
                            End If
                        ElseIf rbEmpManager.Checked = True Then
                            ' Employee manager: the user's EmpManager. A SUPERVISOR user gets an
                            ' empty approver here.
                            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", conn)
                            End If

                        End If

                        ' Empty, "0" and "4" move to status 1 with the resolved approver. At "1",
                        ' a different approver (compared case-insensitively) gives 3, and an equal
                        ' one keeps 1. For example, status 1 with E07 stays 1 when the project
                        ' owner is E07, and becomes 3 with E09 when the owner is E09.
                        If ls_POApprovalStatus = "" Then
                            istatuscode = 1
                            ls_NewApprovedBy = lsApprovedEmp
                        ElseIf ls_POApprovalStatus = "0" Then
                            istatuscode = 1
                            ls_NewApprovedBy = lsApprovedEmp
                        ElseIf ls_POApprovalStatus = "1" Then
                            If lsApprovedEmp.ToUpper <> ls_POApprovedBy.ToUpper Then
                                istatuscode = 3
                                ls_NewApprovedBy = lsApprovedEmp
                            Else
                                ' Assigning the status string to the Integer converts it
                                ' implicitly, so "1" becomes 1.
                                istatuscode = ls_POApprovalStatus
                                ls_NewApprovedBy = ls_POApprovedBy
                            End If

                        ElseIf ls_POApprovalStatus = "4" Then
                            istatuscode = 1
                            ls_NewApprovedBy = lsApprovedEmp

                        End If
                        If Not ff_BuildEmailList(lsArrsEmails, lsApprovedEmp) Then
                            MsgType = ""
                        Else
                            MsgType = "Submit PO"
                        End If

                        '********************************
                    ElseIf rbSubmitTo.Checked = True Then
                        ' A named submit follows the same status changes, but here the approvers
                        ' are compared case-sensitively, and ApprovedBy is set to the picked ID
                        ' even when it matches.
                        If ls_POApprovalStatus = "" Then
                            istatuscode = 1
                            ls_NewApprovedBy = lsCmbEmp
                        ElseIf ls_POApprovalStatus = "0" Then
                            istatuscode = 1
                            ls_NewApprovedBy = lsCmbEmp
                        ElseIf ls_POApprovalStatus = "1" Then
                            If lsCmbEmp <> ls_POApprovedBy Then
                                istatuscode = 3

                            Else
                                istatuscode = ls_POApprovalStatus
                            End If
                            ls_NewApprovedBy = lsCmbEmp
                        ElseIf ls_POApprovalStatus = "4" Then
                            istatuscode = 1
                            ls_NewApprovedBy = lsCmbEmp
                        End If

                        If Not ff_BuildEmailList(lsArrsEmails, lsCmbEmp) Then
                            MsgType = ""
                        Else
                            MsgType = "Submit PO"
                        End If
                    End If
                End If
            End If
            Dim chkReason As String
            If lb_EntryHasChanged = True Or lb_ChangedStatus = True Then

                If lb_EntryHasChanged = True Then
                    chkReason = "Do you want to give reasons for rejection?"
                Else
                    chkReason = "Do you want to give reasons for Un-Submit?"
                End If
            End If
            ' An approved PO keeps status 2 and its approver whatever action was chosen, since
            ' every branch above was skipped for it.
            If ls_POApprovalStatus = "2" Then
                istatuscode = 2
                ls_NewApprovedBy = ls_POApprovedBy
            End If
            lb_ChangedStatus = False
            Dim QuerypartPO As String = ""
            ' Every path writes SubmittedBy as the current user, including approve and reject.
            ' istatuscode is concatenated as a plain number.
            QuerypartPO = "Update PurchaseOrder set ApprovalStatus=" & istatuscode & ", SubmittedBy='" & SqlText(Session("gs_UserID")) & "',  ApprovedBy='" & SqlText(ls_NewApprovedBy) & "' WHERE POID= "
            ' Jet takes a GUID literal in {guid {...}} form, while other providers take a quoted
            ' '{...}' string. pPOID must therefore be the bare GUID without braces.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                QuerypartPO &= " {guid {" & SqlText(Request.Params("pPOID")) & "}}"
            Else
                QuerypartPO &= " '{" & SqlText(Request.Params("pPOID")) & "}'"
            End If

            gf_ExecuteQuery(conn, QuerypartPO)


            ' The notification uses lsArrsEmails, the array filled by the two submit paths.
            If MsgType <> "" And Not IsNothing(lsArrsEmails) AndAlso lsArrsEmails.Length > 0 Then
                fp_SendNotification(lsArrsEmails, CType(Session("gs_UserID"), String), MsgType, conn, "Submit")
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region

#Region "Vendor Bill"

    ''' <summary>
    ''' Vendor bill counterpart of fp_SubmitPO. It works out one bill's new status from request
    ''' parameters and writes it with one UPDATE keyed on pVB_GuidID. Differences from the PO
    ''' routine: approve and reject record the current user as ApprovedBy, queue the vendor ID in
    ''' the same array the notification uses, and both the client and project manager resolve to the
    ''' vendor's EmpManager.
    ''' </summary>
    Private Sub fp_SubmitVB(ByVal conn As OleClient.OleDbConnection)
        '**************************************************************************************************************
        '* Purpose:  Submit function
        '*
        '* Inputs: conn  - connection
        '* Returns: nothing
        '**************************************************************************************************************
        Try
            Dim lb_AllEntriesCanSubmit As Boolean = True
            If lb_AllEntriesCanSubmit = False Then
                Exit Sub
            End If

            Dim l_strSubmitTo As String = Nothing
            If cmbEmp.SelectedItem.Text.IndexOf("|. ") > 0 Then
                l_strSubmitTo = cmbEmp.SelectedItem.Text.Substring(0, cmbEmp.SelectedItem.Text.IndexOf("|. ")).Trim
            ElseIf cmbEmp.SelectedItem.Text.ToUpper = "SUPERVISOR" Then
                l_strSubmitTo = cmbEmp.SelectedItem.Text
            End If

            ' These request values describe the bill as the calling page saw it. l_strVBApprovedBy
            ' is upper-cased when a submit meets status 1, so it must be present in that case.
            Dim l_strVBApprovalStatus As String = Request.Params("pVB_ApprovalStatus")
            Dim l_strVBApprovedBy As String = Request.Params("pVB_ApprovedBy")
            Dim l_strVendorID As String = Request.Params("pVB_VendorID")
            Dim l_strVBSubmittedBy As String = Request.Params("pVB_SubmittedBy")

            '------------------------------------
            Dim istatuscode As Integer
            ' As in the PO routine, istatuscode defaults to 0 and the new approver to Nothing. A
            ' path that sets neither writes status 0 and an empty ApprovedBy.
            Dim l_strVBNewApprovedBy As String


            Dim lobj_LastStatus As String
            Dim strApprovedText As String = ""

            Dim lb_IsError As Boolean = False
            Dim lb_EntryChanged As Boolean = False  'to check if reason for rejection or reason for unsubmision
            Dim lb_ChangedStatus As Boolean = False
            Dim lb_PopMsg As Boolean = False


            Dim chkAccessMsgbox As String = ""
            Dim ls_SQL As String
            Dim l_strMsgBox As String
            Dim MsgType As String = ""
            Dim swCompletetask As Boolean
            Dim lsArrsEmails() As String

            l_strMsgBox = "Selected entries are successfully Submitted for Approval"

            If l_strVBApprovalStatus = "" Then
                istatuscode = 0
            End If
            swCompletetask = True

            If l_strVBApprovalStatus <> "2" Then

                '===============================================
                'UNSUBMIT
                '===============================================
                If rbUnSubmit.Checked = True Then

                    ' Unsubmit from an empty status or status 1 sets status 0 with the current
                    ' user as ApprovedBy.
                    If l_strVBApprovalStatus = "" Or l_strVBApprovalStatus = "1" Then

                        istatuscode = 0
                        l_strVBNewApprovedBy = Session("gs_UserID")
                        lb_ChangedStatus = True
                    End If

                    '===============================================
                    'APPROVE
                    '===============================================
                ElseIf rbApprove.Checked = True Then
                    If swCompletetask = True Then

                        ' Approve sets status 2 and records the current user, and the vendor is
                        ' queued for the Approve VB mail.
                        istatuscode = 2
                        l_strVBNewApprovedBy = Session("gs_UserID")
                        If Not ff_BuildEmailList(lsArrsEmails, l_strVendorID.Trim) Then
                            MsgType = ""
                        Else
                            MsgType = "Approve VB"
                        End If
                    End If

                    '===============================================
                    'REJECT
                    '===============================================
                ElseIf rbReject.Checked = True Then

                    If l_strVBApprovalStatus <> "" Then

                        If l_strVBApprovalStatus = "1" Or l_strVBApprovalStatus = "3" Then

                            ' Reject turns status 1 or 3 into 4 with the current user as
                            ' ApprovedBy and queues the vendor.
                            istatuscode = 4
                            l_strVBNewApprovedBy = Session("gs_UserID")
                            lb_EntryChanged = True
                            If Not ff_BuildEmailList(lsArrsEmails, l_strVendorID.Trim) Then
                                MsgType = ""
                            Else
                                MsgType = "Reject VB"
                            End If

                        End If

                    End If
                Else
                    If rbSubmitTo.Checked = False Then
                        '********************************
                        Dim lsApprovedEmp As String = ""

                        If rbClientmanager.Checked = True Then
                            ' This empty test always passes, because lsApprovedEmp has just been
                            ' set to an empty string; the client manager therefore always becomes
                            ' the vendor's EmpManager.
                            If lsApprovedEmp.Trim = "" Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = '" & SqlText(Trim(l_strVendorID)) & "';", conn)
                            End If
                        ElseIf rbProjManager.Checked = True Then
                            lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = '" & SqlText(Trim(l_strVendorID)) & "';", conn)
                        ElseIf rbEmpManager.Checked = True Then
                            ' Employee manager uses the user's EmpManager, falling back to the
                            ' vendor's EmpManager when that is empty or the user is SUPERVISOR.
                            If Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT Employee.EmpManager FROM Employee WHERE EmployeeID='" & SqlText(Session("gs_UserID")) & "';", conn)
                            End If
                            If lsApprovedEmp.Trim = "" Or Session("gs_UserID").ToUpper = "SUPERVISOR" Then
                                lsApprovedEmp = gf_ExecuteQueryScalar("SELECT EmpManager FROM Employee WHERE EmployeeID = '" & SqlText(Trim(l_strVendorID)) & "';", conn)
                            End If

                        End If

                        ' Empty, "0" and "4" move to status 1 with the resolved approver. At "1",
                        ' only a different approver (compared case-insensitively) sets status 3
                        ' and the new approver.
                        If l_strVBApprovalStatus = "" Then
                            istatuscode = 1
                            l_strVBNewApprovedBy = lsApprovedEmp
                        ElseIf l_strVBApprovalStatus = "0" Then
                            istatuscode = 1
                            l_strVBNewApprovedBy = lsApprovedEmp
                        ElseIf l_strVBApprovalStatus = "1" Then
                            If lsApprovedEmp.ToUpper <> l_strVBApprovedBy.ToUpper Then
                                istatuscode = 3
                                l_strVBNewApprovedBy = lsApprovedEmp
                            End If
                        ElseIf l_strVBApprovalStatus = "4" Then
                            istatuscode = 1
                            l_strVBNewApprovedBy = lsApprovedEmp
                        End If

                        If Not ff_BuildEmailList(lsArrsEmails, lsApprovedEmp) Then
                            MsgType = ""
                        Else
                            MsgType = "Submit VB"
                        End If
                        '********************************
                    ElseIf rbSubmitTo.Checked = True Then
                        If l_strVBApprovalStatus = "" Then
                            istatuscode = 1
                            l_strVBNewApprovedBy = l_strSubmitTo
                        ElseIf l_strVBApprovalStatus = "0" Then
                            istatuscode = 1
                            l_strVBNewApprovedBy = l_strSubmitTo
                        ElseIf l_strVBApprovalStatus = "1" Then
                            ' For a named submit, a different picked ID at status 1 gives status
                            ' 3. The new approver is set in both cases, and the comparison ignores
                            ' case.
                            If l_strSubmitTo.Trim.ToUpper <> l_strVBApprovedBy.ToUpper Then
                                istatuscode = 3
                            End If
                            l_strVBNewApprovedBy = l_strSubmitTo
                        ElseIf l_strVBApprovalStatus = "4" Then
                            istatuscode = 1
                            l_strVBNewApprovedBy = l_strSubmitTo
                        End If
                        If Not ff_BuildEmailList(lsArrsEmails, l_strSubmitTo) Then
                            MsgType = ""
                        Else
                            MsgType = "Submit VB"
                        End If
                    End If
                End If

            End If

            ' An approved bill keeps status 2 and its existing approver.
            If l_strVBApprovalStatus = "2" Then
                istatuscode = 2
                l_strVBNewApprovedBy = l_strVBApprovedBy
            End If

            Dim QuerypartVB As String = ""
            QuerypartVB = "Update VendorBill set ApprovalStatus=" & istatuscode & ", SubmittedBy='" & SqlText(Session("gs_UserID")) & "',  ApprovedBy='" & SqlText(l_strVBNewApprovedBy) & "' WHERE VendorBillID= "
            ' The bill's GUID is read from the query string only, not from posted form fields. It
            ' must be bare, since braces are added here for both providers.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                QuerypartVB &= " {guid {" & SqlText(Request.QueryString("pVB_GuidID")) & "}}"
            Else
                QuerypartVB &= " '{" & SqlText(Request.QueryString("pVB_GuidID")) & "}'"
            End If

            gf_ExecuteQuery(conn, QuerypartVB)
            If MsgType <> "" And Not IsNothing(lsArrsEmails) AndAlso lsArrsEmails.Length > 0 Then
                fp_SendNotification(lsArrsEmails, CType(Session("gs_UserID"), String), MsgType, conn, "Submit")
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

#End Region
    ''' <summary>
    ''' Sends one plain-text mail through System.Net.Mail, configured from stored settings read
    ''' through gf_GetSettings. It returns an empty string on success, or when there is no
    ''' recipient. Otherwise it returns a message: a missing server, or the text of any exception
    ''' thrown while configuring or sending.
    ''' </summary>
    Friend Function fp_SendEmail(ByVal pToAddress As String, ByVal pCCAddress As String, ByVal pFromAddress As String, _
                                    ByVal pSubject As String, ByVal pMessage As String, _
                                    ByVal conn As OleClient.OleDbConnection) As String

        Dim objSMTPMail As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient()
        Dim objMessage As System.Net.Mail.MailMessage = New System.Net.Mail.MailMessage()
        Dim l_SmtpOutgoingMailServer As String = ""
        Dim l_SmtpOutgoingServer As String = ""
        Dim l_SmtpPortNo As String = ""
        Dim lsUserID As String = CStr(Session("gs_UserID"))

        Try
            ' An empty recipient returns an empty string at once, the same value a successful send
            ' returns.
            If pToAddress = "" Then
                Return ""
            End If

            ' The server setting is read per user (upper-cased user ID) through the passed
            ' connection. Without one, the method returns a message asking for it.
            l_SmtpOutgoingMailServer = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(lsUserID))

            If l_SmtpOutgoingMailServer.Trim <> "" Then
                objSMTPMail.Host = l_SmtpOutgoingMailServer
            Else
                Return "Please specify SMTP Address in Preferences"
            End If

            ' Starts without default credentials; the authentication settings below may change
            ' this.
            objSMTPMail.UseDefaultCredentials = False

            ' l_SmtpOutgoingMailServer is reused to hold each setting in turn. An empty or "0"
            ' SMTPUSEAUTHENTICATION value is replaced by "True", so the block below runs unless
            ' the stored value converts to False. For example, "0" becomes "True" and CBool gives
            ' True.
            l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPUSEAUTHENTICATION", "", False, "")
            If l_SmtpOutgoingMailServer.Trim = "" Or l_SmtpOutgoingMailServer.Trim = "0" Then
                l_SmtpOutgoingMailServer = CStr(True)
            End If

            If l_SmtpOutgoingMailServer <> "" AndAlso CBool(l_SmtpOutgoingMailServer) = True Then
                ' Reads the per-user server again and keeps it when it is not empty.
                l_SmtpOutgoingMailServer = gf_GetSettings(conn, "SMTPOUTGOINGMAILSERVER", "", False, UCase(lsUserID))
                If l_SmtpOutgoingMailServer <> "" Then
                    objSMTPMail.Host = l_SmtpOutgoingMailServer
                    l_SmtpOutgoingServer = l_SmtpOutgoingMailServer
                End If

                l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPPORTNO", "", False, "")

                If l_SmtpOutgoingMailServer <> "" Then
                    ' The port is converted with CType. A non-numeric value throws, and the outer
                    ' handler returns its message.
                    objSMTPMail.Port = CType(l_SmtpOutgoingMailServer, Integer)
                    l_SmtpPortNo = l_SmtpOutgoingMailServer
                End If

                l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPDELIVERYMETHOD", "", False, "")
                If l_SmtpOutgoingMailServer <> "" Then
                    ' Delivery setting "1" sends over the network, "2" writes to the directory
                    ' named in SMTPPICKUPDIRNAME, and "3" or any other value uses the IIS pickup
                    ' directory.
                    Select Case UCase(l_SmtpOutgoingMailServer)
                        Case "1"  'smtpdm_cdoSendUsingPort
                            objSMTPMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.Network
                        Case "2"
                            objSMTPMail.PickupDirectoryLocation = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPPICKUPDIRNAME", "", False, "")
                            objSMTPMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                        Case "3"
                            objSMTPMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        Case Else
                            objSMTPMail.DeliveryMethod = Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                    End Select
                End If

                l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPAUTHTYPE", "", False, "")
                If l_SmtpOutgoingMailServer <> "" Then
                    Dim objCDOMailCredentials As System.Net.NetworkCredential = New System.Net.NetworkCredential()
                    ' Auth type "1" sends without credentials. "3" switches to the process's
                    ' default credentials, then assigns the stored user name and password when a
                    ' name exists, which replaces those defaults. Any other value assigns the
                    ' stored credentials even when they are empty. Stored passwords pass through
                    ' DoDecrypt before use.
                    Select Case UCase(l_SmtpOutgoingMailServer)
                        Case "1"  'smtpat_cdoAnonymous
                            objSMTPMail.UseDefaultCredentials = False
                        Case "3"
                            Dim l_UserName As String = ""
                            Dim l_Password As String = ""
                            objSMTPMail.UseDefaultCredentials = True

                            l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPUSERNAME", "", False, "")
                            If l_SmtpOutgoingMailServer <> "" Then
                                objCDOMailCredentials.UserName = l_SmtpOutgoingMailServer
                            End If
                            l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPUSERPASSWORD", "", False, "")

                            If l_SmtpOutgoingMailServer <> "" Then
                                objCDOMailCredentials.Password = DoDecrypt(l_SmtpOutgoingMailServer)
                            End If

                            If objCDOMailCredentials.UserName <> "" Then
                                objSMTPMail.Credentials = objCDOMailCredentials
                            End If
                        Case Else
                            'for authentication mechanism is basic (Clear text)
                            objSMTPMail.UseDefaultCredentials = False

                            l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPUSERNAME", "", False, "")

                            If l_SmtpOutgoingMailServer <> "" Then
                                objCDOMailCredentials.UserName = l_SmtpOutgoingMailServer
                            End If

                            l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPUSERPASSWORD", "", False, "")

                            If l_SmtpOutgoingMailServer <> "" Then
                                objCDOMailCredentials.Password = DoDecrypt(l_SmtpOutgoingMailServer)
                            End If

                            objSMTPMail.Credentials = objCDOMailCredentials
                    End Select
                End If
            End If
            Try
                ' An SSL setting that cannot be converted to Boolean is ignored by the inner
                ' handler, leaving EnableSsl at its default.
                l_SmtpOutgoingMailServer = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPUSESSL", "", False, "")
                If l_SmtpOutgoingMailServer <> "" Then
                    objSMTPMail.EnableSsl = CType(l_SmtpOutgoingMailServer, Boolean)
                End If
            Catch ex As Exception
            End Try

            ' MailAddressCollection.Add accepts a comma-separated list, so pToAddress may hold
            ' several addresses. A malformed one throws, and the outer handler returns the
            ' message.
            objMessage.To.Add(pToAddress)

            If pCCAddress <> "" Then
                objMessage.CC.Add(pCCAddress)
            End If

            ' pFromAddress must be a valid address; otherwise the MailAddress constructor throws
            ' and the message is returned.
            objMessage.From = New System.Net.Mail.MailAddress(pFromAddress)
            objMessage.Subject = pSubject

            objMessage.IsBodyHtml = False
            objMessage.Body = pMessage

            Try
                ' After a successful send, an alert is registered on this page. A send failure
                ' returns the exception message instead.
                objSMTPMail.Send(objMessage)
                Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Info!", "<script language=Javascript> alert('Mail Sent Successfully.'); </script>")
                Return String.Empty
            Catch ex As Exception
                Return ex.Message
            End Try
        Catch ex As Exception
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Mails each queued employee ID about a submit, approve or reject. The sender is the user's
    ''' own EmpEmail, or the global outgoing address when the user has none; the global address must
    ''' be set even when the user has an email. Subject and body depend on pType. For most types,
    ''' each recipient's own notification setting can skip them. Mail goes out through gf_SendEmail
    ''' to the EmpEmail of each remaining recipient.
    ''' </summary>
    Friend Function fp_SendNotification(ByVal pSubmitToList() As String, ByVal pFromID As String, ByVal pType As String, _
                                    ByVal conn As OleClient.OleDbConnection, Optional ByVal pPurpose As String = "Submit") As Boolean

        '**************************************************************************************************************
        '* Purpose:  Send Notification
        '*
        '* Inputs: conn  - connection
        '*         pSubmitToList - list of submitTO IDs
        '*         pType - type e.g. Time or expense
        '* Returns: nothing
        '**************************************************************************************************************
        Dim l_int As Integer = 0
        Dim l_strQuery As String = ""
        Dim lsTo As String = ""
        Dim lsCC As String = ""
        Dim lsFrom As String = ""
        Dim lsSubject As String = ""
        Dim lsMessage As String = ""
        Dim lsResult As String = ""
        Dim lsName As String = ""
        Dim lsId As String = CType(Session("gs_UserID"), String)
        ' Both IDs are the login ID, so the mail texts name the user by ID, not by a display name.
        Dim lsUserName As String = CType(Session("gs_UserID"), String)
        Dim lsOutMailAdd As String = ""


        '====================================================================================================
        'GET FROM MAIL ADDRESS
        '====================================================================================================
        lsOutMailAdd = gf_GetSettings(CType(Session("cnGlobal"), OleClient.OleDbConnection), "SMTPOUTGOINGEMAILADD", "", False, "")

        ''''1. GET EMAIL ADDRESS FOR TO IF IT IS DEFINED.
        ''''2. IF NO EMAIL ADDRESS IS DEFINED EXIT AND GIVE A WARNING MESSAGE.

        If lsOutMailAdd.Trim = "" Then
            ' Without a global outgoing address, the user gets an alert and nothing is sent, even
            ' if the user has an EmpEmail.
            Page.ClientScript.RegisterClientScriptBlock(GetType(SubmitForm), "Warning!", "<script language=Javascript> alert('Please specify an Outgoing Email Address in Mail Settings.'); </script>")
            Return False
        Else

            Dim queryCurUser As String = ""
            Dim lscurUsrEmail As String
            queryCurUser = "SELECT EmpEmail FROM Employee WHERE EmployeeID ='" & SqlText(Session("gs_UserID")) & "';"
            lscurUsrEmail = gf_ExecuteQueryScalar(queryCurUser, CType(Session("cnGlobal"), OleClient.OleDbConnection))

            ' The current user's own email, when present, replaces the global address as the
            ' sender.
            If lscurUsrEmail <> "" Then
                lsOutMailAdd = lscurUsrEmail
            End If

            If lsOutMailAdd <> "" Then
                lsFrom = lsOutMailAdd
                lsResult = lsOutMailAdd
            End If
            ' Builds the subject and body from pType case-insensitively. For example, "Submit
            ' Time" from user E07 gives the body "E07 has submitted time." A type not listed here
            ' leaves both empty.
            Select Case pType.ToUpper
                Case "SUBMIT TIME"
                    lsMessage = lsUserName & " has submitted time."
                    lsSubject = lsUserName & " has submitted time for your approval - RenneLin Notification"
                Case "SUBMIT EXPENSE"
                    lsMessage = lsUserName & " has submitted expense."
                    lsSubject = lsUserName & " has submitted expense for your approval - RenneLin Notification"
                Case "REJECT TIME"
                    lsMessage = lsUserName & " has rejected your time."
                    lsSubject = lsUserName & " has rejected your time - RenneLin Notification"
                Case "APPROVE TIME"
                    lsMessage = lsUserName & " has approved your time."
                    lsSubject = lsUserName & " has approved your time - RenneLin Notification"
                Case "REJECT EXPENSE"
                    lsMessage = lsUserName & " has rejected your expense."
                    lsSubject = lsUserName & " has rejected your expense - RenneLin Notification"
                Case "APPROVE EXPENSE"
                    lsMessage = lsUserName & " has approved your expense."
                    lsSubject = lsUserName & " has approved your expense - RenneLin Notification"
                Case "SUBMIT INVOICE"
                    lsMessage = lsUserName & " has submitted invoice(s)"
                    lsSubject = lsUserName & " has submitted invoice(s) for your approval - RenneLin Notification"
                Case "SUBMIT VB"
                    lsMessage = lsUserName & " has submitted vendor bill(s)"
                    lsSubject = lsUserName & " has submitted vendor bill(s) for your approval - RenneLin Notification"
                Case "SUBMIT PO"
                    lsMessage = lsUserName & " has submitted purchase order(s)"
                    lsSubject = lsUserName & " has submitted purchase order(s) for your approval - RenneLin Notification"
                Case "SUBMIT PTO"
                    lsMessage = lsUserName & " has requested Personal Time Off"
                    lsSubject = lsUserName & " has requested Personal Time Off for your approval - RenneLin Notification"
                Case "APPROVE PTO"
                    lsMessage = lsUserName & " has approved your Personal Time Off request"
                    lsSubject = lsUserName & " has approved your Personal Time Off request - RenneLin Notification"
                Case "REJECT PTO"
                    lsMessage = lsUserName & " has rejected your Personal Time Off request"
                    lsSubject = lsUserName & " has rejected your Personal Time Off request - RenneLin Notification"
            End Select


            Dim lsCCMailId, lsCCProperty As String
            lsCCMailId = ""
            lsCCProperty = ""

            '================================================================================================
            'check to see whether notification required for send time or send expense for submitting to
            '================================================================================================
            If pSubmitToList.Length > 0 Then

                ' Empty IDs are skipped, so an empty approver queued by a submit routine produces
                ' no mail.
                For l_int = 0 To pSubmitToList.Length - 1
                    If pSubmitToList(l_int) <> "" Then
                        'check if pType REJECT TIME or APPROVE TIME

                        Select Case pType.ToUpper
                            Case "REJECT TIME", "APPROVE TIME", "REJECT EXPENSE", "APPROVE EXPENSE"
                                ' Each recipient can switch off a kind of notice through a setting
                                ' named after the recipient's ID; for example, recipient E09 and
                                ' "Approve Time" read E09_NOTIFY_TNEAPPREJ_VIA_EMAIL. An empty or
                                ' "0" value skips that recipient.
                                lsCCProperty = pSubmitToList(l_int) & "_NOTIFY_TNEAPPREJ_VIA_EMAIL"
                                lsCCMailId = gf_GetSettings(conn, lsCCProperty, "", False, "")
                                If lsCCMailId = "" Or lsCCMailId = "0" Then
                                    'this means that by default no notification
                                    Continue For
                                End If
                            Case "SUBMIT TIME", "SUBMIT EXPENSE"
                                lsCCProperty = pSubmitToList(l_int) & "_NOTIFY_VIA_EMAIL"
                                lsCCMailId = gf_GetSettings(conn, lsCCProperty, "", False, "")
                                If lsCCMailId = "" Or lsCCMailId = "0" Then
                                    'this means that by default no notification
                                    Continue For
                                End If
                            Case "SUBMIT INVOICE"
                                lsCCProperty = pSubmitToList(l_int) & "_NOTIFY_INV_VIA_EMAIL"
                                ' The invoice setting is read with "-1" as its third argument,
                                ' while every other type passes an empty string.
                                lsCCMailId = gf_GetSettings(conn, lsCCProperty, "-1", False, "")
                                If lsCCMailId = "" Or lsCCMailId = "0" Then
                                    'this means that by default no notification
                                    Continue For
                                End If
                            Case "SUBMIT PO"
                                lsCCProperty = pSubmitToList(l_int) & "_NOTIFY_PO_VIA_EMAIL"
                                lsCCMailId = gf_GetSettings(conn, lsCCProperty, "", False, "")
                                If lsCCMailId = "" Or lsCCMailId = "0" Then
                                    'this means that by default no notification
                                    Continue For
                                End If
                            Case "SUBMIT VB"
                                lsCCProperty = pSubmitToList(l_int) & "_NOTIFY_VB_VIA_EMAIL"
                                lsCCMailId = gf_GetSettings(conn, lsCCProperty, "", False, "")
                                If lsCCMailId = "" Or lsCCMailId = "0" Then
                                    'this means that by default no notification
                                    Continue For
                                End If
                            Case "SUBMIT PTO"
                                lsCCProperty = pSubmitToList(l_int) & "_NOTIFY_PTO_VIA_EMAIL"
                                lsCCMailId = gf_GetSettings(conn, lsCCProperty, "", False, "")
                                If lsCCMailId = "" Or lsCCMailId = "0" Then
                                    'this means that by default no notification
                                    Continue For
                                End If
                            ' Types outside this Select, such as Approve PO or Reject VB, skip the
                            ' preference check and go straight to the address lookup.
                            Case "APPROVE PTO", "REJECT PTO"
                                lsCCProperty = pSubmitToList(l_int) & "_NOTIFY_PTOAPPREJ_VIA_EMAIL"
                                lsCCMailId = gf_GetSettings(conn, lsCCProperty, "", False, "")
                                If lsCCMailId = "" Or lsCCMailId = "0" Then
                                    'this means that by default no notification
                                    Continue For
                                End If
                        End Select

                        '============================================================================================
                        'GET EMAIL ADDRESS OF SUBMIT TO
                        '============================================================================================

                        l_strQuery = "SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & SqlText(pSubmitToList(l_int)) & "';"
                        ' The recipient's address comes from their own Employee row. An empty
                        ' EmpEmail sends nothing for that ID.
                        lsTo = gf_ExecuteQueryScalar(l_strQuery, conn)

                        '=============================================================================================
                        'CALL SEND MAIL
                        '=============================================================================================
                        Dim ls_SendMailResult As String = ""
                        If lsTo <> "" Then
                            ' The CC stays empty and the send result is not checked, so a failed
                            ' mail does not stop the remaining recipients.
                            ls_SendMailResult = gf_SendEmail(lsTo, lsCC, lsFrom, lsSubject, lsMessage)
                        End If

                    End If
                Next
            End If
            ' Returns True once the loop finishes, whether or not any mail was actually sent.
            Return True

        End If

    End Function

    ''' <summary>
    ''' Adds pEmpApprovedBy to the recipient array unless it is already there. The array is sorted
    ''' in place first, because Array.BinarySearch needs sorted input; the new ID is appended at the
    ''' end and gets sorted on the next call. For example, {"E09", "E02"} plus "E05" sorts to
    ''' {"E02", "E09"}, the search comes back negative, and the array becomes {"E02", "E09", "E05"}.
    ''' A Nothing array becomes a one-element array. Comparison is case-sensitive, and False comes
    ''' back only when an exception occurs.
    ''' </summary>
    Private Function ff_BuildEmailList(ByRef SubmitToList() As String, ByVal pEmpApprovedBy As String) As Boolean
        Try
            If Not SubmitToList Is Nothing Then
                Array.Sort(SubmitToList)
                If Array.BinarySearch(SubmitToList, pEmpApprovedBy) < 0 Then
                    ReDim Preserve SubmitToList(SubmitToList.Length)
                    SubmitToList(SubmitToList.Length - 1) = pEmpApprovedBy
                End If
            Else
                ReDim SubmitToList(0)
                SubmitToList(0) = pEmpApprovedBy
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True
    End Function

End Class
End Namespace
