Imports System.Net
Imports System.Text

Namespace VoipComm
''' <summary>
''' The framing of the UDP control messages that clsUDPComm and clsUDPAudio exchange with the
''' devices: a 64-byte ASCII header "ID,Version,CallID,Hop,Channel" ended by a null and padded
''' with zeros, then the data fields separated by commas and ended by a null. The fields are read
''' by position, except trailing fields of the form "name=value", which are extension values (for
''' example "groupid=..."). An encrypted message is this whole packet wrapped by VoipEncryptor.
''' </summary>
Friend Class VoipPacket

#Region "Message IDs"
    Public Const MSG_SCAN As String = "490"
    Public Const MSG_SCAN_REPLY As String = "491"
    Public Const MSG_ACK As String = "492"
    Public Const MSG_VIP_BEACON As String = "493"
    Public Const MSG_TOOL_BEACON As String = "494"
    Public Const MSG_RESET As String = "495"
    Public Const MSG_SET_IPDATA As String = "496"
    Public Const MSG_SET_PASSWD As String = "497"
    Public Const MSG_GET_DATETIME As String = "500"
    Public Const MSG_SET_DATETIME As String = "501"
    Public Const MSG_NTP_SYNCH As String = "502"
    Public Const MSG_DATETIME_RESP As String = "503"
    Public Const MSG_VOL_ADJUST As String = "510"
    Public Const MSG_VOL_FINALIZE As String = "511"
    Public Const MSG_VOL_RESP As String = "512"
    Public Const MSG_SYSLOG_CLEAR As String = "520"
    Public Const MSG_SYSLOG_HISTORY As String = "521"
    Public Const MSG_TEST_EMAIL As String = "530"
    Public Const MSG_AUDIO_PAGE_START As String = "600"
    Public Const MSG_AUDIO_PAGE_STOP As String = "601"
    Public Const MSG_TEXT_PAGE_START As String = "602"
    Public Const MSG_TEXT_PAGE_STOP As String = "603"
#End Region

#Region "Constants"
    Public Const HEADER_SIZE As Integer = 64
    Public Const DEF_CALL_ID As String = "0"
    Public Const DEF_HOP_COUNTER As Integer = 128
    ''' <summary>
    ''' Dates and times travel as local time in this invariant form.
    ''' </summary>
    Public Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm:ss"
    Private Const NUM_HEADER_VALS As Integer = 5
    Private Const NUM_AREA_VALS As Integer = 5
#End Region

