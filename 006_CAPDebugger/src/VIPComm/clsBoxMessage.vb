Option Strict On
Option Explicit On
Imports System.Collections.Generic

Namespace VIPComm
''' <summary>
''' Holds the target address and a set of keyed parameters for one debug message to a VIP, with at
''' most one value per parameter type.
''' </summary>
Class clsBoxMessage

    Private _MacNum As String
    ''' <summary>
    ''' MAC ID of the box to which this msg is directed
    ''' </summary>
    ''' <value>The MAC num.</value>
    ''' <returns>System.String.</returns>
    Public Property MacNum() As String
        Get
            Return _MacNum
        End Get
        Set(ByVal value As String)
            _MacNum = value
        End Set
    End Property

    Private _IPAddr As String
    ''' <summary>
    ''' IP Address of the box to which this msg is directed
    ''' </summary>
    ''' <value>The IP addr.</value>
    ''' <returns>System.String.</returns>
    Public Property IPAddr() As String
        Get
            Return _IPAddr
        End Get
        Set(ByVal value As String)
            _IPAddr = value
        End Set
    End Property

    Private _RemotePort As Integer
    ''' <summary>
    ''' The Setup Port (tcp or udp) on the VIP
    ''' </summary>
    ''' <value>The remote port.</value>
    ''' <returns>Integer.</returns>
    Public Property RemotePort() As Integer
        Get
            Return _RemotePort
        End Get
        Set(ByVal value As Integer)
            _RemotePort = value
        End Set
    End Property

    Private _Result As Boolean
    ''' <summary>
    ''' Will have a true value if successfully processed by the VIP.
    ''' </summary>
    ''' <value><c>true</c> if result; otherwise, <c>false</c>.</value>
    ''' <returns><c>true</c> if result; otherwise, <c>false</c>.</returns>
    Public Property Result() As Boolean
        Get
            Return _Result
        End Get
        Set(ByVal value As Boolean)
            _Result = value
        End Set
    End Property

    Private _MsgSent As Boolean
    ''' <summary>
    ''' True when the msg has been sent to the debug client interface.
    ''' </summary>
    ''' <value><c>true</c> if [MSG sent]; otherwise, <c>false</c>.</value>
    ''' <returns><c>true</c> if [MSG sent]; otherwise, <c>false</c>.</returns>
    Public Property MsgSent() As Boolean
        Get
            Return _MsgSent
        End Get
        Set(ByVal value As Boolean)
            _MsgSent = value
        End Set
    End Property

    Private m_Parameters As Dictionary(Of VIP_MSG_PARAMS, String)

    ''' <summary>
    ''' If creating the dictionary throws, the error is logged and m_Parameters stays Nothing. Each
    ''' method then falls back on its own handling.
    ''' </summary>
    Public Sub New()
        MacNum = ""
        IPAddr = ""
        RemotePort = 0
        Result = False
        MsgSent = False

        m_Parameters = Nothing
        Try
            m_Parameters = New Dictionary(Of VIP_MSG_PARAMS, String)
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True even when there is no dictionary to clear, and False only if Clear throws.
    ''' </summary>
    Public Function ClearParameters() As Boolean
        Try
            If Not m_Parameters Is Nothing Then
                m_Parameters.Clear()
            End If
            Return True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Retrieves a paramter value that was previously set
    ''' </summary>
    ''' <param name="ParamType">The param type.</param>
    ''' <returns>System.String.</returns>
    Public Function GetParameter(ByVal ParamType As VIP_MSG_PARAMS) As String
        ' An unset parameter, or any parameter when there is no dictionary, reads as an empty
        ' string. Callers cannot tell an empty value from a missing one.
        Dim RetVal As String = ""
        Try
            If Not m_Parameters Is Nothing Then
                If m_Parameters.ContainsKey(ParamType) Then
                    RetVal = m_Parameters.Item(ParamType)
                End If
            End If
            Return RetVal
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return RetVal
        End Try
    End Function

    ''' <summary>
    ''' Set a parameter value for debug msg to be encoded and sent to a VIP
    ''' </summary>
    ''' <param name="ParamType">The param type.</param>
    ''' <param name="ParamVal">The param val.</param>
    ''' <returns>System.Boolean.</returns>
    Public Function SetParameter(ByVal ParamType As VIP_MSG_PARAMS, ByVal ParamVal As String) As Boolean
        Dim RetVal As Boolean
        Try
            RetVal = False
            ' Undefined is rejected and returns False without storing anything.
            If Not (ParamType = VIP_MSG_PARAMS.Undefined) Then
                ' An existing value is overwritten, so the last write for a type wins.
                If m_Parameters.ContainsKey(ParamType) Then
                    m_Parameters.Item(ParamType) = ParamVal
                Else
                    m_Parameters.Add(ParamType, ParamVal)
                End If
                RetVal = True
            End If
            Return RetVal
        Catch ex As Exception
            ' Any exception, including one from a dictionary that was never created, is logged and
            ' returns False.
            ErrorLog.WriteException(ex)
            Return RetVal
        End Try
    End Function

End Class
End Namespace
