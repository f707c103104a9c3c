' Stand-in for the Crystal Reports renderer: CrystalDecisions.ReportAppServer, the report's tables and their
' fields as the in-process report server shows them.
Namespace CrystalDecisions.ReportAppServer.ClientDoc

    Public Class ISCDReportClientDocument
        Public ReadOnly Property DatabaseController As New Controllers.DatabaseController
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.Controllers

    Public Class DatabaseController
        Public ReadOnly Property Database As New DataDefModel.Database
    End Class

End Namespace

Namespace CrystalDecisions.ReportAppServer.DataDefModel

    Public Enum CrFieldDisplayNameTypeEnum
        crFieldDisplayNameName
    End Enum

    Public Enum CeLocale
        ceLocaleEnglishUS
    End Enum

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class Tables
        Inherits List(Of Table)

        ''' <summary>The table's index, or -1 when the report has no table of that name.</summary>
        Public Function FindByAlias(ByVal [alias] As String) As Integer
            Return FindIndex(Function(t) String.Equals(t.Name, [alias], StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Table
        Friend Property Name As String
        Public ReadOnly Property DataFields As New Fields
    End Class

    Public Class Fields
        Inherits List(Of String)

        ''' <summary>The field's index, or -1 when the table has no field of that name.</summary>
        Public Overloads Function Find(ByVal name As String, ByVal displayNameType As CrFieldDisplayNameTypeEnum, ByVal locale As CeLocale) As Integer
            Return FindIndex(Function(f) String.Equals(f, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

End Namespace
