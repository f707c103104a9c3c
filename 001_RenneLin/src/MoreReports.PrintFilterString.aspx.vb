Imports RenneLin.mdlReports
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Handles a change in any of the four field lists for slots 3 to 6. The sender is the list
    ''' that changed, and that same list is passed on to fp_FillCombos.
    ''' </summary>
    Protected Sub cmbField3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbField3.SelectedIndexChanged, cmbField4.SelectedIndexChanged, cmbField5.SelectedIndexChanged, cmbField6.SelectedIndexChanged
        If CType(sender, DropDownList).SelectedValue IsNot Nothing Then
            Call fp_FillCombos(CType(sender, DropDownList))
        End If
    End Sub

    ''' <summary>
    ''' Copies the start and end of the date preset chosen in cmbDate1 into the From and To month,
    ''' day and year boxes of date slot 1, then switches the slot's filter check box to match the
    ''' preset.
    ''' </summary>
    Protected Sub cmbDate1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDate1.SelectedIndexChanged
        '- Date/Time Fields : Uses the Dropdown List box to set the date ranges
        On Error Resume Next
        Dim StartDate As Date
        Dim EndDate As Date
        ' gp_selStaticDate returns both dates through its ByRef arguments. Under On Error Resume
        ' Next a failing statement is skipped and the next one runs, so the check box below is
        ' still set even if an earlier step fails.
        gp_selStaticDate(cmbDate1.Text, StartDate, EndDate)

        ' Each date part is an Integer that becomes text on assignment. For example, 5 March fills
        ' the boxes with "3", "5" and the year, with no leading zeros.
        ddFromMonth1.Text = StartDate.Month
        ddFromDay1.Text = StartDate.Day
        ddFromYear1.Text = StartDate.Year

        ddToMonth1.Text = EndDate.Month
        ddToDay1.Text = EndDate.Day
        ddToYear1.Text = EndDate.Year

        ' - Deselects the check boxes if the All Dates option is selected and selects them
        ' - for the other static Date choices
        If cmbDate1.Text = "All Dates" Then
            ' With FilterCheck1 cleared, ff_FilterStringNET adds no condition for date slot 1. Any
            ' other preset switches the condition on.
            FilterCheck1.Checked = False
        Else
            FilterCheck1.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Same steps as cmbDate1_SelectedIndexChanged, for date slot 2: it reads cmbDate2, fills the
    ''' boxes ending in 2 and sets FilterCheck2.
    ''' </summary>
    Protected Sub cmbDate2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbDate2.SelectedIndexChanged
        '- Date/Time Fields : Uses the Dropdown List box to set the date ranges
        On Error Resume Next
        Dim StartDate As Date
        Dim EndDate As Date

        gp_selStaticDate(cmbDate2.Text, StartDate, EndDate)

        ddFromMonth2.Text = StartDate.Month
        ddFromDay2.Text = StartDate.Day
        ddFromYear2.Text = StartDate.Year

        ddToMonth2.Text = EndDate.Month
        ddToDay2.Text = EndDate.Day
        ddToYear2.Text = EndDate.Year

        ' - Deselects the check boxes if the All Dates option is selected and selects them
        ' - for the other static Date choices
        If cmbDate2.Text = "All Dates" Then
            ' "All Dates" turns off date slot 2, so no date 2 condition is added to the formula.
            FilterCheck2.Checked = False
        Else
            FilterCheck2.Checked = True
        End If

    End Sub

    ' ********************************************************************************************************************
    ' - PRINT PROCEDURE - calls the gp_printreportnet function to preview the report
    ' ********************************************************************************************************************
    Private Sub fp_Print(ByRef PRorPV As String)
        ' Stays Nothing when the session holds no ds_Filters, and is then passed as Nothing to
        ' gp_PrintReportNET.
        Dim lo_Filters As DataSet = Nothing
        ' Always True, and used as the second Case value below, so a checked QueryAndOption
        ' matches that Case.
        Dim lb_AppFilters As Boolean = True

        ' The label must contain ".rpt" in any letter case. If it does not, an alert script is
        ' registered and nothing else happens.
        If lblReportName.Text.ToUpper().IndexOf(".RPT") < 0 Then
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('Please select a report before previewing it.'); </script>")
            Exit Sub
        End If

        gs_ReportDir = Server.MapPath("..\Reports")

        Dim lb_Append As Boolean = False

        Dim ls_ActiveReport As String = Trim(lblReportName.Text) & ""
        If ls_ActiveReport = "" Then
            Exit Sub
        End If
        ' The report directory and the label text are joined as they stand, with no separator
        ' added between them.
        Dim ls_ReportFile As String = gs_ReportDir & ls_ActiveReport

        'check the value of the append option
        If chkAppend.Checked = True Then
            ' Passed straight to gp_PrintReportNET as its append argument.
            lb_Append = True
        End If

        '*******************************************************************************************************************
        ' - Management of the "Report Filters"
        '*******************************************************************************************************************
        Dim filterString As String = ff_FilterStringNET(ls_ReportFile)
        ' The free-text query is merged with the formula built from the filter slots. When both
        ' exist, a checked QueryAndOption joins them with AND and an unchecked one with OR. For
        ' example, "(A IN {?PARAM3})" and "X = 1" become "(A IN {?PARAM3}) AND (X = 1)". When no
        ' slot formula exists, the query alone is wrapped in parentheses.
        Dim QueryString As String = Trim(txtQuery.Text) & ""
        If QueryString <> "" Then 'Query string exists
            If Len(Trim(filterString)) > 0 Then 'Filter string exists
                Select Case QueryAndOption.Checked 'Append?
                    Case False 'Append to or
                        filterString = filterString & " or (" & QueryString & ")"
                    Case lb_AppFilters 'Append to and
                        filterString = filterString & " AND (" & QueryString & ")"
                End Select
            Else
                filterString = "(" & QueryString & ")"
            End If
        End If


        ' Each array holds a single Nothing entry and is passed unchanged to gp_PrintReportNET.
        Dim lsa_GroupFField As String() = New String(0) {}
        Dim lsa_DescGroupFField As String() = New String(0) {}
        ' Takes the text between the last backslash and the first dot, then strips spaces,
        ' brackets and punctuation. For example, "Sales Summary.rpt" has no backslash, so the
        ' start is 0 and the length is 13, which gives "Sales Summary" and then "SalesSummary".
        ' The result is used as the popup window name.
        Dim ls_RptName As String = ls_ActiveReport.Substring(ls_ActiveReport.LastIndexOf("\") + 1, ls_ActiveReport.IndexOf(".") - ls_ActiveReport.LastIndexOf("\") - 1)
        ls_RptName = Replace(ls_RptName, " ", "")
        ls_RptName = Replace(ls_RptName, "(", "")
        ls_RptName = Replace(ls_RptName, ")", "")
        ls_RptName = Replace(ls_RptName, "-", "")
        ls_RptName = Replace(ls_RptName, ",", "")
        ls_RptName = Replace(ls_RptName, "-", "")
        ls_RptName = Replace(ls_RptName, "&", "")
        ls_RptName = Replace(ls_RptName, "+", "")

        ' The page opened in the popup window when gp_PrintReportNET returns no error.
        Dim fileName As String = "Report_View.aspx"

        Dim dt1, dt2, dt3, dt4, dt10, dt11 As DataView

        ' Works on a copy, so the session DataSet and the selection flags stored in it stay as
        ' they are for the next postback.
        If CType(Session.Item("ds_Filters"), DataSet) IsNot Nothing Then
            lo_Filters = CType(Session.Item("ds_Filters"), DataSet).Copy()
            If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem1") IsNot Nothing Then
                ' Each selection table is replaced in the copy by a new table with the same name
                ' that holds only the rows with Sel not equal to 0. DataView.ToTable copies just
                ' the rows that pass the RowFilter.
                dt1 = lo_Filters.Tables("_SelectItem1").DefaultView
                dt1.RowFilter = "Sel <> 0"
                lo_Filters.Tables.Remove("_SelectItem1")
                lo_Filters.Tables.Add(dt1.ToTable("_SelectItem1"))
            End If
            If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem2") IsNot Nothing Then
                dt2 = lo_Filters.Tables("_SelectItem2").DefaultView
                dt2.RowFilter = "Sel <> 0"
                lo_Filters.Tables.Remove("_SelectItem2")
                lo_Filters.Tables.Add(dt2.ToTable("_SelectItem2"))
            End If
            If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem3") IsNot Nothing Then
                dt3 = lo_Filters.Tables("_SelectItem3").DefaultView
                dt3.RowFilter = "Sel <> 0"
                lo_Filters.Tables.Remove("_SelectItem3")
                lo_Filters.Tables.Add(dt3.ToTable("_SelectItem3"))
            End If
            If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem4") IsNot Nothing Then
                dt4 = lo_Filters.Tables("_SelectItem4").DefaultView
                dt4.RowFilter = "Sel <> 0"
                lo_Filters.Tables.Remove("_SelectItem4")
                lo_Filters.Tables.Add(dt4.ToTable("_SelectItem4"))
            End If
            If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem10") IsNot Nothing Then
                ' _SelectItem10 and _SelectItem11 are the id tables built by
                ' fp_MakeGroupDiscreteDataTable. Every row in them has SEL = -1, so the filter
                ' keeps them all. When one of them exists, the group list it was built from
                ' (_SelectItem5 or _SelectItem6) is dropped from the copy, so only the resolved
                ' ids are passed on.
                dt10 = lo_Filters.Tables("_SelectItem10").DefaultView
                dt10.RowFilter = "Sel <> 0"
                lo_Filters.Tables.Remove("_SelectItem10")
                lo_Filters.Tables.Add(dt10.ToTable("_SelectItem10"))
                If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem5") IsNot Nothing Then
                    lo_Filters.Tables.Remove("_SelectItem5")
                End If
            End If
            If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem11") IsNot Nothing Then
                dt11 = lo_Filters.Tables("_SelectItem11").DefaultView
                dt11.RowFilter = "Sel <> 0"
                lo_Filters.Tables.Remove("_SelectItem11")
                lo_Filters.Tables.Add(dt11.ToTable("_SelectItem11"))
                If (CType(Session.Item("ds_Filters"), DataSet)).Tables("_SelectItem6") IsNot Nothing Then
                    lo_Filters.Tables.Remove("_SelectItem6")
                End If
            End If
        End If
        ' The report is always requested with "PV", and the filtered copy of ds_Filters is passed
        ' as the last argument.
        Dim ls_ErrorMsg As String = gp_PrintReportNET("PV", ls_ReportFile, filterString, 0, lsa_GroupFField, lsa_DescGroupFField, "", lb_Append, "", False, lo_Filters)
        ' An empty string means success and opens the viewer popup. The text "False" suppresses
        ' the alert. Any other text is shown to the user as an alert.
        If Not ls_ErrorMsg = "" Then
            If Not ls_ErrorMsg = "False" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "Alert Message", "<script language=Javascript> alert('" & ls_ErrorMsg & "' ); </script>")
            End If
        Else
            ' Opens Report_View.aspx in a window named after the cleaned report name, then gives
            ' that window focus.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), "MyWin", "<script language=Javascript> var RptWnd=window.open('" & fileName & "','" & ls_RptName & "','status=0,top=20,left=70,toolbar=0,height=800,scrollbars=1,resizable=1, width=900');RptWnd.focus();</script>")
        End If

    End Sub
    ' *********************************************************************************************************************
    ' - Function to get the selection formula from the reports filters to run the selected report
    ' *********************************************************************************************************************
    Private Function ff_FilterStringNET(ByRef ls_ReportFile As String) As String
        ' Goes through slots 1 to 8 in a fixed order. Each active slot asks a check function for
        ' its condition, and each non-empty result is appended to ls_FinalStr. The result is the
        ' Crystal selection formula that fp_Print passes on.
        Dim ls_FinalFilterString As String = ""
        Dim ls_FilterStr As String = ""
        Dim ls_FinalStr As String = ""
        ' Starts at 0 and becomes -1 after the first non-empty condition. The check functions read
        ' it to decide whether to put " AND " or " OR " in front of their condition, so the first
        ' condition never gets a joiner.
        Dim fs_FirstFilled As Short = 0
        Dim fs_FilterNum As Short
        'Filter by Date (1)
        If FilterCheck1.Checked = True Then '- Filter is activated and have been set
            fs_FilterNum = 1
            ' Date slots 1 and 2 always use ff_CheckFilterStringNET. They have no discrete mode
            ' and no stored table to clear.
            ls_FilterStr = ff_CheckFilterStringNET(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
            If ls_FilterStr <> "" Then
                If ls_FinalStr <> "" Then
                    ' Conditions after the first already begin with " AND " or " OR ", so they are
                    ' simply joined with a space. For example, "(A)" and " AND (B)" give "(A)  AND
                    ' (B)".
                    ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                Else
                    ls_FinalStr = ls_FilterStr
                End If
                fs_FirstFilled = -1
            End If
        End If
        'Filter by Date (2)
        If FilterCheck2.Checked = True Then '- Filter is activated and have been set
            fs_FilterNum = 2
            ls_FilterStr = ff_CheckFilterStringNET(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
            If ls_FilterStr <> "" Then
                If ls_FinalStr <> "" Then
                    ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                Else
                    ls_FinalStr = ls_FilterStr
                End If
                fs_FirstFilled = -1
            End If
        End If

        'Filter Fld3 as discrete or range
        If FilterCheck3.Checked = True Then '- Filter is activated and have been set
            ' A range slot uses ff_CheckFilterStringNET. A discrete slot uses
            ' ff_CheckFilterStringParam, which refers to the {?PARAMn} report parameter instead of
            ' listing values in the formula.
            If OptRange1.Checked = True Then '- the filter is set as a Range
                fs_FilterNum = 3
                ls_FilterStr = ff_CheckFilterStringNET(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            Else '- the filter is set as a discrete field
                fs_FilterNum = 3
                ls_FilterStr = ff_CheckFilterStringParam(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            End If
        Else '- Filter is not activated so remove temporary datatables
            ' An inactive slot drops its stored selection table and resets its box to "Select
            ' Items". The discrete checks then treat that slot as having nothing chosen.
            Call fp_RemoveDataTbl("1")
            txtDiscrete1.Text = "Select Items"
        End If

        'Filter Fld4
        If FilterCheck4.Checked = True Then '- Filter is activated and have been set
            If OptRange2.Checked = True Then '- the filter is set as a Range
                fs_FilterNum = 4
                ls_FilterStr = ff_CheckFilterStringNET(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            Else '- the filter is set as a discrete field
                fs_FilterNum = 4
                ls_FilterStr = ff_CheckFilterStringParam(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            End If
        Else '- Filter is not activated so remove temporary datatable
            Call fp_RemoveDataTbl("2")
            txtDiscrete2.Text = "Select Items"
        End If

        'Filter Fld5
        If FilterCheck5.Checked = True Then '- Filter is activated and have been set
            If OptRange3.Checked = True Then '- the filter is set as a Range
                fs_FilterNum = 5
                ls_FilterStr = ff_CheckFilterStringNET(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            Else '- the filter is set as a discrete field
                fs_FilterNum = 5
                ls_FilterStr = ff_CheckFilterStringParam(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            End If
        Else '- Filter is not activated so remove temporary datatable 
            Call fp_RemoveDataTbl("3")
            txtDiscrete3.Text = "Select Items"
        End If

        'Filter Fld6
        If FilterCheck6.Checked = True Then '- Filter is activated and have been set
            If OptRange4.Checked = True Then '- the filter is set as a Range
                fs_FilterNum = 6
                ls_FilterStr = ff_CheckFilterStringNET(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            Else '- the filter is set as a discrete field
                fs_FilterNum = 6
                ls_FilterStr = ff_CheckFilterStringParam(fs_FilterNum, fs_FirstFilled, ls_ReportFile)
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            End If
        Else '- Filter is not activated so remove temporary datatable 
            Call fp_RemoveDataTbl("4")
            txtDiscrete4.Text = "Select Items"
        End If


        'Filter Fld7
        If FilterCheck7.Checked = True Then '- Filter is activated and have been set
            If OptRange5.Checked = True Then '- the range option is set, create temporary datatable
                ' The id table must be built before the condition is checked. The condition refers
                ' to {?PARAM7}, and the table becomes part of the filter set that fp_Print passes
                ' with the report.
                fp_MakeGroupDiscreteDataTable("Range", "7")
                fs_FilterNum = 7
                ls_FilterStr = ff_CheckFilterStringParam_GROUP(fs_FilterNum, fs_FirstFilled, ls_ReportFile, "Range")
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            Else '- the discrete option is set, create temporary datatable
                fp_MakeGroupDiscreteDataTable("Discrete", "7")
                fs_FilterNum = 7
                ls_FilterStr = ff_CheckFilterStringParam_GROUP(fs_FilterNum, fs_FirstFilled, ls_ReportFile, "Discrete")
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            End If
        Else '- Filter is not activated so remove temporary datatable
            ' Slot 7 keeps its selection under table number 5, and slot 8 under table number 6.
            Call fp_RemoveDataTbl("5")
            txtDiscrete5.Text = "Select Items"
        End If

        'Filter Fld8
        If FilterCheck8.Checked = True Then '- Filter is activated and have been set
            If OptRange6.Checked = True Then '- the range option is set, create temporary datatable
                fp_MakeGroupDiscreteDataTable("Range", "8")
                fs_FilterNum = 8
                ls_FilterStr = ff_CheckFilterStringParam_GROUP(fs_FilterNum, fs_FirstFilled, ls_ReportFile, "Range")
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            Else '- the discrete option is set, create temporary datatable
                fp_MakeGroupDiscreteDataTable("Discrete", "8")
                fs_FilterNum = 8
                ls_FilterStr = ff_CheckFilterStringParam_GROUP(fs_FilterNum, fs_FirstFilled, ls_ReportFile, "Discrete")
                If ls_FilterStr <> "" Then
                    If ls_FinalStr <> "" Then
                        ls_FinalStr = ls_FinalStr + " " + ls_FilterStr
                    Else
                        ls_FinalStr = ls_FilterStr
                    End If
                    fs_FirstFilled = -1
                End If
            End If
        Else '- Filter is not activated so remove temporary datatable
            Call fp_RemoveDataTbl("6")
            txtDiscrete6.Text = "Select Items"
        End If

        ' An empty string means no slot added a condition.
        ff_FilterStringNET = ls_FinalStr
    End Function
    ' *********************************************************************************************************************
    ' - Function to get the selection formula from the reports filters to run the selected report in case multiple items is selected
    ' *********************************************************************************************************************
    Private Function ff_CheckFilterStringParam_GROUP(ByRef FilterNum As Short, ByRef firstfilled As Short, ByRef ReportFile As String, ByRef pFilterType As String) As String
        ' Every early Return and the empty Catch hand back this value, which stays "" unless a
        ' full condition was built.
        Dim gff_FilterString_GROUP As String = ""

        Try

            Dim NumField As Short = 0, NumBoolean As Short = 0
            Dim FilterString As String = ""
            Dim filterfields As String = ""


            Dim optPos As Short
            Select Case FilterNum
                Case 7
                    filterfields = Trim(cmbField7.Text) & ""
                    ' Converting a Boolean to Short gives -1 for True and 0 for False. A checked
                    ' "a" option therefore gives the AND joiner below, and an unchecked one gives
                    ' OR.
                    optPos = CShort(Opt7a.Checked)
                    'We don't have a range
                    If pFilterType <> "Range" Then
                        ' In discrete mode, a blank field or an empty selection produces no
                        ' condition.
                        If filterfields = "" Or txtDiscrete5.Text.Trim = "Select Items" Then
                            Return gff_FilterString_GROUP
                        End If
                    Else
                        ' These are the same bounds that fp_MakeGroupDiscreteDataTable checks. If
                        ' either is blank, that method keeps the old table and this one returns
                        ' "".
                        Dim R1 As String = TxtFrom5.Text
                        Dim R2 As String = TxtTo5.Text
                        If filterfields = "" Or R1 = "" Or R2 = "" Then
                            Return gff_FilterString_GROUP
                        End If
                    End If
                Case 8
                    filterfields = Trim(cmbField8.Text) & ""
                    optPos = CShort(Opt8a.Checked)
                    'We don't have a range
                    If pFilterType <> "Range" Then
                        If filterfields = "" Or txtDiscrete6.Text.Trim = "Select Items" Then
                            Return gff_FilterString_GROUP
                        End If
                    Else
                        Dim R1 As String = TxtFrom6.Text
                        Dim R2 As String = TxtTo6.Text
                        If filterfields = "" Or R1 = "" Or R2 = "" Then
                            Return gff_FilterString_GROUP
                        End If
                    End If
                Case Else
                    Return gff_FilterString_GROUP
            End Select

            Dim FilterFieldType As String = ""
            Dim FilterFieldData As String = ""
            Select Case FilterNum
                Case 7
                    ' Only the text after the first "^" is used to look up the report field. If
                    ' the text has no "^", indexing element 1 throws, and the Catch returns "".
                    FilterFieldData = cmbField7.Text.Split("^"c)(1)
                Case 8
                    FilterFieldData = cmbField8.Text.Split("^"c)(1)
            End Select

            ' FilterFieldType comes back through the second argument and sets the Boolean and
            ' Integer flags below.
            Dim FilterFieldName As String = gf_GetReportFieldName(FilterFieldData, FilterFieldType)
            ' For example, FilterNum 8 gives "{?PARAM8}", so the condition becomes "(<field> IN
            ' {?PARAM8})".
            Dim ParamName As String = "{?PARAM" & FilterNum.ToString & "}"

            If FilterFieldType = "Boolean" Then
                NumBoolean = -1
            End If
            If FilterFieldType = "Integer" Then
                NumField = -1
            End If
            FilterString = "(" & FilterFieldName & " IN " & ParamName & ")"
            ' The Boolean result is converted to Short, so True becomes -1. A field the report
            ' does not contain blanks the condition, so the formula never refers to it.
            Dim validfilter As Short = CShort(ff_CheckFilterCrystalNET(ReportFile, FilterFieldName, filterfields))
            If validfilter = -1 Then
                ' Only a condition that follows an earlier filled one gets a joiner.
                If firstfilled = -1 And FilterString <> "" Then
                    Select Case optPos
                        Case -1
                            FilterString = " AND " & FilterString
                        Case 0
                            FilterString = " OR " & FilterString
                    End Select
                End If
            Else
                FilterString = ""
            End If
            gff_FilterString_GROUP = FilterString
        Catch
        End Try
        ' Gives back "" after any exception, as well as on each early exit.
        Return gff_FilterString_GROUP
    End Function
End Class
