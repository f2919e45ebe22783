Option Explicit On

Imports System.IO.TextWriter
Imports VoipDeviceInfo.DeviceEnums
Imports Nortavio.Common.CommonFuncs
Imports Nortavio.Common.Converters
Imports VoipDeviceInfo
Imports VoipDeviceInfo.VCSDevice
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipShell
Imports SplitButton

Partial Friend Class frmCopySettings

    Inherits System.Windows.Forms.Form

#Region " Classes used for the ListView control "

    ''' <summary>
    ''' Holds one list column's index and the values saved for it, keyed by string, so that column
    ''' can be refilled after a failed commit.
    ''' </summary>
    Private Class RestoreVals
        Public Property ColumnIndex As Integer
        Public Property Values As Dictionary(Of String, String)
        Public Sub New(ByVal Index As Integer)
            ColumnIndex = Index
            Values = New Dictionary(Of String, String)
        End Sub
    End Class

#End Region

#Region " Copy Types, Results and Delegates "

    ''' <summary>
    ''' Outcome of one copy pass. Failed is 0, so a result that is never assigned reads as a
    ''' failure.
    ''' </summary>
    Private Enum CopyResults As Integer
        Failed = 0
        Success = 1
        Incomplete = 2
        CommitFail = 3
    End Enum

    ''' <summary>
    ''' Every member has an explicit value, so adding or reordering members does not renumber the
    ''' existing ones.
    ''' </summary>
    Public Enum CopyTypes As Integer
        CopyNone = 0
        CopyNetwork = 1
        CopyProperties = 2
        CopyTalkback = 3
        CopyChannel = 4
        CopySIPMain = 5
        CopyInputSingle = 6
        CopyGroupMems = 7
        CopyFlasher = 8
        CopyHwOptions = 9
        CopyLedCtrl = 10
        CopyVideo = 11
        CopySerial = 12
        CopyStrobe = 13
        CopyPolycom = 14
        CopySIPExt = 15
        CopyTime = 16
        CopyCistera = 17
        CopyInformaCast = 18
        CopySynApps = 19
        CopySign = 20
        CopyTLI = 21
        CopyInputConfig = 22
    End Enum

    Private Delegate Function CopyDelegate(ByVal CopyItems As HashSet(Of ItemsToCopy), ByVal DestItems As List(Of CopyDestItem)) As CopyResults
    Private Delegate Sub RefreshAfterCommitFailDelegate(ByVal SuccessItems As List(Of String), ByVal RestoreData As RestoreVals)
    Private Delegate Sub SetEnvStopDelegate()
    Private Delegate Sub UpdateItemDescDelegate(ByVal lvItem As ListViewItem, ByVal ColumnIndex As Integer, ByVal ItemDesc As String)
    Private Delegate Sub UpdateItemResultDelegate(ByVal ItemKey As String, ByVal Result As CopyResults)
    Private Delegate Sub UpdateMsgTextDelegate(ByVal MsgText As String, ByVal MsgColor As Color)

#End Region

