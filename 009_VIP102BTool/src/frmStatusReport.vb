' Lets the user edit the caller ID status and audio status settings of one channel on one device,
' chosen by MacNum and ChannelNum, which must both be set before the form loads. On load, LoadData
' reads the device's feature set and box record to decide which of the two setting groups to show.
' It closes the gaps left by hidden groups and fills the controls from the stored channel record
' through LoadValues. While m_IgnoreClicks is set during loading, edits do not raise
' m_InfoChanged. OK runs SaveData, which validates through VerifyData, writes only the shown
' groups inside one database transaction, and sets AnyChanged for the caller.
Option Strict On
Option Explicit On

Imports Nortavio
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Class frmStatusReport
    Inherits System.Windows.Forms.Form

    Private m_MacNum As String
    Private m_ChannelNum As Integer
    ''' <summary>
    ''' Stays -1 until LoadData reads the device record. It is passed to InitDefaults and
    ''' GetPortIndexString, so a failed device read leaves them working with -1.
    ''' </summary>
    Private m_DevType As Integer = -1
    ''' <summary>
    ''' Set by LoadData from the device's features; it decides whether the caller ID status group is
    ''' shown, loaded, validated and saved.
    ''' </summary>
    Private m_HasCallStatus As Boolean
    Private m_HasAudioStatus As Boolean
    ''' <summary>
    ''' Read on every key press in the address box and by VerifyData, so an IPOnly style rejects
    ''' host names both while typing and on save.
    ''' </summary>
    Private m_AddrStyle As DeviceEnums.AddrStyles = Nothing
    ''' <summary>
    ''' Set only after a successful commit in SaveData, so it reports whether anything was written
    ''' to the database while the form was open.
    ''' </summary>
    Private m_AnyChanged As Boolean
    ''' <summary>
    ''' Raised by control change handlers and cleared at the end of LoadData and after a commit;
    ''' SaveData skips all validation and writing while it is False.
    ''' </summary>
    Private m_InfoChanged As Boolean
    ''' <summary>
    ''' Suppresses the change handlers while controls are filled in code, so loading is not mistaken
    ''' for a user edit.
    ''' </summary>
    Private m_IgnoreClicks As Boolean

    Private Sub frmStatusReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try
            ' The flag is set before LoadData fills the controls and cleared in Finally, so later
            ' changes count as edits even if loading throws.
            m_IgnoreClicks = True
            Me.Icon = My.Resources.BoxGray
            LoadData()

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        Finally
            m_IgnoreClicks = False
        End Try
    End Sub

    Public ReadOnly Property AnyChanged As Integer
        Get
            ' In VB, CInt(True) is -1, so callers get -1 after a save and 0 otherwise.
            Return CInt(m_AnyChanged)
        End Get
    End Property
    Public Property MacNum() As String
        Get
            Return m_MacNum
        End Get
        Set(ByVal Value As String)
            m_MacNum = Value
        End Set
    End Property
    Public Property ChannelNum() As Integer
        Get
            Return m_ChannelNum
        End Get
        Set(ByVal Value As Integer)
            m_ChannelNum = Value
        End Set
    End Property

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Try
            Me.Close()
        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub
    Private Sub cmdDefaults_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDefaults.Click

        Try
            ' The defaults are only shown in the controls here. Because m_IgnoreClicks is False at
            ' this point, the resulting TextChanged events raise m_InfoChanged, so OK validates
            ' and saves them.
            Dim ChanRec As New dbChannel
            InitDefaults(ChanRec, m_DevType)
            ChanRec.MacNum = m_MacNum
            ChanRec.Channel = m_ChannelNum
            LoadValues(ChanRec)

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Try
            Dim MsgShown As Boolean

            ' If nothing was edited, SaveData returns True and the form closes without touching
            ' the database. The generic message covers failures where VerifyData did not already
            ' show its own message.
            If SaveData(MsgShown) Then
                Me.Close()
            ElseIf Not MsgShown Then
                MsgBox("The entered settings could not be saved at this time.", MsgBoxStyle.Exclamation, "Data Error")
            End If

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub

    Private Sub chkAudioStatusEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkAudioStatusEnabled.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
                ' Enables or disables the audio fields to match the check box. Fields that are
                ' disabled and invalid are reset rather than rejected by VerifyData.
                SetupAudioStatusState()
            End If
        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub
    Private Sub chkExtStatusEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles chkExtStatusEnabled.CheckedChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
                SetupCallStatusState()
            End If
        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub
    Private Sub AddrBoxKeyPress(eventSender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtAudioStatusAddress.KeyPress
        Try
            ' The filter helpers receive KeyAscii and signal a rejected key by leaving it at 0,
            ' which is then turned into Handled so the character never reaches the box.
            Dim KeyAscii As Integer = AscW(e.KeyChar)

            ' The style is read at each key press, so host name characters are allowed only for
            ' non-IPOnly devices.
            If m_AddrStyle = DeviceEnums.AddrStyles.IPOnly Then
                modUtility.Allow_IPDigits_Only(KeyAscii)
            Else
                modUtility.Allow_HostNameChars_Only(KeyAscii, True, False)
            End If
            If KeyAscii = 0 Then e.Handled = True

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
            ' A failure inside the filter also drops the key instead of letting an unchecked
            ' character through.
            e.Handled = True
        End Try
    End Sub
    Private Sub NumBoxKeyPress(eventSender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtExtStatusBankID.KeyPress, txtAudioStatusPort.KeyPress
        Try
            Dim KeyAscii As Integer = AscW(e.KeyChar)
            ' Only digits can be typed into the bank ID and port boxes, but pasted text still
            ' passes and is checked by VerifyData.
            Allow_Digits_Only(KeyAscii)
            If KeyAscii = 0 Then e.Handled = True

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
            e.Handled = True
        End Try
    End Sub
    Private Sub SetInfoChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAudioStatusExtID.TextChanged, txtAudioStatusPort.TextChanged, txtAudioStatusAddress.TextChanged, txtExtStatusBankID.TextChanged
        Try
            If Not m_IgnoreClicks Then
                m_InfoChanged = True
            End If
        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub

    Private Function LoadData() As Boolean
        Dim Description As String = ""

        Try
            Dim Result As Boolean
            Dim Diffy As Integer, MaxLength As Integer
            Dim DevVersion As version
            Dim DevSet As FeatureSet = Nothing
            Dim FeatureList As List(Of DeviceEnums.FeatureTypes)
            Dim DevRec As dbBox = Nothing
            Dim ChanRec As dbChannel = Nothing

            ' Result collects partial failures while loading continues with fallbacks, so the form
            ' still opens. Form_Load ignores the returned value.
            Result = True
            m_HasCallStatus = False
            m_HasAudioStatus = False

            ' Resets the style to its zero value before the device is read, so a failed device
            ' read leaves the style at that value for the address length and key filter.
            m_AddrStyle = CType(0, DeviceEnums.AddrStyles)

            Me.Cursor = Cursors.WaitCursor
            Me.SuspendLayout()

            ' Get the list of Features for the indicated FeatureGroups
            FeatureList = DeviceInfo.GetFeatureTypesForGroups(New List(Of DeviceEnums.FeatureGroups)() From {DeviceEnums.FeatureGroups.CallStatus, DeviceEnums.FeatureGroups.GlobalVals})

            ' Add any other individual Features
            FeatureList.Add(DeviceEnums.FeatureTypes.VPH_Main)

            ' Get the set of Features supported by the Module
            If Not dbAccess.Features_GetDeviceSet(DevSet, m_MacNum, FeatureList, False) Then
                Result = False
            End If

            If Not dbAccess.Boxes_GetItem(DevRec, m_MacNum) Then
                Result = False
                ' Without a device record, m_DevType stays -1 and both feature flags stay False,
                ' so both setting groups end up hidden.
                DevVersion = VersFuncs.DefaultVersion()
            Else
                m_DevType = DevRec.DevType
                DevVersion = DevRec.GetVersion()

                ' Get the device address style (for audio status destination string)
                m_AddrStyle = DEVINFO(m_DevType).GetAddrStyle(DevVersion)

                ' check if the device supports caller ID channel end point
                If DEVINFO(m_DevType).AllowCallStatusEndPoint(DevSet, DevVersion) Then
                    m_HasCallStatus = True
                End If

                If DEVINFO(m_DevType).AudioStatus.HasFeature(DevSet, DevVersion) Then
                    m_HasAudioStatus = True
                End If
            End If

            ' The box allows as many characters as the maximum has digits, so a three-digit
            ' maximum allows three characters. VerifyData still checks the range.
            txtExtStatusBankID.MaxLength = CStr(EXT_STATUS_BANK_MAX).Length
            txtAudioStatusPort.MaxLength = CStr(PORT_MAX).Length
            txtAudioStatusExtID.MaxLength = 50
            MaxLength = DeviceInfo.GetMaxAddrLength(m_AddrStyle)
            ' The limit comes from the address style but is capped at 100 characters.
            txtAudioStatusAddress.MaxLength = Math.Min(MaxLength, 100)

            ' Adjust display controls here
            gbExtStatus.Visible = m_HasCallStatus
            gbAudioStatus.Visible = m_HasAudioStatus

            ' With only call status, the buttons move up to where the audio group starts and the
            ' form shrinks by the same amount. For example, audio group Top 150 and buttons Top
            ' 300 give Diffy 150, so the buttons move to 150 and Height drops by 150. With only
            ' audio status, that group takes the call status group's place. With neither, nothing
            ' moves.
            If m_HasCallStatus Then
                ' we have which ever has to go and lable at top
                If Not m_HasAudioStatus Then
                    Diffy = PanelButtons.Top - gbAudioStatus.Top
                    PanelButtons.Top = PanelButtons.Top - Diffy
                    Me.Height = Me.Height - Diffy
                End If
            ElseIf m_HasAudioStatus Then
                ' we have which ever has to go and lable at top
                Diffy = gbAudioStatus.Top - gbExtStatus.Top
                gbAudioStatus.Top = gbAudioStatus.Top - Diffy
                PanelButtons.Top = PanelButtons.Top - Diffy
                Me.Height = Me.Height - Diffy
            End If

            ' If the channel has no stored record, default values are shown instead. SaveData
            ' later reads the record again and does not reuse this one.
            If Not dbAccess.Channels_GetItem(ChanRec, m_MacNum, m_ChannelNum) Then
                Result = False
                ChanRec = New dbChannel
                InitDefaults(ChanRec, m_DevType)
                ChanRec.MacNum = m_MacNum
                ChanRec.Channel = m_ChannelNum
            Else
                Description = ChanRec.Description
                ' The caller ID name replaces the stored description in the title only when call
                ' status is shown, the name is not blank, and the device type is valid and allows
                ' a channel caller ID.
                If m_HasCallStatus AndAlso (Not String.IsNullOrWhiteSpace(ChanRec.CIDName)) AndAlso _
                        DEVINFO.IsValidDevice(m_DevType) AndAlso DEVINFO(m_DevType).AllowChannelCID(DevSet, DevVersion) Then
                    Description = ChanRec.CIDName
                End If
            End If

            If Not LoadValues(ChanRec) Then Result = False

            Return Result

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
            Return False
        Finally
            ' These steps run in Finally so that the title, control enabling, cursor and layout
            ' are restored even when loading fails. Clearing both change flags last discards any
            ' edits raised while the controls were filled.
            SetChannelLabel(Description)
            SetupAudioStatusState()
            SetupCallStatusState()

            Me.Cursor = Cursors.Default
            Me.ResumeLayout(True)
            m_InfoChanged = False
            m_AnyChanged = False
        End Try
    End Function
    ''' <summary>
    ''' Copies only the fields of the groups that are shown, so fields of a hidden group keep their
    ''' designer values. It is used both for stored records and for defaults.
    ''' </summary>
    Private Function LoadValues(ByVal ChanRec As dbChannel) As Boolean
        Try
            Dim Result As Boolean = True

            If ChanRec Is Nothing Then
                Result = False
            Else
                ' Populate the form appropriately
                '============================================================
                If m_HasCallStatus Then
                    chkExtStatusEnabled.Checked = ChanRec.ExtStatusEnabled
                    txtExtStatusBankID.Text = CStr(ChanRec.ExtStatusBankID)
                End If

                If m_HasAudioStatus Then
                    chkAudioStatusEnabled.Checked = ChanRec.AudioStatusEnabled
                    txtAudioStatusAddress.Text = ChanRec.AudioStatusAddress
                    txtAudioStatusPort.Text = CStr(ChanRec.AudioStatusPort)
                    txtAudioStatusExtID.Text = ChanRec.AudioStatusExtID
                End If
            End If

            Return Result

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Reports failure through its return value. MsgShown tells cmdOK_Click whether VerifyData
    ''' already showed a message, so the generic one is not shown twice.
    ''' </summary>
    Private Function SaveData(ByRef MsgShown As Boolean) As Boolean
        Dim DidTran As String = ""
        Dim ChanRec As dbChannel = Nothing

        Try
            Dim Result As Boolean = True
            MsgShown = False

            If m_InfoChanged Then
                If VerifyData(MsgShown) = False Then
                    Result = False
                Else
                    Me.Cursor = Cursors.WaitCursor

                    ' The record is read again from the database so that channel fields not shown
                    ' on this form keep their stored values. Only the groups shown are
                    ' overwritten.
                    If Not dbAccess.Channels_GetItem(ChanRec, m_MacNum, m_ChannelNum) Then
                        Result = False
                    Else
                        If m_HasCallStatus Then
                            ChanRec.ExtStatusEnabled = chkExtStatusEnabled.Checked
                            ' Val followed by CInt turns the bank ID text that VerifyData has
                            ' already normalised into a number, so "007" becomes 7.
                            ChanRec.ExtStatusBankID = CInt(Val(txtExtStatusBankID.Text))
                        End If

                        If m_HasAudioStatus Then
                            ChanRec.AudioStatusEnabled = chkAudioStatusEnabled.Checked
                            ChanRec.AudioStatusAddress = txtAudioStatusAddress.Text
                            ChanRec.AudioStatusPort = CInt(txtAudioStatusPort.Text)
                            ChanRec.AudioStatusExtID = txtAudioStatusExtID.Text
                        End If
                    End If

                    ' Both channel writes and the device update flag go into one transaction, so
                    ' either all of them are committed or the transaction is rolled back.
                    If Result Then
                        If Not dbAccess.Transaction_Begin(DidTran) Then
                            Result = False
                        Else
                            If Result AndAlso m_HasCallStatus AndAlso (Not dbAccess.Channels_SetExtStatus(ChanRec)) Then
                                Result = False
                            End If

                            If Result AndAlso m_HasAudioStatus AndAlso (Not dbAccess.Channels_SetAudioStatus(ChanRec)) Then
                                Result = False
                            End If

                            If Result AndAlso Not dbAccess.Boxes_SetUpdateRequired(True, m_MacNum) Then
                                Result = False
                            End If

                            If Not Result Then
                                dbAccess.Transaction_Rollback()
                            ElseIf Not dbAccess.Transaction_Commit() Then
                                Result = False
                            Else
                                ' m_InfoChanged is cleared only after a successful commit, so a
                                ' failed save leaves the edits pending and a second OK tries
                                ' again.
                                m_AnyChanged = True
                                m_InfoChanged = False
                                frmMaine.DefInstance.SetUpdateRequired(True, m_MacNum)
                            End If
                        End If
                    End If
                End If
            End If

            Return Result

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
            ' DidTran was filled by Transaction_Begin and is handed back here, so an exception
            ' after the transaction began rolls it back.
            dbAccess.Transaction_Rollback(DidTran)
            Return False
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function
    Private Sub SetChannelLabel(ByVal ChannelDesc As String)
        Try
            ' Builds a title such as "Channel " plus the port index text and " - description" when
            ' a description exists, for example "Channel 3 - Lobby".
            Dim P As New System.Text.StringBuilder(100)

            P.Append("Channel ")
            P.Append(DEVINFO.GetPortIndexString(m_DevType, m_ChannelNum, -1))
            If Not String.IsNullOrWhiteSpace(ChannelDesc) Then
                P.Append(" - ")
                P.Append(ChannelDesc)
            End If

            ' The title goes on whichever group is at the top: the call status group when it is
            ' shown, otherwise the audio group.
            If m_HasCallStatus Then
                gbExtStatus.Text = P.ToString()
            Else
                gbAudioStatus.Text = P.ToString()
            End If

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub
    Private Sub SetupAudioStatusState()
        Try
            Dim State As Boolean

            State = chkAudioStatusEnabled.Checked
            lblAudioStatusAddress.Enabled = State
            lblAudioStatusPort.Enabled = State
            lblAudioStatusExtID.Enabled = State
            txtAudioStatusAddress.Enabled = State
            txtAudioStatusPort.Enabled = State
            txtAudioStatusExtID.Enabled = State

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub
    Private Sub SetupCallStatusState()
        Try
            Dim State As Boolean

            State = chkExtStatusEnabled.Checked
            lblExtStatusBankID.Enabled = State
            txtExtStatusBankID.Enabled = State

        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Checks the call status fields and then the audio fields, and stops at the first error, which
    ''' is shown once and focuses its box. It also rewrites the boxes with normalised values, which
    ''' SaveData then reads. Invalid values in a disabled group are reset to defaults instead of
    ''' blocking the save.
    ''' </summary>
    Private Function VerifyData(ByRef MsgShown As Boolean) As Boolean

        Try
            Dim Result As Boolean
            Dim ErrMsg As String
            Dim Num As Integer
            Dim NumStr As String
            Dim OK As Boolean
            Dim Box As Control = Nothing
            Dim Address As String, AddrType As IPHOST_TYPE
            Dim IsEnabled As Boolean
            Dim DoClear As Boolean

            Me.Cursor = Cursors.WaitCursor
            Result = False
            MsgShown = False
            ErrMsg = ""

            If ErrMsg = "" And Not MsgShown Then
                ' verifying call status
                If m_HasCallStatus Then
                    Num = 0
                    OK = True
                    NumStr = Trim(txtExtStatusBankID.Text)
                    If String.IsNullOrWhiteSpace(NumStr) Then
                        Num = 0
                    ElseIf Not AllDigits(NumStr) Then
                        OK = False
                    Else
                        ' we might overflow if this was too long
                        Num = CInt(Val(NumStr))
                        ' For example, "1000" fails this range check. If call status is enabled,
                        ' an error message is shown; otherwise the box is reset to
                        ' DEF_EXT_STATUS_BANK.
                        If (Num < 0) Or (Num > 999) Then OK = False
                    End If

                    If OK Then
                        ' A blank box becomes "0" and "007" becomes "7".
                        txtExtStatusBankID.Text = CStr(Num)
                    ElseIf chkExtStatusEnabled.Checked Then
                        ErrMsg = "The Caller ID Status Bank ID must be between " & 0 & " and " & 999 & "."
                        Box = txtExtStatusBankID
                    Else
                        txtExtStatusBankID.Text = CStr(DEF_EXT_STATUS_BANK)
                    End If
                End If
            End If

            If ErrMsg = "" And Not MsgShown Then
                ' setting audio status parameters
                If m_HasAudioStatus Then

                    IsEnabled = chkAudioStatusEnabled.Checked

                    ' DoClear starts False as a local Boolean. Once an invalid value in a disabled
                    ' audio group sets it, the remaining audio checks are skipped.
                    If ErrMsg = "" And Not MsgShown And Not DoClear Then
                        OK = False
                        Address = Trim(txtAudioStatusAddress.Text)
                        ' IP addresses are rewritten by FixIP. Host names are accepted only when
                        ' the device's address style is not IPOnly, even if ValidNetAddress
                        ' recognised one.
                        If ValidNetAddress(Address, m_AddrStyle, AddrType) Then
                            If AddrType = IPHOST_TYPE.IPAddr Then
                                OK = True
                                txtAudioStatusAddress.Text = FixIP(Address)
                            ElseIf (AddrType = IPHOST_TYPE.HostName) And (m_AddrStyle <> DeviceEnums.AddrStyles.IPOnly) Then
                                OK = True
                                txtAudioStatusAddress.Text = Address
                            End If
                        End If 'end of valid net address
                        If Not OK Then
                            If Not IsEnabled Then
                                DoClear = True
                            Else
                                ErrMsg = "The Destination for Audio Status Messages must be a valid IP Address"
                                ' The message mentions host names only when the address style
                                ' accepts them.
                                If m_AddrStyle <> DeviceEnums.AddrStyles.IPOnly Then ErrMsg = ErrMsg & " or Host Name"
                                ErrMsg = ErrMsg & "."
                                Box = txtAudioStatusAddress
                            End If
                        End If
                    End If ' end of checking audio status address

                    If ErrMsg = "" And Not MsgShown And Not DoClear Then
                        Address = Trim(txtAudioStatusPort.Text)
                        If ValidPort(Address, True) Then
                            ' ValidPort returns True for numeric text, which CInt then normalises,
                            ' so "0080" becomes "80".
                            txtAudioStatusPort.Text = CStr(CInt(Address))
                        ElseIf IsEnabled Then
                            ErrMsg = String.Format("The Port for Audio Status Messages must be a valid number between {0} and {1}.", 1, PORT_MAX)
                            Box = txtAudioStatusPort
                        Else
                            DoClear = True
                        End If
                    End If

                    If ErrMsg = "" And Not MsgShown And Not DoClear Then
                        Address = Trim(txtAudioStatusExtID.Text)
                        txtAudioStatusExtID.Text = Address
                    End If

                    ' A disabled audio group with an invalid address or port is reset as a whole:
                    ' the address and ID are cleared and the port is set to DEF_AUDIO_STATUS_PORT.
                    If DoClear Then
                        txtAudioStatusAddress.Text = ""
                        txtAudioStatusPort.Text = CStr(DEF_AUDIO_STATUS_PORT)
                        txtAudioStatusExtID.Text = ""
                    End If
                End If
            End If ' end of do the Audio Status parameters


            If ErrMsg = "" Then
                Result = True
            ElseIf Not MsgShown Then
                MsgShown = True
                Me.Cursor = Cursors.Default
                MsgBox(ErrMsg, MsgBoxStyle.Exclamation, "Invalid Data")
                If Not (Box Is Nothing) Then
                    ' Focus moves to the box only if it is enabled. Errors are raised only for
                    ' enabled groups, so the box is normally enabled.
                    If Box.Enabled Then Box.Focus()
                End If
            End If


            Return Result
        Catch eX As Exception
            Trace.WriteLine(eX.ToString())
            ' In a Boolean function, Nothing returns False, so an exception is reported as a
            ' failed check with no message shown.
            Return Nothing
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Function

End Class
