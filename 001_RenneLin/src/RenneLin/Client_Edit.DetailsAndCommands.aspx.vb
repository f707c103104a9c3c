' Drives the command buttons, links and browser-side script hooks of the client editing page. It
' fills the term and currency drop-downs, applies permission flags held in Session to the New,
' Save, Update, Clone, Group and Contact commands, and moves the form between new-record, edit and
' browse states. Session is the shared state throughout: the connection in cnGlobal, the current
' client in cClientID, the ClientMode value and the Allow flags are read here, and fp_ClickNew
' rewrites ClientMode and cClientID. Edit entry goes through gridClient_EitIndexChanged, new and
' cancel through fp_ClickNew, and deletion through fp_DeleteCP, whose Finally block calls
' fp_CancelCP. Many routines swallow exceptions, so a failure leaves controls in whatever state
' was reached.
Imports System
Imports System.Web
Imports System.Data
Imports System.Web.UI
Imports System.Web.UI.Page
Imports System.Web.UI.WebControls
Imports System.Web.SessionState
Imports Microsoft.VisualBasic
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared
Imports System.Data.OleDb

Namespace RenneLin
Partial Public Class Client_Edit
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

#Region " Client Details Load - All Validations and Permissions "

    ''' <summary>
    ''' Runs its setup only when the page is not a postback, so the Update rights, drop-down
    ''' contents and custom captions are set on the first request rather than on every postback.
    ''' </summary>
    Private Sub fp_ClientDetailsLoad()
        Try
            If Not Page.IsPostBack Then
                ' The session value is converted to Boolean when assigned, and a missing key
                ' (Nothing) becomes False, so the Update commands stay disabled when the
                ' permission was never stored.
                cmdUpdate.Enabled = Session("AllowUpdate_Client")
                lnkUpdate.Enabled = Session("AllowUpdate_Client")
                Call fp_MacSettingsClientDetails()
                Call fp_TermCurrencyCombo()
                Call fp_DisplayCustomLabelsClientDetails()
                chkJointInvoice.Text = "Default to Joint Invoice"
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_MacSettingsClientDetails()
    End Sub

    ''' <summary>
    ''' Binds ddClientTerm to TermsTable names and ddClientCurrency to CurrencyMultiplier countries.
    ''' Value and text use the same column, so the selected value is the name itself. The arguments
    ''' 1, 10, MaximumRecords and True are passed straight to gf_GetDataTable.
    ''' </summary>
    Private Sub fp_TermCurrencyCombo()
        '-------------------------------------------------------
        'Function/Sub     :   fp_TermCurrencyCombo
        '-------------------------------------------------------
        Dim tsSql As String = String.Empty
        Dim tmpDataTable As DataTable = Nothing
        Dim tmpRow As DataRow = Nothing

        Try

            tsSql = "SELECT Name FROM TermsTable;"

            ddClientTerm.DataValueField = "Name"
            ddClientTerm.DataTextField = "Name"
            tmpDataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), tsSql, _
                                           1, 10, Session("MaximumRecords"), True)
            ' A row built from the table's own schema gets an empty string in column 0 and is
            ' inserted at index 0, giving the list a blank first entry so no term has to be
            ' chosen. For example, terms A and B bind as "", A, B.
            tmpRow = tmpDataTable.NewRow
            tmpRow(0) = ""
            tmpDataTable.Rows.InsertAt(tmpRow, 0)
            ddClientTerm.DataSource = tmpDataTable
            ddClientTerm.DataBind()

            tsSql = "SELECT Country FROM CurrencyMultiplier;"
            ddClientCurrency.DataValueField = "Country"
            ddClientCurrency.DataTextField = "Country"
            tmpDataTable = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), tsSql, 1, 10, Session("MaximumRecords"), True)
            ' The currency list is given the same blank first entry as the terms list, so the
            ' currency can also be left empty.
            tmpRow = tmpDataTable.NewRow
            tmpRow(0) = ""
            tmpDataTable.Rows.InsertAt(tmpRow, 0)
            ddClientCurrency.DataSource = tmpDataTable
            ddClientCurrency.DataBind()

            tmpDataTable.Dispose()
            tmpDataTable = Nothing
            tmpRow = Nothing

        Catch ex As Exception
            tmpDataTable.Dispose()
            tmpDataTable = Nothing
            tmpRow = Nothing
        Finally
            tsSql = Nothing

        End Try
    End Sub


    ''' <summary>
    ''' Phone, mobile and fax each get a mask format from gf_chkMask, which is stored in Session
    ''' under its own key. The checkPhoneFax keypress filter is added to a field only when
    ''' gf_SetMaskAttributes returns False for that field's format.
    ''' </summary>
    Private Sub fp_ControlAttributesClientDetails()
        '-----------------------------------------
        'Client details attributes 
        '-----------------------------------------
        '-------------setting masking for contact phone-----------
        Session("ClientMainPhoneFrmt") = gf_chkMask("Client", "Main Contact Phone")
        If gf_SetMaskAttributes(txtPhone, Session("ClientMainPhoneFrmt")) = False Then
            txtPhone.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        '_____________________________________________________________________
        Session("ClientDetMobileFrmt") = gf_chkMask("Client", "Mobile")
        If gf_SetMaskAttributes(txtMobile, Session("ClientDetMobileFrmt")) = False Then
            txtMobile.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        '_____________________________________________________________________
        Session("ClientDetFaxFrmt") = gf_chkMask("Client", "Fax")
        If gf_SetMaskAttributes(txtFax, Session("ClientDetFaxFrmt")) = False Then
            txtFax.Attributes.Add("onkeypress", "javascript:return checkPhoneFax(event)")
        End If
        '_____________________________________________________________________
        MainServiceTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        ' The tax fields call Focused on focus and RatesEdited with their own id on blur. The
        ' return in onkeypress lets a false result from NumericOnly cancel the keystroke.
        MainServiceTax.Attributes.Add("onblur", "javascript:RatesEdited('MainServiceTax');")
        MainServiceTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        '_____________________________________________________________________
        MainExpenseTax.Attributes.Add("onfocus", "javascript:Focused(this)")
        MainExpenseTax.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax');")
        MainExpenseTax.Attributes.Add("onkeypress", "javascript:return NumericOnly(event);")
        '_____________________________________________________________________
        txtExt.Attributes.Add("onfocus", "javascript:Focused(this)")
        txtExt.Attributes.Add("onblur", "javascript:RatesEdited('MainExpenseTax')")
        ' The name fields and the free-text Other fields run CleanString on blur, passing the
        ' element itself.
        txtFName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtLastName.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther3.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther4.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtOther5.Attributes.Add("onblur", "javascript:CleanString(this)")
    End Sub

    ''' <summary>
    ''' Each caption is replaced only when its session label is non-blank after trimming; otherwise
    ''' the default caption stays. Appending "" turns a missing (Nothing) session value into an
    ''' empty string before Trim. Labels 3, 4 and 5 go to the Other captions, and labels 8 and 9 go
    ''' to lblClientMST and lblClientMET. For example, Client_CustomLabel_3 = "Region" gives
    ''' "Region:".
    ''' </summary>
    Private Sub fp_DisplayCustomLabelsClientDetails()
        '--------------------------------------------------------
        'Set Customized Caption for Customer Defined Fields in Client Details
        '--------------------------------------------------------
        Try
            If Trim(Session("Client_CustomLabel_3") & "") <> "" Then
                lblClientOther3.Text = Session("Client_CustomLabel_3") & ":"
            End If
            If Trim(Session("Client_CustomLabel_4") & "") <> "" Then
                lblClientOther4.Text = Session("Client_CustomLabel_4") & ":"
            End If
            If Trim(Session("Client_CustomLabel_5") & "") <> "" Then
                lblClientOther5.Text = Session("Client_CustomLabel_5") & ":"
            End If
            If Trim(Session("Client_CustomLabel_8") & "") <> "" Then
                lblClientMST.Text = Session("Client_CustomLabel_8") & ":"
            End If
            If Trim(Session("Client_CustomLabel_9") & "") <> "" Then
                lblClientMET.Text = Session("Client_CustomLabel_9") & ":"
            End If
        Catch
        End Try
        '________________________________________________________________________
    End Sub

    ''' <summary>
    ''' Each cmd/lnk pair gets the same session flag, so a command is available as both button and
    ''' link or as neither. Contact is enabled whatever the rights are.
    ''' </summary>
    Private Sub fp_ImplementClientSecurity()
        Try
            cmdNew.Enabled = Session("AllowAddNew_Client")
            lnkNew.Enabled = Session("AllowAddNew_Client")
            cmdSave.Enabled = Session("AllowAddNew_Client")
            lnkSave.Enabled = Session("AllowAddNew_Client")
            cmdGroup.Enabled = Session("AllowGroupToUse_Client")
            lnkGroup.Enabled = Session("AllowGroupToUse_Client")
            cmdClone.Enabled = Session("AllowAddNew_Client")
            lnkClone.Enabled = Session("AllowAddNew_Client")
            cmdContact.Enabled = True
            LnkContact.Enabled = True
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Puts the page into a browse state. Save, Update and Contact are turned off, and both
    ''' ClientAccounts and ClientDetails are hidden through an inline display:none style. Group and
    ''' Clone follow the session rights.
    ''' </summary>
    Private Sub fp_HideShowControls()
        '----------------------------------------------------------------------
        'Disable the Controls which are not changeable as per the business rule
        '----------------------------------------------------------------------
        Try
            cmdGroup.Enabled = Session("AllowGroupToUse_Client")
            lnkGroup.Enabled = Session("AllowGroupToUse_Client")

            cmdSave.Enabled = False
            lnkSave.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False

            cmdClone.Enabled = Session("AllowAddNew_Client")
            lnkClone.Enabled = Session("AllowAddNew_Client")

            ClientAccounts.Style("display") = "none"
            ClientDetails.Style("display") = "none"

            cmdContact.Enabled = False
            LnkContact.Enabled = False
        Catch ex As Exception

        End Try

    End Sub


