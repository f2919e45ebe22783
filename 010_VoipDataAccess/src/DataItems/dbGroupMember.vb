' Holds one item's group membership as an on/off flag per channel, packing the flags into a list
' of integers with 24 channels per integer. Channel c lives in list entry c \ 24 at bit c Mod 24,
' so IsMember and SetMember both go through GetDataIndex, GetDataMask and ValidDataIndex before
' touching the list. InitMemberData sizes the list and must run before flags are set; the
' constructors, SetMemberData and SetMemberValues all call it first, which also discards earlier
' flags. Membership travels as comma-separated text of "0"/"1" entries, padded to at least four
' entries, written by GetMemberData and read back by SetMemberData or, from an array of tokens, by
' SetMemberValues.
Imports System.Data.SQLite
Imports VCS = Nortavio.Common.VcsCommon
Imports System.Text

Namespace DataItems
Public Class dbGroupMember
    Implements ICloneable

    ''' <summary>
    ''' Text values for one channel's flag in the comma-separated membership string.
    ''' </summary>
    Private Const MEMBER_NO As String = "0"
    Private Const MEMBER_YES As String = "1"

    Public Property MacNum As String = ""
    Public Property ItemMac As String = ""
    Public Property GroupID As String = ""
    ''' <summary>
    ''' Only the low 24 bits of each list entry are used, so channels 0-23 map to entry 0, 24-47 to
    ''' entry 1, and so on; ALL_BITS is those 24 bits all set and is used when clearing one bit.
    ''' </summary>
    Private Const BITS_PER_VALUE As Integer = 24
    Private Const ALL_BITS As Integer = &HFFFFFF
    ''' <summary>
    ''' Number of channels the item has; IsMember and SetMember reject channels at or beyond it even
    ''' when the last entry has spare bits.
    ''' </summary>
    Private m_ItemChannels As Integer = 0
    ''' <summary>
    ''' Bitmap list, one Integer per 24 channels; sized by InitMemberData and grown by
    ''' SetMemberValues in all-channels mode.
    ''' </summary>
    Private m_Data As List(Of Integer) = Nothing

    ''' <summary>
    ''' Starts with zero channels and an empty but non-null list, so members such as BaseEquals can
    ''' read its Count.
    ''' </summary>
    Public Sub New()
        Try
            InitMemberData(0)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub New(NumChannels As Integer)
        Try
            InitMemberData(NumChannels)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' True when any bitmap entry is positive, meaning at least one channel flag is set; a missing
    ''' or empty list gives False.
    ''' </summary>
    Public ReadOnly Property AnyMembers As Boolean
        Get
            Dim bResp As Boolean = False
            If m_Data IsNot Nothing Then
                If m_Data.Count > 0 Then
                    For Each val As Integer In m_Data
                        If val > 0 Then
                            bResp = True
                            Exit For
                        End If
                    Next
                End If

            End If
            Return bResp
        End Get
    End Property
    Public ReadOnly Property ItemChannels As Integer
        Get
            Return Me.m_ItemChannels
        End Get
    End Property
    ''' <summary>
    ''' Counts bitmap entries, not channels: 30 channels give 2.
    ''' </summary>
    Public ReadOnly Property NumDataMaps As Integer
        Get
            If Me.m_Data Is Nothing Then Return 0
            Return Me.m_Data.Count
        End Get
    End Property

    Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' MemberwiseClone copies the list reference, so the list is copied with ToList; without it,
    ''' setting a flag on the clone would also change this instance.
    ''' </summary>
    Public Function Clone() As dbGroupMember
        Dim newClone As dbGroupMember = Me.MemberwiseClone()  'shallow copy of all values.
        'Now we need to clone the data values (obj references)
        If Me.m_Data Is Nothing Then
            newClone.m_Data = Nothing
        Else
            newClone.m_Data = Me.m_Data.ToList()
        End If


        Return newClone

    End Function

    ''' <summary>
    ''' Returns the single-bit mask for the channel's position within its entry, e.g. channel 25
    ''' gives bit 1 and mask 2. The power is computed as a Double and converted back to Integer.
    ''' </summary>
    Private Function GetDataMask(ByVal Channel As Integer) As Integer
        Dim bit As Integer = Channel Mod BITS_PER_VALUE
        Dim mask As Integer = 2 ^ bit
        If mask >= ALL_BITS Then mask = 0
        Return mask
    End Function

    ''' <summary>
    ''' Rounds up to whole entries: 24 channels need 1, 25 need 2, zero or negative need none.
    ''' </summary>
    Private Function GetDataNeeded(ByVal NumChannels As Integer) As Integer
        If NumChannels <= 0 Then Return 0
        If NumChannels Mod BITS_PER_VALUE = 0 Then Return NumChannels \ BITS_PER_VALUE
        Return (NumChannels \ BITS_PER_VALUE) + 1
    End Function

    ''' <summary>
    ''' Reuses the existing list when there is one, clearing it so every flag starts off, then adds
    ''' one zero entry per 24 channels. Negative counts are treated as zero channels.
    ''' </summary>
    Private Function InitMemberData(NumChannels As Integer) As Boolean

        Dim bResp As Boolean
        Try
            bResp = True
            If Me.m_Data Is Nothing Then
                Me.m_Data = New List(Of Integer)
            Else
                m_Data.Clear()
            End If

            If NumChannels <= 0 Then
                m_ItemChannels = 0
            Else
                m_ItemChannels = NumChannels
                Dim NumVals As Integer = Me.GetDataNeeded(NumChannels)
                If NumVals > 0 Then
                    For i As Integer = 1 To NumVals
                        Me.m_Data.Add(0)
                    Next
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return bResp
    End Function

    ''' <summary>
    ''' Only looks for the character "1" anywhere in the text, without splitting it into entries.
    ''' </summary>
    Public Shared Function DataStringHasMembers(MemberData As String) As Boolean
        Dim bResp As Boolean
        Try
            bResp = False
            If MemberData IsNot Nothing Then
                If MemberData.Contains(MEMBER_YES) Then
                    bResp = True
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return bResp
    End Function

    ''' <summary>
    ''' Shared so callers can locate a channel's bitmap entry without an instance; channel 47 gives
    ''' 1, channel 48 gives 2.
    ''' </summary>
    Public Shared Function GetDataIndex(ByVal Channel As Integer) As Integer
        Return Channel \ BITS_PER_VALUE  'integer divide to get count of big packets
    End Function

    ''' <summary>
    ''' Builds an all-off membership string with at least four entries; 0, 2 or 4 channels all yield
    ''' "0,0,0,0", and 6 yields six zeros.
    ''' </summary>
    Public Shared Function GetDefaultMemberData(NumChannels As Integer) As String
        Try
            ' The minimum of four entries matches the padding in GetMemberData and
            ' SetMemberValues.
            If NumChannels < 4 Then NumChannels = 4

            Dim sb As New StringBuilder(NumChannels * 2)
            If NumChannels > 0 Then
                For i As Integer = 1 To NumChannels - 1
                    sb.Append(MEMBER_NO)
                    sb.Append(",")
                Next
                sb.Append(MEMBER_NO)
            End If

            Return sb.ToString
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Exact comparison with no trimming, so " 1" is not a flag value.
    ''' </summary>
    Public Shared Function IsMemberFlagValue(value As String) As Boolean
        Dim bResp As Boolean
        Try
            bResp = False
            If value = MEMBER_NO Or value = MEMBER_YES Then
                bResp = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return bResp
    End Function

    ''' <summary>
    ''' Compares identity fields, channel count and number of bitmap entries only; which channels
    ''' are set is not compared, so two items differing only in membership compare equal. Any
    ''' exception while reading the other object yields False.
    ''' </summary>
    Public Function BaseEquals(obj As dbGroupMember) As Boolean
        Try
            Dim bResp As Boolean = False
            If obj IsNot Nothing Then
                If Me.MacNum <> obj.MacNum Then Return False
                If Me.ItemMac <> obj.ItemMac Then Return False
                If Me.GroupID <> obj.GroupID Then Return False

                If Me.m_ItemChannels <> obj.m_ItemChannels Then Return False
                If Me.m_Data.Count <> obj.m_Data.Count Then Return False

                bResp = True
            End If
            Return bResp
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Zeroes each bitmap entry while keeping the channel count and list size, so later SetMember
    ''' calls still find their entries.
    ''' </summary>
    Public Function ClearAllMembers() As Boolean       'clear all membership channels for this item
        Try
            If Me.m_Data IsNot Nothing Then
                If Me.m_Data.Count > 0 Then
                    For i As Integer = 0 To Me.m_Data.Count - 1
                        Me.m_Data(i) = 0
                    Next
                End If
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes one entry per channel, padding with "0" up to four entries; e.g. 2 channels with
    ''' channel 1 set give "0,1,0,0". On an exception the all-off string for the channel count is
    ''' returned instead.
    ''' </summary>
    Public Function GetMemberData() As String
        Try
            Dim sResp As String = ""
            ' Zero channels still yields four "0" entries through GetDefaultMemberData.
            If m_ItemChannels <= 0 Then
                sResp = GetDefaultMemberData(0)
            Else
                Dim NumChans As Integer = m_ItemChannels
                If NumChans < 4 Then NumChans = 4
                Dim sb As New StringBuilder(NumChans * 2)
                For i As Integer = 0 To NumChans - 1
                    If i > 0 Then sb.Append(",")
                    If i >= Me.m_ItemChannels Then
                        sb.Append(MEMBER_NO)
                    Else
                        If IsMember(i) Then
                            sb.Append(MEMBER_YES)
                        Else
                            sb.Append(MEMBER_NO)
                        End If
                    End If
                Next
                sResp = sb.ToString
            End If
            Return sResp

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return GetDefaultMemberData(m_ItemChannels)
        End Try
    End Function

    ''' <summary>
    ''' Returns the packed 24-channel entry at Index, or 0 when Index is outside the list.
    ''' </summary>
    Public Function GetRawDataMap(Index As Integer) As Integer
        Try
            Dim value As Integer = 0
            If Me.ValidDataIndex(Index) Then value = Me.m_Data.Item(Index)
            Return value
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return 0
        End Try
    End Function

    Public Function IsMember(ByVal Channel As Integer) As Boolean                  'true if present; false if not a member
        Dim bResp As Boolean
        Try
            bResp = False
            ' The channel-count check comes first, then the mask and list index; any failed check
            ' leaves the result False.
            If Channel >= 0 And Channel < Me.m_ItemChannels Then
                Dim mask As Integer = GetDataMask(Channel)
                Dim index As Integer = GetDataIndex(Channel)
                If mask > 0 Then
                    If Me.ValidDataIndex(index) Then
                        If (Me.m_Data.Item(index) And mask) = mask Then
                            bResp = True
                        End If
                    End If
                End If
            End If

            Return bResp

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return bResp
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the channel is below the channel count and its entry exists; the flag
    ''' changes only in that case.
    ''' </summary>
    Public Function SetMember(ByVal Channel As Integer, ByVal value As Boolean) As Boolean               'set(true) or Clear(false)
        Try
            Dim bResp As Boolean = False
            If Channel >= 0 And Channel < Me.m_ItemChannels Then
                Dim mask As Integer = GetDataMask(Channel)
                Dim index As Integer = GetDataIndex(Channel)
                If mask > 0 Then
                    If Me.ValidDataIndex(index) Then
                        If value = True Then        'we are setting this bit ON
                            Me.m_Data(index) = Me.m_Data(index) Or mask         'bitwise OR to set the bit in position (mask)
                        Else                         'we are clearing this bit
                            ' ALL_BITS - mask has every one of the 24 low bits except this
                            ' channel's, so the AND clears just that bit and also drops anything
                            ' above bit 23.
                            Me.m_Data(index) = Me.m_Data(index) And (ALL_BITS - mask)
                        End If
                        bResp = True
                    End If
                End If
            End If

            Return bResp

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds membership from comma-separated text: the number of entries becomes the channel
    ''' count, all flags are cleared, and entries equal to "1" after trimming are set; any other
    ''' entry counts as off. Null or empty text gives zero channels and still returns True. Text
    ''' written by GetMemberData is padded to four, so 2 channels read back as 4.
    ''' </summary>
    Public Function SetMemberData(MemberData As String) As Boolean

        Dim bResp As Boolean = True
        Dim NumChan As Integer = 0
        Dim itm() As String = Nothing

        Try
            If MemberData IsNot Nothing Then
                If MemberData.Length > 0 Then
                    itm = Split(MemberData, ",")
                    NumChan = itm.Length
                End If
            End If

            If Not InitMemberData(NumChan) Then
                bResp = False
            ElseIf NumChan > 0 Then
                For i As Integer = 0 To NumChan - 1
                    If Trim(itm(i)) = MEMBER_YES Then
                        If Not SetMember(i, True) Then bResp = False
                    End If
                Next
            End If

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            bResp = False
        End Try
        Return bResp
    End Function

    ''' <summary>
    ''' Reads consecutive "0"/"1" tokens from StartIndex and stops at the first other token or the
    ''' array end. With AllChannels the channel count grows to the number of tokens read; otherwise
    ''' the count is NumChannels, tokens beyond the larger of NumChannels and 4 are consumed but
    ''' ignored, and tokens in the padding between NumChannels and 4 set nothing.
    ''' </summary>
    Public Function SetMemberValues(ByVal DataValues() As String, ByVal AllChannels As Boolean, ByVal NumChannels As Integer,
                                    ByVal StartIndex As Integer, ByRef LastIndex As Integer) As Boolean
        'method will parse stringof data (up to maxChannels in size)
        '---> If AllChannels=true then the method will go through the entire array of values where array holds 
        '       data for one user for legacy devices
        '     the Method will init the membership storage to hold (maxChannel) worth of data.
        'Returns:   True if successful
        '           LastIndex holds the last successful data value pointer in the data array
        '           LastIndex=-1 indicates error reading array

        Try
            Dim bResp As Boolean = True
            Dim index As Integer
            Dim NewIndex As Integer
            Dim sVal As String
            Dim cnt As Integer = 0
            Dim ColID As Integer
            ' Stays -1 when StartIndex is out of range or the first token is not a flag, so -1
            ' also means nothing was read.
            LastIndex = -1
            If NumChannels < 0 Then NumChannels = 0
            Dim ValueCount As Integer = NumChannels
            If ValueCount < 4 Then ValueCount = 4


            ' All-channels mode starts from zero channels because the count is only known once the
            ' tokens run out.
            If AllChannels Then
                If Not InitMemberData(0) Then bResp = False
            Else
                If Not InitMemberData(NumChannels) Then bResp = False
            End If

            If DataValues IsNot Nothing Then
                If DataValues.Length > 0 Then
                    Dim maxIndex As Integer = DataValues.Length - 1
                    If StartIndex >= 0 And StartIndex <= maxIndex Then
                        For index = StartIndex To maxIndex
                            ' ColID is the zero-based channel of this token, cnt the one-based
                            ' number of tokens read so far.
                            ColID = cnt         'current count of data values to be processed
                            cnt += 1
                            sVal = Trim(DataValues(index))
                            If sVal <> "0" And sVal <> "1" Then Exit For    'we have reached end of relevant data
                            LastIndex = index      'index pointer to last successful parsed data element in value array

                            ' Example with NumChannels 2, StartIndex 1 and tokens x,1,0,1,0,7:
                            ' channel 0 is set, the third token "1" falls in padding (cnt 3 > 2)
                            ' and is skipped, the "7" ends the loop and LastIndex is 4.
                            If AllChannels Or cnt <= ValueCount Then        'appropriate index for configured data
                                If AllChannels Then
                                    ' The count and list must grow before SetMember, since
                                    ' SetMember rejects channels at or beyond m_ItemChannels and
                                    ' indexes past the list; a 25th token adds a second entry.
                                    Me.m_ItemChannels = cnt
                                    Dim HasVals As Integer = m_Data.Count
                                    Dim NeedVals As Integer = GetDataNeeded(cnt)        'expected size of data values for all channels
                                    If HasVals < NeedVals Then
                                        For NewIndex = HasVals + 1 To NeedVals
                                            m_Data.Add(0)           'add extra empty data values up to current count
                                        Next
                                    End If
                                End If

                                If sVal = "1" Then      'data value is one for this channel ID
                                    If AllChannels Or cnt <= NumChannels Then
                                        If Not SetMember(ColID, True) Then bResp = False
                                    End If


                                End If

                            End If

                        Next        'for each member data value

                    End If
                End If
            End If
            Return bResp


        Catch ex As Exception
            ' An exception resets LastIndex to -1, the same signal as reading nothing.
            LastIndex = -1
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Stores a whole packed entry as given; negative values and indexes outside the list are
    ''' refused with False.
    ''' </summary>
    Public Function SetRawDataMap(Index As Integer, value As Integer) As Boolean
        Try
            Dim bRep As Boolean = False
            If value >= 0 Then
                If Me.ValidDataIndex(Index) Then
                    Me.m_Data.Item(Index) = value
                    bRep = True
                End If
            End If
            Return bRep
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Valid indexes run from 0 to NumDataMaps - 1; a null list gives NumDataMaps 0, so every index
    ''' is invalid.
    ''' </summary>
    Public Function ValidDataIndex(ByVal Index As Integer) As Boolean
        Try
            Dim bRep As Boolean = False
            If Index >= 0 And Index < Me.NumDataMaps Then bRep = True
            Return bRep
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

End Class
End Namespace
