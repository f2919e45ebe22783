' Device stand-in (not part of the product): plays a hardware device of the suite on a loopback
' address so that the main program and CAPDebugger can be run without devices.
'
' StandInDevice: one played device. Everything it knows comes from its folder:
'   standin.ini     identity and settings (MAC, name, type, versions, address, ports, passwords)
'   data/ tmp/ var/ etc/ ...   the device's own file system; a device path /x/y is <folder>/x/y
'   commands.log    every command the device received (appended)
' The box name of the scan reply and the beacons is the "boxname=" of data/system.ini when that
' file holds one (the file the tool writes on an update), otherwise BoxName of standin.ini.

Public Class StandInDevice

    Public Const SETTINGS_FILE As String = "standin.ini"
    Public Const LOG_FILE As String = "commands.log"
    Public Const LINKS_FILE As String = ".links"
    Private Const SYSTEM_FILE As String = "/data/system.ini"

    Private ReadOnly m_Lock As New Object
    Private m_Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

    Public ReadOnly Property Folder As String
    Public ReadOnly Property Name As String

    Public Sub New(ByVal DeviceFolder As String)
        _Folder = Path.GetFullPath(DeviceFolder).TrimEnd(Path.DirectorySeparatorChar)
        _Name = Path.GetFileName(_Folder)
        Reload()
    End Sub

