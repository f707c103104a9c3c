Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports RenneLin.TimeLockRegLic
Imports System.Globalization

Namespace RenneLin
Public Class ActivityCodes
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Private fs_MaxRecords As Integer

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()

    End Sub

#End Region

    'NOTES: -------------------------NOTES--------------------
    'SEARCH AND FIND OPERATES ON THE GRID AND NOT ON THE DATASET
    ' THE DATASET HOLDS ALL THE DATA AND THE GRID IS A SNAPSHOT OF
    'A XTRACT(PAGESIZE) # OF ROWS FROM THE DATASET


    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Session("ID") <> Session.SessionID() Then
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If

        If Session("MainSecurity_AC") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        Page.Title = CStr(Session("Activity_CustomLabel"))
        txtDecPlaces.Value = CStr(Session("No_Decimals"))

        'to access this function,we should have call this function on every page having client side validations
        gp_AddGlobalClientVar(Page)

        If Not Page.IsPostBack Then
            fp_getUserSecurityActivity(CStr(Session("gs_UserID")))
            fp_ImplementSecurities()

            gp_MessageAlert(5, Page, False)

            Dim strSortOrderString As String = "ORDER BY " & gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_ACTIVITY", "ActivityID", True, CStr(Session("gs_UserID").ToUpper))
            fs_MaxRecords = CInt(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", CStr(Session("MaximumRecords")), False, ""))

            fp_GetActivityCodeCustomLabel()
            fp_DisplayActivityCustomLabels()
            fp_SetBrowserCompatabilitySettings()
            'ActivityStatus is enabled for searching functionality
            Session("ActivityStatus") = 0 'Value=0 tells that Only "Inactive"(IsInactivive <>-1 ) Activity Codes are displayed in the grid.
            chk_Status.Checked = True
            chk_Status.Checked = CBool(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_ACTIVITY", "0", True, CStr(Session("gs_UserID").ToUpper)))

            If chk_Status.Checked = False Then
                Session("ActivityStatus") = -1 'value=-1 tells that both "Inactive"(IsInactive=-1) and "Active"(NOT IsInactive=-1) Activity Codes are displayed in the grid.
            End If
            BindGrid(strSortOrderString)
            Session("fs_LastSortOrder_AC") = "ASC"

            fp_GetACTaxRatesFromGlobalSettings()
            '--- Code for New button

            fp_NewActivity()
            strSortOrderString = Nothing
            fp_setControlAttributes()

            'If there is no record then every control except buttons should be hidden
            HideControls("Hide Edit Panel")
            txtFind.Text = "Search Item.."

        End If
    End Sub
    Public Sub fp_GetACTaxRatesFromGlobalSettings()
        Session("AC_RateTax1") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX1AMT", "0", False, "")
        Session("AC_RateTax2") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX2AMT", "0", False, "")
        Session("AC_RateTax3") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "TAXES_TAX3AMT", "0", False, "")
    End Sub

    Public Sub fp_FillAccountCombos()
        Dim strSQL As String = ""
        Try
            '--- Account ID
            strSQL = "SELECT AccountList.AccountID as ID, AccountList.AccountName  + ' |. ' + AccountTypeList.AccountTypeName AS ActName "
            strSQL += "FROM AccountTypeList INNER JOIN AccountList ON (AccountTypeList.AccountTypeID = AccountList.AccountTypeID AND AccountList.IsInActive <>-1)"

            strSQL += "ORDER BY AccountTypeList.AccountTypeName, AccountList.AccountName;"

            DDIncAccntID.Items.Clear()
            DDIncAccntID.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, CInt(Session("MaximumRecords")), True)
            DDIncAccntID.DataValueField = "ID"
            DDIncAccntID.DataTextField = "ActName"
            DDIncAccntID.DataBind()
            DDIncAccntID.Items.Add("")
            DDIncAccntID.SelectedValue = ""
            '--- Account ID
            DDExpnseAccntID.DataSource = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, CInt(Session("MaximumRecords")), True)
            DDExpnseAccntID.DataValueField = "ID"
            DDExpnseAccntID.DataTextField = "ActName"
            DDExpnseAccntID.DataBind()
            DDExpnseAccntID.Items.Add("")
            DDExpnseAccntID.SelectedValue = ""

        Catch ex As Exception

        End Try

    End Sub

    Private Sub fp_SetBrowserCompatabilitySettings()

    End Sub

    'This routine collectively includes the assignment of attributes to various 
    '			controls.
    'parameters:	empty
    'Return value: empty
    Private Sub fp_setControlAttributes()

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/activity_codes/activity_lists.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/activity_codes/activity_lists.htm',false);return false;")

        cmdHelpEditPanel.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/activity_codes/activity_code.htm',false);return false;")
        lnkHelpEditPanel.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/activity_codes/activity_code.htm',false);return false;")

        cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/Grouping.aspx?VWBY=Activity','Activity','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/Grouping.aspx?VWBY=Activity','Activity','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")

        txtactcostrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactcostrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactcostrate');")
        txtactcostrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")

        txtactbillrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactbillrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactbillrate');")
        txtactbillrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactotbillrate.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactotbillrate.Attributes.Add("onblur", "javascript:RatesEdited('txtactotbillrate');")
        txtactotbillrate.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtminhrs.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtminhrs.Attributes.Add("onblur", "javascript:RatesEdited('txtminhrs');")
        txtminhrs.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrat1.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrat1.Attributes.Add("onblur", "javascript:RatesEdited('txtactrat1');")
        txtactrat1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrat2.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrat2.Attributes.Add("onblur", "javascript:RatesEdited('txtactrat2');")
        txtactrat2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")

        txtactrate3.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtactrate3.Attributes.Add("onblur", "javascript:RatesEdited('txtactrate3');")
        txtactrate3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        txtactcode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactsub.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactdesc.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtactmemo.Attributes.Add("onblur", "javascript:CleanString(this)")

        txtactcode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactsub.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactdesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtactmemo.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        txtFind.Attributes.Add("onclick", "javascript:document.getElementById('txtFind').value='';")
        txtFind.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtFind.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")

        TxtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        TxtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        TxtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        If Session("Other1TypeActivityCds") = "Date" Then
            imgCustom1.Attributes.Add("OnClick", "javascript:displayDatePicker('TxtOther1', false, '" & gs_dateFormat.ToUpper & "', '" & gs_DateSeparator & "');return false;")
            TxtOther1.MaxLength = 10
            TxtOther1.Attributes.Add("onKeyDown", "javascript:return false;")
            imgCustom1.Visible = True
        End If

        If Session("Other2TypeActivityCds") = "Date" Then
            imgCustom2.Attributes.Add("OnClick", "javascript:displayDatePicker('TxtOther2', false, '" & gs_dateFormat.ToUpper & "', '" & gs_DateSeparator & "');return false;")
            TxtOther2.Attributes.Add("onKeyDown", "javascript:return false;")
            imgCustom2.Visible = True
        End If

        If Session("Other3TypeActivityCds") = "Date" Then
            imgCustom3.Attributes.Add("OnClick", "javascript:displayDatePicker('TxtOther3', false, '" & gs_dateFormat.ToUpper & "', '" & gs_DateSeparator & "');return false;")
            TxtOther3.Attributes.Add("onKeyDown", "javascript:return false;")
            imgCustom3.Visible = True
        End If

        pnlTB.Style.Add("display", "none")
        pnlEditPanel.Style.Add("display", "none")
    End Sub

    Private Sub fp_ImplementSecurities()
        'If Variable has value then this call is from Admin Module during Revalidate data
        If Session("giAC_AllowRead") = False Then
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()

        End If

        If Session("giAC_AllowUpdate") = False Then
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
        End If
        If Session("giAC_AllowDelete") = False Then
        End If
        If Session("giAC_AllowAddNew") = False Then
            cmdNew.Enabled = False
            lnkNew.Enabled = False
            cmdSave.Enabled = False
            lnkSave.Enabled = False
        End If

        If Session("giAC_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
            cmdPrintEditPanel.Enabled = False
            lnkPrintEditPanel.Enabled = False
        End If

        If Session("gi_AccesstoBRandCR") = False Then
            txtactbillrate.Enabled = False
            txtactcostrate.Enabled = False
            txtactotbillrate.Enabled = False
            gridActivity.Columns(9).Visible = False
            gridActivity.Columns(10).Visible = False
            gridActivity.Columns(11).Visible = False
        End If

        If Session("giAC_ActivityGroupRead") = False Then
            cmdGroup.Enabled = False
            lnkGroup.Enabled = False
        End If

    End Sub

    ' Purpose       : This Function retrives the user privilege from User Security table.                                              
    '		It sets the variables for controlling the
    '		access of data.Then it checks whether the user has Select\All permission to proceed further.                                                                   
    ' Parameters    : none                                
    ' *****************************************************************************************************
    Private Function fp_getUserSecurityActivity(ByVal UID As String) As Boolean
        Dim iLoop As Int16
        Dim dataArray(12) As Byte
        'Assigning to default value true                                                     '
        Session("giAC_AllowRead") = True
        Session("giAC_AllowUpdate") = True
        Session("giAC_AllowDelete") = True
        Session("giAC_AllowAddNew") = True
        Session("giAC_AllowPrint") = True
        Session("giAC_ActivityGroupRead") = True
        Session("giAC_ActivityGroupUpdate") = True
        Session("giAC_AllowGroupDelete") = True
        Session("giAC_ActivityGroupAddNew") = True
        Session("giAC_AllowGroupPrint") = True
        Session("gi_AccesstoBRandCR") = True
        Session("giAC_SkipEmployeeControl") = True
        For iLoop = 0 To 12
            dataArray(iLoop) = CType("1", Byte)
        Next
        '<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<SECURITY IMPLEMENTATION>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>'
        'this routine will be executed only if gb_SecurityOn=True from BQSTable     

        Dim strSecuritySettings As String = gf_GetSecuritySettings(1, CStr(Session("gs_UserID")), CType(Session("cnGlobal"), OleDbConnection), True)
        'add 1 only for AdditionalRecord
        strSecuritySettings = strSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        Dim iIndex As Int16
        For iLoop = 0 To Len(Trim(strSecuritySettings)) - 1 Step 2
            Try
                dataArray(iIndex) = CType("1", Byte)
            Catch
            End Try
            Try
                dataArray(iIndex) = CType(strSecuritySettings.Substring(iLoop, 1), Byte)
            Catch
            End Try
            iIndex += 1
        Next

        'Assigning security to local global vars if security is on in bqstable                                                    '
        If Session("gb_SecurityOn") = True Then
            If dataArray(0) = 0 Then
                Session("giAC_AllowRead") = False
            End If
            If dataArray(1) = 0 Then
                Session("giAC_AllowUpdate") = False
            End If
            If dataArray(2) = 0 Then
                Session("giAC_AllowDelete") = False
            End If
            If dataArray(3) = 0 Then
                Session("giAC_AllowAddNew") = False
            End If
            If dataArray(4) = 0 Then
                Session("giAC_AllowPrint") = False
            End If
            If dataArray(5) = 0 Then
                Session("giAC_ActivityGroupRead") = False
            End If
            If dataArray(6) = 0 Then
                Session("giAC_ActivityGroupUpdate") = False
            End If
            If dataArray(7) = 0 Then
                Session("giAC_AllowGroupDelete") = False
            End If
            If dataArray(8) = 0 Then
                Session("giAC_ActivityGroupAddNew") = False
            End If
            If dataArray(9) = 0 Then
                Session("giAC_AllowGroupPrint") = False
            End If
            If dataArray(10) = 0 Then
                Session("gi_AccesstoBRandCR") = False
            End If
            If gvi_NumOfPaidUsers < 5 Then
                Session("giAC_SkipEmployeeControl") = True
            ElseIf dataArray(11) = 0 Then
                Session("giAC_SkipEmployeeControl") = False
            End If
        End If
    End Function


    Private Sub HideShowControls()
        If Session("giAC_ActivityGroupRead") = False Then
            cmdGroup.Enabled = False
            lnkGroup.Enabled = False
        End If
        '--- Save and cancel buttons shouldbe disabled now
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

    End Sub

    'This routine gets the Activity Code custom labels from CustomLabels table.
    'parameters:	empty
    'Return value: empty
    Private Sub fp_GetActivityCodeCustomLabel()
        Dim oActivityCodesReader As OleDbDataReader = Nothing
        Dim objActivityCodesCommand As OleDbCommand = Nothing
        Dim strSQLString As String = String.Empty
        Dim strFieldName As String
        Session("AC_CustomLabel_1") = "Tax1"
        Session("AC_CustomLabel_2") = "Tax2"
        Session("AC_CustomLabel_3") = "Tax3"

        Session("Other1TypeActivityCds") = "" 'Other1
        Session("Other2TypeActivityCds") = "" 'Other2
        Session("Other3TypeActivityCds") = "" 'Other3


        Session("Activity_CustomLabel_Other1") = ""
        Session("Activity_CustomLabel_Other2") = ""
        Session("Activity_CustomLabel_Other3") = ""

        strSQLString = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Activity Code'"
        objActivityCodesCommand = New OleDbCommand(strSQLString, CType(Session("cnGlobal"), OleDbConnection))
        Try
            oActivityCodesReader = objActivityCodesCommand.ExecuteReader
            While oActivityCodesReader.Read
                strFieldName = CType(oActivityCodesReader("cFieldName"), String).ToUpper
                If strFieldName = "OTHER1" Then
                    If Not IsDBNull(oActivityCodesReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other1") = oActivityCodesReader("cFieldCaption")
                    End If
                    Session("Other1TypeActivityCds") = oActivityCodesReader("cFieldType") & ""
                ElseIf strFieldName = "OTHER2" Then
                    If Not IsDBNull(oActivityCodesReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other2") = oActivityCodesReader("cFieldCaption")
                    End If
                    Session("Other2TypeActivityCds") = oActivityCodesReader("cFieldType") & ""
                ElseIf strFieldName = "OTHER3" Then
                    If Not IsDBNull(oActivityCodesReader("cFieldCaption")) Then
                        Session("Activity_CustomLabel_Other3") = oActivityCodesReader("cFieldCaption")
                    End If
                    Session("Other3TypeActivityCds") = oActivityCodesReader("cFieldType") & ""

                ElseIf strFieldName = "TAX1" Then
                    If Not IsDBNull(oActivityCodesReader("cFieldCaption")) Then
                        Session("AC_CustomLabel_1") = oActivityCodesReader("cFieldCaption")

                    End If
                ElseIf strFieldName = "TAX2" Then
                    If Not IsDBNull(oActivityCodesReader("cFieldCaption")) Then
                        Session("AC_CustomLabel_2") = oActivityCodesReader("cFieldCaption")

                    End If
                ElseIf strFieldName = "TAX3" Then
                    If Not IsDBNull(oActivityCodesReader("cFieldCaption")) Then
                        Session("AC_CustomLabel_3") = oActivityCodesReader("cFieldCaption")

                    End If

                End If
            End While
        Catch objExcep As Exception
            'Do not write a message to Event log File or display a message to the user.
            'Simply assign default custom labels
        Finally
            If oActivityCodesReader IsNot Nothing Then
                oActivityCodesReader.Close()
            End If
            oActivityCodesReader = Nothing
            objActivityCodesCommand.Dispose()
            objActivityCodesCommand = Nothing
            strSQLString = Nothing
        End Try
    End Sub
    'This routine displays the custom labels for Activity Code in appropriate places after retrieving them 
    '			from the DataBase.
    'parameters:	empty
    'Return value: empty
    Private Sub fp_DisplayActivityCustomLabels()
        Try
            If Session("Activity_CustomLabel_Other1") & "" <> "" Then
                Lbl1Other1.Text = Session("Activity_CustomLabel_Other1") & ":"
            End If
            If Session("Activity_CustomLabel_Other2") & "" <> "" Then
                Lbl1Other2.Text = Session("Activity_CustomLabel_Other2") & ":"
            End If
            If Session("Activity_CustomLabel_Other3") & "" <> "" Then
                Lbl1Other3.Text = Session("Activity_CustomLabel_Other3") & ":"
            End If

            If Trim(CStr(Session("AC_CustomLabel_1") & "")) <> "" Then
                lbtax1.Text = Session("AC_CustomLabel_1") & ":"

            End If
            gridActivity.Columns(6).HeaderText = CStr(Session("AC_CustomLabel_1"))
            If Trim(CStr(Session("AC_CustomLabel_2") & "")) <> "" Then
                lbtax2.Text = Session("AC_CustomLabel_2") & ":"

            End If
            gridActivity.Columns(7).HeaderText = CStr(Session("AC_CustomLabel_2"))
            If Trim(CStr(Session("AC_CustomLabel_3") & "")) <> "" Then
                lbtax3.Text = Session("AC_CustomLabel_3") & ":"

            End If
            gridActivity.Columns(8).HeaderText = CStr(Session("AC_CustomLabel_3"))
        Catch ex As Exception
            'Do not write a message to Event log File or display a message to the user.

        End Try
    End Sub
    'This routine extracts the data from the Activity Code table to the data grid.
    'parameters:	1. sortfield as string-contains the sortorder
    'Return value: empty
    Private Sub BindGrid(Optional ByVal sortfield As String = "ORDER BY ActivityID;", Optional ByVal pPageNumber As Integer = 0)
        Try
            Dim dstemp As New Data.DataTable
            Dim strFromClause As String = String.Empty
            Dim strWhereClause As String = String.Empty
            Dim TotalNumberOfRecords As Object
            'Only Records whose IsInActive <>-1 should be displayed in the grid.
            If Session("ActivityStatus") = 0 Then
                If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strFromClause += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    strFromClause += "ON Activity.ActivityID = EC.ControlID "
                End If
                strFromClause += " WHERE IsInActive=" & Session("ActivityStatus") & " "
                strWhereClause = strFromClause
                strFromClause += sortfield

            Else
                'Records whose IsInActive = 0or-1 should be displayed in the grid.
                If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                    strFromClause += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                    strFromClause += "ON Activity.ActivityID = EC.ControlID "
                End If
                strWhereClause = strFromClause
                strFromClause += sortfield
            End If
            TotalNumberOfRecords = gf_ExecuteQueryScalar("SELECT count(*) FROM Activity " & strWhereClause, CType(Session("cnGlobal"), OleDbConnection))
            If TotalNumberOfRecords <> "" Then
                gridActivity.VirtualItemCount = CInt(TotalNumberOfRecords)
            Else
                gridActivity.VirtualItemCount = 0
            End If
            gridActivity.PageSize = CInt(ddRows.SelectedValue)
            gridActivity.CurrentPageIndex = pPageNumber
            dstemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM Activity " & strFromClause, CShort(pPageNumber), CShort(ddRows.SelectedValue), fs_MaxRecords, False)
            gridActivity.DataSource = dstemp
            gridActivity.DataBind()
        Catch ex As Exception
            'Do not write a message to Event log File or display a message to the user.

        Finally
            If gridActivity.Items.Count > 0 Then
                gridActivity.Visible = True
            Else
                gridActivity.Visible = False
            End If
        End Try
    End Sub
    Public Sub ItemsGrid_Cancel(ByVal sender As Object, ByVal e As DataGridCommandEventArgs) Handles gridActivity.CancelCommand
        'Switch off the grid edit mode by turning the selected index to -1 .
        gridActivity.EditItemIndex = -1
        'Rebind the Grid...
        BindGrid()
    End Sub
    'This routine retains the selected index on the current page after the page operations.
    'parameters:	1. no of items on the grid
    '			2. ActivityID
    'Return value: Integer
    Function fp_setSelectedIndex(ByVal grdItmCount As Integer, ByVal ActID As String) As Integer
        Dim intstart As Integer = 0
        Dim iLoop As Integer
        For iLoop = intstart To grdItmCount - 1
            If ActID = gridActivity.Items.Item(iLoop).Cells(1).Text Then
                ' This code records the index of the record that is selected in the current page Index
                Return iLoop
            End If
        Next
    End Function
    Private Sub cmdNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click
        ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")
    End Sub
    'This routine initializes the control values.
    'parameters:	empty
    'Return value: empty
    Private Sub fp_initializeControlValues()

        txtactcode.Text = ""
        txtactsub.Text = ""
        txtactdesc.Text = ""
        'Case when blank value is given
        Try
            DDIncAccntID.SelectedValue = ""
            DDExpnseAccntID.SelectedValue = ""
        Catch ex As Exception

        End Try
        txtactmemo.Text = ""
        txtactrat1.Text = Session("AC_RateTax1")
        txtactrat2.Text = Session("AC_RateTax2")
        txtactrate3.Text = Session("AC_RateTax3")
        txtactcostrate.Text = "0"
        txtactbillrate.Text = "0"
        txtactotbillrate.Text = "0"
        txtminhrs.Text = "0"

        TxtOther1.Text = ""
        TxtOther2.Text = ""
        TxtOther3.Text = ""
    End Sub

    'This routine closes the page after clicking the close button.
    'parameters:	1. sender as object-contains the object that has called this event.
    '			2. ByVal e as System.Web.UI.ImageClickEventArgs-contains the event arguements.
    'Return value: empty
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        fp_DisposeSessionVariables()
        Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub
    Private Sub fp_DisposeSessionVariables()
        Session("ActivityCode") = Nothing
        Session("ActivitySub") = Nothing
        Session("ActivityDescription") = Nothing
        Session("Tax1_Rate") = Nothing
        Session("Tax2_Rate") = Nothing
        Session("Tax3_Rate") = Nothing
        Session("AC_CostRate") = Nothing
        Session("AC_BillRate") = Nothing
        Session("AC_OTBillRate") = Nothing
        Session("AC_MinHours") = Nothing
        Session("AC_Memo") = Nothing
        Session("ActivityBillable") = Nothing
        Session("IsInActive") = Nothing
        Session("fs_LastSortOrder_AC") = Nothing
        Session("SortField_AC") = Nothing
        Session("MaximumRecords_AC") = Nothing
        Session("fs_sSQL_AC") = Nothing
        Session("fs_OrderBy_AC") = Nothing
        Session("giAC_AllowAddNew") = Nothing
        Session("giAC_AllowPrint") = Nothing
        Session("giAC_ActivityGroupRead") = Nothing
        Session("giAC_ActivityGroupUpdate") = Nothing
        Session("giAC_AllowGroupDelete") = Nothing
        Session("giAC_ActivityGroupAddNew") = Nothing
        Session("giAC_AllowGroupPrint") = Nothing
        Session("gi_AccesstoBRandCR") = Nothing
        Session("AC_CustomLabel_1") = Nothing
        Session("AC_CustomLabel_2") = Nothing
        Session("AC_CustomLabel_3") = Nothing
        Session("ActivityIncomeaccountid") = Nothing
        Session("ActivityExpenseaccountid") = Nothing
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        On Error Resume Next
        MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Close Window", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    'This routine handles the edit operation performed on the data grid.
    'parameters:	1. sender as object-contains the object that has called this event.
    '			2. ByVal e as System.Web.UI.ImageClickEventArgs-contains the event arguements.
    'Return value: empty
    Private Sub cmdedit_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs)
    End Sub
    'This routine updates the session vars after clicking the edit,cancel,update,previous or next button 
    'on the data grid.
    'parameters:	empty
    'Return Value:	empty
    Private Sub fp_UpdateSessionVars()
        Dim SQLstring As String
        Dim Command As OleDbCommand
        Dim DataReader As OleDbDataReader
        Try
            'this check added if after add/edit operation,there are no records in a grid and
            'if you will click up arrow common and update grid record will be deselected 
            If gridActivity.SelectedIndex < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Select the record from grid'); </script>")
                Exit Sub
            End If
            SQLstring = "SELECT * FROM Activity WHERE ActivityID = '" & gridActivity.SelectedItem.Cells(1).Text.Replace("'", "''") & "';"
            Command = New OleDbCommand(SQLstring, CType(Session("CnGlobal"), OleDbConnection))
            DataReader = Command.ExecuteReader()
            While DataReader.Read()
                Session("ActivityID") = DataReader.Item("ActivityID") & ""
                Session("ActivityCode") = DataReader.Item("ActivityCode") & ""
                Session("ActivitySub") = DataReader.Item("ActivitySub") & ""
                Session("ActivityDescription") = DataReader.Item("ActivityDescription") & ""

                Session("ActivityIncomeaccountid") = DataReader.Item("incomeaccountid") & ""
                Session("ActivityExpenseaccountid") = DataReader.Item("expenseaccountid") & ""

                Session("ActivityOther1") = DataReader.Item("Other1") & ""
                Session("ActivityOther2") = DataReader.Item("Other2") & ""
                Session("ActivityOther3") = DataReader.Item("Other3") & ""

                Session("Tax1_Rate") = DataReader.Item("Tax1_Rate") & ""
                Session("Tax2_Rate") = DataReader.Item("Tax2_Rate") & ""
                Session("Tax3_Rate") = DataReader.Item("Tax3_Rate") & ""

                Session("AC_CostRate") = DataReader.Item("AC_CostRate") & ""
                Session("AC_BillRate") = DataReader.Item("AC_BillRate") & ""
                Session("AC_OTBillRate") = DataReader.Item("OTBR") & ""
                Session("AC_MinHours") = DataReader.Item("AC_MinHours") & ""

                Session("AC_Memo") = DataReader.Item("AC_Memo") & ""

                If Not IsDBNull(DataReader.Item("ActivityBillable")) Then
                    Session("ActivityBillable") = (CStr(CBool(DataReader.Item("ActivityBillable"))) & "")
                End If

                If Not IsDBNull(DataReader.Item("IsInActive")) Then
                    Session("IsInActive") = (CStr(CBool(DataReader.Item("IsInActive"))) & "")
                End If
            End While
            DataReader.Close()
            DataReader = Nothing
        Catch
        End Try
    End Sub
    'This routine displays the Activity Code data in data grid controls.
    'parameters:	empty
    'Return value:	empty
    Private Sub fp_fillControls()
        txtactcode.Text = CStr(Session("ActivityCode"))
        txtactsub.Text = CStr(Session("ActivitySub"))
        txtactdesc.Text = CStr(Session("ActivityDescription"))

        DDIncAccntID.SelectedIndex = -1
        DDExpnseAccntID.SelectedIndex = -1

        Try
            '--- Fill Account Dropdows
            fp_FillAccountCombos()
            'To Handle the missing accountIDs in the table, we take the help of the following function
            '--- Account ID
            Dim strIncAccountID As String = CStr(Session("ActivityIncomeaccountid"))
            If strIncAccountID <> "" Then
                Call gf_HandleMissingComboItem(DDIncAccntID, strIncAccountID)
            Else
                DDIncAccntID.SelectedValue = CStr(Session("ActivityIncomeaccountid"))
            End If

            Dim strExpAccountID As String = CStr(Session("ActivityExpenseaccountid"))
            If strExpAccountID <> "" Then
                Call gf_HandleMissingComboItem(DDExpnseAccntID, strExpAccountID)
            Else
                DDExpnseAccntID.SelectedValue = CStr(Session("ActivityExpenseaccountid"))
            End If
        Catch ex As Exception

        End Try

        TxtOther1.Text = CStr(Session("ActivityOther1"))
        TxtOther2.Text = CStr(Session("ActivityOther2"))
        TxtOther3.Text = CStr(Session("ActivityOther3"))

        txtactrat1.Text = CStr(Session("Tax1_Rate"))
        txtactrat2.Text = CStr(Session("Tax2_Rate"))
        txtactrate3.Text = CStr(Session("Tax3_Rate"))

        txtactcostrate.Text = CStr(Session("AC_CostRate"))
        txtactbillrate.Text = CStr(Session("AC_BillRate"))
        If Session("AC_OTBillRate") IsNot Nothing Then
            If Session("AC_OTBillRate").ToString() <> "" Then
                txtactotbillrate.Text = Session("AC_OTBillRate")
            Else
                txtactotbillrate.Text = "0"
            End If
        Else
            txtactotbillrate.Text = "0"
        End If
        txtminhrs.Text = CStr(Session("AC_MinHours"))

        txtactmemo.Text = CRTF2Text(CStr(Session("AC_Memo") & ""))

        chkBillable.Checked = CBool(Session("ActivityBillable"))
        chkinactive.Checked = CBool(Session("IsInActive"))

    End Sub
    'This routine calls fp_UpdateSessionVars() and fp_fillControls() and SetGridEditMode() when the edit 
    '	operation is performed on the data grid.
    'parameters:	1. source as object-contains the object that has called this event.
    '			2. e as System.Web.UI.WebControls.DataGridCommandEventArgs-contains the event arguements.
    'Return value:	empty
    Protected Sub gridActivity_EditCommand(ByVal [source] As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridActivity.EditCommand
        fp_UpdateSessionVars()
        fp_fillControls()
        SetGridEditMode()
    End Sub
    'This event raises when a command button is clicked.
    'parameters:	1. source as object-contains the object that has called this event.
    '			2. e as system.web.ui.webcontrols.datagridcommandeventargs-contains the event arguements.
    'Return value:	empty
    Protected Sub gridActivity_ItemCommand(ByVal [source] As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridActivity.ItemCommand
        Dim strcmd As String = e.CommandArgument.ToString
        If strcmd = "SelectRow" Then
            ViewState("action") = "Select"

        ElseIf strcmd = "DeleteRow" Then
            ViewState("action") = "Delete"

        End If

    End Sub
    'This event is raised when a row is bound to data in a DataGrid control.
    'In this code, we are changing the cursor on the datagrid
    ' parameters:	1. sender as object-contains the object that has called this event.
    '			2. e as System.Web.UI.WebControls.DataGridItemEventArgs-contains the event arguements.
    'Return value:	empty

    Protected Sub gridActivity_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridActivity.ItemDataBound

        If e.Item.Cells(13).Text = "Yes" Then
            e.Item.ToolTip = "Inactive"
            e.Item.ForeColor = System.Drawing.Color.FromArgb(0, 128, 128, 128)
        End If
        If e.Item.ItemType = ListItemType.Item Or _
        e.Item.ItemType = ListItemType.EditItem Or _
        e.Item.ItemType = ListItemType.SelectedItem Or _
        e.Item.ItemType = ListItemType.AlternatingItem Then
            e.Item.Cells(17).Enabled = Session("giAC_AllowDelete")

        End If
    End Sub
    'This routine handles the page index change operations performed on data grid.
    'parameters:	1. source as object-contains the object that has called this event.
    '			2. e as System.Web.UI.WebControls.DataGridPageChangedEventArgs-contains the event arguements.
    'Return value:	empty
    Protected Sub gridActivity_PageIndexChanged(ByVal [source] As Object, ByVal e As System.Web.UI.WebControls.DataGridPageChangedEventArgs) Handles gridActivity.PageIndexChanged
        Try
            'This Function is overrided to take care of paging carefully when the user adds a Record to last page
            gridActivity.CurrentPageIndex = e.NewPageIndex
            'Rebind the Grid...        
            BindGrid(sortfield:=Session("fs_OrderBy_AC"), pPageNumber:=e.NewPageIndex)
            gridActivity.SelectedIndex = 0
            SetGridEditMode()
        Catch
        End Try
    End Sub

    'This routine calls fp_UpdateSessionVars(), fp_fillControls() and sets the grid mode to edit mode.
    'parameters: empty
    'Return Value: empty
    Private Sub SetGridEditMode()
        Try
            '--- Disable Save Button
            cmdSave.Enabled = False
            lnkSave.Enabled = False

            cmdUpdate.Enabled = CBool(Session("giAC_AllowUpdate"))
            lnkUpdate.Enabled = CBool(Session("giAC_AllowUpdate"))
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True

            cmdNew.Enabled = CBool(Session("giAC_AllowAddNew"))
            lnkNew.Enabled = CBool(Session("giAC_AllowAddNew"))

            txtactcode.Enabled = False
            txtactsub.Enabled = False
            txtactdesc.Focus()
            fp_UpdateSessionVars()
            fp_fillControls()
            fp_ImplementSecurities()

        Catch ex As Exception
            'Do not write a message to Event log File or display a message to the user.

        End Try
    End Sub
    'This routine handles the modifications performed on the grid before rendering it.
    'parameters:	1. sender as object-contains the object that has called this event.
    '			2. e as System.EventArgs-contains the event arguements.
    'Return Value:	empty
    Protected Sub gridActivity_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles gridActivity.PreRender
        Dim dgGridTable As Table = CType(Me.gridActivity.Controls(0), Table)
        Dim dgGridTableRow As System.Web.UI.WebControls.TableRow = dgGridTable.Rows(dgGridTable.Rows.Count - 1)
        dgGridTableRow.Cells(0).Attributes.Add("colspan", dgGridTable.Rows(1).Cells.Count.ToString)
        If Not (dgGridTable Is Nothing) Then
            dgGridTable.Dispose()
            dgGridTable = Nothing
        End If
    End Sub
    'This routine handles the selected Index changed issues on the data grid.
    'parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as System.EventArgs-contains the event arguements.
    'Return Value:	empty
    Private Sub gridActivity_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gridActivity.SelectedIndexChanged
        ViewState("Ac_mode") = "Edit"

        If ViewState("action") = "Delete" Then

            '--- Put the Message in the Control

            PanelAlert.Visible = True
            pnlactionstrip.Enabled = False
            gridActivity.Enabled = False

            ' Variables

            Dim iTimeEntryCount As Integer
            Dim strSQL As String
            Dim objCmd As OleDbCommand
            strSQL = "Select COUNT(ActivityID) FROM TimeEntry " & " where ActivityID='" & gridActivity.SelectedItem.Cells(1).Text.Trim.Replace("'", "''") & "';"
            objCmd = New OleDbCommand(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            Try
                If Not IsDBNull(objCmd.ExecuteScalar) Then
                    iTimeEntryCount = CInt(objCmd.ExecuteScalar)
                End If
            Catch objExcept As Exception

            Finally
                objCmd.Dispose()
            End Try
            If iTimeEntryCount > 0 Then
                lblTextDesc.Text = "The " & Session("Activity_CustomLabel") & " is being used in " & Session("TECustomLabel") & ". " & vbCrLf & "Are you sure you want to delete the selected record?"
            Else
                lblTextDesc.Text = "Are you sure you want to delete the selected record?"
            End If
        Else
            HideControls("Hide Grid")

            Dim iRecordsThatHaveAttachments As Integer
            Dim tooltipText As String = gf_GetLinkFilesCount(FileAttachmentEntryType.Activity, Me.gridActivity.SelectedItem.Cells(1).Text.Trim, iRecordsThatHaveAttachments)
            Me.cmdLinkFile.ToolTip = tooltipText
            Me.lnkAttachFiles.ToolTip = tooltipText

            SetGridEditMode()
        End If

    End Sub
    'This routine handles the save operation.
    'parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as system.web.ui.imageclickeventargs-contains the event arguements.
    'Return value:	empty
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_saveRecord()
    End Sub
    'This function checks for the existence of general required fields(ActivityCode and Activity Description).
    'parameters:	empty
    'Return value:	boolean(true/false)
    Private Function ff_GeneralRequiredFieldsExists() As Boolean
        ff_GeneralRequiredFieldsExists = True
        If txtactcode.Text.Trim = "" Or txtactdesc.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Activity Code and Description are required fields.'); </script>")
            Return False
        End If

    End Function
    'This function checks whether ActivityID already exists or not.
    'parameters:	1. NewActID as string
    'Return Value: boolean(true/false)
    Private Function ff_IsDuplicateActID(ByVal NewActID As String) As Boolean
        Dim Command As OleDbCommand
        Dim ActCount As Integer

        Command = New OleDbCommand("SELECT Count(*) FROM Activity WHERE ActivityID='" & Trim(NewActID).Replace("'", "''") & "'", CType(Session("cnGlobal"), OleDbConnection))
        Try
            ActCount = CInt(Command.ExecuteScalar())

            If ActCount > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('" & Session("Activity_CustomLabel") & "' +'ID already exists.' ); </script>")
                ff_IsDuplicateActID = True
            Else
                ff_IsDuplicateActID = False
            End If
        Catch
        Finally
            Command.Dispose()
        End Try
    End Function

    'This routine handles the new operation.
    'parameters: empty
    'Return Value: empty
    Private Sub fp_NewActivity()
        txtactcode.Enabled = True
        txtactsub.Enabled = True
        txtactcode.Focus()
        If Session("giAC_ActivityGroupRead") = True Then
            cmdGroup.Enabled = True
            lnkGroup.Enabled = True
        End If
        '--- Enable Save Button
        cmdSave.Enabled = CBool(Session("giAC_AllowAddNew"))
        lnkSave.Enabled = CBool(Session("giAC_AllowAddNew"))
        '--- Disable Update
        cmdUpdate.Enabled = False
        lnkUpdate.Enabled = False
        '--- Enable Cancel
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True

        '--- Disable New
        cmdNew.Enabled = False
        lnkNew.Enabled = False

        chkBillable.Checked = False
        chkinactive.Checked = False

        gridActivity.SelectedIndex = -1

        fp_FillAccountCombos()

        fp_initializeControlValues()
    End Sub
    'This routine handles the save operation by executing the corresponding sql string.
    'parameters: empty
    'Return Value: empty
    Private Sub fp_saveRecord()
        Dim strSQL As String = String.Empty
        Dim adpAdapter As OleDbDataAdapter
        Dim dtAC As Data.DataTable
        Dim dr As DataRow
        Dim sUID As String
        Dim cmdBuilder As OleDbCommandBuilder
        Try

            If Not ff_GeneralRequiredFieldsExists() Then Exit Sub

            If ff_IsDuplicateActID(txtactcode.Text.Trim.ToUpper & ":" & txtactsub.Text.Trim.ToUpper) Then Exit Sub

            Dim AllOtherFields(2) As TextBox
            'Assigning values 
            AllOtherFields(0) = TxtOther1
            AllOtherFields(1) = TxtOther2
            AllOtherFields(2) = TxtOther3

            Dim AllOtherFieldsType(2) As String
            AllOtherFieldsType(0) = Session("Other1TypeActivityCds").ToString
            AllOtherFieldsType(1) = Session("Other2TypeActivityCds").ToString
            AllOtherFieldsType(2) = Session("Other3TypeActivityCds").ToString
            'Validate Others based on their Types
            If Not fp_ValidateActivityOtherFields(AllOtherFields, AllOtherFieldsType) Then Exit Sub

            strSQL = "SELECT * FROM Activity WHERE 1 = 2 ;"
            adpAdapter = New OleDbDataAdapter(strSQL, CType(Session("cnGlobal"), OleDbConnection))
            dtAC = New Data.DataTable
            cmdBuilder = New OleDbCommandBuilder(adpAdapter)

            adpAdapter.Fill(dtAC)

            dr = dtAC.NewRow()

            sUID = String.Empty
            sUID = txtactcode.Text.Trim & ":" & txtactsub.Text.Trim
            dr("ActivityID") = sUID
            dr("ActivityCode") = txtactcode.Text.Trim
            dr("ActivitySub") = txtactsub.Text.Trim
            dr("ActivityDescription") = txtactdesc.Text.Trim
            dr("IncomeAccountID") = DDIncAccntID.SelectedValue
            dr("ExpenseAccountID") = DDExpnseAccntID.SelectedValue

            dr("Other1") = TxtOther1.Text.Replace("'", "")
            dr("Other2") = TxtOther2.Text.Replace("'", "")
            dr("Other3") = TxtOther3.Text.Replace("'", "")

            dr("Tax1_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrat1.Text.Trim)
            dr("Tax2_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrat2.Text.Trim)
            dr("Tax3_Rate") = gf_ConvertUSNumToGlobalDecimal(txtactrate3.Text.Trim)

            dr("AC_CostRate") = txtactcostrate.Text.Trim
            dr("AC_BillRate") = txtactbillrate.Text.Trim

            dr("OTBR") = txtactotbillrate.Text.Trim

            dr("AC_MinHours") = txtminhrs.Text.Trim
            dr("AC_Memo") = txtactmemo.Text.Trim

            If chkBillable.Checked Then
                dr("ActivityBillable") = -1
            Else
                dr("ActivityBillable") = 0
            End If

            If chkinactive.Checked Then
                dr("IsInactive") = -1
            Else
                dr("IsInactive") = 0
            End If
            dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now())

            dtAC.Rows.Add(dr)
            adpAdapter.Update(dtAC)

            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), sUID, "Activity", CStr(Session("gs_DataProvider")), "")
            'Update Employee Control table
            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                fp_UpdateEmployeeControlTable(sUID, "Activity")
            End If

            'FINALLY ExecuteQuery -  Refresh the GRID.
            BindGrid("ORDER BY ActivityID;")
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Activity", "New", txtactcode.Text)
            cmdSave.Enabled = False
            lnkSave.Enabled = False
            txtactcode.Enabled = False
            txtactsub.Enabled = False
            fp_NewActivity()

            txtBufferState.Value = "0"

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Error! Ocurred while saving data.'); </script>")
        End Try

    End Sub

    'This routine handles the update operations.
    'parameters: empty
    'Return Value:	empty
    Private Sub fp_UpdateRecord()
        Dim strSQL As New System.Text.StringBuilder
        Dim Command As OleDbCommand
        Dim sUID As String
        Try
            sUID = gridActivity.SelectedItem.Cells(1).Text.Trim.ToUpper
            If Not ff_GeneralRequiredFieldsExists() Then Exit Sub

            Dim AllOtherFields(2) As TextBox
            'Assigning values 
            AllOtherFields(0) = TxtOther1
            AllOtherFields(1) = TxtOther2
            AllOtherFields(2) = TxtOther3

            Dim AllOtherFieldsType(2) As String
            AllOtherFieldsType(0) = Session("Other1TypeActivityCds").ToString
            AllOtherFieldsType(1) = Session("Other2TypeActivityCds").ToString
            AllOtherFieldsType(2) = Session("Other3TypeActivityCds").ToString
            'Validate Others based on their Types
            If Not fp_ValidateActivityOtherFields(AllOtherFields, AllOtherFieldsType) Then Exit Sub

            '--- generate sql statement
            strSQL.Append("UPDATE Activity SET ")

            strSQL.Append("ActivityDescription='" & txtactdesc.Text.Trim.Replace("'", "''") & "',")

            strSQL.Append("Tax1_Rate=" & ff_ToSqlNumber(txtactrat1.Text.Trim) & ",")
            strSQL.Append("Tax2_Rate=" & ff_ToSqlNumber(txtactrat2.Text.Trim) & ",")
            strSQL.Append("Tax3_Rate=" & ff_ToSqlNumber(txtactrate3.Text.Trim) & ",")
            strSQL.Append("AC_MinHours=" & ff_ToSqlNumber(txtminhrs.Text.Trim) & ",")
            strSQL.Append("AC_CostRate=" & ff_ToSqlNumber(txtactcostrate.Text.Trim) & ",")
            strSQL.Append("AC_BillRate=" & ff_ToSqlNumber(txtactbillrate.Text.Trim) & ",")
            strSQL.Append("OTBR=" & ff_ToSqlNumber(txtactotbillrate.Text.Trim) & ",")
            strSQL.Append("IncomeAccountID=" & "'" & DDIncAccntID.SelectedValue.Replace("'", "''") & "',")
            strSQL.Append("ExpenseAccountID=" & "'" & DDExpnseAccntID.SelectedValue.Replace("'", "''") & "',")

            strSQL.Append("Other1='" & TxtOther1.Text.Replace("'", "") & "',")
            strSQL.Append("Other2='" & TxtOther2.Text.Replace("'", "") & "',")
            strSQL.Append("Other3='" & TxtOther3.Text.Replace("'", "") & "',")


            If chkBillable.Checked Then
                strSQL.Append("ActivityBillable=-1,")
            Else
                strSQL.Append("ActivityBillable=0,")
            End If
            If chkinactive.Checked Then
                strSQL.Append("IsInactive=-1,")
            Else
                strSQL.Append("IsInactive=0,")
            End If

            strSQL.Append("AC_Memo='" & gf_CleanString(txtactmemo.Text.Trim) & "',")
            strSQL.Append("LastUpdated='" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "'")
            strSQL.Append(" WHERE ActivityID='" & sUID.Replace("'", "''") & "';")

            '--- execute query
            Command = New OleDbCommand(strSQL.ToString, CType(Session("cnGlobal"), OleDbConnection))
            Command.ExecuteNonQuery()

            BindGrid("ORDER BY ActivityID;")
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Activity", "Modify", txtactcode.Text)
            txtBufferState.Value = "0"
        Catch
            'Do not write a message to Event log File.
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Error! Ocurred while updating data.'); </script>")
        Finally
            'Do not close the connection as it is opened when Application session starts 
            'and globally used for Audit trail purposes 
        End Try

    End Sub
    'Converts the entered number to US format and returns it as a numeric SQL literal.
    Private Function ff_ToSqlNumber(ByVal pValue As String) As String
        Return Double.Parse(CStr(gf_ConvertNumToUSDecimal(pValue)), NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.InvariantCulture).ToString("R", CultureInfo.InvariantCulture)
    End Function
    'This routine calls the fp_updateRecord() During update operation.
    'parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as system.web.ui.imageclickeventargs-contains the event arguements.
    'Return value:	empty
    Private Sub cmdUpdate_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdUpdate.Click
        fp_UpdateRecord()
    End Sub
    Private Sub cmdDelete_Click()
        '--- Call the delete function
        fp_DelRecord()
    End Sub
    'This routine handles the deletion of activity code records while a delete command button is clicked.
    'parameters:	empty
    'Return Value: empty
    Private Sub fp_DelRecord()
        Dim strSQL As String = String.Empty
        Dim iD As Short = 0
        If Session("giAC_AllowDelete") = False Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('You do not have permission to delete records.'); </script>")
            Exit Sub
        End If
        If gridActivity.SelectedIndex < 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Select a record to delete.'); </script>")
            Exit Sub
        End If
        If ff_CheckforStandardCodes(gridActivity.SelectedItem.Cells(1).Text.Trim, "Delete") Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('This Activity is a standard Web Suite Activity and can not be deleted.'); </script>")
            Exit Sub
        End If
        Try
            'When Yes is clicked.

            iD = gf_DeleteRecord(gridActivity.SelectedItem.Cells(1).Text.Trim, "ActivityID", "Activity", CStr(Session("gs_DataProvider")), CType(Session("cnGlobal"), OleDbConnection))
            If iD = 0 Then
            End If

            WriteToEventLogFile(Session("gs_UserID").ToString(), "Activity", "Delete", txtactcode.Text)
            fp_Cancel()

        Catch objExcept As Exception
            'Do not write a message to Event log File or display a message to the user.
        End Try
    End Sub
    'This routine checks weather the activity id is standard or not.
    'parameters: 	1. ID as string-contains SelectedItem.Cells(1).Text.Trim.
    '			2. action as string-contains the kind of operation Delete/Update to perform.
    'Return Value:	boolean
    Private Function ff_CheckforStandardCodes(ByVal ID As String, ByVal action As String) As Boolean
        Session("gs_DefaultGENVAC") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
        Session("gs_DefaultGENSICK") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
        Session("gs_DefaultGENHOL") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
        Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")
        Select Case ID.ToUpper
            Case CStr(Session("gs_DefaultGENCOMP")).ToUpper _
            , CStr(Session("gs_DefaultGENHOL")).ToUpper _
            , CStr(Session("gs_DefaultGENSICK")).ToUpper _
            , CStr(Session("gs_DefaultGENVAC")).ToUpper

                Select Case action
                    Case "Delete"
                        ff_CheckforStandardCodes = True
                    Case "Update"
                        'This Check causes problems where Secondary code is modified to blank
                        If (txtactcode.Text.Trim.ToUpper & ":" & txtactsub.Text.Trim.ToUpper <> ID) Or chkBillable.Checked = True Then
                            ff_CheckforStandardCodes = True
                        Else
                            ff_CheckforStandardCodes = False
                        End If
                End Select
            Case Else
                ff_CheckforStandardCodes = False
        End Select
    End Function
    'This routine gets the web suite standard activity codes.
    'parameters: empty
    'Return Value:	String
    Private Function ff_getStandardActivityCodes() As String
        Dim oActCodesReader As OleDbDataReader = Nothing
        Dim objActCodesCommand As OleDbCommand = Nothing
        Dim strSQLString As String = String.Empty
        Dim strCodes As String = String.Empty

        Try
            strSQLString = "Select ParamName,ParamValue from BQSTable where ParamName='ACTIVITY_COMP' or ParamName='ACTIVITY_HOL' or ParamName='ACTIVITY_SICK' or ParamName='ACTIVITY_VAC'"
            objActCodesCommand = New OleDbCommand(strSQLString, CType(Session("cnGlobal"), OleDbConnection))
            oActCodesReader = objActCodesCommand.ExecuteReader
            While oActCodesReader.Read()
                strCodes = strCodes & "," & oActCodesReader.Item("ParamValue")
            End While
            Return strCodes
        Catch objExcep As Exception

        Finally
            objActCodesCommand.Dispose()
            oActCodesReader.Close()
        End Try
        Return Nothing
    End Function
    'This routine approits a cancel button click operation.
    'parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as system.web.ui.imageclickeventargs-contains the event arguements.
    'Return value:	empty
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click
        BindGrid("ORDER BY ActivityID;")
        cmdNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

        HideControls("Hide Edit Panel")
    End Sub
    'This routine approits a print button click operation.
    'Parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as System.Web.UI.ImageClickEventArgs-contains the event arguements.
    'Return Value: empty
    Private Sub cmdPrint_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        gp_OpenReport("Activity Codes Master File", Session, Page, True, False)
    End Sub
    'This routine approits a click event on print diaglog operation.
    'Parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as system.eventargs-contains the event arguements.
    'Return Value: empty
    Private Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Activity Codes Master File", Session, Page, True, False)
    End Sub
    'This routine sorts the datagrid data.
    'Parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as system.web.ui.webcontrols.datagridsortcommandeventargs-contains the event arguements.
    'Return Value:	empty
    Private Sub gridActivity_SortCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridSortCommandEventArgs) Handles gridActivity.SortCommand
        Dim dstemp As New Data.DataTable
        Dim strSortExpression As String
        Try
            'Check whether the last sort field and the present sort fields are same, 
            'if the person is doing multiple sorts on the same keie the sort order has to
            'be altered from ASC to Desc or vice versa

            If Session("fs_LastSortField_AC") = e.SortExpression.ToString Then
                'if the last order is ASC then change it to desc
                If Session("fs_LastSortOrder_AC") = "ASC" Then
                    strSortExpression = e.SortExpression.ToString + " DESC"
                    Session("fs_LastSortOrder_AC") = "DESC"
                Else
                    strSortExpression = e.SortExpression.ToString + " ASC"
                    Session("fs_LastSortOrder_AC") = "ASC"
                End If

            Else
                strSortExpression = e.SortExpression.ToString + " ASC"
                Session("fs_LastSortOrder_AC") = "ASC"


            End If
            'This is set to retain the sort field name during postback operations which is typical of a 
            'datagrid
            Session("SortField_AC") = e.SortExpression.ToString
            fp_ChangeButtonCaption(Session("SortField_AC"))

            Session("fs_OrderBy_AC") = "ORDER BY " & strSortExpression

            '----- Query is sorted by using this sorting string.
            Session("fs_sSQL_AC") = "SELECT * FROM Activity "
            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                Session("fs_sSQL_AC") += "INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                Session("fs_sSQL_AC") += "ON Activity.ActivityID = EC.ControlID "
            End If
            If Session("ActivityStatus") = 0 Then
                Session("fs_sSQL_AC") += " WHERE IsInActive=" & Session("ActivityStatus") & " "
            End If
            Session("fs_sSQL_AC") += Session("fs_OrderBy_AC") & ";"
            dstemp = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), Session("fs_sSQL_AC"), CShort(gridActivity.CurrentPageIndex), CShort(ddRows.SelectedValue), CInt(Session("MaximumRecords")), False)
            gridActivity.DataSource = dstemp
            gridActivity.DataBind()
            Session("fs_LastSortField_AC") = e.SortExpression.ToString
            gridActivity.SelectedIndex = 0
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "GRIDSORTFIELD_ACTIVITY", strSortExpression, True, CStr(Session("gs_UserID").ToUpper))
            SetGridEditMode()
        Catch
        End Try

    End Sub
    Private Sub fp_ChangeButtonCaption(ByVal setText As String)
        Select Case setText
            Case "IsProduct"
                txtFind.Text = "Search Product ..."
            Case "ActivitySub"
                txtFind.Text = "Search Sub ..."
            Case "ActivityCode"
                txtFind.Text = "Search Code ..."
            Case "ActivityDescription"
                txtFind.Text = "Search Description ..."
            Case "AC_CostRate"
                txtFind.Text = "Search Cost Rate ..."
            Case "AC_BillRate"
                txtFind.Text = "Search Bill Rate ..."
            Case "OTBR"
                txtFind.Text = "Search OT Bill Rate ..."
            Case "ActivityBillable"
                txtFind.Text = "Search Billable ..."
            Case "AC_MinHours"
                txtFind.Text = "Search Min Hrs ..."
            Case "Tax1_Rate"
                txtFind.Text = "Search Tax1_Rate ..."
            Case "Tax2_Rate"
                txtFind.Text = "Search Tax2_Rate ..."
            Case "Tax3_Rate"
                txtFind.Text = "Search Tax3_Rate ..."
            Case "IsInActive"
                txtFind.Text = "Search InActive ..."
            Case "IncomeAccountID"
                txtFind.Text = "Search Income AccID ..."
            Case "ExpenseAccountID"
                txtFind.Text = "Search Expense AccID ..."
            Case Else
                txtFind.Text = "Search Code ..."

        End Select

    End Sub
    'This routine handles the search operation.
    'Parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as system.eventargs-contains the event arguements.
    'Return Value:	empty
    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Dim Command As OleDbCommand = Nothing
        Try
            Dim dsFind As New Data.DataTable
            Dim strWhereCriteria As String = String.Empty
            Dim strFromSQL As String = String.Empty
            Dim strTempFindText As String = String.Empty
            'Check For the Sort Field value...if it is blank then setting it to default field 
            If Session("SortField_AC") = "" Then Session("SortField_AC") = "ActivityID"
            If Session("SortField_AC") = "ActivityBillable" Or Session("SortField_AC") = "IsInActive" Then
                ' -1 is True and 0 is False
                If InStr(txtFind.Text.ToLower.Trim, "y") Then
                    strTempFindText = txtFind.Text
                    txtFind.Text = "-1"
                End If
                If InStr(txtFind.Text.ToLower.Trim, "n") Then
                    strTempFindText = txtFind.Text
                    txtFind.Text = "0"
                End If
            End If
            If txtFind.Text <> "" Then
                'this is for formatting the search criteria by appending % to find text.
                strWhereCriteria = " WHERE (" & CStr(Session("SortField_AC")) & " Like '%" & txtFind.Text.Replace("'", "''") & "%') "
            Else
                'Text box was left empty..the entire data is sorted based on AccID
                BindGrid("ORDER BY ActivityID;")
                strWhereCriteria = " WHERE 1=1 "

            End If

            '--- Buld strSQL statement
            Dim strNoOfRecordsSQL As String
            strNoOfRecordsSQL = "SELECT COUNT(*) FROM Activity "

            If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                strNoOfRecordsSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                strNoOfRecordsSQL += " ON Activity.ActivityID = EC.ControlID "
            End If
            If chk_Status.Checked = True Then
                Command = New OleDbCommand(strNoOfRecordsSQL & strWhereCriteria & " and IsInActive=0", CType(Session("cnGlobal"), OleDbConnection))
            Else
                Command = New OleDbCommand(strNoOfRecordsSQL & strWhereCriteria, CType(Session("cnGlobal"), OleDbConnection))
            End If


            Dim iRes As Integer
            If Not IsDBNull(Command.ExecuteScalar) Then
                iRes = CInt(Command.ExecuteScalar)
                If iRes = 0 Then
                    Command.Dispose()
                    gridActivity.VirtualItemCount = iRes
                    If strTempFindText <> "" Then
                        txtFind.Text = strTempFindText
                    End If
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data. Please enter correct search value. To display data without any search criterion,\n leave the search box blank and click on Find.'); </script>")
                    Exit Sub
                Else
                    gridActivity.VirtualItemCount = iRes
                    strFromSQL = "SELECT * FROM Activity "
                    If Session("giAC_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        strFromSQL += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 2 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
                        strFromSQL += " ON Activity.ActivityID = EC.ControlID "
                    End If
                    If chk_Status.Checked = True Then
                        strFromSQL += strWhereCriteria & " and IsInActive<>-1 " & Session("fs_OrderBy_AC") & ";"
                    Else
                        strFromSQL += strWhereCriteria & Session("fs_OrderBy_AC") & ";"
                    End If

                    gridActivity.CurrentPageIndex = 0

                    dsFind = ff_findRows(CType(Session("cnGlobal"), OleDbConnection), strFromSQL)

                    gridActivity.DataSource = dsFind
                    gridActivity.DataBind()
                    'Code added to check if user searches for records whose isinactive value=-1 then checkbox has to be unchecked since records
                    'with isinactive=-1 are not shown on the grid.
                    If Session("SortField_AC") = "IsInActive" Then
                        Session("ActivityStatus") = -1 'value=-1 tells that both "Inactive" and "Active" Activity Codes are displayed in the grid.
                        chk_Status.Checked = False
                    End If

                    If strTempFindText <> "" Then
                        txtFind.Text = strTempFindText
                    End If
                End If
            Else
                'SearchString did not return any Records.... hence set the gridActivity.virtual count = 1
                If strTempFindText <> "" Then
                    txtFind.Text = strTempFindText
                End If
                iRes = 1
                gridActivity.VirtualItemCount = iRes
                Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Your search did not return any data.Please enter correct search value. \n To display data without any search criterion, leave the search box blank and click on Find.'); </script>")
            End If
            gridActivity.SelectedIndex = 0
            '-- Set Datagrid in edit mode and set controls
            SetGridEditMode()
        Catch
        Finally
            Command.Dispose()
            Command = Nothing

            gridActivity.SelectedIndex = 0
            '-- Set Datagrid in edit mode and set controls
            SetGridEditMode()

        End Try
    End Sub
    Function ff_findRows(ByRef pcnGlobal As OleDbConnection, ByVal SQL As String) As Data.DataTable
        Dim dstemp As New DataTable
        Dim daFind As New OleDbDataAdapter(SQL, pcnGlobal)

        daFind.Fill(dstemp)
        Return dstemp
    End Function
    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click
        ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_saveRecord()
    End Sub

    Private Sub lnkUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkUpdate.Click
        fp_UpdateRecord()
    End Sub

    Private Sub lnkCancel_Click()
        BindGrid("ORDER BY ActivityID;")
        fp_NewActivity()
        cmdNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False
    End Sub
    Private Sub fp_Cancel()
        Try
            'if delete operation
            'it records id last record or page having only 1 record ,it should redirect to previous page instead of next page 

            If gridActivity.Items.Count = 1 Then
                gridActivity.CurrentPageIndex = 0
            End If

            BindGrid(CStr(Session("fs_OrderBy_AC")), 0)

            gridActivity.SelectedIndex = 0
            SetGridEditMode()
        Catch

        End Try
    End Sub

    Private Sub lnkDelete_Click()
        '--- Call the delete function
        fp_DelRecord()

    End Sub

    Protected Sub chk_Status_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Status.CheckedChanged
        If chk_Status.Checked = True Then
            Session("ActivityStatus") = 0
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_ACTIVITY", "1", True, CStr(UCase(Session("gs_UserID"))))           'Show Bug, Project, Activity or Product which IsInActive <>-1
        Else
            Session("ActivityStatus") = -1
            gf_WriteSettings(CType(Session("cnGlobal"), OleDbConnection), "SHOW_ACTIVE_ACTIVITY", "0", True, CStr(UCase(Session("gs_UserID"))))          'Show All Bug, Project, Activity or Products
        End If
        BindGrid("ORDER BY ActivityID;")
    End Sub
    Public Sub fp_UpdateEmployeeControlTable(ByVal pID As String, ByVal pTable As String, Optional ByVal pType As String = "", Optional ByVal DoAll As Boolean = False)
        If pID.Trim = "" And Not DoAll Then
            Exit Sub
        End If
        If pTable.Trim = "" Then
            Exit Sub
        End If

        Try
            Select Case pType
                Case "DELETE"


                Case Else

                    Select Case pTable
                        Case "Activity"
                            Dim strCheckSQL As String = "SELECT COUNT(*) FROM EmployeeControl WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND ControlType =2 AND ControlID='" & pID.Replace("'", "''") & "';"
                            Dim RetVal As String = gf_ExecuteQueryScalar(strCheckSQL, CType(Session("cnGlobal"), OleDbConnection))
                            If RetVal = "0" Or RetVal = "" Then
                                'INSERT SQL STATEMENT
                                strCheckSQL = "INSERT INTO EmployeeControl(EmployeeControlID, EmployeeID, ControlType, ControlID, LastUpdated)"
                                Select Case UCase(Session("gs_DataProvider"))
                                    Case "SQL"
                                        strCheckSQL = strCheckSQL & " VALUES ('{" & System.Guid.NewGuid.ToString() & "}','" & Replace(CStr(Session("gs_UserID")), "'", "''") & "',2,'" & pID.Replace("'", "''") & "','" & System.DateTime.UtcNow & "');"
                                    Case Else
                                        strCheckSQL = strCheckSQL & " VALUES ({guid {" & System.Guid.NewGuid.ToString() & "}},'" & Replace(CStr(Session("gs_UserID")), "'", "''") & "',2,'" & pID.Replace("'", "''") & "',#" & MakeUSDATE(System.DateTime.UtcNow, False) & "#);"
                                End Select
                                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strCheckSQL)
                            End If
                    End Select
            End Select
        Catch ex As Exception

        End Try
    End Sub
    Private Function fp_ValidateActivityOtherFields(ByVal txtOther() As TextBox, ByVal othertype() As String) As Boolean
        Dim jLoop As Int16
        Dim keyField As String
        Try
            For jLoop = 0 To txtOther.Length - 1 Step 1
                If txtOther(jLoop).Text <> "" Then
                    keyField = othertype(jLoop).ToUpper
                    Select Case keyField
                        Case "NUMERIC"
                            If Not IsNumeric(txtOther(jLoop).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                txtOther(jLoop).Text = ""
                                txtOther(jLoop).Focus()
                                Return False 'Break Here 
                            End If
                        Case "DATE"
                            If Not IsDate(txtOther(jLoop).Text.Trim) Then
                                Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                txtOther(jLoop).Text = ""
                                txtOther(jLoop).Focus()
                                Return False 'Break Here 
                            End If
                        Case "CURRENCY"
                            Try
                                txtOther(jLoop).Text = Convert.ToString(Double.Parse(txtOther(jLoop).Text.Trim, System.Globalization.NumberStyles.Currency))
                                txtOther(jLoop).Text = Format(txtOther(jLoop).Text.Trim, "Currency")
                            Catch ex As Exception
                                Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                txtOther(jLoop).Text = ""
                                txtOther(jLoop).Focus()
                                Return False 'Break Here 
                            End Try
                    End Select
                End If
            Next
            Return True
        Catch ex As Exception
            Throw (ex)
        End Try
    End Function

    Public Sub HideControls(Optional ByVal pMode As String = "Hide Grid")
        Select Case pMode.Trim.ToUpper
            Case "Hide Edit Panel".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "none")
                pnlEditPanel.Style.Add("top", "55px")
                pnlTB.Style.Add("display", "none")
                pnlactionstrip.Style.Add("display", "block")
                gridActivity.Style.Add("display", "block")
                txtBufferState.Value = "0"
            Case "Hide Grid".Trim.ToUpper
                pnlEditPanel.Style.Add("display", "block")
                pnlEditPanel.Style.Add("top", "55px")
                pnlTB.Style.Add("display", "block")
                'Show the LinkFile for edit mode only
                If ViewState("Ac_mode") = "Edit" Then
                    cmdLinkFile.Visible = True
                    lnkAttachFiles.Visible = True

                Else
                    cmdLinkFile.Visible = False
                    lnkAttachFiles.Visible = False
                End If
                pnlactionstrip.Style.Add("display", "none")
                gridActivity.Style.Add("display", "none")
        End Select

    End Sub
    Protected Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdAddNew.Click
        ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")

    End Sub
    Protected Sub cmdAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAddNew.Click
        ViewState("Ac_mode") = "New"
        fp_NewActivity()
        HideControls("Hide Grid")
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        cmdSave.Visible = cmdSave.Enabled
        lnkSave.Visible = cmdSave.Enabled
        cmdUpdate.Visible = cmdUpdate.Enabled
        lnkUpdate.Visible = cmdUpdate.Enabled
        If cmdSave.Enabled = False And cmdUpdate.Enabled = False Then
            cmdSave.Visible = True
            lnkSave.Visible = True

        End If
    End Sub

    Protected Sub cmdPrintEditPanel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrintEditPanel.Click
        gp_OpenReport("Activity Codes Master File", Session, Page, True, False)
    End Sub

    Protected Sub lnkPrintEditPanel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrintEditPanel.Click
        gp_OpenReport("Activity Codes Master File", Session, Page, True, False)
    End Sub

    Protected Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        BindGrid("ORDER BY ActivityID;")
        cmdNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        lnkNew.Enabled = CBool(Session("giAC_AllowAddNew"))
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

        HideControls("Hide Edit Panel")
    End Sub
    Private Sub fp_AttachFiles()
        If Me.gridActivity.SelectedIndex <> -1 Then
            Dim Path As String

            Dim varID As String = gridActivity.SelectedItem.Cells(1).Text

            Path = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & varID

            Path = Path & "&Type=" & FileAttachmentEntryType.Activity & "'"

            If varID <> "" Then

                ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "MyWin", Path & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
            End If

        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(ActivityCodes), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Please select an entry prior to linking file.'); </script>")

        End If
    End Sub

    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdLinkFile.Click
        fp_AttachFiles()
    End Sub

    Protected Sub lnkAttachFiles_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkAttachFiles.Click
        fp_AttachFiles()
    End Sub

    Protected Sub cmdPnlOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPnlOk.Click

        fp_DelRecord()

        '--- Hide the panel
        PanelAlert.Visible = False
        pnlactionstrip.Enabled = True
        gridActivity.Enabled = True
        gridActivity.SelectedIndex = -1

    End Sub

    Protected Sub cmdPnlCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdPnlCancel.Click
        PanelAlert.Visible = False
        pnlactionstrip.Enabled = True
        gridActivity.Enabled = True

    End Sub
    'This event handles the even tin which data grid rows is changed to some other number in drop down list.
    'Parameters: 	1. sender as object-contains the object that has called this event.
    '			2. e as system.eventargs-contains the event arguements.
    'Return Value:	empty
    Protected Sub ddRows_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddRows.SelectedIndexChanged
        gridActivity.CurrentPageIndex = 0
        gridActivity.PageSize = CInt(ddRows.SelectedValue)

        '---Bind he grid as no. of rows are changed -
        BindGrid("ORDER BY ActivityID;")
    End Sub

    ' This event Handles Event for the Next link
    Protected Sub lnkNext_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkNext.Click
        fp_MoveNext()
    End Sub

    ' This event Handles Event for the Next Image
    Protected Sub cmdNext_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNext.Click
        fp_MoveNext()
    End Sub

    ' This event Handles Event for the Previous Link
    Protected Sub lnkPrevious_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkPrevious.Click
        fp_MovePrevious()
    End Sub

    ' This event Handles Event for the Previous Image
    Protected Sub cmdPrevious_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrevious.Click
        fp_MovePrevious()
    End Sub

    ' This subroutine Will retrieve the information needed to move to the next
    '   object(in normal mode) or next property with the same Entity ID &
    '   Description ID( in sub mode)
    Private Sub fp_MoveNext()
        cmdPrevious.Enabled = True
        lnkPrevious.Enabled = True

        Dim intRecCnt As Integer = gridActivity.Items.Count

        If intRecCnt > 0 And gridActivity.SelectedIndex < (intRecCnt - 1) Then
            gridActivity.SelectedIndex = gridActivity.SelectedIndex + 1
            fp_UpdateSessionVars()
            fp_fillControls()
            SetGridEditMode()


        Else
            '--- Disable Next
            cmdNext.Enabled = False
            lnkNext.Enabled = False
        End If

    End Sub

    ' This subroutine will retrieve the information needed to move to the previous
    '   object(in normal mode) or previous property with the same Entity ID and
    '   Description ID. (In sub mode)
    Private Sub fp_MovePrevious()
        cmdNext.Enabled = True
        lnkNext.Enabled = True

        '=== BACKWARD ===========================================================

        Dim intRecCnt As Integer = gridActivity.Items.Count

        If (intRecCnt > 0) And (gridActivity.SelectedIndex > 0) Then
            gridActivity.SelectedIndex = gridActivity.SelectedIndex - 1
            fp_UpdateSessionVars()
            fp_fillControls()
            SetGridEditMode()

        Else
            '--- Disable Previous
            cmdPrevious.Enabled = False
            lnkPrevious.Enabled = False

        End If

    End Sub

End Class
End Namespace
