' Restores the manual invoice screen from session values set by the time-entry screen, applies
' saved per-user display dates, and works out a new invoice number. fp_getLastSettings clears
' cached session tables, refills the dropdowns, then copies project, invoice, client and date
' values from the session into the controls and zeroes the totals. fp_GetLastUserInfo replaces the
' time-entry date range with the user's saved range when one exists. GetNewInvNumberMI takes the
' next automatic number, swaps in the project's custom prefix, number and postfix when the project
' asks for it, and can load the project memo. The first two methods catch and discard exceptions,
' so a failure stops the remaining steps silently.
Imports System.Data
Imports System.Data.OleDb
Imports System.Web
Imports Jayrock.Json
Imports System.Web.HttpServerUtility
Imports System.Configuration
Imports System.Web.UI.Page
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState


#Region "Set Last Settings"
    Private Sub fp_getLastSettings()
        Try

            Session("MInvdtBudget") = Nothing
            Session("MInvdtProject") = Nothing
            Session("MInvdtEstimate") = Nothing
            Session("MInvdtInvoice") = Nothing
            Session("MInvdtBS") = Nothing

            fp_PopulateComboProject()
            fp_PopulateComboBudget()
            fp_PopulateComboEstimate()
            fp_FillInvCombo()
            fp_PopulateComboitems()

            ' The selections are cleared after the combos are refilled, so budget, estimate and
            ' previous invoice start with no choice.
            ddBudget.SelectedValue = ""
            ddEstimate.SelectedValue = ""
            ddPrevInvoice.SelectedValue = ""

            fp_ResetGlobalVariables(False)

            'step 1 -> getting selected data from TE

            fb_IsTEELEdited = True
            txtProjectID.Text = Session("TEProjID")
            txtInv.Text = Session("TEInvNO")
            ddInvNum.SelectedValue = Session("TransID")
            txtInv.Attributes("InvNoWithBraces") = Session("TEInvNoBraces")
            txtInv.Attributes("CustomInvoiceNumber") = Session("TECustomInvNo")

            Try

                ' Each checkbox is restored inside its own Try, so a session value that CBool
                ' cannot convert leaves that box unchanged and does not stop the steps that
                ' follow.
                If Session("chkNonBilllableItems") IsNot Nothing Then

                    Me.chkNonBilllableItems.Checked = CBool(Session("chkNonBilllableItems"))

                End If

            Catch ex As Exception

            End Try

            Try

                If Session("chkShowDates") IsNot Nothing Then

                    Me.chkShowDates.Checked = CBool(Session("chkShowDates"))

                End If

            Catch ex As Exception

            End Try


            ' A session value that is not a date makes CDate throw, and the outer Catch then skips
            ' every step below, so client, date and total fields keep their earlier values.
            Dim ld_dtFrom As Date = CDate(Session("TEdtFrom"))
            Dim ld_dtTo As Date = CDate(Session("TEdtTo"))

            lblClient.Text = Session("Clientaddress") & ""
            txtClientRetainer.Text = Session("MIClientRet") & "" ' setting client retainer balance value for the billing client
            txtRetAva.Text = Session("MIProjRetAva") & "" ' setting project retainer available value for the project

            ' The invoice date defaults to today, while the from and to dropdowns take the range
            ' passed from time entry.
            ddMonth.SelectedValue = Today.Month
            ddday.SelectedValue = Today.Day
            ddYear.SelectedValue = Today.Year

            ddTEDayFrom.SelectedValue = ld_dtFrom.Day
            ddTEMonthFrom.SelectedValue = ld_dtFrom.Month
            ddTEYearFrom.SelectedValue = ld_dtFrom.Year

            ddTEDayTo.SelectedValue = ld_dtTo.Day
            ddTEMonthTo.SelectedValue = ld_dtTo.Month
            ddTEYearTo.SelectedValue = ld_dtTo.Year

            ddPrevInvoice.SelectedValue = ""
            lblTotal.Text = FormatCurrency("0")
            lblsubtotal.Text = FormatCurrency("0")
            lblTaxTot.Text = FormatCurrency("0")
            mskMisc.Text = ""
            mskDisc.Text = ""
            mskPaidToday.Text = ""
            mskRetainer.Text = ""
            ' Both retainer fields are set again here from the same session values as above.
            txtRetAva.Text = Session("MIProjRetAva") & ""
            txtClientRetainer.Text = Session("MIClientRet") & ""
            txtServiceAmt.Text = ""
            txtExpAmt.Text = ""
            lblBalDue.Text = ""
            fs_CurrTaxAmt = "0"
            fs_CurrTotal = "0"


        Catch ex As Exception
        Finally

        End Try
    End Sub

    Private Sub fp_GetLastUserInfo()
        Try
            Dim ls_DispParam As String
            Dim ldt_ShowDocDate As Date
            Dim ldt_ShowDocDateTo As Date

            ' The per-user setting is read with the user ID in upper case and defaults to "0".
            ls_DispParam = gf_GetSettings(Session("cnGlobal"), "MI_DisplaySettings", "0", True, UCase(Session("gs_UserID")))

            Dim larr_DispParam() As String = Split(ls_DispParam, ",")

            ' The default "0" splits into one element, so UBound is 0 and the time-entry dates
            ' stay. A stored value with a comma gives UBound 1, and its first two parts are read
            ' as the from and to dates.
            If UBound(larr_DispParam) > 0 Then


                ldt_ShowDocDate = CDate(larr_DispParam(0))
                ldt_ShowDocDateTo = CDate(larr_DispParam(1))

                ddTEDayFrom.SelectedValue = ldt_ShowDocDate.Day
                ddTEMonthFrom.SelectedValue = ldt_ShowDocDate.Month
                ddTEYearFrom.SelectedValue = ldt_ShowDocDate.Year

                ddTEDayTo.SelectedValue = ldt_ShowDocDateTo.Day
                ddTEMonthTo.SelectedValue = ldt_ShowDocDateTo.Month
                ddTEYearTo.SelectedValue = ldt_ShowDocDateTo.Year


            End If

        Catch ex As Exception
        Finally

        End Try
    End Sub
