' Blanks or deletes dial codes whose text does not match the LIKE pattern that
' DialCodes_GetLengthString builds for a code length of 1 to 11. It covers channel, forwarding,
' I/O, control-group, code-translation, caller-ID ringing and cached-code tables. Each routine
' collects SQL strings in a list and passes them to PerformMultiCommands, and before each cleanup
' statement it queues a BOXES update. That update uses an EXISTS subquery on MacNum to set
' UpdateRequired on every box that owns an offending row and is not already flagged. Some tables
' are cleaned in a second batch that flags boxes through Boxes_SetUpdateRequiredForDevCondition or
' Boxes_SetUpdateRequiredForStaticCache instead. Each routine returns success and reports through
' AnyChanged whether any row changed.
Imports System.Data.Common
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo

Partial Public Class BaseAccess
  Inherits AccessHost

#Region "DialCodes Functions"

  ''' <summary>
  ''' Blanks non-empty auto-destination codes in CHANNELS and INPUTS that fail the length pattern,
  ''' and deletes failing HUNTGROUPS rows. Each BOXES flag statement is queued just before its
  ''' cleanup because the EXISTS subquery must still see the offending rows; swapping the pair would
  ''' flag nothing. Everything runs in one PerformMultiCommands call, so AnyChanged is whatever that
  ''' call reports. A CodeLength outside 1 to 11 returns False without running anything, and an
  ''' exception is traced and returns False.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthAutoDest(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Try
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim allok As Boolean
      Dim sqlcmd As String
      Dim sql As String

      allok = False
      AnyChanged = False
      ' A CodeLength of 0 or 12 skips all work and falls through to return allok, which is still
      ' False.
      If CodeLength > 0 And CodeLength <= 11 Then
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' First, set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} <> '') AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Empty values are excluded, so rows that are already blank are not rewritten and their
        ' boxes are not flagged again.
        cmd = "UPDATE {0} SET {1}=''" &
            " WHERE ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' CHANNELS.AUTODESTINATION
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CHANNELS", "autodestination")
        ' BoolCond limits the update to boxes whose UpdateRequired is not yet set, so only newly
        ' affected boxes are written.
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CHANNELS", "autodestination")
        lcmdlist.Add(sql)

        ' CHANNELS.SECAUTODESTINATION
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CHANNELS", "secautodestination")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CHANNELS", "secautodestination")
        lcmdlist.Add(sql)

        ' INPUTS.VALAUTO
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "INPUTS", "ValAuto")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "INPUTS", "ValAuto")
        lcmdlist.Add(sql)

        ' INPUTS.VALSEC
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "INPUTS", "ValSec")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "INPUTS", "ValSec")
        lcmdlist.Add(sql)

        ' Now, set the box-update flag for all affected boxes for hunt groups
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Finally, clean up the data in the HUNTGROUPS table
        cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "')"

        ' HUNTGROUPS.DIALCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "HUNTGROUPS", "DialCode")
        ' Hunt-group rows are deleted rather than blanked, so this flag query has no non-empty
        ' test; it matches the DELETE, which removes every row whose DialCode fails the pattern.
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "HUNTGROUPS", "DialCode")
        lcmdlist.Add(sql)

        ' Make the actual changes
        allok = PerformMultiCommands(lcmdlist, AnyChanged)

      End If

      Return allok

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return False

  End Function

  ''' <summary>
  ''' Uses the same scheme as the auto-destination cleanup. CHANNELS forward-busy and
  ''' forward-no-answer codes are blanked, and SIPINTERCOM rows are deleted when DialCode fails the
  ''' pattern. For example, with CodeLength 4, a channel whose fwdbusy fails the length-4 pattern
  ''' first has its box flagged, and then its fwdbusy is set to ''.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthCallFwd(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Try
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim allok As Boolean
      Dim sqlcmd As String
      Dim sql As String

      allok = False
      AnyChanged = False
      If CodeLength > 0 And CodeLength <= 11 Then
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' First, set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} <> '') AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Clean up the data in the CHANNELS table
        cmd = "UPDATE {0} SET {1}=''" &
            " WHERE ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' CHANNELS.FWDBUSY
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CHANNELS", "fwdbusy")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CHANNELS", "fwdbusy")
        lcmdlist.Add(sql)

        ' CHANNELS.FWDNOANSWER
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CHANNELS", "fwdnoanswer")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CHANNELS", "fwdnoanswer")
        lcmdlist.Add(sql)

        ' Now, set the box-update flag for all affected boxes for SIP Intercom
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Finally, clean up the data in the SIPINTERCOM table
        cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "')"

        ' SIPINTERCOM.DIALCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "SIPINTERCOM", "DialCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "SIPINTERCOM", "DialCode")
        lcmdlist.Add(sql)

        ' Make the actual changes
        allok = PerformMultiCommands(lcmdlist, AnyChanged)

      End If

      Return allok

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return False

  End Function

  ''' <summary>
  ''' Cleans channel-owned dial codes in stages, and each batch gets its own PerformMultiCommands
  ''' call. The first batch blanks HYBRIDPROPS.FirstAutoCode and CHANNELS.DialCode. The loop then
  ''' deletes CODELIST item types 1 to 3 and LOCKDOWN rows. Once a batch fails, allok is False and
  ''' later batches are skipped, but changes already made still set AnyChanged. The Finally block
  ''' also sets AnyChanged when an exception follows a batch that changed rows.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthChannel(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Dim allok As Boolean
    Dim prevchanged As Boolean
    Try
      Dim stage As Integer
      Dim sqlcmd As String
      Dim cmd As String
      Dim sql As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim table As String
      Dim field As String
      Dim condition As String
      Dim devcond As VoipDeviceInfo.DeviceEnums.DevConditionTypes

      ' The channel-based dialcodes need to be handled in stages to avoid UNIQUE constraint problems
      allok = True
      AnyChanged = False

      If (CodeLength <= 0) Or (CodeLength > 11) Then
        allok = False
      Else
        prevchanged = False
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' First, set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} <> '') AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Dial-codes that should be erased
        cmd = "UPDATE {0}" &
            " SET {1}='', AllowCodeConflicts={2}, AutoNumType={3}" &
            " WHERE ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' HYBRIDPROPS: FIRSTAUTOCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "HYBRIDPROPS", "FirstAutoCode")
        lcmdlist.Add(sql)
        ' Blanking FirstAutoCode also writes AllowCodeConflicts as false and AutoNumType as 0 on
        ' the same rows.
        sql = String.Format(cmd, "HYBRIDPROPS", "FirstAutoCode", FixBool(False), 0)
        lcmdlist.Add(sql)

        ' Dial-codes that should be erased, along with their phone number, if belonging to the SDM
        cmd = "UPDATE {0}" &
            " SET {1}='', {2}='' WHERE ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "') AND ({1}={2})"

        ' CHANNELS.DIALCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CHANNELS", "DialCode")
        lcmdlist.Add(sql)
        ' Only channels whose cidnumber equals their failing DialCode lose both values. This
        ' statement must run before the plain blanking queued next, because once DialCode is ''
        ' the equality no longer holds and the number would be kept.
        sql = String.Format(cmd, "CHANNELS", "DialCode", "cidnumber")
        lcmdlist.Add(sql)

        ' Dial-codes that should be erased, but not their phone number
        cmd = "UPDATE {0} SET {1}=''" &
            " WHERE ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' Do the multi-commands
        sql = String.Format(cmd, "CHANNELS", "DialCode")
        ' No separate box flag is queued here, because the CHANNELS flag statement above already
        ' covered every non-empty DialCode that fails the pattern.
        lcmdlist.Add(sql)

        If allok Then
          ' prevchanged receives this batch's change flag and is copied into AnyChanged at once,
          ' so resetting it for a later batch cannot lose it.
          If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
          If prevchanged Then AnyChanged = True
        End If

        ' Now, loop through for the second stage
        For stage = 1 To 2
          ' Reset for each stage. A devcond of 0 means no device-condition flag is raised after
          ' the second pass.
          lcmdlist.Clear()
          prevchanged = False

          table = String.Empty
          field = String.Empty
          condition = String.Empty
          devcond = 0

          ' First, set the box-update flag for all affected boxes
          sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
              " AND (EXISTS (" &
              "SELECT A.MacNum FROM {2} AS A" &
              " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "'){4}))"

          ' The first pass skips rows whose MacNum is '00-00-00-00-00-00'. Those rows are removed
          ' by the second pass below, which flags boxes by device condition rather than through
          ' this EXISTS subquery.
          cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "') AND (MacNum <> '00-00-00-00-00-00'){2}"

          Select Case stage
            Case 1
              table = "CODELIST"
              field = "DialCode"
              devcond = DeviceEnums.DevConditionTypes.CodeList

              Dim itemtypelist As New List(Of Integer)
              itemtypelist.Add(1)
              itemtypelist.Add(2)
              itemtypelist.Add(3)
              ' The flag subquery aliases the table as A, so the condition is built with the A.
              ' prefix for it and rebuilt without the prefix for the DELETE. Item types 4, 5 and 6
              ' are handled in DialCodes_ClearBadLengthOther.
              condition = " AND " & Build_FieldMatchCond("A.ItemType", itemtypelist)

              sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), table, field, condition)
              lcmdlist.Add(sql)

              condition = " AND " & Build_FieldMatchCond("ItemType", itemtypelist)

              sql = String.Format(cmd, table, field, condition)
              lcmdlist.Add(sql)

            Case 2 ' LOCK COMMAND CODES
              table = "LOCKDOWN"
              field = "DialCode"
              devcond = DeviceEnums.DevConditionTypes.LockdownList
              ' condition is still empty in this stage, so {4} and {2} format to nothing and the
              ' statements filter on DialCode and MacNum only.
              sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), table, field, condition)
              lcmdlist.Add(sql)

              sql = String.Format(cmd, table, field, condition)
              lcmdlist.Add(sql)

          End Select

          If allok Then
            If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
            If prevchanged Then AnyChanged = True
          End If

          ' The second pass runs the same delete without the MacNum filter, so it removes the rows
          ' the first pass skipped. If it deletes anything, boxes are flagged through CodeList or
          ' LockdownList rather than per MacNum.
          If allok AndAlso
             (Not String.IsNullOrWhiteSpace(table)) And (Not String.IsNullOrWhiteSpace(field)) Then
            lcmdlist.Clear()
            prevchanged = False

            cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "'){2}"

            ' Make the actual changes
            sql = String.Format(cmd, table, field, condition)
            lcmdlist.Add(sql)

            If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
            If prevchanged Then
              AnyChanged = True
              If allok And (devcond <> 0) Then
                If Not Boxes_SetUpdateRequiredForDevCondition(devcond) Then allok = False
              End If
            End If
          End If
        Next

      End If

      Return allok

    Catch ex As Exception
      allok = False
      Trace.WriteLine(ex.ToString)
    Finally
      If prevchanged Then AnyChanged = True
    End Try

    Return allok

  End Function

  ''' <summary>
  ''' Deletes CIDRINGING rows whose Destination fails the length pattern, with the box flag
  ''' statement queued first in the same batch. A CodeLength outside 1 to 11, or an exception,
  ''' returns False.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthCIDRinging(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Try
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim allok As Boolean
      Dim sqlcmd As String
      Dim sql As String

      allok = False
      AnyChanged = False
      If CodeLength > 0 And CodeLength <= 11 Then
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' First, set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Finally, clean up the data in the CIDRINGING table
        cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "')"

        ' CIDRINGING.DESTINATION
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CIDRINGING", "Destination")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CIDRINGING", "Destination")
        lcmdlist.Add(sql)

        ' Make the actual changes
        allok = PerformMultiCommands(lcmdlist, AnyChanged)

      End If

      Return allok

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return False

  End Function

  ''' <summary>
  ''' Deletes CODETRANS rows by two rules in one batch: a Destination that fails the pattern for
  ''' CodeLength, and a DialCode that begins with text matching the pattern for CodeLength+1. Each
  ''' delete is preceded by its BOXES flag statement while the rows still exist.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthCodeTrans(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Try
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim allok As Boolean
      Dim sqlcmd As String
      Dim sql As String

      allok = False
      AnyChanged = False
      If CodeLength > 0 And CodeLength <= 11 Then
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' First, set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Finally, clean up the data in the CODETRANS table
        cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "')"

        ' CODETRANS.DESTINATION
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CODETRANS", "Destination")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CODETRANS", "Destination")
        lcmdlist.Add(sql)

        ' Now, we need to get the things to delete based on the CodeLength+1
        lengthstr = DialCodes_GetLengthString(CodeLength + 1) & "%"

        ' Set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} LIKE '" & lengthstr & "')))"

        ' CODETRANS.DIALCODE
        cmd = "DELETE FROM {0} WHERE ({1} LIKE '" & lengthstr & "')"

        ' The pattern now ends in %, and the test is LIKE rather than NOT LIKE. With CodeLength 4,
        ' a DialCode is removed when its start matches the length-5 pattern, whatever follows it.
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CODETRANS", "DialCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CODETRANS", "DialCode")
        lcmdlist.Add(sql)

        ' Make the actual changes
        allok = PerformMultiCommands(lcmdlist, AnyChanged)

      End If

      Return allok

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return False

  End Function

  ''' <summary>
  ''' Cleans control-group codes in two batches. The first blanks INPUTS848.DestCode on rows with
  ''' DestGroup set, zeroes DestRelay, clears DestGroup and resets DestFormat to Unknown; it also
  ''' deletes failing RELAYGROUPENTRY rows, with per-box flags. The second deletes failing
  ''' RELAYGROUPMEMS and RELAYGROUP rows, and only if that deletes something does it flag boxes
  ''' through the ControlGroups device condition. An invalid CodeLength or an exception returns
  ''' False, and the Finally block adds any reported change to AnyChanged.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthControlGroup(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Dim prevchanged As Boolean
    Try
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim allok As Boolean
      Dim sqlcmd As String
      Dim sql As String

      allok = True
      AnyChanged = False

      If (CodeLength <= 0) Or (CodeLength > 11) Then
        allok = False
      Else
        prevchanged = False
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' Set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND " & BoolCond("A.DestGroup", True) & " AND (A.{3} <> '') AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' Only rows with DestGroup set are touched here; DialCodes_ClearBadLengthIO handles the
        ' rest. The {2} slot is formatted with FixBool(False), so the blanked row also leaves this
        ' DestGroup filter.
        cmd = "UPDATE {0} SET {1}='', DestRelay=0, DestGroup={2}, DestFormat=" & CInt(DeviceEnums.CodeMapFormats.Unknown) &
            " WHERE " & BoolCond("DestGroup", True) & " AND ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' INPUTS848.DESTCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "INPUTS848", "DestCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "INPUTS848", "DestCode", FixBool(False))
        lcmdlist.Add(sql)

        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "')"

        ' RELAYGROUPENTRY.DIALCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "RELAYGROUPENTRY", "DialCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "RELAYGROUPENTRY", "DialCode")
        lcmdlist.Add(sql)

        ' Make the actual changes
        If allok Then
          If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
          If prevchanged Then AnyChanged = True
        End If

        If allok Then
          lcmdlist.Clear()
          prevchanged = False

          ' RELAYGROUPMEMS.DIALCODE and .DESTCODE
          sql = String.Format(cmd, "RELAYGROUPMEMS", "DialCode")
          lcmdlist.Add(sql)
          sql = String.Format(cmd, "RELAYGROUPMEMS", "DestCode")
          lcmdlist.Add(sql)

          ' RELAYGROUP.DIALCODE
          sql = String.Format(cmd, "RELAYGROUP", "DialCode")
          lcmdlist.Add(sql)

          ' Make the actual changes
          If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
          If prevchanged Then
            AnyChanged = True
            If allok AndAlso Not Boxes_SetUpdateRequiredForDevCondition(VoipDeviceInfo.DeviceEnums.DevConditionTypes.ControlGroups) Then allok = False
          End If
        End If

      End If

      Return allok

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      If prevchanged Then AnyChanged = True
    End Try

    Return False

  End Function

  ''' <summary>
  ''' Counterpart of the control-group cleanup for INPUTS848 rows with DestGroup false: failing
  ''' DestCode values are blanked, with DestRelay set to 0 and DestFormat set to Unknown.
  ''' RELAYS848.FollowCode values that fail the pattern are reset to 'OFF', with FollowRelay set to
  ''' 0 and FollowFormat set to Unknown. Both steps run in one batch, and each is preceded by its
  ''' box flag statement.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthIO(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Try
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim allok As Boolean
      Dim sqlcmd As String
      Dim sql As String

      allok = False
      AnyChanged = False
      If CodeLength > 0 And CodeLength <= 11 Then
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' First, set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND " & BoolCond("A.DestGroup", False) & " AND (A.{3} <> '') AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        cmd = "UPDATE {0} SET {1}='', DestRelay=0, DestFormat=" & CInt(DeviceEnums.CodeMapFormats.Unknown) &
            " WHERE " & BoolCond("DestGroup", False) & " AND ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' INPUTS848.DESTCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "INPUTS848", "DestCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "INPUTS848", "DestCode")
        lcmdlist.Add(sql)

        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} <> 'OFF') AND (A.{3} <> '') AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        ' 'OFF' is excluded from the pattern test, so relays already set to it are not rewritten
        ' or flagged again on every run. For example, with CodeLength 4, a FollowCode that fails
        ' the length-4 pattern becomes 'OFF'.
        cmd = "UPDATE {0} SET {1}='OFF', FollowRelay=0, FollowFormat=" & CInt(DeviceEnums.CodeMapFormats.Unknown) &
            " WHERE ({1} <> 'OFF') AND ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' RELAYS848.FOLLOWCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "RELAYS848", "FollowCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "RELAYS848", "FollowCode")
        lcmdlist.Add(sql)

        ' Make the actual changes
        allok = PerformMultiCommands(lcmdlist, AnyChanged)

      End If

      Return allok

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    End Try

    Return False

  End Function

  ''' <summary>
  ''' Blanks failing HYBRIDPROPS.AccessDialCode, VIRTCODES.DialCode and CODEMISC.DialCode values,
  ''' and deletes failing CODELIST rows of item types 4, 5 and 6. The CODELIST delete mirrors the
  ''' staged handling of types 1 to 3 in DialCodes_ClearBadLengthChannel. A first delete skips
  ''' MacNum '00-00-00-00-00-00' and flags boxes per MacNum. A second delete removes the rest and,
  ''' if it changed anything, flags boxes through the CodeList device condition.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthOther(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Dim prevchanged As Boolean
    Try
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim lengthstr As String
      Dim allok As Boolean
      Dim sqlcmd As String
      Dim sql As String
      Dim condition As String

      allok = True
      AnyChanged = False

      If CodeLength <= 0 Or CodeLength > 11 Then
        allok = False
      Else
        prevchanged = False
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        ' First, set the box-update flag for all affected boxes
        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} <> '') AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        cmd = "UPDATE {0} SET {1}='' WHERE ({1} <> '') AND ({1} NOT LIKE '" & lengthstr & "')"

        ' HYBRIDPROPS.ACCESSDIALCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "HYBRIDPROPS", "AccessDialCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "HYBRIDPROPS", "AccessDialCode")
        lcmdlist.Add(sql)

        ' VIRTCODES.DIALCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "VIRTCODES", "DialCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "VIRTCODES", "DialCode")
        lcmdlist.Add(sql)

        ' CODEMISC.DIALCODE
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CODEMISC", "DialCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "CODEMISC", "DialCode")
        lcmdlist.Add(sql)

        sqlcmd = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "') AND {4}))"

        cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "') AND (MacNum <> '00-00-00-00-00-00') AND {2}"

        Dim itemtypelist As New List(Of Integer)
        itemtypelist.Add(4)
        itemtypelist.Add(5)
        itemtypelist.Add(6)
        ' The A.-prefixed condition is used only in the flag subquery. It is replaced by the
        ' unprefixed form before the DELETE is built, and that form is reused in the second batch.
        condition = Build_FieldMatchCond("A.ItemType", itemtypelist)

        ' CODELIST.DIALCODE - TYPES 4, 5, and 6
        sql = String.Format(sqlcmd, FixBool(True), BoolCond("UpdateRequired", False), "CODELIST", "DialCode", condition)
        lcmdlist.Add(sql)
        condition = Build_FieldMatchCond("ItemType", itemtypelist)
        sql = String.Format(cmd, "CODELIST", "DialCode", condition)
        lcmdlist.Add(sql)

        If allok Then
          If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
          If prevchanged Then AnyChanged = True
        End If

        If allok Then
          lcmdlist.Clear()
          prevchanged = False

          ' Without the MacNum filter, this removes the rows the first delete skipped.
          cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "') AND {2}"

          ' CODELIST.DIALCODE - TYPES 4, 5, and 6
          sql = String.Format(cmd, "CODELIST", "DialCode", condition)
          lcmdlist.Add(sql)

          If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
          If prevchanged Then
            AnyChanged = True
            If allok AndAlso Not Boxes_SetUpdateRequiredForDevCondition(VoipDeviceInfo.DeviceEnums.DevConditionTypes.CodeList) Then allok = False
          End If
        End If
      End If
      Return allok

    Catch ex As Exception
      Trace.WriteLine(ex.ToString)
    Finally
      If prevchanged Then AnyChanged = True
    End Try

    Return False

  End Function

  ''' <summary>
  ''' Deletes STATICCACHE rows whose DialCode fails the pattern in two steps. First it removes rows
  ''' with any MacNum other than '00-00-00-00-00-00' in a flagged batch. Then it deletes the
  ''' remaining codes one distinct value at a time. Codes removed in the second step are collected
  ''' and passed to Boxes_SetUpdateRequiredForStaticCache. Here prevchanged lives inside the Try and
  ''' there is no Finally; on an exception, allok is set to False and returned.
  ''' </summary>
  Private Function DialCodes_ClearBadLengthPhoneBook(ByVal CodeLength As Integer, ByRef AnyChanged As Boolean) As Boolean
    Dim allok As Boolean
    Try
      Dim sql As String
      Dim prevchanged As Boolean
      Dim statrecord As String
      Dim lengthstr As String
      Dim cmd As String
      Dim lcmdlist As List(Of String)
      Dim changedlist As HashSet(Of String)

      allok = True
      AnyChanged = False
      If CodeLength <= 0 Or CodeLength > 11 Then
        allok = False
      Else
        prevchanged = False
        lcmdlist = New List(Of String)

        lengthstr = DialCodes_GetLengthString(CodeLength)

        sql = "UPDATE BOXES SET UpdateRequired={0} WHERE {1}" &
            " AND (EXISTS (" &
            "SELECT A.MacNum FROM {2} AS A" &
            " WHERE (A.MacNum=BOXES.MacNum) AND (A.{3} NOT LIKE '" & lengthstr & "')))"

        cmd = "DELETE FROM {0} WHERE ({1} NOT LIKE '" & lengthstr & "') AND (MacNum <> '00-00-00-00-00-00')"

        ' STATICCACHE.DIALCODE
        sql = String.Format(sql, FixBool(True), BoolCond("UpdateRequired", False), "STATICCACHE", "DialCode")
        lcmdlist.Add(sql)
        sql = String.Format(cmd, "STATICCACHE", "DialCode")
        lcmdlist.Add(sql)

        If allok Then
          If Not PerformMultiCommands(lcmdlist, prevchanged) Then allok = False
          If prevchanged Then AnyChanged = True
        End If

        If allok Then
          ' Re-reads the distinct codes left after the first delete that still fail the pattern.
          sql = "SELECT DISTINCT DialCode FROM STATICCACHE" &
                " WHERE (DialCode NOT LIKE '" & lengthstr & "')"

          Using dt As DataTable = FillDataTable("STATICCACHE", sql)
            If dt.Rows.Count > 0 Then

              changedlist = New HashSet(Of String)

              sql = "DELETE FROM STATICCACHE" &
                    " WHERE (DialCode=?)"

              ' One parameterised DELETE is reused for every code, and its parameter list is
              ' cleared before each run.
              Using ansi As DbCommand = GetDbCommand(sql)
                For Each dr In dt.Rows
                  statrecord = dr("DialCode")

                  ' Only codes whose length differs from CodeLength are deleted. With CodeLength
                  ' 4, a listed '12345' is removed, while a listed 4-character code stays even
                  ' though it failed the pattern.
                  If statrecord.Length <> CodeLength Then
                    ansi.Parameters.Clear()
                    ansi.Parameters.Add(GetDbParameter("@DialCode", statrecord))
                    ' A delete that affects no row marks the run as failed, but the loop keeps
                    ' going, so later codes are still processed.
                    If PerformCommand(ansi) = 0 Then
                      allok = False
                    Else
                      AnyChanged = True
                      changedlist.Add(statrecord)
                    End If
                  End If
                Next
              End Using

              ' Boxes are flagged only if every delete succeeded and at least one removed a row.
              ' The set holds each removed code once.
              If allok And changedlist.Count > 0 Then
                If Not Boxes_SetUpdateRequiredForStaticCache(changedlist) Then allok = False
              End If

            End If
          End Using
        End If
      End If

      Return allok

    Catch ex As Exception
      allok = False
      Trace.WriteLine(ex.ToString)
    End Try

    Return allok

  End Function

#End Region

End Class