#End Region

#Region " Page Control Attributes - All On-Click Java_Scripts "

    Private Function ff_CheckClientHistoryExist() As Boolean
        Dim tsCheckClientHistoryExist As OleDbCommand = Nothing
        Try
            If Session("ClientMode") & "" = "Edit" Then
                tsCheckClientHistoryExist = New OleDbCommand("SELECT Count(ClientID) FROM TransactionTable WHERE ClientID=?", CType(Session("cnGlobal"), OleDbConnection))
                tsCheckClientHistoryExist.Parameters.AddWithValue("@ClientID", Session("cClientID") & "")
                ' ExecuteScalar returns an Object, so the > 0 test converts the count at run time.
                If tsCheckClientHistoryExist.ExecuteScalar > 0 Then
                    ff_CheckClientHistoryExist = True
                Else
                    ff_CheckClientHistoryExist = False
                End If
            End If
        Catch ex As Exception

        Finally
            ' The Nothing check covers the case where no command was built because the page was
            ' not in Edit mode.
            If tsCheckClientHistoryExist IsNot Nothing Then
                tsCheckClientHistoryExist.Dispose()
            End If
            tsCheckClientHistoryExist = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Wires browser-side handlers that open popups or switch panels. The return false at the end
    ''' of those scripts stops the control's own postback. The history link needs both
    ''' AllowClientHistory and Edit mode, and is disabled otherwise.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        '-----------------------------------------
        'Client details attributes 
        '-----------------------------------------

        If Session("AllowClientHistory") = True Then
            If Session("ClientMode") & "" = "Edit" Then
                lnkClientHistory.Enabled = True
                lnkClientHistory.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../Client/ClientHistory.aspx','ClientHistory','status=0,top=70,left=20,toolbar=0,scrollbars=1,resizable=1, width=804'); Nwnd.focus();return false;")
            Else
                lnkClientHistory.Enabled = False
            End If
        Else
            lnkClientHistory.Enabled = False
        End If

        ' Without account-tab rights the onclick is removed, so no script on this button calls
        ' showAccountPanel.
        If Session("AllowAccessToAccTab_Client") = True Then
            btnAccount.Attributes.Add("onclick", "javascript:return showAccountPanel('ClientGeneral','ClientAccounts','ClientDetails')")
        Else
            btnAccount.Attributes.Remove("onclick")
        End If

        ' All three panel scripts receive the same three element ids in the same order; only the
        ' function called differs.
        btnGeneral.Attributes.Add("onclick", "javascript:return showGeneralPanel('ClientGeneral','ClientAccounts','ClientDetails')")
        btnOther.Attributes.Add("onclick", "javascript:return showOtherPanel('ClientGeneral','ClientAccounts','ClientDetails')")


        ' Group wiring tests lnkGroup.Enabled, so it depends on the Enabled values set earlier in
        ' the same request by the security or edit routines. If this runs before them, the popup
        ' scripts may be missing or stale.
        If lnkGroup.Enabled = True Then
            cmdGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/Grouping.aspx?VWBY=Client','Client','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
            lnkGroup.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Groups/Grouping.aspx?VWBY=Client','Client','status=0,top=230,left=212,toolbar=0,height=640,scrollbars=0,resizable=0, width=805');Nwnd.focus();return false;")
        End If

        ' The Clone link carries its popup in href and loses that href when cloning is disabled.
        ' cmdClone receives its onclick in every case.
        If cmdClone.Enabled = True Then
            lnkClone.Attributes.Add("href", "JavaScript:var Nwnd= window.open('../Client/ClientClone.aspx','ClientClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362'); Nwnd.focus();")
        Else
            lnkClone.Attributes.Remove("href")
        End If
        cmdClone.Attributes.Add("onclick", "JavaScript:var Nwnd= window.open('../Client/ClientClone.aspx','ClientClone','status=0,top=300,left=250,toolbar=0,height=185,scrollbars=0,resizable=0, width=362'); Nwnd.focus();return false;")

        'Direct user to help file

        cmdHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/client/client.htm',false);return false;")
        lnkHelp.Attributes.Add("onclick", "javascript:DisplayHelp('/master_information/client/client.htm',false);return false;")

        ' Print sets hdnClientViewFocus to 1 without return false, so the normal postback still
        ' follows.
        cmdPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=1;")
        lnkPrint.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=1;")

        ' The filter controls set hdnClientViewFocus to 4 and return false, so clicking them does
        ' not post back.
        FilterEmpVen.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=4;return false;")
        FilterProject.Attributes.Add("onclick", "javascript: document.getElementById('hdnClientViewFocus').value=4;return false;")

    End Sub