#Region "Properties of a received packet"
    Public Property PacketID As String = ""
    Public Property VersNum As String = ""
    Public Property CallID As String = ""
    Public Property HopCounter As String = ""
    Public Property Channel As Integer = 0
    Public Property DataValues As String() = New String() {}
    Public Property ExtValues As New Dictionary(Of String, String)
    Public Property Source As IPEndPoint = Nothing
    ''' <summary>
    ''' The encryption group of the wrapper the packet came in, "" when it came in the clear.
    ''' </summary>
    Public Property GroupID As String = ""
#End Region

#Region "Build and parse"
    Public Shared Function Build(ByVal MsgID As String, ByVal CallID As String, ByVal Channel As Integer,
                                 ByVal Values As IEnumerable(Of String)) As Byte()
        Dim HdrBytes() As Byte
        Dim DataBytes() As Byte
        Dim FullBytes() As Byte

        If String.IsNullOrEmpty(CallID) Then CallID = DEF_CALL_ID
        HdrBytes = Encoding.ASCII.GetBytes(String.Format("{0},0,{1},{2},{3}", MsgID, CallID, DEF_HOP_COUNTER, Channel) & vbNullChar)
        ReDim Preserve HdrBytes(HEADER_SIZE - 1)
        DataBytes = Encoding.ASCII.GetBytes(String.Join(",", Values) & vbNullChar)
        ReDim FullBytes(HEADER_SIZE + DataBytes.Length - 1)
        Array.Copy(HdrBytes, 0, FullBytes, 0, HEADER_SIZE)
        Array.Copy(DataBytes, 0, FullBytes, HEADER_SIZE, DataBytes.Length)
        Return FullBytes
    End Function

    ''' <summary>
    ''' Returns Nothing for anything that is not a clear packet with a full header.
    ''' </summary>
    Public Shared Function Parse(ByVal MsgBytes() As Byte, ByVal Source As IPEndPoint) As VoipPacket
        Dim Pkt As VoipPacket = Nothing
        Dim HdrText As String
        Dim DataText As String
        Dim HdrVals() As String
        Dim NullPos As Integer
        Dim Positional As New List(Of String)

        Try
            If (MsgBytes IsNot Nothing) AndAlso (MsgBytes.Length > 0) Then
                HdrText = Encoding.ASCII.GetString(MsgBytes, 0, Math.Min(HEADER_SIZE, MsgBytes.Length))
                NullPos = HdrText.IndexOf(vbNullChar)
                If NullPos >= 0 Then HdrText = HdrText.Substring(0, NullPos)
                HdrVals = HdrText.Split(","c)
                If HdrVals.Length >= NUM_HEADER_VALS Then
                    Pkt = New VoipPacket
                    Pkt.PacketID = Trim(HdrVals(0))
                    Pkt.VersNum = Trim(HdrVals(1))
                    Pkt.CallID = Trim(HdrVals(2))
                    Pkt.HopCounter = Trim(HdrVals(3))
                    Pkt.Channel = CInt(Val(HdrVals(4)))
                    Pkt.Source = Source

                    If MsgBytes.Length > HEADER_SIZE Then
                        DataText = Encoding.ASCII.GetString(MsgBytes, HEADER_SIZE, MsgBytes.Length - HEADER_SIZE)
                        NullPos = DataText.IndexOf(vbNullChar)
                        If NullPos >= 0 Then DataText = DataText.Substring(0, NullPos)
                        If DataText.Length > 0 Then
                            Positional.AddRange(DataText.Split(","c))
                            'the extension values follow the positional ones
                            Do While (Positional.Count > 0) AndAlso IsExtValue(Positional(Positional.Count - 1))
                                Dim Value As String = Positional(Positional.Count - 1)
                                NullPos = Value.IndexOf("="c)
                                Pkt.ExtValues(Value.Substring(0, NullPos).ToLower) = Value.Substring(NullPos + 1)
                                Positional.RemoveAt(Positional.Count - 1)
                            Loop
                        End If
                    End If
                    Pkt.DataValues = Positional.ToArray
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Pkt = Nothing
        End Try

        Return Pkt
    End Function

    ''' <summary>
    ''' "name=value" where the name is a letter followed by letters or digits.
    ''' </summary>
    Private Shared Function IsExtValue(ByVal Value As String) As Boolean
        Dim EqPos As Integer = Value.IndexOf("="c)
        If EqPos < 1 OrElse Not Char.IsLetter(Value(0)) Then Return False
        For ndx As Integer = 1 To EqPos - 1
            If Not Char.IsLetterOrDigit(Value(ndx)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>
    ''' The field at Index, trimmed, or "" when the packet has fewer fields.
    ''' </summary>
    Public Function GetValue(ByVal Index As Integer) As String
        If (Index >= 0) AndAlso (Index < DataValues.Length) Then
            Return Trim(DataValues(Index))
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' The packet is an encrypted wrapper when its header begins with the encryption message ID.
    ''' </summary>
    Public Shared Function IsEncrypted(ByVal MsgBytes() As Byte) As Boolean
        Dim Prefix As String = VoipEncryptor.ENCRYPT_MSG_ID & ","
        If (MsgBytes Is Nothing) OrElse (MsgBytes.Length < Prefix.Length) Then Return False
        Return Encoding.ASCII.GetString(MsgBytes, 0, Prefix.Length) = Prefix
    End Function
#End Region

