' Code-behind for the global settings page: it wires client-side script onto the page's controls,
' loads the log and attachment paths from a settings store, and turns a per-user permission string
' into read, update and delete flags in Session. fp_GetSettingSecurity must run before
' fp_ImplementSettingSecurity, because the latter only reads the update flag that the former
' stores. Browse buttons open a folderlist.aspx popup whose query string names this form and the
' text box to fill. The path fields block typing, so those values come from that popup. The save
' button hands off to fp_SaveSettings.
Imports ControlHoursChecker

Partial Public Class GlobalSettings
    Inherits System.Web.UI.Page

#Region "Design Variables"

    ''' <summary>
    ''' Declared by hand with WithEvents. Together with ichkShowAHrs, its client click runs chkHrs,
    ''' whose return value can cancel the click.
    ''' </summary>
    Protected WithEvents ichkShowBHrs As System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Declared by hand. fp_ControlAttributes gives it an onblur check through IsNumeric2.
    ''' </summary>
    Protected WithEvents itxtDateEntOlder As System.Web.UI.WebControls.TextBox

#End Region

#Region " FUTUREPOSTS"

    ''' <summary>
    ''' Both save controls follow the same Session flag. If the flag was never set, CBool of an
    ''' empty Session value gives False, so saving stays disabled until fp_GetSettingSecurity has
    ''' run.
    ''' </summary>
    Public Sub fp_ImplementSettingSecurity()
        cmdSave.Enabled = CBool(Session("AllowUpdate_Setting"))
        lnkSave.Enabled = CBool(Session("AllowUpdate_Setting"))
    End Sub

    ''' <summary>
    ''' Everything is allowed by default, and only a security string that holds a zero flag takes a
    ''' right away. With gb_SecurityOn not True, all three flags stay True.
    ''' </summary>
    Private Sub fp_GetSettingSecurity(ByVal UID As String)
        'Get Setting Permission
        'Get all security values to individual vars
        Dim l_ba_SecuritySettings(4) As Byte
        Dim l_s_Settings As String
        Dim l_i_Loop, l_i_validLoop As Short

        Session("AllowRead_Setting") = True
        Session("AllowUpdate_Setting") = True
        Session("AllowDelete_Setting") = True
        For l_i_Loop = 0 To 4
            l_ba_SecuritySettings(l_i_Loop) = CByte("1")
        Next

        If Session("gb_SecurityOn") = True Then
            l_s_Settings = gf_GetSecuritySettings(20, UID, Session("cnGlobal"), True)
            ' Empty fields between bars become 1. The Replace is run three times because matches
            ' don't overlap: "|0|||" becomes "|0|1||" after one pass and "|0|1|1|" after the next.
            l_s_Settings = l_s_Settings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' A leading bar is taken to pair with a trailing one, and Mid drops both. For example,
            ' "|0|1|1|" has length 7, so Mid(s, 2, 5) gives "0|1|1".
            If Left(l_s_Settings, 1) = "|" Then
                l_s_Settings = Mid(l_s_Settings, 2, l_s_Settings.Length - 2)
            End If

            l_i_validLoop = 0
            ' Single-character flags sit at even positions, with bars between them, so the loop
            ' steps by 2 while l_i_validLoop counts slots. For "0|1|1" it reads positions 0, 2 and
            ' 4 into slots 0, 1 and 2, giving 0, 1, 1.
            For l_i_Loop = l_i_validLoop To CShort(Len(Trim(l_s_Settings)) - 1) Step 2
                Try
                    ' Resets the slot to 1 before parsing. Once l_i_validLoop passes 4 the index
                    ' is out of range, and the empty Catch swallows the error.
                    l_ba_SecuritySettings(l_i_validLoop) = CByte("1")
                Catch ex As Exception
                End Try
                Try
                    ' A character that CByte cannot convert leaves the slot at 1, so unreadable
                    ' flags count as allowed.
                    l_ba_SecuritySettings(l_i_validLoop) = CByte(l_s_Settings.Substring(l_i_Loop, 1))
                Catch ex As Exception
                End Try
                l_i_validLoop = CShort(l_i_validLoop + 1)
            Next


            ' Slot 0 is the read right. A zero here means the page may not be shown at all.
            If l_ba_SecuritySettings(0) = 0 Then ' Allow Access
                Session("AllowRead_Setting") = False

            End If
            ' The permission message is written and Response.End stops the request, so no other
            ' page processing or rendering follows.
            If Session("AllowRead_Setting") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(gs_SecurityPermissionMessageRoot)
                Response.End()
            End If

            ' Slot 1 is the update right. fp_ImplementSettingSecurity reads this flag to enable
            ' cmdSave and lnkSave.
            If l_ba_SecuritySettings(1) = 0 Then
                Session("AllowUpdate_Setting") = False

            End If

            ' Slot 2 is the delete right. It is only stored in Session here.
            If l_ba_SecuritySettings(2) = 0 Then
                Session("AllowDelete_Setting") = False

            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds client-side attributes only; no server values change, apart from what fp_GetLogLinkPath
    ''' loads.
    ''' </summary>
    Private Sub fp_ControlAttributes()

        ' The invoice template buttons open the popup rooted at Invoices, for selecting a single
        ' rpc file. The path is relative, and txtBox names the field that receives the choice.
        cmdBrowseFixed.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIFixed&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseHourly.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIHourly&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseHnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIHnte&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseMarketing.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIMarketing&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseOverhead.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIOverhead&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowsePercent.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIPercent&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseRecurring.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtRecurring&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseTnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDITnte&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseManual.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIManual&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseJoint.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDIJoin&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseCostPlus.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtCostPlus&RootFolder=Invoices&FileType=rpc&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        ' The report buttons work the same way, but the popup is rooted at Reports and lists rpt
        ' files.
        cmdBrowseSFixed.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSFixed&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSHourly.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSHourly&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSHnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSHnte&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSMarketing.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSMarketing&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSOverhead.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSOverhead&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSPercent.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSPercent&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSRecurring.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRecurring&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSRnte.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRnte&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseSManual.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSManual&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")
        cmdBrowseRetainer.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtDSRetainer&RootFolder=Reports&FileType=rpt&SelMode=File&IsAbsolutePath=False','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        ' Each tab header shows its own content panel and passes its tab number, 1 to 7, to
        ' setTextValue. Returning false stops the click from posting back.
        pnlTimeExp.Attributes.Add("onclick", "javascript: showPanel('pnlTE','pnlTimeExp');setTextValue('1');return false;")
        pnlTabActivity.Attributes.Add("onclick", "javascript: showPanel('pnlActivity','pnlTabActivity');setTextValue('2');return false;")
        pnlTabTemplate.Attributes.Add("onclick", "javascript: showPanel('pnlTemplate','pnlTabTemplate');setTextValue('3');return false;")
        pnlTabOptions.Attributes.Add("onclick", "javascript: showPanel('pnlOptions','pnlTabOptions');setTextValue('4');return false;")
        pnlTabMisc.Attributes.Add("onclick", "javascript: showPanel('pnlMisc','pnlTabMisc');setTextValue('5');return false;")
        pnlTabMore.Attributes.Add("onclick", "javascript: showPanel('pnlMore','pnlTabMore');setTextValue('6');return false;")

        pnlMailSettings.Attributes.Add("onclick", "javascript: showPanel('pnlMail','pnlMailSettings');setTextValue('7');return false;")

        ' Numeric fields are checked in the browser when they lose focus.
        itxtMaxRecords.Attributes.Add("onblur", "javascript:IsValidNo(this)")
        itxtDateEntOlder.Attributes.Add("onblur", "javascript:IsNumeric2(this)")
        itxtDateEntGreater.Attributes.Add("onblur", "javascript:IsNumeric2(this)")
        ' The help link opens the global settings help page through the DisplayHelp script.
        lnkHelp.Attributes.Add("href", "javascript:DisplayHelp('/settings/global_settings.htm',true)")

        ichkShowAHrs.Attributes.Add("onclick", "javascript:return chkHrs()")
        ichkShowBHrs.Attributes.Add("onclick", "javascript:return chkHrs()")

        ' Each leave-type list runs its own validator on click, and that validator can cancel the
        ' click.
        ddVacationTime.Attributes.Add("onclick", "javascript:return VacVal()")
        ddSickTime.Attributes.Add("onclick", "javascript:return SickVal()")
        ddHolidayTime.Attributes.Add("onclick", "javascript:return HoliVal()")
        ddCompTime.Attributes.Add("onclick", "javascript:return CompVal()")
        ' The minimum time increment field filters keystrokes through MinTimeFormat and sets a
        ' default value on blur.
        txtMinTIncVal.Attributes.Add("onblur", "javascript:SetDefaltValue(this.value);")
        txtMinTIncVal.Attributes.Add("onKeyPress", "javascript:return MinTimeFormat(event);")

        ' Rate and standard-hours fields accept only keys that NumericOnly allows. On blur,
        ' RatesEdited receives the id of the field that changed.
        txtRate1.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate1.Attributes.Add("onblur", "javascript:RatesEdited('txtRate1');")
        txtRate2.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate2.Attributes.Add("onblur", "javascript:RatesEdited('txtRate2');")
        txtRate3.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtRate3.Attributes.Add("onblur", "javascript:RatesEdited('txtRate3');")

        txtEmpStndHrsWeek.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtEmpStndHrsWeek.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStndHrsWeek');")
        txtEmpStndHrsDay.Attributes.Add("onkeypress", "javascript:return NumericOnly(event)")
        txtEmpStndHrsDay.Attributes.Add("onblur", "javascript:RatesEdited('txtEmpStndHrsDay');")

        ' Loads the two path fields and wires their browse buttons, which depend on the loaded
        ' paths.
        fp_GetLogLinkPath()

        ' Typing is blocked in both path fields, so their values can only be set through the
        ' browse popup.
        txtLogPath.Attributes.Add("onKeyDown", "javascript:return false;")
        txtLinkFilePath.Attributes.Add("onKeyDown", "javascript:return false;")

    End Sub

    ''' <summary>
    ''' Every step runs inside one Try with an empty Catch, so any failure silently skips all the
    ''' steps after it, including the attachment path and its browse button.
    ''' </summary>
    Private Sub fp_GetLogLinkPath()

        Try
            ' Reads the LogPath key in section APPSETTINGS of the settings source named by
            ' Session("gs_SettingPath").
            txtLogPath.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", CStr(Session("gs_SettingPath")))

            ' An empty setting falls back to the physical folder of the current page.
            If txtLogPath.Text = "" Then
                txtLogPath.Text = Server.MapPath(".")
            Else
                txtLogPath.Text = txtLogPath.Text
            End If

            ' CBool throws on an empty or non-boolean LogEvents value. Control then jumps to the
            ' Catch, and the rest of this method is skipped.
            chkLogPath.Checked = CBool(TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", CStr(Session("gs_SettingPath"))))

            Dim RootFolder As String = ""
            ' Works out the popup's root folder. The text up to the first backslash is dropped,
            ' slashes are turned forward, and the last segment is removed: "C:\App\Logs" becomes
            ' "App/Logs" and then "App". If there is no backslash, IndexOf gives -1, so the whole
            ' path is kept.
            Dim cmdWindowPath As String = txtLogPath.Text.Substring(txtLogPath.Text.IndexOf("\") + 1)
            cmdWindowPath = cmdWindowPath.Replace("\", "/")
            Select Case cmdWindowPath.Contains("/")
                Case True : RootFolder = cmdWindowPath.Substring(0, cmdWindowPath.LastIndexOf("/"))
                Case Else : RootFolder = cmdWindowPath
            End Select

            ' Unlike the template buttons, this popup picks a folder, not a file, and returns an
            ' absolute path.
            cmdBrowseLogPath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtLogPath&RootFolder=" + RootFolder + "&FileType=mdb&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

            txtLinkFilePath.Text = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "FileAttachmentPath", CStr(Session("gs_SettingPath")))

            If txtLinkFilePath.Text = "" Then
                txtLinkFilePath.Text = Server.MapPath(".")
            Else
                txtLinkFilePath.Text = txtLinkFilePath.Text
            End If

            ' Derives the attachment root folder the same way as the log path above.
            cmdWindowPath = txtLinkFilePath.Text.Substring(txtLinkFilePath.Text.IndexOf("\") + 1)
            cmdWindowPath = cmdWindowPath.Replace("\", "/")
            Select Case cmdWindowPath.Contains("/")
                Case True : RootFolder = cmdWindowPath.Substring(0, cmdWindowPath.LastIndexOf("/"))
                Case Else : RootFolder = cmdWindowPath
            End Select

            ' Folder selection with an absolute path, as for the log path. It fills
            ' txtLinkFilePath.
            cmdBrowseLinkFilePath.Attributes.Add("onClick", "javascript:var Nwnd= window.open('folderlist.aspx?frm=GlobalSettings&txtBox=txtLinkFilePath&RootFolder=" + RootFolder + "&FileType=txt&SelMode=Folder&IsAbsolutePath=True','List_Form','status=0,top=20,left=70,toolbar=0,width=580,height=600,scrollbars=1,resizable=1');Nwnd.focus();")

        Catch ex As Exception
        Finally
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' The image button click only passes control on to fp_SaveSettings.
    ''' </summary>
    Protected Sub cmdSave_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles cmdSave.Click
        fp_SaveSettings()
    End Sub

End Class
