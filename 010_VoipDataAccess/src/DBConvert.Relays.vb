' Copies device configuration tables from an older database, m_HostOld, into a newer one,
' m_HostNew, as part of the DBConvert class. Every import method follows the same path: read the
' whole source table, open a transaction on the destination, build an empty table with the
' destination schema, copy each source row column by column, insert the rows through a generated
' insert command, then commit. OldDBVersion, the source schema version, decides for each column
' whether the value is read from the source row or replaced by a fixed default. Methods given
' DropMacs skip rows that DoDropRow flags, and each method returns True only when its copy commits
' or there was nothing to copy.
Imports System.Data.Common
Imports VoipDeviceInfo

Imports Nortavio.Common.StringUtils

Partial Public Class DBConvert
	Implements IDisposable, Nortavio.Common.IProgressEvent

#Region "Class Fields"

	''' <summary>
	''' Schema version thresholds: a column guarded by one of these is read from the source only
	''' when OldDBVersion is at least this value; otherwise the import writes a default. Other
	''' thresholds appear inline as bare numbers in the methods below.
	''' </summary>
	Const VERS_FMT_24_HOUR As Integer = 17
	Const VERS_RELAY_CTL As Integer = 45
	Const VERS_RELAY_FAIL_THRESHOLD As Integer = 86
	Const VERS_RELAY_BLINK As Integer = 104
	Const VERS_TIME_OFFSETS As Integer = 109
	Const VERS_NOTIFY_DELAY As Integer = 142
	Const VERS_DTMF_RELAY_TONE As Integer = 143
	Const VERS_GROUND_SUPER_FIELDS As Integer = 149
	Const VERS_RELAY_SCHEDULE As Integer = 244
	Const VERS_GLOBAL_PAGE_VOL As Integer = 250
	Const VERS_MC_LOOP_BLOCKING As Integer = 269

#End Region

#Region "Class Methods"

#Region "Import Methods"

	''' <summary>
	''' Copies per-device settings, ordered by MacNum, skipping rows for dropped devices. Sources
	''' before version 11 get fixed defaults for the door, hold, threshold and transmit-delay
	''' settings, and SIPTrunk is set to False.
	''' </summary>
	Private Function ImportProperties(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
		Dim DoCommit As Boolean
		Dim Retval As Boolean

		Dim SqlStr As String
		Dim DestName As String = String.Empty
		Dim TimeOffset As Integer

		Try
			DoCommit = True
			SqlStr = "SELECT * FROM PROPERTIES ORDER BY MacNum"
			Using srcTabl As DataTable = m_HostOld.FillDataTable("PROPERTIES", SqlStr, True)
				' An empty source table skips the transaction entirely and leaves DoCommit True,
				' so the method reports success with nothing written.
				If srcTabl.Rows.Count > 0 Then

					' If no destination transaction can be opened, nothing is copied and the
					' method returns False.
					If Not m_HostNew.Transaction_Begin(DestName) Then
						DoCommit = False
					Else
						'add process for deleted boxes
						Using dstTabl As New DataTable("PROPERTIES")
							' The adapter is built from the same SELECT against the new database,
							' so FillSchema gives dstTabl the destination's columns, types and
							' constraints. Values assigned below are checked against that schema,
							' and a mismatch throws into the Catch block.
							Using adap As DbDataAdapter = m_HostNew.GetDbDataAdapter(SqlStr)
								adap.FillSchema(dstTabl, SchemaType.Source)
								For Each row As DataRow In srcTabl.Rows
									'check if this row is associated with a deleted box
									If DoDropRow(row, DropMacs) Then
										'don't import this row
										Continue For
									End If
									' A NewRow row stays detached until Rows.Add, which marks it
									' Added so that the adapter's update treats it as an insert.
									Dim newRow As DataRow = dstTabl.NewRow
									'TimeOffset passed as version specific
									TimeOffset = row("TimeOffset")
									newRow("MacNum") = row("MacNum")
									newRow("LogLevel") = row("LogLevel")
									newRow("BoxTimeZone") = row("BoxTimeZone")
									newRow("TimeOffset") = TimeOffset
									newRow("UseDST") = row("UseDST")
									newRow("PreDelay") = row("PreDelay")
									newRow("PostDelay") = row("PostDelay")
									' Reading a column that an older source table lacks would
									' throw, so each version test guards the read and the Else
									' branch supplies a default.
									If OldDBVersion >= 11 Then
										newRow("DoorTime") = row("DoorTime")
										newRow("HoldTime") = row("HoldTime")
										newRow("Threshold") = row("Threshold")
										newRow("XmtDelay") = row("XmtDelay")
									Else
										newRow("DoorTime") = 5
										newRow("HoldTime") = 10
										newRow("Threshold") = 1500
										newRow("XmtDelay") = 10
									End If
									If OldDBVersion >= 11 Then newRow("SIPTrunk") = row("SIPTrunk") Else _
										newRow("SIPTrunk") = False
									If OldDBVersion >= VERS_FMT_24_HOUR Then newRow("Fmt24Hour") = row("Fmt24Hour") Else _
										newRow("Fmt24Hour") = False
									If OldDBVersion >= VERS_RELAY_CTL Then newRow("RelayCtl") = row("RelayCtl") Else _
										newRow("RelayCtl") = 0
									' Sources older than version 54 get SIPActive and GMCastActive
									' set to True, not False.
									If OldDBVersion >= 54 Then newRow("SIPActive") = row("SIPActive") Else _
										newRow("SIPActive") = True
									If OldDBVersion >= 54 Then newRow("GMCastActive") = row("GMCastActive") Else _
										newRow("GMCastActive") = True

									If OldDBVersion >= VERS_TIME_OFFSETS Then
										newRow("HoursOffset") = row("HoursOffset")
										newRow("MinsOffset") = row("MinsOffset")
									Else
										' Only whole-hour offsets are split. TimeOffset 120 gives
										' HoursOffset 2 and MinsOffset 0, and -300 gives -5 and 0,
										' because integer division truncates. A value that is not
										' a multiple of 60, such as 90, yields 0 and 0, so those
										' minutes are not carried over.
										If (TimeOffset Mod 60 = 0) Then
											newRow("HoursOffset") = TimeOffset \ 60
											newRow("MinsOffset") = 0
										Else
											newRow("HoursOffset") = 0
											newRow("MinsOffset") = 0
										End If
									End If

									' PosixString, InputConfig and SIPTransport each have their
									' own version threshold, and each falls back to empty text,
									' Unknown or 0.
									If OldDBVersion >= 112 Then newRow("PosixString") = row("PosixString") Else _
										newRow("PosixString") = ""
									If OldDBVersion >= 136 Then newRow("InputConfig") = row("InputConfig") Else _
										newRow("InputConfig") = DeviceEnums.InputConfigs.Unknown
									If OldDBVersion >= 139 Then newRow("SIPTransport") = row("SIPTransport") Else _
										newRow("SIPTransport") = 0
									If OldDBVersion >= VERS_GROUND_SUPER_FIELDS Then
										newRow("GfSupervision") = row("GfSupervision")
										newRow("GfSupLogMsg") = row("GfSupLogMsg")
										newRow("GfSupRptInterval") = row("GfSupRptInterval")
										newRow("GfSupExtDialCode") = row("GfSupExtDialCode")
									Else
										newRow("GfSupervision") = False
										newRow("GfSupLogMsg") = ""
										newRow("GfSupRptInterval") = 0
										newRow("GfSupExtDialCode") = ""
									End If
									If OldDBVersion >= 204 Then newRow("SpeakerType") = row("SpeakerType") Else _
										newRow("SpeakerType") = DeviceEnums.SpeakerTypes.DefaultSpeaker
									If OldDBVersion >= 207 Then newRow("DisablePageOverride") = row("DisablePageOverride") Else _
										newRow("DisablePageOverride") = False
									If OldDBVersion >= 209 Then newRow("OutputFilter") = row("OutputFilter") Else _
										newRow("OutputFilter") = 0
									If OldDBVersion >= 223 Then newRow("SIPDevCert") = row("SIPDevCert") Else _
										newRow("SIPDevCert") = ""
									' Both extended status columns are read from version 245
									' onward. Older rows get the feature disabled with bank 0.
									If OldDBVersion >= 245 Then
										newRow("ExtStatusEnabled") = row("ExtStatusEnabled")
										newRow("ExtStatusBankID") = row("ExtStatusBankID")
									Else
										newRow("ExtStatusEnabled") = False
										newRow("ExtStatusBankID") = 0
									End If
									If OldDBVersion >= VERS_GLOBAL_PAGE_VOL Then newRow("GlobalPageVol") = row("GlobalPageVol") Else _
										newRow("GlobalPageVol") = 0
									If OldDBVersion >= VERS_MC_LOOP_BLOCKING Then newRow("MCLoopBlocking") = row("MCLoopBlocking") Else _
										newRow("MCLoopBlocking") = False

									dstTabl.Rows.Add(newRow)
								Next

								' The insert is skipped when every row was dropped, but the
								' transaction still commits below.
								If dstTabl.Rows.Count > 0 Then
									' The command builder derives the INSERT from the adapter's
									' SELECT. Only InsertCommand is set because every row in
									' dstTabl is in the Added state.
									Using cbldr As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adap)
										adap.InsertCommand = cbldr.GetInsertCommand
										m_HostNew.PerformUpdate(adap, dstTabl)
									End Using
								End If
							End Using
						End Using

						' DoCommit is still True here after a successful copy, so the returned
						' value becomes the result of the commit itself.
						If DoCommit Then
							DoCommit = m_HostNew.Transaction_Commit
						Else
							Call m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			End Using

			Retval = DoCommit
		Catch ex As Exception
			' Any exception, whether from reading, converting or inserting, rolls back the
			' destination transaction and makes the method return False. The error goes only to
			' the trace output.
			Call m_HostNew.Transaction_Rollback(DestName)
			Trace.WriteLine(ex.ToString)
			Retval = False
		End Try

		Return Retval
	End Function

	''' <summary>
	''' Copies relay group memberships ordered by DialCode, DestCode and DestRelay. No DropMacs
	''' filter applies here, so every source row is copied.
	''' </summary>
	Private Function ImportRelayGroupMems(ByVal OldDBVersion As Integer) As Boolean
		Dim DoCommit As Boolean
		Dim Retval As Boolean

		Dim SqlStr As String
		Dim DestName As String = String.Empty

		Try
			DoCommit = True
			SqlStr = "SELECT * FROM RELAYGROUPMEMS ORDER BY DialCode, DestCode, DestRelay"
			Using srcTabl As DataTable = m_HostOld.FillDataTable("RELAYGROUPMEMS", SqlStr, True)


				If srcTabl.Rows.Count > 0 Then

					If Not m_HostNew.Transaction_Begin(DestName) Then
						DoCommit = False
					Else
						Using dstTabl As New DataTable("RELAYGROUPMEMS")
							Using adap As DbDataAdapter = m_HostNew.GetDbDataAdapter(SqlStr)
								adap.FillSchema(dstTabl, SchemaType.Source)
								For Each row As DataRow In srcTabl.Rows
									Dim newRow As DataRow = dstTabl.NewRow
									newRow("DialCode") = row("DialCode")
									newRow("DestCode") = row("DestCode")
									newRow("DestRelay") = row("DestRelay")
									' Before version 101 there is no DestFormat column, and every
									' membership is written as a TextMap code.
									If OldDBVersion >= 101 Then newRow("DestFormat") = row("DestFormat") Else _
										newRow("DestFormat") = DeviceEnums.CodeMapFormats.TextMap
									dstTabl.Rows.Add(newRow)
								Next

								If dstTabl.Rows.Count > 0 Then
									Using cbldr As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adap)
										adap.InsertCommand = cbldr.GetInsertCommand
										m_HostNew.PerformUpdate(adap, dstTabl)
									End Using
								End If
							End Using
						End Using

						If DoCommit Then
							DoCommit = m_HostNew.Transaction_Commit
						Else
							Call m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			End Using

			Retval = DoCommit
		Catch ex As Exception
			Call m_HostNew.Transaction_Rollback(DestName)
			Trace.WriteLine(ex.ToString)
			Retval = False
		End Try

		Return Retval
	End Function

	''' <summary>
	''' Copies relay settings ordered by device and relay number, skipping rows for dropped devices.
	''' Columns that an older source lacks default to zero, empty text or False.
	''' </summary>
	Private Function ImportRelays(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
		Dim DoCommit As Boolean
		Dim Retval As Boolean

		Dim SqlStr As String
		Dim DestName As String = String.Empty

		Try
			DoCommit = True
			SqlStr = "SELECT * FROM RELAYS ORDER BY MacNum, RelayNum"
			Using srcTabl As DataTable = m_HostOld.FillDataTable("RELAYS", SqlStr, True)

				If srcTabl.Rows.Count > 0 Then

					If Not m_HostNew.Transaction_Begin(DestName) Then
						DoCommit = False
					Else
						Using dstTabl As New DataTable("RELAYS")
							Using adap As DbDataAdapter = m_HostNew.GetDbDataAdapter(SqlStr)
								adap.FillSchema(dstTabl, SchemaType.Source)
								For Each row As DataRow In srcTabl.Rows
									'check if this row is associated with a deleted box
									If DoDropRow(row, DropMacs) Then
										'don't import this row
										Continue For
									End If
									Dim newRow As DataRow = dstTabl.NewRow
									newRow("MacNum") = row("MacNum")
									newRow("RelayNum") = row("RelayNum")
									newRow("channel") = row("channel")
									newRow("type") = row("type")
									newRow("function") = row("function")
									If OldDBVersion >= 74 Then newRow("ClockType") = row("ClockType") Else _
										newRow("ClockType") = 0
									If OldDBVersion >= VERS_RELAY_FAIL_THRESHOLD Then newRow("FailThreshold") = row("FailThreshold") Else _
										newRow("FailThreshold") = 0
									If OldDBVersion >= 122 Then newRow("Description") = row("Description") Else _
										newRow("Description") = ""
									If OldDBVersion >= VERS_NOTIFY_DELAY Then newRow("NotifyDelay") = row("NotifyDelay") Else _
										newRow("NotifyDelay") = 0
									If OldDBVersion >= VERS_DTMF_RELAY_TONE Then newRow("RelayTone") = row("RelayTone") Else _
										newRow("RelayTone") = ""
									If OldDBVersion >= 240 Then newRow("DoorTime") = row("DoorTime") Else _
										newRow("DoorTime") = 0
									' The four pulse columns are read together from version 212
									' onward. Older relays get zeros for hour, minutes, seconds
									' and duration.
									If OldDBVersion >= 212 Then
										newRow("PulseHour") = row("PulseHour")
										newRow("PulseMins") = row("PulseMins")
										newRow("PulseSecs") = row("PulseSecs")
										newRow("PulseDuration") = row("PulseDuration")
									Else
										newRow("PulseHour") = 0
										newRow("PulseMins") = 0
										newRow("PulseSecs") = 0
										newRow("PulseDuration") = 0
									End If
									If OldDBVersion >= VERS_RELAY_SCHEDULE Then newRow("ScheduleEnable") = row("ScheduleEnable") Else _
										newRow("ScheduleEnable") = False
									' Sources older than version 255 get a priority range of 0 to
									' 99, not two zeros.
									If OldDBVersion >= 255 Then
										newRow("LowerPriority") = row("LowerPriority")
										newRow("UpperPriority") = row("UpperPriority")
									Else
										newRow("LowerPriority") = 0
										newRow("UpperPriority") = 99
									End If

									dstTabl.Rows.Add(newRow)
								Next

								If dstTabl.Rows.Count > 0 Then
									Using cbldr As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adap)
										adap.InsertCommand = cbldr.GetInsertCommand
										m_HostNew.PerformUpdate(adap, dstTabl)
									End Using
								End If
							End Using
						End Using

						If DoCommit Then
							DoCommit = m_HostNew.Transaction_Commit
						Else
							Call m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			End Using

			Retval = DoCommit
		Catch ex As Exception
			Call m_HostNew.Transaction_Rollback(DestName)
			Trace.WriteLine(ex.ToString)
			Retval = False
		End Try

		Return Retval
	End Function

	''' <summary>
	''' Copies RELAYS848 rows ordered by device and relay, skipping rows for dropped devices.
	''' Besides the version defaults, this method derives FollowFormat from the follow code when the
	''' source has no FollowFormat column.
	''' </summary>
	Private Function ImportRelays848(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
		Dim DoCommit As Boolean
		Dim Retval As Boolean

		Dim SqlStr As String
		Dim DestName As String = String.Empty
		Dim FollowCode As String

		Try
			DoCommit = True
			SqlStr = "SELECT * FROM RELAYS848 ORDER BY MacNum, RelayNum"
			Using srcTabl As DataTable = m_HostOld.FillDataTable("RELAYS848", SqlStr, True)

				If srcTabl.Rows.Count > 0 Then

					If Not m_HostNew.Transaction_Begin(DestName) Then
						DoCommit = False
					Else
						Using dstTabl As New DataTable("RELAYS848")
							Using adap As DbDataAdapter = m_HostNew.GetDbDataAdapter(SqlStr)
								adap.FillSchema(dstTabl, SchemaType.Source)
								For Each row As DataRow In srcTabl.Rows
									'check if this row is associated with a deleted box
									If DoDropRow(row, DropMacs) Then
										'don't import this row
										Continue For
									End If
									Dim newRow As DataRow = dstTabl.NewRow
									' FollowCode is held in a local because it is both copied and
									' used to choose FollowFormat for sources before version 101.
									FollowCode = row("FollowCode")
									newRow("MacNum") = row("MacNum")
									newRow("RelayNum") = row("RelayNum")
									newRow("Description") = row("Description")
									newRow("DefState") = row("DefState")
									newRow("FollowCode") = FollowCode
									newRow("FollowRelay") = row("FollowRelay")
									newRow("MonitorInterval") = row("MonitorInterval")
									' For sources before version 101, "OFF" or a blank or
									' whitespace-only code maps to TextMap, and any other code,
									' such as "1234", maps to WavPrompt. Version 101 and later
									' copy FollowFormat directly.
									If OldDBVersion >= 101 Then newRow("FollowFormat") = row("FollowFormat") _
										Else If FollowCode = "OFF" Or String.IsNullOrWhiteSpace(FollowCode) Then newRow("FollowFormat") = DeviceEnums.CodeMapFormats.TextMap _
										Else newRow("FollowFormat") = DeviceEnums.CodeMapFormats.WavPrompt
									' Sources older than VERS_RELAY_BLINK get BlinkRate 0 and
									' BlinkOn "CLOSED".
									If OldDBVersion >= VERS_RELAY_BLINK Then
										newRow("BlinkRate") = row("BlinkRate")
										newRow("BlinkOn") = row("BlinkOn")
									Else
										newRow("BlinkRate") = 0
										newRow("BlinkOn") = "CLOSED"
									End If
									' SIPActiveTime defaults to 5 when the source predates
									' VERS_SIP_CONTROL.
									If OldDBVersion >= VERS_SIP_CONTROL Then newRow("SIPActiveTime") = row("SIPActiveTime") Else _
										newRow("SIPActiveTime") = 5
									' Four control columns share the VERS_VPH_CONTROL threshold.
									' Older rows default to VPHActiveTime 5, BaseActiveTime 0, the
									' InputPhone control mode and ContinueActivation for
									' deactivation.
									If OldDBVersion >= VERS_VPH_CONTROL Then
										newRow("VPHActiveTime") = row("VPHActiveTime")
										newRow("BaseActiveTime") = row("BaseActiveTime")
										newRow("CtlMode") = row("CtlMode")
										newRow("DeactivateMode") = row("DeactivateMode")
									Else
										newRow("VPHActiveTime") = 5
										newRow("BaseActiveTime") = 0
										newRow("CtlMode") = DeviceEnums.RelayCtlModes.InputPhone
										newRow("DeactivateMode") = DeviceEnums.RelayDeactivateModes.ContinueActivation
									End If

									dstTabl.Rows.Add(newRow)
								Next

								If dstTabl.Rows.Count > 0 Then
									Using cbldr As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adap)
										adap.InsertCommand = cbldr.GetInsertCommand
										m_HostNew.PerformUpdate(adap, dstTabl)
									End Using
								End If
							End Using
						End Using

						If DoCommit Then
							DoCommit = m_HostNew.Transaction_Commit
						Else
							Call m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			End Using

			Retval = DoCommit
		Catch ex As Exception
			Call m_HostNew.Transaction_Rollback(DestName)
			Trace.WriteLine(ex.ToString)
			Retval = False
		End Try

		Return Retval
	End Function

	''' <summary>
	''' Copies SECUREBOXES records with no ordering and no DropMacs filtering. Only SoftwareBuild
	''' depends on the version, and it defaults to 0 before version 121.
	''' </summary>
	Private Function ImportSecureBoxes(ByVal OldDBVersion As Integer) As Boolean
		Dim DoCommit As Boolean
		Dim Retval As Boolean

		Dim SqlStr As String
		Dim DestName As String = String.Empty

		Try
			DoCommit = True
			SqlStr = "SELECT * FROM SECUREBOXES"
			Using srcTabl As DataTable = m_HostOld.FillDataTable("SECUREBOXES", SqlStr, True)

				If srcTabl.Rows.Count > 0 Then

					If Not m_HostNew.Transaction_Begin(DestName) Then
						DoCommit = False
					Else
						Using dstTabl As New DataTable("SECUREBOXES")
							Using adap As DbDataAdapter = m_HostNew.GetDbDataAdapter(SqlStr)
								adap.FillSchema(dstTabl, SchemaType.Source)
								For Each row As DataRow In srcTabl.Rows
									Dim newRow As DataRow = dstTabl.NewRow
									newRow("MacNum") = row("MacNum")
									newRow("BoxName") = row("BoxName")
									newRow("DevType") = row("DevType")
									newRow("SecureStamp") = row("SecureStamp")
									newRow("ActiveStamp") = row("ActiveStamp")
									newRow("SoftwareMajor") = row("SoftwareMajor")
									newRow("SoftwareMinor") = row("SoftwareMinor")
									If OldDBVersion >= 121 Then newRow("SoftwareBuild") = row("SoftwareBuild") Else _
										newRow("SoftwareBuild") = 0

									dstTabl.Rows.Add(newRow)
								Next

								If dstTabl.Rows.Count > 0 Then
									Using cbldr As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(adap)
										adap.InsertCommand = cbldr.GetInsertCommand
										m_HostNew.PerformUpdate(adap, dstTabl)
									End Using
								End If
							End Using
						End Using

						If DoCommit Then
							DoCommit = m_HostNew.Transaction_Commit
						Else
							Call m_HostNew.Transaction_Rollback()
						End If
					End If
				End If
			End Using

			Retval = DoCommit
		Catch ex As Exception
			Call m_HostNew.Transaction_Rollback(DestName)
			Trace.WriteLine(ex.ToString)
			Retval = False
		End Try

		Return Retval
	End Function

#End Region



#End Region

End Class
