' Supplies the manual invoice page with its item data, its invoice and estimate dropdowns, and its
' per-user security state. fp_GetBRSecurity turns a stored security string into the *_BR session
' flags. fp_PopulateComboitems and fp_ImplementSecurity read those flags, so they depend on
' fp_GetBRSecurity having run first in the session. giBR_SkipEmployeeControl decides whether the
' item list is limited per employee or per project. The activity and expense table goes into
' Session("MIItemsTableAJAX") and is rebuilt on every call. The estimate list is loaded once and
' then reused from Session("MInvdtEstimate").
Imports System.Data.OleDb
Imports System.Web.UI.WebControls

Namespace RenneLin
Partial Public Class ManualInvoice
    Inherits System.Web.UI.Page

#Region "MInv fp_PopulateComboitems"
    ''' <summary>
    ''' Builds one UNION query over activities and expenses and stores its result, then binds
    ''' ddInvNum to existing manual invoices. Each row pairs the item ID with an "ID" string whose
    ''' fields are joined by ' |. '. Activity rows hold ID, description, '1', bill rate, three tax
    ''' rates and minimum hours, which is eight fields. Expense rows hold ID, description, '0',
    ''' cost, three tax rates, markup and '1', which is nine fields. The third field therefore
    ''' separates activities ('1') from expenses ('0').
    ''' </summary>
    Public Sub fp_PopulateComboitems()
        Dim dr As OleDbDataReader = Nothing
        Dim cmdData As OleDbCommand = New OleDbCommand
        Dim sFilteredItems As String = String.Empty

        Dim SQLStr As String = String.Empty

        ' ACTIVITY ============================================
        ' Clear this datatable since the data is prone to changes. ONLY clear in this function since the other tabs
        ' are referencing this same datatable
        '=================================================================
        Session("MIItemsTableAJAX") = Nothing

        ' With employee control enforced, only activities linked to the signed-in user through
        ' EmployeeControl rows with ControlType 2 are offered. The expense half below does the
        ' same with ControlType 3.
        If Session("giBR_SkipEmployeeControl") = False Then
            ' Jet SQL joins strings with & and converts numbers implicitly. The other branch joins
            ' with + and must CAST every numeric column to nvarchar, because + between a number
            ' and a string is not treated as concatenation there.
            If Session("gs_DataProvider") = "JET" Then
                SQLStr = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & " '1' & ' |. ' & " & _
                     "AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  AC_MinHours AS  ID "
                SQLStr = SQLStr & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                ' Single quotes in the user ID are doubled so that the value stays a single string
                ' literal.
                SQLStr = SQLStr & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString().Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
            Else
                SQLStr = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & " '1' + ' |. ' + " & _
                     "CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                SQLStr = SQLStr & " FROM Activity INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Activity].[ActivityID]"
                SQLStr = SQLStr & " WHERE [EmployeeControl].[ControlType]=2 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString().Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
            End If

        Else
            Dim sProject As String = txtProjectID.Text.Trim
            Dim iControlType As Short = BQENUMS.DORVEDOR_ProjectControlType.Activity

            ' The project typed in txtProjectID decides the list. A non-blank result for this
            ' control type means the project has its own activity list, so only that project's
            ' ProjectControl rows are used. The returned text is only tested for blankness and is
            ' not used otherwise.
            Dim sValue As String = ControlHoursChecker.gf_GetProjectCtrlItems(iControlType, sProject, CType(Session("cnGlobal"), OleDbConnection))

            If sValue.Trim <> "" Then
                If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                    SQLStr = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & " '1' & ' |. ' & " & _
                         "AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  AC_MinHours  AS ID "
                    SQLStr = SQLStr & " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    SQLStr = SQLStr & " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
                Else
                    SQLStr = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & " '1' + ' |. ' + " & _
                         "CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                    SQLStr = SQLStr & " FROM Activity INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Activity].[ActivityID]"
                    SQLStr = SQLStr & " WHERE [ProjectControl].[ControlType]=2 And [ProjectControl].[ProjectID]='" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null)"
                End If
            Else
                ' No project list exists, so every active activity is offered; a NULL isInActive
                ' counts as active.
                If (Session("gs_DataProvider").ToString.ToUpper = "JET") Then
                    SQLStr = "SELECT ActivityID,ActivityID & ' |. ' & ActivityDescription & ' |. ' & " & " '1' & ' |. ' & " & _
                         "AC_BillRate & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate  &  ' |. ' &  AC_MinHours AS ID "
                    SQLStr = SQLStr & " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    SQLStr = "SELECT ActivityID,ActivityID + ' |. ' + ActivityDescription + ' |. ' + " & " '1' + ' |. ' + " & _
                         "CAST(AC_BillRate AS nvarchar) + ' |. ' + CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(AC_MinHours AS nvarchar) AS ID "
                    SQLStr = SQLStr & " FROM Activity WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If

                ' Filters apply only in this unrestricted branch. The user's ACTIVITY_FILTERS
                ' setting is placed directly inside IN(...), so it must already be a
                ' comma-separated list of SQL values. An empty setting has Length 0, which
                ' converts to False and adds no filter.
                If chkFilters.Checked Then
                    sFilteredItems = ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "ACTIVITY_FILTERS", "", True, Session("gs_UserID").ToString)
                    If sFilteredItems.Length Then
                        SQLStr = SQLStr & " AND (ActivityID IN(" & sFilteredItems & ")) "
                    End If
                End If
            End If
        End If

        ' UNION matches columns by position, so expense rows appear under the activity SELECT's
        ' column names (ActivityID, ID). It also drops rows that are exact duplicates.
        SQLStr = SQLStr & " UNION "

        ' Expenses follow the same three-way choice as activities: employee control, project list,
        ' or all active items with optional EXPENSE_FILTERS.
        If Session("giBR_SkipEmployeeControl") = False Then
            If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                SQLStr = SQLStr & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' & " & " '0' & ' |. ' & " & _
                          "ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup " & _
                          " &  ' |. ' &  '1' AS ID "
                SQLStr = SQLStr & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                SQLStr = SQLStr & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString().Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
            Else
                SQLStr = SQLStr & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' + " & " '0' + ' |. ' + " & _
                          "CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                SQLStr = SQLStr & " FROM Expense INNER JOIN EmployeeControl ON [EmployeeControl].[ControlID]=[Expense].[ExpID]"
                SQLStr = SQLStr & " WHERE [EmployeeControl].[ControlType]=3 And [EmployeeControl].[EmployeeID]='" & Session("gs_UserID").ToString().Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
            End If

        Else
            Dim sProject As String = txtProjectID.Text.Trim
            Dim iControlType As Short = BQENUMS.DORVEDOR_ProjectControlType.Expense

            Dim sValue As String = ControlHoursChecker.gf_GetProjectCtrlItems(iControlType, sProject, CType(Session("cnGlobal"), OleDbConnection))

            If sValue.Trim <> "" Then
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    SQLStr = SQLStr & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' & " & " '0' & ' |. ' & " & _
                                "ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup " & _
                                "&  ' |. ' &  '1' AS ID "
                    SQLStr = SQLStr & " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    SQLStr = SQLStr & " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
                Else
                    SQLStr = SQLStr & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' + " & " '0' + ' |. ' + " & _
                                "CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                    SQLStr = SQLStr & " FROM Expense INNER JOIN ProjectControl ON [ProjectControl].[ControlID]=[Expense].[ExpID]"
                    SQLStr = SQLStr & " WHERE [ProjectControl].[ControlType]=3 And [ProjectControl].[ProjectID]='" & Me.txtProjectID.Text.Trim.Replace("'", "''") & "' AND (isInActive=0 OR isInActive Is Null) "
                End If
            Else
                If Session("gs_DataProvider").ToString.ToUpper = "JET" Then
                    SQLStr = SQLStr & "SELECT ExpID,ExpID & ' |. ' & ExpDescription & ' |. ' & " & " '0' & ' |. ' & " & _
                                  "ExpCost & ' |. ' &  Tax1_Rate &  ' |. ' &  Tax2_Rate &  ' |. ' &  Tax3_Rate &  ' |. ' &  ExpMarkup " & _
                                  "&  ' |. ' &  '1' AS ID "
                    SQLStr = SQLStr & " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                Else
                    SQLStr = SQLStr & "SELECT ExpID,ExpID + ' |. ' + ExpDescription + ' |. ' + " & " '0' + ' |. ' + " & _
                                  "CAST(ExpCost AS nvarchar) + ' |. ' +  CAST(Tax1_Rate AS nvarchar)  +  ' |. ' +  CAST(Tax2_Rate AS nvarchar) +  ' |. ' +  CAST(Tax3_Rate AS nvarchar) +  ' |. ' +  CAST(ExpMarkup AS nvarchar) + ' |. ' +  '1' AS ID "
                    SQLStr = SQLStr & " FROM Expense WHERE (IsInActive = 0 OR IsInActive IS NULL) "
                End If

                If chkFilters.Checked = True Then
                    sFilteredItems = ControlHoursChecker.gf_GetSettings(CType(Session("cnGlobal"), OleDbConnection), "EXPENSE_FILTERS", "", True, Session("gs_UserID").ToString)
                    If sFilteredItems.Length Then
                        SQLStr = SQLStr & " AND (ExpID IN(" & sFilteredItems & ")) "
                    End If
                End If
            End If
        End If

        If SQLStr <> "" Then
            ' Rows are sorted by the concatenated string, which begins with the item ID.
            ' Activities and expenses therefore interleave by ID in text order; for example "10 |.
            ' ..." sorts before "9 |. ...".
            SQLStr = SQLStr & " ORDER BY ID ASC "
        End If

        SQLStr = SQLStr & ";"

        Session("MIItemsTableAJAX") = ControlHoursChecker.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SQLStr, 0, 10, Session("MaximumRecords"), True)

        SQLStr = "SELECT TransactionID, TransactionInvNum, InvoiceDate, ProjectID, TransactionInvBillAmt "
        ' TransactionManInv is accepted as either -1 or 1, since Jet stores True as -1 and a SQL
        ' Server bit stores 1. Bills flagged 'B' are excluded, and so are late-fee invoices, where
        ' NULL counts as not late-fee.
        SQLStr = SQLStr & "FROM TransactionTable WHERE (TransactionManInv = -1 or TransactionManInv = 1) AND TransactionInvSendBillFlag <> 'B' " & _
                          " AND (IsLateFeeInvoice IS NULL Or IsLateFeeInvoice=0)"
        SQLStr = SQLStr & " ORDER BY TransactionInvNum;"

        Me.ddInvNum.DataSource = Nothing
        Me.ddInvNum.DataSource = ControlHoursChecker.gf_GetDataTable(CType(Session("cnGlobal"), OleDbConnection), SQLStr, 0, 0, 0, True)

        ' Add an empty row
        Dim rowNew As DataRow = CType(Me.ddInvNum.DataSource, DataTable).NewRow
        ' The inserted first row shows empty text and carries a DBNull value, so the list can
        ' start with no invoice chosen.
        rowNew.Item("TransactionInvNum") = ""
        rowNew.Item("TransactionID") = DBNull.Value
        CType(Me.ddInvNum.DataSource, DataTable).Rows.InsertAt(rowNew, 0)

        Me.ddInvNum.DataTextField = "TransactionInvNum"
        Me.ddInvNum.DataValueField = "TransactionID"
        Me.ddInvNum.DataBind()

    End Sub
