Namespace DataItems
Public Class dbRelay
    ' Represents a single record group in the RelayData table
    Public Property MacNum As String = ""
    Public Property RelayNum As Integer = 0
    Public Property Channel As Integer = 0
    Public Property RelayType As Integer = 0
    Public Property RelayFunction As Integer = 0
    Public Property ClockType As Integer = 0
    Public Property FailThreshold As Integer = 0
    Public Property Description As String = ""
    Public Property NotifyDelay As Integer = 0
    Public Property RelayTone As String = ""
    Public Property DoorTime As Integer = 0
    Public Property PulseHour As Integer = 0
    Public Property PulseMins As Integer = 0
    Public Property PulseSecs As Integer = 0
    Public Property PulseDuration As Integer = 0
    Public Property ScheduleEnable As Boolean = False
    Public Property LowerPriority As Integer = 0
    Public Property UpperPriority As Integer = 0
End Class

Public Class dbRelay848
    ' Represents a relay entry in the RelayData848 table (GroupedRelayData848)
    Public Property MacNum As String = ""
    Public Property RelayNum As Integer = 0
    Public Property Description As String = ""
    Public Property DefState As String = ""
    Public Property FollowCode As String = ""
    Public Property FollowRelay As Integer = 0
    Public Property FollowFormat As VoipDeviceInfo.DeviceEnums.CodeMapFormats = VoipDeviceInfo.DeviceEnums.CodeMapFormats.Unknown
    Public Property MonitorInterval As Integer = 0
    Public Property BlinkRate As Integer = 0
    Public Property BlinkOn As String = ""
    Public Property SIPActiveTime As Integer = 0
    Public Property VPHActiveTime As Integer = 0
    Public Property BaseActiveTime As Integer = 0
    Public Property CtlMode As Integer = 0
    Public Property DeactivateMode As Integer = 0
End Class

Public Class dbRelaySchedule
    Implements System.IComparable
    ' Represents a record in the RelaySchedule table
    Public Property MacNum As String = ""
    Public Property EventID As Integer = 0
    Public Property StartTime As String = ""
    Public Property Duration As Integer = 0
    Public Property RelayNum As Integer = 0
    Public Property Comment As String = ""

    Public Sub New()
        ' Nothing to do here at this time
    End Sub

    Public Sub New(ByVal InitAsInvalid As Boolean)
        ' If the class is constructed with this parameter, initialize so that the IsValidEvent function will return False

        If InitAsInvalid = True Then
            StartTime = String.Empty
            Me.Duration = -1    ' Negative duration means invalid
            Me.RelayNum = -1    ' invalid
            Me.Comment = String.Empty
        End If
    End Sub

    ' Compare function orders by event ID, then scheduled start time, then relay num, then ascending duration. Duration 0 is sorted first
    Public Function CompareTo(ByVal obj As Object) As Integer Implements System.IComparable.CompareTo
        ' A Nothing argument sorts before this item. Any object that is not a dbRelaySchedule also
        ' returns 1.
        If (obj Is Nothing) Then
            Return 1
        End If
        Dim otherItem As dbRelaySchedule = TryCast(obj, dbRelaySchedule)
        Dim res As Integer

        If (otherItem IsNot Nothing) Then
            ' Sort first by event ID
            res = Me.EventID.CompareTo(otherItem.EventID)
            If (res <> 0) Then
                Return res
            End If

            ' Then sort scheduled events in chronological order
            res = String.Compare(Me.StartTime, otherItem.StartTime)
            ' Start times compare as plain strings, so the order is chronological only when all
            ' times share one fixed-width format: "9:30" sorts after "10:00".
            If (res <> 0) Then
                Return res
            End If

            ' If the start times are identical, then order by ascending relay number
            res = Me.RelayNum.CompareTo(otherItem.RelayNum)
            ' Remaining ties fall to duration. An item built with InitAsInvalid has duration -1
            ' and sorts ahead of duration 0.
            If (res <> 0) Then
                Return res
            End If

            ' Then by ascending duration
            Return Me.Duration.CompareTo(otherItem.Duration)
        End If

        Return 1
    End Function

    ' Basic validation checks on an event
    Public ReadOnly Property IsValidEvent As Boolean
        Get
            ' Duration 0 fails this check, but relay number 0 passes. A default-constructed item
            ' also fails because StartTime is empty.
            If (Not String.IsNullOrWhiteSpace(StartTime) And Me.Duration > 0 And Me.RelayNum >= 0) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ' Determine if two schedule items have the same relay settings.
    Public Function SettingsMatch(OtherItem As dbRelaySchedule, MainValuesOnly As Boolean) As Boolean

        Try
            ' True means a difference was found, and the method returns its negation.
            Dim AttemptMatched As Boolean = False

            ' A Nothing argument counts as a mismatch.
            If (OtherItem Is Nothing) Then
                AttemptMatched = True
            Else
                ' MacNum and EventID are not compared, so items with different devices or event
                ' IDs can still match.
                If (StrComp(Me.StartTime, OtherItem.StartTime) <> 0) Then
                    AttemptMatched = True
                ElseIf (Me.Duration <> OtherItem.Duration) Then
                    AttemptMatched = True
                ElseIf (Me.RelayNum <> OtherItem.RelayNum) Then
                    AttemptMatched = True
                End If

                ' If the main values match and all values are requested, compare the comment as well
                If (AttemptMatched = False) And (MainValuesOnly = False) Then
                    If (StrComp(Me.Comment, OtherItem.Comment) <> 0) Then
                        AttemptMatched = True
                    End If
                End If
            End If

            Return Not AttemptMatched
        Catch ex As Exception
            ' Any exception is logged and reported as no match.
            Trace.WriteLine(ex.ToString())
            Return False
        End Try

    End Function

