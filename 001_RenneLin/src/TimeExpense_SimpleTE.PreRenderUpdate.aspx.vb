' Prepares the time-entry page before each render and saves edits to a single time entry.
' Page_PreRender reads many Session flags to decide whether project control applies, whether the
' employee box is editable, and which view mode applies. The view mode comes from the Employee
' row's isSub value. It then builds JavaScript that opens frmList.aspx pick-lists with those flags
' in the query string, and it places and shows or hides the totals panel. updateTimeEntry checks
' the hours and the date against Session limits, loads the stored entry into a TimeEntry object,
' overlays the new values, and saves only when the date falls after the closing date.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Imports System.Web

Imports System.Web.HttpContext


Partial Public Class TimeExpense_SimpleTE
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState



    ''' <summary>
    ''' Runs after postback event handlers, so txtEmpProj and cmbViewBy already hold this request's
    ''' values when the links are built from them.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If Session("STC_TempProjectID_PC") IsNot Nothing Then
            ' Recomputed on every render while a temporary project ID is in Session; when that key
            ' is Nothing, UseProjectCtrl keeps whatever an earlier request stored.
            Session("UseProjectCtrl") = gf_IsProjectControlON(Session("STC_TempProjectID_PC").ToString().Trim(), CType(Session("cnGlobal"), OleDbConnection))
        End If
        ' The SUPERVISOR account (matched case-insensitively) and an empty user ID skip the
        ' employee lock-down and the project-control refresh.
        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
            If Session("giTERUDNUrTEs") = False Then
                ' When giTERUDNUrTEs is False, an employee manager may pick any employee through
                ' the list button; everyone else is pinned to their own user ID in a read-only
                ' box.
                If Session("gi_TEAllow_RUD_EmpMNGR") = True Then
                    txtEmpProj.Enabled = True
                    lstcmbEmp1.Visible = True
                Else
                    txtEmpProj.Text = Session("gs_UserID")
                    txtEmpProj.ReadOnly = True
                End If
            End If
            If Session("UseProjectCtrl") IsNot Nothing Then
                If Session("UseProjectCtrl") = "True" Then
                    ' Calls the text-changed handler directly with Nothing as event args, so its
                    ' logic runs on every render while project control is "True", not only when
                    ' the text actually changes.
                    txtEmpProj_TextChanged(txtEmpProj, Nothing)
                End If
            End If
        End If
        Dim strEmpMNGR_EmpID As String = String.Empty
        Dim strEmpMNGR_ProjectID As String = String.Empty
        ' The ID goes into a query string that sits inside a single-quoted JavaScript literal, so
        ' it is URL-encoded first and then JavaScript-escaped; for example "A B" becomes "A+B".
        strEmpMNGR_EmpID = HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(txtEmpProj.Text))
        ' The project filter in the pick-list URLs is always sent empty from here.
        strEmpMNGR_ProjectID = ""

        If Session("gs_UserID") <> "" AndAlso Not Session("gs_UserID").ToString().ToUpper() = "SUPERVISOR" Then
            ' Single quotes in the typed ID are doubled so they stay inside the SQL string
            ' literal.
            Dim strQuery As String = "SELECT isSub FROM Employee WHERE EmployeeID='" & Replace(txtEmpProj.Text, "'", "''") & "';"
            Dim isSub_Result As String = gf_ExecuteQueryScalar(strQuery, Session("cnGlobal"))
            ' An empty result leaves the current view mode alone; "0" selects view 0 and any other
            ' value selects view 1, overriding what the user picked.
            If Not isSub_Result = "" Then
                If isSub_Result = "0" Then
                    cmbViewBy.SelectedIndex = 0
                Else
                    cmbViewBy.SelectedIndex = 1
                End If
            End If
        End If
        ' Views 0 and 1 build the same pick-list links and differ only in the label's Session key
        ' and in ReqObj (0 versus 2); any other index leaves the label and these links unchanged.
        If (cmbViewBy.SelectedIndex = 0) Then
            lblEmpProj.Text = CType(Session("gs_Employee_CusLabels_0") & ":", String)
            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & strEmpMNGR_EmpID & "&CRul=True" & "&cPID=" & strEmpMNGR_ProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "','List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")

            ' The ' + currentProjectCell + ' fragment closes the JavaScript string, so the target
            ' textbox name is read from the page's script variable at click time rather than fixed
            ' on the server.
            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=0&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" + strEmpMNGR_EmpID + "&CRul=True" & "&cPID=" & strEmpMNGR_ProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")
            ' Sets the HiddenF1 field to 1 when the project link is clicked, before the href
            ' script opens the list.
            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")


        ElseIf (cmbViewBy.SelectedIndex = 1) Then
            lblEmpProj.Text = CType(Session("VNDRCustonLabel") & ":", String)
            lstcmbEmp1.Attributes.Add("onclick", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=1&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & strEmpMNGR_EmpID & "&CRul=True" & "&cPID=" & strEmpMNGR_ProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=txtEmpProj&flts=" & chkFilters.Checked & "' ,'List_Form','status=1,top=20,left=70,toolbar=0,width=590,height=610,scrollbars=1,resizable=0')")

            lstProject.Attributes.Add("href", "javascript:OpenCustomizedPage('frmList.aspx?frm=st&txtBx=2&ReqObj=2&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" + strEmpMNGR_EmpID + "&CRul=True" & "&cPID=" & strEmpMNGR_ProjectID & "&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentProjectCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=0')")

            lstProject.Attributes.Add("onclick", "javascript:document.getElementById('HiddenF1').value=1")

        End If

        ' ReqObj here is the raw view index (0 or 1), and cPID comes from the client variable
        ' currentProjectValue at click time; returning false stops the default click action after
        ' the window opens.
        lstActivity.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?frm=st&txtBx=3&ReqObj=" & cmbViewBy.SelectedIndex & "&EmpMNGR=" & Session("gi_TEAllow_RUD_EmpMNGR") & "&TERUDNUrTEs=" & Session("giTERUDNUrTEs") & "&cEID=" & strEmpMNGR_EmpID & "&CRul=True" & "&cPID=' + currentProjectValue + '&PC=" & Session("UseProjectCtrl") & "&reqtextbxName=' + currentActivityCell + '&flts=" & chkFilters.Checked & "&SkipEmployeeControl=" & Session("giTE_SkipEmployeeControl") & "','List_Form','status=1,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();return false;")

        Dim strtopValue As String = ""
        ' Puts the totals panel below the grid at 215px plus a per-row height that depends on the
        ' browser: 25 for IE other than 6.0, 27 for IE 6.0 and for APPLEMAC-SAFARI, 22 for all
        ' others. For example, 4 rows in IE 8 give 315px, and in another browser 303px.
        If Request.Browser.Browser.ToString.ToUpper = "IE" Or Request.Browser.Browser.ToString.ToUpper = "APPLEMAC-SAFARI" Then
            If Request.Browser.Browser.ToString.ToUpper = "IE" And Not (Request.Browser.Version = "6.0") Then
                strtopValue = CType(215 + (gridTESimple.Rows.Count() * 25), String)
            Else
                strtopValue = CType(215 + (gridTESimple.Rows.Count() * 27), String)
            End If
        Else
            strtopValue = CType(215 + (gridTESimple.Rows.Count() * 22), String)
        End If

        pnlTotal.Style("top") = strtopValue & "px"

        ' When DoNotShowTotalsSys is True, totals are forced off and the checkbox is disabled;
        ' otherwise, or when the key is absent, the checkbox alone decides.
        If Me.Session("DoNotShowTotalsSys") IsNot Nothing Then
            If Me.Session("DoNotShowTotalsSys") = True Then
                chkShowTotals.Enabled = False
                chkShowTotals.Checked = False
                pnlTotal.Style("visibility") = "hidden"
                pnlTotal.Style("display") = "none"

            Else
                If chkShowTotals.Checked = True Then
                    pnlTotal.Style("visibility") = "visible"
                    pnlTotal.Style("display") = "block"
                Else
                    ' Only display is changed when hiding, so the visibility value stays as it
                    ' was.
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

    ''' <summary>
    ''' Returns True only through UpdateTimeEntry. Every other exit returns False: a zero-hour
    ''' entry, an out-of-window date, negative hours, an approved entry that may not be edited, or a
    ''' date on or before the closing date. rtnMessage is ByRef and must come in empty, or the
    ''' function returns False at the message check.
    ''' </summary>
    Private Function updateTimeEntry(ByVal pDate As String, ByVal pHours As String, ByVal pActivity As String, ByVal pEmployee As String, ByVal pProject As String, ByVal pTEDescription As String, ByVal pTEID As String, _
                                     ByRef rtnMessage As String, ByVal pMemoUpdated As Boolean, ByVal pMemo As String, ByVal pBillable As Integer, ByVal pTEOT As Integer, ByVal pTEXtra As Integer) As Boolean
        Dim dateValue As String = pDate
        ' The setting defaults to "0", which converts to False, so zero-hour entries are refused
        ' unless the setting is turned on.
        Dim allowzerohourEntry As Boolean = CType(gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, ""), Boolean)
        ' Empty hours become "0", which then falls under the zero-hour rule; non-empty hours go
        ' through gf_ConvertUSNumToGlobalDecimal before the Double conversions below.
        If pHours <> "" Then
            pHours = CType(gf_ConvertUSNumToGlobalDecimal(pHours), String)
        Else
            pHours = "0"
        End If
        If allowzerohourEntry = False And CType(pHours, Double) = 0 Then
            ' Only sets the message; control falls through to End Function, so the result is the
            ' default False.
            rtnMessage = " Zero hour Time Entry is not allowed."
        Else

            Dim intervalType As DateInterval = DateInterval.Day
            ' The DateDiff result is today minus the entry date
            ' in whole days: an entry three days old gives 3, and one two days ahead gives -2.
            Dim daysSinceEntry As Integer = DateDiff(intervalType, CType(dateValue, Date), CType(Now.ToShortDateString(), Date))
            ' Users with giTEAdjustDateBeyondSystemSettings True skip both date-window checks.
            If Session("giTEAdjustDateBeyondSystemSettings") = False Then
                Dim security_days_prior As Integer = CType(Session("DATE_ENT_OLDER"), Integer)
                Dim security_days_after As Integer = CType(Session("DATE_ENT_GREATER"), Integer)
                ' Both limits are inclusive. With DATE_ENT_OLDER = 7, an entry 7 days old passes
                ' and one 10 days old is rejected. With DATE_ENT_GREATER = 3, an entry 2 days
                ' ahead gives -2, which negates to 2, and 2 <= 3 passes.
                Select Case daysSinceEntry
                    Case 0 'Date Entered
                    Case Is > 0
                        If daysSinceEntry <= security_days_prior Then
                            'do nothing, date is ok
                        Else
                            'date prior to allowed date
                            Dim strmsg As String = "Your security settings restrict you from recording a time entry \n"
                            strmsg = strmsg & "that is more than " & security_days_prior & " days old."
                            rtnMessage = strmsg
                            Return False
                        End If
                    Case Is < 0
                        If (0 - daysSinceEntry) <= security_days_after Then
                            'do nothing, date is ok
                        Else
                            Dim strmsg As String = "Your security settings restrict you from recording a time entry \n"
                            strmsg = strmsg & "that is more than " & security_days_after & " days in advance."
                            rtnMessage = strmsg
                            Return False
                        End If
                End Select
            End If


            ' Negative hours are refused without setting a message when AllowNegTE is False.
            If (Session("AllowNegTE") = False) And ((CType(pHours, Double) < 0) Or (CType(pHours, Double) < 0)) Then
                Return False
            Else
                If rtnMessage <> "" Then
                    Return False
                Else
                    ' Refreshes the default vacation, sick, holiday and comp activity codes in
                    ' Session from settings, using defaults such as "GEN:VAC" when a setting is
                    ' absent.
                    Session("gs_DefaultGENVAC") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False, "")
                    Session("gs_DefaultGENSICK") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False, "")
                    Session("gs_DefaultGENHOL") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False, "")
                    Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False, "")

                    Dim ts As RenneLin.DORVEDOR_TimeEntry.TimeEntry
                    ' The JET provider maps to the MSAccess database type; any other provider maps
                    ' to SQL.
                    If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                        ts = New RenneLin.DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), RenneLin.BQENUMS.DORVEDOR_DataBaseType.MSAccess)
                    Else
                        ts = New RenneLin.DORVEDOR_TimeEntry.TimeEntry(Session("cnGlobal"), RenneLin.BQENUMS.DORVEDOR_DataBaseType.SQL)
                    End If
                    ts.TEID = pTEID
                    ' Loads the stored entry by ID, so fields not overwritten below keep their
                    ' saved values.
                    ts.GetTimeEntryDetails("")

                    If (cmbViewBy.SelectedIndex = 0) Or (cmbViewBy.SelectedIndex = 1) Then
                        ' Employee and project rows are fetched by ID with quotes doubled, and are
                        ' the same in every view mode.
                        ts.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                        ts.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
                    Else
                        ts.EmployeeTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Employee WHERE EmployeeID='" & Replace(pEmployee, "'", "''") & "'", 0, 10, 10, False)
                        ts.ProjectTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Project WHERE ProjectID='" & Replace(pProject, "'", "''") & "'", 0, 10, 10, False)
                    End If
                    ts.EvaluateTEBillableOnly = fb_EvaluateTEBillableOnly
                    ' Captures the stored hours before they are overwritten below; UpdateTimeEntry
                    ' receives this value.
                    Dim oldTEHour As Double = ts.aHours
                    ' An unchanged activity only reloads its row; a changed activity also resets
                    ' the three tax rates and Billable from that activity.
                    If ts.ActivityID = pActivity Then
                        ts.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
                    Else
                        ts.ActivityTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), "Select * FROM Activity WHERE ActivityID='" & Replace(pActivity, "'", "''") & "'", 0, 10, 10, False)
                        'to get activity tax
                        If ts.ActivityTable IsNot Nothing Then
                            ' Reads the first activity row; DBNull tax rates become 0.
                            If Not IsDBNull(ts.ActivityTable.Rows(0).Item("Tax1_Rate")) Then
                                ts.Tax1 = CType(ts.ActivityTable.Rows(0).Item("Tax1_Rate"), Double)
                            Else
                                ts.Tax1 = 0.0
                            End If
                            If Not IsDBNull(ts.ActivityTable.Rows(0).Item("Tax2_Rate")) Then
                                ts.Tax2 = CType(ts.ActivityTable.Rows(0).Item("Tax2_Rate"), Double)
                            Else
                                ts.Tax2 = 0.0
                            End If
                            If Not IsDBNull(ts.ActivityTable.Rows(0).Item("Tax3_Rate")) Then
                                ts.Tax3 = CType(ts.ActivityTable.Rows(0).Item("Tax3_Rate"), Double)
                            Else
                                ts.Tax3 = 0.0
                            End If
                            ts.Billable = CType(ts.ActivityTable.Rows(0).Item("ActivityBillable"), Integer)
                            If Session("TcSTActivityTableAJAX") IsNot Nothing Then
                                Dim dtActivity As DataTable = Session("TcSTActivityTableAJAX")
                                If dtActivity IsNot Nothing Then
                                    ' Searches the cached activity list for IDs starting with the
                                    ' activity ID followed by " |. ". Two-column rows use their
                                    ' second column and others their first, and that text is split
                                    ' on " |. ". A third part equal to "NB" sets Billable to 0,
                                    ' and anything else sets it to -1; for example "X |. Y |. NB"
                                    ' gives 0.
                                    Dim SelRows As DataRow() = dtActivity.Select("ID Like '" & Replace(ts.ActivityID, "'", "''") & " |. %'")
                                    If SelRows IsNot Nothing AndAlso SelRows.Length > 0 Then
                                        Dim spArr As Array
                                        If SelRows(0).ItemArray.Length = 2 Then
                                            spArr = Split(CType(SelRows(0)(1), String), " |. ")
                                        Else
                                            spArr = Split(CType(SelRows(0)(0), String), " |. ")
                                        End If
                                        If spArr.Length > 0 Then
                                            If spArr(2).ToString.Trim = "NB" Then
                                                ts.Billable = 0
                                            Else
                                                ts.Billable = -1
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' The caller's description is kept only when description editing is allowed;
                    ' otherwise the activity's own description replaces it.
                    If Me.Session("gi_TEAllowDescriptionEdit") = True Then
                        ts.Description = pTEDescription
                    Else
                        ts.Description = CType(ts.ActivityTable.Rows(0).Item("ActivityDescription"), String)
                    End If

                    ts.IsOverTime = pTEOT <> 0

                    ts.ExtraWork = pTEXtra

                    ' Assigned after the activity lookup, so the caller's billable flag is the
                    ' value that is saved.
                    ts.Billable = pBillable
                    ts.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = CType(Me.Session("IGNORE_OTRatesFor_COMP_VAC_SICK_HOL"), Boolean)
                    If pHours <> "" Then
                        ts.aHours = CType(pHours, Double)
                        ts.TEHours = CType(pHours, Double)
                    End If
                    ' An empty increment is stored back into Session as "0.25", so later calls see
                    ' that default too.
                    If Me.Session("MinTimeIncrement") = "" Then
                        Me.Session("MinTimeIncrement") = "0.25"
                    End If
                    ts.MinimumTimeIncrement = Convert.ToDouble(CType(gf_ConvertUSNumToGlobalDecimal(CType(Me.Session("MinTimeIncrement"), String)), Decimal))
                    ' An approved entry without gi_TEAllowPostedEdit exits with False and no
                    ' message.
                    If ts.IsApproved Then
                        If Session("gi_TEAllowPostedEdit") = False Then
                            Exit Function
                        End If
                    End If

                    ts.TEDate = CType("#" & dateValue & "#", Date)

                    ' The memo is replaced only when the caller marks it as updated, so otherwise
                    ' the stored memo is kept.
                    If pMemoUpdated = True Then
                        ts.Memo = pMemo
                    End If

                    ' The entry date must be strictly after the closing date; an entry dated on
                    ' the closing date itself gets the alert script and returns False.
                    If CType(dateValue, Date) > Session("gs_ClosingDate") Then
                        Return ts.UpdateTimeEntry(oldTEHour)
                    Else
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(TimeExpense_SimpleTE), "Alert Message", "<script language=Javascript> alert('Time Entries with date prior to the closing date cannot be updated.'); </script>")
                    End If

                End If
            End If
        End If
    End Function

End Class
