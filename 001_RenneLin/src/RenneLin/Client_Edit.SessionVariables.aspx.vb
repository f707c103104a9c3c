' Resets or fills the fields of a client edit form, using one routine in a partial page class.
' With the reset flag, every control goes back to a default: today's date, "Active" status, the
' session tax values and the company invoice message. With the load flag and an ID, one Client row
' is read over the OleDb connection held in session key "cnGlobal", and the form is filled from
' it. Session keys hold shared state: the connection, the phone and zip formats, and Clie_TermID
' and Clie_CurrencyID, which the load reads once its reader is closed. Reset runs first when both
' flags are set, so a load writes over the defaults.
Imports System
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI        'Needed for Page Class
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' pDoReset and pDoFlood work on their own and can be combined. A load with an empty pID does
    ''' nothing, so the form keeps the reset or current values.
    ''' </summary>
    Private Sub fp_ProcessSessionVariables(ByVal pDoReset As Boolean, Optional ByVal pDoFlood As Boolean = False, Optional ByVal pID As String = "")
        If pDoReset = True Then

            txtCliID.Text = ""
            txtCliCo.Text = ""
            txtCliSt.Text = ""
            txtStreet2.Text = ""
            txtCliCity.Text = ""
            txtCliState.Text = ""
            txtCliZip.Text = ""
            txtCliCountry.Text = ""
            txtCliPhone.Text = ""
            txtCliFax.Text = ""
            txtCliEmail.Text = ""
            txtCliWeb.Text = ""
            txtCliFedId.Text = ""
            txtOther1.Text = ""
            txtOther2.Text = ""
            ' Integers are assigned to string SelectedValue through implicit conversion. For
            ' example, a day of 7 selects the item whose value is "7".
            cmbDay.SelectedValue = Today.Day
            cmbMonth.SelectedValue = Today.Month
            cmbYear.SelectedValue = Today.Year
            cmbClientStatus.SelectedValue = "Active"
            txtCliMemo.Text = ""
            txtcClientManager.Text = ""
            ddClientSalute.SelectedValue = ""
            txtFName.Text = ""
            txtMI.Text = ""
            txtLastName.Text = ""
            txtPhone.Text = ""
            txtMobile.Text = ""
            txtFax.Text = ""
            txtExt.Text = ""
            ' fpgetMET_MST is called before the two session tax values below are read.
            fpgetMET_MST()
            MainServiceTax.Text = Session("ClieMainServiceTax").ToString
            MainExpenseTax.Text = Session("ClieMainExpenseTax").ToString
            chkTaxExempted.Checked = False
            ' Any failure unchecks both boxes, even when the first setting was read without error.
            Try
                ChckMetToExcludeExpnstax.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "METEXCLUDEEXPENSESTAX", False, False, "")
                ChckMstToExcludeSrvctax.Checked = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "MSTEXCLUDESERVICETAX", False, False, "")
            Catch ex As Exception
                ChckMetToExcludeExpnstax.Checked = False
                ChckMstToExcludeSrvctax.Checked = False
            End Try
            txtOther3.Text = ""
            txtOther4.Text = ""
            txtOther5.Text = ""
            chkJointInvoice.Checked = False
            chkEmailInvoice.Checked = False
            ' A new client starts with the company-wide invoice message. If the query fails, the
            ' box is left empty.
            Try
                txtMsgOnInvoice.Text = gf_ExecuteQueryScalar("Select MessageOnInvoice from Company", Session("cnGlobal"))
            Catch ex As Exception
                txtMsgOnInvoice.Text = ""
            End Try
            ' These are set to DBNull, not Nothing, because the load tests IsDBNull on them. After
            ' a reset, a client row with no term or currency skips the dropdown lookups.
            Session("Clie_TermID") = DBNull.Value
            Session("Clie_CurrencyID") = DBNull.Value
            fp_TermCurrencyCombo()
            ddClientTerm.SelectedValue = ""
            ddClientCurrency.SelectedValue = ""
        End If


        If pDoFlood = True Then
            Dim dr As OleDbDataReader = Nothing
            Dim cmd As OleDbCommand = Nothing
            Dim strSQL As String = String.Empty
            Dim strGetName As String = String.Empty
            Dim strGetCurrencyCountry As String = String.Empty
            Dim strNotes As String = String.Empty

            ' Every failure ends the load and the user is shown a message. The form keeps
            ' whatever was filled before the error.
            Try
                If pID <> "" Then

                    ' OleDb binds the "?" by position, so the "@ClientID" name given below is not
                    ' used to match it.
                    strSQL = "SELECT * FROM Client WHERE ClientID = ?;"

                    cmd = New OleDbCommand(strSQL, Session("cnGlobal"))
                    cmd.Parameters.AddWithValue("@ClientID", pID)
                    dr = cmd.ExecuteReader()

                    ' If several rows match, the last one wins. If none match, no field changes,
                    ' but the term and currency lookups still run on the IDs already in session.
                    While dr.Read
                        Session("ClientMode") = "Edit"

                        ' Appending "" turns a DBNull column into an empty string instead of
                        ' throwing.
                        Session("cClientID") = dr("ClientID") & ""
                        Session("cClientCompany") = dr("ClientCompany") & ""

                        'Population of the general tab in the Client Screen
                        txtCliID.Text = dr("ClientID") & ""
                        txtCliCo.Text = dr("ClientCompany") & ""
                        txtCliSt.Text = dr("ClientStreet") & ""
                        txtStreet2.Text = dr("ClientStreet2") & ""
                        txtCliCity.Text = dr("ClientCity") & ""
                        txtCliState.Text = dr("ClientState") & ""
                        ' The zip and phone values go through gf_FormatPhoneNumber2 with a format
                        ' taken from session. Each number has its own format key, and "Zip" or
                        ' "Phone" is passed as the kind.
                        txtCliZip.Text = gf_FormatPhoneNumber2((dr("ClientZip") & ""), Session("ClientZipFrmt"), "Zip")
                        txtCliCountry.Text = dr("ClientCountry") & ""
                        txtCliPhone.Text = gf_FormatPhoneNumber2((dr("ClientPhone") & ""), Session("ClientDetPhonFrmt"), "Phone")
                        txtCliFax.Text = gf_FormatPhoneNumber2((dr("ClientFax") & ""), Session("ClientMainFaxFrmt"), "Phone")
                        txtCliEmail.Text = dr("ClientEmail") & ""

                        txtCliWeb.Text = dr("ClientURL") & ""
                        ' A NULL federal ID leaves the box as it was. After a reset, that is
                        ' empty.
                        If Not IsDBNull(dr("ClientFedID")) Then
                            txtCliFedId.Text = gf_FormatPhoneNumber(dr("ClientFedID")) & ""
                        End If
                        txtOther1.Text = dr("ClientOther1") & ""
                        txtOther2.Text = dr("ClientOther2") & ""


                        ' A NULL date selects the "DD", "MM" and "YYYY" placeholder items.
                        If Not IsDBNull(dr("ClientSince")) Then
                            Dim dtClientSince As DateTime = CDate(dr("ClientSince"))
                            cmbDay.SelectedValue = dtClientSince.Day
                            cmbMonth.SelectedValue = dtClientSince.Month
                            ' The year is added to the combo if it is missing, so a client with a
                            ' year outside the list can still be shown.
                            gf_HandleMissingComboItem(cmbYear, dtClientSince.Year.ToString)
                            cmbYear.SelectedValue = dtClientSince.Year
                        Else
                            cmbDay.SelectedValue = "DD"
                            cmbMonth.SelectedValue = "MM"
                            cmbYear.SelectedValue = "YYYY"
                        End If


                        cmbClientStatus.SelectedValue = dr("Status") & ""

                        strNotes = dr("ClientMemo") & ""
                        If strNotes.Length > 0 Then
                            ' The memo is stored as RTF and shown as plain text. An empty memo
                            ' leaves the box unchanged.
                            txtCliMemo.Text = CRTF2Text(strNotes)
                        End If

                        txtcClientManager.Text = dr("EmployeeID") & ""

                        'Salutation in general tab in Client Screen
                        If (dr("ClientMainSalt") & "") <> "" Then
                            ' The same gf_CleanString result is used to add and to select the
                            ' salutation, so the added item and the selection match.
                            gf_HandleMissingComboItem(ddClientSalute, gf_CleanString(dr("ClientMainSalt").ToString))
                        End If
                        ddClientSalute.SelectedValue = gf_CleanString(dr("ClientMainSalt").ToString) & ""

                        '---------------------------------------------------------------------------
                        'Main Contact Text Box in general tab of the Client screen
                        txtFName.Text = dr("ClientFName") & ""
                        txtMI.Text = dr("ClientMI") & ""
                        txtLastName.Text = dr("ClientLName") & ""

                        txtPhone.Text = gf_FormatPhoneNumber2((dr("ClientMainPhone") & ""), Session("ClientMainPhoneFrmt"), "Phone")
                        txtMobile.Text = gf_FormatPhoneNumber2((dr("MobileNumber") & ""), Session("ClientDetMobileFrmt"), "Phone")
                        txtFax.Text = gf_FormatPhoneNumber2((dr("ClientMainFax") & ""), Session("ClientDetFaxFrmt"), "Phone")
                        txtExt.Text = dr("ClientMainExt") & ""

                        'taxes

                        If Not IsDBNull(dr("MainServiceTax")) Then
                            MainServiceTax.Text = dr("MainServiceTax")
                        Else
                            MainServiceTax.Text = "0"
                        End If
                        If Not IsDBNull(dr("MainExpenseTax")) Then
                            MainExpenseTax.Text = dr("MainExpenseTax")
                        Else
                            MainExpenseTax.Text = "0"
                        End If

                        ' The string "0" converts to False for a Boolean checkbox. A NULL flag
                        ' therefore unchecks the box.
                        If Not IsDBNull(dr("NoTax")) Then chkTaxExempted.Checked = dr("NoTax") Else chkTaxExempted.Checked = "0"
                        If Not IsDBNull(dr("MSTNoItemTax")) Then ChckMstToExcludeSrvctax.Checked = dr("MSTNoItemTax") Else ChckMstToExcludeSrvctax.Checked = "0"
                        If Not IsDBNull(dr("METNoItemTax")) Then ChckMetToExcludeExpnstax.Checked = dr("METNoItemTax") Else ChckMetToExcludeExpnstax.Checked = "0"


                        txtOther3.Text = dr("ClientOther3") & ""
                        txtOther4.Text = dr("ClientOther4") & ""
                        txtOther5.Text = dr("ClientOther5") & ""

                        ' These two columns have no DBNull check. A NULL here throws, and the
                        ' catch ends the load.
                        chkJointInvoice.Checked = dr("Joint_Invoice")
                        chkEmailInvoice.Checked = dr("Email_Invoice")

                        ' The box is cleared first, so a client with no stored message does not
                        ' keep the company default set by a reset.
                        txtMsgOnInvoice.Text = ""
                        strNotes = dr("MessageOnInvoice") & ""
                        If strNotes.Length > 0 Then
                            txtMsgOnInvoice.Text = CRTF2Text(strNotes)
                        End If

                        ' A NULL ID leaves the earlier session value in place. The lookups below
                        ' then use that value.
                        If Not IsDBNull(dr("TermID")) Then Session("Clie_TermID") = dr("TermID")
                        If Not IsDBNull(dr("CurrencyID")) Then Session("Clie_CurrencyID") = dr("CurrencyID")

                    End While
                    ' The reader is closed before the lookups run new commands on the same
                    ' connection.
                    dr.Close()
                    dr = Nothing

                    '----Displaying Client Terms in Dropdown
                    If Not IsDBNull(Session("Clie_TermID")) Then

                        ' The GUID literal depends on the provider. "SQL" gets the ID as a quoted
                        ' string in braces, and any other provider gets the {guid {...}} escape
                        ' form.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            strSQL = "Select Name from TermsTable where TermID = '{" & Session("Clie_TermID").ToString & "}'"
                        Else
                            strSQL = "Select Name from TermsTable where TermID = {guid {" & Session("Clie_TermID").ToString & "}}"
                        End If
                        cmd = New OleDbCommand(strSQL, Session("cnGlobal"))
                        ' The dropdown is matched by term name, not by ID. If no row is found or
                        ' the name is NULL, this line throws, and the catch ends the load and
                        ' shows a message.
                        strGetName = cmd.ExecuteScalar
                        ddClientTerm.SelectedValue = strGetName.ToString

                    End If

                    '----Displaying Client Currency in Dropdown
                    If Not IsDBNull(Session("Clie_CurrencyID")) Then

                        ' The currency dropdown is matched by the country name of the currency,
                        ' not by CurrencyID. A missing row or NULL name throws here as well.
                        If UCase(Session("gs_DataProvider")) = "SQL" Then
                            strSQL = "Select Country from CurrencyMultiplier where CurrencyID = '{" & Session("Clie_CurrencyID").ToString & "}'"
                        Else
                            strSQL = "Select Country from CurrencyMultiplier where CurrencyID = {guid {" & Session("Clie_CurrencyID").ToString & "}}"
                        End If
                        cmd = New OleDbCommand(strSQL, Session("cnGlobal"))
                        strGetCurrencyCountry = cmd.ExecuteScalar
                        ddClientCurrency.SelectedValue = strGetCurrencyCountry.ToString

                    End If
                End If
            Catch ex As Exception
                ' One fixed message covers every failure, so the user is not told which step
                ' stopped the load.
                ClientScript.RegisterStartupScript(Me.GetType(), "ClientLoadError", "alert('The client could not be loaded completely.');", True)
            Finally
                ' This closes a reader left open when an exception happened inside the read loop.
                If Not (dr Is Nothing) Then
                    dr.Close()
                    dr = Nothing
                End If
                cmd = Nothing
                strSQL = Nothing
                strGetName = Nothing
                strGetCurrencyCountry = Nothing
                strNotes = Nothing
            End Try
        End If
    End Sub


End Class
End Namespace
