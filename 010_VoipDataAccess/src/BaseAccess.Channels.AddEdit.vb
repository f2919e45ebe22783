' Copies channel settings between dbChannel records and rows of the CHANNELS table, and stores
' those records in the database. Two private helpers map every column to and from a DataRow.
' Channels_Add inserts records one at a time with a single parameterized command. Channels_AddEdit
' loads the row keyed by MacNum and Channel, fills it with the record, and then inserts or updates
' it through a command builder. Two count queries report whether matching rows exist. Every public
' routine catches its own exceptions, writes them to Trace, and returns a Boolean instead of
' throwing.
Imports System.Data.Common
Imports VoipDataAccess.DataSupport
Imports VoipDataAccess.DataItems

Partial Public Class BaseAccess
    Inherits AccessHost


#Region "Private database specific routines"

    ''' <summary>
    ''' Fills ChannelRec from one CHANNELS row and returns True only if every column converted.
    ''' CStr, CInt and CBool throw on a DBNull column, and some text values cannot be converted
    ''' either. When that happens the catch block returns False, but the fields assigned before the
    ''' failing column keep their new values. A caller must therefore not trust a partly filled
    ''' record when the result is False.
    ''' </summary>
    Private Function Channels_GetRowValues(ByRef dbRow As DataRow, ByRef ChannelRec As dbChannel) As Boolean
        Dim sReturn As Boolean

        Try
            sReturn = False
            ' And evaluates both null checks. If either argument is Nothing, the method returns
            ' False and leaves both objects untouched.
            If dbRow IsNot Nothing And ChannelRec IsNot Nothing Then
                ' DataRow column lookup falls back to a case-insensitive match, so "channel" here
                ' and "Channel" in the setter resolve to the same column.
                ChannelRec.MacNum = CStr(dbRow.Item("MacNum"))
                ChannelRec.Channel = CInt(dbRow.Item("channel"))
                ChannelRec.DialCode = CStr(dbRow.Item("dialcode"))
                ChannelRec.Description = CStr(dbRow.Item("Description"))
                ChannelRec.AutoDestination = CStr(dbRow.Item("autodestination"))
                ChannelRec.SecAutoDestination = CStr(dbRow.Item("secautodestination"))
                ChannelRec.CIDName = CStr(dbRow.Item("cidname"))
                ChannelRec.CIDNumber = CStr(dbRow.Item("cidnumber"))
                ChannelRec.CodecType = CInt(dbRow.Item("codectype"))
                ChannelRec.FwdBusy = CStr(dbRow.Item("fwdbusy"))
                ChannelRec.FwdNoAnswer = CStr(dbRow.Item("fwdnoanswer"))
                ChannelRec.NumRings = CInt(dbRow.Item("numrings"))
                ChannelRec.VOX = CBool(dbRow.Item("vox"))
                ChannelRec.RecVol = CInt(dbRow.Item("recvol"))
                ChannelRec.XmtVol = CInt(dbRow.Item("xmtvol"))
                ChannelRec.PageVol = CInt(dbRow.Item("PageVol"))
                ChannelRec.ExtRecVol = CInt(dbRow.Item("ExtRecVol"))
                ChannelRec.ExtXmtVol = CInt(dbRow.Item("ExtXmtVol"))
                ChannelRec.PrivacyTone = CBool(dbRow.Item("privacytone"))
                ChannelRec.PreAnnounce = CBool(dbRow.Item("PreAnnounce"))
                ChannelRec.DNDOverride = CInt(dbRow.Item("dndoverride"))
                ChannelRec.RingbackTone = CBool(dbRow.Item("RingbackTone"))
                ChannelRec.IncompleteMsg = CBool(dbRow.Item("IncompleteMsg"))
                ChannelRec.AuxInput = CBool(dbRow.Item("AuxInput"))
                ChannelRec.IdleTimeout = CInt(dbRow.Item("IdleTimeout"))
                ChannelRec.CallTimer = CInt(dbRow.Item("CallTimer"))
                ChannelRec.Supervised = CBool(dbRow.Item("Supervised"))
                ChannelRec.OneWayFlag = CBool(dbRow.Item("OneWayFlag"))
                ChannelRec.LineOutFlag = CBool(dbRow.Item("LineOutFlag"))
                ChannelRec.AutoDTMF = CStr(dbRow.Item("AutoDTMF"))
                ChannelRec.AutoAnswer = CBool(dbRow.Item("AutoAnswer"))
                ChannelRec.DisableSpeaker = CBool(dbRow.Item("DisableSpeaker"))
                ChannelRec.HalfDuplex = CBool(dbRow.Item("HalfDuplex"))
                ChannelRec.SupLogMsg = CStr(dbRow.Item("SupLogMsg"))
                ChannelRec.SupRptInterval = CInt(dbRow.Item("SupRptInterval"))
                ChannelRec.SupExtDialCode = CStr(dbRow.Item("SupExtDialCode"))
                ChannelRec.SupTestTime = CStr(dbRow.Item("SupTestTime"))
                ChannelRec.AnalogFailover = CBool(dbRow.Item("AnalogFailover"))
                ChannelRec.NoFwdTimeout = CInt(dbRow.Item("NoFwdTimeout"))
                ChannelRec.RingToneValue = CInt(dbRow.Item("RingToneValue"))
                ' dbRow("DTMFTone") uses the default Item property, so these lines read columns
                ' exactly as the dbRow.Item lines above do.
                ChannelRec.DTMFTone = CBool(dbRow("DTMFTone"))
                ChannelRec.ExtStatusEnabled = CBool(dbRow("ExtStatusEnabled"))
                ChannelRec.ExtStatusBankID = CInt(dbRow("ExtStatusBankID"))
                ChannelRec.StealthEnable = CBool(dbRow("StealthEnable"))
                ChannelRec.StealthPassword = CStr(dbRow("StealthPassword"))
                ChannelRec.RingToneVolume = CInt(dbRow("RingToneVolume"))
                ChannelRec.RingbackVolume = CInt(dbRow("RingbackVolume"))
                ChannelRec.PrivacyVolume = CInt(dbRow("PrivacyVolume"))
                ChannelRec.PreAnnVolume = CInt(dbRow("PreAnnVolume"))
                ChannelRec.AudioStatusEnabled = CBool(dbRow("AudioStatusEnabled"))
                ChannelRec.AudioStatusAddress = CStr(dbRow("AudioStatusAddress"))
                ChannelRec.AudioStatusPort = CInt(dbRow("AudioStatusPort"))
                ChannelRec.AudioStatusExtID = CStr(dbRow("AudioStatusExtID"))
                ChannelRec.DisableCallQueue = CBool(dbRow("DisableCallQueue"))
                ChannelRec.SecondarySpeaker = CBool(dbRow("SecondarySpeaker"))

                ' This line is reached only after all the conversions above have succeeded.
                sReturn = True
            End If
        Catch ex As Exception
            ' The error goes only to trace output, so callers learn of it through the False result
            ' alone.
            Trace.WriteLine(ex.ToString)
        End Try

        Return sReturn
    End Function


    ''' <summary>
    ''' Writes every field of ChannelRec into dbRow, the mirror of Channels_GetRowValues, and
    ''' returns True only if all assignments succeed. The row's table must define each named column
    ''' with a compatible type. Otherwise DataRow throws, the catch block returns False, and the
    ''' columns set before the failure keep their new values.
    ''' </summary>
    Private Function Channels_SetRowValues(ByRef dbRow As DataRow, ByRef ChannelRec As dbChannel) As Boolean
        Dim sReturn As Boolean

        Try
            sReturn = False
            If dbRow IsNot Nothing And ChannelRec IsNot Nothing Then
                ' The key columns MacNum and Channel are written as well. A new row from
                ' Channels_AddEdit gets its key here. An existing row found by that key is
                ' overwritten with the same values.
                dbRow.Item("MacNum") = ChannelRec.MacNum
                dbRow.Item("Channel") = ChannelRec.Channel
                dbRow.Item("dialcode") = ChannelRec.DialCode
                dbRow.Item("Description") = ChannelRec.Description
                dbRow.Item("autodestination") = ChannelRec.AutoDestination
                dbRow.Item("secautodestination") = ChannelRec.SecAutoDestination
                dbRow.Item("cidname") = ChannelRec.CIDName
                dbRow.Item("cidnumber") = ChannelRec.CIDNumber
                dbRow.Item("codectype") = ChannelRec.CodecType
                dbRow.Item("fwdbusy") = ChannelRec.FwdBusy
                dbRow.Item("fwdnoanswer") = ChannelRec.FwdNoAnswer
                dbRow.Item("numrings") = ChannelRec.NumRings
                dbRow.Item("vox") = ChannelRec.VOX
                dbRow.Item("recvol") = ChannelRec.RecVol
                dbRow.Item("xmtvol") = ChannelRec.XmtVol
                dbRow.Item("PageVol") = ChannelRec.PageVol
                dbRow.Item("ExtRecVol") = ChannelRec.ExtRecVol
                dbRow.Item("ExtXmtVol") = ChannelRec.ExtXmtVol
                dbRow.Item("privacytone") = ChannelRec.PrivacyTone
                dbRow.Item("PreAnnounce") = ChannelRec.PreAnnounce
                dbRow.Item("dndoverride") = ChannelRec.DNDOverride
                dbRow.Item("RingbackTone") = ChannelRec.RingbackTone
                dbRow.Item("IncompleteMsg") = ChannelRec.IncompleteMsg
                dbRow.Item("AuxInput") = ChannelRec.AuxInput
                dbRow.Item("IdleTimeout") = ChannelRec.IdleTimeout
                dbRow.Item("CallTimer") = ChannelRec.CallTimer
                dbRow.Item("Supervised") = ChannelRec.Supervised
                dbRow.Item("OneWayFlag") = ChannelRec.OneWayFlag
                dbRow.Item("LineOutFlag") = ChannelRec.LineOutFlag
                dbRow.Item("AutoDTMF") = ChannelRec.AutoDTMF
                dbRow.Item("AutoAnswer") = ChannelRec.AutoAnswer
                dbRow.Item("DisableSpeaker") = ChannelRec.DisableSpeaker
                dbRow.Item("HalfDuplex") = ChannelRec.HalfDuplex
                dbRow.Item("SupLogMsg") = ChannelRec.SupLogMsg
                dbRow.Item("SupRptInterval") = ChannelRec.SupRptInterval
                dbRow.Item("SupExtDialCode") = ChannelRec.SupExtDialCode
                dbRow.Item("SupTestTime") = ChannelRec.SupTestTime
                dbRow.Item("AnalogFailover") = ChannelRec.AnalogFailover
                dbRow.Item("NoFwdTimeout") = ChannelRec.NoFwdTimeout
                dbRow.Item("RingToneValue") = ChannelRec.RingToneValue
                dbRow.Item("DTMFTone") = ChannelRec.DTMFTone
                dbRow.Item("ExtStatusEnabled") = ChannelRec.ExtStatusEnabled
                dbRow.Item("ExtStatusBankID") = ChannelRec.ExtStatusBankID
                dbRow.Item("StealthEnable") = ChannelRec.StealthEnable
                dbRow.Item("StealthPassword") = ChannelRec.StealthPassword
                dbRow.Item("RingToneVolume") = ChannelRec.RingToneVolume
                dbRow.Item("RingbackVolume") = ChannelRec.RingbackVolume
                dbRow.Item("PrivacyVolume") = ChannelRec.PrivacyVolume
                dbRow.Item("PreAnnVolume") = ChannelRec.PreAnnVolume
                dbRow.Item("AudioStatusEnabled") = ChannelRec.AudioStatusEnabled
                dbRow.Item("AudioStatusAddress") = ChannelRec.AudioStatusAddress
                dbRow.Item("AudioStatusPort") = ChannelRec.AudioStatusPort
                dbRow.Item("AudioStatusExtID") = ChannelRec.AudioStatusExtID
                dbRow.Item("DisableCallQueue") = ChannelRec.DisableCallQueue
                dbRow.Item("SecondarySpeaker") = ChannelRec.SecondarySpeaker

                ' This line is reached only if every assignment above succeeded without throwing.
                sReturn = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return sReturn
    End Function

#End Region

#Region "Public database specific routines"

    ''' <summary>
    ''' Wraps a single record in a one-item list and delegates, so single and bulk inserts share one
    ''' insert path. For a Nothing record sReturn keeps its default of False. The list overload, by
    ''' contrast, returns True for a Nothing or empty list.
    ''' </summary>
    Public Function Channels_Add(ChannelRec As dbChannel) As Boolean
        Dim sReturn As Boolean

        Try
            If ChannelRec IsNot Nothing Then
                Dim ChannelRecs As New List(Of dbChannel)
                ChannelRecs.Add(ChannelRec)

                sReturn = Channels_Add(ChannelRecs)
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return sReturn
    End Function


    ''' <summary>
    ''' Inserts each record in list order and returns True only if every insert reports exactly one
    ''' affected row. A failed record sets the result to False, but the loop goes on, and records
    ''' inserted earlier are not removed. An exception ends the loop, so the records after it are
    ''' not attempted. A Nothing or empty list returns True without touching the database.
    ''' </summary>
    Public Function Channels_Add(ChannelRecs As List(Of dbChannel)) As Boolean
        Dim sReturn As Boolean

        Try
            sReturn = True
            If ChannelRecs IsNot Nothing AndAlso ChannelRecs.Count > 0 Then

                ' The values are supplied through ? markers, which bind by position. The order of
                ' the Parameters.Add calls below, not their @ names, must therefore match this
                ' column list. Adding a column means changing the list, the markers and the Add
                ' calls together.
                Dim sSQL As String = "INSERT INTO CHANNELS " &
                   "([MacNum], [Channel], [dialcode], [Description], [autodestination], [secautodestination], [cidname], [cidnumber], [codectype], [fwdbusy], [fwdnoanswer], " &
                   "[numrings], [vox], [recvol], [xmtvol], [PageVol], [ExtRecVol], [ExtXmtVol], [privacytone], [PreAnnounce], [dndoverride], [RingbackTone], [IncompleteMsg], [AuxInput], " &
                   "[IdleTimeout], [CallTimer], [Supervised], [OneWayFlag], [LineOutFlag], [AutoDTMF], [AutoAnswer], [DisableSpeaker], [HalfDuplex], [SupLogMsg], [SupRptInterval], " &
                   "[SupExtDialCode], [SupTestTime], [AnalogFailover], [NoFwdTimeout], [RingToneValue], [DTMFTone], [ExtStatusEnabled], [ExtStatusBankID], [StealthEnable], [StealthPassword], [RingToneVolume], [RingbackVolume], [PrivacyVolume], [PreAnnVolume], [AudioStatusEnabled], [AudioStatusAddress], [AudioStatusPort], [AudioStatusExtID], [DisableCallQueue], [SecondarySpeaker]) " &
                   "VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)"
                ' One command serves every record in the list; only its parameter values change
                ' from one record to the next.
                Using dbCommand As DbCommand = GetDbCommand(sSQL)
                    For Each ChannelRec As dbChannel In ChannelRecs
                        ' The parameters are cleared for each record. Without this, the second
                        ' record would append a second full set of parameters after the first, and
                        ' the extra values would no longer match the markers.
                        dbCommand.Parameters.Clear()

                        dbCommand.Parameters.Add(GetDbParameter("@MacNum", ChannelRec.MacNum))
                        dbCommand.Parameters.Add(GetDbParameter("@Channel", ChannelRec.Channel))
                        dbCommand.Parameters.Add(GetDbParameter("@DialCode", ChannelRec.DialCode))
                        dbCommand.Parameters.Add(GetDbParameter("@Description", ChannelRec.Description))
                        dbCommand.Parameters.Add(GetDbParameter("@AutoDestination", ChannelRec.AutoDestination))
                        dbCommand.Parameters.Add(GetDbParameter("@SecAutoDestination", ChannelRec.SecAutoDestination))
                        dbCommand.Parameters.Add(GetDbParameter("@CIDName", ChannelRec.CIDName))
                        dbCommand.Parameters.Add(GetDbParameter("@CIDNumber", ChannelRec.CIDNumber))
                        dbCommand.Parameters.Add(GetDbParameter("@CodecType", ChannelRec.CodecType))
                        dbCommand.Parameters.Add(GetDbParameter("@FwdBusy", ChannelRec.FwdBusy))
                        dbCommand.Parameters.Add(GetDbParameter("@FwdNoAnswer", ChannelRec.FwdNoAnswer))
                        dbCommand.Parameters.Add(GetDbParameter("@NumRings", ChannelRec.NumRings))
                        dbCommand.Parameters.Add(GetDbParameter("@VOX", ChannelRec.VOX))
                        dbCommand.Parameters.Add(GetDbParameter("@RecVol", ChannelRec.RecVol))
                        dbCommand.Parameters.Add(GetDbParameter("@XmtVol", ChannelRec.XmtVol))
                        dbCommand.Parameters.Add(GetDbParameter("@PageVol", ChannelRec.PageVol))
                        dbCommand.Parameters.Add(GetDbParameter("@ExtRecVol", ChannelRec.ExtRecVol))
                        dbCommand.Parameters.Add(GetDbParameter("@ExtXmtVol", ChannelRec.ExtXmtVol))
                        dbCommand.Parameters.Add(GetDbParameter("@PrivacyTone", ChannelRec.PrivacyTone))
                        dbCommand.Parameters.Add(GetDbParameter("@PreAnnounce", ChannelRec.PreAnnounce))
                        dbCommand.Parameters.Add(GetDbParameter("@DNDOverride", ChannelRec.DNDOverride))
                        dbCommand.Parameters.Add(GetDbParameter("@RingbackTone", ChannelRec.RingbackTone))
                        dbCommand.Parameters.Add(GetDbParameter("@IncompleteMsg", ChannelRec.IncompleteMsg))
                        dbCommand.Parameters.Add(GetDbParameter("@AuxInput", ChannelRec.AuxInput))
                        dbCommand.Parameters.Add(GetDbParameter("@IdleTimeout", ChannelRec.IdleTimeout))
                        dbCommand.Parameters.Add(GetDbParameter("@CallTimer", ChannelRec.CallTimer))
                        dbCommand.Parameters.Add(GetDbParameter("@Supervised", ChannelRec.Supervised))
                        dbCommand.Parameters.Add(GetDbParameter("@OneWayFlag", ChannelRec.OneWayFlag))
                        dbCommand.Parameters.Add(GetDbParameter("@LineOutFlag", ChannelRec.LineOutFlag))
                        dbCommand.Parameters.Add(GetDbParameter("@AutoDTMF", ChannelRec.AutoDTMF))
                        dbCommand.Parameters.Add(GetDbParameter("@AutoAnswer", ChannelRec.AutoAnswer))
                        dbCommand.Parameters.Add(GetDbParameter("@DisableSpeaker", ChannelRec.DisableSpeaker))
                        dbCommand.Parameters.Add(GetDbParameter("@HalfDuplex", ChannelRec.HalfDuplex))
                        dbCommand.Parameters.Add(GetDbParameter("@SupLogMsg", ChannelRec.SupLogMsg))
                        dbCommand.Parameters.Add(GetDbParameter("@SupRptInterval", ChannelRec.SupRptInterval))
                        dbCommand.Parameters.Add(GetDbParameter("@SupExtDialCode", ChannelRec.SupExtDialCode))
                        dbCommand.Parameters.Add(GetDbParameter("@SupTestTime", ChannelRec.SupTestTime))
                        dbCommand.Parameters.Add(GetDbParameter("@AnalogFailover", ChannelRec.AnalogFailover))
                        dbCommand.Parameters.Add(GetDbParameter("@NoFwdTimeout", ChannelRec.NoFwdTimeout))
                        dbCommand.Parameters.Add(GetDbParameter("@RingToneValue", ChannelRec.RingToneValue))
                        dbCommand.Parameters.Add(GetDbParameter("@DTMFTone", ChannelRec.DTMFTone))
                        dbCommand.Parameters.Add(GetDbParameter("@ExtStatusEnabled", ChannelRec.ExtStatusEnabled))
                        dbCommand.Parameters.Add(GetDbParameter("@ExtStatusBankID", ChannelRec.ExtStatusBankID))
                        dbCommand.Parameters.Add(GetDbParameter("@StealthEnable", ChannelRec.StealthEnable))
                        dbCommand.Parameters.Add(GetDbParameter("@StealthPassword", ChannelRec.StealthPassword))
                        dbCommand.Parameters.Add(GetDbParameter("@RingToneVolume", ChannelRec.RingToneVolume))
                        dbCommand.Parameters.Add(GetDbParameter("@RingbackVolume", ChannelRec.RingbackVolume))
                        dbCommand.Parameters.Add(GetDbParameter("@PrivacyVolume", ChannelRec.PrivacyVolume))
                        dbCommand.Parameters.Add(GetDbParameter("@PreAnnVolume", ChannelRec.PreAnnVolume))
                        dbCommand.Parameters.Add(GetDbParameter("@AudioStatusEnabled", ChannelRec.AudioStatusEnabled))
                        dbCommand.Parameters.Add(GetDbParameter("@AudioStatusAddress", ChannelRec.AudioStatusAddress))
                        dbCommand.Parameters.Add(GetDbParameter("@AudioStatusPort", ChannelRec.AudioStatusPort))
                        dbCommand.Parameters.Add(GetDbParameter("@AudioStatusExtID", ChannelRec.AudioStatusExtID))
                        dbCommand.Parameters.Add(GetDbParameter("@DisableCallQueue", ChannelRec.DisableCallQueue))
                        dbCommand.Parameters.Add(GetDbParameter("@SecondarySpeaker", ChannelRec.SecondarySpeaker))

                        ' Any count other than 1, including 0 or a duplicate-row effect, marks the
                        ' whole batch as failed. Later records are still processed.
                        If PerformCommand(dbCommand) <> 1 Then
                            sReturn = False
                        End If
                    Next
                End Using
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            sReturn = False
        End Try

        Return sReturn
    End Function


    ''' <summary>
    ''' Inserts or updates the single CHANNELS row identified by MacNum and Channel, making repeated
    ''' calls with the same key idempotent. Len(Nothing) is 0 in Visual Basic, so a Nothing or empty
    ''' MacNum returns False before any query runs. A Nothing ChannelRec throws at that check and is
    ''' caught as False.
    ''' </summary>
    Public Function Channels_AddEdit(ChannelRec As dbChannel) As Boolean
        Dim sReturn As Boolean
        Try
            sReturn = True
            If Len(ChannelRec.MacNum) = 0 Then
                sReturn = False
            Else
                ' MacNum is passed through FixString before it is placed inside the quoted
                ' literal. Channel is an integer and is concatenated directly. For MacNum "A1" (if
                ' FixString leaves it unchanged) and Channel 3, the text is: SELECT * FROM
                ' CHANNELS WHERE (MacNum='A1') AND (Channel=3).
                Dim sSQL As String = "SELECT * FROM CHANNELS WHERE " &
                                         "(MacNum='" & FixString(ChannelRec.MacNum) & "') AND " &
                                         "(Channel=" & ChannelRec.Channel & ")"
                Dim currRow As DataRow
                Dim bAddRow As Boolean
                Using dtChannels As New DataTable("CHANNELS")
                    Using daChannels As DbDataAdapter = GetDbDataAdapter(sSQL)
                        ' FillSchema runs before Fill so the table gets the source's column types
                        ' and primary key. NewRow needs the column set, and a DbCommandBuilder can
                        ' only generate an update command when the schema identifies a key.
                        daChannels.FillSchema(dtChannels, SchemaType.Source)
                        daChannels.Fill(dtChannels)

                        ' Zero matches means a new row, which stays detached until it is added
                        ' below. If the key somehow matched several rows, only the first would be
                        ' updated.
                        If dtChannels.Rows.Count = 0 Then
                            bAddRow = True
                            currRow = dtChannels.NewRow()
                        Else
                            currRow = dtChannels.Rows(0)
                        End If

                        ' A mapping failure stops the method here, before the command builder is
                        ' created, so nothing is sent to the database.
                        If Channels_SetRowValues(currRow, ChannelRec) = False Then
                            sReturn = False
                        Else
                            ' The command builder derives its INSERT and UPDATE text from the
                            ' adapter's SELECT * query and the loaded schema.
                            Using cbDevices As DbCommandBuilder = GetDbCommandBuilder(daChannels)
                                If bAddRow = True Then
                                    ' Adding the new row gives it the Added state, which the
                                    ' adapter turns into an INSERT. An existing row edited in
                                    ' place has the Modified state instead, which needs the
                                    ' UpdateCommand.
                                    dtChannels.Rows.Add(currRow)
                                    daChannels.InsertCommand = cbDevices.GetInsertCommand
                                Else
                                    daChannels.UpdateCommand = cbDevices.GetUpdateCommand()
                                End If

                                ' PerformUpdate's result is not assigned to sReturn, so only an
                                ' exception thrown along this path turns the return value to
                                ' False.
                                PerformUpdate(daChannels, dtChannels)
                            End Using
                        End If
                    End Using
                End Using
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            sReturn = False
        End Try

        Return sReturn
    End Function


    ''' <summary>
    ''' Returns True when at least one CHANNELS row for the given MacNum has OneWayFlag set.
    ''' BoolCond builds the flag condition, and MacNum goes through FixString as in
    ''' Channels_AddEdit. A query error is caught and also yields False, so False means either no
    ''' such row or a failure.
    ''' </summary>
    Public Function Channels_AnyOneWayFlags(MacNum As String) As Boolean
        Dim sReturn As Boolean

        Try
            sReturn = False

            Dim sSQL As String = "SELECT COUNT(*) FROM CHANNELS " &
                                     "WHERE " & BoolCond("OneWayFlag", True) & " " &
                                     "AND (MacNum='" & FixString(MacNum) & "')"
            ' ExecuteIntQuery returns the COUNT(*) value. For example, a count of 2 gives True,
            ' and a count of 0 leaves the initial False.
            Dim iCount As Integer = ExecuteIntQuery(sSQL)
            If iCount > 0 Then sReturn = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return sReturn
    End Function


    ''' <summary>
    ''' Reports whether the CHANNELS table holds any row at all, regardless of MacNum. As in
    ''' Channels_AnyOneWayFlags, a query error returns False, the same answer as an empty table.
    ''' </summary>
    Public Function Channels_AnyPresent() As Boolean
        Dim sReturn As Boolean

        Try
            sReturn = False

            Dim sSQL As String = "SELECT COUNT(*) FROM CHANNELS"
            ' Any count above zero, for example 1, makes the result True.
            Dim iCount As Integer = ExecuteIntQuery(sSQL)
            If iCount > 0 Then sReturn = True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        Return sReturn
    End Function

#End Region

End Class
