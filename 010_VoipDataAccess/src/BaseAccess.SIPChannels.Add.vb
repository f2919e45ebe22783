' Reads, writes and prunes the SIP channel configuration tables for devices identified by MacNum,
' as part of the shared BaseAccess data layer. The single deletes, the audio group lookup and the
' cleanup routines build SQL text and run it through the inherited PerformCommand or FillDataTable
' helpers. SIPChannels_AddEdit loads the matching row into a DataTable and lets a command builder
' write it back, while SIPChannels_Add binds each record to one reused parameterized INSERT. Every
' public method catches its own exceptions, writes them to Trace and reports failure through its
' return value instead of throwing. Both cleanup methods process SIPSERVERS, SIPAUDIOGROUPS and
' SIPEXTENSIONS before SIPCHANNELS itself, and the per-device variant also processes SIPCONTROL.
Imports System.Data.Common
Imports System.Data.SQLite
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.DeviceSupport


Partial Public Class BaseAccess
    Inherits AccessHost

#Region "SIPAUDIOGROUPS"


    ''' <summary>
    ''' Deletes a SIPAUDIOGROUPS record.
    ''' </summary>
    ''' <param name="MacNum">The SIPAUDIOGROUPS record's MacNum</param>
    ''' <param name="Channel">The SIPAUDIOGROUPS record's Channel</param>
    ''' <returns>TRUE/FALSE for success/failure</returns>
    ''' <remarks></remarks>
    Public Function SIPAudioGroups_DeleteChnl(ByVal MacNum As String, ByVal Channel As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim cmdStr As String
        Dim RetVal As Integer

        Try
            ' RecsChanged is cleared first so a caller sees False both when the delete matches
            ' nothing and when it throws.
            RecsChanged = False

            ' Only MacNum and Channel are matched, so every audio group row of that channel is
            ' removed, across all of its extensions; MacNum goes through FixString before being
            ' placed between quotes, while Channel is an integer and is written unquoted.
            cmdStr = "DELETE FROM SIPAUDIOGROUPS WHERE " &
                     "(MacNum='" & FixString(MacNum) & "') AND " &
                     "(Channel=" & Channel & ")"

            RetVal = PerformCommand(cmdStr)
            ' PerformCommand's count of affected rows drives RecsChanged; deleting zero rows still
            ' returns True, so the Boolean result only tells whether the statement ran without an
            ' exception.
            If (RetVal > 0) Then RecsChanged = True
            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Deletes a SIPAUDIOGROUPS record.
    ''' </summary>
    ''' <param name="MacNum">The SIPAUDIOGROUPS record's MacNum</param>
    ''' <param name="Channel">The SIPAUDIOGROUPS record's Channel</param>
    ''' <param name="ExtensionNum">The SIPAUDIOGROUPS record's ExtensionNum</param>
    ''' <returns>TRUE/FALSE for success/failure</returns>
    ''' <remarks></remarks>
    Public Function SIPAudioGroups_DeleteExt(ByVal MacNum As String, ByVal Channel As Integer, ByVal ExtensionNum As Integer, ByRef RecsChanged As Boolean) As Boolean
        Dim cmdStr As String
        Dim RetVal As Integer

        Try
            ' Same contract as SIPAudioGroups_DeleteChnl: RecsChanged is False on entry and
            ' becomes True only when at least one row was removed.
            RecsChanged = False

            ' Adding ExtensionNum narrows the delete to one extension's groups and leaves the
            ' channel's other extensions untouched.
            cmdStr = "DELETE FROM SIPAUDIOGROUPS WHERE " &
                     "(MacNum='" & FixString(MacNum) & "') AND " &
                     "(Channel=" & Channel & ") AND " &
                     "(ExtensionNum=" & ExtensionNum & ")"

            RetVal = PerformCommand(cmdStr)
            If (RetVal > 0) Then RecsChanged = True

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    Public Function SIPAudioGroups_GetGroups(ByVal MacNum As String,
    ByVal Channel As Integer, ByVal ExtensionNum As Integer, ByRef AudioGroups As List(Of String)) As Boolean
        Dim cmdStr As String
        Dim TempTable As DataTable
        Dim TempRec As DataRow
        Dim RetVal As Boolean = False

        ' AudioGroups is ByRef and is replaced with a new list rather than filled in place, so the
        ' caller's variable ends up pointing at a fresh list even when the query fails.
        Try
            'clear the group list
            AudioGroups = New List(Of String)
            AudioGroups.Clear()

            ' Results come back sorted by GroupID, so rows holding GroupIDs 7, 2 and 5 produce a
            ' list reading 2, 5, 7.
            cmdStr = "SELECT GroupID FROM SIPAUDIOGROUPS WHERE " &
                     "(MacNum='" & FixString(MacNum) & "') AND " &
                     "(Channel=" & Channel & ") AND " &
                     "(ExtensionNum=" & ExtensionNum & ") " &
                     "ORDER BY GroupID"

            TempTable = FillDataTable("SIPAUDIOGROUPS", cmdStr)

            Using (TempTable)
                ' Each GroupID value is added to the String list through an implicit conversion.
                For Each TempRec In TempTable.Rows
                    AudioGroups.Add(TempRec.Item("GroupID"))
                Next
                ' RetVal becomes True only after every row has been copied; if an exception occurs
                ' midway the method returns False, while the list may already hold the groups read
                ' before the failure.
                RetVal = True
            End Using

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function

#End Region


#Region "SIPCHANNELS"


    ''' <summary>
    ''' This will try to add a SIPCHANNELS record with the specified information. If a
    ''' SIPCHANNELS record already exists with the channel number specified, it will be updated.
    ''' </summary>
    ''' <param name="SIPRec">The SIPCHANNELS data to be added or edited. 
    ''' The Channel cannot be 0</param>
    ''' <returns>TRUE/FALSE for success/failure</returns>
    ''' <remarks></remarks>
    Public Function SIPChannels_AddEdit(ByVal SIPRec As dbSIPChannel) As Boolean
        Dim cmdStr As String
        Dim TempTable As DataTable
        Dim TempRec As DataRow
        Dim RetVal As Boolean = False
        Dim AddRec As Boolean = False

        Try
            ' The lookup uses the pair MacNum plus Channel, and only the first matching row is
            ' edited; no other field of SIPRec affects which row is chosen.
            cmdStr = "SELECT * FROM SIPCHANNELS WHERE " &
                     "(MacNum='" & FixString(SIPRec.MacNum) & "') AND " &
                     "(Channel=" & SIPRec.Channel & ")"

            'Fill the dataTable
            TempTable = New DataTable("SIPCHANNELS")

            Using (TempTable)
                ' The adapter is built from the same SELECT, which lets the command builder below
                ' derive an INSERT or UPDATE for this table.
                Dim TempAdapter = GetDbDataAdapter(cmdStr)
                Using (TempAdapter)

                    'get the table layout and data
                    TempAdapter.FillSchema(TempTable, SchemaType.Source)
                    ' FillSchema gives the table the source column types and key constraints
                    ' before Fill loads any matching row, so the assignments below are made
                    ' against the real column layout.
                    TempAdapter.Fill(TempTable)

                    'new or update?
                    If TempTable.Rows.Count = 0 Then
                        'new
                        AddRec = True
                        'make a new record
                        TempRec = TempTable.NewRow

                        'init the key fields for new records
                        TempRec.Item("MacNum") = SIPRec.MacNum
                        ' Key values are written only on a new row; an existing row already holds
                        ' the MacNum and Channel it was selected by.
                        TempRec.Item("Channel") = SIPRec.Channel

                    Else
                        'update
                        'get the existing data
                        TempRec = TempTable.Rows(0)
                    End If

                    'update the record fields
                    'Key fields do not change

                    TempRec.Item("PhoneNumber") = SIPRec.PhoneNumber
                    TempRec.Item("AutoDestination") = SIPRec.AutoDestination
                    TempRec.Item("SecAutoDestination") = SIPRec.SecAutoDestination
                    TempRec.Item("UserName") = SIPRec.UserName
                    TempRec.Item("Secret") = SIPRec.Secret
                    TempRec.Item("Realm") = SIPRec.Realm
                    TempRec.Item("CIDName") = SIPRec.CIDName
                    TempRec.Item("CIDNumber") = SIPRec.CIDNumber
                    ' ProxyAddress passes through EnsureIPData before it is stored, while every
                    ' other field is copied from SIPRec as is.
                    TempRec.Item("ProxyAddress") = EnsureIPData(SIPRec.ProxyAddress)
                    TempRec.Item("RegisterProxy") = SIPRec.RegisterProxy
                    TempRec.Item("ProxyPort") = SIPRec.ProxyPort
                    TempRec.Item("ProxyPortTLS") = SIPRec.ProxyPortTLS
                    TempRec.Item("SIPPort") = SIPRec.SIPPort
                    TempRec.Item("SIPPortTLS") = SIPRec.SIPPortTLS
                    TempRec.Item("RTPPort") = SIPRec.RTPPort
                    TempRec.Item("VOXSilence") = SIPRec.VOXSilence
                    TempRec.Item("OutboundProxy") = SIPRec.OutboundProxy
                    TempRec.Item("OutboundPort") = SIPRec.OutboundPort
                    TempRec.Item("OutboundPortTLS") = SIPRec.OutboundPortTLS
                    TempRec.Item("Description") = SIPRec.Description
                    TempRec.Item("IdleTimeout") = SIPRec.IdleTimeout
                    TempRec.Item("CallTimer") = SIPRec.CallTimer
                    TempRec.Item("DNSSrv") = SIPRec.DNSSrv
                    TempRec.Item("RelayTone") = SIPRec.RelayTone
                    TempRec.Item("RTPVideoPort") = SIPRec.RTPVideoPort
                    TempRec.Item("RTPVideoPayload") = SIPRec.RTPVideoPayload
                    TempRec.Item("OptionsTimer") = SIPRec.OptionsTimer
                    TempRec.Item("KeepAliveTimer") = SIPRec.KeepAliveTimer
                    TempRec.Item("BusyMessage") = SIPRec.BusyMessage
                    TempRec.Item("VIPChannels") = SIPRec.VIPChannels
                    TempRec.Item("ReqDialCode") = SIPRec.ReqDialCode
                    TempRec.Item("ValidateCert") = SIPRec.ValidateCert
                    TempRec.Item("SRTP") = SIPRec.SRTP
                    TempRec.Item("EncryptMedia") = SIPRec.EncryptMedia
                    TempRec.Item("RingTimeout") = SIPRec.RingTimeout
                    TempRec.Item("SIPRecVol") = SIPRec.SIPRecVol
                    TempRec.Item("SIPXmtVol") = SIPRec.SIPXmtVol

                    'add record to table
                    If AddRec = True Then
                        ' A new row must be attached to the table so its RowState becomes Added;
                        ' an existing row is already in the table and is marked Modified by the
                        ' assignments above.
                        TempTable.Rows.Add(TempRec)
                    End If

                    Dim TempBuilder = GetDbCommandBuilder(TempAdapter)
                    Using (TempBuilder)

                        If AddRec = True Then
                            ' Only the command matching the row's state is generated, since the
                            ' adapter applies InsertCommand to Added rows and UpdateCommand to
                            ' Modified rows.
                            TempAdapter.InsertCommand = TempBuilder.GetInsertCommand()
                        Else
                            TempAdapter.UpdateCommand = TempBuilder.GetUpdateCommand()

                        End If

                        ' RetVal is set only after PerformUpdate returns without an exception, so
                        ' a failed write makes the method return False.
                        PerformUpdate(TempAdapter, TempTable)
                        RetVal = True
                    End Using
                End Using
            End Using
            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return RetVal
        End Try

    End Function


    Public Function SIPChannels_Add(ByVal SIPRecs As List(Of dbSIPChannel)) As Boolean
        Dim cmdStr As String
        Dim RetVal As Boolean = True

        Try
            ' A Nothing or empty list skips all work and still returns True.
            If SIPRecs IsNot Nothing AndAlso SIPRecs.Count > 0 Then

                ' The 39 columns line up with 39 positional ? placeholders, grouped the same way,
                ' so the parameters below must be added in exactly this column order. That order
                ' differs from the assignment order in SIPChannels_AddEdit; for example,
                ' AutoDestination comes after RTPPort here.
                cmdStr = "INSERT INTO SIPCHANNELS " &
                    "([MacNum], [Channel], [PhoneNumber], [UserName], [Secret], [Realm], [CIDName], [CIDNumber], " &
                    "[ProxyAddress], [RegisterProxy], [ProxyPort], [ProxyPortTLS], [SIPPort], [SIPPortTLS], [RTPPort], " &
                    "[AutoDestination], [SecAutoDestination], [VOXSilence], [OutboundProxy], [OutboundPort], [OutboundPortTLS], " &
                    "[Description], [IdleTimeout], [CallTimer], [DNSSrv], [RelayTone], " &
                    "[RTPVideoPort], [RTPVideoPayload], [OptionsTimer], [KeepAliveTimer], [BusyMessage], [VIPChannels], " &
                    "[ReqDialCode], [ValidateCert], [SRTP], [EncryptMedia], [RingTimeout], [SIPRecVol], [SIPXmtVol]) VALUES (" &
                    "?,?,?,?,?,?,?,?," &
                    "?,?,?,?,?,?,?," &
                    "?,?,?,?,?,?," &
                    "?,?,?,?,?," &
                    "?,?,?,?,?,?," &
                    "?,?,?,?,?,?,?)"

                ' One command object serves the whole list, and only its parameter collection is
                ' rebuilt for each record.
                Using cmdObj As DbCommand = GetDbCommand(cmdStr)
                    For Each SIPRec As dbSIPChannel In SIPRecs
                        ' Clearing first keeps the previous record's 39 parameters from piling up
                        ' ahead of the new ones.
                        cmdObj.Parameters.Clear()
                        cmdObj.Parameters.Add(GetDbParameter("@MacNum", SIPRec.MacNum))
                        cmdObj.Parameters.Add(GetDbParameter("@Channel", SIPRec.Channel))
                        cmdObj.Parameters.Add(GetDbParameter("@PhoneNumber", SIPRec.PhoneNumber))
                        cmdObj.Parameters.Add(GetDbParameter("@UserName", SIPRec.UserName))
                        cmdObj.Parameters.Add(GetDbParameter("@Secret", SIPRec.Secret))
                        cmdObj.Parameters.Add(GetDbParameter("@Realm", SIPRec.Realm))
                        cmdObj.Parameters.Add(GetDbParameter("@CIDName", SIPRec.CIDName))
                        cmdObj.Parameters.Add(GetDbParameter("@CIDNumber", SIPRec.CIDNumber))
                        ' ProxyAddress is bound as given, without the EnsureIPData step that
                        ' SIPChannels_AddEdit applies.
                        cmdObj.Parameters.Add(GetDbParameter("@ProxyAddress", SIPRec.ProxyAddress))
                        cmdObj.Parameters.Add(GetDbParameter("@RegisterProxy", SIPRec.RegisterProxy))
                        cmdObj.Parameters.Add(GetDbParameter("@ProxyPort", SIPRec.ProxyPort))
                        cmdObj.Parameters.Add(GetDbParameter("@ProxyPortTLS", SIPRec.ProxyPortTLS))
                        cmdObj.Parameters.Add(GetDbParameter("@SIPPort", SIPRec.SIPPort))
                        cmdObj.Parameters.Add(GetDbParameter("@SIPPortTLS", SIPRec.SIPPortTLS))
                        cmdObj.Parameters.Add(GetDbParameter("@RTPPort", SIPRec.RTPPort))
                        cmdObj.Parameters.Add(GetDbParameter("@AutoDestination", SIPRec.AutoDestination))
                        cmdObj.Parameters.Add(GetDbParameter("@SecAutoDestination", SIPRec.SecAutoDestination))
                        cmdObj.Parameters.Add(GetDbParameter("@VOXSilence", SIPRec.VOXSilence))
                        cmdObj.Parameters.Add(GetDbParameter("@OutboundProxy", SIPRec.OutboundProxy))
                        cmdObj.Parameters.Add(GetDbParameter("@OutboundPort", SIPRec.OutboundPort))
                        cmdObj.Parameters.Add(GetDbParameter("@OutboundPortTLS", SIPRec.OutboundPortTLS))
                        cmdObj.Parameters.Add(GetDbParameter("@Description", SIPRec.Description))
                        cmdObj.Parameters.Add(GetDbParameter("@IdleTimeout", SIPRec.IdleTimeout))
                        cmdObj.Parameters.Add(GetDbParameter("@CallTimer", SIPRec.CallTimer))
                        cmdObj.Parameters.Add(GetDbParameter("@DNSSrv", SIPRec.DNSSrv))
                        cmdObj.Parameters.Add(GetDbParameter("@RelayTone", SIPRec.RelayTone))
                        cmdObj.Parameters.Add(GetDbParameter("@RTPVideoPort", SIPRec.RTPVideoPort))
                        cmdObj.Parameters.Add(GetDbParameter("@RTPVideoPayload", SIPRec.RTPVideoPayload))
                        cmdObj.Parameters.Add(GetDbParameter("@OptionsTimer", SIPRec.OptionsTimer))
                        cmdObj.Parameters.Add(GetDbParameter("@KeepAliveTimer", SIPRec.KeepAliveTimer))
                        cmdObj.Parameters.Add(GetDbParameter("@BusyMessage", SIPRec.BusyMessage))
                        cmdObj.Parameters.Add(GetDbParameter("@VIPChannels", SIPRec.VIPChannels))
                        cmdObj.Parameters.Add(GetDbParameter("@ReqDialCode", SIPRec.ReqDialCode))
                        cmdObj.Parameters.Add(GetDbParameter("@ValidateCert", SIPRec.ValidateCert))
                        cmdObj.Parameters.Add(GetDbParameter("@SRTP", SIPRec.SRTP))
                        cmdObj.Parameters.Add(GetDbParameter("@EncryptMedia", SIPRec.EncryptMedia))
                        cmdObj.Parameters.Add(GetDbParameter("@RingTimeout", SIPRec.RingTimeout))
                        cmdObj.Parameters.Add(GetDbParameter("@SIPRecVol", SIPRec.SIPRecVol))
                        cmdObj.Parameters.Add(GetDbParameter("@SIPXmtVol", SIPRec.SIPXmtVol))

                        ' Any insert that does not report exactly one affected row makes the whole
                        ' call return False, but the loop still goes on with the remaining
                        ' records. An exception instead ends the loop, so earlier records stay
                        ' inserted as far as this method is concerned and the later ones are
                        ' skipped.
                        If PerformCommand(cmdObj) <> 1 Then RetVal = False
                    Next
                End Using

            End If

            Return RetVal

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Cleans the SIPCHANNELS (and related) tables of records that are not needed.
    ''' </summary>
    ''' <returns>Success/failure.</returns>
    ''' <remarks>This should be called after a BOXES record is removed.</remarks>
    Public Function SIPChannels_Clean() As Boolean
        Dim cmdStr As String
        Dim cmdTable As String = ""
        Dim BaseCmd As String
        Dim CondStr As String

        Try
            Dim retval As Boolean = True

            ' DevConds_Build supplies a condition over the BOXES alias B for SIP settings; an
            ' empty result means no condition is available, so nothing is deleted and the method
            ' reports False.
            CondStr = Me.DevConds_Build(New DevConditionParams("B", DevConditionTypes.SIPSettings))
            If (CondStr.Length = 0) Then
                retval = False
            Else
                ' {0} appears twice: once as the table to delete from, and once as the outer row
                ' that the correlated subquery compares to BOXES. Because CondStr becomes part of
                ' the format string, it must contain no braces. A row is removed when no BOXES row
                ' with its MacNum satisfies CondStr, so rows of boxes that still exist but fail
                ' the condition are removed too.
                BaseCmd = "DELETE FROM {0} WHERE " &
                          "(NOT EXISTS (SELECT B.MacNum FROM BOXES AS B WHERE (B.MacNum={0}.MacNum) AND " &
                          CondStr & "))"

                ' The related tables SIPSERVERS, SIPAUDIOGROUPS and SIPEXTENSIONS are cleaned
                ' before SIPCHANNELS itself.
                For i As Integer = 1 To 4
                    Select Case i
                        Case 1
                            cmdTable = "SIPSERVERS"
                        Case 2
                            cmdTable = "SIPAUDIOGROUPS"

                        Case 3
                            cmdTable = "SIPEXTENSIONS"

                        Case 4
                            cmdTable = "SIPCHANNELS"
                    End Select

                    ' For i = 1 this yields DELETE FROM SIPSERVERS WHERE (NOT EXISTS (SELECT
                    ' B.MacNum FROM BOXES AS B WHERE (B.MacNum=SIPSERVERS.MacNum) AND ...)).
                    cmdStr = String.Format(BaseCmd, cmdTable)
                    ' The count of deleted rows is ignored, so the method returns True whether or
                    ' not anything was removed.
                    PerformCommand(cmdStr)
                Next

            End If

            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False


        End Try

    End Function

    ''' <summary>
    ''' Clean the SIPCHANNELS (and related) tables of extra records based on the 
    ''' current number of channels.
    ''' </summary>
    ''' <param name="MacNum"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SIPChannels_CleanExtra(ByVal MacNum As String, ByVal NumChannels As Integer) As Boolean
        Dim cmdStr As String
        Dim cmdTable As String = ""
        Dim retval As Boolean

        Try
            retval = True

            Dim sMacNum As String = FixString(MacNum)
            ' Rows below NumChannels survive: with NumChannels = 4, channels 0 through 3 are kept
            ' and channel 4 and above are deleted, except SIP_TRUNK_CHANNEL, whose rows stay
            ' whatever its number. With NumChannels at 0 or below, every channel row of the device
            ' except the trunk channel's is removed.
            Dim BaseCmd As String

            'note that we cannot delete where 9999 record; that is always kept
            BaseCmd = "DELETE FROM {0} WHERE (MacNum='" & sMacNum & "') AND " &
                      "(Channel >= " & NumChannels & ") AND " &
                      "(Channel <> " & VoipDeviceInfo.DeviceConstants.SIP_TRUNK_CHANNEL & ")"

            ' Unlike SIPChannels_Clean, this loop includes SIPCONTROL; the same MacNum and channel
            ' filter is applied to each of the five tables, with SIPCHANNELS last.
            For i As Integer = 1 To 5
                Select Case i
                    Case 1
                        cmdTable = "SIPSERVERS"
                    Case 2
                        cmdTable = "SIPAUDIOGROUPS"

                    Case 3
                        cmdTable = "SIPEXTENSIONS"

                    Case 4
                        cmdTable = "SIPCONTROL"

                    Case 5
                        cmdTable = "SIPCHANNELS"
                End Select

                cmdStr = String.Format(BaseCmd, cmdTable)
                ' Row counts are ignored. retval turns False only when an exception escapes, and
                ' that exception also stops the remaining tables from being processed.
                PerformCommand(cmdStr)
            Next

        Catch ex As Exception
            retval = False
            Trace.WriteLine(ex.ToString)

        End Try

        Return retval

    End Function


#End Region

End Class
