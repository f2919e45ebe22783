' Keeps a cache of VoipEncryptor objects under one lock, indexed twice: by the key string each was
' initialized with and by the group ID each reports. CreateEncryptors fills both dictionaries
' together. EncryptCtrl finds an encryptor by key and registers an unknown key on demand.
' DecryptCtrl finds one by the group ID read from the packet itself, so a packet decrypts only
' after a key with that group has been registered. DestroyEncryptors disposes every cached
' encryptor and clears PrimaryKey, and Dispose runs it once.
Namespace VoipComm
Friend Class EncryptionManager
    Implements IDisposable

    'Private properties.
    Private m_Lock As New Object
    ''' <summary>
    ''' Set once by Dispose; after that CreateEncryptors caches nothing new and EncryptCtrl and
    ''' DecryptCtrl return Nothing.
    ''' </summary>
    Private m_Disposed As Boolean
    ''' <summary>
    ''' The first key cached while the cache was empty; reset to empty by DestroyEncryptors.
    ''' </summary>
    Private m_PrimaryKey As String = String.Empty

    'Encrypt keys stores handles to encryptor objects for a given encrypt key.
    Private m_KeyLookup As New Dictionary(Of String, VoipEncryptor)

    'Group IDs store handles to encryptor objects for a given group ID.
    Private m_GroupLookup As New Dictionary(Of String, VoipEncryptor)

    '*************************************************************
    '*                        Properties
    '*************************************************************

    Public ReadOnly Property PrimaryKey As String
        Get
            Return m_PrimaryKey
        End Get
    End Property

    '*************************************************************
    '*                        Destructor
    '*************************************************************
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The flag is set before releasing encryptors, so a second Dispose call does nothing.
            If Not Me.m_Disposed Then
                m_Disposed = True
                If disposing Then
                    DestroyEncryptors()
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Dispose(True)
            GC.SuppressFinalize(Me)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    '*************************************************************
    '*                        Methods
    '*************************************************************
    Public Function CreateEncryptors(ByVal KnownKeys As List(Of String)) As Boolean
        ' The result starts True and turns False whenever any key fails or throws; a Nothing or
        ' empty list returns True without doing anything.
        CreateEncryptors = True
        Try
            If (KnownKeys IsNot Nothing) AndAlso (KnownKeys.Count > 0) Then
                ' The lock covers the whole loop so both dictionaries and m_PrimaryKey change
                ' together; EncryptCtrl calls in while already holding this lock, which SyncLock
                ' allows on the same thread.
                SyncLock (m_Lock)
                    Dim bSuccess As Boolean
                    Dim TempEncryptor As VoipEncryptor = Nothing
                    Dim sKeyGroup As String
                    For Each sKey As String In KnownKeys
                        Try
                            ' Reset on each pass so the Finally block disposes only the encryptor
                            ' created in this pass.
                            bSuccess = False : TempEncryptor = Nothing

                            'Only create encryptors we don't already have.
                            If m_KeyLookup.ContainsKey(sKey) Then
                                ' A key that is already cached counts as success, so registering
                                ' the same list again is harmless.
                                bSuccess = True
                            Else

                                'Create a new encryptor.
                                TempEncryptor = New VoipEncryptor()
                                ' If initialization fails, bSuccess stays False and the Finally
                                ' block disposes the new encryptor.
                                If TempEncryptor.Initialize(sKey) Then

                                    'Cache the new crypto deal on it's corresponds IDs.
                                    'Cache is keyed off of both the primary key and secondary key.
                                    sKeyGroup = TempEncryptor.GroupID
                                    ' m_GroupLookup holds one encryptor per group, so a key whose
                                    ' group is blank or already taken is not cached; its encryptor
                                    ' is disposed and the result becomes False.
                                    If (Not String.IsNullOrWhiteSpace(sKeyGroup)) AndAlso
                                                (Not m_GroupLookup.ContainsKey(sKeyGroup)) AndAlso
                                                (Not m_Disposed) Then
                                        ' Both adds happen together, so the two dictionaries
                                        ' always reference the same set of encryptors.
                                        m_KeyLookup.Add(sKey, TempEncryptor)
                                        m_GroupLookup.Add(sKeyGroup, TempEncryptor)

                                        'Set the Primary key
                                        m_PrimaryKey = If(m_KeyLookup.Count = 1, sKey, m_PrimaryKey)

                                        bSuccess = True
                                    End If
                                End If
                            End If
                        Catch ex As Exception
                            ' A failure on one key is recorded but does not stop the loop from
                            ' processing the remaining keys.
                            CreateEncryptors = False
                            Trace.WriteLine(ex.ToString)
                        Finally
                            'Cleanup things that were not successful.
                            If Not bSuccess Then
                                CreateEncryptors = False
                                If TempEncryptor IsNot Nothing Then
                                    TempEncryptor.Dispose()
                                    TempEncryptor = Nothing
                                End If
                            End If
                        End Try
                    Next
                End SyncLock
            End If

        Catch ex As Exception

            CreateEncryptors = False
            Trace.WriteLine(ex.ToString)

        End Try
    End Function

    ''' <summary>
    ''' Both dictionaries hold the same objects, so disposing only through m_KeyLookup releases each
    ''' encryptor exactly once.
    ''' </summary>
    Public Sub DestroyEncryptors()
        SyncLock (m_Lock)
            Try
                'Kill current primary key as it may no longer exist in which
                'case we will pick a new primary key during the next call to
                'create encryptors.
                m_PrimaryKey = String.Empty

                'Release existing encryptors.
                If m_KeyLookup.Count > 0 Then
                    For Each encryptor As VoipEncryptor In m_KeyLookup.Values
                        encryptor.Dispose()
                    Next
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                ' Clearing happens in Finally, so even if a Dispose throws, no disposed encryptor
                ' stays reachable through either lookup.
                m_KeyLookup.Clear()
                m_GroupLookup.Clear()
            End Try
        End SyncLock
    End Sub

    'Creator ensures that the requested encryption key exists.
    Public Function EncryptCtrl(ByVal EncryptKey As String,
                                ByVal SrcBytes() As Byte) As Byte()
        ' Returns Nothing if the key cannot be registered, if encryption throws, or once the
        ' manager is disposed.
        EncryptCtrl = Nothing
        Dim TempEncryptor As VoipEncryptor = Nothing
        Try

            ' A blank key means no encryption: the caller gets a copy of the input, or Nothing if
            ' the input is Nothing.
            If String.IsNullOrWhiteSpace(EncryptKey) Then
                If SrcBytes IsNot Nothing Then EncryptCtrl = SrcBytes.ToArray()
            Else
                SyncLock (m_Lock)
                    'If this key has not yet been added, try to add it.
                    If Not (m_KeyLookup.TryGetValue(EncryptKey, TempEncryptor)) Then
                        Dim KnownKeys As New List(Of String)
                        KnownKeys.Add(EncryptKey)
                        ' If registration fails, TempEncryptor is left as Nothing by the failed
                        ' TryGetValue above, so nothing is encrypted.
                        If (CreateEncryptors(KnownKeys)) Then
                            If Not (m_KeyLookup.TryGetValue(EncryptKey, TempEncryptor)) Then
                                TempEncryptor = Nothing
                            End If
                        End If
                    End If
                    If (TempEncryptor IsNot Nothing) And (Not m_Disposed) Then
                        'Encrypt the message.
                        EncryptCtrl = TempEncryptor.EncryptCtrl(SrcBytes)
                    End If
                End SyncLock
            End If

        Catch oExc As Exception
            Trace.WriteLine(oExc.ToString)
        End Try
    End Function

    ''' <summary>
    ''' The encryptor is chosen by the group ID carried in the packet rather than by a key argument;
    ''' an unknown group yields Nothing.
    ''' </summary>
    Public Function DecryptCtrl(ByVal SrcBytes() As Byte) As Byte()
        DecryptCtrl = Nothing
        Dim TempEncryptor As VoipEncryptor = Nothing
        Try
            Dim sGroupID As String = VoipEncryptor.GetGroupHexFromPacket(SrcBytes)
            SyncLock (m_Lock)
                ' If the extracted group ID were Nothing, TryGetValue would throw
                ' ArgumentNullException, which is caught below and leaves the result as Nothing.
                If (m_GroupLookup.TryGetValue(sGroupID, TempEncryptor)) Then
                    If (TempEncryptor IsNot Nothing) And (Not m_Disposed) Then
                        'Decrypt the message.
                        DecryptCtrl = TempEncryptor.DecryptCtrl(SrcBytes)
                    End If
                End If
            End SyncLock

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function


End Class
End Namespace
