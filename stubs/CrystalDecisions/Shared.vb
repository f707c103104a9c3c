' Stand-in for the Crystal Reports renderer: CrystalDecisions.Shared, the logon and export settings the code sets.
Namespace CrystalDecisions.[Shared]

    Public Class ConnectionInfo
        Public Property ServerName As String
        Public Property Password As String
    End Class

    Public Class TableLogOnInfo
        Public Property ConnectionInfo As New ConnectionInfo
    End Class

    Public Enum ExportDestinationType
        DiskFile
    End Enum

    ''' <summary>
    ''' Numbered 0 to 2 here, unlike the real enum, where these three sit further along, so their
    ''' integer values differ.
    ''' </summary>
    Public Enum ExportFormatType
        WordForWindows
        Excel
        PortableDocFormat
    End Enum

    Public Class DiskFileDestinationOptions
        Public Property DiskFileName As String
    End Class

    Public Class PdfFormatOptions
    End Class

    Public Class ExcelFormatOptions
    End Class

    Public Class PdfRtfWordFormatOptions
    End Class

    Public Class ExportOptions
        Public Property ExportDestinationOptions As Object
        Public Property ExportDestinationType As ExportDestinationType
        Public Property ExportFormatType As ExportFormatType

        Public Shared Function CreateDiskFileDestinationOptions() As DiskFileDestinationOptions
            Return New DiskFileDestinationOptions
        End Function

        Public Shared Function CreatePdfFormatOptions() As PdfFormatOptions
            Return New PdfFormatOptions
        End Function

        Public Shared Function CreateExcelFormatOptions() As ExcelFormatOptions
            Return New ExcelFormatOptions
        End Function

        Public Shared Function CreatePdfRtfWordFormatOptions() As PdfRtfWordFormatOptions
            Return New PdfRtfWordFormatOptions
        End Function
    End Class

End Namespace
