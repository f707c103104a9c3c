Imports System.Drawing
Imports System.IO
Imports System.Globalization
Namespace RenneLin
Partial Public Class frmComp
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Runs on every request, postbacks included. The session check and the permission check come
    ''' first and stop the response when either fails. Client-side globals are added each time.
    ''' Loading data, wiring script attributes, applying security and setting up labels happen only
    ''' on the first request.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles FormCompany.Load
        'Redirect user to login page if session expires and page is requested again by hitting back button
        If (Session.Item("ID") <> Session.SessionID) Then
            ' Reached when the "ID" session item no longer equals the current session id, for
            ' example after the session expired and the user came back with the browser's back
            ' button.
            Response.Write(gs_SessionExpireMessageRoot)
            ' Response.End stops Page_Load and the rest of the page lifecycle, so nothing below
            ' runs for a stale session.
            Response.End()
        End If
        'Check The Page Permission
        If (Session.Item("MainSecurity_COMPANY") = False) Then
            ' A False "MainSecurity_COMPANY" flag means the user may not open this page at all.
            ' Scroll restoring is switched off before the message is written and the response
            ' ends.
            MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        'Add Global Client side Scripting Variable
        gp_AddGlobalClientVar(Me.Page)
        ' Only on the first request. Reloading on a postback would overwrite the values the user
        ' typed before the click handlers could read them.
        If Not Page.IsPostBack Then
            ' fp_GetData enables Add or Remove for the logo depending on whether one is stored.
            ' fp_ImplementCompanySecurity runs later in this block and sets all four logo controls
            ' to the update permission, so the permission value is the one that stays.
            fp_GetData()
            fp_ControlAttributes()
            ' Must run before fp_ImplementCompanySecurity, which reads the AllowRead_Company and
            ' AllowUpdate_Company flags filled here. This call can also end the response when read
            ' access is denied.
            fp_GetCompanySecurity(Session.Item("gs_UserID").ToString)
            fp_ImplementCompanySecurity() ' Implement Security Access
            ' Runs after the data load. It changes only label captions, never the loaded field
            ' values.
            fp_GetCommpanyCustomLabel() 'Get Custom Label
            ' Called once for each date group: fiscal year end (cmbDD…), fiscal year start
            ' (cmbStart…) and closing date (ddClosing…). Each call passes that group's month and
            ' day lists.
            gp_SetDDmonthDDdayLocation(cmbDDMonth, cmbDDDay)
            gp_SetDDmonthDDdayLocation(cmbStartMonth, cmbStartDay)
            gp_SetDDmonthDDdayLocation(ddClosingMonth, ddClosingDay)
        End If

    End Sub
    ''' <summary>
    ''' Reads the Company table and uses only its first row. The row fills the text boxes, the three
    ''' day/month/year date groups and the logo button states. Any exception ends in the alert, and
    ''' controls filled before the failure keep their new values.
    ''' </summary>
    Private Sub fp_GetData()
        ' Every column is read because the single row feeds almost every control on the page, the
        ' stored logo bytes included.
        Dim l_sSql As String = "SELECT * FROM Company;"

        Try

            Dim l_datatableData As DataTable
            ' The arguments are passed as shown. Only row 0 of the result is used even if the
            ' table holds more rows.
            l_datatableData = gf_GetDataTable(Session.Item("cnGlobal"), l_sSql, 0, 0, 100, True)

            ' When the Company table is empty, every control keeps its markup default and
            ' ViewState gets no company name. fp_Save then takes its INSERT path because the row
            ' count is zero.
            If Not l_datatableData Is Nothing _
            AndAlso l_datatableData.Rows.Count > 0 Then 'Assign retrieved data to form controls
                ' Appending "" turns a DBNull column into an empty string, so a NULL column shows
                ' as a blank box instead of failing the assignment.
                txtCompName.Text = l_datatableData.Rows(0).Item("CoName") & ""
                ' The loaded name is kept in ViewState under the key "CurrentCompany Name". Both
                ' save handlers compare it with the text box to decide whether to ask for
                ' confirmation before saving.
                ViewState("CurrentCompany Name") = l_datatableData.Rows(0).Item("CoName") & ""
                txtAddress.Text = l_datatableData.Rows(0).Item("CoAddress") & ""
                txtCity.Text = l_datatableData.Rows(0).Item("CoCity") & ""
                txtZip.Text = l_datatableData.Rows(0).Item("CoZip") & ""
                txtState.Text = l_datatableData.Rows(0).Item("CoState") & ""
                txtCountry.Text = l_datatableData.Rows(0).Item("CoCountry") & ""
                txtEmail.Text = l_datatableData.Rows(0).Item("CoEmail") & ""
                txtPhone.Text = l_datatableData.Rows(0).Item("CoPhone") & ""
                txtEmpID.Text = l_datatableData.Rows(0).Item("CoEmployerID") & ""
                txtAddress2.Text = l_datatableData.Rows(0).Item("CoAddress2") & ""
                txtTaxID.Text = l_datatableData.Rows(0).Item("CoTaxID") & ""
                txtFax.Text = l_datatableData.Rows(0).Item("CoFax") & ""
                txtweb.Text = l_datatableData.Rows(0).Item("CoURL") & ""
                txtCust1.Text = l_datatableData.Rows(0).Item("Other1") & ""
                txtCust2.Text = l_datatableData.Rows(0).Item("Other2") & ""
                txtCust3.Text = l_datatableData.Rows(0).Item("Other3") & ""
                txtCust4.Text = l_datatableData.Rows(0).Item("Other4") & ""
                txtcust5.Text = l_datatableData.Rows(0).Item("Other5") & ""
                txtMsgOnInvoice.Text = l_datatableData.Rows(0).Item("MessageOnInvoice") & ""
                ' The numeric tax columns go through the same concatenation, so NULL shows as
                ' blank. On save, fp_Save writes a blank box back as NULL.
                txtMST.Text = l_datatableData.Rows(0).Item("MainServiceTax") & ""
                txtMET.Text = l_datatableData.Rows(0).Item("MainExpenseTax") & ""

                Dim l_datetime As Date
                ' Each date column is split into day, month and year list selections. A value with
                ' Day 5 and Month 3 selects the items valued "5" and "3", without leading zeros. A
                ' value missing from a list makes SelectedValue throw, which ends in the alert
                ' below.
                If Not IsDBNull(l_datatableData.Rows(0).Item("CoFYBeginDate")) Then
                    l_datetime = l_datatableData.Rows(0).Item("CoFYBeginDate")
                    cmbStartDay.SelectedValue = l_datetime.Day
                    cmbStartMonth.SelectedValue = l_datetime.Month
                    cmbStartYear.SelectedValue = l_datetime.Year
                Else
                    ' "DD", "MM" and "YYYY" are placeholder items. fp_Save treats any one of them
                    ' being selected as "no date entered" for that group.
                    cmbStartDay.SelectedValue = "DD"
                    cmbStartMonth.SelectedValue = "MM"
                    cmbStartYear.SelectedValue = "YYYY"
                End If

                ' The closing date follows the same split. fp_Save stores 01/01/1900 when this
                ' group is left on placeholders, so a saved placeholder date comes back here as
                ' real day, month and year values.
                If Not IsDBNull(l_datatableData.Rows(0).Item("ClosingDate")) Then
                    l_datetime = l_datatableData.Rows(0).Item("ClosingDate")
                    ddClosingDay.SelectedValue = l_datetime.Day
                    ddClosingMonth.SelectedValue = l_datetime.Month
                    ddClosingYear.SelectedValue = l_datetime.Year
                Else
                    ddClosingDay.SelectedValue = "DD"
                    ddClosingMonth.SelectedValue = "MM"
                    ddClosingYear.SelectedValue = "YYYY"
                End If

                ' The fiscal year end date feeds the cmbDD lists.
                If Not IsDBNull(l_datatableData.Rows(0).Item("CoFYEndDate")) Then
                    l_datetime = l_datatableData.Rows(0).Item("CoFYEndDate")
                    cmbDDDay.SelectedValue = l_datetime.Day
                    cmbDDMonth.SelectedValue = l_datetime.Month
                    cmbDDYear.SelectedValue = l_datetime.Year
                Else
                    ' This NULL branch differs from the other two groups. It renames whatever item
                    ' is currently selected in each list instead of selecting the placeholder
                    ' items.
                    cmbDDDay.SelectedItem.Text = "DD"
                    cmbDDMonth.SelectedItem.Text = "MM"
                    cmbDDYear.SelectedItem.Text = "YYYY"
                End If
                Dim bytes As Byte()
                ' A non-null CompanyLogo means a logo is stored. Image.FromStream throws for bytes
                ' that are not an image, and that failure lands in the Catch below.
                If Not IsDBNull(l_datatableData.Rows(0).Item("CompanyLogo")) Then
                    bytes = l_datatableData.Rows(0).Item("CompanyLogo")
                    Dim ms As New System.IO.MemoryStream(bytes)
                    Dim bitmap As Image = Image.FromStream(ms)
                    Dim l_imgSource As Image = bitmap
                    bitmap = ff_ShrinkLogoImage(l_imgSource, 96, 96)
                    l_imgSource.Dispose()
                    bitmap.Dispose()
                    LogoPic.ImageAlign = Web.UI.WebControls.ImageAlign.Middle 'align
                    ' The picture is served by a separate page, frmCompanyLogo.aspx, not embedded
                    ' in this one. fp_AddLogo points LogoPic at the same URL.
                    LogoPic.ImageUrl = "frmCompanyLogo.aspx" 'imageurl
                    ' One logo at a time: while a logo is stored only Remove is offered, and when
                    ' none is stored only Add is offered.
                    cmdAdd.Enabled = False
                    lnkAdd.Enabled = False
                    cmdRemove.Enabled = True
                    lnkRemove.Enabled = True
                    ms.Close()
                Else
                    cmdAdd.Enabled = True
                    lnkAdd.Enabled = True
                    cmdRemove.Enabled = False
                    lnkRemove.Enabled = False
                End If
            End If

        Catch ex As Exception
            Dim exp As Exception
            exp = ex
            ' Shown for any failure while reading or assigning, including a date value that is not
            ' in its list.
            Alert.Show("Company details could not be loaded.")
        End Try

    End Sub
    ''' <summary>
    ''' Attaches client-side handlers by writing attributes on the server controls. It runs only on
    ''' the first request; the attributes are kept in the controls' view state across postbacks.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        ' The help link and the help image button both call the client function DisplayHelp with
        ' the same page path.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/master_information/company.htm',1)")
        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/company.htm',1)")

        ' The three free-text memo fields share one rule. The keypress handler returns the
        ' filter's result, so a false result blocks the key, and CleanString runs on the field
        ' when it loses focus.
        txtAddress.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtAddress.Attributes.Add("onblur", "javascript:CleanString(this);")

        txtAddress2.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtAddress2.Attributes.Add("onblur", "javascript:CleanString(this);")

        txtMsgOnInvoice.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event);")
        txtMsgOnInvoice.Attributes.Add("onblur", "javascript:CleanString(this);")

        ' The tax ID gets the checkPhoneFax keypress filter first. gf_SetMaskAttributes then
        ' receives the mask that gf_chkMask returns for Company.CoTaxID. When that returns False,
        ' onkeypress is set to checkPhoneFax again.
        txtTaxID.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        If gf_SetMaskAttributes(txtTaxID, gf_chkMask("Company", "CoTaxID")) = False Then

            txtTaxID.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' Every list in a date group calls validateDates2 with the ids of all three lists. A
        ' change to the day, the month or the year therefore rechecks the whole date.
        ddClosingDay.Attributes.Add("onchange", "javascript:validateDates2('ddClosingDay','ddClosingMonth','ddClosingYear')")
        ddClosingMonth.Attributes.Add("onchange", "javascript:validateDates2('ddClosingDay','ddClosingMonth','ddClosingYear')")
        ddClosingYear.Attributes.Add("onchange", "javascript:validateDates2('ddClosingDay','ddClosingMonth','ddClosingYear')")

        cmbStartDay.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay','cmbStartMonth','cmbStartYear')")
        cmbStartMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay','cmbStartMonth','cmbStartYear')")
        cmbStartYear.Attributes.Add("onchange", "javascript:validateDates2('cmbStartDay','cmbStartMonth','cmbStartYear')")

        cmbDDDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay','cmbDDMonth','cmbDDYear')")
        cmbDDMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay','cmbDDMonth','cmbDDYear')")
        cmbDDYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDDDay','cmbDDMonth','cmbDDYear')")

    End Sub
    ''' <summary>
    ''' Fills fifteen session keys, gs_Company_CusLabels_0 to _14, with default captions. Rows from
    ''' the CustomLabel table for Company can override them. Some of the keys are then copied to the
    ''' page's labels with a trailing colon.
    ''' </summary>
    Private Sub fp_GetCommpanyCustomLabel()
        ' The defaults below are written before the query, so each key has a value even when the
        ' query fails or returns no matching rows.
        Dim strSql As String = String.Empty
        'modified on 23/9/2010
        Session("gs_Company_CusLabels_0") = "Company"
        Session("gs_Company_CusLabels_1") = "Custom 1"
        Session("gs_Company_CusLabels_2") = "Custom 2"
        Session("gs_Company_CusLabels_3") = "Custom 3"
        Session("gs_Company_CusLabels_4") = "Custom 4"
        Session("gs_Company_CusLabels_5") = "Custom 5"
        Session("gs_Company_CusLabels_6") = "State Label"
        Session("gs_Company_CusLabels_7") = "Employer ID"
        Session("gs_Company_CusLabels_8") = "Zip"
        Session("gs_Company_CusLabels_9") = "State"
        Session("gs_Company_CusLabels_10") = "Fax "
        Session("gs_Company_CusLabels_11") = "Phone "
        Session("gs_Company_CusLabels_12") = "Main Service Tax"
        Session("gs_Company_CusLabels_13") = "Main Expense Tax"
        Session("gs_Company_CusLabels_14") = "Tax ID"

        Try

            ' Only rows whose cTableName is 'Company' are read. The field name in each row picks
            ' which session key its caption replaces.
            strSql = "SELECT cFieldName,cFieldCaption,cFieldMask,cFieldType FROM CustomLabel WHERE cTableName = 'Company';"
            Dim dtTableData As DataTable

            ' The row count limit comes from the "MaximumRecords" session item.
            dtTableData = gf_GetDataTable(Session.Item("cnGlobal"), strSql, 0, 10, Session.Item("MaximumRecords"), True)

            If Not dtTableData Is Nothing _
            AndAlso dtTableData.Rows.Count > 0 Then
                For Each dr As DataRow In dtTableData.Rows
                    ' The field name is upper-cased, so matching ignores case. Names not listed
                    ' below leave every key unchanged.
                    Select Case CStr(dr.Item("cFieldName")).ToUpper
                        ' CAPTION is the only case that also rejects an empty caption. For the
                        ' other cases an empty caption is stored, and the label step below then
                        ' keeps the markup text.
                        Case "CAPTION"
                            If Not IsDBNull(dr.Item("cFieldCaption")) _
                            And dr.Item("cFieldCaption") & "" <> "" Then
                                Session("gs_Company_CusLabels_0") = dr.Item("cFieldCaption")
                            End If
                        Case "OTHER1"
                            ' For OTHER1 to OTHER5 a non-null caption replaces the default "Custom
                            ' n" in keys 1 to 5.
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_1") = dr.Item("cFieldCaption")
                        Case "OTHER2"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_2") = dr.Item("cFieldCaption")
                        Case "OTHER3"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_3") = dr.Item("cFieldCaption")
                        Case "OTHER4"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_4") = dr.Item("cFieldCaption")
                        Case "OTHER5"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_5") = dr.Item("cFieldCaption")
                        ' The case text has a trailing space, so only a field name stored as
                        ' "STATE " with the space fills key 6.
                        Case "STATE "
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_6") = dr.Item("cFieldCaption")
                        Case "EMPLOYER ID"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_7") = dr.Item("cFieldCaption")
                        ' "ZIP LABEL" fills key 8, which lblZip shows. "STATE LABEL" fills key 9,
                        ' which lblState shows.
                        Case "ZIP LABEL"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_8") = dr.Item("cFieldCaption")
                        Case "STATE LABEL"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_9") = dr.Item("cFieldCaption")
                        Case "FAX"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_10") = dr.Item("cFieldCaption")
                        Case "PHONE"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_11") = dr.Item("cFieldCaption")
                        ' These case strings include the bracketed abbreviations, so the stored
                        ' field names must match them in full.
                        Case "MAIN SERVICE TAX (MST)"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_12") = dr.Item("cFieldCaption")
                        Case "MAIN EXPENSE TAX (MET)"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_13") = dr.Item("cFieldCaption")
                        Case "COTAXID"
                            If Not IsDBNull((dr.Item("cFieldCaption"))) Then Session("gs_Company_CusLabels_14") = dr.Item("cFieldCaption")
                    End Select
                Next 'dr
            End If 'Not dtTableData Is Nothing _

        Catch ex As Exception
            ' A failed query is swallowed. The defaults written above then stay in place and the
            ' labels below use them.
            Dim exp As Exception
            exp = ex
        Finally
        End Try

        'start - added to override existing labels by default labels
        'resion: no support for following labels
        If Trim(CStr(Session("gs_Company_CusLabels_1") & "")) <> "" Then lblCustom1.Text = CStr(Session("gs_Company_CusLabels_1")) & ":"
        ' Only keys 1–5, 8, 9, 12, 13 and 14 reach the page. A blank or whitespace-only value
        ' keeps the label's markup text. Otherwise a colon is appended, so a caption of "Region"
        ' shows as "Region:".
        If Trim(CStr(Session("gs_Company_CusLabels_2") & "")) <> "" Then lblCustom2.Text = CStr(Session("gs_Company_CusLabels_2")) & ":"
        If Trim(CStr(Session("gs_Company_CusLabels_3") & "")) <> "" Then lblCustom3.Text = CStr(Session("gs_Company_CusLabels_3")) & ":"
        If Trim(CStr(Session("gs_Company_CusLabels_4") & "")) <> "" Then lblCustom4.Text = CStr(Session("gs_Company_CusLabels_4")) & ":"
        If Trim(CStr(Session("gs_Company_CusLabels_5") & "")) <> "" Then lblCustom5.Text = CStr(Session("gs_Company_CusLabels_5")) & ":"
        If Trim(CStr(Session("gs_Company_CusLabels_8") & "")) <> "" Then lblZip.Text = CStr(Session("gs_Company_CusLabels_8")) & ":"
        If Trim(CStr(Session("gs_Company_CusLabels_9") & "")) <> "" Then lblState.Text = CStr(Session("gs_Company_CusLabels_9")) & ":"

        ' Label2 shows the Main Service Tax caption (key 12) and Label3 the Main Expense Tax
        ' caption (key 13).
        If Trim(CStr(Session("gs_Company_CusLabels_12") & "")) <> "" Then Label2.Text = CStr(Session("gs_Company_CusLabels_12")) & ":"
        If Trim(CStr(Session("gs_Company_CusLabels_13") & "")) <> "" Then Label3.Text = CStr(Session("gs_Company_CusLabels_13")) & ":"
        If Trim(CStr(Session("gs_Company_CusLabels_14") & "")) <> "" Then lblTaxID.Text = CStr(Session("gs_Company_CusLabels_14")) & ":"
        'end - added to override existing labels by default labels

    End Sub
    ''' <summary>
    ''' Turns the AllowUpdate_Company session flag into the Enabled state of the save, apply and
    ''' logo controls. It must run after fp_GetCompanySecurity has set that flag.
    ''' </summary>
    Private Sub fp_ImplementCompanySecurity()

        ' The session item is an Object, and assigning it to Enabled converts it to Boolean at run
        ' time.
        cmdSave.Enabled = Session("AllowUpdate_Company")
        lnkSave.Enabled = Session("AllowUpdate_Company")

        btnImgApply.Enabled = Session("AllowUpdate_Company")

        'Added code here on 17/02/2011
        cmdAdd.Enabled = Session("AllowUpdate_Company")
        lnkAdd.Enabled = Session("AllowUpdate_Company")
        cmdRemove.Enabled = Session("AllowUpdate_Company")
        lnkRemove.Enabled = Session("AllowUpdate_Company")

    End Sub
    ''' <summary>
    ''' Both permissions start as allowed. When the "gb_SecurityOn" session flag is True, they are
    ''' narrowed from a pipe-separated string. The first field controls read access, which ends the
    ''' response when denied, and the second controls update access.
    ''' </summary>
    Private Sub fp_GetCompanySecurity(ByVal UID As String)
        ' Three permission slots, indexes 0 to 2, each preset to 1 (allowed).
        Dim l_bttriggers(2) As Byte
        Dim l_int16Cntr As Int16

        For l_int16Cntr = 0 To 2
            l_bttriggers(l_int16Cntr) = CByte("1")
        Next

        ' Without security switched on, these defaults stand and the user can read and update.
        Session.Item("AllowRead_Company") = True
        Session.Item("AllowUpdate_Company") = True

        If Session.Item("gb_SecurityOn") = True Then
            Dim l_sPerm As String

            ' The 7 selects the settings requested for this page. The result is handled as a
            ' pipe-delimited list of single-digit flags.
            l_sPerm = gf_GetSecuritySettings(7, UID, Session.Item("cnGlobal"), True)

            ' Each empty field between two pipes becomes "1". Three passes are needed because
            ' Replace does not revisit overlaps: "|||" turns into "|1||" on the first pass and
            ' "|1|1|" on the second.
            l_sPerm = l_sPerm.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' Strips the leading and trailing pipe. For example, "|1|0|" becomes "1|0".
            If Left(l_sPerm, 1) = "|" Then l_sPerm = Mid(l_sPerm, 2, l_sPerm.Length - 2)

            Dim l_iCntr As Short
            Dim l_iIndex As Short
            ' The string is walked in steps of two, reading characters 0, 2, 4 and so on. "1|0"
            ' therefore fills slot 0 with 1 and slot 1 with 0.
            For l_iCntr = 0 To Len(Trim(l_sPerm)) - 1 Step 2
                Try
                    ' The slot is reset to 1 first. A character that cannot convert to Byte makes
                    ' the next assignment throw, and the slot is then left at 1.
                    l_bttriggers(l_iIndex) = "1"
                Catch
                End Try
                Try
                    ' The Catch blocks also absorb fields beyond the third. The index runs past
                    ' slot 2, so only the first three fields count.
                    l_bttriggers(l_iIndex) = l_sPerm.Substring(l_iCntr, 1)
                Catch
                End Try
                l_iIndex = l_iIndex + 1
            Next

            ' A 0 in the first field denies reading. For example, "|0|1|" leads to the permission
            ' message and the end of the response.
            If l_bttriggers(0) = 0 Then Session.Item("AllowRead_Company") = False

            If Session.Item("AllowRead_Company") = False Then
                MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            End If

            ' A 0 in the second field leaves read access but denies updates. For example, "|1|0|"
            ' keeps the page open with saving disabled.
            If l_bttriggers(1) = 0 Then Session.Item("AllowUpdate_Company") = False
        End If
    End Sub
    ''' <summary>
    ''' Stores this page as the return target before leaving. Redirect with True ends the current
    ''' response at once.
    ''' </summary>
    Private Sub lnkLicense_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLicense.Click
        Session.Item("ReturnURL") = "frmComp.aspx"
        Response.Redirect("frmlicense.aspx", True)

    End Sub
    ''' <summary>
    ''' Saves the form to the Company table. The row count decides between an UPDATE and an INSERT,
    ''' and the SQL is built as text in two variants: "JET" provider values use #...# date literals,
    ''' other providers use quoted strings. After running the statement, it stores the closing date
    ''' in session and writes an event log entry.
    ''' </summary>
    Protected Sub fp_Save()

        Dim l_dateTime As String = ""
        Dim l_dateDD As String = ""
        Dim l_ddateClosing As String = ""

        Dim l_sSql As String = "SELECT COUNT(*) FROM Company;"
        Dim l_sRowCount As String = ""
        Dim l_sTaxService As String
        Dim l_sTaxExpense As String

        ' The count comes back as a string. An empty string is treated as a failed count.
        l_sRowCount = gf_ExecuteQueryScalar(l_sSql, Session.Item("cnGlobal"))


        ' Nothing is built in this branch, so l_sSql still holds the count query and
        ' l_ddateClosing stays empty. The CDate call in the Try below then throws and the save
        ' alert is shown.
        If l_sRowCount = "" Then 'No process in case of error.
        ElseIf CInt(l_sRowCount) > 0 Then
            ' The UPDATE has no WHERE clause, so it applies to every row in Company. fp_GetData
            ' reads only the first row.
            l_sSql = "UPDATE Company SET "
            'EXV code added On 02/03/2011
            'start EXV
            If cmbStartMonth.SelectedValue = "MM" Or cmbStartDay.SelectedValue = "DD" Or cmbStartYear.SelectedValue = "YYYY" Then
                ' Any placeholder left in the fiscal year start group stores NULL, even if the
                ' other two lists hold values.
                l_sSql &= "CoFYBeginDate = NULL,"
            Else
                ' Building the date through gf_ConvertDateToString keeps the day/month order out
                ' of this code. MakeUSDATE then formats it for the SQL literal.
                l_dateTime = gf_ConvertDateToString(cmbStartDay.SelectedValue, cmbStartMonth.SelectedValue, cmbStartYear.SelectedValue)
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_sSql = l_sSql & "CoFYBeginDate = #" & MakeUSDATE(l_dateTime, False) & "#, "
                Else
                    l_sSql = l_sSql & "CoFYBeginDate = '" & MakeUSDATE(l_dateTime, False) & "',"
                End If
            End If
            'end EXV
            If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
                l_sSql &= "CoFYEndDate = NULL,"
            Else

                l_dateDD = gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue)
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_sSql = l_sSql & "CoFYEndDate = #" & MakeUSDATE(l_dateDD, False) & "#, "
                Else
                    l_sSql = l_sSql & "CoFYEndDate = '" & MakeUSDATE(l_dateDD, False) & "',"
                End If
            End If

            ' Unlike the fiscal year dates, an incomplete closing date is never NULL. It becomes
            ' 01/01/1900, and l_ddateClosing gets "1/1/1900" so the session value set after saving
            ' is always a date.
            If ddClosingMonth.SelectedValue = "MM" Or ddClosingDay.SelectedValue = "DD" Or ddClosingYear.SelectedValue = "YYYY" Then
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_ddateClosing = "1/1/1900"
                    l_sSql = l_sSql & "ClosingDate = #01/01/1900#, "
                Else
                    l_ddateClosing = "1/1/1900"
                    l_sSql = l_sSql & "ClosingDate = '01/01/1900',"
                End If

            Else
                l_ddateClosing = gf_ConvertDateToString(ddClosingDay.SelectedValue, ddClosingMonth.SelectedValue, ddClosingYear.SelectedValue)
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_sSql = l_sSql & "ClosingDate = #" & MakeUSDATE(l_ddateClosing, False) & "#, "
                Else
                    l_sSql = l_sSql & "ClosingDate = '" & MakeUSDATE(l_ddateClosing, False) & "',"
                End If
            End If

            ' Text columns are quoted and passed through fp_SqlText. The address goes through
            ' gf_CleanString instead. Every SET piece ends with a comma, and LastUpdated below
            ' closes the list.
            l_sSql &= "CoName = '" & fp_SqlText(txtCompName.Text) & "', "
            l_sSql &= "CoAddress = '" & gf_CleanString(txtAddress.Text) & "', "
            l_sSql &= "CoCity ='" & fp_SqlText(txtCity.Text) & "', "
            l_sSql &= "CoZip = '" & fp_SqlText(txtZip.Text) & "', "
            l_sSql &= "CoState = '" & fp_SqlText(txtState.Text) & "', "
            l_sSql &= "CoCountry ='" & fp_SqlText(txtCountry.Text) & "', "
            l_sSql &= "CoEmail = '" & fp_SqlText(txtEmail.Text) & "', "
            l_sSql &= "CoPhone = '" & fp_SqlText(txtPhone.Text) & "', "
            l_sSql &= "CoEmployerID = '" & fp_SqlText(txtEmpID.Text) & "', "
            l_sSql &= "CoAddress2 = '" & fp_SqlText(txtAddress2.Text) & "', "
            l_sSql &= "CoTaxID = '" & fp_SqlText(txtTaxID.Text) & "', "
            l_sSql &= "CoFax = '" & fp_SqlText(txtFax.Text) & "', "
            l_sSql &= "CoURL = '" & fp_SqlText(txtweb.Text) & "', "
            l_sSql &= "Other1 = '" & fp_SqlText(txtCust1.Text) & "', "
            l_sSql &= "Other2 = '" & fp_SqlText(txtCust2.Text) & "', "
            l_sSql &= "Other3 = '" & fp_SqlText(txtCust3.Text) & "', "
            l_sSql &= "Other4 = '" & fp_SqlText(txtCust4.Text) & "', "
            l_sSql &= "Other5 = '" & fp_SqlText(txtcust5.Text) & "', "
            l_sSql &= "MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "', "
            ' The non-empty test uses the untrimmed text. A box holding only spaces reaches
            ' fp_SqlNumber, fails to parse and is written as NULL.
            If Not txtMST.Text = "" Then l_sSql &= "MainServiceTax = " & fp_SqlNumber(txtMST.Text) & ", " Else l_sSql &= "MainServiceTax = NULL, "
            If Not txtMET.Text = "" Then l_sSql &= "MainExpenseTax = " & fp_SqlNumber(txtMET.Text) & ", " Else l_sSql &= "MainExpenseTax = NULL, "

            'Modified on 03/11/2010
            If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                ' Server local time converted to UTC is stored as LastUpdated. MakeUSDATE gets
                ' True here and False for the date-only columns. The ";" closes the SET list.
                l_sSql = l_sSql & "LastUpdated= #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#;"
            Else
                l_sSql = l_sSql & "LastUpdated= '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "';"
            End If

            'End modified on 03/11/2010


        Else
            ' INSERT path. The closing-date pieces appended to l_sSql here are thrown away when
            ' l_sSql is reassigned at the INSERT below. Only l_ddateClosing carries forward.
            If ddClosingMonth.SelectedValue = "MM" Or ddClosingDay.SelectedValue = "DD" Or ddClosingYear.SelectedValue = "YYYY" Then

                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_ddateClosing = "1/1/1900"
                    l_sSql = l_sSql & "ClosingDate = #01/01/1900#, "
                Else
                    l_ddateClosing = "1/1/1900"
                    l_sSql = l_sSql & "ClosingDate = '01/01/1900',"
                End If

            Else

                ' Chooses the order of the pieces from the current culture's short date pattern.
                ' Under a day-first pattern, day 5 and month 3 join as "5/3/…"; otherwise they
                ' join as "3/5/…". Either way CDate parses the result and the String variable
                ' holds the date re-formatted in that culture.
                If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "d/MM/yyyy" Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = "dd/MM/yyyy" Then '//FORMAT OF DATE IN HINDI CULTURE
                    l_ddateClosing = CDate(ddClosingDay.SelectedValue & "/" & ddClosingMonth.SelectedValue & "/" & ddClosingYear.SelectedValue)
                Else '//FORMAT OF DATE IN ENGLISH CULTURE
                    l_ddateClosing = CDate(ddClosingMonth.SelectedValue & "/" & ddClosingDay.SelectedValue & "/" & ddClosingYear.SelectedValue)
                End If


                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_sSql = l_sSql & "ClosingDate = #" & MakeUSDATE(l_ddateClosing, False) & "#, "
                Else
                    l_sSql = l_sSql & "ClosingDate = '" & MakeUSDATE(l_ddateClosing, False) & "',"
                End If
            End If

            ' As with the closing date, the text appended to l_sSql in this block is discarded.
            ' l_dateTime carries the literal into the INSERT, either "NULL" or the date wrapped in
            ' # or quotes.
            If cmbStartMonth.SelectedValue = "MM" Or cmbStartDay.SelectedValue = "DD" Or cmbStartYear.SelectedValue = "YYYY" Then
                l_sSql &= "CoFYBeginDate = NULL,"
                l_dateTime = "NULL"
            Else
                l_dateTime = gf_ConvertDateToString(cmbStartDay.SelectedValue, cmbStartMonth.SelectedValue, cmbStartYear.SelectedValue)

                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_sSql = l_sSql & "CoFYBeginDate = #" & MakeUSDATE(l_dateTime, False) & "#, "
                    l_dateTime = "#" & MakeUSDATE(l_dateTime, False) & "#"
                Else
                    l_sSql = l_sSql & "CoFYBeginDate = '" & MakeUSDATE(l_dateTime, False) & "',"
                    l_dateTime = "'" & MakeUSDATE(l_dateTime, False) & "'"
                End If
            End If
            ' l_dateDD becomes the complete SQL literal for CoFYEndDate, quotes or # included, or
            ' the bare word NULL.
            If cmbDDMonth.SelectedValue = "MM" Or cmbDDDay.SelectedValue = "DD" Or cmbDDYear.SelectedValue = "YYYY" Then
                l_dateDD = "NULL"

            Else

                l_dateDD = gf_ConvertDateToString(cmbDDDay.SelectedValue, cmbDDMonth.SelectedValue, cmbDDYear.SelectedValue)
                If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                    l_dateDD = "#" & MakeUSDATE(l_dateDD, False) & "#"

                Else
                    l_dateDD = "'" & MakeUSDATE(l_dateDD, False) & "'"
                End If
            End If

            ' Trimmed before testing, so blank or space-only boxes give NULL. fp_SqlNumber also
            ' gives NULL for text it cannot parse.
            If txtMST.Text.Trim = "" Then l_sTaxService = "NULL" Else l_sTaxService = fp_SqlNumber(txtMST.Text.Trim)
            If txtMET.Text.Trim = "" Then l_sTaxExpense = "NULL" Else l_sTaxExpense = fp_SqlNumber(txtMET.Text.Trim)


            ' Column order here must match the VALUES order below.
            l_sSql = "INSERT INTO Company(CoName,CoAddress,CoCity, "
            l_sSql = l_sSql & " CoZip,CoState,CoCountry,CoEmail,CoPhone,CoEmployerID,CoAddress2, "
            l_sSql = l_sSql & " CoTaxID,CoFax,CoURL,Other1,Other2,Other3,Other4,Other5,MessageOnInvoice, "
            l_sSql = l_sSql & " MainServiceTax,MainExpenseTax,CoFYBeginDate,CoFYEndDate,ClosingDate,LastUpdated) "

            ' Text values are single-quoted, and the address again goes through gf_CleanString.
            ' The tax and fiscal year values are inserted unquoted because they already hold NULL,
            ' a number or a finished date literal. The closing date is wrapped here for the
            ' current provider.
            l_sSql = l_sSql & " VALUES ( '" & _
                    fp_SqlText(txtCompName.Text.Trim) & "','" & _
                    gf_CleanString(txtAddress.Text.Trim) & "','" & _
                    fp_SqlText(txtCity.Text.Trim) & "','" & _
                    fp_SqlText(txtZip.Text.Trim) & "','" & _
                    fp_SqlText(txtState.Text.Trim) & "','" & _
                    fp_SqlText(txtCountry.Text.Trim) & "','" & _
                    fp_SqlText(txtEmail.Text.Trim) & "','" & _
                    fp_SqlText(txtPhone.Text.Trim) & "','" & _
                    fp_SqlText(txtEmpID.Text.Trim) & "','" & _
                    fp_SqlText(txtAddress2.Text.Trim) & "','" & _
                    fp_SqlText(txtTaxID.Text.Trim) & "','" & _
                    fp_SqlText(txtFax.Text.Trim) & "','" & _
                    fp_SqlText(txtweb.Text.Trim) & "','" & _
                    fp_SqlText(txtCust1.Text.Trim) & "','" & _
                    fp_SqlText(txtCust2.Text.Trim) & "','" & _
                    fp_SqlText(txtCust3.Text.Trim) & "','" & _
                    fp_SqlText(txtCust4.Text.Trim) & "','" & _
                    fp_SqlText(txtcust5.Text.Trim) & "','" & _
                    fp_SqlText(txtMsgOnInvoice.Text.Trim) & "'," & _
                    l_sTaxService & "," & _
                    l_sTaxExpense & "," & _
                    l_dateTime & "," & _
                    l_dateDD & "," & _
                    IIf(UCase(Session.Item("gs_DataProvider")) = "JET", "#" & MakeUSDATE(l_ddateClosing, False) & "#", "'" & MakeUSDATE(l_ddateClosing, False) & "'") & ","

            ' Adds LastUpdated as the last value and closes the VALUES list.
            If UCase(Session.Item("gs_DataProvider")) = "JET" Then
                l_sSql = l_sSql & " #" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#);"
            Else
                l_sSql = l_sSql & " '" & MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "');"
            End If

        End If

        Try
            ' The UPDATE or INSERT built above runs in one call, and a failure skips the session
            ' and log steps below.
            gf_ExecuteQuery(Session.Item("cnGlobal"), l_sSql)
            ' After a placeholder closing date this holds 1/1/1900. The value is parsed from
            ' l_ddateClosing in the current culture.
            Session.Item("gs_ClosingDate") = CDate(l_ddateClosing)

            ' The same count that chose UPDATE or INSERT decides whether the log entry reads
            ' "Modify" or "New".
            If CInt(l_sRowCount) > 0 Then
                WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Company", "Modify", txtCompName.Text.Trim)
            Else
                WriteToEventLogFile(Session.Item("gs_UserID").ToString, "Company", "New", txtCompName.Text.Trim)
            End If
        Catch ex As Exception
            Dim exp As Exception
            exp = ex
            Alert.Show("Company details could not be saved.")
        End Try

    End Sub

    ''' <summary>
    ''' For example, Kids' Toys becomes Kids'' Toys, which the database reads back as the original
    ''' text.
    ''' </summary>
    Private Function fp_SqlText(ByVal p_sValue As String) As String
        ' Doubles single quotes so the value stays inside its SQL string literal
        Return p_sValue.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Returns the input unchanged when it parses as an invariant-culture number, so "7.5" and
    ''' "1e2" pass as written. Neither "7,5" nor "abc" is accepted under NumberStyles.Float, and
    ''' both become NULL.
    ''' </summary>
    Private Function fp_SqlNumber(ByVal p_sValue As String) As String
        ' Only a valid number is written into the SQL, anything else becomes NULL
        Dim l_dValue As Double
        If Double.TryParse(p_sValue, NumberStyles.Float, CultureInfo.InvariantCulture, l_dValue) Then Return p_sValue
        Return "NULL"
    End Function

    ''' <summary>
    ''' When the name differs from the one loaded, the save waits. The confirmation panel is shown,
    ''' the form panels are disabled and all nine date lists are hidden; cmdPnlOk_Click then
    ''' restores them and saves. If ViewState has no name, as after an empty table, it compares
    ''' equal to "", so a blank name saves directly.
    ''' </summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        If ViewState("CurrentCompany Name") <> txtCompName.Text.Trim Then
            PanelAlert.Visible = True
            Panel2.Enabled = False
            pnlBottom.Enabled = False
            ddClosingDay.Visible = False
            ddClosingMonth.Visible = False
            ddClosingYear.Visible = False
            cmbStartDay.Visible = False
            cmbStartMonth.Visible = False
            cmbStartYear.Visible = False
            cmbDDDay.Visible = False
            cmbDDMonth.Visible = False
            cmbDDYear.Visible = False
        Else
            fp_Save()
        End If


    End Sub

    ''' <summary>
    ''' Same flow as cmdSave_Click, except the direct save also requires the AllowUpdate_Company
    ''' flag.
    ''' </summary>
    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        If ViewState("CurrentCompany Name") <> txtCompName.Text.Trim Then
            PanelAlert.Visible = True
            Panel2.Enabled = False
            pnlBottom.Enabled = False
            ddClosingDay.Visible = False
            ddClosingMonth.Visible = False
            ddClosingYear.Visible = False
            cmbStartDay.Visible = False
            cmbStartMonth.Visible = False
            cmbStartYear.Visible = False
            cmbDDDay.Visible = False
            cmbDDMonth.Visible = False
            cmbDDYear.Visible = False
        Else
            If Session.Item("AllowUpdate_Company") = True Then fp_Save()
        End If

    End Sub

    ''' <summary>
    ''' Registers a script block that calls the client function LogoutNavigator(false) when the page
    ''' renders. fp_AddLogo's error script uses the same type and key, and only the first block
    ''' registered under a key in a request is emitted.
    ''' </summary>
    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Dim l_sJavaScript As String
        l_sJavaScript = "<script language=Javascript> " & _
                         " LogoutNavigator(false); " & _
                         "</script>"

        Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Alert Message", l_sJavaScript)

    End Sub

    Private Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Dim l_sJavaScript As String
        l_sJavaScript = "<script language=Javascript> " & _
                         " LogoutNavigator(false); " & _
                         "</script>"

        Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Alert Message", l_sJavaScript)

    End Sub

    ''' <summary>
    ''' HiddenField1 carries the answer from the client-side confirmation attached in
    ''' Page_PreRender. "True" applies the invoice message at once, "False" does nothing, and an
    ''' empty value moves the confirmation panel into view. Any other value does nothing.
    ''' </summary>
    Protected Sub btnImgApply_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles btnImgApply.Click
        If HiddenField1.Value = "True" Then

            Dim l_sSql As String = String.Empty

            Try
                ' Every Client row is updated, then every Project row. If the Project update
                ' fails, the Client change already made remains.
                l_sSql = "UPDATE Client SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
                gf_ExecuteQuery(Session.Item("cnGlobal"), l_sSql)

                l_sSql = "UPDATE Project SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
                gf_ExecuteQuery(Session.Item("cnGlobal"), l_sSql)
            Catch ex As Exception
                Alert.Show("Message on invoice could not be applied to all records.")
            End Try

        ElseIf HiddenField1.Value = "False" Then
        ElseIf HiddenField1.Value = "" Then 'Display the confirmation 
            ' Positions the confirmation panel inside the form. btnNo_Click and the Yes handlers
            ' move it to the lower position 550px.
            conformationPanel.Style.Add("top", "250px")
            conformationPanel.Style.Add("left", "12px")

        End If

    End Sub

    ''' <summary>
    ''' PreRender runs on every request, so the confirmation handler is attached each time before
    ''' the button renders.
    ''' </summary>
    Protected Sub Page_PreRender(sender As Object, e As System.EventArgs) Handles MyBase.PreRender
        btnImgApply.Attributes.Add("onclick", "javascript:chkBlankInvMsg('Message on invoice for all Clients will be reset. Do you want to continue?');")
    End Sub

    ''' <summary>
    ''' Closes the choice without changing any records by moving the panel to the same position the
    ''' Yes handlers use.
    ''' </summary>
    Protected Sub btnNo_Click(sender As Object, e As System.EventArgs) Handles btnNo.Click
        conformationPanel.Style.Add("top", "550px")
        conformationPanel.Style.Add("left", "12px")
    End Sub

    ''' <summary>
    ''' Overwrites the invoice message of every Client and Project row, custom ones included.
    ''' Without update permission it exits before the panel is moved.
    ''' </summary>
    Protected Sub btnYesToAll_Click(sender As Object, e As System.EventArgs) Handles btnYesToAll.Click
        If Session.Item("AllowUpdate_Company") = False Then Exit Sub
        Dim l_sSql As String = String.Empty

        Try
            l_sSql = "UPDATE Client SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
            gf_ExecuteQuery(Session.Item("cnGlobal"), l_sSql)

            l_sSql = "UPDATE Project SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "';"
            gf_ExecuteQuery(Session.Item("cnGlobal"), l_sSql)
        Catch ex As Exception
            Alert.Show("Message on invoice could not be applied to all records.")
        End Try
        conformationPanel.Style.Add("top", "550px")
        conformationPanel.Style.Add("left", "12px")
    End Sub

    ''' <summary>
    ''' Fills only Client and Project rows whose message is empty or NULL, so messages set per
    ''' record are kept.
    ''' </summary>
    Protected Sub btnYes_Click(sender As Object, e As System.EventArgs) Handles btnYes.Click
        If Session.Item("AllowUpdate_Company") = False Then Exit Sub
        Dim l_sSql As String = String.Empty

        Try
            l_sSql = "UPDATE Client SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "' WHERE MessageOnInvoice ='' OR MessageOnInvoice IS NULL;"
            gf_ExecuteQuery(Session.Item("cnGlobal"), l_sSql)

            l_sSql = "UPDATE Project SET MessageOnInvoice = '" & fp_SqlText(txtMsgOnInvoice.Text) & "' WHERE MessageOnInvoice ='' OR MessageOnInvoice IS NULL;"
            gf_ExecuteQuery(Session.Item("cnGlobal"), l_sSql)
        Catch ex As Exception
            Alert.Show("Message on invoice could not be applied to all records.")
        End Try
        conformationPanel.Style.Add("top", "550px")
        conformationPanel.Style.Add("left", "12px")

    End Sub

    ''' <summary>
    ''' Confirmation of a name change. The form and date lists that cmdSave_Click or lnkSave_Click
    ''' hid are restored, then the save runs if the user may update.
    ''' </summary>
    Protected Sub cmdPnlOk_Click(sender As Object, e As System.EventArgs) Handles cmdPnlOk.Click

        ddClosingDay.Visible = True
        ddClosingMonth.Visible = True
        ddClosingYear.Visible = True

        cmbStartDay.Visible = True
        cmbStartMonth.Visible = True
        cmbStartYear.Visible = True
        cmbDDDay.Visible = True
        cmbDDMonth.Visible = True
        cmbDDYear.Visible = True
        PanelAlert.Visible = False
        Panel2.Enabled = True
        pnlBottom.Enabled = True
        If Session.Item("AllowUpdate_Company") = True Then fp_Save()

    End Sub

    ''' <summary>
    ''' Restores the form without saving. The changed name stays in the text box, so the next save
    ''' asks again.
    ''' </summary>
    Protected Sub cmdPnlCancel_Click(sender As Object, e As System.EventArgs) Handles cmdPnlCancel.Click
        ddClosingDay.Visible = True
        ddClosingMonth.Visible = True
        ddClosingYear.Visible = True

        cmbStartDay.Visible = True
        cmbStartMonth.Visible = True
        cmbStartYear.Visible = True
        cmbDDDay.Visible = True
        cmbDDMonth.Visible = True
        cmbDDYear.Visible = True

        PanelAlert.Visible = False
        Panel2.Enabled = True
        pnlBottom.Enabled = True
    End Sub
    '-----------------------------------------------------------------------------------------------------------------
    'Name               :  cmdCancel_Click
    'Arguments          :  -sender,e
    'Returns            :  Nothing
    'Description        :  This code was used to Hide Panel
    '                   :  
    'Created            :  24/01/2011
    'Revision History   :  create

    Protected Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        ' Hides the logo panel through its CSS display style only. The panel is still rendered.
        pnlAddLogo.Style("display") = "none"
    End Sub


    '-----------------------------------------------------------------------------------------------------------------
    'Name               :  lnkAdd_Click
    'Arguments          :  -sender,e
    'Returns            :  Nothing
    'Description        :  Event is called when a user clicks on the Add link button.
    '                   :  This procedure calls fp_ShowAddLogoPanel procedure 
    'Created            :  04/02/2011
    'Revision History   :  [to call fp_ShowAddLogoPanel procedure]
    '-----------------------------------------------------------------------------------------------------------------
    Protected Sub lnkAdd_Click(sender As Object, e As System.EventArgs) Handles lnkAdd.Click
        ' The link and the image button both open the same upload panel.
        fp_ShowAddLogoPanel()
    End Sub

    '-----------------------------------------------------------------------------------------------------------------
    'Name               :  cmdAdd_Click
    'Arguments          :  -sender,e
    'Returns            :  Nothing
    'Description        :  Event is called when a user clicks on the Add image button.
    '                   :  This procedure calls fp_ShowAddLogoPanel procedure 
    'Created            :  04/02/2011
    'Revision History   :  [to call fp_ShowAddLogoPanel procedure]
    '-----------------------------------------------------------------------------------------------------------------
    Protected Sub cmdAdd_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdAdd.Click
        fp_ShowAddLogoPanel()
    End Sub

    '-----------------------------------------------------------------------------------------------------------------
    'Name               :  fp_ShowAddLogoPanel()
    'Arguments          :  -Nothing
    'Returns            :  Nothing
    'Description        :  This code was used to show Panel Add Logo
    '                   :  
    'Created            :  24/01/2011
    'Revision History   :  [to show Add Logo panel]
    '-----------------------------------------------------------------------------------------------------------------
    Private Sub fp_ShowAddLogoPanel()
        ' The panel is shown through display:block and placed at a fixed position.
        pnlAddLogo.Style("display") = "block"
        pnlAddLogo.Style.Add("top", "160px")
        pnlAddLogo.Style.Add("left", "160px")

    End Sub

    '-----------------------------------------------------------------------------------------------------------------
    'Name               :  cmdAddLogo_Click(sender As Object, e As System.EventArgs)
    'Arguments          :  -sender,e
    'Returns            :  Nothing
    'Description        :  This code was used to call procedure fp_AddLogo()to add the company logo.
    '                   :  
    'Created            :  24/01/2011
    'Revision History   :  
    '                   :  [26/02/2011][to add logo create procedure fp_AddLogo()]
    '-----------------------------------------------------------------------------------------------------------------

    Protected Sub cmdAddLogo_Click(sender As Object, e As System.EventArgs) Handles cmdAddLogo.Click
        ' Uploading is allowed only when the user may update the company.
        If Session.Item("AllowUpdate_Company") = True Then fp_AddLogo()
    End Sub

    '-----------------------------------------------------------------------------------------------------------------
    'Name               :  fp_AddLogo
    'Arguments          :  -Nothing
    'Returns            :  Nothing
    'Description        :  This procedure is used to upload a file from the the user's computer to the linked file directory.
    '                   :  It also adds that image to Logo picture and also stores image into database.
    '                   :  This will save the file only if it does not already exist else it will keep on appending 
    '                   :  a number on the filename until a unique filename is obtained.
    'Created            :  24/01/2011
    'Revision History   :  [Method to save file from user to web server]
    '                          [31/01/2011][to store the file in a database]
    '-----------------------------------------------------------------------------------------------------------------

    Private Sub fp_AddLogo()
        ' Saves the uploaded file to the linked-file folder under a free name. It then reloads the
        ' file, resizes it, re-encodes it in its own format and stores the bytes in the
        ' CompanyLogo column of the first Company row. Each failure shows a message and ends the
        ' method.
        Dim l_sFileSavedAs As String = ""
        Dim l_sFileExtension As String = ""
        Dim l_sPathOnServer As String
        Dim l_sFilename As String
        Dim l_sCheckName As String
        Dim l_iCntr As Integer


        ' PostedFile is Nothing when the request carried no file input.
        If myFile.PostedFile Is Nothing Then ' check for the existence of The posted data property
            Exit Sub ' scenario when we are no data posted to the server
        End If

        With myFile.PostedFile
            ' Checking the FileName of the posted data to determine if user has selected a file
            If Not .FileName = "" Then
                ' Determine a path on the server where the file will be saved to
                l_sPathOnServer = Session.Item("LinkedFilePath")
                ' let us make sure that there is a trailing backslash at the end of the folder path
                If Not l_sPathOnServer.EndsWith("\") Then
                    ' Adds the trailing backslash and writes the corrected path back to session,
                    ' so later uses get the fixed form.
                    l_sPathOnServer = l_sPathOnServer & "\"
                    Session.Item("LinkedFilePath") = l_sPathOnServer
                End If
                ' Determine filename from path passed, because IE captures the full path on the client
                l_sFilename = Path.GetFileName(.FileName)
                ' l_sCheckName is the full path being tried. The loop below changes it until no
                ' file exists there.
                l_sCheckName = l_sPathOnServer & l_sFilename

                l_sFileExtension = Path.GetExtension(l_sFilename)

                'Check if the file has a program associated with it...
                If l_sFileExtension = "" Then
                    ' A file name without an extension is rejected before the type check.
                    Alert.Show("This file does not have a program associated with it and therefore cannot be attached.")
                    Exit Sub
                End If

                ' The extension is compared upper-cased, so "logo.JPG" passes and "logo.jpeg" is
                ' rejected.
                If Not l_sFileExtension.ToUpper = ".BMP" And Not l_sFileExtension.ToUpper = ".JPG" Then
                    Alert.Show("Please select either .bmp or .jpg file.")
                    Exit Sub
                End If

                Dim l_sFileNameWOExt As String = Path.GetFileNameWithoutExtension(l_sFilename)

                'Check if this file already exists and add a running number to store multiple files with same name.
                While File.Exists(l_sCheckName)

                    ' Each try rebuilds the name from the original base name, giving logo.jpg,
                    ' then logo1.jpg, logo2.jpg and so on. The digits never pile up into
                    ' logo12.jpg.
                    Dim l_sNewName As String = l_sFileNameWOExt
                    l_sFileExtension = Path.GetExtension(l_sFilename)
                    l_iCntr = l_iCntr + 1
                    l_sNewName &= l_iCntr.ToString

                    l_sFilename = l_sNewName & l_sFileExtension
                    l_sCheckName = l_sPathOnServer & l_sFilename

                End While

                'Save the file in the new unique name
                Try
                    ' If writing fails, l_sFileSavedAs stays empty and the check after this block
                    ' stops the method.
                    .SaveAs(l_sCheckName)
                    l_sFileSavedAs = l_sCheckName
                Catch ex As Exception
                    Dim exp As Exception
                    exp = ex
                    Alert.Show("The selected file could not be saved on the server.")
                End Try
            End If
        End With

        ' From here on the file exists on disk under l_sFileSavedAs.
        If l_sFileSavedAs = "" Then Exit Sub ' let us exit the sub, we can't proceed. Something wrong.

        Dim l_CompanyDataAdapter As OleDb.OleDbDataAdapter = Nothing
        Dim l_datatableCompanyData As DataTable = Nothing
        Dim l_CommandbuilderCompany As OleDb.OleDbCommandBuilder = Nothing
        Dim l_datarowCompanyData As DataRow = Nothing

        Dim l_sExt As String = ""
        Try

            ' Mid is 1-based and LastIndexOf is 0-based, so adding 2 starts just after the dot.
            ' For "a.jpg", the index is 1 and Mid from 3 gives "jpg".
            l_sExt = Mid(l_sFileSavedAs, l_sFileSavedAs.LastIndexOf(".") + 2)

            ' The saved name kept the uploaded extension, so this check repeats the earlier one on
            ' the stored path. Exit Sub here still runs the Finally block.
            If Not l_sExt.ToUpper = "BMP" And Not l_sExt.ToUpper = "JPG" Then
                Alert.Show("Please select either .bmp or .jpg file.")
                Exit Sub
            End If

            ' The file is read into memory before decoding, so the Image does not keep the saved
            ' file open.
            Dim TheImg As Image
            Dim newHeight As Integer
            Dim newWidth As Integer
            Dim l_iDecreasedWidth As Integer
            Dim l_iDecreasedHeight As Integer
            'Load the new image.
            TheImg = Image.FromStream(New MemoryStream(File.ReadAllBytes(l_sFileSavedAs)))
            'No DPI (a BMP on this host, a JPEG without one) is taken as the screen's 96
            If TheImg.HorizontalResolution < 1 Or TheImg.VerticalResolution < 1 Then CType(TheImg, Bitmap).SetResolution(96, 96)

            'Get the new image's height.
            newHeight = TheImg.Height
            newWidth = TheImg.Width
            ' The target size passed below is the resolution plus (size − 96), that is, size + DPI
            ' − 96. A 300×200 image at 96 DPI keeps 300×200, at 72 DPI it becomes 276×176, and at
            ' 150 DPI it becomes 354×254.
            l_iDecreasedWidth = TheImg.Width - 96
            l_iDecreasedHeight = TheImg.Height - 96
            ' A width of exactly 96 at a resolution below 96 keeps its size. At 72 DPI the offset
            ' becomes 96 − 72 = 24 and the target is 72 + 24 = 96, where the general rule would
            ' give 72.
            If l_iDecreasedWidth = 0 AndAlso TheImg.HorizontalResolution < 96 Then
                l_iDecreasedWidth = TheImg.Width - TheImg.HorizontalResolution
            End If
            If l_iDecreasedHeight = 0 AndAlso TheImg.VerticalResolution < 96 Then
                l_iDecreasedHeight = TheImg.Height - TheImg.VerticalResolution
            End If


            Dim l_imgSource As Image = TheImg
            ' The source is disposed once the resized copy exists. The copy's DPI is set equal to
            ' its pixel size by ff_ShrinkLogoImage.
            TheImg = ff_ShrinkLogoImage(l_imgSource, l_imgSource.HorizontalResolution + l_iDecreasedWidth, l_imgSource.VerticalResolution + l_iDecreasedHeight)
            l_imgSource.Dispose()

            Dim ms As New System.IO.MemoryStream ' temporary storage for the image file

            ' Points the picture at the same serving page fp_GetData uses.
            LogoPic.ImageUrl = "frmCompanyLogo.aspx"

            ' The re-encoded format follows the extension, so a .bmp upload is stored as BMP and a
            ' .jpg upload as JPEG.
            If UCase(l_sExt) = "BMP" Then
                TheImg.Save(ms, System.Drawing.Imaging.ImageFormat.Bmp)
            Else
                TheImg.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
            End If
            TheImg.Dispose()

            ' GetBuffer hands back the stream's internal array, which is sized to its capacity.
            ' The stored value can therefore carry unused bytes after the encoded image.
            Dim bytes As Byte() = ms.GetBuffer ' get the contents of memorystream as a byte array
            ms.Close() ' and close it

            Try

                ' The command builder derives the UPDATE from this SELECT over all Company
                ' columns. It needs the table's key information to do so.
                l_CompanyDataAdapter = New OleDb.OleDbDataAdapter("SELECT * FROM Company;", CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
                l_datatableCompanyData = New DataTable
                l_CommandbuilderCompany = New OleDb.OleDbCommandBuilder(l_CompanyDataAdapter)

                l_CompanyDataAdapter.Fill(l_datatableCompanyData)

                ' An empty Company table makes Rows(0) throw. The inner Catch reports it as a
                ' failed logo save.
                l_datarowCompanyData = l_datatableCompanyData.Rows(0)

                With l_datarowCompanyData
                    .BeginEdit()
                    l_datarowCompanyData.Item("CompanyLogo") = bytes
                    .EndEdit()
                End With
                ' Update sends only the changed row, the first one, with its new CompanyLogo
                ' value.
                l_CompanyDataAdapter.Update(l_datatableCompanyData)
            Catch ex As Exception
                Dim exp As Exception
                exp = ex
                Alert.Show("The logo could not be saved.")
            End Try
            ' One logo at a time: from here only Remove is offered.
            cmdRemove.Enabled = True
            lnkRemove.Enabled = True
            cmdAdd.Enabled = False
            lnkAdd.Enabled = False
        Catch ex As BadImageFormatException
            Alert.Show("Please select a correct picture formate")

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(frmComp), "Alert Message", _
                "<script language=Javascript> alert('Selected file does not have proper permissions or file has been removed.'); </script>")

        Finally
            ' The Finally block runs on every path out of the Try, early Exit Sub included, and
            ' disposes the adapter and the command builder.
            If Not l_CompanyDataAdapter Is Nothing Then
                l_CompanyDataAdapter.Dispose()
            End If
            l_CompanyDataAdapter = Nothing
            l_datatableCompanyData = Nothing
            If Not l_CommandbuilderCompany Is Nothing Then
                l_CommandbuilderCompany.Dispose()
            End If
            l_CommandbuilderCompany = Nothing
            l_datarowCompanyData = Nothing
        End Try

    End Sub


    '-----------------------------------------------------------------------------------------------------------------
    'Name               : lnkRemove_Click
    'Arguments          : -sender, e
    'Returns            : Nothing
    'Description        : This procedure is raised when the user clicks the remove link button
    '                   : This procedure calls the procedure fp_RemoveLogo()which sets the logo to null
    'Created            : 04/02/2011
    'Revision History   : [04/02/2011]
    '-----------------------------------------------------------------------------------------------------------------

    Protected Sub lnkRemove_Click(sender As Object, e As System.EventArgs) Handles lnkRemove.Click
        ' The link needs update permission. cmdRemove_Click below calls fp_RemoveLogo directly.
        If Session.Item("AllowUpdate_Company") = True Then fp_RemoveLogo()
    End Sub

    '-----------------------------------------------------------------------------------------------------------------
    'Name               : cmdRemove_Click
    'Arguments          : -sender, e
    'Returns            : Nothing
    'Description        : This procedure is raised when the user clicks the remove image button
    '                   : This procedure calls the procedure fp_RemoveLogo()which sets the logo to null
    'Created            : 04/02/2011
    'Revision History   : [04/02/2011]
    '-----------------------------------------------------------------------------------------------------------------

    Protected Sub cmdRemove_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles cmdRemove.Click
        fp_RemoveLogo()
    End Sub

    '-----------------------------------------------------------------------------------------------------------------
    'Name               : fp_RemoveLogo
    'Arguments          : Nothing
    'Returns            : Nothing
    'Description        : This procedure removes the logo image from the DB
    'Created            : 04/02/2011
    'Revision History   : [04/02/2011]
    '-----------------------------------------------------------------------------------------------------------------

    Private Sub fp_RemoveLogo()
        ' Sets CompanyLogo to NULL on the first Company row through a data adapter and a generated
        ' UPDATE. On success the picture is cleared and only Add is offered.
        Dim l_CoDataAdapter As New OleDb.OleDbDataAdapter("SELECT CompanyLogo,CoName FROM Company;", CType(Session.Item("cnGlobal"), OleDb.OleDbConnection))
        Dim l_datatableCoData As New DataTable
        Dim l_CommandbuilderCo As New OleDb.OleDbCommandBuilder(l_CoDataAdapter)
        l_CoDataAdapter.Fill(l_datatableCoData)

        Dim l_dr As DataRow = Nothing
        If l_datatableCoData.Rows.Count < 1 Then
            ' NewRow is not added to the table's Rows, so with an empty table Update finds no
            ' change and writes nothing.
            l_dr = l_datatableCoData.NewRow  ' The table is empty, add a new row

        Else
            l_dr = l_datatableCoData.Rows(0)
        End If
        Try
            With l_dr
                .BeginEdit()
                l_dr.Item("CompanyLogo") = DBNull.Value
                .EndEdit()
            End With
            ' Sends an UPDATE that sets CompanyLogo to NULL on the edited first row.
            l_CoDataAdapter.Update(l_datatableCoData)
            LogoPic.ImageUrl = ""
            cmdAdd.Enabled = True
            lnkAdd.Enabled = True
            cmdRemove.Enabled = False
            lnkRemove.Enabled = False
        Catch ex As Exception
            Dim exp As Exception
            exp = ex
            Alert.Show("The logo could not be removed.")
        Finally
            ' The picture is cleared on both success and failure. The button states change only
            ' when the Try block completes.
            LogoPic.ImageUrl = ""
            l_CoDataAdapter.Dispose()
            l_CoDataAdapter = Nothing
            l_datatableCoData = Nothing
            l_CommandbuilderCo.Dispose()
            l_CommandbuilderCo = Nothing
            l_dr = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Draws the whole source into a new 24-bit white-backed bitmap of the given size, stretching
    ''' each axis on its own, so the aspect ratio follows the target. The caller owns and disposes
    ''' both the source and the returned bitmap.
    ''' </summary>
    Private Function ff_ShrinkLogoImage(ByVal pImgSource As Image, ByVal pImgWidth As Integer, ByVal pImgHeight As Integer) As System.Drawing.Image
        'SVI(Smarter Visual Inventory) code: on date 04-11-2011
        Dim l_iSourceWidth As Integer = pImgSource.Width
        Dim l_iSourceHeight As Integer = pImgSource.Height
        Dim l_iSourceX As Integer = 0
        Dim l_iSourceY As Integer = 0

        Dim l_iDestX As Integer = 0
        Dim l_iDestY As Integer = 0
        Dim l_iDestWidth As Integer = pImgWidth
        Dim l_iDestHeight As Integer = pImgHeight

        ' Format24bppRgb has no alpha channel, and the Clear below fills transparent parts of the
        ' source with white. A width or height of 0 makes the Bitmap constructor throw.
        Dim l_Bitmap As Bitmap = New Bitmap(pImgWidth, pImgHeight, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
        ' The resolution is set equal to the pixel size, so a 300×200 result reports 300×200 DPI.
        ' fp_AddLogo's size formula reads these values if the logo is processed again.
        l_Bitmap.SetResolution(pImgWidth, pImgHeight)

        Dim l_Graphics As Graphics = Graphics.FromImage(l_Bitmap)
        ' Clear the Graphic image, ready for redrawing
        l_Graphics.Clear(Color.White)
        ' Bicubic interpolation is used because the image is usually resampled to a different
        ' size.
        l_Graphics.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic

        With l_Graphics
            ' Both rectangles are in pixels, so DPI does not affect the mapping. A 400×100 source
            ' drawn into 96×96 is squeezed about 4.2 times across and stretched almost 1 time
            ' down.
            .DrawImage(pImgSource, New Rectangle(l_iDestX, l_iDestY, l_iDestWidth, l_iDestHeight), New Rectangle(l_iSourceX, l_iSourceY, l_iSourceWidth, l_iSourceHeight), GraphicsUnit.Pixel)
        End With
        l_Graphics.Dispose()

        ' Assigning to the function name sets the return value.
        ff_ShrinkLogoImage = l_Bitmap
    End Function


End Class
End Namespace
