' Encrypts text into a file and decrypts it back with a Rijndael key and IV built once in the
' constructor. The constructor hashes a secret obtained from clsSimpleCrypto with SHA-384 and
' splits the hash into key and IV. If any of that throws, m_Initialized stays False and both file
' methods return False without opening a file. The derivation has no per-instance input, so a file
' written through one instance can be read through another.
Imports System.IO
Imports System.Security.Cryptography


Class clsCryptoFile
    Private Const MyIVSize As Integer = 16
    Private Const MyKeySize As Integer = 32
    Private m_Initialized As Boolean
    Private m_Encr As RijndaelManaged
    Private m_IV(MyIVSize - 1) As Byte
    Private m_Key(MyKeySize - 1) As Byte

    Friend Sub New()
        Try
            Dim MyKey As String
            Dim MyData() As Byte
            Dim sha2 As SHA384Managed
            Dim Crypto As clsSimpleCrypto

            m_Initialized = False

            Crypto = New clsSimpleCrypto
            MyKey = Crypto.Decrypt("")
            MyData = System.Text.Encoding.ASCII.GetBytes(MyKey)
            sha2 = New SHA384Managed
            sha2.ComputeHash(MyData)
            Dim MyBuf() As Byte = sha2.Hash

            ' The 48-byte SHA-384 hash exactly fills both buffers: bytes 0 to 31 become the
            ' 256-bit key and bytes 32 to 47 the 128-bit IV.
            System.Array.Copy(MyBuf, 0, m_Key, 0, MyKeySize)
            System.Array.Copy(MyBuf, MyKeySize, m_IV, 0, MyIVSize)

            m_Encr = New RijndaelManaged
            m_Encr.KeySize = 256
            ' ISO10126 padding fills the last block with random bytes plus a length byte, so
            ' encrypting the same text twice can give different files.
            m_Encr.BlockSize = 128
            m_Encr.Padding = PaddingMode.ISO10126
            m_Encr.Key = m_Key
            m_Encr.IV = m_IV

            m_Initialized = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Friend Function EncryptToFile(ByVal FilePath As String, ByVal FileData As String) As Boolean
        Dim Success As Boolean
        Dim fas As FileStream = Nothing
        Dim css As CryptoStream = Nothing
        Dim sw As StreamWriter = Nothing

        Try
            Success = False
            If m_Initialized AndAlso (Len(FilePath) > 0) Then
                ' FileMode.Create overwrites any existing file at FilePath.
                fas = New FileStream(FilePath, FileMode.Create)
                css = New CryptoStream(fas, m_Encr.CreateEncryptor, CryptoStreamMode.Write)
                sw = New StreamWriter(css)

                sw.Write(FileData)
                sw.Flush()
                Success = True
            End If
            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            ' The writer is closed first so the CryptoStream writes its final padded block before
            ' the file closes; the later Close calls on already closed streams are each wrapped so
            ' any error there is ignored.
            Try
                If (Not sw Is Nothing) Then
                    sw.Close()
                    sw.Dispose()
                    sw = Nothing
                End If
            Catch ex As Exception
            End Try
            Try
                If (Not css Is Nothing) Then
                    css.Close()
                    css.Dispose()
                    css = Nothing
                End If
            Catch ex As Exception
            End Try
            Try
                If (Not fas Is Nothing) Then
                    fas.Close()
                    fas.Dispose()
                    fas = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try
    End Function

    Friend Function DecryptFromFile(ByVal FilePath As String, ByRef FileData As String) As Boolean
        Dim Success As Boolean
        Dim fas As FileStream = Nothing
        Dim css As CryptoStream = Nothing
        Dim sr As StreamReader = Nothing

        Try
            Success = False
            ' FileData is cleared before any check, so it holds no stale text when the result is
            ' False.
            FileData = ""

            If (m_Initialized AndAlso (Len(FilePath) > 0) AndAlso (File.Exists(FilePath))) Then
                fas = New FileStream(FilePath, FileMode.Open, FileAccess.Read)
                css = New CryptoStream(fas, m_Encr.CreateDecryptor, CryptoStreamMode.Read)
                sr = New StreamReader(css)

                ' A wrong key or damaged file makes the read throw, which is caught and returns
                ' False with FileData still cleared.
                FileData = sr.ReadToEnd
                Success = True
            End If

            Return Success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Success
        Finally
            Try
                If (Not sr Is Nothing) Then
                    sr.Close()
                    sr.Dispose()
                    sr = Nothing
                End If
            Catch ex As Exception
            End Try
            Try
                If (Not css Is Nothing) Then
                    css.Close()
                    css.Dispose()
                    css = Nothing
                End If
            Catch ex As Exception
            End Try
            Try
                If (Not fas Is Nothing) Then
                    fas.Close()
                    fas.Dispose()
                    fas = Nothing
                End If
            Catch ex As Exception
            End Try
        End Try
    End Function

End Class
