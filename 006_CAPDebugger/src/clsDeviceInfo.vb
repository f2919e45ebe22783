Option Strict On
Option Explicit On
Option Infer On

Imports System.Text.RegularExpressions

''' <summary>
''' The device types this tool knows, as numbered in the beacon's device type field, with the text
''' shown in the Type column and the syslog tag each type writes its debug lines under. The text
''' and the tag are both built from the type's name: "DevOWSpkrPlusIC" shows as "OW Spkr Plus IC"
''' and tags its lines "OWSPKRPLUSIC".
''' </summary>
Friend Class clsDeviceInfo

    '----- Device types, in the numbering the devices report -----
    Friend Enum DEVICE_TYPES
        DevPage
        DevStation
        DevTrunk
        DevOWSpkr
        DevTBSpkr
        DevTieLine
        DevIOUnit
        DevFeatureServer
        DevPagingServer
        DevAppServer
        DevDistrict
        DevSoftPage
        DevGeneric
        DevNortelStn
        DevNortelTrunk
        DevCisco
        DevDigitalClock
        DevAnalogClock
        DevSpkrPlus
        DevVCSHybrid
        DevTBGateway
        DevVEM
        DevAppServerPro
        DevRouter
        DevELaunch
        DevRGM
        DevAEM
        DevPhoneServer
        DevSign
        DevClockCtrl
        DevPageIC
        DevSpkrPlusIC
        DevMailServer
        DevOWSpkrPlus
        DevOWSpkrPlusIC
        DevEmergTower
        DevVCSAdmin
        DevPageAmped
        DevSignIC
        DevSignSpkr
        DevSignSpkrIC
        DevVideoDoor
        DevVCSExpand
        DevCCServer
        DevSerialGW
        DevStrobe
        DevStnPgCtl
        DevVAlert
        DevEmergTowerIC
        DevIPConsole
        DevSipCtl
        DevRCA
        DevTLI
        DevDualSignSpkr
        DevClockGW
        DevIPHeadend
        DevOWSignSpkr
        DevOWDualSignSpkr
        DevSiteManager
    End Enum

    Private Const TYPE_PREFIX As String = "Dev"

    Private m_TypeDescs As Dictionary(Of DEVICE_TYPES, String)
    Private m_SyslogTags As Dictionary(Of DEVICE_TYPES, String)

    Public Sub New()
        Dim StrName As String

        m_TypeDescs = New Dictionary(Of DEVICE_TYPES, String)
        m_SyslogTags = New Dictionary(Of DEVICE_TYPES, String)
        Try
            For Each DevType As DEVICE_TYPES In [Enum].GetValues(GetType(DEVICE_TYPES))
                '----- Drop the prefix, then split the words at each change of case -----
                StrName = Mid([Enum].GetName(GetType(DEVICE_TYPES), DevType), Len(TYPE_PREFIX) + 1)
                m_TypeDescs.Add(DevType, Regex.Replace(StrName, "(?<=[a-z])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " "))
                m_SyslogTags.Add(DevType, UCase(StrName))
            Next
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the reported device type corrected for this tool. Every type in DEVICE_TYPES keeps
    ''' its number in all firmware versions, so the reported type is returned as it is.
    ''' </summary>
    Public Shared Function TranslateDeviceType(ByVal DevType As Integer, ByVal VersMajor As Integer,
                                               ByVal VersMinor As Integer, ByVal VersBuild As Integer) As Integer
        Return DevType
    End Function

    ''' <summary>
    ''' A number outside DEVICE_TYPES is shown as "Unknown Type" and its number.
    ''' </summary>
    Public Function GetDevTypeDesc(ByVal DevType As DEVICE_TYPES) As String
        Try
            If m_TypeDescs.ContainsKey(DevType) Then Return m_TypeDescs(DevType)
            Return "Unknown Type " & CStr(CInt(DevType))
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Returns a new set on every call, since the receivers clear the set they were given when
    ''' they close.
    ''' </summary>
    Public Function GetAllDeviceTypes() As HashSet(Of Integer)
        Dim HashTypes As New HashSet(Of Integer)

        Try
            For Each DevType As DEVICE_TYPES In m_TypeDescs.Keys
                HashTypes.Add(CInt(DevType))
            Next
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
        Return HashTypes

    End Function

    ''' <summary>
    ''' Tags are upper case, as the syslog filter compares them. A new set is returned on every call.
    ''' </summary>
    Public Function GetAllSyslogTags() As HashSet(Of String)
        Dim HashTags As New HashSet(Of String)

        Try
            For Each StrTag As String In m_SyslogTags.Values
                HashTags.Add(StrTag)
            Next
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try
        Return HashTags

    End Function

End Class
