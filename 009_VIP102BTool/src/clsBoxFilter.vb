' Holds address, name, device-type and active filters and decides whether an entry with a given IP
' address, name or type passes each one. When KeepValues is on and a registry key name is set,
' every filter change is written to that key and the constructor reloads the saved values; turning
' it off blanks the saved values. A blank key name disables persistence for that one filter. Each
' ShowFor function is an independent test that returns True when its filter is unset, so a caller
' combines them. Option Compare Text makes the InStr prefix test in ShowForAddrFilter
' case-insensitive.
Option Compare Text

Class clsBoxFilter
    ''' <summary>
    ''' TypeFilter stores any negative value as this.
    ''' </summary>
    Public Const DEV_TYPE_NONE As Integer = -1

    Private m_AddrFilter As String = ""
    Private m_NameFilter As String = ""
    Private m_TypeFilter As Integer = -1
    Private m_ActiveFilter As Boolean = False
    Private m_KeepValues As Boolean = False

    Public Property RegKeyAddr() As String = ""
    Public Property RegKeyName() As String = ""
    Public Property RegKeyType() As String = ""
    Public Property RegKeyActive() As String = ""

    Public Sub New()
        MyClass.New(False, "", "", "", "")
    End Sub

    ''' <summary>
    ''' Blank or whitespace key names are stored as empty so every later check treats them as unset.
    ''' With KeepVals True the filters are loaded from the registry; otherwise ClearAllFilters(True)
    ''' resets them and also writes empty values to any keys given, discarding what was saved
    ''' earlier.
    ''' </summary>
    Public Sub New(ByVal KeepVals As Boolean, _
            ByVal KeyAddr As String, ByVal KeyName As String, _
            ByVal KeyType As String, ByVal KeyActive As String)

        m_KeepValues = KeepVals

        If (String.IsNullOrWhiteSpace(KeyAddr)) Then
            RegKeyAddr = ""
        Else
            RegKeyAddr = KeyAddr
        End If
        If (String.IsNullOrWhiteSpace(KeyName)) Then
            RegKeyName = ""
        Else
            RegKeyName = KeyName
        End If
        If (String.IsNullOrWhiteSpace(KeyType)) Then
            RegKeyType = ""
        Else
            RegKeyType = KeyType
        End If
        If (String.IsNullOrWhiteSpace(KeyActive)) Then
            RegKeyActive = ""
        Else
            RegKeyActive = KeyActive
        End If

        If (KeepVals) Then
            InitializeFilters()
        Else
            ClearAllFilters(True)
        End If
    End Sub

    Public Property ActiveFilter() As Boolean
        Get
            Return m_ActiveFilter
        End Get
        Set(ByVal value As Boolean)
            m_ActiveFilter = value
            If (m_KeepValues AndAlso Not String.IsNullOrWhiteSpace(RegKeyActive)) Then
                SaveBoolToReg(RegKeyActive, value)
            End If
        End Set
    End Property

    Public Property AddrFilter() As String
        Get
            Return m_AddrFilter
        End Get
        Set(ByVal value As String)
            m_AddrFilter = value
            If (m_KeepValues AndAlso Not String.IsNullOrWhiteSpace(RegKeyAddr)) Then
                SaveStringToReg(RegKeyAddr, value)
            End If
        End Set
    End Property

    Public Property NameFilter() As String
        Get
            Return m_NameFilter
        End Get
        Set(ByVal value As String)
            m_NameFilter = value
            If (m_KeepValues AndAlso Not String.IsNullOrWhiteSpace(RegKeyName)) Then
                SaveStringToReg(RegKeyName, value)
            End If
        End Set
    End Property

    Public Property TypeFilter() As Integer
        Get
            Return m_TypeFilter
        End Get
        Set(ByVal value As Integer)
            ' A negative value collapses to DEV_TYPE_NONE and is saved as an empty string rather
            ' than "-1", so InitializeFilters, which only accepts digit strings, reads it back as
            ' no filter.
            If (value < 0) Then
                value = -1
            End If
            m_TypeFilter = value
            If (m_KeepValues AndAlso Not String.IsNullOrWhiteSpace(RegKeyType)) Then
                If (value >= 0) Then
                    SaveStringToReg(RegKeyType, CStr(value))
                Else
                    SaveStringToReg(RegKeyType, "")
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property HasTypeFilter() As Boolean
        Get
            If (m_TypeFilter >= 0) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Acts only on a real change: switching on writes the current in-memory filters to the
    ''' registry, switching off blanks the saved values but leaves the in-memory filters untouched.
    ''' </summary>
    Public Property KeepValues() As Boolean
        Get
            Return m_KeepValues
        End Get
        Set(ByVal value As Boolean)
            If (m_KeepValues <> value) Then
                m_KeepValues = value
                If (value) Then
                    SaveFilters()
                Else
                    ClearSavedFilters()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' With ForceClear False and KeepValues True nothing is reset and the result is True; otherwise
    ''' the in-memory filters are reset and the registry keys blanked, and the result is False if
    ''' any registry write fails.
    ''' </summary>
    Public Function ClearAllFilters(ByVal ForceClear As Boolean) As Boolean
        Try
            Dim success As Boolean = True

            If (ForceClear) Or (Not m_KeepValues) Then
                m_AddrFilter = ""
                m_NameFilter = ""
                m_TypeFilter = DEV_TYPE_NONE
                m_ActiveFilter = False
                If (Not ClearSavedFilters()) Then
                    success = False
                End If
            End If

            Return success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function ClearAsNeeded() As Boolean
        Try
            Return ClearAllFilters(False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Writes an empty string, or False for the active flag, to each configured key; a failed write
    ''' does not stop the remaining keys, it only makes the result False.
    ''' </summary>
    Public Function ClearSavedFilters() As Boolean
        Try
            Dim success As Boolean = True
            If (Not String.IsNullOrWhiteSpace(RegKeyAddr)) Then
                If (Not SaveStringToReg(RegKeyAddr, "")) Then
                    success = False
                End If
            End If
            If (Not String.IsNullOrWhiteSpace(RegKeyName)) Then
                If (Not SaveStringToReg(RegKeyName, "")) Then
                    success = False
                End If
            End If
            If (Not String.IsNullOrWhiteSpace(RegKeyType)) Then
                If (Not SaveStringToReg(RegKeyType, "")) Then
                    success = False
                End If
            End If
            If (Not String.IsNullOrWhiteSpace(RegKeyActive)) Then
                If (Not SaveBoolToReg(RegKeyActive, False)) Then
                    success = False
                End If
            End If
            Return success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The type filter is taken only if the saved text passes IsDigitString and is a defined
    ''' DeviceTypes value; anything else leaves DEV_TYPE_NONE. If any read throws, the Finally block
    ''' resets all filters and blanks the registry keys.
    ''' </summary>
    Private Function InitializeFilters() As Boolean
        Dim success As Boolean
        Try
            success = True
            If (String.IsNullOrWhiteSpace(RegKeyAddr)) Then
                m_AddrFilter = ""
            Else
                m_AddrFilter = GetStringFromReg(RegKeyAddr, "")
            End If
            If (String.IsNullOrWhiteSpace(RegKeyName)) Then
                m_NameFilter = ""
            Else
                m_NameFilter = GetStringFromReg(RegKeyName, "")
            End If
            If (String.IsNullOrWhiteSpace(RegKeyActive)) Then
                m_ActiveFilter = False
            Else
                m_ActiveFilter = GetBoolFromReg(RegKeyActive, False)
            End If
            m_TypeFilter = DEV_TYPE_NONE
            If (Not String.IsNullOrWhiteSpace(RegKeyType)) Then
                Dim s As String = GetStringFromReg(RegKeyType, "")
                If (IsDigitString(s)) Then
                    Dim t As Integer = CInt(s)
                    If ([Enum].IsDefined(GetType(VoipDeviceInfo.DeviceEnums.DeviceTypes), t)) Then
                        m_TypeFilter = t
                    End If
                End If
            End If
        Catch ex As Exception
            success = False
            Trace.WriteLine(ex.ToString)
        Finally
            If (Not success) Then
                ClearAllFilters(True)
            End If
        End Try
        Return success
    End Function

    ''' <summary>
    ''' The type is written as digits when set and as an empty string when not, matching what
    ''' InitializeFilters accepts.
    ''' </summary>
    Private Function SaveFilters() As Boolean
        Try
            Dim success As Boolean = True
            If (Not String.IsNullOrWhiteSpace(RegKeyAddr)) Then
                If (Not SaveStringToReg(RegKeyAddr, m_AddrFilter)) Then
                    success = False
                End If
            End If
            If (Not String.IsNullOrWhiteSpace(RegKeyName)) Then
                If (Not SaveStringToReg(RegKeyName, m_NameFilter)) Then
                    success = False
                End If
            End If
            If (Not String.IsNullOrWhiteSpace(RegKeyType)) Then
                If (HasTypeFilter) Then
                    If (Not SaveStringToReg(RegKeyType, CStr(m_TypeFilter))) Then
                        success = False
                    End If
                Else
                    If (Not SaveStringToReg(RegKeyType, "")) Then
                        success = False
                    End If
                End If
            End If
            If (Not String.IsNullOrWhiteSpace(RegKeyActive)) Then
                If (Not SaveBoolToReg(RegKeyActive, m_ActiveFilter)) Then
                    success = False
                End If
            End If
            Return success
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Public Function ShowForAddrFilter(ByVal IPAddr As String) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim IsMatch As Boolean = True
        Dim FA() As String = Nothing
        Dim DA() As String = Nothing

        Try
            If (Not String.IsNullOrWhiteSpace(m_AddrFilter)) Then
                If (InStr(IPAddr, m_AddrFilter) <> 1) Then
                    IsMatch = False
                Else
                    FA = Split(IPAddr, ".", -1, CompareMethod.Binary)
                    DA = Split(m_AddrFilter, ".", -1, CompareMethod.Binary)
                    If (FA Is Nothing) Or (DA Is Nothing) Then
                        IsMatch = False
                    ElseIf (FA.Length <> 4) Or (DA.Length < 1) Or (DA.Length > 4) Then
                        IsMatch = False
                    Else
                        j = DA.Length - 1
                        For i = 0 To j
                            ' Only an empty final part, left by a trailing dot, ends the
                            ' comparison early; an empty part earlier must still equal the address
                            ' part.
                            If (String.IsNullOrWhiteSpace(DA(i)) And (i = j)) Then
                                Exit For
                            End If
                            ' Parts are trimmed and compared case-sensitively; a mismatch sets
                            ' IsMatch False but the loop still checks the remaining parts.
                            If (StrComp(Trim(FA(i)), Trim(DA(i)), CompareMethod.Binary) <> 0) Then
                                IsMatch = False
                            End If
                        Next
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return IsMatch
    End Function

    ''' <summary>
    ''' Case-insensitive substring test: filter "lab" matches "Main Lab 2"; a blank name fails
    ''' whenever a name filter is set.
    ''' </summary>
    Public Function ShowForNameFilter(ByVal BoxName As String) As Boolean
        Dim IsMatch As Boolean = True
        Try
            If (Not String.IsNullOrWhiteSpace(m_NameFilter)) Then
                If (String.IsNullOrWhiteSpace(BoxName)) Then
                    IsMatch = False
                ElseIf (BoxName.IndexOf(m_NameFilter, StringComparison.OrdinalIgnoreCase) < 0) Then
                    IsMatch = False
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return IsMatch
    End Function

    ''' <summary>
    ''' A negative filter matches every type; once a type is set, a negative DevType fails just as
    ''' any other type does.
    ''' </summary>
    Public Function ShowForTypeFilter(ByVal DevType As Integer) As Boolean
        Dim IsMatch As Boolean = True
        Try
            If (m_TypeFilter >= 0) Then
                If (DevType < 0) Then
                    IsMatch = False
                ElseIf (DevType <> m_TypeFilter) Then
                    IsMatch = False
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return IsMatch
    End Function

End Class
