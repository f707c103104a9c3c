' Handles the global settings page's save, close, auto-approve and SMTP test actions, fills its
' leave-type lists, and relabels its controls from session labels. Database steps use the OleDb
' connection kept in session, with SQL built as text and run through the shared gf_ helpers. The
' two auto-approve handlers set a project-wide flag and post pending entries only when the current
' UTC time is past the session closing date. The SMTP test reads the current user's address,
' builds a message and passes it to fp_SendEmail. That function reads each mail setting in turn,
' configures an SmtpClient and sends, turning any failure into a status text shown in the browser.
#Region "Imports"
Imports System
Imports System.Web.Mail
Imports System.Data
Imports System.Data.OleDb
Imports RenneLin.ControlHoursChecker
Imports System.Net.Mail
#End Region

Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Saving is handed entirely to fp_SaveSettings; this handler adds no checks of its own.
    ''' </summary>
    Protected Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_SaveSettings()
    End Sub

    ''' <summary>
    ''' Binds all four leave-type lists to the same active activities, ordered by ActivityID. Any
    ''' failure leaves the lists empty and shows an alert.
    ''' </summary>
    Sub fp_populateActivity()
        Try
            Dim sSql As String

            ' The SQL provider gets T-SQL syntax: + concatenation with coalesce, because + with a
            ' NULL description would make the whole text NULL. Any other provider gets
            ' Access-style & concatenation, which treats NULL as empty. For example, ActivityID
            ' 'VAC' with no description gives 'VAC |. '.
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "SELECT ActivityID, ActivityID + ' |. ' + coalesce(ActivityDescription,'') " & " as ID"
            Else
                sSql = "SELECT ActivityID, ActivityID & "" |. "" & ActivityDescription " & " as ID"
            End If
            sSql = sSql & " FROM Activity WHERE IsInActive = 0 ORDER BY ActivityID; "

            ' One table feeds all four lists. DataBind copies the rows into each list's own items,
            ' so the lists hold separate items afterward.
            Dim rsTemp As DataTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSql, 1, FetchOrientation.FetchNext, CType(Session("MaximumRecords"), Integer), True)

            ddVacationTime.DataValueField = "ActivityID"
            ddVacationTime.DataTextField = "ID"
            ddSickTime.DataValueField = "ActivityID"
            ddSickTime.DataTextField = "ID"
            ddHolidayTime.DataValueField = "ActivityID"
            ddHolidayTime.DataTextField = "ID"
            ddCompTime.DataValueField = "ActivityID"
            ddCompTime.DataTextField = "ID"

            ddVacationTime.DataSource = rsTemp
            ddVacationTime.DataBind()
            ddSickTime.DataSource = rsTemp
            ddSickTime.DataBind()
            ddHolidayTime.DataSource = rsTemp
            ddHolidayTime.DataBind()
            ddCompTime.DataSource = rsTemp
            ddCompTime.DataBind()
        Catch ex As Exception
            Alert.Show("Activity codes could not be loaded.")
        Finally

        End Try
    End Sub

    Protected Sub cmdApplyAutoApproveTE_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyAutoApproveTE.Click
        Dim iAutoApprove As Short
        ' -1 and 0 are the numeric True and False written to the flag column.
        If chkTEAuto.Checked = True Then
            iAutoApprove = -1
        Else
            iAutoApprove = 0
        End If
        ' Both updates run only after the session closing date. Comparing UTC now against it
        ' treats the closing date as a UTC instant.
        If TimeZone.CurrentTimeZone.ToUniversalTime(Now) > Session("gs_ClosingDate") Then
            ' There is no WHERE clause, so every project row gets the same flag.
            Dim strQuery As String = ("UPDATE PROJECT SET AutoApproveTE = " & iAutoApprove & ";")
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strQuery)

            ' Every time entry still unposted (NULL or 0) is marked posted with -1, whatever the
            ' checkbox state.
            strQuery = "UPDATE TimeEntry SET TEPosted = -1 WHERE (TEPosted IS NULL) OR (TEPosted = 0);"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strQuery)
            ' Both branches register under the same type and key, and only one branch runs per
            ' click, so one alert shows.
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>alert('Update was successful!') </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('time Entries with date prior to the closing date cannot be updated.'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Mirrors the time-entry handler for expense logs: the same closing-date gate, a project-wide
    ''' AutoApproveEL flag, then posting every unposted expense log.
    ''' </summary>
    Protected Sub cmdApplyAutoApproveEL_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdApplyAutoApproveEL.Click
        Dim iAutoApprove As Short
        If chkAppExpLog.Checked = True Then
            iAutoApprove = -1
        Else
            iAutoApprove = 0
        End If
        If TimeZone.CurrentTimeZone.ToUniversalTime(Now) > Session("gs_ClosingDate") Then
            Dim strQuery As String = ("UPDATE PROJECT SET AutoApproveEL = " & iAutoApprove & ";")
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strQuery)

            strQuery = "UPDATE ExpenseLog SET ELPosted = -1 WHERE (ELPosted IS NULL) OR(ELPosted = 0);"
            gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), strQuery)
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>alert('Update was successful!') </script>")
        Else
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> alert('time Entries with date prior to the closing date cannot be updated.'); </script>")
        End If
    End Sub

    ''' <summary>
    ''' Both close controls only emit a call to the client-side LogoutNavigator with false; nothing
    ''' on the server is cleared here.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript>  LogoutNavigator(false); </script>")
    End Sub

    ''' <summary>
    ''' A missing session entry concatenates as empty. For example, an unset TECustomLabel gives
    ''' 'Approve  Automatically' with a double space.
    ''' </summary>
    Private Sub fp_CustomLabel()
        chkTEAuto.Text = "Approve " & Session("TECustomLabel") & " Automatically"
        ichkAllowNegTE.Text = "Allow negative " & Session("TECustomLabel")
        chkAppExpLog.Text = "Approve " & Session("ELCustomLabel") & " Entries Automatically"
        chkShowMemoOnInvoice.Text = "Show Time and " & Session("ELCustomLabel") & " Memos on Invoice"
        chkShowMemoOnJournal.Text = "Add Time and " & Session("ELCustomLabel") & " Memos to Journals"
        chkTnEentryEval.Text = "Skip Time and " & Session("ELCustomLabel") & " entry Evaluation"
        Label3.Text = Session("gs_Employee_CusLabels_0") & " Standard Hours Per Week:"
        Label4.Text = Session("gs_Employee_CusLabels_0") & " Standard Hours Per Day:"
        lblLstVB.Text = "Last " & Session("VNDRCustonLabel") & " Bill No:"
        Label42.Text = Session("TECustomLabel") & ":"
        Label41.Text = Session("ELCustomLabel") & ":"
        chkMrkProCompWenBilled.Text = "Mark " & Session("gs_Project_CusLabels_0") & " Completed When Billed 100%"
        chkShowProjMemoOnInv.Text = "Show " & Session("gs_Project_CusLabels_0") & " Memo on Invoices in Memo 2"

        lblTimeEntry.Text = Session("TECustomLabel") & ":"
        lblTEDateBefore.Text = Session("TECustomLabel") & " should not be saved if date entered falls before"
        lblTEDateAfter.Text = Session("TECustomLabel") & " should not be saved if date entered falls after"

        lblELDateBefore.Text = Session("ELCustomLabel") & " entry should not be saved if date entered falls before"
        lblELDateAfter.Text = Session("ELCustomLabel") & " entry should not be saved if date entered falls after"

        lblExpenseEntry.Text = Session("ELCustomLabel") & " Entry:"
        lblActivity.Text = "Customizable " & Session("Activity_CustomLabel") & " Codes:"

    End Sub

    ''' <summary>
    ''' A Nothing argument throws a NullReferenceException because ToUpper is called on it directly.
    ''' </summary>
    Public Shared Function ConvertToUpperCase(ByVal str As String) As String
        Return str.ToUpper()
    End Function
    ''' <summary>
    ''' Returns a status text that may contain &lt;br&gt; for display. An empty pToAddress makes it
    ''' return Nothing; an exception outside the inner Try blocks returns the failure text.
    ''' </summary>
    Friend Function fp_SendEmail(ByVal pToAddress As String, ByVal pCCAddress As String, ByVal pFromAddress As String, ByVal pSubject As String, ByVal pMessage As String, ByVal conn As OleDbConnection) As String
        Dim objMail As New System.Net.Mail.SmtpClient
        Dim objMailMessage As New System.Net.Mail.MailMessage
        ' The user ID keys the per-user server lookup below.
        Dim strSenderName As String = Session("gs_UserID")
        Dim strResult As String = ""
        Dim sMailHost, sPortNo, sCredential As String

        Try
            If pToAddress = "" Then Exit Try
            Dim sSettingName As String = "SMTPOUTGOINGMAILSERVER"
            ' This lookup passes the upper-cased user ID, while most other setting reads pass an
            ' empty string for that argument.
            Dim strSMTPServer As String = gf_GetSettings(conn, sSettingName, "", False, UCase(strSenderName))
            If (strSMTPServer.Trim <> "") Then
                objMail.Host = strSMTPServer
            Else
                ' Execution continues after this. The text survives into the generic send failure,
                ' e.g. 'Test Connection Failed <br>Please specify SMTP Server Address.<br>Change
                ' the settings and try again.', unless a later step or a matched error message
                ' replaces it.
                strResult = "Please specify SMTP Server Address."
            End If

            objMail.UseDefaultCredentials = False
            sSettingName = "SMTPUSEAUTHENTICATION"
            Dim strSMTPUseAuth As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
            If (strSMTPUseAuth.Trim = "") Or (strSMTPUseAuth.Trim = "0") Then
                strSMTPUseAuth = True
            End If
            ' After the step above this text is never empty. Text that CBool cannot convert
            ' throws, and the outer Catch then returns the failure text.
            If strSMTPUseAuth <> "" Then
                If (CBool(strSMTPUseAuth) = True) Then
                    sSettingName = "SMTPOUTGOINGMAILSERVER"
                    ' Re-reads the same server setting. The host is assigned again only when
                    ' non-empty, so an empty value keeps any host set earlier.
                    strSMTPServer = gf_GetSettings(conn, sSettingName, "", False, UCase(strSenderName))
                    If (strSMTPServer <> "") Then
                        objMail.Host = strSMTPServer
                        sMailHost = strSMTPServer
                    End If
                    'Port number
                    sSettingName = "SMTPPORTNO"
                    Dim strPortNo As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                    If (strPortNo <> "") Then
                        ' CInt throws on non-numeric text such as 'abc', which lands in the outer
                        ' Catch.
                        objMail.Port = CInt(strPortNo)
                        sPortNo = strPortNo
                    Else
                        ' This replaces any earlier server-address text, and the client keeps its
                        ' default port.
                        strResult = "Please specify SMTP Server Port Number."
                    End If
                    sSettingName = "SMTPDELIVERYMETHOD"
                    Dim strDeliveryMethod As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                    If (strDeliveryMethod <> "") Then
                        ' Codes 1 to 3 map to network delivery, a named pickup folder and the IIS
                        ' pickup folder. Any other non-empty code also uses the IIS pickup folder,
                        ' and an empty code leaves the client's default method.
                        Select Case UCase(strDeliveryMethod)
                            Case "1"
                                objMail.DeliveryMethod = SmtpDeliveryMethod.Network
                            Case "2"
                                objMail.PickupDirectoryLocation = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "SMTPPICKUPDIRNAME", "", False, "")
                                objMail.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                            Case "3"
                                objMail.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                            Case Else
                                objMail.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select

                    End If

                    sSettingName = "SMTPAUTHTYPE"
                    Dim strSMTPAuthType As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                    If (strSMTPAuthType <> "") Then
                        ' The credential object starts with an empty user name and password, so a
                        ' missing stored value simply stays empty.
                        Dim objCredentials As New System.Net.NetworkCredential
                        ' 1 sends without credentials and 3 uses the stored user name and password, or
                        ' the process's default credentials when no user name is stored. Any other code
                        ' uses the stored user name and password.
                        Select Case UCase(strSMTPAuthType)
                            Case "1"
                                objMail.UseDefaultCredentials = False
                            Case "3"
                                objMail.UseDefaultCredentials = True
                                sSettingName = "SMTPUSERNAME"
                                sCredential = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                                If (sCredential <> "") Then
                                    objCredentials.UserName = sCredential
                                End If
                                sSettingName = "SMTPUSERPASSWORD"
                                sCredential = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                                If (sCredential <> "") Then
                                    objCredentials.Password = DoDecrypt(sCredential)
                                End If
                                If objCredentials.UserName <> "" Then
                                    objMail.Credentials = objCredentials
                                End If
                            ' Unlike code 3, this branch assigns the credentials even when the
                            ' stored user name is empty.
                            Case Else
                                objMail.UseDefaultCredentials = False
                                sSettingName = "SMTPUSERNAME"
                                sCredential = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                                If (sCredential <> "") Then
                                    objCredentials.UserName = sCredential
                                End If
                                sSettingName = "SMTPUSERPASSWORD"
                                sCredential = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                                If (sCredential <> "") Then
                                    objCredentials.Password = DoDecrypt(sCredential)
                                End If
                                objMail.Credentials = objCredentials
                        End Select
                    End If
                End If
            End If
            ' The SSL read has its own Try. A value CBool rejects, such as 'yes', returns the
            ' connection-check text rather than the generic outer one.
            Try
                'Enable SSL
                sSettingName = "SMTPUSESSL"
                Dim strSSL As String = gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), sSettingName, "", False, "")
                If strSSL <> "" Then
                    objMail.EnableSsl = CBool(strSSL)
                End If
            Catch objEx As Exception
                strResult = "Test Connection Failed <br>"
                strResult = strResult + "Check SMTP Settings and Internet Connection."
                Return strResult
            End Try

            ' An address the mail classes cannot parse throws here and reaches the outer Catch.
            objMailMessage.To.Add(pToAddress)
            If pCCAddress <> "" Then
                objMailMessage.CC.Add(pCCAddress)
            End If


            ' The caller guarantees a non-empty sender; an empty string here would throw and reach
            ' the outer Catch.
            objMailMessage.From = New System.Net.Mail.MailAddress(pFromAddress)
            objMailMessage.Subject = pSubject
            objMailMessage.IsBodyHtml = False
            objMailMessage.Body = pMessage
            'Send the Mail
            Try
                ' Success replaces any warning text gathered above, so a missing port is not
                ' reported once the send works.
                objMail.Send(objMailMessage)
                strResult = " Testing successful, Settings OK"
                Return strResult
            Catch ex As Exception
                ' Matching relies on exact exception text. A server or runtime that words the
                ' message differently falls to the generic branch.
                If ex.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then
                    strResult = "Test Connection Failed <br>"
                    strResult = strResult + "Check the Credentials in SMTP Settings."
                ElseIf ex.Message = "The SMTP host was not specified." Then
                    strResult = "Test Connection Failed <br>"
                    strResult = strResult + "Please specify SMTP Server Address."
                Else
                    ' Earlier warning text is kept here. With no port configured, the result reads
                    ' 'Test Connection Failed <br>Please specify SMTP Server Port
                    ' Number.<br>Change the settings and try again.'
                    strResult = "Test Connection Failed <br>" & strResult
                    strResult = strResult + "<br>Change the settings and try again."
                End If
                Return strResult
            End Try
        Catch ex As Exception
            ' Failures in setting reads, CInt, CBool, address parsing or client setup all end here
            ' with one generic text.
            strResult = "Test Connection Failed <br>"
            strResult = strResult + "Check SMTP Settings and try again."
            Return strResult
        End Try
    End Function

    Protected Sub cmdTestSMTP_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdTestSMTP.Click
        Dim strFromEmail As String = txtOutGoingEmailAdd.Text.Trim
        ' The current user's employee address is the recipient. Single quotes in the ID are
        ' doubled so it fits the SQL literal.
        Dim strToEmail As String = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';", CType(Session("cnGlobal"), OleDbConnection))
        ' VB compares Nothing as equal to an empty string, so a missing employee row also sends
        ' the message back to the sender.
        If strToEmail = "" Then strToEmail = strFromEmail
        If strFromEmail = "" Then
            Alert.Show("Please specify Outgoing Email Address.")
        Else
            Dim sMessage As String = ""
            sMessage = "Congratulations! It works!" & Environment.NewLine & Environment.NewLine
            sMessage = sMessage & "This is an e-mail sent automatically by Web Suite while testing the settings for your account." & Environment.NewLine & Environment.NewLine
            sMessage = sMessage & "Check our Promise Package [http://www.vendor.example/Services.asp?pageId=Promise] to ensure you are up and running with Web Suite as quickly as possible."

            Dim strReturnvalue As String = ""

            ' The To address is never empty here, so fp_SendEmail returns one of its status texts
            ' rather than Nothing.
            strReturnvalue = fp_SendEmail(strToEmail, "", strFromEmail, "Web Suite Test Message", sMessage, CType(Session("cnGlobal"), OleDbConnection))

            ' The status text, including its <br> tags, goes inside a single-quoted script string
            ' for gf_DisplayUpdateAddMessage to show.
            Page.ClientScript.RegisterClientScriptBlock(GetType(GlobalSettings), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('" + strReturnvalue + "'); </script>")
        End If
    End Sub
End Class
