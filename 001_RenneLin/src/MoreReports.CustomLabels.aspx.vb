' Adjusts parts of the report-selection page. One handler switches the sixth filter group between
' discrete-value entry and range entry by toggling which controls are enabled. A helper rewrites
' report column headings by swapping built-in entity words for labels held in session state. The
' helper changes the caller's string in place through ByRef. Its replacements run in a fixed
' sequence, each acting on the output of the ones before, so the order of its checks decides the
' final text.
Imports System
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Math
Imports VB = Microsoft.VisualBasic
Imports CrystalDecisions.Web
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared

Partial Public Class MoreReports
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Keeps the two modes exclusive. When discrete is checked, the from/to boxes are disabled,
    ''' range is unchecked, and the discrete list box and its picker button are enabled; unchecking
    ''' reverses each of these. The two list-image buttons end up disabled in both modes.
    ''' </summary>
    Protected Sub OptDiscrete6_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles OptDiscrete6.CheckedChanged

        TxtFrom6.Enabled = Not (OptDiscrete6.Checked)
        TxtTo6.Enabled = Not (OptDiscrete6.Checked)
        ImgListFrom6.Enabled = False
        ImgListTo6.Enabled = False
        OptRange6.Checked = Not (OptDiscrete6.Checked)
        txtDiscrete6.Enabled = OptDiscrete6.Checked
        btnSelectItems6.Enabled = OptDiscrete6.Checked

    End Sub
    ''' <summary>
    ''' Each numbered "Other" token is replaced by the entity's base label, a space and the matching
    ''' numbered label, before the bare entity words are handled further down. For example, with
    ''' gs_Project_CusLabels_0 = "Job" and gs_Project_CusLabels_2 = "Code", "ProjectOther2 Total"
    ''' becomes "Job Code Total", so the later "Project" check no longer matches. Matching is
    ''' case-sensitive.
    ''' </summary>
    Private Sub fp_CustomLabelFieldHeadings(ByRef pColumnHeader As String)
        If (pColumnHeader.Contains("ProjectOther1")) Then
            ' With &, a missing session value counts as an empty string, so an absent base label
            ' leaves a leading space before the numbered label.
            pColumnHeader = pColumnHeader.Replace("ProjectOther1", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_1"))
        End If
        If (pColumnHeader.Contains("ProjectOther2")) Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther2", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_2"))
        End If
        If (pColumnHeader.Contains("ProjectOther3")) Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther3", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_3"))
        End If
        If (pColumnHeader.Contains("ProjectOther4")) Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther4", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_4"))
        End If
        If (pColumnHeader.Contains("ProjectOther5")) Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther5", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_5"))
        End If
        If (pColumnHeader.Contains("ProjectOther6")) Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther6", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_6"))
        End If
        If (pColumnHeader.Contains("ProjectOther7")) Then
            pColumnHeader = pColumnHeader.Replace("ProjectOther7", Session("gs_Project_CusLabels_0") & " " & Session("gs_Project_CusLabels_7"))
        End If
        If (pColumnHeader.Contains("ClientOther1")) Then
            pColumnHeader = pColumnHeader.Replace("ClientOther1", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_1"))
        End If
        If (pColumnHeader.Contains("ClientOther2")) Then
            pColumnHeader = pColumnHeader.Replace("ClientOther2", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_2"))
        End If
        If (pColumnHeader.Contains("ClientOther3")) Then
            pColumnHeader = pColumnHeader.Replace("ClientOther3", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_3"))
        End If
        If (pColumnHeader.Contains("ClientOther4")) Then
            pColumnHeader = pColumnHeader.Replace("ClientOther4", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_4"))
        End If
        If (pColumnHeader.Contains("ClientOther5")) Then
            pColumnHeader = pColumnHeader.Replace("ClientOther5", Session("Client_CustomLabel") & " " & Session("Client_CustomLabel_5"))
        End If

        If (pColumnHeader.Contains("EmpOther1")) Then
            pColumnHeader = pColumnHeader.Replace("EmpOther1", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_1"))
        End If
        If (pColumnHeader.Contains("EmpOther2")) Then
            pColumnHeader = pColumnHeader.Replace("EmpOther2", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_2"))
        End If
        If (pColumnHeader.Contains("EmpOther3")) Then
            pColumnHeader = pColumnHeader.Replace("EmpOther3", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_3"))
        End If
        If (pColumnHeader.Contains("EmpOther4")) Then
            pColumnHeader = pColumnHeader.Replace("EmpOther4", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_4"))
        End If
        If (pColumnHeader.Contains("EmpOther5")) Then
            pColumnHeader = pColumnHeader.Replace("EmpOther5", Session("gs_Employee_CusLabels_0") & " " & Session("gs_Employee_CusLabels_5"))
        End If

        ' These generic words must come after the numbered tokens. If they ran earlier, "Project"
        ' inside "ProjectOther1" would be replaced first and leave the label followed by "Other1".
        ' Here the session value goes straight into Replace, so a missing value removes the word
        ' instead of substituting text.
        If (pColumnHeader.Contains("Activity")) Then
            pColumnHeader = pColumnHeader.Replace("Activity", Session("Activity_CustomLabel"))
        End If
        If (pColumnHeader.Contains("Expense")) Then
            pColumnHeader = pColumnHeader.Replace("Expense", Session("EC_CustomLabel"))
        End If
        ' Each step scans the current text, so a label inserted above that itself contains a later
        ' word, such as "Client", is rewritten again by that later check.
        If (pColumnHeader.Contains("Project")) Then
            pColumnHeader = pColumnHeader.Replace("Project", Session("gs_Project_CusLabels_0"))
        End If
        If (pColumnHeader.Contains("Client")) Then
            pColumnHeader = pColumnHeader.Replace("Client", Session("Client_CustomLabel"))
        End If
        If (pColumnHeader.Contains("Employee")) Then
            pColumnHeader = pColumnHeader.Replace("Employee", Session("gs_Employee_CusLabels_0"))
        End If
        If (pColumnHeader.Contains("Vendor")) Then
            pColumnHeader = pColumnHeader.Replace("Vendor", Session("VNDRCustonLabel"))
        End If
        If (pColumnHeader.Contains("Budget")) Then
            pColumnHeader = pColumnHeader.Replace("Budget", Session("Budget_CustomLabel"))
        End If
        ' The joined and spaced spellings map to the same label, so either heading form is
        ' covered; the same holds for the expense-log pair below.
        If (pColumnHeader.Contains("TimeEntry")) Then
            pColumnHeader = pColumnHeader.Replace("TimeEntry", Session("TECustomLabel"))
        End If
        If (pColumnHeader.Contains("Time Entry")) Then
            pColumnHeader = pColumnHeader.Replace("Time Entry", Session("TECustomLabel"))
        End If
        If (pColumnHeader.Contains("ExpLog")) Then
            pColumnHeader = pColumnHeader.Replace("ExpLog", Session("ELCustomLabel"))
        End If
        If (pColumnHeader.Contains("Exp Log")) Then
            pColumnHeader = pColumnHeader.Replace("Exp Log", Session("ELCustomLabel"))
        End If
        ' "Expense" is checked a second time here, which catches the word if any label substituted
        ' since the first check introduced it.
        If (pColumnHeader.Contains("Expense")) Then
            pColumnHeader = pColumnHeader.Replace("Expense", Session("EC_CustomLabel"))
        End If
        ' "Purchase Order" contains none of the earlier words, so its place at the end of the
        ' sequence doesn't change its result.
        If (pColumnHeader.Contains("Purchase Order")) Then
            pColumnHeader = pColumnHeader.Replace("Purchase Order", Session("PurchaseOrder_CustomLabel"))
        End If
    End Sub
End Class
