' Dialog that asks for a MAC address to search for and hands it back through MacNum. Typing is
' filtered to hex digits and separators, and Find normalizes the text and checks it with
' FixMacForTool and ValidMacNum before closing with OK. The last accepted address is kept in a
' shared field, so the next instance of the dialog opens with it prefilled. MacNum stays empty
' unless Find accepted an address, so callers should read it only after an OK result.
Option Strict On
Option Explicit On
Friend Class frmFindDevice

    Private Sub frmFindDevice_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'set the icon
            Me.Icon = My.Resources.BoxGray
            ' 17 characters fits six hex pairs with five separators, for example
            ' 00-11-22-AA-BB-CC.
            txtMacNum.MaxLength = 17
            txtMacNum.Text = m_LastMac

        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        Finally
            ' Runs even if loading fails, so MacNum starts empty until Find accepts an address.
            m_MacNum = ""
        End Try
    End Sub

    Private m_MacNum As String = ""
    ''' <summary>
    ''' Shared by every instance of the dialog, so the value survives closing and reopening the
    ''' form.
    ''' </summary>
    Private Shared m_LastMac As String = ""
    Public ReadOnly Property MacNum() As String
        Get
            Return m_MacNum
        End Get
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub cmdFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdFind.Click
        Try
            Dim bOK As Boolean = True
            Dim tMacNum As String = Trim(Me.txtMacNum.Text)
            Dim i As Integer
            ' An empty entry is treated like Cancel rather than reported as an error.
            If Len(tMacNum) = 0 Then
                m_MacNum = ""
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
            ' A bare 12-digit form gets dashes between pairs: 001122AABBCC becomes
            ' 00-11-22-AA-BB-CC before FixMacForTool sees it.
            If bOK AndAlso Len(tMacNum) = 12 Then
                If Not AllHexDigits(tMacNum) Then
                    bOK = False
                Else
                    Dim tMacTemp As String = ""
                    For i = 1 To 6
                        tMacTemp = tMacTemp & Mid(tMacNum, i * 2 - 1, 2)
                        If i < 6 Then tMacTemp = tMacTemp & "-"
                    Next
                    tMacNum = tMacTemp
                End If
            End If
            If bOK Then
                tMacNum = FixMacForTool(tMacNum)
                If Not ValidMacNum(tMacNum) Then bOK = False
            End If
            ' On failure DialogResult is left unset, so the dialog stays open for correction.
            If Not bOK Then
                MsgBox("A valid MAC Address is required for the search.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, "Invalid MAC Address")
                Me.txtMacNum.Focus()
            Else
                m_MacNum = tMacNum
                m_LastMac = tMacNum
                Me.DialogResult = Windows.Forms.DialogResult.OK
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub txtMacNum_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMacNum.KeyPress
        Try
            Dim iOK As Boolean = False
            Dim lKeyValue As Integer = AscW(e.KeyChar)
            ' Control keys such as Backspace pass through so editing still works, and values above
            ' 126 are let through as well.
            If lKeyValue < 32 Or lKeyValue > 126 Then 'non-printable characters, delete key etc
                iOK = True
            Else
                ' Uppercasing lets lowercase a to f through too.
                Dim tUpperChar As Char = UCase(e.KeyChar)
                If tUpperChar = "-"c Or tUpperChar = ":"c Then 'separator character
                    iOK = True
                ElseIf tUpperChar >= "0"c And tUpperChar <= "9"c Then 'number
                    iOK = True
                ElseIf tUpperChar >= "A"c And tUpperChar <= "F"c Then 'hex letter
                    iOK = True
                End If
            End If
            If Not iOK Then
                e.Handled = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString())
            ' If the check itself throws, the key is suppressed.
            e.Handled = True
        End Try
    End Sub

End Class