#End Region

#Region "fp_GetBRSecurity"
    ''' <summary>
    ''' Every right starts as True and is switched off only by a 0 at its position. Missing, blank
    ''' or non-digit positions therefore grant the right. The page is stopped with Response.End when
    ''' MainSecurity_BR is False or when position 0 is 0.
    ''' </summary>
    Private Sub fp_GetBRSecurity(ByVal UID As String)

        If Session("MainSecurity_BR") = False Then
            Me.MaintainScrollPositionOnPostBack = False
            Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
            Response.End()
        End If

        ' Fourteen slots, indices 0 to 13. The string "1" becomes the Byte 1 through implicit
        ' conversion.
        Dim bytSecurity(13) As Byte
        Dim iPos, iPosValue As Int16
        Dim sReturnString As String
        Dim sError As String

        Session("AllowToUse_BR") = True
        Session("AllowUpdate_BR") = True
        Session("AllowToBill_BR") = True
        Session("ViewTD_BR") = True
        Session("AllowBillOtherMgrs_BR") = True
        Session("ViewExpDetails_BR") = True
        Session("UpdateMemo_BR") = True
        Session("AllowPrintProc_BR") = True
        Session("AllowPrint_BR") = True
        Session("ApplyRetainer_BR") = True
        Session("ApplyDiscount_BR") = True
        Session("AllowCreateDraftInv_BR") = True
        Session("giBR_SkipEmployeeControl") = True

        For iPos = 0 To 13
            bytSecurity(iPos) = "1"
        Next

        If Session("gb_SecurityOn") = True Then
            sReturnString = ControlHoursChecker.gf_GetSecuritySettings(4, UID, Session("cnGlobal"), True)
            ' Replace does not rescan its own output, so repeated passes are needed to fill runs
            ' of blank fields with 1. For example, "|0|||1|" becomes "|0|1||1|" after the first
            ' pass and "|0|1|1|1|" after the second.
            sReturnString = sReturnString.Replace("||", "|1|").Replace("||", "|1|").Replace("||", "|1|")

            ' Removes the first and the last character, on the assumption that the string both
            ' starts and ends with "|". For example, "|0|1|1|1|" (9 characters) becomes "0|1|1|1".
            If Left(sReturnString, 1) = "|" Then
                sReturnString = Mid(sReturnString, 2, sReturnString.Length - 2)
            End If

            iPosValue = 0
            ' Reads every second character, so each flag must be exactly one character. For
            ' example, "0|1|1|1" fills slots 0 to 3 with 0, 1, 1 and 1.
            For iPos = 0 To (Len(Trim(sReturnString)) - 1) Step 2
                ' The first Try resets the slot to 1, and the second overwrites it with the flag.
                ' A character that cannot convert to Byte leaves the 1 in place. Flags beyond slot
                ' 13 fail both assignments and are dropped.
                Try
                    bytSecurity(iPosValue) = "1"
                Catch
                End Try
                Try
                    bytSecurity(iPosValue) = sReturnString.Substring(iPos, 1)
                Catch
                End Try
                iPosValue = iPosValue + 1
            Next

            ' Slot 0 is access to the whole page. Response.End stops the request here, so no
            ' further rights are evaluated.
            If bytSecurity(0) = 0 Then Session("AllowToUse_BR") = False
            If Session("AllowToUse_BR") = False Then
                Me.MaintainScrollPositionOnPostBack = False
                Response.Write(ControlHoursChecker.gs_SecurityPermissionMessage)
                Response.End()
            End If
            ' Slots 1 to 10 map one to one onto the rights below. Slot 11 is not read.
            If bytSecurity(1) = 0 Then Session("AllowUpdate_BR") = False
            If bytSecurity(2) = 0 Then Session("AllowToBill_BR") = False
            If bytSecurity(3) = 0 Then Session("ViewTD_BR") = False
            If bytSecurity(4) = 0 Then Session("AllowBillOtherMgrs_BR") = False
            If bytSecurity(5) = 0 Then Session("ViewExpDetails_BR") = False
            If bytSecurity(6) = 0 Then Session("UpdateMemo_BR") = False
            If bytSecurity(7) = 0 Then Session("AllowPrintProc_BR") = False
            If bytSecurity(8) = 0 Then Session("AllowPrint_BR") = False
            If bytSecurity(9) = 0 Then Session("ApplyRetainer_BR") = False
            If bytSecurity(10) = 0 Then Session("ApplyDiscount_BR") = False
            ' Below 5 paid users, employee control is always skipped, whatever slot 12 holds.
            ' Otherwise a 0 in slot 12 makes fp_PopulateComboitems limit items to the user's
            ' EmployeeControl rows. When security is off, the flag keeps its default of True.
            If TimeLockRegLic.gvi_NumOfPaidUsers < 5 Then
                Session("giBR_SkipEmployeeControl") = True
            Else
                Session("giBR_SkipEmployeeControl") = (bytSecurity(12) <> 0)
            End If
        End If
    End Sub
#End Region

#Region "fp_ImplementSecurity"
    ''' <summary>
    ''' Does nothing when security is off. The ReadOnly values for mskRetainer and mskDisc are
    ''' reassigned further down, so each is editable only with AllowUpdate_BR plus its own
    ''' ApplyRetainer_BR or ApplyDiscount_BR right.
    ''' </summary>
    Private Sub fp_ImplementSecurity()
        If Session("gb_SecurityOn") = False Then Exit Sub
        If Session("AllowUpdate_BR") = False Then
            Me.txtInv.ReadOnly = True
            Me.mskRetainer.ReadOnly = True
            Me.mskDisc.ReadOnly = True
            Me.grdManualInv.Enabled = False
            Me.cmdProjJournal.Enabled = False
            Me.lnkProjJournal.Enabled = False
        End If
        Me.txtMemo.ReadOnly = Not Session("UpdateMemo_BR")

        Me.cmdProcess.Enabled = Session("AllowToBill_BR")
        ' Each link mirrors its command button, so both ways into an action carry the same right.
        Me.lnkProcess.Enabled = Me.cmdProcess.Enabled
        Me.cmdNew.Enabled = Session("AllowToBill_BR")
        Me.lnkNew.Enabled = Session("AllowToBill_BR")
        Me.cmdTD.Enabled = Session("ViewTD_BR")
        Me.lnkTD.Enabled = Session("ViewTD_BR")
        Me.cmdExpDetails.Enabled = Session("ViewExpDetails_BR")
        Me.lnkExpDetails.Enabled = Session("ViewExpDetails_BR")
        ' Print is possible only when processing is allowed and both print rights are set. A
        ' disabled cmdProcess turns printing off regardless of the print rights.
        If Me.cmdProcess.Enabled = False Then
            Me.cmdPrint.Enabled = Me.cmdProcess.Enabled
            Me.lnkPrint.Enabled = Me.cmdProcess.Enabled
        Else
            Me.cmdPrint.Enabled = Session("AllowPrint_BR") And Session("AllowPrintProc_BR")
            Me.lnkPrint.Enabled = Me.cmdPrint.Enabled
        End If
        Me.mskRetainer.ReadOnly = Not (Session("AllowUpdate_BR") And Session("ApplyRetainer_BR"))
        Me.mskDisc.ReadOnly = Not (Session("AllowUpdate_BR") And Session("ApplyDiscount_BR"))
        If Session("AllowBillOtherMgrs_BR") = False Then

        End If

    End Sub