#Region " Settings "

    ''' <summary>
    ''' Reads standin.ini: "Key=Value" lines; lines starting with # or ; are comments.
    ''' </summary>
    Public Sub Reload()
        Dim Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each Line As String In File.ReadAllLines(Path.Combine(Folder, SETTINGS_FILE))
            Dim Text As String = Line.Trim
            If Text.Length = 0 OrElse Text.StartsWith("#") OrElse Text.StartsWith(";") Then Continue For
            Dim EqPos As Integer = Text.IndexOf("="c)
            If EqPos > 0 Then Values(Text.Substring(0, EqPos).Trim) = Text.Substring(EqPos + 1).Trim
        Next
        SyncLock m_Lock
            m_Values = Values
        End SyncLock
    End Sub

    Public Function GetValue(ByVal Key As String, Optional ByVal DefValue As String = "") As String
        Dim Value As String = Nothing
        SyncLock m_Lock
            If m_Values.TryGetValue(Key, Value) Then Return Value
        End SyncLock
        Return DefValue
    End Function

    Public Function GetInt(ByVal Key As String, ByVal DefValue As Integer) As Integer
        Dim Value As Integer
        If Integer.TryParse(GetValue(Key), Value) Then Return Value
        Return DefValue
    End Function

    ''' <summary>
    ''' Changes one setting in standin.ini, keeping the other lines as they are.
    ''' </summary>
    Public Sub SetValue(ByVal Key As String, ByVal Value As String)
        SyncLock m_Lock
            Dim FilePath As String = Path.Combine(Folder, SETTINGS_FILE)
            Dim Lines As New List(Of String)(File.ReadAllLines(FilePath))
            Dim Found As Boolean
            For Index As Integer = 0 To Lines.Count - 1
                Dim EqPos As Integer = Lines(Index).IndexOf("="c)
                If EqPos > 0 AndAlso Not Lines(Index).TrimStart.StartsWith("#") AndAlso
                   String.Equals(Lines(Index).Substring(0, EqPos).Trim, Key, StringComparison.OrdinalIgnoreCase) Then
                    Lines(Index) = Key & "=" & Value
                    Found = True
                    Exit For
                End If
            Next
            If Not Found Then Lines.Add(Key & "=" & Value)
            File.WriteAllLines(FilePath, Lines)
            m_Values(Key) = Value
        End SyncLock
    End Sub

    Public ReadOnly Property IPAddr As String
        Get
            Return GetValue("IPAddr")
        End Get
    End Property

    ''' <summary>
    ''' The MAC in the device's form (upper case, colons).
    ''' </summary>
    Public ReadOnly Property MacNum As String
        Get
            Return GetValue("MacNum").Replace("-", ":").ToUpperInvariant
        End Get
    End Property

    Public ReadOnly Property BoxName As String
        Get
            Dim FileName As String = ReadItemFromFile(SYSTEM_FILE, "boxname")
            If FileName IsNot Nothing Then Return FileName
            Return GetValue("BoxName")
        End Get
    End Property

    Public ReadOnly Property UserName As String
        Get
            Return GetValue("UserName", "root")
        End Get
    End Property

    ''' <summary>
    ''' The login user: UserName of the settings, or any user when UserName is empty.
    ''' </summary>
    Public Function CheckUser(ByVal Given As String) As Boolean
        Return UserName.Length = 0 OrElse String.Equals(If(Given, "").Trim, UserName, StringComparison.Ordinal)
    End Function

    Public Function SameMac(ByVal OtherMac As String) As Boolean
        Return String.Equals(If(OtherMac, "").Trim.Replace("-", ":"), MacNum, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' A login password is right when it is the plain Password of the settings or, when only
    ''' PasswordCrypt ($1$salt$hash, as the tool writes password files) is known, when its crypt
    ''' matches. AllowSha256 also takes the SHA-256 hex of the plain password (TCP file protocol).
    ''' </summary>
    Public Function CheckPassword(ByVal Given As String, ByVal AllowSha256 As Boolean) As Boolean
        Dim Plain As String = GetValue("Password")
        Dim Hashed As String = GetValue("PasswordCrypt")
        If Given Is Nothing Then Return False
        If Plain.Length > 0 Then
            If Given = Plain Then Return True
            Return AllowSha256 AndAlso String.Equals(Given, CryptSupport.Sha256Hex(Plain), StringComparison.OrdinalIgnoreCase)
        End If
        If Hashed.StartsWith("$1$") Then
            Dim Parts() As String = Hashed.Split("$"c)
            Return Parts.Length >= 4 AndAlso CryptSupport.Md5Crypt(Given, Parts(2)) = Hashed
        End If
        Return False
    End Function

    ''' <summary>
    ''' Takes a new password: plain text, or the $1$ crypt form of a password file.
    ''' </summary>
    Public Sub TakePassword(ByVal NewValue As String)
        NewValue = If(NewValue, "").Trim
        If NewValue.Length = 0 Then Exit Sub
        If NewValue.StartsWith("$1$") Then
            SetValue("PasswordCrypt", NewValue)
            SetValue("Password", "")
        Else
            SetValue("Password", NewValue)
            SetValue("PasswordCrypt", "")
        End If
    End Sub

#End Region

#Region " Device paths "

    ''' <summary>
    ''' Normalizes a device path against the device's current folder: ".." never climbs above "/".
    ''' </summary>
    Public Shared Function NormalizeDevicePath(ByVal DevicePath As String, ByVal CurrentDir As String) As String
        Dim Full As String = If(DevicePath, "")
        If Not Full.StartsWith("/") Then Full = If(CurrentDir, "/").TrimEnd("/"c) & "/" & Full
        Dim Parts As New List(Of String)
        For Each Part As String In Full.Split("/"c)
            If Part.Length = 0 OrElse Part = "." Then Continue For
            If Part = ".." Then
                If Parts.Count > 0 Then Parts.RemoveAt(Parts.Count - 1)
            Else
                Parts.Add(Part)
            End If
        Next
        Return "/" & String.Join("/", Parts)
    End Function

    ''' <summary>
    ''' Where a device path lies on this machine: always inside the device folder.
    ''' </summary>
    Public Function LocalPath(ByVal DevicePath As String, Optional ByVal CurrentDir As String = "/") As String
        Dim Normal As String = NormalizeDevicePath(DevicePath, CurrentDir)
        If Normal = "/" Then Return Folder
        Dim Result As String = Path.GetFullPath(Folder & Normal.Replace("/"c, Path.DirectorySeparatorChar))
        If Not Result.StartsWith(Folder & Path.DirectorySeparatorChar) Then Throw New UnauthorizedAccessException("Outside the device: " & DevicePath)
        Return Result
    End Function

    ''' <summary>
    ''' The value of "Key=value" in a device file, Nothing when the file or the key is missing.
    ''' </summary>
    Public Function ReadItemFromFile(ByVal DevicePath As String, ByVal Key As String) As String
        Try
            Dim FilePath As String = LocalPath(DevicePath)
            If Not File.Exists(FilePath) Then Return Nothing
            For Each Line As String In File.ReadAllLines(FilePath)
                Dim EqPos As Integer = Line.IndexOf("="c)
                If EqPos > 0 AndAlso String.Equals(Line.Substring(0, EqPos).Trim, Key, StringComparison.OrdinalIgnoreCase) Then
                    Return Line.Substring(EqPos + 1).Trim
                End If
            Next
        Catch ex As Exception
            Log("error reading " & DevicePath & ": " & ex.Message)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A restart applies the settings the tool sent: the reset the tool asked for in
    ''' /data/tooldata.ini is then done.
    ''' </summary>
    Public Sub Restarted()
        Try
            Dim FilePath As String = LocalPath("/data/tooldata.ini")
            If Not File.Exists(FilePath) Then Exit Sub
            Dim Lines As String() = File.ReadAllLines(FilePath)
            For i As Integer = 0 To Lines.Length - 1
                If Lines(i).Trim.StartsWith("resetrequired=", StringComparison.OrdinalIgnoreCase) Then Lines(i) = "resetrequired=0"
            Next
            File.WriteAllLines(FilePath, Lines)
        Catch ex As Exception
            Log("error restarting: " & ex.Message)
        End Try
    End Sub

#End Region

#Region " Log "

    ''' <summary>
    ''' Appends a line to commands.log and shows it on the console.
    ''' </summary>
    Public Sub Log(ByVal Message As String)
        Dim Line As String = String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}", Date.Now, Message)
        SyncLock m_Lock
            File.AppendAllText(Path.Combine(Folder, LOG_FILE), Line & vbLf)
        End SyncLock
        Console.WriteLine("[{0}] {1}", Name, Message)
    End Sub

#End Region

End Class
