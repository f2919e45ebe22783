Option Strict On
Option Explicit On

Imports System.IO

''' <summary>
''' Keeps the passwords the tool uses to log in to devices (PASS_TRACK):
''' - the main tool password, set by the user; while it is empty each device's factory default
'''   password is used instead. When the user asks to remember it, it is kept encrypted in the
'''   tool info file (InitFromFiles);
''' - extra passwords entered while devices refused the others (frmPassword). An empty extra
'''   password stands for the factory default. Extras live for this run only, and those that no
'''   device accepted are dropped by RemoveExtraPasswdNotUsed.
''' All members may be called from worker threads.
''' </summary>
Friend Class clsPassTrack

    ''' <summary>
    ''' Key of the main password in the tool info file; the file holds one Key=Value per line.
    ''' </summary>
    Private Const KEY_MAIN_PASSWD As String = "MainPasswd"

    Private Class ExtraPasswd
        Public Passwd As String = ""
        Public WasUsed As Boolean = False
    End Class

    Private m_Lock As New Object
    Private m_DefaultPasswds As HashSet(Of String)
    Private m_MainPasswd As String = ""
    Private m_ExtraPasswds As New List(Of ExtraPasswd)
    Private m_PromptCanceled As Boolean = False

    Private m_FileLive As String = ""
    Private m_FileBackup As String = ""
    Private m_FileChange As String = ""

    ''' <summary>
    ''' DefaultPasswds holds the factory default passwords of all device types.
    ''' </summary>
    Public Sub New(ByVal DefaultPasswds As HashSet(Of String))
        Try
            If DefaultPasswds Is Nothing Then
                m_DefaultPasswds = New HashSet(Of String)
            Else
                m_DefaultPasswds = New HashSet(Of String)(DefaultPasswds)
            End If
            HideBadPasswd = GetBoolFromReg(REG_KEY_HIDE_PASSWD, REG_DEF_HIDE_PASSWD)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Devices whose scan ended in a bad password are left out of the tree, lists and reports.
    ''' </summary>
    Public Property HideBadPasswd As Boolean = False

    Public ReadOnly Property MainPasswd As String
        Get
            SyncLock m_Lock
                Return m_MainPasswd
            End SyncLock
        End Get
    End Property

#End Region

#Region "Tool Info Files"

    ''' <summary>
    ''' Reads the remembered main password. LiveFile is the file in use; a save writes ChangeFile
    ''' first, keeps the old LiveFile as BackupFile and then puts ChangeFile in its place. So a
    ''' save that was cut short leaves ChangeFile (the newer content) or BackupFile to read. No
    ''' file at all (first start) leaves the main password empty. Returns False when a file exists
    ''' but none could be read.
    ''' </summary>
    Public Function InitFromFiles(ByVal LiveFile As String, ByVal BackupFile As String, ByVal ChangeFile As String) As Boolean
        Dim FileData As String = ""
        Dim Found As Boolean = False
        Dim FoundFile As String = ""
        Try
            m_FileLive = LiveFile
            m_FileBackup = BackupFile
            m_FileChange = ChangeFile

            For Each FilePath As String In New String() {ChangeFile, LiveFile, BackupFile}
                If (Len(FilePath) > 0) AndAlso File.Exists(FilePath) Then
                    Dim Crypto As New clsCryptoFile
                    If Crypto.DecryptFromFile(FilePath, FileData) Then
                        Found = True
                        FoundFile = FilePath
                        Exit For
                    End If
                End If
            Next

            If Found Then
                SyncLock m_Lock
                    m_MainPasswd = ReadValue(FileData, KEY_MAIN_PASSWD)
                End SyncLock
                ' Finish a save that was cut short after the change file was written.
                If FoundFile = ChangeFile Then WriteFiles()
                Return True
            End If

            Return Not (File.Exists(LiveFile) OrElse File.Exists(BackupFile) OrElse File.Exists(ChangeFile))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Shared Function ReadValue(ByVal FileData As String, ByVal KeyName As String) As String
        Try
            For Each Line As String In FileData.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.None)
                Dim Pos As Integer = Line.IndexOf("="c)
                If Pos > 0 AndAlso String.Equals(Line.Substring(0, Pos), KeyName, StringComparison.Ordinal) Then
                    Return Line.Substring(Pos + 1)
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Writes the remembered main password (empty when it is not to be remembered).
    ''' </summary>
    Private Function WriteFiles(Optional ByVal RememberPasswd As String = Nothing) As Boolean
        Try
            If Len(m_FileLive) = 0 OrElse Len(m_FileChange) = 0 Then Return False

            Dim FileData As String
            If RememberPasswd Is Nothing Then
                ' Completing an earlier save: the change file already holds the content.
                FileData = Nothing
            Else
                FileData = KEY_MAIN_PASSWD & "=" & RememberPasswd & vbCrLf
            End If

            If FileData IsNot Nothing Then
                Dim Crypto As New clsCryptoFile
                If Not Crypto.EncryptToFile(m_FileChange, FileData) Then Return False
            End If

            If File.Exists(m_FileLive) AndAlso Len(m_FileBackup) > 0 Then
                File.Copy(m_FileLive, m_FileBackup, True)
            End If
            File.Copy(m_FileChange, m_FileLive, True)
            File.Delete(m_FileChange)
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

#Region "Main Password"

    ''' <summary>
    ''' Sets the main tool password (empty: use the factory defaults). Remember keeps it in the
    ''' tool info file for the next start; otherwise the file is cleared of it. The file is only
    ''' written when something changed, unless ForceWrite is set.
    ''' </summary>
    Public Function UpdateToolPassword(ByVal NewPasswd As String, ByVal Remember As Boolean, Optional ByVal ForceWrite As Boolean = False) As Boolean
        Try
            Dim Changed As Boolean
            If NewPasswd Is Nothing Then NewPasswd = ""

            SyncLock m_Lock
                Changed = (StrComp(m_MainPasswd, NewPasswd, CompareMethod.Binary) <> 0)
                m_MainPasswd = NewPasswd
                ' The main password is always tried, so it need not be an extra one as well.
                m_ExtraPasswds.RemoveAll(Function(x) StrComp(x.Passwd, NewPasswd, CompareMethod.Binary) = 0 AndAlso NewPasswd.Length > 0)
            End SyncLock

            Dim FileData As String = If(Remember, NewPasswd, "")
            If Changed OrElse ForceWrite OrElse Not Remember OrElse Not File.Exists(m_FileLive) Then
                Return WriteFiles(FileData)
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The password to give a device: Passwd when one is given (an empty one means the factory
    ''' default), else the main tool password, else the factory default DefaultPasswd.
    ''' </summary>
    Public Function GetPasswdForced(ByVal DefaultPasswd As String, Optional ByVal Passwd As String = Nothing) As String
        Try
            If Passwd IsNot Nothing Then
                Return If(Passwd.Length > 0, Passwd, DefaultPasswd)
            End If
            SyncLock m_Lock
                Return If(m_MainPasswd.Length > 0, m_MainPasswd, DefaultPasswd)
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return DefaultPasswd
        End Try
    End Function

#End Region

#Region "Password Lists"

    ''' <summary>
    ''' The passwords to try for a device whose factory default is DefaultPasswd, in order: the
    ''' main password (or the default while there is none), then the extra passwords. OtherPasswd
    ''' (an empty one means the default) is added as well, first when OtherFirst is set, else
    ''' last. Each password appears once.
    ''' </summary>
    Public Function GetPasswdsAsItems(ByVal DefaultPasswd As String, Optional ByVal OtherPasswd As String = Nothing, Optional ByVal OtherFirst As Boolean = False) As List(Of clsPasswdItem)
        Dim Items As New List(Of clsPasswdItem)
        Try
            If DefaultPasswd Is Nothing Then DefaultPasswd = ""
            Dim Seen As New HashSet(Of String)
            Dim AddItem As Action(Of String) =
                Sub(Passwd As String)
                    Dim RealPasswd As String = If(Len(Passwd) = 0, DefaultPasswd, Passwd)
                    If RealPasswd.Length > 0 AndAlso Seen.Add(RealPasswd) Then
                        Items.Add(New clsPasswdItem(RealPasswd, IsDefaultPasswd(RealPasswd, DefaultPasswd)))
                    End If
                End Sub

            If OtherPasswd IsNot Nothing AndAlso OtherFirst Then AddItem(OtherPasswd)
            SyncLock m_Lock
                AddItem(m_MainPasswd)
                For Each Extra As ExtraPasswd In m_ExtraPasswds
                    AddItem(Extra.Passwd)
                Next
            End SyncLock
            If OtherPasswd IsNot Nothing AndAlso Not OtherFirst Then AddItem(OtherPasswd)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Items
    End Function

    ''' <summary>
    ''' GetPasswdsAsItems as plain strings, for the device shell.
    ''' </summary>
    Public Function GetPasswdsAsStrings(ByVal DefaultPasswd As String, Optional ByVal OtherPasswd As String = Nothing, Optional ByVal OtherFirst As Boolean = False) As List(Of String)
        Dim Passwds As New List(Of String)
        Try
            For Each Item As clsPasswdItem In GetPasswdsAsItems(DefaultPasswd, OtherPasswd, OtherFirst)
                Passwds.Add(Item.Passwd)
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Passwds
    End Function

    Private Function IsDefaultPasswd(ByVal Passwd As String, ByVal DefaultPasswd As String) As Boolean
        Return (StrComp(Passwd, DefaultPasswd, CompareMethod.Binary) = 0) OrElse m_DefaultPasswds.Contains(Passwd)
    End Function

#End Region

#Region "Extra Passwords"

    ''' <summary>
    ''' Adds a password entered by the user; an empty one stands for the factory default.
    ''' </summary>
    Public Function AddExtraPasswd(ByVal Passwd As String) As Boolean
        Try
            If Passwd Is Nothing Then Passwd = ""
            SyncLock m_Lock
                If Not m_ExtraPasswds.Exists(Function(x) StrComp(x.Passwd, Passwd, CompareMethod.Binary) = 0) Then
                    m_ExtraPasswds.Add(New ExtraPasswd With {.Passwd = Passwd})
                End If
            End SyncLock
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True when the extra passwords already hold the factory default (the empty entry or one of
    ''' the known default passwords).
    ''' </summary>
    Public Function ExtraPasswdContainsDefault() As Boolean
        Try
            SyncLock m_Lock
                Return m_ExtraPasswds.Exists(Function(x) x.Passwd.Length = 0 OrElse m_DefaultPasswds.Contains(x.Passwd))
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records that a device accepted Passwd (WasDefault: it was its factory default), so the
    ''' extra password it came from is kept.
    ''' </summary>
    Public Sub SetPasswdUsed(ByVal WasDefault As Boolean, ByVal Passwd As String)
        Try
            SyncLock m_Lock
                For Each Extra As ExtraPasswd In m_ExtraPasswds
                    If (WasDefault AndAlso Extra.Passwd.Length = 0) OrElse
                       (StrComp(Extra.Passwd, Passwd, CompareMethod.Binary) = 0) Then
                        Extra.WasUsed = True
                    End If
                Next
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Drops the extra passwords that no device has accepted.
    ''' </summary>
    Public Sub RemoveExtraPasswdNotUsed()
        Try
            SyncLock m_Lock
                m_ExtraPasswds.RemoveAll(Function(x) Not x.WasUsed)
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Drops every extra password, accepted or not.
    ''' </summary>
    Public Sub RemoveAllExtraPasswd()
        Try
            SyncLock m_Lock
                m_ExtraPasswds.Clear()
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Password Prompt"

    ''' <summary>
    ''' Called when a job with devices starts: a password prompt cancelled in an earlier job no
    ''' longer stops the prompts of this one.
    ''' </summary>
    Public Sub StartPasswordPrompts()
        SyncLock m_Lock
            m_PromptCanceled = False
        End SyncLock
    End Sub

    Private Delegate Function ShowPasswordFormDelegate(ByVal ShowAsMain As Boolean, ByVal SingleDevice As Boolean, ByVal NumBadPasswd As Integer, ByVal CheckCanceled As Boolean, ByVal Owner As Form) As Boolean

    ''' <summary>
    ''' Asks the user for the main password (ShowAsMain) or an extra one for NumBadPasswd devices
    ''' (SingleDevice: the one device of the job). With CheckCanceled, no prompt is shown once the
    ''' user has cancelled one in this job (StartPasswordPrompts). Shown on the Owner's thread, so
    ''' it may be called from a worker. Returns True when a password was entered.
    ''' </summary>
    Public Function ShowPasswordForm(ByVal ShowAsMain As Boolean, ByVal SingleDevice As Boolean, ByVal NumBadPasswd As Integer, ByVal CheckCanceled As Boolean, ByVal Owner As Form) As Boolean
        Try
            If Owner IsNot Nothing AndAlso Not Owner.IsDisposed AndAlso Owner.InvokeRequired Then
                Return CBool(Owner.Invoke(New ShowPasswordFormDelegate(AddressOf ShowPasswordForm), ShowAsMain, SingleDevice, NumBadPasswd, CheckCanceled, Owner))
            End If

            SyncLock m_Lock
                If CheckCanceled AndAlso m_PromptCanceled Then Return False
            End SyncLock

            Dim Entered As Boolean
            Using PasswdForm As New frmPassword
                PasswdForm.ShowAsMain = ShowAsMain
                PasswdForm.SingleDevice = SingleDevice
                PasswdForm.NumBadPasswd = NumBadPasswd
                PasswdForm.RememberFlag = GetBoolFromReg(REG_KEY_PASSWD_REM_FLAG, REG_DEF_PASSWD_REM_FLAG)
                If Owner IsNot Nothing AndAlso Not Owner.IsDisposed Then
                    PasswdForm.ShowDialog(Owner)
                Else
                    PasswdForm.ShowDialog()
                End If
                Entered = PasswdForm.WasEntered
            End Using

            If Not Entered Then
                SyncLock m_Lock
                    m_PromptCanceled = True
                End SyncLock
            End If
            Return Entered
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

#End Region

End Class
