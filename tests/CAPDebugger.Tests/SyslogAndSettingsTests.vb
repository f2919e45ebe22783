Imports System.Net
Imports System.Reflection
Imports System.Text
Imports CAPDebugger
Imports CAPDebugger.Syslog
Imports Xunit

Public Class SyslogAndSettingsTests

    ''' <summary>
    ''' Each test instance has its own receiver, so filter fields set by one test do not carry over.
    ''' </summary>
    Private ReadOnly m_Syslog As New clsSyslog

    Public Sub New()
        ErrorLog = New clsLogWriter
    End Sub

    ''' <summary>
    ''' Hands one datagram to the receiver's parser (as its processing thread does) and returns the
    ''' message it raised, or Nothing.
    ''' </summary>
    Private Function Parse(Text As String) As clsSyslogMsg
        Dim Got As clsSyslogMsg = Nothing
        ' Got stays Nothing when the parser raises no event, which is how a dropped line shows up
        ' as Null.
        Dim Handler As clsSyslog.SyslogPresentEventHandler = Sub(s, e) Got = e.SyslogMsg
        ' The private nested record type is filled by reflection so the parser can run without a
        ' socket or thread.
        Dim RecType As Type = GetType(clsSyslog).GetNestedType("clsMsgReceived", BindingFlags.NonPublic)
        Dim Rec As Object = Activator.CreateInstance(RecType)
        RecType.GetProperty("MsgPacket").SetValue(Rec, Encoding.ASCII.GetBytes(Text))
        RecType.GetProperty("MsgSource").SetValue(Rec, New IPEndPoint(IPAddress.Loopback, 514))
        RecType.GetProperty("MsgDateTime").SetValue(Rec, Now)
        ' The handler is attached only for this one parse, so it catches only this datagram's
        ' message.
        AddHandler m_Syslog.SyslogPresent, Handler
        GetType(clsSyslog).GetMethod("ParseSyslogMsg", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(m_Syslog, {Rec})
        RemoveHandler m_Syslog.SyslogPresent, Handler
        Return Got
    End Function

    Private Sub SetFilters()
        ' The private filter fields are set directly: only device syslog tags are allowed, and
        ' only facility LocalUse4.
        GetType(clsSyslog).GetField("m_TagFilter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m_Syslog, New clsDeviceInfo().GetAllSyslogTags)
        GetType(clsSyslog).GetField("m_FacilityFilter", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(m_Syslog, New HashSet(Of FACILITY_TYPES) From {FACILITY_TYPES.LocalUse4})
    End Sub

    <Fact>
    Public Sub DeviceLineSplitsIntoCapFieldsWithItsSeverity()
        SetFilters()
        m_Syslog.UseFilters = True
        ' By syslog PRI rules, 163 splits into facility 163 \ 8 = 20 (local4) and severity 163 Mod
        ' 8 = 3 (Error).
        Dim Msg As clsSyslogMsg = Parse("<163>Dec 15 05:20:00 lobby PAGE: Alert-2026-000123|42|alert started")

        Assert.Equal(SEVERITY_TYPES.Error, CType(Msg.Severity, SEVERITY_TYPES))
        Assert.Equal(FACILITY_TYPES.LocalUse4, CType(Msg.Facility, FACILITY_TYPES))
        Assert.Equal("lobby", Msg.Hostname)
        Assert.Equal("127.0.0.1", Msg.SourceIP)
        Assert.Equal("Alert-2026-000123", Msg.CapID)
        ' The expected short form keeps "Alert-" and the last six characters of the CAP ID.
        Assert.Equal("Alert-...000123", Msg.ShortCapID)
        Assert.Equal(42, Msg.MessageID)
        Assert.Equal("alert started", Msg.MessageText)
        Assert.Equal("Dec 15 05:20:00", Msg.TimeStamp)
        ' PRI 164 is also local4, with severity 164 Mod 8 = 4, Warning.
        Assert.Equal(SEVERITY_TYPES.Warning, CType(Parse("<164>Dec 15 05:20:01 lobby PAGE: A|1|low volume").Severity, SEVERITY_TYPES))
    End Sub

    <Fact>
    Public Sub FiltersDropOtherTagsAndFacilitiesUntilCaptureAll()
        SetFilters()
        m_Syslog.UseFilters = True
        ' The facility is right but sshd is not a device tag, so the line is dropped.
        Assert.Null(Parse("<163>Dec 15 05:20:00 pc sshd: A|1|text"))
        ' PRI 131 is facility 16 (local0), which the facility filter drops even though the tag is
        ' a device tag.
        Assert.Null(Parse("<131>Dec 15 05:20:00 lobby PAGE: A|1|text"))

        ' Capture ALL: any line is taken, and only device tags are split into CAP fields.
        m_Syslog.UseFilters = False
        Dim Msg As clsSyslogMsg = Parse("<131>Dec 15 05:20:00 pc sshd: A|1|text")
        ' With filters off, a non-device tag keeps its whole text and no CAP fields are split out.
        Assert.Equal("A|1|text", Msg.MessageText)
        Assert.Equal("", Msg.CapID)
        Assert.Null(Parse("not a syslog line"))
        ' PRI 1234 is beyond 191, the largest valid syslog priority (23 * 8 + 7), so no message is
        ' raised.
        Assert.Null(Parse("<1234>Dec 15 05:20:00 pc sshd: text"))
    End Sub

    <Fact>
    Public Sub TimestampIsReadUnderAnArabicCulture()
        Dim Saved As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' ar-SA's default calendar is not Gregorian and its month names are not English, so
            ' the English month and Gregorian date must be read some other way than through the
            ' current culture.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("ar-SA")
            Dim Msg As clsSyslogMsg = Parse("<163>Dec 15 05:20:00 lobby PAGE: A|1|text")
            Assert.NotNull(Msg)
            ' The syslog timestamp carries no year, so the current year is expected.
            Assert.Equal(New Date(Now.Year, 12, 15, 5, 20, 0), Msg.TimeValue)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Saved
        End Try
    End Sub

    <Fact>
    Public Sub SettingsTakePorts1024To65535AndMulticast224_0_1_0To239()
        ' Ports below 1024 are refused, the upper limit is 65535, and any non-digit character
        ' makes the value invalid.
        Assert.False(ValidPort("1023"))
        Assert.True(ValidPort("1024"))
        Assert.True(ValidPort("65535"))
        Assert.False(ValidPort("65536"))
        Assert.False(ValidPort("4097a"))
        ' Addresses in 224.0.0.x are refused and 240 is outside the multicast range. An address
        ' with only three parts fails as well.
        Assert.False(ValidMulticast("224.0.0.255"))
        Assert.True(ValidMulticast("224.0.1.0"))
        Assert.True(ValidMulticast("239.255.255.255"))
        Assert.False(ValidMulticast("240.0.0.1"))
        Assert.False(ValidMulticast("239.1.1"))
    End Sub

End Class
