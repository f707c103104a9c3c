Option Strict Off
Imports System
Imports System.Web.UI
Imports Microsoft.Win32
Imports Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Web
Imports System.Globalization
Imports System.Convert
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions
Imports CrystalDecisions.ReportAppServer
Imports CrystalDecisions.ReportAppServer.ConvertDoGToRptObj
Imports CrystalDecisions.ReportAppServer.ConvertDBFieldFormat
Imports CrystalDecisions.ReportAppServer.ConvertReportObject
Imports CrystalDecisions.ReportAppServer.ConvertDbFieldDefinition
Imports CrystalDecisions.ReportAppServer.DataDefModel
Imports CrystalDecisions.ReportAppServer.ReportDefModel
Imports CrystalDecisions.ReportAppServer.CommonObjectModel
Imports CrystalDecisions.Shared
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Module ControlHoursChecker

#Region "Client Security Code"
    ''' <summary>
    ''' Grants every client and client-contact permission in session first. Only when security is on
    ''' and the user is not SUPERVISOR does it read the module 6 settings string and revoke the
    ''' permissions flagged 0. A denied page permission ends the response.
    ''' </summary>
    Public Sub gf_GetClientSecurity(ByVal UID As String, ByVal objPage As System.Web.UI.Page)
        ' 17 byte slots, indexed 0-16. Option Strict Off lets the string "1" convert to the byte
        ' 1.
        Dim aPermission(16) As Byte
        Dim iCounter, iArrayCounter As Int16
        Dim strSec As String
        Try
            'System wide setting. Both global and client
            HttpContext.Current.Session("AllowToUse_Client") = True
            HttpContext.Current.Session("AllowUpdate_Client") = True
            HttpContext.Current.Session("AllowDelete_Client") = True
            HttpContext.Current.Session("AllowAddNew_Client") = True

            HttpContext.Current.Session("AllowGroupToUse_Client") = True
            HttpContext.Current.Session("AllowGroupUpdate_Client") = True
            HttpContext.Current.Session("AllowGroupDelete_Client") = True

            HttpContext.Current.Session("AllowAccessToAccTab_Client") = True
            HttpContext.Current.Session("AllowAutoAddProject") = True
            HttpContext.Current.Session("AllowClientHistory") = True
            HttpContext.Current.Session("giClient_SkipEmployeeControl") = True

            'Client Contacts
            HttpContext.Current.Session("AllowToUse_ClientCon") = True
            HttpContext.Current.Session("AllowUpdate_ClientCon") = True
            HttpContext.Current.Session("AllowDelete_ClientCon") = True
            HttpContext.Current.Session("AllowAddNew_ClientCon") = True

            ' Every slot defaults to 1, so a position missing from the settings string means
            ' allowed.
            For iCounter = 0 To 16
                aPermission(iCounter) = "1"
            Next iCounter

            'Check to see if we are using security on this system
            If HttpContext.Current.Session("gb_SecurityOn") = True And HttpContext.Current.Session("gs_UserID").ToString.ToUpper <> "SUPERVISOR" Then

                strSec = gf_GetSecuritySettings(6, UID, HttpContext.Current.Session("cnGlobal"), True)
                ' Empty slots between pipes are filled with 1. For example, "1|||0" becomes
                ' "1|1||0" after the first pass and "1|1|1|0" after the second, because each
                ' Replace pass skips overlapping matches.
                strSec = strSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
                ' A leading pipe is taken to pair with a trailing one, and both are dropped:
                ' "|1|0|" becomes "1|0".
                If Left(strSec, 1) = "|" Then
                    strSec = Mid(strSec, 2, strSec.Length - 2)
                End If

                iArrayCounter = 0
                ' Step 2 reads every other character, which assumes one-character flags separated
                ' by a single delimiter. For example, "1|0|1" fills slots 0, 1 and 2 with 1, 0 and
                ' 1.
                For iCounter = 0 To Len(Trim(strSec)) - 1 Step 2
                    Try

                        ' The slot is reset to 1 first, so if the next conversion fails on a
                        ' non-digit, the slot stays allowed. Flags beyond slot 16 throw in both
                        ' Trys and are silently ignored.
                        aPermission(iArrayCounter) = "1"
                    Catch
                    End Try
                    Try
                        aPermission(iArrayCounter) = strSec.Substring(iCounter, 1)
                    Catch
                    End Try
                    iArrayCounter = iArrayCounter + 1
                Next

                ' Slot 0 gates the page. Response.End stops the request by raising
                ' ThreadAbortException, which the outer Catch rethrows, so the flags after it are
                ' never applied.
                If aPermission(0) = 0 Then                        ' Permissions for Access Page
                    HttpContext.Current.Session("AllowToUse_Client") = False
                End If
                If HttpContext.Current.Session("AllowToUse_Client") = False Then
                    objPage.MaintainScrollPositionOnPostBack = False
                    HttpContext.Current.Response.Write("<center><font face=Arial><b>You do not have permission to access this page<br>Please contact your System Administrator.<br>Thank You!")
                    HttpContext.Current.Response.End()
                End If

                If aPermission(1) = 0 Then                      'Permissions for Edit button
                    HttpContext.Current.Session("AllowUpdate_Client") = False
                End If
                If aPermission(2) = 0 Then                      'Permissions for Delete button
                    HttpContext.Current.Session("AllowDelete_Client") = False
                End If
                ' Slots 1-6 cover client update, delete and add and the three group permissions;
                ' slots 7 and 16 are not read by this method.
                If aPermission(3) = 0 Then
                    HttpContext.Current.Session("AllowAddNew_Client") = False
                End If
                If aPermission(4) = 0 Then
                    HttpContext.Current.Session("AllowGroupToUse_Client") = False
                End If
                If aPermission(5) = 0 Then
                    HttpContext.Current.Session("AllowGroupUpdate_Client") = False
                End If
                If aPermission(6) = 0 Then
                    HttpContext.Current.Session("AllowGroupDelete_Client") = False
                End If

                'Keep Access to Acc blank if client has clicked on access acc for other clients 
                If aPermission(12) = 0 Then                     'Permissions for Access Accounting
                    HttpContext.Current.Session("AllowAccessToAccTab_Client") = False
                End If

                'Keep Auto Add Project blank if client has clicked on ability to add projects for other clients 
                If aPermission(13) = 0 Then                     'Permissions for Auto Add Projects
                    HttpContext.Current.Session("AllowAutoAddProject") = False
                End If

                'Keep Client History blank if client has clicked on ability to access client history
                If aPermission(14) = 0 Then                     'Permissions for Client History
                    HttpContext.Current.Session("AllowClientHistory") = False
                End If

                'Keep Client setting to skip employee control
                If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                    HttpContext.Current.Session("giClient_SkipEmployeeControl") = True
                Else
                    'Bypass employee control? value set in Company settings - General tab.
                    HttpContext.Current.Session("giClient_SkipEmployeeControl") = (aPermission(15) <> 0)
                End If

                'Client Contacts
                If aPermission(8) = 0 Then
                    HttpContext.Current.Session("AllowToUse_ClientCon") = False
                End If
                If aPermission(9) = 0 Then
                    HttpContext.Current.Session("AllowUpdate_ClientCon") = False
                End If
                If aPermission(10) = 0 Then
                    HttpContext.Current.Session("AllowDelete_ClientCon") = False
                End If
                If aPermission(11) = 0 Then
                    HttpContext.Current.Session("AllowAddNew_ClientCon") = False
                End If
            End If 'Security On

        Catch ex As Exception
            Throw
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Checks three custom-field boxes against their declared types, skipping empty boxes and any
    ''' type other than NUMERIC, DATE or CURRENCY. Types are matched case-insensitively through
    ''' ToUpper. With pCheckOnEdit, a bad value is just cleared and checking continues, so the
    ''' result stays True. Otherwise the first bad field is cleared, focused and alerted, and the
    ''' function returns False.
    ''' </summary>
    Public Function gf_ValidateCustomFields(ByVal txtOther1 As TextBox, ByVal txtOther2 As TextBox, ByVal txtOther3 As TextBox, ByVal othertype1 As String, ByVal othertype2 As String, ByVal othertype3 As String, ByVal pPage As Page, Optional ByVal pCheckOnEdit As Boolean = False) As Boolean
        Dim aCustFields As TextBox() = {txtOther1, txtOther2, txtOther3}
        Dim aCustType As String() = {othertype1, othertype2, othertype3}

        Dim iIndex As Int16

        Dim strFieldType As String
        Try

            ' The two arrays are parallel: index i pairs a box with its type.
            For iIndex = 0 To aCustFields.Length - 1
                If aCustFields(iIndex).Text <> "" Then
                    strFieldType = aCustType(iIndex).ToUpper
                    Select Case strFieldType
                        Case "NUMERIC"
                            If Not IsNumeric(aCustFields(iIndex).Text.Trim) Then
                                If pCheckOnEdit Then
                                    aCustFields(iIndex).Text = ""
                                Else
                                    pPage.Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "Alert Message", "<script language=Javascript> alert('Please enter a valid Numeric Value.'); </script>")
                                    '**GetType is used only for the Scope of registered client script. We could have used any object just 
                                    '** to satisfy the syntax.
                                    aCustFields(iIndex).Text = ""
                                    aCustFields(iIndex).Focus()
                                    Return False
                                End If
                            End If

                        Case "DATE"
                            If Not IsDate(aCustFields(iIndex).Text.Trim) Then
                                If pCheckOnEdit Then
                                    aCustFields(iIndex).Text = ""
                                Else
                                    pPage.Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "Alert Message", "<script language=Javascript> alert('Please enter a valid Date.'); </script>")
                                    '**GetType is used only for the Scope of registered client script. We could have used any object just 
                                    '** to satisfy the syntax.
                                    aCustFields(iIndex).Text = ""
                                    aCustFields(iIndex).Focus()
                                    Return False
                                End If
                            End If

                        Case "CURRENCY"
                            Try
                                ' A valid currency value is rewritten in place, not just checked.
                                ' Under en-US, "$1,200.5" parses to 1200.5 and the text is then
                                ' passed through Format with "Currency".
                                aCustFields(iIndex).Text = Convert.ToString(Double.Parse(aCustFields(iIndex).Text.Trim, NumberStyles.Currency))
                                aCustFields(iIndex).Text = Format(aCustFields(iIndex).Text.Trim, "Currency")
                            Catch ex As Exception
                                ' Both a parse failure and a Format failure end up here.
                                If pCheckOnEdit Then
                                    aCustFields(iIndex).Text = ""
                                Else
                                    pPage.Page.ClientScript.RegisterClientScriptBlock(GetType(ControlHoursChecker), "Alert Message", "<script language=Javascript> alert('Please enter a valid Currency Value. '); </script>")
                                    '**GetType is used only for the Scope of registered client script. We could have used any object just 
                                    '** to satisfy the syntax.
                                    aCustFields(iIndex).Text = ""
                                    aCustFields(iIndex).Focus()
                                    Return False
                                End If
                            End Try
                    End Select
                End If
            Next

            Return True

        Catch ex As Exception
            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Runs sSQL, which must return Other1, Other2 and Other3 columns, and copies them into the
    ''' three boxes; with several rows, the last row's values remain. String or blank types copy
    ''' directly. Numeric, Date and Currency copy only when CustomLabel gives the same type for that
    ''' field in str_cTablename, and otherwise clear the box. Any other type leaves the box
    ''' untouched.
    ''' </summary>
    Public Sub gp_HandleInheritedCustomValuesAndTypes(ByVal sSQL As String, ByVal TxtOther1 As TextBox, ByVal Other1Type As String, _
                                                    ByVal TxtOther2 As TextBox, ByVal Other2Type As String, ByVal TxtOther3 As TextBox, _
                                                    ByVal Other3Type As String, ByVal str_cTablename As String)
        Dim drOther As OleDbDataReader = Nothing
        Dim loCmd As OleDbCommand = Nothing

        Try
            loCmd = New OleDbCommand(sSQL, HttpContext.Current.Session("cnGlobal"))
            drOther = loCmd.ExecuteReader


            If drOther.HasRows Then
                While drOther.Read

                    'Other1 should be handled the same way in accordance with the type of the parent table and child table
                    Select Case Other1Type
                        Case "String", ""
                            ' Concatenating with "" turns a DBNull column into an empty string.
                            TxtOther1.Text = (drOther.Item("Other1") & "")
                        Case "Numeric"
                            ' The type names here are matched case-sensitively, unlike the ToUpper
                            ' comparison in gf_ValidateCustomFields. Each typed field runs one
                            ' extra CustomLabel query per row.
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", (drOther.Item("Other1") & ""), "")
                        Case "Date"
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", (drOther.Item("Other1") & ""), "")
                        Case "Currency"
                            TxtOther1.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other1'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", (drOther.Item("Other1") & ""), "")
                    End Select

                    'Other2 should be handled the same way in accordance with the type of the parent table and child table
                    Select Case Other2Type
                        Case "String", ""
                            TxtOther2.Text = (drOther.Item("Other2") & "")
                        Case "Numeric"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", (drOther.Item("Other2") & ""), "")
                        Case "Date"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", (drOther.Item("Other2") & ""), "")
                        Case "Currency"
                            TxtOther2.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other2'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", (drOther.Item("Other2") & ""), "")
                    End Select

                    'Other3 should be handled the same way in accordance with the type of the parent table and child table
                    Select Case Other3Type
                        Case "String", ""
                            TxtOther3.Text = (drOther.Item("Other3") & "")
                        Case "Numeric"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Numeric", (drOther.Item("Other3") & ""), "")
                        Case "Date"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Date", (drOther.Item("Other3") & ""), "")
                        Case "Currency"
                            TxtOther3.Text = IIf(gf_ExecuteQueryScalar("Select cFieldType from CustomLabel where cTablename='" & Replace(str_cTablename, "'", "''") & "' and cFieldName='Other3'", HttpContext.Current.Session("cnGlobal")).ToString = "Currency", (drOther.Item("Other3") & ""), "")
                    End Select
                End While
            End If

            ' The reader is set to Nothing after closing so that the Finally does not close it a
            ' second time.
            drOther.Close()
            drOther = Nothing
        Catch ex As Exception
            Throw
        Finally
            If Not drOther Is Nothing Then
                drOther.Close()
                drOther = Nothing
            End If
            loCmd = Nothing
            sSQL = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Swaps the before and after captions in the button text, then derives visibility from the new
    ''' text. For example, with captions "Show" and "Hide", "Show Details" becomes "Hide Details"
    ''' and the panel is shown.
    ''' </summary>
    Public Sub gp_HandleCollapsible_Panel(ByVal ExpandBtnPressed As LinkButton, ByVal CollapsiblePanel As Panel, ByVal BtnCaptionBeforeExpand As String, _
                                                 ByVal BtnCaptionAfterExpand As String)
        'Assign text to be displayed while collapsing the control back to normal.

        ExpandBtnPressed.Text = IIf(ExpandBtnPressed.Text.Contains(BtnCaptionBeforeExpand), ExpandBtnPressed.Text.Replace(BtnCaptionBeforeExpand, BtnCaptionAfterExpand), ExpandBtnPressed.Text.Replace(BtnCaptionAfterExpand, BtnCaptionBeforeExpand))

        ' Text that contains neither caption stays unchanged and falls through to visible.
        If ExpandBtnPressed.Text.Contains(BtnCaptionBeforeExpand) Then
            CollapsiblePanel.Visible = False     'Collapse the collapsiblePanel            
        Else
            CollapsiblePanel.Visible = True      'Expand the CollapsiblePanel            
        End If
    End Sub

    Public Function gf_GetGridCellIndex(ByVal pGridView As GridView, ByVal pHeaderText As String) As Integer

    End Function

    ''' <summary>
    ''' A blank project ID, a missing row, a null value, an empty value or an unconvertible value
    ''' all give 0.
    ''' </summary>
    Public Function gf_ProjectControlSetting(ByVal pProjectID As String) As Integer
        'This function will find out if the project control is off or not for the 
        'passed project. 0 indicates false, others true
        Dim strsql As String
        Dim iControlSetting As Object

        'Project may or may not be selected yet. If not, default to off.
        If pProjectID = "" Then Return 0

        strsql = "SELECT ProjectControlOff FROM Project WHERE ProjectID='" & Replace(pProjectID, "'", "''") & "';"
        iControlSetting = gf_ExecuteQueryScalar(strsql, HttpContext.Current.Session("cnGlobal"))
        If iControlSetting Is Nothing OrElse IsDBNull(iControlSetting) OrElse iControlSetting.ToString = "" Then iControlSetting = 0

        Try
            ' A Boolean True in the column converts to -1, which is nonzero and so counts as on.
            Return CInt(iControlSetting)
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Reads the settings string for module ModID with the same fill-and-step parsing as
    ''' gf_GetClientSecurity, but without stripping a leading pipe. The SFS, EFS, BUDGET and
    ''' ESTIMATE codes map to slots 3 to 6. An unknown code, or security being off, leaves
    ''' pAllowAsign True. There is no SUPERVISOR exemption here.
    ''' </summary>
    Public Sub fp_GetSecurityForAssignModule(ByVal ModID As Integer, ByVal pCaldFor As String, ByRef pAllowAsign As Boolean)
        Dim aModuleAccess(20) As Byte
        Dim strSec As String
        Dim iCounter, iArrayCounter As Int16
        pAllowAsign = True
        For iCounter = 0 To 20
            aModuleAccess(iCounter) = "1"
        Next iCounter
        ' The settings are fetched even when security is off; the result is then simply ignored.
        strSec = gf_GetSecuritySettings(ModID, HttpContext.Current.Session("gs_UserID"), HttpContext.Current.Session("cnGlobal"), True)
        strSec = strSec.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")
        iArrayCounter = 0
        For iCounter = 0 To Len(Trim(strSec)) - 1 Step 2
            Try
                aModuleAccess(iArrayCounter) = "1"
            Catch
            End Try
            Try
                aModuleAccess(iArrayCounter) = strSec.Substring(iCounter, 1)
            Catch
            End Try
            iArrayCounter = iArrayCounter + 1
        Next
        '**********SECURITY STUFF*********
        'Only use security if turned on
        If HttpContext.Current.Session("gb_SecurityOn") = True Then
            Select Case pCaldFor
                Case "SFS"
                    If aModuleAccess(3) = 0 Then
                        pAllowAsign = False
                    End If
                Case "EFS"
                    If aModuleAccess(4) = 0 Then
                        pAllowAsign = False
                    End If
                Case "BUDGET"
                    If aModuleAccess(5) = 0 Then
                        pAllowAsign = False
                    End If
                Case "ESTIMATE"
                    If aModuleAccess(6) = 0 Then
                        pAllowAsign = False
                    End If
            End Select

        End If

    End Sub

End Module
End Namespace
