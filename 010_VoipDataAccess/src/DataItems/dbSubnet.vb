' Describes one subnet to scan. It turns the Subnet and NetMask strings into numeric network,
' broadcast and usable-host bounds, then walks the host addresses that also fall inside its list
' of defined IP ranges. ComputeAddressValues fills the four computed values; changing Subnet or
' NetMask, or calling ClearAddressValues, sets them back to zero and resets the walk. A walk
' starts with BeginRangeEnum or BeginReverseEnum, which reset the cursor and compute the bounds if
' needed. GetNextRangeValue or GetPreviousRangeValue is then called repeatedly until it returns 0
' and DoneRangeEnum becomes True. GetNextScanAddress works on top of the forward walk, and the
' cursor is instance state, so one instance carries one walk at a time.
Imports Nortavio

Namespace DataItems

    Public Class dbSubnet
        Implements ICloneable

        ''' <summary>
        ''' Every string starts empty and every number at zero. DefinedRanges starts as Nothing, so
        ''' HasDefinedRanges is False and any walk ends at once until a list is assigned.
        ''' </summary>
        Public Sub New()
            ' Initialize to safe defaults
            Me.SubnetID = 0
            Me.Active = True
            Me.Description = ""
            Me.SeqNum = ""
            Me.Gateway = ""
            Me.DNS1 = ""
            Me.DNS2 = ""
            Me.CIDR = 0
            Me.LegacySubnet = ""
            Me.LegacySeqNum = ""
            Me.ScanPrimary = False
            Me.ScanSecondary = False
            Me.ScanRouter = False
            Me.UseRangePorts = False
            Me.DefinedRanges = Nothing
        End Sub

        Public Property SubnetID As Integer
        Public Property Active As Boolean
        Public Property Description As String
        Public Property SeqNum As String
        Public Property Gateway As String
        Public Property DNS1 As String
        Public Property DNS2 As String
        ''' <summary>
        ''' CIDR feeds only the display text in NetworkString; the address computations read NetMask
        ''' instead.
        ''' </summary>
        Public Property CIDR As Integer
        Public Property LegacySubnet As String
        Public Property LegacySeqNum As String
        Public Property ScanPrimary As Boolean
        Public Property ScanSecondary As Boolean
        Public Property ScanRouter As Boolean
        Public Property UseRangePorts As Boolean
        ''' <summary>
        ''' The enumerators visit these ranges by list index and never step back to an earlier
        ''' index, so the order of this list decides which hosts a walk reaches and in what order.
        ''' </summary>
        Public Property DefinedRanges As List(Of dbIPRange)

        ''' <summary>
        ''' True after a ComputeAddressValues call has failed. It is cleared by the next
        ''' ClearAddressValues, which any change to Subnet or NetMask triggers.
        ''' </summary>
        Public ReadOnly Property ComputeFailed As Boolean
            Get
                Return _ComputeFailed
            End Get
        End Property
        Private _ComputeFailed As Boolean = False

#Region "Computed data items"
        ''' <summary>
        ''' Numeric form of the network address. This value and the three below stay 0 until
        ''' ComputeAddressValues succeeds, and ValuesComputed requires all four to be nonzero.
        ''' </summary>
        Public ReadOnly Property NetworkValue As UInt32
            Get
                Return _NetworkValue
            End Get
        End Property
        Private _NetworkValue As UInt32 = 0
        Public ReadOnly Property BroadcastValue As UInt32
            Get
                Return _BroadcastValue
            End Get
        End Property
        Private _BroadcastValue As UInt32 = 0
        ''' <summary>
        ''' First usable host, equal to the network value plus 1; MaxRangeValue is the broadcast
        ''' value minus 1.
        ''' </summary>
        Public ReadOnly Property MinRangeValue As UInt32
            Get
                Return _MinRangeValue
            End Get
        End Property
        Private _MinRangeValue As UInt32 = 0
        Public ReadOnly Property MaxRangeValue As UInt32
            Get
                Return _MaxRangeValue
            End Get
        End Property
        Private _MaxRangeValue As UInt32 = 0
