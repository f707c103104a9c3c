' Shared helpers for a web application: they turn decimal hours into h:mm text, build SQL value
' fragments for UPDATE and INSERT statements, apply digit masks to phone, zip and SSN text, and
' total what a project has spent. The database helpers run their SQL on the OleDb connection kept
' in the session under "cnGlobal". gp_SetCultureSessions stores culture keys in the session, and
' gf_FormatPhoneNumber2 reads "cultureSetting" from there when it gets no format, so the session
' setup must run first. The number conversions, and the SQL builders that call them, depend on the
' three module-level separator fields.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Web
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Module ControlHoursChecker

    ''' <summary>
    ''' Decimal separator, group separator and currency symbol for the conversion functions and for
    ''' gp_AddGlobalClientVar. Before the conversion functions run, each must be a non-empty string,
    ''' because String.Replace rejects an empty or Nothing old value.
    ''' </summary>
    Public gs_decChar As String, gs_decGroupSep As String, gs_decCurrSym As String

    ''' <summary>
    ''' Turns decimal hours into "hours:minutes" text using only the first two fraction digits. For
    ''' example "1.5" becomes "1.500", fraction "50" gives 0.5*60 = 30, and the result is "1:30".
    ''' Input without the separator ends in Substring(0, -1), so it returns Nothing from the Catch.
    ''' </summary>
    Public Function gf_ConvertDecimalInToTime(ByVal strDecimal As String) As String
        Dim sTime As String = Nothing
        ' This runs before the Try, so a Nothing argument raises to the caller. Appending "00"
        ' guarantees two characters after the separator, so that a one-digit fraction such as
        ' "2.5" still yields a two-character substring.
        If strDecimal.Contains(gs_DecimalSeperator) Then
            strDecimal += "00"
        End If
        Try
            If strDecimal.Length - strDecimal.IndexOf(gs_DecimalSeperator) > 1 Then
                ' The two fraction digits are converted late-bound, divided by 100 and multiplied
                ' by 60. For example "1.25" gives "25", 0.25*60 = 15 and "1:15". For "1.333" the
                ' digits "33" give 19.8, which rounds to 20.
                Dim sSeconds As Double = ((strDecimal.Substring(strDecimal.IndexOf(gs_DecimalSeperator) + 1, 2)) / 100) * 60
                sTime = sSeconds
                If sTime.Trim().Length = 1 Then
                    sTime = "0" + sTime
                End If

                If CDbl(sTime) > 99 Then
                    Dim tempMinutes As String = sTime.Substring(0, 1)
                    sTime = sTime.Substring(1)
                    Dim tempSeconds As Double = Math.Round(CDbl(sTime), 0)
                    sTime = tempSeconds.ToString
                    If sTime.Length <= 1 Then
                        sTime = "0" + sTime
                    End If
                    sTime = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) + ":" + sTime
                    sTime += Int(tempMinutes)


                Else
                    ' Minutes are rounded to whole numbers and padded to two digits, so 0.05 hours
                    ' (3 minutes) shows as ":03" and not ":3".
                    Dim tempSeconds As Double = Math.Round(CDbl(sTime), 0)
                    sTime = tempSeconds.ToString
                    If sTime.Length <= 1 Then
                        sTime = "0" + sTime
                    End If
                    sTime = strDecimal.Substring(0, strDecimal.IndexOf(gs_DecimalSeperator)) + ":" + sTime
                End If

                If sTime.Contains(gs_DecimalSeperator) Then
                    sTime = sTime.Substring(0, sTime.IndexOf(gs_DecimalSeperator))
                End If
                Return sTime
            Else
                Return Nothing
            End If

        Catch ex As Exception
            ' Any conversion or Substring failure returns Nothing instead of raising.
            Return Nothing
        End Try
    End Function
    ''' <returns>0 is success 1 if failed</returns>
    Public Function gf_setSecuritySettings(ByVal moduleID As Integer, ByVal EmpId As String, ByVal strSettings As String, ByRef strErrMsg As String) As Integer
        ' This call comes before the session connection "cnGlobal" is used below.
        gp_cnGlobal(True)
        Dim Cmd As OleDb.OleDbCommand = Nothing
        Dim Reader As OleDb.OleDbDataReader = Nothing
        Dim strtemp As String
        ' Settings are always stored with a trailing "|". For example "A|B" is stored as "A|B|",
        ' and text that already ends in "|" is left unchanged.
        If Not strSettings.EndsWith("|") Then
            strSettings = strSettings & "|"
        End If
        ' Single quotes are doubled before all three statements are built, so the select, insert
        ' and update all embed the same escaped values. moduleID is an Integer and is concatenated
        ' as is.
        EmpId = Replace(EmpId, "'", "''")
        strSettings = Replace(strSettings, "'", "''")
        strtemp = "Select * from SecurityTable where ModuleID="
        strtemp = strtemp & moduleID
        strtemp = strtemp & " and EmployeeId='" & EmpId & "'"


        Dim strInsert As String
        strInsert = "Insert into SecurityTable(ModuleID,EmployeeID,Settings) values("
        strInsert = strInsert & moduleID & ",'"
        strInsert = strInsert & EmpId & "','"
        strInsert = strInsert & strSettings & "')"

        Dim strUpdate As String
        strUpdate = "Update SecurityTable set Settings='"
        strUpdate = strUpdate & strSettings & "' where EmployeeId='"
        strUpdate = strUpdate & EmpId & "' and ModuleID="
        strUpdate = strUpdate & moduleID & ""
        Try
            ' Upsert: the select finds out whether a row exists for this module and employee, and
            ' the same command is then reused for either the update or the insert. The reader is
            ' closed before the command runs again, because an OleDb connection cannot run another
            ' command while a data reader is open on it.
            Cmd = New OleDb.OleDbCommand(strtemp, HttpContext.Current.Session("cnGlobal"))
            Reader = Cmd.ExecuteReader
            If Reader.Read Then
                Reader.Close()
                Cmd.CommandText = strUpdate
                Try
                    Cmd.ExecuteNonQuery()

                    gf_setSecuritySettings = 0
                Catch Exp As Exception
                    ' A failed update or insert returns 1 and puts the message and stack trace in
                    ' strErrMsg. The outer Catch handles failures of the select itself in the same
                    ' way.
                    gf_setSecuritySettings = 1
                    strErrMsg = Exp.Message & vbNewLine & "(" & Exp.StackTrace & ")" & vbNewLine
                End Try
            Else
                Reader.Close()
                Cmd.CommandText = strInsert
                Try
                    Cmd.ExecuteNonQuery()

                    gf_setSecuritySettings = 0
                Catch Exp As Exception
                    gf_setSecuritySettings = 1
                    strErrMsg = Exp.Message & vbNewLine & "(" & Exp.StackTrace & ")" & vbNewLine
                End Try
            End If

            Cmd = Nothing
        Catch Exp As Exception
            strErrMsg = Exp.Message & vbNewLine & "(" & Exp.StackTrace & ")" & vbNewLine
            Return 1
        Finally
            ' This close matters when Read throws with the reader still open; on the normal paths
            ' the reader has already been closed.
            If Not Reader Is Nothing Then
                Reader.Close()
            End If
            If Not Cmd Is Nothing Then
                Cmd.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' This procedure formats phone numbers based upon the format passed.
    ''' </summary>
    ''' <param name="pStrPhoneNumber">The phone number to format.</param>
    ''' <param name="formatpassed">The format to apply to the phone number passed in cases into the function.</param>
    ''' <param name="pType">If TYPE is given as ZIP it applies Zip format</param>
    Public Function gf_FormatPhoneNumber2(ByVal pStrPhoneNumber As String, ByVal formatpassed As String, Optional ByVal pType As String = "Phone") As String
        ' With On Error Resume Next, any runtime error, such as a missing session, skips to the
        ' next statement instead of raising.
        On Error Resume Next
        Dim limit As Double

        ' With no format given, a default is chosen from the uppercase country name in the session
        ' and from pType. In these masks '9' marks a digit and '&' an alphanumeric character, but
        ' the loop below treats every non-literal mask character the same way.
        If formatpassed = "" Then
            Dim vInternationalDefault As String
            Dim vUSZipDefault As String
            Dim vUSSSNDefault As String

            vInternationalDefault = "99999-9999"
            Dim CountryName As String = HttpContext.Current.Session("cultureSetting")
            Select Case CountryName
                Case "UNITED STATES"
                    vUSZipDefault = "99999-9999"
                    vInternationalDefault = "(999) 999-9999"
                    vUSSSNDefault = "999-99-9999"
                Case "AUSTRALIA"
                    vUSZipDefault = "&&&-9999"
                    vInternationalDefault = "99-9999-9999"
                    vUSSSNDefault = "999-99-9999"
                Case "CANADA"
                    vUSZipDefault = "&&&-&&&"
                    vInternationalDefault = "999-999-9999"
                    vUSSSNDefault = "999-99-9999"
                Case "UNITED KINGDOM"
                    vUSZipDefault = "&&&&&&&&&"
                    vInternationalDefault = "9999 999999"
                    vUSSSNDefault = "999-99-9999"
                Case "NEW ZEALAND"
                    vUSZipDefault = "&&&&&&&&&"
                    vInternationalDefault = "99-9-999-9999"
                    vUSSSNDefault = "999-99-9999"
                Case "NETHERLANDS"
                    vUSZipDefault = "&&&&-&&-&&&"
                    vInternationalDefault = "9999 999999"
                    vUSSSNDefault = "999-99-9999"
                Case Else
                    vUSZipDefault = "&&&&&&"
                    vInternationalDefault = "999-999-9999"
                    vUSSSNDefault = "999-99-9999"
            End Select
            ' A pType other than PHONE, ZIP or SSN leaves formatpassed empty, so the loop never
            ' runs and the result is "".
            Select Case pType.ToUpper()
                Case "PHONE"
                    formatpassed = vInternationalDefault
                Case "ZIP"
                    formatpassed = vUSZipDefault
                Case "SSN"
                    formatpassed = vUSSSNDefault
            End Select
        End If
        ' In VB, Nothing = "" is True, so both Nothing and empty input are returned unchanged.
        If pStrPhoneNumber Is Nothing Or pStrPhoneNumber = "" Then
            Return pStrPhoneNumber
        End If
        Dim strPhoneNumber As String = pStrPhoneNumber
        Dim strFormatted As String = ""
        Dim areacode As String = ""
        Dim pext As String = ""
        limit = 0
        Dim intPtr As Integer = 0
        ' Each literal (, ), -, . or space in the mask is copied to the output, and every other
        ' mask character takes the next input character. Input is not stripped first, so it should
        ' hold raw characters only. For example "5551234567" with "(999) 999-9999" gives "(555)
        ' 123-4567". Input characters beyond the last placeholder are dropped.
        For i = 0 To formatpassed.Length - 1

            ' The loop stops as soon as the input runs out, so literals after the last input
            ' character are left out. For example "12345" with "99999-9999" gives "12345". An open
            ' parenthesis is still closed, so "555" becomes "(555)".
            If intPtr = strPhoneNumber.Length Then
                If strFormatted.IndexOf("(") > -1 And strFormatted.IndexOf(")") = -1 Then
                    strFormatted += ")"
                End If

                gf_FormatPhoneNumber2 = strFormatted
                Exit Function
            End If

            Select Case formatpassed(i)
                Case "("
                    strFormatted += "("
                Case ")"
                    strFormatted += ")"
                Case "-"
                    strFormatted += "-"
                Case "."
                    strFormatted += "."
                Case " "
                    strFormatted += " "
                Case Else
                    strFormatted += strPhoneNumber(intPtr)
                    intPtr += 1
            End Select
        Next
        gf_FormatPhoneNumber2 = strFormatted
    End Function
    ''' <summary>
    ''' This procedure Set the Mask for any Textbox
    ''' </summary>
    ''' <param name="Cntrl">The textbox to Set mask</param>
    ''' <param name="MskFormate">The Mask value</param>
    ''' <returns>True/False</returns>
    Public Function gf_SetMaskAttributes(ByVal Cntrl As TextBox, ByVal MskFormate As String) As Boolean
        Dim MskKeyPress As String = ""
        ' Nothing also counts as "" here, so a missing mask returns False and the textbox is not
        ' changed.
        If MskFormate = "" Or IsNothing(MskFormate) Then
            Return False
        End If
        ' Later checks overwrite earlier ones, so '&' wins over '?', which wins over '9'. For
        ' example "&&&-9999" gets the alphanumeric key filter. A mask with none of these
        ' characters gets no onkeypress handler, only the onblur one.
        If MskFormate.Contains("9") Then MskKeyPress = "9"
        If MskFormate.Contains("?") Then MskKeyPress = "?"
        If MskFormate.Contains("&") Then MskKeyPress = "&"
        Select Case MskKeyPress
            Case "9"
                Cntrl.Attributes.Add("onkeypress", "javascript:return NumericPhoneOnly(event);")
            Case "?"
                Cntrl.Attributes.Add("onkeypress", "javascript:return AphabetsOnly(event);")
            Case "&"
                Cntrl.Attributes.Add("onkeypress", "javascript:return AlphaNumericPhoneOnly(event);")
        End Select
        ' On blur, the client-side dFilter receives the whole mask and the key class chosen above.
        Cntrl.Attributes.Add("onblur", "javascript:return dFilter (event, this, '" & MskFormate & "','" & MskKeyPress & "');")
        ' The length limit counts the literals too, so "(999) 999-9999" allows 14 characters.
        Cntrl.MaxLength = MskFormate.Trim.ToString.Length
        Return True
    End Function
    ''' <summary>
    ''' This procedure sets the Mask Format
    ''' </summary>
    ''' <param name="ModName">The name of table from CustomLabel table</param>
    ''' <param name="MskFld">The fieldname from CustomLabel</param>
    ''' <returns>String Value</returns>
    Public Function gf_chkMask(ByVal ModName As String, ByVal MskFld As String) As String
        'Checking and returning the format for the field from the custom label table if any
        Dim obj As OleDb.OleDbDataReader = Nothing
        Dim obcmd As OleDb.OleDbCommand = Nothing
        Dim strSQl As String = ""
        Dim strFrmt As String = ""
        Try

            ' Quotes in both names are doubled. If several rows match, the mask from the last row
            ' read wins.
            strSQl = "SELECT cFieldMask FROM CustomLabel WHERE cTableName = '" & Replace(ModName, "'", "''") & "' " & " and cFieldName='" & Replace(MskFld, "'", "''") & "'"
            obcmd = New OleDb.OleDbCommand(strSQl, HttpContext.Current.Session("cnGlobal"))
            obj = obcmd.ExecuteReader()
            If obj.HasRows Then
                While obj.Read
                    ' Appending "" turns a DBNull mask into an empty string.
                    strFrmt = obj("cFieldMask") & ""
                End While
            Else
                strFrmt = ""
            End If
        Catch ex As Exception
            'No need to throw the exception
        Finally
            If Not obj Is Nothing Then
                obj.Close()
                obj = Nothing
            End If
            If Not obcmd Is Nothing Then
                obcmd.Dispose()
                obcmd = Nothing
            End If
            ' The result is assigned in Finally, so the function returns the mask when the query
            ' succeeds and "" when a swallowed error occurs before any row is read.
            gf_chkMask = strFrmt
        End Try



    End Function
    ''' <summary>
    ''' This Procedure set the Currency Groupseparator, Currency Symbol
    ''' </summary>
    Public Sub gp_SetCultureSessions()
        ' The name is the current region's localized display name in uppercase.
        ' gf_FormatPhoneNumber2 compares it with English names such as "UNITED STATES", so under
        ' other display languages it falls to its default masks.
        HttpContext.Current.Session("cultureSetting") = RegionInfo.CurrentRegion.DisplayName.ToString.ToUpper

        HttpContext.Current.Session("currencyDecimalSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalSeparator.ToString
        HttpContext.Current.Session("CurrencySymbol") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol.ToString
        HttpContext.Current.Session("CurrencyGroupSeparator") = CultureInfo.CurrentCulture.NumberFormat.CurrencyGroupSeparator.ToString


        '// Set display format for currency with maximum number
        '// of decimal places determined by the current operating system.


        HttpContext.Current.Session("CurrencyFormat") = ""
        HttpContext.Current.Session("NumberFormat") = ""

        ' The pattern is "0", the decimal separator, and one "0" per currency decimal digit. Under
        ' en-US this gives "0.00", and the CurrencyFormat below gives "$0.00".
        HttpContext.Current.Session("NumberFormat") = "0" & HttpContext.Current.Session("currencyDecimalSeparator")

        For I As Short = 0 To CultureInfo.CurrentCulture.NumberFormat.CurrencyDecimalDigits - 1
            HttpContext.Current.Session("NumberFormat") &= "0"
        Next


        HttpContext.Current.Session("CurrencyFormat") = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & HttpContext.Current.Session("NumberFormat")

        ''//Add the Short Date and Short Time formats to the Short DateTimePattern
        ''//so that they can be used to set the Date Textboxes.
        HttpContext.Current.Session("ShortDateTimePattern") = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern & " " & CultureInfo.CurrentCulture.DateTimeFormat.ShortTimePattern
    End Sub
    ''' <summary>
    ''' Sends the three separator fields to the browser as global JavaScript variables. The block is
    ''' registered under one key per page type, so repeated calls on the same page add it only once.
    ''' </summary>
    Public Sub gp_AddGlobalClientVar(ByVal objPage As System.Web.UI.Page)
        Dim sb As New Text.StringBuilder
        sb.Append("<script type='text/javascript'> " & vbCrLf)
        sb.AppendFormat("var decChar = '{0}';" & vbCrLf, gs_decChar)
        sb.AppendFormat("var decGroupSep = '{0}';" & vbCrLf, gs_decGroupSep)
        sb.AppendFormat("var decCurrSym = '{0}';" & vbCrLf, gs_decCurrSym)
        sb.Append("</script>" & vbCrLf)
        objPage.ClientScript.RegisterClientScriptBlock(objPage.GetType, "gf_ConvertNumToUSDecimal", sb.ToString)
    End Sub
    ''' <summary>
    ''' Makes culture-formatted text invariant: it removes the currency symbol and group separator,
    ''' then turns the decimal character into ".". No return type is declared, so it returns Object.
    ''' Group removal must come first: with "," as the decimal character and "." for grouping,
    ''' "€1.234,50" becomes "1234.50", whereas swapping first would then remove every ".".
    ''' </summary>
    Public Function gf_ConvertNumToUSDecimal(ByVal objNumValue As String)
        If objNumValue = "" Then
            Return ""
        Else
            Return objNumValue.Replace(gs_decCurrSym, "").Replace(gs_decGroupSep, "").Replace(gs_decChar, ".")
        End If
    End Function
    ''' <summary>
    ''' Only "." is replaced and no grouping is added. For example "1234.5" becomes "1234,5" when
    ''' gs_decChar is ",".
    ''' </summary>
    Public Function gf_ConvertUSNumToGlobalDecimal(ByVal objNumValue As String)
        If objNumValue = "" Then
            Return ""
        Else
            Return objNumValue.Replace(".", gs_decChar)
        End If
    End Function

    ''' <summary>
    ''' Guid.Parse accepts any standard GUID layout and throws FormatException on bad text. The
    ''' result is the hyphenated 36-character form in uppercase.
    ''' </summary>
    Private Function lf_GuidText(ByVal pValue As String) As String
        Return Guid.Parse(pValue).ToString("D").ToUpper()
    End Function

    ''' <summary>
    ''' JET date literals are wrapped in '#', and a value that contains '#' is refused so it cannot
    ''' end the literal early. Other providers get a single-quoted string with its quotes doubled.
    ''' </summary>
    Private Function lf_DateLiteral(ByVal pValue As String, ByVal pDataProvider As String) As String
        If pDataProvider = "JET" Then
            If pValue.Contains("#") Then
                Throw New ArgumentException("Invalid date value.")
            End If
            Return "#" & pValue & "#"
        End If
        Return "'" & pValue.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Returns a "field = literal" fragment for an UPDATE SET list, for example "Notes = 'abc'", or
    ''' "Notes = NULL" when the value is empty. The data type is matched case-insensitively, and
    ''' unknown types are treated as strings. No return type is declared, so it returns Object.
    ''' </summary>
    Public Function gf_AppendSQLUpdateString(ByVal pFieldName As String, ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET")
        Dim strValue As String = ""
        Dim tempNumValue As String
        strValue = pValue

        Select Case pDataType.ToLower
            Case "guid"
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    ' JET takes the GUID in its {guid {...}} literal form. Other providers get the
                    ' braced GUID as a quoted string.
                    strValue = lf_GuidText(strValue)
                    If pDataProvider = "JET" Then
                        strValue = "{guid {" & strValue & "}}"
                    Else
                        strValue = "'{" & strValue & "}'"
                    End If

                End If
            Case "number"
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    tempNumValue = ""
                    ' The input is expected in "." form. It is converted to the local decimal
                    ' character so that CDec can parse it under the current culture, then changed
                    ' back to "." for the SQL text. For example, with "," as both culture and
                    ' gs_decChar, "12.5" goes to "12,5", then 12.5, then "12.5". Text that cannot
                    ' be parsed makes CDec throw to the caller.
                    tempNumValue = CDec(gf_ConvertUSNumToGlobalDecimal(strValue))
                    If IsNumeric(tempNumValue) Then
                        tempNumValue = gf_ConvertNumToUSDecimal(tempNumValue)
                        strValue = "" & tempNumValue & ""
                    Else
                        strValue = ""
                        GoTo ResultLine
                    End If

                End If
            Case "currency"
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    ' The value is rounded to two decimals with no grouping, no parentheses and no
                    ' leading zero. For example "1234.567" gives "1234.57", and "0.5" gives ".50".
                    strValue = gf_ConvertNumToUSDecimal(FormatNumber(CDec(gf_ConvertUSNumToGlobalDecimal(strValue)), 2, TriState.False, TriState.False, TriState.False))
                End If
            Case "date"
                'changing also all timestamps to UTC time when passed to backend
                If pFieldName.ToLower = "lastupdated" Then 'enter the timestamp in UTC when inserted in database
                    ' A field named lastupdated, in any letter case, ignores pValue and takes the
                    ' current UTC time. This happens before the empty check.
                    strValue = MakeUSDATE(TimeZone.CurrentTimeZone.ToUniversalTime(Now), True)
                End If

                If strValue = "" Then
                    strValue = "NULL"
                Else
                    strValue = lf_DateLiteral(strValue, pDataProvider)
                End If
            Case Else 'String
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    ' The value passes through gf_CleanString before it is wrapped in single
                    ' quotes.
                    strValue = gf_CleanString(strValue)
                    strValue = "'" & strValue & "'"
                End If
        End Select
        strValue = pFieldName & " = " & strValue

ResultLine:
        Return strValue
    End Function
    ''' <summary>
    ''' Returns a bare literal for an INSERT VALUES list, using the same rules as
    ''' gf_AppendSQLUpdateString but without the field name and without the lastupdated override.
    ''' The caller must keep values in column order.
    ''' </summary>
    Public Function gf_AppendSQLInsertString(ByVal pValue As String, Optional ByVal pDataType As String = "String", Optional ByVal pDataProvider As String = "JET")
        Dim strValue As String = ""
        Dim tempNumValue As String
        strValue = pValue

        Select Case pDataType.ToLower
            Case "guid"
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    strValue = lf_GuidText(strValue)
                    If pDataProvider = "JET" Then
                        strValue = "{guid {" & strValue & "}}"
                    Else
                        strValue = "'{" & strValue & "}'"
                    End If

                End If
            Case "number"
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    tempNumValue = ""
                    tempNumValue = CDec(gf_ConvertUSNumToGlobalDecimal(strValue))
                    If IsNumeric(tempNumValue) Then
                        tempNumValue = gf_ConvertNumToUSDecimal(tempNumValue)
                        strValue = "" & tempNumValue & ""
                    Else
                        strValue = ""
                    End If
                End If

            Case "currency"
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    strValue = gf_ConvertNumToUSDecimal(FormatNumber(CDec(gf_ConvertUSNumToGlobalDecimal(strValue)), 2, TriState.False, TriState.False, TriState.False))
                End If
            Case "date", "date2"
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    If pDataType.ToLower = "date2" Then
                        ' "date2" values are parsed as local time under the current culture and
                        ' converted to UTC. The result is assigned back into the string, which
                        ' reformats it under the current culture before the literal is built.
                        strValue = TimeZone.CurrentTimeZone.ToUniversalTime(CType(strValue, Date))
                    End If
                    If pDataProvider = "JET" Then
                        strValue = lf_DateLiteral(strValue, pDataProvider)

                    Else
                        ' Providers other than JET get the date from gf_ConvertDateToISOFormat,
                        ' enclosed in single quotes.
                        strValue = "'" & gf_ConvertDateToISOFormat(CType(strValue, Date)) & "'"
                    End If
                End If
            Case Else 'String
                If strValue = "" Then
                    strValue = "NULL"
                Else
                    strValue = gf_CleanString(strValue)
                    strValue = "'" & strValue & "'"
                End If
        End Select

        Return strValue
    End Function

    ''' <summary>
    ''' Sets pFullAmount and pAmountSpent for a project. Each query sums time entries and expenses
    ''' in a UNION ALL subquery and adds the parts with an outer SUM. A time entry counts as
    ''' hours*rate plus three tax percentages on that amount, so 2 h at 50 with 10% tax gives 100+10
    ''' = 110. Billable expenses add markup and then tax: cost 10 and 3 units with 20% markup and 5%
    ''' tax give 30+6 = 36, plus 1.8, which is 37.8.
    ''' </summary>
    Public Sub gp_ContractAmountSpent(ByVal pProjectID As String, ByVal pEvaluateTEELBillableOnly As Boolean, ByVal pExpPartOfContractAmt As Boolean,
                               ByRef pAmountSpent As Double, ByRef pFullAmount As Double)
        Dim strSQLstring_field, strResult As String
        strSQLstring_field = ""
        strResult = ""
        ' Both outputs start at 0, and an empty query result leaves them there.
        pAmountSpent = 0
        pFullAmount = 0
        ' The project ID is escaped once here, and every query below uses this escaped value.
        pProjectID = Replace(pProjectID, "'", "''")

        If Not pExpPartOfContractAmt Then 'contract amount not including Expense
            ' Without billable-only evaluation, a single query sets both outputs. Time entries and
            ' expenses with the extra-work flag set are excluded, and expenses count at plain
            ' cost*units.
            If Not pEvaluateTEELBillableOnly Then

                strSQLstring_field = "SELECT SUM(Amount) AS AmountSpent"
                strSQLstring_field += " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                strSQLstring_field += " FROM TimeEntry Where TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM(ELCost*ELUnits) as Amount"
                strSQLstring_field += " FROM ExpenseLog"
                strSQLstring_field += " WHERE ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"

                strResult = gf_ExecuteQueryScalar(strSQLstring_field, HttpContext.Current.Session("cnGlobal"))
                If strResult <> "" Then
                    pFullAmount = CType(strResult, Double)
                    pAmountSpent = CType(strResult, Double)
                End If
            Else
                strSQLstring_field = "SELECT SUM(Amount) AS AmountSpent"
                strSQLstring_field += " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                strSQLstring_field += " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM(ELCost*ELUnits) as Amount"
                strSQLstring_field += " FROM ExpenseLog"
                strSQLstring_field += " WHERE ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"

                strResult = gf_ExecuteQueryScalar(strSQLstring_field, HttpContext.Current.Session("cnGlobal"))
                If strResult <> "" Then
                    pFullAmount = CType(strResult, Double)
                End If

                ' In billable-only mode, pFullAmount keeps the all-rows total, while pAmountSpent
                ' counts only rows flagged billable (-1 is the JET True value), with expenses
                ' including markup and tax.
                strSQLstring_field = "SELECT SUM(Amount) AS EvalAmount"
                strSQLstring_field += " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                strSQLstring_field += " FROM TimeEntry WHERE TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                strSQLstring_field += " FROM ExpenseLog"
                strSQLstring_field += " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"

                strResult = gf_ExecuteQueryScalar(strSQLstring_field, HttpContext.Current.Session("cnGlobal"))
                If strResult <> "" Then
                    pAmountSpent = CType(strResult, Double)
                End If
            End If
        Else 'contract amount including Expense

            If Not pEvaluateTEELBillableOnly Then

                ' When expenses are part of the contract amount, expenses are split in two.
                ' Non-billable ones count at plain cost with no extra-work filter, and billable
                ' non-extra ones count with markup and tax.
                strSQLstring_field = "SELECT SUM(Amount) AS AmountSpent"
                strSQLstring_field += " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                strSQLstring_field += " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM(ELCost*ELUnits)  as Amount"
                strSQLstring_field += " FROM ExpenseLog"
                strSQLstring_field += " Where ELBillable=0 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                strSQLstring_field += " From ExpenseLog"
                strSQLstring_field += " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"

                strResult = gf_ExecuteQueryScalar(strSQLstring_field, HttpContext.Current.Session("cnGlobal"))
                If strResult <> "" Then
                    pFullAmount = CType(strResult, Double)
                    pAmountSpent = CType(strResult, Double)
                End If
            Else
                strSQLstring_field = "SELECT SUM(Amount) AS AmountSpent"
                strSQLstring_field += " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                strSQLstring_field += " FROM TimeEntry WHERE TEXtraWork=0 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM(ELCost*ELUnits)  as Amount"
                strSQLstring_field += " FROM ExpenseLog"
                strSQLstring_field += " WHERE ELBillable=0 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                strSQLstring_field += " FROM ExpenseLog"
                strSQLstring_field += " WHERE ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "') AS Q1;"

                strResult = gf_ExecuteQueryScalar(strSQLstring_field, HttpContext.Current.Session("cnGlobal"))
                If strResult <> "" Then
                    pFullAmount = CType(strResult, Double)
                End If

                ' Here the spent amount keeps only billable time entries and billable non-extra
                ' expenses, so the non-billable expense part of the full amount is left out.
                strSQLstring_field = "SELECT SUM(Amount) AS EvalAmount"
                strSQLstring_field += " FROM (SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                strSQLstring_field += " FROM TimeEntry Where TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += " UNION ALL"

                strSQLstring_field += " SELECT SUM((ELCost*ELUnits) + (ELCost*ELUnits*(ELMarkup/100)) + (((ELCost*ELUnits)+ (ELCost*ELUnits*(ELMarkup/100)))*((ELTax1+ELTax2+ELTax3)/100))  )  as Amount"
                strSQLstring_field += " FROM ExpenseLog Where ELBillable=-1 AND ELXtra=0 AND ProjectID='" & pProjectID & "'"
                strSQLstring_field += ") AS Q1;"

                strResult = gf_ExecuteQueryScalar(strSQLstring_field, HttpContext.Current.Session("cnGlobal"))
                If strResult <> "" Then
                    pAmountSpent = CType(strResult, Double)
                End If

            End If
        End If
    End Sub

End Module
End Namespace
