' Creates a copy of an existing vendor record (an Employee row with IsSub=-1) under a new ID, from
' a popup window. On first load it stores the list of candidate source records in session and
' prefills the source box. Either save control then runs fp_CreateClone, which validates the new
' ID, checks that it is unused, copies the source row, inserts the copy through a command builder
' and updates the group tables. On success, client script closes the window and asks the opener to
' refresh. Every request first checks the session marker.
Imports RenneLin.ControlHoursChecker
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.OleDb

Namespace RenneLin
Public Class VendorClone
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents cmbSave As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkSave As System.Web.UI.WebControls.LinkButton
    Protected WithEvents cmbCancel As System.Web.UI.WebControls.ImageButton
    Protected WithEvents lnkCancel As System.Web.UI.WebControls.LinkButton
    Protected WithEvents pnlBottom As System.Web.UI.WebControls.Panel
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Protected WithEvents txtEmpClone As System.Web.UI.WebControls.TextBox
    Protected WithEvents imgList As System.Web.UI.WebControls.Image
    Protected WithEvents pnlMain As System.Web.UI.WebControls.Panel
    Protected WithEvents Label2 As System.Web.UI.WebControls.Label
    Protected WithEvents txtCloneID As System.Web.UI.WebControls.TextBox
    Protected WithEvents Form1 As System.Web.UI.HtmlControls.HtmlForm

    Dim dr As OleDbDataReader

    Protected ReadOnly Property Profile() As System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Protected WithEvents Label3 As System.Web.UI.WebControls.Label

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If Session("ID") differs from the current session ID, the expiry message is written and
        ' Response.End stops all further processing, so nothing below runs for an expired session.
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False : Response.Write(gs_SessionExpireMessage) : Response.End()
        End If
        If Not Page.IsPostBack Then
            fp_PopulateCloneCombo()
            ' The source box is prefilled from the ID the opener left in session, only on first
            ' load, so postbacks keep the user's edits.
            If Session("txtEmpID") <> "" Then
                txtEmpClone.Text = Session("txtEmpID")
            End If
        End If

        Me.txtCloneID.Focus()
        fp_ControlAttributes()
    End Sub

    ''' <summary>
    ''' Called unconditionally from Page_Load, so these attributes are added again on every request,
    ''' including postbacks.
    ''' </summary>
    Private Sub fp_ControlAttributes()
        imgList.Attributes.Add("onmouseover", "javascript:btn_onmouseover(this,'../images/Buttons/ListGlow.gif')")
        imgList.Attributes.Add("onmouseout", "javascript:btn_onmouseout(this,'../images/Buttons/List.gif')")
        txtCloneID.Attributes.Add("onblur", "javascript:CleanString(this)")
        txtCloneID.Attributes.Add("onkeypress", "javascript:return AlphaNumericMemoOnly(event)")
        ' Cancel closes the popup on the client alone; no server event is involved.
        cmbCancel.Attributes.Add("onclick", "javascript:window.close()")
        lnkCancel.Attributes.Add("onclick", "javascript:window.close()")
    End Sub

    Private Sub fp_PopulateCloneCombo()

        Dim strSQL As String
        ' The display column differs by provider. SQL uses + with coalesce so a null name becomes
        ' empty: ID V10 with last name Smith and no first name gives "V10 |. Smith |. ". Other
        ' providers use the & operator.
        Select Case UCase(Session("gs_DataProvider"))
            Case "SQL"
                'Clone Employee
                strSQL = "SELECT EmployeeID, EmployeeID + ' |. ' + coalesce(EmpLName,'')  + ' |. ' + coalesce(EmpFName,'') as ID "
            Case Else
                'Clone Employee
                strSQL = "SELECT EmployeeID, EmployeeID & ' |. ' & EmpLName  & ' |. ' & EmpFName as ID "
        End Select
        ' Only records flagged IsSub=-1 are offered as clone sources, which matches the flag given
        ' to each new clone.
        strSQL &= " FROM Employee where IsSub=-1 "
        ' The list goes into session under VendCloneData rather than into a control on this page.
        Session("VendCloneData") = gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), strSQL, 0, 10, CInt(Session("MaximumRecords")), True)

    End Sub

    Private Sub cmbSave_Click(ByVal sender As System.Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmbSave.Click
        fp_CreateClone()
    End Sub

    Private Sub lnkSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        fp_CreateClone()
    End Sub

    Private Function ff_IsDuplicateEmpID(ByVal NewEmpID As String) As Boolean

        Dim myCmd As OleDbCommand
        myCmd = New OleDbCommand("SELECT Count(*) FROM Employee WHERE EmployeeID=?", CType(Session("cnGlobal"), OleDbConnection))
        myCmd.Parameters.AddWithValue("@EmployeeID", Trim(NewEmpID))
        Try

            ' Any count above zero means the trimmed ID already exists. The alert is registered
            ' here, so the caller only has to exit.
            If myCmd.ExecuteScalar > 0 Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(VendorClone), "Alert Message", "<script language=Javascript> alert('You have entered a duplicate Vendor ID. Vendor ID must be a unique value.'); </script>")
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            ' Errors are rethrown, so fp_CreateClone's handler shows the generic failure alert.
            Throw
        Finally
            myCmd.Dispose()
            myCmd = Nothing

        End Try

    End Function

    Private Sub fp_CreateClone()

        Try

            ' Rejects IDs that contain a quote or a dot, or that are blank after trimming: "AB.1"
            ' and "   " both fail. The Finally block below still clears the box after Exit Sub.
            If InStr(txtCloneID.Text, "'") > 0 Or InStr(txtCloneID.Text, ".") > 0 Or txtCloneID.Text.Trim() = "" Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(VendorClone), "Alert Message", "<script language=Javascript> alert('Status: Please enter valid VendorID.') </script>")
                Exit Sub
            End If

            If ff_IsDuplicateEmpID(txtCloneID.Text.Trim()) Then Exit Sub

            Dim tmpClone As String = txtEmpClone.Text
            ' The source row is read with all of its columns, and the command builder derives its
            ' INSERT from this select.
            Dim selectSQL As String = "SELECT Employee.* FROM Employee WHERE EmployeeID=?;"

            Dim daForm As New OleDbDataAdapter(selectSQL, CType(Session("CnGlobal"), OleDbConnection))
            daForm.SelectCommand.Parameters.AddWithValue("@EmployeeID", tmpClone)
            Dim dtForm As New DataTable
            Dim cbForm As New OleDbCommandBuilder(daForm)

            daForm.Fill(dtForm)

            Dim drForm As DataRow = dtForm.NewRow

            ' Rows(0) throws IndexOutOfRangeException when the source ID matched nothing. The
            ' handler maps that exception to the "record not available" alert.
            drForm.ItemArray = dtForm.Rows(0).ItemArray

            ' Copying the whole ItemArray and then overwriting the key, the vendor flag and BQUser
            ' yields a single Added row, so Update issues one INSERT for it.
            drForm.Item("EmployeeID") = txtCloneID.Text.Trim()
            drForm.Item("IsSub") = -1
            drForm.Item("BQUser") = False
            dtForm.Rows.Add(drForm)

            daForm.Update(dtForm)

            daForm.Dispose()
            daForm = Nothing

            dtForm = Nothing
            cbForm.Dispose()
            cbForm = Nothing
            drForm = Nothing

            ' The group tables are updated only after the insert succeeds, keyed by the new
            ' trimmed ID.
            gp_UpdateGroupTables(CType(Session("cnGlobal"), OleDbConnection), txtCloneID.Text.Trim, "Vendor", CStr(Session("gs_DataProvider")), "")

            ' This script closes the popup and calls the opener's RefreshOpener. If that call
            ' fails, the window is closed anyway.
            Me.Page.ClientScript.RegisterClientScriptBlock(GetType(VendorClone), "MyWin", "<script language=Javascript>window.close(); try{window.opener.RefreshOpener()}catch(e){window.close();};</script>")
            ' The new ID is stored in session so that later requests can read it.
            Session("NewECloneID") = txtCloneID.Text.Trim()

        Catch ex As Exception
            If TypeOf ex Is IndexOutOfRangeException Then
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(VendorClone), "Alert Message", "<script language=Javascript> alert('Status: Record used for Cloning is not available in the VelroVio Database. It may be deleted by another user.') </script>")
            Else
                Me.Page.ClientScript.RegisterClientScriptBlock(GetType(VendorClone), "Alert Message", "<script language=Javascript> alert('Status: The clone could not be created. Please try again.') </script>")
            End If
        Finally
            ' Runs on every path (success, validation exit or error), so each attempt starts with
            ' an empty new-ID box.
            txtCloneID.Text = ""
        End Try
    End Sub

    Protected Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Typing a '[' wipes the source box. Each keystroke runs the client-side match lookup, and
        ' blur hides the match list.
        txtEmpClone.Attributes.Add("onkeyup", "javascript:if(this.value.indexOf('[')>=0)this.value='';GetItemsVendClone(this,event)")
        txtEmpClone.Attributes.Add("autocomplete", "off")
        txtEmpClone.Attributes.Add("onblur", "javascript:hideListbox('lstMatch','txtEmpClone')")
        ' The list button opens the list form in a separate window, passing txtEmpClone as the
        ' target box name in the query string.
        imgList.Attributes.Add("onClick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=1&ReqObj=2&CRul=True&reqtextbxName=txtEmpClone&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0')")
    End Sub


    ''' <summary>
    ''' This is the handler wired to the link button, so the link and the image button both run the
    ''' same clone logic.
    ''' </summary>
    Protected Sub lnkSave_Click1(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSave.Click
        fp_CreateClone()
    End Sub
End Class
End Namespace
