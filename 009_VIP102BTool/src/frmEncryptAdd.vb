' Creates a new encryption key, either from a passphrase the user types twice or at random,
' derives its group value, checks the database for a conflict, stores the key, and returns the
' stored record through CacheRec with an OK result. Load clears CacheRec and restores the mode and
' retain choice from shared fields. Only a successful generate updates those fields, so each new
' dialog instance starts with the last successful choices. SetupMode enables the phrase inputs
' only in phrase mode, and it runs after load and on each change of the phrase button. CacheRec
' stays Nothing unless the dialog closes with OK.
Imports VIP102BTool.VoipComm
Imports VoipDataAccess.DataItems

Friend Class frmEncryptAdd
    Private Enum GenMode
        PhraseMode = 0
        RandomMode = 1
    End Enum

    ''' <summary>
    ''' Per instance: true only until the first Activated event has run.
    ''' </summary>
    Private m_TryFocus As Boolean = True     'used to determine whether focus should be forced

    ''' <summary>
    ''' Shared, so these values outlive each dialog instance; the first use defaults to retain
    ''' checked and phrase mode.
    ''' </summary>
    Private Shared m_LastRetain As Boolean = True
    Private Shared m_LastMode As GenMode = GenMode.PhraseMode
    Private _CacheRec As dbEncryptCache
    '==============================================================================
    Public Property CacheRec As dbEncryptCache
        Get
            Return _CacheRec
        End Get
        Set(value As dbEncryptCache)
            _CacheRec = value
        End Set
    End Property
    '==============================================================================
    Private Sub frmEncryptAdd_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Clearing this first means a caller never sees a record from an earlier run of this
            ' instance.
            CacheRec = Nothing

            'setup
            Dim ico As System.Drawing.Icon = My.Resources.LockIcon
            Me.Icon = ico

            chkRetainKey.Checked = m_LastRetain     'carry forward
            If m_LastMode = GenMode.RandomMode Then
                rbPhrase.Checked = False
                rbRandom.Checked = True
            Else
                rbRandom.Checked = False
                rbPhrase.Checked = True
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Runs in Finally, so the enabled state of the inputs matches the selected mode even
            ' if the icon or option setup throws.
            Call SetupMode()
        End Try
    End Sub
    '==============================================================================
    Private Sub frmEncryptAdd_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        'set focus
        Try
            'do not let the form steal focus when user switches back to app after having clicked away
            If m_TryFocus AndAlso rbPhrase.Checked Then txtPhrase.Focus()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            ' Cleared in Finally, so focus is tried only on the first activation, even if that
            ' attempt throws.
            m_TryFocus = False
        End Try
    End Sub
    '==============================================================================
    Private Sub rbPhrase_CheckedChanged(sender As Object, e As EventArgs) Handles rbPhrase.CheckedChanged
        Try
            Call SetupMode()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '==============================================================================
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Try
            ' In a modal dialog, setting DialogResult closes the form; CacheRec is still Nothing
            ' here.
            Me.DialogResult = DialogResult.Cancel

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    '==============================================================================
    Private Sub cmdGenerate_Click(sender As Object, e As EventArgs) Handles cmdGenerate.Click
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim ReturnID As Integer = 0
            Dim errMsg As String = String.Empty

            Dim newRec As dbEncryptCache
            Dim tmpKey As String = String.Empty
            Dim tmpGroup As String

            'determine gen mode
            Dim selMode As GenMode = If(rbPhrase.Checked, GenMode.PhraseMode, GenMode.RandomMode)
            Select Case selMode
                Case GenMode.PhraseMode
                    'gen passkey from phrase
                    Dim phrase1 As String = txtPhrase.Text
                    Dim phrase2 As String = txtConfirm.Text

                    ' Whitespace-only input counts as empty and is rejected.
                    If String.IsNullOrWhiteSpace(phrase1) Then
                        Me.Cursor = Cursors.Default
                        errMsg = "A valid passphrase is required to generate the key."
                        MsgBox(errMsg, MsgBoxStyle.Exclamation, "Invalid Passphrase")
                        Return
                    ElseIf StrComp(phrase1, phrase2) <> 0 Then
                        Me.Cursor = Cursors.Default
                        errMsg = "The entered phrases do not match."
                        MsgBox(errMsg, MsgBoxStyle.Exclamation, "Invalid Passphrase")
                        Return
                    End If

                    'get passphrase
                    Dim crypt As New clsSimpleCrypto
                    ' The user's phrase is combined with a second phrase obtained by decrypting a
                    ' stored constant.
                    Dim passPhrase As String = crypt.Decrypt(VoipEncryptor.VipPassPrefix)

                    tmpKey = VoipEncryptor.GenerateKeyFromPhrase(phrase1, passPhrase)

                Case GenMode.RandomMode
                    'gen passkey from random
                    tmpKey = VoipEncryptor.GenerateKeyFromRandom()

                Case Else
                    'not handled
            End Select

            'validate key generation
            If String.IsNullOrWhiteSpace(errMsg) Then
                ' Both modes reach this check, so an empty key from either generator stops here
                ' with the dialog still open.
                If String.IsNullOrWhiteSpace(tmpKey) Then
                    Me.Cursor = Cursors.Default
                    errMsg = "The encryption key could not be generated."
                    MsgBox(errMsg, MsgBoxStyle.Exclamation, "Key Error")
                    Return
                End If

                ' The group is derived from the key, and the conflict check below uses both
                ' values.
                tmpGroup = VoipEncryptor.GetGroupHexFromKey(tmpKey)

                ' No automatic retry happens; the user must click Generate again.
                If dbAccess.EncryptCache_GroupExists(tmpKey, tmpGroup) Then
                    'some conflict - rare, but possible - best to kick out an error and let user try again
                    Me.Cursor = Cursors.Default
                    errMsg = "Key conflict detected.  Please try again."
                    MsgBox(errMsg, MsgBoxStyle.Exclamation, "Key Error")
                    Return

                Else
                    'insert the record
                    newRec = New dbEncryptCache
                    newRec.EncryptKey = tmpKey
                    newRec.EncryptGroup = tmpGroup
                    newRec.RetainKey = chkRetainKey.Checked
                    ' A newly stored key is not marked as the last assigned one.
                    newRec.LastAssigned = False

                    ' The store call returns the new record ID, and 0 is treated as failure.
                    ReturnID = dbAccess.EncryptCache_StoreKey(newRec, True)

                    If ReturnID = 0 Then
                        Me.Cursor = Cursors.Default
                        errMsg = "The encryption key could not be finalized."
                        MsgBox(errMsg, MsgBoxStyle.Exclamation, "Data Error")
                        Return
                    End If

                    ' The ID is copied back so the caller gets a record that matches the stored
                    ' row.
                    newRec.KeyID = ReturnID
                    Me.CacheRec = newRec

                    'record settings for next time
                    m_LastMode = selMode
                    m_LastRetain = newRec.RetainKey

                    'all good
                    Me.Cursor = Cursors.Default
                    Me.DialogResult = DialogResult.OK
                End If
            End If

        Catch ex As Exception
            ' Exceptions are only logged; DialogResult is not set, so the dialog stays open.
            Trace.WriteLine(ex.ToString)

        Finally
            ' Finally also runs on each early Return above, so the wait cursor is always restored.
            Me.Cursor = Cursors.Default
        End Try
    End Sub
    '==============================================================================
    Private Sub SetupMode()
        'sets the gui based on the selected mode
        Try
            ' In random mode the phrase boxes are only disabled; any text already typed in them is
            ' kept.
            Dim promptPhrase As Boolean = rbPhrase.Checked

            lblPhrase.Enabled = promptPhrase
            lblConfirm.Enabled = promptPhrase
            txtPhrase.Enabled = promptPhrase
            txtConfirm.Enabled = promptPhrase

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
End Class
