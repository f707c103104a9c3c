' Saves a new client from the Client_Edit page. fp_SaveRecord first runs its checks: required
' fields, the auto-add project values through ChkNewProjValues, a duplicate ClientID query through
' ff_IsDuplicateClientID, and the Other fields. It then builds one Client row, resolves the chosen
' term and currency to their IDs and inserts the row through an OleDbDataAdapter. A failed check
' stops the save after that check has shown its own alert. Session carries the shared state: it
' supplies the OleDb connection cnGlobal, the Other field types, permission flags and custom
' labels, and it receives the new ClientID, date parts and lookup IDs.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data.OleDb
Namespace RenneLin
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page
#Region " Page Variable Declarations "

#End Region

#Region " W e b   F o r m   D e s i g n e r   G e n e r a t e d   C o d e "











#End Region

    '*********************************************************************************************************
    '*                       SUBROUTINE USED TO SAVE RECORD.
    '*                          
    '*--------------------------------------------------------------------------------------------------------
    '*  PageName   : Client_Edit.aspx.vb
    '*********************************************************************************************************
    Private Sub fp_SaveRecord()
        Dim lstrClientID As String = String.Empty
        Dim lstrSQL As String = String.Empty
        Dim lstrCityStateZip As String = String.Empty
        Dim lstrGroupMember As String = String.Empty
        Dim lstrClientSince As Object

        Try
            ' The checks all run before anything is written, so an early Exit Sub leaves the
            ' database untouched.
            If (ff_RequiredFieldsExists() = False) Then
                Exit Sub
            End If

            'Check New Project Values
            If (chkAutoAdd.Checked = True AndAlso ChkNewProjValues() = False) Then
                ' Because of AndAlso, ChkNewProjValues runs only when auto-add is checked. When it
                ' passes, it also copies the project and client values into page-level fields.
                Exit Sub
            End If

            'Validate duplicate ClientID Values
            If (ff_IsDuplicateClientID(txtCliID.Text) = True) Then Exit Sub

            ' New TextBox(4) has five slots, 0 to 4. The text boxes and the session type names
            ' below are paired by index, so slot 2 of each array describes txtOther3.
            Dim larrOtherTexts As TextBox() = New TextBox(4) {}
            larrOtherTexts(0) = txtOther1
            larrOtherTexts(1) = txtOther2
            larrOtherTexts(2) = txtOther3
            larrOtherTexts(3) = txtOther4
            larrOtherTexts(4) = txtOther5

            Dim larrOtherTypes As String() = New String(4) {}
            ' Each Other type must already be in Session, because ToString on a missing key throws
            ' and the outer Catch turns that into the generic error alert.
            larrOtherTypes(0) = Session("Other1Type").ToString()
            larrOtherTypes(1) = Session("Other2Type").ToString()
            larrOtherTypes(2) = Session("Other3Type").ToString()
            larrOtherTypes(3) = Session("Other4Type").ToString()
            larrOtherTypes(4) = Session("Other5Type").ToString()

            If fp_ValidateClientOther(larrOtherTexts, larrOtherTypes) = False Then
                Exit Sub
            End If
            ' Any placeholder or blank combo makes the whole date today. For example, month "03"
            ' with day "DD" still stores today's day, month and year.
            If (cmbMonth.SelectedItem.Text = "MM" Or (cmbDay.SelectedItem.Text) = "DD" Or cmbYear.SelectedItem.Text = "YYYY" Or cmbMonth.SelectedItem.Text = "" Or cmbDay.SelectedItem.Text = "" Or cmbYear.SelectedItem.Text = "") Then
                Session("ClientDay") = Today.Day()
                Session("ClientMonth") = Today.Month()
                Session("ClientYear") = Today.Year()
            Else
                Session("ClientDay") = cmbDay.SelectedValue
                Session("ClientMonth") = cmbMonth.SelectedValue
                Session("ClientYear") = cmbYear.SelectedValue
            End If
            ' This second test looks at the SelectedValue copies, so a combo whose value, not its
            ' text, is still a placeholder also falls back to today.
            If (Session("ClientMonth").ToString = "MM") Or (Session("ClientDay").ToString = "DD") Or (Session("ClientYear").ToString = "YYYY") Then
                lstrClientSince = gf_ConvertDateToString(System.DateTime.Today.Day, System.DateTime.Today.Month, System.DateTime.Today.Year)
            Else
                lstrClientSince = gf_ConvertDateToString(Session("ClientDay"), Session("ClientMonth"), Session("ClientYear"))
            End If
            'Insert main information
            lstrSQL = ("SELECT Client.* FROM Client WHERE 1 = 2 ;")

            Dim oDr As DataRow
            Dim oDa As New OleDbDataAdapter(lstrSQL, CType(Session("cnGlobal"), OleDbConnection))
            Dim ods As New DataTable
            Dim ocb As OleDbCommandBuilder

            ' The command builder derives the INSERT from the adapter's select, and it must exist
            ' before Update is called.
            ocb = New OleDbCommandBuilder(oDa)

            ' The query's WHERE 1 = 2 matches no row, so Fill loads only the Client column schema
            ' into the empty table.
            oDa.Fill(ods)

            ' Get a new row...
            oDr = ods.NewRow()

            ' This trimmed ID is the value gp_UpdateGroupTables receives after the insert.
            Session("cClientID") = txtCliID.Text.Trim()

            ' ClientID is stored without passing through gf_ValidateConstraints, unlike the other
            ' text columns.
            oDr("ClientID") = txtCliID.Text.Trim()
            oDr("ClientCompany") = gf_ValidateConstraints(txtCliCo.Text.Trim(), "String")
            oDr("ClientStreet") = gf_ValidateConstraints(txtCliSt.Text.Trim(), "String")
            oDr("ClientStreet2") = gf_ValidateConstraints(txtStreet2.Text.Trim(), "String")
            oDr("ClientCity") = gf_ValidateConstraints(txtCliCity.Text.Trim(), "String")
            oDr("ClientState") = gf_ValidateConstraints(txtCliState.Text.Trim(), "String")
            oDr("ClientCountry") = gf_ValidateConstraints(txtCliCountry.Text.Trim(), "String")
            oDr("ClientEmail") = gf_ValidateConstraints(txtCliEmail.Text.Trim, "String")
            oDr("ClientURL") = gf_ValidateConstraints(txtCliWeb.Text.Trim, "String")
            oDr("ClientOther1") = gf_ValidateConstraints(txtOther1.Text.Trim, "String")
            oDr("ClientOther2") = gf_ValidateConstraints(txtOther2.Text.Trim, "String")


            ' The zip and federal ID go through the same gf_CleanPhoneNumber helper as the phone
            ' fields, and they are passed untrimmed.
            oDr("ClientZip") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtCliZip.Text), "String")
            oDr("ClientPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtCliPhone.Text), "String")
            oDr("MobileNumber") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtMobile.Text), "String")
            oDr("ClientFax") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtCliFax.Text), "String")
            oDr("ClientFedID") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtCliFedId.Text), "String")
            oDr("ClientMemo") = gf_ValidateConstraints(txtCliMemo.Text.Trim, "String")
            oDr("Status") = gf_ValidateConstraints(cmbClientStatus.SelectedValue, "String")
            oDr("ClientMainSalt") = gf_ValidateConstraints(ddClientSalute.SelectedValue, "String")
            ' The names and extension below are passed untrimmed, unlike the address fields above.
            oDr("ClientFName") = gf_ValidateConstraints(txtFName.Text, "String")
            oDr("ClientMI") = gf_ValidateConstraints(txtMI.Text, "String")
            oDr("ClientLName") = gf_ValidateConstraints(txtLastName.Text, "String")


            oDr("ClientMainExt") = gf_ValidateConstraints(txtExt.Text, "String")
            oDr("ClientMainPhone") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtPhone.Text), "String")
            oDr("ClientMainFax") = gf_ValidateConstraints(gf_CleanPhoneNumber(txtFax.Text), "String")
            oDr("MainExpenseTax") = gf_ValidateConstraints(MainExpenseTax.Text, "String")
            oDr("MainServiceTax") = gf_ValidateConstraints(MainServiceTax.Text, "String")

            'USED FOR NO SERVICE AND NO EXPENSE TAX
            oDr("NoTax") = CShort(chkTaxExempted.Checked())

            'USED FOR MAIN SERVICE TAX TO EXCLUDE
            oDr("MSTNoItemTax") = CShort(ChckMstToExcludeSrvctax.Checked())

            'USED FOR MAIN EXPENSE TAX TO EXCLUDE
            oDr("METNoItemTax") = CShort(ChckMetToExcludeExpnstax.Checked())

            oDr("ClientOther3") = gf_ValidateConstraints(txtOther3.Text, "String")
            oDr("ClientOther4") = gf_ValidateConstraints(txtOther4.Text, "String")
            oDr("ClientOther5") = gf_ValidateConstraints(txtOther5.Text, "String")
            ' CShort of a Boolean gives -1 when checked and 0 when unchecked, the same as the
            ' other flag columns.
            oDr("Joint_Invoice") = CShort(chkJointInvoice.Checked)
            ' EmployeeID comes from the same manager box that ChkNewProjValues requires when a
            ' project is auto-added.
            oDr("EmployeeID") = gf_ValidateConstraints(txtcClientManager.Text, "String")

            'Send Email Invoice setting
            oDr("Email_Invoice") = CShort(chkEmailInvoice.Checked())

            ' A longer message is cut to its first 255 characters.
            If txtMsgOnInvoice.Text.Length > 255 Then
                ' Writing the shortened text back to the box also makes the page show what was
                ' actually saved.
                txtMsgOnInvoice.Text = txtMsgOnInvoice.Text.Substring(0, 255)
            End If

            oDr("MessageOnInvoice") = gf_ValidateConstraints(txtMsgOnInvoice.Text, "String")
            oDr("ClientSince") = lstrClientSince
            ' LastUpdated is saved in UTC, converted from the server's local time.
            oDr("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            Session("Clie_TermName") = ddClientTerm.SelectedValue.ToString 'term
            Session("Clie_CurrencyCountry") = ddClientCurrency.SelectedValue.ToString 'Currency
            ' Both IDs default to DBNull, so the tests at 205 and 208 leave TermID and CurrencyID
            ' unset unless a lookup succeeds.
            Session("Clie_TermID") = DBNull.Value
            Session("Clie_CurrencyID") = DBNull.Value

            Dim tempcmd As OleDbCommand = Nothing
            ' A failed lookup is swallowed and leaves Session("Clie_TermID") empty, so no term is
            ' saved. An empty selection skips the lookup entirely.
            If Session("Clie_TermName") <> "" Then
                Try
                    lstrSQL = "Select TermID from TermsTable where Name = ?"
                    tempcmd = New OleDbCommand(lstrSQL, Session("cnGlobal"))
                    tempcmd.Parameters.AddWithValue("@Name", Session("Clie_TermName").ToString)
                    Dim terms As Guid
                    terms = tempcmd.ExecuteScalar
                    Session("Clie_TermID") = terms.ToString

                Catch ex As Exception
                Finally
                    ' Disposing in Finally frees the command whether or not the lookup threw.
                    tempcmd.Dispose()
                    tempcmd = Nothing
                End Try
            End If
            ' The currency lookup follows the same rule: errors are swallowed and an empty
            ' selection leaves Session("Clie_CurrencyID") empty.
            If Session("Clie_CurrencyCountry") <> "" Then

                Try
                    lstrSQL = "Select CurrencyID from CurrencyMultiplier where Country = ?"
                    tempcmd = New OleDbCommand(lstrSQL, Session("cnGlobal"))
                    tempcmd.Parameters.AddWithValue("@Country", Session("Clie_CurrencyCountry").ToString)

                    Dim myCurrid As Guid
                    myCurrid = tempcmd.ExecuteScalar
                    ' As with the term, the bare Guid text is stored here and wrapped in braces at
                    ' 209.
                    Session("Clie_CurrencyID") = myCurrid.ToString

                Catch ex As Exception

                Finally
                    tempcmd.Dispose()
                    tempcmd = Nothing
                End Try
            End If


            If Not IsDBNull(Session("Clie_TermID")) Then
                oDr("TermID") = "{" & Session("Clie_TermID").ToString & "}"  'TermID
            End If
            If Not IsDBNull(Session("Clie_CurrencyID")) Then
                oDr("CurrencyID") = "{" & Session("Clie_CurrencyID").ToString & "}"  'CurrencyID
            End If

            ' Adding the row marks it as Added, so Update runs only the generated INSERT. If the
            ' insert fails, control jumps to the outer Catch and skips the log, the group update
            ' and the redirect.
            ods.Rows.Add(oDr)
            'Update Info
            oDa.Update(ods)

            ' The adapter, table and command builder are disposed only after Update has finished
            ' with them.
            oDa.Dispose()
            oDa = Nothing

            ods.Dispose()
            ods = Nothing

            ocb.Dispose()
            ocb = Nothing

            Try
                ' Logging errors are swallowed, so a saved client is not reported as a failed
                ' save.
                WriteToEventLogFile(Session("gs_UserID").ToString, "Client", "New", txtCliID.Text)

            Catch ex As Exception
            End Try
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), Session("cClientID").ToString, "Client", Session("gs_DataProvider"), "")

            ' Once the client exists, the page switches to update mode: the update controls follow
            ' the AllowUpdate_Client permission and the save controls are disabled.
            cmdUpdate.Enabled = Session("AllowUpdate_Client")
            lnkUpdate.Enabled = Session("AllowUpdate_Client")

            cmdSave.Enabled = False
            lnkSave.Enabled = False

            ' The General and Other buttons unlock only after the row has been inserted.
            btnGeneral.Enabled = True
            btnOther.Enabled = True

            Session("ClientMode") = ""

            'Code modified for the add a new project whenever a client is added


            If Session("AllowAutoAddProject") = True Then
                'Code Modified for add a new project and active clientproject
                If chkAutoAdd.Checked = True Then
                    ' The project is added only after the client row exists. The posted Hidden2
                    ' value is then passed on to fp_UpdateInactiveClientProjects.
                    fp_AutoAddNewProject()
                    fp_UpdateInactiveClientProjects(Request.Form("Hidden2"))

                    ' The project inputs are cleared on both branches, so a later postback cannot
                    ' reuse them.
                    chkAutoAdd.Checked = False
                    txtProjCode.Text = ""
                    txtProjPhase.Text = ""
                    txtcProjectID.Text = ""
                End If
            Else
                chkAutoAdd.Checked = False
                txtProjCode.Text = ""
                txtProjPhase.Text = ""
                txtcProjectID.Text = ""
            End If

            ' The redirect reloads the page for the saved ClientID, which is appended as typed
            ' plus a trailing space.
            Response.Redirect("Client_Edit.aspx?ClientID=" & (txtCliID.Text.Trim) & " ")
        Catch M As Exception
            ' Any exception in the save, such as a missing Session value or a failed insert, ends
            ' here with one generic alert.
            Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('Error! Ocurred while saving data.' ); </script>")
        Finally
            lstrClientID = Nothing
            lstrSQL = Nothing
            lstrCityStateZip = Nothing
            lstrClientSince = Nothing

        End Try
    End Sub

    '*********************************************************************************************************
    '*                       FUNCTION DETERMINES IF A DUPLICATE CLIENTID EXISTS OR NOT
    '*                      
    '*********************************************************************************************************
    Private Function ff_IsDuplicateClientID(ByVal NewClientID As String) As Boolean

        ' The row count for the trimmed ID decides the result: any count above zero means the ID
        ' is taken.
        Dim lcmdDuplicate As New OleDbCommand("SELECT Count(*) FROM Client WHERE ClientID=?", Session("cnGlobal"))
        lcmdDuplicate.Parameters.AddWithValue("@ClientID", Trim(NewClientID))

        Try
            'For the Duplicate ClientID values
            If (lcmdDuplicate.ExecuteScalar > 0) Then
                ' Clearing the ID box makes the user enter a new ID before saving again.
                txtCliID.Text = ""
                ' Client_CustomLabel lets the message use the site's own name for a client.
                Page.ClientScript.RegisterStartupScript(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate " & Session("Client_CustomLabel") & " ID." & Session("Client_CustomLabel") & " ID must be a unique value.'); </script>")
                Return True
            End If
            Return False

        Catch M As Exception

        Finally
            lcmdDuplicate.Dispose()
            lcmdDuplicate = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Returns True only when auto-add is checked and every project value passes. Each failure
    ''' returns False, and the alert is shown only when displayMsg is True.
    ''' </summary>
    Private Function ChkNewProjValues(Optional ByVal displayMsg As Boolean = True) As Boolean
        Try
            Dim lstrmsgString As String
            ' A blank project code fails outright. A code with neither a copy-from project nor a
            ' manager also fails; for example, code "P1" with both boxes empty gets the manager
            ' message.
            If chkAutoAdd.Checked = True And (txtProjCode.Text.Trim = "" Or (txtcProjectID.Text = "" And txtcClientManager.Text = "")) Then
                If txtProjCode.Text.Trim = "" Then
                    ' Each \n sits inside the JavaScript string literal, so the alert breaks its
                    ' text there.
                    lstrmsgString = "You have chosen to create a new " & Session("gs_Project_CusLabels_0") & " for this " & Session("Client_CustomLabel") & " automatically. This \n"
                    lstrmsgString &= "operation cannot be completed if the " & Session("gs_Project_CusLabels_0") & " Code / " & Session("gs_Project_CusLabels_0") & " ID are left blank. \n"
                    If displayMsg Then
                        txtProjCode.Focus()
                        ' The Session labels are concatenated straight into a single-quoted script
                        ' string.
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('" & lstrmsgString & "'); </script>")
                    End If
                Else
                    lstrmsgString = "You have chosen to create a new " & Session("gs_Project_CusLabels_0") & " for this " & Session("Client_CustomLabel") & " automatically. This "
                    lstrmsgString &= "operation cannot be completed without specifying the " & Session("Client_CustomLabel") & " Manager. "
                    lstrmsgString &= "Please select the " & Session("Client_CustomLabel") & " Manager, who will be assigned as the Manager "
                    lstrmsgString &= "of this " & " " & Session("gs_Project_CusLabels_0") & ". Alternatively you can select the Copy From " & Session("gs_Project_CusLabels_0") & " where "
                    lstrmsgString &= "from the details will be copied for this " & Session("gs_Project_CusLabels_0")
                    If displayMsg Then
                        ' Two focus calls are made in a row. ASP.NET keeps only the last one,
                        ' which is the manager box.
                        txtcProjectID.Focus()
                        txtcClientManager.Focus()
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('" & lstrmsgString & "'); </script>")
                    End If
                End If
                Return False
            ElseIf txtProjCode.Text.Trim.Length + txtProjPhase.Text.Trim.Length > 64 Then
                If displayMsg Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('The length of " & Session("gs_Project_CusLabels_0") & " code and phase cannot be more that 64 characters.'); </script>")
                End If
                ' The code and phase lengths are added together after trimming. For example, 40 +
                ' 30 = 70, which is over 64, so the values are rejected.
                Return False
            Else
                ' Copies the validated project and client values into page-level fields once every
                ' check has passed.
                If chkAutoAdd.Checked Then
                    f_strcmbProj = txtcProjectID.Text
                    f_strProjectManger = txtcClientManager.Text
                    f_strProjCode = txtProjCode.Text.Trim
                    f_strProjPhase = txtProjPhase.Text.Trim()
                    f_strCliID = txtCliID.Text.Trim
                    f_strCliCo = txtCliCo.Text.Trim
                    f_strCliSt = txtCliSt.Text.Trim
                    f_strCliCity = txtCliCity.Text.Trim
                    f_strCliState = txtCliState.Text.Trim
                    f_strCliZip = txtCliZip.Text.Trim
                    f_strCliCountry = txtCliCountry.Text.Trim
                    f_strCliMgr = txtcClientManager.Text


                    Return True
                End If

            End If
        Catch M As Exception
            ' Any exception counts as a failed check, which stops the save.
            Return False

        Finally
        End Try
    End Function
End Class
End Namespace
