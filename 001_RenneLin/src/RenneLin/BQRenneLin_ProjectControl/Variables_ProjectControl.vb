' Holds the settings shared by the project-control classes: connection details, project and
' employee filters, a billing flag, paging values and a status string passed between controls.
' Every setting is a Protected field behind a property, so derived classes can read the fields
' directly. One OleDb connection object lives as long as the instance. GetConnection opens it on
' demand and CloseDBConnection closes it, so callers pair the two around their database work. The
' connection string is copied into that connection only while the connection's own string is still
' empty.
Imports System.Data.OleDb
Imports RenneLin.BQENUMS

Namespace RenneLin.BQRenneLin_ProjectControl

Public Class Variables_ProjectControl

#Region "Property Variables"

    ' These are TimeControl WebServer properties
    Protected _ConnectionString As String = String.Empty
    Protected _ProjectID As String = String.Empty
    Protected _EmployeeID As String = String.Empty

    Protected _Billable As Int16 = 0
    Protected _ShowOnlyAssigned As Boolean = False
    Protected _ShowOnlyUnAssigned As Boolean = False

    Protected _DatabaseType As DORVEDOR_DataBaseType = DORVEDOR_DataBaseType.MSAccess

    ' Paging variables.
    Protected _CurrentPage As Int16 = 0
    Protected _PageSize As Int16 = 10
    Protected _MaxRecords As Integer = 1000
    Protected _SqlQuery As String = String.Empty
    Protected _GetAllRows As Boolean = True

    ''' <summary>
    ''' Created once per instance and handed out by GetConnection each time, so every caller shares
    ''' this same connection object.
    ''' </summary>
    Protected oledbConn As New System.Data.OleDb.OleDbConnection

    ' Passes status info through the controls
    Protected _ControlStatus As String = String.Empty

    ' If the flag equals 1 then ALL Projects are viewed by the user. Otherwise, the contractor will
    ' only see the projects tagged with the ability to be seen by contractors (BQProjects.Contractor = 1)
    Protected _ViewAllProjects As Int16 = 1

#End Region

#Region "Public Properties"

    Public Property ControlStatus() As String
        Get
            Return _ControlStatus
        End Get
        Set(ByVal Value As String)
            _ControlStatus = Value
        End Set
    End Property

    Public Property ViewAllProject() As Int16
        Get
            Return _ViewAllProjects
        End Get
        Set(ByVal Value As Int16)
            _ViewAllProjects = Value
        End Set
    End Property

    Public Property GetAllRows() As Boolean
        Get
            Return _GetAllRows
        End Get
        Set(ByVal Value As Boolean)
            _GetAllRows = Value
        End Set
    End Property
    
    Public ReadOnly Property QueryString() As String
        Get
            Return _SqlQuery
        End Get
    End Property

    Public Property CurrentPage() As Int16
        Get
            Return _CurrentPage
        End Get
        Set(ByVal Value As Int16)
            _CurrentPage = Value
        End Set
    End Property

    Public Property PageSize() As Int16
        Get
            Return _PageSize
        End Get
        Set(ByVal Value As Int16)
            _PageSize = Value
        End Set
    End Property

    Public Property Billable() As Int16
        Get
            Return _Billable
        End Get
        Set(ByVal Value As Int16)
            _Billable = Value
        End Set
    End Property

    Public Property MaximumRecords() As Integer
        Get
            Return _MaxRecords
        End Get
        Set(ByVal Value As Integer)
            ' A zero cap is replaced by the default, so setting 0 stores 1000. Negative values are
            ' stored as given.
            If Value = 0 Then Value = 1000
            _MaxRecords = Value
        End Set
    End Property

    Public Property ConnectionString() As String
        Get
            Return _ConnectionString
        End Get
        Set(ByVal Value As String)
            _ConnectionString = Value
        End Set
    End Property

    Public Property ProjectID() As String
        Get
            Return _ProjectID
        End Get
        Set(ByVal Value As String)
            _ProjectID = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only, so the flag can be read back only through the protected field, by this class or
    ''' a derived one.
    ''' </summary>
    Public WriteOnly Property ShowOnlyUnAssigned() As Boolean
        Set(ByVal Value As Boolean)
            _ShowOnlyUnAssigned = Value
        End Set
    End Property

    Public WriteOnly Property ShowOnlyAssigned() As Boolean
        Set(ByVal Value As Boolean)
            _ShowOnlyAssigned = Value
        End Set
    End Property

    Public Property DatabaseType() As DORVEDOR_DataBaseType
        Get
            Return _DatabaseType
        End Get
        Set(ByVal Value As DORVEDOR_DataBaseType)
            _DatabaseType = Value
        End Set
    End Property

    Public Property EmployeeID() As String
        Get
            Return _EmployeeID
        End Get
        Set(ByVal Value As String)
            _EmployeeID = Value
        End Set
    End Property
#End Region
#Region "Public Functions and Subs"

    Public Function GetConnection() As OleDbConnection

        ' Because the copy happens only while the connection's string is empty, changing
        ' ConnectionString after the first call does not reach this connection.
        If oledbConn.ConnectionString = String.Empty Then
            oledbConn.ConnectionString = _ConnectionString
        End If

        Try
            ' A connection that is already open is returned as is, so repeated calls do not reopen
            ' it.
            If oledbConn.State = ConnectionState.Closed Then
                oledbConn.Open()
            End If
            Return oledbConn
        Catch ex As Exception
            Return Nothing
        Finally

        End Try

    End Function

    Public Sub CloseDBConnection()
        If Not oledbConn Is Nothing Then
            ' Only an open connection is closed. A connection in any other state is left
            ' untouched, and the object itself stays available for a later GetConnection.
            If oledbConn.State = ConnectionState.Open Then
                oledbConn.Close()
                Return
            End If
        End If

    End Sub

#End Region
End Class

End Namespace
