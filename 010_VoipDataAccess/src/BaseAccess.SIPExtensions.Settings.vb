' Reads and updates rows of the SIPEXTENSIONS table for the partial BaseAccess class, addressing
' each extension by MacNum, Channel and ExtensionNum. Queries are built as SQL text and run
' through the host's helpers: ExecuteIntQuery for counts and maxima, FillDataTable for row sets
' copied field by field into dbSIPExtension records, and PerformCommand for updates whose
' affected-row count becomes a RecsChanged or AnyChanged flag. Every method catches exceptions,
' writes them to Trace and reports the outcome through its return value rather than throwing. Most
' update methods skip rows already holding the target value, so a change flag of True means at
' least one row really changed. SIPIntercom_Add forwards a single record to its list overload.
Imports VoipDeviceInfo
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport

Partial Public Class BaseAccess
  Inherits AccessHost

  ' APPLICATION VARIABLES

#Region "SIPEXTENSIONS TABLE"

  ''' <summary>
  ''' Finds the next trunk extension number for a device as one more than the highest ExtensionNum
  ''' on the SIP trunk channel. For example, existing trunk extensions 1, 2 and 5 give NextNum 6,
  ''' and the gaps at 3 and 4 are not reused. NextNum is set to 1 before the query, so it holds 1
  ''' when the query throws, although the function then returns False.
  ''' </summary>
  Public Function SIPExtensions_GetNextTrunkExt(ByVal MacNum As String, ByRef NextNum As Integer) As Boolean
    Dim Query As String
    Dim MaxNum As Integer

    Try
      NextNum = 1

      Query = "SELECT MAX(ExtensionNum) FROM SIPEXTENSIONS WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              "(Channel=" & DeviceConstants.SIP_TRUNK_CHANNEL & ")"

      MaxNum = ExecuteIntQuery(Query)
      ' A maximum of 0 gives NextNum 1, and the check below lifts any result under 1 to 1.
      NextNum = MaxNum + 1

      If NextNum < 1 Then NextNum = 1   ' just to be safe

      SIPExtensions_GetNextTrunkExt = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_GetNextTrunkExt = False
    End Try

  End Function

  ''' <summary>
  ''' Counts StorePlay extensions on the same device other than the one given. Trunk and non-trunk
  ''' extensions are counted separately. An exception returns 0, so a failure reads the same as
  ''' finding none.
  ''' </summary>
  Public Function SIPExtensions_GetNumOtherStorePlay(ByVal MacNum As String, _
                                                     ByVal Channel As Integer, _
                                                     ByVal ExtensionNum As Integer) As Integer
    Dim Query As String
    Dim NumRecs As Integer

    Try
      NumRecs = 0

      ' On the trunk channel only ExtensionNum tells rows apart. For example, trunk extension 3
      ' counts every trunk row with StorePlay set except extension 3.
      If Channel = DeviceConstants.SIP_TRUNK_CHANNEL Then
        Query = "SELECT COUNT(*) FROM SIPEXTENSIONS WHERE " & _
                "(MacNum='" & FixString(MacNum) & "') AND " & _
                BoolCond("StorePlay", True) & " AND " & _
                "(Channel=" & DeviceConstants.SIP_TRUNK_CHANNEL & ") AND (ExtensionNum <> " & CStr(ExtensionNum) & ")"
      Else
        ' Outside the trunk channel a row is left out only when both Channel and ExtensionNum
        ' match. Extension 3 on channel 2 is skipped, but extension 3 on channel 4 is counted.
        ' Trunk rows are not counted at all.
        Query = "SELECT COUNT(*) FROM SIPEXTENSIONS WHERE " & _
                "(MacNum='" & FixString(MacNum) & "') AND " & _
                BoolCond("StorePlay", True) & " AND " & _
                "(Channel <> " & DeviceConstants.SIP_TRUNK_CHANNEL & ") AND ((Channel <> " & CStr(Channel) & ") OR (ExtensionNum <> " & CStr(ExtensionNum) & "))"
      End If

      NumRecs = ExecuteIntQuery(Query)

      SIPExtensions_GetNumOtherStorePlay = NumRecs

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_GetNumOtherStorePlay = NumRecs
    End Try

  End Function

  ''' <summary>
  ''' Counts the extensions of one device on one channel. An exception returns 0, which looks the
  ''' same as an empty channel.
  ''' </summary>
  Public Function SIPExtensions_GetNumExtensions(ByVal MacNum As String, _
                                                 ByVal Channel As Integer) As Integer
    Dim Query As String
    Dim NumRecs As Integer

    Try
      NumRecs = 0

      Query = "SELECT COUNT(*) FROM SIPEXTENSIONS WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              "(Channel=" & CStr(Channel) & ")"

      NumRecs = ExecuteIntQuery(Query)

      SIPExtensions_GetNumExtensions = NumRecs

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_GetNumExtensions = NumRecs
    End Try

  End Function

  ''' <summary>
  ''' Loads one extension into ExtRec. ExtRec is replaced only when a row is found; otherwise it
  ''' keeps whatever the caller passed in and the result is False. If a column conversion throws,
  ''' the result is False, but ExtRec may already be a new, partly filled record.
  ''' </summary>
  Public Function SIPExtensions_GetItem(ByRef ExtRec As dbSIPExtension, _
                                        ByVal MacNum As String, _
                                        ByVal Channel As Integer, _
                                        ByVal ExtensionNum As Integer) As Boolean
    Dim Query As String
    Dim Done As Boolean

    Try
      Query = "SELECT * FROM SIPEXTENSIONS WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              "(Channel=" & CStr(Channel) & ") AND " & _
              "(ExtensionNum=" & CStr(ExtensionNum) & ")"

      ' Only the first row is read, since the three key values are expected to pick out at most
      ' one extension.
      Using NewTable As DataTable = FillDataTable("SIPEXTENSIONS", Query)
        If NewTable.Rows.Count > 0 Then
          With NewTable.Rows(0)
            ExtRec = New dbSIPExtension

            ' These column names and conversions match those in SIPExtensions_GetAll, so a new
            ' field needs mapping in both places.
            ExtRec.MacNum = CStr(.Item("MacNum"))
            ExtRec.Channel = CInt(.Item("Channel"))

            ExtRec.ExtensionNum = CInt(.Item("ExtensionNum"))
            ExtRec.ExtensionID = CStr(.Item("ExtensionID"))
            ExtRec.StorePlay = CBool(.Item("StorePlay"))
            ExtRec.PlayCount = CInt(.Item("PlayCount"))

            ExtRec.AnnounceAll = CBool(.Item("AnnounceAll"))
            ExtRec.OverrideAll = CBool(.Item("OverrideAll"))

            ExtRec.NightRing = CBool(.Item("NightRing"))
            ExtRec.NightRingGroup = CStr(.Item("NightRingGroup"))
            ExtRec.NightRingTone = CInt(.Item("NightRingTone"))
            ExtRec.NightRingOffset = CInt(.Item("NightRingOffset"))

            ExtRec.PreAnnounce = CBool(.Item("PreAnnounce"))

            ExtRec.Description = CStr(.Item("Description"))
            ExtRec.IdleTimeout = CInt(.Item("IdleTimeout"))
            ExtRec.CallTimer = CInt(.Item("CallTimer"))
            ExtRec.FwdBusy = CStr(.Item("FwdBusy"))

            ExtRec.AskGroup = CBool(.Item("AskGroup"))

            ExtRec.MaxCalls = CInt(.Item("MaxCalls"))
            ExtRec.CallPriority = CInt(.Item("CallPriority"))

            Done = True
          End With
        End If
      End Using

      SIPExtensions_GetItem = Done

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_GetItem = Done
    End Try

  End Function

  ''' <summary>
  ''' Builds the list of extensions on one channel, sorted by device and then by extension number.
  ''' MacNum picks one device when it is non-empty and all devices when it is empty. ExtRecs is
  ''' always replaced with a new list, so after a failure the caller gets the rows read before the
  ''' exception along with False.
  ''' </summary>
  Public Function SIPExtensions_GetAll(ByVal MacNum As String, _
                                       ByVal Channel As Integer, _
                                       ByRef ExtRecs As List(Of dbSIPExtension)) As Boolean
    Dim Query As String
    Dim Done As Boolean
    Dim Rec As dbSIPExtension

    Try
      Done = False
      ExtRecs = New List(Of dbSIPExtension)

      Query = "SELECT * FROM SIPEXTENSIONS WHERE " & _
              "(Channel=" & CStr(Channel) & ") "

      ' Len gives 0 for Nothing as well as for an empty string. Either way the device filter is
      ' dropped, so GetAll("", 1, list) returns channel 1 extensions from every device.
      If Len(MacNum) > 0 Then
        Query &= "AND (MacNum='" & FixString(MacNum) & "') "
      End If

      ' Sorting on MacNum first keeps each device's extensions together when all devices are
      ' listed.
      Query &= "ORDER BY MacNum, ExtensionNum"

      Using NewTable As DataTable = FillDataTable("SIPEXTENSIONS", Query)
        For Each NewRow As DataRow In NewTable.Rows
          With NewRow

            Rec = New dbSIPExtension

            Rec.MacNum = CStr(.Item("MacNum"))
            Rec.Channel = CInt(.Item("Channel"))

            Rec.ExtensionNum = CInt(.Item("ExtensionNum"))
            Rec.ExtensionID = CStr(.Item("ExtensionID"))
            Rec.StorePlay = CBool(.Item("StorePlay"))
            Rec.PlayCount = CInt(.Item("PlayCount"))

            Rec.AnnounceAll = CBool(.Item("AnnounceAll"))
            Rec.OverrideAll = CBool(.Item("OverrideAll"))

            Rec.NightRing = CBool(.Item("NightRing"))
            Rec.NightRingGroup = CStr(.Item("NightRingGroup"))
            Rec.NightRingTone = CInt(.Item("NightRingTone"))
            Rec.NightRingOffset = CInt(.Item("NightRingOffset"))

            Rec.PreAnnounce = CBool(.Item("PreAnnounce"))

            Rec.Description = CStr(.Item("Description"))
            Rec.IdleTimeout = CInt(.Item("IdleTimeout"))
            Rec.CallTimer = CInt(.Item("CallTimer"))
            Rec.FwdBusy = CStr(.Item("FwdBusy"))

            Rec.AskGroup = CBool(.Item("AskGroup"))

            Rec.MaxCalls = CInt(.Item("MaxCalls"))
            Rec.CallPriority = CInt(.Item("CallPriority"))

            ExtRecs.Add(Rec)

          End With
        Next

        ' Done is set only after every row has been converted, so a single bad row makes the whole
        ' call return False.
        Done = True
      End Using

      SIPExtensions_GetAll = Done

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_GetAll = Done
    End Try

  End Function

  ''' <summary>
  ''' Collects the ExtensionIDs of one device channel into a new HashSet. Duplicate IDs fold into
  ''' one entry, and the ORDER BY does not fix the order in which the set is enumerated.
  ''' </summary>
  Public Function SIPExtensions_GetIDS(ByVal MacNum As String, _
                                       ByVal Channel As Integer, _
                                       ByRef ExtIDS As HashSet(Of String)) As Boolean
    Dim Query As String
    Dim Done As Boolean

    Try
      Done = False
      ExtIDS = New HashSet(Of String)

      Query = "SELECT ExtensionID FROM SIPEXTENSIONS WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              "(Channel=" & CStr(Channel) & ") " & _
              "ORDER BY ExtensionID"

      Using NewTable As DataTable = FillDataTable("SIPEXTENSIONS", Query)
        For Each NewRow As DataRow In NewTable.Rows
          With NewRow
            ExtIDS.Add(CStr(.Item("ExtensionID")))
          End With
        Next

        Done = True
      End Using

      SIPExtensions_GetIDS = Done

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_GetIDS = Done
    End Try

  End Function

  ''' <summary>
  ''' Clears both AnnounceAll and OverrideAll on each extension of the device where either one is
  ''' set. A row with only one flag set still has both written as False.
  ''' </summary>
  Public Function SIPExtensions_ResetAnnounceTo(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      Query = "UPDATE SIPEXTENSIONS SET AnnounceAll=" & FixBool(False) & ", OverrideAll=" & FixBool(False) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND (" & _
              BoolCond("AnnounceAll", True) & " OR " & _
              BoolCond("OverrideAll", True) & ")"

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_ResetAnnounceTo = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_ResetAnnounceTo = False
    End Try

  End Function

  ''' <summary>
  ''' Clears AskGroup on the device's extensions. RecsChanged tells whether any row had it set.
  ''' </summary>
  Public Function SIPExtensions_ResetAskGroup(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      Query = "UPDATE SIPEXTENSIONS SET AskGroup=" & FixBool(False) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              BoolCond("AskGroup", True)

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_ResetAskGroup = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_ResetAskGroup = False
    End Try

  End Function

  ''' <summary>
  ''' Puts IdleTimeout and CallTimer back to the defaults that DEVINFO holds for the given device
  ''' type, for the extensions of one device.
  ''' </summary>
  Public Function SIPExtensions_ResetCtrlTimers(ByVal MacNum As String, _
                                                ByVal DevType As Integer, _
                                                ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String
    Dim IdleDef As Integer
    Dim TimerDef As Integer
    Dim IdleCond As String
    Dim TimerCond As String
    Dim DefList As List(Of Integer)

    Try
      RecsChanged = False

      IdleDef = DEVINFO(DevType).DefaultIdleTimeout
      TimerDef = DEVINFO(DevType).DefaultCallTimer

      ' The value list holds the default and, when the default is not 0, also 0. A default of 30
      ' gives {30, 0}, and a default of 0 gives just {0}. How these values become a condition with
      ' the False argument is up to Build_FieldMatchCond.
      DefList = New List(Of Integer)
      DefList.Add(IdleDef)
      If IdleDef <> 0 Then DefList.Add(0)

      IdleCond = Build_FieldMatchCond("IdleTimeout", DefList, False)

      DefList = New List(Of Integer)
      DefList.Add(TimerDef)
      If TimerDef <> 0 Then DefList.Add(0)

      TimerCond = Build_FieldMatchCond("CallTimer", DefList, False)

      ' Both fields are written in one statement. A row chosen through IdleCond alone therefore
      ' also has its CallTimer replaced by the default, even if it held a custom value.
      Query = "UPDATE SIPEXTENSIONS SET IdleTimeout=" & CStr(IdleDef) & ", " & _
              "CallTimer=" & CStr(TimerDef) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND (" & _
              IdleCond & " OR " & _
              TimerCond & ")"

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_ResetCtrlTimers = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_ResetCtrlTimers = False
    End Try

  End Function

  Public Function SIPExtensions_ResetFwdBusy(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      ' Only rows with a non-empty FwdBusy are updated, so RecsChanged reflects forwarding entries
      ' that were really cleared.
      Query = "UPDATE SIPEXTENSIONS SET FwdBusy='' WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND (FwdBusy <> '')"

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_ResetFwdBusy = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_ResetFwdBusy = False
    End Try

  End Function

  Public Function SIPExtensions_ResetMaxCalls(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      ' The reset value for MaxCalls is its default, 1. Rows already at it are excluded, so
      ' RecsChanged means a real change.
      Query = "UPDATE SIPEXTENSIONS SET MaxCalls=" & CStr(DefaultConstants.DEF_SIP_MAX_CALLS) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND (MaxCalls <> " & CStr(DefaultConstants.DEF_SIP_MAX_CALLS) & ")"

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_ResetMaxCalls = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_ResetMaxCalls = False
    End Try

  End Function

  Public Function SIPExtensions_ResetPreAnnounce(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      ' For PreAnnounce the reset state is on: rows with it off are switched to True.
      Query = "UPDATE SIPEXTENSIONS SET PreAnnounce=" & FixBool(True) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & BoolCond("PreAnnounce", False)

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_ResetPreAnnounce = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_ResetPreAnnounce = False
    End Try

  End Function

  ''' <summary>
  ''' Writes MaxCalls for one extension. Unlike the Reset and device-wide Set methods, it neither
  ''' skips unchanged rows nor reports a count. True only means the command ran without an
  ''' exception, even if no row matched.
  ''' </summary>
  Public Function SIPExtensions_SetMaxCalls(ByVal MacNum As String, _
                                            ByVal Channel As Integer, _
                                            ByVal ExtensionNum As Integer, _
                                            ByVal MaxCalls As Integer) As Boolean
    Dim Query As String

    Try
      Query = "UPDATE SIPEXTENSIONS SET MaxCalls=" & CStr(MaxCalls) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              "(Channel=" & CStr(Channel) & ") AND " & _
              "(ExtensionNum=" & CStr(ExtensionNum) & ")"

      ' The affected-row count is discarded here.
      PerformCommand(Query)

      SIPExtensions_SetMaxCalls = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_SetMaxCalls = False
    End Try

  End Function

  ''' <summary>
  ''' Runs two passes, one per device condition type (PreAnnounce, then SIPPreAnnBasic). An empty
  ''' condition makes the result False but never skips the other pass. AnyChanged is True if any row
  ''' changed in either table, and it can already be True when an exception returns False.
  ''' </summary>
  Public Function SIPExtensions_SetPreAnnounce(ByVal NewState As Boolean, _
                                               ByRef AnyChanged As Boolean) As Boolean
    Dim Query As String
    Dim DevCond As String

    Try
      SIPExtensions_SetPreAnnounce = True
      AnyChanged = False

      ' The condition fragment goes into both the BOXES update and the BOXES subquery of the
      ' SIPEXTENSIONS update, so flagging and switching match the same devices.
      DevCond = DevConds_Build(New DevConditionParams(DeviceEnums.DevConditionTypes.ChannelPreAnnounce))
      If DevCond.Length = 0 Then
        SIPExtensions_SetPreAnnounce = False
      Else
        ' BOXES must be flagged before SIPEXTENSIONS is updated. The subquery finds devices
        ' through extensions that still hold the old value, so after the update it would match
        ' nothing and no device would get UpdateRequired. Only StateLoaded boxes that are not
        ' already flagged are touched.
        Query = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & _
                BoolCond("UpdateRequired", False) & " AND " & _
                "(ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " & DevCond & " AND " & _
                "(MacNum IN (SELECT DISTINCT MacNum FROM SIPEXTENSIONS WHERE " & _
                BoolCond("preannounce", Not NewState)

        ' When turning PreAnnounce on, extensions with NightRing set are excluded. A box is
        ' flagged only if it has at least one extension that will really switch. Turning it off
        ' applies whatever NightRing holds.
        If NewState Then
          Query &= " AND " & BoolCond("NightRing", False)
        End If

        Query &= "))"

        If PerformCommand(Query) > 0 Then
          AnyChanged = True
        End If

        ' The extension update limits rows to StateLoaded boxes matching DevCond but does not look
        ' at UpdateRequired. Extensions on boxes that were already flagged are switched too.
        Query = "UPDATE SIPEXTENSIONS SET preannounce=" & FixBool(NewState) & " WHERE " & _
                BoolCond("preannounce", Not NewState) & " AND " & _
                "(MacNum IN (SELECT MacNum FROM BOXES WHERE " & _
                "(ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " & DevCond & "))"

        If NewState Then
          Query &= " AND " & BoolCond("NightRing", False)
        End If

        If PerformCommand(Query) > 0 Then
          AnyChanged = True
        End If
      End If

      ' The second pass runs even when the first failed. Example: with NewState True, a box
      ' matching both condition types has its non-NightRing extensions switched in the first pass
      ' and its NightRing extensions switched here.
      DevCond = DevConds_Build(New DevConditionParams(DeviceEnums.DevConditionTypes.SIPPreAnnBasic))
      If DevCond.Length = 0 Then
        SIPExtensions_SetPreAnnounce = False
      Else
        ' The SIPPreAnnBasic pass has no NightRing filter. Every extension on a matching StateLoaded
        ' box is switched, and those boxes are flagged first for the same reason as above.
        Query = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & " WHERE " & _
                BoolCond("UpdateRequired", False) & " AND " & _
                "(ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " & DevCond & " AND " & _
                "(MacNum IN (SELECT DISTINCT MacNum FROM SIPEXTENSIONS WHERE " & _
                BoolCond("preannounce", Not NewState) & "))"

        If PerformCommand(Query) > 0 Then
          AnyChanged = True
        End If

        Query = "UPDATE SIPEXTENSIONS SET preannounce=" & FixBool(NewState) & " WHERE " & _
                BoolCond("preannounce", Not NewState) & " AND " & _
                "(MacNum IN (SELECT MacNum FROM BOXES WHERE " & _
                "(ScanState=" & CInt(DeviceEnums.ScanStates.StateLoaded) & ") AND " & DevCond & "))"

        If PerformCommand(Query) > 0 Then
          AnyChanged = True
        End If
      End If

    Catch ex As Exception
      SIPExtensions_SetPreAnnounce = False
      Trace.WriteLine(ex.ToString)
    End Try

  End Function

  ''' <summary>
  ''' Sets NightRing on the device's extensions, touching only rows that hold the opposite value.
  ''' </summary>
  Public Function SIPExtensions_SetNightRingFlag(ByVal MacNum As String, _
                                                 ByVal NightRing As Boolean, _
                                                 ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      Query = "UPDATE SIPEXTENSIONS SET NightRing=" & FixBool(NightRing) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              BoolCond("NightRing", Not NightRing)

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_SetNightRingFlag = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_SetNightRingFlag = False
    End Try

  End Function

  ''' <summary>
  ''' Writes the offset to each extension of the device whose value differs. RecsChanged is True
  ''' when at least one row was different.
  ''' </summary>
  Public Function SIPExtensions_SetNightRingOffset(ByVal MacNum As String, _
                                                   ByVal NightRingOffset As Integer, _
                                                   ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      Query = "UPDATE SIPEXTENSIONS SET NightRingOffset=" & CStr(NightRingOffset) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              "(NightRingOffset <> " & CStr(NightRingOffset) & ")"

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_SetNightRingOffset = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_SetNightRingOffset = False
    End Try

  End Function

  ''' <summary>
  ''' Same pattern as the offset setter: only extensions whose NightRingTone differs are updated,
  ''' and their count drives RecsChanged.
  ''' </summary>
  Public Function SIPExtensions_SetNightRingTone(ByVal MacNum As String, _
                                                 ByVal NightRingTone As Integer, _
                                                 ByRef RecsChanged As Boolean) As Boolean
    Dim Query As String

    Try
      RecsChanged = False

      Query = "UPDATE SIPEXTENSIONS SET NightRingTone=" & CStr(NightRingTone) & " WHERE " & _
              "(MacNum='" & FixString(MacNum) & "') AND " & _
              "(NightRingTone <> " & CStr(NightRingTone) & ")"

      If PerformCommand(Query) > 0 Then RecsChanged = True

      SIPExtensions_SetNightRingTone = True

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_SetNightRingTone = False
    End Try

  End Function

  ''' <summary>
  ''' Tells whether another extension on the same device channel already uses this ExtensionID. The
  ''' extension's own row is excluded by its ExtensionNum, so saving it again with its current ID is
  ''' not a clash. An exception returns False, which means not used.
  ''' </summary>
  Public Function SIPExtensions_IDUsed(ByVal MacNum As String, _
                                       ByVal Channel As Integer, _
                                       ByVal ExtensionNum As Integer, _
                                       ByVal ExtensionID As String) As Boolean
    Dim Query As String
    Dim Used As Boolean
    Dim UseCnf As Integer

    Try
      Used = False

      ' An empty ID, or Nothing, which Len also counts as 0, is never reported as used, and no
      ' query is run for it.
      If Len(ExtensionID) > 0 Then
        Query = "SELECT COUNT(*) FROM SIPEXTENSIONS WHERE " & _
                "(MacNum='" & FixString(MacNum) & "') AND " & _
                "(Channel=" & CStr(Channel) & ") AND " & _
                "(ExtensionNum <> " & CStr(ExtensionNum) & ") AND " & _
                "(ExtensionID='" & FixString(ExtensionID) & "')"

        UseCnf = ExecuteIntQuery(Query)
        If UseCnf > 0 Then
          Used = True
        End If
      End If

      SIPExtensions_IDUsed = Used

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
      SIPExtensions_IDUsed = Used
    End Try

  End Function

  ' ************************************************************************************************
  '
  '           SIPIntercom Table - used to store calls between SIP Intercom Devices
  '
  ' ************************************************************************************************

  Public Function SIPIntercom_Add(ByVal Rec As dbSIPIntercom) As Boolean
    Try
      ' A single record is wrapped in a one-element list and passed to the list overload, whose
      ' result is returned. When Rec is Nothing, or after a caught exception, the function ends
      ' with the default Boolean result, False.
      If Rec IsNot Nothing Then
        Dim TmpList As New List(Of dbSIPIntercom)
        TmpList.Add(Rec)
        Return SIPIntercom_Add(TmpList)
      End If
    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try
  End Function

#End Region

End Class
