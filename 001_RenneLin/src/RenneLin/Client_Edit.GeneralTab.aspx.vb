' Code-behind for the general tab of the client edit page. It prepares the client-manager employee
' list, swaps in custom label wording, enables Save or Update by mode and permission, and attaches
' the browser-side handlers the tab's fields depend on. The methods share no fields. Every setting
' is read from or written to Session, for example the employee table, the phone and zip masks and
' the account-summary label texts. The refresh and print handlers recompute or report on the
' client account totals.
Imports System.Data.OleDb

Namespace RenneLin
Partial Class Client_Edit
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Builds one display string per active employee and stores the resulting table in Session
    ''' under cEmployeeTableAjax rather than binding it to a control; any failure is swallowed,
    ''' leaving the previous session value in place.
    ''' </summary>
    Private Sub fp_FillClientManager()
        Try
            Dim lsSQL As String
            Dim lcnGlobal As OleDbConnection

            ' The SQL provider joins with + and wraps each name part in coalesce, so a null middle
            ' initial or title yields an empty segment instead of a null row; for E01, Smith, John
            ' with nulls the result is "E01 |. Smith |. John |.  |. ". Other providers get the &
            ' form.
            If UCase(Session.Item("gs_DataProvider")) = "SQL" Then
                lsSQL = "SELECT EmployeeID + ' |. ' + coalesce(EmpLName,'') + ' |. '  + coalesce(EmpFName,'') + " _
                    & "' |. ' + coalesce(EmpMI,'') + ' |. ' +  coalesce(EmpTitle,'') as ID"
            Else
                lsSQL = "SELECT EmployeeID & "" |. "" & EmpLName & "" |. ""  & EmpFName & "" |. "" & EmpMI & "" |. "" &  EmpTitle as ID"
            End If
            ' Rows with a null status count as active. The trailing space lets the optional AND
            ' clause be appended directly.
            lsSQL = lsSQL & " FROM Employee WHERE ((Status IS NULL OR Status='Active')) "

            Dim lstrFilters As String
            ' The filter list is a per-user setting, a comma-separated set of employee IDs; a
            ' trailing comma is dropped so it fits inside IN(), e.g. "E01,E02," becomes "E01,E02".
            lstrFilters = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EMP_FILTERS", "", True, UCase(Session.Item("gs_UserID")))
            If lstrFilters.EndsWith(",") Then
                lstrFilters = lstrFilters.Substring(0, lstrFilters.Length - 1)
            End If
            ' The filter is applied only when the checkbox is ticked and the list is non-empty,
            ' since an empty IN() would not be valid SQL.
            If chkFilters.Checked Then
                If lstrFilters <> "" Then
                    lsSQL = lsSQL & "AND EmployeeID IN(" & lstrFilters & ") "
                End If
            End If

            'Need to display Manager id for each client.
            lsSQL = lsSQL & " ORDER BY EmployeeID;"

            Dim dtEmpList As DataTable

            lcnGlobal = CType(Session("CnGlobal"), OleDbConnection)
            dtEmpList = gf_GetDataTable(lcnGlobal, lsSQL, 1, 10, Session("MaximumRecords"), True)
            Session("cEmployeeTableAjax") = dtEmpList

        Catch ex As Exception

        Finally

        End Try


    End Sub
    Private Sub fp_MacSettingsClientGeneral()

    End Sub
    ''' <summary>
    ''' Each default caption is replaced only when its session label is present and non-empty;
    ''' appending "" turns a missing session entry into an empty string. Labels 2, 6, 7 and 10 are
    ''' also trimmed, so a whitespace-only value keeps the default caption.
    ''' </summary>
    Private Sub fp_DisplayCustomLabelsClientGeneral()
        Try

            If Session("Client_CustomLabel") & "" <> "" Then
                lblClient.Text = Session("Client_CustomLabel") & " ID:"
            End If

            If Session("CompanyCustomLabel") & "" <> "" Then
                lblCompany.Text = Session("CompanyCustomLabel") & ":"
            End If
            If Session("Client_CustomLabel") & "" <> "" Then
                Label17.Text = Session("Client_CustomLabel") & " Manager:"
            End If
            If Session("Client_CustomLabel") & "" <> "" Then
                Label6.Text = Session("Client_CustomLabel") & " Since:"
            End If
            If Session("gs_Project_CusLabels_0") & "" <> "" Then
                chkAutoAdd.Text = "Auto Add New " & Session.Item("gs_Project_CusLabels_0")
            End If

            If Session("Client_CustomLabel_1") & "" <> "" Then
                lblClientOther1.Text = Session("Client_CustomLabel_1") & ":"
            End If
            If Trim(Session("Client_CustomLabel_2") & "") <> "" Then
                lblClientOther2.Text = Session("Client_CustomLabel_2") & ":"
            End If
            If Trim(Session("Client_CustomLabel_6") & "") <> "" Then
                lblClientState.Text = Session("Client_CustomLabel_6") & ":"
            End If
            If Trim(Session("Client_CustomLabel_7") & "") <> "" Then
                lblClientZip.Text = Session("Client_CustomLabel_7") & ":"
            End If
            If Trim(Session("Client_CustomLabel_10") & "") <> "" Then
                Label12.Text = Session("Client_CustomLabel_10") & ":"
            End If
            If Session("Client_CustomLabel") & "" <> "" Then
                ' Clone and Group tooltips reuse the same client label as the ID, manager and
                ' since captions.
                cmdClone.ToolTip = "Clone Current " & Session("Client_CustomLabel")
                lnkClone.ToolTip = "Clone Current " & Session("Client_CustomLabel")

                cmdGroup.ToolTip = Session("Client_CustomLabel") & " Groups"
                lnkGroup.ToolTip = Session("Client_CustomLabel") & " Groups"
            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Only the Edit and New modes change the buttons; any other mode leaves them as they are. Edit
    ''' allows Update but not Save, and New the reverse. A missing permission entry converts to
    ''' False.
    ''' </summary>
    Private Sub fp_HideShowControlsClientGeneral()
        Try
            If Session("ClientMode") & "" = "Edit" _
                Or Session("ClientMode") & "" = "New" Then
                If Session("ClientMode") & "" = "Edit" Then
                    cmdSave.Enabled = False
                    lnkSave.Enabled = False

                    cmdUpdate.Enabled = CType(Session("AllowUpdate_Client"), Boolean)
                    lnkUpdate.Enabled = CType(Session("AllowUpdate_Client"), Boolean)
                Else
                    cmdSave.Enabled = CType(Session("AllowAddNew_Client"), Boolean)
                    lnkSave.Enabled = CType(Session("AllowAddNew_Client"), Boolean)

                    cmdUpdate.Enabled = False
                    lnkUpdate.Enabled = False
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Counts the current client's projects whose status is not InActive. The count decides which
    ''' confirm prompt, if any, the Update and Save buttons run before posting back.
    ''' </summary>
    Private Sub fp_ControlAttributesClientGeneral()
        Dim lcmdCommand As OleDbCommand
        Dim liRecordsCount As Integer

        lcmdCommand = New OleDbCommand("Select COUNT(ProjectID) FROM Project where ( ProjectStatus <> 'InActive') " _
            & "AND  ClientID=?;", _
            CType(Session("cnGlobal"), OleDbConnection))
        ' OleDb binds parameters by position to the ? marker, so the name given here does not
        ' matter, only the order.
        lcmdCommand.Parameters.AddWithValue("@ClientID", Session("cClientID") & "")
        Try
            If Not IsDBNull(lcmdCommand.ExecuteScalar) Then
                liRecordsCount = CType(lcmdCommand.ExecuteScalar, Integer)
            End If
        Catch
            ' When the count cannot be read, the confirm is still attached.
            liRecordsCount = 1
        Finally
            ' Disposing in Finally releases the command whether or not the count query threw.
            lcmdCommand.Dispose()
        End Try
        ' The custom labels go inside the quoted confirm text below.
        Dim ls_ProjLabel As String = HttpUtility.JavaScriptStringEncode(Session.Item("gs_Project_CusLabels_0") & "")
        Dim ls_ClientLabel As String = HttpUtility.JavaScriptStringEncode(Session("Client_CustomLabel") & "")
        ' With linked projects, Update asks whenever the status list's second entry is selected.
        ' With none but auto-add ticked, it asks only if a project code was typed. Otherwise
        ' Update gets no handler. The answer, true or false, is written into Hidden1 and travels
        ' with the postback.
        If liRecordsCount > 0 Or chkAutoAdd.Checked Then
            cmdUpdate.Attributes.Remove("onclick")
            lnkUpdate.Attributes.Remove("onclick")
            If liRecordsCount > 0 Then
                cmdUpdate.Attributes.Add("onclick", "javascript:if (document.getElementById('cmbClientStatus').selectedIndex==1)document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " & ls_ProjLabel & "(s) Linked To This " & ls_ClientLabel & "');")
                lnkUpdate.Attributes.Add("onclick", "javascript:if (document.getElementById('cmbClientStatus').selectedIndex==1)document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " & ls_ProjLabel & "(s) Linked To This " & ls_ClientLabel & "');")
            Else
                cmdUpdate.Attributes.Add("onclick", "javascript:if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " & ls_ProjLabel & "(s) Linked To This " & ls_ClientLabel & "');")
                lnkUpdate.Attributes.Add("onclick", "javascript:if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden1').value=confirm('Click OK To Inactivate The " & ls_ProjLabel & "(s) Linked To This " & ls_ClientLabel & "');")
            End If
        Else
            cmdUpdate.Attributes.Remove("onclick")
            lnkUpdate.Attributes.Remove("onclick")
        End If
        ' Save uses the same condition as the auto-add case above but writes its answer to
        ' Hidden2, keeping it apart from the Update answer.
        If chkAutoAdd.Checked Then
            cmdSave.Attributes.Add("onclick", "javascript:if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden2').value=confirm('Click OK To Inactivate The " & ls_ProjLabel & "(s) Linked To This " & ls_ClientLabel & "');")
            lnkSave.Attributes.Add("onclick", "javascript:if ((document.getElementById('cmbClientStatus').selectedIndex==1) && (document.getElementById('txtProjCode').value!=''))document.getElementById('Hidden2').value=confirm('Click OK To Inactivate The " & ls_ProjLabel & "(s) Linked To This " & ls_ClientLabel & "');")
        Else
            cmdSave.Attributes.Remove("onclick")
            lnkSave.Attributes.Remove("onclick")
        End If
        ' All three date dropdowns call one validator with the same three IDs, so a change to any
        ' part rechecks the whole date.
        cmbDay.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbMonth.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")
        cmbYear.Attributes.Add("onchange", "javascript:validateDates2('cmbDay', 'cmbMonth', 'cmbYear')")

        ' The mask for each field is kept in Session and applied to the textbox. When
        ' gf_SetMaskAttributes returns False, the generic checkPhoneFax keypress filter is
        ' attached instead. Fed ID and zip use the same fallback.
        Session("ClientDetPhonFrmt") = ControlHoursChecker.gf_chkMask("Client", "Phone")
        If Not ControlHoursChecker.gf_SetMaskAttributes(txtCliPhone, Session("ClientDetPhonFrmt")) Then
            txtCliPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientMainFaxFrmt") = ControlHoursChecker.gf_chkMask("Client", "Main Contact Fax")
        If Not ControlHoursChecker.gf_SetMaskAttributes(txtCliFax, Session("ClientMainFaxFrmt")) Then
            txtCliFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientFedIdFrmt") = ControlHoursChecker.gf_chkMask("Client", "FedID")
        If Not ControlHoursChecker.gf_SetMaskAttributes(txtCliFedId, Session("ClientFedIdFrmt")) Then
            txtCliFedId.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        Session("ClientZipFrmt") = ControlHoursChecker.gf_chkMask("Client", "Zip")
        If Not ControlHoursChecker.gf_SetMaskAttributes(txtCliZip, Session("ClientZipFrmt")) Then
            txtCliZip.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If

        ' Free-text fields run CleanString when focus leaves. The client ID and project code are
        ' also limited to alphanumeric keys as they are typed.
        txtCliID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliID.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtCliCo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliSt.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtStreet2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCity.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliState.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliCountry.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther1.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther2.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCliMemo.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtProjCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtProjCode.Attributes.Add("onkeypress", "javascript:return AlphaNumericOnly(event)")
        txtProjPhase.Attributes.Add("onblur", "javascript:CleanString(this)")
        ' Double-click validates with true and blur with false. Keypress on these fields goes to
        ' the open-URL and open-email handlers. The hand cursor is set only while the pointer is
        ' over the field.
        txtCliWeb.Attributes.Add("ondblclick", "javascript:ValidateUrl(this,true)")
        txtCliEmail.Attributes.Add("ondblclick", "javascript:validateEmail(this,true)")
        txtCliWeb.Attributes.Add("onblur", "javascript:ValidateUrl(this,false)")
        txtCliEmail.Attributes.Add("onblur", "javascript:validateEmail(this,false)")
        txtCliEmail.Attributes.Add("onkeypress", "javascript:return OpenDefaultEmailClient(this,event)")
        txtCliWeb.Attributes.Add("onkeypress", "javascript:return OpenURL(this,event)")
        txtCliWeb.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliEmail.Attributes.Add("onmouseover", "this.style.cursor='hand'")
        txtCliWeb.Attributes.Add("onmouseout", "this.style.cursor='default'")
        txtCliEmail.Attributes.Add("onmouseout", "this.style.cursor='default'")

        ' Typing a [ clears the box before lookup. Browser autocomplete is switched off, and blur
        ' hides the lstMatch suggestion list tied to this box.
        txtcProjectID.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event)")
        txtcProjectID.Attributes.Add("autocomplete", "off")
        txtcProjectID.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcProjectID')")

        ' The manager box also sets skipWarning and stores 2 in hdnClientViewFocus on each keyup
        ' before running the same lookup.
        txtcClientManager.Attributes.Add("onkeyup", "javascript:skipWarning='true';if(this.value.indexOf('[')>=0)this.value='';GetItemsClient(this,event);document.getElementById('hdnClientViewFocus').value=2;")
        txtcClientManager.Attributes.Add("autocomplete", "off")
        txtcClientManager.Attributes.Add("onblur", "javascript:hideListboxClient('lstMatch','txtcClientManager')")

        txtMsgOnInvoice.Attributes.Add("onblur", "javascript:CleanString(this)")

        ' The flts flag in each popup URL mirrors the filter checkbox. txtBx and reqtextbxName
        ' pick which box receives the choice, and only the project list passes
        ' SkipEmployeeControl.
        If chkFilters.Checked Then
            ImgListCliProj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtcProjectID&flts=True&SkipEmployeeControl=" & Session.Item("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgListCli.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtcClientManager&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        Else
            ImgListCliProj.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&reqtextbxName=txtcProjectID&flts=false&SkipEmployeeControl=" & Session.Item("giClient_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
            imgListCli.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=2&ReqObj=1&reqtextbxName=txtcClientManager&flts=false','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();")
        End If

        ' Both list icons swap to the glow image on hover and back to the plain image on
        ' mouse-out.
        ImgListCliProj.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        ImgListCliProj.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")

        imgListCli.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgListCli.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
    End Sub

    ''' <summary>
    ''' The account-tab settings run only on the first load of the page, not on postbacks.
    ''' </summary>
    Private Sub fp_ClientAccountsLoad()

        If Not (Page.IsPostBack) Then

            fp_MacSettingsClientAccount()
        End If
    End Sub

    Private Sub fp_MacSettingsClientAccount()

    End Sub


    ''' <summary>
    ''' Copies each account-summary label's current text into Session under a key equal to the
    ''' label's ID. Any failure partway through is swallowed, so later keys may be left unset.
    ''' </summary>
    Private Sub fp_CopySessionVariables()
        Try
            Session("lblNetLaborCost") = lblNetLaborCost.Text
            Session("lblExtraLaborCost") = lblExtraLaborCost.Text
            Session("lblTotLbrCostAmt") = lblTotLbrCostAmt.Text
            Session("lblNetLaborBillAmt") = lblNetLaborBillAmt.Text
            Session("lblExtraLaborAmt") = lblExtraLaborAmt.Text
            Session("lblTotLbrBillAmt") = lblTotLbrBillAmt.Text
            Session("lblNonReimbExpCost") = lblNonReimbExpCost.Text
            Session("lblReimbExpCost") = lblReimbExpCost.Text
            Session("lblTotExpCostAmt") = lblTotExpCostAmt.Text
            Session("lblTotalCost") = lblTotalCost.Text
            Session("lblTotExpBillAmt") = lblTotExpBillAmt.Text
            Session("lblTotAmtBillable") = lblTotAmtBillable.Text
            Session("lblTotAmtBilled") = lblTotAmtBilled.Text
            Session("lblaHours") = lblaHours.Text
            Session("lblTEHours") = lblTEHours.Text
            Session("lblTotAmtPaid") = lblTotAmtPaid.Text
            Session("lblRetainerPaid") = lblRetainerPaid.Text
            Session("lblTotalAmtOwed") = lblTotalAmtOwed.Text
            Session("lblRetainerAvail") = lblRetainerAvail.Text
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Recalculates the client totals and sets paneltoshow to 1. The link version below does the
    ''' same, and errors in either are swallowed.
    ''' </summary>
    Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnRefresh.Click

        Try
            fp_CalcClientTotals()
            paneltoshow.Value = 1
        Catch ex As Exception

        End Try
    End Sub

    Private Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkRefresh.Click
        Try
            fp_CalcClientTotals()
            paneltoshow.Value = 1
        Catch ex As Exception

        End Try

    End Sub

    Private Sub btnPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnPrint.Click
        ' Opens the Client Account Summary report, passing the current session and page to the
        ' shared report helper.
        ControlHoursChecker.gp_OpenReport("Client Account Summary", Session, Me.Page, True, False)
    End Sub

End Class
End Namespace
