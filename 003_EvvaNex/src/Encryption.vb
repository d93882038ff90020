Imports System.IO
Imports System.Security.Cryptography
Public Class Encryption
    ''' <summary>
    ''' These are shared 8-byte buffers (indices 0 to 7), which matches the DES key and block size.
    ''' EncryptData and DecryptData overwrite both on every call, so all callers see the last
    ''' assigned values.
    ''' </summary>
    Private Shared m_Key(7) As Byte
    Private Shared m_IV(7) As Byte

    Public Enum Provider
        DES = 0
        RC2 = 1
        Rijndael = 2
        TripleDES = 3
    End Enum

    ''' <summary>
    ''' Returns an empty string for null, empty or whitespace input. Otherwise it encrypts the ASCII
    ''' bytes with DES, padded up to a multiple of 8 bytes: 5 characters give 8 bytes and 8
    ''' characters give 16. Characters outside ASCII become '?' before encryption.
    ''' </summary>
    Public Function Encrypt(ByVal strIP As String) As String
        If Not String.IsNullOrEmpty(strIP) AndAlso Not String.IsNullOrWhiteSpace(strIP) Then

            Dim bytValue() As Byte = System.Text.Encoding.ASCII.GetBytes(strIP)
            Dim bytKey() As Byte
            Dim s As String

            Dim mStream As New System.IO.MemoryStream
            Dim cStream As CryptoStream
            Dim mcsp As New DESCryptoServiceProvider


            ' Key and IV are the same bytes. DES accepts only an 8-byte key, so this string must
            ' encode to exactly 8 ASCII bytes or the Key assignment throws.
            bytKey = System.Text.Encoding.ASCII.GetBytes("CHANGEME")

            mcsp.Key = bytKey
            mcsp.IV = bytKey

            cStream = New CryptoStream(mStream, mcsp.CreateEncryptor, CryptoStreamMode.Write)


            Try
                cStream.Write(bytValue, 0, bytValue.Length)

            Catch e As Exception
                Throw New Exception("Error while writing encrypted data to the stream: " & vbLf & e.Message)
            End Try

            ' FlushFinalBlock writes the last padded block, and reading mStream before it would
            ' lose the tail. ToArray still works after Close. ISO-8859-1 maps all 256 byte values
            ' one to one, so each cipher byte becomes one character that Decrypt can turn back
            ' into the same byte.
            cStream.FlushFinalBlock()
            cStream.Close()
            s = System.Text.Encoding.GetEncoding("iso-8859-1").GetString(mStream.ToArray)
            Return s
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Inverse of Encrypt. The text is mapped back to cipher bytes through ISO-8859-1, decrypted
    ''' with the same key and IV, and the result is decoded as ASCII. Input not produced by Encrypt
    ''' usually fails the padding check in FlushFinalBlock, which throws out of this method.
    ''' </summary>
    Public Function Decrypt(ByVal str As String) As String
        If Not String.IsNullOrEmpty(str) AndAlso Not String.IsNullOrWhiteSpace(str) Then
            Dim bytValue() As Byte = System.Text.Encoding.GetEncoding("iso-8859-1").GetBytes(str)
            Dim bytKey() As Byte

            Dim mStream As New System.IO.MemoryStream()
            Dim cStream As CryptoStream
            Dim mcsp As New DESCryptoServiceProvider
            Dim s As String

            bytKey = System.Text.Encoding.ASCII.GetBytes("CHANGEME")

            mcsp.Key = bytKey
            mcsp.IV = bytKey


            cStream = New CryptoStream(mStream, mcsp.CreateDecryptor, CryptoStreamMode.Write)

            Try
                cStream.Write(bytValue, 0, bytValue.Length)

            Catch e As Exception
                Throw New Exception("Error while writing encrypted data to the stream: " & vbLf & e.Message)
            End Try

            cStream.FlushFinalBlock()
            cStream.Close()

            s = System.Text.Encoding.ASCII.GetString(mStream.ToArray)

            Return s
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Uses a different layout from Encrypt: a five-digit, zero-padded length prefix, then the
    ''' text, with Base64 output. Text longer than 92160 characters (90 × 1024) gets an error
    ''' message back instead of an exception, and that limit also keeps the length within five
    ''' digits. strData must not be Nothing, because its Length is read first.
    ''' </summary>
    Public Shared Function EncryptData(ByVal strData As String) As String
        If strData.Length > 0 Then

            ' Code to Encrpt
            If strData.Length > 90 * 1024 Then Return "Error. Data String too large. Keep within 90Kb."

            m_Key = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
            m_IV = System.Text.Encoding.ASCII.GetBytes("CHANGEME")

            ' Convert the data and its length to a byte array
            strData = String.Format("{0,5:00000}", strData.Length) & Convert.ToString(strData)
            ' For example, 'Hello' becomes '00005Hello', so rawData holds 10 bytes.
            Dim rawData(strData.Length - 1) As Byte
            Dim ascii As New System.Text.ASCIIEncoding()
            ascii.GetBytes(strData, 0, strData.Length, rawData, 0)

            Dim des As DESCryptoServiceProvider = New DESCryptoServiceProvider()
            Dim desencrypt As ICryptoTransform = des.CreateEncryptor(m_Key, m_IV)
            Dim writeStream As New MemoryStream(rawData)
            ' In Read mode the CryptoStream pulls plaintext from writeStream and yields
            ' ciphertext, including the final padding block. The loop copies it out in 1024-byte
            ' chunks until Read returns 0. The 10 bytes above give 16 cipher bytes and 24 Base64
            ' characters.
            Dim cryptStream As New CryptoStream(writeStream, desencrypt, CryptoStreamMode.Read)

            Dim memStream As New MemoryStream()
            Dim buff(1023) As Byte
            Dim bytesRead As Integer

            Do
                bytesRead = cryptStream.Read(buff, 0, 1024)
                If bytesRead = 0 Then Exit Do
                memStream.Write(buff, 0, bytesRead)
            Loop While bytesRead > 0

            Dim strFormatData As String

            If memStream.Length = 0 Then
                strFormatData = ""
            Else
                ' GetBuffer can be larger than the written data, so the count is limited to
                ' Length.
                strFormatData = System.Convert.ToBase64String(memStream.GetBuffer(), 0, CType(memStream.Length, Integer))
            End If
            Return strFormatData
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Reverses EncryptData. Bad Base64, and any failure in decryption or in reading the prefix,
    ''' comes back as an error message string instead of an exception. Nothing as input throws at
    ''' the Length check.
    ''' </summary>
    Public Shared Function DecryptData(ByVal strData As String) As String
        ' Code to Decrypt
        If strData.Length > 0 Then

            m_Key = System.Text.Encoding.ASCII.GetBytes("CHANGEME")
            m_IV = System.Text.Encoding.ASCII.GetBytes("CHANGEME")

            Dim i As Integer = 0
            Dim des As DESCryptoServiceProvider = New DESCryptoServiceProvider()
            Dim desdencrypt As ICryptoTransform = des.CreateDecryptor(m_Key, m_IV)
            Dim fsdecrypted As MemoryStream = New MemoryStream
            Dim _fsDecryptedWriter As CryptoStream = New CryptoStream(fsdecrypted, desdencrypt, CryptoStreamMode.Write)
            Dim rawData(strData.Length - 1) As Byte
            Dim currentPosition, bytesProcessed As Long
            Dim totalBytes As Long = strData.Length

            Try
                rawData = Convert.FromBase64CharArray(strData.ToCharArray, 0, strData.Length)
            Catch ex As Exception
                Return "Error. Input Data is not base64 encoded."
            End Try

            currentPosition = 0

            Try
                _fsDecryptedWriter.Write(rawData, 0, rawData.Length)
                ' FlushFinalBlock decrypts the last block and strips the padding. A wrong key or
                ' damaged data throws here and is handled by the catch below.
                _fsDecryptedWriter.FlushFinalBlock()

                'Convert the decrypted data into the original data.
                Dim strTotal As String = New System.Text.ASCIIEncoding().GetString(fsdecrypted.GetBuffer, 0, CType(fsdecrypted.Length, Integer))

                ' Now retrieve the original size of this data. This implies that the first 5 bytes of the original array would contain the size of the data		
                Dim arrsize As Int32 = Convert.ToInt32(strTotal.Substring(0, 5))

                ' Skips the five-digit prefix and keeps exactly the recorded length: '00005Hello'
                ' gives arrsize 5 and returns 'Hello'. A prefix that is not numeric or is too
                ' short throws and yields the error message.
                strTotal = strTotal.Substring(5, arrsize)

                'Return the original data , upto the specified length.
                bytesProcessed = fsdecrypted.Length

                Return strTotal
            Catch ex As Exception
                Return "Error. Input Data could not be decrypted."
            End Try

        Else
            Return String.Empty
        End If

    End Function

End Class
