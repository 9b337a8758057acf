Imports System.IO
Imports System.Security.Cryptography
Imports System.Text


Public Module mdlEncryption

    ' Straight VBScript functon
    ' Parameters: Action - "E" for Encrypt, "D" for Decrypt
    '             Key - Encryption key, same as many XOR algorithms
    '             src - Source string to Encrypt/Decrypt
    ' NOTE: doReverseCheck doesn't really work, it's included for compatibility with other code, but it always results in true.  I couldn't make it work well, but I kept it for expansion.
    ' NOTES:      3/9/2010 Converted to VB.net
    Function gf_crypt(ByVal Action As String, ByVal Key As String, ByVal Src As String, Optional ByVal doReverseCheck As Boolean = True)
        Dim Dest As String

        Dim nKey As Short
        Dim nSrc As Short
        Dim nTempSrc As Short
        Dim nTempKey As Short

        Dim i As Short
        Dim tmp As Short

        Dest = ""
        nKey = 0
        nTempKey = Key.Length

        'If you remove the randomize code you must remove this code too.
        If Action = "E" Then
            Randomize()
            tmp = Rnd() * 10000 Mod (255) + 1
            Dest = Right("0" & Hex(tmp), 2)
            For i = 1 To Len(Src) Step 1
                nTempSrc = (Asc(Mid(Src, i, 1)) + tmp) Mod 255
                If nKey < nTempKey Then
                    nKey = nKey + 1
                Else
                    nKey = 1
                End If
                nTempSrc = nTempSrc Xor Asc(Mid(Key, nKey, 1))
                Dest = Dest & Right("0" & Hex(nTempSrc), 2)
                tmp = nTempSrc
            Next i
        Else
            'If you remove the randomize code you must remove this line too.
            tmp = Val("&H" & Left(Src, 2))
            For i = 3 To Len(Src) Step 2
                nTempSrc = Val("&H" & Trim(Mid(Src, i, 2)))
                If nKey < nTempKey Then
                    nKey = nKey + 1
                Else
                    nKey = 1
                End If
                nSrc = nTempSrc Xor Asc(Mid(Key, nKey, 1))
                If nSrc <= tmp Then
                    nSrc = 255 + nSrc - tmp
                Else
                    nSrc = nSrc - tmp
                End If
                Dest = Dest & Chr(nSrc)
                tmp = nTempSrc
            Next i
        End If
        Return Dest
    End Function


    Function DoDecrypt(ByVal StringPassed As String) As String

        'I'm not sure exactly why, but for long strings, String passed 
        'would not always decrypt properly on the first pass.
        'This caused Job_Specific_Props to have some erroneous SpecPropVal
        'data, which caused the Is_Not_Changed test to fail.
        'So, if the Passed string does not EXACTLY decrypt to the
        'Decrypted string, then re-encrypt the decrypted value and
        'try to decrypt it again until it decrypts EXACTLY, but
        'only do it for up to 100 cycles; if 100 cycles is reached
        'with no success, just go with the last one.

        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim DecryptedString As String = ""
        Dim GfCryptString As String = ""

        For TryCount As Integer = 0 To 100
            'First, try to decrypt it.
            GfCryptString = gf_crypt("D", "BRINOMEX", StringPassed)
            'Remove any null characters.
            GfCryptString = GfCryptString.Replace(ControlChars.NullChar, "")
            'Encrypt the resulting decrypted value.
            DecryptedString = gf_crypt("E", "BRINOMEX", GfCryptString)
            DecryptedString = DecryptedString.Replace(ControlChars.NullChar, "")
            'If the re-encrypted value is equal to original passed value,
            'then exit, otherwise, loop back and try again.
            'This only seems to be an issue with Data_Blk_08, 09, and 10
            If GfCryptString = gf_crypt("D", "BRINOMEX", DecryptedString) Then
                Exit For
            End If
        Next
        Return GfCryptString


    End Function

    Function DoEncrypt(ByVal StringPassed As String) As String

        'I'm not sure exactly why, but for long strings, String passed 
        'would not always decrypt properly on the first pass.
        'This caused Job_Specific_Props to have some erroneous SpecPropVal
        'data, which caused the Is_Not_Changed test to fail.
        'So, if the Passed string does not EXACTLY decrypt to the
        'Decrypted string, then re-encrypt the decrypted value and
        'try to decrypt it again until it decrypts EXACTLY, but
        'only do it for up to 100 cycles; if 100 cycles is reached
        'with no success, just go with the last one.

        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim EncryptedString As String = ""

        For TryCount As Integer = 0 To 100
            'First, try to encrypt it.
            EncryptedString = (gf_crypt("E", "BRINOMEX", StringPassed))
            'Remove any null characters.
            EncryptedString = EncryptedString.Replace(ControlChars.NullChar, "")
            'And, verify that we can decrypt it back to original value.

            If gf_crypt("D", "BRINOMEX", EncryptedString).Replace(ControlChars.NullChar, "") = StringPassed Then
                Exit For
            End If
        Next
        Return EncryptedString


    End Function

    ' Override the function so we could encrypt bytes more than 255. The REdColor|Red|50;Greencolor|green|0 field is a good example
    'while encrypting we add a length prefix of five digits so 12345 would denote the 12345 characters beind encrypted
    'while decrypting we consider only 12345 characters and ignore rest , thus avoiding contention.
    'max string supported as of now is 90 kB , can be increased accordingly
    Public Function DoEncryptSafeMode(ByVal strData As String) As String
        If Not String.IsNullOrEmpty(strData) Then
            If strData.Length > 90 * 1024 Then
                Return "Error. Data String too large. Keep within 90Kb."
            Else
                strData = String.Format("{0,5:00000}", strData.Length) & Convert.ToString(strData)
                Dim encryptStr As String = EncryptWithoutDataLength(strData)
                Return encryptStr
            End If
        Else
            Return ""
        End If
    End Function
    Public Function EncryptWithoutDataLength(ByVal strData As String) As String
        If strData.Length > 90 * 1024 + 5 Then
            Return "Error. Data String too large. Keep within 90Kb."
        Else
            Dim sDataIn() As Byte

            sDataIn = New Byte(strData.Length - 1) {}
            Dim objUTF8 As New System.Text.UTF8Encoding()
            sDataIn = objUTF8.GetBytes(strData)


            Dim bDataMemoryIn As MemoryStream
            Dim bDataMemoryOut As MemoryStream
            Dim EncDecOBJ_DES As New DESCryptoServiceProvider
            Dim EncryptKey, EncryptSalt As Byte()

            Dim EncryptorOBJ As ICryptoTransform
            Dim cryptStream As CryptoStream
            Dim bytesRead As Integer
            Dim buffer(1023) As Byte
            'Szenarios a,b,c,d
            ' a

            EncryptKey = System.Text.Encoding.ASCII.GetBytes("KEY_HERE")
            EncryptSalt = System.Text.Encoding.ASCII.GetBytes("KEY_HERE")

            EncryptorOBJ = EncDecOBJ_DES.CreateEncryptor(EncryptKey, EncryptSalt)

            ' b
            bDataMemoryIn = New MemoryStream(sDataIn)
            cryptStream = New CryptoStream(bDataMemoryIn, EncryptorOBJ, CryptoStreamMode.Read)

            ' c
            bDataMemoryOut = New MemoryStream()
            Do
                bytesRead = cryptStream.Read(buffer, 0, 1024)
                If bytesRead = 0 Then
                    Exit Do
                Else
                    bDataMemoryOut.Write(buffer, 0, bytesRead)
                End If
            Loop While bytesRead > 0



            ' d 
            Dim encryptResult As String = String.Empty
            If bDataMemoryOut.Length <> 0 Then
                encryptResult = Convert.ToBase64String(bDataMemoryOut.GetBuffer(), 0, Convert.ToInt32(bDataMemoryOut.Length))
            End If
            Return encryptResult
        End If
    End Function
    Public Function Decrypt(strData As String) As String
        Dim decryptStr As String = DecryptWithoutDataLength(strData)
        Dim length As Integer = Convert.ToInt32(decryptStr.Substring(0, 5))
        Return decryptStr.Substring(5, length)
    End Function
    ' As in encryption so in decryption. First decrypt, then read the five digit length prefix
    'and return the required number of characters
    Public Function DoDecryptSafeMode(ByVal strData As String) As String
        If Not String.IsNullOrEmpty(strData) Then
            Dim decryptStr As String = DecryptWithoutDataLength(strData)
            Dim length As Integer = Convert.ToInt32(decryptStr.Substring(0, 5))
            Return decryptStr.Substring(5, length)
        Else
            Return ""
        End If
    End Function
    Public Function DecryptWithoutDataLength(ByVal strData As String) As String

        Dim objDES_Decrypt As New DESCryptoServiceProvider

        '#########################################
        ' The DecryptorOBJ for DES (Stream)
        Dim DecryptKey, DecryptVec As Byte()
        Dim DecryptorOBJ As ICryptoTransform
        Dim bDataMemoryStream As MemoryStream
        Dim cryptStreamDecrypt As CryptoStream
        Dim bDataIn As Byte()

        DecryptKey = System.Text.Encoding.ASCII.GetBytes("KEY_HERE")
        DecryptVec = System.Text.Encoding.ASCII.GetBytes("KEY_HERE")

        DecryptorOBJ = objDES_Decrypt.CreateDecryptor(DecryptKey, DecryptVec)

        bDataMemoryStream = New MemoryStream()
        cryptStreamDecrypt = New CryptoStream(bDataMemoryStream, DecryptorOBJ, CryptoStreamMode.Write)


        bDataIn = New Byte(strData.Length - 1) {}

        bDataIn = Convert.FromBase64CharArray(strData.ToCharArray(), 0, strData.Length)


        Dim F, f2 As Long
        F = 0
        f2 = strData.Length
        While (bDataIn.Length > F)
            cryptStreamDecrypt.Write(bDataIn, F, bDataIn.Length - F)
            F = bDataMemoryStream.Length
        End While
        Return New System.Text.UTF8Encoding().GetString(bDataMemoryStream.GetBuffer(), 0, bDataMemoryStream.Length)
    End Function


    Public Function ValidateEncryptAlgo() As Boolean
        Dim strTestdata = "THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs %!@#$%^&*()<>?:'''\"""
        Dim encyptedStr As String = DoEncryptSafeMode(strTestdata)
        Dim decryptStr As String = DoDecryptSafeMode(encyptedStr)
        If decryptStr.Equals(strTestdata) Then
            Return True
        Else
            Return False
        End If
    End Function

End Module
