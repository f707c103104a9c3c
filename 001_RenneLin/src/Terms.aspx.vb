Imports System.Data
Imports System.Data.OleDb
Imports System.Text
Imports System.Web
Imports System.Web.SessionState
Imports System.Web.UI.WebControls

Partial Public Class Terms
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Each request is checked in a fixed order: the session check, then the page-level permission
    ''' check, then the first-load setup. The session counts as expired when the ID stored in it
    ''' does not match the current SessionID, and Response.End stops the page before any grid work.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here   
        If Session("ID") <> Session.SessionID Then
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        ' This page-level flag is checked before the finer giTR_ rights, so a user without it gets
        ' only the permission message and an ended response.
        If Session("MainSecurity_Terms") = False Then

            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If

        ' On first load the order matters: fp_getUserSecurityTerms fills the giTR_ session flags,
        ' fp_ImplementSecurities reads them, and BindGrid runs last so that ItemDataBound can
        ' apply the same flags to each row.
        If Page.IsPostBack = False Then
            fp_getUserSecurityTerms(Session("gs_UserID"))
            fp_ImplementSecurities()
            lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/terms/terms.htm',1)")
            BindGrid()
        End If
        ' Clicking the search box empties it, and each keypress goes through the client function
        ' myAlphaNumericOnly, which can veto the key by returning false.
        txtFind.Attributes.Add("onclick", "javascript:document.getElementById('txtFind').value='';")
        txtFind.Attributes.Add("onkeypress", "javascript:return myAlphaNumericOnly(event)")

    End Sub

    ''' <summary>
    ''' Leaving edit mode restores the footer add row, but only when the user may add. The rebind is
    ''' needed so that the row redraws in read-only form.
    ''' </summary>
    Protected Sub gridTerm_CancelCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.CancelCommand
        gridTerm.EditItemIndex = -1
        gridTerm.ShowFooter = Session("giTR_AllowAddNew")
        BindGrid()
    End Sub

    ''' <summary>
    ''' The TermID goes into session because fp_termDelete takes no arguments and reads the key from
    ''' there.
    ''' </summary>
    Protected Sub gridTerm_DeleteCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.DeleteCommand
        Session("TermID") = CType(e.Item.FindControl("lblTermID"), Label).Text
        fp_termDelete()
    End Sub

    ''' <summary>
    ''' The footer is hidden so that the add row and the edit row never show together.
    ''' </summary>
    Protected Sub gridTerm_EditCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.EditCommand
        Dim EditIndex As Integer
        gridTerm.ShowFooter = False
        'get the row index to edit the appropriate row of grid
        gridTerm.EditItemIndex = e.Item.ItemIndex
        EditIndex = gridTerm.EditItemIndex + 2
        ' The grid is rebound before Items(EditItemIndex) is read, because only a fresh bind
        ' builds the edit template that holds txtEditName. TermName is kept in session so that the
        ' update can tell whether the name changed.
        BindGrid()
        Session("TermID") = CType(gridTerm.Items(gridTerm.EditItemIndex).FindControl("lblTermID"), Label).Text.Trim
        Session("TermName") = CType(gridTerm.Items(gridTerm.EditItemIndex).FindControl("txtEditName"), TextBox).Text.Trim
    End Sub

    ''' <summary>
    ''' ItemCommand fires for every grid command, but only INSERT (compared in upper case) from the
    ''' footer is handled here. Edit, update, delete and cancel have their own handlers.
    ''' </summary>
    Protected Sub gridTerm_ItemCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.ItemCommand
        If e.CommandName.ToUpper = "INSERT" Then
            fp_saveTerm(source, e)
        End If
    End Sub

    ''' <summary>
    ''' For data rows, returning false from the confirm dialog cancels the delete postback. Cell 4
    ''' is enabled only with the delete right and cell 3 only with the update right.
    ''' </summary>
    Protected Sub gridTerm_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.DataGridItemEventArgs) Handles gridTerm.ItemDataBound
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.EditItem Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim imgDelete As ImageButton
            imgDelete = e.Item.FindControl("imgDeleteButton")
            imgDelete.Attributes.Add("onclick", "javascript: return confirm('Are you sure you want to delete this record?');")
            e.Item.Cells(4).Enabled = Session("giTR_AllowDelete")
            e.Item.Cells(3).Enabled = Session("giTR_AllowUpdate")
        End If
        '----------Determine Focus------------------
        If e.Item.ItemType = ListItemType.Footer Then
            e.Item.Cells(4).Enabled = Session("giTR_AllowAddNew")
            Me.ViewState("TermsSetFocus") = CType(e.Item.FindControl("txtNewName"), TextBox).ClientID
        End If

    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' The close button only registers a client call to LogoutNavigator(false); lnkClose does
        ' the same.
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub

    ''' <summary>
    ''' The search text becomes the SQL tail that BindGrid appends after "SELECT * FROM TermsTable
    ''' ", with quotes doubled. For example, O'Neil gives " where [Name] like '%O''Neil%' order by
    ''' Name". An empty box reloads the full sorted list.
    ''' </summary>
    Protected Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        If txtFind.Text = "" Then
            BindGrid()
        Else
            BindGrid(" where [Name] like '%" & txtFind.Text.Replace("'", "''") & "%' order by Name")
        End If
        ' When nothing matches, the user is alerted and the full list is bound again so that the
        ' grid does not stay empty.
        If gridTerm.Items.Count = 0 Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Term seems not to be in the list' ;alert('Term seems not to be in the list'); </script>")
            BindGrid()
        End If
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkClose.Click
        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> LogoutNavigator(false); </script>")
    End Sub

    ''' <summary>
    ''' The help link href is set again on every request, postbacks included, while Page_Load sets
    ''' it only on first load.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/project_management/terms/terms.htm',1);")
    End Sub

    Protected Sub cmdPrint_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdPrint.Click
        ' The Terms report opens without changing the grid. TermsSetFocus is set to DoNotFocus in
        ' place of a control's client ID.
        gp_OpenReport("Terms", Session, Page, False, False)
        Me.ViewState("TermsSetFocus") = "DoNotFocus"
    End Sub

    Protected Sub lnkPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lnkPrint.Click
        gp_OpenReport("Terms", Session, Page, False, False)
        Me.ViewState("TermsSetFocus") = "DoNotFocus"
    End Sub

    ''' <summary>
    ''' When the new name equals the stored TermName ignoring case, the duplicate check is skipped,
    ''' because the row being edited would match itself. For example, renaming "Net 30" to "NET 30"
    ''' goes straight to fp_termUpdate.
    ''' </summary>
    Protected Sub gridTerm_UpdateCommand(ByVal source As Object, ByVal e As System.Web.UI.WebControls.DataGridCommandEventArgs) Handles gridTerm.UpdateCommand
        Dim UpdateTermName As String = CType(e.Item.FindControl("txtEditName"), TextBox).Text
        If UpdateTermName.ToLower = Session("TermName").ToString.ToLower Then
            fp_termUpdate(source, e)
        Else
            If Not ff_IsDuplicateTermName(UpdateTermName) Then
                fp_termUpdate(source, e)
            End If
        End If
    End Sub

