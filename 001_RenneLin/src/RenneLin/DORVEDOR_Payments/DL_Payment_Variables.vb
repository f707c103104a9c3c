Namespace RenneLin.DORVEDOR_Payments
''' <summary>
''' Holds the data of one client payment applied to an invoice.
''' </summary>
Public Class DL_Payment_Variables
    ''' <summary>
    ''' Assigning Nothing gives the Guid its default value, so a new payment has no distinct ID
    ''' until PayID is set.
    ''' </summary>
    Protected m_PayID As Guid = Nothing
    ''' <summary>
    ''' Before PreviousPayId is set this holds an unquoted empty string, while after any set it
    ''' holds a quoted value. Because the field is Protected, a subclass that writes it directly
    ''' skips that quoting.
    ''' </summary>
    Protected m_PrevPayID As String = String.Empty
    ''' <summary>
    ''' The date of object creation is used, with the time part dropped.
    ''' </summary>
    Protected m_PayDate As Date = Now.Date
    ''' <summary>
    ''' PayAmtApplied, TotalPaid and PayRemainder are not derived from one another here. Each setter
    ''' stores its value as given, so callers must keep the amounts consistent.
    ''' </summary>
    Protected m_PayAmtApplied As Double = 0
    Protected m_TotalPaid As Double = 0
    Protected m_PayRemainder As Double = 0
    Protected m_PayRef As String = ""
    Protected m_PayMemo As String = ""
    Protected m_PayRetainer As Double = 0
    ''' <summary>
    ''' With no initializer this starts at 0, so PayMethod returns the enum value 0 until it is
    ''' assigned.
    ''' </summary>
    Protected m_payMethod As Int16
    Protected m_ClientID As String = String.Empty
    Protected m_ProjectID As String = String.Empty
    Protected m_InvoiceNo As String = String.Empty
    Protected m_PayLateFee As Double = 0
    Protected m_payInvDate As Date = Now.Date
    Protected m_PayEnteredBy As String = ""
    Protected m_PayModifiedBy As String = ""
    ''' <summary>
    ''' Unlike LastUpdated, this modification stamp is a String. It is stored and returned as given,
    ''' with no parsing or date check.
    ''' </summary>
    Protected m_PayLastModifiedOn As String = ""
    ''' <summary>
    ''' Starts at 0 and is stored as given, with no range check.
    ''' </summary>
    Protected m_PayOldID As Integer = 0
    ''' <summary>
    ''' This field has no initializer, so it starts at Date.MinValue until it is assigned.
    ''' </summary>
    Protected m_LastUpdated As Date
    Protected m_PayNotes As String = String.Empty
    Protected m_TransactionID As String = String.Empty
    ''' <summary>
    ''' With this default, PreviousPayId uses the Access quote style unless DatabaseType is changed
    ''' before it is set.
    ''' </summary>
    Protected m_DatabaseType As BQENUMS.DORVEDOR_DataBaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess
    Protected m_CurrentPRA As Double = 0 'Current Progress (amount)
    Protected m_CurrentCRA As Double = 0 ' Current Percent of Completion
    Protected m_RetainagePayAmt As Double = 0
    ''' <summary>
    ''' Held as an Integer rather than a Boolean, so any integer can be stored. It starts at 0.
    ''' </summary>
    Protected m_IsLateFeeInvoice As Integer = 0
    ''' <summary>
    ''' A plain pass-through to m_CurrentPRA with no validation. Negative or very large amounts are
    ''' stored as given.
    ''' </summary>
    Public Property CurrentPRA() As Double
        Get
            Return m_CurrentPRA
        End Get
        Set(ByVal value As Double)
            m_CurrentPRA = value
        End Set
    End Property
    Public Property CurrentCRA() As Double
        Get
            Return m_CurrentCRA
        End Get
        Set(ByVal value As Double)
            m_CurrentCRA = value
        End Set
    End Property
    ''' <summary>
    ''' Changing this only affects later PreviousPayId sets. A value already stored keeps the
    ''' quoting of the type that was current when it was set, so set this first.
    ''' </summary>
    Public Property DatabaseType() As BQENUMS.DORVEDOR_DataBaseType
        Get
            Return m_DatabaseType
        End Get
        Set(ByVal value As BQENUMS.DORVEDOR_DataBaseType)
            m_DatabaseType = value
        End Set
    End Property
    Public Property PreviousPayId() As String
        Get

            ' Returns the stored string unchanged: the quoted form after a set, or the initial
            ' unquoted empty string before any set.
            Return m_PrevPayID

        End Get
        Set(ByVal Value As String)
            ' The stored value is already quoted for SQL: Access gets 'x' and other databases get
            ' '{x}'. For example, ab becomes 'ab' or '{ab}'. The getter returns this quoted form,
            ' so passing it back to the setter wraps it a second time.
            If m_DatabaseType = BQENUMS.DORVEDOR_DataBaseType.MSAccess Then
                ' The & operator treats a Nothing string as empty, so a Nothing value still yields
                ' a pair of quotes with nothing between them.
                Value = "'" & Value & "'"
            Else
                ' Braces sit inside the quotes. For example, with a non-Access type, 12 is stored
                ' as '{12}'.
                Value = "'{" & Value & "}'"
            End If

            m_PrevPayID = Value
        End Set
    End Property
    ''' <summary>
    ''' Stores the total as given. Nothing in this class adds PayAmtApplied into it or checks it
    ''' against PayRemainder.
    ''' </summary>
    Public Property TotalPaid() As Double

        Get

            Return m_TotalPaid

        End Get
        Set(ByVal Value As Double)
            m_TotalPaid = Value
        End Set
    End Property
    ''' <summary>
    ''' Reading and writing go through the Int16 field, so the enum's underlying values must fit in
    ''' Int16 for the round trip to hold.
    ''' </summary>
    Public Property PayMethod() As BQENUMS.DORVEDOR_PayMethod
        Get
            ' The Int16 is widened back to the enum. A stored number with no matching member is
            ' returned as that raw value.
            Return CType(m_payMethod, BQENUMS.DORVEDOR_PayMethod)
        End Get
        Set(ByVal value As BQENUMS.DORVEDOR_PayMethod)
            ' The pay method is held as Int16 and converted to and from the enum. Values outside
            ' the enum's members pass through unchanged.
            m_payMethod = CType(value, Int16)
        End Set
    End Property
    Public Property PayID() As Guid
        Get

            Return m_PayID

        End Get
        Set(ByVal Value As Guid)
            m_PayID = Value
        End Set
    End Property
    ''' <summary>
    ''' Any time of day passed in is kept. Only the field's default value drops the time part.
    ''' </summary>
    Public Property PayDate() As Date
        Get

            Return m_PayDate

        End Get
        Set(ByVal Value As Date)
            m_PayDate = Value
        End Set
    End Property
    Public Property PayAmtApplied() As Double
        Get

            Return m_PayAmtApplied

        End Get
        Set(ByVal Value As Double)
            m_PayAmtApplied = Value
        End Set
    End Property

    Public Property PayRemainder() As Double
        Get
            Return m_PayRemainder
        End Get
        Set(ByVal Value As Double)
            m_PayRemainder = Value
        End Set
    End Property
    Public Property PayRef() As String

        Get
            Return m_PayRef
        End Get
        Set(ByVal Value As String)
            m_PayRef = Value
        End Set
    End Property
    Public Property PayMemo() As String
        Get
            Return m_PayMemo
        End Get
        Set(ByVal Value As String)
            m_PayMemo = Value
        End Set
    End Property

    Public Property PayRetainer() As Double
        Get
            Return m_PayRetainer
        End Get
        Set(ByVal Value As Double)
            m_PayRetainer = Value
        End Set
    End Property


    ''' <summary>
    ''' ClientID, ProjectID and InvoiceNo start as empty strings. Their setters accept any string,
    ''' including Nothing, without checks.
    ''' </summary>
    Public Property ClientID() As String
        Get
            Return m_ClientID
        End Get
        Set(ByVal Value As String)
            m_ClientID = Value
        End Set
    End Property

    Public Property PayLateFee() As Double
        Get
            Return m_PayLateFee
        End Get
        Set(ByVal Value As Double)
            m_PayLateFee = Value
        End Set
    End Property

    Public Property ProjectID() As String
        Get
            Return m_ProjectID
        End Get
        Set(ByVal Value As String)
            m_ProjectID = Value
        End Set
    End Property
    Public Property InvoiceNo() As String
        Get
            Return m_InvoiceNo
        End Get
        Set(ByVal Value As String)
            m_InvoiceNo = Value
        End Set
    End Property
    Public Property PayEnteredBy() As String
        Get
            Return m_PayEnteredBy
        End Get
        Set(ByVal Value As String)
            m_PayEnteredBy = Value
        End Set
    End Property
    Public Property PayModifiedBy() As String
        Get
            Return m_PayModifiedBy
        End Get
        Set(ByVal Value As String)
            m_PayModifiedBy = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting this does not touch LastUpdated, and setting LastUpdated does not touch this; each
    ''' is updated only by its own setter.
    ''' </summary>
    Public Property PayLastModifiedOn() As String
        Get
            Return m_PayLastModifiedOn
        End Get
        Set(ByVal Value As String)
            m_PayLastModifiedOn = Value
        End Set
    End Property
    ''' <summary>
    ''' A plain Integer holder starting at 0. It is separate from PayID and its Guid.
    ''' </summary>
    Public Property PayOldID() As Integer
        Get
            Return m_PayOldID
        End Get
        Set(ByVal Value As Integer)
            m_PayOldID = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns Date.MinValue until a caller assigns a value. No setter in this class updates it
    ''' automatically.
    ''' </summary>
    Public Property LastUpdated() As Date
        Get
            Return m_LastUpdated
        End Get
        Set(ByVal value As Date)
            m_LastUpdated = value
        End Set
    End Property

    Public Property PayNotes() As String
        Get
            Return m_PayNotes
        End Get
        Set(ByVal value As String)
            m_PayNotes = value
        End Set
    End Property

    ''' <summary>
    ''' RetainagePayAmt is held apart from PayRetainer and PayAmtApplied, and no code here combines
    ''' them.
    ''' </summary>
    Public Property RetainagePayAmt() As Double
        Get
            Return m_RetainagePayAmt
        End Get
        Set(ByVal Value As Double)
            m_RetainagePayAmt = Value
        End Set
    End Property

    ''' <summary>
    ''' Any integer is accepted. This class gives no meaning to values other than the default 0.
    ''' </summary>
    Public Property IsLateFeeInvoice() As Integer
        Get
            Return m_IsLateFeeInvoice
        End Get
        Set(ByVal Value As Integer)
            m_IsLateFeeInvoice = Value
        End Set
    End Property
End Class
End Namespace
