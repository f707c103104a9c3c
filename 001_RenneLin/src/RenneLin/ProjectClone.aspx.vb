Imports System
Imports System.Web.UI
Imports System.Drawing
Imports System.Data.OleDb
Imports System.Data
Imports System.Web.UI.WebControls
Imports System.Collections
Imports ControlHoursChecker


Namespace RenneLin
Public Class ProjectClone
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

#Region "Variables & Objects"
    Private f_dtProject As DataTable
    Dim OleDbDataAdapter1 As New OleDbDataAdapter()
#End Region

#Region "Page Load"
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'Check if the User is still in the Session i.e Still Logged-in
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(gs_SessionExpireMessage)
            'Need to end the request in this case because we have already written data on the response stream.
            Response.End()
        End If

        If Not Page.IsPostBack Then
            fp_ControlAttributes()

            txtCloneCode.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
            txtClonePhase.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
            txtCloneDescrpt.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
            cmdSave.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)
            lnkSave.Enabled = CType(Session("AllowAddNew_Proj"), Boolean)

            fp_MacSettings()
            fp_DisplayCustomLabels()
            fp_PopulateCloneCombo()
            txtProjClone.Text = CType(Session("ProjectID"), String)

            txtCloneCode.Focus()
        End If
    End Sub
#End Region

#Region "Procedures"
    Private Sub fp_DisplayCustomLabels()
        Try
            lblPrj.Text = "New " & Session("gs_Project_CusLabels_0")
            chkClonePhase.Text = "Also Clone " & Session("gs_Project_CusLabels_0") & " Phases."
        Catch ex As Exception
        End Try
    End Sub

    Private Sub fp_MacSettings()

    End Sub

    Private Sub fp_ControlAttributes()
        txtCloneCode.Attributes.Add("onchange", "javascript:getValue();")
        txtClonePhase.Attributes.Add("onchange", "javascript:getValue2();")
        txtCloneCode.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtClonePhase.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCloneDescrpt.Attributes.Add("onblur", "javascript:CleanString(this)")

    End Sub
#End Region

#Region "Fill Phase Combo"
    Private Sub fp_PopulateCloneCombo()
        '' throw a SQL query to get all data
        Dim lsSQL As String

        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                lsSQL = "SELECT ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'') + ' |. ' +  ClientID + ' |. ' + EmployeeID as ID "
            Case Else
                lsSQL = "SELECT ProjectID, ProjectID & ' |. ' & ProjectName & ' |. ' &  ClientID & ' |. ' & EmployeeID as ID "
        End Select

        lsSQL = lsSQL & " FROM Project  "

        If CBool(Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True _
            And Session("gs_UserID").ToUpper <> "SUPERVISOR") Then
            lsSQL = lsSQL + " INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC "
            lsSQL = lsSQL + " ON Project.ProjectID = EC.ControlID "
        End If

        lsSQL = lsSQL + " ORDER BY ProjectID;"


        Session("ProjCloneData") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), lsSQL, 0, 10, CType(Session("MaximumRecords"), Integer), True)

    End Sub
#End Region

