
Namespace RenneLin
Partial Public Module ControlHoursChecker

#Region "Data Access"
    ''' <summary>
    ''' Builds a command whose "?" placeholders are filled in order from pValues. OleDb binds
    ''' parameters by position, so the values must follow the order of the "?" marks in pSQL, and
    ''' the "?" names given here are never used. The caller owns the returned command and must
    ''' dispose it.
    ''' </summary>
    Friend Function lf_Command(ByVal pcnGlobal As OleDbConnection, ByVal pSQL As String, ByVal ParamArray pValues() As Object) As OleDbCommand
        Dim cmd As New OleDbCommand(pSQL, pcnGlobal)
        For Each oValue As Object In pValues
            cmd.Parameters.AddWithValue("?", oValue)
        Next
        Return cmd
    End Function

    Friend Function lf_Number(ByVal pValue As Object) As Double
        'Null, Nothing and blank are 0
        If pValue Is Nothing OrElse IsDBNull(pValue) OrElse pValue & "" = "" Then Return 0
        ' Any other value goes through CDbl, so numeric text such as "12.5" gives 12.5, while text
        ' that is not a number raises an exception to the caller.
        Return CDbl(pValue)
    End Function

    Public Function gf_ExecuteQueryScalar(ByVal pSQL As String, ByVal pcnGlobal As OleDbConnection, Optional ByVal pDataType As String = "String") As String
        'First column of the first row as text (Yes/No as -1/0): "" when none ("0" for the numeric types Double, Decimal), "" when the statement fails
        Try
            Using cmd As New OleDbCommand(pSQL, pcnGlobal)
                Dim oValue As Object = cmd.ExecuteScalar()
                ' pDataType is compared without regard to case, and any value other than "String"
                ' gives "0" for a missing value, not just the numeric type names.
                If oValue Is Nothing OrElse IsDBNull(oValue) Then Return If(pDataType.ToUpper = "STRING", "", "0")
                ' The -1 comes from CInt(True), which is -1 in Visual Basic.
                If TypeOf oValue Is Boolean Then Return CStr(CInt(oValue))
                Return oValue.ToString()
            End Using
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Public Function gf_ExecuteQuery(ByVal pcnGlobal As OleDbConnection, ByVal pSQL As String) As Integer
        'Returns the number of rows affected, -1 when the statement fails
        Try
            Using cmd As New OleDbCommand(pSQL, pcnGlobal)
                ' ExecuteNonQuery also returns -1 for statements that are not INSERT, UPDATE or
                ' DELETE, so a result of -1 does not by itself mean the statement failed.
                Return cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Return -1
        End Try
    End Function

    Public Function gf_GetDataTable(ByVal pcnGlobal As OleDbConnection, ByVal pSQL As String, Optional ByVal pPageNumber As Integer = 0, Optional ByVal pPageSize As Integer = 0, Optional ByVal pMaxRecords As Integer = 0, Optional ByVal pAllRecords As Boolean = True) As DataTable
        'pAllRecords False returns only page pPageNumber (from 0) of pPageSize rows; pMaxRecords 0 means no limit
        Dim dt As New DataTable
        Try
            Using da As New OleDbDataAdapter(pSQL, pcnGlobal)
                ' The whole result set is read first, and both the limit and the paging below trim
                ' it in memory.
                da.Fill(dt)
            End Using
        Catch ex As Exception
            ' A failed query gives Nothing rather than an empty table, so callers must test for
            ' Nothing before they use the result.
            Return Nothing
        End Try
        ' The limit is applied before the paging, so pages are taken only from the limited rows.
        ' Example: 250 rows with pMaxRecords 100 keep rows 0 to 99. Page 1 of size 30 then keeps
        ' rows 30 to 59, and page 4 starts at row 120, so it leaves an empty table.
        If pMaxRecords > 0 Then lp_KeepRows(dt, 0, pMaxRecords)
        If Not pAllRecords AndAlso pPageSize > 0 Then lp_KeepRows(dt, pPageNumber * pPageSize, pPageSize)
        Return dt
    End Function

    Private Sub lp_KeepRows(ByVal dt As DataTable, ByVal pFirst As Integer, ByVal pCount As Integer)
        ' The loop walks backwards so that RemoveAt does not shift the indexes of rows that have
        ' not yet been visited.
        For i As Integer = dt.Rows.Count - 1 To 0 Step -1
            If i < pFirst OrElse i >= pFirst + pCount Then dt.Rows.RemoveAt(i)
        Next
        ' Leaves every kept row in the Unchanged state.
        dt.AcceptChanges()
    End Sub

    Public Function gf_GetDataTable2(ByVal pcnGlobal As OleDbConnection, ByVal pSQL As String) As DataTable
        ' Same as gf_GetDataTable with all defaults: the whole result, or Nothing when the query
        ' fails.
        Return gf_GetDataTable(pcnGlobal, pSQL)
    End Function

    ''' <returns>0 is success 1 if failed</returns>
    Public Function gf_DeleteRecord(ByVal pID As String, ByVal pKeyField As String, ByVal pTable As String, ByVal pDataProvider As String, ByVal pcnGlobal As OleDbConnection) As Integer
        Dim oID As Object = pID
        Dim guidID As Guid
        ' A key that parses as a GUID is bound as a Guid so that it compares against a GUID key
        ' column. Any other key is bound as text.
        If Guid.TryParse(pID, guidID) Then oID = guidID
        Try
            Using cmd As OleDbCommand = lf_Command(pcnGlobal, "DELETE FROM " & pTable & " WHERE " & pKeyField & " = ?", oID)
                cmd.ExecuteNonQuery()
            End Using
            ' The row count is not checked, so 0 is also returned when no row had the key.
            Return 0
        Catch ex As Exception
            Return 1
        End Try
    End Function

    Public Sub gf_CreateSQLAccounts(ByVal pcnGlobal As OleDbConnection)
        'Default SQL Server login of a new database: BillQuickSQL / admin
        gf_ExecuteQuery(pcnGlobal, "EXEC sp_addlogin 'BillQuickSQL', 'admin'")
        ' Each step goes through gf_ExecuteQuery, which catches errors, so a failing step (for
        ' example, a login that already exists) returns -1 and the next step still runs.
        gf_ExecuteQuery(pcnGlobal, "EXEC sp_grantdbaccess 'BillQuickSQL'")
        gf_ExecuteQuery(pcnGlobal, "EXEC sp_addrolemember 'db_owner', 'BillQuickSQL'")
    End Sub
#End Region

#Region "Settings"
    Private Function lf_SettingName(ByVal pParamName As String, ByVal pPerUser As Boolean, ByVal pUserID As String) As String
        'Names are kept in upper case; MODULE_X is the setting X; per-user settings carry the user's prefix
        pParamName = UCase(pParamName)
        ' 7 is the length of "MODULE_". Example: "module_Rate", per user, with user "ab" becomes
        ' "DORVEDOR2010_AB_RATE".
        If pParamName.StartsWith("MODULE_") Then pParamName = pParamName.Substring(7)
        If pPerUser Then pParamName = "DORVEDOR2010_" & UCase(pUserID) & "_" & pParamName
        Return pParamName
    End Function

    Public Function gf_GetSettings(ByVal pcnGlobal As OleDbConnection, ByVal pParamName As String, ByVal pDefault As Object, Optional ByVal pPerUser As Boolean = False, Optional ByVal pUserID As String = "") As String
        Try
            ' The name passes through lf_SettingName, so reads and writes of the same setting use
            ' the same stored name.
            Using cmd As OleDbCommand = lf_Command(pcnGlobal, "SELECT ParamValue FROM BQSTable WHERE ParamName = ?", lf_SettingName(pParamName, pPerUser, pUserID))
                Dim oValue As Object = cmd.ExecuteScalar()
                ' A missing row, a NULL value or any database error falls through to the default.
                If Not (oValue Is Nothing OrElse IsDBNull(oValue)) Then Return Trim(CStr(oValue))
            End Using
        Catch ex As Exception
        End Try
        ' Trim turns a Nothing default into "".
        Return Trim(CStr(pDefault))
    End Function

    Public Sub gf_WriteSettings(ByVal pcnGlobal As OleDbConnection, ByVal pParamName As String, ByVal pValue As String, ByVal pPerUser As Boolean, ByVal pUserID As String)
        Dim sName As String = lf_SettingName(pParamName, pPerUser, pUserID)
        Dim oValue As Object = pValue
        ' A blank value is stored as NULL, which gf_GetSettings then reads back as its default
        ' rather than as "".
        If pValue = "" Then oValue = DBNull.Value
        Dim cmd As OleDbCommand = lf_Command(pcnGlobal, "SELECT COUNT(*) FROM BQSTable WHERE ParamName = ?", sName)
        ' Checking the count first chooses UPDATE or INSERT, so each setting name keeps a single
        ' row.
        If CInt(cmd.ExecuteScalar()) > 0 Then
            cmd = lf_Command(pcnGlobal, "UPDATE BQSTable SET ParamValue = ? WHERE ParamName = ?", oValue, sName)
        Else
            ' The columns are listed value first so that the same parameter order (value, then
            ' name) serves both the UPDATE and the INSERT.
            cmd = lf_Command(pcnGlobal, "INSERT INTO BQSTable (ParamValue, ParamName) VALUES (?, ?)", oValue, sName)
        End If
        ' There is no Try here, so unlike gf_GetSettings a database error reaches the caller.
        cmd.ExecuteNonQuery()
        cmd.Dispose()
    End Sub

    Public Sub gf_WriteSettingsMain(ByVal pcnGlobal As OleDbConnection, ByVal pParamName As String, ByVal pValue As String, ByVal pPerUser As Boolean, ByVal pUserID As String)
        gf_WriteSettings(pcnGlobal, pParamName, pValue, pPerUser, pUserID)
    End Sub

    Public Function gf_GetGroupSettings(ByVal pcnGlobal As OleDbConnection, ByVal pUserID As String, ByVal pGroupName As String, Optional ByVal pDefault As String = "") As String
        ' Always a per-user lookup, so the stored name carries the user's prefix.
        Return gf_GetSettings(pcnGlobal, pGroupName, pDefault, True, pUserID)
    End Function

    Public Sub gp_SetDecFormat()
        ' Val reads the leading number of the setting, so text that is not numeric gives 0 decimal
        ' places.
        gs_DecimalPlaces = CInt(Val(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "MISC_DECIMAL_PLACES", "2", False, "")))
    End Sub
#End Region

#Region "Numbering"
    Public Sub gp_GetLastInvNum(ByVal pSession As HttpSessionState, ByVal pMode As Integer)
        ' "{1000}" is returned as text when nothing is stored. gs_LastInvNum is a module field and
        ' so is shared by every session in the process, while the session entry keeps this
        ' session's copy.
        gs_LastInvNum = gf_GetSettings(CType(pSession("cnGlobal"), OleDbConnection), "GENERAL_LASTINVNUM", "{1000}", False, "")
        pSession("LastInvNum") = gs_LastInvNum
    End Sub

    Public Sub gp_UpdateInvoiceNum(ByVal pSession As HttpSessionState, ByVal pModuleName As String, ByVal pValue As String)
        ' The module names are matched exactly, case included, and any other name writes nothing.
        Select Case pModuleName
            Case "INV"
                gf_WriteSettings(CType(pSession("cnGlobal"), OleDbConnection), "GENERAL_LASTINVNUM", pValue, False, "")
                gs_LastInvNum = pValue
                pSession("LastInvNum") = pValue
            Case "PROJ"
                gf_WriteSettings(CType(pSession("cnGlobal"), OleDbConnection), "LAST_PROJECTID", pValue, False, "")
                pSession("LastProjectID") = pValue
        End Select
    End Sub
#End Region

#Region "Security"
    Public Function gf_GetSecuritySettings(ByVal pModuleID As Integer, ByVal pEmployeeID As String, ByVal pcnGlobal As OleDbConnection, ByVal pWithoutPassword As Boolean) As String
        'Module 0 holds the encrypted password before the first "|": returned decrypted, or left out when pWithoutPassword
        Dim sSettings As String = ""
        Try
            Using cmd As OleDbCommand = lf_Command(pcnGlobal, "SELECT Settings FROM SecurityTable WHERE ModuleID = ? AND EmployeeID = ?", pModuleID, pEmployeeID)
                ' Appending "" turns a missing row or NULL into "", and any error also leaves "".
                sSettings = cmd.ExecuteScalar() & ""
            End Using
        Catch ex As Exception
        End Try
        Dim iPos As Integer = sSettings.IndexOf("|")
        ' Other modules, and module 0 text without a "|", are returned unchanged. Example: module
        ' 0 storing "abc|1|0|" gives "1|0|" when pWithoutPassword is set, and otherwise
        ' DoDecrypt("abc") followed by "|1|0|".
        If pModuleID <> 0 OrElse iPos = -1 Then Return sSettings
        If pWithoutPassword Then Return sSettings.Substring(iPos + 1)
        Return DoDecrypt(sSettings.Substring(0, iPos)) & sSettings.Substring(iPos)
    End Function

    Public Function gf_getDefaultSecuritySettings(ByVal pEncryptedPassword As String, ByVal pEmpType As String, ByVal pModuleID As Integer) As String
        'Every right allowed; module 0 starts with the password
        Dim sFlags As String = Replace(Space(55), " ", "1|")
        ' The password comes first, before the first "|", which is where gf_GetSecuritySettings
        ' splits it off.
        If pModuleID = 0 Then Return pEncryptedPassword & "|" & sFlags
        Return sFlags
    End Function
#End Region

#Region "Groups and Project Control"
    Public Sub gp_UpdateGroupTables(ByVal pcnGlobal As OleDbConnection, ByVal pID As String, ByVal pEntity As String, ByVal pDataProvider As String, ByVal pGroupID As String)
        'Adds a new record to its group, by default the ALL group ("ALL V" for vendors)
        Dim sSQL As String
        Select Case pEntity
            Case "Activity"
                sSQL = "INSERT INTO ActivityGroupDetail (AGDetailID, ActivityID, AGID, LastUpdated) VALUES (?, ?, ?, ?)"
            Case "Expense"
                sSQL = "INSERT INTO ExpenseGroupDetail (XGDetailID, ExpID, XGID, LastUpdated) VALUES (?, ?, ?, ?)"
            Case "Project"
                sSQL = "INSERT INTO ProjectGroupDetail (PGDetailID, ProjectID, PGID, LastUpdated) VALUES (?, ?, ?, ?)"
            Case "Client"
                sSQL = "INSERT INTO ClientGroupDetail (CGDetailID, ClientID, CGID, LastUpdated) VALUES (?, ?, ?, ?)"
            Case "Employee", "Vendor"
                sSQL = "INSERT INTO EmployeeGroupDetail (EGDetailID, EmployeeID, EGID, LastUpdated) VALUES (?, ?, ?, ?)"
            Case Else
                ' Any other entity is added to no group.
                Exit Sub
        End Select
        If pGroupID = "" Then pGroupID = If(pEntity = "Vendor", "ALL V", "ALL")
        Try
            ' The values follow the column order of every statement above: a new detail ID, the
            ' record, the group and the UTC time. A failing insert, such as a duplicate, is
            ' ignored.
            Using cmd As OleDbCommand = lf_Command(pcnGlobal, sSQL, Guid.NewGuid(), pID, pGroupID, Date.UtcNow)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Public Function gf_IsProjectControlON(ByVal pProjectID As String, ByVal pcnGlobal As OleDbConnection) As Boolean
        ' CBool raises on setting text that is not a Boolean, and there is no Try here, so that
        ' error reaches the caller.
        If Not CBool(gf_GetSettings(pcnGlobal, "USE_PROJECT_CONTROL", "True", False, "")) Then Return False
        Using cmd As OleDbCommand = lf_Command(pcnGlobal, "SELECT ProjectControlOff FROM Project WHERE ProjectID = ?", pProjectID)
            Dim oValue As Object = cmd.ExecuteScalar()
            ' Project control counts as on unless the project's ProjectControlOff flag is true. A
            ' missing project or a NULL flag counts as on.
            Return oValue Is Nothing OrElse IsDBNull(oValue) OrElse Not CBool(oValue)
        End Using
    End Function

    Public Function gf_GetProjectCtrlItems(ByVal pControlType As Integer, ByVal pProjectID As String, ByVal pcnGlobal As OleDbConnection) As String
        'Quoted, comma separated IDs of the project's controlled items of the type; "" when none
        Dim sItems As String = ""
        Try
            Using cmd As OleDbCommand = lf_Command(pcnGlobal, "SELECT ControlID FROM ProjectControl WHERE ControlType = ? AND ProjectID = ?", pControlType, pProjectID)
                Using dr As OleDbDataReader = cmd.ExecuteReader()
                    While dr.Read()
                        If sItems <> "" Then sItems &= ","
                        ' Quotes inside IDs are doubled so that the list can go straight into a
                        ' SQL IN (...). Example: IDs A and O'B give 'A','O''B'. An error keeps the
                        ' IDs read so far.
                        sItems &= "'" & Replace(dr(0) & "", "'", "''") & "'"
                    End While
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return sItems
    End Function
#End Region

#Region "Currency and Attachments"
    Public Sub gp_subGetCurMF(ByVal pCurrencyID As String, ByRef pCurMultiplier As Single, ByRef pCurFormat As String)
        'Multiplier and "symbol|group|decimal" format of the currency; 1 and the session's currency when none
        pCurMultiplier = 1
        pCurFormat = HttpContext.Current.Session("CurrencySymbol") & "|" & HttpContext.Current.Session("CurrencyGroupSeparator") & "|" & HttpContext.Current.Session("currencyDecimalSeparator")
        Dim guidCurID As Guid
        ' An empty ID or one that is not a GUID keeps the session defaults set above.
        If Not Guid.TryParse(pCurrencyID & "", guidCurID) Then Exit Sub
        Using cmd As OleDbCommand = lf_Command(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "SELECT CurrentMultiplier, CurrencySymbol, SeparatorChar, DecimalChar FROM CurrencyMultiplier WHERE CurrencyID = ?", guidCurID)
            Using dr As OleDbDataReader = cmd.ExecuteReader()
                If dr.Read() Then
                    If Not IsDBNull(dr("CurrentMultiplier")) Then pCurMultiplier = dr("CurrentMultiplier")
                    ' Once a row is found, the session format is replaced entirely. Blank columns
                    ' fall back to "$", "," and ".", not to the session values.
                    pCurFormat = IIf(dr("CurrencySymbol") & "" = "", "$", dr("CurrencySymbol")) & "|"
                    pCurFormat &= IIf(dr("SeparatorChar") & "" = "", ",", dr("SeparatorChar")) & "|"
                    pCurFormat &= IIf(dr("DecimalChar") & "" = "", ".", dr("DecimalChar"))
                End If
            End Using
        End Using
    End Sub

    Public Sub gp_DeleteAttachedFiles(ByVal pLinkRecordID As String, ByVal pModuleName As String, ByVal pEntryType As FileAttachmentEntryType)
        'Removes the record's links from LinkedFiles; the entry types listed link by GUID (see gf_GetLinkFilesCount)
        Dim oID As Object = pLinkRecordID
        Dim guidID As Guid
        ' Only the entry types listed, with an ID that parses as a GUID, bind the ID as a Guid.
        ' All other cases compare the ID as text.
        If Array.IndexOf(New Integer() {FileAttachmentEntryType.ExpenseLog, FileAttachmentEntryType.TimeEntry, FileAttachmentEntryType.VendorBill, FileAttachmentEntryType.Purchase_Order, FileAttachmentEntryType.Invoice, FileAttachmentEntryType.Payment, FileAttachmentEntryType.Messaging, FileAttachmentEntryType.ProjectJournal, FileAttachmentEntryType.PTO}, CInt(pEntryType)) >= 0 AndAlso Guid.TryParse(pLinkRecordID, guidID) Then oID = guidID
        Using cmd As OleDbCommand = lf_Command(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "DELETE FROM LinkedFiles WHERE EntryType = ? AND LinkedRecordID = ?", CInt(pEntryType), oID)
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "Event Log"
    Public Sub WriteToEventLogFile(ByVal pUserID As String, ByVal pModuleName As String, ByVal pAction As String, ByVal pEntry As String)
        'Appends one entry to <LogPath or application path>\<data file or catalog>_Log_WS2010_<M><YYYY>.txt, read by Logviewer
        Dim sSettingPath As String = CStr(HttpContext.Current.Session("gs_SettingPath"))
        Dim sLogEvents As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogEvents", sSettingPath)
        Try
            ' A blank LogEvents setting means logging is on, and only a false value stops it. Text
            ' that CBool cannot read raises inside the Try, so nothing is logged.
            If sLogEvents.Trim <> "" AndAlso Not CBool(sLogEvents) Then Exit Sub
            Dim sPath As String = TimeLockRegLic.ff_GetSettings("APPSETTINGS", "LogPath", sSettingPath)
            ' A missing or non-existent log folder falls back to the application's folder.
            If sPath.Trim = "" OrElse Not Directory.Exists(sPath) Then sPath = HttpContext.Current.Request.PhysicalApplicationPath
            If Not sPath.EndsWith("\") Then sPath &= "\"
            Dim sDBName As String
            If UCase(HttpContext.Current.Session("gs_DataProvider")) = "JET" Then
                ' Dir gives only the file name of the Jet database, or "" when the file is not
                ' found.
                sDBName = Dir(CStr(HttpContext.Current.Session("DBName")), FileAttribute.Normal)
            Else
                sDBName = CStr(HttpContext.Current.Session("gs_InitialCatalog"))
            End If
            ' The file is opened for appending. The month is not zero-padded, so month 3 gives "3"
            ' followed by the year.
            Using sw As New StreamWriter(sPath & sDBName & "_Log_WS2010_" & Now.Month & Now.Year & ".txt", True, System.Text.Encoding.Default)
                ' Fields are separated by "~ö~", and each line also ends with the separator.
                sw.WriteLine(Now & "~ö~" & pUserID & "~ö~" & pModuleName & "~ö~" & pAction & "~ö~" & pEntry & "~ö~")
            End Using
        Catch ex As Exception
        End Try
    End Sub
#End Region

End Module
End Namespace