#End Region

#Region "Clone"
        ''' <summary>
        ''' Forwards to the typed Clone, so callers holding only the ICloneable interface get the
        ''' same copy with a rebuilt range list.
        ''' </summary>
        Private Function ICloneable_Clone() As Object Implements System.ICloneable.Clone
            Return Me.Clone
        End Function
        ''' <summary>
        ''' MemberwiseClone copies every field as it stands, including the computed values and the
        ''' enumeration cursor. Only DefinedRanges is rebuilt as a new list, so adding or removing
        ''' ranges on the copy leaves the source list unchanged. A null list stays null on the copy.
        ''' </summary>
        Public Function Clone() As dbSubnet
            Try
                ' Basic Clone from MemberwiseClone
                Dim Ret As dbSubnet = DirectCast(Me.MemberwiseClone(), dbSubnet)

                ' Clone object arrays
                If Me.DefinedRanges IsNot Nothing Then
                    ' Each entry is the result of calling that range's own Clone.
                    Ret.DefinedRanges = New List(Of dbIPRange)
                    For Each Range As dbIPRange In Me.DefinedRanges
                        Ret.DefinedRanges.Add(Range.Clone())
                    Next
                End If

                ' Return
                Return Ret
            Catch ex As Exception
                ' A failure is only traced, and the caller gets Nothing, so callers must check the
                ' result.
                Trace.WriteLine(ex.ToString)
                Return Nothing
            End Try
        End Function
#End Region

#Region "Network string functions"
        ''' <summary>
        ''' True when at least one of the three subnet-level scan flags is set; GetNextScanAddress
        ''' ends at once when this is False.
        ''' </summary>
        Public ReadOnly Property AnyPortScans As Boolean
            Get
                If Me.ScanPrimary Or Me.ScanRouter Or Me.ScanSecondary Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Becomes True when a walk has run out of values. It is reset by BeginRangeEnum,
        ''' BeginReverseEnum and ClearAddressValues, including the clear done by a change to Subnet
        ''' or NetMask.
        ''' </summary>
        Public ReadOnly Property DoneRangeEnum As Boolean
            Get
                Return m_DoneEnum
            End Get
        End Property
        Private m_DoneEnum As Boolean = False

        ''' <summary>
        ''' A null list and an empty list both count as having no ranges, and either one ends a walk
        ''' at once.
        ''' </summary>
        Public ReadOnly Property HasDefinedRanges As Boolean
            Get
                If Me.DefinedRanges IsNot Nothing AndAlso Me.DefinedRanges.Count > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property Subnet As String
            Get
                Return m_Subnet
            End Get
            Set(ByVal Value As String)
                ' Null and whitespace input are stored as an empty string, so the getter never
                ' returns Nothing.
                If String.IsNullOrWhiteSpace(Value) Then Value = String.Empty
                ' Only a real change clears the computed values and the walk state; assigning the
                ' same text keeps them.
                If StrComp(Value, m_Subnet) = 0 Then
                    ' No change, do nothing
                Else
                    m_Subnet = Value
                    ClearAddressValues()
                End If
            End Set
        End Property
        Private m_Subnet As String = ""
        Public Property NetMask As String
            Get
                Return m_NetMask
            End Get
            Set(ByVal Value As String)
                ' Same normalisation and change check as Subnet, because a new mask makes the
                ' stored bounds stale.
                If String.IsNullOrWhiteSpace(Value) Then Value = String.Empty
                If StrComp(Value, m_NetMask) = 0 Then
                    ' No change, do nothing
                Else
                    m_NetMask = Value
                    ClearAddressValues()
                End If
            End Set
        End Property
        Private m_NetMask As String = ""

        ''' <summary>
        ''' Turns LegacySubnet into a prefix for AddressForLegacy: every .xxx is removed and a
        ''' trailing dot is added if missing, so both 10.1.2.xxx and 10.1.2 give 10.1.2.
        ''' </summary>
        Public ReadOnly Property LegacyData As String
            Get
                If String.IsNullOrWhiteSpace(Me.LegacySubnet) Then
                    Return String.Empty
                Else
                    ' Convert from 000.000.000.xxx to 000.000.000.
                    Dim Ret As String = Replace(Me.LegacySubnet, ".xxx", String.Empty)
                    If Not Ret.EndsWith(".") Then
                        Ret &= "."
                    End If
                    Return Ret
                End If
            End Get
        End Property

        Public ReadOnly Property NameString As String
            Get
                ' The description wins when present; otherwise the network text is used, which may
                ' itself be empty.
                If String.IsNullOrWhiteSpace(Me._Description) Then
                    Return Me.NetworkString
                Else
                    Return Me._Description
                End If
            End Get
        End Property
        Public ReadOnly Property NetworkString As String
            Get
                If _CIDR > 0 Then
                    Return String.Format("{0}/{1}", Me.m_Subnet, Me._CIDR)
                Else
                    Return Me.m_Subnet
                End If
            End Get
        End Property

        Public Overrides Function ToString() As String
            Dim Net As String = Me.NetworkString
            If String.IsNullOrWhiteSpace(_Description) And String.IsNullOrWhiteSpace(Net) Then
                Return "Subnet"
            ElseIf String.IsNullOrWhiteSpace(_Description) Then
                Return Net
            ElseIf String.IsNullOrWhiteSpace(Net) Then
                Return _Description
            Else
                Return String.Format("{0} - ( {1} )", _Description, Net)
            End If
        End Function
