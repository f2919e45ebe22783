''' <summary>
''' Turns text into Base64 and back, passing every character through a symmetric XOR step. Encrypt
''' applies the XOR and then Base64; Decrypt reverses the order, so Decrypt(Encrypt(s)) gives back
''' s.
''' </summary>
Friend Class clsSimpleCrypto
#Region "Public Class Methods"
    Friend Function Decrypt(ByVal str As String) As String
        Dim rawArray As Byte() = Convert.FromBase64String(str)
        Dim retData As String = System.Text.UTF8Encoding.UTF8.GetString(rawArray)
        Return SimpleCrypt(retData)
    End Function

    Friend Function Encrypt(ByVal str As String) As String
        Dim modstr As String = SimpleCrypt(str)
        Return Convert.ToBase64String(System.Text.UTF8Encoding.UTF8.GetBytes(modstr))
    End Function
#End Region

#Region "Private Functions"
    Private Function SimpleCrypt(ByVal str As String) As String
        Const gbase As Integer = 129
        Dim letter As Char
        Dim counter As Integer
        Dim index As Integer

        Dim code As New System.Text.StringBuilder(str)
        Dim result As New System.Text.StringBuilder(str.Length)
        For counter = 0 To str.Length - 1
            letter = code.Chars(counter)
            ' XOR with the same constant undoes itself. For example, 'A' (65) becomes 194, and 194
            ' becomes 65 again.
            index = AscW(letter) Xor gbase
            letter = ChrW(index)
            result.Append(letter)
        Next counter

        Return result.ToString
    End Function
#End Region
End Class
