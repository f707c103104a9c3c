' Turns stored per-user security strings and settings into Session flags and control states for
' the time-entry page. fp_GetTimeCardUserSecurity first sets every time-entry permission to True.
' It then clears each one whose digit in the module 8 security string is 0, and reads the module
' 31 string for project control. fp_GetOtherSettings loads user and system settings through
' gf_GetSettings and shows, hides or enables controls. The approval checkbox there reads
' giAllowToApproveTEs, so the security method must run first for that flag to hold the user's
' setting.
Imports System.Data.OleDb
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Web.SessionState

Namespace RenneLin
Partial Public Class TC1_AJAX
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Security strings are pipe-separated single digits, one per permission slot; a missing or
    ''' non-numeric slot counts as allowed, so only an explicit 0 removes a right.
    ''' </summary>
    Private Sub fp_GetTimeCardUserSecurity(ByVal UID As String)
        'CAVEATs:
        'If some one did not allow addition and it is disabled, deleting and updating wont work anymore
        '------------------------------------------------------------
        'TimeSheet security:
        'It should work. Most probably deleting TS should also be disabled as TCs do not exist anymore
        'Enable updating employee header because it has the notes command button, otherwise no notes would be allowed....?
        'TS
        Dim elements As Integer = 24
        Dim i, k As Short
        ' Holds one byte per permission slot; assigning the string "1" below converts it to the
        ' byte 1.
        Dim abSecurity(elements - 1) As Byte
        Dim sSecuritySettings As String
        Dim iTotalLen As Short
        Dim j As Short
        ' All flags are set True before the supervisor check, so the supervisor account leaves
        ' with full access and skips both string reads, including the project-control section.
        Session("giAllowToUseTC") = True
        Session("giTEAllowUpdate") = True
        Session("giTEAllowDelete") = True
        Session("giTEAllowAddNew") = True
        Session("giTERUDNUrTEs") = True
        Session("giAllowToApproveTEs") = True
        Session("giAllowBN_NB") = True
        Session("giTEAllowPrint") = True
        Session("giTEAdjustDateBeyondSystemSettings") = True
        Session("gi_TEAllowBilledEdit") = True
        Session("giTEAllowMemo") = True
        Session("gi_TEShowBill_CostRates") = True
        Session("gi_TEAllowPostedEdit") = True
        Session("gi_TEAllowDescriptionEdit") = True
        Session("gi_TEAllow_RUD_EmpMNGR") = True
        Session("gi_TEAllow_OT") = True
        Session("giTEAccesTopEval") = True
        Session("gi_TEAllowApproveOwnTime") = True
        Session("gi_ShowSubmitOptionsWhenSubmittingTime") = True
        Session("giTE_SkipEmployeeControl") = True
        If Session("gs_UserID").ToUpper = "SUPERVISOR" Then Exit Sub
        'By default give access to everything
        For k = 0 To abSecurity.Length - 1
            abSecurity(k) = "1"
        Next k
        ' Module 8 is the time-entry permission set read for this user.
        sSecuritySettings = gf_GetSecuritySettings(8, UID, Session("cnGlobal"), True)
        ' One Replace pass does not fill adjacent empty slots because matches do not overlap,
        ' hence three passes; for example "1|||0" becomes "1|1||0" after the first pass and
        ' "1|1|1|0" after the second.
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        ' Strips the first and last character, which assumes the string both starts and ends with
        ' a pipe; "|1|0|1|" becomes "1|0|1".
        If Left(sSecuritySettings, 1) = "|" Then
            sSecuritySettings = Mid(sSecuritySettings, 2, sSecuritySettings.Length - 2)
        End If
        iTotalLen = Len(Trim(sSecuritySettings)) - 1
        ' Reads every second character, so digits sit at even offsets: "1|0|1" gives slots 0, 1
        ' and 2 the values 1, 0 and 1. j is not assigned before this loop and starts at 0.
        For i = 0 To iTotalLen Step 2
            ' Past slot 23 this index throws and the empty Catch swallows it, so digits beyond the
            ' 24th are dropped silently.
            Try
                abSecurity(j) = "1"
            Catch
            End Try
            ' A character that is not a digit makes CByte throw, leaving the 1 written just above,
            ' so that slot stays allowed.
            Try
                abSecurity(j) = CByte(sSecuritySettings.Substring(i, 1))
            Catch
            End Try
            j = j + 1
        Next i
        ' With security off, the parsed digits are ignored and every flag keeps True; slots 5, 8,
        ' 11 and 23 are never checked.
        If Session("gb_SecurityOn") = True Then
            If abSecurity(0) = 0 Then
                Session("giAllowToUseTC") = False
            End If
            If abSecurity(1) = 0 Then
                Session("giTEAllowUpdate") = False
            End If
            If abSecurity(2) = 0 Then
                Session("giTEAllowDelete") = False
            End If
            If abSecurity(3) = 0 Then
                Session("giTEAllowAddNew") = False
            End If
            If abSecurity(4) = 0 Then
                Session("giTERUDNUrTEs") = False
            End If
            If abSecurity(6) = 0 Then
                Session("giAllowToApproveTEs") = False
            End If
            If abSecurity(7) = 0 Then
                Session("giAllowBN_NB") = False
            End If
            If abSecurity(9) = 0 Then
                Session("giTEAccesTopEval") = False
            End If
            If abSecurity(10) = 0 Then
                Session("giTEAllowPrint") = False
            End If
            If abSecurity(12) = 0 Then
                Session("giTEAdjustDateBeyondSystemSettings") = False
            End If
            If abSecurity(13) = 0 Then
                Session("gi_TEAllowBilledEdit") = False
            End If
            If abSecurity(14) = 0 Then
                Session("giTEAllowMemo") = False
            End If
            If abSecurity(15) = 0 Then
                Session("gi_TEShowBill_CostRates") = False
            End If
            If abSecurity(16) = 0 Then
                Session("gi_TEAllowPostedEdit") = False
            End If
            If abSecurity(17) = 0 Then
                Session("gi_TEAllowDescriptionEdit") = False
            End If
            If abSecurity(18) = 0 Then
                Session("gi_TEAllow_RUD_EmpMNGR") = False
            End If
            If abSecurity(19) = 0 Then
                Session("gi_TEAllow_OT") = False
            End If
            If abSecurity(20) = 0 Then
                Session("gi_ShowSubmitOptionsWhenSubmittingTime") = False
            End If
            If abSecurity(21) = 0 Then
                Session("gi_TEAllowApproveOwnTime") = False
            End If
            ' Below five paid users the skip flag is forced True; otherwise CBool turns slot 22
            ' into True for any nonzero digit and False for 0.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then  'In the evaluation mode it should not be enabled!
                Session("giTE_SkipEmployeeControl") = True
            Else
                Session("giTE_SkipEmployeeControl") = CBool(abSecurity(22))
            End If
        End If
        ' Response.End stops the request here, so nothing after this runs for a user denied
        ' time-card use.
        If Session("giAllowToUseTC") = False Then
            Response.Write(gs_SecurityPermissionMessage)
            Response.End()

        End If
        '------------------------------------------------------------
        'TimeCard security
        '------------------------------------------------------------
        ReDim abSecurity(4)
        'By default give access to everything
        For k = 0 To abSecurity.Length - 1
            abSecurity(k) = "1"
        Next k
        ' The array is now 5 slots, each reset to 1; module 31 holds the time-card permissions and
        ' is parsed the same way as module 8.
        sSecuritySettings = gf_GetSecuritySettings(31, UID, Session("cnGlobal"), True)
        sSecuritySettings = sSecuritySettings.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        If Left(sSecuritySettings, 1) = "|" Then
            sSecuritySettings = Mid(sSecuritySettings, 2, sSecuritySettings.Length - 2)
        End If
        ' j still holds the slot count from the first loop, so it must be reset or every write
        ' would fall outside the 5-slot array.
        j = 0
        iTotalLen = Len(Trim(sSecuritySettings)) - 1
        For i = 0 To iTotalLen Step 2
            Try
                abSecurity(j) = "1"
            Catch
            End Try
            Try
                abSecurity(j) = CByte(sSecuritySettings.Substring(i, 1))
            Catch
            End Try
            j = j + 1
        Next i
        ' Either slot 0 or slot 1 being 0 clears gi_AllowProjectControl; this section never sets
        ' it True and is not gated by gb_SecurityOn.
        If abSecurity(0) = 0 Then
            Session("gi_AllowProjectControl") = False
        End If
        If abSecurity(1) = 0 Then
            Session("gi_AllowProjectControl") = False
        End If
    End Sub

    ''' <summary>
    ''' Settings read with True and sUserID are per user, those with False and an empty ID are
    ''' system-wide; each call passes the default returned when nothing is stored.
    ''' </summary>
    Private Sub fp_GetOtherSettings()
        Dim sUserID As String
        Dim sValue As String
        Dim sPart() As String

        sUserID = UCase(Session("gs_UserID"))
        ' The stored field name goes straight into an ORDER BY fragment, with a trailing space so
        ' more text can be appended.
        Session("TCSV_OrderBy") = "ORDER BY " & gf_GetSettings(Session("cnGlobal"), "TCSV_GRID_SORTFLD", "TEDate", True, sUserID) & " "
        Session("TCSV_EmployeeListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_EMP_SORTFLD", "EmployeeID", True, sUserID)
        Session("TCSV_ProjectListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_PROJ_SORTFLD", "ProjectID", True, sUserID)
        Session("TCSV_ActivityListSortField") = gf_GetSettings(Session("cnGlobal"), "TCSV_ACTIVITY_SORTFLD", "ActivityID", True, sUserID)
        Session("ShowVendors") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_VENDORS", "True", True, sUserID))
        Session("RBAddNewModeTE") = CBool(gf_GetSettings(Session("cnGlobal"), "RETURN_NEW_MODE_TE", "True", True, sUserID))
        'Flag to show or hide tax 1, 2 and 3
        Session("ShowTax1FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX1_FLD_TE", "False", True, sUserID))
        If Session("ShowTax1FieldforTE") = True Then
            txtTETax1.Visible = True
            TimeEntryTax1Label.Visible = True
        Else
            txtTETax1.Visible = False
            TimeEntryTax1Label.Visible = False
        End If
        Session("ShowTax2FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX2_FLD_TE", "False", True, sUserID))
        If Session("ShowTax2FieldforTE") = True Then
            txtTETax2.Visible = True
            TimeEntryTax2Label.Visible = True
        Else
            txtTETax2.Visible = False
            TimeEntryTax2Label.Visible = False
        End If
        Session("ShowTax3FieldforTE") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TAX3_FLD_TE", "False", True, sUserID))
        If Session("ShowTax3FieldforTE") = True Then
            txtTETax3.Visible = True
            TimeEntryTax3Label.Visible = True
        Else
            txtTETax3.Visible = False
            TimeEntryTax3Label.Visible = False
        End If

        ' Depends on giAllowToApproveTEs having already been set by fp_GetTimeCardUserSecurity.
        If Session("giAllowToApproveTEs") = True Then
            chkApproved.Enabled = True
        Else
            chkApproved.Enabled = False
        End If
        Session("ShowAHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_A_HRS", "True", False, ""))
        Session("ShowBHrs") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_B_HRS", "False", False, ""))

        ' These two blocks only hide controls; when a setting is True the controls keep whatever
        ' visibility they already have.
        If Session("ShowAHrs") = False Then
            txtaHours.Visible = False
            lblaHours.Visible = False
        End If
        If Session("ShowBHrs") = False Then
            txtTEHours.Visible = False
            lblTEHours.Visible = False
        End If

        Session("DoNotShowTotalsSys") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_SYS", "False", False, ""))
        ' The default "0" converts to False through CBool.
        Session("DoNotShowTotalsUser") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_TOTALS_USER", "0", True, Session("gs_UserID").ToUpper))
        ' The current Session value is passed as the default, so when no setting is stored
        ' MaximumRecords stays as it was.
        Session("MaximumRecords") = gf_GetSettings(Session("cnGlobal"), "MAX_RECORDS", Session("MaximumRecords"), False, "")

        ' Project control is looked up only when the view-by list is on index 1 and the text box
        ' is not blank; the index used is the one current now, before the saved display settings
        ' below may change it.
        Session("UseProjectCtrl") = False
        Select Case cmbViewBy.SelectedIndex
            Case 0
            Case 1
                If txtEmpProj.Text <> "" Then
                    Session("UseProjectCtrl") = gf_IsProjectControlON((txtEmpProj.Text.Trim), Session("cnGlobal"))
                End If
        End Select
        ' The default is the current culture's name for Sunday, which DayNames(0) holds.
        Session("FirstDayOfWeek") = gf_ConvertWeekDayToNumber(gf_GetSettings(Session("cnGlobal"), "WEEK_WEEKBEGINDAY", System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat.DayNames(0), False, ""))
        Session("MinTimeIncrement") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TIMEINCR", "0.25", False, "")
        Session("MinTimeIncrement") = gf_ConvertUSNumToGlobalDecimal(Session("MinTimeIncrement"))
        Session("SSTimeIncr") = gf_GetSettings(Session("cnGlobal"), "MODULE_FRMTIMECARD_SSTIMEINCR", "15", False, "")

        Session("DATE_ENT_OLDER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMIT", "365", False, "")
        Session("DATE_ENT_GREATER") = gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_TEDATELIMITFORWARD", "365", False, "")

        'Start & Stop time Feature
        Session("SHOW_START_STOP") = CBool(gf_GetSettings(Session("cnGlobal"), "SHOW_START_STOP", "0", True, sUserID))
        'Allow Negative Entry when entering TE
        Session("AllowNegTE") = CBool(gf_GetSettings(Session("cnGlobal"), "FRMTIMECARD_ALLOW_NEGATIVE_ENTRY", "0", False, ""))
        ' Action List Settings
        '--------------------------------------------
        sValue = gf_GetSettings(Session("cnGlobal"), "TCSV_DisplaySettings", "0", True, sUserID)
        sPart = Split(sValue, ",")
        ' The saved display string is comma-separated; with the default "0" there is one part and
        ' UBound is 0, so nothing is restored, and four or more parts are needed.
        If UBound(sPart) > 2 Then
            cmbViewBy.SelectedIndex = sPart(0)
            ' With fewer than nine parts, or a part that is not a Boolean string, the conversion
            ' throws and the rest of the block is skipped, so part 8 is not applied when part 7
            ' fails.
            Try
                chkFilters.Checked = sPart(7)
                chkMatchByName.Checked = sPart(8)
            Catch ex As Exception
            End Try
        End If

        ' Each setting string converts implicitly to Boolean for Visible; every key is read twice,
        ' once for the label and once for its text box.
        lblOther3.Visible = gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_TE", "False", True, sUserID)
        txtOther3.Visible = gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER3_FLD_TE", "False", True, sUserID)
        lblOther2.Visible = gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_TE", "False", True, sUserID)
        txtOther2.Visible = gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER2_FLD_TE", "False", True, sUserID)
        lblOther1.Visible = gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_TE", "False", True, sUserID)
        txtOther1.Visible = gf_GetSettings(Session("cnGlobal"), "SHOW_OTHER1_FLD_TE", "False", True, sUserID)

    End Sub
End Class
End Namespace