#Region "Clone Script"
    Private Sub cmdSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_CreateClone()
        'clear the project mode so page can go back to normal 
        Session("ProjectMode") = ""
    End Sub
    Private Sub fp_CreateClone()
        'Variables
        Dim lsProjIDList As String = String.Empty
        Dim lsSql, lsProjID As String
        Dim da As OleDbDataAdapter
        Dim dt As DataTable
        Dim dr As DataRow
        Dim cb As OleDbCommandBuilder
        Dim lsParentProjOriginal As String
        Dim rtn As Int16

        Try
            txtCloneID.Text = txtCloneCode.Text & ":" & txtClonePhase.Text

            Dim lsNewProjInClone As String = txtProjClone.Text
            Session("ProjectID") = lsNewProjInClone

            If Trim(txtCloneCode.Text) = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", _
                "<script language=Javascript> alert('Project code cannot be left blank.') </script>")
                Exit Sub
            End If

            If InStr(txtCloneID.Text, "'") > 0 Or InStr(txtCloneID.Text, ".") > 0 Or txtCloneID.Text.Trim = "" Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", _
                "<script language=Javascript> alert('Status: Please type in a Valid ProjectID in the Clone.') </script>")
                Exit Sub
            End If

            ''Check if there is a Duplicate Project ID
            If ff_IsDuplicateProjectID(txtCloneID.Text.Trim) Then
                Exit Sub
            End If

            lsSql = "SELECT * FROM Project WHERE ProjectID=? "

            ''Get a Clone of the ProjectID to Copy. This Clone will serve as the Template for Copying
            da = New OleDbDataAdapter(lsSql, CType(Session("CnGlobal"), OleDbConnection))
            da.SelectCommand.Parameters.AddWithValue("@ProjectID", Trim(CStr(Session("ProjectID"))))

            dt = New DataTable()

            cb = New OleDbCommandBuilder(da)

            da.Fill(dt)
            ''Check if the Checkbox for cloning the Phases is Checked
            If chkClonePhase.Checked And dt.Rows.Count > 0 Then

                dr = dt.NewRow()

                dr.ItemArray = dt.Rows(0).ItemArray
                '
                dr("ProjectID") = txtCloneCode.Text.Trim & ":"

                lsParentProjOriginal = txtCloneCode.Text
                dr("ProjectCode") = txtCloneCode.Text.Trim

                dr("ProjectPhase") = DBNull.Value
                dr("ProjectStatus") = dt.Rows(0)("ProjectStatus")

                If txtCloneDescrpt.Text.Trim <> "" Then
                    dr("ProjectName") = txtCloneDescrpt.Text.Trim
                End If

                If chkSkipCopyingMemos.Checked Then
                    dr("ProjectMemo") = ""
                End If

                dr("ProjectIsPhase") = 0
                dr("ParentProjectID") = DBNull.Value
                dr("QBLinkID") = DBNull.Value

                dt.Rows.Add(dr)

                da.Update(dt)

                ''Update the Group Tables so that the new Object can show up in the Objects List
                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text, "Project", CType(Session("gs_DataProvider"), String), "")

                lsProjID = Trim(Session("ProjectID").ToString)

                If chkClonePhase.Checked Then
                    lsProjIDList = "'" + Replace(lsProjID, "'", "''") + "',"
                    ' Fetch and Clone all descendents of the selected Project
                    lsProjIDList = lsProjIDList & ff_GetAllChildNodes(lsProjID)
                    If lsProjIDList.EndsWith(",") Then lsProjIDList = lsProjIDList.Remove(lsProjIDList.Length - 1)
                Else
                    lsProjIDList = "'" + Replace(lsProjID, "'", "''") + "'"
                End If


                lsSql = "SELECT * FROM Project WHERE (ParentProjectID IN(" + lsProjIDList + ")And ProjectIsPhase = -1 ) "

                dt.Clear()

                da.SelectCommand.CommandText = lsSql
                da.SelectCommand.Parameters.Clear()

                cb = New OleDbCommandBuilder(da)
                da.Fill(dt)

                For i As Int16 = 0 To CType(dt.Rows.Count - 1, Int16)


                    dr = Nothing
                    dr = dt.NewRow()
                    dr.ItemArray = dt.Rows(i).ItemArray

                    dr(0) = txtCloneCode.Text + ":" + Mid(dt.Rows(i)("ProjectID").ToString, InStr(dt.Rows(i)("ProjectID").ToString, ":") + 1)
                    dr(1) = txtCloneCode.Text

                    Dim lsParentProjRetained As String = dt.Rows(i)("ParentProjectID").ToString
                    Dim lsParentParts As String() = lsParentProjRetained.Split(":"c)

                    For x As Int16 = 0 To lsParentParts.Length - 1
                        If lsParentParts(x + 1) = "" Then
                            rtn = lsParentParts.Length - 1
                            Exit For
                        End If
                        rtn = lsParentParts.Length
                        Exit For
                    Next

                    If rtn = 1 Then
                        dr("ParentProjectID") = lsParentProjOriginal & ":"
                    Else
                        dr("ParentProjectID") = txtCloneCode.Text & ":" & Mid(lsParentProjRetained, InStr(lsParentProjRetained, ":") + 1)
                    End If
                    rtn = 0

                    ''The checkbox is checked
                    If chkSkipCopyingMemos.Checked = True Then
                        dr("ProjectMemo") = DBNull.Value
                    End If

                    dr("ProjectStartDate") = Now
                    dr("DueDate") = DBNull.Value
                    dr("QBLinkID") = DBNull.Value

                    ''Add the modified Clone Row to the Table
                    dt.Rows.Add(dr)

                    ''Update the Group Tables so that the new Object can show up in the Objects List
                    gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), CType(dr(0), String), "Project", CType(Session("gs_DataProvider"), String), "")
                Next

                '' Push this new Update in the Database
                da.Update(dt)

                ''Clear 
                dt.Clear()

            Else
                ''The Checkbox for cloning the Phases was not checked

                dt.Clear()

                lsSql = "SELECT Project.* FROM Project WHERE ProjectID=?"

                da.SelectCommand.CommandText = lsSql
                da.SelectCommand.Parameters.Clear()
                da.SelectCommand.Parameters.AddWithValue("@ProjectID", Trim(CStr(Session("ProjectID"))))

                cb = New OleDbCommandBuilder(da)

                da.Fill(dt)

                dr = dt.NewRow()
                dr.ItemArray = dt.Rows(0).ItemArray

                ''Add a new Row wiht the New Project ID and Project Code
                dr("ProjectID") = txtCloneID.Text
                dr("ProjectCode") = txtCloneCode.Text.Trim

                ' This means that we are not offering a phase when cloning the Project
                If txtClonePhase.Text.Trim <> "" Then
                    dr("ProjectPhase") = txtClonePhase.Text.Trim
                Else

                    dr("ProjectPhase") = DBNull.Value
                End If

                dr("ProjectStatus") = "Active"
                dr("ProjectStartDate") = Now
                dr("DueDate") = DBNull.Value
                dr("ProjectIsPhase") = 0
                dr("ParentProjectID") = DBNull.Value
                dr("QBLinkID") = DBNull.Value

                dr("LastUpdated") = TimeZone.CurrentTimeZone.ToUniversalTime(Now)

                'Use the description as the project name when one is given
                If txtCloneDescrpt.Text.Trim <> "" Then
                    dr("ProjectName") = txtCloneDescrpt.Text.Trim
                End If


                If chkSkipCopyingMemos.Checked Then
                    dr("ProjectMemo") = DBNull.Value
                End If

                ''Add the Row to the Table
                dt.Rows.Add(dr)

                da.Update(dt)

                ''Update the Group Tables so that the new Object can show up in the Objects List
                gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text, "Project", CType(Session("gs_DataProvider"), String), "")

                Session("NewPCloneID") = txtCloneID.Text.Trim
            End If

            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")

        Catch ex As Exception
            Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('Status: Error occurred while cloning') </script>")


        Finally

            txtCloneID.Text = ""
            txtCloneCode.Text = ""
            txtClonePhase.Text = ""
            txtCloneCode.Text = ""
            txtCloneDescrpt.Text = ""
        End Try
    End Sub

    Private Function ff_IsDuplicateProjectID(ByVal ProjID As String) As Boolean

        Dim cmd As New OleDbCommand("SELECT Count(*) FROM Project " & _
                                            "WHERE ProjectID=?", CType(Session("cnGlobal"), OleDbConnection))
        cmd.Parameters.AddWithValue("@ProjectID", Trim(ProjID))
        Try
            If cmd.ExecuteScalar > 0 Then
                Page.ClientScript.RegisterClientScriptBlock(GetType(ProjectClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Project ID. Code and Phase combination must be unique.'); </script>")
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Exit Function

        Finally
            cmd.Dispose()
        End Try

    End Function

    Private Sub fp_PopulateProjectDataTable(Optional ByVal FillTable As Boolean = False)
        ''Fill the Project Table
        If f_dtProject.Rows.Count < 1 Or FillTable Then

            OleDbDataAdapter1.SelectCommand.CommandText = "SELECT Project.* FROM Project WHERE ProjectID=?"
            OleDbDataAdapter1.SelectCommand.Parameters.Clear()
            OleDbDataAdapter1.SelectCommand.Parameters.AddWithValue("@ProjectID", CStr(Session("ProjectID")) & "")
            OleDbDataAdapter1.Fill(f_dtProject)

        End If
    End Sub

    Private Sub lnkSave_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()

        ''Clear the Projectmode mode so that the page returns to the original state
        Session("ProjectMode") = ""

    End Sub
#End Region

#Region "Page Prerender"
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=1&CRul=True&reqtextbxName=txtProjClone&flts=False&SkipEmployeeControl=" & Session("giProject_SkipEmployeeControl") & "','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")

        txtProjClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsProjClone(this,event)")
        txtProjClone.Attributes.Add("autocomplete", "off")
        txtProjClone.Attributes.Add("onblur", "javascript:gf_HideListBox('lstMatch',this.id,'ProjectClone.aspx',' |. ')")

        ''change the onmouse over and outs here
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        cmdCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")

    End Sub
#End Region


    ' Recursive Function to fetch all the child nodes of selected project
    ' Returns comma and single quotes delimited list of child ProjectIDs
    Function ff_GetAllChildNodes(ByVal pSelectedProjectID As String) As String
        Dim lstrChildQuery As String = String.Empty
        Dim lrdr1 As OleDbDataReader = Nothing
        Dim lrdr2 As OleDbDataReader = Nothing
        Dim lcmd As New OleDbCommand
        Dim lProjectID As String = pSelectedProjectID.Trim

        Dim lstrIDList As New System.Text.StringBuilder

        'for outer loop
        Dim lintQueIndex As Int32 = 1 ' for outer loop
        Dim larQueProjectIDs As New ArrayList()
        larQueProjectIDs.Add(lProjectID)

        Try
            ' Loop until all the child nodes are fetched
            While larQueProjectIDs.Count >= lintQueIndex

                ' For each record in the level, get the first level child nodes
                lstrChildQuery = "SELECT ProjectID from Project WHERE ParentProjectID = ?;"
                lcmd.CommandText = lstrChildQuery
                lcmd = New OleDbCommand(lstrChildQuery, CType(Session("cnGlobal"), OleDbConnection))
                lcmd.Parameters.AddWithValue("@ParentProjectID", larQueProjectIDs.Item(lintQueIndex - 1))

                lrdr1 = lcmd.ExecuteReader()

                While lrdr1.Read()
                    larQueProjectIDs.Add(lrdr1.Item("ProjectID")) ' child node Added to the Queue
                    lstrIDList.Append("'" & Replace(lrdr1.Item("ProjectID").ToString, "'", "''") & "',") ' comma, single quotes delimited child node is added to the String builder

                    lstrChildQuery = " SELECT ProjectID from Project WHERE ParentProjectID = ?;"
                    lcmd.CommandText = lstrChildQuery
                    lcmd = New OleDbCommand(lstrChildQuery, CType(Session("cnGlobal"), OleDbConnection))
                    lcmd.Parameters.AddWithValue("@ParentProjectID", lrdr1.Item("ProjectID"))

                    lrdr2 = lcmd.ExecuteReader()

                    If lrdr2.HasRows Then
                        While lrdr2.Read()
                            larQueProjectIDs.Add(lrdr2.Item("ProjectID")) ' child node Added to the Queue
                            lstrIDList.Append("'" & Replace(lrdr2.Item("ProjectID").ToString, "'", "''") & "',") ' comma, single quotes delimited child node is added to the String builder
                        End While
                    End If

                End While

                lintQueIndex = 1 'Reset it to the queue to next outer loop

                lrdr1.Close()
                larQueProjectIDs.Clear()
            End While


            ' Last character is always ",". So remove that.
            If Not lstrIDList.Length = 0 Then lstrIDList = lstrIDList.Remove(lstrIDList.Length - 1, 1)

            Return lstrIDList.ToString()
        Catch ex As Exception

        Finally
            If lrdr1 IsNot Nothing AndAlso Not lrdr1.IsClosed Then
                lrdr1.Close()
            End If

            If lrdr2 IsNot Nothing AndAlso Not lrdr2.IsClosed Then
                lrdr2.Close()
            End If
            lcmd = Nothing
        End Try

    End Function

    Protected Sub txtProjClone_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtProjClone.TextChanged
        txtCloneCode.Focus()
    End Sub

End Class
End Namespace
