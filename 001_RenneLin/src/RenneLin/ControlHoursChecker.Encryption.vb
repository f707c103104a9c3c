Namespace RenneLin
Partial Public Module ControlHoursChecker

    ''' <summary>
    ''' Encrypts when Action is "E" and decrypts otherwise, returning the text as a String.
    ''' </summary>
    Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True) As Object
        ' ----------------------------------------------------------------------------
        '    PROCEDURE : gf_crypt
        '    PURPOSE   : Simple encryption-decryption function
        '    ARGUMENTS : Action - 'E' for Encrypt, anything else for Decrypt
        '                Key    - String to be used as key
        '                Src    - Source string to encrypt/decrypt
        '    RETURN    : encrypted/decrypted string
        ' ----------------------------------------------------------------------------

        Dim sKey As Int16
        Dim lKeyLen As Int16
        ' Cycles through the key: with a three-character key the positions run 1, 2, 3, 1, 2, and
        ' so on.
        Dim lKeyPos As Int16
        Dim sPassword As Int16
        Dim iSrcPos As Int16
        Dim i As Int16
        Dim EncryptedText As String = String.Empty
        Dim crypto_Output As String = String.Empty
        crypto_Output = Src

        lKeyLen = Key.Length

        If Action = "E" Then
            Randomize()
            ' A new random seed is drawn on each call, so the same text encrypts differently each
            ' time. Its hex form leads the output.
            sKey = Rnd * 10000 Mod &HFF + 1
            EncryptedText = Hex(sKey)

            For i = 1 To Len(Src)
                ' The character code plus the previous output byte (the seed for the first
                ' character), modulo 255, is XORed with the key character.
                sPassword = (Asc(Mid$(Src, i, 1)) + sKey) Mod 255

                If lKeyPos < lKeyLen Then
                    lKeyPos = lKeyPos + 1
                Else
                    lKeyPos = 1
                End If

                sPassword = sPassword Xor Asc(Mid$(Key, lKeyPos, 1))
                EncryptedText = EncryptedText & Hex(sPassword)
                sKey = sPassword
            Next

        Else
            ' Reads the first two hex digits as the seed, then each following pair as one
            ' character.
            sKey = Val("&H" & Left$(Src, 2))

            For i = 3 To Len(Src) Step 2
                sPassword = Val("&H" & Trim$(Mid$(Src, i, 2)))

                If lKeyPos < lKeyLen Then
                    lKeyPos = lKeyPos + 1
                Else
                    lKeyPos = 1
                End If

                iSrcPos = sPassword Xor Asc(Mid$(Key, lKeyPos, 1))

                ' Undoes the modulo addition after the XOR: with seed 200 and "A" (65), encryption
                ' gave (65 + 200) Mod 255 = 10, and here 255 + 10 - 200 = 65.
                If iSrcPos <= sKey Then
                    iSrcPos = 255 + iSrcPos - sKey
                Else
                    iSrcPos = iSrcPos - sKey
                End If

                EncryptedText = EncryptedText & Chr(iSrcPos)
                ' The encrypted byte, not the decoded character, becomes the previous value, as in
                ' encryption.
                sKey = sPassword
            Next

        End If

        Return EncryptedText

    End Function

    Public Function DoEncrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""
        Dim TempString As String = ""
        Dim TempString2 As String = ""
        Dim Q As Integer = 0

        ' Tries up to 101 seeds until decrypting the result gives back the input; otherwise the
        ' last attempt is returned.
        Do
            TempString = gf_crypt("E", "BRINOMEX", StringPassed)
            TempString = TempString.Replace(Chr(0), "")

            TempString2 = gf_crypt("D", "BRINOMEX", TempString)
            TempString2 = TempString2.Replace(Chr(0), "")

            If TempString2 = StringPassed Then
                Return TempString
            End If

            Q = Q + 1
        Loop While Q <= 100

        Return TempString
    End Function

    Public Function DoDecrypt(ByVal StringPassed As String) As String
        If StringPassed Is Nothing Then StringPassed = ""
        Dim TempString As String = ""
        Dim TempString2 As String = ""
        Dim Q As Integer = 0

        ' Decrypts, re-encrypts and decrypts again, returning the plain text once both decryptions
        ' agree.
        Do
            TempString2 = gf_crypt("D", "BRINOMEX", StringPassed)
            TempString2 = TempString2.Replace(Chr(0), "")

            TempString = gf_crypt("E", "BRINOMEX", TempString2)
            TempString = TempString.Replace(Chr(0), "")

            If TempString2 = gf_crypt("D", "BRINOMEX", TempString) Then
                Return TempString2
            End If

            Q = Q + 1
        Loop While Q <= 100

        Return TempString2
    End Function

End Module
End Namespace
