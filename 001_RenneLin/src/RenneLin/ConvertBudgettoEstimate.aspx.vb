' Converts an existing budget, named by the Budgetid query string, into a new estimate record in
' the same Budget table, under an ID the user types. Page_Load rejects stale sessions, and on the
' first request it wires client scripts and applies module 33 security to enable or disable the OK
' controls. Either OK control calls fp_SaveEstimate. It validates the ID, checks that it is unused
' and inserts a copy of the budget row flagged as an estimate. It then copies the budget's
' activity and expense rows through fp_Add_Budget_Services_Expenses, applying the optional
' markups. All database work uses the OleDbConnection held in Session("cnGlobal").
Imports System.Data.sqlClient
Imports System.Data.OleDb
Namespace RenneLin
Partial Public Class ConvertBudgettoEstimate
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Setup common Page properties
    ''' </summary>
    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property
    Protected ReadOnly Property ApplicationInstance() As ASP.global_asax
        Get
            Return CType(Context.ApplicationInstance, ASP.global_asax)
        End Get
    End Property
    Dim cmd As OleDbCommand
    Dim sSql As String
    Dim dt As DataTable
    ''' <summary>
    ''' BudgetID is read from the query string on every load, and the save and copy routines use it
    ''' as the source budget key. cmd is shared with ff_DuplicatebudgetID, which disposes it and
    ''' sets it to Nothing.
    ''' </summary>
    Dim BudgetID As String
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
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A session whose stored ID differs from the current SessionID is treated as expired, and
        ' Response.End stops the page before any further processing.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        BudgetID = Request.QueryString("Budgetid")
        gp_AddGlobalClientVar(Me.Page)
        ' Client script wiring and the security check run only on the first request, not on
        ' postbacks from the OK controls.
        If Not IsPostBack Then
            cmdEstimateHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/convert_budget_to_estimate.htm',false)")
            lnkEstimateHelp.Attributes.Add("href", "javascript:DisplayHelp('/convert_budget_to_estimate.htm',false)")
            txtEstimateID.Attributes.Add("onblur", "javascript:CleanString(this)")
            txtEstimateID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            txtEstimateDesc.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
            cmdEstimateCancel.Attributes.Add("onclick", "javascript:window.close()")
            lnkEstimateCancel.Attributes.Add("onclick", "javascript:window.close()")
            txtMarkupSer.Attributes.Add("onkeyup", "javascript:validate('txtMarkupSer')")
            txtMarkupExp.Attributes.Add("onBlur", "javascript:validate('txtMarkupExp')")
            fp_EstimateSecurity(Session("gs_UserID").ToString())
            cmdEstimateOk.Attributes.Add("onclick", "javascript:ShowEstimateScreenOnSave()")
            lnkEstimateOk.Attributes.Add("onclick", "javascript:ShowEstimateScreenOnSave()")
        End If
    End Sub
    Private Sub fp_MacSettings()
        txtEstimateID.Style.Add("width", "240")
        txtEstimateDesc.Style.Add("width", "240")
        txtMarkupSer.Style.Add("width", "150")
        txtMarkupExp.Style.Add("width", "150")
    End Sub
    Private Sub cmdEstimateOk_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdEstimateOk.Click
        fp_SaveEstimate()
    End Sub

    Private Sub lnkEstimateOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkEstimateOk.Click
        fp_SaveEstimate()
    End Sub


    Sub fp_EstimateSecurity(ByVal UID As String)
        Dim sSecurityString As String
        Dim ii As Short
        Dim j As Short
        Dim lbytSecuritySetting(9) As Byte

        ' Both rights default to allowed and every slot defaults to 1, so when security is off, or
        ' the security string is short, access is granted.
        Session("AllowToUse_Estimate") = True
        Session("AllowAddNew_Estimate") = True

        For ii = 0 To 9
            lbytSecuritySetting(ii) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            'At Security screen - 33 is Module ID 
            sSecurityString = gf_GetSecuritySettings(33, UID, CType(Session("cnGlobal"), OleDbConnection), True)
            ' Each empty field between pipes becomes 1. Replace does not rescan its own output, so
            ' runs of adjacent empty fields need repeated passes to be filled.
            sSecurityString = sSecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            If Left(sSecurityString, 1) = "|" Then
                ' Drops the first and last characters, so "|1|0|1|1|" becomes "1|0|1|1".
                sSecurityString = Mid(sSecurityString, 2, sSecurityString.Length - 2)
            End If

            ' Reads every second character as one field, into consecutive slots, so "1|0|1|1"
            ' gives slots 0 to 3 the values 1, 0, 1, 1. A non-digit leaves its slot at 1, and
            ' fields past slot 9 raise errors that the empty Catch blocks discard.
            For ii = 0 To CShort(Len(Trim(sSecurityString))) - 1 Step 2
                Try
                    lbytSecuritySetting(j) = "1"
                Catch
                End Try
                Try
                    lbytSecuritySetting(j) = CType(sSecurityString.Substring(ii, 1), Byte)

                Catch
                End Try
                j = j + 1
            Next ii

            ' Slot 0 gates the whole screen; when it is 0 the page ends with the permission
            ' message.
            If lbytSecuritySetting(0) = 0 Then Session("AllowToUse_Estimate") = False ' Estimate screen access
            If Session("AllowToUse_Estimate") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessage)
                Response.End()
            End If
            'Estimate Module - Addnew
            If lbytSecuritySetting(3) = 0 Then Session("AllowAddNew_Estimate") = False ' AddNew
            ' Slot 3 controls adding new records; when it is 0, both OK controls are disabled.
            cmdEstimateOk.Enabled = Session("AllowAddNew_Estimate")
            lnkEstimateOk.Enabled = Session("AllowAddNew_Estimate")
        End If 'Security On
    End Sub
    ''' <summary>
    ''' Checks run in order, and only the first failing check shows its alert: a source budget must
    ''' be given, the ID must be non-blank with no apostrophe or period, and it must not already
    ''' exist. On success it copies the budget row and its child rows and closes the window. The two
    ''' text boxes are cleared whether the save succeeded or failed.
    ''' </summary>
    Private Sub fp_SaveEstimate()
        Dim da As OleDbDataAdapter
        Dim lsSQL As String
        Dim lrw As DataRow
        Dim Currdate As DateTime = System.DateTime.Now
        If BudgetID = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('There is no " & Session("Budget_CustomLabel") & " to convert')</script>")
        ElseIf txtEstimateID.Text = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('you must enter an " & Session("Estimate_CustomLabel") & " ID first.')</script>")
        ElseIf InStr(txtEstimateID.Text, "'") > 0 Or InStr(txtEstimateID.Text, ".") > 0 Or txtEstimateID.Text.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('Status: Please enter a valid " & Session("Estimate_CustomLabel") & "ID.') </script>")
        ElseIf Not ff_DuplicatebudgetID(txtEstimateID.Text) Then
            Try
                sSql = "SELECT Budget.* FROM Budget WHERE BudgetID=?;"

                Dim DualAdapt As New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
                DualAdapt.SelectCommand.Parameters.AddWithValue("BudgetID", BudgetID)
                dt = New DataTable
                Dim builder As New OleDbCommandBuilder(DualAdapt)
                DualAdapt.Fill(dt)

                ' If the query returned no row, Rows(0) throws and the Catch shows the save error.
                ' Otherwise the new row starts as a copy of every column, then the key,
                ' description, estimate flag, lock and status are overwritten.
                lrw = dt.NewRow
                lrw.ItemArray = dt.Rows(0).ItemArray

                lrw("BudgetID") = txtEstimateID.Text
                lrw("BudgetGroupDesc") = txtEstimateDesc.Text
                lrw("IsEstimate") = -1
                lrw("IsLocked") = 0
                lrw("Status") = "Active"

                lrw("EmployeeID") = dt.Rows(0)("EmployeeID")
                dt.Rows.Add(lrw)
                ' Rows loaded by Fill stay unchanged, so Update inserts only the new row, using
                ' the commands built by the OleDbCommandBuilder.
                DualAdapt.Update(dt)

                'Copy Budget Activities and Expenses to Estimate!
                sSql = "Select * from BudgetActivity where BudgetID = ?"
                ' Child rows are copied only after the parent row exists under the new ID.
                fp_Add_Budget_Services_Expenses(sSql, "AddService")
                sSql = "Select * from BudgetExpense where BudgetID = ?"
                fp_Add_Budget_Services_Expenses(sSql, "AddExpense")


                ' The hidden field is read as a number. A value of 1 closes the window, asks the
                ' opener to refresh and keeps the new ID in session; any other number just closes
                ' the window. A blank or non-numeric value throws and is reported as a save error.
                If CDbl(Request.Form.Item("HiddenShowEstimate")) = 1 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};<" & "/script>")
                    Session("NewCreatdEstimateIDFrmBudget") = txtEstimateID.Text.Trim

                Else
                    Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language =javascript>window.close()</script>")
                End If
            Catch ex As Exception
                Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language =javascript>alert('Error! While Saving Record')</script>")
            Finally
                If Not (cmd Is Nothing) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                txtEstimateID.Text = ""
                txtEstimateDesc.Text = ""
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Loads every row of one child table for the source budget and appends a copy of each under
    ''' the new estimate ID. Each copy gets a fresh Guid in the first column and blank EmployeeID
    ''' and EGID. Ser_Exp picks the adjustments: AddService for activity rows, AddExpense for
    ''' expense rows.
    ''' </summary>
    Private Sub fp_Add_Budget_Services_Expenses(ByVal sSql As String, ByVal Ser_Exp As String)

        Dim da As OleDbDataAdapter
        Dim lrw As DataRow
        Dim DualAdapt As OleDbDataAdapter
        Dim dt As DataTable
        Dim builder As OleDbCommandBuilder
        Dim i As Integer
        DualAdapt = New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
        DualAdapt.SelectCommand.Parameters.AddWithValue("BudgetID", BudgetID)
        dt = New DataTable
        builder = New OleDbCommandBuilder(DualAdapt)
        DualAdapt.Fill(dt)
        Dim Count As Integer = dt.Rows.Count()
        ' An empty result skips Update entirely.
        If Count > 0 Then
            For i = 0 To Count - 1 Step 1
                lrw = dt.NewRow
                lrw.ItemArray = dt.Rows(i).ItemArray
                lrw(0) = Guid.NewGuid()
                lrw("BudgetID") = txtEstimateID.Text
                lrw("EmployeeID") = ""
                lrw("EGID") = ""
                If Ser_Exp = "AddService" Then
                    ' Appending an empty string turns DBNull into "", so null and empty IDs are
                    ' both replaced with GEN:MISC.
                    If lrw("ActivityID") & "" = "" Then
                        lrw("ActivityID") = "GEN:MISC"
                        ' This is called for each such row; the existence check inside makes
                        ' repeat calls add nothing.
                        fp_addMiscAct()
                    End If

                    Dim lsActivityHours As String = lrw("BAHours") & ""

                    If lsActivityHours = "" Then
                        lsActivityHours = 0
                    End If
                    If txtMarkupSer.Text.Trim <> "" Then
                        ' Markup is a percentage of hours, so 10 hours with a markup of 15 becomes
                        ' 10 + 10 × 0.15 = 11.5. Blank hours count as 0.
                        lsActivityHours = CDbl(lsActivityHours) + (CDbl(lsActivityHours) * (gf_ConvertUSNumToGlobalDecimal(txtMarkupSer.Text.Trim) / 100))
                    End If
                    lrw("BAHours") = lsActivityHours

                    Dim lsCostRate As String = lrw("BACostRate") & ""

                    If lsCostRate = "" Then
                        lsCostRate = 0
                        ' A missing cost rate is stored as 0 in the copied row.
                        lrw("BACostRate") = 0
                    End If
                End If

                If Ser_Exp = "AddExpense" Then
                    If lrw("ExpID") & "" = "" Then
                        lrw("ExpID") = "GEN:MISC"
                        fp_addMiscExp()
                    End If

                    Dim lsMarkup As String = lrw("BEMarkup") & ""

                    If lsMarkup = "" Then
                        lsMarkup = 0
                    End If
                    If txtMarkupExp.Text.Trim <> "" Then
                        ' Expense markup is added, not scaled: an existing markup of 5 plus an
                        ' entry of 2 stores 7. A blank existing markup counts as 0.
                        lsMarkup = CDbl(lsMarkup) + gf_ConvertUSNumToGlobalDecimal(txtMarkupExp.Text.Trim)
                    End If
                    lrw("BEMarkup") = lsMarkup
                End If

                dt.Rows.Add(lrw)
            Next
            ' Only the appended rows are inserted; the loaded source rows stay unchanged.
            DualAdapt.Update(dt)
        End If
        dt = Nothing
    End Sub
    ''' <summary>
    ''' Creates the GEN:MISC expense master record when none exists, then passes its ID to
    ''' gp_UpdateGroupTables. Any error is swallowed, so a failed creation does not stop the copy.
    ''' </summary>
    Private Sub fp_addMiscExp()
        Dim lclsADOGen As OleDbCommand
        Dim ldt As New DataTable
        Dim lsExpID As String = Nothing
        lclsADOGen = New OleDbCommand("Select count(*)from Expense where ExpID='GEN:MISC'", CType(Session("cnGlobal"), OleDbConnection))
        Try
            If lclsADOGen.ExecuteScalar > 0 Then
                Exit Sub
            Else
                ' The always-false condition returns the table's columns with no rows, which gives
                ' the schema for the new row and for the command builder.
                Dim da As OleDbDataAdapter = New OleDbDataAdapter("Select * from Expense where 1=2", CType(Session("cnGlobal"), OleDbConnection))

                Dim builder As New OleDbCommandBuilder(da)

                da.Fill(ldt)
                Dim lrw As DataRow = ldt.NewRow
                lsExpID = "GEN:MISC"
                lrw("ExpID") = "GEN:MISC"
                lrw("ExpCode") = "GEN"
                lrw("ExpSub") = "MISC"
                lrw("ExpBillable") = -1
                lrw("ExpDescription") = "MISCELLANEOUS"
                lrw("Tax1_Rate") = 0
                lrw("Tax2_Rate") = 0
                lrw("Tax3_Rate") = 0
                lrw("ExpCost") = 0
                lrw("Reimbursable") = 0
                lrw("ExpMarkup") = 0
                lrw("IsInActive") = 0
                ldt.Rows.Add(lrw)

                da.Update(ldt)

                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), lsExpID, "Expense", Session("gs_DataProvider"), "")

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Follows the same pattern as fp_addMiscExp, for the Activity table, with zero rates and
    ''' hours.
    ''' </summary>
    Private Sub fp_addMiscAct()
        Dim lclsADOGen As OleDbCommand
        Dim ldt As New DataTable
        lclsADOGen = New OleDbCommand("Select count(*)from Activity where ActivityID='GEN:MISC'", CType(Session("cnGlobal"), OleDbConnection))
        Try
            If lclsADOGen.ExecuteScalar > 0 Then
                Exit Sub
            Else
                Dim da As OleDbDataAdapter = New OleDbDataAdapter("Select * from Activity where 1=2", CType(Session("cnGlobal"), OleDbConnection))
                Dim builder As New OleDbCommandBuilder(da)

                da.Fill(ldt)
                Dim lrw As DataRow = ldt.NewRow
                lrw("ActivityID") = "GEN:MISC"
                lrw("ActivityCode") = "GEN"
                lrw("ActivitySub") = "MISC"
                lrw("ActivityBillable") = -1
                lrw("ActivityDescription") = "MISCELLANEOUS"
                lrw("Tax1_Rate") = 0
                lrw("Tax2_Rate") = 0
                lrw("Tax3_Rate") = 0
                lrw("AC_CostRate") = 0
                lrw("AC_BillRate") = 0
                lrw("AC_MinHours") = 0
                lrw("IsInActive") = 0
                lrw("AC_MinHours") = 0
                lrw("OTBR") = 0
                ldt.Rows.Add(lrw)
                da.Update(ldt)

                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), "GEN:MISC", "Activity", Session("gs_DataProvider"), "")

            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns True and registers an alert when the ID already exists in Budget. If the query
    ''' fails, the empty Catch lets the function return its default False, so the save goes ahead.
    ''' </summary>
    Function ff_DuplicatebudgetID(ByVal lv_NewId As String) As Boolean
        sSql = "Select count(*) from Budget where BudgetID = ?"
        Try
            cmd = New OleDbCommand(sSql, CType(Session("cnGlobal"), OleDbConnection))
            cmd.Parameters.AddWithValue("BudgetID", lv_NewId)
            If cmd.ExecuteScalar > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ConvertBudgettoEstimate), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("Estimate_CustomLabel") & "ID. " & Session("Estimate_CustomLabel") & "ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If
        Catch
        Finally
            cmd.Dispose()
            cmd = Nothing
        End Try
    End Function
End Class
End Namespace
