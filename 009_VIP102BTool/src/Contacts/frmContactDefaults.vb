Imports VoipDataAccess.DataItems

Namespace Contacts
''' <summary>
''' Chooses the default contractor, customer and support contact of the working address book
''' (ManagedAB). Each list offers the contacts flagged with that type, plus "(None)". OK saves the
''' defaults in the book's file; the caller reloads its list after OK.
''' </summary>
Friend Class frmContactDefaults

    ''' <summary>
    ''' Its item carries an empty ID, and SetDefaults treats an empty ID as no default for that
    ''' type.
    ''' </summary>
    Private Const NONE_DESC As String = "(None)"

    ''' <summary>
    ''' Must be set before the form is shown; while it is Nothing the lists hold only "(None)" and
    ''' OK always fails with the message box.
    ''' </summary>
    Public Property ManagedAB As ManagedAddressBook = Nothing

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub frmContactDefaults_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.ContactIcon
            LoadData()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            ' Setting DialogResult on a modal form closes it and returns this value to the caller.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Try
            ' On a failed save the form stays open, so the user can try again or cancel.
            If SaveData() Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
            Else
                MsgBox("The default contacts could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the three lists from the book and selects the current defaults.
    ''' </summary>
    Friend Function LoadData() As Boolean
        Try
            Dim Contacts As Dictionary(Of String, dbContactAddress)
            Dim Defaults As DefaultContacts

            If Me.ManagedAB Is Nothing Then
                Contacts = New Dictionary(Of String, dbContactAddress)
                Defaults = New DefaultContacts
            Else
                ' These are copies, so filling the lists cannot change the book.
                Contacts = Me.ManagedAB.GetContacts()
                Defaults = Me.ManagedAB.GetDefaults()
            End If

            FillCombo(cboContractor, Contacts, ContactTypes.Contractor, Defaults.Contractor)
            FillCombo(cboCustomer, Contacts, ContactTypes.Customer, Defaults.Customer)
            FillCombo(cboSupport, Contacts, ContactTypes.Support, Defaults.Support)

            Return Me.ManagedAB IsNot Nothing
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes the selected defaults to the book.
    ''' </summary>
    Friend Function SaveData() As Boolean
        Try
            If Me.ManagedAB Is Nothing Then Return False

            Dim Defaults As New DefaultContacts
            Defaults.Contractor = GetSelectedID(cboContractor)
            Defaults.Customer = GetSelectedID(cboCustomer)
            Defaults.Support = GetSelectedID(cboSupport)

            Return Me.ManagedAB.SetDefaults(Defaults)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A default whose contact no longer has the type is not listed, so "(None)" stays selected and
    ''' OK then clears that default. Example: contractors "Beta" and "alpha" with Beta's ID as
    ''' default give "(None)", "alpha", "Beta", with index 2 selected.
    ''' </summary>
    Private Sub FillCombo(ByVal cbo As ComboBox, ByVal Contacts As Dictionary(Of String, dbContactAddress), _
                          ByVal ContactType As ContactTypes, ByVal DefaultID As String)
        Dim Items As New List(Of clsItemForStrList)

        cbo.BeginUpdate()
        Try
            cbo.Items.Clear()
            cbo.Items.Add(New clsItemForStrList("", NONE_DESC))

            For Each Item As dbContactAddress In Contacts.Values
                If IsContactType(Item, ContactType) Then
                    Items.Add(New clsItemForStrList(Item.ContactID, Item.Description))
                End If
            Next
            ' Sorting ignores case; "(None)" was added straight to the combo, not to Items, so it
            ' stays first.
            Items.Sort(Function(a, b) StrComp(a.ItemDesc, b.ItemDesc, CompareMethod.Text))

            ' Selecting "(None)" first makes it the fallback when no listed contact matches
            ' DefaultID.
            cbo.SelectedIndex = 0
            For Each ListItem As clsItemForStrList In Items
                cbo.Items.Add(ListItem)
                If Not String.IsNullOrEmpty(DefaultID) AndAlso ListItem.ItemVal = DefaultID Then
                    cbo.SelectedIndex = cbo.Items.Count - 1
                End If
            Next
        Finally
            ' In Finally so that EndUpdate always pairs with BeginUpdate; otherwise the combo
            ' would stop redrawing after an error.
            cbo.EndUpdate()
        End Try
    End Sub

    Private Function GetSelectedID(ByVal cbo As ComboBox) As String
        ' Nothing selected gives "", the same result as choosing "(None)".
        If cbo.SelectedItem Is Nothing Then Return ""
        Return CType(cbo.SelectedItem, clsItemForStrList).ItemVal
    End Function

End Class
End Namespace
