#Region "Imports"
Imports System
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports System.IO.File
Imports System.Web.Mail
Imports System.Drawing.Color
Imports System.Web.UI.WebControls.DataGrid
Imports System.Web.UI.WebControls.DataGridItem
Imports System.Web.UI.WebControls.TextBox
Imports System.Web.UI.WebControls.ImageButton
Imports Jayrock.Json
Imports Jayrock.Json.Conversion
#End Region
#Region " Class Budget "
Namespace RenneLin
Partial Public Class Budget
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Private Procedure - Page Permissions "
    ''' <summary>
    ''' Every permission starts as allowed and is only narrowed when Session("gb_SecurityOn") is
    ''' True. With security off, all buttons below are enabled.
    ''' </summary>
    Private Sub fp_BudgetSecurity(ByVal UID As String)

        Dim liSecurityValue As String
        Dim lintCounter As Short
        Dim lintcnt As Short
        ' Ten slots, indexes 0-9, one per pipe-separated setting. Slots 0-8 are read below.
        Dim larrChkBoxValues(9) As Byte

        'These will set all page level permissions to allowed
        'All Button Object Permissions are set to disable in the Page Disabled section below.
        Session("AllowToUse_Budget") = True 'Stops complete page processing
        Session("AllowUpdate_Budget") = True 'Stops updating existing records
        Session("AllowDelete_Budget") = True 'stops deleting of records
        Session("AllowAddNew_Budget") = True 'Stops adding new records
        Session("DeleteRow_Budget") = True 'Stops row deletion
        Session("AllowReadUpdateDelete_Budget") = True 'Used for Read/Write Delete rights
        'security that doesn't exist for a page yet
        Session("AllowPrint_Budget") = True 'Stops report printing
        Session("AllowUpdateApproved_Budget") = True 'Stops Updating an approved record
        Session("giBudget_SkipEmployeeControl") = True '  This flag lets the Employee DD to be disabled if user does not have the rights to SELECT employee if too much stuff.

        'Loop through all the slots in array and set the value to TRUE
        For lintCounter = 0 To 9
            ' The string "1" converts to the Byte 1, which means allowed. A slot with no value in
            ' the security string stays allowed.
            larrChkBoxValues(lintCounter) = "1"
        Next

        'Get the control security sting from the Users file of the current user Field UserControlSecurity
        If Session("gb_SecurityOn") = True Then

            'Set the string listing all the controls to enable or disable for this user
            liSecurityValue = ControlHoursChecker.gf_GetSecuritySettings(5, UID, Session("cnGlobal"), True)

            'Following loop replaces || (no security defined for the control with |1|
            'which means allow full access
            'Double replace used because after first one has been replaced consecutive ||
            'only overlap by one character so second || wont get changed
            liSecurityValue = liSecurityValue.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            'If left of string is a | then remove it
            If Left(liSecurityValue, 1) = "|" Then
                ' Drops the first and the last character, which expects a trailing pipe as well:
                ' "|1|0|1|" (length 7) becomes Mid(..., 2, 5) = "1|0|1".
                liSecurityValue = Mid(liSecurityValue, 2, liSecurityValue.Length - 2)
            End If

            ' Step 2 reads only the characters between pipes, so each setting must be one
            ' character. lintcnt starts at 0 and gives the slot for each one.
            For lintCounter = 0 To Len(Trim(liSecurityValue)) - 1 Step 2
                Try
                    ' Sets the slot to allowed first. If the character below cannot convert to a
                    ' Byte, the exception is swallowed and the slot stays allowed. Values past
                    ' slot 9 throw here and are ignored.
                    larrChkBoxValues(lintcnt) = "1"
                Catch frmException As Exception
                End Try

                'Set the bit based on that slot in the array based on the current string section |1|1|0|1|
                Try
                    ' The one-character string converts implicitly to a Byte, so "0" denies the
                    ' slot and "1" allows it.
                    larrChkBoxValues(lintcnt) = liSecurityValue.Substring(lintCounter, 1)
                Catch frmException As Exception
                End Try
                lintcnt += 1
            Next

            'This section looks at the string of bits in the array and sets the page disable value
            'to false based on the bit set.
            If larrChkBoxValues(0) = 0 Then Session("AllowToUse_Budget") = False
            ' Response.End ends the request here. A user without slot 0 never reaches the button
            ' settings below or the rest of the page.
            If Session("AllowToUse_Budget") = False Then
                'Disable all Page Events by response.write statement
                MaintainScrollPositionOnPostBack = False
                Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
                Response.End()
            End If

            ' Slot order in the security string: 1 update, 2 delete budget, 3 add new, 4 delete
            ' row, 5 read/update/delete, 6 print, 7 update approved, 8 employee control.
            If larrChkBoxValues(1) = 0 Then Session("AllowUpdate_Budget") = False
            If larrChkBoxValues(2) = 0 Then Session("AllowDelete_Budget") = False
            If larrChkBoxValues(3) = 0 Then Session("AllowAddNew_Budget") = False
            If larrChkBoxValues(4) = 0 Then Session("DeleteRow_Budget") = False
            If larrChkBoxValues(5) = 0 Then Session("AllowReadUpdateDelete_Budget") = False
            If larrChkBoxValues(6) = 0 Then Session("AllowPrint_Budget") = False
            If larrChkBoxValues(7) = 0 Then Session("AllowUpdateApproved_Budget") = False
            ' With fewer than 5 paid users, slot 8 is ignored and the employee control is always
            ' skipped. Otherwise CBool turns a slot value of 0 into False.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giBudget_SkipEmployeeControl") = True
            Else
                Session("giBudget_SkipEmployeeControl") = CBool(larrChkBoxValues(8))
            End If
        End If

        'This section looks at the page level security and disables the object permission
        cmdUpdate.Enabled = Session("AllowUpdate_Budget")
        ' Each image button and its link share one flag. Save and both add-new buttons follow the
        ' update flag, not the add-new flag. Row delete and budget delete use separate flags.
        lnkUpdate.Enabled = Session("AllowUpdate_Budget")
        cmdDeleteBudget.Enabled = Session("AllowDelete_Budget")
        lnkDeleteBudget.Enabled = Session("AllowDelete_Budget")
        cmdNew.Enabled = Session("AllowAddNew_Budget")
        lnkNew.Enabled = Session("AllowAddNew_Budget")
        cmdSave.Enabled = Session("AllowUpdate_Budget")
        lnkSave.Enabled = Session("AllowUpdate_Budget")
        imgaddAct.Enabled = Session("AllowUpdate_Budget")
        lnkAddNewAct.Enabled = Session("AllowUpdate_Budget")
        imgaddExp.Enabled = Session("AllowUpdate_Budget")
        lnkAddNewExp.Enabled = Session("AllowUpdate_Budget")
        cmdDelete.Enabled = Session("DeleteRow_Budget")
        lnkDelete.Enabled = Session("DeleteRow_Budget")
        cmdPrint.Enabled = Session("AllowPrint_Budget")
        lnkPrint.Enabled = Session("AllowPrint_Budget")
        cmdPrintPnlEdit.Enabled = Session("AllowPrint_Budget")
        lnkPrintPnlEdit.Enabled = Session("AllowPrint_Budget")
    End Sub

