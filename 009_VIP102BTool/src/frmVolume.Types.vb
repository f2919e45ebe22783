' Holds the volume form's helper types and its thread-marshalling routines. UpdateListByKey moves
' list-row updates onto the list view's thread, finds the row by key and hands it to
' UpdateListByItem. WaitToCloseForm blocks until the done signal is set, then decides whether the
' form may close. clsVolCommand tracks per-channel flags and allowed volume types for a device
' command. ListUpdateArgs pairs each value with a flag saying whether to apply it. The delegates
' mirror form method signatures so those methods can be called through Invoke or BeginInvoke.
Option Explicit On
Option Infer Off
Option Strict On
Imports System.Threading
Imports VoipDeviceInfo.DeviceEnums
Imports VIP102BTool.VoipComm

Partial Friend Class frmVolume
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' When called off the list view's thread, this re-posts itself there with the same arguments.
    ''' WaitForDone chooses blocking Invoke or queued BeginInvoke. On the UI thread it looks up the
    ''' row through m_ListTracker and passes it to UpdateListByItem. A Nothing UpdateArgs or an
    ''' unknown key does nothing, and exceptions are only traced.
    ''' </summary>
    Private Sub UpdateListByKey(ByVal ItemKey As String, ByVal UpdateArgs As ListUpdateArgs)
        Dim lvItem As ListViewItem = Nothing
        Try
            If Not UpdateArgs Is Nothing Then
                If lv1.InvokeRequired Then
                    ' With BeginInvoke the caller returns before the update runs, and the same
                    ' UpdateArgs object is queued, so changing it afterwards alters the pending
                    ' update.
                    If UpdateArgs.WaitForDone Then
                        lv1.Invoke(New UpdateListByKeyDelegate(AddressOf UpdateListByKey), New Object() {ItemKey, UpdateArgs})
                    Else
                        lv1.BeginInvoke(New UpdateListByKeyDelegate(AddressOf UpdateListByKey), New Object() {ItemKey, UpdateArgs})
                    End If
                Else
                    ' A key the tracker does not know is skipped silently rather than treated as
                    ' an error.
                    lvItem = m_ListTracker.GetItem(ItemKey)
                    If Not lvItem Is Nothing Then
                        UpdateListByItem(lvItem, UpdateArgs)
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the slider value into the label and adds an explicit plus sign for positive values: 5
    ''' shows "+5", 0 shows "0" and -12 shows "-12". Returns False only if an exception is thrown.
    ''' </summary>
    Private Function UpdateSliderInfo(ByRef tb1 As TrackBar, ByRef lblVal As Label) As Boolean
        Try
            Dim SliderVal As Integer = tb1.Value
            If SliderVal > 0 Then
                lblVal.Text = "+" & CStr(SliderVal)
            Else
                lblVal.Text = CStr(SliderVal)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Clamps a volume into the inclusive range -48 to 28. For example, -60 becomes -48, 30 becomes
    ''' 28 and 10 is returned unchanged.
    ''' </summary>
    Private Function ValidateVolume(ByVal VolValue As Integer) As Integer
        If VolValue < -48 Then
            VolValue = -48
        End If
        If VolValue > 28 Then
            VolValue = 28
        End If
        Return VolValue
    End Function

    ''' <summary>
    ''' Blocks the calling thread on m_DoneSignal, then acts on the last pending command. Only
    ''' Commit or Cancel can lead to closing. With no unsaved changes the form closes at once.
    ''' Otherwise the user is asked, and a Yes answer saves all changes, clears the changed state
    ''' and closes. Any other answer or command leaves the form open. Thread interrupt and abort are
    ''' swallowed, so the wait can be ended without a trace.
    ''' </summary>
    Private Sub WaitToCloseForm()
        Try
            Dim CloseForm As Boolean = False
            m_DoneSignal.WaitOne()
            ' m_LastPending is read once so the Commit/Cancel test, the prompt and the save all
            ' see the same command, even if the field changes meanwhile.
            Dim LastCmd As CmdTypes = m_LastPending
            If LastCmd = CmdTypes.Commit Or LastCmd = CmdTypes.Cancel Then
                If Not m_InfoChanged Then
                    CloseForm = True
                ElseIf AskCloseOnFailure(LastCmd) = MsgBoxResult.Yes Then
                    ' The save and the reset of the changed flag run together under m_ActiveLock,
                    ' so other code holding that lock cannot run between them. The True argument
                    ' is the AllChanges parameter.
                    SyncLock m_ActiveLock
                        SaveChangesToDB(LastCmd, True)
                        SetupInfoChanged(False)
                        CloseForm = True
                    End SyncLock
                End If
            End If
            If CloseForm Then
                CloseThisForm()
            End If
        Catch ex As ThreadInterruptedException
        Catch ex As ThreadAbortException
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Extends the base volume parameters with device identity, message tracking and per-channel
    ''' state. SetNumChannels must size the flag list first, because SetAllowedTypes and
    ''' SetChannelFlag reject channels beyond the flag count. A new instance starts with zero
    ''' channels.
    ''' </summary>
    Private Class clsVolCommand
        Inherits VoipComm.VolumeParams

        Public Property MacNum() As String
        Public Property DevType() As Integer
        Public Property IPAddr() As String
        Public Property HasPageVol() As Boolean
        Public Property HasExtVols() As Boolean
        Public Property MessageID() As Integer
        Public Property FinalizeFlag() As VoipComm.CommEnums.VolFinalizeFlags
        Public Property NumAttempts() As Integer

        Public Sub New()
            MacNum = ""
            DevType = 0
            IPAddr = ""
            HasPageVol = False
            HasExtVols = False
            MessageID = 0
            FinalizeFlag = VoipComm.CommEnums.VolFinalizeFlags.Ignore
            NumAttempts = 0
            _ChannelFlags = Nothing
            Try
                _ChannelFlags = New List(Of Boolean)
                _ChannelTypes = New Dictionary(Of Integer, HashSet(Of VolumeTypes))
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        Private _ChannelFlags As List(Of Boolean)
        Private _ChannelTypes As Dictionary(Of Integer, HashSet(Of VolumeTypes))

        ''' <summary>
        ''' Returns the live list rather than a copy, so callers can change the flags directly.
        ''' </summary>
        Public ReadOnly Property ChannelFlags() As List(Of Boolean)
            Get
                Return _ChannelFlags
            End Get
        End Property

        ''' <summary>
        ''' Resets the message ID, the attempt count, the finalize flag and the base volume
        ''' parameters, and turns every channel flag False. The channel count and the allowed types
        ''' are kept. Returns False only on an exception.
        ''' </summary>
        Public Function ClearMessageData() As Boolean
            Try
                _MessageID = 0
                _NumAttempts = 0
                _FinalizeFlag = CommEnums.VolFinalizeFlags.Ignore
                Me.InitVolumeParams()

                If Not _ChannelFlags Is Nothing AndAlso _ChannelFlags.Count > 0 _
                     Then
                    Dim ChanCt As Integer
                    For ChanCt = 0 To _ChannelFlags.Count - 1
                        _ChannelFlags(ChanCt) = False
                    Next
                End If

                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns True only when the channel has a stored set that contains the type. A missing
        ''' channel, a Nothing set or an exception falls off the end and returns the function's
        ''' default of False.
        ''' </summary>
        Public Function IsVolumeAllowed(ByVal Channel As Integer, ByVal VolType As VolumeTypes) As Boolean
            Dim VolTypes As HashSet(Of VolumeTypes) = Nothing
            Try
                If Not _ChannelTypes Is Nothing AndAlso _ChannelTypes.TryGetValue(Channel, VolTypes) AndAlso Not VolTypes Is Nothing _
                                AndAlso VolTypes.Contains(VolType) Then
                    Return True
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Function

        ''' <summary>
        ''' The result is preset to True, so the normal path returns True. A channel at or beyond
        ''' the flag count returns False. A Nothing set is stored as an empty set, which makes
        ''' IsVolumeAllowed report False for every type on that channel. The caller's set is stored
        ''' by reference and replaces any earlier entry.
        ''' </summary>
        Public Function SetAllowedTypes(ByVal Channel As Integer, ByVal VolTypes As HashSet(Of VolumeTypes)) As Boolean
            Try
                SetAllowedTypes = True
                If _ChannelFlags Is Nothing Then
                    Return False
                ElseIf Channel >= _ChannelFlags.Count Then
                    Return False
                Else
                    If VolTypes Is Nothing Then
                        VolTypes = New HashSet(Of VolumeTypes)
                    End If
                    If _ChannelTypes.ContainsKey(Channel) Then
                        _ChannelTypes.Item(Channel) = VolTypes
                    Else
                        _ChannelTypes.Add(Channel, VolTypes)
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Clears both the flags and the allowed types, then adds one False flag per channel. With
        ''' 4, the valid indices are 0 to 3. Zero or a negative count leaves no channels, so every
        ''' SetChannelFlag call then fails. Allowed types must be set again after each call.
        ''' </summary>
        Public Function SetNumChannels(ByVal NumChannels As Integer) As Boolean
            Try
                If _ChannelFlags Is Nothing Then
                    _ChannelFlags = New List(Of Boolean)
                Else
                    _ChannelFlags.Clear()
                End If
                If _ChannelTypes Is Nothing Then
                    _ChannelTypes = New Dictionary(Of Integer, HashSet(Of VolumeTypes))
                Else
                    _ChannelTypes.Clear()
                End If

                If NumChannels > 0 Then
                    Dim ChanCt As Integer
                    For ChanCt = 1 To NumChannels
                        _ChannelFlags.Add(False)
                    Next
                End If

                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns False for an index outside 0 to Count-1. With 4 channels, both 4 and -1 give
        ''' False, which looks the same as a flag that is simply not set.
        ''' </summary>
        Public Function GetChannelFlag(ByVal Channel As Integer) As Boolean
            Try
                GetChannelFlag = False
                If Not _ChannelFlags Is Nothing AndAlso _ChannelFlags.Count > 0 _
                            AndAlso (Channel >= 0 And Channel <= _ChannelFlags.Count - 1) Then
                    GetChannelFlag = _ChannelFlags.Item(Channel)
                End If
                Return GetChannelFlag
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return GetChannelFlag
            End Try
        End Function

        ''' <summary>
        ''' Returns True only when the index is in range and the flag was written. An out-of-range
        ''' index changes nothing.
        ''' </summary>
        Public Function SetChannelFlag(ByVal Channel As Integer, ByVal FlagValue As Boolean) As Boolean
            Try
                SetChannelFlag = False
                If Not _ChannelFlags Is Nothing AndAlso _ChannelFlags.Count > 0 _
                             AndAlso (Channel >= 0 And Channel <= _ChannelFlags.Count - 1) Then
                    _ChannelFlags.Item(Channel) = FlagValue
                    SetChannelFlag = True
                End If
                Return SetChannelFlag
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return SetChannelFlag
            End Try
        End Function
    End Class

    ''' <summary>
    ''' Each color, volume and string value is paired with a Set flag, and every Use method raises
    ''' the flag and stores the value together. A reader can then apply only the fields that were
    ''' requested. The volume values themselves are inherited from VolumeValues.
    ''' </summary>
    Private Class ListUpdateArgs
        Inherits VoipComm.VolumeValues

        Public Property WaitForDone() As Boolean
        Public Property SetChangedColor() As Boolean
        Public Property SetInputColor() As Boolean
        Public Property SetOutputColor() As Boolean
        Public Property SetPageColor() As Boolean
        Public Property SetExtRecColor() As Boolean
        Public Property SetExtXmtColor() As Boolean
        Public Property SetInputVol() As Boolean
        Public Property SetOutputVol() As Boolean
        Public Property SetPageVol() As Boolean
        Public Property SetExtRecVol() As Boolean
        Public Property SetExtXmtVol() As Boolean
        Public Property SetModified() As Boolean
        Public Property SetFinalized() As Boolean
        Public Property SetVolState() As Boolean
        Public Property CopyToOrig() As Boolean
        Public Property CopyFromOrig() As Boolean
        Public Property RefreshVolState() As Boolean
        Public Property TryMatchSliders() As Boolean
        Public Property InputColor() As System.Drawing.Color
        Public Property OutputColor() As System.Drawing.Color
        Public Property PageColor() As System.Drawing.Color
        Public Property ExtRecColor() As System.Drawing.Color
        Public Property ExtXmtColor() As System.Drawing.Color
        Public Property ModifiedStr() As String
        Public Property FinalizedStr() As String
        Public Property VolState() As clsVolStates.VolStates

        Public Sub New()
            ' Defaults to True, so UpdateListByKey uses blocking Invoke unless a caller clears
            ' this.
            WaitForDone = True
            SetChangedColor = False
            SetInputColor = False
            SetOutputColor = False
            SetPageColor = False
            SetExtRecColor = False
            SetExtXmtColor = False
            SetInputVol = False
            SetOutputVol = False
            SetPageVol = False
            SetExtRecVol = False
            SetExtXmtVol = False
            SetModified = False
            SetFinalized = False
            SetVolState = False
            CopyToOrig = False
            CopyFromOrig = False
            RefreshVolState = False
            TryMatchSliders = False
            ' Colors start at the window background, the modified and finalized strings at "0",
            ' and the state at Unchanged.
            InputColor = SystemColors.Window
            OutputColor = SystemColors.Window
            PageColor = SystemColors.Window
            ExtRecColor = SystemColors.Window
            ExtXmtColor = SystemColors.Window
            ModifiedStr = "0"
            FinalizedStr = "0"
            VolState = clsVolStates.VolStates.Unchanged
        End Sub

        ''' <summary>
        ''' Sets all five colors but raises only SetChangedColor. UseAllItemColor, by contrast,
        ''' raises each per-column color flag.
        ''' </summary>
        Public Sub UseAllChangedColor(ByVal NewColor As System.Drawing.Color)
            SetChangedColor = True
            InputColor = NewColor
            OutputColor = NewColor
            PageColor = NewColor
            ExtRecColor = NewColor
            ExtXmtColor = NewColor
        End Sub

        Public Sub UseAllItemColor(ByVal NewColor As System.Drawing.Color)
            UseInputColor(NewColor)
            UseOutputColor(NewColor)
            UsePageColor(NewColor)
            UseExtRecColor(NewColor)
            UseExtXmtColor(NewColor)
        End Sub

        Public Sub UseInputColor(ByVal NewColor As System.Drawing.Color)
            SetInputColor = True
            InputColor = NewColor
        End Sub

        Public Sub UseOutputColor(ByVal NewColor As System.Drawing.Color)
            SetOutputColor = True
            OutputColor = NewColor
        End Sub

        Public Sub UsePageColor(ByVal NewColor As System.Drawing.Color)
            SetPageColor = True
            PageColor = NewColor
        End Sub

        Public Sub UseExtRecColor(ByVal NewColor As System.Drawing.Color)
            SetExtRecColor = True
            ExtRecColor = NewColor
        End Sub

        Public Sub UseExtXmtColor(ByVal NewColor As System.Drawing.Color)
            SetExtXmtColor = True
            ExtXmtColor = NewColor
        End Sub

        ''' <summary>
        ''' Each of these volume setters writes the inherited volume property and marks it for
        ''' application.
        ''' </summary>
        Public Sub UseInputVol(ByVal NewVolume As Integer)
            SetInputVol = True
            InputVol = NewVolume
        End Sub

        Public Sub UseOutputVol(ByVal NewVolume As Integer)
            SetOutputVol = True
            OutputVol = NewVolume
        End Sub

        Public Sub UsePageVol(ByVal NewVolume As Integer)
            SetPageVol = True
            PageVol = NewVolume
        End Sub

        Public Sub UseExtRecVol(ByVal NewVolume As Integer)
            SetExtRecVol = True
            ExtRecVol = NewVolume
        End Sub

        Public Sub UseExtXmtVol(ByVal NewVolume As Integer)
            SetExtXmtVol = True
            ExtXmtVol = NewVolume
        End Sub

        Public Sub UseVolState(ByVal NewState As clsVolStates.VolStates)
            SetVolState = True
            VolState = NewState
        End Sub

        Public Sub UseFinalizedStr(ByVal NewString As String)
            SetFinalized = True
            FinalizedStr = NewString
        End Sub

        Public Sub UseModifiedStr(ByVal NewString As String)
            SetModified = True
            ModifiedStr = NewString
        End Sub
    End Class

    ''' <summary>
    ''' Bundles the device identity, the channel, the new state, the list row and the matching list
    ''' update for one save request. Fields default to empty, zero, Unchanged and Nothing.
    ''' </summary>
    Private Class DataSaveArgs
        Public Property MacNum() As String
        Public Property Channel() As Integer
        Public Property VolState() As clsVolStates.VolStates
        Public Property ListItem() As ListViewItem
        Public Property UpdateArgs() As ListUpdateArgs

        Public Sub New()
            MacNum = ""
            Channel = 0
            VolState = clsVolStates.VolStates.Unchanged
            ListItem = Nothing
            UpdateArgs = Nothing
        End Sub
    End Class

    ''' <summary>
    ''' These delegates match form method signatures so the methods can be marshalled to the UI
    ''' thread, the way UpdateListByKey re-posts itself through UpdateListByKeyDelegate.
    ''' </summary>
    Private Delegate Function AnyChangedInListDelegate() As Boolean
    Private Delegate Function AskCloseOnFailureDelegate(ByVal LastCmd As CmdTypes) As MsgBoxResult
    Private Delegate Sub CloseThisFormDelegate()

    ''' <summary>
    ''' WaitToCloseForm treats only Commit and Cancel as commands after which the form may close.
    ''' </summary>
    Private Enum CmdTypes As Integer
        None = 0
        AbsVol = 1
        StepVol = 2
        Commit = 3
        Cancel = 4
    End Enum

    Private Delegate Function PerformVolumeCommandDelegate(ByRef AnyActive As Boolean, ByVal CmdType As CmdTypes, ByVal params As VoipComm.VolumeParams, ByVal MessageID As Integer) As Boolean
    Private Delegate Function SaveChangesToDBDelegate(ByVal LocalActive As CmdTypes, ByVal AllChanges As Boolean) As Boolean

    ''' <summary>
    ''' Two selection modes, single or multiple, identified by the values 0 and 1.
    ''' </summary>
    Private Enum SelectModes As Integer
        SelSingle = 0
        SelMultiple = 1
    End Enum

    Private Delegate Sub SetStatusMsgDelegate(ByVal msgStr As String, ByVal msgColor As System.Drawing.Color)
    Private Delegate Sub SetupCommandStateDelegate(ByVal CmdType As CmdTypes, ByVal ShowError As Boolean, ByVal ErrorMsg As String)
    Private Delegate Sub SetupInfoChangedDelegate(ByVal ChangedVal As Boolean)
    Private Delegate Sub UpdateListByItemDelegate(ByRef lvItem As ListViewItem, ByVal UpdateArgs As ListUpdateArgs)
    Private Delegate Sub UpdateListByKeyDelegate(ByVal ItemKey As String, ByVal UpdateArgs As ListUpdateArgs)
End Class
