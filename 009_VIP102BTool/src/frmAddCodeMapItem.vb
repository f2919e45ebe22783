' Dialog that collects a dial code and an item or relay number for a code map entry and hands them
' back through the DialCode and ItemNum properties. The caller sets ItemType before showing the
' form, because Load reads it to choose the title, label and the wording used later in validation
' messages. Keystrokes in both boxes are filtered to digits, and OK checks the dial code length
' and the 1 to 8 number range before storing the values. Cancel, or OK with both boxes blank,
' closes the form without touching the properties.
Imports VoipDeviceInfo.DeviceEnums

Class frmAddCodeMapItem

    Private Sub frmAddCodeMapItem_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' OK accepts only a code of exactly this length, so capping input here means the only
            ' length error left is a code that is too short.
            txtDialCode.MaxLength = CURRENT_CODE_LENGTH
            ' CStr(8) is "8", so the limit is one character, which matches the single-digit 1 to 8
            ' range checked in cmdOK_Click.
            txtItemNum.MaxLength = Len(CStr(8))
            Me.Icon = My.Resources.Resources.BoxGray
            ' This relies on ItemType being assigned before Load runs; otherwise m_ItemType keeps
            ' its default value and the item wording is used.
            If m_ItemType = VoipDataAccess.DataItems.CodeMapItemTypes.Relay Then
                Me.Text = "Add Relay"
                lblItemNum.Text = "Relay Number:"
                ' m_ItemDesc is only read by the item number error message in cmdOK_Click.
                m_ItemDesc = "relay"
            Else
                Me.Text = "Add Item"
                lblItemNum.Text = "Item Number:"
                m_ItemDesc = "item"
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private m_DialCode As String = ""
    Public Property DialCode() As String
        Get
            Return m_DialCode
        End Get
        Set(
            ByVal value As String)
            m_DialCode = value
        End Set
    End Property

    Private m_ItemNum As Integer = 0
    Public Property ItemNum() As Integer
        Get
            Return m_ItemNum
        End Get
        Set(
            ByVal value As Integer)
            m_ItemNum = value
        End Set
    End Property

    Private m_ItemDesc As String = "item"
    Private m_ItemType As VoipDataAccess.DataItems.CodeMapItemTypes
    Public Property ItemType() As VoipDataAccess.DataItems.CodeMapItemTypes
        Get
            Return m_ItemType
        End Get
        Set(
            ByVal value As VoipDataAccess.DataItems.CodeMapItemTypes)
            m_ItemType = value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        'make sure Cancel button will cancel data entry

        Try
            ' DialCode and ItemNum keep whatever they held before the form opened.
            Me.Close()
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim IsValid As Boolean
        Dim Msg As String
        Dim DialText As String
        Dim ItemText As String
        Dim ItemTest As Integer

        Try

            DialText = Trim(txtDialCode.Text)
            ItemText = Trim(txtItemNum.Text)

            ' Both boxes blank is treated like Cancel, so a caller sees the properties unchanged
            ' rather than an error.
            If DialText.Length = 0 And ItemText.Length = 0 Then
                'Canceled
                Me.Close()
                Exit Sub
            End If

            IsValid = False
            If DialText.Length = CURRENT_CODE_LENGTH AndAlso AllDigits(DialText) Then
                IsValid = True
            End If

            If IsValid = False Then
                Msg = "A " & CURRENT_CODE_LENGTH & " digit dial code is required for this entry."
                MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Data")
                txtDialCode.Focus()
                Exit Sub
            End If

            IsValid = False
            If AllDigits(ItemText) Then
                ' For example "5" gives 5 and passes, while "0" or "9" fail the 1 to 8 test below.
                ItemTest = CInt(Val(ItemText))
                If ItemTest > 0 And ItemTest <= 8 Then
                    IsValid = True
                End If
            End If

            If IsValid = False Then
                Msg = "A valid " & m_ItemDesc & " number (1 - 8) is required for this entry."
                MsgBox(Msg, MsgBoxStyle.Exclamation, "Invalid Data")
                txtItemNum.Focus()
                Exit Sub
            End If

            'save and close
            Me.DialCode = DialText
            ' ItemTest is only reached here after passing the range check, so ItemNum is always 1
            ' to 8 when it is set.
            Me.ItemNum = ItemTest
            Me.Close()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

    End Sub

    Private Sub TextBoxKeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDialCode.KeyPress, txtItemNum.KeyPress
        'restrict input to digits only
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            Allow_Digits_Only(KeyAscii)
            ' When the value comes back as 0 the keystroke is rejected; marking it Handled stops
            ' the TextBox from inserting the character.
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            ' On any error the key is dropped rather than let through.
            e.Handled = True
        End Try
    End Sub

End Class
