Partial Public Class DeviceInfo
#Region "Constants"
    'This isn't ideal since spaces are probably safe in most cases, but symbols & other reserved filename/URI characters should be avoided.
    Private Const ONE_WAY_SUFFIX As String = "(OW)"
    Private Const TALKBACK_SUFFIX As String = "(TB)"

    Private Const KNOWN_RING_TONES As String = "0,1,2,3,4,5"
    Private Const ALT_BIN_DIR As String = "/mnt/usr/bin"
#End Region

    Private m_Info As Dictionary(Of Integer, DeviceFeatures)

    Private m_VolumeExclude As List(Of Integer)

    ''' <summary>
    ''' Getter method for the DeviceFeatures of <paramref name="DevType" />.
    ''' </summary>
    ''' <param name="DevType">The ID of the device to retrieve.</param>
    ''' <returns>The <see cref="DeviceFeatures">DeviceFeatures</see> object corresponding to <paramref name="DevType" />.</returns>
    Default Public ReadOnly Property Item(ByVal DevType As Integer) As DeviceFeatures
        Get
            Dim cur As DeviceFeatures
            ' Any failure, such as m_Info not being set, returns Nothing, the same as an unknown
            ' type.
            Try
                If m_Info.ContainsKey(DevType) Then
                    cur = m_Info.Item(DevType)
                Else
                    cur = Nothing
                End If
            Catch ex As Exception
                cur = Nothing
            End Try
            Return cur
        End Get
    End Property

    Public ReadOnly Property GlobalVolumeExclude() As List(Of Integer)
        Get
            ' With no exclusion list set, callers get Nothing rather than an empty list.
            If m_VolumeExclude Is Nothing Then Return Nothing
            ' ToList returns a new list, so callers can change the result without altering the
            ' stored exclusions.
            Return m_VolumeExclude.ToList 'copy
        End Get
    End Property

End Class
