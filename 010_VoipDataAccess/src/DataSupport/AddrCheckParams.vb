Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Collections.Generic
Imports VoipDeviceInfo

Namespace DataSupport
    ''' <summary>
    ''' Every Check flag defaults to True, so all sources are searched unless one is switched off.
    ''' ExcludeScopeID 0 means no scope is excluded. The two exclude lists have no initializer and
    ''' start as Nothing, so readers must allow for Nothing as well as empty.
    ''' </summary>
    Public Class AddrCheckParams
        Public Sub New()
        End Sub

        'Stipulates to check Group Members for a matching Member IP address
        Public Property CheckGroups As Boolean = True
        'Stipulates to check Polycom Entries for a matching IP address
        Public Property CheckPolycom As Boolean = True
        'Stipulates to check SNMP Configurations for a matching IP Address
        Public Property CheckSNMP As Boolean = True
        'Stipulates to check Serial Connections for a matching IP Address
        Public Property CheckSerial As Boolean = True
        'Stipulates to check RCA Controls for a matching IP Address
        Public Property CheckRcaCtl As Boolean = True
        'Stipulates to check RCA Hidden for a matching IP Address
        Public Property CheckRcaHidden As Boolean = True

        ' Condition checking Net Address records ----------------------------------------

        'Stipulates to exclude the specified Scope ID if not zero
        Public Property ExcludeScopeID As Integer = 0
        'Stipulates to exclude the specified network address types
        Public Property ExcludeAddrTypes As List(Of DeviceEnums.NetAddrTypes)
        'Stipulates to exclude the specified network port types
        Public Property ExcludePortTypes As List(Of DeviceEnums.NetPortTypes)

    End Class
End Namespace
