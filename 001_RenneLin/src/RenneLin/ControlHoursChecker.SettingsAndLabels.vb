' Adapts ASP.NET pages and their session. It can swap a month and a day dropdown when the current
' culture writes dates day-first, and it builds an HTML error panel from the current request. It
' also fills Session with settings and display captions read through the OleDbConnection held in
' Session("cnGlobal"). Both session routines need that item to hold a usable connection before
' they run. Their database lookups first store a default and then overwrite it only when a query
' returns non-blank text. Exceptions inside their Try blocks are discarded, so the default stays.
Imports System.Web.UI.WebControls
Imports System.Globalization
Imports System.Text
Imports System.Data.OleDb

Namespace RenneLin
    Partial Public Module ControlHoursChecker
        ''' <summary>
        ''' Swaps the CSS left/top positions and the TabIndex of the two lists, but only when the
        ''' culture's short date pattern exactly equals one of three day-first patterns. Calling it
        ''' twice under such a culture swaps them back, so a page should call it once per rendering
        ''' of controls laid out month-first.
        ''' </summary>
        Public Sub gp_SetDDmonthDDdayLocation(ByRef ddMonth As DropDownList, ByRef ddDay As DropDownList)
            Dim ls_OrigMMDDYYYY As String
            Dim ls_Date As String
            Dim ls_DateSeparator As String
            ls_DateSeparator = DateTimeFormatInfo.CurrentInfo.DateSeparator
            ' The patterns are built with the culture's own separator. With "/" they are
            ' "d/MM/yyyy", "dd/MM/yyyy" and "d/M/yyyy". With "." a pattern of "dd.MM.yyyy"
            ' matches. "M/d/yyyy", "dd/M/yyyy" and "yyyy-MM-dd" do not, and the controls stay
            ' where they are.
            ls_OrigMMDDYYYY = "d" + ls_DateSeparator + "MM" + ls_DateSeparator + "yyyy"
            Dim ls_DDMM_YYYY As String
            ls_DDMM_YYYY = "dd" + ls_DateSeparator + "MM" + ls_DateSeparator + "yyyy"
            Dim ls_dM_YYYY As String
            ls_dM_YYYY = "d" + ls_DateSeparator + "M" + ls_DateSeparator + "yyyy"
            ' The comparison is exact and case-sensitive string equality against ShortDatePattern,
            ' not a parse of its parts.
            If DateTimeFormatInfo.CurrentInfo.ShortDatePattern = ls_OrigMMDDYYYY Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = ls_DDMM_YYYY Or DateTimeFormatInfo.CurrentInfo.ShortDatePattern = ls_dM_YYYY Then
                ' All four position values and both tab indexes are read before any is written;
                ' writing first would copy one control's value onto both.
                Dim ls_tmpDDLeft As String = ddDay.Style("left")
                Dim ls_tmpDDtop As String = ddDay.Style("top")
                Dim ls_tmpMMleft As String = ddMonth.Style("left")
                Dim ls_tmpMMtop As String = ddMonth.Style("top")
                ' TabIndex is a Short. Holding it in a String relies on implicit conversion both
                ' ways, which gives back the same whole number when assigned at the lines below.
                Dim ls_tmpMMTabIndex As String = ddMonth.TabIndex
                Dim ls_tmpDDTabIndex As String = ddDay.TabIndex
                ddDay.Style("left") = ls_tmpMMleft
                ddDay.Style("top") = ls_tmpMMtop
                ddMonth.Style("left") = ls_tmpDDLeft
                ddMonth.Style("top") = ls_tmpDDtop
                ddMonth.TabIndex = ls_tmpDDTabIndex
                ddDay.TabIndex = ls_tmpMMTabIndex
            End If
        End Sub
        ''' <summary>
        ''' Returns an HTML fragment (a style block plus a table), not a full page, for the caller
        ''' to write into a response. Request details and pErrMessage are HTML-encoded.
        ''' pErrSuggestion is inserted as given, so markup in it, such as the default's &lt;BR&gt;,
        ''' renders.
        ''' </summary>
        Public Function gf_BuildHTMLErrMsg(ByVal pErrMessage As String, Optional ByVal pErrSuggestion As String = "", Optional ByVal pReturnPage As String = "") As String
            Dim sb As New StringBuilder
            ' In Visual Basic, Nothing compares equal to "", so passing Nothing also selects the
            ' default suggestion text.
            If pErrSuggestion = "" Then
                pErrSuggestion = "Please refer to installation documentation or help file<BR>"
                pErrSuggestion &= "You can also visit Knowledge Base for more details."
            End If
            ' The class names defined here (basix, header1, tlbbkground1) are the ones used by the
            ' table cells below. The block travels with each fragment, so the panel keeps its look
            ' on any host page.
            sb.Append("<style type=""text/css"">")
            sb.Append("<!--")
            sb.Append(".basix {")
            sb.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
            sb.Append("font-size: 12px;")
            sb.Append("}")
            sb.Append(".header1 {")
            sb.Append("font-family: Verdana, Arial, Helvetica, sans-serif;")
            sb.Append("font-size: 12px;")
            sb.Append("font-weight: bold;")
            sb.Append("color: #000099;")
            sb.Append("}")
            sb.Append(".tlbbkground1 {")
            sb.Append("background-color: #000099;")
            sb.Append("}")
            sb.Append("-->")
            sb.Append("</style>")
            sb.Append("<table width=""85%"" border=""0"" align=""center"" cellpadding=""5"" cellspacing=""1"" class=""tlbbkground1"">")
            sb.Append("<tr bgcolor=""#eeeeee"">")
            sb.Append("<td colspan=""2"" class=""header1"">Page Error</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>IP Address</td>")
            ' Every detail row reads HttpContext.Current. Called outside a request, that is
            ' Nothing and this line throws a NullReferenceException.
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")) & "</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>User Agent</td>")
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("HTTP_USER_AGENT")) & "</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Page</td>")
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.Url.AbsoluteUri) & "</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Port</td>")
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("SERVER_PORT")) & "</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Query String</td>")
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("QUERY_STRING")) & "</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Time</td>")
            ' Server-local time, formatted by the current culture, so the date order in the panel
            ' follows the same culture settings as the dropdown swap above.
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & Date.Now & " </td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Server OS</td>")
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpUtility.HtmlEncode(System.Web.HttpContext.Current.Request.ServerVariables("SERVER_SOFTWARE")) & " </td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Details</td>")
            ' Encoding makes a message containing < or & show literally instead of being read as
            ' markup.
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & System.Web.HttpUtility.HtmlEncode(pErrMessage) & "</td>")
            sb.Append("</tr>")
            sb.Append("<tr>")
            sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Suggestions</td>")
            sb.Append("<td bgcolor=""#FFFFFF"" class=""basix"">" & pErrSuggestion & "</td>")
            sb.Append("</tr>")

            ' The return row appears only for a non-empty value; Nothing also compares equal to ""
            ' here, so it adds no row. The link text is fixed whatever address is passed.
            If pReturnPage <> "" Then
                sb.Append("<tr>")
                sb.Append("<td width=""100"" align=""right"" bgcolor=""#eeeeee"" class=""header1"" nowrap>Return Page</td>")
                ' HtmlAttributeEncode escapes quotes and ampersands, so the address stays inside
                ' the href attribute.
                sb.Append("<td bgcolor=""#FFFFFF"" class=""basix""><a href=""" & System.Web.HttpUtility.HtmlAttributeEncode(pReturnPage) & """>Go to Company File Options</a></td>")
                sb.Append("</tr>")
            End If
            sb.Append("</table>")
            Return sb.ToString
        End Function

        ''' <summary>
        ''' Loads per-user settings into Session. It passes the session and -1 to gp_GetLastInvNum,
        ''' then asks gf_GetSettings for several keys, each with a third argument that is either a
        ''' literal or the value already in Session. It ends by reading the user's role from the
        ''' Employee table.
        ''' </summary>
        Public Sub gp_GetWebiSettings()
            Dim tmpUserID As String = UCase(System.Web.HttpContext.Current.Session("gs_UserID"))
            gp_GetLastInvNum(System.Web.HttpContext.Current.Session, -1)
            ' The third argument is whatever MaximumRecords already holds in Session, which may be
            ' Nothing when the method runs for the first time in a session.
            System.Web.HttpContext.Current.Session("MaximumRecords") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MAX_RECORDS", System.Web.HttpContext.Current.Session("MaximumRecords"), False)
            ' Setting True first means gf_GetSettings receives True as its third argument on the
            ' next line.
            System.Web.HttpContext.Current.Session("UseProjectCtrl") = True
            ' CBool runs outside any Try. If the returned value cannot be converted, for example a
            ' non-numeric string other than "True"/"False", the exception leaves this method, and
            ' the role lookup below does not run.
            System.Web.HttpContext.Current.Session("UseProjectCtrl") = CBool(gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "USE_PROJECT_CONTROL", System.Web.HttpContext.Current.Session("UseProjectCtrl"), False))
            ' The four activity keys use fixed literal defaults rather than earlier session
            ' values.
            System.Web.HttpContext.Current.Session("gs_DefaultGENVAC") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_VAC", "GEN:VAC", False)
            System.Web.HttpContext.Current.Session("gs_DefaultGENSICK") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_SICK", "GEN:SICK", False)
            System.Web.HttpContext.Current.Session("gs_DefaultGENHOL") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_HOL", "GEN:HOL", False)
            System.Web.HttpContext.Current.Session("gs_DefaultGENCOMP") = gf_GetSettings(CType(System.Web.HttpContext.Current.Session("cnGlobal"), OleDbConnection), "ACTIVITY_COMP", "GEN:COMP", False)
            Dim cmdGetWebiEmp As New OleDbCommand
            ' The session item is an Object, so this assignment converts it to OleDbConnection at
            ' run time. If it holds something else, the cast fails outside the Try.
            cmdGetWebiEmp.Connection = System.Web.HttpContext.Current.Session("cnGlobal")
            Dim ls_EmpRoles As String
            ' The role is set to "0" before the lookup. A missing row, a blank value or any
            ' exception inside the Try then leaves "0".
            System.Web.HttpContext.Current.Session("EmployeeRole") = "0"
            ' Any error in the query, for example a closed connection or a missing table, is
            ' caught and discarded.
            Try
                cmdGetWebiEmp.CommandText = "SELECT EmpRole FROM Employee WHERE EmployeeID = ?;"
                ' OleDb binds "?" placeholders by position, so the parameter name does not matter.
                ' Appending "" turns a missing user ID into an empty string instead of Nothing.
                cmdGetWebiEmp.Parameters.AddWithValue("?", System.Web.HttpContext.Current.Session("gs_UserID") & "")
                ' ExecuteScalar gives the first column of the first row only, or Nothing when no
                ' row matches. Appending "" makes the no-row case an empty string, so Trim below
                ' cannot fail on Nothing.
                ls_EmpRoles = cmdGetWebiEmp.ExecuteScalar & ""
                If ls_EmpRoles.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("EmployeeRole") = ls_EmpRoles
                End If
            Catch
            End Try
            cmdGetWebiEmp.Dispose()
        End Sub
        ''' <summary>
        ''' Fills Session with display captions from the CustomLabel table, one fixed key per
        ''' caption. A single command is reused. Each query is a literal without parameters, so
        ''' replacing CommandText is all that changes between lookups.
        ''' </summary>
        Public Sub gp_GetCustomLabels()
            Dim cmdgetCusLabel As New OleDbCommand
            cmdgetCusLabel.Connection = System.Web.HttpContext.Current.Session("cnGlobal")
            Dim ls_tmpCusLabel As String

            ' Each block writes the built-in caption first, so pages reading these keys always get
            ' text even when the table or row is absent.
            System.Web.HttpContext.Current.Session("CompanyCustomLabel") = "Company"
            Try
                ' Only the first row's cFieldCaption is used; if several rows match, the others
                ' are ignored.
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                ' A caption of only spaces counts as blank and keeps the default, but a caption
                ' with surrounding spaces is stored untrimmed.
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("CompanyCustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try

            System.Web.HttpContext.Current.Session("CMainExpenseTax") = "Main Expense Tax"
            Try
                ' The field name must match the stored cFieldName exactly as the database compares
                ' it, including the parenthesized abbreviation.
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Expense Tax (MET)';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("CMainExpenseTax") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("CMainServiceTax") = "Main Service Tax"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='Main Service Tax (MST)';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("CMainServiceTax") = ls_tmpCusLabel
                End If
            Catch
            End Try

            ' Time Entry has four lookups (the caption and Flag1 to Flag3), each stored under its
            ' own key with its own default.
            System.Web.HttpContext.Current.Session("TECustomLabel") = "Time Entry"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='CAPTION';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("TECustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("TECustomLabelFlag1") = "Flag 1"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag1';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("TECustomLabelFlag1") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("TECustomLabelFlag2") = "Flag 2"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag2';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("TECustomLabelFlag2") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("TECustomLabelFlag3") = "Flag 3"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Time Entry' AND cFieldName='Flag3';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("TECustomLabelFlag3") = ls_tmpCusLabel
                End If
            Catch
            End Try
            ' Pages must read this caption under the key spelled exactly "VNDRCustonLabel".
            System.Web.HttpContext.Current.Session("VNDRCustonLabel") = "Vendor"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Vendor' AND cFieldName='CAPTION';"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("VNDRCustonLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("ELCustomLabel") = "Expense Log"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Log' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("ELCustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            ' The Project and Employee captions are stored under keys ending in "_0" rather than
            ' the CustomLabel naming used by the other keys.
            System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") = "Project"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Project' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("gs_Project_CusLabels_0") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") = "Employee"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Employee' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("gs_Employee_CusLabels_0") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("EC_CustomLabel") = "Expense"
            Try
                ' The CustomLabel row is keyed 'Expense Code' while the default caption is just
                ' "Expense"; the same pairing applies to 'Activity Code' below.
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Expense Code' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("EC_CustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("Client_CustomLabel") = "Client"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("Client_CustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("ClientCon_CustomLabel") = "Client Contact"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Client Contact' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("ClientCon_CustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("Activity_CustomLabel") = "Activity"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Activity Code' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("Activity_CustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("Budget_CustomLabel") = "Budget"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Budget' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("Budget_CustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("Estimate_CustomLabel") = "Estimate"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Estimate' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("Estimate_CustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            ' CompanyCustomLabel is reset to "Company" and queried again with the same criteria.
            ' The value left in Session is the result of this later lookup: if it fails, the
            ' default replaces the caption loaded at the start.
            System.Web.HttpContext.Current.Session("CompanyCustomLabel") = "Company"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Company' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("CompanyCustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try
            System.Web.HttpContext.Current.Session("PurchaseOrder_CustomLabel") = "Purchase Order"
            Try
                cmdgetCusLabel.CommandText = "SELECT cFieldCaption FROM CustomLabel WHERE cTableName = 'Purchase Order' AND cFieldName='CAPTION'"
                ls_tmpCusLabel = cmdgetCusLabel.ExecuteScalar & ""
                If ls_tmpCusLabel.Trim <> "" Then
                    System.Web.HttpContext.Current.Session("PurchaseOrder_CustomLabel") = ls_tmpCusLabel
                End If
            Catch
            End Try

            ' The Catch blocks discard query errors, so execution reaches this Dispose after every
            ' lookup, even failed ones.
            cmdgetCusLabel.Dispose()
        End Sub
    End Module
End Namespace
