Namespace RenneLin
Partial Public Module ControlHoursChecker
    Public Enum MENU_OPTION
        ''' <summary>
        ''' The explicit value 45 is fixed rather than positional, so adding members before it does
        ''' not shift it.
        ''' </summary>
        CHARTOFACCOUNTS = 45
    End Enum
End Module
End Namespace
