' Plain data holders for device and database records: certificate-request details, database info,
' log and version rows, control groups and their members, countdown settings, day/night switch
' times, and supervisor items and settings. Each class keeps private backing fields behind public
' properties, and its constructor assigns every property, so strings start as empty text rather
' than Nothing and numbers, flags and the format enum take fixed defaults. The classes share no
' state and need no call order. A few add logic on top of storage: value equality for CSR info,
' display text for a control group, a combined destination code for group members, and time checks
' for day/night rows.
Namespace DataItems

#Region " Public Structure"

	''' <summary>
	''' Used for Handling CSR info from a Device
	''' </summary>
	''' <remarks></remarks>
	Public Class dbCSRInfo
		Private _CSRID As Integer
		Private _Description As String
		Private _CommonName As String
        Private _OrgName As String
        Private _OrgUnit As String
		Private _City As String
		Private _State As String
		Private _Country As String
		Private _SubAltNames As String

		''' <summary>
		''' Because every field is assigned here through its property, Equals below only meets a
		''' Nothing string when a caller has set one.
		''' </summary>
		Public Sub New()
			CSRID = 0
			Description = ""
			CommonName = ""
			OrgName = ""
			OrgUnit = ""
			City = ""
			State = ""
			Country = ""
			SubAltNames = ""
		End Sub

#Region " Properties"
		Public Property CSRID() As Integer
			Get
				Return _CSRID
			End Get
			Set(ByVal value As Integer)
				_CSRID = value
			End Set
		End Property
		Public Property Description() As String
			Get
				Return _Description
			End Get
			Set(ByVal value As String)
				_Description = value
			End Set
		End Property
		Public Property CommonName() As String
			Get
				Return _CommonName
			End Get
			Set(ByVal value As String)
				_CommonName = value
			End Set
        End Property
        Public Property OrgName() As String
            Get
                Return _OrgName
            End Get
            Set(ByVal value As String)
                _OrgName = value
            End Set
        End Property
        Public Property OrgUnit() As String
            Get
                Return _OrgUnit
            End Get
            Set(ByVal value As String)
                _OrgUnit = value
            End Set
        End Property
		Public Property City() As String
			Get
				Return _City
			End Get
			Set(ByVal value As String)
				_City = value
			End Set
		End Property
		Public Property State() As String
			Get
				Return _State
			End Get
			Set(ByVal value As String)
				_State = value
			End Set
		End Property
		Public Property Country() As String
			Get
				Return _Country
			End Get
			Set(ByVal value As String)
				_Country = value
			End Set
		End Property
		Public Property SubAltNames() As String
			Get
				Return _SubAltNames
			End Get
			Set(ByVal value As String)
				_SubAltNames = value
			End Set
		End Property
#End Region
#Region " Public Methods"
        ''' <summary>
        ''' Value equality over CSRID and all eight text fields, tested in declaration order and
        ''' stopping at the first difference. Any object that is not a dbCSRInfo, including Nothing,
        ''' gives False. An exception also gives False, because RetVal starts False and the empty
        ''' Catch leaves it unchanged. Example: two items that differ only in City, "A" against "a",
        ''' are unequal under the default binary comparison.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim RetVal As Boolean = False
            Try
                RetVal = False
                Dim TestItem As dbCSRInfo = TryCast(obj, dbCSRInfo)
                If TestItem IsNot Nothing Then
                    If Not Me.CSRID = TestItem.CSRID Then
                        RetVal = False
                    ElseIf StrComp(Me.Description, TestItem.Description) <> 0 Then
                        RetVal = False
                    ElseIf StrComp(Me.CommonName, TestItem.CommonName) <> 0 Then
                        RetVal = False
                    ElseIf StrComp(Me.OrgName, TestItem.OrgName) <> 0 Then
                        RetVal = False
                    ElseIf StrComp(Me.OrgUnit, TestItem.OrgUnit) <> 0 Then
                        RetVal = False
                    ElseIf StrComp(Me.City, TestItem.City) <> 0 Then
                        RetVal = False
                    ElseIf StrComp(Me.State, TestItem.State) <> 0 Then
                        RetVal = False
                    ElseIf StrComp(Me.Country, TestItem.Country) <> 0 Then
                        RetVal = False
                    ElseIf StrComp(Me.SubAltNames, TestItem.SubAltNames) <> 0 Then
                        RetVal = False
                    Else
                        ' True is reached only after the ID and all eight strings have compared
                        ' equal.
                        RetVal = True
                    End If
                End If
            Catch ex As Exception

            End Try
            Return RetVal
        End Function
