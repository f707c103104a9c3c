Imports System
Imports System.Data.OleDb
Imports System.Globalization
Imports System.Web
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Namespace RenneLin
'All Code pertaining to Update process to the Database is handled here
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page

#Region "processes"
    ''' <summary>
    ''' Validates the five custom fields, works out the client-since date, then builds one UPDATE
    ''' for the Client row keyed by Session("cClientID") and runs it on the shared
    ''' Session("cnGlobal") connection. After that it logs the change, may auto-add a project and
    ''' calls fp_UpdateInactiveClientProjects. A failure in either Try shows the same generic alert
    ''' and ends the method.
    ''' </summary>
    Private Sub fp_Update()
        ' Never assigned, so it holds Guid.Empty; it is the fallback when a term or currency
        ' lookup finds no row.
        Dim lsEmptyID As System.Guid
        Dim sCmd As String = String.Empty
        Dim dtClientSince As String = String.Empty
        Dim cmdClient As OleDbCommand = Nothing

        Try
            ' A False result ends the update before any SQL is built. A missing OtherNType session
            ' key makes ToString throw, which lands in the Catch below.
            If fp_ValidateClientOther(New TextBox() {txtOther1, txtOther2, txtOther3, txtOther4, txtOther5}, New String() {Session("Other1Type").ToString(), Session("Other2Type").ToString(), Session("Other3Type").ToString(), Session("Other4Type").ToString(), Session("Other5Type").ToString()}) = False Then Exit Sub
            ' A placeholder or blank in any one of the three dropdowns replaces the whole date
            ' with today, so a partly chosen date is never stored.
            If cmbMonth.SelectedItem.Text = "MM" Or cmbDay.SelectedItem.Text = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "" Then
                Session("ClientDay") = Today.Day
                Session("ClientMonth") = Today.Month
                Session("ClientYear") = Today.Year
            Else
                'Get Apply Client Date--'
                Session("ClientDay") = cmbDay.SelectedValue
                ' SelectedValue is stored here, not the displayed text tested above.
                Session("ClientMonth") = cmbMonth.SelectedValue
                Session("ClientYear") = cmbYear.SelectedValue
            End If
            'Turn Client Date into a string--'
            If Session("ClientMonth").ToString = "MM" Or Session("ClientDay").ToString = "DD" Or Session("ClientYear").ToString = "YYYY" Then
                ' The helper takes its arguments as day, month, year, in that order.
                dtClientSince = gf_ConvertDateToString(Date.Today.Day, Date.Today.Month, Date.Today.Year)
            Else
                dtClientSince = gf_ConvertDateToString(Session("ClientDay"), Session("ClientMonth"), Session("ClientYear"))
            End If


        Catch ex As Exception
            ' This Try covers only validation and date work, so a failure here stops before the
            ' database is touched.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while Updating data.' ); </script>")
            Exit Sub
        End Try

        Try

            ' Most values are inlined into the text. Only ClientMemo and ClientID are bound
            ' through the two ? markers. OLE DB binds by position, so the memo parameter must be
            ' added before the ClientID parameter, as at 162-163.
            sCmd = "UPDATE Client SET "

            ' Jet takes date literals between # signs, while other providers get quoted strings.
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sCmd = sCmd & "ClientSince = #" & MakeUSDATE(dtClientSince, False) & "#, "
                ' LastUpdated is the server clock converted to UTC, not local time.
                sCmd = sCmd & "LastUpdated = #" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "#, "
            Else
                sCmd = sCmd & "ClientSince = '" & MakeUSDATE(dtClientSince, False) & "',"
                sCmd = sCmd & "LastUpdated = '" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "',"
            End If
            ' Each helper call yields one column assignment, and the comma is appended here; only
            ' the final fragment at 158 omits it, so no comma is left before WHERE.
            sCmd += gf_AppendSQLUpdateString("ClientCompany", txtCliCo.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientStreet", txtCliSt.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientStreet2", txtStreet2.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientCity", txtCliCity.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientState", txtCliState.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientCountry", txtCliCountry.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientEmail", txtCliEmail.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientURL", txtCliWeb.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientOther1", txtOther1.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientOther2", txtOther2.Text, "String", "JET") & ","
            ' Single quotes are stripped first. Zip and federal ID then go through the same
            ' cleaner as the phone fields.
            sCmd += gf_AppendSQLUpdateString("ClientZip", gf_CleanPhoneNumber(txtCliZip.Text.Replace("'", "")), "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientPhone", gf_CleanPhoneNumber(txtCliPhone.Text.Replace("'", "")), "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientFax", gf_CleanPhoneNumber(txtCliFax.Text.Replace("'", "")), "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientFedID", gf_CleanPhoneNumber(txtCliFedId.Text.Replace("'", "")), "String", "JET") & ","
            ' The memo is bound as a parameter rather than inlined; it is typed LongVarWChar at
            ' 162 so long text fits.
            sCmd = sCmd & "ClientMemo = ?, "
            sCmd += gf_AppendSQLUpdateString("Status", gf_CleanString(cmbClientStatus.SelectedValue), "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("EmployeeID", txtcClientManager.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientMainSalt", gf_CleanString(ddClientSalute.SelectedValue), "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientFName", txtFName.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientMI", txtMI.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientLName", txtLastName.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientMainExt", txtExt.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientMainPhone", gf_CleanPhoneNumber(txtPhone.Text.Replace("'", "")), "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("MobileNumber", gf_CleanPhoneNumber(txtMobile.Text.Replace("'", "")), "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientMainFax", gf_CleanPhoneNumber(txtFax.Text.Replace("'", "")), "String", "JET") & ","

            ' The IDs start as DBNull, so a blank term or currency selection leaves that column
            ' out of the SET list entirely (tested at 127 and 135).
            Session("Clie_TermName") = ddClientTerm.SelectedValue.ToString
            Session("Clie_CurrencyCountry") = ddClientCurrency.SelectedValue.ToString
            Session("Clie_TermID") = DBNull.Value
            Session("Clie_CurrencyID") = DBNull.Value

            Dim cmdTemp As OleDbCommand = Nothing
            If (Session("Clie_TermName")) <> "" Then
                Try
                    Dim sTermCmd = "Select TermID from TermsTable where Name = ?"
                    cmdTemp = New OleDbCommand(sTermCmd, Session("cnGlobal"))
                    cmdTemp.Parameters.AddWithValue("@Name", Session("Clie_TermName").ToString())
                    ' With no matching name, ExecuteScalar returns Nothing and the column is set
                    ' to the empty GUID. A row whose TermID is null returns DBNull, which the
                    ' CType cast rejects.
                    Dim termResult As Object = cmdTemp.ExecuteScalar
                    Dim tempTermID As System.Guid
                    tempTermID = If(termResult Is Nothing, lsEmptyID, CType(termResult, System.Guid))
                    Session("Clie_TermID") = tempTermID.ToString

                Catch
                    ' The rethrow runs the Finally first and then reaches the outer Catch and its
                    ' generic alert.
                    Throw
                Finally
                    ' cmdTemp is reused for the currency lookup, so it is disposed and cleared
                    ' between the two queries.
                    cmdTemp.Dispose()
                    cmdTemp = Nothing
                End Try
            End If

            If (Session("Clie_CurrencyCountry")) <> "" Then
                Try
                    Dim sCurrencyCmd = "Select CurrencyID from CurrencyMultiplier where Country = ?"
                    cmdTemp = New OleDbCommand(sCurrencyCmd, Session("cnGlobal"))
                    cmdTemp.Parameters.AddWithValue("@Country", Session("Clie_CurrencyCountry").ToString())
                    Dim currencyResult As Object = cmdTemp.ExecuteScalar
                    Dim tempCurrencyID As System.Guid
                    tempCurrencyID = If(currencyResult Is Nothing, lsEmptyID, CType(currencyResult, System.Guid))
                    Session("Clie_CurrencyID") = tempCurrencyID.ToString

                Catch
                    Throw
                Finally
                    cmdTemp.Dispose()
                    cmdTemp = Nothing
                End Try
            End If

            If IsDBNull(Session("Clie_TermID")) = False Then
                ' SQL Server receives the GUID as a quoted string, for example TermID = '{...}',
                ' while other providers get the braces unquoted.
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sCmd = sCmd & "TermID = " & "'{" & Session("Clie_TermID").ToString & "}', "
                Else
                    sCmd = sCmd & "TermID = " & "{" & Session("Clie_TermID").ToString & "}, "
                End If

            End If
            If IsDBNull(Session("Clie_CurrencyID")) = False Then
                If UCase(Session("gs_DataProvider")) = "SQL" Then
                    sCmd = sCmd & "CurrencyID = " & "'{" & Session("Clie_CurrencyID").ToString & "}', "
                Else
                    sCmd = sCmd & "CurrencyID = " & "{" & Session("Clie_CurrencyID").ToString & "}, "
                End If

            End If

            sCmd += gf_AppendSQLUpdateString("ClientOther3", txtOther3.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientOther4", txtOther4.Text, "String", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("ClientOther5", txtOther5.Text, "String", "JET") & ","

            ' fp_NumberForSQL rewrites the user's culture format with a dot decimal, so "1,5"
            ' typed under a comma-decimal culture is sent as 1.5.
            sCmd += gf_AppendSQLUpdateString("MainServiceTax", fp_NumberForSQL(MainServiceTax.Text), "number", "JET") & ","
            sCmd += gf_AppendSQLUpdateString("MainExpenseTax", fp_NumberForSQL(MainExpenseTax.Text), "number", "JET") & ","

            ' VB's CShort gives -1 for True and 0 for False, so a checked box stores -1.
            sCmd = sCmd & "NoTax = " & CShort(chkTaxExempted.Checked) & ", "
            sCmd = sCmd & "MSTNoItemTax = " & CShort(ChckMstToExcludeSrvctax.Checked) & ", "
            sCmd = sCmd & "METNoItemTax = " & CShort(ChckMetToExcludeExpnstax.Checked) & ", "
            sCmd = sCmd & "Joint_Invoice = " & CShort(chkJointInvoice.Checked) & ", "
            sCmd = sCmd & "Email_Invoice = " & CShort(chkEmailInvoice.Checked) & ", "

            ' The text box itself is cut to 255 characters, so the page shows what was actually
            ' stored.
            If txtMsgOnInvoice.Text.Length > 255 Then txtMsgOnInvoice.Text = txtMsgOnInvoice.Text.Substring(0, 255)
            sCmd += gf_AppendSQLUpdateString("MessageOnInvoice", txtMsgOnInvoice.Text, "String", "JET") & ""
            ' The ClientID placeholder comes last, matching the order in which the parameters are
            ' added below.
            sCmd += " WHERE ClientID = ?;"

            ' The session connection must already be open, because OleDbCommand does not open it.
            cmdClient = New OleDbCommand(sCmd, Session("cnGlobal"))
            cmdClient.Parameters.Add("@ClientMemo", OleDbType.LongVarWChar).Value = txtCliMemo.Text
            cmdClient.Parameters.AddWithValue("@ClientID", Session("cClientID"))

            ' The row is committed here, before logging and project handling, so a failure after
            ' this line still leaves the client updated even though the generic alert appears.
            cmdClient.ExecuteNonQuery()
            ' Logging failures are swallowed so that they are not reported as a failed update.
            Try
                Call WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Modify", Session("cClientID"))
            Catch ex As Exception
            End Try
            ' Auto-add with a blank project code warns and exits. The client row is already saved,
            ' but inactive-project handling and the success status are skipped.
            If chkAutoAdd.Checked And txtProjCode.Text = "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('You have chosen to create a new Project for this client automatically. This operation can not be completed if the Project Code is blank.'); </script>")
                Exit Sub
            Else
                If chkAutoAdd.Checked AndAlso ChkNewProjValues(True) Then
                    Call fp_AutoAddNewProject()
                    ' The options are cleared after a successful add so that a repeated postback
                    ' does not create the project again.
                    chkAutoAdd.Checked = False
                    txtProjCode.Text = ""
                    txtProjPhase.Text = ""
                End If
            End If

            fp_UpdateInactiveClientProjects(Request.Form("Hidden1"))
            ' Every script block here uses the same type and key, and ASP.NET keeps only the first
            ' registration for a given pair.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript>window.status='Data Updated Successfully';</script>")

        Catch ex As Exception
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while Updating data.' ); </script>")

        Finally
            sCmd = Nothing
            dtClientSince = Nothing
            If cmdClient IsNot Nothing Then cmdClient.Dispose()
            cmdClient = Nothing
        End Try

    End Sub
    ''' <summary>
    ''' Loads the company-wide service and expense tax defaults into session, starting each at 0
    ''' before its query runs.
    ''' </summary>
    Private Sub fpgetMET_MST()
        Session("ClieMainServiceTax") = 0
        Session("ClieMainExpenseTax") = 0
        Dim cmdService As OleDbCommand = Nothing
        Dim siCmd As String = String.Empty
        Try
            siCmd = "SELECT MainServiceTax FROM company;"
            cmdService = New OleDbCommand(siCmd, Session("cnGlobal"))
            Session("ClieMainServiceTax") = cmdService.ExecuteScalar
        Catch ex As Exception
            Throw ex
        Finally
            cmdService.Dispose()
            cmdService = Nothing
        End Try
        ' Only DBNull is mapped to 0. An empty company table gives Nothing from ExecuteScalar,
        ' which this test leaves as it is.
        If IsDBNull(Session("ClieMainServiceTax")) Then Session("ClieMainServiceTax") = 0

        Try
            siCmd = "SELECT MainExpenseTax FROM company;"
            cmdService = New OleDbCommand(siCmd, Session("cnGlobal"))
            Session("ClieMainExpenseTax") = cmdService.ExecuteScalar
        Catch ex As Exception
            Throw ex
        Finally
            cmdService.Dispose()
            cmdService = Nothing
        End Try
        If IsDBNull(Session("ClieMainExpenseTax")) Then Session("ClieMainExpenseTax") = 0
    End Sub
    ''' <summary>
    ''' Blank or whitespace input is returned unchanged. Otherwise the text is parsed with the
    ''' current culture, so under en-US "1,234.50" becomes "1234.50". Decimal keeps the trailing
    ''' zero. Unparseable text throws FormatException, which in fp_Update reaches the outer Catch.
    ''' </summary>
    Private Function fp_NumberForSQL(ByVal sValue As String) As String
        If String.IsNullOrWhiteSpace(sValue) Then Return sValue
        Return Decimal.Parse(sValue.Trim(), NumberStyles.Number, CultureInfo.CurrentCulture).ToString(CultureInfo.InvariantCulture)
    End Function
    ''' <summary>
    ''' Only the client ID is required, and it is trimmed first so that spaces alone count as blank.
    ''' </summary>
    Private Function ff_RequiredFieldsExists() As Boolean

        If Trim(txtCliID.Text) = "" Then
            ' Unlike the alerts in fp_Update, this one uses RegisterStartupScript, so it is
            ' emitted at the end of the form.
            Me.Page.ClientScript.RegisterStartupScript(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('Client ID is a required field and cannot be left blank.'); </script>")
            Return False
        End If
        Return True
    End Function
#End Region

End Class
End Namespace
