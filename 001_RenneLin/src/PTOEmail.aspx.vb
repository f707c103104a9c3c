#Region "Imports"
Imports System
Imports Microsoft.VisualBasic
Imports System.Web.UI
Imports RenneLin
Imports RenneLin.clsUI
Imports RenneLin.clsError
Imports RenneLin.clsSettings
Imports ControlHoursChecker
Imports System.Data.SqlClient
Imports System.Web.UI.WebControls
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports RenneLin.Classes
Imports System.Web.HttpContext
Imports System.Web.HttpServerUtility

#End Region

Partial Class PTO_PTOEmail
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Runs only on the first request, so a postback does not append the body text a second
        ' time or overwrite what the user typed.
        If Not Page.IsPostBack Then

            Dim lpStrMailTo As String
            ' The "to" parameter carries an employee ID with "&" encoded as "$$", since "&" would
            ' split the query string; for example "A$$B" becomes "A&B" before the lookup. Single
            ' quotes are doubled so the ID fits inside the SQL string literal.
            If Request.QueryString("to") IsNot Nothing Then
                lpStrMailTo = gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" & _
                                             Request.QueryString("to").Replace("$$", "&").Trim.Replace("'", "''") & "';", _
                                             Session("cnGlobal"))

                txtTo.Text = lpStrMailTo
            End If

            ' The body is assembled in three appended pieces. Each piece is skipped if its
            ' parameters are missing. With from=Ann, hours=8, dateFrom=X and dateTo=Y, it reads
            ' "Ann has requested Personal Time off for 8 hours, starting on X and ending on Y."
            ' followed by a newline and the closing sentence.
            If Request.QueryString("from") IsNot Nothing And Request.QueryString("hours") IsNot Nothing Then
                txtAreaBody.Value = txtAreaBody.Value & Request.QueryString("from").Replace("$$", "&") & " has requested Personal Time off for " & Request.QueryString("hours") & " hours, starting on "
            End If

            If Request.QueryString("dateFrom") IsNot Nothing And Request.QueryString("dateTo") IsNot Nothing Then
                txtAreaBody.Value = txtAreaBody.Value & Request.QueryString("dateFrom") & " and ending on " & Request.QueryString("dateTo") & "." & Environment.NewLine
            End If

            txtAreaBody.Value = txtAreaBody.Value & "Please go to the PTO Review screen to approve or reject the request."

        End If

    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' The attribute is added on every render, so the client-side address check stays attached
        ' after postbacks.
        txtTo.Attributes.Add("onblur", "javascript:validateEmail(this,true,false)")
    End Sub

    ''' <summary>
    ''' The image button and the link button both send through fp_SetSendValues.
    ''' </summary>
    Protected Sub cmdSend_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSend.Click
        fp_SetSendValues()
    End Sub

    Protected Sub lnkSend_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkSend.Click
        fp_SetSendValues()
    End Sub

    Protected Sub cmdClose_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdClose.Click
        ' Closing registers the same script key as sending, so the page runs LogoutNavigator(true)
        ' in either case.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")
    End Sub

    Protected Sub fp_SetSendValues()

        Dim lpstrMailFrom As String
        ' The server only rejects an empty address; the format check happens in the browser's
        ' validateEmail.
        If txtTo.Text = "" Then
            Call Alert.Show("The E-mail address you entered seems incorrect!")
            Exit Sub
        End If

        lpstrMailFrom = ControlHoursChecker.gf_ExecuteQueryScalar("SELECT EmpEmail FROM Employee WHERE EmployeeID = '" &
                                             CType(Session("gs_UserID").ToString, String).Replace("'", "''") & "';",
                                             Session("cnGlobal"))

        ' If the signed-in employee has no stored email, the sender falls back to the
        ' "smtpOutGoingEmailAdd" setting.
        If lpstrMailFrom = "" Then lpstrMailFrom = gf_GetSettings(CType(Session("cnGlobal"), OleDb.OleDbConnection), "smtpOutGoingEmailAdd", "", False, "")
        ' If() turns a missing "to" parameter into an empty string, so Replace is never called on
        ' Nothing.
        Dim lpstrSendMail As String = ControlHoursChecker.gf_SendEmail(txtTo.Text, "", lpstrMailFrom, "Approver:- " & If(Request.QueryString("to"), String.Empty).Replace("$$", "&") & " has a Personal Time off request waiting for approval", txtAreaBody.Value)
        ' The page closes after the send call whatever that call returns.
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")
    End Sub

    Protected Sub lnkClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkClose.Click
        Me.Page.ClientScript.RegisterClientScriptBlock(GetType(PTO_PTOEmail), "Alert Message", "<script language=Javascript>  LogoutNavigator(true); </script>")
    End Sub
End Class
