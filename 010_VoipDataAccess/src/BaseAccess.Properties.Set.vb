' Writes device settings into the PROPERTIES table for one device chosen by MacNum, plus two bulk
' operations across boxes in StateLoaded. Most setters and resets add a WHERE guard that matches
' only when the stored value differs from the target. A positive count from PerformCommand then
' tells the caller, through RecsChanged, that a row really changed; these methods return False
' only when an exception is caught and traced. A second group has no guard and no RecsChanged, and
' reports success only when PerformCommand returns exactly 1. Properties_SetFeature must update
' BOXES before PROPERTIES, and Properties_InitInputConfig reuses one parameterized command for
' row-by-row fixes.
Imports System.Data.Common
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VersFuncs
Imports VoipDataAccess.DataSupport.MiscSupport

Partial Public Class BaseAccess
   Inherits AccessHost

#Region "Base Table Handling - PROPERTIES"

   ''' <summary>
   ''' Writes NewValue only into the row whose Fmt24Hour currently holds the opposite value, so
   ''' calling it twice with the same value reports RecsChanged True the first time and False the
   ''' second. The return value means "no exception", not "a row was changed".
   ''' </summary>
   Public Function Properties_SetFmt24Hour(ByVal MacNum As String, ByVal NewValue As Boolean, _
                                           ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         ' Cleared before anything can throw, so a caller reading RecsChanged after a False return
         ' always sees False.
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET Fmt24Hour=" & FixBool(NewValue) & _
                " WHERE " & BoolCond("Fmt24Hour", Not NewValue) & _
                " AND (MacNum='" & FixString(MacNum) & "')"

         ' RecsChanged is set only when PerformCommand returns a count above zero. Because of the
         ' guard, an unknown MacNum and an already matching value both give False here.
         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Puts DisablePageOverride back to False, touching only the row where it is currently True.
   ''' </summary>
   Public Function Properties_ResetDisablePageOverride(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
       Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET DisablePageOverride=" & FixBool(False) & _
            " WHERE " & BoolCond("DisablePageOverride", True) & _
            " AND (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Unlike the other Reset methods that clear a flag, this one sets GMCastActive to True. It
   ''' matches only the row where the flag is currently False.
   ''' </summary>
   Public Function Properties_ResetGMCastActive(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET GMCastActive=" & FixBool(True) & _
                " WHERE " & BoolCond("GMCastActive", False) & _
                " AND (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function


   ''' <summary>
   ''' Resets both page delays in one statement. The OR guard fires when either delay is off its
   ''' default, so a row with only PostDelay changed still counts as changed and gets both columns
   ''' rewritten.
   ''' </summary>
   Public Function Properties_ResetPageDelays(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
            RecsChanged = False

         ' The default constants are concatenated into the SQL text as numbers, so the SET values
         ' and the guard comparisons always agree.
         sSql = "UPDATE PROPERTIES SET PreDelay=" & VoipDeviceInfo.DefaultConstants.DEF_PAGE_DELAY_PRE & ", PostDelay=" & VoipDeviceInfo.DefaultConstants.DEF_PAGE_DELAY_POST & _
                  " WHERE (MacNum='" & FixString(MacNum) & "') AND ((PreDelay <> " & VoipDeviceInfo.DefaultConstants.DEF_PAGE_DELAY_PRE & ") OR (PostDelay <> " & VoipDeviceInfo.DefaultConstants.DEF_PAGE_DELAY_POST & "))"
            If PerformCommand(sSql) > 0 Then RecsChanged = True

            Return True

      Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
      End Try

   End Function

   ''' <summary>
   ''' Puts RelayCtl back to its default constant, guarded by an inequality so RecsChanged reflects
   ''' a real change.
   ''' </summary>
   Public Function Properties_ResetRelayCtl(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET RelayCtl=" & VoipDeviceInfo.DefaultConstants.DEF_RELAY_CTL & _
                " WHERE (RelayCtl <> " & VoipDeviceInfo.DefaultConstants.DEF_RELAY_CTL & _
                ") AND (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Like Properties_ResetGMCastActive, this reset turns SIPActive on, matching only a row where
   ''' it is off.
   ''' </summary>
   Public Function Properties_ResetSIPActive(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET SIPActive=" & FixBool(True) & _
                " WHERE " & BoolCond("SIPActive", False) & _
                " AND (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Clears the SIPTrunk flag. Properties_SetSIPTrunkState is the unguarded counterpart that
   ''' writes either state.
   ''' </summary>
   Public Function Properties_ResetSIPTrunkState(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET SIPTrunk=" & FixBool(False) & _
            " WHERE " & BoolCond("SIPTrunk", True) & _
            " AND (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' The speaker-type default is converted with CInt so an enum default is written as its integer
   ''' value in both SET and WHERE.
   ''' </summary>
   Public Function Properties_ResetSpeakerType(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET SpeakerType=" & CInt(VoipDeviceInfo.DefaultConstants.DEF_SPEAKER_TYPE) & _
                " WHERE (SpeakerType <> " & CInt(VoipDeviceInfo.DefaultConstants.DEF_SPEAKER_TYPE) & ")" & _
                " AND (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Clears the supervision flag and empties its three companion columns together. The row is
   ''' touched if any one of the four still holds a non-reset value, so a leftover log message alone
   ''' is enough to trigger the update.
   ''' </summary>
   Public Function Properties_ResetSupervision(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET GfSupervision=" & FixBool(False) & _
                ", GfSupLogMsg='', GfSupRptInterval=0, GfSupExtDialCode=''" & _
                " WHERE (MacNum='" & FixString(MacNum) & "')" & _
            " AND (" & BoolCond("GfSupervision", True) & _
              " OR (GfSupLogMsg <> '')" & _
              " OR (GfSupRptInterval <> 0)" & _
              " OR (GfSupExtDialCode <> ''))"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Restores HoldTime, Threshold and XmtDelay to their defaults as a group. A difference in any
   ''' one column rewrites all three.
   ''' </summary>
   Public Function Properties_ResetTB(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET HoldTime=" & VoipDeviceInfo.DefaultConstants.DEF_TB_HOLDTIME & _
                        ", Threshold=" & VoipDeviceInfo.DefaultConstants.DEF_TB_THRESHOLD & ", XmtDelay=" & VoipDeviceInfo.DefaultConstants.DEF_TB_XMTDELAY & _
                  " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                  " AND ((HoldTime <> " & VoipDeviceInfo.DefaultConstants.DEF_TB_HOLDTIME & ")" & _
                   " OR (Threshold <> " & VoipDeviceInfo.DefaultConstants.DEF_TB_THRESHOLD & ")" & _
                   " OR (XmtDelay <> " & VoipDeviceInfo.DefaultConstants.DEF_TB_XMTDELAY & "))"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' With ExtendedOnly the guard is "greater than default", so only times above the default are
   ''' pulled down. For a default D, a stored D+3 is reset but D-1 is left alone. Without
   ''' ExtendedOnly any value other than D is reset.
   ''' </summary>
   Public Function Properties_ResetTBDoorTime(ByVal MacNum As String, ByVal ExtendedOnly As Boolean, _
                                         ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET DoorTime=" & VoipDeviceInfo.DefaultConstants.DEF_TB_DOORTIME & _
            " WHERE (MacNum='" & FixString(MacNum) & "')"
         If ExtendedOnly Then
            sSql &= " AND (DoorTime > " & VoipDeviceInfo.DefaultConstants.DEF_TB_DOORTIME & ")"
         Else
            sSql &= " AND (DoorTime <> " & VoipDeviceInfo.DefaultConstants.DEF_TB_DOORTIME & ")"
         End If

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' MacNum appears twice in this statement: once for the PROPERTIES row and once inside the NOT
   ''' EXISTS subquery over RELAYS. Both use the same escaped value so they refer to the same
   ''' device.
   ''' </summary>
   Public Function Properties_ResetTBDoorTimeUnused(ByVal MacNum As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         ' Devices with a FollowDTMF relay keep their DoorTime. Only devices without such a relay
         ' are reset to the default of 5.
         sSql = "UPDATE PROPERTIES SET DoorTime=" & VoipDeviceInfo.DefaultConstants.DEF_TB_DOORTIME & _
            " WHERE (MacNum='" & FixString(MacNum) & "')" & _
            " AND (DoorTime <> " & VoipDeviceInfo.DefaultConstants.DEF_TB_DOORTIME & ")" & _
            " AND (NOT EXISTS (SELECT R.MacNum FROM RELAYS AS R" & _
            " WHERE (R.MacNum='" & FixString(MacNum) & "') AND (R.[function]=" & CInt(RelayFuncsStnd.FollowDTMF) & ")))"

         ' RecsChanged stays False both when DoorTime is already the default and when the device
         ' has a FollowDTMF relay, because neither case matches the WHERE clause.
         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Unguarded setter: it writes both delays whatever they hold now and returns True only if
   ''' PerformCommand reports exactly one row. A missing MacNum gives False, and so would a count
   ''' other than 1.
   ''' </summary>
   Public Function Properties_SetBoxPageDelays(ByVal MacNum As String, _
                                      ByVal PreDelay As Integer, _
                                      ByVal PostDelay As Integer) As Boolean
      Dim sSql As String
         Dim UpdateOK As Boolean

         Try
            ' Set before the Try body can throw, so the Catch returns False.
            UpdateOK = False

            sSql = "UPDATE PROPERTIES SET PreDelay=" & PreDelay & _
                  ", PostDelay=" & PostDelay & _
                  " WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(sSql) = 1 Then UpdateOK = True

            Return UpdateOK

      Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return UpdateOK
      End Try

   End Function

   ''' <summary>
   ''' Same exactly-one-row contract as Properties_SetBoxPageDelays. DoorTime is written as given
   ''' with no range check here.
   ''' </summary>
   Public Function Properties_SetDoorTime(ByVal MacNum As String, ByVal DoorTime As Integer) As Boolean
      Dim sSql As String
      Dim UpdateOK As Boolean

      Try
            UpdateOK = False

            sSql = "UPDATE PROPERTIES SET DoorTime=" & DoorTime & _
            " WHERE MacNum='" & FixString(MacNum) & "'"
            If PerformCommand(sSql) = 1 Then UpdateOK = True

            Return UpdateOK

      Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return UpdateOK
      End Try

   End Function

   ''' <summary>
   ''' Writes both call-status columns together. The row counts as changed when either the enabled
   ''' flag holds the opposite value or the bank ID differs. Example: enabled already True but bank
   ''' 2 and new bank 5 still updates.
   ''' </summary>
   Public Function Properties_SetCallStatus(ByVal MacNum As String, ByVal ExtStatusEnabled As Boolean, _
                                       ByVal ExtStatusBankID As Integer, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET ExtStatusEnabled=" & FixBool(ExtStatusEnabled) & _
            ", ExtStatusBankID=" & ExtStatusBankID & _
            " WHERE (MacNum='" & FixString(MacNum) & "')" & _
            " AND (" & BoolCond("ExtStatusEnabled", Not ExtStatusEnabled) & _
            " OR (ExtStatusBankID <> " & ExtStatusBankID & "))"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Sets GMCastActive or SIPActive to NewState on every PROPERTIES row whose box is in StateLoaded
   ''' and matches the condition for CondType. Boxes about to change are flagged UpdateRequired
   ''' first. Any other CondType, or an empty match condition, runs no SQL and returns False.
   ''' </summary>
   Public Function Properties_SetFeature(ByVal CondType As DevConditionTypes, ByVal NewState As Boolean, _
                                         ByRef AnyChanged As Boolean) As Boolean
      ' Summary above covers the contract. What follows explains why the two UPDATEs run in this
      ' order.
      Dim sSql As String
      Dim UpdateOK As Boolean

      Try
         UpdateOK = False
         AnyChanged = False

         Dim sCondColumn As String = ""
         Dim sMatchCond As String
         ' Only the two feature columns are handled. Any other CondType leaves sCondColumn empty
         ' and skips all SQL.
         Select Case CondType
            Case DevConditionTypes.GMCastActive
               sCondColumn = "GMCastActive"
            Case DevConditionTypes.SIPActive
               sCondColumn = "SIPActive"
         End Select

         If sCondColumn.Length > 0 Then
            ' DevConds_Build supplies a condition on BOXES columns. It is spliced unchanged into
            ' both statements, so both select the same set of boxes.
            sMatchCond = DevConds_Build(New DevConditionParams(CondType))
            If sMatchCond.Length > 0 Then
               'Flag devices with changing software for update if not already
               sSql = "UPDATE BOXES SET UpdateRequired=" & FixBool(True) & _
                      " WHERE " & BoolCond("UpdateRequired", False) & _
                      " AND (ScanState=" & CInt(ScanStates.StateLoaded) & ")" & _
                      " AND " & sMatchCond & _
                      " AND (MacNum IN (SELECT DISTINCT MacNum FROM PROPERTIES" & _
                      " WHERE " & BoolCond(sCondColumn, Not NewState) & "))"
               ' This must run before the PROPERTIES update: its subquery finds boxes whose
               ' PROPERTIES row still holds the old value. If the order were reversed, that
               ' subquery would match nothing and no box would be flagged for update.
               If PerformCommand(sSql) > 0 Then AnyChanged = True

               ' The same old-value guard limits the write to rows that actually change. Either
               ' statement hitting rows sets AnyChanged.
               sSql = "UPDATE PROPERTIES SET " & sCondColumn & "=" & FixBool(NewState) & _
                  " WHERE " & BoolCond(sCondColumn, Not NewState) & _
                  " AND (MacNum IN (SELECT MacNum FROM BOXES WHERE" & _
                  " (ScanState=" & CInt(ScanStates.StateLoaded) & ") AND " & sMatchCond & "))"

               If PerformCommand(sSql) > 0 Then AnyChanged = True

               ' True means both statements ran without throwing, even if neither changed a row.
               UpdateOK = True
            End If
         End If

         Return UpdateOK

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return UpdateOK
      End Try

   End Function

   ''' <summary>
   ''' The guarded setter pattern applies to an integer column: RecsChanged is True only when the
   ''' stored volume differed from PageVol.
   ''' </summary>
   Public Function Properties_SetGlobalPageVol(ByVal MacNum As String, ByVal PageVol As Integer, ByRef RecsChanged As Boolean) As Boolean
       Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET GlobalPageVol=" & PageVol & _
                " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                " AND (GlobalPageVol <> " & PageVol & ")"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Unguarded setter with the exactly-one-row success rule. Properties_InitInputConfig fills the
   ''' same column in bulk.
   ''' </summary>
   Public Function Properties_SetInputConfig(ByVal MacNum As String, ByVal InputConfig As Integer) As Boolean
      Dim sSql As String
         Dim UpdateOK As Boolean

         Try
            UpdateOK = False

            sSql = "UPDATE PROPERTIES SET InputConfig=" & InputConfig & _
            " WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(sSql) = 1 Then UpdateOK = True

            Return UpdateOK

      Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return UpdateOK
      End Try

   End Function

   ''' <summary>
   ''' Only the row holding the opposite MCLoopBlocking value is updated, so RecsChanged reports a
   ''' real toggle.
   ''' </summary>
   Public Function Properties_SetMCLoopBlocking(ByVal MacNum As String, _
                                            ByVal NewValue As Boolean, _
                                            ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET MCLoopBlocking=" & FixBool(NewValue) & _
            " WHERE (MacNum='" & FixString(MacNum) & "')" & _
            " AND " & BoolCond("MCLoopBlocking", Not NewValue)

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Same guarded pattern as Properties_SetGlobalPageVol, for OutputFilter.
   ''' </summary>
   Public Function Properties_SetOutputFilter(ByVal MacNum As String, ByVal OutputFilter As Integer, ByRef RecsChanged As Boolean) As Boolean
       Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET OutputFilter=" & OutputFilter & _
                " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                " AND (OutputFilter <> " & OutputFilter & ")"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   Public Function Properties_SetPosixString(ByVal MacNum As String, ByVal PosixString As String, ByRef RecsChanged As Boolean) As Boolean
       Dim sSql As String

      Try
         RecsChanged = False

         ' Escaped once and reused for both SET and the inequality guard, so the guard compares
         ' against exactly the text that would be stored.
         Dim sNewZone As String = FixString(PosixString)

         sSql = "UPDATE PROPERTIES SET PosixString='" & sNewZone & _
                "' WHERE (MacNum='" & FixString(MacNum) & "')" & _
                " AND (PosixString <> '" & sNewZone & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Same approach as Properties_SetPosixString: the escaped certificate text is both written and
   ''' compared. An identical certificate leaves RecsChanged False.
   ''' </summary>
   Public Function Properties_SetSIPDevCert(ByVal MacNum As String, ByVal SIPDevCert As String, ByRef RecsChanged As Boolean) As Boolean
      Dim sSql As String

      Try
         RecsChanged = False

         Dim sNewCert As String = FixString(SIPDevCert)

         sSql = "UPDATE PROPERTIES SET SIPDevCert='" & sNewCert & _
                "' WHERE (MacNum='" & FixString(MacNum) & "')" & _
                " AND (SIPDevCert <> '" & sNewCert & "')"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Guarded integer setter for SIPTransport.
   ''' </summary>
   Public Function Properties_SetSIPTransport(ByVal MacNum As String, ByVal SIPTransport As Integer, ByRef RecsChanged As Boolean) As Boolean
       Dim sSql As String

      Try
         RecsChanged = False

         sSql = "UPDATE PROPERTIES SET SIPTransport=" & SIPTransport & _
                " WHERE (MacNum='" & FixString(MacNum) & "')" & _
                " AND (SIPTransport <> " & SIPTransport & ")"

         If PerformCommand(sSql) > 0 Then RecsChanged = True

         Return True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try

   End Function

   ''' <summary>
   ''' Writes SIPTrunk whatever its current value and reports success only for a count of exactly
   ''' one.
   ''' </summary>
   Public Function Properties_SetSIPTrunkState(ByVal MacNum As String, ByVal NewState As Boolean) As Boolean
       Dim sSql As String
         Dim UpdateOK As Boolean

      Try
         UpdateOK = False

            sSql = "UPDATE PROPERTIES SET SIPTrunk=" & FixBool(NewState) & _
            " WHERE (MacNum='" & FixString(MacNum) & "')"
            If PerformCommand(sSql) = 1 Then UpdateOK = True

            Return UpdateOK

      Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return UpdateOK
      End Try

   End Function

   Public Function Properties_SetSupervision(ByVal MacNum As String, _
                                      ByVal GfSupervision As Boolean) As Boolean
      ' UpdateOK is never assigned before the Try, so it keeps the Boolean default of False. That
      ' default is what gets returned on an exception or on a count other than 1.
      Dim sSql As String
      Dim UpdateOK As Boolean

      Try
         sSql = "UPDATE PROPERTIES SET GfSupervision=" & _
            FixBool(GfSupervision) & _
            " WHERE (MacNum='" & FixString(MacNum) & "')"

         If PerformCommand(sSql) = 1 Then UpdateOK = True

      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return UpdateOK

   End Function

#End Region

   ''' <summary>
   ''' Fills PROPERTIES.InputConfig for every box in StateLoaded that has a properties row and
   ''' whose type and software version support input config. Returns False if any row's update fails
   ''' or anything throws.
   ''' </summary>
   Public Function Properties_InitInputConfig() As Boolean
      ' Summary above covers the contract. The per-row rules below decide which InputConfig value
      ' wins.
      Dim sMac As String
      Dim DevType As Integer
      Dim TotalInputs As Integer
      Dim SwMajor As Integer
      Dim SwMinor As Integer
      Dim SwBuild As Integer
      Dim SoftwareVersion As Version
      Dim BoxCfg As Integer
      Dim PropCfg As Integer
      Dim InputZeroToolFlag As Integer
      Dim NewCfg As Integer
      Dim sSql As String
      Dim DataTbl As DataTable
      Dim DbRow As DataRow
      Dim Cmd As DbCommand

      Try
         ' Starts as True. A single failed row update turns it False, but the loop carries on with
         ' the rest of the rows.
         Properties_InitInputConfig = True

         ' The correlated subquery returns the ToolFlag of input 0 at the base index. It yields
         ' NULL when the box has no such INPUTS row, which is handled below. The inner join skips
         ' boxes that have no PROPERTIES row.
         sSql = "SELECT B.MacNum, B.DevType, B.Inputs, B.SoftwareMajor, B.SoftwareMinor, B.SoftwareBuild, B.InputConfig," & _
                " P.InputConfig AS " & "PropsConfig, (SELECT I.ToolFlag FROM INPUTS AS I WHERE (I.MacNum=B.MacNum)" & _
                " AND (I.BaseIndex=" & VoipDeviceInfo.DeviceConstants.BASE_INPUT_INDEX & ") AND (I.InputNum=0)) AS ToolFlag" & _
                " FROM BOXES AS B INNER JOIN PROPERTIES AS P ON B.MacNum=P.MacNum" & _
                " WHERE (B.ScanState=" & CInt(ScanStates.StateLoaded) & ") ORDER BY B.MacNum"
         DataTbl = FillDataTable("PROPERTIES", sSql)
         Try
            If DataTbl.Rows.Count > 0 Then
               ' The placeholders are positional "?" markers, so parameters must be added in the
               ' same order as they appear in the text: InputConfig first, then MacNum.
               sSql = "UPDATE PROPERTIES SET InputConfig=? WHERE MacNum=?"
               Cmd = GetDbCommand(sSql)
               Try
                  For Each DbRow In DataTbl.Rows
                     sMac = CStr(DbRow("MacNum"))
                     DevType = CInt(DbRow("DevType"))
                     TotalInputs = CInt(DbRow("Inputs"))
                     SwMajor = CInt(DbRow("SoftwareMajor"))
                     SwMinor = CInt(DbRow("SoftwareMinor"))
                     SwBuild = CInt(DbRow("SoftwareBuild"))
                     BoxCfg = CInt(DbRow("InputConfig"))
                     PropCfg = CInt(DbRow("PropsConfig"))
                     ' Defaults to the stored value, so a row is rewritten only when one of the
                     ' rules below picks something different.
                     NewCfg = PropCfg
                     ' A missing input-0 row is treated as Unknown, which keeps the ToolFlag rule
                     ' from firing.
                     If IsDBNull(DbRow("ToolFlag")) Then
                        InputZeroToolFlag = InputConfigs.Unknown
                     Else
                        InputZeroToolFlag = CInt(DbRow("ToolFlag"))
                     End If
                     SoftwareVersion = BuildVersion(SwMajor, SwMinor, SwBuild)

                     ' Boxes of an invalid type, or whose software version lacks the
                     ' UseInputConfig feature, are skipped entirely and keep their PROPERTIES
                     ' value.
                     If DEVINFO.IsValidDevice(DevType) AndAlso _
                        DEVINFO.Item(DevType).UseInputConfig.HasFeature(SoftwareVersion) Then
                        ' If the box reports UserDefined, the PROPERTIES value is filled from
                        ' input 0's ToolFlag only when it is still Unknown, the box has inputs,
                        ' and the flag is a concrete config. Example: box UserDefined, props
                        ' Unknown, 4 inputs, and ToolFlag neither Unknown nor UserDefined gives
                        ' NewCfg = ToolFlag. The same case with 0 inputs keeps Unknown.
                        If (BoxCfg = InputConfigs.UserDefined) Then
                           If ((PropCfg = InputConfigs.Unknown) And (TotalInputs > 0)) AndAlso _
                              ((InputZeroToolFlag <> InputConfigs.Unknown) And (InputZeroToolFlag <> InputConfigs.UserDefined)) Then
                              NewCfg = InputZeroToolFlag
                           End If
                        Else
                           ' Any other box value is authoritative and overwrites a differing
                           ' PROPERTIES value.
                           If (PropCfg <> BoxCfg) Then NewCfg = BoxCfg
                        End If
                        If (PropCfg <> NewCfg) Then
                           ' Clearing is required because the same command object is reused for
                           ' every row. Without it, parameters would pile up across iterations.
                           Cmd.Parameters.Clear()
                           Cmd.Parameters.Add(GetDbParameter("@InputConfig", NewCfg))
                           Cmd.Parameters.Add(GetDbParameter("@MacNum", sMac))
                           If PerformCommand(Cmd) <> 1 Then Properties_InitInputConfig = False
                        End If
                     End If


                  Next DbRow
               Finally
                  ' Disposed in Finally so the command is released even if a row conversion throws
                  ' partway through the loop.
                  If Cmd IsNot Nothing Then Cmd.Dispose()
               End Try
            End If
         Finally
            If DataTbl IsNot Nothing Then DataTbl.Dispose()
         End Try

      Catch ex As Exception
         ' Covers failures anywhere, including CInt on a NULL column in the SELECT result. Rows
         ' updated before the exception stay written.
         Properties_InitInputConfig = False
         Trace.WriteLine(ex.ToString)
      End Try

   End Function

End Class
