Option Strict Off
Imports System.IO
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Mail
Imports System.Net.Mail
Imports System.Net
Imports System.Data.OleDb

Partial Class WebiReports_frmGlobalEmail
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Export format chosen in Page_Load from the EmailType query value: "0" gives PDF, "1" gives
    ''' EXCEL and "2" gives WORD. Any other value, or no value, leaves it unset, and fp_SendMail
    ''' then takes its Word branch.
    ''' </summary>
    Dim f_EmailFormat As String
    ''' <summary>
    ''' The report to attach is read from the "RptInEmail" session entry on every request, postbacks
    ''' included. Page fields do not survive between requests, so this read is what makes the report
    ''' available to the Send handlers.
    ''' </summary>
    Dim f_ReportObj As CrystalDecisions.CrystalReports.Engine.ReportDocument

    ''' <summary>
    ''' On the first request this fills in the subject and the default message and wires up the
    ''' client-side buttons. On a postback it turns a pending upload into an attachment checkbox. In
    ''' both cases it then works out the attachment name and export format from the query string.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then

            txtSubject.Text = Request.QueryString("EasyName")

            ' Array.IndexOf compares the whole file name exactly and case-sensitively. For
            ' example, "statement(detail).rpt" in lower case does not match and gets the reports
            ' message instead.
            Dim strStatements() As String = {"Statement(by project).rpt", "Statement(by project) Complete.rpt", "Statement(by client).rpt", "Statement(by client) Complete.rpt", "Statement(detail).rpt"}

            ' A default message is looked up only when FullFileName is given. The settings key is
            ' the upper-cased user ID plus a suffix: user "abc" with a .rpc file reads
            ' "ABC_EMAIL_MESSAGE".
            If Request.QueryString("FullFileName") <> Nothing Then
                ' Only the text after the last backslash is tested. For example,
                ' "C:\Rpt\Sales.rpc" gives "Sales.rpc", which upper-cases to "SALES.RPC" and
                ' matches the .RPC case.
                If Request.QueryString("FullFileName").Substring(Request.QueryString("FullFileName").LastIndexOf("\") + 1).ToUpper.EndsWith(".RPC") Then
                    txtMessage.Text = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGE", "", False, "")
                ElseIf Array.IndexOf(strStatements, Request.QueryString("FullFileName").Substring(Request.QueryString("FullFileName").LastIndexOf("\") + 1)) >= 0 Then
                    txtMessage.Text = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGESTATEMENTS", "", False, "")
                Else
                    txtMessage.Text = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), UCase(Session("gs_UserID")) & "_EMAIL_MESSAGEREPORTS", "", False, "")
                End If

            End If

            ' A stored message is passed through CRTF2Text only when one was found, so an empty
            ' setting leaves the box empty.
            If txtMessage.Text <> "" Then
                txtMessage.Text = CRTF2Text(txtMessage.Text)
            End If

            ' CheckBeforeSend runs first, and the postback is cancelled when both To and CC are
            ' empty. fp_SendMail repeats the same test on the server.
            btnSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")
            lnkSend.Attributes.Add("onclick", "JavaScript:CheckBeforeSend();if (document.getElementById('txtTo').value=='' && document.getElementById('txtCC').value=='') return false")

            ' The window closes on the client. fp_CloseScreen runs on the server only if the click
            ' also posts back.
            lnkCancel.Attributes.Add("onclick", "javascript:window.close();")
            btnCancel.Attributes.Add("onclick", "javascript:window.close();")

            Dim mstrOnClickCode As String
            ' Opens the upload page in a pop-up, and "return false" stops this button from posting
            ' back. A later postback with a non-empty AttachmentTempName is what adds the file
            ' here.
            mstrOnClickCode = "JavaScript:var Nwnd= window.open('../FileAttach/UploadFile.aspx?ID=&Type=EMAIL'"
            mstrOnClickCode &= ",'FileUpload',"
            mstrOnClickCode &= "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=460, "
            mstrOnClickCode &= "Height = 220 '); Nwnd.focus();return false;"
            btnAttach.Attributes.Add("onclick", mstrOnClickCode)
            lnkAttach.Attributes.Add("onclick", mstrOnClickCode)

        Else
            ' fp_AddAttachments clears the hidden field after use, so the same upload is not added
            ' again on the next postback.
            If (Me.AttachmentTempName.Value <> "") Then
                fp_AddAttachments(Me.AttachmentTempName.Value)
            End If
        End If
        ' This runs on every request, postbacks included, because f_EmailFormat is not kept
        ' between requests. For example, EmailType=1 with FileName=Sales gives the attachment
        ' "Sales.xls" and the format EXCEL.
        If Not Request.QueryString("EmailType") Is Nothing Then
            Dim strEmailType As String = Request.QueryString("EmailType")
            Select Case strEmailType
                Case "0"
                    f_EmailFormat = "PDF"
                    txtAttachment.Text = Request.QueryString("FileName") + ".pdf"
                Case "1"
                    txtAttachment.Text = Request.QueryString("FileName") + ".xls"
                    f_EmailFormat = "EXCEL"
                Case "2"
                    txtAttachment.Text = Request.QueryString("FileName") + ".doc"
                    f_EmailFormat = "WORD"
            End Select
        End If
        f_ReportObj = CType(Session("RptInEmail"), CrystalDecisions.CrystalReports.Engine.ReportDocument)
    End Sub

    ''' <summary>
    ''' The image button and the link button both end up in fp_SendMail.
    ''' </summary>
    Protected Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnSend.Click
        fp_SendMail()
    End Sub

    ''' <summary>
    ''' The steps run in this order: require a recipient and an SMTP server setting, prepare the
    ''' export folder and export the report to disk, build the message with the report and any
    ''' checked uploads, then set the sender and the SmtpClient from global settings and send.
    ''' Finally it releases the attachments, deletes the export file and clears the session upload
    ''' list. Every failure is reported through an alert script rather than an exception.
    ''' </summary>
    Sub fp_SendMail()
        If txtTo.Text.Trim = "" And txtCC.Text.Trim = "" Then
            Exit Sub
        Else
            ' Declared with upper bound 4, so there are five slots. Only slots 0 to 3 are filled:
            ' To, CC, Subject and Body.
            Dim arrMailFields(4) As String
            arrMailFields(0) = txtTo.Text.Trim
            arrMailFields(1) = txtCC.Text.Trim
            arrMailFields(2) = txtSubject.Text.Trim
            arrMailFields(3) = txtMessage.Text
            Dim lstrTemp As String

            ' A blank server setting ends the method before anything is exported, with a warning.
            ' CheckAfterSend is not registered in that case.
            lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")
            If lstrTemp <> "" Then

                Dim DiskOpts As CrystalDecisions.Shared.DiskFileDestinationOptions
                DiskOpts = CrystalDecisions.Shared.ExportOptions.CreateDiskFileDestinationOptions()

                Dim exportOpts As CrystalDecisions.Shared.ExportOptions
                exportOpts = New CrystalDecisions.Shared.ExportOptions()
                Dim lstrExportFile As String = ""
                ' Exports go into a folder under the application's physical root, and it is
                ' created on first use.
                Dim lstrExportPath As String = Request.PhysicalApplicationPath & "ReportExports\"
                ' If the folder cannot be created, an error page is written and Response.End stops
                ' the request.
                Try
                    If Not (System.IO.Directory.Exists(lstrExportPath)) Then
                        System.IO.Directory.CreateDirectory(lstrExportPath)
                    End If
                Catch excep As Exception
                    Dim ls_Message As String
                    ls_Message = "Report export request was denied by your server.<BR>"
                    ls_Message = ls_Message & "It seems ReportExports folder is not given proper permissions on your web server.<BR>"
                    ls_Message = ls_Message & "Please contact Web Suite administrator and refer to installation guide section - ReportExports Folder Permission.<BR>"
                    Response.Write(GF_BuildHTMLErrMsg(ls_Message, "", ""))
                    Response.End()
                End Try
                ' Only the file name part of the attachment box is kept. For example,
                ' "x\Sales.pdf" becomes "Sales.pdf", so the export always lands in the export
                ' folder.
                Dim lstrFileName As String = System.IO.Path.GetFileName(txtAttachment.Text)

                Try
                    ' Removes an earlier export with the same name so Export writes a fresh file.
                    ' A failure to delete is ignored here.
                    If (System.IO.File.Exists(lstrExportPath & "\" & lstrFileName)) Then
                        System.IO.File.Delete(lstrExportPath & "\" & lstrFileName)
                    End If
                Catch ex As Exception
                End Try
                ' The three branches differ only in ExportFormatType, and all point DiskOpts at
                ' the same path. Anything other than PDF or EXCEL, including an unset format,
                ' exports as Word.
                Try
                    If f_EmailFormat = "PDF" Then
                        lstrExportFile = lstrExportPath & "\" & lstrFileName
                        Dim Options As CrystalDecisions.Shared.PdfFormatOptions = CrystalDecisions.Shared.ExportOptions.CreatePdfFormatOptions()
                        DiskOpts.DiskFileName = lstrExportFile
                        exportOpts.ExportDestinationOptions = DiskOpts
                        exportOpts.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                        exportOpts.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.PortableDocFormat
                    ElseIf f_EmailFormat = "EXCEL" Then
                        lstrExportFile = lstrExportPath & "\" & lstrFileName
                        Dim Options As CrystalDecisions.Shared.ExcelFormatOptions = CrystalDecisions.Shared.ExportOptions.CreateExcelFormatOptions()
                        DiskOpts.DiskFileName = lstrExportFile
                        exportOpts.ExportDestinationOptions = DiskOpts
                        exportOpts.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                        exportOpts.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.Excel
                    Else
                        lstrExportFile = lstrExportPath & "\" & lstrFileName
                        Dim Options As CrystalDecisions.Shared.PdfRtfWordFormatOptions = CrystalDecisions.Shared.ExportOptions.CreatePdfRtfWordFormatOptions()
                        DiskOpts.DiskFileName = lstrExportFile
                        exportOpts.ExportDestinationOptions = DiskOpts
                        exportOpts.ExportDestinationType = CrystalDecisions.[Shared].ExportDestinationType.DiskFile
                        exportOpts.ExportFormatType = CrystalDecisions.[Shared].ExportFormatType.WordForWindows
                    End If

                    ' If the export fails, the method alerts and leaves before any mail objects
                    ' exist. Nothing needs disposing at that point, and CheckAfterSend is skipped.
                    f_ReportObj.Export(exportOpts)
                Catch excep As Exception
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Info!", "<script language=Javascript> alert('Unable to export the report for the email attachment.'); </script>")
                    Exit Sub
                End Try
                '********** Sending E-Mail using .NET Framework ************
                Dim SmtpMail As New System.Net.Mail.SmtpClient
                Dim objMessage As New System.Net.Mail.MailMessage
                ' The Attachment is built from the exported file. It is disposed in Finally before
                ' Kill runs, so the file can be deleted.
                Dim files As New System.Net.Mail.Attachment(lstrExportFile)
                Try
                    ' To and CC are passed whole to Add, which accepts a comma-separated list of
                    ' addresses. A malformed address throws and ends in the outer Catch.
                    If arrMailFields(0) <> "" Then
                        objMessage.To.Add(arrMailFields(0))
                    End If
                    If arrMailFields(1) <> "" Then
                        objMessage.CC.Add(arrMailFields(1))
                    End If
                    If arrMailFields(2) <> "" Then
                        objMessage.Subject = arrMailFields(2)
                    End If
                    objMessage.Body = arrMailFields(3) ' an empty body too: Mono's SmtpClient fails on a message with attachments and no body
                    objMessage.Attachments.Add(files)


                    ' DynamicCheckBoxState holds checkbox IDs separated by "*". Each ID it lists
                    ' is unchecked, and every uploaded checkbox starts checked. For example,
                    ' "chk0*chk2" with three uploads leaves only chk1, so only that file is
                    ' attached.
                    If Not Session("DynamicControls") Is Nothing Then
                        If DynamicCheckBoxState.Value <> "" Then
                            Dim charSeparator() As Char = {"*"c}
                            Dim lstrCheckedArr() As String = DynamicCheckBoxState.Value.Split(charSeparator)

                            For lintIndex As Integer = 0 To lstrCheckedArr.Length - 1
                                For Each lobjCheckbox As CheckBox In Session("DynamicControls")
                                    If lobjCheckbox.ID = lstrCheckedArr(lintIndex) Then
                                        lobjCheckbox.Checked = False
                                    End If
                                Next
                            Next
                        End If
                        For Each lobjCheckbox As CheckBox In Session("DynamicControls")
                            If lobjCheckbox.Checked = True Then
                                ' The ToolTip holds the full server path that fp_AddAttachments
                                ' built for the uploaded file.
                                Dim files1 As New System.Net.Mail.Attachment(lobjCheckbox.ToolTip)
                                objMessage.Attachments.Add(files1)
                            End If
                        Next
                    End If

                    ' The fallback sender address is required even when the employee has an
                    ' address of their own. Exit Try still runs Finally, so cleanup happens and
                    ' CheckAfterSend is registered afterwards.
                    lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPOUTGOINGEMAILADD", "", False, "")

                    If lstrTemp.Trim = "" Then
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('Please specify an Outgoing Email Address in Mail Settings.'); </script>")
                        Exit Try
                    End If

                    Dim LSTRCMDLOGIN As String
                    Dim lstrEmpEmail As String
                    ' The user's own address from the Employee table overrides the fallback when
                    ' the query returns one. Apostrophes in the user ID are doubled before it is
                    ' placed in the query text.
                    LSTRCMDLOGIN = "SELECT EmpEmail FROM Employee WHERE EmployeeID ='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "';"
                    lstrEmpEmail = GF_ExecuteQueryScalar(LSTRCMDLOGIN, CType(Session("cnGlobal"), OleDbConnection))
                    Dim strSMTPServer As String
                    Dim intSMTPPort As String
                    If lstrEmpEmail <> "" Then
                        lstrTemp = lstrEmpEmail
                    End If

                    ' IsBodyHtml is True, so the body text is sent as HTML.
                    objMessage.From = New System.Net.Mail.MailAddress(lstrTemp)
                    objMessage.IsBodyHtml = True

                    ' The server setting is read again and must still be non-blank here. Otherwise
                    ' the send is abandoned through Exit Try, and cleanup still runs.
                    lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")
                    If lstrTemp.Trim <> "" Then
                        SmtpMail.Host = lstrTemp
                    Else
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('Please specify SMTP Address in Mail Settings.'); </script>")
                        Exit Try
                    End If

                    SmtpMail.UseDefaultCredentials = False
                    lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPOUTGOINGMAILSERVER", "", False, "")

                    If lstrTemp <> "" Then
                        SmtpMail.Host = lstrTemp
                        strSMTPServer = lstrTemp
                    End If
                    ' An empty port keeps the client's default. A non-numeric value makes CInt
                    ' throw, which ends in the outer Catch.
                    lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPPORTNO", "", False, "")

                    If lstrTemp <> "" Then
                        SmtpMail.Port = CInt(lstrTemp)
                        intSMTPPort = lstrTemp
                    End If

                    ' "1" sends over the network, and "2" writes to the folder named in
                    ' SMTPPICKUPDIRNAME. "3" or any other non-empty value uses the IIS pickup
                    ' folder. An empty setting keeps the client's default.
                    lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPDELIVERYMETHOD", "", False, "")
                    If lstrTemp <> "" Then
                        Select Case UCase(lstrTemp)
                            Case "1"
                                SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.Network
                            Case "2"
                                SmtpMail.PickupDirectoryLocation = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPPICKUPDIRNAME", "", False, "")
                                SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.SpecifiedPickupDirectory
                            Case "3"
                                SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                            Case Else
                                SmtpMail.DeliveryMethod = System.Net.Mail.SmtpDeliveryMethod.PickupDirectoryFromIis
                        End Select

                    End If

                    ' "1" sends without explicit credentials. "3" turns on default credentials
                    ' and, if a user name is stored, the later Credentials assignment takes their
                    ' place. Any other non-empty value always assigns the stored name and
                    ' password, even when blank. Passwords are stored encrypted and go through
                    ' DoDecrypt.
                    lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPAUTHTYPE", "", False, "")
                    If lstrTemp <> "" Then
                        Dim MyUserCred As New System.Net.NetworkCredential()
                        Select Case UCase(lstrTemp)
                            Case "1"
                                SmtpMail.UseDefaultCredentials = False
                            Case "3"

                                SmtpMail.UseDefaultCredentials = True
                                lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERNAME", "", False, "")
                                If lstrTemp <> "" Then
                                    MyUserCred.UserName = lstrTemp
                                End If
                                lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERPASSWORD", "", False, "")
                                If lstrTemp <> "" Then
                                    MyUserCred.Password = DoDecrypt(lstrTemp)
                                End If
                                If MyUserCred.UserName <> "" Then
                                    SmtpMail.Credentials = MyUserCred
                                End If
                            Case Else
                                SmtpMail.UseDefaultCredentials = False

                                lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERNAME", "", False, "")
                                If lstrTemp <> "" Then
                                    MyUserCred.UserName = lstrTemp
                                End If
                                lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSERPASSWORD", "", False, "")
                                If lstrTemp <> "" Then
                                    MyUserCred.Password = DoDecrypt(lstrTemp)
                                End If
                                SmtpMail.Credentials = MyUserCred
                        End Select
                    End If

                    lstrTemp = GF_GETSETTINGS(CType(Session("cnGlobal"), OleDbConnection), "SMTPUSESSL", "", False, "")
                    ' AndAlso keeps CBool away from an empty string. A value CBool cannot convert
                    ' throws into the outer Catch.
                    SmtpMail.EnableSsl = (lstrTemp.Trim <> "" AndAlso CBool(lstrTemp))

                    ' The inner Catch covers the send itself, and the outer one covers building
                    ' the message and settings. Both show the same alert, and neither stops
                    ' CheckAfterSend from being registered.
                    Try
                        SmtpMail.Send(objMessage)
                    Catch ex As Exception
                        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
                    End Try
                Catch excep As Exception
                    Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Info!", "<script language=Javascript> alert('Unable to send email, Please ensure your internet connection is up and credentials are correct'); </script>")
                Finally
                    ' Finally also runs after Exit Try. Disposing the attachments releases the
                    ' export file so Kill can remove it. An error in any step skips the steps
                    ' after it, so a failed Kill leaves the session upload list uncleared.
                    Try
                        files.Dispose()
                        objMessage.Dispose()
                        ' The client is disposed only when its type implements IDisposable.
                        Dim lobjSmtpDisp As IDisposable = TryCast(SmtpMail, IDisposable)
                        If Not lobjSmtpDisp Is Nothing Then
                            lobjSmtpDisp.Dispose()
                        End If
                        Kill(lstrExportFile)
                        Session("DynamicControls") = Nothing
                    Catch ex As Exception

                    End Try
                End Try
                '********** Sending E-Mail using .NET Framework ************

            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Warning!", "<script language=Javascript> alert('Invalid or Incomplete Mail settings specified in Global Settings Screen.'); </script>")

                Exit Sub
            End If

        End If
        ' This is reached after a send attempt, including handled failures in the send block. It
        ' is not reached after the early exits for no recipient, no server setting or a failed
        ' export.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(WebiReports_frmGlobalEmail), "Info!", "<script language=Javascript> CheckAfterSend(window);</script>")
    End Sub
    Protected Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btnCancel.Click
        fp_CloseScreen()
    End Sub
    ''' <summary>
    ''' Dropping the session list means uploaded files are not offered again the next time the page
    ''' is opened in this session.
    ''' </summary>
    Sub fp_CloseScreen()
        Session("DynamicControls") = Nothing
    End Sub
    Protected Sub lnkCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkCancel.Click
        fp_CloseScreen()
    End Sub
    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        fp_SendMail()
    End Sub

    ''' <summary>
    ''' Builds a pre-checked checkbox for an uploaded file, redraws earlier uploads into the panel
    ''' and adds the new one after them. It stores the list in session, then moves the message box
    ''' down by the panel's height.
    ''' </summary>
    Private Sub fp_AddAttachments(ByVal pFilePath As String)
        Dim FileCheck As CheckBox = New CheckBox()
        ' The name is taken after the last "%2F". For example, "up%2Fplan.pdf" gives "plan.pdf".
        FileCheck.Text = Path.GetFileName(pFilePath.Substring(pFilePath.LastIndexOf("%2F") + 3))
        ' The upload page saves the file in the linked-files folder: only its name is taken from the form.
        pFilePath = CStr(Session("LinkedFilePath")).TrimEnd("\"c) & "\" & FileCheck.Text
        FileCheck.ToolTip = pFilePath
        FileCheck.Checked = True
        FileCheck.BackColor = System.Drawing.Color.AliceBlue

        If Not Session("DynamicControls") Is Nothing Then
            ' The ID comes from the current list length. With two uploads stored, the new checkbox
            ' is "chk2", and IDs stay distinct because the list only grows.
            FileCheck.ID = "chk" & CType(Session("DynamicControls"), System.Collections.ArrayList).Count
        Else
            FileCheck.ID = "chk" & "0"
        End If
        ' Earlier checkboxes are added back before the new one, so the panel lists uploads in the
        ' order they were made.
        fp_RecreateDynamicControls()
        FileCheck.Attributes.Add("onclick", "JavaScript:StoreState('" & FileCheck.ID & "');")
        pnlUserAttachments.Controls.Add(FileCheck)

        Dim lobjItems As New System.Collections.ArrayList
        If Not Session("DynamicControls") Is Nothing Then
            lobjItems = CType(Session("DynamicControls"), System.Collections.ArrayList)
            lobjItems.Add(FileCheck)
        Else
            lobjItems.Add(FileCheck)
        End If
        Session("DynamicControls") = lobjItems
        AttachmentTempName.Value = ""
        ' The sizes are strings such as "40px", and the digits before the last "p" are parsed. For
        ' example, a panel of 40px with the message at top 100px and height 200px gives top 140px
        ' and height 160px. A missing "top" style or a value without "p" would throw.
        Dim lintHeightAdded As Integer = CInt(pnlUserAttachments.Height.ToString.Substring(0, pnlUserAttachments.Height.ToString.LastIndexOf("p")))
        Dim lintmessagetop As Integer = CInt(txtMessage.Style.Item("top").ToString.Substring(0, txtMessage.Style.Item("top").ToString.LastIndexOf("p")))
        txtMessage.Style.Item("top") = (lintmessagetop + lintHeightAdded) & "px"
        txtMessage.Height = CInt(txtMessage.Height.ToString.Substring(0, txtMessage.Height.ToString.LastIndexOf("p"))) - lintHeightAdded
    End Sub

    ''' <summary>
    ''' List items are ArrayList objects, so Attributes and ID are late-bound under Option Strict
    ''' Off, and each item must be a CheckBox. The null check comes after CType, which simply yields
    ''' Nothing when nothing is stored in session.
    ''' </summary>
    Private Sub fp_RecreateDynamicControls()
        Dim lobjItems As New System.Collections.ArrayList
        lobjItems = CType(Session("DynamicControls"), System.Collections.ArrayList)

        If Not Session("DynamicControls") Is Nothing Then
            For Each objItem As Object In lobjItems
                objItem.Attributes.Add("onclick", "JavaScript:StoreState('" & objItem.ID & "');")
                pnlUserAttachments.Controls.Add(objItem)
            Next
        End If
    End Sub
End Class