#End Region

#Region " Address value computations "
        ''' <summary>
        ''' Counts the host addresses from MinRangeValue to MaxRangeValue inclusive, or returns 0
        ''' before the values are computed. The difference is taken in UInt32 and widened to Long
        ''' before adding 1, so Min 11 and Max 20 give 10 without risk of UInt32 overflow.
        ''' </summary>
        Public ReadOnly Property TotalNumAddresses As Long
            Get
                Dim Result As Long
                Try
                    ' Min is checked against Max again so the UInt32 subtraction is never tried
                    ' with Min above Max.
                    If Me.ValuesComputed AndAlso Me.MaxRangeValue >= Me.MinRangeValue Then
                        Result = CLng((Me.MaxRangeValue - Me.MinRangeValue)) + 1
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                End Try
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' Sums each range's own count as it stands, so addresses outside the subnet and addresses
        ''' in overlapping ranges are all included. A null or empty list gives 0.
        ''' </summary>
        Public ReadOnly Property TotalDefinedAddresses As Long
            Get
                Dim Result As Long
                Try
                    If Me.HasDefinedRanges Then
                        For Each DefinedRange As dbIPRange In Me.DefinedRanges
                            Dim ThisCount As Long = DefinedRange.TotalNumAddresses
                            Result += ThisCount
                        Next
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                End Try
                Return Result
            End Get
        End Property

        ''' <summary>
        ''' ComputeAddressValues either stores all four values or clears all four, so requiring
        ''' every one to be nonzero amounts to testing for a successful compute.
        ''' </summary>
        Public ReadOnly Property ValuesComputed As Boolean
            Get
                If Me.NetworkValue > 0 And Me.BroadcastValue > 0 And Me.MinRangeValue > 0 And Me.MaxRangeValue > 0 Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Tests against the usable host bounds, so the network and broadcast values themselves
        ''' return False. Before the values are computed MaxRangeValue is 0, so every address
        ''' returns False, and an address of 0 always does.
        ''' </summary>
        Public Function AddressOnSubnet(ByVal AddrValue As UInt32) As Boolean
            Dim Result As Boolean
            Try
                If AddrValue > 0 Then
                    If AddrValue >= Me.MinRangeValue And AddrValue <= Me.MaxRangeValue Then
                        Result = True
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Converts the text with the IPSupport helper; any conversion error is traced and the
        ''' result is False.
        ''' </summary>
        Public Function AddressOnSubnet(ByVal AddrString As String) As Boolean
            Dim Result As Boolean
            Try
                Dim AddrValue As UInt32 = Common.IPSupport.IPStringToUInt32(AddrString)
                Result = AddressOnSubnet(AddrValue)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Returns True at the first range whose InRange accepts the address. The subnet bounds are
        ''' not checked here, and an address of 0 or an empty range list gives False.
        ''' </summary>
        Public Function AddressInRanges(ByVal AddrValue As UInt32) As Boolean
            Dim Result As Boolean
            Try
                If (AddrValue > 0) And Me.HasDefinedRanges Then
                    For Each Rng As dbIPRange In Me.DefinedRanges
                        If Rng.InRange(AddrValue) Then
                            Result = True
                            Exit For
                        End If
                    Next
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return Result
        End Function

        Public Function AddressInRanges(ByVal AddrString As String) As Boolean
            Dim Result As Boolean
            Try
                ' The range check comes before conversion, so the string is not converted at all
                ' when there are no ranges.
                If Me.HasDefinedRanges Then
                    Dim UintVal As UInt32 = Common.IPSupport.IPStringToUInt32(AddrString)
                    Result = AddressInRanges(UintVal)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return Result
        End Function

        Public Function AddressForLegacy(ByVal AddrString As String) As Boolean
            Dim Result As Boolean
            Try
                ' Null or whitespace input returns False without reading LegacyData.
                If Not String.IsNullOrWhiteSpace(AddrString) Then
                    Dim Legacy As String = Me.LegacyData
                    ' Matches when the address starts with the legacy prefix, compared
                    ' case-sensitively; an empty prefix never matches.
                    If Not String.IsNullOrWhiteSpace(Legacy) AndAlso InStr(1, AddrString, Legacy, CompareMethod.Binary) = 1 Then
                        Result = True
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Starts a forward walk from the lowest host of the subnet.
        ''' </summary>
        Public Sub BeginRangeEnum()
            BeginRangeEnum(0)
        End Sub
        ''' <summary>
        ''' Resets the cursor and computes the bounds if they are not set. For a nonzero start it
        ''' then stores StartValue minus 1 as the last value, so the first GetNextRangeValue result
        ''' is at or above StartValue; StartValue 15 stores 14 and the search begins at 15. If the
        ''' compute fails, the start is ignored and the first call ends the walk.
        ''' </summary>
        Public Sub BeginRangeEnum(ByVal StartValue As UInt32)
            ResetRangeEnum()
            If Not Me.ValuesComputed Then
                ComputeAddressValues()
            End If
            If StartValue > 0 AndAlso Me.ValuesComputed Then
                Me.m_LastRangeValue = StartValue - 1
            End If
        End Sub
        Public Sub BeginReverseEnum()
            BeginReverseEnum(0)
        End Sub
        ''' <summary>
        ''' Mirror of BeginRangeEnum for GetPreviousRangeValue. The range index points at the last
        ''' range, and the last value becomes StartValue plus 1, or BroadcastValue when no start is
        ''' given, so the first search begins at StartValue or at MaxRangeValue. UInt32.MaxValue is
        ''' treated as no start, since adding 1 to it would overflow.
        ''' </summary>
        Public Sub BeginReverseEnum(ByVal StartValue As UInt32)
            ' Forces reverse enumeration
            ResetRangeEnum()
            If Not Me.ValuesComputed Then
                ComputeAddressValues()
            End If
            If Me.ValuesComputed Then
                If Me.HasDefinedRanges Then
                    ' With no ranges the index stays 0, and GetPreviousRangeValue then ends at
                    ' once because HasDefinedRanges is False.
                    Me.m_RangeIndex = Me.DefinedRanges.Count - 1
                End If
                If StartValue > 0 And StartValue < UInt32.MaxValue Then
                    Me.m_LastRangeValue = StartValue + 1
                Else
                    Me.m_LastRangeValue = Me.BroadcastValue
                End If
            End If
        End Sub

        ''' <summary>
        ''' Sets all four computed values to 0, clears ComputeFailed and resets the walk, so the
        ''' object reads as never computed.
        ''' </summary>
        Public Sub ClearAddressValues()
            _ComputeFailed = False
            _NetworkValue = 0
            _BroadcastValue = 0
            _MinRangeValue = 0
            _MaxRangeValue = 0
            ResetRangeEnum()
        End Sub
        ''' <summary>
        ''' Stores the network, broadcast and usable host bounds and returns True only when both
        ''' strings have a valid IP format and produce at least one host address. Any other outcome,
        ''' including an exception, clears everything in Finally and sets ComputeFailed, so the four
        ''' values are either all valid or all 0.
        ''' </summary>
        Public Function ComputeAddressValues() As Boolean
            Dim Result As Boolean
            Dim MinRangeTemp As UInt32
            Dim MaxRangeTemp As UInt32
            Try

                ' Compute network and broadcast addresses
                If (Common.IPSupport.ValidIPFormat(Me.Subnet) AndAlso Common.IPSupport.ValidIPFormat(Me.NetMask)) Then
                    Dim IPAddr As Net.IPAddress = Net.IPAddress.Parse(Me.Subnet)
                    Dim NetMask As Net.IPAddress = Net.IPAddress.Parse(Me.NetMask)
                    Dim NetAddr As Net.IPAddress = Common.IPSupport.GetNetworkAddress(IPAddr, NetMask)
                    Dim BcastAddr As Net.IPAddress = Common.IPSupport.GetBroadcastAddress(IPAddr, NetMask)


                    ' A missing network address or broadcast address counts as failure.
                    If NetAddr IsNot Nothing And BcastAddr IsNot Nothing Then

                        ' Convert to uints
                        Dim NetUint As UInt32 = Common.IPSupport.IPAddressToUInt32(NetAddr)
                        Dim BcastUint As UInt32 = Common.IPSupport.IPAddressToUInt32(BcastAddr)

                        ' Compute min and max address uints - make sure no overflow conditions
                        If (NetUint > 0 And BcastUint > 0) AndAlso (NetUint < BcastUint) Then

                            ' Check to make sure we don't increment too far
                            If NetUint < UInt32.MaxValue Then
                                ' The guards keep the UInt32 arithmetic inside its range, where an
                                ' overflow would throw.
                                MinRangeTemp = NetUint + 1
                            End If

                            ' Check to make sure we don't decrement too far
                            If BcastUint > 0 Then
                                MaxRangeTemp = BcastUint - 1
                            End If

                            ' Save valid values
                            If MinRangeTemp > 0 And MaxRangeTemp > 0 AndAlso MinRangeTemp <= MaxRangeTemp Then

                                ' All good - save the values
                                Me._NetworkValue = NetUint
                                Me._BroadcastValue = BcastUint
                                Me._MinRangeValue = MinRangeTemp
                                Me._MaxRangeValue = MaxRangeTemp

                                ' Set success result
                                Result = True
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            Finally
                ' ClearAddressValues resets ComputeFailed to False, so the flag must be set after
                ' that call.
                If Not Result Then
                    ClearAddressValues()
                    Me._ComputeFailed = True
                End If
            End Try
            Return Result
        End Function

        ''' <summary>
        ''' Returns the next host of the forward walk that still has a port to scan, or Nothing when
        ''' the walk ends. The subnet's three flags are copied first. When UseRangePorts is set and
        ''' the current range holds the address, a flag stays True only if the range also sets it,
        ''' so a range can switch scans off but never on. The walk must be started with
        ''' BeginRangeEnum, because GetNextRangeValue does not compute the bounds itself.
        ''' </summary>
        Public Function GetNextScanAddress() As dbScanAddress
            Dim AddrUint As UInt32
            Dim ScanAddr As dbScanAddress = Nothing
            Dim Result As dbScanAddress = Nothing
            Try
                ' With no subnet flag set no address could qualify, so the walk is marked done
                ' without being walked.
                If Not Me.AnyPortScans Then
                    ' No port scans to do
                    m_DoneEnum = True
                Else
                    ' Enumerate over satisfying range values until done
                    Do While Not m_DoneEnum And Result Is Nothing
                        ' Check for end of range conditions
                        AddrUint = Me.GetNextRangeValue

                        If AddrUint > 0 Then
                            ' One dbScanAddress is reused across skipped hosts; its flags are
                            ' rewritten on every pass, and it is returned only once it has a scan.
                            If ScanAddr Is Nothing Then
                                ' Get new scan address and fill in defaults from subnet
                                ScanAddr = New dbScanAddress
                            End If
                            ScanAddr.ScanPrimary = Me.ScanPrimary
                            ScanAddr.ScanRouter = Me.ScanRouter
                            ScanAddr.ScanSecondary = Me.ScanSecondary

                            ' Override with range values if indicated
                            If Me.UseRangePorts AndAlso Me.m_RangeEnum IsNot Nothing _
                                AndAlso Me.m_RangeEnum.InRange(AddrUint) Then
                                If ScanAddr.ScanPrimary Then
                                    ScanAddr.ScanPrimary = Me.m_RangeEnum.ScanPrimary
                                End If
                                If ScanAddr.ScanRouter Then
                                    ScanAddr.ScanRouter = Me.m_RangeEnum.ScanRouter
                                End If
                                If ScanAddr.ScanSecondary Then
                                    ScanAddr.ScanSecondary = Me.m_RangeEnum.ScanSecondary
                                End If
                            End If

                            ' Any port scans?
                            If ScanAddr.AnyPortScans Then
                                ' Good IPaddr
                                ScanAddr.IPAddr = Common.IPSupport.UInt32ToIPString(AddrUint)
                                Result = ScanAddr
                            End If
                        End If

                    Loop
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            ' Success
            Return Result
        End Function

