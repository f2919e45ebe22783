' Holds the shared constants and enumerations for the VoipComm code: codec tag strings and the
' numeric codes for discovery and beacon messages, paging messages and modes, text-page display
' settings, volume handling and audio formats. A member with no explicit value takes the previous
' value plus one, so reordering or inserting members changes the numbers of every member that
' follows.
Namespace VoipComm
    Friend Module CommEnums

        ''' <summary>
        ''' G.711 codec tag
        ''' </summary>
        Public Const G711_CODEC_TAG As String = "G.711"

        ''' <summary>
        ''' G.722 codec tag
        ''' </summary>
        Public Const G722_CODEC_TAG As String = "G.722"

        ''' <summary>
        ''' Discover message Type
        ''' </summary>
        Public Enum DiscoveryTypes
            ''' <summary>
            ''' Later members count on from Unknown: ScanReply is 1, VIPBeacon 2 and ToolBeacon 3.
            ''' </summary>
            Unknown = 0
            ScanReply
            VIPBeacon
            ToolBeacon
        End Enum

        Public Enum NetDiagTypes
            MonitorBoth = 0
            MonitorSetup = 1
            MonitorDebug = 2
            MonitorCustom = 3
        End Enum

        Public Enum BeaconMsgTypes
            VIPDevice = 0
            VIPTool = 1
        End Enum

        Public Enum BeaconCommTypes
            ''' <summary>
            ''' Unknown sits at -1, outside the 0 and 1 used by Broadcast and Multicast.
            ''' </summary>
            Unknown = -1
            Broadcast = 0
            Multicast = 1
        End Enum

        Public Enum PageMsgTypes
            PageUnknown = 0
            AudioPageStart = 1
            AudioPageStop = 2
            TextPageStart = 3
            TextPageStop = 4
        End Enum

        Public Enum PageAckFlags
            None = 0
            Always = 1
            Member = 2
        End Enum

        Public Enum VoipPageModes
            PageSingle = 0
            PageRepeat = 1
            PageContinuous = 2
        End Enum

        Public Enum TextPageTypes
            ''' <summary>
            ''' Numbering starts at 1, so Clock is 2 and no member has the default value 0.
            ''' </summary>
            Text = 1
            Clock
        End Enum

        Public Enum TextPageModes
            ''' <summary>
            ''' Unlisted values run on: Fixed is 32 through OpenRight at 37; 38 and 40 have no
            ''' member, and MoveLeft and Snow follow ScrollLeft as 42 and 43.
            ''' </summary>
            Flicker = 31
            Fixed
            Chessboard
            ScrollDown
            ScrollUp
            OpenLeft
            OpenRight
            ScrollRight = 39
            ScrollLeft = 41
            MoveLeft
            Snow
        End Enum

        Public Enum TextPageStopFlags
            StopDone
            StopNow
        End Enum

        Public Enum TextPageFonts
            Row16 = 60
            Row12 = 62
            Row8 = 63
        End Enum

        Public Enum TextPageColors
            ''' <summary>
            ''' Red is 1 and each following color adds one, up to Blue at 7.
            ''' </summary>
            Red = 1
            Green
            Amber
            White
            Cyan
            Magenta
            Blue
        End Enum

        Public Enum TextPageLayouts
            None = 0
            OneFull
            TwoHoriz
            TwoVertical
            ThreeSplitRight
            ThreeSplitLeft
            ThreeSplitTop
            ThreeSplitBottom
            FourSplitFull
        End Enum

        Public Enum PageVolFlags
            Ignore = 0
            Offset
            Absolute
        End Enum

        Public Enum VolUseFlags
            Ignore = 0
            AbsVol
            StepVol
        End Enum

        Public Enum VolFinalizeFlags
            Ignore
            SaveToFile
            InitFromFile
        End Enum

        Public Enum AudioPageTypes
            Group = 0
            Channel
        End Enum

        ''' <summary>
        ''' Backed by UShort, so each value must fit in 16 unsigned bits.
        ''' </summary>
        Public Enum AudioFormats As UShort
            None = 0
            PCM = 1
            uLaw = 7
        End Enum
    End Module
End Namespace