#End Region

#Region " GET THE NEW INVOICE NUMBER "

    Private Sub GetNewInvNumberMI()
        Dim ls_InvNum As String
        ls_InvNum = gf_AutoIncrement(Session("LastInvNum").ToString, "LastInvNum", False, "INV_NEXT")
        If ls_InvNum <> "" Then
            ' The number is cut to 95 characters. The braced form goes into an attribute, and the
            ' visible text drops the braces, so "{A}12" is shown as "A12".
            If ls_InvNum.Length > 95 Then
                ls_InvNum = ls_InvNum.Substring(0, 95)
            End If
        End If

        txtInv.Attributes.Add("InvNoWithBraces", ls_InvNum)
        ls_InvNum = Replace(Replace(ls_InvNum, "{", ""), "}", "")
        txtInv.Text = ls_InvNum
        Session("CustomInvoiceNumber") = False

        If txtProjectID.Text.Trim <> "" Then
            Dim drProject As DataRow

            ' Quotes in the project ID are doubled for the SQL literal. Rows(0) throws when no
            ' project matches, and with no Try here the exception reaches the caller.
            drProject = gf_GetDataTable(Session("cnGlobal"), "SELECT UseCustomInvNum, InvPrefix, InvNum, InvPostFix, UseProjectMemoOnInv, ProjectMemo " & _
                                                              " FROM Project WHERE ProjectID = '" & Replace(txtProjectID.Text.Trim, "'", "''") & "'").Rows(0)

            ' The flag is compared with -1 as the billing review compares it: a Yes/No column that
            ' the provider gives as a Boolean (as Jet does) reads True, which equals -1.
            If drProject("UseCustomInvNum") = -1 Then
                'Getcustom Inv No
                Dim ls_CustNum As String = drProject("InvNum") & ""
                ' An empty stored number counts as 0. Prefix "P-", InvNum "41" and postfix "-X"
                ' give "P-42-X", with "42" kept in the CustomInvoiceNumber attribute.
                If ls_CustNum.Trim = "" Then ls_CustNum = "0"
                ls_InvNum = drProject("InvPrefix") & _
                                            String.Concat("", (1 + Convert.ToInt64(ls_CustNum)).ToString) & _
                                            "" + drProject("InvPostfix") & ""
                txtInv.Attributes("CustomInvoiceNumber") = (1 + Convert.ToInt64(ls_CustNum)).ToString
                txtInv.Text = ls_InvNum.Trim
                txtInv.Attributes("InvNoWithBraces") = txtInv.Text
                Session("CustomInvoiceNumber") = True
            End If

            If drProject("UseProjectMemoOnInv") = -1 Then
                ' The memo is converted from RTF to plain text only when the project's flag is
                ' set.
                txtMemo.Text = CRTF2Text(drProject("ProjectMemo").ToString & "")
                ' An "&nbsp;" result is treated as an empty memo.
                If txtMemo.Text = "&nbsp;" Then txtMemo.Text = ""
            End If
        End If
    End Sub
#End Region

    Private Sub fp_Addnew()
        ' Clearing the grid selection leaves no invoice line selected.
        grdManualInv.SelectedIndex = -1
    End Sub

End Class
End Namespace
