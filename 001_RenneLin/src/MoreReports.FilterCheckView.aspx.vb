' Builds Crystal Reports record-selection text from up to six filter rows on the reports page, and
' checks each field against the report before using it. The two click handlers reject date rows
' that do not parse, then call fp_Print. ff_CheckFilterStringNET reads one row's field, from and
' to values and turns the field into a bound report field name. It then formats a range condition
' according to the field's data type. ff_CheckFilterCrystalNET opens the report file to confirm
' the field exists, and the condition is kept only then, with an AND or OR joiner taken from the
' row's option button.
Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Returns "" for an unknown row number, an incomplete row (rows 2 to 6) or a field the report
    ''' lacks. Otherwise it returns "(field &gt;= x AND field &lt;= y)". That text is prefixed with
    ''' " AND " when the row's a-option is checked, or " OR " when it is not, but only when
    ''' firstfilled is -1.
    ''' </summary>
    Private Function ff_CheckFilterStringNET(ByRef FilterNum As Int16, _
                                             ByRef firstfilled As Int16, _
                                             ByRef ReportFile As String) As String
        Dim li_CtrBoolean As Int16
        Dim li_CtrInteger As Int16
        Dim ls_ReturnString As String
        Dim ls_BindString As String
        Dim ls_InnerString As String
        Dim ls_TempField1 As String
        Dim ls_TempFrom As String
        Dim ls_TempTo As String
        Dim ls_DataType As String
        ' Stores the option button's Boolean as Int16, so checked becomes -1 and unchecked 0. The
        ' Select Case on True/False further down depends on this conversion.
        Dim li_CheckValue As Int16
        Dim ll_IsValidReportField As Int16
        li_CtrBoolean = 0
        li_CtrInteger = 0
        ls_ReturnString = ""
        ls_InnerString = ""
        ' Holds labels of fields whose rows use from/to drop-downs instead of text boxes. Many are
        ' built from session custom labels so they match the texts shown in the field combos at
        ' run time.
        Dim ComboFields(48) As String


        ComboFields(0) = "Payment Method"
        ComboFields(1) = Session("Activity_CustomLabel") & " Billable"
        ComboFields(2) = Session("ELCustomLabel") & " Billable"
        ComboFields(3) = Session("ELCustomLabel") & " Billed"
        ComboFields(4) = Session("TECustomLabel") & " Bill Status"
        ComboFields(5) = Session("TECustomLabel") & " Extra Work"
        ComboFields(6) = Session("TECustomLabel") & " Bill"
        ComboFields(7) = Session("TECustomLabel") & " OT"
        ComboFields(8) = Session("TECustomLabel") & " Approved"
        ComboFields(9) = "Time Expense Overtime"
        ComboFields(10) = "Time Expense Billable"
        ComboFields(11) = "Time Expense is Vendor"
        ComboFields(12) = "Time Expense Extra"
        ComboFields(13) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag1")
        ComboFields(14) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag2")
        ComboFields(15) = Session("TECustomLabel") & " " & Session("TECustomLabelFlag3")
        ComboFields(16) = "Time Expense Memo Exists"
        ComboFields(17) = "Time Expense Reimbursable"
        ComboFields(18) = Session("EC_CustomLabel") & " Paid to Employee"
        ComboFields(19) = Session("EC_CustomLabel") & " is Product"
        ComboFields(20) = "Time Expense Approved"
        ComboFields(21) = "Time Expense Billable"
        ComboFields(22) = "Time Expense Bill Status"
        ComboFields(23) = "Time Expense Approved"
        ComboFields(24) = "Time Expense Overtime"
        ComboFields(25) = "Time Expense is Vendor"
        ComboFields(26) = "Time Expense Extra"
        ComboFields(27) = "Time Expense Flag 1"
        ComboFields(28) = "Time Expense Flag 2"
        ComboFields(29) = "Time Expense Flag 3"
        ComboFields(30) = "Time Expense Approval Status"
        ComboFields(31) = "Time Expense Memo Exists"
        ComboFields(32) = "Time Expense Reimbursable"
        ComboFields(33) = Session("EC_CustomLabel") & " Paid to Employee"
        ComboFields(34) = Session("EC_CustomLabel") & " is Product"
        ComboFields(35) = Session("Activity_CustomLabel") & " Is Inactive"
        ComboFields(36) = Session("EC_CustomLabel") & " Billable"
        ComboFields(37) = Session("EC_CustomLabel") & " Is Inactive"
        ComboFields(38) = "Time Expense Item"
        ComboFields(39) = Session("ELCustomLabel") & " Approved"
        ComboFields(40) = "Payment Retainer"
        ComboFields(41) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag1")
        ComboFields(42) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag2")
        ComboFields(43) = Session("ELCustomLabel") & " " & Session("ELCustomLabelFlag3")
        ComboFields(44) = "Journal Type"
        ComboFields(45) = "Account Type"
        ComboFields(46) = "Account Is Inactive"
        ComboFields(47) = Session("VNDRCustonLabel") & " Records"
        ComboFields(48) = "Late Fee Invoices"
        ' The sort is required because Array.BinarySearch gives correct answers only on a sorted
        ' array. Duplicate entries such as "Time Expense Billable" do not affect the search.
        Array.Sort(ComboFields)
        ' Each row number maps to its own controls. Rows 1 and 2 are date ranges built from
        ' day/month/year lists. Rows 3 to 6 are value ranges, and their free-text boxes are
        ' TxtFrom1..4 and TxtTo1..4, offset by two from the row number.
        Select Case FilterNum
            Case 1
                ls_TempField1 = Trim(cmbField1.SelectedItem.Text) & ""
                ls_TempFrom = ControlHoursChecker.gf_ConvertDateToString(ddFromDay1.SelectedValue, _
                                                    ddFromMonth1.SelectedValue, _
                                                    ddFromYear1.SelectedValue)
                ls_TempTo = ControlHoursChecker.gf_ConvertDateToString(ddToDay1.SelectedValue, _
                                                    ddToMonth1.SelectedValue, _
                                                    ddToYear1.SelectedValue)
                li_CheckValue = opt1a.Checked
            Case 2
                ls_TempField1 = Trim(cmbField2.SelectedItem.Text) & ""
                ls_TempFrom = ControlHoursChecker.gf_ConvertDateToString(ddFromDay2.SelectedValue, _
                                                    ddFromMonth2.SelectedValue, _
                                                    ddFromYear2.SelectedValue)
                ls_TempTo = ControlHoursChecker.gf_ConvertDateToString(ddToDay2.SelectedValue, _
                                                    ddToMonth2.SelectedValue, _
                                                    ddToYear2.SelectedValue)
                li_CheckValue = opt2a.Checked
                ' An empty field or bound means the row is not in use, so it contributes nothing
                ' to the selection.
                If ls_TempField1 = "" Or ls_TempFrom = "" Or ls_TempTo = "" Then
                    Return ls_ReturnString
                End If
            Case 3
                ls_TempField1 = Trim(cmbField3.SelectedItem.Text) & ""
                ' A negative result means the field is not in ComboFields, so the bounds come from
                ' free-text boxes. A match takes the selected values of the from/to combos
                ' instead.
                If Array.BinarySearch(ComboFields, ls_TempField1) < 0 Then ' Do not remove
                    ls_TempFrom = Trim(TxtFrom1.Text) & ""
                    ls_TempTo = Trim(TxtTo1.Text) & ""
                Else
                    ls_TempFrom = Trim(cmbFrom3.SelectedValue) & ""
                    ls_TempTo = Trim(cmbTo3.SelectedValue) & ""
                End If
                li_CheckValue = Opt3a.Checked
                If ls_TempField1 = "" Or ls_TempFrom = "" Or ls_TempTo = "" Then
                    Return ls_ReturnString
                End If
            Case 4
                ls_TempField1 = Trim(cmbField4.SelectedItem.Text) & ""
                If Array.BinarySearch(ComboFields, ls_TempField1) < 0 Then
                    ls_TempFrom = Trim(TxtFrom2.Text) & ""
                    ls_TempTo = Trim(TxtTo2.Text) & ""
                Else
                    ls_TempFrom = Trim(cmbFrom4.SelectedValue) & ""
                    ls_TempTo = Trim(cmbTo4.SelectedValue) & ""
                End If
                li_CheckValue = Opt4a.Checked
                If ls_TempField1 = "" Or ls_TempFrom = "" Or ls_TempTo = "" Then
                    Return ls_ReturnString
                End If
            Case 5
                ls_TempField1 = Trim(cmbField5.SelectedItem.Text) & ""
                If Array.BinarySearch(ComboFields, ls_TempField1) < 0 Then
                    ls_TempFrom = Trim(TxtFrom3.Text) & ""
                    ls_TempTo = Trim(TxtTo3.Text) & ""
                Else
                    ls_TempFrom = Trim(cmbFrom5.SelectedValue) & ""
                    ls_TempTo = Trim(cmbTo5.SelectedValue) & ""
                End If
                li_CheckValue = Opt5a.Checked
                If ls_TempField1 = "" Or ls_TempFrom = "" Or ls_TempTo = "" Then
                    Return ls_ReturnString
                End If
            Case 6
                ls_TempField1 = Trim(cmbField6.SelectedItem.Text) & ""
                If Array.BinarySearch(ComboFields, ls_TempField1) < 0 Then
                    ls_TempFrom = Trim(TxtFrom4.Text) & ""
                    ls_TempTo = Trim(TxtTo4.Text) & ""
                Else
                    ls_TempFrom = Trim(cmbFrom6.SelectedValue) & ""
                    ls_TempTo = Trim(cmbTo6.SelectedValue) & ""
                End If
                li_CheckValue = Opt6a.Checked
                If ls_TempField1 = "" Or ls_TempFrom = "" Or ls_TempTo = "" Then
                    Return ls_ReturnString
                End If
            Case Else
                Return ls_ReturnString
        End Select

        ' Rows 1 and 2 always yield date comparisons. Later rows choose their format from the data
        ' type reported for the field.
        If FilterNum <= 2 Then

            ' ls_DataType is reset before each call to gf_GetReportFieldName. Only the other
            ' branch reads it afterwards.
            ls_DataType = ""
            ls_BindString = RenneLin.mdlReports.gf_GetReportFieldName(ls_TempField1, ls_DataType)
            ls_InnerString = "("
            ' CDate splits each bound into year, month and day for the Crystal Date(y, m, d)
            ' function. The result has the shape "(name >= Date(y, m, d) AND name <= Date(y, m,
            ' d))". A bound CDate cannot parse throws here.
            ls_InnerString += ls_BindString & " >= Date(" & CDate(ls_TempFrom).Year & ", " & CDate(ls_TempFrom).Month & ", " & CDate(ls_TempFrom).Day & ") "
            ls_InnerString += "AND " & ls_BindString & " <= Date(" & CDate(ls_TempTo).Year & ", " & CDate(ls_TempTo).Month & ", " & CDate(ls_TempTo).Day & ")"
            ls_InnerString += ")"

            ' Called after the text is built because the field name is passed ByRef and comes back
            ' with its first and last characters removed.
            ll_IsValidReportField = ff_CheckFilterCrystalNET(ReportFile, ls_BindString, ls_TempField1)
            If ll_IsValidReportField = True Then
                If firstfilled = -1 And Not (ls_InnerString = "") Then
                    Select Case li_CheckValue
                        Case True
                            ls_InnerString = " AND " & ls_InnerString
                        Case False
                            ls_InnerString = " OR " & ls_InnerString
                    End Select
                End If
            Else
                ' A field not found in the report drops the whole row, so the selection text never
                ' names a missing field.
                ls_InnerString = ""
            End If

            ls_ReturnString = ls_InnerString
        Else
            ls_DataType = ""
            ls_BindString = RenneLin.mdlReports.gf_GetReportFieldName(ls_TempField1, ls_DataType)
            ' The data type decides quoting: any type other than Boolean or Integer is compared as
            ' quoted text, Integer bounds are written bare, and Boolean bounds are put in
            ' ascending order.
            If ls_DataType = "Boolean" Then
                li_CtrBoolean = True
            End If
            If ls_DataType = "Integer" Then
                li_CtrInteger = True
            End If
            If li_CtrBoolean = 0 Then
                If li_CtrInteger = 0 Then
                    ls_InnerString = "("
                    ' Single quotes are doubled so a bound such as it's becomes 'it''s' and cannot
                    ' close the literal early.
                    ls_InnerString += ls_BindString & " >= '" & Replace(ls_TempFrom, "'", "''") & "' "
                    ls_InnerString += "AND " & ls_BindString & " <= '" & Replace(ls_TempTo, "'", "''") & "'"
                    ls_InnerString += ")"
                Else

                    ' ls_InnerString is still "" at this point, so the opening parenthesis is
                    ' always added.
                    If ls_InnerString = "" Then
                        ls_InnerString += "("
                    End If

                    ' CInt turns text such as "5" and "10" into "(name >= 5 AND name <= 10)".
                    ' Non-numeric text makes CInt throw, and a bound given high-to-low stays in
                    ' that order here.
                    ls_InnerString += ls_BindString & " >= " & CInt(ls_TempFrom) & " "
                    ls_InnerString += "AND " & ls_BindString & " <= " & CInt(ls_TempTo) & ""
                    ls_InnerString += ")"
                End If
            Else
                Dim tempInt1 As String
                Dim tempInt2 As String
                ' Bounds are swapped when entered high-to-low. For example, from "1" to "0" yields
                ' "(name >= 0 AND name <= 1)".
                If CInt(ls_TempFrom) <= CInt(ls_TempTo) Then
                    tempInt1 = ls_TempFrom
                    tempInt2 = ls_TempTo
                Else
                    tempInt2 = ls_TempFrom
                    tempInt1 = ls_TempTo
                End If
                ls_InnerString = "("
                ls_InnerString += ls_BindString & " >= " & CInt(tempInt1)
                ls_InnerString += " AND " & ls_BindString & " <= " & CInt(tempInt2)
                ls_InnerString += ")"
            End If


            ' As in the date branch, this check runs after the text is built because it strips the
            ' ByRef bind string.
            ll_IsValidReportField = ff_CheckFilterCrystalNET(ReportFile, ls_BindString, ls_TempField1)
            If ll_IsValidReportField = True Then
                If firstfilled = -1 And Not (ls_InnerString = "") Then
                    Select Case li_CheckValue
                        Case True
                            ls_InnerString = " AND " & ls_InnerString
                        Case False
                            ls_InnerString = " OR " & ls_InnerString
                    End Select
                End If
            Else
                ls_InnerString = ""
            End If


            ls_ReturnString = ls_InnerString
        End If

        Return ls_ReturnString
    End Function

    ''' <summary>
    ''' Returns True only when the table alias and field are found in the report file. It returns
    ''' False when the field is still missing after one retry, or when FieldName is empty, since
    ''' Exit Function leaves the default False.
    ''' </summary>
    Private Function ff_CheckFilterCrystalNET(ByRef ReportFile As String, ByRef FieldName As String, ByRef EasyName As String) As Boolean
        Dim lr_Report As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim lb_IsValidField As Boolean
        Dim ll_Ctr As Integer

        ' For a String, = Nothing is also true for "", so an empty name exits before the report is
        ' loaded.
        If FieldName = Nothing Then
            Exit Function
        End If
        lr_Report = New CrystalDecisions.CrystalReports.Engine.ReportDocument
        lr_Report.Load(ReportFile)
        Dim g_clientDoc1 As CrystalDecisions.ReportAppServer.ClientDoc.ISCDReportClientDocument
        g_clientDoc1 = lr_Report.ReportClientDocument

        ' Removes the first and last character, then splits at the first dot into table alias and
        ' field name. For example, "{Orders.Amount}" gives alias "Orders" and field "Amount".
        ' Because FieldName is ByRef, the caller's variable is shortened too.
        FieldName = FieldName.Substring(1, FieldName.Length - 2)
        Dim dotPos As Int16
        dotPos = FieldName.IndexOf(".")
        Dim tableAlias As String = FieldName.Substring(0, dotPos)
        Dim fieldName1 As String = FieldName.Substring(dotPos + 1, FieldName.Length - dotPos - 1)
        ' Runs two passes. On the first miss fp_VerifyCrystalDB is called with the loaded report
        ' and the lookup repeats. A second miss ends with False.
        For ll_Ctr = 1 To 2
            ' The With block re-reads the table collection on each pass, so the second lookup runs
            ' after fp_VerifyCrystalDB has been called.
            With g_clientDoc1.DatabaseController.Database.Tables
                Dim tableIndex As Int16 = .FindByAlias(tableAlias)
                Dim reportTable1 As CrystalDecisions.ReportAppServer.DataDefModel.Table = _
                CType(.Item(tableIndex), CrystalDecisions.ReportAppServer.DataDefModel.Table)
                ' Matches the field by its name with the English-US locale. A result of -1 means
                ' the field is absent from that table.
                Dim reportFieldIndex As Int16 = reportTable1.DataFields.Find(fieldName1, CrystalDecisions.ReportAppServer.DataDefModel.CrFieldDisplayNameTypeEnum.crFieldDisplayNameName, CrystalDecisions.ReportAppServer.DataDefModel.CeLocale.ceLocaleEnglishUS)
                If reportFieldIndex <> -1 Then
                    lb_IsValidField = True
                    Exit For
                Else
                    If ll_Ctr = 2 Then
                        lb_IsValidField = False
                        Exit For
                    End If
                    fp_VerifyCrystalDB(lr_Report, "")
                End If
            End With
        Next

        ' Every path that loaded the report reaches this release, and each call loads the report
        ' file anew.
        lr_Report.Dispose()
        lr_Report.Close()
        lr_Report = Nothing
        ff_CheckFilterCrystalNET = lb_IsValidField
    End Function

    ''' <summary>
    ''' Handles the image button. It validates each checked date row and stops at the first invalid
    ''' pair with a browser alert; otherwise it prints with "PV".
    ''' </summary>
    Protected Sub cmdViewReports_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdViewReports.Click
        Dim ls_FromDate As String = ""
        Dim ls_ToDate As String = ""

        If FilterCheck1.Checked Then
            ls_FromDate = ControlHoursChecker.gf_ConvertDateToString(ddFromDay1.SelectedValue, _
                                                        ddFromMonth1.SelectedValue, _
                                                        ddFromYear1.SelectedValue)
            ls_ToDate = ControlHoursChecker.gf_ConvertDateToString(ddToDay1.SelectedValue, _
                                                        ddToMonth1.SelectedValue, _
                                                        ddToYear1.SelectedValue)
            ' Checks the text from gf_ConvertDateToString with IsDate. The same type and key are
            ' used for every alert, so at most one such script block is registered per request.
            If Not (IsDate(ls_FromDate)) Or Not (IsDate(ls_ToDate)) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), _
                                                "Alert Message", _
                                                "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        ' Row 2 is checked independently of row 1, but an invalid row 1 has already exited, so the
        ' user sees one alert at a time.
        If FilterCheck2.Checked Then
            ls_FromDate = ControlHoursChecker.gf_ConvertDateToString(ddFromDay2.SelectedValue, _
                                                        ddFromMonth2.SelectedValue, _
                                                        ddFromYear2.SelectedValue)
            ls_ToDate = ControlHoursChecker.gf_ConvertDateToString(ddToDay2.SelectedValue, _
                                                        ddToMonth2.SelectedValue, _
                                                        ddToYear2.SelectedValue)
            If Not (IsDate(ls_FromDate)) Or Not (IsDate(ls_ToDate)) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), _
                                                "Alert Message", _
                                                "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        ' Reached only when every checked date row produced parseable dates.
        fp_Print("PV")

    End Sub
    ''' <summary>
    ''' Handles the link with the same validation as cmdViewReports_Click, so changes to one handler
    ''' need to be mirrored in the other.
    ''' </summary>
    Protected Sub lnkViewReport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkViewReport.Click
        Dim ls_FromDate As String = ""
        Dim ls_ToDate As String = ""

        If FilterCheck1.Checked Then
            ls_FromDate = ControlHoursChecker.gf_ConvertDateToString(ddFromDay1.SelectedValue, _
                                                        ddFromMonth1.SelectedValue, _
                                                        ddFromYear1.SelectedValue)
            ls_ToDate = ControlHoursChecker.gf_ConvertDateToString(ddToDay1.SelectedValue, _
                                                        ddToMonth1.SelectedValue, _
                                                        ddToYear1.SelectedValue)
            If Not (IsDate(ls_FromDate)) Or Not (IsDate(ls_ToDate)) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), _
                                                "Alert Message", _
                                                "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        If FilterCheck2.Checked Then
            ls_FromDate = ControlHoursChecker.gf_ConvertDateToString(ddFromDay2.SelectedValue, _
                                                        ddFromMonth2.SelectedValue, _
                                                        ddFromYear2.SelectedValue)
            ls_ToDate = ControlHoursChecker.gf_ConvertDateToString(ddToDay2.SelectedValue, _
                                                        ddToMonth2.SelectedValue, _
                                                        ddToYear2.SelectedValue)
            If Not (IsDate(ls_FromDate)) Or Not (IsDate(ls_ToDate)) Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(MoreReports), _
                                                "Alert Message", _
                                                "<script language=Javascript> alert('Please Enter Valid Date(s).');</script>")
                Exit Sub
            End If
        End If

        ' Printing uses the same "PV" argument as the image-button path.
        fp_Print("PV")
    End Sub

End Class