#End Region
    End Class

	Public Class dbDatabaseInfo
		''' <summary>
		''' These constants are read through the class name. The constructor applies neither of
		''' them, so a new instance has InfoID 0, not MAIN_ID.
		''' </summary>
		Public Const MAIN_ID As Integer = 1
		Public Const FIRST_VERSION As Integer = 88
		Private _InfoID As Integer
		Private _ToolActive As Boolean
		Private _CompactCount As Integer

		Public Sub New()
			' Defaults are InfoID 0, ToolActive False and CompactCount 0. Callers that load a row
			' overwrite them.
			InfoID = 0
			ToolActive = False
			CompactCount = 0
		End Sub

		Public Property InfoID() As Integer
			Get
				Return _InfoID
			End Get
			Set(ByVal value As Integer)
				_InfoID = value
			End Set
		End Property
		Public Property ToolActive() As Boolean
			Get
				Return _ToolActive
			End Get
			Set(ByVal value As Boolean)
				_ToolActive = value
			End Set
		End Property
		Public Property CompactCount() As Integer
			Get
				Return _CompactCount
			End Get
			Set(ByVal value As Integer)
				_CompactCount = value
			End Set
		End Property
	End Class

	Public Class dbDatabaseLog
		Private _MsgType As Integer
		Private _Message As String

		''' <summary>
		''' MsgType is a plain Integer with no mapping here; a new entry is type 0 with empty text.
		''' </summary>
		Public Sub New()
			MsgType = 0
			Message = ""
		End Sub

		Public Property MsgType() As Integer
			Get
				Return _MsgType
			End Get
			Set(ByVal value As Integer)
				_MsgType = value
			End Set
		End Property
		Public Property Message() As String
			Get
				Return _Message
			End Get
			Set(ByVal value As String)
				_Message = value
			End Set
		End Property
	End Class

	Public Class dbDatabaseVersion
		Private _DBVersion As Integer
		Private _DBTag As String
		Private _ToolVers As String

		''' <summary>
		''' DBVersion starts at 0, below FIRST_VERSION, and this class never compares the two.
		''' </summary>
		Public Sub New()
			DBVersion = 0
			DBTag = ""
			ToolVers = ""
		End Sub

		Public Property DBVersion() As Integer
			Get
				Return _DBVersion
			End Get
			Set(ByVal value As Integer)
				_DBVersion = value
			End Set
		End Property
		Public Property DBTag() As String
			Get
				Return _DBTag
			End Get
			Set(ByVal value As String)
				_DBTag = value
			End Set
		End Property
        Public Property ToolVers() As String
            Get
                Return _ToolVers
            End Get
            Set(ByVal value As String)
                _ToolVers = value
            End Set
        End Property
    End Class

#End Region

