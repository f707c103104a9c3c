Imports System.Configuration.ConfigurationSettings
Imports System.Web
Imports System.Web.Mail
Imports System.IO
Imports System.Data.OleDb
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Drawing.Image
Imports System.Drawing.Imaging
Imports System.Text

Partial Public Class Message_MessageCompose
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Runs on every request, and the session check comes first. When the stored Session("ID") does
    ''' not match the current SessionID, no security or data set-up below runs. On the first load it
    ''' reads the user's message rights into session flags and applies them. It then fills the
    ''' recipient controls and, when asked, pre-fills a reply or forward or pre-ticks employees
    ''' passed in by a calling screen.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        If Session("ID") <> Me.Session.SessionID Then
            ' Scroll restoration is turned off before the expiry text is written. Response.End
            ' then stops the rest of page processing for this request.
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            Response.End()

        End If
        ' Set-up runs only on the first request. After a send attempt, ff_SendMessage rebinds the
        ' controls itself through fp_FillDropDown.
        If Not Page.IsPostBack Then

            '-----------------------------------------------------------------------
            '--- Get the user security setting for this screen
            '--- and place in variables for later use
            '-----------------------------------------------------------------------
            fp_getUserSecurityMessage()

            ' Call the sub to implement general security
            fp_ImplementSecurities()

            ' Order matters here. fp_SetForwardReplySetting and fp_SelectMultipleEmployee both
            ' tick check boxes in gridEmployee rows, and those rows exist only after this binding.
            fp_FillDropDown()
            ' Only the values FORWARD and REPLY change anything in fp_SetForwardReplySetting. Any
            ' other value leaves the message box as it is.
            If Request("ComposeType") <> Nothing Then
                fp_SetForwardReplySetting()
            End If
            ' The close controls are shown only when CalledFrm is given, because their handlers
            ' need CalledFrm to pick the screen to return to.
            If Request.Params("CalledFrm") <> Nothing Then
                Me.cmdClose.Visible = True
                Me.lnkClose.Visible = True
                fp_SelectMultipleEmployee()
            Else
                Me.lnkClose.Visible = False
                Me.cmdClose.Visible = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Group mode disables the individual picker. ff_SendMessage branches on radioEmployee.Checked,
    ''' so with this option it takes recipients from ddEmployeeGroup.
    ''' </summary>
    Protected Sub radioEmployeeGroup_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioEmployeeGroup.CheckedChanged

        If radioEmployeeGroup.Checked Then

            txtEmployeeIDS.Enabled = False
            Image1.Enabled = False
            ddEmployeeGroup.Enabled = True

        End If

    End Sub

    ''' <summary>
    ''' Switching back to individual mode queries and rebinds the grid, then re-enables the employee
    ''' picker and disables the group list.
    ''' </summary>
    Protected Sub radioEmployee_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles radioEmployee.CheckedChanged

        If radioEmployee.Checked Then
            Dim objTable As DataTable = Nothing
            Dim dr As DataRow = Nothing
            Dim sSQL As String = ""

            sSQL = "SELECT Employee.EmployeeID "
            ' This is the same query as in fp_FillDropDown. It lists only active employees who
            ' have a WebUsers row, and the DISTINCT subquery keeps an employee with several web
            ' logins to one grid row.
            sSQL &= " FROM Employee  INNER JOIN (SELECT DISTINCT (EmployeeID) FROM WebUsers) WebUsers  ON Employee.EmployeeID = WebUsers.EmployeeID "
            sSQL &= " WHERE Employee.Status='Active' ORDER BY Employee.EmployeeID;"

            objTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSQL, 1, 30, Session("MaximumRecords"), True)
            ' The query does not return a SUPERVISOR row, so one is inserted by hand at index 0.
            ' It appears first, ahead of the sorted employee IDs.
            dr = objTable.NewRow
            dr(0) = "SUPERVISOR"
            objTable.Rows.InsertAt(dr, 0)

            gridEmployee.DataSource = objTable
            gridEmployee.DataBind()

            txtEmployeeIDS.Enabled = True
            Image1.Enabled = True
            ddEmployeeGroup.Enabled = False

        End If

    End Sub

    ''' <summary>
    ''' The image button and lnkSend both call ff_SendMessage. The Boolean result is not used here,
    ''' because that function reports problems to the user itself.
    ''' </summary>
    Protected Sub cmdSend_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSend.Click
        ff_SendMessage()

    End Sub


    ''' <summary>
    ''' Writes a script that points the parent frame at the calling screen's tab inside
    ''' wbFrmMain.aspx. Only PO, VB and PTOREVIEW are mapped, so any other CalledFrm value writes
    ''' nothing.
    ''' </summary>
    Protected Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click

        Select Case Request.Params("CalledFrm").ToUpper
            Case "PO"
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PurchaseOrder/PurchaseOrder.aspx&currentTabStrip=ts_accounting&pagetitle=Purchase Order&currentBtn=btnaccounting&currentTabButton=tab_purchaseorder';</SCRIPT>")
            Case "VB"
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=VendorBills/frmVendorBills.aspx&currentTabStrip=ts_accounting&pagetitle=Vendor Bill&currentBtn=btnaccounting&currentTabButton=tab_vendorbill';</SCRIPT>")
            Case "PTOREVIEW"
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PTO/PTOReview.aspx&currentTabStrip=ts_time&pagetitle=PTO Review&currentBtn=btntime&currentTabButton=tab_ptoreview';</SCRIPT>")
        End Select

    End Sub

    ''' <summary>
    ''' This is the same navigation as cmdClose_Click, for the text-link close control. Keep the two
    ''' Select Case blocks in step when adding a calling screen.
    ''' </summary>
    Protected Sub lnkClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkClose.Click

        Select Case Request.Params("CalledFrm").ToUpper
            Case "PO"
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PurchaseOrder/PurchaseOrder.aspx&currentTabStrip=ts_accounting&pagetitle=Purchase Order&currentBtn=btnaccounting&currentTabButton=tab_purchaseorder';</SCRIPT>")
            Case "VB"
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=VendorBills/frmVendorBills.aspx&currentTabStrip=ts_accounting&pagetitle=Vendor Bill&currentBtn=btnaccounting&currentTabButton=tab_vendorbill';</SCRIPT>")
            Case "PTOREVIEW"
                Response.Write("<SCRIPT LANGUAGE=JAVASCRIPT>javascript:parent.location.href='../wbFrmMain.aspx?pageLink=PTO/PTOReview.aspx&currentTabStrip=ts_time&pagetitle=PTO Review&currentBtn=btntime&currentTabButton=tab_ptoreview';</SCRIPT>")
        End Select

    End Sub

    Protected Sub lnkSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        ff_SendMessage()
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' The handler is attached on every render, so it is present after postbacks too.
        ' CleanString must be defined in client script available to this page.
        txtMessage.Attributes.Add("onblur", "javascript:CleanString(this);")
    End Sub

#Region "Private Subs & Functions"

    ''' <summary>
    ''' Binds the employee grid and the group list, refreshes the unread count and rebuilds the
    ''' action list. It runs on first load and again after each send attempt. Any exception is
    ''' swallowed, so a failing query leaves the later controls unfilled without an error.
    ''' </summary>
    Private Sub fp_FillDropDown()
        Dim objTable As DataTable = Nothing
        Dim dr As DataRow = Nothing

        Try
            Dim sSQL As String = ""

            sSQL = "SELECT Employee.EmployeeID "
            sSQL &= " FROM Employee INNER JOIN (SELECT DISTINCT (EmployeeID) FROM WebUsers) WebUsers  ON Employee.EmployeeID = WebUsers.EmployeeID "
            sSQL &= " WHERE Employee.Status='Active' ORDER BY Employee.EmployeeID;"

            objTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), sSQL, 1, 30, Session("MaximumRecords"), True)
            dr = objTable.NewRow
            dr(0) = "SUPERVISOR"
            objTable.Rows.InsertAt(dr, 0)
            gridEmployee.DataSource = objTable
            gridEmployee.DataBind()


            ' Groups whose isInactive is -1 are left out. The list is bound with EGID as both
            ' value and text, so it shows group IDs, and ff_SendMessage reads the EGID back from
            ' ddEmployeeGroup.Text.
            objTable = gf_GetDataTable(CType(Session("CnGlobal"), OleDbConnection), "SELECT EmployeeGroup.EGID,EmployeeGroup.EGName FROM EmployeeGroup WHERE isInactive<>-1 ORDER BY EmployeeGroup.EGID;", 1, 30, Session("MaximumRecords"), True)

            ddEmployeeGroup.DataValueField = "EGID"
            ddEmployeeGroup.DataTextField = "EGID"

            ddEmployeeGroup.DataSource = objTable
            ddEmployeeGroup.DataBind()


            Dim sScalarRes As Object

            'Check the amount of new coming messages if it was your latest message then you must ready messages

            sScalarRes = gf_ExecuteQueryScalar("SELECT COUNT(*) FROM MessageTable WHERE MessageTo='" & Replace(CStr(Session("gs_UserID")), "'", "''") & "' AND MessageReaded=0;", CType(Session("cnGlobal"), OleDbConnection))
            ' Shows the current user's unread message count in the Inbox link. For example, 3
            ' gives "Inbox (3)", while zero or an empty result leaves plain "Inbox".
            lnkInbox.Text = "Inbox" & IIf(sScalarRes = "" Or sScalarRes = 0, "", " (" & sScalarRes & ")")

            ' The list is cleared first because this method runs again after every send; without
            ' clearing, the items would repeat. Item positions matter, since ff_SendMessage stores
            ' SelectedIndex as MessageAction. Index 0 is "Does Billing" and 6 is "Logs in", which
            ' is the default.
            ddDiplayOption.Items.Clear()

            ddDiplayOption.Items.Add("Does Billing")
            ddDiplayOption.Items.Add("Uses Payment Screen")
            ddDiplayOption.Items.Add("Runs Reports")
            ddDiplayOption.Items.Add("Records Time")
            ddDiplayOption.Items.Add("Records Expenses")
            ddDiplayOption.Items.Add("Opens Any Master Record")
            ddDiplayOption.Items.Add("Logs in")
            ' Two labels come from session values. If a value is empty, the text reads "Uses  Bill
            ' Screen", but the positions stay at 7 and 8.
            ddDiplayOption.Items.Add("Uses " & Session("VNDRCustonLabel") & " Bill Screen")
            ddDiplayOption.Items.Add("Uses " & Session("PurchaseOrder_CustomLabel") & " Screen")
            ddDiplayOption.SelectedIndex = 6

            ' Indexes 9 and 10 are offered only when gvi_NumOfPaidUsers is 5 or more. They are
            ' appended after the default is set, so index 6 stays selected.
            If TimeLockRegLic.gvi_NumOfPaidUsers >= 5 Then
                ddDiplayOption.Items.Add("Opens Reviewer Screen")
                ddDiplayOption.Items.Add("Uses Personal Time Off")
            End If



        Catch ex As Exception

        Finally
            ' At this point objTable refers to the group table fetched last, because the employee
            ' table's variable was reused for it.
            objTable.Dispose()
            dr = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Ticks grid rows whose column 1 matches, ignoring case, an ID in the comma-separated
    ''' Session("pSubmittedBy"). For example, "e1,E2,E1" ticks two rows and shows "2 Selected",
    ''' because a row that is already ticked is not counted again. Entries are not trimmed, so "E1,
    ''' E2" does not match E2.
    ''' </summary>
    Private Sub fp_SelectMultipleEmployee()

        If Session("pSubmittedBy") <> Nothing Then
            Dim txtCheckCount As Integer = 0
            Dim arr_allIDS() As String = Split(Session("pSubmittedBy"), ",")
            For i As Integer = 0 To arr_allIDS.Length - 1
                For j As Integer = 0 To gridEmployee.Items.Count - 1
                    If gridEmployee.Items(j).Cells(1).Text.Trim.ToUpper = arr_allIDS(i).ToUpper Then
                        If CType(gridEmployee.Items(j).Cells(1).FindControl("chkSelect"), CheckBox).Checked = False Then
                            txtCheckCount = txtCheckCount + 1
                        End If
                        CType(gridEmployee.Items(j).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True
                        ' Only the first matching row is ticked. The grid lists each EmployeeID
                        ' once.
                        Exit For
                    End If
                Next
            Next
            ' If nothing new was ticked, txtEmployeeIDS keeps its earlier text.
            If txtCheckCount <> 0 Then
                txtEmployeeIDS.Text = txtCheckCount & " Selected"
            End If
            ' The session value is cleared so the pre-selection applies only once.
            Session("pSubmittedBy") = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Quotes the posted txtMessage text under three blank lines and an "Fw:" or "Re:" header. This
    ''' leaves room to type above the quoted text.
    ''' </summary>
    Private Sub fp_SetForwardReplySetting()

        If Request("ComposeType").ToUpper = "FORWARD" Then
            txtMessage.Text = System.Environment.NewLine & System.Environment.NewLine & System.Environment.NewLine & "Fw:" & System.Environment.NewLine & "-------------------------------------" & System.Environment.NewLine & Request.Form("txtMessage")
        ElseIf Request("ComposeType").ToUpper = "REPLY" Then
            txtMessage.Text = System.Environment.NewLine & System.Environment.NewLine & System.Environment.NewLine & "Re:" & System.Environment.NewLine & "-------------------------------------" & System.Environment.NewLine & Request.Form("txtMessage")

            ' REPLY also ticks the grid row matching the posted txtFromID. If no row matches,
            ' nothing is ticked and the label is unchanged.
            For j As Integer = 0 To gridEmployee.Items.Count - 1
                If gridEmployee.Items(j).Cells(1).Text.Trim.ToUpper = Request.Form("txtFromID").ToUpper Then
                    CType(gridEmployee.Items(j).Cells(1).FindControl("chkSelect"), CheckBox).Checked = True
                    txtEmployeeIDS.Text = "1 Selected"
                    Exit For
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Collects recipient IDs as a comma-separated list, either from ticked grid rows or from the
    ''' chosen group's members. It adds one MessageTable row per recipient, each with its own GUID,
    ''' and copies a pending attachment link to each message. It returns True only after the batch
    ''' update succeeds.
    ''' </summary>
    Private Function ff_SendMessage() As Boolean


        Dim sMessageTo As New StringBuilder
        Dim sSQL As String = ""
        Dim bIsGroup As Boolean = False
        ' The send right set by fp_getUserSecurityMessage is checked here, not only by disabled
        ' buttons. A denied user gets no alert.
        If Session("giMS_AllowSend") = False Then Return False
        If txtMessage.Text.Trim = "" Then
            Response.Write("<script language=javascript>alert('Cannot send a blank message');</script>")
            Return False
        End If


#Region " here we build message employeeid list "

        If radioEmployee.Checked Then

            Dim iRowCounter As Integer = 0
            Dim iSelectedEmpCount As Integer = 0
#Region "build employeeid list"

            ' Column 1 holds both the EmployeeID text and the chkSelect box. Each ticked ID is
            ' appended with a trailing comma, for example "E1,E2,".
            For iRowCounter = 0 To gridEmployee.Items.Count - 1
                If CType(gridEmployee.Items(iRowCounter).Cells(1).FindControl("chkSelect"), CheckBox).Checked Then

                    sMessageTo.Append(gridEmployee.Items(iRowCounter).Cells(1).Text.Trim + ",")
                    iSelectedEmpCount = iSelectedEmpCount + 1

                End If

            Next
            If iSelectedEmpCount < 1 Then
                Response.Write("<script language=javascript>alert('Please select a Recipient from the drop down');</script>")
                Return False
            End If
            ' In this branch bIsGroup is always True, because at least one row was ticked. The
            ' flag only decides whether the success notice is shown.
            bIsGroup = True
#End Region
        Else

            If ddEmployeeGroup.Text.Trim = "" Then
                Response.Write("<script language=javascript>alert('Please select the Recipient Group from the drop down');</script>")
                Return False
            End If
            Dim ObjReader As OleDbDataReader = Nothing
            Dim ObjOleDbCommand As OleDbCommand = Nothing

#Region " select ex: all employyes in one group  "

            ' OleDb binds the ? placeholder by position, so the "@EGID" name is only a label.
            ' Group members are included only if they also have a WebUsers row.
            sSQL = "SELECT WebUsers.EmployeeID FROM WebUsers INNER JOIN (EmployeeGroup INNER JOIN EmployeeGroupDetail ON EmployeeGroup.EGID = EmployeeGroupDetail.EGID) ON WebUsers.EmployeeID = EmployeeGroupDetail.EmployeeID WHERE EmployeeGroup.EGID=?"

            ObjOleDbCommand = New OleDbCommand(sSQL, HttpContext.Current.Session("cnGlobal"))
            ObjOleDbCommand.Parameters.AddWithValue("@EGID", ddEmployeeGroup.Text.Trim)
            ' ExecuteReader needs the session connection to be open already.
            ObjReader = ObjOleDbCommand.ExecuteReader
            ' For a group with no matching members, the list stays empty and bIsGroup is False.
            bIsGroup = ObjReader.HasRows
            While ObjReader.Read()
                sMessageTo.Append(ObjReader("EmployeeID") & ",")
            End While

            ObjReader.Close()
            ObjOleDbCommand.Dispose()

#End Region

        End If

#End Region

        ''for further check of value after append i normally assign it to a string value 
        sSQL = sMessageTo.ToString


        ' An empty list, such as a group without members, ends here without any alert.
        If sSQL.Trim = "" Then Return False
        ' Drops the trailing comma. For example, "E1,E2," becomes "E1,E2", which splits into two
        ' recipients.
        sSQL = sSQL.Substring(0, sSQL.LastIndexOf(","))

        Dim objArr() As String = sSQL.Split(","c)


        If objArr.Length <= 0 Then Return False

        ' The WHERE 1=2 query returns no rows but gives the adapter MessageTable's column layout.
        ' OleDbCommandBuilder builds the INSERT command from it, and daTable.Update uses that to
        ' save all new rows.
        Dim daTable As New OleDbDataAdapter("SELECT * FROM MessageTable WHERE 1=2;", CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection))
        Dim dcBuilder As New OleDbCommandBuilder(daTable)
        Dim objTable As New DataTable
        Dim drValue As DataRow

        daTable.Fill(objTable)

        '--- Retrieve Linked Files if Any
        Dim tblLinkedFile As New DataTable
        ' Temp_MessageID is the GUID that cmdLinkFile_Click passed to FileAttach.aspx. Only the
        ' first LinkedFiles row found under it is used, and the view-state value then becomes the
        ' marker "True" that the loop checks.
        If ViewState("Temp_MessageID") IsNot Nothing Then
            tblLinkedFile = gf_GetDataTable2(CType(Session("cnGlobal"), OleDbConnection), "SELECT * FROM LinkedFiles WHERE LinkedRecordID = " & gf_AppendSQLInsertString(ViewState("Temp_MessageID").ToString, "GUID", Session("gs_DataProvider")) & ";")
            If tblLinkedFile.Rows.Count > 0 Then
                drValue = tblLinkedFile.Rows(0)
                ViewState("Temp_MessageID") = "True"
            End If
        End If

        Try
            '-----------------------------------------------------------------------------------------
            '--- Create a record for each recipient
            '-----------------------------------------------------------------------------------------
            Dim x As Integer
            ' Each recipient gets a separate row and a new GUID. Both date columns take the
            ' current time converted to UTC.
            For x = 0 To objArr.Length - 1
                Dim dr As DataRow
                dr = objTable.NewRow

                Dim gID As Guid
                gID = System.Guid.NewGuid
                dr("MessageID") = gID
                dr("MessageDate") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                dr("MessageFrom") = Session("gs_UserID")
                dr("MessageTo") = objArr(x)
                ' The position in ddDiplayOption is stored, not its text. For example, 6 is stored
                ' for "Logs in".
                dr("MessageAction") = ddDiplayOption.SelectedIndex
                dr("MessageReaded") = 0
                dr("Message") = txtMessage.Text
                dr("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)


                '--- Copy Linked File to each recipient
                If ViewState("Temp_MessageID") IsNot Nothing AndAlso ViewState("Temp_MessageID").ToString = "True" Then
                    ' For each recipient, a new LinkedFiles row with a fresh LinkedFileID points
                    ' at this message's GUID and copies the attachment's URL, description, date
                    ' and employee. These rows are written at once, before daTable.Update saves
                    ' the messages. Errors are ignored, and the message is still added with
                    ' HasLinkedFiles set to -1.
                    Try
                        dr("HasLinkedFiles") = -1
                        Dim sInsertSQL As String = ""
                        sInsertSQL = "INSERT INTO LinkedFiles (LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated,EmployeeID) "
                        sInsertSQL = sInsertSQL & "VALUES ("
                        sInsertSQL = sInsertSQL & gf_AppendSQLInsertString(System.Guid.NewGuid.ToString, "GUID", Session("gs_DataProvider")) & ","
                        sInsertSQL = sInsertSQL & gf_AppendSQLInsertString(gID.ToString, "GUID", Session("gs_DataProvider")) & ","
                        sInsertSQL = sInsertSQL & gf_AppendSQLInsertString(FileAttachmentEntryType.Messaging, "Number", Session("gs_DataProvider")) & ","   'Form Type Number
                        sInsertSQL = sInsertSQL & gf_AppendSQLInsertString(drValue("FileURL"), "String", Session("gs_DataProvider")) & ","
                        sInsertSQL = sInsertSQL & gf_AppendSQLInsertString(drValue("Description"), "String", Session("gs_DataProvider")) & ","
                        sInsertSQL = sInsertSQL & gf_AppendSQLInsertString(drValue("LastUpdated"), "Date", Session("gs_DataProvider")) & ","
                        sInsertSQL = sInsertSQL & gf_AppendSQLInsertString(drValue("EmployeeID"), "String", Session("gs_DataProvider"))

                        sInsertSQL = sInsertSQL & ");"
                        gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), sInsertSQL)

                    Catch ex As Exception
                        'Nothing
                    End Try
                End If

                objTable.Rows.Add(dr)

            Next
            ' Once every message has its own link row, the temporary link row found earlier is
            ' deleted.
            If ViewState("Temp_MessageID") IsNot Nothing AndAlso ViewState("Temp_MessageID").ToString = "True" Then
                gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), "DELETE FROM LinkedFiles WHERE LinkedFileID =" & gf_AppendSQLInsertString(drValue("LinkedFileID").ToString, "GUID", Session("gs_DataProvider")) & ";")
            End If

            ' Clearing the value means the next message starts without an attachment, and
            ' cmdLinkFile_Click will create a new GUID.
            ViewState("Temp_MessageID") = Nothing
            ' Inserts all message rows in one call. A failure here goes to the Catch and shows the
            ' could-not-send alert.
            daTable.Update(objTable)
            txtMessage.Text = ""
            ' gf_DisplayUpdateAddMessage must exist in the page's client script.
            If bIsGroup Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Message_MessageCompose), "Alert Message", "<script language=Javascript> gf_DisplayUpdateAddMessage('Message sent successfully.'); </script>")
            End If

            Return True

        Catch ex As Exception
            Response.Write("<script language=javascript>alert('The message could not be sent.');</script>")
            Return False
        Finally
            daTable.Dispose()
            objTable.Dispose()
            dcBuilder.Dispose()
            ' Runs after both success and failure, but not after the early returns above the Try.
            ' It rebinds the grid and group list and refreshes the Inbox count.
            fp_FillDropDown()
        End Try

    End Function

    ''' <summary>
    ''' Reads the flags set by fp_getUserSecurityMessage, so it must run after that method. Without
    ''' the read right, the response ends with the permission text. Without the send right, both
    ''' send controls are only disabled.
    ''' </summary>
    Private Sub fp_ImplementSecurities()
        If Session("giMS_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Session("giMS_AllowSend") = False Then
            cmdSend.Enabled = False
            lnkSend.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Starts with every right allowed and each slot of bytPOSecurity at 1, then overwrites the
    ''' slots from the settings string. Rights are removed only when gb_SecurityOn is True and the
    ''' user is not SUPERVISOR. Results go to the session flags, not the return value.
    ''' </summary>
    Private Function fp_getUserSecurityMessage() As Boolean
        ' **********************************************************************************
        '   Date    : 10/1/03
        '   Descrip : This will setting the security for this screen
        ' **********************************************************************************

        Dim bytPOSecurity(3) As Byte
        Dim shtRetrivedChar As Int16

        Session("giMS_AllowRead") = True
        Session("giMS_AllowSend") = True
        Session("giMS_AllowDelete") = True

        ' initialize array
        For shtRetrivedChar = 0 To 3
            ' VB converts the string "1" to the byte value 1 implicitly.
            bytPOSecurity(shtRetrivedChar) = "1"
        Next

        Dim sSecurity As String
        'gs_ScreenID for Message screens =37
        sSecurity = gf_GetSecuritySettings(37, Session("gs_UserID"), CType(Session("cnGlobal"), System.Data.OleDb.OleDbConnection), True)

        'Load values into array
        'New |?|?||?|?||?|?
        '(1) New
        ' (2) Allow Send
        ' (3) Allow Delete
        sSecurity = sSecurity.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' The Replace runs three times because a single pass turns "|||" into "|1||". The loop
        ' reads every second character into slot position\2. For example, "0|1|1" sets slots 0 to
        ' 2 to 0, 1 and 1, so read is denied. A non-digit, or a position past slot 3, throws, and
        ' the slot keeps its value.
        For shtRetrivedChar = 0 To Len(Trim(sSecurity)) - 1 Step 2
            Try
                bytPOSecurity(shtRetrivedChar \ 2) = CType(sSecurity.Substring(shtRetrivedChar, 1), Byte)
            Catch ex As Exception
                'Nothing to do
            End Try
        Next
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper() <> "SUPERVISOR" Then
            ' Check New
            If bytPOSecurity(0) = 0 Then Session("giMS_AllowRead") = False

            ' Check Send
            If bytPOSecurity(1) = 0 Then Session("giMS_AllowSend") = False

            ' Check Delete
            If bytPOSecurity(2) = 0 Then Session("giMS_AllowDelete") = False

        End If

    End Function

    ''' <summary>
    ''' Forwards to the image-button handler with no arguments, which that handler does not use.
    ''' </summary>
    Protected Sub lnkLinkFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLinkFile.Click
        cmdLinkFile_Click(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' The temporary GUID is created once and kept in view state, so repeated attaches before
    ''' sending share it, and ff_SendMessage later looks up files under it. The script opens
    ''' FileAttach.aspx in a popup with that ID and the Messaging entry type.
    ''' </summary>
    Protected Sub cmdLinkFile_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdLinkFile.Click
        If ViewState("Temp_MessageID") Is Nothing Then
            ViewState("Temp_MessageID") = System.Guid.NewGuid
        End If
        Dim strtmp As String
        strtmp = "<script language=Javascript> var Wnd=window.open('../FileAttach/FileAttach.aspx?ID=" & ViewState("Temp_MessageID").ToString()
        strtmp = strtmp & "&Type=" & FileAttachmentEntryType.Messaging & "'"
        ' ID is the page's own Control.ID. The popup script is registered only when it is
        ' non-empty.
        If ID <> "" Then
            ClientScript.RegisterClientScriptBlock(GetType(Message_MessageCompose), "MyWin", strtmp & ",'FileAttach','status=0,top=200,left=300,toolbar=0,height=430,scrollbars=1,resizable=1, width=630');Wnd.focus()</script>")
        End If

    End Sub

#End Region

End Class
