Option Strict On
Option Explicit On
Option Infer On

Imports System.Text.RegularExpressions
Imports VoipDeviceInfo

''' <summary>
''' The device types this tool knows (011's DeviceTypes, numbered as the beacon's device type field), with the text
''' shown in the Type column and the syslog tag each type writes its debug lines under. The text
''' and the tag are both built from the type's name: "DevOWSpkrPlusIC" shows as "OW Spkr Plus IC"
''' and tags its lines "OWSPKRPLUSIC".
''' </summary>
Friend Class clsDeviceInfo

    Private Const TYPE_PREFIX As String = "Dev"

    Private m_TypeDescs As Dictionary(Of DeviceEnums.DeviceTypes, String)
    Private m_SyslogTags As Dictionary(Of DeviceEnums.DeviceTypes, String)

    Public Sub New()
        Dim StrName As String

        m_TypeDescs = New Dictionary(Of DeviceEnums.DeviceTypes, String)
        m_SyslogTags = New Dictionary(Of DeviceEnums.DeviceTypes, String)
        Try
            For Each DevType As DeviceEnums.DeviceTypes In [Enum].GetValues(GetType(DeviceEnums.DeviceTypes))
                '----- Drop the prefix, then split the words at each change of case -----
                StrName = Mid([Enum].GetName(GetType(DeviceEnums.DeviceTypes), DevType), Len(TYPE_PREFIX) + 1)
                m_TypeDescs.Add(DevType, Regex.Replace(StrName, "(?<=[a-z])(?=[A-Z])|(?<=[A-Z])(?=[A-Z][a-z])", " "))
                m_SyslogTags.Add(DevType, UCase(StrName))
            Next
        Catch ex As Exception
            ErrorLog.WriteException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the reported device type corrected for this tool, as 011's DeviceInfo translates it.
    ''' </summary>
    Public Shared Function TranslateDeviceType(ByVal DevType As Integer, ByVal VersMajor As Integer,
                                               ByVal VersMinor As Integer, ByVal VersBuild As Integer) As Integer
        Return DeviceInfo.TranslateDeviceType(DevType, VersMajor, VersMinor, VersBuild)
    End Function

    ''' <summary>
    ''' A number outside DeviceTypes is shown as "Unknown Type" and its number.
    ''' </summary>
    Public Function GetDevTypeDesc(ByVal DevType As DeviceEnums.DeviceTypes) As String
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
            For Each DevType As DeviceEnums.DeviceTypes In m_TypeDescs.Keys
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
