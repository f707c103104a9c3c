' Helpers for an ASP.NET session: attachment counts, SMTP mail, document numbering, GridView cell
' lookup, unread-message alerts, permission bits, client identification and date dropdowns. Almost
' every member reads shared state from HttpContext.Current.Session, chiefly the OleDbConnection in
' "cnGlobal", the provider name in "gs_DataProvider" and the user in "gs_UserID". Every member
' that uses the session must run inside a request whose session already holds those values. Data
' goes to and from the database through gf_ExecuteQueryScalar, gf_GetSettings and
' gf_WriteSettings. The GridView helpers chain upward: gp_GetBoundField and gp_GetCellText both
' resolve a column through gp_GetCellIndex.
Imports System.Net.Mail
Imports System.Net
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI

Namespace RenneLin
Partial Public Module ControlHoursChecker

#Region "Public Enums for Module OUT 4 & 13"
    ''' <summary>
    ''' Members take their values implicitly in order from None = 0. gf_GetLinkFilesCount compares
    ''' those numbers with LinkedFiles.EntryType, so inserting or reordering members would change
    ''' which stored rows match.
    ''' </summary>
    Public Enum FileAttachmentEntryType
        None        '0
        ExpenseLog  '1
        TimeEntry   '2
        Project     '3
        Client      '4
        Vendor      '5
        Employee    '6
        VendorBill  '7
        Purchase_Order  '8
        Invoice         '9
        Payment         '10
        ServiceFeeSchedule '11
        ExpenseFeeSchedule '12
        Budget          '13
        Estimate        ' 14
        ClientContact  '15 ' Client Contact
        Messaging  '16 ' Messaging
        ProjectJournal   '17 ' ProjectJournal
        PTO  '18 ' PTO
        Activity '19 'Activity
        Expense '20 'Expense
    End Enum
#End Region

    ''' <summary>
    ''' Counts LinkedFiles rows for one record and entry type and returns a sentence for display,
    ''' with the raw number handed back through pCount. A blank record ID gives the "No file"
    ''' sentence and leaves pCount at its passed value. An unparsable GUID on Jet, or any exception,
    ''' gives "". Example: a scalar of "3" sets pCount to 3 and returns " [ 3 ] file(s) attached to
    ''' this record."
    ''' </summary>
    Public Function gf_GetLinkFilesCount(ByVal pEntryType As Short, ByVal pLinkRecordID As String, Optional ByRef pCount As Integer = 0) As String
        Dim strResult As String = String.Empty
        Dim strSQL As String = ""
        Try
            If pLinkRecordID.Trim() <> "" Then
                Select Case pEntryType
                    ' These entry types link by GUID. Jet needs a {guid {...}} literal, while
                    ' other providers compare braced text.
                    Case FileAttachmentEntryType.ExpenseLog, FileAttachmentEntryType.TimeEntry, FileAttachmentEntryType.VendorBill, FileAttachmentEntryType.Purchase_Order, FileAttachmentEntryType.Invoice, FileAttachmentEntryType.Payment, FileAttachmentEntryType.Messaging, FileAttachmentEntryType.ProjectJournal, FileAttachmentEntryType.PTO
                        If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                            Dim guidLinkRecordID As Guid
                            ' Parsing first means only well-formed GUID text reaches the SQL.
                            ' ToString("D") writes hyphenated digits without braces, since the
                            ' literal supplies its own.
                            If Not Guid.TryParse(pLinkRecordID.Trim(), guidLinkRecordID) Then
                                Return ""
                            End If
                            strSQL = "SELECT COUNT(*) FROM LinkedFiles WHERE EntryType=" & pEntryType & " AND LinkedRecordID={guid {" & guidLinkRecordID.ToString("D") & "}}"
                        Else
                            ' The braces are added here, so callers pass the bare ID; an ID that
                            ' already has braces would end up double-braced.
                            strSQL = "SELECT COUNT(*) FROM LinkedFiles WHERE EntryType=" & pEntryType & " AND LinkedRecordID='{" & pLinkRecordID.Trim().Replace("'", "''") & "}'"
                        End If
                    Case Else
                        ' The remaining entry types, such as Project, Client and Vendor, match the
                        ' ID as plain quoted text with no braces.
                        strSQL = "SELECT COUNT(*) FROM LinkedFiles WHERE EntryType=" & pEntryType & " AND LinkedRecordID='" & pLinkRecordID.Trim().Replace("'", "''") & "'"
                End Select
                Dim strCount As String = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                ' An empty scalar counts as zero. Text that CInt can't read throws, and the Catch
                ' then returns "".
                If String.IsNullOrEmpty(strCount) Then
                    strCount = "0"
                End If
                pCount = CInt(strCount)
                If pCount > 0 Then
                    strResult = " [ " & strCount & " ] file(s) attached to this record."
                Else
                    strResult = "No file attached to this record."
                End If
            ElseIf pLinkRecordID.Trim() = "" Then
                strResult = "No file attached to this record."
            End If
            Return strResult
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Sends one HTML email through an SmtpClient configured from global settings and returns a
    ''' status text for display, which may contain &lt;br&gt; tags. A missing host or port only
    ''' records a warning in strMessage and does not stop the send. The send's own exception then
    ''' decides the final message.
    ''' </summary>
    Public Function gf_SendEmail(ByVal pToAddress As String, ByVal pCCAddress As String, ByVal pFromAddress As String, ByVal pSubject As String, ByVal pMessage As String) As String
        Dim smtp As New SmtpClient()
        Dim mail As New MailMessage()
        Dim cnGlobal As OleDbConnection = CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection)
        Dim strValue As String = ""
        Dim strHost As String = ""
        Dim strPort As String = ""
        Dim strMessage As String = ""
        Try
            ' In VB string comparison Nothing equals "", so a Nothing address also returns here
            ' before any setting is read.
            If pToAddress = "" Or pFromAddress = "" Then
                Return "Please specify email address"
            End If

            strValue = gf_GetSettings(cnGlobal, "SMTPOUTGOINGMAILSERVER", "", False, "")
            If strValue.Trim() <> "" Then
                smtp.Host = strValue
            Else
                strMessage = "Please specify SMTP Server Address."
            End If
            ' Set before the authentication block so it holds unless SMTPAUTHTYPE "3" changes it.
            smtp.UseDefaultCredentials = False

            strValue = gf_GetSettings(cnGlobal, "SMTPUSEAUTHENTICATION", "", False, "")
            ' A blank or "0" setting is rewritten to "True", so the port, delivery and
            ' authentication block runs in both cases. Only a non-empty value that CBool reads as
            ' False, such as "False", skips it, leaving SmtpClient's default port and delivery
            ' method.
            If strValue.Trim() = "" Or strValue.Trim() = "0" Then
                strValue = CStr(True)
            End If
            If strValue <> "" AndAlso CBool(strValue) Then
                strValue = gf_GetSettings(cnGlobal, "SMTPPORTNO", "", False, "")
                If strValue <> "" Then
                    ' Non-numeric port text makes CInt throw. The outer Catch swallows it, and the
                    ' function returns whatever strMessage held at that point, possibly "".
                    smtp.Port = CInt(strValue)
                    strPort = strValue
                Else
                    strMessage = "Please specify SMTP Server Port Number."
                End If

                strValue = gf_GetSettings(cnGlobal, "SMTPDELIVERYMETHOD", "", False, "")
                If strValue <> "" Then
                    ' "1" selects network delivery and "2" a pickup folder read from
                    ' SMTPPICKUPDIRNAME. "3" and any other value select the IIS pickup folder. A
                    ' blank setting keeps SmtpClient's default.
                    Select Case UCase(strValue)
                        Case "1"
                            smtp.DeliveryMethod = SmtpDeliveryMethod.Network
                        Case "2"
                            smtp.PickupDirectoryLocation = gf_GetSettings(cnGlobal, "SMTPPICKUPDIRNAME", "", False, "")
                            smtp.DeliveryMethod = SmtpDeliveryMethod.SpecifiedPickupDirectory
                        Case "3"
                            smtp.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                        Case Else
                            smtp.DeliveryMethod = SmtpDeliveryMethod.PickupDirectoryFromIis
                    End Select
                End If

                strValue = gf_GetSettings(cnGlobal, "SMTPAUTHTYPE", "", False, "")
                If strValue <> "" Then
                    ' The credential starts empty and is filled only from non-empty settings. The
                    ' stored password passes through DoDecrypt before use.
                    Dim credential As New NetworkCredential()
                    Select Case UCase(strValue)
                        Case "1"
                            smtp.UseDefaultCredentials = False
                        ' Type "3" turns on default credentials and then assigns the stored
                        ' credential in their place, but only when a user name is stored.
                        Case "3"
                            smtp.UseDefaultCredentials = True
                            strValue = gf_GetSettings(cnGlobal, "SMTPUSERNAME", "", False, "")
                            If strValue <> "" Then
                                credential.UserName = strValue
                            End If
                            strValue = gf_GetSettings(cnGlobal, "SMTPUSERPASSWORD", "", False, "")
                            If strValue <> "" Then
                                credential.Password = DoDecrypt(strValue)
                            End If
                            If credential.UserName <> "" Then
                                smtp.Credentials = credential
                            End If
                        ' Any other type, "2" included, always assigns the credential, even when
                        ' the user name and password are both empty.
                        Case Else
                            smtp.UseDefaultCredentials = False
                            strValue = gf_GetSettings(cnGlobal, "SMTPUSERNAME", "", False, "")
                            If strValue <> "" Then
                                credential.UserName = strValue
                            End If
                            strValue = gf_GetSettings(cnGlobal, "SMTPUSERPASSWORD", "", False, "")
                            If strValue <> "" Then
                                credential.Password = DoDecrypt(strValue)
                            End If
                            smtp.Credentials = credential
                    End Select
                End If
            End If

            ' If reading or converting SMTPUSESSL fails, for example with text CBool can't read
            ' such as "yes", the call ends here with the generic failure text.
            Try
                strValue = gf_GetSettings(cnGlobal, "SMTPUSESSL", "", False, "")
                If strValue <> "" Then
                    smtp.EnableSsl = CBool(strValue)
                End If
            Catch exSsl As Exception
                strMessage = "Mail Sent Failed <br>"
                strMessage &= "Check SMTP Settings and Internet Connection."
                Return strMessage
            End Try

            ' MailAddressCollection.Add accepts a comma-separated list, so both address parameters
            ' may hold several addresses. Malformed text throws, and the outer Catch returns the
            ' current strMessage.
            mail.To.Add(pToAddress)
            If pCCAddress <> "" Then
                mail.CC.Add(pCCAddress)
            End If
            mail.From = New MailAddress(pFromAddress)
            mail.Subject = pSubject
            ' The body is sent as HTML, so plain text containing < or & must be encoded by the
            ' caller.
            mail.IsBodyHtml = True
            mail.Body = pMessage

            Try
                smtp.Send(mail)
                strMessage = "Mail Sent Successfully."
                Return strMessage
            Catch exSend As Exception
                ' Two exception texts are matched exactly. Any other wording, including a
                ' localized message, falls through to the generic branch.
                If exSend.Message = "Syntax error, command unrecognized. The server response was: Syntax error, command unrecognised." Then
                    strMessage = "Mail Sent Failed <br>"
                    strMessage &= "Check the Credentials in SMTP Settings."
                ElseIf exSend.Message = "The SMTP host was not specified." Then
                    strMessage = "Mail Sent Failed <br>"
                    strMessage &= "Please specify SMTP Server Address."
                Else
                    ' The generic branch appends any earlier warning after the failure heading.
                    ' Example: with no port set this gives "Mail Sent Failed <br>Please specify
                    ' SMTP Server Port Number.<br>Change the settings under Global Settings."
                    strMessage = "Mail Sent Failed <br>" & strMessage
                    strMessage &= "<br>Change the settings under Global Settings."
                End If
                Return strMessage
            End Try
        Catch ex As Exception
        End Try
        ' Reached only after the outer Catch swallowed an error; the result is the warning
        ' strMessage held then, or "".
        Return strMessage
    End Function

    ''' <summary>
    ''' Produces the next number for a numbering template. For "DRAFT" it ignores passedValue and
    ''' counts upward from the stored GENERAL_LASTDRAFTINVNUM. Otherwise it steps the digits inside
    ''' the first {...} pair of passedValue and returns the template with the braces kept. Because
    ''' of On Error Resume Next, a failing statement is skipped and execution continues with the
    ''' next one, so errors never reach the caller.
    ''' </summary>
    Public Function gf_AutoIncrement(ByVal passedValue As String, ByVal ParamName As String, ByVal ReducebyOne As Boolean, ByVal moduleName As String) As String
        On Error Resume Next
        If moduleName = "DRAFT" Then
            Dim strNextNum As String = "1000"
            strNextNum = gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_LASTDRAFTINVNUM", "1000", False, "")
            If strNextNum = "" Then
                strNextNum = "1000"
            End If
            ' Example: a stored "1000" gives 1001. If "<1001>" already exists in TransactionTable,
            ' 1002 is tried, and so on until an unused number is found, and that number is saved
            ' as the new last draft number.
            strNextNum = CStr(CInt(strNextNum) + 1)
            Do
                ' Draft numbers are matched in the form "<n>", so only rows with exactly that text
                ' count as taken.
                Dim strSQL As String = "SELECT Count(TransactionInvNum) FROM TransactionTable WHERE TransactionInvNum = '<" & strNextNum & ">';"
                Dim strCount As String = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                If Not strCount = "" And Not strCount = "0" Then
                    strNextNum = CStr(CInt(strNextNum) + 1)
                Else
                    Exit Do
                End If
            Loop
            gf_WriteSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "GENERAL_LASTDRAFTINVNUM", strNextNum, False, "")
            gf_AutoIncrement = strNextNum
            Exit Function
        End If

        ' The template is the default result. A blank value, a missing "{" or a missing "}" after
        ' it returns passedValue unchanged and skips gp_UpdateInvoiceNum.
        gf_AutoIncrement = passedValue
        If passedValue.Trim() = "" Then
            Exit Function
        End If

        Do
            Dim intStart As Integer = -1
            Dim intEnd As Integer = -1
            Dim intLength As Integer = 0
            intStart = passedValue.IndexOf("{")
            If intStart >= 0 Then
                intEnd = passedValue.IndexOf("}", intStart)
                If intEnd > 0 And intEnd > intStart Then
                    Dim strPrefix As String = passedValue.Substring(0, intStart)
                    ' The digits between the braces form the counter, and the text around them is
                    ' kept. Example: "INV-{0099}/A" splits into "INV-", "0099" and "/A".
                    Dim strNumber As String = passedValue.Substring(intStart + 1, intEnd - intStart - 1)
                    Dim strSuffix As String = passedValue.Substring(intEnd + 1)
                    intLength = strNumber.Length
                    Dim intNumber As Integer
                    If ReducebyOne Then
                        intNumber = CInt(strNumber) - 1
                    Else
                        intNumber = CInt(strNumber) + 1
                    End If
                    Dim strNewNumber As String = CStr(intNumber)
                    ' Zero padding keeps the original width: "0099" steps to 100, then "0100".
                    ' Reducing "0100" gives 99, then "0099". A result wider than the field, such
                    ' as 999 stepping to 1000 in "{999}", simply grows.
                    If strNewNumber.Length < intLength Then
                        strNewNumber = Space(intLength - strNewNumber.Length) & strNewNumber
                        strNewNumber = strNewNumber.Replace(" ", "0")
                    End If
                    gf_AutoIncrement = strPrefix & "{" & strNewNumber & "}" & strSuffix
                    ' The number as it appears on an invoice, without braces; this is the form the
                    ' duplicate check looks up.
                    Dim strInvNum As String = strPrefix & strNewNumber & strSuffix
                    ' For invoice modules counting up, an existing TransactionInvNum makes the
                    ' loop run again from the new template, skipping every number already used.
                    ' Reductions and other modules stop after one step.
                    If (moduleName = "INV" Or moduleName = "INV_NEXT") And Not ReducebyOne Then
                        Dim strFound As String = String.Empty
                        strFound = gf_ExecuteQueryScalar("SELECT TransactionInvNum FROM TransactionTable WHERE TransactionInvNum ='" & strInvNum.Replace("'", "''") & "';", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                        If strFound <> "" Then
                            passedValue = gf_AutoIncrement
                        Else
                            Exit Do
                        End If
                    Else
                        Exit Do
                    End If
                Else
                    Exit Function
                End If
            Else
                Exit Function
            End If
        Loop

        ' Only "INV" and "PROJ" save the resulting template through gp_UpdateInvoiceNum, and they
        ' do so for reductions too. "INV_NEXT" finds the next free number without saving it.
        If moduleName = "INV" Or moduleName = "PROJ" Then
            gp_UpdateInvoiceNum(HttpContext.Current.Session, moduleName, gf_AutoIncrement)
        End If
    End Function

    ''' <summary>
    ''' Formats a Double with "." as the decimal separator. When the session separator is already
    ''' ".", CStr is used directly. Otherwise ToString() formats with the current culture and the
    ''' session separator is replaced: with ",", 12.5 formats as "12,5" and returns "12.5".
    ''' </summary>
    Public Function gf_CleanNumber(ByVal sInput As Double) As String
        Try
            If CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim() = "." Then
                Return CStr(sInput)
            End If
            Return sInput.ToString().Replace(CStr(HttpContext.Current.Session("currencyDecimalSeparator")).Trim(), ".")
        Catch ex As Exception
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Returns the index of the first BoundField whose DataField equals fieldName exactly, or -1.
    ''' Template, button and other columns are skipped but still count toward the index, so it lines
    ''' up with the Columns collection.
    ''' </summary>
    Public Function gp_GetCellIndex(ByRef grd As GridView, ByVal fieldName As String) As Integer
        For i As Integer = 0 To grd.Columns.Count - 1
            Dim field As DataControlField = grd.Columns(i)
            If TypeOf field Is BoundField Then
                Dim bfField As BoundField = CType(field, BoundField)
                If bfField.DataField = fieldName Then
                    Return i
                End If
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Returns Nothing when no BoundField matches, so callers must check before setting properties
    ''' on the result.
    ''' </summary>
    Public Function gp_GetBoundField(ByRef grd As GridView, ByVal fieldName As String) As BoundField
        Dim intIndex As Integer = gp_GetCellIndex(grd, fieldName)
        If intIndex = -1 Then
            Return Nothing
        Else
            Return CType(grd.Columns(intIndex), BoundField)
        End If
    End Function

    ''' <summary>
    ''' Reads a bound column's rendered text by data field name. The grid comes from the row's
    ''' NamingContainer, which for a GridViewRow is its GridView. A field with no matching
    ''' BoundField gives "".
    ''' </summary>
    Public Function gp_GetCellText(ByRef row As GridViewRow, ByVal fieldName As String) As String
        Dim grd As GridView = CType(row.NamingContainer, GridView)
        If grd IsNot Nothing Then
            Dim intIndex As Integer = gp_GetCellIndex(grd, fieldName)
            If intIndex <> -1 Then
                ' GridView renders an empty cell as "&nbsp;", so this returns "" instead.
                If row.Cells(intIndex).Text = "&nbsp;" Then
                    Return ""
                End If
                ' Non-breaking space entities become ordinary spaces; no other entity in the text
                ' is decoded.
                Return row.Cells(intIndex).Text.Replace("&#160;", " ")
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' When the session flag MainSecurity_Message is on, counts the current user's unread
    ''' MessageTable rows for one action code. If there are any, it registers a script calling
    ''' gf_displayMessageAlert with the count, the newest unread message ID and pOutSideFolder
    ''' rendered as "True" or "False". The key is fixed, so a second call on the same page adds no
    ''' second script. gf_displayMessageAlert has to exist in the page's client script.
    ''' </summary>
    Public Sub gp_MessageAlert(ByVal pMessageAction As Integer, ByVal Page1 As Page, Optional ByVal pOutSideFolder As Boolean = False)
        If HttpContext.Current.Session("MainSecurity_Message") = True Then
            Dim intCount As Integer = 0
            Dim strCount As String = ""
            Dim strMessageID As String = ""
            Dim strUserID As String = Replace(CStr(HttpContext.Current.Session("gs_UserID")), "'", "''")
            strCount = gf_ExecuteQueryScalar("SELECT COUNT(MessageID) FROM MessageTable WHERE MessageTo='" & strUserID & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            If strCount <> "" Then
                intCount = CInt(strCount)
            Else
                intCount = 0
            End If
            If intCount > 0 Then
                ' ORDER BY MessageDate DESC with TOP 1 picks the latest unread message; rows that
                ' tie on date come back in no fixed order.
                strMessageID = gf_ExecuteQueryScalar("SELECT TOP 1 MessageID FROM MessageTable WHERE MessageTo='" & strUserID & "' AND MessageAction=" & pMessageAction & " AND MessageReaded=0 ORDER BY MessageDate DESC", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
                Page1.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "Message Alert", "<script language='Javascript'>gf_displayMessageAlert(" & intCount & ",'" & strMessageID & "','" & pOutSideFolder & "' );</script>")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Counts RecurringSchedules rows for a transaction and returns the count as text. A blank ID
    ''' gives "0", and so does an unparsable ID on non-SQL providers. Only the provider "SQL"
    ''' compares braced text; every other provider value gets the {guid {...}} literal.
    ''' </summary>
    Public Function fp_CheckScheduledMemorizedInvoices(ByVal pTransactionID As String) As String
        If pTransactionID <> "" Then
            Dim strSQL As String = ""
            If HttpContext.Current.Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then
                strSQL = "SELECT COUNT(*) FROM RecurringSchedules WHERE TransactionID='{" & pTransactionID.Replace("'", "''") & "}';"
            Else
                Dim guidTransactionID As Guid
                If Not Guid.TryParse(pTransactionID.Trim(), guidTransactionID) Then
                    Return "0"
                End If
                strSQL = "SELECT COUNT(*) FROM RecurringSchedules WHERE TransactionID={guid {" & guidTransactionID.ToString("D") & "}};"
            End If
            Dim strCount As String = gf_ExecuteQueryScalar(strSQL, CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
            ' An empty scalar becomes "0", so the caller gets digits rather than "".
            If strCount.Trim() = "" Then
                strCount = "0"
            End If
            Return strCount
        Else
            Return "0"
        End If
    End Function

    ''' <summary>
    ''' Reads one permission bit for the current user and module. With security off, every bit is
    ''' granted. Otherwise the stored string is read as single characters separated by "|", one per
    ''' slot. Slots default to 1, so fields that are missing or never reached count as granted.
    ''' Returns False only when the requested slot holds 0.
    ''' </summary>
    Public Function gf_GetSingleSecuritySetting(ByVal pModuleID As Short, ByVal pSecurityBitNo As Short, ByVal pTotalModuleSecurityCount As Short) As Boolean
        Dim strSecurity As String = ""
        ' The VB upper bound gives pTotalModuleSecurityCount + 1 slots, indices 0 to count. A
        ' pSecurityBitNo outside that range throws at the final lookup.
        Dim bytSecurity(pTotalModuleSecurityCount) As Byte
        Dim i As Short
        For i = 0 To pTotalModuleSecurityCount
            bytSecurity(i) = CByte("1")
        Next
        Dim intBit As Short
        If HttpContext.Current.Session("gb_SecurityOn") = True Then
            strSecurity = gf_GetSecuritySettings(pModuleID, HttpContext.Current.Session("gs_UserID").ToUpper(), CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), True)
            ' Empty fields are filled with "1". The Replace is repeated because one pass over
            ' adjacent empties leaves a pair behind: "|0|||1|" becomes "|0|1||1|" and then
            ' "|0|1|1|1|".
            strSecurity = strSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
            ' A leading pipe is taken to imply a trailing one too. Mid from 2 with length - 2
            ' drops both, turning "|0|1|1|1|" into "0|1|1|1".
            If Left(strSecurity, 1) = "|" Then
                strSecurity = Mid(strSecurity, 2, strSecurity.Length - 2)
            End If
            ' Stepping by 2 reads each field only while every field is one character. intBit
            ' starts at VB's default 0 and counts fields. Example: "0|1|1|1" sets slots 0 to 3 to
            ' 0, 1, 1, 1.
            For i = 0 To Len(Trim(strSecurity)) - 1 Step 2
                ' Writes past the array's end are caught and ignored, so extra fields are dropped.
                ' A non-digit character leaves the slot at 1 because CByte fails.
                Try
                    bytSecurity(intBit) = CByte("1")
                Catch ex As Exception
                End Try
                Try
                    bytSecurity(intBit) = CByte(strSecurity.Substring(i, 1))
                Catch ex As Exception
                End Try
                intBit += 1
            Next
            If bytSecurity(pSecurityBitNo) = 0 Then
                Return False
            Else
                Return True
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Builds a client identifier of the form HOST_IP. The host comes from a reverse DNS lookup of
    ''' REMOTE_HOST, falling back to the IP text when the lookup fails. The IP is the last
    ''' X-Forwarded-For entry when that header is present, otherwise REMOTE_ADDR. Any error gives
    ''' "".
    ''' </summary>
    Public Function gf_GetClientComputerName() As String
        Try
            Dim strHostName As String = ""
            Try
                Dim hostEntry As IPHostEntry = Dns.GetHostEntry(HttpContext.Current.Request.ServerVariables("REMOTE_HOST"))
                strHostName = hostEntry.HostName.ToUpper()
            Catch exLookup As Exception
            End Try
            Dim strIPAddress As String = ""
            strIPAddress = HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            If Not String.IsNullOrEmpty(strIPAddress) Then
                Dim arrAddresses As String() = strIPAddress.Split(","c)
                ' The last entry is kept as is, including any space after the comma; a header of
                ' "a, b" yields " b".
                strIPAddress = arrAddresses(arrAddresses.Length - 1)
            Else
                strIPAddress = HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            End If
            If String.IsNullOrEmpty(strHostName) Then
                strHostName = strIPAddress
            End If
            Dim strResult As String = strHostName & "_" & strIPAddress
            ' Because the host falls back to the IP, this returns "" only when no IP text was
            ' found.
            If String.IsNullOrEmpty(strHostName) OrElse String.IsNullOrEmpty(strIPAddress) Then
                Return String.Empty
            End If
            Return strResult
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Appends month 1–12, day 1–31 and year items to three existing dropdowns, so calling it twice
    ''' on the same lists duplicates them. Unless pDateRequired is set, each list ends with a
    ''' placeholder ("MM", "DD", "YYYY") whose text and value are the same. Days are not limited by
    ''' month, so callers must reject combinations such as month 2 with day 31.
    ''' </summary>
    Public Sub gp_FillDateDropdowns(ByVal pMonthDD As DropDownList, ByVal pDayDD As DropDownList, ByVal pYearDD As DropDownList, Optional ByVal pDateRequired As Boolean = False)
        Dim liItem As ListItem = Nothing

        For intMonth As Integer = 1 To 12
            liItem = New ListItem()
            liItem.Text = CStr(intMonth)
            liItem.Value = CStr(intMonth)
            pMonthDD.Items.Add(liItem)
        Next
        If Not pDateRequired Then
            pMonthDD.Items.Add("MM")
        End If
        pMonthDD.DataBind()
        liItem = Nothing

        For intDay As Integer = 1 To 31
            liItem = New ListItem()
            liItem.Text = CStr(intDay)
            liItem.Value = CStr(intDay)
            pDayDD.Items.Add(liItem)
        Next
        If Not pDateRequired Then
            pDayDD.Items.Add("DD")
        End If
        pDayDD.DataBind()
        liItem = Nothing

        ' The year range runs from 1980 to ten years past the current year.
        For intYear As Integer = 1980 To Year(Now) + 10
            liItem = New ListItem()
            liItem.Text = CStr(intYear)
            liItem.Value = CStr(intYear)
            pYearDD.Items.Add(liItem)
        Next
        If Not pDateRequired Then
            pYearDD.Items.Add("YYYY")
        End If
        pYearDD.DataBind()
        liItem = Nothing
    End Sub

END Module
End Namespace
