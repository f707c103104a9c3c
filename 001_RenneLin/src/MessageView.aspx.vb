Imports System.Data.OleDb
Imports System.Web

Partial Class Message_MessageView
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Filled from the MessageID request value only on the first (non-postback) load, and read by
    ''' fp_getMessage; page fields are not kept between requests, so on a postback it is empty
    ''' again.
    ''' </summary>
    Private fs_MessageId As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' A session whose stored ID does not match the current SessionID gets the expiry message,
        ' and Response.End stops the request so nothing below runs.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()
        End If
        ' The order matters: fp_getUserSecurityMessage writes the giMS_* session flags that
        ' fp_ImplementSecurities then reads, and the message is loaded only after a user without
        ' read rights has already been stopped.
        If Me.Page.IsPostBack = False Then
            'Call this function for Getting the User Group Permission
            fp_getUserSecurityMessage()
            'Set Security Level
            fp_ImplementSecurities()
            'Message Retrieval
            If Request("MessageID") <> Nothing Then
                fs_MessageId = Request("MessageID")
                fp_getMessage()
            End If
        End If
    End Sub

    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, _
            ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles cmdLinkFile.Click
        Dim l_Script As String
        ' The MessageID is URL-encoded first and then escaped for a JavaScript string, so it
        ' survives both as a query value and inside the quoted window.open argument; Type tells
        ' the attach page that the record is a message.
        l_Script = "<script language=Javascript> var Wnd=window.open(" & _
                "'../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request("MessageID")))
        l_Script = l_Script & "&Type=" & FileAttachmentEntryType.Messaging
        l_Script = l_Script & "'"
        If ID <> "" Then
            ' The block is registered under the key "MyWin", so at most one such popup script goes
            ' out per response.
            ClientScript.RegisterClientScriptBlock(GetType(Message_MessageView), "MyWin", l_Script & ",'FileAttach'," & _
            "'status=0,top=200,left=300,toolbar=0,height=430," & _
            "scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    Protected Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdDelete.Click
        ' Deletion happens only if fp_IsOwnMessage confirms that the current user is the sender or
        ' the recipient; embedded single quotes are doubled before the ID is placed in the SQL
        ' literal, then attached files are removed and the user is sent back to the list.
        If Request("MessageID") <> Nothing AndAlso fp_IsOwnMessage(Request("MessageID")) Then
            Dim lcnGlobal As OleDbConnection
            lcnGlobal = Session("cnGlobal")
            gf_ExecuteQuery(lcnGlobal, "DELETE FROM MessageTable WHERE MessageID IN('" & Request("MessageID").Replace("'", "''") & "')")
            gp_DeleteAttachedFiles(Request("MessageID"), "Messaging", FileAttachmentEntryType.Messaging)
            Response.Redirect("MessageList.aspx")
        End If
    End Sub
    ''' <summary>
    ''' Loads one message into the text box, marks it read when the viewer is its recipient, and
    ''' refreshes the unread count on the Inbox link.
    ''' </summary>
    Private Sub fp_getMessage()
        Dim dtrTemp As OleDbDataReader = Nothing
        Dim dtcTemp As OleDbCommand
        Dim fs_Temp As String = ""
        Dim ls_Temp As Object
        Dim lg_MessageId As Guid

        Try
            ' A MessageID that is not a GUID exits quietly, leaving the message box empty.
            If Not Guid.TryParse(fs_MessageId, lg_MessageId) Then
                Exit Sub
            End If
            ' The GUID literal depends on the provider: a quoted braced string for SQL, otherwise
            ' the {guid {...}} escape form. Both queries also require the user to be the sender or
            ' the recipient.
            If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                fs_Temp = "SELECT * FROM MessageTable WHERE (MessageID = '{" & fs_MessageId & "}') AND (MessageTo = ? OR MessageFrom = ?)"
            Else
                fs_Temp = "SELECT * FROM MessageTable WHERE (MessageID = {guid {" & fs_MessageId & "}}) AND (MessageTo = ? OR MessageFrom = ?)"
            End If
            dtcTemp = New OleDbCommand(fs_Temp, HttpContext.Current.Session("cnGlobal"))
            ' OleDb binds ? placeholders by position, so the two user ID values fill MessageTo and
            ' MessageFrom in that order.
            dtcTemp.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
            dtcTemp.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
            dtrTemp = dtcTemp.ExecuteReader()

            If dtrTemp.HasRows Then
                ' Only the first matching row is read.
                dtrTemp.Read()
                txtFromID.Text = dtrTemp("MessageFrom")

                txtMessage.Text = "From : " & dtrTemp("MessageFrom")
                txtMessage.Text = txtMessage.Text + Environment.NewLine + "To : " & dtrTemp("MessageTo")
                ' An empty or "0" HasLinkedFiles shows zero without querying; otherwise the real
                ' count comes from LinkedFiles for this message and the Messaging entry type.
                If dtrTemp("HasLinkedFiles").ToString = "" Or dtrTemp("HasLinkedFiles").ToString = "0" Then
                    txtMessage.Text = txtMessage.Text + Environment.NewLine + "Link Files : 0"
                    lnkLinkFile.ToolTip = "(0) Link Files"
                    cmdLinkFile.ToolTip = "(0) Link Files"
                Else
                    If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                        ls_Temp = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles where LinkedRecordID='{" & fs_MessageId & "}' AND EntryType=" & FileAttachmentEntryType.Messaging & ";", Session("cnGlobal"))
                    Else
                        ls_Temp = gf_ExecuteQueryScalar("SELECT count(*) FROM LinkedFiles where LinkedRecordID={guid {" & fs_MessageId & "}} AND EntryType=" & FileAttachmentEntryType.Messaging & ";", Session("cnGlobal"))
                    End If
                    txtMessage.Text = txtMessage.Text + Environment.NewLine + "Link Files : " & ls_Temp
                    lnkLinkFile.ToolTip = "(" & ls_Temp & ") Link Files"
                    cmdLinkFile.ToolTip = "(" & ls_Temp & ") Link Files"
                End If
                txtMessage.Text = txtMessage.Text + Environment.NewLine + "Date : " & dtrTemp("MessageDate")
                txtMessage.Text = txtMessage.Text + Environment.NewLine + Environment.NewLine + dtrTemp("Message")

            End If
            dtcTemp.Dispose()
            ' Only the recipient (compared case-insensitively) marks the message read; a sender
            ' viewing their own message leaves MessageReaded unchanged.
            If dtrTemp.HasRows AndAlso Session("gs_UserID").ToString.ToUpper = dtrTemp("MessageTo").ToString.ToUpper Then
                If Session("gs_DataProvider").ToString.ToUpper = "SQL" Then
                    fs_Temp = "UPDATE MessageTable SET MessageReaded = -1 WHERE MessageID ='{" & fs_MessageId & "}'"
                Else
                    fs_Temp = "UPDATE MessageTable SET MessageReaded = -1 WHERE MessageID = {guid {" & fs_MessageId & "}}"
                End If
                gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), fs_Temp)
            End If
            ' Counts the user's messages still at MessageReaded=0; this runs even when no message
            ' row was found.
            ls_Temp = gf_ExecuteQueryScalar("SELECT count(*) FROM MessageTable where MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' and MessageReaded=0;", Session("cnGlobal"))

            ' For example, a count of 3 gives "Inbox (3)", while 0 or an empty result leaves plain
            ' "Inbox".
            lnkInbox.Text = "Inbox" & IIf(ls_Temp = "" Or ls_Temp = 0, "", " (" & ls_Temp & ")")

        Catch ex As Exception
            ' Rethrows with the original stack; Finally still closes the reader whether or not the
            ' load failed.
            Throw
        Finally
            If dtrTemp IsNot Nothing Then dtrTemp.Close()
        End Try

    End Sub
    Private Sub fp_ImplementSecurities()
        ' A user without read rights gets the permission message and the request ends; missing
        ' send or delete rights only disable the matching buttons and links.
        If Session("giMS_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If
        If Session("giMS_AllowSend") = False Then
            cmdForward.Enabled = False
            lnkForward.Enabled = False
            cmdReply.Enabled = False
            lnkReply.Enabled = False
            lnkComposeMessage.Enabled = False
        End If
        If Session("giMS_AllowDelete") = False Then
            cmdDelete.Enabled = False
            lnkDelete.Enabled = False
        End If

    End Sub
    ''' <summary>
    ''' Sets the three giMS_* session flags from the user's security string, with every right
    ''' allowed by default; the Boolean result is never assigned, and Page_Load ignores it.
    ''' </summary>
    Private Function fp_getUserSecurityMessage() As Boolean
        Dim lIntCounter As Int16
        Dim laryPermission(3) As Byte
        Dim lintCounter1 As Int16
        Dim lstrTemp As String

        Session("giMS_AllowRead") = True
        Session("giMS_AllowSend") = True
        Session("giMS_AllowDelete") = True

        For lIntCounter = 0 To 3
            ' The "1" string converts to the byte 1, so any slot the settings string does not
            ' supply counts as allowed.
            laryPermission(lIntCounter) = "1"
        Next
        lstrTemp = gf_GetSecuritySettings(37, Session("gs_UserID"), Session("cnGlobal"), True)
        ' One Replace skips overlapping matches, so "0|||" becomes "0|1||" and then "0|1|1|";
        ' three passes fill up to three empty slots in a row with 1.
        lstrTemp = lstrTemp.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        lintCounter1 = 0
        ' Reads every second character, at offsets 0, 2, 4 and so on, as one flag each; "1|0|1"
        ' gives read=1, send=0, delete=1.
        For lIntCounter = 0 To Len(Trim(lstrTemp)) - 1 Step 2
            Try
                ' A character that does not convert to Byte, or a fifth flag past the four-slot
                ' array, throws and is ignored, so that slot keeps its default.
                laryPermission(lintCounter1) = lstrTemp.Substring(lIntCounter, 1)
            Catch
            End Try
            lintCounter1 += 1
        Next lIntCounter
        ' The flags restrict anything only when security is on and the user is not SUPERVISOR
        ' (case-insensitive); only slots 0 to 2 are used.
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            If laryPermission(0) = 0 Then
                Session("giMS_AllowRead") = False
            End If

            If laryPermission(1) = 0 Then
                Session("giMS_AllowSend") = False
            End If
            If laryPermission(2) = 0 Then
                Session("giMS_AllowDelete") = False
            End If

        End If
    End Function



    ''' <summary>
    ''' Behaves the same as cmdLinkFile_Click, for the text link.
    ''' </summary>
    Protected Sub lnkLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        Dim l_Script As String
        l_Script = "<script language=Javascript> var Wnd=window.open(" & _
                "'../FileAttach/FileAttach.aspx?ID=" & HttpUtility.JavaScriptStringEncode(HttpUtility.UrlEncode(Request("MessageID")))
        l_Script = l_Script & "&Type=" & FileAttachmentEntryType.Messaging
        l_Script = l_Script & "'"
        If ID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Message_MessageView), "MyWin", l_Script & ",'FileAttach'," & _
            "'status=0,top=200,left=300,toolbar=0,height=430," & _
            "scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If
    End Sub

    ''' <summary>
    ''' Returns True when at least one row has this ID with the current user as recipient or sender;
    ''' the three positional parameters bind in that order.
    ''' </summary>
    Private Function fp_IsOwnMessage(ByVal ls_MessageId As String) As Boolean
        Using lo_Cmd As New OleDbCommand("SELECT count(*) FROM MessageTable WHERE MessageID = ? AND (MessageTo = ? OR MessageFrom = ?);", Session("cnGlobal"))
            lo_Cmd.Parameters.AddWithValue("?", ls_MessageId)
            lo_Cmd.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
            lo_Cmd.Parameters.AddWithValue("?", CStr(Session("gs_UserID")))
            Return CInt(lo_Cmd.ExecuteScalar()) > 0
        End Using
    End Function

    Protected Sub lnkDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkDelete.Click
        ' Behaves the same as cmdDelete_Click, for the text link.
        If Request("MessageID") <> Nothing AndAlso fp_IsOwnMessage(Request("MessageID")) Then
            Dim lcnGlobal As OleDbConnection
            lcnGlobal = Session("cnGlobal")
            gf_ExecuteQuery(lcnGlobal, "DELETE FROM MessageTable WHERE MessageID IN('" & Request("MessageID").Replace("'", "''") & "')")
            gp_DeleteAttachedFiles(Request("MessageID"), "Messaging", FileAttachmentEntryType.Messaging)
            Response.Redirect("MessageList.aspx")
        End If
    End Sub
End Class
