' Stand-in for BQTimeLock2010.dll (licence, registration and evaluation keys), which can't be had here.
' The licence check stays in force: every call answers "not valid" and nothing is written.
Partial Module TimeLockRegLic

    ''' <summary>
    ''' -1 is none of 0 (licensed), 999 (evaluation) or 1000 (registered without a licence key), so the
    ''' caller takes the time lock as expired.
    ''' </summary>
    Private Function CheckTimeLockInternal(ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String, ByVal strAppName As String, ByVal lpszHelpFilePathName As String, ByVal lnHelpMapID As Integer, ByVal nFromUserManag As Integer) As Integer
        Return -1
    End Function

    ''' <summary>Callers take 0 as a valid key; -1 refuses it.</summary>
    Public Function IsRegKeyOK(ByVal strRegKey As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
        Return -1
    End Function

    ''' <summary>Callers take 0 as a valid key for that number of users; -1 refuses every count.</summary>
    Public Function IsLicKeyOk(ByVal strLicKey As String, ByVal strNUsers As String, ByVal strCoName As String, ByVal strProdCode As String, ByVal strAppendChars As String) As Integer
        Return -1
    End Function

    ''' <summary>Callers take 0 as the key written; -1 writes nothing.</summary>
    Public Function gf_WriteRegKey(ByVal strRegKey As String, ByVal strAppCode As String, ByVal strAppendChars As String) As Integer
        Return -1
    End Function

    ''' <summary>-1 registers no evaluation.</summary>
    Public Function RegisterEval(ByVal strEvalKey As String, ByVal strAppCode As String, ByVal strAppChars As String) As Integer
        Return -1
    End Function

End Module