#Region " Public Class"

    ''' <summary>
    ''' Summary of one control group keyed by DialCode. NumMembers and NumConflicts are counts that
    ''' callers fill in; this class never computes them.
    ''' </summary>
    Public Class dbControlGroup
        Sub New()
            DialCode = ""
            GroupName = ""
            NumMembers = 0
            NumConflicts = 0
        End Sub

        Private _DialCode As String
        Public Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal value As String)
                _DialCode = value
            End Set
        End Property

        Private _GroupName As String
        ''' <summary>
        ''' GroupName is the Control Table GroupName (Used by UI)
        ''' </summary>
        Public Property GroupName() As String
            Get
                Return _GroupName
            End Get
            Set(ByVal value As String)
                _GroupName = value
            End Set
        End Property

        Private _NumMembers As Integer
        ''' <summary>
        ''' Number of Output Group Members
        ''' </summary>
        Public Property NumMembers() As Integer
            Get
                Return _NumMembers
            End Get
            Set(ByVal value As Integer)
                _NumMembers = value
            End Set
        End Property

		Private _NumConflicts As Integer
		''' <summary>
		''' NumConflicts
		''' </summary>
		Public Property NumConflicts() As Integer
			Get
				Return _NumConflicts
			End Get
			Set(ByVal value As Integer)
				_NumConflicts = value
			End Set
		End Property

		''' <summary>
		''' Builds display text from the dial code, adding the group name in brackets only when it
		''' is not empty. Example: DialCode "12" and GroupName "Lobby" give "Group 12 : ( Lobby )".
		''' With an empty name the result is just "Group 12".
		''' </summary>
		Public Overrides Function ToString() As String
			Dim RetVal As String = ""
			Try
				RetVal = "Group " & _DialCode
				' If a caller has set GroupName to Nothing, .Length throws. The Catch then returns
				' the text already built, "Group " plus the dial code.
				If _GroupName.Length > 0 Then
					RetVal &= " : ( " & _GroupName & " )"
				End If
			Catch ex As Exception
			End Try
			Return RetVal
		End Function
    End Class

    ''' <summary>
    ''' Links a device MacNum to a group by DialCode and GroupName. Nothing here checks that the
    ''' group exists or that the two keys agree.
    ''' </summary>
    Public Class dbControlGroupEntry
        Sub New()
            MacNum = ""
            DialCode = ""
            GroupName = ""
        End Sub

        Private _MacNum As String
        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property

        Private _DialCode As String
        Public Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal value As String)
                _DialCode = value
            End Set
        End Property

        Private _GroupName As String
        Public Property GroupName() As String
            Get
                Return _GroupName
            End Get
            Set(ByVal value As String)
                _GroupName = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' One routing row of a control group: an input DialCode mapped to a destination code, relay
    ''' index and code format.
    ''' </summary>
    Public Class dbControlGroupMems

		Sub New()
			DialCode = ""
			DestCode = ""
			DestRelay = 0
			' The format defaults to SimpleEightDigit, not to whatever value the enum has at 0.
			DestFormat = VoipDeviceInfo.DeviceEnums.CodeMapFormats.SimpleEightDigit
		End Sub

        Private _DialCode As String
        ''' <summary>
        ''' The Input DialCode
        ''' </summary>
        Public Property DialCode() As String
            Get
                Return _DialCode
            End Get
            Set(ByVal value As String)
                _DialCode = value
            End Set
        End Property

        Private _DestCode As String
        ''' <summary>
        ''' The Ouput Dest Relay code
        ''' </summary>
        Public Property DestCode() As String
            Get
                Return _DestCode
            End Get
            Set(ByVal value As String)
                _DestCode = value
            End Set
        End Property

        Private _DestRelay As Integer
        ''' <summary>
        ''' The Ouput Dest Relay Index
        ''' </summary>
        Public Property DestRelay() As Integer
            Get
                Return _DestRelay
            End Get
            Set(ByVal value As Integer)
                _DestRelay = value
            End Set
        End Property

        Private _DestFormat As VoipDeviceInfo.DeviceEnums.CodeMapFormats
        ''' <summary>
        ''' The Ouput Dest Format
        ''' </summary>
        Public Property DestFormat() As VoipDeviceInfo.DeviceEnums.CodeMapFormats
            Get
                Return _DestFormat
            End Get
            Set(ByVal value As VoipDeviceInfo.DeviceEnums.CodeMapFormats)
                _DestFormat = value
            End Set
        End Property

        ''' <summary>
        ''' Joins the destination code and relay index with a hyphen. Example: DestCode "1234" and
        ''' DestRelay 2 give "1234-2".
        ''' </summary>
        Public ReadOnly Property CodeString() As String
            Get
                ' An empty, whitespace or Nothing DestCode yields empty text, so an unset row
                ' never shows a bare "-0".
                If String.IsNullOrWhiteSpace(_DestCode) Then Return String.Empty
                Return _DestCode & "-" & _DestRelay
            End Get
        End Property

    End Class

	''' <summary>
	''' Countdown and count-up settings for one device, keyed by MacNum. Properties store values
	''' exactly as given; no range is enforced, and nothing ties DownMinimum to DownMaximum or
	''' DownWarn to DownSeconds.
	''' </summary>
	Public Class dbCountdown

		''' <summary>
		''' Every numeric setting starts at 0 and every flag at False. A new object is therefore all
		''' zeros until the caller loads real values.
		''' </summary>
		Sub New()
			MacNum = ""
			DownSeconds = 0
			DownIncrement = 0
			DownMinimum = 0
			DownMaximum = 0
			DownGoNegative = False
			DownMaxNegative = 0
			DownWarn = 0
			DownVerbosity = 0
			DownBuzzZero = False
			DownPriority = 0
			CountUpMax = 0
			CountUpRoll = False
		End Sub

		''' <summary>
		'''  Corresponds to the Mac Address of the Device
		'''  NOTE: 12 characters No Separators
		''' </summary>
		Private _MacNum As String
		Public Property MacNum() As String
			Get
				Return _MacNum
			End Get
			Set(ByVal value As String)
				_MacNum = value
			End Set
		End Property

		Private _DownSeconds As Integer
		Public Property DownSeconds() As Integer
			Get
				Return _DownSeconds
			End Get
			Set(ByVal value As Integer)
				_DownSeconds = value
			End Set
		End Property

		Private _DownIncrement As Integer
		Public Property DownIncrement() As Integer
			Get
				Return _DownIncrement
			End Get
			Set(ByVal value As Integer)
				_DownIncrement = value
			End Set
		End Property

		Private _DownMinimum As Integer
		Public Property DownMinimum() As Integer
			Get
				Return _DownMinimum
			End Get
			Set(ByVal value As Integer)
				_DownMinimum = value
			End Set
		End Property

		Private _DownMaximum As Integer
		Public Property DownMaximum() As Integer
			Get
				Return _DownMaximum
			End Get
			Set(ByVal value As Integer)
				_DownMaximum = value
			End Set
		End Property

		Private _DownGoNegative As Boolean
		Public Property DownGoNegative() As Boolean
			Get
				Return _DownGoNegative
			End Get
			Set(ByVal value As Boolean)
				_DownGoNegative = value
			End Set
		End Property

		Private _DownMaxNegative As Integer
		Public Property DownMaxNegative() As Integer
			Get
				Return _DownMaxNegative
			End Get
			Set(ByVal value As Integer)
				_DownMaxNegative = value
			End Set
		End Property

		Private _DownWarn As Integer
		Public Property DownWarn() As Integer
			Get
				Return _DownWarn
			End Get
			Set(ByVal value As Integer)
				_DownWarn = value
			End Set
		End Property

		Private _DownVerbosity As Integer
		Public Property DownVerbosity() As Integer
			Get
				Return _DownVerbosity
			End Get
			Set(ByVal value As Integer)
				_DownVerbosity = value
			End Set
		End Property

		Private _DownBuzzZero As Boolean
		Public Property DownBuzzZero() As Boolean
			Get
				Return _DownBuzzZero
			End Get
			Set(ByVal value As Boolean)
				_DownBuzzZero = value
			End Set
		End Property

		Private _DownPriority As Integer
		Public Property DownPriority() As Integer
			Get
				Return _DownPriority
			End Get
			Set(ByVal value As Integer)
				_DownPriority = value
			End Set
		End Property

		Private _CountUpMax As Integer
		Public Property CountUpMax() As Integer
			Get
				Return _CountUpMax
			End Get
			Set(ByVal value As Integer)
				_CountUpMax = value
			End Set
		End Property

		Private _CountUpRoll As Boolean
		Public Property CountUpRoll() As Boolean
			Get
				Return _CountUpRoll
			End Get
			Set(ByVal value As Boolean)
				_CountUpRoll = value
			End Set
		End Property

	End Class

	''' <summary>
	''' Day and night switch times for one weekday of one device, with hour and minute held as
	''' separate integers. The read-only properties below derive checks from those four values
	''' without changing them.
	''' </summary>
	Public Class dbDayNightTime

		''' <summary>
		''' A new row is DayIndex 0 with both times at 00:00. For that row TimesMatch is True and
		''' ValidTimes is also True.
		''' </summary>
		Sub New()
			MacNum = ""
			DayIndex = 0
			DayHour = 0
			DayMins = 0
			NightHour = 0
			NightMins = 0
		End Sub

        ''' <summary>
        '''  Corresponds to the Mac Address of the Device
        '''  NOTE: 12 characters No Separators
        ''' </summary>
        Private _MacNum As String
        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property

		Private _DayIndex As Integer
		Public Property DayIndex() As Integer
			Get
				Return _DayIndex
			End Get
			Set(ByVal value As Integer)
				_DayIndex = value
			End Set
		End Property

		Private _DayHour As Integer
		Public Property DayHour() As Integer
			Get
				Return _DayHour
			End Get
			Set(ByVal value As Integer)
				_DayHour = value
			End Set
		End Property

		Private _DayMins As Integer
		Public Property DayMins() As Integer
			Get
				Return _DayMins
			End Get
			Set(ByVal value As Integer)
				_DayMins = value
			End Set
		End Property

		Private _NightHour As Integer
		Public Property NightHour() As Integer
			Get
				Return _NightHour
			End Get
			Set(ByVal value As Integer)
				_NightHour = value
			End Set
		End Property

		Private _NightMins As Integer
		Public Property NightMins() As Integer
			Get
				Return _NightMins
			End Get
			Set(ByVal value As Integer)
				_NightMins = value
			End Set
		End Property


		''' <summary>
		''' Treats only DayIndex 0 and 6 as the weekend. In System.DayOfWeek numbering these are
		''' Sunday and Saturday; other values, including ones outside 0 to 6, give False.
		''' </summary>
		Public ReadOnly Property IsWeekend() As Boolean
			Get
				If DayIndex = 6 Or DayIndex = 0 Then
					Return True
				Else
					Return False
				End If
			End Get

		End Property

		''' <summary>
		''' True when the day and night times are the same minute, for example 07:30 and 07:30. This
		''' check does not test whether the times are valid.
		''' </summary>
		Public ReadOnly Property TimesMatch() As Boolean
			Get
				Dim RetVal As Boolean = False
				If DayHour = NightHour And DayMins = NightMins Then
					RetVal = True
				End If
				Return RetVal
			End Get
		End Property

		Public ReadOnly Property ValidDayTime() As Boolean
			Get
				Dim RetVal As Boolean = False
				' And and AndAlso share precedence here, so all four bounds must hold. Example:
				' 23:59 passes, while 24:00 or a minute of 60 fails.
				If DayHour >= 0 And DayHour <= 23 AndAlso DayMins >= 0 And DayMins <= 59 Then
					RetVal = True
				End If
				Return RetVal
			End Get
		End Property

		Public ReadOnly Property ValidNightTime() As Boolean
			Get
				Dim RetVal As Boolean = False
				' Same bounds as the day check, applied to the night hour and minute.
				If NightHour >= 0 And NightHour <= 23 AndAlso NightMins >= 0 And NightMins <= 59 Then
					RetVal = True
				End If
				Return RetVal
			End Get
		End Property

		''' <summary>
		''' True only when both the day and night times fall in 00:00 to 23:59.
		''' </summary>
		Public ReadOnly Property ValidTimes() As Boolean
			Get
				Dim RetVal As Boolean = False
				If ValidDayTime AndAlso ValidNightTime Then
					RetVal = True
				End If
				Return RetVal
			End Get
		End Property


	End Class

	''' <summary>
	''' One supervisor text entry for a device, with its kind held as a raw Integer ItemType.
	''' </summary>
	Public Class dbDevSuperItem
		Private _MacNum As String
		Private _ItemText As String
		Private _ItemType As Integer

		Public Property MacNum() As String
			Get
				Return _MacNum
			End Get
			Set(ByVal value As String)
				_MacNum = value
			End Set
		End Property

		Public Property ItemText() As String
			Get
				Return _ItemText
			End Get
			Set(ByVal value As String)
				_ItemText = value
			End Set
		End Property

		Public Property ItemType() As Integer
			Get
				Return _ItemType
			End Get
			Set(ByVal value As Integer)
				_ItemType = value
			End Set
		End Property

		Public Sub New()
			MacNum = ""
			ItemText = ""
			ItemType = 0
		End Sub

		''' <summary>
		''' Like the empty constructor, but the given value replaces the default ItemType of 0.
		''' </summary>
		Public Sub New(ByVal TypeVal As Integer)
			MacNum = ""
			ItemText = ""
			ItemType = 0
			ItemType = TypeVal
		End Sub


	End Class

	''' <summary>
	''' Supervisor settings for one device, keyed by MacNum. The flags and thresholds are stored as
	''' given, with no range checks.
	''' </summary>
	Public Class dbDevSuperProps

		''' <summary>
		''' Supervision starts disabled with mode 0, threshold 0, syslog flags off and all message
		''' texts empty.
		''' </summary>
		Sub New()
			MacNum = ""
            SuperEnabled = False
            SuperMode = 0
            FailThreshold = 0
            SyslogErrors = False
            SyslogFailMsg = ""
            SyslogPassMsg = ""
            SyslogSummary = False
            SummaryFailMsg = ""
            SummaryPassMsg = ""
        End Sub

        ''' <summary>
        '''  Corresponds to the Mac Address of the Device
        '''  NOTE: 12 characters No Separators
        ''' </summary>
        Private _MacNum As String
        Public Property MacNum() As String
            Get
                Return _MacNum
            End Get
            Set(ByVal value As String)
                _MacNum = value
            End Set
        End Property


        Private _SuperEnabled As Boolean
        ''' <summary>
        ''' SuperEnabled CDS Supervisor is Enabled
        ''' </summary>
        Public Property SuperEnabled() As Boolean
            Get
                Return _SuperEnabled
            End Get
            Set(ByVal value As Boolean)
                _SuperEnabled = value
            End Set
        End Property

        ''' <summary>
        ''' The mode is stored as a raw Integer. Nothing in this class checks it against the allowed
        ''' options.
        ''' </summary>
        Private _SuperMode As Integer
        ''' <summary>
        ''' SuperMode CDS Tracking Mode (New, Reset, Ignore)
        ''' </summary>
        Public Property SuperMode() As Integer
            Get
                Return _SuperMode
            End Get
            Set(ByVal value As Integer)
                _SuperMode = value
            End Set
        End Property

        ''' <summary>
        ''' No lower bound is applied, so a threshold of 0 is stored as is.
        ''' </summary>
        Private _FailThreshold As Integer
        ''' <summary>
        ''' FailThreshold number of consecutive failures before triggering actions
        ''' </summary>
        Public Property FailThreshold() As Integer
            Get
                Return _FailThreshold
            End Get
            Set(ByVal value As Integer)
                _FailThreshold = value
            End Set
        End Property

        Private _SyslogErrors As Boolean
        ''' <summary>
        ''' Log Individual Error to Syslog
        ''' </summary>
        Public Property SyslogErrors() As Boolean
            Get
                Return _SyslogErrors
            End Get
            Set(ByVal value As Boolean)
                _SyslogErrors = value
            End Set
        End Property


		Private _SyslogFailMsg As String
		''' <summary>
		'''  Log Failure Message to Syslog
		''' </summary>
		Public Property SyslogFailMsg() As String
			Get
				Return _SyslogFailMsg
			End Get
			Set(ByVal value As String)
				_SyslogFailMsg = value
			End Set
		End Property

		Private _SyslogPassMsg As String
		''' <summary>
		''' Log PassMessage to Syslog
		''' </summary>
		Public Property SyslogPassMsg() As String
			Get
				Return _SyslogPassMsg
			End Get
			Set(ByVal value As String)
				_SyslogPassMsg = value
			End Set
		End Property

		Private _SyslogSummary As Boolean
        ''' <summary>
        ''' Log SuperVisoryCheck Summary to syslog
        ''' </summary>
        Public Property SyslogSummary() As Boolean
            Get
                Return _SyslogSummary
            End Get
            Set(ByVal value As Boolean)
                _SyslogSummary = value
            End Set
        End Property

        Private _SummaryFailMsg As String
        ''' <summary>
        ''' Log Failure Message to Summary (Enter(n) per line)
        ''' </summary>
        Public Property SummaryFailMsg() As String
            Get
                Return _SummaryFailMsg
            End Get
            Set(ByVal value As String)
                _SummaryFailMsg = value
            End Set
        End Property

        Private _SummaryPassMsg As String
        ''' <summary>
        ''' Log Pass Message to Summary (Enter(n) per line)
        ''' </summary>
        Public Property SummaryPassMsg() As String
            Get
                Return _SummaryPassMsg
            End Get
            Set(ByVal value As String)
                _SummaryPassMsg = value
            End Set
        End Property

    End Class
#End Region

End Namespace
