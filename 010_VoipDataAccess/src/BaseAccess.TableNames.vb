Imports VoipDeviceInfo

Partial Public Class BaseAccess
    Inherits AccessHost

#Region "Table names and common records"

    Private Const DbTable_BOXES As String = "BOXES"
    Private Const DbTable_NETWORK As String = "NETWORK"
    Private Const DbTable_ALLIPSETTINGS As String = "AllIPSettings"
    Private Const DbTable_FAILOVER As String = "FAILOVER"

    ''' <summary>
    ''' MacNum of the SIP address records common to all devices.
    ''' </summary>
    Private Const smSIPAddrCommon As String = DeviceConstants.DUMMY_MAC

#End Region

#Region "Tracing"

    ''' <summary>
    ''' Writes a progress message of a data method to the trace listeners.
    ''' </summary>
    Private Sub AddTrace(ByVal Msg As String)
        Trace.WriteLine(Msg)
    End Sub

#End Region

End Class

''' <summary>
''' Names of the tables, and of the MacNum of a group's global record.
''' </summary>
Friend NotInheritable Class DbTable
    Public Const Boxes As String = "BOXES"
    Public Const Groups As String = "GROUPS"
    Public Const GroupMemList As String = "GROUPMEMLIST"
    Public Const GROUP_GLOB_DATA_MAC As String = DeviceConstants.DUMMY_MAC
End Class
