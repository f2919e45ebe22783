' Reversibly scrambles strings by XOR-ing each character with &H81 and wraps the result as Base64
' of its UTF-8 bytes; Decrypt exactly undoes Encrypt.
Imports System.Text

Class clsSimpleCrypto

    Friend Function Decrypt(ByVal str As String) As String
        Dim d() As Byte = Convert.FromBase64String(str)
        Dim s As String = System.Text.Encoding.UTF8.GetString(d)
        Return SimpleCrypt(s)
    End Function

    Friend Function Encrypt(ByVal str As String) As String
        Dim s As String = SimpleCrypt(str)
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(s))
    End Function

    ''' <summary>
    ''' XOR with a fixed key is its own inverse, so this routine serves both directions: "A"
    ''' (&amp;H41) becomes &amp;HC1 and back.
    ''' </summary>
    Private Function SimpleCrypt(ByVal str As String) As String

        Dim ch As Char
        Dim i As Integer
        Const key As Integer = &H81
        Dim inSB As New StringBuilder(str)
        Dim outSB As New StringBuilder(str.Length)

        For i = 0 To str.Length - 1
            ch = inSB.Chars(i)
            ch = ChrW(AscW(ch) Xor key)
            outSB.Append(ch)
        Next

        Return outSB.ToString()
    End Function
End Class
