#Region "Imports statements"
Imports System.IO
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.Page
Imports System.Data
Imports System.Data.OleDb
#End Region

Partial Class FileAttach_FileAttach
    Inherits System.Web.UI.Page

#Region "Local variable declarations"

    Dim dtNew As New DataTable()

#End Region

#Region "Page Load"

'************************************************************************************************
' Procedure:            Page_Load
' Description:        
' Created:                
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e      - Provides a reference to an EventArgs object that contains 
'                                the event data.
' Returns:              None
'
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Session("MainSecurity_FileAttach") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        If Page.IsPostBack = False Then

            '--- Check if the user has Deny or Read+ rights
            fp_getUserSecurity()
            fp_ImplementSecurities()

            If Request("FID") <> "" Then
                Dim context As HttpContext = HttpContext.Current
                pnlTB.Visible = False
                gridFileAttach.Visible = False

                ' Accept only a well-formed file id
                Dim sFileID As String = ""
                Dim gFileID As Guid
                If Guid.TryParse(Request("FID"), gFileID) Then sFileID = gFileID.ToString()

                ' Select the file name from the incoming track record
                Dim sSQLSelect As String = "SELECT FileURL FROM LinkedFiles "
                If Session("gs_DataProvider") = "SQL" Then
                    sSQLSelect = sSQLSelect & "WHERE LinkedFileID = '{" & sFileID & "}';"
                Else
                    sSQLSelect = sSQLSelect & "WHERE LinkedFileID = {guid {" & sFileID & "}};"
                End If

                Dim sFileName As String = ""
                If CType(Session("cnGlobal"), OleDbConnection) IsNot Nothing AndAlso sFileID <> "" Then
                    sFileName = gf_ExecuteQueryScalar(sSQLSelect, CType(Session("cnGlobal"), OleDbConnection))
                End If

                If sFileName <> "" Then
                    Dim sPathFileName As String

                    If File.Exists(sFileName) = True Then
                        sPathFileName = sFileName
                    Else
                        sFileName = sFileName.Substring(sFileName.LastIndexOf("\") + 1)
                        Dim sLinkFilesLoc As String = Session("LinkedFilePath")
                        If Not sLinkFilesLoc.EndsWith("\") Then
                            sLinkFilesLoc = sLinkFilesLoc & "\"
                            Session("LinkedFilePath") = sLinkFilesLoc
                        End If
                        sPathFileName = Session("LinkedFilePath") & sFileName
                    End If

                    context.Response.ContentType = fp_GetContentType(sPathFileName)

                    'Write the file directly to the HTTP output stream.
                    If File.Exists(sPathFileName) = True Then
                        context.Response.TransmitFile(sPathFileName)
                        context.Response.End()
                    Else
                        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), _
                                                "File Not Found", _
                                                "<script language=Javascript> " & _
                                                "alert('The web server cannot locate this file.' ); " & _
                                                "</script>")
                    End If
                End If

            Else
                fp_DefineGridDataTable()
                ViewState("EntryType") = Request("Type")
                ViewState("LinkedRecordID") = Request("ID")
                fp_GetData(ViewState("EntryType"), ViewState("LinkedRecordID"), "LastUpdated", "DESC")
                fp_SetControlAttributes()
            End If
        End If

    End Sub

    Private Function fp_GetContentType(ByVal pFile As String) As String
        Dim sExtension As String = pFile.Substring(pFile.LastIndexOf(".") + 1)
        Dim sContentType As String
        Select Case sExtension.ToLower()

            Case "xls", "xlsx"
                sContentType = "application/vnd.ms-excel"
            Case "doc", "docx"
                sContentType = "application/msword"
            Case "ppt", "pptx"
                sContentType = "application/vnd.ms-powerpoint"
            Case "pdf"
                sContentType = "application/pdf"
            Case "jpg", "jpeg"
                sContentType = "image/jpeg"
            Case "gif"
                sContentType = "image/gif"
            Case "ico"
                sContentType = "image/vnd.microsoft.icon"
            Case "zip"
                sContentType = "text/plain"
            Case "png"
                sContentType = "image/x-png"
            Case "bmp"
                sContentType = "image/x-xbitmap"
            Case "rtf"
                sContentType = "image/richtext"
            Case "htm", "html"
                sContentType = "image/html"
            Case "wav"
                sContentType = "audio/wav"
            Case "avi"
                sContentType = "video/avi"
            Case "mpeg", "mp3", "mp4"
                sContentType = "video/mpeg"
            Case Else
                sContentType = "text/plain"

        End Select

        Return sContentType

    End Function

#End Region

#Region "Local Sub Procedures"

'************************************************************************************************
' Procedure:            fp_DefineGridDataTable
' Description:        
' Created:            
' Parameters:           None
' Returns:              None
'
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Private Sub fp_DefineGridDataTable()

        dtNew.Columns.Add("FileName")
        dtNew.Columns.Add("Location")
        dtNew.Columns.Add("Description")
        dtNew.Columns.Add("LastUpdated", System.Type.GetType("System.DateTime"))
        dtNew.Columns.Add("LinkedFileID")
        dtNew.Columns.Add("LinkedRecordID")
        dtNew.Columns.Add("EntryType", System.Type.GetType("System.Int16"))
        dtNew.Columns.Add("FileURL")
        dtNew.Columns.Add("IsDirty", System.Type.GetType("System.Int16"))

    End Sub

'************************************************************************************************
' Procedure:            fp_BuildDataset
' Description:        Fill the grid's data table with data
' Created:            
' Parameters:           pdt - table of linked file records
' Returns:              None
'
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Private Sub fp_BuildDataset(ByVal pdt As DataTable)

        If Not dtNew Is Nothing Then
            If dtNew.Rows.Count > 0 Then dtNew.Clear()
        End If

        For i As Integer = 0 To pdt.Rows.Count - 1
            Dim sFileURL As String = ""
            Dim dtrNew As DataRow = dtNew.NewRow

            If Not IsDBNull(pdt.Rows(i)("Description")) Then dtrNew("Description") = pdt.Rows(i)("Description") & ""
            If Not IsDBNull(pdt.Rows(i)("LastUpdated")) Then dtrNew("LastUpdated") = pdt.Rows(i)("LastUpdated")
            If Not IsDBNull(pdt.Rows(i)("LinkedFileID")) Then dtrNew("LinkedFileID") = pdt.Rows(i)("LinkedFileID").ToString
            If Not IsDBNull(pdt.Rows(i)("LinkedRecordID")) Then dtrNew("LinkedRecordID") = pdt.Rows(i)("LinkedRecordID") & ""
            dtrNew("EntryType") = ViewState("EntryType")
            If Not IsDBNull(pdt.Rows(i)("FileURL")) Then sFileURL = pdt.Rows(i)("FileURL") & ""
            dtrNew("FileURL") = sFileURL
            If sFileURL <> "" Then
                dtrNew("FileName") = sFileURL.Substring(sFileURL.LastIndexOf("\") + 1)
                dtrNew("Location") = sFileURL.Substring(0, sFileURL.LastIndexOf("\"))
            End If
            dtrNew("IsDirty") = 0

            dtNew.Rows.Add(dtrNew)
        Next

    End Sub


'************************************************************************************************
' Procedure:            fp_GetData
' Description:        
' Created:              
' Parameters:           pEntryType - type of the record the files belong to.
'                       pLinkedRecordID - record reference to get all files related to it.
'                       SortField - field by which to sort the grid
'                       SortDirection - sort direction
' Returns:              None
'
' Modification history:
'
' Date      By      Reason
'************************************************************************************************
    Private Sub fp_GetData(ByVal pEntryType As Integer, Optional ByVal pLinkedRecordID As String = "", _
                           Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")

        ' Build SQL string for retrieving records
        Dim sSql As String

        sSql = "SELECT LinkedFileID, LinkedRecordID, EntryType, "

        sSql = sSql & "FileURL, Description, LastUpdated FROM LinkedFiles "

        sSql = sSql & "WHERE (EntryType = " & pEntryType & ") "

        Select Case pEntryType

            Case 1, 2, 8, 9, 10, 16, 17, 18
                sSql += "AND (LinkedRecordID = " & gf_AppendSQLInsertString(pLinkedRecordID, "GUID", Session("gs_DataProvider")) & ");"

            Case Else
                sSql = sSql & "AND (LinkedRecordID = '" & Replace(pLinkedRecordID, "'", "''") & "');"

        End Select

        Dim dt As DataTable

        dt = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), sSql, 1, 100, Session("MaximumRecords"), True)

        If Not dt Is Nothing Then
            If dt.Rows.Count > 0 Then
                fp_BuildDataset(dt)
                pnlMsg.Visible = False
                gridFileAttach.Visible = True
            Else
                fp_BuildDataset(dt)
                pnlMsg.Visible = True
                gridFileAttach.Visible = False
            End If
        Else

            If Not dtNew Is Nothing Then
                If dtNew.Rows.Count > 0 Then dtNew.Clear()
            End If

            gridFileAttach.Visible = False
            pnlMsg.Visible = True
        End If

        dtNew.DefaultView.Sort = "" & SortField & " " & SortDirection

        gridFileAttach.DataSource = dtNew.DefaultView
        gridFileAttach.Columns(4).Visible = True

        gridFileAttach.DataBind()
        gridFileAttach.Columns(4).Visible = False

    End Sub

'************************************************************************************************
' Procedure:            gridFileAttach_RowDataBound
'
' Description:          
' Created:                        
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e - Provides a reference to an GridViewRowEventArgs object that 
'                           contains all the event data.
' Returns:             
'       
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub gridFileAttach_RowDataBound(ByVal sender As Object, ByVal e As GridViewRowEventArgs) _
        Handles gridFileAttach.RowDataBound

        If e.Row.RowType = DataControlRowType.DataRow Then

            Dim sID As String = e.Row.Cells(4).Text

            If Not e.Row.FindControl("FileLink") Is Nothing Then
                CType(e.Row.FindControl("FileLink"), HyperLink).NavigateUrl = "FileAttach.aspx?FID=" & sID
            End If

        End If

    End Sub

'************************************************************************************************
' Procedure:           fp_SetControlAttributes
'
' Description:       
' Created:                           
' Parameters:           
'
' Returns:             
'       
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Private Sub fp_SetControlAttributes()

        ' Set attributes of various menubar controls

        Dim strAttributes As String

        ' Attributes for cmdNew and lnkNew server controls
        strAttributes = "JavaScript:var Nwnd= window.open('UploadFile.aspx?ID=" & Server.UrlEncode(ViewState("LinkedRecordID")) & "&Type=" & ViewState("EntryType") & "'"
        strAttributes = strAttributes & ",'FileUpload',"

        strAttributes = strAttributes & "'status=0,top=200,left=300,toolbar=0,scrollbars=0,resizable=0,width=460, "
        strAttributes = strAttributes & "Height = 220 '); Nwnd.focus();return false;"

        cmdNew.Attributes.Add("onclick", strAttributes)
        lnkNew.Attributes.Add("onclick", strAttributes)

        ' Attributes for lnkHelp server control
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/utilities/link_files.htm',false)")

    End Sub

'************************************************************************************************
' Procedure:            gridFileAttach_RowDeleting
'
' Description:          Performs actual deletion of the record.
' Created:        
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e - Provides a reference to an GridViewDeleteEventArgs object       
' Returns:             
'       
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub gridFileAttach_RowDeleting(ByVal sender As Object, ByVal e As GridViewDeleteEventArgs) _
        Handles gridFileAttach.RowDeleting

        Dim sSQLUpdate As String
        Dim sMsgText As String

        ' Get the unique id from the grid; accept only a well-formed file id
        Dim sID As String = ""
        Dim gID As Guid
        If Guid.TryParse(gridFileAttach.Rows(e.RowIndex).Cells(4).Text, gID) Then sID = gID.ToString()

        If sID <> "" Then

            ' Build the sql string
            sSQLUpdate = "DELETE FROM LinkedFiles "
            If Session("gs_DataProvider") = "SQL" Then
                sSQLUpdate = sSQLUpdate & "WHERE LinkedFileID = '{" & sID & "}';"
            Else
                sSQLUpdate = sSQLUpdate & "WHERE LinkedFileID = {guid {" & sID & "}};"
            End If

            sMsgText = gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), sSQLUpdate)

            If gridFileAttach.Rows.Count = 1 And sMsgText = "1" Then
                ' This is the last remaining file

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
                    Case 17
                        fp_UpdateHasLinkedFiles("ProjectJournal", "JournalID", "GUID")
                    Case 18
                        fp_UpdateHasLinkedFiles("PTORequests", "PTOID", "GUID")
                    Case 19
                        fp_UpdateHasLinkedFiles("Activity", "ActivityID", "String")
                    Case 20
                        fp_UpdateHasLinkedFiles("Expense", "ExpID", "String")
                End Select

            End If

            ' Write to the events file.
            WriteToEventLogFile(Session("gs_UserID").ToString, "Link Files", "Delete", CType(gridFileAttach.Rows(e.RowIndex).Cells(0).FindControl("txtDescription"), TextBox).Text)

            fp_Refresh("LastUpdated", "DESC")

        End If


    End Sub

'************************************************************************************************
' Procedure:            gridFileAttach_SelectedIndexChanged
'
' Description:          Occurs when a user clicks a row in the grid
' Created:              05/17/06        
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e - Provides a reference to an EventArgs object   
' Returns:             
'       
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub gridFileAttach_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) _
        Handles gridFileAttach.SelectedIndexChanged


        If Not gridFileAttach.SelectedRow Is Nothing Then

            Dim sID As String = ""
            Dim gID As Guid
            If Guid.TryParse(gridFileAttach.SelectedRow.Cells(4).Text, gID) Then sID = gID.ToString()
            Dim sDesc As String = CType(gridFileAttach.SelectedRow.FindControl("txtDescription"), TextBox).Text

            ' Update the description of the selected file
            If sID <> "" Then

                ' Build the sql string
                Dim sSQLUpdate As String

                '*****************************************************************
                ' Update Files
                '
                If sDesc = "" Then
                    sSQLUpdate = "UPDATE LinkedFiles SET Description = NULL "
                Else
                    sSQLUpdate = "UPDATE LinkedFiles SET Description = '" & gf_CleanString(sDesc) & "' "
                End If

                If Session("gs_DataProvider") = "SQL" Then
                    sSQLUpdate = sSQLUpdate & "WHERE LinkedFileID = '{" & sID & "}';"
                Else
                    sSQLUpdate = sSQLUpdate & "WHERE LinkedFileID = {guid {" & sID & "}};"
                End If

                If CType(Session("CnGlobal"), OleDbConnection) IsNot Nothing Then
                    gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), sSQLUpdate)
                End If

                fp_Refresh("LastUpdated", "DESC")

            End If
        End If

    End Sub


