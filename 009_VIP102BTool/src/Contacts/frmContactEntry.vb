' Runs a dialog that creates or edits one address book contact. On load it fills the embedded
' entry control and three type checkboxes from ContactItem, then moves that item into m_OrigItem
' and clears ContactItem. OK checks the change flags, validates through VerifyData, and builds a
' new dbContactAddress from the entry control. It then either adds that item or edits the existing
' one through ManagedAB, which must be set before OK is pressed for anything to be saved.
' Afterwards the caller reads DialogResult and ContactItem.
Imports VIP102BTool.ContactSupport
Imports VoipDataAccess.DataItems

Namespace Contacts
Friend Class frmContactEntry

    ''' <summary>
    ''' Tracks only changes to the type checkboxes; the entry control keeps its own InfoChanged
    ''' flag, and OK looks at both.
    ''' </summary>
    Private m_InfoChanged As Boolean = False
    Private m_ManagedAB As ManagedAddressBook = Nothing
    ''' <summary>
    ''' Holds the item passed in before load; Nothing means the dialog is adding a new contact
    ''' rather than editing one.
    ''' </summary>
    Private m_OrigItem As dbContactAddress = Nothing

    ''' <summary>
    ''' Input before the form is shown, cleared on load, and set again only after a successful save,
    ''' so a cancelled dialog leaves it Nothing.
    ''' </summary>
    Public Property ContactItem As dbContactAddress = Nothing
    ''' <summary>
    ''' Used only when adding a new item, to preselect one type checkbox.
    ''' </summary>
    Public Property ContactType As ContactTypes = ContactSupport.ContactTypes.None

    Private Sub frmContactEntry_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Cursor = Cursors.WaitCursor

            Me.Icon = My.Resources.ContactIcon
            LoadSettings(ContactItem)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' Done in Finally so the original item is kept even if loading throws.
            m_OrigItem = ContactItem
            ContactItem = Nothing
            Cursor = Cursors.Default
        End Try
    End Sub

    Public Property ManagedAB() As ManagedAddressBook
        Get
            Return m_ManagedAB
        End Get
        Set(ByVal value As ManagedAddressBook)
            m_ManagedAB = value
        End Set
    End Property

#Region "Button Functions"

    Private Sub cmdOK_Click(sender As System.Object, e As System.EventArgs) Handles cmdOK.Click

        Dim blnMsgShown As Boolean

        Try
            ' Nothing was edited, so the dialog closes as Cancel without touching the address
            ' book.
            If (m_InfoChanged = False) And (EntryControl.InfoChanged = False) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            ElseIf (EntryControl.AnyDataEntered = False) And (m_OrigItem Is Nothing) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            ElseIf (SaveData(blnMsgShown) = True) Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                ' DialogResult stays unset here, so the form remains open; the generic message
                ' appears only when no more specific one was already shown.
                If (blnMsgShown = False) Then
                    MsgBox("The address book entry could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Info Changed"

    ''' <summary>
    ''' Also fires when LoadItemTypes sets the boxes, which is why LoadSettings clears this flag
    ''' afterwards.
    ''' </summary>
    Private Sub ContactType_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles chkContractor.CheckedChanged, chkCustomer.CheckedChanged, chkSupport.CheckedChanged
        Try
            m_InfoChanged = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Load Settings"

    Private Function LoadItemTypes(Item As dbContactAddress) As Boolean

        Try
            If (Item Is Nothing) Then
                ' Case Else leaves every box unchecked, and VerifyData then makes the user choose
                ' a type.
                Select Case (ContactType)
                    Case ContactSupport.ContactTypes.Contractor
                        chkContractor.Checked = True
                    Case ContactSupport.ContactTypes.Customer
                        chkCustomer.Checked = True
                    Case ContactSupport.ContactTypes.Support
                        chkSupport.Checked = True
                    Case Else

                End Select
            Else
                chkContractor.Checked = Item.Contractor
                chkCustomer.Checked = Item.Customer
                chkSupport.Checked = Item.Support
            End If

            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Function LoadSettings(Item As dbContactAddress) As Boolean

        Try
            Dim blnOK As Boolean

            blnOK = True  'Initialize the return value to true.

            ' Both loaders run even when the first fails, so the checkboxes are still filled.
            If (EntryControl.LoadItem(Item) = False) Then
                blnOK = False
            End If

            If (LoadItemTypes(Item) = False) Then
                blnOK = False
            End If

            Return blnOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        Finally
            ' Flags are reset after loading because filling the controls in code raises their
            ' change events. A stored item whose type is not set is marked changed, so OK saves it
            ' instead of closing as Cancel.
            EntryControl.InfoChanged = False
            m_InfoChanged = False

            If (Item IsNot Nothing) Then
                If (Item.TypeIsSet = False) Then
                    m_InfoChanged = True
                End If
            End If
        End Try
    End Function

#End Region

#Region "Save Settings"

    ''' <summary>
    ''' Returns True after a successful add or edit, or when the edit changed nothing. MsgShown
    ''' reports whether the user already saw an error, and with no ManagedAB it returns False
    ''' without any message.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean

        Dim blnReturn As Boolean
        Dim blnValid As Boolean
        Dim blnAdd As Boolean
        Dim ItemBase As dbContactBase
        Dim ItemAddr As dbContactAddress

        Try
            blnReturn = False
            MsgShown = False

            blnAdd = (m_OrigItem Is Nothing)

            If (m_ManagedAB IsNot Nothing) Then
                If (VerifyData(MsgShown) = True) Then
                    Cursor = Cursors.WaitCursor
                    ItemBase = EntryControl.GetItem
                    If (ItemBase IsNot Nothing) Then
                        blnValid = True
                        ItemAddr = New dbContactAddress(ItemBase)

                        If (blnAdd = True) Then
                            ' New entries get their ID from the address book, not from the entry
                            ' control.
                            ItemAddr.ContactID = m_ManagedAB.GetNewContactID
                        Else
                            ' When editing, the ID coming back from the entry control must equal
                            ' the original one; a mismatch fails the save with no specific
                            ' message.
                            If (StrComp(ItemAddr.ContactID, m_OrigItem.ContactID) <> 0) Then
                                blnValid = False
                            End If
                        End If

                        If (blnValid = True) Then
                            If (ItemAddr.HasValidID = False) Then
                                blnValid = False
                            End If
                        End If

                        If (blnValid = True) Then
                            ItemAddr.UtcLastModified = Date.UtcNow
                            ItemAddr.Contractor = chkContractor.Checked
                            ItemAddr.Customer = chkCustomer.Checked
                            ItemAddr.Support = chkSupport.Checked

                            If (blnAdd = True) Then
                                blnReturn = m_ManagedAB.AddContact(ItemAddr)
                            Else
                                ' When nothing differs from the original, no write is made and the
                                ' result is True. ContactItem then ends up Nothing, so the caller
                                ' sees OK with no item.
                                If (ItemAddr.SettingsMatch(m_OrigItem) = True) Then
                                    blnReturn = True
                                    ItemAddr = Nothing
                                Else
                                    blnReturn = m_ManagedAB.EditContact(ItemAddr)
                                End If
                            End If

                            If (blnReturn = True) Then
                                ContactItem = ItemAddr
                            End If
                        End If
                    End If
                End If
            End If

            Return blnReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return blnReturn
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

#End Region

#Region "Verify Data"

    ''' <summary>
    ''' Runs its checks in order, each only while no earlier one has failed, and shows at most one
    ''' message. If the entry control reports that it already showed its own message, no second box
    ''' appears.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean
        Dim blnReturn As Boolean
        Dim CheckText As String

        Try
            blnReturn = False
            MsgShown = False
            ' An empty CheckText means no problem has been found yet.
            CheckText = ""  'Initialize variables.

            Cursor = Cursors.WaitCursor

            If (CheckText.Length = 0) And (MsgShown = False) Then
                If (EntryControl.VerifyData(False, MsgShown) = False) Then
                    If (MsgShown = False) Then
                        CheckText = "Settings for this address book entry could not be validated."
                    End If
                End If
            End If

            If (CheckText.Length = 0) And (MsgShown = False) Then
                ' At least one type is required; more than one may be selected.
                If (chkContractor.Checked = False) And (chkCustomer.Checked = False) And (chkSupport.Checked = False) Then
                    CheckText = "Please select the type of item that this entry represents."
                End If
            End If

            If (Len(CheckText) = 0) And (MsgShown = False) Then
                blnReturn = True  'Data appears valid.
            Else
                If (MsgShown = False) Then
                    MsgShown = True
                    ' The cursor is restored before the modal message box so the user does not see
                    ' the wait cursor while reading it.
                    Cursor = Cursors.Default
                    MsgBox(CheckText, MsgBoxStyle.Exclamation, "Invalid Data")
                End If
            End If

            Return blnReturn
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return blnReturn
        Finally
            Cursor = Cursors.Default
        End Try
    End Function

#End Region

End Class
End Namespace
