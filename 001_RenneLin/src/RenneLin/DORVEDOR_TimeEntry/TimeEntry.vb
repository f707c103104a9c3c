' Keeps one time entry in private fields and stores it as a TimeEntry row through OleDb adapters.
' Callers either set the fields through properties or load them from the database with
' GetTimeEntryDetails. InsertTimeEntry checks the project's rules (prevent flag, zero or negative
' hours, contract amount, control hours), fills defaults from the activity and project rows and
' fetches rates. It then saves one or more rows through SaveRecord, splitting the hours either by
' the contract budget (UpdateProjectTable) or by the overtime and comp-time result of
' CalculateCompTimeOverTime. UpdateTimeEntry edits the stored row, and DeleteTimeEntry reverses
' the project totals before deleting it. ProjectTable, ActivityTable and EmployeeTable must be set
' with at least one row first, because Rows(0) is read throughout, and HttpContext.Current.Session
' must be available.
Imports System.Data.OleDb
Imports ControlHoursChecker
Imports RenneLin.DORVEDOR_TimeEntry
Imports RenneLin.DORVEDOR_EmployeeProjectData
Imports RenneLin.BQENUMS
Imports System.Globalization
Imports System.IO
Imports System.Web

Namespace RenneLin.DORVEDOR_TimeEntry

    ''' <summary>
    ''' One instance holds one entry at a time; the _dt_TE and _da_TE pair is rebuilt by several
    ''' methods, so calls on the same instance change each other's state and should not overlap.
    ''' </summary>
    Public Class TimeEntry

        '1. declare all private variables here
        Private _TEID As String = String.Empty
        ''' <summary>
        ''' The EmployeeTable, ProjectTable and ActivityTable setters overwrite these IDs from
        ''' Rows(0), and GetTimeEntryDetails overwrites them from the stored row.
        ''' </summary>
        Private _EmployeeID As String = String.Empty
        Private _ProjectID As String = String.Empty
        Private _ActivityID As String = String.Empty
        Private _TEDescription As String = String.Empty
        ''' <summary>
        ''' Nothing for a Date is Date.MinValue; the value goes into TEDate unchanged, so callers
        ''' must set a real date before saving.
        ''' </summary>
        Private _TEDate As Date = Nothing
        ''' <summary>
        ''' -1 is the VB integer value of True and means billable; insert and update force it to 0
        ''' when ProjectConType is Marketing or Overhead.
        ''' </summary>
        Private _TEBill As Integer = -1
        ''' <summary>
        ''' Nothing for a Double is 0, and InsertTimeEntry treats a 0 rate as "not set" and takes
        ''' the rate from RatesForTimeEntry instead.
        ''' </summary>
        Private _TEBillRate As Double = Nothing
        Private _TEBillStatus As String = String.Empty
        Private _TEMemo As String = String.Empty
        Private _TransactionID As String = String.Empty
        Private _TECostRate As Double = 0.0
        Private _TEXtraWork As Integer = 0
        ''' <summary>
        ''' Set only by UpdateProjectTable to the hours that do not fit the remaining contract
        ''' budget; a positive value makes InsertTimeEntry save a second, non-billable row.
        ''' </summary>
        Private _ExtraHours As Double = 0.0
        Private _TransNumOld As Integer = 0
        Private _ProjectName As String
        ''' <summary>
        ''' Stored as an integer but exposed as the Boolean IsOverTime, so assigning True stores -1;
        ''' rates are recalculated whenever this differs from the stored TEOT.
        ''' </summary>
        Private _TEOT As Integer = 0
        ''' <summary>
        ''' -1 when _TEMemo has text and 0 when it is empty; the Memo setter and both save paths
        ''' keep it in step with the memo.
        ''' </summary>
        Private _TEMemoExists As Integer = 0
        Private _TEFlag1 As Integer = 0
        Private _TEFlag2 As Integer = 0
        Private _TEFlag3 As Integer = 0
        Private _TEPosted As Integer = 0
        Private _TETax1 As Double = 0.0
        Private _TETax2 As Double = 0.0
        Private _TETax3 As Double = 0.0
        ''' <summary>
        ''' Starts at -1; InsertTimeEntry sets it to 0 when the project has NoTax on or when all
        ''' three tax rates end up 0.
        ''' </summary>
        Private _TETaxFlag As Integer = -1
        ''' <summary>
        ''' 99 is a marker for "not set": SaveRecord and UpdateTimeEntry skip the column while it
        ''' holds 99, and any Boolean assignment replaces it with -1 or 0.
        ''' </summary>
        Private _ShowMemoOnInvoice As Integer = 99
        Private _ShowMemoOnJournal As Integer = 99
        Private _VendorBillID As String = String.Empty
        ''' <summary>
        ''' Kept apart from _TEHours because the budget and overtime splits change the two
        ''' separately; both are passed through RedoHours on save, aHours only when
        ''' _EvaluateApplyToBHoursOnly is off.
        ''' </summary>
        Private _aHours As Double = 0.0
        Private _TEHours As Double = 0.0
        Private _isSub As Integer = 0
        ''' <summary>
        ''' Slot numbers produced by GetTimeSlotValue from the clock times in _sstartTime and
        ''' _sstopTime; these integers are what the StartTime and StopTime columns hold.
        ''' </summary>
        Private _StartTime As Integer = 0
        Private _StopTime As Integer = 0
        Private _TECompTime As Integer = 0
        Private _LastUpdated As Date = Nothing
        Private _ApprovedBy As String = String.Empty
        Private _QBLinkID As String = String.Empty
        Private _ApprovalStatus As Integer = 0
        ''' <summary>
        ''' Written as-is into the WUD column of every new row; nothing here changes it.
        ''' </summary>
        Private _WUD As Double = 1.0
        Private _SBALinkID As String = String.Empty
        Private _PTLinkID As String = String.Empty
        Private _MYOBLinkID As Integer
        ''' <summary>
        ''' The same connection is handed to every helper object built in the constructor, so they
        ''' all work against one database.
        ''' </summary>
        Private _Connection As OleDbConnection = Nothing
        ''' <summary>
        ''' Selects the SQL literal syntax: MSAccess uses {guid {...}} and #date#, while SQL uses
        ''' quoted '{...}' and quoted dates.
        ''' </summary>
        Private _databaseType As DORVEDOR_DataBaseType = DORVEDOR_DataBaseType.MSAccess
        ''' <summary>
        ''' Receives the "TimeEntryDetails" table filled by GetTimeEntryDetails, which clears it
        ''' again after copying the row into fields.
        ''' </summary>
        Private _ds_TE As DataSet = Nothing
        ''' <summary>
        ''' Gets TimeEntry columns from the schema query in the constructor; SaveRecord adds new
        ''' rows to it and UpdateTimeEntry clears it and reloads one row.
        ''' </summary>
        Private _dt_TE As DataTable = Nothing
        ''' <summary>
        ''' Replaced by GetTEDataTableSchema and by GetTimeEntryDetails, so whichever ran last
        ''' decides which query the next Update is built from.
        ''' </summary>
        Private _da_TE As OleDbDataAdapter = Nothing
        ''' <summary>
        ''' Generates the INSERT, UPDATE and DELETE commands for _da_TE so that _da_TE.Update can
        ''' write changes in _dt_TE back to TimeEntry.
        ''' </summary>
        Private _cb_TE As OleDbCommandBuilder = Nothing
        ''' <summary>
        ''' Each of these three tables must hold at least one row; project rules, activity defaults,
        ''' tax rates and rate lookups all read Rows(0).
        ''' </summary>
        Private _ProjectTable As DataTable = Nothing
        Private _ActivityTable As DataTable = Nothing
        Private _EmployeeTable As DataTable = Nothing
        Private _ErrorMessage As String = String.Empty
        Private _ReturnMessage As String = String.Empty
        ''' <summary>
        ''' Passed unchanged to RatesForTimeEntry and CalculateCompTimeOverTime each time they are
        ''' used.
        ''' </summary>
        Private _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL As Boolean = False
        Private _GeneralTEFunction As DORVEDOR_TimeEntry.GeneralTimeEntry = Nothing
        ''' <summary>
        ''' Both clock times default to the moment the object was created and are converted to slot
        ''' numbers only inside InsertTimeEntry and UpdateTimeEntry.
        ''' </summary>
        Private _sstartTime As DateTime = Now
        Private _sstopTime As DateTime = Now
        ''' <summary>
        ''' Increment in hours used by RedoHours and GetTimeSlotValue; with 0.25 the hours are
        ''' handled in quarter-hour steps.
        ''' </summary>
        Private _minTimeIncr As Double = 0.25
        ''' <summary>
        ''' When False, SaveRecord refuses any row whose _TEOT is nonzero and returns False without
        ''' setting a message.
        ''' </summary>
        Private _allowOTEntry As Boolean = True
        Private _calCompTimeOtime As CalculateCompTimeOverTime = Nothing
        Private _objCorrectrates As DORVEDOR_TimeEntry.RatesForTimeEntry = Nothing
        Private _objEmpProjData As DORVEDOR_EmployeeProjectData.EmployeeProjectData = Nothing

        Private _TEOther1 As String = String.Empty

        ''' <summary>
        ''' Passed as text to GetTimeSlotValue together with the minimum increment when clock times
        ''' are turned into slot numbers.
        ''' </summary>
        Private _SSTimeIncr As String = "15"

        ''' <summary>
        ''' Set to True by UpdateProjectTable when it refuses an entry because the project is over
        ''' budget and StopatLimit is on.
        ''' </summary>
        Private _IsContractAmountExceeding As Boolean = False

        ''' <summary>
        ''' Comma-separated list of the TEIDs created by the last InsertTimeEntry call, for example
        ''' "guidA,guidB" after a split; reset to empty when that call starts.
        ''' </summary>
        Private _InsertedGUIDArray As String = String.Empty
        Private _Other1 As String = String.Empty
        Private _Other2 As String = String.Empty
        Private _Other3 As String = String.Empty
        Private _CreatedOn As DateTime = Nothing

        ''' <summary>
        ''' Both flags take text through their properties and are converted with CBool; the first
        ''' limits contract sums to billable entries, the second stops aHours from being rounded.
        ''' </summary>
        Private _EvaluateTEBillableOnly As Boolean = False
        Private _EvaluateApplyToBHoursOnly As Boolean = False

#Region "Consructor"

        ''' <summary>
        ''' Each helper gets the same connection and database type, so a caller that later swaps a
        ''' helper through a property must build it for the same database.
        ''' </summary>
        Public Sub New(ByVal Connection As OleDbConnection, ByVal DatabaseType As DORVEDOR_DataBaseType)
            _Connection = Connection
            _databaseType = DatabaseType
            _ds_TE = New DataSet
            _dt_TE = New DataTable
            _GeneralTEFunction = New GeneralTimeEntry(Connection)
            _calCompTimeOtime = New CalculateCompTimeOverTime(Connection, DatabaseType)
            _objCorrectrates = New DORVEDOR_TimeEntry.RatesForTimeEntry(Connection)
            _objEmpProjData = New EmployeeProjectData(Connection, DatabaseType)
            ' WHERE 1=2 matches no row, so the fill brings only the TimeEntry column layout into
            ' _dt_TE and the command builder learns the table.
            GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE 1=2")
        End Sub

#End Region

#Region "Propertes"

        ''' <summary>
        ''' The value takes effect on the next save; it is not applied to hours already stored in
        ''' the fields.
        ''' </summary>
        Public WriteOnly Property MinimumTimeIncrement() As Double
            Set(ByVal value As Double)
                _minTimeIncr = value
            End Set
        End Property

        ''' <summary>
        ''' Only SaveRecord reads this flag.
        ''' </summary>
        Public WriteOnly Property AllowOverTime() As Boolean
            Set(ByVal value As Boolean)
                _allowOTEntry = value
            End Set
        End Property

        ''' <summary>
        ''' Changing this changes how StartTime and StopTime are mapped to slot numbers on the next
        ''' insert or update.
        ''' </summary>
        Public Property SSTimeIncr() As String
            Get
                Return _SSTimeIncr
            End Get
            Set(ByVal value As String)
                _SSTimeIncr = value
            End Set
        End Property

        ''' <summary>
        ''' This is a clock time; insert and update format it as "h:mm:ss tt", for example "8:30:00
        ''' AM", before turning it into the stored slot number.
        ''' </summary>
        Public Property StartTime() As DateTime
            Get
                Return _sstartTime
            End Get
            Set(ByVal value As DateTime)
                _sstartTime = value
            End Set
        End Property

        Public Property StopTime() As DateTime
            Get
                Return _sstopTime
            End Get
            Set(ByVal value As DateTime)
                _sstopTime = value
            End Set
        End Property

        ''' <summary>
        ''' Returns the table last assigned, which may be Nothing until a caller sets it.
        ''' </summary>
        Public Property ProjectTable() As DataTable
            Get
                Return _ProjectTable
            End Get
            Set(ByVal value As DataTable)
                _ProjectTable = value
                ' Setting the table overwrites any ProjectID set earlier, and an empty table
                ' throws here because Rows(0) does not exist.
                _ProjectID = _ProjectTable.Rows(0)("ProjectID")
                _ProjectName = _ProjectTable.Rows(0)("ProjectName")
            End Set
        End Property

        ''' <summary>
        ''' Returns Nothing until a table with at least one row has been assigned.
        ''' </summary>
        Public Property ActivityTable() As DataTable
            Get
                Return _ActivityTable
            End Get
            Set(ByVal value As DataTable)
                ' An empty table is ignored, so the previous activity table and ActivityID stay in
                ' place.
                If value.Rows.Count > 0 Then
                    _ActivityTable = value
                    _ActivityID = _ActivityTable.Rows(0)("ActivityID")
                End If
            End Set
        End Property

        Public Property EmployeeTable() As DataTable
            Get
                Return _EmployeeTable
            End Get
            Set(ByVal value As DataTable)
                _EmployeeTable = value
                ' Unlike ActivityTable, there is no row-count check, so an empty table throws when
                ' Rows(0) is read.
                _EmployeeID = _EmployeeTable.Rows(0)("EmployeeID")
            End Set
        End Property

        Public Property Description() As String
            Get
                Return _TEDescription
            End Get
            Set(ByVal value As String)
                _TEDescription = value
            End Set
        End Property

        Public Property TEOther1() As String
            Get
                Return _TEOther1
            End Get
            Set(ByVal value As String)
                _TEOther1 = value
            End Set
        End Property

        ''' <summary>
        ''' UpdateTimeEntry, the parameterless DeleteTimeEntry and GetTimeEntryDetails locate the
        ''' stored row by this value, while SaveRecord overwrites it with the GUID of the row it
        ''' creates.
        ''' </summary>
        Public Property TEID() As String
            Get
                Return _TEID
            End Get
            Set(ByVal value As String)
                _TEID = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as EmployeeID as string
        ''' </summary>
        Public Property EmployeeID() As String
            Get
                Return _EmployeeID
            End Get
            Set(ByVal value As String)
                _EmployeeID = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as ProjectID as string
        ''' </summary>
        Public Property ProjectID() As String
            Get
                Return _ProjectID
            End Get
            Set(ByVal value As String)
                _ProjectID = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as ActivityID as string
        ''' </summary>
        Public Property ActivityID() As String
            Get
                Return _ActivityID
            End Get
            Set(ByVal value As String)
                _ActivityID = value
            End Set
        End Property
        ''' <summary>
        ''' Gets ProjectName as string
        ''' </summary>
        Public ReadOnly Property ProjectName() As String
            Get
                Return _ProjectName
            End Get
        End Property
        ''' <summary>
        ''' Gets or sets as TEDate as DateTime
        ''' </summary>
        Public Property TEDate() As DateTime
            Get
                Return _TEDate
            End Get
            Set(ByVal value As DateTime)
                _TEDate = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Billable as Integer
        ''' </summary>
        Public Property Billable() As Integer
            Get
                Return _TEBill
            End Get
            Set(ByVal value As Integer)
                _TEBill = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as BillRate as double
        ''' </summary>
        Public Property BillRate() As Double
            Get
                Return _TEBillRate
            End Get
            Set(ByVal value As Double)
                _TEBillRate = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as CostRate as double
        ''' </summary>
        Public Property CostRate() As Double
            Get
                Return _TECostRate
            End Get
            Set(ByVal value As Double)
                _TECostRate = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as BillStatus as string
        ''' </summary>
        Public Property BillStatus() As String
            Get
                Return _TEBillStatus
            End Get
            Set(ByVal value As String)
                _TEBillStatus = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Memo as string
        ''' </summary>
        Public Property Memo() As String
            Get
                Return _TEMemo
            End Get
            Set(ByVal value As String)
                ' Keeps _TEMemoExists in step with the text; assigning Nothing throws at the
                ' Length check because there is no null guard.
                _TEMemo = value
                If _TEMemo.Length > 0 Then
                    _TEMemoExists = -1
                Else
                    _TEMemoExists = 0
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as ExtraWork as integer
        ''' </summary>
        Public Property ExtraWork() As Integer
            Get
                Return _TEXtraWork
            End Get
            Set(ByVal value As Integer)
                _TEXtraWork = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as IsOverTime as boolean
        ''' </summary>
        Public Property IsOverTime() As Boolean
            Get
                ' The integer field is converted to Boolean, so any nonzero TEOT reads as True.
                Return _TEOT
            End Get
            Set(ByVal value As Boolean)
                ' True is stored as -1 and False as 0 in the integer field.
                _TEOT = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Flag1 as integer
        ''' </summary>
        Public Property Flag1() As Integer
            Get
                Return _TEFlag1
            End Get
            Set(ByVal value As Integer)
                _TEFlag1 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Flag2 as integer
        ''' </summary>
        Public Property Flag2() As Integer
            Get
                Return _TEFlag2
            End Get
            Set(ByVal value As Integer)
                _TEFlag2 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Flag3 as integer
        ''' </summary>
        Public Property Flag3() As Integer
            Get
                Return _TEFlag3
            End Get
            Set(ByVal value As Integer)
                _TEFlag3 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as TEPosted message as integer
        ''' </summary>
        Public Property IsApproved() As Integer
            Get
                ' Maps to TEPosted; InsertTimeEntry treats any nonzero value as already approved
                ' and skips the project's auto-approve rule.
                Return _TEPosted
            End Get
            Set(ByVal value As Integer)
                _TEPosted = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as ApprovedBy as string
        ''' </summary>
        Public Property ApprovedBy() As String
            Get
                Return _ApprovedBy
            End Get
            Set(ByVal value As String)
                _ApprovedBy = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as ApprovalStatus as integer
        ''' </summary>
        Public Property ApprovalStatus() As Integer
            Get
                Return _ApprovalStatus
            End Get
            Set(ByVal value As Integer)
                _ApprovalStatus = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Tax1 as double
        ''' </summary>
        Public Property Tax1() As Double
            Get
                Return _TETax1
            End Get
            Set(ByVal value As Double)
                _TETax1 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Tax2 as double
        ''' </summary>
        Public Property Tax2() As Double
            Get
                Return _TETax2
            End Get
            Set(ByVal value As Double)
                _TETax2 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Tax3 as double
        ''' </summary>
        Public Property Tax3() As Double
            Get
                Return _TETax3
            End Get
            Set(ByVal value As Double)
                _TETax3 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as ShowMemoOninvoice as boolean
        ''' </summary>
        Public Property ShowMemoOnInvoice() As Boolean
            Get
                ' While the field still holds the 99 marker this returns True, because any nonzero
                ' integer converts to True.
                Return _ShowMemoOnInvoice
            End Get
            Set(ByVal value As Boolean)
                _ShowMemoOnInvoice = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as ShowMemoOnJournal as boolean
        ''' </summary>
        Public Property ShowMemoOnJournal() As Boolean
            Get
                Return _ShowMemoOnJournal
            End Get
            Set(ByVal value As Boolean)
                _ShowMemoOnJournal = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as VendorBillID as string
        ''' </summary>
        Public Property VendorBillID() As String
            Get
                Return _VendorBillID
            End Get
            Set(ByVal value As String)
                _VendorBillID = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Other1 as string
        ''' </summary>
        Public Property Other1() As String
            Get
                Return _Other1
            End Get
            Set(ByVal value As String)
                _Other1 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Other2 as string
        ''' </summary>
        Public Property Other2() As String
            Get
                Return _Other2
            End Get
            Set(ByVal value As String)
                _Other2 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as Other3 as string
        ''' </summary>
        Public Property Other3() As String
            Get
                Return _Other3
            End Get
            Set(ByVal value As String)
                _Other3 = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as CreatedOn as DateTime
        ''' </summary>
        Public Property CreatedOn() As DateTime
            Get
                Return _CreatedOn
            End Get
            Set(ByVal value As DateTime)
                _CreatedOn = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as EvaluateTEBillableOnly as string
        ''' </summary>
        Public Property EvaluateTEBillableOnly() As String
            Get
                ' The Boolean field comes back as the text "True" or "False".
                Return _EvaluateTEBillableOnly
            End Get
            Set(ByVal value As String)
                ' CBool accepts "True", "False" or numeric text such as "-1" or "0"; any other
                ' text throws InvalidCastException.
                _EvaluateTEBillableOnly = CBool(value)
            End Set
        End Property

        Public Property EvaluateApplyToBHoursOnly() As String
            Get
                Return _EvaluateApplyToBHoursOnly
            End Get
            Set(ByVal value As String)
                _EvaluateApplyToBHoursOnly = CBool(value)
            End Set
        End Property

        Public Property aHours() As Double
            Get
                Return _aHours
            End Get
            Set(ByVal value As Double)
                _aHours = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as TEHours as double
        ''' </summary>
        Public Property TEHours() As Double
            Get
                Return _TEHours
            End Get
            Set(ByVal value As Double)
                _TEHours = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as IsSub employee as integer
        ''' </summary>
        Public Property IsSub() As Integer
            Get
                Return _isSub
            End Get
            Set(ByVal value As Integer)
                _isSub = value
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets as CompTime as integer
        ''' </summary>
        Public Property IsCompTime() As Integer
            Get
                Return _TECompTime
            End Get
            Set(ByVal value As Integer)
                _TECompTime = value
            End Set
        End Property

        ''' <summary>
        ''' Set from caught exceptions in LockAtContractAmount and SaveRecord and never cleared, so
        ''' it can still hold text from an earlier call.
        ''' </summary>
        Public ReadOnly Property ErrorMessage() As String
            Get
                Return _ErrorMessage
            End Get
        End Property

        ''' <summary>
        ''' Carries the outcome of the last operation; InsertTimeEntry places its budget-split
        ''' notice in front of whatever text is already here.
        ''' </summary>
        Public ReadOnly Property ReturnMessage() As String
            Get
                Return _ReturnMessage
            End Get
        End Property

        Public WriteOnly Property IGNORE_OTRatesFor_COMP_VAC_SICK_HOL() As Boolean
            Set(ByVal value As Boolean)
                _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = value
            End Set
        End Property

        ''' <summary>
        ''' Replaces the instance whose ConvertToTimeFormat GetTimeEntryDetails uses; RedoHours and
        ''' GetTimeSlotValue are called on the type, not on this instance.
        ''' </summary>
        Public WriteOnly Property GeneralTimeEntry() As DORVEDOR_TimeEntry.GeneralTimeEntry
            Set(ByVal value As DORVEDOR_TimeEntry.GeneralTimeEntry)
                _GeneralTEFunction = value
            End Set
        End Property

        ''' <summary>
        ''' InsertTimeEntry and UpdateTimeEntry build a new calculator when this has been set to
        ''' Nothing.
        ''' </summary>
        Public Property ComputeCompTime() As CalculateCompTimeOverTime
            Get
                Return _calCompTimeOtime
            End Get
            Set(ByVal value As CalculateCompTimeOverTime)
                _calCompTimeOtime = value
            End Set
        End Property

        ''' <summary>
        ''' InsertTimeEntry and UpdateTimeEntry use this object without checking it for Nothing.
        ''' </summary>
        Public Property GetCorrectRates() As DORVEDOR_TimeEntry.RatesForTimeEntry
            Get
                Return _objCorrectrates
            End Get
            Set(ByVal value As DORVEDOR_TimeEntry.RatesForTimeEntry)
                _objCorrectrates = value
            End Set
        End Property

        ''' <summary>
        ''' Holds the comma-joined TEIDs written by the last InsertTimeEntry; callers use it to find
        ''' every row a split produced.
        ''' </summary>
        Public Property InsertedGUIDArray() As String
            Get
                Return _InsertedGUIDArray
            End Get
            Set(ByVal value As String)
                _InsertedGUIDArray = value
            End Set
        End Property

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Doubles each single quote so the value can sit inside a quoted SQL literal, for example
        ''' it's becomes it''s; Nothing becomes an empty string.
        ''' </summary>
        Private Shared Function SqlText(ByVal value As String) As String
            If value Is Nothing Then
                Return String.Empty
            End If
            Return value.Replace("'", "''")
        End Function

        ''' <summary>
        ''' Returns the caller's text unchanged when it parses as a GUID, and an empty string
        ''' otherwise, so text that is not a GUID never reaches the query.
        ''' </summary>
        Private Shared Function SqlGuid(ByVal value As String) As String
            Dim parsed As Guid
            If Guid.TryParse(value, parsed) Then
                Return value
            End If
            Return String.Empty
        End Function

        ''' <summary>
        ''' Each call replaces _da_TE and _cb_TE, and Fill adds any matching rows to the rows
        ''' already in _dt_TE, so callers that need a single row clear _dt_TE first.
        ''' </summary>
        Private Sub GetTEDataTableSchema(ByVal sql As String)
            _da_TE = New OleDbDataAdapter(sql, _Connection)
            _da_TE.Fill(_dt_TE)
            ' The builder generates the commands from the adapter's SELECT, so Update only works
            ' when that query reads the single TimeEntry table with its key.
            _cb_TE = New OleDbCommandBuilder(_da_TE)
            ' OverwriteChanges makes the generated UPDATE and DELETE match on the primary key
            ' alone, so changes made by others in between are overwritten rather than causing a
            ' concurrency error.
            _cb_TE.ConflictOption = ConflictOption.OverwriteChanges
        End Sub
        ''' <summary>
        ''' This checks if Contract Amount is set in the project setup
        ''' and if it is set, we subtract the existing TEBillAmount plus later
        ''' the TEBillAmount we are adding now from the contract amount mentioned in the project setup
        ''' and then we either prevent any TE/EL to be recorded in the system or still allow some
        ''' TE/EL to be recorded in the system, depending on the "StopatLimit" field in the project
        ''' setup
        ''' </summary>
        ''' <param name="pPrevAmt">
        ''' <paramList>
        ''' <paramItem type="double">Double value signifying the previous Hours stored in the TemeEntry Table for the GIVEN EMPLOYEE,PROJECT and ACTIVITY</paramItem>
        ''' </paramList>
        ''' </param>
        ''' <returns>Return Boolean</returns>
        Private Function LockAtContractAmount(Optional ByVal pPrevAmt As Double = 0) As Boolean
            ' Returns True to block the entry: when PreventTEEL is -1, or when the contract amount
            ' is nonzero, the spent total exceeds it and StopatLimit is -1. Every other path,
            ' including a caught exception, returns False. For example, with a contract of 1000,
            ' 950 already spent and a new 8 h entry at 10 without tax, the total is 1030 and the
            ' entry is blocked only if StopatLimit is -1.
            Dim ld_SpentAmount As Double

            Dim ls_ProjectConType As String = ""

            Dim dblProjectConAmt As Double
            Dim dblcalc_TotNonReimbExpCost As Double
            Dim dblcalc_TotalLaborBillAmtWOExtra As Double
            Dim SpentPortion As Double
            Try
                If Not IsDBNull(_ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra")) Then
                    dblcalc_TotalLaborBillAmtWOExtra = _ProjectTable.Rows(0)("calc_TotalLaborBillAmtWOExtra")
                Else
                    dblcalc_TotalLaborBillAmtWOExtra = 0
                End If

                If Not IsDBNull(_ProjectTable.Rows(0)("calc_TotNonReimbExpCost")) Then
                    dblcalc_TotNonReimbExpCost = _ProjectTable.Rows(0)("calc_TotNonReimbExpCost")
                Else
                    dblcalc_TotNonReimbExpCost = 0
                End If

                ' A DBNull contract amount reads as 0, and a zero contract skips the budget test,
                ' so such a project never blocks here on amount.
                If Not IsDBNull(_ProjectTable.Rows(0)("ProjectConAmt")) Then
                    dblProjectConAmt = _ProjectTable.Rows(0)("ProjectConAmt")
                Else
                    dblProjectConAmt = 0
                End If

                If Not IsDBNull(_ProjectTable.Rows(0)("ProjectConType")) Then
                    ls_ProjectConType = _ProjectTable.Rows(0)("ProjectConType")
                Else
                    ls_ProjectConType = "Hourly"
                End If
                '**********Modification Starts Here******
                '***START Hard Locked at Contract Amount Routine***
                If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then        'preventTEEL is ON
                    _ReturnMessage = "You cannot record entries, because Prevent TE/EL rule is set ON for the selected project."
                    Return True
                Else
                    'Only evaluate further if prevent TE/EL - ON is not true

                    If dblProjectConAmt <> 0 Then       'by ver 4.4
                        '24-06-2004 .. This modification is done in the calling functions
                        'If the Project Contract Amount is Zero or No Contract  Amt - No Stofakk 
                        gp_ContractAmountSpent(_ProjectTable.Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _ProjectTable.Rows(0)("ExpPartofContract"), ld_SpentAmount, SpentPortion)
                        ''-----------------------------------------------------------------------
                        ''modified in ver4.4
                        ld_SpentAmount = ld_SpentAmount + ff_ContractAmountSpentByCurrentEntry(_ProjectTable.Rows(0)("ExpPartofContract")) - fp_OriginalAmount(_ProjectTable.Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _TEID)
                        ''-----------------------------------------------------------------------
                        If dblProjectConAmt < ld_SpentAmount Then
                            ' The spent figure compared here is the project total from
                            ' gp_ContractAmountSpent, plus this entry's amount, minus the amount
                            ' already stored for the same TEID, so an edited entry is not counted
                            ' twice.
                            If _ProjectTable.Rows(0)("StopatLimit") = -1 Then
                                _ReturnMessage = "Settings for this project prevent entries when over-budget."
                                Return True
                            ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = 0 Then
                                Return False
                            ElseIf _ProjectTable.Rows(0)("StopatLimit") = 0 And _ProjectTable.Rows(0)("SkipTEEVal") = -1 Then
                                Return False
                            End If
                        End If
                    End If ''''''''''For the above IF condition.. 
                End If
            Catch ex As Exception
                ' The exception text goes to ErrorMessage and the function then returns False, so
                ' an error while reading project columns lets the entry through.
                _ErrorMessage = ex.Message
            Finally

            End Try
        End Function

        ''' <summary>
        ''' Gives the stored contract amount of the entry being edited so callers can subtract it
        ''' before adding the new amount. Each row counts hours × rate plus tax, for example 4 h at
        ''' 50 with taxes 5+0+0 gives 200 + 10 = 210.
        ''' </summary>
        Public Function fp_OriginalAmount(ByVal ls_ProjectID As String, ByVal lb_EvaluateTEBillableOnly As Boolean, ByVal ls_CurTEID As String) As Double
            Dim ld_OriginalAmount As Double = 0.0
            Dim ls_message As String
            Dim ls_Sql As String
            Dim ls_result As String

            ' A new entry has no TEID yet, so nothing is stored to subtract and 0 is returned
            ' without a query.
            If ls_CurTEID = "" Then
                Return ld_OriginalAmount
            End If
            ' The two branches build the same SUM and differ only in the extra TEBill=-1 filter
            ' when billable-only evaluation is requested; extra-work rows (TEXtraWork<>0) are left
            ' out of both.
            If lb_EvaluateTEBillableOnly = False Then
                ls_Sql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                ls_Sql = ls_Sql + " From TimeEntry Where TEXtraWork=0 AND ProjectID='" & SqlText(ls_ProjectID) & "'"
                '*****modification required to record original TE/EL Transaction amount having GUID = "" ***
                If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                    ls_Sql = ls_Sql + " AND TEID={guid {" & SqlGuid(ls_CurTEID) & "}};"
                Else
                    ls_Sql = ls_Sql + " AND TEID='{" & SqlGuid(ls_CurTEID) & "}';"
                End If

            Else
                ls_Sql = " SELECT SUM((TEHours*TEBillRate) +  (TEHours*TEBillRate*((TETax1+TETax2+TETax3)/100))) as Amount"
                ls_Sql = ls_Sql + " From TimeEntry Where TEXtraWork=0 AND TEBill=-1 AND ProjectID='" & SqlText(ls_ProjectID) & "'"
                If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                    ls_Sql = ls_Sql + " AND TEID={guid {" & SqlGuid(ls_CurTEID) & "}};"
                Else
                    ls_Sql = ls_Sql + " AND TEID='{" & SqlGuid(ls_CurTEID) & "}';"
                End If
            End If
            ' When the query yields an empty string, as when no row matches, the amount stays 0;
            ' otherwise the text is converted with CDbl.
            ls_result = gf_ExecuteQueryScalar(ls_Sql, _Connection)
            If ls_result = "" Then
            Else
                ld_OriginalAmount = CDbl(ls_result)
            End If
            Return ld_OriginalAmount
        End Function

        ''' <summary>
        ''' Gives the contract amount of the entry now in the fields: hours × bill rate × (1 + sum
        ''' of taxes / 100), for example 8 h at 75 with 10% tax gives 600 + 60 = 660. Both arms of
        ''' the lb_ExpPartOfContractAmt test apply the same rule, so the argument does not change
        ''' the result.
        ''' </summary>
        Private Function ff_ContractAmountSpentByCurrentEntry(ByVal lb_ExpPartOfContractAmt As Boolean) As Double
            Dim ld_ContractAmountSpentCurrEntry As Double = 0.0
            Dim err_Chk1 As Exception
            Dim err_Chk2 As Exception
            Dim err_Chk3 As Exception
            Dim err_Chk4 As Exception
            ' An extra-work entry always counts 0. With billable-only evaluation on, a
            ' non-billable entry also counts 0; _TEBill = True holds only for -1, the value VB
            ' uses for True.
            If lb_ExpPartOfContractAmt = False Then  'added  by ver4.4....18-042007
                If _EvaluateTEBillableOnly = False Then
                    If _TEXtraWork = False Then
                        Try
                            ld_ContractAmountSpentCurrEntry = (_TEHours * _TEBillRate) + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100))
                        Catch err_Chk1
                        End Try
                    End If
                Else
                    If _TEXtraWork = False And _TEBill = True Then
                        Try
                            ld_ContractAmountSpentCurrEntry = (_TEHours * _TEBillRate) + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100))
                        Catch err_Chk2
                        End Try
                    End If
                End If
            Else
                If _EvaluateTEBillableOnly = False Then
                    If _TEXtraWork = False Then
                        Try
                            ld_ContractAmountSpentCurrEntry = (_TEHours * _TEBillRate) + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100))
                        Catch err_Chk3
                        End Try
                    End If
                Else
                    If _TEXtraWork = False And _TEBill = True Then
                        Try
                            ld_ContractAmountSpentCurrEntry = (_TEHours * _TEBillRate) + (_TEHours * _TEBillRate * ((_TETax1 + _TETax2 + _TETax3) / 100))
                        Catch err_Chk4
                        End Try
                    End If
                End If
            End If
            Return ld_ContractAmountSpentCurrEntry
        End Function

        ''' <summary>
        ''' Builds one new TimeEntry row from the fields and inserts it, using pGUID as its TEID
        ''' when given and a new GUID otherwise. It returns False when overtime is not allowed, when
        ''' a zero-hour entry is refused, or on any exception, with the exception text put in
        ''' ErrorMessage. InsertTimeEntry calls it once for each part of a split.
        ''' </summary>
        Private Function SaveRecord(Optional ByVal pGUID As String = "") As Boolean
            'vp_SaveRecord
            If _allowOTEntry = False And _TEOT <> 0 Then
                Return False
            End If
            Dim ls_Message As String, ls_result As String, ls_Sql As String, ls_SQL1 As String, ls_SQL2 As String
            Dim ls_FInalSql As String, ls_EmpID As String, ls_JournalID As String


            Try
                ' Rebuilds the adapter on the empty schema query because UpdateTimeEntry or
                ' GetTimeEntryDetails may have pointed _da_TE at another query; the insert command
                ' is generated from this one.
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE 1=2;")
                Dim dr_TE As DataRow = _dt_TE.NewRow()

                ' New Guid throws FormatException for text that is not a GUID, which the Catch
                ' below turns into a False result; ToString writes the GUID in lower-case
                ' hyphenated form.
                If pGUID <> "" Then
                    _TEID = New Guid(pGUID).ToString
                Else
                    _TEID = Guid.NewGuid.ToString
                End If

                dr_TE("TEID") = _TEID

                dr_TE("EmployeeID") = _EmployeeID
                dr_TE("ProjectID") = _ProjectID
                dr_TE("ActivityID") = _ActivityID

                ' With _EvaluateApplyToBHoursOnly on, aHours is stored exactly as given; TEHours
                ' always goes through RedoHours with the minimum increment.
                If _EvaluateApplyToBHoursOnly Then
                    dr_TE("aHours") = _aHours
                Else
                    dr_TE("aHours") = DORVEDOR_TimeEntry.GeneralTimeEntry.RedoHours(_aHours, _minTimeIncr)
                End If

                dr_TE("TEHours") = DORVEDOR_TimeEntry.GeneralTimeEntry.RedoHours(_TEHours, _minTimeIncr)

                ' The test uses the values after RedoHours, so hours that RedoHours turns into 0
                ' are also caught here.
                If dr_TE("aHours") = 0 Or dr_TE("TEHours") = 0 Then
                    ' The setting is read through the connection in Session("cnGlobal") with
                    ' default "0"; a value of 0 refuses zero-hour rows, any other number allows
                    ' them, and text that is not a number throws and ends in the Catch.
                    If (CDbl(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")) = 0) Then
                        _ReturnMessage = "Zero Hour Time Entry is not allowed."
                        Return False
                    End If
                End If

                ' An empty description is left unset in the new row instead of being written as an
                ' empty string.
                If _TEDescription <> "" Then
                    dr_TE("TEDescription") = _TEDescription
                End If
                dr_TE("TEDate") = _TEDate

                dr_TE("TEBill") = _TEBill

                dr_TE("TEBillRate") = _TEBillRate     ''''Changed to TEBillRate from Billrate *********************
                ' The field itself is changed, so every later row of the same insert also gets
                ' "N".
                If _TEBillStatus = "" Then
                    _TEBillStatus = "N"
                End If
                dr_TE("TEBillStatus") = _TEBillStatus
                ' The memo is written only when it has text; with an empty memo the column is left
                ' unset.
                If _TEMemo <> "" Then
                    dr_TE("TEMemo") = _TEMemo

                    '*** ENTER MEMO IN JOURNAL ****

                    If _ShowMemoOnJournal Then

                        ' When there is a memo and ShowMemoOnJournal is nonzero (the 99 marker
                        ' counts), a ProjectJournal row with Status -1 and JType 7 is inserted
                        ' first; its LinkID is this entry's TEID so UpdateTimeEntry can find and
                        ' replace it later.
                        Dim JournalID As String = Guid.NewGuid.ToString()
                        ls_Sql = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                        ls_Sql = ls_Sql & "LinkID,LastUpdated) VALUES("

                        ' MSAccess takes {guid {...}} and #...# literals while SQL takes quoted
                        ' text, so every literal in this statement is chosen by _databaseType.
                        If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                            ls_Sql = ls_Sql & " {guid {" & JournalID & "}},'"
                        Else
                            ls_Sql = ls_Sql & " '{" & JournalID & "}','"
                        End If

                        ls_Sql = ls_Sql & SqlText(_ProjectID) & "',"
                        If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                            ls_Sql = ls_Sql & "#" & MakeUSDATE(_TEDate, False) & "#,'"
                        Else
                            ls_Sql = ls_Sql & "'" & MakeUSDATE(_TEDate, False) & "','"
                        End If


                        ls_Sql = ls_Sql & SqlText(_EmployeeID) & "','"
                        ls_Sql = ls_Sql & SqlText(_TEMemo) & "',-1,7,"
                        If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                            ls_Sql = ls_Sql & " {guid {" & dr_TE("TEID").ToString() & "}},"
                        Else
                            ls_Sql = ls_Sql & " '{" & dr_TE("TEID").ToString() & "}',"
                        End If

                        If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                            ' LastUpdated on the journal row is the current time converted to UTC,
                            ' the same clock used for the time entry's CreatedOn and LastUpdated.
                            ls_Sql = ls_Sql & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# )"
                        Else
                            ls_Sql = ls_Sql & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' )"
                        End If

                        gf_ExecuteQuery(_Connection, ls_Sql)
                    End If
                End If
                dr_TE("TECostRate") = _TECostRate

                dr_TE("TEXtraWork") = _TEXtraWork
                If _ProjectName <> "" Then
                    dr_TE("ProjectName") = _ProjectName
                End If
                dr_TE("TEOT") = _TEOT

                dr_TE("TECompTime") = _TECompTime
                dr_TE("TEMemoExists") = _TEMemoExists
                dr_TE("TEFlag1") = _TEFlag1
                dr_TE("TEFlag2") = _TEFlag2
                dr_TE("TEFlag3") = _TEFlag3
                dr_TE("TEPosted") = _TEPosted
                dr_TE("TETax1") = _TETax1
                dr_TE("TETax2") = _TETax2
                dr_TE("TETax3") = _TETax3

                dr_TE("TETaxFlag") = _TETaxFlag

                ' IsSub is always re-read from the Employee row through the session connection, so
                ' a value set through the IsSub property is replaced here.
                _isSub = gf_ExecuteQueryScalar("SELECT isSub FROM Employee WHERE EmployeeID='" & SqlText(EmployeeID.ToString()) & "';", HttpContext.Current.Session("cnGlobal"))
                dr_TE("IsSub") = _isSub
                dr_TE("StartTime") = _StartTime
                dr_TE("StopTime") = _StopTime

                ' The 99 marker leaves each memo-visibility column unset; a value assigned through
                ' the property is written.
                If _ShowMemoOnInvoice <> 99 Then
                    dr_TE("ShowMemoOnInvoice") = _ShowMemoOnInvoice
                End If
                If _ShowMemoOnJournal <> 99 Then
                    dr_TE("ShowMemoOnJournal") = _ShowMemoOnJournal
                End If
                ' VendorBillID must be GUID text; other text throws FormatException at New Guid
                ' and the save fails.
                If _VendorBillID <> "" Then
                    dr_TE("VendorBillID") = New Guid(_VendorBillID)
                End If

                dr_TE("Other1") = _Other1
                dr_TE("Other2") = _Other2
                dr_TE("Other3") = _Other3

                ' CreatedOn is always the current UTC time; the CreatedOn property is not used
                ' when inserting.
                dr_TE("CreatedOn") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                dr_TE("WUD") = _WUD
                dr_TE("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
                If _ApprovedBy <> "" Then
                    dr_TE("ApprovedBy") = _ApprovedBy
                End If
                dr_TE("ApprovalStatus") = _ApprovalStatus

                ' Empty Other fields are stored as DBNull rather than as empty strings; the test
                ' works because the column has just been given a string.
                If dr_TE("Other1") = "" Then
                    dr_TE("Other1") = DBNull.Value
                End If

                If dr_TE("Other2") = "" Then
                    dr_TE("Other2") = DBNull.Value
                End If

                If dr_TE("Other3") = "" Then
                    dr_TE("Other3") = DBNull.Value
                End If

                ' The row is only added to _dt_TE here; the INSERT generated by _cb_TE runs in the
                ' Update call.
                _dt_TE.Rows.Add(dr_TE)
                _da_TE.Update(_dt_TE)
                _ReturnMessage = "Data saved successfully."

                ' The log entry takes the user from Session("gs_UserID"), so the session must hold
                ' that key.
                WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Time Entry", "New", _ProjectID)

                'Start TC1 Interface Change================================================
                HttpContext.Current.Session("TC1_AJAX_LinkFileGuid") = _TEID.ToString()
                'End TC1 Interface Change==================================================

                Return True

            Catch ex As Exception
                _ErrorMessage = "Error:--- " & ex.Message
                Return False
            End Try

        End Function

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' PrevHrs is the hour count the entry held before this edit; it is taken off the logged
        ''' total so the entry is not counted twice against its control hours. The method returns
        ''' True only after the row has been written.
        ''' </summary>
        Public Function UpdateTimeEntry(ByVal PrevHrs As Double) As Boolean

            Dim ls_ContractReturn As Boolean
            ' A True result from LockAtContractAmount means the project refuses the entry, and the
            ' message it set is left in ReturnMessage.
            ls_ContractReturn = LockAtContractAmount(PrevHrs)

            If ls_ContractReturn = True Then
                Return False
            End If

            ' Rebuilt only when a caller has set the helpers to Nothing; the constructor normally
            ' creates them.
            If _objEmpProjData Is Nothing Then _
                                        _objEmpProjData = New EmployeeProjectData(_Connection, _databaseType)
            If _calCompTimeOtime Is Nothing Then _
                                           _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)


            _objEmpProjData.ActivityID = _ActivityID
            _objEmpProjData.EmployeeID = _EmployeeID
            _objEmpProjData.ProjectID = _ProjectID
            Dim objControlHours As Object
            Dim objLoggedHours As Object
            ' The control figure comes from EmployeeProjectData.GetUnits and the logged total from
            ' CalculateCompTimeOverTime.GetLoggedHours; a Nothing logged total is treated as 0.
            objControlHours = _objEmpProjData.GetUnits(_ActivityID)
            objLoggedHours = _calCompTimeOtime.GetLoggedHours(_EmployeeID, _ProjectID, _ActivityID)
            If objLoggedHours Is Nothing Then objLoggedHours = 0
            ' The check runs only when a positive control figure exists; when there is none the
            ' edit goes ahead without a message.
            If Not (objControlHours Is Nothing) AndAlso objControlHours > 0 Then
                Dim dblCalcLogTime As Double = 0 'This variable will reduce the Logged Hours for the current Employee against current Activity by the
                'by the previous amount of hour recorded for the current Time Entry.
                If CDbl(objLoggedHours) > 0 Then
                    ' PrevHrs is subtracted only when some hours are logged; otherwise
                    ' dblCalcLogTime stays 0. Example: control 40, logged 38 including this
                    ' entry's 6, PrevHrs 6 and new aHours 9 give 32 + 9 = 41, which exceeds 40.
                    dblCalcLogTime = CDbl(objLoggedHours) - PrevHrs
                End If
                ' The test uses _aHours, but the overrun shown in the message is computed with
                ' _TEHours.
                If (dblCalcLogTime + _aHours) > objControlHours Then
                    ' With StopatCtrlHrs on, the edit is refused; otherwise the warning is kept in
                    ' ReturnMessage and the edit continues.
                    If _ProjectTable.Rows(0)("StopatCtrlHrs") = True Then
                        _ReturnMessage = "By recording this time you have exceeded the control hours (" & objControlHours & ") by (" & dblCalcLogTime + _TEHours - objControlHours & "). Time entry will not be saved beyond the assigned hours. Please contact your supervisor. "
                        Return False
                    Else

                        _ReturnMessage = "By recording this time you have exceeded the control hours (" & objControlHours & ") by (" & dblCalcLogTime + _TEHours - objControlHours & ")"
                    End If


                End If
            End If
            ' Clearing first means the reload below leaves only the row with this TEID; for a
            ' database type other than MSAccess or SQL no reload is run and the table stays empty.
            _dt_TE.Clear()
            If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = {guid {" & SqlGuid(TEID) & "}};")
            ElseIf _databaseType = DORVEDOR_DataBaseType.SQL Then
                GetTEDataTableSchema("SELECT * FROM TimeEntry WHERE TEID = '{" & SqlGuid(TEID) & "}';")
            End If

            '*************Disable Billable if project type=Marketing or Overhead*************
            If _TEBill = -1 Then
                ' Marketing and Overhead projects always record non-billable time, even when the
                ' caller asked for billable.
                Select Case CStr(_ProjectTable.Rows(0)("ProjectConType")).ToUpper
                    Case "MARKETING", "OVERHEAD"
                        _TEBill = 0
                    Case Else

                End Select
            End If

            ' When no stored row matches TEID, the method returns False without writing anything.
            If _dt_TE.Rows.Count <= 0 Then
                _ReturnMessage = "Data updated successfully."
                Return False
            End If
            ' Every column write below goes into this edit, and the UPDATE is sent only after
            ' EndEdit.
            Dim lo_DataRow As DataRow = _dt_TE.Rows(0)
            lo_DataRow.BeginEdit()

            ' Rates are fetched again when the employee, project or activity differs from the
            ' stored row, or when the overtime flag changed; otherwise the rates now in the fields
            ' are written as they are.
            If lo_DataRow("EmployeeID") <> _EmployeeID Or lo_DataRow("ProjectID") <> _ProjectID Or lo_DataRow("ActivityID") <> _ActivityID Then
                'rates have to be re-calculated
                _objCorrectrates.ActivityTable = _ActivityTable
                ' The three tables must describe the new employee, project and activity, since
                ' RatesForTimeEntry bases its rates on them.
                _objCorrectrates.EmployeeTable = _EmployeeTable
                _objCorrectrates.ProjectTable = _ProjectTable
                _objCorrectrates.IsOverTime = _TEOT
                _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                _objCorrectrates.GetRates(_TEBillRate, _TECostRate)
            ElseIf _TEOT <> lo_DataRow("TEOT") Then
                'rates need to be recalculated
                _objCorrectrates.ActivityTable = _ActivityTable
                _objCorrectrates.EmployeeTable = _EmployeeTable
                _objCorrectrates.ProjectTable = _ProjectTable
                _objCorrectrates.IsOverTime = _TEOT
                _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                _objCorrectrates.GetRates(_TEBillRate, _TECostRate)
            End If

            lo_DataRow("EmployeeID") = _EmployeeID
            lo_DataRow("ProjectID") = _ProjectID
            lo_DataRow("ActivityID") = _ActivityID

            ' Hours are rounded exactly as in SaveRecord so that an edited row and a new row
            ' agree.
            If _EvaluateApplyToBHoursOnly Then
                lo_DataRow("aHours") = _aHours
            Else
                lo_DataRow("aHours") = DORVEDOR_TimeEntry.GeneralTimeEntry.RedoHours(_aHours, _minTimeIncr)
            End If

            lo_DataRow("TEHours") = DORVEDOR_TimeEntry.GeneralTimeEntry.RedoHours(_TEHours, _minTimeIncr)

            If _TEDescription <> "" Then
                lo_DataRow("TEDescription") = _TEDescription
            End If
            lo_DataRow("TEDate") = _TEDate
            lo_DataRow("TEBill") = _TEBill
            lo_DataRow("TEBillRate") = _TEBillRate
            If _TEBillStatus = "" Then
                _TEBillStatus = "N"
            End If
            lo_DataRow("TEBillStatus") = _TEBillStatus

            ' Recomputed because _TEMemo can be set without the Memo setter, for example by
            ' GetTimeEntryDetails.
            If _TEMemo.Length > 0 Then
                _TEMemoExists = -1
            Else
                _TEMemoExists = 0
            End If

            ' Unlike SaveRecord, an empty memo writes DBNull, so clearing the memo clears the
            ' stored column.
            If _TEMemo <> "" Then
                lo_DataRow("TEMemo") = _TEMemo
            Else
                lo_DataRow("TEMemo") = DBNull.Value
            End If
            lo_DataRow("TECostRate") = _TECostRate
            lo_DataRow("TEXtraWork") = _TEXtraWork

            If _ProjectName <> "" Then
                lo_DataRow("ProjectName") = _ProjectName
            End If

            lo_DataRow("TEOT") = _TEOT

            lo_DataRow("TECompTime") = _TECompTime
            lo_DataRow("TEMemoExists") = _TEMemoExists
            lo_DataRow("TEFlag1") = _TEFlag1
            lo_DataRow("TEFlag2") = _TEFlag2
            lo_DataRow("TEFlag3") = _TEFlag3
            lo_DataRow("TEPosted") = _TEPosted
            lo_DataRow("TETax1") = _TETax1
            lo_DataRow("TETax2") = _TETax2
            lo_DataRow("TETax3") = _TETax3

            lo_DataRow("TETaxFlag") = _TETaxFlag

            ' Unlike SaveRecord, IsSub is not re-read from Employee; the value loaded or set
            ' earlier is written.
            lo_DataRow("IsSub") = _isSub

            Dim dblStartTime As String = ""
            ' The clock time is formatted with invariant settings, for example "1:30:00 PM",
            ' before GetTimeSlotValue; if the conversion fails, the stored StartTime or StopTime
            ' is left unchanged.
            Try
                dblStartTime = _sstartTime.ToString("h:mm:ss tt", DateTimeFormatInfo.InvariantInfo)
                _StartTime = DORVEDOR_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(dblStartTime, _minTimeIncr.ToString(), _SSTimeIncr)
                lo_DataRow("StartTime") = _StartTime
            Catch err_startTime As Exception

            End Try
            Try
                dblStartTime = _sstopTime.ToString("h:mm:ss tt", DateTimeFormatInfo.InvariantInfo)
                _StopTime = DORVEDOR_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(dblStartTime, _minTimeIncr.ToString(), _SSTimeIncr)
                lo_DataRow("StopTime") = _StopTime
            Catch err_stopTime As Exception

            End Try

            ' LastUpdated takes the current UTC time, while CreatedOn keeps its stored value.
            lo_DataRow("LastUpdated") = System.TimeZone.CurrentTimeZone.ToUniversalTime(Now())
            If _ShowMemoOnInvoice <> 99 Then
                lo_DataRow("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            End If
            If _ShowMemoOnJournal <> 99 Then
                lo_DataRow("ShowMemoOnJournal") = _ShowMemoOnJournal
            End If

            lo_DataRow("Other1") = _Other1
            lo_DataRow("Other2") = _Other2
            lo_DataRow("Other3") = _Other3

            If lo_DataRow("Other1") = "" Then
                lo_DataRow("Other1") = DBNull.Value
            End If

            If lo_DataRow("Other2") = "" Then
                lo_DataRow("Other2") = DBNull.Value
            End If

            If lo_DataRow("Other3") = "" Then
                lo_DataRow("Other3") = DBNull.Value
            End If

            If _ApprovedBy <> "" Then
                lo_DataRow("ApprovedBy") = _ApprovedBy
            End If
            lo_DataRow("ApprovalStatus") = _ApprovalStatus

            ' TEOther1 is written only when it has text, so an empty value leaves the stored
            ' column unchanged.
            If _TEOther1 <> String.Empty Then
                lo_DataRow("TEOther1") = _TEOther1
            End If

            If _ShowMemoOnInvoice <> 99 Then
                lo_DataRow("ShowMemoOnInvoice") = _ShowMemoOnInvoice
            End If
            If _ShowMemoOnJournal <> 99 Then
                lo_DataRow("ShowMemoOnJournal") = _ShowMemoOnJournal
            End If

            If _VendorBillID <> "" Then
                lo_DataRow("VendorBillID") = New Guid(_VendorBillID)
            End If
            ' Journal rows linked to this TEID are deleted before the row is saved, and a new one
            ' is added below when needed, so the journal follows the current memo.
            Dim ls_SQL As String = "DELETE FROM ProjectJournal WHERE LinkID="
            If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                ls_SQL = ls_SQL & "{guid {" & SqlGuid(_TEID) & "}};"
            Else
                ls_SQL = ls_SQL & "'{" & SqlText(_TEID) & "}';"
            End If
            gf_ExecuteQuery(_Connection, ls_SQL)
            ' VB applies Not after the comparison, so this reads "memo exists and
            ' ShowMemoOnJournal is not 0", and the 99 marker counts as nonzero.
            If Not _TEMemoExists = 0 And Not _ShowMemoOnJournal = 0 Then

                Dim JournalID As String = Guid.NewGuid.ToString()
                ls_SQL = "INSERT INTO ProjectJournal(JournalID,ProjectID,JDate,EmployeeID,Notes,Status,JType,"
                ls_SQL = ls_SQL & "LinkID,LastUpdated) VALUES("

                If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                    ls_SQL = ls_SQL & " {guid {" & JournalID & "}},'"
                Else
                    ls_SQL = ls_SQL & " '{" & JournalID & "}','"
                End If

                ls_SQL = ls_SQL & SqlText(_ProjectID) & "',"
                If _databaseType = DORVEDOR_DataBaseType.SQL Then
                    ls_SQL = ls_SQL & "'" & MakeUSDATE(_TEDate, False) & "','"
                Else
                    ls_SQL = ls_SQL & "#" & MakeUSDATE(_TEDate, False) & "#,'"
                End If

                ls_SQL = ls_SQL & SqlText(_EmployeeID) & "','"
                ls_SQL = ls_SQL & SqlText(_TEMemo) & "',-1,7,"
                If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                    ls_SQL = ls_SQL & " {guid {" & SqlGuid(_TEID) & "}},"
                Else
                    ls_SQL = ls_SQL & "'{" & SqlText(_TEID) & "}',"
                End If
                If _databaseType = DORVEDOR_DataBaseType.SQL Then
                    ls_SQL = ls_SQL & "'" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "' )"
                Else
                    ls_SQL = ls_SQL & "#" & MakeUSDATE(System.TimeZone.CurrentTimeZone.ToUniversalTime(Now()), True) & "# )"
                End If
                gf_ExecuteQuery(_Connection, ls_SQL)

            End If

            ' The journal statements above have already run on their own, so they stay in place
            ' even if this UPDATE fails.
            lo_DataRow.EndEdit()
            ' With OverwriteChanges the generated UPDATE matches the row on its key alone and
            ' overwrites whatever the database holds.
            _da_TE.Update(_dt_TE)

            ' As in SaveRecord, the log needs Session("gs_UserID") to be present.
            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Time Entry", "Modify", _ProjectID)

            _ReturnMessage = "Data updated successfully."

            Return True

        End Function

        ''' <summary>
        ''' Runs the insert rules in a fixed order: project prevent flag, memo and tax defaults,
        ''' approval, billable type, rates, fee-schedule minimum hours, zero and negative hours,
        ''' contract lock and control hours. It then saves one row, or two when UpdateProjectTable
        ''' or the overtime calculation splits the hours. Every saved TEID is added to
        ''' InsertedGUIDArray, and ReturnMessage carries the reason whenever False is returned.
        ''' </summary>
        Public Function InsertTimeEntry() As Boolean

            ' The hours as entered are kept here because the split paths change _TEHours and
            ' _aHours and later derive the remainder from these copies.
            Dim ls_TEHours As Double = _TEHours
            Dim ls_aHours As Double = _aHours
            Dim ls_TempGUID As String = ""

            Dim protype As String
            Dim errProType As Exception

            ' Cleared first so the list holds only the GUIDs of this call.
            _InsertedGUIDArray = ""

            '*********MODIFIED STARTS HERE

            '*********START HARD Locked at Contract Amount Routine
            If _ProjectTable.Rows(0)("PreventTEEL") = -1 Then
                ' This test runs before any default is filled in or any query is made, so a
                ' prevented project changes no field.
                _ReturnMessage = "Prevent TimeEntry/ExpenseEntry rule has been set for this project. TimeEntry will not be saved."
                Return False
            End If

            ''''''''''''''Changed by ver4.4: To keep the Control hours same for import and Manual Time entry

            If _TEMemo.Length > 0 Then
                ' With no memo given, the activity's AC_Memo is used, and RatesForTimeEntry.Memo
                ' is tried again further down.
                _TEMemoExists = -1
            Else
                _TEMemo = IIf(Not _ActivityTable.Rows(0)("AC_Memo") Is DBNull.Value, _ActivityTable.Rows(0)("AC_Memo").ToString(), "")
                If _TEMemo.Length > 0 Then
                    _TEMemoExists = -1
                End If
            End If
            ' Start and stop times become slot numbers with the invariant "h:mm:ss tt" format;
            ' unlike UpdateTimeEntry, a failure here is not caught.
            Dim startTime As String = ""
            startTime = _sstartTime.ToString("h:mm:ss tt", DateTimeFormatInfo.InvariantInfo)
            _StartTime = DORVEDOR_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(startTime, _minTimeIncr.ToString(), _SSTimeIncr)

            startTime = _sstopTime.ToString("h:mm:ss tt", DateTimeFormatInfo.InvariantInfo)
            _StopTime = DORVEDOR_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(startTime, _minTimeIncr.ToString(), _SSTimeIncr)

            ' A tax still 0 is taken from the activity when its rate text is neither empty nor
            ' "0"; for example Tax1_Rate "5" gives _TETax1 = 5.
            If _TETax1 = 0.0 AndAlso (_ActivityTable.Rows(0)("Tax1_Rate").ToString() <> "" And _ActivityTable.Rows(0)("Tax1_Rate").ToString() <> "0") Then
                _TETax1 = _ActivityTable.Rows(0)("Tax1_Rate")
            End If

            If _TETax2 = 0.0 AndAlso (_ActivityTable.Rows(0)("Tax2_Rate").ToString() <> "" And _ActivityTable.Rows(0)("Tax2_Rate").ToString() <> "0") Then
                _TETax2 = _ActivityTable.Rows(0)("Tax2_Rate")
            End If

            If _TETax3 = 0.0 AndAlso (_ActivityTable.Rows(0)("Tax3_Rate").ToString() <> "" And _ActivityTable.Rows(0)("Tax3_Rate").ToString() <> "0") Then
                _TETax3 = _ActivityTable.Rows(0)("Tax3_Rate")
            End If

            ' NoTax on the project zeroes all three taxes even when the activity supplied them;
            ' otherwise the flag goes to 0 only when all three rates are 0.
            If _ProjectTable.Rows(0)("NoTax") = -1 Then
                _TETaxFlag = False
                _TETax1 = 0.0
                _TETax2 = 0.0
                _TETax3 = 0.0
            ElseIf (_TETax1 = 0.0 And _TETax2 = 0.0 And _TETax3 = 0.0) Then
                _TETaxFlag = False
            End If

            ' A caller value of 0 lets the project's AutoApproveTE decide; any other value is
            ' taken as already approved. Approved entries get TEPosted -1 and ApprovalStatus 2.
            If IsApproved = 0 Then
                If _ProjectTable.Rows(0)("AutoApproveTE") = -1 Then
                    _TEPosted = True
                    _ApprovalStatus = 2
                Else
                    _TEPosted = False
                    _ApprovalStatus = 0
                End If
            Else
                _TEPosted = True 'for imported time cards  or QB  time poated tc
                _ApprovalStatus = 2
            End If
            ' _TEPosted holds -1 after True is assigned, so this is the approved branch, where the
            ' approver is upper-cased; unapproved entries keep no approver.
            If _TEPosted = True Then
                _ApprovedBy = _ApprovedBy.ToUpper
            Else
                _ApprovedBy = String.Empty
            End If

            ' An empty description is filled from the activity's ActivityDescription.
            If _TEDescription.Length <= 0 Then
                _TEDescription = _ActivityTable.Rows(0)("ActivityDescription")
            End If

            '*************Disable Billable if project type=Marketing or Overhead*************
            If _TEBill = -1 Then
                ' Same billable rule as UpdateTimeEntry: Marketing and Overhead projects get
                ' non-billable entries.
                protype = _ProjectTable.Rows(0)("ProjectConType")
                Select Case protype.ToUpper
                    Case "MARKETING", "OVERHEAD"
                        _TEBill = 0
                    Case Else

                End Select
            End If

            '*** ENTER DATA FOR ApplyToBHours and ApplyToEHours fields 

            _objCorrectrates.ActivityTable = _ActivityTable
            ' GetRates is called without arguments here, and only a rate the caller left at 0 is
            ' replaced by the BillRate or CostRate it returns.
            _objCorrectrates.EmployeeTable = _EmployeeTable
            _objCorrectrates.ProjectTable = _ProjectTable
            _objCorrectrates.IsOverTime = _TEOT
            _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
            _objCorrectrates.GetRates()

            ' Rates are final before the contract lock below, because the contract amount is hours
            ' × bill rate.
            If _TEBillRate = 0 Then
                _TEBillRate = _objCorrectrates.BillRate
            End If

            If _TECostRate = 0 Then
                _TECostRate = _objCorrectrates.CostRate
            End If

            ' When a fee schedule is found and FeeSchedMinHrs is neither empty nor "0", both hour
            ' fields become that minimum whatever was entered; for example "1" turns a 0.25 h
            ' entry into 1 h.
            If _objCorrectrates.gf_GetCorrectFSID(_ProjectTable.Rows(0)("ProjectID")) <> "" Then
                If _objCorrectrates.FeeSchedMinHrs <> "" And _objCorrectrates.FeeSchedMinHrs <> "0" Then
                    _aHours = _objCorrectrates.FeeSchedMinHrs
                    _TEHours = _aHours
                End If
            End If

            ' This zero-hour test applies to fee-schedule projects and checks both hour fields;
            ' the test that follows checks only aHours for every project.
            If _objCorrectrates.gf_GetCorrectFSID(_ProjectTable.Rows(0)("ProjectID")) <> "" Then
                If _aHours = 0 Or _TEHours = 0 Then
                    If (CDbl(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")) = 0) Then
                        _ReturnMessage = "Zero Hour Time Entry is not allowed."
                        Return False
                    End If
                End If
            End If

            ' A zero entry is refused when the FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY setting reads 0,
            ' its default.
            If _aHours = 0 And (CDbl(gf_GetSettings(CType(HttpContext.Current.Session("cnGlobal"), OleDbConnection), "FRMTIMECARD_ALLOW_ZEROHOUR_ENTRY", "0", False, "")) = 0) Then
                _ReturnMessage = "Zero Hour Time Entry is not allowed."
                Return False
            End If

            ' Session("AllowNegTE") decides whether either hour field may be negative.
            If HttpContext.Current.Session("AllowNegTE") = False And (_aHours < 0 Or _TEHours < 0) Then
                _ReturnMessage = "Negative Time Entry is not allowed."
                Return False
            End If

            ' Runs after hours and rates are final, so the amount tested is the one that would be
            ' saved.
            If LockAtContractAmount() Then
                _ReturnMessage = "Settings for this project prevents Time Entries when over-budget."
                Return False
            End If

            ' A memo still empty after the activity default is filled from the rates object.
            If _TEMemo = "" Then
                _TEMemo = _objCorrectrates.Memo
            End If

            ' Rebuilt only if a caller has set them to Nothing through the properties.
            If _objEmpProjData Is Nothing Then _
                        _objEmpProjData = New EmployeeProjectData(_Connection, _databaseType)
            If _calCompTimeOtime Is Nothing Then _
                            _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)

            _objEmpProjData.ActivityID = _ActivityID
            _objEmpProjData.EmployeeID = _EmployeeID
            _objEmpProjData.ProjectID = _ProjectID
            ' The control-hours lookup also receives the entry date as text.
            _objEmpProjData.TEELDate = _TEDate.ToString
            Dim objControlHours As Object
            Dim dblLogged_Hours As Double = 0
            Dim dblControl_Hours As Double = 0
            Dim dblTehours As Double = _TEHours
            Dim ControlHoursPresent As Boolean = False
            Dim TE_ExcMessage As String = ""
            ' Passes 0 as the current amount; the check below uses dblLogged_Hours,
            ' dblControl_Hours and ControlHoursPresent as they stand after this call.
            gp_CheckControlHoursUnits(HttpContext.Current.Session, _ProjectID, _EmployeeID, _ActivityID, 0, dblLogged_Hours, dblControl_Hours, ControlHoursPresent, _TEID, _TEDate.ToString)
            If ControlHoursPresent Then
                If dblControl_Hours > 0 Then
                End If
                ' Refused only when the new hours push past a positive control figure; for example
                ' control 40, logged 35 and 8 new hours give 40 − 43 = −3, an overrun of 3.
                If dblControl_Hours > 0 AndAlso (dblControl_Hours - (dblLogged_Hours + dblTehours)) < 0 Then
                    ' StopatCtrlHrs is read fresh from Project as text and only "-1" refuses;
                    ' otherwise the overrun is accepted without a message, unlike
                    ' UpdateTimeEntry's warning.
                    Dim Pay_StopatCtrlHrs As String = gf_ExecuteQueryScalar("SELECT StopatCtrlHrs FROM Project WHERE ProjectID = '" & SqlText(_ProjectID) & "';", _Connection)
                    If Pay_StopatCtrlHrs = "-1" Then
                        TE_ExcMessage = "By recording this time you have exceeded the assigned " & dblControl_Hours.ToString & " hours "
                        TE_ExcMessage += "by " & dblLogged_Hours + dblTehours - dblControl_Hours & " hours.\n"
                        TE_ExcMessage += "The settings for this " & _
                   HttpContext.Current.Session("gs_Project_CusLabels_0") & _
                    " prevent you from recording time beyond the "
                        TE_ExcMessage += "assigned hours. Please contact your supervisor."
                        _ReturnMessage = TE_ExcMessage
                        Return False
                    End If

                End If
            End If
            '******************End for ver4.40 modifications********

            If _TEXtraWork = False AndAlso UpdateProjectTable(_TEHours) Then

                ' UpdateProjectTable returns True only after it has reduced _TEHours to the hours
                ' that fit the budget and put the rest in _ExtraHours, so the first row records
                ' just the in-budget part as both hour figures.
                _aHours = _TEHours
                ls_TempGUID = Guid.NewGuid().ToString()

                ' The GUID is added to the list before SaveRecord runs, so the list can name a row
                ' that did not get saved.
                If _InsertedGUIDArray = "" Then
                    _InsertedGUIDArray = ls_TempGUID
                Else
                    _InsertedGUIDArray = _InsertedGUIDArray + "," + ls_TempGUID
                End If

                ' A billable part that rounds to zero hours may be refused as a zero-hour entry; the
                ' non-billable row below then takes all the hours.
                If Not SaveRecord(ls_TempGUID) AndAlso DORVEDOR_TimeEntry.GeneralTimeEntry.RedoHours(_TEHours, _minTimeIncr) <> 0 Then
                    Return False
                End If

                'Comp Time button same entry that they enter starttime and stoptime is divided into 2 different timeentry
                '1 for comp time of 3 hours 2 for billing entry of 5 hours ,now comp time is billed
                '1 for - _TEBill = False
                '2 for -   _extraHours > 0 
                If _ExtraHours > 0 Then
                    ' The second row gets the rest of the entered hours as non-billable; for
                    ' example 10 h entered with 6 h in budget saves 6 h billable, then 10 − 6 = 4
                    ' h non-billable.
                    _TEHours = ls_TEHours - _aHours
                    _aHours = ls_aHours - _aHours
                    _TEBill = 0

                    ls_TempGUID = Guid.NewGuid().ToString()

                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = ls_TempGUID
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray + "," + ls_TempGUID
                    End If

                    ' Unlike the first save, a failure of this remainder row ends the call with
                    ' False.
                    If Not SaveRecord(ls_TempGUID) Then
                        Return False
                    End If
                    ' The notice is placed in front of the message SaveRecord left, so callers see
                    ' both.
                    _ReturnMessage = "You have exceeded the contract amount. Web Suite will adjust the hours to fit within the contract and if applicable a Non-Billable time entry will be added for the remaining time. " + _ReturnMessage

                End If

                Return True
            Else


                ' This path is taken for extra-work entries and when no budget split happened;
                ' UpdateProjectTable has already added the entry's amounts to the project totals
                ' in the second case.
                If _calCompTimeOtime Is Nothing Then
                    _calCompTimeOtime = New CalculateCompTimeOverTime(_Connection, _databaseType)
                End If


                ' The calculator gets the activity, employee table, hours, date and ignore flag
                ' before CalculateOverTimeCompTime runs.
                _calCompTimeOtime.ActivityCode = _ActivityID
                _calCompTimeOtime.EmployeeDataTable = _EmployeeTable
                _calCompTimeOtime.aHours = _aHours
                _calCompTimeOtime.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                _calCompTimeOtime.TimeEntryDate = _TEDate
                _calCompTimeOtime.CalculateOverTimeCompTime()
                ' From here _aHours holds the hours the calculator left as regular time, and its
                ' ExtraHours holds the overtime or comp-time part.
                _aHours = _calCompTimeOtime.aHours

                ' A positive ExtraHours means two rows: a regular row when any regular hours
                ' remain, then an overtime or comp-time row for the extra.
                If _calCompTimeOtime.ExtraHours > 0 Then

                    If _calCompTimeOtime.aHours > 0 Then
                        ' Keeps the original stop slot so the second row can end where the whole
                        ' entry ended.
                        Dim dblStopTime As Double = _StopTime
                        ' Missing rates are fetched at non-overtime rates for the regular row.
                        If _TEBillRate = 0 Or _TECostRate = 0 Then
                            _objCorrectrates.IsOverTime = False
                            _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                            _objCorrectrates.GetRates(_TEBillRate, _TECostRate)
                        End If
                        ls_TempGUID = Guid.NewGuid().ToString()

                        If _InsertedGUIDArray = "" Then
                            _InsertedGUIDArray = ls_TempGUID
                        Else
                            _InsertedGUIDArray = _InsertedGUIDArray + "," + ls_TempGUID
                        End If

                        Try
                            ' The regular row stops at start + regular hours, for example 8:00 AM
                            ' + 8 h gives 4:00 PM; this uses ToLongTimeString rather than the
                            ' invariant format used elsewhere, and a failure keeps the original
                            ' stop slot.
                            _StopTime = DORVEDOR_TimeEntry.GeneralTimeEntry.GetTimeSlotValue(_sstartTime.AddHours(_aHours).ToLongTimeString, _minTimeIncr.ToString(), _SSTimeIncr)

                        Catch exe As Exception

                        End Try

                        ' For example 10 entered hours with 2 extra give a regular row of 8
                        ' TEHours.
                        _TEHours = _TEHours - _calCompTimeOtime.ExtraHours
                        If Not SaveRecord(ls_TempGUID) Then
                            Return False
                        End If
                        ' The second row starts at the first row's stop slot and ends at the
                        ' original stop.
                        _StartTime = _StopTime
                        _StopTime = dblStopTime
                    End If


                    ' The extra row's TEHours is the entered hours minus the regular hours (10 − 8
                    ' = 2), or the calculator's extra hours when the entered figure is the
                    ' smaller.
                    If ls_TEHours >= _aHours Then
                        _TEHours = ls_TEHours - _aHours
                    Else
                        _TEHours = _calCompTimeOtime.ExtraHours
                    End If


                    ' The alert is written straight into the HTTP response as a script block; only
                    ' one of the two messages is written, with overtime checked first.
                    If _calCompTimeOtime.IsOTEntry Then
                        Dim ls_Message As String
                        ls_Message = "By recording this time you have exceeded the Daily Standard hours(" & _aHours & "). A portion or all of this time entry qualifies for Overtime. Rennelin will automatically make that adjustment by splitting this Time Entry."
                        HttpContext.Current.Response.Write("<script language=Javascript> alert('" & ls_Message & "'); </script>")

                    ElseIf _calCompTimeOtime.IsCompTimeEntry Then
                        Dim ls_Message As String
                        ls_Message = "By recording this time you have exceeded the Standard Comp. Time hours(" & _aHours & "). Therefore a portion or all of this time entry qualifies for Compensation Time. Rennelin will automatically make that adjustment by splitting this Time Entry."
                        HttpContext.Current.Response.Write("<script language=Javascript> alert('" & ls_Message & "'); </script>")

                    End If

                    ' The second row carries the extra hours and takes its overtime and comp-time
                    ' flags from the calculator, stored as -1 or 0.
                    _aHours = _calCompTimeOtime.ExtraHours
                    _TEOT = _calCompTimeOtime.IsOTEntry
                    _TECompTime = _calCompTimeOtime.IsCompTimeEntry

                    ' Nothing sets both rates to 0 so they are recalculated for the second row
                    ' with its overtime flag.
                    _TEBillRate = Nothing
                    _TECostRate = Nothing

                    _objCorrectrates.IsOverTime = _TEOT
                    _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                    _objCorrectrates.GetRates(_TEBillRate, _TECostRate)

                    ls_TempGUID = Guid.NewGuid().ToString()

                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = ls_TempGUID
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray + "," + ls_TempGUID
                    End If

                    ' The result of the second save is returned; the regular row, when one was
                    ' saved, stays even if this save fails.
                    Return SaveRecord(ls_TempGUID)
                Else


                    ' An overtime flag set by the caller is kept; otherwise the calculator's flag
                    ' is taken, and clearing the rates makes the block below fetch overtime rates.
                    If _TEOT = False Then
                        _TEOT = _calCompTimeOtime.IsOTEntry
                        If _TEOT Then
                            _TEBillRate = Nothing
                            _TECostRate = Nothing
                        End If
                    End If
                    ' The comp-time flag is always taken from the calculator in this path,
                    ' whatever the caller set.
                    _TECompTime = _calCompTimeOtime.IsCompTimeEntry

                    ' Unlike the first rate lookup, both rates are replaced here when either one
                    ' is 0.
                    If _TEBillRate = 0 Or _TECostRate = 0 Then
                        _objCorrectrates.IsOverTime = _TEOT
                        _objCorrectrates.IGNORE_OTRatesFor_COMP_VAC_SICK_HOL = _IGNORE_OTRatesFor_COMP_VAC_SICK_HOL
                        _objCorrectrates.GetRates()
                        _TEBillRate = _objCorrectrates.BillRate
                        _TECostRate = _objCorrectrates.CostRate

                    End If

                    ' TEHours goes back to the entered hours, undoing the fee-schedule change made
                    ' earlier, because this path saves a single row.
                    _TEHours = ls_TEHours

                    ls_TempGUID = Guid.NewGuid().ToString()

                    If _InsertedGUIDArray = "" Then
                        _InsertedGUIDArray = ls_TempGUID
                    Else
                        _InsertedGUIDArray = _InsertedGUIDArray + "," + ls_TempGUID
                    End If

                    _TEHours = ls_TEHours
                    ' A fee-schedule minimum makes TEHours equal aHours again; this reads
                    ' FeeSchedMinHrs without the fee-schedule ID test used earlier.
                    If _objCorrectrates.FeeSchedMinHrs <> "" And _objCorrectrates.FeeSchedMinHrs <> "0" Then

                        _TEHours = _aHours
                    End If
                    ' The single-row result is returned directly; InsertedGUIDArray then holds one
                    ' GUID.
                    Return SaveRecord(ls_TempGUID)

                End If
            End If


        End Function

        ''' <summary>
        ''' Sub Routine to delete the Time Entry Record from
        ''' the TimeEntry Table in a Rennelin Database
        ''' </summary>
        ''' <param name="TEID">String that will specify the Primary Key Value
        ''' GUID in the Active File that has to be deleted.</param>
        Public Sub DeleteTimeEntry(ByVal TEID)

            ' Loading the stored row first replaces the fields with the stored values, so the
            ' reversal below uses the hours and rates actually saved.
            If Not GetTimeEntryDetails(CStr(TEID)) Then
                Exit Sub
            End If
            ' Negative hours with isDelete True take this entry's amounts off the project totals
            ' before the row is removed.
            UpdateProjectTable(-_TEHours, True, _TEBillRate, _TECostRate)
            Dim qdeleteTE As OleDbCommand = Nothing

            ' Only MSAccess and SQL build a command; for another database type qdeleteTE stays
            ' Nothing and ExecuteNonQuery throws.
            If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                qdeleteTE = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID={guid {" & SqlGuid(CStr(TEID)) & "}};", _Connection)
            ElseIf _databaseType = DORVEDOR_DataBaseType.SQL Then
                qdeleteTE = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID='{" & SqlGuid(CStr(TEID)) & "}'", _Connection)
            End If
            ' The project totals have already been changed above, and the command affects only the
            ' row with this TEID.
            qdeleteTE.ExecuteNonQuery()

            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Time Entry", "Delete", _ProjectID)

            _ReturnMessage = "Data deleted successfully."

        End Sub

        ''' <summary>
        ''' Sub Routine to delete the Time Entry Record from
        ''' the TimeEntry Table in a Rennelin Database
        ''' </summary>
        Public Sub DeleteTimeEntry()

            ' Same steps as the overload above, using the TEID already held in the field.
            If Not GetTimeEntryDetails(_TEID) Then
                Exit Sub
            End If
            ' Reverses the totals with the stored hours and rates, as in the other overload.
            UpdateProjectTable(-_TEHours, True, _TEBillRate, _TECostRate)
            Dim qdeleteTE As OleDbCommand = Nothing
            If _databaseType = DORVEDOR_DataBaseType.MSAccess Then
                qdeleteTE = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID={guid {" & SqlGuid(_TEID) & "}};", _Connection)
            ElseIf _databaseType = DORVEDOR_DataBaseType.SQL Then
                qdeleteTE = New OleDbCommand("DELETE FROM TimeEntry WHERE TEID='{" & SqlGuid(_TEID) & "}'", _Connection)
            End If
            qdeleteTE.ExecuteNonQuery()

            WriteToEventLogFile(HttpContext.Current.Session("gs_UserID").ToString, "Time Entry", "Delete", _ProjectID)

            _ReturnMessage = "Data deleted successfully."

        End Sub

        ''' <summary>
        ''' Copies one stored TimeEntry row into the fields, using the argument as TEID or _TEID
        ''' when it is empty, and returns False with a message when no row matches. It replaces
        ''' _da_TE, so later saves rebuild the adapter they need.
        ''' </summary>
        Public Function GetTimeEntryDetails(Optional ByVal TEID As String = "") As Boolean
            ' The value is wrapped as MSAccess or SQL GUID literal syntax; text that is not a GUID
            ' becomes an empty literal through SqlGuid.
            If TEID = "" Then
                If _databaseType = DORVEDOR_DataBaseType.SQL Then
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & SqlGuid(_TEID) & "}'", _Connection)
                Else
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID={guid {" & SqlGuid(_TEID) & "}}", _Connection)
                End If
            Else
                If _databaseType = DORVEDOR_DataBaseType.SQL Then
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID='{" & SqlGuid(TEID) & "}'", _Connection)
                Else
                    _da_TE = New OleDbDataAdapter("SELECT * FROM TimeEntry WHERE TEID={guid {" & SqlGuid(TEID) & "}}", _Connection)
                End If
            End If

            Dim lo_DataTable As DataTable = New DataTable()
            ' Rows go into the shared _ds_TE under "TimeEntryDetails"; the table is cleared at the
            ' end so the next call does not read old rows.
            _da_TE.Fill(_ds_TE, "TimeEntryDetails")

            lo_DataTable = _ds_TE.Tables("TimeEntryDetails")

            ' When no row matches, the fields keep their earlier values.
            If lo_DataTable.Rows.Count <= 0 Then
                _ReturnMessage = "This Time Entry does not exist."
                Return False
            End If
            Dim datarow As DataRow
            datarow = lo_DataTable.Rows(0)

            ' Appending "" turns DBNull into an empty string instead of throwing.
            _EmployeeID = datarow("EmployeeID") & ""
            _ProjectID = datarow("ProjectID") & ""
            _ActivityID = datarow("ActivityID") & ""
            If Not IsDBNull(datarow("TEHours")) Then
                _TEHours = datarow("TEHours")
            Else
                _TEHours = 0
            End If
            If Not IsDBNull(datarow("aHours")) Then
                _aHours = datarow("aHours")
            Else
                _aHours = 0
            End If

            _TEDescription = datarow("TEDescription") & ""
            ' TEDate is read with no DBNull check, so a stored null throws InvalidCastException
            ' here.
            _TEDate = datarow("TEDate")
            If Not IsDBNull(datarow("TEBill")) Then
                _TEBill = CInt(datarow("TEBill"))
            Else
                _TEBill = -1
            End If
            If Not IsDBNull(datarow("TEBillRate")) Then
                _TEBillRate = datarow("TEBillRate")
            Else
                _TEBillRate = Nothing
            End If

            ' DBNull bill status becomes empty; UpdateTimeEntry would then write "N".
            _TEBillStatus = IIf(IsDBNull(datarow("TEBillStatus")), "", datarow("TEBillStatus"))
            ' Stored memo text goes through CRTF2Text before it is kept in _TEMemo.
            _TEMemo = IIf(IsDBNull(datarow("TEMemo")), "", CRTF2Text(datarow("TEMemo") & ""))
            If Not IsDBNull(datarow("TECostRate")) Then
                _TECostRate = datarow("TECostRate")
            Else
                _TECostRate = 0
            End If
            If Not IsDBNull(datarow("TEXtraWork")) Then
                _TEXtraWork = CInt(datarow("TEXtraWork"))
            Else
                _TEXtraWork = 0
            End If

            _ProjectName = datarow("ProjectName") & ""

            If Not IsDBNull(datarow("TEOT")) Then
                _TEOT = CInt(datarow("TEOT"))
            Else
                _TEOT = 0
            End If
            If Not IsDBNull(datarow("TECompTime")) Then
                _TECompTime = CInt(datarow("TECompTime"))
            Else
                _TECompTime = 0
            End If
            If Not IsDBNull(datarow("TEMemoExists")) Then
                _TEMemoExists = CInt(datarow("TEMemoExists"))
            Else
                _TEMemoExists = 0
            End If
            If Not IsDBNull(datarow("TEFlag1")) Then
                _TEFlag1 = CInt(datarow("TEFlag1"))
            Else
                _TEFlag1 = 0
            End If
            If Not IsDBNull(datarow("TEFlag2")) Then
                _TEFlag2 = CInt(datarow("TEFlag2"))
            Else
                _TEFlag2 = 0
            End If
            If Not IsDBNull(datarow("TEFlag3")) Then
                _TEFlag3 = CInt(datarow("TEFlag3"))
            Else
                _TEFlag3 = 0
            End If
            If Not IsDBNull(datarow("TEPosted")) Then
                _TEPosted = CInt(datarow("TEPosted"))
            Else
                _TEPosted = 0
            End If
            If Not IsDBNull(datarow("TETax1")) Then
                _TETax1 = datarow("TETax1")
            Else
                ' Nothing for a Double is 0, so a missing tax counts as no tax in every amount
                ' formula.
                _TETax1 = Nothing
            End If
            If Not IsDBNull(datarow("TETax2")) Then
                _TETax2 = datarow("TETax2")
            Else
                _TETax2 = Nothing
            End If
            If Not IsDBNull(datarow("TETax3")) Then
                _TETax3 = datarow("TETax3")
            Else
                _TETax3 = Nothing
            End If
            If Not IsDBNull(datarow("TETaxFlag")) Then
                _TETaxFlag = CInt(datarow("TETaxFlag"))
            Else
                _TETaxFlag = 0
            End If
            If Not IsDBNull(datarow("IsSub")) Then
                _isSub = CInt(datarow("IsSub"))
            Else
                _isSub = 0
            End If

            _Other1 = datarow("Other1") & ""
            _Other2 = datarow("Other2") & ""
            _Other3 = datarow("Other3") & ""

            If Not IsDBNull(datarow("CreatedOn")) Then
                _CreatedOn = datarow("CreatedOn")
            Else
                _CreatedOn = Nothing
            End If
            Try
                ' The stored slot number is turned back into a clock time; null becomes slot 0,
                ' and a failed conversion keeps the previous time.
                _sstartTime = _GeneralTEFunction.ConvertToTimeFormat(IIf(IsDBNull(datarow("StartTime")), 0, datarow("StartTime")))
            Catch exe As Exception

            End Try
            Try
                _sstopTime = _GeneralTEFunction.ConvertToTimeFormat(IIf(IsDBNull(datarow("StopTime")), 0, datarow("StopTime")))
            Catch exe As Exception

            End Try

            _ApprovedBy = IIf(IsDBNull(datarow("ApprovedBy")), "", datarow("ApprovedBy"))
            If Not IsDBNull(datarow("ApprovalStatus")) Then
                _ApprovalStatus = CInt(datarow("ApprovalStatus"))
            Else
                _ApprovalStatus = 0
            End If

            ' If reading the column fails, for example when the result has no TEOther1 column, the
            ' field is set to empty.
            Try
                _TEOther1 = datarow("TEOther1") & ""
            Catch exe As Exception
                _TEOther1 = String.Empty
            End Try

            ' Null visibility columns become True (-1) for the invoice and 0 for the journal;
            ' after a load neither holds the 99 marker, so an update writes both columns.
            If Not IsDBNull(datarow("ShowMemoOnInvoice")) Then
                _ShowMemoOnInvoice = CInt(datarow("ShowMemoOnInvoice"))
            Else
                _ShowMemoOnInvoice = True
            End If
            If Not IsDBNull(datarow("ShowMemoOnJournal")) Then
                _ShowMemoOnJournal = CInt(datarow("ShowMemoOnJournal"))
            Else
                _ShowMemoOnJournal = False
            End If


            ' Clearing the table keeps _ds_TE from gathering rows across calls.
            If Not _ds_TE.Tables("TimeEntryDetails") Is Nothing Then
                _ds_TE.Tables("TimeEntryDetails").Clear()
            End If
            Return True
        End Function

#End Region

#Region "Friend Functions"

        ''' <summary>
        ''' Adds the entry's cost and bill amounts to the running totals in its Project row. With a
        ''' positive lv_Time it may also trim the hours to the remaining contract budget and report
        ''' the rest in _ExtraHours; with isDelete True and negative hours it takes the amounts off.
        ''' Only ProjectConType values outside the seven listed below are processed. Every call ends
        ''' by setting _TEHours and _ExtraHours, and True is returned only when extra hours were
        ''' split off.
        ''' </summary>
        Private Function UpdateProjectTable(ByVal lv_Time As Double, Optional ByVal isDelete As Boolean = False, Optional ByVal pBillRate As Double = 0, Optional ByVal pCostRate As Double = 0) As Boolean

            'Start of method to update project table in the TE_Add module
            Dim SpentPortion As Double

            Dim ls_ProjectID As String = ""
            Dim ls_ProjectConType As String = "0.0"

            Dim ls_Sql As String = ""
            Dim ld_cmd As OleDb.OleDbCommand

            ' The project totals are held as text and converted with CDbl or CDec where they are
            ' used; adding a String and a Double does a numeric sum, which is stored back as text.
            Dim dblProjectConAmt As String = "0.0"
            Dim dblProjectCost As String = "0.0"
            Dim dblcalc_TotLaborCostWOExtra As String = "0.0"
            Dim dblcalc_TotLaborCostExtra As String = "0.0"
            Dim dblcalc_TotNonReimbExpCost As String = "0.0"
            Dim dblcalc_TotalLaborBillAmtWOExtra As String
            Dim ls_ErrMessage As String = String.Empty
            Dim dblcalc_TotLaborBillAmtWOExtra As String = "0.0"
            Dim dblcalc_TotalExtraLaborBillAmt As String = "0.0"
            Dim dblcalc_TotalLaborBillAmt As String = "0.0"
            Dim dblcalc_TotalAmountBillable As String = "0.0"
            Dim dblcalc_TotalLaborCostAmt As String = "0.0"
            Dim dblcalc_TotalExpCostAmt As String = String.Empty
            Dim dblcalc_TotalExpBillAmt As String = String.Empty
            Dim ls_ProjectConAmt As String = String.Empty
            Dim dblCalc_LaborBillAmount As Double = 0
            Dim dblCalc_LaborCostAmount As Double = 0
            Dim dblExtraTime As Double = 0

            Dim pv_DataSet As New DataSet

            ' The column list includes ProjectID so the command builder can write the changed
            ' totals back through da.Update.
            ls_Sql = "SELECT ProjectID,SkipTEEVal,ProjectConAmt,ProjectConType,calc_TotLaborCostWOExtra,calc_TotLaborCostExtra,calc_TotalLaborCostAmt,ProjectCost,calc_TotalLaborBillAmtWOExtra,calc_TotalExtraLaborBillAmt,calc_TotalAmtBillable,calc_TotNonReimbExpCost,calc_TotalExpCostAmt,calc_TotalExpBillAmt,calc_TotalLaborBillAmt, StopatLimit, ExpPartofContract FROM PROJECT WHERE ProjectID = '" & SqlText(_ProjectID) & "';"

            Dim da As New OleDbDataAdapter(ls_Sql, _Connection)
            Dim cb As New OleDbCommandBuilder(da)
            da.Fill(pv_DataSet, "Proj")

            ' A DBNull ProjectConType cannot be assigned to a String and throws here.
            ls_ProjectConType = pv_DataSet.Tables("Proj").Rows(0)("ProjectConType")

            ' For the seven listed types nothing is computed or written, and the function returns
            ' False with _TEHours set to lv_Time and _ExtraHours set to 0.
            If UCase(ls_ProjectConType) <> "HOURLY" And UCase(ls_ProjectConType) <> "MARKETING" And UCase(ls_ProjectConType) <> "OVERHEAD" And UCase(ls_ProjectConType) <> "RECURRING" And UCase(ls_ProjectConType) <> "RECURRING + EXPENSE" And UCase(ls_ProjectConType) <> "COST + PERCENTAGE" And UCase(ls_ProjectConType) <> "COST + FIXED FEE" Then
                ' Selects the same project row as Rows(0); the totals are written through this
                ' reference.
                Dim dr_Hourly() As DataRow = pv_DataSet.Tables("Proj").Select("ProjectID = '" & SqlText(_ProjectID) & "'")
                If dr_Hourly.Length > 0 Then
                    dblExtraTime = 0
                    ' Every null total below is read as "0" so the later arithmetic always has a
                    ' number.
                    ls_ProjectConAmt = pv_DataSet.Tables("Proj").Rows(0)("ProjectConAmt") & ""
                    If ls_ProjectConAmt = "" Then
                        ls_ProjectConAmt = "0"
                    End If


                    dblcalc_TotLaborCostWOExtra = pv_DataSet.Tables("Proj").Rows(0)("calc_TotLaborCostWOExtra") & ""
                    If dblcalc_TotLaborCostWOExtra = "" Then
                        dblcalc_TotLaborCostWOExtra = "0"
                    End If

                    dblcalc_TotLaborCostExtra = pv_DataSet.Tables("Proj").Rows(0)("calc_TotLaborCostExtra") & ""
                    If dblcalc_TotLaborCostExtra = "" Then
                        dblcalc_TotLaborCostExtra = "0"
                    End If

                    dblcalc_TotalLaborCostAmt = pv_DataSet.Tables("Proj").Rows(0)("calc_TotalLaborCostAmt") & ""
                    If dblcalc_TotalLaborCostAmt = "" Then
                        dblcalc_TotalLaborCostAmt = "0"
                    End If

                    dblProjectCost = pv_DataSet.Tables("Proj").Rows(0)("ProjectCost") & ""
                    If dblProjectCost = "" Then
                        dblProjectCost = "0"
                    End If

                    dblcalc_TotalLaborBillAmtWOExtra = pv_DataSet.Tables("Proj").Rows(0)("calc_TotalLaborBillAmtWOExtra") & ""
                    If dblcalc_TotalLaborBillAmtWOExtra = "" Then
                        dblcalc_TotalLaborBillAmtWOExtra = "0"
                    End If

                    dblcalc_TotalExtraLaborBillAmt = pv_DataSet.Tables("Proj").Rows(0)("calc_TotalExtraLaborBillAmt") & ""
                    If dblcalc_TotalExtraLaborBillAmt = "" Then
                        dblcalc_TotalExtraLaborBillAmt = "0"
                    End If

                    dblcalc_TotalLaborBillAmt = pv_DataSet.Tables("Proj").Rows(0)("calc_TotalLaborBillAmt") & ""
                    If dblcalc_TotalLaborBillAmt = "" Then
                        dblcalc_TotalLaborBillAmt = "0"
                    End If

                    dblcalc_TotalAmountBillable = pv_DataSet.Tables("Proj").Rows(0)("calc_TotalAmtBillable") & ""
                    If dblcalc_TotalAmountBillable = "" Then
                        dblcalc_TotalAmountBillable = "0"
                    End If

                    dblcalc_TotNonReimbExpCost = pv_DataSet.Tables("Proj").Rows(0)("calc_TotNonReimbExpCost") & ""
                    If dblcalc_TotNonReimbExpCost = "" Then
                        dblcalc_TotNonReimbExpCost = "0"
                    End If

                    ''------End ver4.40


                    '*********Termination for contract & labor budget
                    'You cannot change this line of code because the UpdateProjectTable function will be called while Revert and deleting Time Entry
                    dblCalc_LaborBillAmount = CDbl(ls_ProjectConAmt) - (CDbl(dblcalc_TotalLaborBillAmtWOExtra) + CDbl(dblcalc_TotNonReimbExpCost))

                    ' Sums aHours × TEBillRate, without tax, over every entry of the project; on
                    ' delete the sum is not run and 0 is used.
                    Dim objDataReader As New OleDbCommand("SELECT Sum(Ahours*TEBillRate)FROM Timeentry WHERE  ProjectID ='" & SqlText(_ProjectID) & "'", _Connection)
                    Dim dblLabourGross As Double
                    If isDelete = False Then
                        If Not IsDBNull(objDataReader.ExecuteScalar()) Then
                            dblLabourGross = objDataReader.ExecuteScalar
                        Else
                            dblLabourGross = 0
                        End If
                    Else
                        dblLabourGross = 0
                    End If

                    objDataReader.Dispose()
                    objDataReader = Nothing

                    '24-06-2004 .. This modification is done in the calling functions
                    'See modification done by ver 4.4 || If the Project Contract Amount is Zero - No Stofakk

                    Dim dbl_CurrentLaborBillable As Double = ff_ContractAmountSpentByCurrentEntry(pv_DataSet.Tables("Proj").Rows(0)("ExpPartofContract"))

                    ' dblLabourGross is passed into gp_ContractAmountSpent and then used below as
                    ' the amount already spent.
                    gp_ContractAmountSpent(pv_DataSet.Tables("Proj").Rows(0)("ProjectID"), _EvaluateTEBillableOnly, pv_DataSet.Tables("Proj").Rows(0)("ExpPartofContract"), dblLabourGross, SpentPortion)
                    'To have both delete and save consistent, we are trying to replicate the logic behind update record in this delete project too.
                    ''-----------------------------------------------------------------------

                    If (Not isDelete) And CDbl(ls_ProjectConAmt) < (dblLabourGross + ff_ContractAmountSpentByCurrentEntry(pv_DataSet.Tables("Proj").Rows(0)("ExpPartofContract")) - fp_OriginalAmount(pv_DataSet.Tables("Proj").Rows(0)("ProjectID"), _EvaluateTEBillableOnly, _TEID)) And pv_DataSet.Tables("Proj").Rows(0)("StopatLimit") = True Then
                        ' Over budget means the contract is below the spent amount plus this entry
                        ' minus its stored amount; on insert this refuses only when StopatLimit is
                        ' on, and the totals stay unchanged.
                        _ReturnMessage = " Settings for this Project  prevent time entries when over-budget"
                        _IsContractAmountExceeding = True
                        Return False
                    End If
                    Dim dblCTETemp As Boolean = True

                    ' Hours are trimmed only for a new billable non-extra-work entry on a project
                    ' where SkipTEEVal is off.
                    If (Not isDelete) And (_TEXtraWork = False) And (_TEBill = True) And pv_DataSet.Tables("Proj").Rows(0)("SkipTEEVal") = False Then ''modified in ver4.4
                        ' The remaining budget is the contract less the spent amount; for example
                        ' 1000 − 700 leaves 300.
                        Dim dblBudgetLeft As Double = CDbl(ls_ProjectConAmt) - dblLabourGross
                        dblCalc_LaborBillAmount = (lv_Time * Me._TEBillRate)
                        ' Example without tax: 5 h at 100 costs 500, more than 300 left, so 300 /
                        ' 100 = 3.00 h fits, 2 h become extra, and lv_Time becomes 3.
                        If dblCalc_LaborBillAmount > dblBudgetLeft And dblBudgetLeft > 0 Then
                            Dim dbltempTEHours As Double
                            ' Tax is included in the rate so the billable part with tax fits the
                            ' remaining budget; the result is rounded to two decimals.
                            dbltempTEHours = dblBudgetLeft / ((Me._TEBillRate) * (1 + (Me._TETax1 + Me._TETax2 + Me._TETax3) / 100))
                            dbltempTEHours = System.Math.Round(dbltempTEHours, 2)
                            dblExtraTime = (lv_Time - dbltempTEHours)
                            dblExtraTime = DORVEDOR_TimeEntry.GeneralTimeEntry.RedoHours(dblExtraTime, _minTimeIncr)
                            dbltempTEHours = (lv_Time - dblExtraTime)
                            lv_Time = dbltempTEHours
                        ElseIf dblBudgetLeft <= 0 Then
                            _TEBill = False

                        End If
                    Else
                        dblCalc_LaborBillAmount = 0
                    End If

                    Dim temp As Integer = 0

                    ' The split runs two passes that each write the project row: pass 0 adds the
                    ' in-budget cost and billing, pass 1 adds only the extra hours' cost.
                    If dblExtraTime > 0 And _TEBill = True Then
                        Do While temp < 2

                            Select Case temp
                                ' Pass 0 adds cost and taxed billing to the totals that exclude
                                ' extra work; for example 3 h at cost 60 adds 180 to cost.
                                Case 0
                                    dblCalc_LaborBillAmount = (lv_Time * _TEBillRate) * (1 + (_TETax1 + _TETax2 + _TETax3) / 100)
                                    dblCalc_LaborCostAmount = lv_Time * _TECostRate
                                    dblcalc_TotLaborCostWOExtra = dblcalc_TotLaborCostWOExtra + dblCalc_LaborCostAmount
                                    dblcalc_TotalLaborBillAmtWOExtra = dblcalc_TotalLaborBillAmtWOExtra + dblCalc_LaborBillAmount
                                ' Only the extra hours' cost is added in this pass; their bill
                                ' amount is computed but not added to any total.
                                Case 1
                                    dblCalc_LaborBillAmount = (dblExtraTime * _TEBillRate) * (1 + (_TETax1 + _TETax2 + _TETax3) / 100)
                                    dblCalc_LaborCostAmount = (dblExtraTime * _TECostRate)
                                    dblcalc_TotLaborCostWOExtra = dblcalc_TotLaborCostWOExtra + dblCalc_LaborCostAmount

                            End Select

                            dblcalc_TotLaborCostWOExtra = dblcalc_TotLaborCostWOExtra
                            dblcalc_TotLaborCostExtra = dblcalc_TotLaborCostExtra

                            ' Total labour cost is always recomputed as the sum of the cost with
                            ' and without extra work.
                            dblcalc_TotalLaborCostAmt = CDbl(dblcalc_TotLaborCostWOExtra) + CDbl(dblcalc_TotLaborCostExtra)

                            '*** Calculate total Expense Cost Amount in Website ***

                            dblcalc_TotalExpCostAmt = dr_Hourly(0)("calc_TotalExpCostAmt") & ""
                            If dblcalc_TotalExpCostAmt = "" Then
                                dblcalc_TotalExpCostAmt = "0"
                            End If

                            ' Project cost is total labour cost plus the expense cost already held
                            ' on the project row.
                            dblProjectCost = CDbl(dblcalc_TotalLaborCostAmt) + CDbl(dblcalc_TotalExpCostAmt)
                            '*** Calculate total Expense Billable Amount in Website***

                            dblcalc_TotalLaborBillAmtWOExtra = dblcalc_TotalLaborBillAmtWOExtra
                            dblcalc_TotalExtraLaborBillAmt = dblcalc_TotalExtraLaborBillAmt
                            dblcalc_TotalLaborBillAmt = CDbl(dblcalc_TotalLaborBillAmtWOExtra) + CDbl(dblcalc_TotalExtraLaborBillAmt)
                            dblcalc_TotalExpBillAmt = dr_Hourly(0)("calc_TotalExpBillAmt") & ""
                            If dblcalc_TotalExpBillAmt = "" Then
                                dblcalc_TotalExpBillAmt = "0"
                            End If

                            ' Total billable is total labour billing plus the expense billing
                            ' already on the row.
                            dblcalc_TotalAmountBillable = CDbl(dblcalc_TotalLaborBillAmt) + CDbl(dblcalc_TotalExpBillAmt)

                            dr_Hourly(0).BeginEdit()

                            dr_Hourly(0)("calc_TotLaborCostWOExtra") = CDec(dblcalc_TotLaborCostWOExtra)
                            dr_Hourly(0)("ProjectCost") = CDec(dblProjectCost)
                            dr_Hourly(0)("calc_TotLaborCostExtra") = CDec(dblcalc_TotLaborCostExtra)
                            dr_Hourly(0)("calc_TotalLaborCostAmt") = CDec(dblcalc_TotalLaborCostAmt)
                            dr_Hourly(0)("calc_TotalLaborBillAmtWOExtra") = CDec(dblcalc_TotalLaborBillAmtWOExtra)
                            dr_Hourly(0)("calc_TotalExtraLaborBillAmt") = CDec(dblcalc_TotalExtraLaborBillAmt)
                            dr_Hourly(0)("calc_TotalLaborBillAmt") = CDec(dblcalc_TotalLaborBillAmt)
                            dr_Hourly(0)("calc_TotalAmtBillable") = CDec(dblcalc_TotalAmountBillable)
                            dr_Hourly(0).EndEdit()

                            ' Each pass sends its own UPDATE, so the second carries the totals
                            ' from both passes.
                            da.Update(pv_DataSet.Tables("Proj"))

                            temp = temp + 1
                        Loop
                    Else

                        ' Without a split, billing includes tax and cost does not; for example 4 h
                        ' at bill 50 and cost 30 with no tax gives 200 and 120, or −200 and −120
                        ' when lv_Time is −4 on delete.
                        dblCalc_LaborBillAmount = (lv_Time * _TEBillRate) * (1 + (_TETax1 + _TETax2 + _TETax3) / 100)
                        dblCalc_LaborCostAmount = lv_Time * _TECostRate
                        ' Billable entries (-1) add both amounts, non-billable entries (0) add
                        ' only cost, and TEXtraWork -1 sends them to the extra-work totals; any
                        ' other TEBill value adds nothing.
                        Select Case _TEBill
                            Case -1
                                If _TEXtraWork = -1 Then
                                    dblcalc_TotLaborCostExtra = dblcalc_TotLaborCostExtra + dblCalc_LaborCostAmount
                                    dblcalc_TotalExtraLaborBillAmt = dblcalc_TotalExtraLaborBillAmt + dblCalc_LaborBillAmount
                                Else
                                    dblcalc_TotLaborCostWOExtra = dblcalc_TotLaborCostWOExtra + dblCalc_LaborCostAmount
                                    dblcalc_TotalLaborBillAmtWOExtra = dblcalc_TotalLaborBillAmtWOExtra + dblCalc_LaborBillAmount
                                End If
                            Case 0
                                If _TEXtraWork = -1 Then
                                    dblcalc_TotLaborCostExtra = dblcalc_TotLaborCostExtra + dblCalc_LaborCostAmount
                                Else
                                    dblcalc_TotLaborCostWOExtra = dblcalc_TotLaborCostWOExtra + dblCalc_LaborCostAmount
                                End If
                        End Select

                        Try
                            If isDelete Then
                                dblCalc_LaborCostAmount = lv_Time * pCostRate
                                If _TEBill = -1 Then
                                    dblCalc_LaborBillAmount = lv_Time * pBillRate * (1 + (_TETax1 + _TETax2 + _TETax3) / 100)

                                Else
                                    dblCalc_LaborBillAmount = 0

                                End If
                            End If
                        Catch ex_delete As Exception

                        End Try

                        dblcalc_TotLaborCostWOExtra = dblcalc_TotLaborCostWOExtra
                        dblcalc_TotLaborCostExtra = dblcalc_TotLaborCostExtra
                        ' After the additions the derived totals are rebuilt from their parts,
                        ' exactly as in the split passes.
                        dblcalc_TotalLaborCostAmt = CDbl(dblcalc_TotLaborCostWOExtra) + CDbl(dblcalc_TotLaborCostExtra)

                        '***Calculate total Expense Cost Amount in Rennelin**

                        dblcalc_TotalExpCostAmt = dr_Hourly(0)("calc_TotalExpCostAmt") & ""
                        If dblcalc_TotalExpCostAmt = "" Then
                            dblcalc_TotalExpCostAmt = "0"
                        End If
                        ' Project cost again adds the expense cost read from the row.
                        dblProjectCost = CDbl(dblcalc_TotalLaborCostAmt) + CDbl(dblcalc_TotalExpCostAmt)

                        dblcalc_TotalLaborBillAmtWOExtra = dblcalc_TotalLaborBillAmtWOExtra
                        dblcalc_TotalExtraLaborBillAmt = dblcalc_TotalExtraLaborBillAmt
                        dblcalc_TotalLaborBillAmt = CDbl(dblcalc_TotalLaborBillAmtWOExtra) + CDbl(dblcalc_TotalExtraLaborBillAmt)

                        '*** Calculate total Expense Billable Amount in Website ***

                        dblcalc_TotalExpBillAmt = dr_Hourly(0)("calc_TotalExpBillAmt") & ""
                        If dblcalc_TotalExpBillAmt = "" Then
                            dblcalc_TotalExpBillAmt = "0"
                        End If
                        ' Billable total again adds the expense billing read from the row.
                        dblcalc_TotalAmountBillable = CDbl(dblcalc_TotalLaborBillAmt) + CDbl(dblcalc_TotalExpBillAmt)

                        dr_Hourly(0).BeginEdit()

                        dr_Hourly(0)("calc_TotLaborCostWOExtra") = CDec(dblcalc_TotLaborCostWOExtra)
                        dr_Hourly(0)("ProjectCost") = CDec(dblProjectCost)
                        dr_Hourly(0)("calc_TotLaborCostExtra") = CDec(dblcalc_TotLaborCostExtra)
                        dr_Hourly(0)("calc_TotalLaborCostAmt") = CDec(dblcalc_TotalLaborCostAmt)
                        dr_Hourly(0)("calc_TotalLaborBillAmtWOExtra") = CDec(dblcalc_TotalLaborBillAmtWOExtra)
                        dr_Hourly(0)("calc_TotalExtraLaborBillAmt") = CDec(dblcalc_TotalExtraLaborBillAmt)
                        dr_Hourly(0)("calc_TotalLaborBillAmt") = CDec(dblcalc_TotalLaborBillAmt)
                        dr_Hourly(0)("calc_TotalAmtBillable") = CDec(dblcalc_TotalAmountBillable)
                        dr_Hourly(0).EndEdit()
                        ' Writes the single set of new totals in one UPDATE.
                        da.Update(pv_DataSet.Tables("Proj"))

                    End If

                End If
            End If

            ' On a split this leaves the in-budget hours in _TEHours for the first saved row;
            ' after a delete call it holds the negative figure that was passed.
            _TEHours = lv_Time
            _ExtraHours = dblExtraTime

            ' True tells InsertTimeEntry that _ExtraHours must be saved as a separate non-billable
            ' row.
            If dblExtraTime > 0 Then
                Return True
            Else
                Return False
            End If


        End Function

#End Region

    End Class

End Namespace
