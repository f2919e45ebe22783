Option Strict On
Option Explicit On

Imports VoipDataAccess.DataItems
Imports VoipShell

''' <summary>
''' Decides, for each device of a job, whether it is reached securely (SSH/SCP) or with standard
''' communications (FTP/Telnet), and keeps track of the results:
''' - GetSecureParams gives the settings for the next connection, from the device's stored
'''   UseSecure/AskedUnsecure flags and the Secure Communications options (AutoSecureComm: a
'''   device may be switched to standard when secure fails; AskToUnsecureComm: ask first);
''' - SetItemResult stores a switch the connection made (AutoSecured/AutoUnsecured) and collects
'''   the devices that wait for the user's approval to be switched to standard (RequestUnsecure);
''' - PromptForUnsecure asks the user about those devices (frmSecureRequest) and returns the ones
'''   now set to standard, which the job tries again.
''' Devices are added with AddItem at the start of the job. All members may be called from worker
''' threads; the prompt is shown on the owner window's thread.
''' </summary>
Friend Class clsSecureTracker
    Implements IDisposable

    Private m_Lock As New Object
    Private m_Owner As Form = Nothing
    Private m_UseSecureComm As Boolean = False
    Private m_Items As New Dictionary(Of String, dbBox)
    Private m_MacsForApproval As New HashSet(Of String)
    Private m_Disposed As Boolean = False

    ''' <summary>
    ''' UseSecureComm is the tool's "Require Secure Communications" option (USE_SECURE_COMM): the
    ''' state of a device that has no record. Owner is the window the prompt is shown over.
    ''' </summary>
    Public Sub New(ByVal UseSecureComm As Boolean, ByVal Owner As Form)
        Try
            m_UseSecureComm = UseSecureComm
            m_Owner = Owner
            AutoSecureDown = GetBoolFromReg(REG_KEY_AUTO_SECURE, REG_DEF_AUTO_SECURE)
            AskToUnsecure = AutoSecureDown AndAlso GetBoolFromReg(REG_KEY_ASK_TO_UNSECURE, REG_DEF_ASK_TO_UNSECURE)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#Region "Properties"

    ''' <summary>
    ''' A device on standard communications may be switched to secure when standard fails.
    ''' </summary>
    Public Property AutoSecureUp As Boolean = False

    ''' <summary>
    ''' A secure device may be switched to standard communications when secure fails.
    ''' </summary>
    Public Property AutoSecureDown As Boolean = False

    ''' <summary>
    ''' The user is asked before a secure device is switched to standard communications.
    ''' </summary>
    Public Property AskToUnsecure As Boolean = False

#End Region

#Region "Items"

    ''' <summary>
    ''' Adds a device of the job. A device already added keeps its record unless Replace is set.
    ''' </summary>
    Public Sub AddItem(ByVal BoxRec As dbBox, Optional ByVal Replace As Boolean = False)
        Try
            If BoxRec Is Nothing OrElse Len(BoxRec.MacNum) = 0 Then Exit Sub
            SyncLock m_Lock
                If Replace OrElse Not m_Items.ContainsKey(BoxRec.MacNum) Then
                    m_Items(BoxRec.MacNum) = BoxRec
                End If
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Public Sub ClearItems()
        Try
            SyncLock m_Lock
                m_Items.Clear()
                m_MacsForApproval.Clear()
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The record given to AddItem, or Nothing.
    ''' </summary>
    Public Function GetSourceRec(ByVal MacNum As String) As dbBox
        Try
            SyncLock m_Lock
                If MacNum IsNot Nothing AndAlso m_Items.ContainsKey(MacNum) Then Return m_Items(MacNum)
            End SyncLock
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Nothing
    End Function

#End Region

#Region "Connection Settings"

    ''' <summary>
    ''' The security settings for the next connection to the device. AlwaysSecure is set for
    ''' device types that only talk securely.
    ''' </summary>
    Public Function GetSecureParams(ByVal MacNum As String, ByVal AlwaysSecure As Boolean) As SecureParams
        Dim Params As New SecureParams
        Try
            Dim BoxRec As dbBox = GetSourceRec(MacNum)
            Dim UseSecure As Boolean
            Dim AskedUnsecure As Boolean

            If BoxRec Is Nothing Then
                UseSecure = m_UseSecureComm
                AskedUnsecure = False
            Else
                UseSecure = BoxRec.UseSecure
                AskedUnsecure = BoxRec.AskedUnsecure
            End If

            If AlwaysSecure Then
                Params.UseSecure = True
                Params.CheckNormal = False
                Params.CheckSecure = False
                Params.AskToUnsecure = False
            Else
                Params.UseSecure = UseSecure
                Params.CheckSecure = AutoSecureUp
                ' A device the user chose to keep secure when asked is not switched down again.
                Params.CheckNormal = AutoSecureDown AndAlso Not (UseSecure AndAlso AskedUnsecure)
                Params.AskToUnsecure = AskToUnsecure
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Params
    End Function

    ''' <summary>
    ''' Records the outcome of a connection to the device: a switch of security that may be kept is
    ''' stored for the device, and a request to switch to standard waits for PromptForUnsecure.
    ''' </summary>
    Public Sub SetItemResult(ByVal MacNum As String, ByVal Result As ShellResult)
        Try
            If Result Is Nothing OrElse Len(MacNum) = 0 Then Exit Sub

            If Result.RequestUnsecure Then
                SyncLock m_Lock
                    m_MacsForApproval.Add(MacNum)
                End SyncLock
            ElseIf Result.SecurityChanged AndAlso Result.ValidAutoSecurity Then
                Dim NowSecure As Boolean = Result.AutoSecured
                Dim BoxRec As dbBox = GetSourceRec(MacNum)
                Dim AskedUnsecure As Boolean = (BoxRec IsNot Nothing AndAlso BoxRec.AskedUnsecure)
                If dbAccess IsNot Nothing Then dbAccess.Boxes_SetUseSecure(MacNum, NowSecure, AskedUnsecure)
                If BoxRec IsNot Nothing Then BoxRec.UseSecure = NowSecure
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

