Namespace RenneLin
Partial Public Class BillingReviewPage
    Inherits System.Web.UI.Page
#Region "SQL Data"
#Region "Create Data"
    Private Sub fp_CreateDataStructure()
        'This is a template of all the columns that can be present
        'Use only what is needed.

        'create columns to store billing review information
        f_dtBillingReview.Columns.Add("G", GetType(System.String))
        f_dtBillingReview.Columns.Add("Inv", GetType(System.String))
        f_dtBillingReview.Columns.Add("ProjectPONum", GetType(System.String))      'Project PO number
        f_dtBillingReview.Columns.Add("ProjectID", GetType(System.String))
        f_dtBillingReview.Columns.Add("Description", GetType(System.String))
        f_dtBillingReview.Columns.Add("ContractType", GetType(System.String))          'Contract Type of the client
        f_dtBillingReview.Columns.Add("ContractAmount", GetType(System.Double))        'Project.Revenue
        f_dtBillingReview.Columns.Add("DueDate", GetType(System.DateTime))
        f_dtBillingReview.Columns.Add("AmtBilled", GetType(System.Double))             'ammount billed to client
        f_dtBillingReview.Columns.Add("AmtPaid", GetType(System.Double))               'amount client paid you
        f_dtBillingReview.Columns.Add("AmtOwed", GetType(System.Double))               'difference between the two
        f_dtBillingReview.Columns.Add("Hrs", GetType(System.Single))               'calculated hours from time entry
        f_dtBillingReview.Columns.Add("AmtBillable", GetType(System.Double))
        f_dtBillingReview.Columns.Add("Exp", GetType(System.Double))               'Expense total form ExpenseLog
        f_dtBillingReview.Columns.Add("RetPaid", GetType(System.Double))               'Amount Retainer paid by client
        f_dtBillingReview.Columns.Add("RetApply", GetType(System.Double))              'Amount Retainer that still remains after last bill
        f_dtBillingReview.Columns.Add("RetAvail", GetType(System.Double))              'Available Retainer amount (= RetPaid - RetApply) at time of the bill
        f_dtBillingReview.Columns.Add("ClientRetAvail", GetType(System.Double))    'Available Client Retainer amount from client table
        f_dtBillingReview.Columns.Add("Discount", GetType(System.String))              'String PERCENT of Discount applied to client
        f_dtBillingReview.Columns.Add("Retainer", GetType(System.String))
        f_dtBillingReview.Columns.Add("RetainageAmt", GetType(System.Double))          'Percent of Retainage applied to bill
        f_dtBillingReview.Columns.Add("RetainageTillDate", GetType(System.Double)) 'Retainage to date
        f_dtBillingReview.Columns.Add("MaxRetainageAmt", GetType(System.Double))       'Max Retainage Amount permissible
        f_dtBillingReview.Columns.Add("FixedFeeAmt", GetType(System.Double))           'Fixed Fee and Retainer Settings -> Fixed Fee used in Billing review to determin the base price to bill client 
                                                                                       'it is also used in Fixed Fee Reports and Fixed Fee Schedule Settings -> Fixed Fee used in Fixed Fee Reports to include a calculeted Contract Cap
        f_dtBillingReview.Columns.Add("AmtNextDue", GetType(System.Double))            'Amount Due Next Billing - Entered by the billing agent on each bill to signify amount due at next billing time... 

        f_dtBillingReview.Columns.Add("Bill", GetType(System.Boolean))                 'Bill Manually determined by biller usually by looking at the HRS Column and AmtBillable
        f_dtBillingReview.Columns.Add("Joint", GetType(System.Boolean))            'Selects if the generated bill by this record will be a joint report - - Fixed Fee Reports and Statements will not appear on Joint Bill
        f_dtBillingReview.Columns.Add("ClientID", GetType(System.String))
        f_dtBillingReview.Columns.Add("ProjMgr", GetType(System.String))               'EmployeeID of the responsible Project Manager 
        f_dtBillingReview.Columns.Add("Row", GetType(System.String))
        f_dtBillingReview.Columns.Add("BillSched", GetType(System.Boolean))        'If the project has a bill schedule then 1 else 0
        f_dtBillingReview.Columns.Add("BSDCounter", GetType(System.String))          'If the project has a bill schedule then there will be a number here equal to the next installment bill
        f_dtBillingReview.Columns.Add("Memo", GetType(System.String))              'Information regarding this project -> From Fixed Fee and Retainer Setting Window Memo 1
        f_dtBillingReview.Columns.Add("Memo2", GetType(System.String))             'Information regarding this project -> From Fixed Fee and Retainer Setting Window Memo 2  
        f_dtBillingReview.Columns.Add("ServiceAmt", GetType(System.Double))            'Total Employee Charge rounded upto / down to remove fractional pennies 
        f_dtBillingReview.Columns.Add("ExpAmt", GetType(System.Double))                'Total Expense Charge Table Value
        f_dtBillingReview.Columns.Add("ServiceTaxAmt", GetType(System.Double))         'Tax Percent gs_Tax Parameter * ServiceAmt
        f_dtBillingReview.Columns.Add("ExpTaxAmt", GetType(System.Double))             'Tax Percent gs_Tax Parameter * ExpenseAMt
        f_dtBillingReview.Columns.Add("ProjJointFlag", GetType(System.Boolean))    'Indicates that this project is a Joint Project 
        f_dtBillingReview.Columns.Add("InvDate", GetType(System.DateTime))         'ToDate in Billing Review Form 
        f_dtBillingReview.Columns.Add("CliConID", GetType(System.String))          'gs_BRID of the client contract 
        f_dtBillingReview.Columns.Add("MainServiceTaxAmt", GetType(System.Double))         'Main Project Total Employee Charge exd gs_Tax
        f_dtBillingReview.Columns.Add("MainExpenseTaxAmt", GetType(System.Double))         'Main Project Total Expense Charged exd gs_Tax
        f_dtBillingReview.Columns.Add("MST", GetType(System.Double))                                       'Main Project Served Amount Tax
        f_dtBillingReview.Columns.Add("MET", GetType(System.Double))                                       'Main Project Expense Amount Tax

        'Columns for for PercentComplete dialog.
        f_dtBillingReview.Columns.Add("PercentComplete", GetType(System.Double))
        'Columns for loading the retrieved bills
        f_dtBillingReview.Columns.Add("TotalLabour", GetType(System.Double))
        f_dtBillingReview.Columns.Add("TotalExpense", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ServiceAmtBilledtoDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExpAmtBilledtoDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ServiceTaxAmtBilledtoDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("MSTBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("METBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExpTaxAmtBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("TaxAmt", GetType(System.Double))

        f_dtBillingReview.Columns.Add("ExtraAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraAmountBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraTaxAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpTaxAmount", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraTaxAmtBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpAmountBilledToDate", GetType(System.Double))
        f_dtBillingReview.Columns.Add("ExtraExpTaxAmtBilledToDate", GetType(System.Double))

        'assign datasource
        gridBR.DataSource = f_dtBillingReview
        'bind to form
        gridBR.DataBind()
    End Sub
#End Region

#Region "Bill JQGrid"
    Private Function fp_EscapeSql(ByVal value As String) As String
        If value Is Nothing Then Return value
        Return value.Replace("'", "''")
    End Function

    Private Sub fp_GenerateBills()
        Dim ls_ProjectFilter As String = ""
        Dim dialogErrMSG As String = ""
        Try

            If ViewState("fb_PercentageChanged") = True Then
                UpdateProjectPercentages()
                ViewState("fb_PercentageChanged") = False
            End If
            fp_ChangeLtoN()
            Dim canBuildProjectFilter As Boolean = True
            Select Case cmbViewBy.Text
                Case Session("Client_CustomLabel")
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter a " & Session("Client_CustomLabel") & " ID before generating bills."
                    Else
                        ls_ProjectFilter = " (Project.ClientID BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "') "
                    End If

                Case Session("gs_Project_CusLabels_0")
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter a " & Session("gs_Project_CusLabels_0") & " ID before generating bills."
                    ElseIf ls_ProjectFromReminder.Trim <> System.String.Empty Then
                        ls_ProjectFilter = " (Project.ProjectID in (" & ls_ProjectFromReminder & ")) "
                    Else
                        ls_ProjectFilter = " (Project.ProjectID BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "') " & "AND Project.ProjectStatus <> 'Hold' "
                    End If

                Case Session("gs_Project_CusLabels_0") & " Manager"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter an " & Session("gs_Project_CusLabels_0") & " Manager before generating bills."
                    Else
                        ls_ProjectFilter = " (Project.EmployeeID BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "') "
                    End If

                Case Session("Client_CustomLabel") & " Manager"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter an " & Session("Client_CustomLabel") & " Manager before generating bills."
                    Else
                        ls_ProjectFilter = " (Project.ClientID IN ( SELECT ClientID FROM Client WHERE EmployeeID BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "')) "
                    End If

                Case "Contract Type"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter Contract Type before generating bills."
                    ElseIf txtIDFrom.Text.Trim() = txtIDTo.Text.Trim() Then
                        ls_ProjectFilter = " (Project.ProjectConType = '" & fp_EscapeSql(txtIDFrom.Text.Trim()) & "') "
                    Else
                        ls_ProjectFilter = " (Project.ProjectConType BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "') "
                    End If
                Case Session("Client_CustomLabel") & " Group"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter a " & Session("Client_CustomLabel") & " Group before generating bills."
                    Else
                        ls_ProjectFilter = " (Project.ClientID IN ( SELECT ClientID FROM ClientGroupDetail WHERE CGID BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "')) "
                    End If
                Case Session("gs_Project_CusLabels_0") & " Group"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter a " & Session("gs_Project_CusLabels_0") & " Group before generating bills."
                    Else
                        ls_ProjectFilter = " (Project.ProjectID IN ( SELECT ProjectID FROM ProjectGroupDetail WHERE PGID BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "')) "
                    End If
                Case Session("gs_Project_CusLabels_0") & " Manager Group"
                    If txtIDFrom.Text.Trim = "" Then txtIDFrom.Text = txtIDTo.Text
                    If txtIDTo.Text.Trim = "" Then txtIDTo.Text = txtIDFrom.Text
                    If txtIDFrom.Text.Trim() = "" And txtIDTo.Text.Trim = "" Then
                        canBuildProjectFilter = False
                        dialogErrMSG = "You must enter an " & Session("gs_Project_CusLabels_0") & " Group before generating bills."
                    Else
                        ls_ProjectFilter = " (Project.EmployeeID IN ( SELECT EmployeeID FROM EmployeeGroupDetail WHERE EGID BETWEEN '" & fp_EscapeSql(txtIDFrom.Text.Trim) & "' AND '" & fp_EscapeSql(txtIDTo.Text.Trim) & "')) "
                    End If
                Case Else
                    canBuildProjectFilter = False
                    dialogErrMSG = "Please select the appropriate value for the View By box before generating bills."
            End Select
            If Not canBuildProjectFilter Then
                Alert.Show(dialogErrMSG)
                Return

            Else
                fp_GetProjSettings(ls_ProjectFilter)
                f_dtBillingReview.Clear()
                'RetrieveBills
                fp_RetrieveBills(ls_ProjectFilter)
                fp_AddRecurringProjects(ls_ProjectFilter)
                strTempInvNum = ControlHoursChecker.gs_LastInvNum
            End If

        Catch ex As Exception

        Finally
        End Try
    End Sub
    Private Sub fp_ChangeLtoN()
        Dim cnCommand As New OleDb.OleDbCommand
        Dim lngI As Long

        Try

            With cnCommand
                .CommandType = CommandType.Text
                .Connection = Session("cnGlobal")

                'TimeEntry
                'set the status back to N
                .CommandText = "UPDATE TimeEntry SET TEBillStatus = 'N' "
                .CommandText = .CommandText + "WHERE (TEBillStatus = 'L')"
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        .CommandText = .CommandText + " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        .CommandText = .CommandText + " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select

                lngI = .ExecuteNonQuery()

                'ExpenseLog
                .CommandText = "UPDATE ExpenseLog SET ELBilled = 'N' "
                .CommandText = .CommandText + "WHERE (ELBilled = 'L')"
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        .CommandText = .CommandText + " AND BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        .CommandText = .CommandText + " AND BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select
                lngI = .ExecuteNonQuery()

                'Set BRID to NULL
                'TimeEntry
                .CommandText = "UPDATE TimeEntry SET BRID = NULL "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        .CommandText = .CommandText + " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        .CommandText = .CommandText + " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select
                lngI = .ExecuteNonQuery()

                'ExpenseLog
                .CommandText = "UPDATE ExpenseLog SET BRID = NULL "
                Select Case UCase(Session("gs_DataProvider"))
                    Case "JET"
                        .CommandText = .CommandText + " WHERE BRID = {guid {" & Session("BR_SessionGUID").ToString & "}};"
                    Case Else
                        .CommandText = .CommandText + " WHERE BRID = '{" & Session("BR_SessionGUID").ToString & "}';"
                End Select
                lngI = .ExecuteNonQuery()

            End With

        Catch ex As Exception

        Finally
            cnCommand.Dispose()
        End Try
    End Sub
#End Region

#End Region
End Class
End Namespace
