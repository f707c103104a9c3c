' Code-behind for a tabbed time-and-expense page that selects a tab on first load and opens a
' timer popup on request. On the first request it fills the version and company labels from
' session values. If a tabname request value is present, it registers a startup script that calls
' the client function showTEPages with a link id and a page URL. The timer link click checks
' session flags, then registers either a script that opens a popup window or a script that shows
' an alert. Hidden1 carries the "a timer was opened" state across postbacks.
Imports System.Web.UI

Partial Class TimeExpense_TimeandExpense
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Postbacks skip this block, so the labels and the tab script are produced only on the
        ' initial GET.
        If IsPostBack = False Then
            lblVersion.Text = Session("ls_Version")
            lblCompany.Text = Session("gs_CoNameLoginInfo")
            ' A missing or empty tabname registers no script at all, while any unrecognised
            ' non-empty value falls to the sheet view in Case Else.
            If Request("tabname") <> "" Then
                Select Case Request("tabname")
                    Case "pnlTabCalView"
                        callShowTEPages("lnkCalView", "TC2.aspx")

                    Case "pnlTabEL"
                        callShowTEPages("lnkEL", "EL1.aspx")

                    ' This case has an empty body, so pnlTabTimer registers nothing; VB's Select
                    ' Case does not fall through into the reports case.
                    Case "pnlTabTimer"
                    Case "pnlTabReports"
                        callShowTEPages("lnkReports", "../ReportsNavigator.aspx")

                    Case "pnlTabSettings"
                        callShowTEPages("lnkSettings", "../SettingsNavigator.aspx")

                    Case "pnlTabSimpleTE"
                        callShowTEPages("lnkSimpleTE", "SimpleTE.aspx")

                    Case "pnlTabSimpleEL"
                        callShowTEPages("lnkSimpleEL", "SimpleEL.aspx")
                    Case "pnlTabReviewer"
                        callShowTEPages("lnkReviewer", "Reviewer.aspx")
                    Case Else
                        callShowTEPages("lnkSheetView", "TC1_AJAX.aspx")
                End Select
            End If
        End If
    End Sub

    Private Sub callShowTEPages(ByVal objID As String, ByVal url As String)
        Dim lstrBuff As String
        lstrBuff = "<script language='javascript'>" + _
                                        "showTEPages('" + objID + "','" + url + "');" + _
                                        "</script>"
        ' The fixed key "SelectTabScript" means only the first registration per request is
        ' emitted; Page_Load calls this at most once.
        Page.ClientScript.RegisterStartupScript(GetType(Object), "SelectTabScript", lstrBuff)
    End Sub

	Protected Sub lnkTimer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkTimer.Click
		If Session("giAllowMutipleTimer") = False Then
			' Hidden1 is "False" once this page has opened a timer, which
			' blocks a second one.
			If Hidden1.Value.Trim = "False" Then
				Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Alert Message", "<script language=Javascript> alert('You are not allowed to run multiple Timers.'); </script>")
			Else
				' With security on, giTimerAllowRun must also be true, otherwise the user gets an
				' alert and Hidden1 is left unchanged so a later click can still try.
				If Session("gb_SecurityOn") = True Then
					If Session("giTimerAllowRun") = True Then
						Hidden1.Value = "False"
						Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=0,resizable=0,width =540');</script>")
					Else
						Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Alert Message", "<script language=Javascript> alert('You are not authorized to use BillQuick Web Timer.\nPlease contact your system administrator'); </script>")
					End If
				Else
					Hidden1.Value = "False"
					Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=0,resizable=0,width =540');</script>")
				End If
			End If
		Else
			' This branch never reads Hidden1, so whether it is set here does not affect later
			' clicks while multiple timers are allowed.
			If Session("gb_SecurityOn") = True Then
				If Session("giTimerAllowRun") = True Then
					Hidden1.Value = "False"
					Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=0,resizable=0,width =540');</script>")
				Else
					Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Alert Message", "<script language=Javascript> alert('You are not authorized to use BillQuick Web Timer.\nPlease contact your system administrator'); </script>")
				End If
			Else
				Page.ClientScript.RegisterClientScriptBlock(GetType(Object), "Open Timer Window", "<script language=Javascript> window.open('WbfrmTimer.aspx','_blank','status=0,top=20,left=70,toolbar=0,height=360,scrollbars=0,resizable=0,width =540');</script>")
			End If
		End If
	End Sub

End Class