#End Region

#Region "fp_PopulateComboEstimate"
    ''' <summary>
    ''' Binds ddEstimate to active estimates. The database is queried only while
    ''' Session("MInvdtEstimate") is empty; later calls rebind the stored table. Estimates added
    ''' afterwards therefore do not appear until that session entry is cleared.
    ''' </summary>
    Private Sub fp_PopulateComboEstimate()
        Dim dr As OleDbDataReader = Nothing
        Dim cmdData As OleDbCommand = New OleDbCommand
        If Session("MInvdtEstimate") Is Nothing Then
            Try
                Dim lsSql As String

                ' Only estimates are listed. A NULL status counts the same as 'Active'.
                lsSql = "SELECT BudgetID,BudgetGroupDesc FROM Budget WHERE (status IS NULL OR status = 'Active') AND isEstimate = -1 ORDER BY BudgetID;"
                With cmdData
                    .Connection = Session("cnGlobal")
                    .CommandType = CommandType.Text
                    .CommandText = lsSql
                End With
                dr = cmdData.ExecuteReader
                ' Clearing before Load keeps a reload from appending to rows left in dtEstimate by
                ' an earlier load.
                dtEstimate.Clear()
                dtEstimate.Load(dr)
                ' A blank BudgetID row goes first. The stored table already includes it, so the
                ' cached branch adds none.
                Dim rowNew As DataRow = dtEstimate.NewRow
                rowNew.Item("BudgetID") = ""
                dtEstimate.Rows.InsertAt(rowNew, 0)
                With ddEstimate
                    .DataSource = dtEstimate
                    .DataTextField = "BudgetID"
                    .DataValueField = "BudgetID"
                    .DataBind()
                End With
                Dim bContinue As Boolean = True
                ' The table is stored only after binding succeeds. Any exception earlier is
                ' swallowed and leaves the session entry empty, so the next call queries again.
                Session("MInvdtEstimate") = dtEstimate
            Catch ex As Exception

            End Try
        Else
            With ddEstimate
                .DataSource = CType(Session("MInvdtEstimate"), DataTable)
                .DataTextField = "BudgetID"
                .DataValueField = "BudgetID"
                .DataBind()
            End With
        End If
    End Sub
#End Region

End Class
End Namespace
