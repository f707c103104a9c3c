''' <summary>
''' Module-level values are shared by every caller in the process, and each license check overwrites
''' them.
''' </summary>
Partial Module TimeLockRegLic

    Public gs_ProdCode As String
    ''' <summary>
    ''' Holds ENT, PRO, BAS or LITE once a check has set it; the unlicensed fallback also sets ENT.
    ''' </summary>
    Public gs_ProdFlavor As String
    Public gs_ProdName As String
    Public gs_ProdAppendChars As String
    Public gvi_NumOfPaidUsers As Int16
    Public gs_Lickey     As String

    '  ================================================================
    '  ==  Module Name:     BasQuery Time Lock Registration Module  ==
    '  ================================================================
    '
    '     Declarations required for the calls specific to this module.
    '

    Public Declare Function GetDBConnectString Lib "BQConnection2010.dll" (ByVal strAppTitle As String, ByVal strAppPath As String, ByVal strConnectionString As String, ByVal strDBFilePath As String, ByVal strErrMsg As String, ByVal strRegKeySearched As String) As Integer

    ' WS Settings routines

    ''' <summary>
    ''' The A entry points take ANSI strings; lpReturnedString must be a pre-sized buffer because
    ''' Windows writes the value into it.
    ''' </summary>
    ''' <summary>
    ''' Passing 0 as the key sends a null pointer, which makes Windows return every key name in the
    ''' section, separated by null characters.
    ''' </summary>
    Public Declare Function GetPrivateProfileString Lib "kernel32" Alias "GetPrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
    ''' <summary>
    ''' With the Integer form, 0 sends a null pointer: a null key deletes the whole section, and a
    ''' null value deletes the key.
    ''' </summary>
    Public Declare Function WritePrivateProfileString Lib "kernel32" Alias "WritePrivateProfileStringA" (ByVal lpApplicationName As String, ByVal lpKeyName As Integer, ByVal lpString As Integer, ByVal lpFileName As String) As Integer

    Public Function gf_CheckTimeLock(ByVal pls_CoName As String, _
         ByVal pls_ProdCode As String, _
         ByVal pls_ProdName As String, _
         ByVal pls_ProdAppendChar As String) As Integer

        Dim li_Result As Integer
        Dim ls_NumUsers As String

        Try
            li_Result = -1
            ls_NumUsers = ""

            li_Result = CheckTimeLockInternal(pls_CoName, pls_ProdCode, pls_ProdAppendChar, pls_ProdName, ls_NumUsers, 45, 0)
            Return li_Result
        Catch ex As Exception
            Dim i As String = ex.Message
        End Try
    End Function

    ' Name gf_CheckLicensing
    '
    '   Purpose: Checks the RenneLin license key entries for the Enterprise, Professional
    '            and Basic flavors of the product and fills in the global product variables.
    '
    '    NOTE: Returns 0 if a valid license key was found, or returns 1 if none was found;
    '          in that case the Enterprise flavor is set with zero paid users.
    '
    Public Function gf_CheckLicensing(ByVal pls_Connection As OleDb.OleDbConnection, _
            ByVal pls_CoName As String, _
            ByVal pls_PrimaryProdCode As String, _
            ByVal pls_PrimaryProdName As String, _
            ByVal pls_ProdAppendChar As String, _
            Optional ByVal pLicKey As String = "") As Integer

        Dim ls_TimeLockProdCode As String
        Dim ls_ProductCode As String
        Dim ls_BasicProdCode As String
        Dim ls_LiteProdCode As String

        Try
            ' Cleared first so a key from an earlier call never survives into this one.
            gs_Lickey = ""

            gs_ProdAppendChars = pls_ProdAppendChar

            ' The one-letter suffix picks the edition code; gf_ValidateLicenseKey maps E, P, B and
            ' L back to ENT, PRO, BAS and LITE.
            ls_TimeLockProdCode = pls_PrimaryProdCode & "E"
            ls_ProductCode = pls_PrimaryProdCode & "P"
            ls_BasicProdCode = pls_PrimaryProdCode & "B"
            ls_LiteProdCode = pls_PrimaryProdCode & "L"

            Dim li_LicResult As Int16 = 999
            Dim i As Int16 = 0
            Dim s As String = ""

            ' ===============================================  Enterprise Portion
            ' First check to see if we have a license key in the db, if not use the one that was passed via registry
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                s = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_TimeLockProdCode, "'", "''") & "';"
                gs_Lickey = ControlHoursChecker.gf_ExecuteQueryScalar(s, pls_Connection)
            End If
            ' An empty key skips this edition's scan and moves on to the next one.
            If gs_Lickey <> "" Then

                ' The paid-user count is not read from the key; it is found by trying counts 1 to
                ' 5000 until the library accepts one. A 25-user key takes 25 calls, while a key
                ' that fits no count costs 5000 calls for this edition.
                i = 1
                Do While i <= 5000
                    li_LicResult = IsLicKeyOk(gs_Lickey, CStr(i), pls_CoName, ls_TimeLockProdCode, gs_ProdAppendChars)
                    If li_LicResult = 0 Then

                        gvi_NumOfPaidUsers = CShort(i)

                        ' ENTERPRISE VERSION
                        gs_ProdFlavor = "ENT"
                        gs_ProdCode = ls_TimeLockProdCode
                        gs_ProdName = pls_PrimaryProdName & " Enterprise"

                        Return 0
                    End If
                    ' At 5000 the next value, 5001, still fits Int16, so the loop ends without
                    ' overflow.
                    i = CShort(i + 1)
                Loop
            End If

            ' ===============================================  Professional Portion
            ' First check to see if we have a license key in the db, if not use the one that was passed via registry
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                s = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_ProductCode, "'", "''") & "';"
                gs_Lickey = ControlHoursChecker.gf_ExecuteQueryScalar(s, pls_Connection)
            End If
            If gs_Lickey <> "" Then

                i = 1
                Do While i <= 5000
                    li_LicResult = IsLicKeyOk(gs_Lickey, CStr(i), pls_CoName, ls_ProductCode, gs_ProdAppendChars)
                    If li_LicResult = 0 Then

                        gvi_NumOfPaidUsers = CShort(i)

                        gs_ProdFlavor = "PRO"
                        gs_ProdCode = ls_ProductCode
                        gs_ProdName = pls_PrimaryProdName & " Pro"

                        Return 0
                    End If
                    i = CShort(i + 1)
                Loop
            End If

            ' ===============================================  Basic Portion
            ' First check to see if we have a license key in the db, if not use the one that was passed via registry
            If pLicKey <> "" Then
                gs_Lickey = pLicKey
            Else
                s = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(ls_BasicProdCode, "'", "''") & "';"
                gs_Lickey = ControlHoursChecker.gf_ExecuteQueryScalar(s, pls_Connection)
            End If
            If gs_Lickey <> "" Then
                i = 1
                Do While i <= 5000
                    li_LicResult = IsLicKeyOk(gs_Lickey, CStr(i), pls_CoName, ls_BasicProdCode, gs_ProdAppendChars)
                    If li_LicResult = 0 Then

                        gvi_NumOfPaidUsers = CShort(i)

                        gs_ProdFlavor = "BAS"
                        gs_ProdCode = ls_BasicProdCode
                        gs_ProdName = pls_PrimaryProdName & " Basic"

                        Return 0
                    End If
                    i = CShort(i + 1)
                Loop
            End If

            ' ===============================================  No valid license found
            If li_LicResult <> 0 Then
                ' Default in the enterprise flavor with no paid users
                gvi_NumOfPaidUsers = 0
                ' Reaching this point means no edition validated. The fallback still names
                ' Enterprise, so callers must use the return value of 1, not the flavor, to tell
                ' an unlicensed install from a licensed one.
                gs_ProdFlavor = "ENT"
                gs_ProdCode = pls_PrimaryProdCode & "E"
                gs_ProdName = pls_PrimaryProdName & " Enterprise"
                Return 1

            End If

            Return 0


        Catch ex As Exception

        End Try


    End Function


    ' Name gf_ValidateAndSaveRegKey
    '
    ' Purpose: Checks if the registration key is valid.
    '         If the registration key is OK then the key is saved.
    ' Returns: 0 - if reg key is OK
    '          1 - if problem saving the key
    '         -1 - if the key is invalid
    '
    Public Function gf_ValidateAndSaveRegKey(ByVal pls_RegistrationKeys As String, _
            ByVal pls_CoName As String, ByVal pls_ProdCode As String, ByVal pls_ProdAppendChar As String) As Integer

        ' The key is passed to gf_WriteRegKey only after the library accepts it; a rejected key
        ' gives -1 without any write.
        If IsRegKeyOK(pls_RegistrationKeys, pls_CoName, pls_ProdCode, pls_ProdAppendChar) = 0 Then

            If gf_WriteRegKey(pls_RegistrationKeys, pls_ProdCode, pls_ProdAppendChar) = 0 Then
                Return 0
            Else
                Return 1
            End If

        End If

        Return -1

    End Function
    '
    ' Name gf_ValidateLicenseKey
    '
    ' Purpose: Checks if the license key is valid for the given product code.
    '          Returns -1 if the key is valid, otherwise 0.

    Public Function gf_ValidateLicenseKey(ByVal pls_Connection As OleDb.OleDbConnection, _
            ByVal pls_CoName As String, ByVal pls_ProdCode As String, _
            ByVal pls_ProdName As String, ByVal pls_ProdAppendChar As String, _
            ByVal pls_LicenseKey As String) As Integer

        Dim s As String  ' support string

        Try

            ' An empty argument means the key stored for this product code is looked up instead.
            If pls_LicenseKey = "" Then
                s = "SELECT LicKey FROM BQLicense WHERE ProductCode = '" & Replace(pls_ProdCode, "'", "''") & "';"
                gs_Lickey = ControlHoursChecker.gf_ExecuteQueryScalar(s, pls_Connection)
            Else
                gs_Lickey = pls_LicenseKey
            End If


            If gs_Lickey <> "" Then
                Dim li_ExpResult As Integer
                ' Unlike gf_CheckLicensing, counting starts at 0 and stops at 500, so a key for
                ' more than 500 users is not matched here.
                Dim li_Counter As Short = 0

                'Use the counter to check if we have any license key up to 500 users if needed
                Do While li_Counter <= 500

                    ' The global gs_ProdAppendChars is used instead of pls_ProdAppendChar, so the
                    ' value last stored by gf_CheckLicensing applies.
                    li_ExpResult = IsLicKeyOk(gs_Lickey, CStr(li_Counter), pls_CoName, pls_ProdCode, gs_ProdAppendChars)

                    If li_ExpResult = 0 Then

                        gvi_NumOfPaidUsers = li_Counter
                        gs_ProdCode = pls_ProdCode
                        gs_ProdName = pls_ProdName

                        Dim ls_TempCode As String
                        ' The flavor comes from the last letter of the product code; any other
                        ' letter leaves gs_ProdFlavor as it was.
                        ls_TempCode = gs_ProdCode.Substring(gs_ProdCode.Length - 1, 1)

                        Select Case ls_TempCode.ToUpper
                            Case "E"
                                ' ENTERPRISE VERSION
                                gs_ProdFlavor = "ENT"
                            Case "P"
                                ' PROFESSIONAL VERSION
                                gs_ProdFlavor = "PRO"
                            Case "B"
                                ' BASIC VERSION
                                gs_ProdFlavor = "BAS"
                            Case "L"
                                ' LITE VERSION
                                gs_ProdFlavor = "LITE"
                        End Select

                        ' True converts to -1 as an Integer, which is the valid-key result the
                        ' header describes.
                        Return True

                    End If

                    li_Counter += 1

                Loop

            End If

            Return 0

        Catch ex As Exception
        End Try


    End Function


    ' Name: IsRegKeyOK function
    ' This function is to check the Registry key by simply calling the IsRegKeyOK
    ' function and passing the arguments
    Public Function gf_IsRegKeyOK(ByVal pls_RegKey As String, _
        ByVal pls_CoName As String, _
        ByVal pls_ProdCode As String, _
        ByVal pls_ProdAppendChar As String) As Boolean

        Dim li_IsRegKeyOk As Integer

        li_IsRegKeyOk = IsRegKeyOK(pls_RegKey, pls_CoName, pls_ProdCode, pls_ProdAppendChar)

        If li_IsRegKeyOk = 0 Then
            Return True
        Else
            Return False
        End If


    End Function


    'The WriteSettings function writes an item to the ini file
    Public Function ff_WriteSettings(ByRef Form_Renamed As String, ByRef item As String, ByRef value As String, ByRef path As String)

        Dim l_Temp As Object

        ' Windows returns nonzero on success and 0 on failure; the value is passed back unchanged.
        l_Temp = WritePrivateProfileString(Form_Renamed, item, value, path)

        If l_Temp <> 1 Then

        End If

        Return l_Temp

    End Function

    Public Function ff_GetSettings(ByVal AppName As String, ByVal KeyName As String, ByVal filename As String) As String

        Dim s_DefaultValue As String            'Default Value of the variable
        Dim s_FilledVariable As String          'This holds the information extracted from the INI file
        Dim l_Position As Integer

        ' Windows writes at most 254 characters plus a terminating null into this buffer, so
        ' longer values come back cut off.
        s_FilledVariable = New String(Chr(0), 255)      'Creates a space of 255 chars - FilledVariable
        s_DefaultValue = ""                             'This gets assigned to the variable if nothing is found
        l_Position = GetPrivateProfileString(AppName, KeyName, s_DefaultValue, s_FilledVariable, Len(s_FilledVariable), filename)
        ' Trimming also drops the unused null padding, since every character up to code 32 counts
        ' as blank. "abc" read into the 255-char buffer comes back as "abc", and a missing key
        ' gives an empty string.
        s_FilledVariable = MyTrim(s_FilledVariable)

        ff_GetSettings = s_FilledVariable

    End Function

    Public Function MyTrim(ByVal inString As String) As String

        MyTrim = MyRTrim(MyLTrim(inString))

    End Function

    Public Function MyRTrim(ByVal inString As String) As String

        Dim ix As Integer

        ' Scans back from the end past every character with code 32 or less, which covers spaces,
        ' tabs, line breaks and nulls; "ab " & Chr(0) gives "ab".
        ix = Len(inString)

        If (ix > 0) Then
            'Some data is here

            While (Asc(Mid(inString, ix, 1)) <= 32)
                ix = ix - 1
                If (ix = 0) Then
                    'End up with a string of spaces. Not what we need
                    MyRTrim = String.Empty
                    Exit Function
                End If
            End While

            MyRTrim = Left(inString, ix)

        Else
            'No data is present. Empty
            MyRTrim = String.Empty
        End If

    End Function

    Public Function MyLTrim(ByVal inString As String) As String

        Dim ix As Integer
        Dim sx As Integer

        ix = Len(inString)

        If (ix > 0) Then
            'Some data is here
            sx = 1
            ' Scans forward the same way; the sx > ix check stops before Mid would read past the
            ' end, so "  ab" gives "ab" and all blanks give an empty string.
            While (Asc(Mid(inString, sx, 1)) <= 32)
                sx = sx + 1
                If (sx > ix) Then
                    'End up with a string of spaces. Not what we need
                    MyLTrim = String.Empty
                    Exit Function
                End If
            End While

            MyLTrim = Mid(inString, sx)

        Else
            'No data is present. Empty
            MyLTrim = String.Empty
        End If

    End Function

    Public Sub fp_LoadWSSettings()

    End Sub

    Private Sub fp_SetDisplayVars()

    End Sub
End Module