#End Region ' Private Procedure - Page Permissions

#Region "Custom label "
    Private Sub fp_BudgetCustomLabel()
        ' & "" turns a missing session value into "", so each block runs only when a label is set.
        ' Otherwise the designer's captions stay.
        If Session("Budget_CustomLabel") & "" <> "" Then
            lblBudgetID.Text = Session("Budget_CustomLabel") & " ID:" 'Budget ID:
            cmdNew.ToolTip = "Create new " & Session("Budget_CustomLabel")
            lnkNew.ToolTip = "Create new " & Session("Budget_CustomLabel")
            cmdDelete.ToolTip = "Delete selected " & Session("Budget_CustomLabel") & " item"
            lnkDelete.ToolTip = "Delete selected " & Session("Budget_CustomLabel") & " item"
            cmdDeleteBudget.ToolTip = "Delete " & Session("Budget_CustomLabel")
            lnkDeleteBudget.ToolTip = "Delete " & Session("Budget_CustomLabel")
            cmdUpdate.ToolTip = "Update " & Session("Budget_CustomLabel")
            lnkUpdate.ToolTip = "Update " & Session("Budget_CustomLabel")
            cmdEstimate.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to estimate"
            lnkCreateEst.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to estimate"
            If Session("Estimate_CustomLabel") & "" <> "" Then
                ' Must run after the default tooltip above so that the custom estimate name
                ' replaces it.
                cmdEstimate.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to " & Session("Estimate_CustomLabel")
                lnkCreateEst.ToolTip = "Convert current " & Session("Budget_CustomLabel") & " to " & Session("Estimate_CustomLabel")
            End If
            cmdPrint.ToolTip = "Print " & Session("Budget_CustomLabel") & " reports"
            lnkPrint.ToolTip = "Print " & Session("Budget_CustomLabel") & " reports"
            cmdAssign.ToolTip = "Assign " & Session("Budget_CustomLabel") & ""
            lnkAssign.ToolTip = "Assign " & Session("Budget_CustomLabel") & ""
        End If


        If Session("Estimate_CustomLabel") & "" <> "" Then
            ' Keeps only the first 10 characters of the label. "Quotation Drafts" shows as "Show
            ' Quotation ...".
            lnkbtnshowEst.Text = "Show " & Left(Session("Estimate_CustomLabel"), 10) & "..."
        End If

        If Session("Budget_CustomLabel") & "" <> "" Then
            ' Left cuts the whole text to 10 characters, so at most 6 characters of the label
            ' remain. "Del Budget" fits exactly, while "Del Proposal" becomes "Del Propos".
            lnkDeleteBudget.Text = Left("Del " & Session("Budget_CustomLabel"), 10)
        End If

        If Session("Budget_CustomLabel") & "" <> "" Then
            ' Same 10-character limit as the delete link. "New " leaves room for 6 characters of
            ' the label.
            lnkNew.Text = Left("New " & Session("Budget_CustomLabel"), 10)
        End If

        If Session("gs_Employee_CusLabels_0") & "" <> "" Then
            Label13.Text = Session("gs_Employee_CusLabels_0") & ":"
            Label14.Text = Session("gs_Employee_CusLabels_0") & " Group:"
            ' Column indexes 2-5 depend on the column order of the grids. Reordering those columns
            ' would put these headers on the wrong columns.
            GridExpense.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") 'Employee

            GridExpense.Columns(3).HeaderText = Session("gs_Employee_CusLabels_0") & " Group"   'Employee Group
            gridService.Columns(2).HeaderText = Session("gs_Employee_CusLabels_0") 'Employee
            gridService.Columns(3).HeaderText = Session("gs_Employee_CusLabels_0") & " Group"   'Employee Group
        End If
        ''''' Activity customlabels
        If Session("Activity_CustomLabel") & "" <> "" Then
            lblAC.Text = Session("Activity_CustomLabel") & ":"
            lblAGID.Text = (Left(Session("Activity_CustomLabel"), 10)) & " Group"
            gridService.Columns(4).HeaderText = Session("Activity_CustomLabel") 'Activity
            gridService.Columns(5).HeaderText = Session("Activity_CustomLabel") & " Group"    'Activity Group
            imgaddAct.ToolTip = "Add new " & Session("Activity_CustomLabel")    'Add new Activity Code
            lnkAddNewAct.ToolTip = "Add new " & Session("Activity_CustomLabel")    'Add new Activity Code
        End If
        ''''' Expense customlabels
        If Session("EC_CustomLabel") & "" <> "" Then
            lblEC.Text = Session("EC_CustomLabel") & ":" 'Expense
            lblXGID.Text = Session("EC_CustomLabel") & " Group:" 'Expense Group
            GridExpense.Columns(4).HeaderText = Session("EC_CustomLabel") 'Expense
            GridExpense.Columns(5).HeaderText = Session("EC_CustomLabel") & " Group"    'Expense Group
            imgaddExp.ToolTip = "Add new " & Session("EC_CustomLabel") 'Add new Expense Code
            lnkAddNewExp.ToolTip = "Add new " & Session("EC_CustomLabel") 'Add new Expense Code
            Label2.Text = Session("EC_CustomLabel") & " Total:"
            ' Only a label of exactly "Expense" is made plural. Any other label is shown
            ' unchanged.
            btnExpense.Text = IIf(Session("EC_CustomLabel") = "Expense", "Expenses", Session("EC_CustomLabel") & "")
        End If

        If Session("Activity_CustomLabel") & "" <> "" And Session("EC_CustomLabel") & "" <> "" Then
            cmdSave.ToolTip = "Save new " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
            lnkSave.ToolTip = "Save new " & Session("Activity_CustomLabel") & "/" & Session("EC_CustomLabel")
        End If

        If Session("VNDRCustonLabel") & "" <> "" Then
            ' Appends "s" to the vendor label, so it should be entered in singular form.
            chkShowVendors.Text = "Show " & Session("VNDRCustonLabel") & "s"
        End If
        ' The custom field types load on every call, whether or not any custom label is set.
        fp_GetBudgetCustomTypesActivity()
        fp_GetBudgetCustomTypesExpense()
    End Sub
    ''' <summary>
    ''' Loads captions and types for the three custom budget fields into ViewState, so they survive
    ''' postbacks of this page.
    ''' </summary>
    Private Sub fp_GetBudgetCustomTypesActivity()
        Dim lsSqlCustomLabel As String = String.Empty
        Dim lcmdCustomLabel As System.Data.OleDb.OleDbCommand
        Dim lrdrCustomLabel As System.Data.OleDb.OleDbDataReader

        ' Defaults are set before the query. If it fails or returns no rows for a field, the page
        ' still has a caption and a "String" type for it.
        Me.ViewState("BudgetActivity_CustomLabel_Other1") = "Custom1"
        Me.ViewState("BudgetActivity_CustomLabel_Other2") = "Custom2"
        Me.ViewState("BudgetActivity_CustomLabel_Other3") = "Custom3"

        Me.ViewState("Other1TypeBudgetActivity") = "String"
        Me.ViewState("Other2TypeBudgetActivity") = "String"
        Me.ViewState("Other3TypeBudgetActivity") = "String"
        ''''get custom labels type 
        lsSqlCustomLabel = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel " & _
                    "WHERE cTableName = 'Budget'"
        ' Uses the shared connection kept in Session("cnGlobal"). It must already be open, because
        ' this method neither opens nor closes it.
        lcmdCustomLabel = New System.Data.OleDb.OleDbCommand(lsSqlCustomLabel, Session("cnGlobal"))
        Try
            lrdrCustomLabel = lcmdCustomLabel.ExecuteReader
            While lrdrCustomLabel.Read
                ' A null cFieldName throws here. The catch below ends the read, and fields not yet
                ' reached keep their defaults.
                Dim lsType As String = CType(lrdrCustomLabel("cFieldName"), String).ToUpper
                If lsType = "OTHER1" Then
                    If Not IsDBNull(lrdrCustomLabel("cFieldCaption")) Then
                        Me.ViewState("BudgetActivity_CustomLabel_Other1") = lrdrCustomLabel("cFieldCaption")
                    End If
                    ' The type is replaced even when cFieldType is null, and & "" then stores ""
                    ' rather than the "String" default.
                    Me.ViewState("Other1TypeBudgetActivity") = lrdrCustomLabel("cFieldType") & ""
                ElseIf lsType = "OTHER2" Then
                    If Not IsDBNull(lrdrCustomLabel("cFieldCaption")) Then
                        Me.ViewState("BudgetActivity_CustomLabel_Other2") = lrdrCustomLabel("cFieldCaption")
                    End If
                    Me.ViewState("Other2TypeBudgetActivity") = lrdrCustomLabel("cFieldType") & ""
                ElseIf lsType = "OTHER3" Then
                    If Not IsDBNull(lrdrCustomLabel("cFieldCaption")) Then
                        Me.ViewState("BudgetActivity_CustomLabel_Other3") = lrdrCustomLabel("cFieldCaption")
                    End If
                    Me.ViewState("Other3TypeBudgetActivity") = lrdrCustomLabel("cFieldType") & ""

                End If
            End While
        Catch lEx As Exception
        Finally
            If lrdrCustomLabel IsNot Nothing Then lrdrCustomLabel.Close()
            lrdrCustomLabel = Nothing
            lcmdCustomLabel.Dispose()
            lcmdCustomLabel = Nothing
            lsSqlCustomLabel = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Runs the same query as the activity version and stores only the types. The expense types for
    ''' OTHER1-3 therefore always equal the activity types.
    ''' </summary>
    Private Sub fp_GetBudgetCustomTypesExpense()
        Dim lsSqlCustomLabel As String = String.Empty
        Dim lcmdCustomLabel As System.Data.OleDb.OleDbCommand
        Dim lrdrCustomLabel As System.Data.OleDb.OleDbDataReader

        Me.ViewState("Other1TypeBudgetExpense") = "String"
        Me.ViewState("Other2TypeBudgetExpense") = "String"
        Me.ViewState("Other3TypeBudgetExpense") = "String"
        ''''get custom labels type 
        lsSqlCustomLabel = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel " & _
                    "WHERE cTableName = 'Budget'"
        lcmdCustomLabel = New System.Data.OleDb.OleDbCommand(lsSqlCustomLabel, Session("cnGlobal"))
        Try
            lrdrCustomLabel = lcmdCustomLabel.ExecuteReader
            While lrdrCustomLabel.Read
                Dim lsType As String = CType(lrdrCustomLabel("cFieldName"), String).ToUpper
                If lsType = "OTHER1" Then
                    Me.ViewState("Other1TypeBudgetExpense") = lrdrCustomLabel("cFieldType") & ""
                ElseIf lsType = "OTHER2" Then
                    Me.ViewState("Other2TypeBudgetExpense") = lrdrCustomLabel("cFieldType") & ""
                ElseIf lsType = "OTHER3" Then
                    Me.ViewState("Other3TypeBudgetExpense") = lrdrCustomLabel("cFieldType") & ""
                End If
            End While
        Catch lEx As Exception
        Finally
            If lrdrCustomLabel IsNot Nothing Then lrdrCustomLabel.Close()
            lrdrCustomLabel = Nothing
            lcmdCustomLabel.Dispose()
            lcmdCustomLabel = Nothing
            lsSqlCustomLabel = Nothing
        End Try
    End Sub

#End Region
#Region "Variables & Objects"
#End Region
End Class
End Namespace
#End Region
