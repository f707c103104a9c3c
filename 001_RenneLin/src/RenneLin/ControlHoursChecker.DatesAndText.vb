Imports System.Globalization
Imports System.Security.AccessControl
Imports System.Security.Principal

Namespace RenneLin
Partial Public Module ControlHoursChecker

#Region "Globals"
    Public Const gs_SessionExpireMessage As String = "<center><font face=Arial><b>Session has been expired<br>Please <a href='../Default.aspx' target='_top'>login</a> again."
    ''' <summary>
    ''' Same message, but the login link has no "../", for pages at the site root.
    ''' </summary>
    Public Const gs_SessionExpireMessageRoot As String = "<center><font face=Arial><b>Session has been expired<br>Please <a href='Default.aspx' target='_top'>login</a> again."
    Public Const gs_SecurityPermissionMessage As String = "<center><font face=Arial><b>You do not have permission to access this page.<br>Please contact your System Administrator.<br>Thank You!"
    ''' <summary>
    ''' Identical to the non-root message because it holds no link.
    ''' </summary>
    Public Const gs_SecurityPermissionMessageRoot As String = gs_SecurityPermissionMessage

    ''' <summary>
    ''' Set by gp_GetLastInvNum and gp_UpdateInvoiceNum, and shared by every session in the process.
    ''' </summary>
    Public gs_LastInvNum As String
    ''' <summary>
    ''' Overwritten by gp_SetDecFormat from the MISC_DECIMAL_PLACES setting.
    ''' </summary>
    Public gs_DecimalPlaces As Integer = 2
    ''' <summary>
    ''' Filled by gs_InitializeGlobilization.
    ''' </summary>
    Public gs_dateFormat As String, gs_DateSeparator As String

    Public ReadOnly gColor_BilledGridRowTextColor As System.Drawing.Color = System.Drawing.Color.Gray
    Public ReadOnly gColor_DefaultGridRowTextColor As System.Drawing.Color = System.Drawing.Color.Black
    Public ReadOnly gColor_NonBillableGridRowTextColor As System.Drawing.Color = System.Drawing.Color.Blue

    Public Enum EnumLFEntryType
        ''' <summary>
        ''' Takes its value from FileAttachmentEntryType, so both names give the same entry type
        ''' number.
        ''' </summary>
        EnmCI = FileAttachmentEntryType.Client
    End Enum

    Public Enum FileAttachType
        Client = FileAttachmentEntryType.Client
    End Enum

    Public Sub gs_InitializeGlobilization()
        'Separators and date pattern of the current culture
        gs_decChar = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        gs_decGroupSep = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
        gs_decCurrSym = CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol
        gs_DecimalSeperator = gs_decChar
        gs_dateFormat = CultureInfo.CurrentCulture.DateTimeFormat.ShortDatePattern
        gs_DateSeparator = CultureInfo.CurrentCulture.DateTimeFormat.DateSeparator
    End Sub

    Public Function gp_GetUpdates(ByVal pShowUpdates As Boolean) As String
        'The update news come from the vendor's online service, which is not available here
        Return ""
    End Function
#End Region

#Region "Strings and Dates"
    Public Function gf_CleanString(ByVal sInput As String) As String
        'For a value inside a quoted SQL literal
        Return Trim(sInput).Replace("'", "''")
    End Function

    Public Function gf_CleanString2(ByVal sInput As String) As String
        ' Trims only and leaves quotes as they are.
        Return Trim(sInput)
    End Function

    Public Function MakeUSDATE(ByVal pDate As Date, Optional ByVal pWithTime As Boolean = False) As String
        'Month first, as date literals in SQL need it
        Return pDate.ToString(If(pWithTime, "MM/dd/yyyy HH:mm:ss", "MM/dd/yyyy"), CultureInfo.InvariantCulture)
    End Function

    Public Function gf_ConvertDateToISOFormat(ByVal pDate As Date) As String
        ' No time zone offset is written.
        Return pDate.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    Public Function gf_GetDecimalDate(ByVal pDate As Date) As String
        ' Days as a decimal number with a "." separator, so noon adds .5 to the whole day.
        Return pDate.ToOADate().ToString(CultureInfo.InvariantCulture)
    End Function

    Public Function gf_ConvertDateToString(ByVal pDay As String, ByVal pMonth As String, ByVal pYear As String) As String
        'Date of the day, month (number or name) and year lists, written in the current culture
        Dim iMonth As Integer
        If IsNumeric(pMonth) Then
            iMonth = CInt(pMonth)
        Else
            ' Names must match exactly, case included. IndexOf gives -1 on no match, so iMonth is
            ' 0, which triggers the check on full names.
            iMonth = Array.IndexOf(CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames, pMonth) + 1
            If iMonth = 0 Then iMonth = Array.IndexOf(CultureInfo.CurrentCulture.DateTimeFormat.MonthNames, pMonth) + 1
        End If
        'An impossible date (30 February) gives "", which fails the callers' IsDate
        If iMonth < 1 OrElse iMonth > 12 OrElse CInt(pDay) > Date.DaysInMonth(CInt(pYear), iMonth) Then Return ""
        Return DateSerial(CInt(pYear), iMonth, CInt(pDay)).ToShortDateString
    End Function

    Public Function gf_ConvertStringToDate(ByVal pDate As String) As Date
        ' CDate reads the text in the current culture.
        Return CDate(pDate)
    End Function

    Public Function gf_ConvertMonthNumberToName(ByVal pMonth As String) As String
        ' "3" gives the third abbreviated name. "13" gives the empty 13th entry, and "0" raises.
        Return CultureInfo.CurrentCulture.DateTimeFormat.AbbreviatedMonthNames(CInt(pMonth) - 1)
    End Function

    Public Function gf_TimeSlotValue(ByVal pTime As String, ByVal pIncrement As Object) As Integer
        'Number of whole time increments (in hours) from midnight to the time
        Try
            Dim dTime As Date = CDate(pTime)
            ' Example: "2:45 PM" with increment 0.25 gives 885 minutes / 15 = 59 after Int. An
            ' increment of 0 or a blank one divides by zero, which gives infinity, so CInt raises
            ' and the result is 0.
            Return CInt(Int((dTime.Hour * 60 + dTime.Minute) / (Val(pIncrement & "") * 60)))
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Public Function gf_CleanPhoneNumber(ByVal pPhoneNumber As String) As String
        'Removes the characters that gf_FormatPhoneNumber2 adds
        Return (pPhoneNumber & "").Replace("(", "").Replace(")", "").Replace("-", "").Replace(".", "").Replace(" ", "")
    End Function

    Public Function gf_FormatPhoneNumber(ByVal pPhoneNumber As Object) As String
        ' Nothing becomes "" before formatting.
        Return gf_FormatPhoneNumber2(pPhoneNumber & "", "")
    End Function

    Public Function CRTF2Text(ByVal pRTF As Object) As String
        'Plain text of an RTF memo; text that is not RTF is returned as it is
        Dim sRTF As String = pRTF & ""
        If Not sRTF.StartsWith("{\rtf") Then Return sRTF
        Dim sb As New System.Text.StringBuilder
        Dim iDepth As Integer = 0, iSkipDepth As Integer = 0
        Dim i As Integer = 0
        While i < sRTF.Length
            Dim c As Char = sRTF(i)
            If c = "{"c Then
                iDepth += 1
                ' Only the outermost skipped group is recorded. Nested braces still change the
                ' depth, so skipping ends only when the depth returns to that group's level.
                If iSkipDepth = 0 AndAlso (sRTF.Substring(i).StartsWith("{\*") OrElse sRTF.Substring(i).StartsWith("{\fonttbl") OrElse sRTF.Substring(i).StartsWith("{\colortbl") OrElse sRTF.Substring(i).StartsWith("{\stylesheet")) Then iSkipDepth = iDepth
            ElseIf c = "}"c Then
                If iSkipDepth = iDepth Then iSkipDepth = 0
                iDepth -= 1
            ElseIf c = "\"c AndAlso i + 1 < sRTF.Length Then
                Dim cNext As Char = sRTF(i + 1)
                ' An escaped backslash or brace is kept as a literal character.
                If cNext = "\"c OrElse cNext = "{"c OrElse cNext = "}"c Then
                    If iSkipDepth = 0 Then sb.Append(cNext)
                    i += 1
                ElseIf cNext = "'"c AndAlso i + 3 < sRTF.Length Then
                    ' A \'hh escape becomes the character with that hex code, so \'41 gives "A".
                    ' The index skips the quote and both hex digits.
                    If iSkipDepth = 0 Then sb.Append(ChrW(CInt("&H" & sRTF.Substring(i + 2, 2))))
                    i += 3
                Else
                    ' A control word is its letters, then an optional signed number, then one
                    ' space that is consumed. So "\b0 Hi" yields only "Hi".
                    Dim j As Integer = i + 1
                    While j < sRTF.Length AndAlso Char.IsLetter(sRTF(j))
                        j += 1
                    End While
                    Dim sWord As String = sRTF.Substring(i + 1, j - i - 1)
                    While j < sRTF.Length AndAlso (Char.IsDigit(sRTF(j)) OrElse sRTF(j) = "-"c)
                        j += 1
                    End While
                    If j < sRTF.Length AndAlso sRTF(j) = " "c Then j += 1
                    If iSkipDepth = 0 AndAlso (sWord = "par" OrElse sWord = "line") Then sb.Append(vbCrLf)
                    If iSkipDepth = 0 AndAlso sWord = "tab" Then sb.Append(vbTab)
                    ' j - 1 is used because the loop adds 1 at its end.
                    i = j - 1
                End If
            ElseIf iSkipDepth = 0 AndAlso c <> vbCr AndAlso c <> vbLf Then
                sb.Append(c)
            End If
            i += 1
        End While
        Return sb.ToString.Trim
    End Function
#End Region

#Region "Controls"
    Public Sub gf_HandleMissingComboItem(ByVal pCombo As DropDownList, ByVal pValue As String)
        'Selects the value, adding it first when the list lacks it
        If pCombo.Items.FindByValue(pValue) Is Nothing Then pCombo.Items.Add(New ListItem(pValue, pValue))
        ' Setting SelectedValue to a value the list lacks raises, which is why the item is added
        ' first.
        pCombo.SelectedValue = pValue
    End Sub

    Public Sub BindGrid(ByVal grid As DataGrid, ByVal pTable As DataTable)
        ' Generic sub to rebind a datagrid if there is no change in the datagrid source
        grid.DataSource = Nothing
        grid.DataSource = pTable
        'Step back a page when the current page has no more rows
        If grid.Items.Count <= 1 AndAlso (grid.CurrentPageIndex <= grid.PageCount And grid.CurrentPageIndex > 0) Then
            grid.CurrentPageIndex = grid.CurrentPageIndex - 1
        End If
        grid.DataBind()
    End Sub

    Public Sub PopulateStartTimeAndEndTimeCombos(ByVal ddStartTime As DropDownList, ByVal ddStopTime As DropDownList, ByVal pIncrement As Double, ByVal pClearItems As Boolean)
        'Times of the day every pIncrement minutes, as "h:mm tt" (the form TC1_AJAX looks them up by)
        If pClearItems Then
            ddStartTime.Items.Clear()
            ddStopTime.Items.Clear()
        End If
        ' An increment of zero or less would never move the loop forward, so 15 is used instead.
        If pIncrement <= 0 Then pIncrement = 15
        Dim dTime As Date = Date.Today
        While dTime < Date.Today.AddDays(1)
            ' The invariant format always writes AM/PM. Example: an increment of 30 gives 48
            ' items, from "12:00 AM" to "11:30 PM". An increment of 45 gives 32 items.
            Dim sTime As String = dTime.ToString("h:mm tt", DateTimeFormatInfo.InvariantInfo)
            ddStartTime.Items.Add(sTime)
            ddStopTime.Items.Add(sTime)
            dTime = dTime.AddMinutes(pIncrement)
        End While
    End Sub
#End Region

#Region "Folder Permissions"
    Public Sub gp_ApplyFolderPermission(ByVal pFolder As DirectoryInfo)
        'Gives the account the application runs under modify rights on the folder and what it holds
        Try
            Dim security As DirectorySecurity = pFolder.GetAccessControl()
            ' The inheritance flags carry the rule down to subfolders and files. Any failure, such
            ' as lacking the right to change the folder's permissions, is ignored.
            security.AddAccessRule(New FileSystemAccessRule(WindowsIdentity.GetCurrent().Name, FileSystemRights.Modify, InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit, PropagationFlags.None, AccessControlType.Allow))
            pFolder.SetAccessControl(security)
        Catch ex As Exception
        End Try
    End Sub

    Public Sub gp_ApplyFolderFilePermission(ByVal pPath As String)
        Try
            If Directory.Exists(pPath) Then
                gp_ApplyFolderPermission(New DirectoryInfo(pPath))
            ElseIf File.Exists(pPath) Then
                Dim security As FileSecurity = File.GetAccessControl(pPath)
                ' A single file gets the rule without inheritance flags. A path that is neither a
                ' folder nor a file is left alone.
                security.AddAccessRule(New FileSystemAccessRule(WindowsIdentity.GetCurrent().Name, FileSystemRights.Modify, AccessControlType.Allow))
                File.SetAccessControl(pPath, security)
            End If
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Module
End Namespace
