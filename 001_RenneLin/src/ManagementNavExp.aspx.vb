' On first load it fills the version and company labels from session values, and, when the request
' carries a tabname, it registers a startup script that calls the client-side
' showManagementExpPages with a link id and page URL. The Select Case maps each known panel name
' to one link and page.
Partial Public Class ManagementNavExp_ManagementNavExp
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsPostBack Then

            'Get the version
            lblVersion.Text = Session("ls_Version")

            'Get the company Name and user
            lblCompany.Text = Session("gs_CoNameLoginInfo")

            ' An absent or empty tabname registers no script.
            If Request("tabname") <> "" Then
                Select Case Request("tabname")
                    Case "pnlTabProjectControl"
                        callJS("lnkProjectControl", "Project/ProjectControl.aspx")
                    Case "pnlTabProjectJournal"
                        callJS("lnkProjectJournal", "Project/ProjectJournal.aspx")
                    Case "pnlTabAssign"
                        callJS("lnkAssign", "Project/assign.aspx")
                    Case "pnlTabSFS"
                        callJS("lnkSFS", "FeeSchedule/ServiceFeeSchedule.aspx")
                    Case "pnlTabEFS"
                        callJS("lnkEFS", "FeeSchedule/ExpenseFeeSchedule.aspx")
                    Case "pnlTabBudget"
                        callJS("lnkBudget", "Budget/Budget.aspx")
                    Case "pnlTabEstimate"
                        callJS("lnkEstimate", "Estimate/Estimate.aspx")
                    Case "pnlTabSettings"
                        callJS("lnkSettings", "SettingsNavigator.aspx")
                    ' Any unrecognised tabname, such as "pnlTabOther", falls back to the project
                    ' page.
                    Case Else
                        callJS("lnkProject", "Project/Project.aspx")
                End Select
            End If
        End If
    End Sub


    Private Sub callJS(ByVal objID As String, ByVal url As String)
        Dim clickEvent As String
        clickEvent = "<script language='javascript'>showManagementExpPages('" & objID & "','" & url & "');</script>"
        ' Registration uses the fixed key "SelectTabScript", so a second registration under that
        ' key in the same request would not add another script.
        Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", clickEvent)
    End Sub

End Class