End Class

Public Class dbRelaySupervise
    Public Property MacNum As String = ""
    Public Property RelayNum As Integer = 0
    Public Property IPAddr As String = ""
End Class

Public Class dbRouterInput
    Public Property MacNum As String = ""
    Public Property InputID As Integer = 0
    Public Property MCast As Boolean = False
    Public Property Addr As String = ""
    Public Property Port As Integer = 0
    Public Property WhiteList As Integer = 0
    Public Property OutputList As Integer = 0
    Public Property MCastTTL As Integer = 0
End Class

Public Class dbRouterOutput
    Public Property MacNum As String = ""
    Public Property OutputList As Integer = 0
    Public Property OutputID As Integer = 0
    Public Property Addr As String = ""
    Public Property Port As Integer = 0
End Class

Public Class dbScanAddress
    Public Property IPAddr As String = ""
    Public Property ScanPrimary As Boolean = False
    Public Property ScanSecondary As Boolean = False
    Public Property ScanRouter As Boolean = False

    ' Return true if any port scans are enabled for this item
    Public ReadOnly Property AnyPortScans As Boolean
        Get
            If (Me.ScanPrimary = True Or Me.ScanRouter = True Or Me.ScanSecondary = True) Then Return True
            Return False
        End Get
    End Property

End Class

Public Class dbScopeItem
    ' Defines a scope item from the scope table
    Public Property MacNum As String = ""
    Public Property ScopeID As Integer = 0
    Public Property ScopeType As Integer = 0
    Public Property Description As String = ""
    Public Property Address1 As String = ""
    Public Property Port1 As Integer = 0
    Public Property Address2 As String = ""
    Public Property Port2 As Integer = 0

    Public Overrides Function ToString() As String
        Try
            ' used by the bindingsource list box

            Dim result As String = ""
            ' For example, ScopeID 5 and Description "Lobby" display as "5 - Lobby".
            result = CStr(Me.ScopeID) & " - " & Me.Description
            Return result
        Catch ex As Exception
        End Try
        ' If building the text throws, the list shows an empty entry.
        Return ""
    End Function
End Class

Public Class dbSearchItem
    Public Property MacNum As String = ""
    Public Property IPAddr As String = ""
    Public Property BoxName As String = ""
    Public Property DevType As Integer = 0
    Public Property ScanState As Integer = 0
    Public Property OneWayFlag As Boolean = False
    Public Property MatchValue As String = ""       ' String that matches input
    ''' <summary>
    ''' Stays -1 until an index is assigned.
    ''' </summary>
    Public Property IndexValue As Integer = -1      ' Index of array item
    Public Property IndexCount As Integer = 0       ' Number of array items
End Class

End Namespace