'************************************************************************************************
' Procedure:            cmdRefresh_Click
'
' Description:          Occurs when the user clicks the Refresh button. This procedure refreshes
'                       the display.
' Created:              
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e - Provides a reference to an EventArgs object.
' Returns:             
'       
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub cmdRefresh_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) _
        Handles cmdRefresh.Click

        fp_Refresh("LastUpdated", "DESC")

    End Sub

'************************************************************************************************
' Procedure:            fp_Refresh
'
' Description:          Rebuilds the grid table and reloads the files of the current record
' Created:              
' Parameters:           SortField - field by which to sort the grid
'                       SortDirection - sort direction
' Returns:             
'       
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Private Sub fp_Refresh(Optional ByVal SortField As String = "LastUpdated", Optional ByVal SortDirection As String = "DESC")

        fp_DefineGridDataTable()
        fp_GetData(ViewState("EntryType"), ViewState("LinkedRecordID"), SortField, SortDirection)

    End Sub

'************************************************************************************************
' Procedure:            lnkRefresh_Click
'
' Description:          Occurs when the user clicks the Refresh link in the NavBar. This 
'                       procedure refreshes the display.
' 
' Created:              05/17/06        
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e - Provides a reference to an EventArgs object  
' Returns:             
'   
'
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub lnkRefresh_Click(ByVal sender As Object, ByVal e As EventArgs) _
        Handles lnkRefresh.Click

        fp_Refresh("LastUpdated", "DESC")
    End Sub

