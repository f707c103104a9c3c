' Stand-in for the Crystal Reports renderer: CrystalDecisions.CrystalReports.Engine. A report file here is
' plain text, one report field a line as Table.Field (or {Table.Field}, or a table name alone). The report
' keeps what the code feeds it (report file, parameters, selection formula) and exports it as a plain
' document: PDF as a text PDF, Excel and Word as HTML.
Namespace CrystalDecisions.CrystalReports.Engine

    Public Class ReportDocument

        Private fs_FileName As String = ""
        Private ReadOnly fo_Parameters As New Dictionary(Of String, Object)

        Public ReadOnly Property Database As New Database
        Public ReadOnly Property DataDefinition As New DataDefinition

        ''' <summary>The report file as Load was given it.</summary>
        Public ReadOnly Property FileName As String = ""

        ''' <summary>Throws when the file is missing, as the real Load does.</summary>
        Public Sub Load(ByVal filename As String)
            _FileName = filename
            fs_FileName = filename.Replace("\", "/")
            Database.Tables.Clear()
            For Each ls_Line As String In File.ReadAllLines(fs_FileName)
                Dim ls_Name() As String = ls_Line.Trim.Trim("{"c, "}"c).Split("."c)
                If ls_Name(0) = "" Then Continue For
                Dim lo_Table As Table = Database.Tables.Find(Function(t) String.Equals(t.Name, ls_Name(0), StringComparison.OrdinalIgnoreCase))
                If lo_Table Is Nothing Then
                    lo_Table = New Table(ls_Name(0))
                    Database.Tables.Add(lo_Table)
                End If
                If ls_Name.Length > 1 Then lo_Table.Fields.Add(ls_Name(1))
            Next
        End Sub

        ''' <summary>
        ''' Each read builds a fresh copy of the tables and fields, so changes made through it never
        ''' reach this report, unlike the real engine, whose client document edits the loaded report
        ''' itself.
        ''' </summary>
        Public ReadOnly Property ReportClientDocument As ReportAppServer.ClientDoc.ISCDReportClientDocument
            Get
                Dim lo_Document As New ReportAppServer.ClientDoc.ISCDReportClientDocument
                For Each lo_Table As Table In Database.Tables
                    Dim lo_RasTable As New ReportAppServer.DataDefModel.Table With {.Name = lo_Table.Name}
                    lo_RasTable.DataFields.AddRange(lo_Table.Fields)
                    lo_Document.DatabaseController.Database.Tables.Add(lo_RasTable)
                Next
                Return lo_Document
            End Get
        End Property

        ''' <summary>
        ''' Any name is kept, even one the report does not define, where the real engine throws; a
        ''' later value for the same name replaces the earlier one.
        ''' </summary>
        Public Sub SetParameterValue(ByVal name As String, ByVal val As Object)
            fo_Parameters(name) = val
        End Sub

        ''' <summary>The stand-in reads no database.</summary>
        Public Sub VerifyDatabase()
        End Sub

        Public Sub Export(ByVal options As [Shared].ExportOptions)
            File.WriteAllBytes(CType(options.ExportDestinationOptions, [Shared].DiskFileDestinationOptions).DiskFileName.Replace("\", "/"), fb_Export(options.ExportFormatType))
        End Sub

        Public Sub ExportToHttpResponse(ByVal formatType As [Shared].ExportFormatType, ByVal response As System.Web.HttpResponse, ByVal asAttachment As Boolean, ByVal attachmentName As String)
            response.ClearContent()
            response.ContentType = If(formatType = [Shared].ExportFormatType.PortableDocFormat, "application/pdf", If(formatType = [Shared].ExportFormatType.Excel, "application/vnd.ms-excel", "application/msword"))
            If asAttachment Then response.AddHeader("Content-Disposition", "attachment; filename=" & attachmentName & If(formatType = [Shared].ExportFormatType.PortableDocFormat, ".pdf", If(formatType = [Shared].ExportFormatType.Excel, ".xls", ".doc")))
            response.BinaryWrite(fb_Export(formatType))
            response.End()
        End Sub

        ''' <summary>
        ''' Only forgets the parameters; the file name, tables and selection formula stay, so the
        ''' report can still be exported after Close.
        ''' </summary>
        Public Sub Close()
            fo_Parameters.Clear()
        End Sub

        Public Sub Dispose()
            Close()
        End Sub

        ''' <summary>The title, the selection formula and the parameters, one line each.</summary>
        Private Function fo_HeadLines() As List(Of String)
            Dim lo_Lines As New List(Of String) From {Path.GetFileNameWithoutExtension(fs_FileName)}
            If DataDefinition.RecordSelectionFormula <> "" Then lo_Lines.Add("Selection: " & DataDefinition.RecordSelectionFormula)
            For Each lo_Parameter As KeyValuePair(Of String, Object) In fo_Parameters
                Dim lo_Values As New List(Of String)
                If TypeOf lo_Parameter.Value Is Array Then
                    For Each lo_Value As Object In CType(lo_Parameter.Value, Array)
                        lo_Values.Add(Convert.ToString(lo_Value))
                    Next
                Else
                    lo_Values.Add(Convert.ToString(lo_Parameter.Value))
                End If
                lo_Lines.Add(lo_Parameter.Key & ": " & String.Join(", ", lo_Values))
            Next
            Return lo_Lines
        End Function

        Private Function fs_HtmlBody() As String
            Dim lo_Html As New StringBuilder
            Dim lo_Head As List(Of String) = fo_HeadLines()
            lo_Html.Append("<h3>" & System.Net.WebUtility.HtmlEncode(lo_Head(0)) & "</h3>")
            For li_Line As Integer = 1 To lo_Head.Count - 1
                lo_Html.Append("<p>" & System.Net.WebUtility.HtmlEncode(lo_Head(li_Line)) & "</p>")
            Next
            Return lo_Html.ToString
        End Function

        Private Function fb_Export(ByVal formatType As [Shared].ExportFormatType) As Byte()
            If formatType <> [Shared].ExportFormatType.PortableDocFormat Then
                Return Encoding.UTF8.GetBytes("<html><head><meta charset=""utf-8""></head><body>" & fs_HtmlBody() & "</body></html>")
            End If

            Dim lo_Lines As List(Of String) = fo_HeadLines()

            ' One page of 60 lines each in Courier; every character is one byte (Latin-1), so string
            ' lengths are byte offsets.
            Dim li_Pages As Integer = (lo_Lines.Count + 59) \ 60
            Dim lo_Objects As New List(Of String) From {"<< /Type /Catalog /Pages 2 0 R >>", "", "<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>"}
            Dim ls_Kids As String = ""
            For li_Page As Integer = 0 To li_Pages - 1
                Dim lo_Text As New StringBuilder("BT /F1 9 Tf 30 810 Td 12 TL")
                For li_Line As Integer = li_Page * 60 To Math.Min(lo_Lines.Count, li_Page * 60 + 60) - 1
                    lo_Text.Append(" (" & lo_Lines(li_Line).Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
                Next
                lo_Text.Append(" ET")
                ls_Kids &= (lo_Objects.Count + 1) & " 0 R "
                lo_Objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (lo_Objects.Count + 2) & " 0 R >>")
                lo_Objects.Add("<< /Length " & lo_Text.Length & " >>" & vbLf & "stream" & vbLf & lo_Text.ToString & vbLf & "endstream")
            Next
            lo_Objects(1) = "<< /Type /Pages /Kids [" & ls_Kids & "] /Count " & li_Pages & " >>"

            Dim lo_Pdf As New StringBuilder("%PDF-1.4" & vbLf)
            Dim lo_Xref As New StringBuilder("xref" & vbLf & "0 " & (lo_Objects.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For li_Object As Integer = 0 To lo_Objects.Count - 1
                lo_Xref.Append(lo_Pdf.Length.ToString("0000000000") & " 00000 n " & vbLf)
                lo_Pdf.Append((li_Object + 1) & " 0 obj" & vbLf & lo_Objects(li_Object) & vbLf & "endobj" & vbLf)
            Next
            Dim li_Xref As Integer = lo_Pdf.Length
            lo_Pdf.Append(lo_Xref.ToString & "trailer << /Size " & (lo_Objects.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & li_Xref & vbLf & "%%EOF" & vbLf)
            Return Encoding.GetEncoding(28591).GetBytes(lo_Pdf.ToString)
        End Function

    End Class

    Public Class DataDefinition
        Public Property RecordSelectionFormula As String = ""
    End Class

    Public Class Database
        Public ReadOnly Property Tables As New Tables
    End Class

    Public Class Tables
        Inherits List(Of Table)
    End Class

    Public Class Table
        Friend ReadOnly Fields As New List(Of String)
        Private fo_LogOnInfo As New [Shared].TableLogOnInfo

        Friend Sub New(ByVal ps_Name As String)
            Name = ps_Name
        End Sub

        Public ReadOnly Property Name As String

        Public ReadOnly Property LogOnInfo As [Shared].TableLogOnInfo
            Get
                Return fo_LogOnInfo
            End Get
        End Property

        ''' <summary>
        ''' Only replaces the stored object; unlike the real engine no connection is made or
        ''' checked, and LogOnInfo then returns this same object.
        ''' </summary>
        Public Sub ApplyLogOnInfo(ByVal logonInfo As [Shared].TableLogOnInfo)
            fo_LogOnInfo = logonInfo
        End Sub
    End Class

End Namespace