#Region "Form Level Procedures and Functions"

    ''' <summary>
    ''' With no read right the response ends here. Without the print right both print controls are
    ''' disabled. Update, delete and add rights take effect through the grid handlers that read the
    ''' same session flags.
    ''' </summary>
    Private Sub fp_ImplementSecurities()

        If Session("giTR_AllowRead") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        If Session("giTR_AllowUpdate") = False Then
        End If
        If Session("giTR_AllowDelete") = False Then
        End If
        If Session("giTR_AllowAddNew") = False Then
        End If
        If Session("giTR_AllowPrint") = False Then
            cmdPrint.Enabled = False
            lnkPrint.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' sortfield is the whole tail of the query, not just a column name: the default sorts by Name,
    ''' and cmdFind passes a WHERE clause as well. The query runs on the session connection
    ''' cnGlobal.
    ''' </summary>
    Private Sub BindGrid(Optional ByVal sortfield As String = "ORDER BY Name;")
        Try

            Dim dtTerms As New DataTable
            Dim sSQLString As String = String.Empty
            'Fill The Terms Grid
            sSQLString = "SELECT * FROM TermsTable " & sortfield
            Dim adTerm As New OleDbDataAdapter(sSQLString, CType(Session("cnGlobal"), OleDbConnection))
            adTerm.Fill(dtTerms)
            gridTerm.DataSource = dtTerms
            gridTerm.DataBind()
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Bind Error", "<script language=Javascript> alert('Unable to load the terms list.') ; </script>")
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Every right starts as allowed, and each of the six slots defaults to 1, so a missing or
    ''' unreadable value in the settings string grants that right.
    ''' </summary>
    Private Function fp_getUserSecurityTerms(ByVal UID As String) As Boolean


        Dim bytGroupRight(5) As Byte
        Session("giTR_AllowRead") = True
        Session("giTR_AllowUpdate") = True
        Session("giTR_AllowDelete") = True
        Session("giTR_AllowAddNew") = True
        Session("giTR_AllowPrint") = True
        For i As Short = 0 To 5
            bytGroupRight(i) = "1"
        Next i

        ' The settings for area 38 come back as single-character values separated by pipes.
        Dim sSecuritySettings As String = gf_GetSecuritySettings(38, Session("gs_UserID"), CType(Session("cnGlobal"), OleDbConnection), True)

        ' Replace does not overlap matches, so each pass fills only every other empty slot. For
        ' example, "0|||1" becomes "0|1||1" and then "0|1|1|1"; three passes cover longer runs of
        ' empty values.
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

        Dim bytIndex As Integer = 0
        ' The loop reads every second character, the value positions. For example, "1|0|1|1|0"
        ' gives rights 1,0,1,1,0. A character that does not convert to Byte is skipped by the
        ' empty Catch, keeping the default 1, but bytIndex still moves on.
        For i As Short = 0 To CType(Len(Trim(sSecuritySettings)) - 1, Short) Step 2
            Try
                bytGroupRight(bytIndex) = CType(sSecuritySettings.Substring(i, 1), Byte)
            Catch
            End Try
            bytIndex += 1
        Next i


        'Here we check the flag whether the  User Level Security is ON or OFF
        'and test the permision for master supervisor
        If Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then

            ' Slots 0 to 4 map in order to read, update, delete, add and print, and a 0 in a slot
            ' turns its flag off.
            If bytGroupRight(0) = 0 Then
                Session("giTR_AllowRead") = False
            End If

            If bytGroupRight(1) = 0 Then
                Session("giTR_AllowUpdate") = False
            End If

            If bytGroupRight(2) = 0 Then
                Session("giTR_AllowDelete") = False
            End If

            If bytGroupRight(3) = 0 Then
                Session("giTR_AllowAddNew") = False
            End If


            If bytGroupRight(4) = 0 Then
                Session("giTR_AllowPrint") = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Besides clearing the search box, this applies the permission checks again, so a lost read
    ''' right still ends the response.
    ''' </summary>
    Public Sub fp_clearTextBoxes()
        txtFind.Text = ""
        fp_ImplementSecurities()
    End Sub

    Private Sub fp_saveTerm(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)

        ' Validation runs in order: both fields required, the grace value convertible by CInt, the
        ' range 0 to 365, then a unique name. Each failure alerts the user and exits without
        ' saving.
        Dim TermGraceValue As String = CType(e.Item.FindControl("txtNewDays"), TextBox).Text
        Dim NewTermName As String = CType(e.Item.FindControl("txtNewName"), TextBox).Text


        If TermGraceValue.Trim = "" Or NewTermName.Trim = "" Then
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter all the required fields.') ; </script>")
            CType(e.Item.FindControl("txtNewName"), TextBox).Focus()
            Exit Sub
        Else
            Try
                ' CInt only shows that the text converts to a number. For example, "abc" throws,
                ' the days box is cleared and the user is alerted.
                Dim i As Integer = CInt(TermGraceValue)   ''Check only for integer error Entry.
            Catch ex As Exception
                CType(e.Item.FindControl("txtNewDays"), TextBox).Text = ""

                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter valid number.') ; </script>")
                Exit Sub
            End Try

            ' The bounds are inclusive: 0 and 365 pass, while -1 and 400 are rejected, and the
            ' days box is cleared and focused.
            If CDbl(TermGraceValue) > 365 Or CDbl(TermGraceValue) < 0 Then

                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Value should  be between 0 to 365') ; </script>")
                CType(e.Item.FindControl("txtNewDays"), TextBox).Text = ""
                CType(e.Item.FindControl("txtNewDays"), TextBox).Focus()
                Exit Sub
            Else

                If Not ff_IsDuplicateTermName(NewTermName) Then
                    Try
                        ' "where 1=0" returns no rows but fills the table schema, which the
                        ' OleDbCommandBuilder needs to generate the INSERT that Update then runs
                        ' for the new row.
                        Dim sSql As String = "SELECT * FROM TermsTable where 1=0;"
                        Dim oOleDbDataAdapter As New OleDbDataAdapter(sSql, CType(Session("cnGlobal"), OleDbConnection))
                        Dim dtTerm As New DataTable
                        Dim cmdBuilder As OleDbCommandBuilder


                        cmdBuilder = New OleDbCommandBuilder(oOleDbDataAdapter)
                        oOleDbDataAdapter.Fill(dtTerm)
                        Dim drTerm As DataRow = dtTerm.NewRow
                        ' The key is a new GUID string, and LastUpdated is stored as the current
                        ' time converted to UTC.
                        drTerm.Item("TermID") = System.Guid.NewGuid.ToString()
                        drTerm.Item("Name") = NewTermName
                        drTerm.Item("GraceDays") = TermGraceValue
                        drTerm.Item("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now)
                        dtTerm.Rows.Add(drTerm)
                        oOleDbDataAdapter.Update(dtTerm)

                    Catch ex As Exception
                        Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Unable to save the term.') ; </script>")
                        Exit Sub
                    End Try

                    ' The status message, the log entry and the rebind happen only after the
                    ' insert succeeds, because every failure path above exits first.
                    Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Saved Successfully.' ; </script>")
                    WriteToEventLogFile(Session("gs_UserID").ToString(), "Terms", "New", NewTermName)
                    gridTerm.EditItemIndex = -1
                    BindGrid()
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The name counts as free only when the count query returns exactly "0". Any other count
    ''' alerts with the name, JavaScript-encoded, and returns True. An error also returns True, so
    ''' callers never save when the check cannot run.
    ''' </summary>
    Private Function ff_IsDuplicateTermName(ByVal NewTermName As String) As Boolean

        Try

            If (gf_ExecuteQueryScalar("SELECT Count(*) FROM TermsTable WHERE Name='" & NewTermName.Replace("'", "''") & "'", CType(Session("CnGlobal"), OleDbConnection)) = "0") Then
                Return False

            Else
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('" & HttpUtility.JavaScriptStringEncode(NewTermName) & "' +' already exists.' ); </script>")
                Return True
            End If


        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Unable to check the term name.') ; </script>")
            Return True
        End Try
    End Function

    ''' <summary>
    ''' The update path checks only that both fields are filled and that the days text is numeric,
    ''' and then builds the UPDATE statement as text.
    ''' </summary>
    Private Sub fp_termUpdate(ByVal sender As Object, ByVal e As DataGridCommandEventArgs)
        Try
            Dim SqlStr As New StringBuilder
            Dim UpdateTermGraceValue As String = CType(e.Item.FindControl("txtEditDays"), TextBox).Text
            Dim UpdateTermName As String = CType(e.Item.FindControl("txtEditName"), TextBox).Text

            If UpdateTermGraceValue.Trim = "" Or UpdateTermName.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter all the required fields.') ; </script>")
                Exit Sub
            End If

            If Not IsNumeric(UpdateTermGraceValue) Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Please enter valid number.') ; </script>")
                Exit Sub
            End If

            SqlStr.Append("UPDATE TermsTable SET ")
            SqlStr.Append("Name='" & UpdateTermName.Replace("'", "''") & "',")
            ' The grace value is written with the invariant culture so that the decimal separator
            ' is always a dot in the SQL, for example 7.5.
            SqlStr.Append("GraceDays=" & CDbl(UpdateTermGraceValue).ToString(System.Globalization.CultureInfo.InvariantCulture) & ",")
            ' The literal syntax depends on the provider: for SQL the date and the braced GUID are
            ' quoted strings, while any other provider gets a #date# literal and a {guid {...}}
            ' literal.
            If Session("gs_DataProvider").ToString().ToUpper() = "SQL" Then

                SqlStr.Append("LastUpdated='" & ControlHoursChecker.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "'")
                SqlStr.Append(" WHERE (TermID = '{" & Session("TermID").Trim & "}')")
            Else

                SqlStr.Append("LastUpdated=#" & ControlHoursChecker.MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now), True) & "#")
                SqlStr.Append(" WHERE (TermID = {guid {" & Session("TermID").Trim & "}})")
            End If

            ' Only a negative result from gf_ExecuteQuery counts as failure, so zero rows updated
            ' still reports success.
            If ControlHoursChecker.gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), SqlStr.ToString) < 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Unable to update the term.') ; </script>")
                Exit Sub
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Updated Successfully.' ; </script>")
            WriteToEventLogFile(Session("gs_UserID").ToString(), "Terms", "Modify", UpdateTermName)
            ' On success the grid leaves edit mode, the footer follows the add right again, and
            ' the stored TermID and TermName are cleared so that a later edit starts fresh.
            gridTerm.EditItemIndex = -1
            'show the footer
            gridTerm.ShowFooter = Session("giTR_AllowAddNew")
            BindGrid()
            Session("TermID") = ""
            Session("TermName") = ""
        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> alert('Unable to update the term.') ; </script>")
        End Try
    End Sub

    ''' <summary>
    ''' The DELETE text uses the same provider-specific GUID literals as the update.
    ''' </summary>
    Private Sub fp_termDelete()
        Dim sSql As String = ""
        Dim sTermName As String = ""
        Try
            If UCase(Session("gs_DataProvider")) = "SQL" Then
                sSql = "DELETE FROM TermsTable WHERE TermID ='{" & Session("TermID") & "}'"
            Else
                sSql = "DELETE FROM TermsTable WHERE TermID ={guid {" & Session("TermID") & "}}"
            End If
            ' The name is read before the delete because the row is gone afterwards, and the event
            ' log entry needs it.
            Using cmdName As New OleDbCommand("SELECT Name FROM TermsTable WHERE TermID = ?", CType(Session("cnGlobal"), OleDbConnection))
                cmdName.Parameters.AddWithValue("?", CStr(Session("TermID")))
                sTermName = Convert.ToString(cmdName.ExecuteScalar())
            End Using

            'Execute the statement and see if it succeeded
            If gf_ExecuteQuery(CType(Session("cnGlobal"), OleDbConnection), sSql) > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(Terms), "Alert Message", "<script language=Javascript> window.status='Data Deleted Successfully.' ; </script>")
                WriteToEventLogFile(Session("gs_UserID").ToString(), "Terms", "Delete", sTermName)
                gridTerm.EditItemIndex = -1
                gridTerm.ShowFooter = Session("giTR_AllowAddNew")
                BindGrid()
            End If
        Catch ex As Exception

        End Try

        ' Whether the delete succeeded or failed, the stored TermID is cleared and
        ' fp_clearTextBoxes runs, which also applies the permission checks again.
        Session("TermID") = ""
        fp_clearTextBoxes()
    End Sub

#End Region

End Class