'************************************************************************************************
' Procedure:            gridFileAttach_Sorting
'
' Description:          Occurs when user clicks the grid header to reorder grid according
'                       to that field
' Created:              05/17/06        
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e - Provides a reference to a GridViewSortEventArgs object that
'                           contains all the event data.
'                      
' Returns:              None     
'
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub gridFileAttach_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) _
        Handles gridFileAttach.Sorting

        Dim sSortDirection As String

        If ViewState("LastSortDirection") = "ASC" Then
            sSortDirection = "DESC"
            ViewState("LastSortDirection") = "DESC"
        Else
            sSortDirection = "ASC"
            ViewState("LastSortDirection") = "ASC"
        End If

        Dim sSortField As String = e.SortExpression
        fp_Refresh(sSortField, sSortDirection)

    End Sub

'************************************************************************************************
' Procedure:            lnkClose_Click
'
' Description:          Occurs when user clicks the Close text link in the menubar; closes the 
'                       window
' Created:              05/17/06        
' Parameters:           sender - Provides a reference to the object that raised the event.
'                       e - Provides a reference to an EventArgs object
' Returns:             
'        
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles lnkClose.Click

        fp_Close()

    End Sub

'************************************************************************************************
' Procedure:            fp_Close
'
' Description:          Closes the current pop-up window
' Created:              05/17/06        
' Parameters:                     
' Returns:             
'        
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Private Sub fp_Close()
        ' Close the pop-up window
        Page.ClientScript.RegisterClientScriptBlock(GetType(FileAttach_FileAttach), _
            "Alert Message", "<script language=Javascript> " & _
                "window.close(); " & _
                "</script>")
    End Sub