#Region " Private members to support address iteration "
        ''' <summary>
        ''' Returns the next value above the last one returned that lies inside one of DefinedRanges
        ''' and inside the subnet host bounds, or 0 when none is left. It steps one address at a
        ''' time through the ranges in list order from m_RangeIndex. Below a range it jumps to
        ''' MinAddress, and past a range's MaxAddress it moves to the next range. With host bounds
        ''' 11..20 and ranges 5..12 then 15..30, successive calls return 11, 12, 15, 16 and so on up
        ''' to 20, then 0.
        ''' </summary>
        Public Function GetNextRangeValue() As UInt32
            Dim AddrValue As UInt32
            Try
                ' Already done?
                If Not m_DoneEnum Then
                    ' Null subnet or no defined ranges -> nothing to do
                    If Not Me.ValuesComputed Or Not Me.HasDefinedRanges Then
                        m_DoneEnum = True
                    ElseIf m_LastRangeValue = UInt32.MaxValue Then
                        ' Cannot wrap
                        m_DoneEnum = True
                    Else

                        ' Considering next possible address
                        Dim SearchValue As UInt32 = m_LastRangeValue + 1
                        Dim TryValue As UInt32 = SearchValue

                        ' Enumerate over non-subnet addresses within specified ranges
                        Do While Not m_DoneEnum And AddrValue = 0
                            ' Current range not valid anymore?
                            If Me.m_RangeEnum Is Nothing Then
                                ' Locate next range containing potential valid addresses
                                TryValue = 0
                                Dim GotRange As Boolean = False
                                If m_RangeIndex < 0 Then
                                    m_RangeIndex = 0
                                End If
                                Do While m_RangeIndex < Me.DefinedRanges.Count AndAlso Not GotRange
                                    Dim ThisRange As dbIPRange = Me.DefinedRanges.Item(m_RangeIndex)
                                    ' Keep this range if it is valid and can produce addresses larger than the current search prospect
                                    If ThisRange IsNot Nothing AndAlso ThisRange.IsValidRange AndAlso (ThisRange.MinAddress >= SearchValue Or ThisRange.MaxAddress >= SearchValue) Then
                                        GotRange = True
                                        Me.m_RangeEnum = ThisRange
                                    End If
                                    If Not GotRange Then
                                        m_RangeIndex += 1
                                    End If
                                Loop
                            End If

                            ' Are we done?
                            If Me.m_RangeEnum Is Nothing Then
                                ' No range
                                m_DoneEnum = True
                            Else

                                ' Either we found it or we need to move past the current range
                                If TryValue > Me.m_RangeEnum.MaxAddress Then
                                    ' Did not find it - move on to the next range
                                    TryValue = 0
                                    Me.m_RangeEnum = Nothing
                                    m_RangeIndex += 1
                                ElseIf TryValue < Me.m_RangeEnum.MinAddress Then
                                    TryValue = Me.m_RangeEnum.MinAddress
                                    ' Strategy - ensure that search value is not in range
                                    If TryValue < SearchValue AndAlso Me.m_RangeEnum.InRange(SearchValue) Then
                                        ' Adjust first value past the search value to prevent
                                        ' returning a previously returned value
                                        TryValue = SearchValue
                                    End If
                                End If

                                ' Check one more time in case we adjusted the check value up in the previous IF block
                                If TryValue > 0 Then
                                    ' A value inside the range but outside the subnet host bounds
                                    ' is passed over, and the loop keeps stepping until it reaches
                                    ' the bounds or a range end.
                                    If TryValue >= SearchValue AndAlso Me.AddressOnSubnet(TryValue) Then
                                        ' Success
                                        Me.m_LastRangeValue = TryValue
                                        AddrValue = TryValue
                                    End If

                                    ' Not done yet but are we finished now?
                                    If TryValue = UInt32.MaxValue Or TryValue >= Me.MaxRangeValue Then
                                        ' Cannot wrap
                                        m_DoneEnum = True
                                    ElseIf (TryValue >= Me.m_RangeEnum.MaxAddress) And (m_RangeIndex >= Me.DefinedRanges.Count - 1) Then
                                        ' Out of ranges - also done
                                        m_DoneEnum = True
                                    Else
                                        ' Move on to next address
                                        TryValue += 1
                                    End If
                                End If
                            End If
                        Loop

                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            ' Done
            Return AddrValue
        End Function
        ''' <summary>
        ''' Mirror of GetNextRangeValue for a downward walk. It returns the next value below the
        ''' last one returned that is inside a defined range and the subnet host bounds, or 0.
        ''' Ranges are visited from m_RangeIndex toward index 0. With host bounds 11..20, ranges
        ''' 5..12 then 15..30 and BeginReverseEnum with no start, calls return 20 down to 15, then
        ''' 12, 11 and 0.
        ''' </summary>
        Public Function GetPreviousRangeValue() As UInt32
            Dim AddrValue As UInt32
            Try
                ' Already done?
                If Not m_DoneEnum Then
                    ' Null subnet or no defined ranges -> nothing to do
                    If Not Me.ValuesComputed Or Not Me.HasDefinedRanges Then
                        m_DoneEnum = True
                    ElseIf m_LastRangeValue <= 1 Then
                        ' Cannot wrap
                        m_DoneEnum = True
                    Else

                        ' Considering next possible address
                        Dim SearchValue As UInt32 = m_LastRangeValue - 1
                        Dim TryValue As UInt32 = SearchValue

                        ' Enumerate over non-subnet addresses within specified ranges
                        Do While Not m_DoneEnum And AddrValue = 0
                            ' Current range not valid anymore?
                            If Me.m_RangeEnum Is Nothing Then
                                ' Locate next range containing potential valid addresses
                                TryValue = 0
                                Dim GotRange As Boolean = False
                                ' An index past the end is pulled back to the last range.
                                If m_RangeIndex >= Me.DefinedRanges.Count Then
                                    m_RangeIndex = Me.DefinedRanges.Count - 1
                                End If
                                Do While m_RangeIndex >= 0 AndAlso Not GotRange
                                    Dim ThisRange As dbIPRange = Me.DefinedRanges.Item(m_RangeIndex)
                                    ' Keep this range if it is valid and can produce addresses smaller than the current search prospect
                                    If ThisRange IsNot Nothing AndAlso ThisRange.IsValidRange AndAlso (ThisRange.MinAddress <= SearchValue Or ThisRange.MaxAddress <= SearchValue) Then
                                        GotRange = True
                                        Me.m_RangeEnum = ThisRange
                                    End If
                                    If Not GotRange Then
                                        m_RangeIndex -= 1
                                    End If
                                Loop
                            End If

                            ' Are we done?
                            If Me.m_RangeEnum Is Nothing Then
                                ' No range
                                m_DoneEnum = True
                            Else

                                ' Either we found it or we need to move past the current range
                                If TryValue > 0 And TryValue < Me.m_RangeEnum.MinAddress Then
                                    ' Did not find it - move on to the next range
                                    TryValue = 0
                                    Me.m_RangeEnum = Nothing
                                    m_RangeIndex -= 1
                                ElseIf TryValue = 0 Or TryValue > Me.m_RangeEnum.MaxAddress Then
                                    TryValue = Me.m_RangeEnum.MaxAddress
                                    ' Strategy - ensure that search value is not in range
                                    If TryValue > SearchValue AndAlso Me.m_RangeEnum.InRange(SearchValue) Then
                                        ' Adjust first value past the search value to prevent
                                        ' returning a previously returned value
                                        TryValue = SearchValue
                                    End If
                                End If

                                ' Check one more time in case we adjusted the check value up in the previous IF block
                                If TryValue > 0 Then
                                    If TryValue <= SearchValue AndAlso Me.AddressOnSubnet(TryValue) Then
                                        ' Success
                                        Me.m_LastRangeValue = TryValue
                                        AddrValue = TryValue
                                    End If

                                    ' Not done yet but are we finished now?
                                    If TryValue <= 1 Or TryValue <= Me.MinRangeValue Then
                                        ' Cannot wrap
                                        m_DoneEnum = True
                                    ElseIf (TryValue <= Me.m_RangeEnum.MinAddress) And (m_RangeIndex <= 0) Then
                                        ' Out of ranges - also done
                                        m_DoneEnum = True
                                    Else
                                        ' Move on to next address
                                        TryValue -= 1
                                    End If
                                End If
                            End If
                        Loop
                    End If
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            ' Done
            Return AddrValue
        End Function

        ''' <summary>
        ''' Index into DefinedRanges of the range being walked, or of the next one to try.
        ''' </summary>
        Private m_RangeIndex As Integer = 0
        ''' <summary>
        ''' Last value returned, or the seed set by a Begin call; the next search starts one step
        ''' away from it.
        ''' </summary>
        Private m_LastRangeValue As UInt32 = 0
        ''' <summary>
        ''' Range currently being walked; Nothing makes the next step choose a range starting at
        ''' m_RangeIndex.
        ''' </summary>
        Private m_RangeEnum As dbIPRange = Nothing

        ''' <summary>
        ''' Resets only the cursor and the done flag; the computed bounds are left alone.
        ''' </summary>
        Private Sub ResetRangeEnum()
            m_DoneEnum = False
            m_RangeIndex = 0
            m_LastRangeValue = 0
            m_RangeEnum = Nothing
        End Sub
#End Region
#End Region


    End Class

End Namespace
