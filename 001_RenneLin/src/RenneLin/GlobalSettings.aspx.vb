' Page_Load checks access, then sets up the global settings page. It ends the response early if
' the session ID stored in the session is not the current one, or if the settings security flag is
' false. It then registers client script. On the first request only, it fills the day-of-week list
' and applies the user's setting security. It also populates and binds the controls, selects the
' current culture and the date dropdowns, and builds a popup link to the startup options page.
' Postbacks skip that block, so the controls keep their posted values.
#Region "Imports Statements"
Imports Microsoft.VisualBasic
Imports System
Imports System.Math
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Web.HttpServerUtility
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail
Imports System.Globalization
#End Region

Namespace Global
Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page

#Region "Controls"
    '''<summary>
    '''Profile property.
    '''</summary>
    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    '''<summary>
    '''ApplicationInstance property.
    '''</summary>
    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property
#End Region

#Region "Page Load "
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        txtpnl.Text = txtpnl.Text
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ''''Check For Valid User and Security Roles
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If Session("ID") <> Session.SessionID Then
            Me.MaintainScrollPositionOnPostBack = False
            ' Response.End stops the rest of page processing, so nothing below runs for an expired
            ' session.
            Response.Write(gs_SessionExpireMessageRoot)
            Response.End()
        End If

        If Session("MainSecurity_SYS_SETTINGS") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            ' Same early exit as above, here for a user without the system settings right.
            Response.Write(gs_SecurityPermissionMessageRoot)
            Response.End()
        End If
        '''''''''''

        'Essential to add javascript function to the page
        gp_AddGlobalClientVar(Page)

        ' Setup runs only on the initial GET; a postback would otherwise rebind the controls and
        ' discard the user's edits.
        If Not Page.IsPostBack Then
            ' DayNames always starts with Sunday, whatever the culture, so the list is in
            ' Sunday-first order with localized names.
            Dim strDayNames() As String = CultureInfo.CurrentCulture.DateTimeFormat.DayNames
            strDayNames = Array.ConvertAll(strDayNames, _
                                 New Converter(Of String, String)(AddressOf ConvertToUpperCase))

            ddDaysofWeek.DataSource = strDayNames
            ddDaysofWeek.DataBind()

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Check For Security Rights
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            Call fp_GetSettingSecurity(Session("gs_UserID").ToString)
            ' Security is fetched for the session user before it is applied, so this call depends
            ' on the one above.
            Call fp_ImplementSettingSecurity()
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            Call fp_ControlAttributes()
            Call fp_populateActivity()
            Call fp_BindControlsToPage()

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Set culture to the current culture
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ddCulture.SelectedValue = CultureInfo.CurrentCulture.Name

            ' Set the Day and Month
            Call gp_SetDDmonthDDdayLocation(ddFDOYMonth, ddFDOYDay)
            ' Both the first-day and last-day month/day pairs get the same treatment.
            Call gp_SetDDmonthDDdayLocation(ddLDOYMonth, ddLDOYDay)

            Call fp_CustomLabel()
            ' The query string is spliced in right after "frmStartupOptions.aspx?". The trailing
            ' "&" keeps the original parameters, so "frmStartupOptions.aspx?a=1" becomes
            ' "frmStartupOptions.aspx?CalledFromGlobalSetting=True&...&DataProviderType=X&a=1". If
            ' that text is absent, the URL stays unchanged.
            Session("strAdminPageSetting") = Session("strAdminPage").ToString.Replace("frmStartupOptions.aspx?", _
                "frmStartupOptions.aspx?CalledFromGlobalSetting=True&OpenAs=Open&Mode=Open&DataProviderType=" & Session("gs_DataProvider") & "&")

            ' Both links open the same URL in one client window named Options.
            lnkSetLogFileLocation.Attributes.Add("href", "javascript:OpenCustomizedPage('" & Session("strAdminPageSetting") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")
            lnkSetLinkFileLocation.Attributes.Add("href", "javascript:OpenCustomizedPage('" & Session("strAdminPageSetting") & "','Options','status=1,top=20,left=70,toolbar=0,width=850,height=800,scrollbars=1,resizable=1')")
        End If

    End Sub

#End Region


End Class
End Namespace
