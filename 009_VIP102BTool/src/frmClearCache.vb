''' <summary>
''' Shows a progress form that deletes cache subfolders on a background thread and then closes
''' itself. Load enables Timer1, whose first tick disables it and starts ClearFileCache
''' asynchronously through a delegate, with ClearDone as the completion callback. The worker reports
''' percentages through SetProgressValue, which hands them to the UI thread, and before each folder
''' it checks m_StopPressed, which the Stop button and any close attempt set. Closing is cancelled
''' until CloseThisForm sets m_CloseAllowed.
''' </summary>
Friend Class frmClearCache
    Private m_StopPressed As Boolean = False
    Private m_CloseAllowed As Boolean = False
    Private m_Deleg As ClearCacheDelegate = Nothing

    Private Delegate Function ClearCacheDelegate(ByVal BasePath As String) As Boolean
    Private Delegate Sub CloseThisFormDelegate()
    Private Delegate Sub SetProgressValueDelegate(ByVal ProgressVal As Integer)

    Private Sub frmClearCache_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            m_StopPressed = False
            m_CloseAllowed = False
            Me.Icon = My.Resources.BoxGray
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            Timer1.Enabled = True
        End Try
    End Sub
    Private Sub frmClearCache_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' While the worker runs, a close attempt becomes a stop request instead, and ClearDone
            ' closes the form once the worker returns.
            If m_CloseAllowed = False Then
                e.Cancel = True
                m_StopPressed = True
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        Try
            m_StopPressed = True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim hd As IAsyncResult = Nothing

        Try
            Timer1.Enabled = False
            ' The delegate is kept in a field because ClearDone must call EndInvoke on this same
            ' instance.
            m_Deleg = New ClearCacheDelegate(AddressOf Me.ClearFileCache)
            hd = m_Deleg.BeginInvoke(VoipShared.PATH_DATA, New AsyncCallback(AddressOf Me.ClearDone), Nothing)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            ' If BeginInvoke failed, no callback will ever close the form, and FormClosing would
            ' keep cancelling, so it is closed here.
            If hd Is Nothing = True Then
                Me.CloseThisForm()
            End If
        End Try
    End Sub
    Private Sub ClearDone(ByVal ar As System.IAsyncResult)
        Try
            ' The Boolean result is discarded, and this callback runs off the UI thread, which is
            ' why CloseThisForm marshals.
            m_Deleg.EndInvoke(ar)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            CloseThisForm()
        End Try
    End Sub
    Private Function ClearFileCache(ByVal BasePath As String) As Boolean
        Try
            Dim ok As Boolean = True
            Dim d As String
            Dim TableSpecialFolders(), DeviceFolders() As String
            Dim Files() As String
            Dim cnt As Integer
            Dim i As Integer

            Dim val As Integer = 0
            Dim valtemp As Integer = 0

            ' BasePath is joined with no separator, so it must already end with one.
            d = BasePath & "DataFiles"
            If System.IO.Directory.Exists(d) = True Then
                ' Only subfolders whose names fit these two wildcard masks are deleted; others are
                ' left in place.
                TableSpecialFolders = System.IO.Directory.GetDirectories(d, "??-??-??-??-??-??")
                DeviceFolders = System.IO.Directory.GetDirectories(d, "???.???.???.???")
                Files = TableSpecialFolders.Concat(DeviceFolders).ToArray
                cnt = Files.Length
                If cnt > 0 Then
                    For i = 1 To cnt
                        ' The stop flag is checked only between folders, so a deletion already in
                        ' progress finishes, and folders already removed stay deleted.
                        If m_StopPressed = True Then Exit For
                        Try
                            System.IO.Directory.Delete(Files(i - 1), True)
                        Catch ex As Exception
                            ' One failed deletion does not stop the loop; the whole call then
                            ' returns False.
                            ok = False
                        End Try
                        Try
                            ' With cnt = 3 the values are 33, 66 and 100; with cnt = 1000, i = 1
                            ' to 9 give 0, which equals valtemp, so nothing is sent until 1.
                            val = Int(i / cnt * 100)
                            If val <> valtemp Then
                                SetProgressValue(val)
                                valtemp = val
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If
            End If
            ' Also True when the DataFiles folder is missing or holds no matching folders.
            Return ok
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function

    Private Sub CloseThisForm()
        Try
            ' Invoke blocks the calling worker thread until the UI thread has run the close.
            If Me.InvokeRequired = True Then
                Dim d As New CloseThisFormDelegate(AddressOf CloseThisForm)
                Me.Invoke(d)
            Else
                m_CloseAllowed = True
                Me.Close()
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Private Sub SetProgressValue(ByVal ProgressVal As Integer)
        Try
            If Me.pb1.InvokeRequired = True Then
                ' BeginInvoke queues the update without making the worker wait.
                Me.pb1.BeginInvoke(New SetProgressValueDelegate(AddressOf Me.SetProgressValue), New Object() {ProgressVal})
            Else
                ' Values outside the bar's range are dropped instead of being assigned, since
                ' assigning them would throw.
                If ProgressVal >= pb1.Minimum And ProgressVal <= pb1.Maximum Then
                    pb1.Value = ProgressVal
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub

End Class
