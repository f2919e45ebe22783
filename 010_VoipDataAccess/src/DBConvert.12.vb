Imports Nortavio.Common

Partial Public Class DBConvert
    Implements IDisposable, IProgressEvent

#Region "Class Level Declarations"

    Public Event ProgressMade(sender As Object, e As ProgressArgs) Implements IProgressEvent.ProgressMade

    Private Const VALID_DB_TAG As String = "VIP102TOOLDB"

    ''' <summary>
    ''' Number of progress steps in a full conversion; ConvertDB sets the step to 121 before
    ''' finalizing.
    ''' </summary>
    Private Const NUM_LOAD_STEPS As Integer = 122

    Private Const VERS_SECURE As Int32 = 32
    Private Const VERS_GROUPS_REDESIGN As Int32 = 23
    Private Const VERS_FAILOVER As Int32 = 57
    Private Const VERS_SERIAL_CARDS As Int32 = 61
    Private Const VERS_GROUP_BITMAPS As Int32 = 67
    Private Const VERS_HYBRID_PROPS As Int32 = 69
    Private Const VERS_JOB_INFO As Int32 = 75
    Private Const VERS_GROUP_SELECT As Int32 = 78
    Private Const VERS_LED_CTRL As Int32 = 85

    ' The first versions of these tables are not known here: until they are, the tables are only
    ' copied from a source at the current version (VERS_BOXES_ORIG_TYPE).
    Private Const VERS_CISTERA As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_CSR_INFO As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_DEVICE_SUPERVISION As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_EMAIL As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_ENCRYPT_COMMS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_EXT_SUPER_LIST As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_FILE_STORE As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_INFORMACAST As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_LOCKDOWN_LIST As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_MQTT As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_POLYCOM As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_RCA_PROPS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_SIP_INTERCOM As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_SNMP As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_STATIC_CACHE_MERGE As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_SYNAPPS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_THREAT_LEVELS As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_VERSION_INFO As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_VIDEO As Int32 = VERS_BOXES_ORIG_TYPE
    Private Const VERS_VLAN As Int32 = VERS_BOXES_ORIG_TYPE

    Private m_LoadStep As Integer = 0
    Private m_LoadProgress As Integer = 0
    Private m_Disposed As Boolean = False

    ''' <summary>
    ''' True when the security tables are converted too (ConvertDB) and the BaseAccess it opens
    ''' may use security.
    ''' </summary>
    Private AllowSecurity As Boolean = False

#End Region

#Region "Methods"

    Public Sub New(ByVal DevInfo As VoipDeviceInfo.DeviceInfo, ByVal AllowSecurity As Boolean)
        DEVINFO = DevInfo
        Me.AllowSecurity = AllowSecurity
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If (Not (m_Disposed)) Then
                m_Disposed = True
                CloseConnections()
            End If

        Catch ex As Exception
            'IGNORE ERROR

        End Try
    End Sub

    ''' <summary>
    ''' Closes and releases both database hosts. Returns False when closing failed.
    ''' </summary>
    Private Function CloseConnections() As Boolean
        Try
            If (m_HostOld IsNot Nothing) Then
                m_HostOld.Dispose()
                m_HostOld = Nothing
            End If

            If (m_HostNew IsNot Nothing) Then
                m_HostNew.Dispose()
                m_HostNew = Nothing
            End If

            Return True

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' True when the row's MacNum is one of the MAC addresses being dropped.
    ''' </summary>
    Private Function DoDropRow(ByVal dbRow As DataRow, ByVal DropMacs As HashSet(Of String)) As Boolean
        Try
            Dim sMac As String
            Dim Result As Boolean = False

            If ((DropMacs IsNot Nothing) AndAlso (DropMacs.Count > 0)) Then
                sMac = CStr(dbRow("MacNum"))
                If (DropMacs.Contains(sMac)) Then
                    Result = True
                End If
            End If

            Return Result

        Catch ex As Exception
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Counts one progress step and raises ProgressMade with the message and the percentage done.
    ''' </summary>
    Private Sub RaiseProgress(ByVal msgStr As String)
        Try
            If (m_LoadStep < NUM_LOAD_STEPS) Then
                m_LoadStep += 1
            End If
            If (m_LoadStep > NUM_LOAD_STEPS) Then
                m_LoadStep = NUM_LOAD_STEPS
            End If

            m_LoadProgress = (m_LoadStep * 100) \ NUM_LOAD_STEPS
            If (m_LoadProgress > 100) Then m_LoadProgress = 100

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)

        Finally
            Try
                RaiseEvent ProgressMade(Me, New ProgressArgs(msgStr, m_LoadProgress))
            Catch ex As Exception
                'IGNORE ERROR
            End Try

        End Try
    End Sub

    ''' <summary>
    ''' Copies BOXES from the old database (conversion logic belongs to the DBConvert issue).
    ''' </summary>
    Private Function ImportBoxes(ByVal OldDBVersion As Integer, ByRef SkipBoxIDs As HashSet(Of String)) As Boolean
        Throw New NotImplementedException("DBConvert.ImportBoxes")
    End Function

    ''' <summary>
    ''' Copies BOXLIST from the old database (conversion logic belongs to the DBConvert issue).
    ''' </summary>
    Private Function ImportBoxList(ByVal OldDBVersion As Integer, ByVal DropMacs As HashSet(Of String)) As Boolean
        Throw New NotImplementedException("DBConvert.ImportBoxList")
    End Function

#End Region

End Class
