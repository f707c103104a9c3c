' Fills a lookup list for an ID-change page. The selected radio option picks one of ten table
' queries, and the session's data provider picks the string-joining syntax. The resulting rows are
' stored in Session("SelectedID"). The same option also sets two numbers that go into the popup
' URL attached to the old-ID image and, when the merge textbox is visible, to the new-ID image.
' The shared OleDb connection and user settings come from session state, and any exception is
' reported through Alert.Show rather than rethrown.
Imports ControlHoursChecker
Imports System.Web.HttpContext
Imports System.Web.SessionState
Imports RenneLin.ImportControl
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Web.HttpServerUtility
Imports System.Data.OleDb
Imports CrystalDecisions.Web
Imports CrystalDecisions.Shared

Partial Public Class ChangeID
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState

    ''' <summary>
    ''' Set to 1 by the client-side click scripts built in fp_FillSelectedID whenever a list popup
    ''' is opened.
    ''' </summary>
    Protected WithEvents Hidden1 As Global.System.Web.UI.WebControls.HiddenField
    ''' <summary>
    ''' Its SelectedIndex (0 to 9) chooses the query in fp_FillSelectedID; any other index,
    ''' including -1 when nothing is chosen, matches no case and leaves the local variables at their
    ''' defaults.
    ''' </summary>
    Protected WithEvents SelectIDtoChange As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents txtOldID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imgListOld As Global.System.Web.UI.WebControls.Image
    ''' <summary>
    ''' Its Visible flag decides whether imglistNew is shown and given a popup script.
    ''' </summary>
    Protected WithEvents CmbMergeID As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents imglistNew As Global.System.Web.UI.WebControls.Image

    ''' <summary>
    ''' Builds one SELECT returning a ProjectID column and an ID display column of the form "id |.
    ''' name", wires the popup scripts, and caches the query result in session. Each branch sets the
    ''' same three variables, so the code after the Select uses them the same way.
    ''' </summary>
    Private Sub fp_FillSelectedID()

        Dim ls_Sql As String
        Dim lnCommandType As Integer
        Dim lnTextCtrlTypeLen As Integer

        Try
            Select Case SelectIDtoChange.SelectedIndex
                Case 0
                    ' SQL providers join with + and wrap the name in coalesce, so a null name
                    ' becomes an empty string; every other provider takes the Case Else form,
                    ' which uses & and doubled quotes to embed the " |. " literal.
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  ClientID AS ProjectID, ClientID + ' |. ' + coalesce(ClientFName,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT ClientID AS ProjectID, ClientID & "" |. "" & ClientFName  as ID "
                    End Select
                    ' The terminating semicolon is appended here, so the statement is complete
                    ' once this clause is added.
                    ls_Sql = ls_Sql & " FROM Client WHERE Status = 'Active';"
                    lnTextCtrlTypeLen = 5
                    lnCommandType = 0
                Case 1
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  ActivityID AS ProjectID, ActivityID + ' |. ' + coalesce(ActivityDescription,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT ActivityID AS ProjectID, ActivityID & "" |. "" & ActivityDescription  as ID "
                    End Select
                    ls_Sql = ls_Sql & " FROM Activity WHERE IsInActive = 0;"
                    lnTextCtrlTypeLen = 3
                    lnCommandType = 0
                Case 2
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End Select
                    ' Uses the same columns as case 7; only IsSub = 0 here versus -1 there, plus a
                    ' different lnCommandType, separates the two lists.
                    ls_Sql = ls_Sql & " FROM Employee WHERE Status = 'Active' AND IsSub=0;"
                    lnTextCtrlTypeLen = 1
                    lnCommandType = 0
                Case 3
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  FSID AS ProjectID, FSID + ' |. ' + coalesce(FSName,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT FSID AS ProjectID, FSID & "" |. "" & FSName  as ID "
                    End Select
                    ls_Sql = ls_Sql & " FROM FeeSchedule WHERE Status = 'Active';"
                    lnTextCtrlTypeLen = 13
                    lnCommandType = 0
                Case 4
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  BudgetID AS ProjectID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT BudgetID AS ProjectID, BudgetID & "" |. "" & BudgetGroupDesc  as ID "
                    End Select
                    ' Mirrors case 9 except for IsEstimate = 0 and the txtBx value.
                    ls_Sql = ls_Sql & " FROM Budget WHERE IsEstimate = 0;"
                    lnTextCtrlTypeLen = 15
                    lnCommandType = 0
                Case 5
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  ProjectID, ProjectID + ' |. ' + coalesce(ProjectName,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT ProjectID, ProjectID & "" |. "" & ProjectName  as ID "
                    End Select
                    ' No semicolon yet, because the project query still gets an optional join, the
                    ' status filter, a settings filter and ORDER BY.
                    ls_Sql = ls_Sql & " FROM Project "


                    ' The EmployeeControl join limits projects to those linked to the current user
                    ' with ControlType 1. It is skipped when the skip flag is set, when security
                    ' is off, or when the user is SUPERVISOR, compared case-insensitively through
                    ' ToUpper.
                    If Session("giProject_SkipEmployeeControl") = False And Session("gb_SecurityOn") = True And Session("gs_UserID").ToUpper <> "SUPERVISOR" Then
                        ' Single quotes in the user ID are doubled so the value stays inside its
                        ' string literal.
                        ls_Sql = ls_Sql + (" INNER JOIN (SELECT ControlID FROM EmployeeControl WHERE  ControlType = 1 AND EmployeeControl.EmployeeID = '" & Replace(CStr(Session("gs_UserID")), "'", "''") & "') EC ")
                        ls_Sql = ls_Sql & (" ON Project.ProjectID = EC.ControlID ")
                    End If

                    ls_Sql = ls_Sql & " WHERE (( ProjectStatus <> 'Main') And (ProjectStatus <> 'Inactive')) "
                    Dim cn As OleDbConnection = CType(Session("cnGlobal"), OleDbConnection)
                    ' Reads the user's PROJ_FILTERS setting with an empty default; the text is
                    ' inserted as-is into an IN list.
                    Dim filter As String = gf_GetSettings(cn, "PROJ_FILTERS", "", True, UCase(Session("gs_UserID")))
                    ' One trailing comma is dropped, so "A,B," becomes "A,B" and the IN list does
                    ' not end in an empty item.
                    If filter.EndsWith(",") Then
                        filter = filter.Substring(0, filter.Length - 1)
                    End If
                    ' An empty filter adds no clause, leaving every project whose status is
                    ' neither Main nor Inactive.
                    If Not filter = "" Then
                        ls_Sql = ls_Sql & " AND ProjectID IN(" & filter & ") "
                    End If

                    ls_Sql = ls_Sql & " ORDER BY ProjectID;"
                    lnTextCtrlTypeLen = 1
                    lnCommandType = 1
                Case 6
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  ExpID AS ProjectID, ExpID + ' |. ' + coalesce(ExpCode,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT ExpID AS ProjectID, ExpID & "" |. "" & ExpCode  as ID "
                    End Select
                    ls_Sql = ls_Sql & " From Expense WHERE IsInActive = 0;"
                    lnTextCtrlTypeLen = 24
                    lnCommandType = 0
                Case 7
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  EmployeeID AS ProjectID, EmployeeID + ' |. ' + coalesce(EmpFName,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT EmployeeID AS ProjectID, EmployeeID & "" |. "" & EmpFName  as ID "
                    End Select
                    ls_Sql = ls_Sql & " FROM Employee WHERE Status = 'Active' AND IsSub=-1;"
                    lnTextCtrlTypeLen = 1
                    lnCommandType = 2
                Case 8
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  FSExpID AS ProjectID, FSExpID + ' |. ' + coalesce(FSName,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT FSExpID AS ProjectID, FSExpID & "" |. "" & FSName  as ID "
                    End Select
                    ls_Sql = ls_Sql & " FROM FeeScheduleExp WHERE Status = 'Active';"
                    lnTextCtrlTypeLen = 14
                    lnCommandType = 1
                Case 9
                    Select Case UCase(Session("gs_DataProvider"))
                        Case "SQL"
                            ls_Sql = "SELECT  BudgetID AS ProjectID, BudgetID + ' |. ' + coalesce(BudgetGroupDesc,'')  as ID "
                        Case Else
                            ls_Sql = "SELECT BudgetID AS ProjectID, BudgetID & "" |. "" & BudgetGroupDesc  as ID "
                    End Select
                    ls_Sql = ls_Sql & " FROM Budget WHERE IsEstimate = -1;"
                    lnTextCtrlTypeLen = 16
                    lnCommandType = 0

            End Select
            ' The two numbers chosen above travel as the txtBx and ReqObj query parameters. The
            ' script opens or reuses the window named List_Form, focuses it and sets Hidden1 to 1.
            imgListOld.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & lnTextCtrlTypeLen & "&ReqObj=" & lnCommandType & "&reqtextbxName=txtOldID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;")
            ' The new-ID image is made visible only here; when CmbMergeID is hidden, the image's
            ' visibility and script are left as they were.
            If CmbMergeID.Visible = True Then
                imglistNew.Visible = True
                imglistNew.Attributes.Add("onclick", "javascript:var Nwnd= window.open('../TimeExpense/frmList.aspx?txtBx=" & lnTextCtrlTypeLen & "&ReqObj=" & lnCommandType & "&reqtextbxName=CmbMergeID&flts=True','List_Form','status=0,top=20,left=70,toolbar=0,width=530,height=620,scrollbars=1,resizable=0');Nwnd.focus();document.getElementById('Hidden1').value=1;")
            End If
            Dim cn_Sql As OleDb.OleDbConnection = CType(Session("CnGlobal"), OleDb.OleDbConnection)
            ' Runs the query on the shared session connection, capped by the MaximumRecords
            ' session value; the returned table replaces any earlier Session("SelectedID").
            Session("SelectedID") = gf_GetDataTable(cn_Sql, ls_Sql, 1, 10, CInt(Session("MaximumRecords")), True)
        Catch ex As Exception
            ' Errors from building or running the query appear as a message box and leave
            ' Session("SelectedID") as it was.
            Alert.Show(ex.Message)
        Finally

        End Try
    End Sub
End Class
