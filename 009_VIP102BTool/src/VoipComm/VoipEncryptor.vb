Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

'Begin VoipEncryptor.  An implementation of the VoipEncryption class.

Namespace VoipComm
''' <summary>Defines a class used to encrypt VoIP Control Messages to VIP102A1 Devices.</summary>
Friend Class VoipEncryptor
    Implements IDisposable

#Region "Constants"
    Public Const ENCRYPT_MSG_ID As String = "1337" 'Message ID defined by system Engineering for encrypted messages.
    ''' <summary>
    ''' Encrypted salt that frmEncryptAdd decrypts for GenerateKeyFromPhrase. The salt is not part of
    ''' this source, so it is empty like the other hidden keys (Decrypt("")).
    ''' </summary>
    Public Const VipPassPrefix As String = ""

    '*** Constants associated with the Message Header
    Private Const PACKET_VERSION As Byte = 1     'Raw Packet Version.

    Private Const FULL_KEY_LENGTH As Integer = 32 'Length of the full source key (bytes)
    Private Const HEADER_LENGTH As Integer = 16   'Length of the message header (bytes)

    Private Const TIME_STAMP_LENGTH As Integer = 4  'Length of the Packet Time Stamp field. 
    Private Const GROUP_ID_LENGTH As Integer = 4    'Length of the GroupID field.
    Private Const SHA1_HASH_LENGTH As Integer = 20  'Expected length of a SHA-1 hash (20 bytes)
    Private Const VERSION_LENGTH As Integer = 1     'Length of version field. 
    Private Const NUM_SPARE_BYTES As Integer = 3    'Number of Spare Bytes

    Private Const BASE_PACKET_LENGTH As Integer = 48  'Length of an Encapsulated packet with no payload and no variable length fields.
    ' Base = Header + Version + TimeStamp + GroupID + Padding + SHA-1 Hash.
    ' 48 = 16 + 1 + 4 + 4 + 3 + 20.


    '*** Constants for the AES Encryption Scheme.
    Private Const AES_KEY_LENGTH As Integer = 16   'Length of an AES key (bytes)
    Private Const AES_IV_PREFIX_LENGTH As Integer = 12  'Length of the AES IV prefix 
    Private Const AES_IV_TOTAL_LENGTH As Integer = 16   'Total length of the AES IV initialization key.
    ' Total value = Prefix + 4 bytes for prepending the time stamp)

    '*** Offsets to specific data values. 
    ' These are the "minimum offsets".
    Private Const HEADER_OFFSET As Integer = 0       'Offset to the Magic String used to define an encapsulated packet.
    Private Const VERSION_OFFSET As Integer = 16     'Offset to the Cryptographic Version (1 byte)
    Private Const TIME_STAMP_OFFSET As Integer = 20  'Offset to the 4-byte time stamp.
    Private Const GROUP_OFFSET As Integer = 24       'Offset to the GroupID (4 bytes)
    Private Const PAYLOAD_OFFSET As Integer = 28     'Offset to the start of the Payload

    '*** Constants for Time Stamp Validation.
    Private Const TIME_STAMP_RANGE As Integer = 60  '60 Seconds (one minute)

#End Region

#Region "Private Data"
    Private m_Disposed As Boolean
    Private m_Initialized As Boolean

    Private m_EncryptKey As String = String.Empty 'Encryption Key (Base64)
    Private m_GroupID As String = String.Empty 'Encryption Group ID (Hex, two digits/byte, no separators)

    Private m_SrcKey() As Byte = New Byte(FULL_KEY_LENGTH - 1) {} 'Full Source Key.
    Private m_AesKey() As Byte = New Byte((AES_KEY_LENGTH) - 1) {}
    Private m_AesIV() As Byte = New Byte((AES_KEY_LENGTH) - 1) {} 'Base Initializatin Vector
    Private m_GroupBytes() As Byte = New Byte(GROUP_ID_LENGTH - 1) {} 'Encryption Group.
    Private m_HeaderBytes() As Byte = New Byte(HEADER_LENGTH - 1) {}
#End Region

#Region "Public Properties"

    ReadOnly Property EncryptKey() As String
        Get
            Return m_EncryptKey
        End Get
    End Property

    ReadOnly Property GroupID As String
        Get
            Return m_GroupID
        End Get
    End Property
#End Region

#Region "Public Methods"
    ''' <summary>Initializes the Voip Encryptor.</summary>
    ''' <param name="KeyString">The Source Key (BASE64) that defines the encryption source.</param>
    ''' <returns>True if Successful, False otherwise.</returns>
    Public Function Initialize(ByVal KeyString As String) As Boolean
        Dim bReturn As Boolean

        If m_Initialized Then
            bReturn = False 'Already initialized.
        Else
            Try
                Dim KeyBytes() As Byte

                bReturn = True
                If String.IsNullOrWhiteSpace(KeyString) Then
                    bReturn = False 'No key presented.
                Else
                    KeyBytes = Convert.FromBase64String(KeyString)
                    If (KeyBytes Is Nothing) Then
                        bReturn = False 'Conversion failure.
                    ElseIf (KeyBytes.Length <> FULL_KEY_LENGTH) Then
                        bReturn = False 'Invalid length.
                    Else

                        '*** Record the Source and Parsed keys.
                        m_EncryptKey = KeyString
                        Array.Copy(KeyBytes, m_SrcKey, FULL_KEY_LENGTH)

                        '*** Extract and Save off the Generic AES Key
                        Array.Copy(KeyBytes, 0, m_AesKey, 0, AES_KEY_LENGTH)
                        '*** Extract and Save off values needed to encrypt/decrypt Control Messages. 
                        Array.Copy(KeyBytes, AES_KEY_LENGTH, m_AesIV, 0, AES_IV_PREFIX_LENGTH) 'Initialization Vector (Prefix only)
                        Array.Copy(KeyBytes, PAYLOAD_OFFSET, m_GroupBytes, 0, GROUP_ID_LENGTH)

                        m_GroupID = BuildGroupHex(m_GroupBytes, 0)
                        If String.IsNullOrWhiteSpace(m_GroupID) Then
                            bReturn = False 'Group Creation Conversion Failure.
                        End If

                        Dim HeaderString As String
                        Dim HeaderBytes() As Byte
                        HeaderString = String.Format("{0},0,0,8,0", ENCRYPT_MSG_ID) & ControlChars.NullChar
                        HeaderBytes = System.Text.Encoding.ASCII.GetBytes(HeaderString)

                        Array.Clear(m_HeaderBytes, 0, m_HeaderBytes.Length) 'Clear the Header array
                        Array.Copy(HeaderBytes, 0, m_HeaderBytes, 0, HeaderBytes.Length)

                    End If
                End If

            Catch ex As Exception
                bReturn = False

                Trace.WriteLine(ex.ToString())
            Finally
                If bReturn Then
                    m_Initialized = True
                Else
                    Terminate()
                End If
            End Try
        End If

        Return bReturn
    End Function

    ''' <summary>Un-Initializes the Voip Encryptor.</summary>
    Public Sub Terminate()

        Try
            m_Initialized = False
            Array.Clear(m_SrcKey, 0, m_SrcKey.Length)
            Array.Clear(m_AesKey, 0, m_AesKey.Length)
            Array.Clear(m_AesIV, 0, m_AesIV.Length)
            Array.Clear(m_GroupBytes, 0, m_GroupBytes.Length)
            Array.Clear(m_HeaderBytes, 0, m_HeaderBytes.Length)

            m_EncryptKey = String.Empty
            m_GroupID = String.Empty

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

    End Sub

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        Try
            If Not Me.m_Disposed Then
                Me.m_Disposed = True
                If disposing Then
                    Terminate()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Try
            Dispose(True)
            GC.SuppressFinalize(Me)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())

        End Try
    End Sub


    Private Shared Function BuildGroupHex(ByVal SrcBytes() As Byte, ByVal StartIndex As Integer) As String
        Dim x As Integer, EndIndex As Integer
        Dim strBuffer As StringBuilder
        Dim strGroup As String = String.Empty

        Try

            If ((SrcBytes IsNot Nothing) And (StartIndex >= 0)) Then
                EndIndex = StartIndex + GROUP_ID_LENGTH - 1
                If (EndIndex <= SrcBytes.GetUpperBound(0)) Then
                    strBuffer = New StringBuilder(2 * GROUP_ID_LENGTH)
                    For x = StartIndex To EndIndex
                        strBuffer.Append(SrcBytes(x).ToString("x2"))
                    Next
                    strGroup = strBuffer.ToString()
                End If
            End If

        Catch ex As Exception
        End Try

        Return strGroup
    End Function

    Private Shared Function FixedTimeEquals(ByVal FirstBytes() As Byte, ByVal SecondBytes() As Byte) As Boolean
        If (FirstBytes Is Nothing) OrElse (SecondBytes Is Nothing) OrElse (FirstBytes.Length <> SecondBytes.Length) Then
            Return False
        End If

        Dim nDiff As Integer = 0
        For x As Integer = 0 To FirstBytes.Length - 1
            nDiff = nDiff Or (CInt(FirstBytes(x)) Xor CInt(SecondBytes(x)))
        Next

        Return (nDiff = 0)
    End Function

    ''' <summary>Computes a Unique Voip Encryption Key from a Key Phrase and a Salt (if provided).</summary>
    ''' <param name="Passphrase">The User Provided passphrase or key phrase to use in generating the key.</param>
    ''' <param name="SaltValue">The Salt or Distinguishing value or phrase to add to the Key Phrase to distinguish between two or more devices.</param>
    ''' <returns>A BASE-64 encoded key of type Voip, if successful, otherwise an empty string.</returns>
    ''' <remarks></remarks>
    Public Shared Function GenerateKeyFromPhrase(ByVal Passphrase As String, ByVal SaltValue As String) As String
        Dim KeyCode As String
        Dim KeyBuf() As Byte, HashBuf() As Byte
        Dim szResult As String = String.Empty

        Try
            If Not String.IsNullOrWhiteSpace(Passphrase) Then
                If String.IsNullOrWhiteSpace(SaltValue) Then
                    KeyCode = Passphrase
                Else
                    KeyCode = String.Format("{0}{1}", SaltValue, Passphrase)
                End If

                KeyBuf = System.Text.Encoding.UTF8.GetBytes(KeyCode)

                Using CryptoEngine As Security.Cryptography.SHA256CryptoServiceProvider = New Security.Cryptography.SHA256CryptoServiceProvider()
                    HashBuf = CryptoEngine.ComputeHash(KeyBuf)
                End Using

                If HashBuf IsNot Nothing Then
                    If (HashBuf.Length = FULL_KEY_LENGTH) Then
                        szResult = Convert.ToBase64String(HashBuf)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return szResult
    End Function

    ''' <summary>Computes a Random Voip Encryption Key.</summary>
    ''' <returns>Returns a BASE 64 encoded Random Key of type Voip if successful.  An empty string otherwise.</returns>
    ''' <remarks></remarks>
    Public Shared Function GenerateKeyFromRandom() As String
        Dim szKeyString As String = String.Empty
        Dim KeyBuf(FULL_KEY_LENGTH - 1) As Byte

        Try
            Using rng As Security.Cryptography.RandomNumberGenerator = Security.Cryptography.RandomNumberGenerator.Create()
                rng.GetBytes(KeyBuf)

                If KeyBuf IsNot Nothing Then
                    If (KeyBuf.Length = FULL_KEY_LENGTH) Then
                        szKeyString = Convert.ToBase64String(KeyBuf)
                    End If
                End If
            End Using

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return szKeyString
    End Function
    ''' <summary>Extracts the GroupID from a key or control message string received from the user interface.</summary>
    ''' <param name="KeyString">A Text String that contains the Base64 encoded key from which to extract the groupID.</param>
    ''' <returns>A Text String that contains the hex group, if successful.  An empty string otherwise.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetGroupHexFromKey(ByVal KeyString As String) As String
        Dim KeyBuf() As Byte
        Dim lIndex As Integer
        Dim szGroup As String = String.Empty

        Try
            If Not String.IsNullOrWhiteSpace(KeyString) Then
                KeyBuf = Convert.FromBase64String(KeyString)
                If KeyBuf IsNot Nothing Then
                    If (KeyBuf.Length = FULL_KEY_LENGTH) Then
                        lIndex = PAYLOAD_OFFSET
                        szGroup = VoipEncryptor.BuildGroupHex(KeyBuf, lIndex)
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return szGroup
    End Function

    ''' <summary>Extracts the group from the provided packet.</summary>
    ''' <param name="SrcBytes">A Byte Array that contains the encrypted packet</param>
    ''' <returns>The GroupID converted to two digit hex characters for each byte in the Highest Order to lowest order.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetGroupHexFromPacket(ByVal SrcBytes() As Byte) As String
        Dim szReturnValue As String = String.Empty
        Dim lIndex As Integer, VersionCtrl As Byte

        Try
            If (SrcBytes IsNot Nothing) Then
                If (SrcBytes.Length > BASE_PACKET_LENGTH) Then
                    Dim msgID As String

                    msgID = Encoding.ASCII.GetString(SrcBytes, 0, HEADER_LENGTH)
                    If msgID.StartsWith(String.Format("{0},", ENCRYPT_MSG_ID)) Then
                        VersionCtrl = SrcBytes(VERSION_OFFSET)
                        If (VersionCtrl > 0) And (VersionCtrl <= PACKET_VERSION) Then
                            lIndex = GROUP_OFFSET
                            szReturnValue = VoipEncryptor.BuildGroupHex(SrcBytes, lIndex)
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try

        Return szReturnValue
    End Function

    ''' <summary>Encrypts the provided Source Data into a new byte array.</summary>
    ''' <param name="SrcBytes">The Source Data to encrypt.</param>
    ''' <returns>A new byte array that contains the encrypted data, if successful.  A Null value if an error occurs.</returns>
    ''' <remarks></remarks>
    Public Function EncryptCtrl(ByVal SrcBytes() As Byte) As Byte()
        Dim bSuccess As Boolean
        Dim lTimeStamp As Long, TimeStampBytes() As Byte, IVStampBytes() As Byte
        Dim IVBytes() As Byte, EncryptedBytes() As Byte = Nothing, PacketBytes() As Byte = Nothing
        Dim HashBytes() As Byte

        Dim KeyStart As Integer, DataLength As Integer 'Key and Data locations/lengths used during the hash process.

        Try
            If m_Initialized Then
                If SrcBytes Is Nothing Then
                    'Do Nothing.  
                ElseIf (SrcBytes.Length < 1) Then
                    'Do Nothing.  
                Else
                    '*** Create the IV variables.
                    bSuccess = False
                    TimeStampBytes = New Byte(TIME_STAMP_LENGTH - 1) {}
                    IVStampBytes = New Byte(TIME_STAMP_LENGTH - 1) {}

                    '*** Create a variable with the appropriate IV value.
                    '*** Each Encrypted packet has, as part of the cipher engine provided, a Unique 4 byte add-on attached at the end of the IV.
                    '   This add-on consists of the timestamp.  This adds a level of security to the message by guaranteeing a uniqueness to the IV value.
                    '   Because of this, each message (even the same message encrypted multiple times) will encode different.  
                    lTimeStamp = DateTimeOffset.Now.ToUnixTimeSeconds()

                    If lTimeStamp <= UInt32.MaxValue Then
                        Dim uTimeStamp As UInt32

                        uTimeStamp = CType(lTimeStamp, UInt32)
                        IVStampBytes = BitConverter.GetBytes(uTimeStamp)
                        TimeStampBytes = BitConverter.GetBytes(uTimeStamp)
                        If (BitConverter.IsLittleEndian) Then
                            'Reverse needed for the packet's time stamp field
                            Array.Reverse(TimeStampBytes)
                        Else
                            Array.Reverse(IVStampBytes)
                        End If
                        IVBytes = m_AesIV.ToArray() 'Create a unique local copy of the IV (filled out in the class initialization routine)
                        Array.Copy(IVStampBytes, 0, IVBytes, AES_IV_PREFIX_LENGTH, TIME_STAMP_LENGTH) 'Copy the IV Time Stamp into the uniquely generated IV

                        '*** Encrypt the Source Date.
                        'AES Lib attempt.
                        Using aesEngine As AesCryptoServiceProvider = New System.Security.Cryptography.AesCryptoServiceProvider
                            With aesEngine
                                .Mode = CipherMode.CBC
                                .Padding = PaddingMode.PKCS7
                                .KeySize = 128
                                .Key = m_AesKey
                                .IV = IVBytes
                            End With

                            'Create the crypto engine from AES Engine
                            Using engine As ICryptoTransform = aesEngine.CreateEncryptor()

                                Using sourceStream As New MemoryStream()

                                    'Create to stream to actually do the encryption
                                    Using cryptoStream As New CryptoStream(sourceStream, engine, CryptoStreamMode.Write)
                                        cryptoStream.Write(SrcBytes, 0, SrcBytes.Length)
                                        cryptoStream.FlushFinalBlock()

                                        EncryptedBytes = sourceStream.ToArray()

                                    End Using 'Crypto Stream

                                End Using ' Source Stream

                            End Using 'Engine

                        End Using 'AES Engine

                        '*** Build the encrypted message data.
                        If (EncryptedBytes IsNot Nothing) Then
                            If (EncryptedBytes.Length > 0) Then
                                '*** All fields in place, Perform the SHA-1 hash on all data with
                                '       the AES key in the hash position, then put the hash in place.

                                DataLength = EncryptedBytes.Length + BASE_PACKET_LENGTH
                                PacketBytes = New Byte(DataLength - 1) {}

                                Array.Copy(m_HeaderBytes, 0, PacketBytes, HEADER_OFFSET, HEADER_LENGTH) 'Header Byte field
                                PacketBytes(VERSION_OFFSET) = PACKET_VERSION 'Version number
                                Array.Copy(TimeStampBytes, 0, PacketBytes, TIME_STAMP_OFFSET, TIME_STAMP_LENGTH) 'Time Stamp 
                                Array.Copy(m_GroupBytes, 0, PacketBytes, GROUP_OFFSET, m_GroupBytes.Length) 'Group Bytes
                                Array.Copy(EncryptedBytes, 0, PacketBytes, PAYLOAD_OFFSET, EncryptedBytes.Length) 'Encryption payload

                                '*** Add in the AES Key and compute the HASH
                                KeyStart = PAYLOAD_OFFSET + EncryptedBytes.Length
                                Array.Copy(m_AesKey, 0, PacketBytes, KeyStart, m_AesKey.Length)

                                DataLength = PacketBytes.Length - SHA1_HASH_LENGTH + AES_KEY_LENGTH
                                Using hashEngine As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider()
                                    HashBytes = hashEngine.ComputeHash(PacketBytes, 0, DataLength)
                                End Using

                                If HashBytes IsNot Nothing Then
                                    If HashBytes.Length = SHA1_HASH_LENGTH Then
                                        Array.Clear(PacketBytes, KeyStart, m_AesKey.Length)
                                        Array.Copy(HashBytes, 0, PacketBytes, KeyStart, HashBytes.Length)

                                        bSuccess = True
                                    End If
                                End If

                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            If (Not bSuccess) Or (Not m_Initialized) Then
                PacketBytes = Nothing
            End If
        End Try

        'Return the encrypted packet.
        Return PacketBytes
    End Function

    ''' <summary>Decrypts the provided encrypted data packet into a new byte array</summary>
    ''' <param name="SrcBytes">The encrypted data packet to decrypt</param>
    ''' <returns>A new byte array that contains the clear data, if successful.  A Null value if an error occurs.</returns>
    ''' <remarks></remarks>
    Public Function DecryptCtrl(ByVal SrcBytes() As Byte) As Byte()
        Dim bSuccess As Boolean
        Dim GroupMatch As Boolean
        Dim lIndex As Integer
        Dim TimeStampBytes() As Byte = New Byte(TIME_STAMP_LENGTH - 1) {}
        Dim TimeStamp As Long, MsgTimeStamp As UInt32 'Convert value into unsigned are needed for BUT32
        Dim IVBytes(), EncryptedDataBytes(), CalcHashBytes(), MsgHashBytes() As Byte
        Dim DecryptedDataBytes() As Byte = Nothing
        Dim HashStart As Integer
        Dim DataLength As Integer

        Try
            '*** Verify Basic packet requirements (length & message ID)
            If m_Initialized Then
                If (SrcBytes IsNot Nothing) Then
                    If (SrcBytes.Length > BASE_PACKET_LENGTH) Then
                        Dim msgID As String

                        msgID = Encoding.ASCII.GetString(SrcBytes, 0, HEADER_LENGTH)
                        If msgID.StartsWith(String.Format("{0},", ENCRYPT_MSG_ID)) Then
                            '*** Now validate group and time stamp
                            GroupMatch = True
                            If (GroupMatch) Then
                                If (SrcBytes(VERSION_OFFSET) > 1) Then
                                    GroupMatch = False
                                End If
                            End If

                            '*** Verify Group
                            If (GroupMatch) Then
                                For lIndex = 0 To GROUP_ID_LENGTH - 1
                                    If (m_GroupBytes(lIndex) <> SrcBytes(lIndex + GROUP_OFFSET)) Then
                                        GroupMatch = False
                                        Exit For
                                    End If
                                Next
                            End If

                            '*** Verify the time stamp.
                            If (GroupMatch) Then
                                '*** Get the Time Stamp.
                                Array.Copy(SrcBytes, TIME_STAMP_OFFSET, TimeStampBytes, 0, TIME_STAMP_LENGTH)
                                If (BitConverter.IsLittleEndian) Then
                                    Array.Reverse(TimeStampBytes)
                                End If
                                MsgTimeStamp = BitConverter.ToUInt32(TimeStampBytes, 0)

                                '*** Now Validate the time stamp (within 60 seconds of current time).
                                TimeStamp = DateTimeOffset.Now.ToUnixTimeSeconds()
                                If (Math.Abs(TimeStamp - MsgTimeStamp) > TIME_STAMP_RANGE) Then
                                    GroupMatch = False
                                End If
                            End If


                            If (GroupMatch) Then
                                HashStart = SrcBytes.Length - SHA1_HASH_LENGTH
                                MsgHashBytes = New Byte(SHA1_HASH_LENGTH - 1) {}
                                Array.Copy(SrcBytes, HashStart, MsgHashBytes, 0, SHA1_HASH_LENGTH)

                                '*** Now add in the AES Key
                                Array.Clear(SrcBytes, HashStart, SHA1_HASH_LENGTH)
                                Array.Copy(m_AesKey, 0, SrcBytes, HashStart, m_AesKey.Length)

                                'Now compute the hash
                                DataLength = SrcBytes.Length - SHA1_HASH_LENGTH + AES_KEY_LENGTH
                                Using hashEngine As SHA1CryptoServiceProvider = New SHA1CryptoServiceProvider()
                                    CalcHashBytes = hashEngine.ComputeHash(SrcBytes, 0, DataLength)
                                End Using

                                'Fill the data back in for the SHA1 hash position.
                                Array.Clear(SrcBytes, HashStart, m_AesKey.Length)
                                Array.Copy(MsgHashBytes, 0, SrcBytes, HashStart, MsgHashBytes.Length)

                                'Finally - Verify the SHA-1 Hash.
                                If Not (FixedTimeEquals(MsgHashBytes, CalcHashBytes)) Then
                                    GroupMatch = False
                                End If

                            End If

                            '*** Decrypt the Message now.

                            If (GroupMatch) Then
                                DataLength = SrcBytes.Length - BASE_PACKET_LENGTH
                                EncryptedDataBytes = New Byte(DataLength - 1) {}
                                Array.Copy(SrcBytes, PAYLOAD_OFFSET, EncryptedDataBytes, 0, DataLength)

                                'Copy the IV Key and then add in the time stamp (reversed) from the packet itself.  
                                IVBytes = m_AesIV.ToArray() 'Copy to local variable.
                                Array.Copy(SrcBytes, TIME_STAMP_OFFSET, TimeStampBytes, 0, TIME_STAMP_LENGTH)
                                Array.Reverse(TimeStampBytes)
                                Array.Copy(TimeStampBytes, 0, IVBytes, AES_IV_PREFIX_LENGTH, TIME_STAMP_LENGTH)

                                '*** Now use AES to decrypt the encrypted data.
                                Using aesEngine As AesCryptoServiceProvider = New System.Security.Cryptography.AesCryptoServiceProvider
                                    With aesEngine
                                        .Mode = CipherMode.CBC
                                        .Padding = PaddingMode.PKCS7
                                        .KeySize = 128
                                        .Key = m_AesKey
                                        .IV = IVBytes 'Use the locally modified version containing the reversed timestamp.
                                    End With

                                    'Create the crypto engine from AES Engine
                                    Using engine As ICryptoTransform = aesEngine.CreateDecryptor()

                                        Using sourceStream As New MemoryStream()

                                            'Create to stream to actually do the decryption
                                            Using cryptoStream As New CryptoStream(sourceStream, engine, CryptoStreamMode.Write)
                                                cryptoStream.Write(EncryptedDataBytes, 0, EncryptedDataBytes.Length)
                                                cryptoStream.FlushFinalBlock()

                                                'Retreive the decrypted data.
                                                DecryptedDataBytes = sourceStream.ToArray()

                                                'If all this success - set the success flag.
                                                bSuccess = True
                                            End Using 'Crypto Stream
                                        End Using 'Source Stream
                                    End Using 'Engine
                                End Using 'AES Engine

                            End If
                        End If

                    End If
                End If

            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            If (Not bSuccess) Or (Not m_Initialized) Then
                DecryptedDataBytes = Nothing
            End If
        End Try

        'Return the decrypted packet.
        Return DecryptedDataBytes

    End Function
#End Region
End Class
'End VoipEncryptor.  An implementation of the VoipEncryption class.
End Namespace