#Region " Group Members Handling (that cannot easily be called from other module) "

    ' Return Values
    '   True    - means no change was made or change was performed.
    '             It does not matter how many messages were sent and
    '             whether or not the device acknowledged the change.
    '   False   - means an error occurred performing the requested change.
    '             GroupsChanged may still be true meaning at least one change
    '             was made so the Copy Group Panel should be refreshed.
    Private Function PerformGroupMemCopy(ByVal FromMacNum As String,
                                         ByVal FromChannel As Integer,
                                         ByVal DestItem As CopyDestItem,
                                         ByVal PolycomOnly As Boolean,
                                         ByVal FromGroups As Dictionary(Of String, dbGroup),
                                         ByVal FromMembers As Dictionary(Of String, dbGroupMember),
                                         ByRef CachedGroups As Dictionary(Of String, Dictionary(Of String, dbGroup)),
                                         ByRef GroupsChanged As Boolean) As Boolean
        ' Success starts True, so several cases return True with nothing changed: the source and
        ' destination are the same, the device lacks group members, or the card port has no group
        ' members. Only a missing destination item fails at once.
        Dim Success As Boolean = True

        ' Cleared first so the caller sees False on every early return, including after an
        ' exception.
        GroupsChanged = False
        Try
            Dim Groups As Dictionary(Of String, dbGroup) = Nothing
            Dim Members As Dictionary(Of String, dbGroupMember) = Nothing

            Dim HasMembers As Boolean = False
            Dim InvalidItem As Boolean = (DestItem Is Nothing)
            If InvalidItem Then Success = False
            Dim ToChanged As Boolean = False

            If Not InvalidItem Then
                Dim ToMac As String = DestItem.MacNum
                Dim ToChannel As Integer = DestItem.ItemNum
                Dim DevType As Integer = DestItem.DevType
                Dim Vers As Version = DestItem.VersObj
                Dim NumChannels As Integer = DestItem.NumChannels
                Dim CardType As Integer = DestItem.CardType
                ' Uses -1 rather than 1 because -1 is the value of True in Visual Basic. The
                ' bitwise And with a Boolean in the second loop then works: True And -1 = -1
                ' (True), True And 0 = 0 (False).
                Dim ScopeAllowed As Integer = IIf(DEVINFO(DevType).ScopeDefs.HasFeature(Vers), -1, 0)

                ' Determine if from mac/channel or To mac/channel changed.
                ToChanged = (FromChannel >= 0 And (FromMacNum <> ToMac Or FromChannel <> ToChannel))
                If Not ToChanged Then
                    ' Copying a channel onto itself is skipped. Success stays True.
                    InvalidItem = True
                Else
                    If DEVINFO(DevType).GroupMembers.HasFeature(Vers) Then
                        ' Without serial cards every channel carries group members.
                        If Not DEVINFO(DevType).HasSerialCards Then
                            HasMembers = True
                        Else
                            If DEVINFO(DevType).CardInfo Is Nothing Then
                                InvalidItem = True
                                Success = False
                            Else
                                Dim Card As VCSDevice.CardItem
                                Card = DEVINFO(DevType).CardInfo.GetItem(CardType)
                                If Card Is Nothing Then
                                    InvalidItem = True
                                    Success = False
                                Else
                                    ' A negative port means ToChannel is not on any card port.
                                    ' That is treated as a failure, not a skip.
                                    Dim Port As Integer = VCSCardInfo.GetCardPort(ToChannel)
                                    If Port < 0 Then
                                        InvalidItem = True
                                        Success = False
                                    Else
                                        ' Group members are assigned manually for serial cards.
                                        ' However, we want to handle them automatically.
                                        ' To accomplish this we only deal with individual channel commands.
                                        If Card.HasGroupMems(Port) Then
                                            HasMembers = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                If HasMembers Then
                    ' Setup to handle the processing of both the group list and member lists...
                    If NumChannels <= 0 Then
                        Success = False
                        InvalidItem = True
                    ElseIf ToChannel < 0 Or ToChannel >= NumChannels Then
                        Success = False
                        InvalidItem = True
                    End If
                End If
                If HasMembers AndAlso Not InvalidItem Then
                    ' Checked against each record before it is written, and passed to the update
                    ' with both the old and new records.
                    Dim ChanIndex As Integer = dbGroupMember.GetDataIndex(ToChannel)
                    ' Shared by both loops. A group handled in the first loop is never revisited
                    ' in the second, even if the Polycom filter skipped it.
                    Dim FromGroupIDs As New HashSet(Of String)

                    If Success Then
                        ' Loads the destination's groups and member records. If this fails,
                        ' nothing is written.
                        If Not GetGroupMemberInfo(ToMac, Groups, Members, CachedGroups) Then
                            Success = False
                        End If
                    End If

                    If Success Then
                        ' First pass: each source member record decides the destination's flag for
                        ' ToChannel.
                        If Not (FromMembers Is Nothing) AndAlso (FromMembers.Count > 0) Then
                            For Each GM As KeyValuePair(Of String, dbGroupMember) In FromMembers
                                Dim OrgMember As Boolean = False
                                Dim CurrMember As Boolean = False
                                Dim IsValidGroupId As Boolean = True
                                Dim NewMember As dbGroupMember = Nothing
                                Dim UpdateMember As dbGroupMember = Nothing
                                Dim FromGroupMember As dbGroupMember = GM.Value
                                Dim GroupID As String = FromGroupMember.GroupID
                                If FromGroupIDs.Contains(GroupID) Then
                                    ' For serial devices
                                    '
                                    ' It is possible to have multiple serial cards in a device.
                                    ' When a serial card is added it requires a number of additional
                                    ' groups to be created (3 for fiber cards and 2 for RS422 cards).
                                    ' If a device has two cards then there are 2 sets of additional groups.
                                    ' While this isn't a problem, it is confusing when copying group
                                    ' members from one serial channel bank to all of the members in
                                    ' the same bank inside of the same device.  Since the channels
                                    ' overlap in the groups, this would duplicate copying group member
                                    ' for the additional groups.  Hence we skip duplicate processing.

                                    ' Already Processed
                                Else
                                    FromGroupIDs.Add(GroupID)
                                    If PolycomOnly Then
                                        If Not DeviceInfo.IsPolycomGroup(GroupID, CURRENT_CODE_LENGTH) Then
                                            IsValidGroupId = False
                                        End If
                                    End If
                                    If IsValidGroupId Then
                                        ' CurrMember is the source flag for FromChannel. OrgMember
                                        ' is the destination's flag for ToChannel, and stays False
                                        ' when the destination has no record for the group.
                                        CurrMember = FromGroupMember.IsMember(FromChannel)
                                        If Members.ContainsKey(GroupID) Then
                                            NewMember = Members(GroupID)
                                            OrgMember = NewMember.IsMember(ToChannel)
                                        End If
                                        If Not Groups.ContainsKey(GroupID) Then
                                            ' This group isn't available... Shouldn't happen!
                                            ' Don't record that the group in the destination unit is a member.
                                            CurrMember = False
                                        ElseIf Groups(GroupID).ScopeID <= 0 Then
                                            ' Group is not a scope group...
                                            ' The member flag is copied as is.
                                        ElseIf ScopeAllowed = 0 Then
                                            ' Group is scope group but destination unit does not support it.
                                            ' Don't record the scope member flag.
                                            CurrMember = False
                                        Else
                                            ' Group is scope group and destination unit allows it.
                                            ' Preserve the original scope member flag where required.
                                            If OrgMember And Not CurrMember Then
                                                If Not FromGroups.ContainsKey(GroupID) Then
                                                    ' Since we have no "non-scope" group settings
                                                    ' we snap to Original scope member flag.
                                                    CurrMember = OrgMember
                                                ElseIf Not m_FromHasScope AndAlso FromGroups(GroupID).ScopeID > 0 Then
                                                    ' The from unit has no scope support for this scope group,
                                                    ' so we snap to the Original scope member flag.
                                                    CurrMember = OrgMember
                                                End If
                                            End If
                                        End If
                                        ' Once we have decided how the From Member Flag should
                                        ' be used, we do the actual copy as required.
                                        If CurrMember <> OrgMember Then
                                            If NewMember Is Nothing Then
                                                ' For the case where the "To" device is not a member.
                                                NewMember = New dbGroupMember(NumChannels)
                                                NewMember.MacNum = "00-00-00-00-00-00"
                                                NewMember.ItemMac = ToMac
                                                NewMember.GroupID = GroupID
                                            End If
                                            ' The clone is the one changed, so the untouched
                                            ' record and the changed copy can both be passed to
                                            ' the update.
                                            UpdateMember = NewMember.Clone
                                            If Not UpdateMember.ValidDataIndex(ChanIndex) Then
                                                Success = False
                                            ElseIf Not UpdateMember.SetMember(ToChannel, CurrMember) Then
                                                Success = False
                                            ElseIf Not dbAccess.GroupMemList_UpdateMembers(NewMember, UpdateMember, ChanIndex) Then
                                                Success = False
                                            Else
                                                ' Set after each successful write. It can stay True
                                                ' even if a later group fails and the method returns
                                                ' False.
                                                GroupsChanged = True
                                            End If
                                        End If
                                    End If
                                End If
                                ' Stops at the first failed group. Writes already made in this
                                ' loop are not undone here.
                                If Not Success Then
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    ' Second pass: destination groups the source has no record for. CurrMember
                    ' starts False, so such memberships are cleared. The exception is a scope
                    ' group the destination supports and the source cannot express. For example, a
                    ' member of a non-scope group G that the source lacks is removed.
                    If Success Then
                        If Not (Members Is Nothing) AndAlso (Members.Count > 0) Then
                            For Each GM As KeyValuePair(Of String, dbGroupMember) In Members
                                Dim OrgMember As Boolean = False
                                Dim CurrMember As Boolean = False
                                Dim IsValidGroupId As Boolean = True
                                Dim NewMember As dbGroupMember = Nothing
                                Dim UpdateMember As dbGroupMember = Nothing
                                NewMember = GM.Value
                                Dim GroupId As String = NewMember.GroupID
                                If FromGroupIDs.Contains(GroupId) Then
                                    ' Already processed
                                Else
                                    FromGroupIDs.Add(GroupId)
                                    If PolycomOnly Then
                                        If Not DeviceInfo.IsPolycomGroup(GroupId, CURRENT_CODE_LENGTH) Then
                                            IsValidGroupId = False
                                        End If
                                    End If
                                    If IsValidGroupId Then
                                        OrgMember = NewMember.IsMember(ToChannel)
                                        ' Only a current member in a scope-capable destination can
                                        ' be kept. When ScopeAllowed is 0, every membership seen
                                        ' here is cleared.
                                        If (OrgMember And ScopeAllowed) Then
                                            ' We should only need to make a change if the Group is not in the From Groups...
                                            If (Groups.ContainsKey(GroupId)) Then
                                                If Groups(GroupId).ScopeID > 0 Then
                                                    ' Have to check to see if it is in the from groups...
                                                    If FromGroups.ContainsKey(GroupId) = False Then
                                                        CurrMember = OrgMember
                                                    ElseIf m_FromHasScope = False Then
                                                        If FromGroups(GroupId).ScopeID > 0 Then
                                                            CurrMember = OrgMember
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                        ' Once we have determined how to use the member flag,
                                        ' we only need to change it if it differs from the original value...
                                        If CurrMember <> OrgMember Then
                                            UpdateMember = NewMember.Clone
                                            If Not UpdateMember.ValidDataIndex(ChanIndex) Then
                                                Success = False
                                            ElseIf Not UpdateMember.SetMember(ToChannel, CurrMember) Then
                                                Success = False
                                            ElseIf Not dbAccess.GroupMemList_UpdateMembers(NewMember, UpdateMember, ChanIndex) Then
                                                Success = False
                                            Else
                                                GroupsChanged = True
                                            End If
                                        End If
                                    End If
                                End If
                                If Not Success Then
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Reported as a failure. GroupsChanged keeps whatever was set before the throw.
            Trace.WriteLine(ex.ToString)
            Success = False
        End Try
        Return Success
    End Function

#End Region

End Class