#End Region

#Region " Enable Disable Controls on EDIT"

    ''' <summary>
    ''' Sets up the edit state. Save is turned off and Update follows AllowUpdate_Client, while
    ''' Cancel and Contact are turned on and Clone and Group follow their rights. MainImageCover is
    ''' reset to False, as in fp_ClickNew.
    ''' </summary>
    Private Sub fp_EnableDisable_ControlsOnEdit()
        '------------------------------------------------------------------------
        'On Clicking Edit, if the Mode is Edit, then Diabling/Enabling the Controls
        '------------------------------------------------------------------------
        Session("MainImageCover") = False
        cmdClone.Enabled = Session("AllowAddNew_Client")
        lnkClone.Enabled = Session("AllowAddNew_Client")
        cmdCancel.Enabled = True
        lnkCancel.Enabled = True
        cmdGroup.Enabled = Session("AllowGroupToUse_Client")
        lnkGroup.Enabled = Session("AllowGroupToUse_Client")
        cmdSave.Enabled = False
        lnkSave.Enabled = False
        cmdUpdate.Enabled = Session("AllowUpdate_Client")
        lnkUpdate.Enabled = Session("AllowUpdate_Client")
        cmdContact.Enabled = True   'By Default the Contact button should be disabled. On Grid's Index Changed- Client Id Selection, the Contact Button should get Enabled
        LnkContact.Enabled = True
    End Sub

#End Region

#Region "Click_Event "

    ''' <summary>
    ''' The client id comes from pCliId when it is given, otherwise from the ClientID query string;
    ''' for example, a call with "" on a URL ending ?ClientID=C100 loads C100. Controls switch to
    ''' the edit state before loading, so they stay in that state even if loading fails.
    ''' </summary>
    Private Sub gridClient_EitIndexChanged(Optional ByVal pCliId As String = "")
        '------------------------------------------------------------------------
        'When the User clicks on the Edit Button in the Grid , This event gets Invoked
        '------------------------------------------------------------------------
        Try
            Call fp_EnableDisable_ControlsOnEdit()

            Dim dCID As String
            If pCliId = "" Then
                dCID = Request.QueryString("ClientID")
            Else
                dCID = pCliId
            End If

            fp_ProcessSessionVariables(True, True, dCID)
            ' The totals run in their own Try, so an error there does not skip the focus change
            ' and field resets below.
            Try
                Call fp_CalcClientTotals()
            Catch ex As Exception
            End Try

            ' The id box is locked in edit mode so the key of the loaded record cannot be typed
            ' over, and the auto-add project fields are cleared.
            txtCliID.Enabled = False
            txtCliCo.Focus()

            chkAutoAdd.Checked = False
            txtcProjectID.Text = ""
            txtProjCode.Text = ""
            txtProjPhase.Text = ""

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' After the blank form is prepared, both New commands are turned off. Cancel and fp_CancelCP
    ''' turn them back on according to AllowAddNew_Client.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdNew.Click

        Call fp_ClickNew()

        'Disable 'new' commands in order to protect the integrity of information
        cmdNew.Enabled = False
        lnkNew.Enabled = False

    End Sub

    ''' <summary>
    ''' Blanks the form for a new record. fp_ProcessSessionVariables is called with False and an
    ''' empty id, then ClientMode becomes "New" and cClientID is cleared, which makes
    ''' ff_CheckClientHistoryExist and the history link treat the page as not editing.
    ''' </summary>
    Private Sub fp_ClickNew()

        Try
            Session("MainImageCover") = False
            cmdCancel.Enabled = True
            lnkCancel.Enabled = True

            cmdSave.Enabled = Session("AllowAddNew_Client") 'this statement should not be before cancel button statment*
            lnkSave.Enabled = Session("AllowAddNew_Client")
            cmdContact.Enabled = False
            LnkContact.Enabled = False
            cmdUpdate.Enabled = False
            lnkUpdate.Enabled = False
            cmdClone.Enabled = False
            lnkClone.Enabled = False

            fp_ProcessSessionVariables(True, False, "")
            Session("ClientMode") = "New"           'Any value other that 'Edit' is OK
            Session("cClientID") = ""

            txtCliID.Enabled = True
            txtCliID.Focus()
            chkAutoAdd.Checked = False
            txtcProjectID.Text = ""
            txtProjCode.Text = ""
            txtProjPhase.Text = ""
            ' ClientMode was set to "New" a few steps earlier, so when this method runs without
            ' error the check below takes the Else branch and hides the file-link controls.
            fp_CalcClientTotals()
            'Added for Link to File/Explorer
            If Session("ClientMode") = "Edit" Then
                cmdLinkFile.Visible = True
                lnkAttachFiles.Visible = True
            Else
                cmdLinkFile.Visible = False
                lnkAttachFiles.Visible = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lnkNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkNew.Click

        Call fp_ClickNew()
        'Disable 'new' commands in order to protect the integrity of information
        cmdNew.Enabled = False
        lnkNew.Enabled = False

    End Sub

    ''' <summary>
    ''' Clears dt and three session tables, turns off scroll restoration, and registers a
    ''' LogoutNavigator call for the browser. On Error Resume Next lets each later step run even if
    ''' an earlier one fails.
    ''' </summary>
    Private Sub fp_NavigateToHome()
        On Error Resume Next
        dt = Nothing
        Session.Remove("cProjectTableAjax")
        Session.Remove("cEmployeeTableAjax")
        Session.Remove("hashtblCliIDS")
        Me.MaintainScrollPositionOnPostBack = False
        Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> LogoutNavigator(); </script>")
    End Sub

    Private Sub fp_KillSessionVariables()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        fp_NavigateToHome()
    End Sub

    Private Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        fp_NavigateToHome()
    End Sub

    ''' <summary>
    ''' Counts Project rows for the trimmed cClientID. Any count above zero blocks the delete with
    ''' an alert. Otherwise gf_DeleteRecord removes the Client row, the delete is logged, and a
    ''' success alert appears only when gf_DeleteRecord returns 0. The Finally block calls
    ''' fp_CancelCP to reset the commands.
    ''' </summary>
    Private Sub fp_DeleteCP()
        '-----------------------------------------------------------------------
        'Delete the Client record if no Project is associated with it
        '-----------------------------------------------------------------------
        Dim ts_Clear As Short = 0
        Dim tsCmd As OleDbCommand = Nothing
        Dim tlRetCount As Short

        Try
            tsCmd = New OleDbCommand("SELECT Count(*) FROM Project WHERE ClientID = ?;", CType(Session("cnGlobal"), OleDbConnection))
            tsCmd.Parameters.AddWithValue("@ClientID", Trim(Session("cClientID")))
            tlRetCount = tsCmd.ExecuteScalar
            If tlRetCount > 0 Then
                ' Every alert in this file registers under the same type and the key "Alert
                ' Message". ClientScript emits only the first block registered with a given type
                ' and key in a request.
                Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript> alert('You cannot delete this client. There are project(s) associated with this client. You must delete the associated Project(s) prior to deleting the Client information.'); </script>")
            Else
                ts_Clear = gf_DeleteRecord(Session("cClientID"), "ClientID", "Client", Session("gs_DataProvider"), CType(Session("cnGlobal"), OleDbConnection))

                ' A logging failure is caught here on its own, so it cannot skip the success
                ' alert.
                Try
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Client", "Delete", Session("cClientID"))
                Catch ex As Exception

                End Try

                If ts_Clear = 0 Then
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Client_Edit), "Alert Message", "<script language=Javascript>alert('Data Deleted Successfully');</script>")
                End If
            End If

        Catch ex As Exception

        Finally
            tsCmd.Dispose()
            tsCmd = Nothing
            ts_Clear = 0
            tlRetCount = 0

            fp_CancelCP()
        End Try
    End Sub

    ''' <summary>
    ''' Resets commands after a delete. Clone is turned off and its href removed, New and Group
    ''' follow the rights, Cancel is turned off, and SetGridEditMode runs last.
    ''' </summary>
    Sub fp_CancelCP()

        Try
            cmdClone.Enabled = False
            lnkClone.Enabled = False
            lnkClone.Attributes.Remove("href")

            cmdNew.Enabled = Session("AllowAddNew_Client")
            lnkNew.Enabled = Session("AllowAddNew_Client")
            cmdCancel.Enabled = False
            lnkCancel.Enabled = False

            cmdGroup.Enabled = Session("AllowGroupToUse_Client")
            lnkGroup.Enabled = Session("AllowGroupToUse_Client")

            SetGridEditMode()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Cancel reuses fp_ClickNew to blank the form, then turns New back on according to the rights
    ''' and turns Contact and Cancel off. fs_ClieWhere is cleared as the Contact grid setting.
    ''' </summary>
    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdCancel.Click

        fp_ClickNew()
        cmdNew.Enabled = Session("AllowAddNew_Client")
        lnkNew.Enabled = Session("AllowAddNew_Client")
        cmdContact.Enabled = False
        LnkContact.Enabled = False
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

        'Need to Get the Contact Id Grid Back to Normal if the Control Coming From the Search Page
        Session("fs_ClieWhere") = ""

    End Sub

    ''' <summary>
    ''' Does the same as cmdCancel_Click but does not set Contact again, leaving it off as
    ''' fp_ClickNew set it.
    ''' </summary>
    Private Sub lnkCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkCancel.Click

        Call fp_ClickNew()
        cmdNew.Enabled = Session("AllowAddNew_Client")
        lnkNew.Enabled = Session("AllowAddNew_Client")
        Session("fs_ClieWhere") = ""
        cmdCancel.Enabled = False
        lnkCancel.Enabled = False

    End Sub

#End Region

End Class
End Namespace