'************************************************************************************************
' Procedure:            cmdClose_Click
'
' Description:          Occurs when user clicks the Back arrow button in the toolbar; performs
'                       the same action as if the user clicked the Close link in the menubar
' Created:              05/17/06        
' Parameters:                     
' Returns:             
'        
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) _
            Handles cmdClose.Click


        fp_Close()

    End Sub

'************************************************************************************************
' Procedure:            fp_UpdateHasLinkedFiles
'
' Description:          Updates HasLinkedFiles field of the source table when no more files are
'                       available for the record
' Created:              05/17/06        
' Parameters:                     
' Returns:             
'        
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Private Sub fp_UpdateHasLinkedFiles( _
        ByVal pTablename As String, _
        ByVal pFiedname As String, _
        ByVal pDataType As String)

        Dim sSQL As String = ""

        If pDataType.ToUpper = "GUID" Then
            Dim gRecordID As Guid
            If Not Guid.TryParse(ViewState("LinkedRecordID").ToString, gRecordID) Then Exit Sub
            Dim sRecordID As String = gRecordID.ToString()
            If UCase(Session("gs_DataProvider")) = "JET" Then
                sSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = {guid {" & sRecordID & "}};"
            Else
                sSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '{" & sRecordID & "}';"
            End If
        Else
            sSQL = "UPDATE " & pTablename & " SET HasLinkedFiles =0 WHERE " & pFiedname & " = '" & ViewState("LinkedRecordID").ToString.Replace("'", "''") & "';"
        End If


        gf_ExecuteQuery(CType(Session("CnGlobal"), OleDbConnection), sSQL)

    End Sub

