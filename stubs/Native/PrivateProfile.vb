' Stand-in for kernel32's GetPrivateProfileStringA and WritePrivateProfileStringA (the Windows ini file
' calls), which Linux does not have: reads and writes the ini file itself. Sections and keys ignore case;
' backslashes in the path are taken as '/'.
Partial Module TimeLockRegLic

    ''' <summary>
    ''' Copies the key's value, or lpDefault when there is none, into lpReturnedString as a buffer of
    ''' nSize characters ending in nulls, and returns the number of characters copied.
    ''' </summary>
    Public Function GetPrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByRef lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Dim lo_Lines As List(Of String) = fo_ReadIni(lpFileName)
        Dim li_Key As Integer = fi_FindKey(lo_Lines, fi_FindSection(lo_Lines, lpApplicationName), lpKeyName)
        Dim ls_Value As String = If(lpDefault, "")

        If li_Key >= 0 Then
            ls_Value = lo_Lines(li_Key).Substring(lo_Lines(li_Key).IndexOf("=") + 1).Trim
            If ls_Value.Length > 1 AndAlso (ls_Value.StartsWith("""") AndAlso ls_Value.EndsWith("""") OrElse ls_Value.StartsWith("'") AndAlso ls_Value.EndsWith("'")) Then
                ls_Value = ls_Value.Substring(1, ls_Value.Length - 2)
            End If
        End If
        If nSize < 1 Then Return 0
        If ls_Value.Length > nSize - 1 Then ls_Value = ls_Value.Substring(0, nSize - 1)
        lpReturnedString = ls_Value.PadRight(nSize, Chr(0))
        Return ls_Value.Length
    End Function

    ''' <summary>
    ''' Sets the key to lpString, adding the file, section or key when absent; a Nothing lpString deletes
    ''' the key. Returns 1 on success, 0 on failure.
    ''' </summary>
    Public Function WritePrivateProfileString(ByVal lpApplicationName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        Try
            Dim lo_Lines As List(Of String) = fo_ReadIni(lpFileName)
            Dim li_Section As Integer = fi_FindSection(lo_Lines, lpApplicationName)
            If li_Section < 0 Then
                If lpString Is Nothing Then Return 1
                lo_Lines.Add("[" & lpApplicationName & "]")
                li_Section = lo_Lines.Count - 1
            End If

            Dim li_Key As Integer = fi_FindKey(lo_Lines, li_Section, lpKeyName)
            If lpString Is Nothing Then
                If li_Key >= 0 Then lo_Lines.RemoveAt(li_Key)
            ElseIf li_Key >= 0 Then
                lo_Lines(li_Key) = lo_Lines(li_Key).Substring(0, lo_Lines(li_Key).IndexOf("=") + 1) & lpString
            Else
                Dim li_End As Integer = li_Section + 1
                Do While li_End < lo_Lines.Count AndAlso Not lo_Lines(li_End).Trim.StartsWith("[")
                    li_End += 1
                Loop
                Do While li_End > li_Section + 1 AndAlso lo_Lines(li_End - 1).Trim = ""
                    li_End -= 1
                Loop
                lo_Lines.Insert(li_End, lpKeyName & "=" & lpString)
            End If

            File.WriteAllLines((lpFileName & "").Replace("\", "/"), lo_Lines)
            Return 1
        Catch ex As Exception
            Return 0
        End Try
    End Function

    Private Function fo_ReadIni(ByVal ps_FileName As String) As List(Of String)
        ps_FileName = (ps_FileName & "").Replace("\", "/")
        If File.Exists(ps_FileName) Then Return New List(Of String)(File.ReadAllLines(ps_FileName))
        Return New List(Of String)
    End Function

    Private Function fi_FindSection(ByVal po_Lines As List(Of String), ByVal ps_Section As String) As Integer
        Return po_Lines.FindIndex(Function(l) String.Equals(l.Trim, "[" & ps_Section & "]", StringComparison.OrdinalIgnoreCase))
    End Function

    Private Function fi_FindKey(ByVal po_Lines As List(Of String), ByVal pi_Section As Integer, ByVal ps_Key As String) As Integer
        If pi_Section < 0 Then Return -1
        For li_Line As Integer = pi_Section + 1 To po_Lines.Count - 1
            If po_Lines(li_Line).Trim.StartsWith("[") Then Exit For
            Dim li_Equals As Integer = po_Lines(li_Line).IndexOf("=")
            If li_Equals > 0 AndAlso String.Equals(po_Lines(li_Line).Substring(0, li_Equals).Trim, ps_Key, StringComparison.OrdinalIgnoreCase) Then Return li_Line
        Next
        Return -1
    End Function

End Module
