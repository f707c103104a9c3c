#Region "Application Imports    "
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports RenneLin
Imports RenneLin.BQTimeSheet
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports RenneLin.BQExpenseLog
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
#End Region

Partial Public Class TimeExpense_SimpleEL
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region "Page Events "
    ''' <summary>
    ''' Runs just before the page renders, after postback control events, so the project-control
    ''' flag, employee box, view selection, popup scripts and totals panel reflect what those
    ''' handlers changed. UseProjectCtrl is recomputed only while SEL_TempProjectID_PC is in
    ''' session; otherwise its previous value stays.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        'Sets Session value to true if the 16th Custom Label is set for Project and also the Project is marked as Project Controlled
        If (Not Session("SEL_TempProjectID_PC") Is Nothing) Then Session("UseProjectCtrl") = gf_IsProjectControlON(Session("SEL_TempProjectID_PC").ToString().Trim(), CType(Session("cnGlobal"), OleDbConnection))

        ' This block applies only to a logged-in user other than SUPERVISOR, compared
        ' case-insensitively; a supervisor's box is left as it is.
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
            ' When the user may not read every employee's data, the box is either opened for a
            ' manager with read/update rights or pinned to the user's own ID.
            If Session("giELReadAllEmpData") = False Then
                If Session("gi_ELAllow_RUD_EmpMNGR") = True Then
                    'show the employee id textbox if manager can read update etc.
                    txtEmpProj.Enabled = True
                Else
                    ' Non-managers are forced to their own ID and cannot type another, so every
                    ' later query built from txtEmpProj.Text targets them.
                    Me.txtEmpProj.Text = Session("gs_UserID")
                    Me.txtEmpProj.ReadOnly = True
                End If
            End If

            ' Under project control the text-changed handler is replayed on every render, with
            ' Nothing as its EventArgs, so its effects are reapplied for the box's current value
            ' even when no text change fired.
            If (Not Session("UseProjectCtrl") Is Nothing) AndAlso Session("UseProjectCtrl") = "True" Then
                txtEmpProj_TextChanged(txtEmpProj, Nothing)

            End If

        End If

        Dim myEEID As String = String.Empty
        Dim myPID As String = String.Empty


        ' The ID is URL-encoded first and then escaped for JavaScript, because it is pasted into a
        ' query string inside single-quoted script in the popup handlers below.
        myEEID = System.Web.HttpUtility.JavaScriptStringEncode(System.Web.HttpUtility.UrlEncode(txtEmpProj.Text))
        ' The employee and project popups get an empty cPID; only the expense popup passes a
        ' project, taken from the client-side currentProjectValue.
        myPID = ""

        ' Same user gate as above, so a supervisor skips this lookup and keeps whatever view was
        ' chosen.
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
            ' Single quotes are doubled so an ID such as O'Neil becomes O''Neil inside the SQL
            ' literal.
            Dim ssql As String = "SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj.Text, "'", "''") & "';"
            Dim tempSub As String

            tempSub = gf_ExecuteQueryScalar(ssql, Session("cnGlobal"))
            ' isSub picks the view: "0" selects the employee view (index 0), any other value the
            ' vendor view (index 1), and an empty result, such as no matching employee, leaves the
            ' dropdown untouched.
            If tempSub <> "" Then
                If tempSub = "0" Then
                    cmbViewBy.SelectedIndex = 0
                Else
                    cmbViewBy.SelectedIndex = 1
                End If
            End If
        End If


        ' Index 0 wires the popups with ReqObj=0 and the employee label, index 1 with ReqObj=2 and
        ' the vendor label; any other index leaves both popups unwired. In each branch txtBx=1
        ' targets the employee box and txtBx=2 a project cell.
        If Me.cmbViewBy.SelectedIndex = 0 Then
            Me.lblEmpProj.Text = Session("gs_Employee_CusLabels_0")

            ' The popup carries the manager and read-all session flags, the encoded employee ID,
            ' the project-control flag and the filter checkbox state, and names txtEmpProj as the
            ' box to fill.
            Me.lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & myEEID & "&CRul=True" & "&cPID=" & myPID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
            ' currentProjectCell is concatenated on the client when the link is clicked, so the
            ' popup targets whichever grid cell that variable names at that moment.
            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & myEEID & "&CRul=True" & "&cPID=" & myPID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")

        ElseIf Me.cmbViewBy.SelectedIndex = 1 Then
            Me.lblEmpProj.Text = Session("VNDRCustonLabel")
            Me.lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & myEEID & "&CRul=True" & "&cPID=" & myPID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj" & "&flts=" & chkFilters.Checked & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")
            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & myEEID & "&CRul=True" & "&cPID=" & myPID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")

        End If
        ' Unlike the other popups, ReqObj here is the view index itself, cPID comes from the
        ' client's currentProjectValue, and the trailing return false stops the click from posting
        ' back.
        lstExpense.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?frm=st&txtBx=4&ReqObj=" & Me.cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_ELAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giELReadAllEmpData") & "&cEID=" & myEEID & "&CRul=True" & "&cPID=' + currentProjectValue + '&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentExpenseCell + '" & "&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giEL_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();return false;")


        Dim ViewByCount As Integer
        ViewByCount = gridELSimple.Rows.Count
        Dim TotalTop As String
        Dim TableTop As Integer = 140
        Dim rowheight As Integer = 25
        Dim bottomPadding As Integer = 80
        ' The totals panel sits below the grid: a 140px table top plus 25px per grid row plus 80px
        ' padding, so 10 rows give 140 + 250 + 80 = 470px.
        TotalTop = TableTop + (rowheight * ViewByCount) + bottomPadding

        pnlTotal.Style("top") = TotalTop & "px"

        ' A system-wide DoNotShowTotalsSys of True hides the panel and disables the checkbox; when
        ' that key is False or absent, the user's checkbox decides.
        If Not Session("DoNotShowTotalsSys") Is Nothing Then
            If Session("DoNotShowTotalsSys") = True Then
                Me.chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style("visibility") = "hidden"
                pnlTotal.Style("display") = "none"
            Else

                If chkShowTotals.Checked = True Then
                    pnlTotal.Style("visibility") = "visible"
                    pnlTotal.Style("display") = "block"
                Else
                    pnlTotal.Style("display") = "none"
                End If
            End If
        Else
            If chkShowTotals.Checked = True Then
                pnlTotal.Style("visibility") = "visible"
                pnlTotal.Style("display") = "block"
            Else
                pnlTotal.Style("display") = "none"
            End If
        End If

    End Sub
#End Region

#Region " Functions "
    ''' <summary>
    ''' Checks one edited grid cell and writes it back through ExpenseEntry. It returns False with
    ''' rtnMessage set when the date is outside the allowed window or no cost is available, False
    ''' with no message for a disallowed negative, and the UpdateExpenseEntry result on save; any
    ''' path that reaches the end returns the default False.
    ''' </summary>
    Private Function updateExpenseLog(ByVal pDate As String, ByVal pUnits As String, ByVal pCost As String, ByVal pExpense As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pELDescription As String, ByVal pELID As String, ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String, ByVal pMoreOptionsVal As String) As Boolean

        Dim pELDate As String
        pELDate = pDate

        Dim lb_TEAllowZeroHourEntry As Boolean = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "1", False, "")

        ' A blank units cell counts as one unit; entered values are converted from US notation to
        ' the system decimal format before CDbl parses them further down.
        If pUnits <> "" Then
            'convert the unit into currency system settings 
            pUnits = gf_ConvertUSNumToGlobalDecimal(pUnits)
        Else
            pUnits = "1"
        End If

        If pCost <> "" Then
            'convert the cost into currency system settings
            pCost = gf_ConvertUSNumToGlobalDecimal(pCost)
        Else
            'keep empty so the expense's default cost is used below
            pCost = String.Empty
        End If

        Dim DtCheck As DateInterval = DateInterval.Day
        Dim DtTE As DateTime = CType(pELDate, DateTime)    'We Parse the Date into Stardard
        Dim DtSchuduled As DateTime = Now()     'We get the current date of the System
        Dim intDiff As Integer
        ' intDiff counts days from the entry date to today: an entry three days old gives 3, one
        ' dated two days ahead gives -2. Today is cut to its short date so the time of day does
        ' not count.
        intDiff = DateDiff(DtCheck, DtTE, CDate(DtSchuduled.ToShortDateString()), Microsoft.VisualBasic.FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)    'We get the difference between the Date in the TE with the Current Date
        Dim sMessage As String
        ' The window checks are skipped entirely when the user may adjust dates beyond the system
        ' settings.
        If Session("giELAdjustDateBeyondSystemSettings") = False Then       ' only if adjustment should not be made beyond system settings
            Dim oldExpensedays As Integer = CInt(Session("DATE_ENT_OLDER_EXP"))
            Dim futureExpensedays As Integer = CInt(Session("DATE_ENT_GREATER_EXP"))
            Select Case intDiff     ' an expense entry can only be in the past or present cannot be in the future
                Case 0          ' if the date entered is todays date then no problem
                Case Is > 0
                    ' With DATE_ENT_OLDER_EXP = 30, an entry 30 days old passes and one 31 days
                    ' old is rejected.
                    If intDiff <= oldExpensedays Then     ' if the difference is positive, it should be less than old expense setting
                    Else
                        ' send an error message for the difference in dates that they are attempting 
                        sMessage = "Your security settings restrict you from recording a expense entry " & "\n"
                        sMessage += "that is more than " & CStr(oldExpensedays) & " days old."
                        rtnMessage = sMessage
                        Return False   ' False Time Expense Older Than Date Settings
                    End If
                Case Is < 0
                    ' The negative difference is flipped before comparing, so with
                    ' DATE_ENT_GREATER_EXP = 7 an entry 7 days ahead passes and 8 days ahead
                    ' fails.
                    If -(intDiff) <= futureExpensedays Then       ' if the difference is negative it should be less than the future expense setting
                    Else
                        sMessage = "Your security settings restrict you from recording a expense entry " & "\n"
                        sMessage += "that is more than " & CStr(futureExpensedays) & " days in advance."
                        rtnMessage = sMessage
                        Return False   ' False Time Expense Newion Than Date Settings
                    End If
            End Select
        End If

        ' Unless negatives are allowed, a negative unit count or a negative entered cost rejects
        ' the update, and rtnMessage is left as it was.
        If Session("AllowNegTE") = False And (pUnits < 0 Or (pCost <> "" AndAlso pCost < 0)) Then
            Return False
        End If

        ' rtnMessage is ByRef, so a message the caller already carries also blocks the save.
        If rtnMessage <> "" Then
            Return False
        End If

        Dim pExpenseOld As String
        pExpenseOld = pExpense   ' This is because the program was failing to UPDATE the EL When Amount mode was in use

        ' The database type follows the session's data provider: JET means MS Access, anything
        ' else SQL.
        Dim objELLog As ExpenseEntry
        'CHANGES REGARDING HARD CODE OF sql IN ADD EXPENSE.
        If Session("gs_DataProvider").ToString().ToUpper() = "JET" Then
            objELLog = New ExpenseEntry(Session("cnGlobal"), DataBaseType.MSAccess)
        Else
            objELLog = New ExpenseEntry(Session("cnGlobal"), DataBaseType.SQL)

        End If


        objELLog.ELID = pELID
        objELLog.GetExpenseEntryDetails("")
        ' Employee and project rows are attached as lookup tables for the entry, with quotes
        ' doubled as in the other queries.
        objELLog.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
        objELLog.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)

        Dim tempUnits As Double = objELLog.Units

        'If Vendor ez TE is enabled, it should allow user to select any defined expense

        If objELLog.ExpenseID = pExpense Then
            ' Both branches load the expense row. Only when the code differs from the entry's
            ' current ExpenseID are the three tax rates and the billable flag reset from that
            ' expense, with a null rate becoming 0.
            objELLog.ExpenseTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
        Else
            objELLog.ExpenseTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Expense WHERE ExpID='" & Replace(pExpense, "'", "''") & "'", 0, 10, 10, False)
            If objELLog.ExpenseTable IsNot Nothing Then
                If Not IsDBNull(objELLog.ExpenseTable.Rows(0)("Tax1_Rate")) Then
                    objELLog.Tax1 = CDbl(objELLog.ExpenseTable.Rows(0)("Tax1_Rate"))
                Else
                    objELLog.Tax1 = 0.0
                End If
                If Not IsDBNull(objELLog.ExpenseTable.Rows(0)("Tax2_Rate")) Then
                    objELLog.Tax2 = CDbl(objELLog.ExpenseTable.Rows(0)("Tax2_Rate"))
                Else
                    objELLog.Tax2 = 0.0
                End If
                If Not IsDBNull(objELLog.ExpenseTable.Rows(0)("Tax3_Rate")) Then
                    objELLog.Tax3 = CDbl(objELLog.ExpenseTable.Rows(0)("Tax3_Rate"))
                Else
                    objELLog.Tax3 = 0.0
                End If
                objELLog.Billable = CInt(objELLog.ExpenseTable.Rows(0)("ExpBillable"))

                ' The cached AJAX expense list can override the billable flag. Its rows are
                ' matched with LIKE on the entry's ExpenseID followed by the " |. " separator, and
                ' the text of the matched row is split on that separator.
                If Not Session("ExpenseTableAJAX") Is Nothing Then
                    Dim dtwithOutCompliance As DataTable = CType(Session("ExpenseTableAJAX"), DataTable)
                    If Not dtwithOutCompliance Is Nothing Then
                        Dim findRows() As DataRow = dtwithOutCompliance.Select("ID Like '" & Replace(objELLog.ExpenseID, "'", "''") & " |. %'")
                        If Not findRows Is Nothing Then
                            If findRows.Length > 0 Then
                                Dim strDescArray() As String

                                ' A two-column row holds the separated text in its second column;
                                ' otherwise it is in the first.
                                If findRows(0).ItemArray.Length = 2 Then
                                    strDescArray = Split(findRows(0)(1).ToString(), " |. ")
                                Else
                                    strDescArray = Split(findRows(0)(0).ToString(), " |. ")
                                End If

                                If strDescArray.Length > 0 Then '" |. " is a unequine string to seperate ID from Description
                                    ' For example, "A1 |. Taxi |. NB" splits into three parts, and
                                    ' the third part, NB, sets billable to 0; any other third part
                                    ' makes the expense billable.
                                    If strDescArray(2).ToString.Trim = "NB" Then
                                        objELLog.Billable = 0
                                    Else
                                        objELLog.Billable = True
                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' When description editing is not allowed, the expense's own description replaces whatever
        ' the grid sent.
        If Session("gi_ELAllowDescriptionEdit") = True Then
            objELLog.Description = pELDescription
        Else
            objELLog.Description = CStr(objELLog.ExpenseTable.Rows(0)("ExpDescription"))
        End If

        'Start Fix -> To update the Units & Cost if in Amount Mode
        If pUnits <> "" Then
            objELLog.Units = CDbl(pUnits)
        Else
            objELLog.Units = 1
        End If

        If pCost <> "" Then
            objELLog.ELCost = CDbl(pCost)
        Else
            ' With no entered cost, the expense's default ExpCost is used; a null or zero default
            ' stops the save with a message asking the user to switch to amount mode.
            If IsDBNull(objELLog.ExpenseTable.Rows(0)("ExpCost")) OrElse objELLog.ExpenseTable.Rows(0)("ExpCost") = 0 Then
                rtnMessage = "The highlighted items have zero cost value. Please enter the approporiate cost value by switching to amount mode"
                Return False
            End If
            objELLog.ELCost = CDbl(objELLog.ExpenseTable.Rows(0)("ExpCost"))
        End If

        'End Fix

        '100612 corrected issue in this 4 lines of code 
        If objELLog.ELPosted <> 0 AndAlso Session("gi_ELAllowPostedEdit") = False Then
        Else

            ' This branch runs unless the entry is posted and editing posted entries is
            ' disallowed; in that case nothing is saved and the function returns False.
            objELLog.ELDate = CDate("#" & pELDate & "#")
            objELLog._ELNewEntry = False

            ' The memo is replaced only when the client reports it changed; otherwise the memo
            ' already on the object is kept.
            If pMemoUpdated = True Then
                objELLog.Memo = pMemo
            End If

            objELLog.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly

            If pMoreOptionsVal <> "" Then
                Dim owordArrayMoreOptions() As String

                ' The parts are Reimbursable, Paid, Xtra, ApprovalStatus and Billable, in the
                ' order the ELMoreOptions column is built in fp_Refresh; an empty or "undefined"
                ' part becomes 0. For example, "0|-1|0|2|-1|N" gives paid -1, approval 2 and
                ' billable -1, which marks the entry posted and sets DatePaid.
                owordArrayMoreOptions = pMoreOptionsVal.Split("|")

                objELLog.Reimbursable = CInt(IIf(owordArrayMoreOptions(0) = "" Or owordArrayMoreOptions(0) = "undefined", 0, owordArrayMoreOptions(0)))
                objELLog.ELPaid = CInt(IIf(owordArrayMoreOptions(1) = "" Or owordArrayMoreOptions(1) = "undefined", 0, owordArrayMoreOptions(1)))
                objELLog.ELXtra = CInt(IIf(owordArrayMoreOptions(2) = "" Or owordArrayMoreOptions(2) = "undefined", 0, owordArrayMoreOptions(2)))
                objELLog.ApprovalStatus = CInt(IIf(owordArrayMoreOptions(3) = "" Or owordArrayMoreOptions(3) = "undefined", 0, owordArrayMoreOptions(3)))
                ' The Billable from this string overrides the value set from the expense above.
                objELLog.Billable = CInt(IIf(owordArrayMoreOptions(4) = "" Or owordArrayMoreOptions(4) = "undefined", 0, owordArrayMoreOptions(4)))
                ' Approval status 2 is the only value that marks the entry as posted.
                If objELLog.ApprovalStatus = 2 Then
                    objELLog.ELPosted = True
                Else
                    objELLog.ELPosted = False
                End If
            End If

            ' Paid is stored as -1 for true, and the paid date then becomes the entry date.
            If (objELLog.ELPaid = -1) Then
                objELLog.DatePaid = CDate("#" & pELDate & "#")
            End If

            ' Entries dated on or before the session closing date are refused with a browser alert
            ' and fall through to return False; only later dates reach UpdateExpenseEntry, whose
            ' result is returned.
            If (CType(pELDate, Date) > (Session("gs_ClosingDate"))) Then
                Return objELLog.UpdateExpenseEntry()
            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Page), "Alert Message", "<script language=Javascript> alert('Expense Entry with date prior to the closing date cannot be updated.'); </script>")
            End If


        End If


    End Function
#End Region

End Class