'************************************************************************************************
' Procedure:       fp_getUserSecurity
' Description:     get user security settings
' Created:         05/21/06
' Parameters:      
' Returns:          
'        
' Modification history:
'
' Date      By      Reason
'************************************************************************************************

    Private Function fp_getUserSecurity() As Boolean

        Dim sSecurityString As String
        Dim bFlags(4) As Byte
        Dim i As Short
        Dim ctr As Short

        ' Set the defaults to true; this takes care of development mode
        Session("giLF_AllowRead") = True
        Session("giLF_AllowUpdate") = True
        Session("giLF_AllowDelete") = True
        Session("giLF_AllowReadOthers") = True

        For i = 0 To 4
            bFlags(i) = "1"
        Next i

        sSecurityString = gf_GetSecuritySettings(51, Session("gs_UserID"), Session("cnGlobal"), True)
        sSecurityString = sSecurityString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|") ' Fill in missing flags

        For i = 0 To Len(Trim(sSecurityString)) - 1 Step 2
            Try
                bFlags(ctr) = sSecurityString.Substring(i, 1)
            Catch
            End Try
            ctr = CShort(ctr + 1)

        Next

        ' Apply the flags only when securities are on and the user is not the supervisor
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            If bFlags(0) = 0 Then Session("giLF_AllowRead") = False
            If bFlags(1) = 0 Then Session("giLF_AllowUpdate") = False
            If bFlags(2) = 0 Then Session("giLF_AllowDelete") = False
            If bFlags(3) = 0 Then Session("giLF_AllowReadOthers") = False

        End If

    End Function

    Private Sub fp_ImplementSecurities()

        ' Stop if the user may not read linked files
        If Session("giLF_AllowRead") = False Then

            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Implement delete control
        If Session("giLF_AllowDelete") = False Then gridFileAttach.Columns(9).Visible = False

    End Sub

#End Region
End Class
