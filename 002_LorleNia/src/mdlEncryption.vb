Imports System.IO
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web

Public Module mdlEncryption

    ''' <summary>
    ''' Action "E" encrypts, and any other value decrypts. The result is a hex string built by
    ''' chaining each output byte into the next one, so one key gives a different ciphertext on each
    ''' encrypt call. The return type is Object because there is no As clause.
    ''' </summary>
    Public Function gf_crypt( _
                    ByVal Action As String, _
                    ByVal Key As String, _
                    ByVal Src As String, _
                    Optional ByVal doReverseCheck As Boolean = True _
                    )

        Dim i As Short
        Dim Dest As String = ""
        Dim keyLen As Short

        Dim SrcSafe As String = Src    'Keep a clone of the src.

        keyLen = Key.Length

        If Action = "E" Then            'Do Encrypt
            Dim previousData, nextData As Short
            Dim i1 As Short

            'Start with a random first character, always.
            Randomize()
            ' The random seed becomes the leading hex of the output. Decrypt reads it back as the
            ' starting value of previousData, so the first character depends on it.
            previousData = CShort(Rnd() * 10000 Mod 255 + 1)
            Dest = Hex(previousData)

            For i1 = 1 To Len(Src)
                ' Each character code is added to the previous output byte, modulo 255. The result
                ' is then XORed with the next key character. For example, with previousData 16,
                ' 'A' (65) and a key code of 3: (65+16) Mod 255 = 81, and 81 Xor 3 = 82, which is
                ' emitted as "52".
                nextData = (Asc(Mid(Src, i1, 1)) + previousData) Mod 255
                ' i walks the key cyclically through 1..keyLen. It starts at 0 on each call, so
                ' the first character uses key position 1.
                If i < keyLen Then
                    i = i + 1
                Else
                    i = 1
                End If
                nextData = nextData Xor Asc(Mid(Key, i, 1))
                Dest = Dest & Hex(nextData)
                previousData = nextData
            Next
        Else                            'Do Decrypt
            Dim previousData, xvar, nextData As Short
            Dim i1 As Short
            ' Val with the "&H" prefix parses the next two characters as hexadecimal. Decrypt then
            ' consumes the rest of the input two characters at a time.
            previousData = Val("&H" + Left(Src, 2))
            For i1 = 3 To Len(Src) Step 2
                nextData = Val("&H" + Trim(Mid(Src, i1, 2)))
                If i < keyLen Then
                    i = i + 1
                Else
                    i = 1
                End If
                xvar = nextData Xor Asc(Mid(Key, i, 1))
                ' This reverses the modulo-255 addition. Continuing the example, 82 Xor 3 = 81,
                ' and since 81 > 16 the result is 81 - 16 = 65, giving 'A'. A value at or below
                ' previousData gets 255 added back first.
                If xvar <= previousData Then
                    xvar = 255 + xvar - previousData
                Else
                    xvar = xvar - previousData
                End If
                Dest = Dest & Chr(xvar)
                ' The chain uses the ciphertext byte, not the recovered character, which mirrors
                ' how encrypt set previousData.
                previousData = nextData
            Next
        End If
        Return Dest

    End Function


    ''' <summary>
    ''' A Nothing input is treated as "". The method checks that re-encrypting and decrypting again
    ''' reproduces its first decryption, making up to 101 attempts (0 To 100). If no attempt
    ''' matches, it still returns the last decryption.
    ''' </summary>
    Public Function DoDecrypt(ByVal StringPassed As String) As String

        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim DoubleDecryptedString As String = ""
        Dim DecryptedString As String = ""

        Dim IterationCount As Integer = 0

        For IterationCount = IterationCount To 100
            DecryptedString = gf_crypt("D", "YOUR_KEY", StringPassed)
            ' NUL characters are stripped from every intermediate result, so they never take part
            ' in the comparison.
            DecryptedString = DecryptedString.Replace(ChrW(0), "")
            DoubleDecryptedString = gf_crypt("E", "YOUR_KEY", DecryptedString)
            DoubleDecryptedString = DoubleDecryptedString.Replace(ChrW(0), "")
            If DecryptedString = gf_crypt("D", "YOUR_KEY", DoubleDecryptedString) Then
                Return DecryptedString
            End If
        Next

        Return DecryptedString
    End Function


    Public Function DoEncrypt(ByVal StringPassed As String) As String

        If StringPassed Is Nothing Then
            StringPassed = ""
        End If

        Dim EncryptedString As String = ""
        Dim DoubleDecryptedString As String = ""

        Dim IterationCount As Integer = 0

        ' Each gf_crypt "E" call draws a new random seed, so attempts differ from one another. The
        ' first ciphertext that decrypts back exactly to the input is returned; after 101 failures
        ' the last attempt is returned anyway.
        For IterationCount = IterationCount To 100
            EncryptedString = gf_crypt("E", "YOUR_KEY", StringPassed)
            EncryptedString = EncryptedString.Replace(ChrW(0), "")
            DoubleDecryptedString = gf_crypt("D", "YOUR_KEY", EncryptedString)
            DoubleDecryptedString = DoubleDecryptedString.Replace(ChrW(0), "")
            If DoubleDecryptedString = StringPassed Then
                Return EncryptedString
            End If
        Next

        Return EncryptedString
    End Function


    ''' <summary>
    ''' A five-digit length prefix is prepended before DES encryption so DoDecryptSafeMode can trim
    ''' the output back exactly; for example, "abc" becomes "00003abc". Nothing or empty input
    ''' returns "". Input longer than 92160 characters returns the error text as an ordinary string.
    ''' </summary>
    Public Function DoEncryptSafeMode(ByVal strData As String) As String
        If Not String.IsNullOrEmpty(strData) Then
            If strData.Length > 90 * 1024 Then 'Throw old MaxDataSize alert, 90Kb was a standard across all products.
                Return "Error. Data String too large. Keep within 90Kb."
            Else
                'Prepend the length of the string to be encrypted.
                Dim strLength As String = String.Format("{0,5:00000}", strData.Length)
                strData = strLength + Convert.ToString(strData)
                Return EncryptWithoutDataLength(strData)
            End If
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' The input is encoded as ASCII, so any non-ASCII character becomes '?' and does not survive a
    ''' round trip. DES takes its 8-byte key and IV from the same eight-character literal, and the
    ''' result is Base64.
    ''' </summary>
    Public Function EncryptWithoutDataLength(ByVal strData As String) As String

        If strData.Length > 90 * 1024 Then 'Throw old MaxDataSize alert, 90Kb was a standard across all products.
            Return "Error. Data String too large. Keep within 90Kb."
        End If

        'Convert the data string into a byte array
        Dim bData As Byte() = New Byte(strData.Length - 1) {}
        Dim AE As New ASCIIEncoding()
        AE.GetBytes(strData, 0, strData.Length, bData, 0)

        'Create a Crypto Key object for DES encryption and a crypto service
        Dim DES As New DESCryptoServiceProvider()
        Dim desKey As Byte()
        Dim desIV As Byte()
        desKey = ASCIIEncoding.ASCII.GetBytes("CHANGEME")
        desIV = ASCIIEncoding.ASCII.GetBytes("CHANGEME")
        Dim desencrypt As ICryptoTransform = DES.CreateEncryptor(desKey, desIV)

        'Use a dequencing stream to encrypt the input
        Dim memstreamIn As New MemoryStream(bData)
        ' In Read mode, each Read pulls plaintext through the encryptor. The provider's default
        ' CBC mode with PKCS7 padding makes the ciphertext a multiple of 8 bytes.
        Dim encStream As New CryptoStream(memstreamIn, desencrypt, CryptoStreamMode.Read)

        'Create a memory stream
        Dim mStream As New MemoryStream()

        Dim readByt As Int32 = 0

        Dim DataBuffer As Byte() = New Byte(1023) {}
        'While there's data to read in
        Do
            'Encrypt data from the input and write it to the output stream
            readByt = encStream.Read(DataBuffer, 0, 1024)
            If Not (readByt = 0) Then
                mStream.Write(DataBuffer, 0, readByt)
            End If
        Loop While (readByt > 0)

        'when complete, write data to the output stream
        Dim Base64 As String = String.Empty
        If Not (mStream.Length = 0) Then

            ' GetBuffer can return an array longer than the data written, so only mStream.Length
            ' bytes are Base64-encoded.
            Base64 = Convert.ToBase64String(mStream.GetBuffer(), 0, (Convert.ToInt32(mStream.Length)))
        End If

        Return Base64

    End Function

    ''' <summary>
    ''' This method expects the five-digit length prefix added by DoEncryptSafeMode; for example,
    ''' "00003abc" yields "abc". Unlike DoDecryptSafeMode, it has no guard for empty input.
    ''' </summary>
    Public Function Decrypt(ByVal strData As String) As String

        Dim Base64 As String = DecryptWithoutDataLength(strData)
        Dim intLength As Integer = Convert.ToInt32(Base64.Substring(0, 5))
        Base64 = Base64.Substring(5, intLength)
        Return Base64

    End Function


    Public Function DoDecryptSafeMode(ByVal strData As String) As String
        If Not String.IsNullOrEmpty(strData) Then
            Dim Base64 As String = DecryptWithoutDataLength(strData)
            Dim intLength As Integer = Convert.ToInt32(Base64.Substring(0, 5))
            Base64 = Base64.Substring(5, intLength)
            Return Base64
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' This method mirrors EncryptWithoutDataLength with the same key and IV. It Base64-decodes the
    ''' input, pushes the bytes through a Write-mode CryptoStream into mStream, and returns the
    ''' result as ASCII.
    ''' </summary>
    Public Function DecryptWithoutDataLength(ByVal strData As String) As String

        'Create a crypto key object and stream
        Dim DES As New DESCryptoServiceProvider()
        Dim desKey As Byte()
        Dim desIV As Byte()
        desKey = ASCIIEncoding.ASCII.GetBytes("CHANGEME")
        desIV = ASCIIEncoding.ASCII.GetBytes("CHANGEME")
        Dim desdecrypt As ICryptoTransform = DES.CreateDecryptor(desKey, desIV)

        'Create a crypto stream based on a memory stream
        Dim mStream As New MemoryStream()
        Dim csStream As New CryptoStream(mStream, desdecrypt, CryptoStreamMode.Write)

        'Read the input stream and encrypt
        Dim bData As Byte() = New Byte(strData.Length - 1) {}
        bData = Convert.FromBase64CharArray(strData.ToCharArray(), 0, strData.Length)

        Dim lngCount As Int64 = 0
        Dim intLength As Int64 = strData.Length
        Do While bData.Length > lngCount
            'Write encrypted data to the output stream
            csStream.Write(bData, CInt(lngCount), (bData.Length - lngCount))
            lngCount = mStream.Length 'in case of very small data stream   
        Loop

        'create an ascii encoding object and return the encrypted string
        Dim enc As New ASCIIEncoding()

        ' Only the bytes actually written are decoded, because GetBuffer may expose unused
        ' capacity beyond Length.
        Return enc.GetString(mStream.GetBuffer(), 0, CInt(mStream.Length))

    End Function

    ''' <summary>
    ''' This is a round-trip self-check through the safe-mode pair. The test text is ASCII only and
    ''' well under the size cap, so True means DES encryption and the length prefix reproduced it
    ''' exactly.
    ''' </summary>
    Public Function ValidateEncryptAlgo() As Boolean
        Dim TestString As String = "THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs THis IS Such A Funny Text With Lots of $'s and #'s INVOLVED. e ,.;'[]-0987654321`';'[]098765431qwereriorrororororod  jdsjdjdjd jdjdjdjdjdjdjjdjdjdjdddddd sjkfjs %!@#$%^&*()<>?:'''\"""
        Dim EncryptedEncodedString As String = DoEncryptSafeMode(TestString)
        Dim DecryptedDecodedString As String = DoDecryptSafeMode(EncryptedEncodedString)
        If DecryptedDecodedString.Equals(TestString) Then
            Return True
        End If
        Return False
    End Function

End Module
