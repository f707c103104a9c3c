
Namespace RenneLin.BQExpenseLog

    ''' <summary>
    ''' One expense-log entry, the ExpenseLog counterpart of DORVEDOR_TimeEntry.TimeEntry. The caller
    ''' sets ExpenseTable, EmployeeTable and ProjectTable (the Select * rows of the expense item,
    ''' the employee and the project), which also set ExpenseID, EmployeeID and ProjectID. Flags are
    ''' -1/0. The charge amount is units times cost plus the markup percent.
    ''' </summary>
    Public Class ExpenseEntry
        Inherits BQConnection

        ''' <summary>
        ''' Shared column list for both the INSERT and the UPDATE. RecordValues must return its 27
        ''' values in exactly this order, because the "?" placeholders are bound by position, not by
        ''' name.
        ''' </summary>
        Private Const RecordColumns As String = "EmployeeID, ProjectID, ExpID, ELDescription, ELDate, ELUnits, ELCost, ELMarkup, ELChgAmt, " & _
            "ELBillable, ELPosted, ELMemo, ELMemoFlag, ELTax1, ELTax2, ELTax3, Reimbursable, ELPaid, ELXtra, Other1, Other2, Other3, " & _
            "ShowMemoOnInvoice, ShowMemoOnJournal, ApprovedBy, ApprovalStatus, LastUpdated"

        Private _Connection As OleDbConnection
        Private _ExpenseTable As DataTable
        Private _EmployeeTable As DataTable
        Private _ProjectTable As DataTable
        ''' <summary>
        ''' Kept as Object so that Nothing can mean "never set or loaded", which is different from
        ''' an explicit markup of 0. InsertExpenseLog fills in the expense item's markup only while
        ''' this is still Nothing.
        ''' </summary>
        Private _Markup As Object = Nothing
        ''' <summary>
        ''' Units × cost of the entry as GetExpenseEntryDetails loaded it, or 0 for an ELXtra entry
        ''' or an entry that was never loaded. IsBlocked subtracts it, so an update counts only the
        ''' change in amount against the contract.
        ''' </summary>
        Private _OriginalAmount As Double = 0

        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As DataBaseType)
            MyBase.New(DatabaseType)
            _Connection = Connection
        End Sub

        Public Property ExpenseTable() As DataTable
            Get
                Return _ExpenseTable
            End Get
            Set(ByVal value As DataTable)
                _ExpenseTable = value
                ' Only the first row is read. A Nothing or empty table leaves ExpenseID as it was,
                ' and & "" turns a DBNull cell into "".
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then ExpenseID = value.Rows(0)("ExpID") & ""
            End Set
        End Property

        Public Property EmployeeTable() As DataTable
            Get
                Return _EmployeeTable
            End Get
            Set(ByVal value As DataTable)
                _EmployeeTable = value
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then EmployeeID = value.Rows(0)("EmployeeID") & ""
            End Set
        End Property

        Public Property ProjectTable() As DataTable
            Get
                Return _ProjectTable
            End Get
            Set(ByVal value As DataTable)
                _ProjectTable = value
                ' InsertExpenseLog and IsBlocked read Rows(0) of this table without checking it,
                ' so it must hold a row before either one runs.
                If value IsNot Nothing AndAlso value.Rows.Count > 0 Then ProjectID = value.Rows(0)("ProjectID") & ""
            End Set
        End Property

        ''' <summary>
        ''' Defaults to the expense item's ExpMarkup until it is set or loaded.
        ''' </summary>
        Public Property Markup() As Double
            Get
                Return lf_Number(_Markup)
            End Get
            Set(ByVal value As Double)
                _Markup = value
            End Set
        End Property

        Public Property ExpenseID As String = ""
        Public Property EmployeeID As String = ""
        Public Property ProjectID As String = ""
        Public Property ReturnMessage As String = ""
        Public Property InsertedGUIDArray As String = ""
        Public Property ELID As String = ""
        Public Property Description As String = ""
        Public Property Memo As String = ""
        Public Property Other1 As String = ""
        Public Property Other2 As String = ""
        Public Property Other3 As String = ""
        Public Property ApprovedBy As String = ""
        ''' <summary>
        ''' Defaults follow the -1/0 flag convention: a new entry is billable, has one unit, is
        ''' dated today and shows its memo on the invoice.
        ''' </summary>
        Public Property Billable As Integer = -1
        Public Property ELXtra As Integer
        Public Property ApprovalStatus As Integer
        Public Property ELPosted As Integer
        Public Property Reimbursable As Integer
        Public Property ELPaid As Integer
        Public Property IsSub As Integer
        Public Property Tax1 As Double
        Public Property Tax2 As Double
        Public Property Tax3 As Double
        Public Property Units As Double = 1
        Public Property ELCost As Double
        Public Property ELDate As Date = Today
        Public Property DatePaid As Date
        Public Property ShowMemoOnJournal As Boolean
        Public Property ShowMemoOnInvoice As Boolean = True
        Public Property EvaluateTEBillableOnly As Boolean
        Public Property _ELNewEntry As Boolean
        Public Property _EL_FromMobile As Boolean

        ''' <summary>
        ''' Inserts the entry. MoreOptions, when given, is the grid's "Reimbursable|Paid|Xtra|
        ''' ApprovalStatus|Billable|..." value; otherwise Reimbursable comes from the expense item.
        ''' Blank description, markup and zero taxes come from the expense item, a NoTax project
        ''' clears the taxes and an AutoApproveEL project approves the entry. Returns False with the
        ''' reason in ReturnMessage when the project rules block it.
        ''' </summary>
        Public Function InsertExpenseLog(ByVal MoreOptions As String) As Boolean
            ' Cleared first, so that a refused insert leaves no ELID from an earlier call.
            InsertedGUIDArray = ""
            Dim project As DataRow = _ProjectTable.Rows(0)
            Dim expense As DataRow = _ExpenseTable.Rows(0)
            If Flag(project("PreventTEEL")) <> 0 Then
                ReturnMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. Expense entry will not be saved."
                Return False
            End If

            If MoreOptions <> "" Then
                ' Appending "||||" makes sure options(4) exists for short strings. For example,
                ' "-1|0" splits into "-1","0","","","","", and OptionValue turns each blank into
                ' 0, so Billable becomes 0 rather than its default -1.
                Dim options() As String = (MoreOptions & "||||").Split("|"c)
                Reimbursable = OptionValue(options(0))
                ELPaid = OptionValue(options(1))
                ELXtra = OptionValue(options(2))
                ApprovalStatus = OptionValue(options(3))
                Billable = OptionValue(options(4))
            Else
                Reimbursable = Flag(expense("Reimbursable"))
            End If
            ' Auto-approval only raises a status of 0. A status of 2 is the one that marks the
            ' entry posted on the next line.
            If ApprovalStatus = 0 AndAlso Flag(project("AutoApproveEL")) <> 0 Then ApprovalStatus = 2
            ELPosted = IIf(ApprovalStatus = 2, -1, 0)
            ' ApprovedBy is kept, in upper case, only for a posted entry. Otherwise it is cleared
            ' and stored as NULL.
            ApprovedBy = IIf(ELPosted <> 0, UCase(ApprovedBy), "")
            If Description = "" Then Description = expense("ExpDescription") & ""
            ' Checked against Nothing rather than 0, so a caller's explicit Markup = 0 is kept.
            If _Markup Is Nothing Then _Markup = lf_Number(expense("ExpMarkup"))
            ' A tax rate of 0 is treated as "not given" and replaced by the item's rate. After
            ' that, a NoTax project clears all three taxes whatever they were.
            If Tax1 = 0 Then Tax1 = lf_Number(expense("Tax1_Rate"))
            If Tax2 = 0 Then Tax2 = lf_Number(expense("Tax2_Rate"))
            If Tax3 = 0 Then Tax3 = lf_Number(expense("Tax3_Rate"))
            If Flag(project("NoTax")) <> 0 Then Tax1 = 0 : Tax2 = 0 : Tax3 = 0
            ' Runs after every default is applied, so the checks see the final Units, ELCost and
            ' Billable. When it refuses, IsBlocked has already set ReturnMessage.
            If IsBlocked() Then Return False

            Dim newELID As Guid = Guid.NewGuid
            Dim values As New List(Of Object)(RecordValues())
            ' These four values follow RecordValues in the order ELID, ELBilled, isSub, CreatedOn.
            ' "N" is the same ELBilled status that fp_ChangeLtoN restores. isSub falls back to the
            ' employee row's IsSub flag, and to 0 when there is no employee table.
            values.AddRange(New Object() {newELID, "N", IIf(IsSub <> 0, IsSub, Flag(FirstValue(_EmployeeTable, "IsSub"))), System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())})
            ' One "?" for each value, which is 31 in all.
            lf_Command(_Connection, "INSERT INTO ExpenseLog (" & RecordColumns & ", ELID, ELBilled, isSub, CreatedOn) VALUES (" & _
                       String.Join(",", Enumerable.Repeat("?", values.Count).ToArray()) & ")", values.ToArray()).ExecuteNonQuery()
            ' Set only after ExecuteNonQuery returns. If the command throws, ELID and
            ' InsertedGUIDArray keep their earlier values.
            ELID = newELID.ToString
            InsertedGUIDArray = ELID
            ReturnMessage = "Data saved successfully."
            Return True
        End Function

        ''' <summary>
        ''' Writes the fields back to the entry ELID, after GetExpenseEntryDetails loaded it.
        ''' </summary>
        Public Function UpdateExpenseEntry() As Boolean
            ' IsBlocked reads ProjectTable, which GetExpenseEntryDetails never sets, so the caller
            ' must set it before updating.
            If IsBlocked() Then Return False
            Dim values As New List(Of Object)(RecordValues())
            ' Appended last to bind the WHERE ELID=? placeholder. New Guid throws FormatException
            ' when ELID is not a GUID string.
            values.Add(New Guid(ELID))
            ' Replace turns "EmployeeID, ProjectID, …, LastUpdated" into "EmployeeID=?,
            ' ProjectID=?, …, LastUpdated", and the closing "=?" completes the last column.
            lf_Command(_Connection, "UPDATE ExpenseLog SET " & RecordColumns.Replace(",", "=?,") & "=? WHERE ELID=?", values.ToArray()).ExecuteNonQuery()
            ReturnMessage = "Data updated successfully."
            Return True
        End Function

        ''' <summary>
        ''' Loads the entry pELID (ELID when "") into the fields. Returns False with ReturnMessage
        ''' set when there is no such entry.
        ''' </summary>
        Public Function GetExpenseEntryDetails(ByVal pELID As String) As Boolean
            Dim id As Guid
            Dim dt As New DataTable
            ' An unparsable id runs no query, so dt stays empty and the method reports that the
            ' entry does not exist.
            If Guid.TryParse(IIf(pELID = "", ELID, pELID), id) Then
                Dim adapter As New OleDbDataAdapter(lf_Command(_Connection, "SELECT * FROM ExpenseLog WHERE ELID=?", id))
                adapter.Fill(dt)
            End If
            If dt.Rows.Count = 0 Then
                ReturnMessage = "This Expense Entry does not exist."
                Return False
            End If
            Dim row As DataRow = dt.Rows(0)
            EmployeeID = row("EmployeeID") & ""
            ProjectID = row("ProjectID") & ""
            ExpenseID = row("ExpID") & ""
            Description = row("ELDescription") & ""
            ELDate = row("ELDate")
            Units = lf_Number(row("ELUnits"))
            ELCost = lf_Number(row("ELCost"))
            ' Assigning here makes _Markup non-Nothing, so a later insert from this object keeps
            ' the loaded markup instead of the item default.
            _Markup = lf_Number(row("ELMarkup"))
            Billable = Flag(row("ELBillable"))
            ELPosted = Flag(row("ELPosted"))
            Memo = row("ELMemo") & ""
            Tax1 = lf_Number(row("ELTax1"))
            Tax2 = lf_Number(row("ELTax2"))
            Tax3 = lf_Number(row("ELTax3"))
            Reimbursable = Flag(row("Reimbursable"))
            ELPaid = Flag(row("ELPaid"))
            ELXtra = Flag(row("ELXtra"))
            IsSub = Flag(row("isSub"))
            Other1 = row("Other1") & ""
            Other2 = row("Other2") & ""
            Other3 = row("Other3") & ""
            ' DBNull counts as shown, which matches the property's default of True.
            ' ShowMemoOnJournal treats DBNull as False through Flag.
            ShowMemoOnInvoice = IsDBNull(row("ShowMemoOnInvoice")) OrElse Flag(row("ShowMemoOnInvoice")) <> 0
            ShowMemoOnJournal = Flag(row("ShowMemoOnJournal")) <> 0
            ApprovedBy = row("ApprovedBy") & ""
            ' Read as a number rather than through Flag, because values such as 2 carry meaning.
            ApprovalStatus = CInt(lf_Number(row("ApprovalStatus")))
            ' For example, 3 units at a cost of 12.5 give 37.5. An ELXtra entry records 0,
            ' matching the ELXtra = 0 test in IsBlocked.
            _OriginalAmount = IIf(ELXtra = 0, Units * ELCost, 0)
            Return True
        End Function

        Public Sub DeleteExpenseEntry(ByVal pELID As String)
            If pELID = "" Then pELID = ELID
            ' The entry is loaded first, which overwrites this object's fields. That way the event
            ' log below records the deleted entry's ProjectID. When the entry is missing, the
            ' method exits with the "does not exist" message.
            If Not GetExpenseEntryDetails(pELID) Then Exit Sub
            ' GetExpenseEntryDetails has already parsed pELID successfully, so this conversion
            ' receives a GUID string.
            lf_Command(_Connection, "DELETE FROM ExpenseLog WHERE ELID=?", New Guid(pELID)).ExecuteNonQuery()
            ' Reads the user id from the current HTTP session, so this only works inside a web
            ' request.
            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Expense Log", "Delete", ProjectID)
            ReturnMessage = "Data deleted successfully."
        End Sub

        ''' <summary>
        ''' The project rules that refuse the entry: the units allocated to the employee for this
        ''' expense (EmployeeProjectData) when the project stops at them (StopatCtrlExp), and the
        ''' contract amount when the project stops at it (StopatLimit), as TimeEntry checks hours.
        ''' </summary>
        Private Function IsBlocked() As Boolean
            Dim project As DataRow = _ProjectTable.Rows(0)
            Dim logged As Double, control As Double, present As Boolean
            ' logged, control and present are filled by reference.
            gp_CheckControlHoursUnits(HttpContext.Current.Session, ProjectID, EmployeeID, ExpenseID, -1, logged, control, present, ELID, ELDate.ToString)
            ' For example, control 10, logged 8 and Units 3 give 10 − 11 = −1, so the entry is
            ' refused with "exceeded the assigned 10 units by 1 units".
            If present AndAlso control - (logged + Units) < 0 AndAlso Flag(project("StopatCtrlExp")) <> 0 Then
                ReturnMessage = "By recording this expense you have exceeded the assigned " & control & " units by " & (logged + Units - control) & " units. Please contact your supervisor."
                Return True
            End If
            If lf_Number(project("ProjectConAmt")) <> 0 AndAlso Flag(project("StopatLimit")) <> 0 Then
                Dim spent As Double, full As Double
                gp_ContractAmountSpent(ProjectID, EvaluateTEBillableOnly, Flag(project("ExpPartofContract")) <> 0, spent, full)
                ' The entry's new amount counts only if it is not ELXtra, and, when
                ' EvaluateTEBillableOnly is set, only if it is billable. For example, updating an
                ' entry loaded as 2 × 10 = 20 to 3 × 10 = 30 with 980 spent gives 980 + 30 − 20 =
                ' 990.
                If ELXtra = 0 AndAlso (Not EvaluateTEBillableOnly OrElse Billable <> 0) Then spent = spent + Units * ELCost - _OriginalAmount
                ' Only an amount strictly over the contract blocks the entry. Reaching the
                ' contract amount exactly is allowed.
                If lf_Number(project("ProjectConAmt")) < spent Then
                    ReturnMessage = "Settings for this project prevent entries when over-budget."
                    Return True
                End If
            End If
            Return False
        End Function

        ' Values in the order of RecordColumns.
        Private Function RecordValues() As Object()
            Dim amount As Double = Units * ELCost
            ' The charge is the amount plus Markup percent. For example, 2 units at 50 with 10%
            ' markup give 100 + 100 × 10 / 100 = 110. ELMemoFlag is -1 whenever Memo is not blank,
            ' and LastUpdated is stored in UTC.
            Return New Object() {EmployeeID, ProjectID, ExpenseID, TextOrNull(Description), ELDate, Units, ELCost, Markup, amount + amount * Markup / 100, _
                                 Billable, ELPosted, TextOrNull(Memo), IIf(Memo <> "", -1, 0), Tax1, Tax2, Tax3, Reimbursable, ELPaid, ELXtra, _
                                 TextOrNull(Other1), TextOrNull(Other2), TextOrNull(Other3), IIf(ShowMemoOnInvoice, -1, 0), IIf(ShowMemoOnJournal, -1, 0), _
                                 TextOrNull(ApprovedBy), ApprovalStatus, System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())}
        End Function


        Private Shared Function OptionValue(ByVal value As String) As Integer
            ' A blank value or the grid's "undefined" gives 0. Any other text goes through CInt,
            ' which throws InvalidCastException when the text is not numeric.
            If value = "" Or value = "undefined" Then Return 0
            Return CInt(value)
        End Function

        Private Shared Function FirstValue(ByVal table As DataTable, ByVal column As String) As Object
            ' Returns Nothing for a missing or empty table, which Flag then turns into 0.
            If table Is Nothing OrElse table.Rows.Count = 0 Then Return Nothing
            Return table.Rows(0)(column)
        End Function

        Private Shared Function TextOrNull(ByVal value As String) As Object
            ' & "" turns Nothing into "", so both Nothing and "" are stored as a database NULL.
            If value & "" = "" Then Return DBNull.Value
            Return value
        End Function

        Private Shared Function Flag(ByVal value As Object) As Integer
            ' Nothing, DBNull and "" all give 0. Any other value is converted with CBool and
            ' normalised to -1 or 0, so a stored 1 reads back as -1.
            If value Is Nothing OrElse IsDBNull(value) OrElse value & "" = "" Then Return 0
            Return IIf(CBool(value), -1, 0)
        End Function


    End Class

End Namespace
