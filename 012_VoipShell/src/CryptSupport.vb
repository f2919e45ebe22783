Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Password encryption for device files: the MD5-based crypt ("$1$salt$hash") that the device's
''' password files hold, and the SHA-256 form of the TCP file protocol's login.
''' </summary>
Friend Module CryptSupport

    ''' <summary>
    ''' Produces the bytes written to device password files, either the string as given or its
    ''' "$1$salt$hash" crypt with a fresh random salt, and a lowercase hex SHA-256 of a string.
    ''' FileBytes calls NewSalt and then Md5Crypt. Md5Crypt builds its input with Concat and encodes
    ''' the final digest with To64. NewSalt and To64 both map 6-bit values to characters through the
    ''' 64-character ITOA64 alphabet.
    ''' </summary>
    Private Const ITOA64 As String = "./0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZabcdefghijklmnopqrstuvwxyz"

    ''' <summary>
    ''' Bytes written to a device file for a string: the string itself, or its crypt form.
    ''' </summary>
    Public Function FileBytes(ByVal MsgStr As String, ByVal Encrypt As Boolean) As Byte()
        ' Each call draws a new salt, so the same password gives different file contents every
        ' time.
        If Encrypt Then MsgStr = Md5Crypt(MsgStr, NewSalt())
        Return Encoding.UTF8.GetBytes(MsgStr)
    End Function

    Public Function Sha256Hex(ByVal Value As String) As String
        Using Hasher As SHA256 = SHA256.Create()
            ' Removes the dashes that BitConverter puts between bytes, so the 32-byte digest
            ' becomes 64 lowercase characters.
            Return BitConverter.ToString(Hasher.ComputeHash(Encoding.UTF8.GetBytes(Value))).Replace("-", "").ToLowerInvariant()
        End Using
    End Function

    Private Function NewSalt() As String
        Dim Bytes(7) As Byte
        Using Rng As RandomNumberGenerator = RandomNumberGenerator.Create()
            Rng.GetBytes(Bytes)
        End Using
        Dim Salt As New StringBuilder
        For Each B As Byte In Bytes
            ' Only the low 6 bits are kept, so each byte picks one of the 64 characters; for
            ' example, byte 200 has low bits 8 and gives '6'.
            Salt.Append(ITOA64(B And 63))
        Next
        Return Salt.ToString
    End Function

    ''' <summary>
    ''' MD5-based crypt of Password with Salt (up to 8 characters).
    ''' </summary>
    Public Function Md5Crypt(ByVal Password As String, ByVal Salt As String) As String

        Const MAGIC As String = "$1$"
        ' Longer salts are cut to 8 characters, and the cut salt is also the one that goes into
        ' the result prefix.
        If Salt.Length > 8 Then Salt = Salt.Substring(0, 8)
        Dim Pw As Byte() = Encoding.UTF8.GetBytes(Password)
        Dim Sl As Byte() = Encoding.UTF8.GetBytes(Salt)

        Using Md5Hash As MD5 = MD5.Create()
            Dim Alt As Byte() = Md5Hash.ComputeHash(Concat(Pw, Sl, Pw))

            Dim Ctx As New List(Of Byte)
            Ctx.AddRange(Pw) : Ctx.AddRange(Encoding.ASCII.GetBytes(MAGIC)) : Ctx.AddRange(Sl)
            Dim Remain As Integer = Pw.Length
            ' Adds the Alt digest once for each 16 bytes of password, with the last piece
            ' shortened: a 20-byte password adds 16 bytes, then 4.
            Do While Remain > 0
                Ctx.AddRange(Alt.Take(Math.Min(16, Remain)))
                Remain -= 16
            Loop
            Dim Bits As Integer = Pw.Length
            ' Walks the bits of the password length from the lowest. Length 5 (binary 101) adds a
            ' zero byte, the first password byte, then a zero byte. An empty password adds
            ' nothing.
            Do While Bits > 0
                If (Bits And 1) <> 0 Then
                    Ctx.Add(0)
                ElseIf Pw.Length > 0 Then
                    Ctx.Add(Pw(0))
                End If
                Bits >>= 1
            Loop
            Dim Final As Byte() = Md5Hash.ComputeHash(Ctx.ToArray)

            ' Odd rounds start with the password and end with the last digest, and even rounds do
            ' the reverse. The salt is left out on multiples of 3 and the middle password on
            ' multiples of 7, so round 0 hashes only the digest and the password.
            For Index As Integer = 0 To 999
                Dim Round As New List(Of Byte)
                Round.AddRange(If((Index And 1) <> 0, Pw, Final))
                If Index Mod 3 <> 0 Then Round.AddRange(Sl)
                If Index Mod 7 <> 0 Then Round.AddRange(Pw)
                Round.AddRange(If((Index And 1) <> 0, Final, Pw))
                Final = Md5Hash.ComputeHash(Round.ToArray)
            Next

            Dim Result As New StringBuilder(MAGIC & Salt & "$")
            ' CInt widens each byte before the shift, so its bits land at positions 16 and 8
            ' instead of shifting inside a Byte. Five 4-character groups and one 2-character group
            ' give 22 characters, so an 8-character salt makes a 34-character result.
            To64(Result, (CInt(Final(0)) << 16) Or (CInt(Final(6)) << 8) Or Final(12), 4)
            To64(Result, (CInt(Final(1)) << 16) Or (CInt(Final(7)) << 8) Or Final(13), 4)
            To64(Result, (CInt(Final(2)) << 16) Or (CInt(Final(8)) << 8) Or Final(14), 4)
            To64(Result, (CInt(Final(3)) << 16) Or (CInt(Final(9)) << 8) Or Final(15), 4)
            To64(Result, (CInt(Final(4)) << 16) Or (CInt(Final(10)) << 8) Or Final(5), 4)
            To64(Result, Final(11), 2)
            Return Result.ToString
        End Using

    End Function

    Private Function Concat(ParamArray Parts As Byte()()) As Byte()
        Dim All As New List(Of Byte)
        For Each Part As Byte() In Parts
            All.AddRange(Part)
        Next
        Return All.ToArray
    End Function

    Private Sub To64(ByVal Output As StringBuilder, ByVal Value As Integer, ByVal Count As Integer)
        For Index As Integer = 1 To Count
            ' Emits the lowest 6 bits first, so a 24-bit group becomes four characters in
            ' low-to-high order.
            Output.Append(ITOA64(Value And 63))
            Value >>= 6
        Next
    End Sub

End Module