#Region "Paging messages"
    ''' <summary>
    ''' Audio page start and stop: group, priority, codec tag, SSRC, number of groups, then (start
    ''' only) acknowledge flag, volume flag, volume value and, when the page uses an alternate
    ''' audio address, that address and port.
    ''' </summary>
    Public Shared Function BuildAudioPageValues(ByVal IsStart As Boolean, ByVal GroupID As String, ByVal NumGroups As Integer,
                                                ByVal CodecTag As String, ByVal SSRC As UInt32, ByVal PageInfo As AudioPageInfo,
                                                ByVal AudioAddr As String, ByVal AudioPort As Integer) As List(Of String)
        Dim Values As New List(Of String)
        Values.Add(GroupID)
        Values.Add(CStr(PageInfo.Priority))
        Values.Add(CodecTag)
        Values.Add(CStr(SSRC))
        Values.Add(CStr(NumGroups))
        If IsStart Then
            Values.Add(CStr(CInt(PageInfo.AckFlag)))
            Values.Add(CStr(CInt(PageInfo.VolumeFlag)))
            Values.Add(CStr(PageInfo.VolumeValue))
            If Not String.IsNullOrWhiteSpace(AudioAddr) Then
                Values.Add(AudioAddr)
                Values.Add(CStr(AudioPort))
            End If
        End If
        Return Values
    End Function

    ''' <summary>
    ''' Text page start: group, priority, number of groups, layout, stop flag, page time, page
    ''' count, number of areas, then type, color, font, mode and text of each area (the text is
    ''' URI-escaped so that commas in it survive). Text page stop: group, priority, number of
    ''' groups, stop flag.
    ''' </summary>
    Public Shared Function BuildTextPageValues(ByVal IsStart As Boolean, ByVal GroupID As String, ByVal Priority As Integer,
                                               ByVal NumGroups As Integer, ByVal Text As TextPageSettings) As List(Of String)
        Dim Values As New List(Of String)
        Values.Add(GroupID)
        Values.Add(CStr(Priority))
        Values.Add(CStr(NumGroups))
        If IsStart Then
            Values.Add(CStr(CInt(Text.Layout)))
            Values.Add(CStr(CInt(Text.StopFlag)))
            Values.Add(Text.PageTime.ToString(Globalization.CultureInfo.InvariantCulture))
            Values.Add(CStr(Text.PageCount))
            Values.Add(CStr(Text.AreaValues.Count))
            For Each Area As TextPageArea In Text.AreaValues
                Values.Add(CStr(CInt(Area.AreaType)))
                Values.Add(CStr(CInt(Area.AreaColor)))
                Values.Add(CStr(CInt(Area.AreaFont)))
                Values.Add(CStr(CInt(Area.AreaMode)))
                Values.Add(Uri.EscapeDataString(If(Area.AreaText, "")))
            Next
        Else
            Values.Add(CStr(CInt(Text.StopFlag)))
        End If
        Return Values
    End Function

    ''' <summary>
    ''' Turns a received paging message into a VoipPageItem; Nothing for any other message.
    ''' </summary>
    Public Function GetPageItem() As VoipPageItem
        Dim Item As New VoipPageItem
        Dim NumAreas As Integer
        Dim Area As TextPageArea
        Dim ndx As Integer

        Item.PageDateTime = Date.Now
        If Source IsNot Nothing Then Item.SourceIP = Source.Address.ToString
        Item.GroupID = GetValue(0)
        Item.Priority = CInt(Val(GetValue(1)))

        Select Case PacketID
            Case MSG_AUDIO_PAGE_START, MSG_AUDIO_PAGE_STOP
                Item.MsgType = If(PacketID = MSG_AUDIO_PAGE_START, CommEnums.PageMsgTypes.AudioPageStart, CommEnums.PageMsgTypes.AudioPageStop)
                Item.CodecTag = GetValue(2)
                Item.SSRC_String = GetValue(3)
                Item.NumGroups = CInt(Val(GetValue(4)))

            Case MSG_TEXT_PAGE_START
                Item.MsgType = CommEnums.PageMsgTypes.TextPageStart
                Item.NumGroups = CInt(Val(GetValue(2)))
                Item.TextSettings = New TextPageSettings
                With Item.TextSettings
                    .Layout = CType(CInt(Val(GetValue(3))), CommEnums.TextPageLayouts)
                    .StopFlag = CType(CInt(Val(GetValue(4))), CommEnums.TextPageStopFlags)
                    .PageTime = Val(GetValue(5))
                    .PageCount = CInt(Val(GetValue(6)))
                    NumAreas = CInt(Val(GetValue(7)))
                    For ndx = 0 To NumAreas - 1
                        Area = New TextPageArea
                        Area.AreaType = CType(CInt(Val(GetValue(8 + ndx * NUM_AREA_VALS))), CommEnums.TextPageTypes)
                        Area.AreaColor = CType(CInt(Val(GetValue(9 + ndx * NUM_AREA_VALS))), CommEnums.TextPageColors)
                        Area.AreaFont = CType(CInt(Val(GetValue(10 + ndx * NUM_AREA_VALS))), CommEnums.TextPageFonts)
                        Area.AreaMode = CType(CInt(Val(GetValue(11 + ndx * NUM_AREA_VALS))), CommEnums.TextPageModes)
                        Area.AreaText = Uri.UnescapeDataString(GetValue(12 + ndx * NUM_AREA_VALS))
                        .AreaValues.Add(Area)
                    Next
                End With

            Case MSG_TEXT_PAGE_STOP
                Item.MsgType = CommEnums.PageMsgTypes.TextPageStop
                Item.NumGroups = CInt(Val(GetValue(2)))

            Case Else
                Item = Nothing
        End Select

        Return Item
    End Function
#End Region

End Class
End Namespace
