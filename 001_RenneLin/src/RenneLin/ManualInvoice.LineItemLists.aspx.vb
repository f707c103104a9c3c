' Keeps a manual invoice's line item lists and working values in the session between requests.
' Init restores them from one object array, and Unload writes them back in the same slot order.
' The class also saves the user's time and expense date range as a setting and prepares the
' session-held line item table. It fills the budget dropdown and the project table from the
' database on first use, then from session copies after that. fp_CreateDataStructure clears those
' session copies, so the next populate calls query again.
#Region "Imports"

Imports System.Data
Imports System.Data.OleDb
Imports System.Math

Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine

Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls

Imports System.Web.UI

Imports System.Collections
Imports System.Drawing.Color
#End Region

Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Class Specific Declarations "
    'Arrays to hold the individual line items that will be added to the datatable when we are doing a save
    Private fs_MIDescription As New ArrayList
    Private InvoiceAmounts As New ArrayList
    Private fs_MITotalAmt As New ArrayList
    Private InvoiceTaxRates As New ArrayList

    Private fs_PercentComplete As New ArrayList


    'Two arrays used only on save to store tax Amount and TaxAmt+Amount for Tax Payable account
    Private InvoiceTaxAmounts As New ArrayList
    Private InvoiceTotals As New ArrayList
    'Array that holds the current PercentComplete Total that will go to the assigned arraylist field
    Private fd_MIPercentCompleteToTal As New ArrayList

    Private fs_ItemID As New ArrayList
    Private fs_ItemType As New ArrayList
    Private fd_Units As New ArrayList
    Private fd_Rate As New ArrayList
    Private fb_ExpFlag As New ArrayList
    Private fb_Memo As New ArrayList
    Private fi_CurrentPRA As Double = 0
    Private fi_CurrentCRA As Double = 0
    Private fb_IsTEELEdited As Boolean = False

    'The lists and values above, and the page's fields from bToggle to fs_GotFocusAmt, belong to this user's invoice in work: the session keeps them from one request of the page to the next
    Private Sub fp_LoadLineItemLists() Handles Me.Init
        ' On the first request no array has been saved yet, so every field keeps its declared
        ' initial value.
        Dim lo_Saved() As Object = Session("MInvLineItems")
        If lo_Saved Is Nothing Then Exit Sub
        ' Each slot index must match its position in fp_SaveLineItemLists. A field added to one
        ' method must be added at the same index in the other, or every later slot is read into
        ' the wrong field.
        fs_MIDescription = lo_Saved(0) : InvoiceAmounts = lo_Saved(1) : fs_MITotalAmt = lo_Saved(2) : InvoiceTaxRates = lo_Saved(3) : fs_PercentComplete = lo_Saved(4)
        InvoiceTaxAmounts = lo_Saved(5) : InvoiceTotals = lo_Saved(6) : fd_MIPercentCompleteToTal = lo_Saved(7) : fs_ItemID = lo_Saved(8) : fs_ItemType = lo_Saved(9)
        fd_Units = lo_Saved(10) : fd_Rate = lo_Saved(11) : fb_ExpFlag = lo_Saved(12) : fb_Memo = lo_Saved(13)
        ' Slots from 14 on hold scalar values, which are converted back to each field's type on
        ' assignment.
        fi_CurrentPRA = lo_Saved(14) : fi_CurrentCRA = lo_Saved(15) : fb_IsTEELEdited = lo_Saved(16)
        bToggle = lo_Saved(17) : f_dtLastRefreshed = lo_Saved(18) : fg_TermID = lo_Saved(19) : fg_CurID = lo_Saved(20) : fg_CurrTransID = lo_Saved(21)
        fi_RowNum = lo_Saved(22) : fi_LastRowNum = lo_Saved(23) : fs_CurrTaxAmt = lo_Saved(24) : fs_CurrTotal = lo_Saved(25) : fi_CurrTEProcessed = lo_Saved(26)
        fi_CurrExpProcessed = lo_Saved(27) : fi_CurrBSProcessed = lo_Saved(28) : fs_CurrClientID = lo_Saved(29) : fs_CurrCliConID = lo_Saved(30) : fb_IsInvByEstimate = lo_Saved(31)
        fb_IsInvByBudget = lo_Saved(32) : fb_TEDetailsClicked = lo_Saved(33) : fb_ELDetailsClicked = lo_Saved(34) : li_RetAvail = lo_Saved(35) : fb_DeleteJournalEntries = lo_Saved(36)
        fb_WarningDisplayed = lo_Saved(37) : fs_GotFocusText = lo_Saved(38) : fs_GotFocusAmt = lo_Saved(39)
    End Sub

    ''' <summary>
    ''' Unload runs after the page has rendered, so changes made anywhere during the request,
    ''' including in event handlers, are included in the saved array.
    ''' </summary>
    Private Sub fp_SaveLineItemLists() Handles Me.Unload
        Session("MInvLineItems") = New Object() {fs_MIDescription, InvoiceAmounts, fs_MITotalAmt, InvoiceTaxRates, fs_PercentComplete, _
            InvoiceTaxAmounts, InvoiceTotals, fd_MIPercentCompleteToTal, fs_ItemID, fs_ItemType, fd_Units, fd_Rate, fb_ExpFlag, fb_Memo, _
            fi_CurrentPRA, fi_CurrentCRA, fb_IsTEELEdited, _
            bToggle, f_dtLastRefreshed, fg_TermID, fg_CurID, fg_CurrTransID, fi_RowNum, fi_LastRowNum, fs_CurrTaxAmt, _
            fs_CurrTotal, fi_CurrTEProcessed, fi_CurrExpProcessed, fi_CurrBSProcessed, fs_CurrClientID, fs_CurrCliConID, fb_IsInvByEstimate, fb_IsInvByBudget, _
            fb_TEDetailsClicked, fb_ELDetailsClicked, li_RetAvail, fb_DeleteJournalEntries, fb_WarningDisplayed, fs_GotFocusText, fs_GotFocusAmt}
    End Sub

    ''' <summary>
    ''' Builds a "from,to" string from the two sets of day, month and year dropdowns and stores it
    ''' under MI_DisplaySettings for the current user.
    ''' </summary>
    Private Sub fp_SaveDisplaySettings()
        'Grab the selected values and save them to the database.
        Dim sTEFrom As String
        Dim sTETo As String
        Dim sValue As String
        Dim s_UserID As String

        Try
            ' If no user ID is in the session, ToUpper throws. The empty Catch below swallows
            ' this, and nothing is saved or reported.
            s_UserID = Session.Item("gs_UserID").ToUpper
            'Time and Expense Date
            sTEFrom = gf_ConvertDateToString(ddTEDayFrom.SelectedValue, ddTEMonthFrom.SelectedValue, ddTEYearFrom.SelectedValue)
            sTETo = gf_ConvertDateToString(ddTEDayTo.SelectedValue, ddTEMonthTo.SelectedValue, ddTEYearTo.SelectedValue)
            sValue = sTEFrom
            sValue = sValue & "," & sTETo
            gf_WriteSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "MI_DisplaySettings", sValue, True, s_UserID)

        Catch Exc As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets up the table of invoice lines, which has twelve columns, and resets the cached project,
    ''' budget and estimate tables.
    ''' </summary>
    Private Sub fp_CreateDataStructure()
        'Purpose:   Set up temporary table.

        'If not set, set up temporary table and save to session ID variable
        If Session.Item("MInvmyTable") Is Nothing Then
            myTable = New DataTable

            'Add in the schema
            myTable.Columns.Add("Description", Type.GetType("System.String"))
            myTable.Columns.Add("Amount", Type.GetType("System.Decimal"))
            myTable.Columns.Add("PercentComplete", Type.GetType("System.Double"))
            myTable.Columns.Add("Taxpercent", Type.GetType("System.Double"))
            myTable.Columns.Add("TaxAmt", Type.GetType("System.Decimal"))
            myTable.Columns.Add("TotalAmt", Type.GetType("System.Decimal"))
            myTable.Columns.Add("ArrayNum", Type.GetType("System.String"))
            myTable.Columns.Add("ExpFlag", Type.GetType("System.Boolean"))
            myTable.Columns.Add("ManInvItemID", Type.GetType("System.String"))
            myTable.Columns.Add("ManInvItemType", Type.GetType("System.String"))
            myTable.Columns.Add("ItemUnits", Type.GetType("System.Decimal"))
            myTable.Columns.Add("ItemRate", Type.GetType("System.Decimal"))
            ' The schema is built only on the first call. Later calls reuse the session table and
            ' remove only its rows, so the columns stay the same.
            Session("MInvmyTable") = myTable
        Else
            myTable = CType(Session.Item("MInvmyTable"), DataTable)
            myTable.Clear()
        End If
        ' Setting these to Nothing makes fp_PopulateComboProject and fp_PopulateComboBudget query
        ' the database on their next call instead of reusing stale lists.
        Session.Item("MInvdtProject") = Nothing
        Session.Item("MInvdtBudget") = Nothing
        Session.Item("MInvdtEstimate") = Nothing

    End Sub

    Private Sub fp_PopulateComboBudget()
        'Populate combo associated with budget
        Dim dr As OleDbDataReader = Nothing
        Dim cmd As New OleDbCommand
        Dim sCmdText As String

        ' The database is read only when no budget table is cached. Otherwise the cached table,
        ' which already has its blank first row, is bound directly.
        If Session.Item("MInvdtBudget") Is Nothing Then
            Try

                ' Only budgets that are not estimates are listed. A NULL status counts the same as 'Active'.
                sCmdText = "SELECT BudgetID FROM Budget WHERE (status IS NULL OR status = 'Active') and isEstimate = 0 ORDER BY BudgetID;"

                With cmd
                    .Connection = Session.Item("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = sCmdText
                End With

                dr = cmd.ExecuteReader()

                ' Clearing first keeps rows from an earlier load from piling up in dtBudget.
                dtBudget.Clear()
                'Now fill the datatable with this datareader
                dtBudget.Load(dr)

                ' A blank BudgetID inserted at index 0 gives the dropdown an empty first choice,
                ' so no budget is preselected.
                Dim myDataRow As DataRow = dtBudget.NewRow()
                myDataRow("BudgetID") = ""
                dtBudget.Rows.InsertAt(myDataRow, 0)


                With ddBudget
                    .DataSource = dtBudget
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With
                Dim bRetVal As Boolean = True
                '****************************************
                'SAVE dataset to Session Object
                '****************************************
                Session.Item("MInvdtBudget") = dtBudget

            Catch ex As Exception
                ' On failure the session entry stays Nothing, so the next call tries the query
                ' again.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "BudgetLoadError", "<script language=Javascript> alert('The budget list could not be loaded. Please try again.') </script>")
            Finally

            End Try
        Else
            With ddBudget
                .DataSource = CType(Session.Item("MInvdtBudget"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With

        End If

    End Sub


    Private Sub fp_PopulateComboProject()
        'Populate combo associated with projects list
        Dim dr As OleDbDataReader = Nothing
        Dim cmd As New OleDbCommand
        Dim sCmdText As String

        If Session.Item("MInvdtProject") Is Nothing Then
            Try
                ' SQL Server joins strings with + and needs coalesce, because a NULL ProjectName
                ' would make the whole ID NULL. Other providers use &. For example, ProjectID P1
                ' with name Main gives "P1 |. Main".
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sCmdText = "SELECT   ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID, "
                Else
                    sCmdText = "SELECT  ProjectID & "" |. "" & ProjectName  as ID, "
                End If

                sCmdText = sCmdText & "ProjectID, ProjectCode, ProjectPhase, ProjectName, ClientID, EmployeeID, CliConID, TermID, CurrencyID, "
                sCmdText = sCmdText & "RetainagePercent, MaxRetainageAmt, ProjectConRetainer, NoTax FROM Project "
                'This additional logic is to get the employee filtered projects for task projects for login employee.

                If Session.Item("giBR_SkipEmployeeControl") = False _
                    And Session.Item("gb_SecurityOn") = True _
                    And (Session.Item("gs_UserID").ToUpper <> "SUPERVISOR") Then
                    ' Limits the list to projects that EmployeeControl links to this user with
                    ' ControlType 1. This applies only when security is on, employee control is
                    ' not skipped, and the user is not SUPERVISOR.
                    sCmdText += " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = ?) EC "
                    sCmdText += " ON Project.ProjectID = EC.ControlID "
                    ' OleDb binds ? placeholders by position, so this parameter must be added
                    ' before the project filter parameters. Its placeholder comes earlier in the
                    ' text.
                    cmd.Parameters.AddWithValue("@EmployeeID", Session.Item("gs_UserID"))
                End If

                ' The WHERE clause goes after the optional join, so it is valid with or without
                ' the join.
                sCmdText &= "WHERE ((ProjectStatus <> 'Hold') AND (ProjectStatus <> 'Canceled')) "

                ' Project filters
                Dim sFilters As String = gf_GetSettings(CType(Session.Item("cnGlobal"), OleDbConnection), "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))

                ' Dropping one trailing comma keeps Split from producing an empty last item. A
                ' setting of just "," becomes empty, and no filter is applied.
                If sFilters.EndsWith(",") Then sFilters = sFilters.Substring(0, sFilters.Length - 1)

                ' The IN filter applies only when the checkbox is ticked and the stored list is
                ' not empty. Otherwise all projects that are not on hold or canceled are returned.
                If chkFilters.Checked AndAlso sFilters <> "" Then
                    Dim sInList As String = ""
                    For Each sItem As String In sFilters.Split(","c)
                        Dim sID As String = sItem.Trim()
                        ' Items stored as quoted SQL literals are unquoted, and doubled quotes
                        ' become single ones. For example, "'A1','B''2'," gives the values A1 and
                        ' B'2 and the clause IN(?,?).
                        If sID.Length >= 2 AndAlso sID.StartsWith("'") AndAlso sID.EndsWith("'") Then
                            sID = sID.Substring(1, sID.Length - 2).Replace("''", "'")
                        End If
                        If sInList <> "" Then sInList &= ","
                        sInList &= "?"
                        ' The count suffix only makes each name unique. Binding still follows the
                        ' order in which parameters are added.
                        cmd.Parameters.AddWithValue("@ProjectID" & cmd.Parameters.Count, sID)
                    Next
                    sCmdText &= "AND ProjectID IN(" + sInList + ") "
                End If
                sCmdText &= "ORDER BY ProjectID;"

                With cmd
                    .Connection = Session.Item("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = sCmdText
                End With

                dr = cmd.ExecuteReader()

                dtProject.Clear()
                'Now fill the datatable with this datareader
                dtProject.Load(dr)

                Dim sMsg As String

                ' With no rows, the user is alerted and the method exits without caching. The next
                ' call therefore queries again.
                If dtProject.Rows.Count = 0 Then
                    sMsg = "It seems there are no Projects in your company file. Please add at least one Project prior to using Manual Invoice."
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "Message", "<script language=Javascript> alert('" & sMsg & "') </script>")
                    Exit Sub
                End If


                Dim bRetVal As Boolean = True
                ' Caching the table here lets later calls skip the query until
                ' fp_CreateDataStructure clears the entry.
                Session.Item("MInvdtProject") = dtProject
            Catch ex As Exception
                ' A failed query or settings read leaves the cache empty and shows an alert
                ' instead of raising the error to the page.
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(ManualInvoice), "ProjectLoadError", "<script language=Javascript> alert('The project list could not be loaded. Please try again.') </script>")
            Finally
            End Try
        End If


    End Sub
#End Region

End Class
End Namespace
