Imports System.IO
Imports VoipDataAccess
Imports VoipDataAccess.DataItems
Imports VoipDataAccess.DataSupport
Imports VoipDeviceInfo
Imports Xunit

''' <summary>
''' The Copy Settings screen offers its items by their ItemsToCopy values and hands the chosen set
''' to the BaseAccess copy members. These tests copy with the values the screen offers, on a copy
''' of the default database.
''' </summary>
Public Class CopySettingsTests
    Inherits DefaultDatabaseCopy

    ''' <summary>
    ''' Source and destination keys. Only the SIP test adds a source box; the other tests pass the
    ''' source record in memory.
    ''' </summary>
    Private Const SRC_MAC As String = "00-11-22-33-44-01"
    Private Const DEST_MAC As String = "00-11-22-33-44-02"

    ''' <summary>
    ''' "Secret" (SIPSecret) copies the channel's secret and nothing else; "Access Passcode"
    ''' (SIPPassCode, a SIP control item) leaves the channel's secret alone.
    ''' </summary>
    <Fact>
    Public Sub SipSecretItemCopiesOnlyTheSecret()
        ' UserName and Secret both differ from the destination's. The test can therefore see which
        ' field was copied.
        Dim Src As New dbSIPChannel With {.MacNum = SRC_MAC, .Channel = 0, .UserName = "src", .Secret = "new-secret"}
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = SRC_MAC}))
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = DEST_MAC}))
        Assert.True(m_Access.SIPChannels_AddEdit(Src))
        Assert.True(m_Access.SIPChannels_AddEdit(New dbSIPChannel With {.MacNum = DEST_MAC, .Channel = 0, .UserName = "dest", .Secret = "old"}))
        ' ItemKey uses "mac;item" with ItemNum 0, matching Channel 0 of the destination record.
        Dim Dest As New CopyDestItem With {.ItemKey = DEST_MAC & ";0", .MacNum = DEST_MAC, .ItemNum = 0,
                                           .DevType = DeviceEnums.DeviceTypes.DevStation, .VersObj = New Version(1, 0, 0)}
        Dim Changed, ServerChanged, Skipped As Boolean

        ' With only SIPPassCode chosen, the call succeeds but reports Changed False, and the
        ' destination secret stays "old".
        Assert.True(m_Access.SIPChannels_Copy(Src, Dest, Nothing, New HashSet(Of DeviceEnums.ItemsToCopy) From {DeviceEnums.ItemsToCopy.SIPPassCode},
                                              False, False, False, Changed, ServerChanged, Skipped))
        Assert.False(Changed)

        Assert.True(m_Access.SIPChannels_Copy(Src, Dest, Nothing, New HashSet(Of DeviceEnums.ItemsToCopy) From {DeviceEnums.ItemsToCopy.SIPSecret},
                                              False, False, False, Changed, ServerChanged, Skipped))
        ' With SIPSecret chosen, the secret moves to the destination while UserName stays "dest".
        Assert.True(Changed)
        Dim Result As dbSIPChannel = Nothing
        Assert.True(m_Access.SIPChannels_GetItem(Result, DEST_MAC, 0))
        Assert.Equal("new-secret", Result.Secret)
        Assert.Equal("dest", Result.UserName)
    End Sub

    ''' <summary>
    ''' "Sign Countdown" (SignCountdown) copies every countdown setting, the verbosity among them.
    ''' </summary>
    <Fact>
    Public Sub SignCountdownItemCopiesTheVerbosity()
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = DEST_MAC}))
        Assert.True(m_Access.Countdown_Add(New dbCountdown With {.MacNum = DEST_MAC, .DownVerbosity = 0}))
        ' The destination's features, with SignCD_Main added, are passed to the copy alongside the
        ' chosen items.
        Dim Feats As New FeatureSet(DEST_MAC)
        Feats.Add(DeviceEnums.FeatureTypes.SignCD_Main, 1, True)
        Dim Dest As New CopyDestItem With {.ItemKey = DEST_MAC, .MacNum = DEST_MAC,
                                           .DevType = DeviceEnums.DeviceTypes.DevSign, .VersObj = New Version(1, 0, 0)}
        Dim Changed As Boolean

        ' The source countdown has verbosity 1 against the destination's 0. Reading back 1 shows
        ' the verbosity was copied.
        Assert.True(m_Access.Countdown_CopySettings(New dbCountdown With {.MacNum = SRC_MAC, .DownVerbosity = 1}, Dest, Feats,
                                                    New HashSet(Of DeviceEnums.ItemsToCopy) From {DeviceEnums.ItemsToCopy.SignCountdown}, Changed))
        Assert.True(Changed)
        Dim Result As dbCountdown = Nothing
        Assert.True(m_Access.Countdown_GetItem(DEST_MAC, Result))
        Assert.Equal(1, Result.DownVerbosity)
    End Sub

    ''' <summary>
    ''' "External Input Volume" (ChnlExtRecVol) copies the extended receive volume and leaves the
    ''' extended transmit volume alone.
    ''' </summary>
    <Fact>
    Public Sub ExtRecVolItemCopiesOnlyTheExtRecVol()
        Assert.True(m_Access.Boxes_Add(New dbBox With {.MacNum = DEST_MAC}))
        ' The destination starts at ExtRecVol 1 and ExtXmtVol 2, and the source brings 5 and 6.
        Assert.True(m_Access.Channels_Add(New dbChannel With {.MacNum = DEST_MAC, .Channel = 0, .DialCode = "", .ExtRecVol = 1, .ExtXmtVol = 2}))
        ' Both extended volume features are present. Leaving ExtXmtVol at 2 therefore follows from
        ' the chosen items, not from a missing feature.
        Dim Feats As New FeatureSet(DEST_MAC)
        Feats.Add(DeviceEnums.FeatureTypes.GB_VolumeControls)
        Feats.Add(DeviceEnums.FeatureTypes.GB_ExtRecVol)
        Feats.Add(DeviceEnums.FeatureTypes.GB_ExtXmtVol)
        Dim Dest As New CopyDestItem With {.ItemKey = DEST_MAC & ";0", .MacNum = DEST_MAC, .ItemNum = 0,
                                           .DevType = DeviceEnums.DeviceTypes.DevStation, .VersObj = New Version(1, 0, 0)}
        Dim Changed, VolsChanged, VOXChanged, NewVOX, Skipped As Boolean

        Assert.True(m_Access.Channels_CopySettings(New dbChannel With {.MacNum = SRC_MAC, .ExtRecVol = 5, .ExtXmtVol = 6}, Dest, Feats,
                                                   New HashSet(Of DeviceEnums.ItemsToCopy) From {DeviceEnums.ItemsToCopy.ChnlExtRecVol},
                                                   Changed, VolsChanged, VOXChanged, NewVOX, Skipped))
        Dim Result As dbChannel = Nothing
        Assert.True(m_Access.Channels_GetItem(Result, DEST_MAC, 0))
        ' ExtRecVol takes the source's 5 while ExtXmtVol keeps its 2.
        Assert.Equal(5, Result.ExtRecVol)
        Assert.Equal(2, Result.ExtXmtVol)
    End Sub

End Class
