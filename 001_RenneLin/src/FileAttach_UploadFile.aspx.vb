Imports System.Web

Partial Class FileAttach_UploadFile
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' The wait panel is hidden on every load. Only the first request copies the Type and ID
    ''' request values into ViewState, so they are still there on the postback raised by the Attach
    ''' button.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not Page.IsPostBack Then
            pnlWait.Style("display") = "none"
            ' Request("Type") searches the query string, form, cookies and server variables in
            ' turn. If none of them has the key, the stored value is Nothing.
            ViewState("EntryType") = Request("Type")
            ViewState("LinkedRecordID") = Request("ID")
        Else
            pnlWait.Style("display") = "none"
        End If

    End Sub

    ''' <summary>
    ''' Sets HasLinkedFiles on the one row of pTablename whose pFiedname equals the stored linked
    ''' record ID. GUID keys are validated and written in the literal syntax of the session's
    ''' provider. Any other key is written as a quoted string.
    ''' </summary>
    Private Sub fp_UpdateHasLinkedFiles(ByVal pTablename As String, ByVal pFiedname As String, ByVal pDataType As String)
        Dim lsSql As String = ""
        ' If no ID was stored on first load, this throws. The caller's inner Try swallows that, so
        ' the event-log entry is skipped.
        Dim lsRecordID As String = ViewState("LinkedRecordID").ToString

        If pDataType.ToUpper = "GUID" Then
            Dim lgRecordID As Guid
            ' An ID that does not parse as a GUID ends the method quietly, without an update. A
            ' parsed value is rewritten in the standard hyphenated form, so an ID sent with braces
            ' gets the braces stripped before new ones are added below.
            If Not Guid.TryParse(lsRecordID, lgRecordID) Then Exit Sub
            lsRecordID = lgRecordID.ToString

            ' JET takes a {guid {...}} literal. Every other provider gets the GUID as a braced
            ' string in single quotes.
            Select Case UCase(CStr(Session("gs_DataProvider")))
                Case "JET"
                    lsSql = "UPDATE " & pTablename & " SET HasLinkedFiles =-1 WHERE " & pFiedname & " = {guid {" & lsRecordID & "}};"
                Case Else
                    lsSql = "UPDATE " & pTablename & " SET HasLinkedFiles =-1 WHERE " & pFiedname & " = '{" & lsRecordID & "}';"
            End Select
        Else
            ' Single quotes are doubled to keep the literal intact. For example, O'Neil becomes
            ' 'O''Neil'.
            lsSql = "UPDATE " & pTablename & " SET HasLinkedFiles =-1 WHERE " & pFiedname & " = '" & lsRecordID.Replace("'", "''") & "';"
        End If


        ' The update runs on the OleDb connection kept in session, the same one used for the
        ' insert.
        ControlHoursChecker.gf_ExecuteQuery(CType(Session("CnGlobal"), OleDb.OleDbConnection), lsSql)

    End Sub


    Protected Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        ' The script is emitted into the rendered page, so the popup window closes once the
        ' browser loads the response.
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "Alert Message", "<script language=Javascript> window.close(); </script>")


    End Sub


    ''' <summary>
    ''' Saves the posted file into the session's LinkedFilePath folder under a name that does not
    ''' clash with an existing file. After that it either records a LinkedFiles row and flags the
    ''' parent record, or, for EMAIL entries, hands the saved path back to the opener window.
    ''' </summary>
    Protected Sub fp_UploadFile()
        Dim lsDirectory As String
        Dim lsFullName As String
        Dim liCount As Integer
        Dim lsFileName As String
        Dim PostedFile As HttpPostedFile
        Dim lsFilePath As String
        Dim liPosn As Integer
        Dim lsFile As String

        If myFile.PostedFile Is Nothing Then
            Exit Sub
        End If

        PostedFile = myFile.PostedFile
        ' When no file was chosen, the control posts an empty name, and nothing happens.
        If PostedFile.FileName = "" Then Exit Sub

        ' CStr of a missing session value gives an empty string, which becomes "\" below. The
        ' trailing backslash is saved back to session so that later uploads reuse the normalized
        ' path.
        lsDirectory = CStr(Session("LinkedFilePath"))
        'Make sure last character is \
        If Not lsDirectory.EndsWith("\") Then
            lsDirectory += "\"
            Session("LinkedFilePath") = lsDirectory
        End If

        ' GetFileName strips any client-side folder that a browser sends. For example,
        ' C:\docs\a.pdf becomes a.pdf.
        lsFileName = System.IO.Path.GetFileName(PostedFile.FileName)
        lsFullName = lsDirectory & lsFileName

        'Don't allow them to upload files that have no extension
        lsFile = System.IO.Path.GetExtension(lsFileName)
        If lsFile = "" Then
            Alert.Show("This file does not have a program associated with it and therefore cannot be attached.")
            Exit Sub
        End If

        lsFile = System.IO.Path.GetFileNameWithoutExtension(lsFileName)

        'Check to make sure that file is not already here. If it is, number the new name
        Do Until Not (System.IO.File.Exists(lsFullName))
            ' A counter is appended until the name is free. For example, with report.pdf and
            ' report1.pdf already present, the file is saved as report2.pdf.
            liCount = liCount + 1
            lsFileName = lsFile & CStr(liCount) & System.IO.Path.GetExtension(lsFileName)
            lsFullName = lsDirectory & lsFileName
        Loop

        Try
            ' The file is written to disk before any database work, so a failed insert still
            ' leaves the file on disk.
            PostedFile.SaveAs(lsFullName)
            If ViewState("EntryType") <> "EMAIL" Then

                Dim lsGuid As String = System.Guid.NewGuid().ToString()
                Dim lsProvider As String = CStr(Session("gs_DataProvider"))
                Dim lsLinkedRecordID As String = CStr(ViewState("LinkedRecordID"))
                Dim lsLinkedTypeID As String = CStr(ViewState("EntryType"))
                Dim lsDocLocation As String = lsFullName
                Dim lsDescription As String = "File: " & lsFileName
                Dim lsToday As String

                ' The timestamp is taken in UTC. It is quoted for SQL and wrapped in # delimiters
                ' for other providers, matching each engine's date literal syntax.
                If UCase(CStr(Session("gs_DataProvider"))) = "SQL" Then
                    lsToday = "'" & ControlHoursChecker.MakeUSDATE(Date.UtcNow, True) & "'"
                Else
                    lsToday = " #" & ControlHoursChecker.MakeUSDATE(Date.UtcNow, True) & "# "
                End If

                Dim lsSql As String = "INSERT INTO LinkedFiles (LinkedFileID,LinkedRecordID,EntryType,FileURL,Description,LastUpdated,EmployeeID) "
                lsSql = lsSql & "VALUES ("
                lsSql = lsSql & ControlHoursChecker.gf_AppendSQLInsertString(lsGuid, "GUID", lsProvider) & ","
                ' These entry types are the same ones that fp_UpdateHasLinkedFiles is later called
                ' with "GUID" for, so their record ID is inserted as a GUID. All other types
                ' insert it as a string.
                Select Case ViewState("EntryType")   'This switch is needed because I forget to set the method parametes for Keys as Integers (3/29/11)
                    Case 1, 2, 8, 9, 10, 16, 17, 18
                        lsSql = lsSql & ControlHoursChecker.gf_AppendSQLInsertString(lsLinkedRecordID, "GUID", lsProvider) & ","
                    Case Else
                        lsSql = lsSql & ControlHoursChecker.gf_AppendSQLInsertString(lsLinkedRecordID, "String", lsProvider) & ","
                End Select
                lsSql = lsSql & ControlHoursChecker.gf_AppendSQLInsertString(lsLinkedTypeID, "Number", lsProvider) & ","
                lsSql = lsSql & ControlHoursChecker.gf_AppendSQLInsertString(lsDocLocation, "String", lsProvider) & ","
                lsSql = lsSql & ControlHoursChecker.gf_AppendSQLInsertString(lsDescription, "String", lsProvider) & ","
                lsSql = lsSql & lsToday & ","
                lsSql = lsSql & ControlHoursChecker.gf_AppendSQLInsertString(CStr(Session("gs_UserID")), "String", lsProvider)
                lsSql = lsSql & ");"

                Try
                    Dim lsResult As String
                    lsResult = CStr(ControlHoursChecker.gf_ExecuteQuery(CType(Session("CnGlobal"), OleDb.OleDbConnection), lsSql))

                    ' A result of "0" is treated as no row inserted. In that case the parent
                    ' record is not flagged and nothing is logged.
                    If lsResult <> "0" Then
                        ' Maps each entry type code to its parent table and key column. Codes 5
                        ' and 6 both flag Employee, and codes 13 and 14 both flag Budget. A code
                        ' that is not listed skips the flag update but is still logged.
                        Select Case ViewState("EntryType")
                            Case 1
                                fp_UpdateHasLinkedFiles("ExpenseLog", "ELID", "GUID")
                            Case 2
                                fp_UpdateHasLinkedFiles("TimeEntry", "TEID", "GUID")
                            Case 3
                                fp_UpdateHasLinkedFiles("Project", "ProjectID", "String")
                            Case 4
                                fp_UpdateHasLinkedFiles("Client", "ClientID", "String")
                            Case 5
                                fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                            Case 6
                                fp_UpdateHasLinkedFiles("Employee", "EmployeeID", "String")
                            Case 7
                                fp_UpdateHasLinkedFiles("VendorBill", "VendorBillID", "String")
                            Case 8
                                fp_UpdateHasLinkedFiles("PurchasePrder", "POID", "GUID")
                            Case 9
                                fp_UpdateHasLinkedFiles("TransactionTable", "TransactionID", "GUID")
                            Case 10
                                fp_UpdateHasLinkedFiles("Payment", "PayID", "GUID")
                            Case 11
                                fp_UpdateHasLinkedFiles("FeeSchedule", "FSID", "String")
                            Case 12
                                fp_UpdateHasLinkedFiles("FeeScheduleExp", "FSExpID", "String")
                            Case 13
                                fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                            Case 14
                                fp_UpdateHasLinkedFiles("Budget", "BudgetID", "String")
                            Case 15
                                fp_UpdateHasLinkedFiles("ClientContact", "CliConID", "String")
                            Case 16
                                fp_UpdateHasLinkedFiles("MessageTable", "MessageID", "GUID")
                            Case 17 'Project Logs
                                fp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "GUID")
                            Case 18
                                fp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID")
                            Case 19
                                fp_UpdateHasLinkedFiles("Activity", "ActivityID", "String")
                            Case 20
                                fp_UpdateHasLinkedFiles("Expense", "ExpID", "String")

                        End Select

                        ' Logs the new attachment under the current user with its final, possibly
                        ' renumbered, file name.
                        ControlHoursChecker.WriteToEventLogFile(Session("gs_UserID").ToString, "Link Files", "New", lsFileName)
                    End If
                Catch ex As Exception

                End Try
            Else
                'Internal EMail
                Dim lsTemp As String
                ' Backslashes in the saved path are replaced with %2F before the path is passed to
                ' the opener page.
                lsTemp = lsFullName.Replace("\", "%2F")
                ' The script closes the popup, puts the path into the opener's AttachmentTempName
                ' field and calls the opener's RefreshOpener. JavaScriptStringEncode escapes
                ' quotes in the path so it cannot break out of the string literal.
                Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_UploadFile), "MyWin", "<script language=Javascript>window.close(); try{ window.opener.document.getElementById('AttachmentTempName').value='" & HttpUtility.JavaScriptStringEncode(lsTemp) & "';window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            End If
            ' Leaves the method after a successful save. If SaveAs throws, the outer Catch
            ' swallows the error instead.
            Exit Sub
        Catch ex As Exception

        End Try

    End Sub

    Protected Sub cmdAttach_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdAttach.Click
        ' The Attach button is the only caller of the upload routine in this page.
        fp_UploadFile()
    End Sub
End Class
