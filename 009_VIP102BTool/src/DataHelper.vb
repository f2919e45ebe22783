''' <summary>
''' Static helpers that turn passwords and text into the forms other code stores or sends. The web
''' admin hash is lowercase hex MD5 over a decrypted key prefix followed by the password, Base64
''' encoding and decoding go through UTF-8, and DB passwords pass through clsSimpleCrypto. Every
''' method returns an empty string for blank input. The hash and Base64 helpers catch exceptions and
''' return what they hold so far, but the two DB methods let crypto exceptions propagate.
''' </summary>
Friend Class DataHelper

    '******************************************************
    '* This function deal's with the VIP IP Phone Web Admin page password hash.
    '*
    '*   The hash is built by this function like this :
    '*     MD5{ Decrypt(<modVIPTool.WebAdmin_PassHashKey>) & <Passwd> }
    '*     The key here *must* match the one used by the VIP's web admin page.
    '******************************************************
    Friend Shared Function BuildWebPassHash(ByVal Passwd As String) As String
        Dim pwPart As String
        Dim sumStr As String
        Dim sumBytes() As Byte
        Dim hashBytes() As Byte
        Dim fullhash As String = String.Empty

        Try
            ' A blank password leaves fullhash empty, so the result is never a hash of the key
            ' prefix alone.
            If String.IsNullOrWhiteSpace(Passwd) Then Exit Try
            Dim cEncr As New clsSimpleCrypto
            pwPart = cEncr.Decrypt(WebAdmin_PassHashKey)

            'make the sumStr
            sumStr = String.Format("{0}{1}", pwPart, Passwd)

            'make into bytes
            sumBytes = System.Text.Encoding.ASCII.GetBytes(sumStr)

            'create hash
            Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
            ' sumBytes was built with ASCII encoding, so each non-ASCII character in the key or
            ' password becomes '?' before hashing.
            hashBytes = md5.ComputeHash(sumBytes)

            Dim hashstring As New System.Text.StringBuilder(hashBytes.Length * 2)

            For Each b As Byte In hashBytes
                ' "x2" writes each byte as two lowercase hex digits (byte 10 gives "0a"), so the
                ' 16-byte MD5 result always becomes 32 characters.
                hashstring.Append(b.ToString("x2"))
            Next

            fullhash = hashstring.ToString

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return fullhash
    End Function

    Friend Shared Function FixBase64String(ByVal str As String) As String
        'from https://stackoverflow.com/questions/10238762/malformed-base-64-encoding
        Dim fixed As String = str

        Try
            If String.IsNullOrWhiteSpace(str) Then
                fixed = String.Empty
                Exit Try
            End If

            fixed = str.Trim

            'add padding
            If (fixed.Length > 0) AndAlso (Not fixed.EndsWith("=")) Then
                ' Only lengths with remainder 2 or 3 get padding, for example "YQ" becomes "YQ==".
                ' Remainder 0 is already complete, and remainder 1 can never be valid Base64, so
                ' it is left as is. Text already ending in "=" is not touched.
                Dim mod4 As Integer = fixed.Length Mod 4
                Select Case mod4
                    Case 2
                        fixed = fixed & "=="
                    Case 3
                        fixed = fixed & "="
                End Select
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return fixed
    End Function

    Friend Shared Function DecodeBase64String(ByVal str As String) As String
        Dim fixedstr As String
        Dim bytes() As Byte = Nothing
        Dim tmpstr As String = String.Empty

        Try
            If String.IsNullOrWhiteSpace(str) Then Exit Try

            Try
                ' The raw string is tried first. Padding repair runs only if this parse throws.
                bytes = Convert.FromBase64String(str)
            Catch ex As Exception
                fixedstr = FixBase64String(str)
                ' The retry happens only when the repair actually changed the text, so an
                ' unfixable string is not parsed twice. If the retry also throws, the outer Catch
                ' returns an empty string.
                If (Not String.IsNullOrWhiteSpace(fixedstr)) AndAlso (StrComp(str, fixedstr, CompareMethod.Binary) <> 0) Then
                    bytes = Convert.FromBase64String(fixedstr)
                End If
            Finally
                ' The Finally runs after either attempt. bytes stays Nothing when both fail, and
                ' an empty array also yields an empty string.
                If (bytes IsNot Nothing) AndAlso (bytes.Length > 0) Then
                    tmpstr = System.Text.Encoding.UTF8.GetString(bytes)
                End If
            End Try

        Catch ex As Exception
            tmpstr = String.Empty
        End Try

        Return tmpstr
    End Function

    Friend Shared Function EncodeBase64String(ByVal str As String) As String
        Dim tmpstr As String = String.Empty
        Dim testbytes() As Byte

        Try
            If String.IsNullOrWhiteSpace(str) Then Exit Try

            testbytes = System.Text.Encoding.UTF8.GetBytes(str)

            If (testbytes IsNot Nothing) AndAlso (testbytes.Length > 0) Then
                tmpstr = Convert.ToBase64String(testbytes)
            End If

        Catch ex As Exception
            tmpstr = String.Empty
        End Try

        Return tmpstr
    End Function

    Friend Shared Function DecryptPasswdFromDB(ByVal EncryptedPasswd As String) As String
        Dim PlainText As String
        Dim cEncr As clsSimpleCrypto

        If String.IsNullOrWhiteSpace(EncryptedPasswd) Then Return String.Empty

        cEncr = New clsSimpleCrypto
        PlainText = cEncr.Decrypt(EncryptedPasswd)
        ' Plaintext that is only whitespace is returned as an empty string.
        If String.IsNullOrWhiteSpace(PlainText) Then
            PlainText = String.Empty
        End If

        Return PlainText
    End Function

    Friend Shared Function EncryptPasswdForDB(ByVal PasswdStr As String) As String
        Dim EncryptedPW As String
        Dim cEncr As clsSimpleCrypto

        If String.IsNullOrWhiteSpace(PasswdStr) Then Return String.Empty

        cEncr = New clsSimpleCrypto
        EncryptedPW = cEncr.Encrypt(PasswdStr)

        Return EncryptedPW
    End Function

End Class