#End Region

#Region "Approval"

    ''' <summary>
    ''' The devices waiting for the user's approval to be switched to standard communications.
    ''' </summary>
    Public Function GetMacsForApproval() As HashSet(Of String)
        SyncLock m_Lock
            Return New HashSet(Of String)(m_MacsForApproval)
        End SyncLock
    End Function

    Public Sub ClearMacsForApproval()
        SyncLock m_Lock
            m_MacsForApproval.Clear()
        End SyncLock
    End Sub

    ''' <summary>
    ''' Stores the user's answers from frmSecureRequest for each device and returns the devices
    ''' that are now set to standard communications. With AllowMissing, a device that has no
    ''' database record (yet) is still set in this tracker.
    ''' </summary>
    Public Function SetItemsAskedUnsecure(ByVal Recs As List(Of dbBoxSecureComm), ByVal AllowMissing As Boolean) As HashSet(Of String)
        Dim ChangedMacs As New HashSet(Of String)
        Try
            If Recs Is Nothing Then Return ChangedMacs
            For Each Rec As dbBoxSecureComm In Recs
                Dim Stored As Boolean = False
                If dbAccess IsNot Nothing Then Stored = dbAccess.Boxes_SetUseSecure(Rec.MacNum, Rec.UseSecure, Rec.AskedUnsecure)
                If Stored OrElse AllowMissing Then
                    SyncLock m_Lock
                        If m_Items.ContainsKey(Rec.MacNum) Then
                            m_Items(Rec.MacNum).UseSecure = Rec.UseSecure
                            m_Items(Rec.MacNum).AskedUnsecure = Rec.AskedUnsecure
                        ElseIf AllowMissing Then
                            m_Items(Rec.MacNum) = New dbBox With {.MacNum = Rec.MacNum, .UseSecure = Rec.UseSecure, .AskedUnsecure = Rec.AskedUnsecure}
                        End If
                    End SyncLock
                    If Not Rec.UseSecure Then ChangedMacs.Add(Rec.MacNum)
                End If
            Next
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return ChangedMacs
    End Function

    Private Delegate Function PromptForUnsecureDelegate(ByVal AllowMissing As Boolean, ByVal AllowReprompt As Boolean) As HashSet(Of String)

    ''' <summary>
    ''' Asks the user about the devices waiting for approval (none: no prompt) and returns those
    ''' switched to standard communications. AllowMissing: see SetItemsAskedUnsecure. With
    ''' AllowReprompt, a device kept secure is asked about again next time.
    ''' </summary>
    Public Function PromptForUnsecure(Optional ByVal AllowMissing As Boolean = False, Optional ByVal AllowReprompt As Boolean = False) As HashSet(Of String)
        Dim Result As New HashSet(Of String)
        Try
            If GetMacsForApproval().Count = 0 Then Return Result

            If m_Owner IsNot Nothing AndAlso Not m_Owner.IsDisposed AndAlso m_Owner.InvokeRequired Then
                Return DirectCast(m_Owner.Invoke(New PromptForUnsecureDelegate(AddressOf PromptForUnsecure), AllowMissing, AllowReprompt), HashSet(Of String))
            End If

            Using RequestForm As New frmSecureRequest
                RequestForm.Tracker = Me
                RequestForm.AllowMissing = AllowMissing
                RequestForm.AllowReprompt = AllowReprompt
                If m_Owner IsNot Nothing AndAlso Not m_Owner.IsDisposed Then
                    RequestForm.ShowDialog(m_Owner)
                Else
                    RequestForm.ShowDialog()
                End If
                If RequestForm.ChangedMacs IsNot Nothing Then Result.UnionWith(RequestForm.ChangedMacs)
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
        Return Result
    End Function

#End Region

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not m_Disposed Then
                m_Disposed = True
                SyncLock m_Lock
                    m_Items.Clear()
                    m_MacsForApproval.Clear()
                End SyncLock
                m_Owner = Nothing
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
