' Implements a dialog that either adds a new MAC address to an ignore list or renames an existing
' entry, depending on whether the caller pre-sets EntryMacNum. Before showing the form, the caller
' fills EntryMacNum and EntryBoxName. On load, FillDisplayBoxes maps the six MAC text boxes into
' MacBoxes and either clears them for entry or splits the stored address into them read-only. OK
' validates and writes the results back into the same two public fields. The IgnoreClicks flag
' suppresses auto-advance while text is being set by code.
Option Strict Off
Option Explicit On

Friend Class frmIgnoreEntry
	Inherits System.Windows.Forms.Form
	
	Public EntryMacNum As String = ""
	Public EntryBoxName As String = ""
    ''' <summary>
    ''' True while text is set programmatically, so TextChanged does not move focus between the MAC
    ''' boxes.
    ''' </summary>
    Private IgnoreClicks As Boolean

	Private MacBoxes(5) As TextBox
	
    Public Sub New()
        MyBase.New()
        ' Designer-assigned text during InitializeComponent would otherwise fire TextChanged
        ' before MacBoxes is filled.
        IgnoreClicks = True
        InitializeComponent()
        IgnoreClicks = False
    End Sub
    Private Sub frmIgnoreEntry_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.BoxGray
            Call FillDisplayBoxes()

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Try
            Dim Index As Integer
            Dim MacStr As String
            Dim FixName As String
            Dim GoodEntry As Boolean

            GoodEntry = True

            ' The cleaned name is shown back in the box, so the user sees the normalized text even
            ' when the entry is then rejected.
            FixName = FixStringForTool(txtName.Text)
            txtName.Text = FixName

            ' A preset MAC means rename mode, so the address is not rebuilt, validated or checked
            ' for duplicates.
            If (EntryMacNum.Length > 0) Then
                MacStr = EntryMacNum
            Else
                MacStr = ""
                ' Joins the six boxes as upper case with dashes between them, e.g.
                ' "a1","b2",…,"f6" gives "A1-B2-…-F6".
                For Index = 0 To 5
                    MacStr = MacStr & UCase(MacBoxes(Index).Text)
                    If (Index <> 5) Then
                        MacStr = MacStr & "-"
                    End If
                Next Index

                If Not ValidMacNum(MacStr) Then
                    GoodEntry = False
                    MsgBox("A valid MAC Address is required for this entry.", MsgBoxStyle.Exclamation, "Invalid MAC Address")
                    MacBoxes(0).Focus()
                ElseIf dbAccess.IgnoreList_GetMacState(MacStr) Then
                    GoodEntry = False
                    MsgBox("A device with this MAC Address is already present in the Ignore List.", MsgBoxStyle.Exclamation, "Duplicate Entry")
                    MacBoxes(0).Focus()
                End If
            End If

            If GoodEntry Then
                ' Only a good entry updates EntryMacNum, so after a refused attempt it stays empty
                ' and the next OK rebuilds the address from the boxes. Setting DialogResult closes
                ' a modally shown form.
                EntryMacNum = MacStr
                EntryBoxName = FixName
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
    Private Sub txtMac_GotFocus(ByVal eventSender As System.Object, ByVal e As System.EventArgs) Handles txtMac0.GotFocus, txtMac1.GotFocus, txtMac2.GotFocus, txtMac3.GotFocus, txtMac4.GotFocus, txtMac5.GotFocus
        Try
            Dim Index As Integer

            ' Each box's Tag holds its position 0 to 5 in MacBoxes. Selecting all the text lets
            ' typing replace it.
            Index = CInt(DirectCast(eventSender, TextBox).Tag)
            MacBoxes(Index).SelectionStart = 0
            MacBoxes(Index).SelectionLength = MacBoxes(Index).Text.Length

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
    Private Sub txtMac_KeyPress(ByVal eventSender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMac0.KeyPress, txtMac1.KeyPress, txtMac2.KeyPress, txtMac3.KeyPress, txtMac4.KeyPress, txtMac5.KeyPress
        'UPGRADE_WARNING: KeyAscii was upgraded to KeyChar which has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="3EB3D63E-1BA9-4A2B-ABC9-4C80AF9EAAD3"'
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            Call Allow_HexDigits_Only(KeyAscii)

            ' A zero code after the filter call means the key was rejected, and it is swallowed.
            ' An exception also drops the key.
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub
    Private Sub txtMac_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txtMac0.TextChanged, txtMac1.TextChanged, txtMac2.TextChanged, txtMac3.TextChanged, txtMac4.TextChanged, txtMac5.TextChanged
        Try
            If Not IgnoreClicks Then
                Dim Index As Integer
                Dim ChgChar As TextBox = CType(eventSender, TextBox)

                'This function auto-advances the tabs to the next box when the current
                'box becomes filled.  This is extremely helpful when entire MAC numbers
                'are typed into the first box.

                If Len(ChgChar.Text) = ChgChar.MaxLength Then
                    Index = CInt(ChgChar.Tag)
                    If Index < 5 Then
                        MacBoxes(Index + 1).Focus()
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        End Try
    End Sub
    Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        'UPGRADE_WARNING: KeyAscii was upgraded to KeyChar which has a new behavior. Click for more: 'ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="3EB3D63E-1BA9-4A2B-ABC9-4C80AF9EAAD3"'
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            ' Same rejection rule as the MAC boxes: a code left at zero discards the keystroke.
            Call Allow_ToolString_Only(KeyAscii)
            If KeyAscii = 0 Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            e.Handled = True
        End Try
    End Sub
    Private Function FillDisplayBoxes() As Boolean
        Try
            ' Reset in Finally so auto-advance is restored even if loading fails.
            IgnoreClicks = True
            MacBoxes(0) = txtMac0
            MacBoxes(1) = txtMac1
            MacBoxes(2) = txtMac2
            MacBoxes(3) = txtMac3
            MacBoxes(4) = txtMac4
            MacBoxes(5) = txtMac5

            Dim Ind1 As Integer
            Dim Ind2 As Integer
            Dim TempMacStr As String
            Dim PickValue As String

            Dim MaxStringLength As Integer
            ' The comparisons always end at 63 (19, raised to 30, then to 63).
            MaxStringLength = 19
            If (30 > MaxStringLength) Then
                MaxStringLength = 30
            End If
            If (63 > MaxStringLength) Then
                MaxStringLength = 63
            End If
            txtName.MaxLength = MaxStringLength

            txtName.Text = EntryBoxName

            ' An empty EntryMacNum means a new device, so the boxes are editable and blank.
            If (EntryMacNum.Length = 0) Then
                'Here we set up all the boxes for entering a new device...
                For Ind1 = 0 To 5
                    MacBoxes(Ind1).Enabled = True
                    MacBoxes(Ind1).Text = ""
                Next Ind1
            Else
                For Ind1 = 0 To 5
                    MacBoxes(Ind1).Enabled = False
                Next Ind1

                'Here we set up boxes for changing the name, only...
                TempMacStr = EntryMacNum
                ' Splits on dashes. With "0A-1B-2C-3D-4E-5F", passes 1 to 5 take the text before
                ' each dash and keep the remainder, and pass 6 takes the first two characters of
                ' the remaining "5F".
                For Ind1 = 1 To 6
                    If (Ind1 = 6) Then
                        PickValue = Mid(TempMacStr, 1, 2)
                    Else
                        Ind2 = InStr(1, TempMacStr, "-")
                        PickValue = Mid(TempMacStr, 1, Ind2 - 1)
                        TempMacStr = Mid(TempMacStr, Ind2 + 1)
                    End If
                    MacBoxes(Ind1 - 1).Text = PickValue
                Next Ind1
            End If
            ' True reports a completed fill. The load handler ignores this result.
            FillDisplayBoxes = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            FillDisplayBoxes = False

        Finally
            IgnoreClicks = False
        End Try
    End Function
End Class
