' A Windows Forms user control for editing one contact record: company, address, main phone, mail
' and website, plus names, phones and mails for a business contact and a tech contact. LoadItem
' fills the text boxes from a dbContactBase, GetItem builds a new dbContactBase from the trimmed
' box text, and ClearItem empties the boxes and unlinks the contact ID. The control holds the
' contact ID, a flag saying whether an item has been loaded, and the InfoChanged flag, which text
' edits and ID changes set and only callers reset. VerifyData checks required fields and phone
' characters before saving, and AnyDataEntered searches the control tree for any non-blank text
' box.
Imports VoipDataAccess
Imports VoipDataAccess.DataItems

Imports System.Windows.Forms


Namespace Contacts
Friend Class ContactControl
    Inherits UserControl


#Region "Private Instance Data"

    ''' <summary>
    ''' An empty string means the control is not linked to a stored contact, as IsLinked reports;
    ''' SetContactID stores an empty string in place of Nothing.
    ''' </summary>
    Private m_ContactID As String = ""
    ''' <summary>
    ''' Set True by LoadItem with a non-null item and by SetContactID with a new non-empty ID; reset
    ''' only by ClearItem once no ID remains. IsNewItem returns its inverse.
    ''' </summary>
    Private m_ItemLoaded As Boolean = False

    ''' <summary>
    ''' Dirty flag behind InfoChanged: set by any text edit or contact ID change and never cleared
    ''' inside the control except by the constructor, so callers must reset it after saving or
    ''' loading.
    ''' </summary>
    Private _InfoChanged As Boolean

#End Region


#Region "Public Properties"

    Public Property InfoChanged() As Boolean
        Get
            Return _InfoChanged
        End Get
        Set(ByVal value As Boolean)
            _InfoChanged = value
        End Set
    End Property

    Public ReadOnly Property ContactID() As String
        Get
            Return m_ContactID
        End Get
    End Property

    Public ReadOnly Property IsLinked() As Boolean
        Get
            If (m_ContactID Is Nothing) Then Return False
            If (m_ContactID.Length = 0) Then Return False
            Return True
        End Get
    End Property

    Public ReadOnly Property IsNewItem() As Boolean
        Get
            If m_ItemLoaded = True Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

#End Region


#Region "Public Methods"

    Public Sub New()
        Me.InitializeComponent()
        Me.SetFieldLengths()
        ' Set after the setup calls so a new control always starts out unchanged, whatever those
        ' calls did.
        Me.InfoChanged = False
    End Sub


    ''' <summary>
    ''' Passes the key code by reference to the filter, which zeroes it to reject the key; a zero
    ''' then marks the event handled so the character is not inserted. Example: 'a' (97) becomes 0
    ''' and is dropped, '-' (45) is kept, and Backspace (8) lies outside 32 to 126, so it passes. If
    ''' anything throws, the key is dropped as well.
    ''' </summary>
    Private Sub PhoneField_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMainPhone.KeyPress, txtBusPhone.KeyPress, txtBusMobile.KeyPress, txtTechPhone.KeyPress, txtTechMobile.KeyPress
        Try
            Dim KeyAsc As Integer = AscW(e.KeyChar)
            Me.Allow_Phone_Digits_Only(KeyAsc)
            If KeyAsc = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub


    ''' <summary>
    ''' Shared by all nineteen text boxes. TextChanged also fires when code assigns a different
    ''' Text, so LoadItem and ClearItem set this flag too whenever they change a box.
    ''' </summary>
    Private Sub TextFieldChanged_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtCompany.TextChanged, txtAddr1.TextChanged, txtAddr2.TextChanged, txtAddr3.TextChanged, txtCity.TextChanged, txtState.TextChanged, txtCountry.TextChanged, txtZipCode.TextChanged, txtMainPhone.TextChanged, txtMainMail.TextChanged, txtWebsite.TextChanged, txtBusName.TextChanged, txtBusPhone.TextChanged, txtBusMobile.TextChanged, txtBusMail.TextChanged, txtTechName.TextChanged, txtTechPhone.TextChanged, txtTechMobile.TextChanged, txtTechMail.TextChanged
        Try
            Me.InfoChanged = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Only printable ASCII from 32 to 126 is checked, so control keys and characters above 126 get
    ''' through, while space (32) is rejected because it is neither a digit nor a dash.
    ''' </summary>
    Private Sub Allow_Phone_Digits_Only(ByRef KeyAscii As Integer)
        Try
            If KeyAscii >= 32 And KeyAscii <= 126 Then
                Dim KeyChar As Char = ChrW(KeyAscii)
                'check if key is a digit or a dash
                If ((KeyChar < "0"c) Or (KeyChar > "9"c)) AndAlso KeyChar <> "-"c Then
                    KeyAscii = 0
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' GetChar is 1-based, hence the loop from 1 to Length. An empty string returns True. Unlike
    ''' the key filter, every character is tested, so spaces and non-ASCII text pasted into the box
    ''' fail here. A Nothing string throws and is reported as False.
    ''' </summary>
    Private Function AllPhoneDigits(ByVal myStr As String) As Boolean
        Try
            Dim rVal As Boolean = True
            If (myStr.Length > 0) Then
                Dim i As Integer
                Dim KeyChar As Char
                For i = 1 To myStr.Length
                    KeyChar = GetChar(myStr, i)
                    'check if key is a digit or a dash
                    If ((KeyChar < "0"c) Or (KeyChar > "9"c)) AndAlso KeyChar <> "-"c Then
                        rVal = False
                        Exit For
                    End If
                Next
            End If
            Return rVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function AnyDataEntered() As Boolean
        Dim rVal As Boolean
        Try
            ' Starts the recursive search at this control; if it throws, rVal keeps its default
            ' False.
            rVal = Me.AnyDataEntered(Me)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return rVal
    End Function


    ''' <summary>
    ''' Depth-first search that stops at the first TextBox whose trimmed text is not empty.
    ''' TextBoxes are never searched for child controls, since both branches for them leave the
    ''' iteration early, while any other control with children is searched recursively.
    ''' </summary>
    Private Function AnyDataEntered(ByVal parent As Control) As Boolean
        Try
            Dim ctrl As Control
            Dim blnFound As Boolean = False
            Dim tpText As Type = GetType(TextBox)
            For Each ctrl In parent.Controls
                If (tpText.IsInstanceOfType(ctrl)) Then
                    If Trim(ctrl.Text).Length <= 0 Then Continue For
                    blnFound = True
                    Exit For
                End If
                If ctrl.HasChildren Then
                    If (Me.AnyDataEntered(ctrl) = True) Then
                        blnFound = True
                        Exit For
                    End If
                End If
            Next ctrl
            Return blnFound
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function ClearContactID() As Boolean
        Dim rVal As Boolean
        Try
            ' Clearing through SetContactID sets InfoChanged only when an ID was present; it does
            ' not reset the loaded flag, which ClearItem handles.
            rVal = Me.SetContactID("")
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return rVal
    End Function


    ''' <summary>
    ''' The ID is cleared first so that IsLinked is False by the end and the item can go back to
    ''' being new. Blanking each non-empty box raises TextChanged, so clearing a filled form sets
    ''' InfoChanged.
    ''' </summary>
    Public Function ClearItem() As Boolean
        Try
            Dim rVal As Boolean = True
            If (Me.ClearContactID() = False) Then rVal = False
            txtCompany.Text = ""
            txtAddr1.Text = ""
            txtAddr2.Text = ""
            txtAddr3.Text = ""
            txtCity.Text = ""
            txtState.Text = ""
            txtCountry.Text = ""
            txtZipCode.Text = ""
            txtMainPhone.Text = ""
            txtMainMail.Text = ""
            txtWebsite.Text = ""
            txtBusName.Text = ""
            txtBusPhone.Text = ""
            txtBusMobile.Text = ""
            txtBusMail.Text = ""
            txtTechName.Text = ""
            txtTechPhone.Text = ""
            txtTechMobile.Text = ""
            txtTechMail.Text = ""
            ' If clearing the ID failed and an ID remains, the item stays marked as loaded.
            If (Me.IsLinked = False) Then m_ItemLoaded = False
            Return rVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Builds a new object on each call. The ID is copied as is, so an unlinked control yields an
    ''' empty ContactID, and every text value is trimmed at both ends. Returns Nothing if an
    ''' exception occurs.
    ''' </summary>
    Public Function GetItem() As VoipDataAccess.DataItems.dbContactBase
        Try
            Dim rItem As New dbContactBase
            rItem.ContactID = m_ContactID
            rItem.Company = Trim(txtCompany.Text)
            rItem.Addr1 = Trim(txtAddr1.Text)
            rItem.Addr2 = Trim(txtAddr2.Text)
            rItem.Addr3 = Trim(txtAddr3.Text)
            rItem.City = Trim(txtCity.Text)
            rItem.State = Trim(txtState.Text)
            rItem.Country = Trim(txtCountry.Text)
            rItem.ZipCode = Trim(txtZipCode.Text)
            rItem.MainPhone = Trim(txtMainPhone.Text)
            rItem.MainMail = Trim(txtMainMail.Text)
            rItem.Website = Trim(txtWebsite.Text)
            rItem.BusName = Trim(txtBusName.Text)
            rItem.BusPhone = Trim(txtBusPhone.Text)
            rItem.BusMobile = Trim(txtBusMobile.Text)
            rItem.BusMail = Trim(txtBusMail.Text)
            rItem.TechName = Trim(txtTechName.Text)
            rItem.TechPhone = Trim(txtTechPhone.Text)
            rItem.TechMobile = Trim(txtTechMobile.Text)
            rItem.TechMail = Trim(txtTechMail.Text)
            Return rItem
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return Nothing
        End Try
    End Function


    Public Function LoadItem(ByVal Item As dbContactBase) As Boolean
        Try
            Return Me.LoadItem(Item, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' A Nothing item clears the form rather than failing. Without trimming, longer values still
    ''' reach the boxes, because MaxLength limits only what the user types, not Text assigned in
    ''' code.
    ''' </summary>
    Public Function LoadItem(ByVal Item As dbContactBase, ByVal TrimToMaxLengths As Boolean) As Boolean
        Try
            Dim rVal As Boolean = True

            If (Item Is Nothing) Then
                If (Me.ClearItem() = False) Then rVal = False
            Else

                '----------------------------------------------------------
                'to avoid data overflows, the caller can set the bool:
                'TrimToMaxLengths, to automatically trim the data to the
                'maximum field lengths prior to loading the textboxes.
                'If the data fields have to be truncated, False is returned.
                Dim citem As dbContactBase
                If (TrimToMaxLengths = True) Then
                    ' AdjustFieldLengths runs on the result of Clone rather than on Item. A False
                    ' result makes LoadItem return False, but loading still goes on with that
                    ' result.
                    citem = Item.Clone
                    If ((citem.AdjustFieldLengths() = False)) Then rVal = False
                Else
                    citem = Item
                End If
                '----------------------------------------------------------

                Dim strCurID As String
                ' Set before the ID is checked, so an item with no valid ID still counts as loaded
                ' and IsNewItem turns False while IsLinked stays False.
                m_ItemLoaded = True
                strCurID = m_ContactID
                m_ContactID = If(citem.HasValidID = True, citem.ContactID, "")
                ' StrComp uses the default binary comparison. Example: a control holding "" that
                ' loads an item with ID "42" sets InfoChanged; reloading the same "42" does not
                ' set it through the ID, though changed text still sets it through TextChanged.
                If (StrComp(m_ContactID, strCurID) <> 0) Then Me.InfoChanged = True

                txtCompany.Text = citem.Company
                txtAddr1.Text = citem.Addr1
                txtAddr2.Text = citem.Addr2
                txtAddr3.Text = citem.Addr3
                txtCity.Text = citem.City
                txtState.Text = citem.State
                txtCountry.Text = citem.Country
                txtZipCode.Text = citem.ZipCode
                txtMainPhone.Text = citem.MainPhone
                txtMainMail.Text = citem.MainMail
                txtWebsite.Text = citem.Website
                txtBusName.Text = citem.BusName
                txtBusPhone.Text = citem.BusPhone
                txtBusMobile.Text = citem.BusMobile
                txtBusMail.Text = citem.BusMail
                txtTechName.Text = citem.TechName
                txtTechPhone.Text = citem.TechPhone
                txtTechMobile.Text = citem.TechMobile
                txtTechMail.Text = citem.TechMail
            End If

            Return rVal
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Nothing and an empty string both unlink, setting InfoChanged only if an ID was present. A
    ''' different non-empty ID marks the item loaded and changed, while the same ID changes nothing.
    ''' Returns True unless an exception occurs.
    ''' </summary>
    Public Function SetContactID(ByVal value As String) As Boolean
        Try
            Dim bClear As Boolean = False
            If (value Is Nothing) Then
                bClear = True
            ElseIf (value.Length = 0) Then
                bClear = True
            End If
            If (bClear = True) Then
                If (Me.IsLinked = True) Then Me.InfoChanged = True
                m_ContactID = ""
            Else
                If (Not (StrComp(m_ContactID, value) = 0)) Then
                    m_ContactID = value
                    m_ItemLoaded = True
                    Me.InfoChanged = True
                End If
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function


#End Region

#Region "Private Methods"

    Private Sub SetFieldLengths()
        Try
            ' MaxLength caps typing only: 100 characters for names and address lines, 20 for zip
            ' code and phones, 255 for e-mails and website.
            txtCompany.MaxLength = 100

            txtBusName.MaxLength = 100
            txtTechName.MaxLength = 100

            txtAddr1.MaxLength = 100
            txtAddr2.MaxLength = 100
            txtAddr3.MaxLength = 100
            txtCity.MaxLength = 100
            txtState.MaxLength = 100
            txtCountry.MaxLength = 100
            txtZipCode.MaxLength = 20

            txtMainPhone.MaxLength = 20
            txtBusPhone.MaxLength = 20
            txtBusMobile.MaxLength = 20
            txtTechPhone.MaxLength = 20
            txtTechMobile.MaxLength = 20

            txtMainMail.MaxLength = 255
            txtBusMail.MaxLength = 255
            txtTechMail.MaxLength = 255
            txtWebsite.MaxLength = 255
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Runs two passes, required fields first and then phone characters, and stops at the first
    ''' failure. Unless HideMessages is set, it shows one message box and focuses the failing box.
    ''' MsgShown reports whether a box was shown. Returns True only when both passes find nothing.
    ''' </summary>
    Public Function VerifyData(ByVal HideMessages As Boolean, ByRef MsgShown As Boolean) As Boolean
        Dim k As Integer
        Dim strErr, strData As String
        Dim rVal As Boolean = False
        Dim txtData As TextBox
        Dim strField As String
        Dim ctrlErrFocus As Control = Nothing

        Try
            MsgShown = False
            strErr = ""

            ' MsgShown and strErr were just reset, so this first pass always runs; the same guard
            ' lets the later steps skip once an error has been recorded.
            If strErr.Length = 0 And Not MsgShown Then
                For k = 1 To 5
                    'loop and check all required company fields
                    txtData = Nothing
                    strField = ""
                    Select Case k
                        Case 1
                            txtData = Me.txtCompany
                            strField = "Company Name"
                        Case 2
                            txtData = Me.txtCity
                            strField = "City"
                        Case 3
                            txtData = Me.txtState
                            strField = "State"
                        Case 4
                            txtData = Me.txtMainPhone
                            strField = "Company Phone"
                        Case 5
                            txtData = Me.txtMainMail
                            strField = "Company E-mail"
                    End Select
                    ' Example: with Company filled and City blank, pass one stops at k = 2,
                    ' records the City message, and focuses txtCity.
                    If (strErr.Length = 0) And (Not MsgShown) AndAlso Not (txtData Is Nothing) Then
                        strData = Trim(txtData.Text)
                        If (strData.Length = 0) Then
                            'required field was not filled in
                            strErr = "Please enter a " & strField & " for this entry."
                            ctrlErrFocus = txtData
                            Exit For
                        End If
                    End If
                Next k
            End If

            If strErr.Length = 0 And Not MsgShown Then
                For k = 1 To 5
                    'loop and check all phone fields for invalid chars
                    txtData = Nothing
                    strField = ""
                    Select Case k
                        Case 1
                            txtData = Me.txtMainPhone
                            strField = "Company Phone"
                        Case 2
                            txtData = Me.txtBusPhone
                            strField = "Business Phone"
                        Case 3
                            txtData = Me.txtBusMobile
                            strField = "Business Mobile"
                        Case 4
                            txtData = Me.txtTechPhone
                            strField = "Tech Phone"
                        Case 5
                            txtData = Me.txtTechMobile
                            strField = "Tech Mobile"
                    End Select
                    If (strErr.Length = 0) And (Not MsgShown) AndAlso Not (txtData Is Nothing) Then
                        strData = Trim(txtData.Text)
                        ' Blank phone boxes are skipped here because the optional ones may stay
                        ' empty; a blank main phone is already caught as a required field in the
                        ' first pass.
                        If (strData.Length > 0) Then
                            ' This whole-string check also catches text pasted or loaded past the
                            ' key filter.
                            If Not Me.AllPhoneDigits(strData) Then
                                'data contains letters or invalid chars
                                strErr = "Invalid characters have been entered for the " & strField & "."
                                ctrlErrFocus = txtData
                                Exit For
                            End If
                        End If
                    End If
                Next k
            End If

            ' Reached with an error only when strErr is set; rVal stays False in that case.
            If strErr.Length = 0 And Not MsgShown Then
                rVal = True
            Else
                If HideMessages = False Then
                    If (strErr.Length > 0) And (Not (MsgShown)) Then
                        MsgShown = True
                        MsgBox(strErr, MsgBoxStyle.Exclamation, "Invalid Data")
                    End If
                    If ctrlErrFocus IsNot Nothing Then
                        ' Focus is given only to an enabled box.
                        If ctrlErrFocus.Enabled = True Then
                            ctrlErrFocus.Focus()
                        End If
                    End If
                End If
            End If

            Return rVal
        Catch ex As Exception
            ' An exception returns whatever rVal holds, which is False unless both checks had
            ' already passed.
            Trace.WriteLine(ex.ToString)
            Return rVal
        End Try
    End Function

#End Region


End Class
End Namespace
