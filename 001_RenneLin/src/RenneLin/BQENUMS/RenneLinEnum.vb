' Defines enumerations grouped by region for reports, time cards, project and employee control,
' welcome status and invoicing payment methods, plus a separate database-type enum and a fetch
' orientation. Members without explicit values number from 0 in declaration order, so inserting or
' reordering members changes every later number that callers may store.
Namespace RenneLin.BQENUMS
#Region "ReportRelative"
    Public Enum DORVEDOR_TableName
        Employees
        Projects
        Activities
        Expenses
        Vendors
        EmpVen
        Items
        ControlActivity
        ControlExpenses
        ControlProject

    End Enum
    Public Enum DORVEDOR_DataBaseType
        MSAccess
        SQL
        MSDE
    End Enum
#End Region
#Region "TimeCard"
    Public Enum DORVEDOR_CompTimeFrequency
        Daily
        Weekly
        BiWeekly
        SemiMonthly
        Monthly
        Yearly
    End Enum
    Public Enum DORVEDOR_FillGridAS
        Employee
        Activity
        Expense
        Project
    End Enum
#End Region
#Region "Expense"
#End Region
#Region "Employee&ProjectControl"
    Public Enum DORVEDOR_ProjectControlType
        ''' <summary>
        ''' Both control-type enums start at 1 but give the same names different numbers, for
        ''' example Project is 4 here and 1 in DORVEDOR_EmployeeControlType, so values cannot be
        ''' cast between them.
        ''' </summary>
        Employee = 1
        Activity = 2
        Expense = 3
        Project = 4
    End Enum
    Public Enum DORVEDOR_EmployeeControlType
        Project = 1
        Activity = 2
        Expense = 3
    End Enum
    Public Enum DORVEDOR_ViewBY
        Project = 1
        Client = 2
        Invoice = 3
    End Enum

#End Region
#Region "Welcome"
    Public Enum DORVEDOR_Status
        ''' <summary>
        ''' Active is fixed at 0, so an uninitialized status variable reads as Active.
        ''' </summary>
        Active = 0
        InActive = 1
        All = 2
    End Enum
    Public Enum DORVEDOR_CallingPage

        TimeCardPage
        ExpenseLogPage
        SimpleTimeCardPage
        ProjectControl
        EmployeeConrol

    End Enum
#End Region
#Region "InvoicinWebService"
    Public Enum DORVEDOR_PayMethod
        ''' <summary>
        ''' Numbering starts at 1, so a default zero value matches no payment method.
        ''' </summary>
        Check = 1
        Cash = 2
        Credit = 3
        Writeoff = 4
        Other = 5
        Debit = 6
        Credit_Card = 7
        EFT = 8
        Money_Order = 9
        UseRetainer = 10
    End Enum
#End Region

End Namespace

Namespace RenneLin.BQExpenseLog
    ''' <summary>
    ''' MSAccess, SQL and MSDE share values 0 to 2 with DORVEDOR_DataBaseType. Oracle, at 3, exists only
    ''' here.
    ''' </summary>
    Public Enum DataBaseType
        MSAccess
        SQL
        MSDE
        Oracle
    End Enum
End Namespace

Namespace RenneLin
    ''' <summary>
    ''' FetchNext is the only member and has value 0, the default for any variable of this type.
    ''' </summary>
    Public Enum FetchOrientation
        FetchNext
    End Enum
End Namespace
