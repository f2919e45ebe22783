''' <summary>
''' Tracks a list of volume-adjustment states for each device, keyed by a device string and indexed
''' by channel number, in one dictionary that every method shares. AddDevice and SetVolState create
''' or grow a device's list, filling new channels with Unchanged; GetVolState and DeviceHasState
''' only read it. SetDoneCancel and SetDoneCommit end a round by rewriting every channel in a given
''' final state through SetDeviceStates: FinalCancel goes back to Unchanged, and FinalCommit becomes
''' FinalComplete or Unchanged depending on whether the commit took effect. Exceptions are caught,
''' written to Trace and turned into a False or default return instead of being thrown. After
''' Dispose the dictionary is Nothing, so later calls end up in those catch blocks.
''' </summary>
Friend Class clsVolStates
    Implements IDisposable
    Public Enum VolStates
        Unchanged
        Working ' <-- Waiting for adjustment & commit
        AdjPending ' <-- In progress
        AdjActive ' <-- In progress
        FinalCancel ' <-- Completed; cancelled
        FinalCommit ' <-- In progress
        FinalComplete  ' <-- Completed; committed
    End Enum
    ''' <summary>
    ''' Lets Dispose clear and release the dictionary only on its first call.
    ''' </summary>
    Private m_Disposed As Boolean

    ''' <summary>
    ''' List index is the channel number; the lists here are only lengthened, never shortened, and a
    ''' whole entry goes only through RemoveDevice or ClearAllStates.
    ''' </summary>
    Private m_BoxStates As Dictionary(Of String, List(Of VolStates))
    Public Sub New()
        Try
            m_Disposed = False
            m_BoxStates = New Dictionary(Of String, List(Of VolStates))
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not m_Disposed Then
                m_Disposed = True

                If Not (m_BoxStates Is Nothing) Then
                    m_BoxStates.Clear()
                    m_BoxStates = Nothing
                End If
            End If

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Makes sure the device has at least NumChannels entries, appending Unchanged for missing
    ''' channels and keeping existing states; an empty key or a negative count returns False.
    ''' Example: a device with 2 states and NumChannels 4 gets Unchanged added at indexes 2 and 3,
    ''' while NumChannels 1 changes nothing and returns True.
    ''' </summary>
    Public Function AddDevice(ByVal MacNum As String, ByVal NumChannels As Integer) As Boolean
        Dim retval As Boolean
        Dim AlreadyExists As Boolean
        Dim bData As List(Of VolStates) = Nothing

        Try
            retval = False
            AlreadyExists = False
            If (Len(MacNum) > 0) And (NumChannels >= 0) Then
                If m_BoxStates.ContainsKey(MacNum) Then
                    AlreadyExists = True
                    bData = m_BoxStates(MacNum)
                End If

                ' An unknown device starts from an empty list, so with NumChannels 0 the check
                ' below returns True before the key is ever added to the dictionary.
                If (bData Is Nothing) Then bData = New List(Of VolStates)
                ' A list that is already long enough is left as it is, so existing channel states
                ' survive a repeated call.
                If bData.Count >= NumChannels Then
                    retval = True
                    GoTo ReturnValue
                End If

                Do While bData.Count < NumChannels
                    bData.Add(VolStates.Unchanged)
                Loop

                ' A known key is assigned back (the same list it already held), while a new key
                ' must go through Add.
                If AlreadyExists Then
                    m_BoxStates(MacNum) = bData
                Else
                    m_BoxStates.Add(MacNum, bData)
                End If

                retval = True
            End If

ReturnValue:
            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try
    End Function
    Public Function ClearAllStates() As Boolean
        Try
            m_BoxStates.Clear()

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True when any channel of the device holds VolState; an empty or unknown key gives False.
    ''' Example: states {Unchanged, Working} with VolState Working match at index 1 and the loop
    ''' stops.
    ''' </summary>
    Public Function DeviceHasState(ByVal MacNum As String, ByVal VolState As VolStates) As Boolean
        Dim retval As Boolean
        Dim b As Integer
        Dim bData As List(Of VolStates) = Nothing

        Try
            retval = False
            If (Len(MacNum) > 0) Then
                If m_BoxStates.ContainsKey(MacNum) Then
                    bData = m_BoxStates(MacNum)
                    If Not (bData Is Nothing) Then
                        If bData.Count > 0 Then
                            For b = 0 To (bData.Count - 1)
                                If bData(b) = VolState Then
                                    retval = True
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                End If
            End If

            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try
    End Function
    ''' <summary>
    ''' Unchanged is returned for an empty key, an unknown device, a negative channel or a channel
    ''' past the end of the list, so callers cannot tell a missing channel from one that really is
    ''' Unchanged.
    ''' </summary>
    Public Function GetVolState(ByVal MacNum As String, ByVal Channel As Integer) As VolStates
        Dim retval As VolStates
        Dim bData As List(Of VolStates) = Nothing

        Try
            retval = VolStates.Unchanged
            If (Len(MacNum) > 0) And (Channel >= 0) Then
                If m_BoxStates.ContainsKey(MacNum) Then
                    bData = m_BoxStates(MacNum)
                    If Not (bData Is Nothing) Then
                        If bData.Count > Channel Then
                            retval = bData(Channel)
                        End If
                    End If
                End If
            End If

            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try

    End Function
    ''' <summary>
    ''' Returns True whether or not the key was present; a Nothing key makes ContainsKey throw,
    ''' which ends in the catch and returns False.
    ''' </summary>
    Public Function RemoveDevice(ByVal MacNum As String) As Boolean
        Try
            If m_BoxStates.ContainsKey(MacNum) Then
                m_BoxStates.Remove(MacNum)
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Replaces every channel holding OldState with NewState and leaves the rest; True only means
    ''' no exception, not that anything matched. Example: {FinalCommit, Working, FinalCommit} moved
    ''' from FinalCommit to FinalComplete becomes {FinalComplete, Working, FinalComplete}.
    ''' </summary>
    Private Function SetDeviceStates(ByVal MacNum As String, ByVal OldState As VolStates, ByVal NewState As VolStates) As Boolean
        Dim b As Integer
        Dim Changed As Boolean
        Dim bData As List(Of VolStates) = Nothing

        Try
            Changed = False
            If (Len(MacNum) > 0) Then
                If m_BoxStates.ContainsKey(MacNum) Then
                    bData = m_BoxStates(MacNum)
                    If Not (bData Is Nothing) Then
                        If bData.Count > 0 Then
                            For b = 0 To (bData.Count - 1)
                                If bData(b) = OldState Then
                                    bData(b) = NewState
                                    Changed = True
                                End If
                            Next

                            ' The list was already changed in place, so this assignment stores the
                            ' same object again.
                            If Changed Then m_BoxStates(MacNum) = bData
                        End If
                    End If
                End If
            End If

            Return True

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Only channels in FinalCancel are reset to Unchanged; channels in any other state keep it.
    ''' </summary>
    Public Function SetDoneCancel(ByVal MacNum As String) As Boolean
        Dim retval As Boolean
        Try
            retval = SetDeviceStates(MacNum, VolStates.FinalCancel, VolStates.Unchanged)
            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try

    End Function
    ''' <summary>
    ''' WasCommitted picks the target for FinalCommit channels: FinalComplete when true, otherwise
    ''' Unchanged, so an unsuccessful commit leaves those channels as if never adjusted.
    ''' </summary>
    Public Function SetDoneCommit(ByVal MacNum As String, ByVal WasCommitted As Boolean) As Boolean
        Dim retval As Boolean
        Try
            If WasCommitted Then
                retval = SetDeviceStates(MacNum, VolStates.FinalCommit, VolStates.FinalComplete)
            Else
                retval = SetDeviceStates(MacNum, VolStates.FinalCommit, VolStates.Unchanged)
            End If

            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try
    End Function
    ''' <summary>
    ''' Sets one channel's state, creating the device entry and filling any lower channels with
    ''' Unchanged when needed. Example: an unknown device with Channel 2 gets {Unchanged, Unchanged,
    ''' NewState} added under its key.
    ''' </summary>
    Public Function SetVolState(ByVal MacNum As String, ByVal Channel As Integer, ByVal NewState As VolStates) As Boolean
        Dim retval As Boolean
        Dim AlreadyExists As Boolean
        Dim bData As List(Of VolStates) = Nothing

        Try
            retval = False
            AlreadyExists = False
            If (Len(MacNum) > 0) And (Channel >= 0) Then
                If m_BoxStates.ContainsKey(MacNum) Then
                    AlreadyExists = True
                    bData = m_BoxStates(MacNum)
                End If

                If (bData Is Nothing) Then bData = New List(Of VolStates)
                If bData.Count > Channel Then
                    ' Writes through the dictionary entry, which is the same list object as bData.
                    m_BoxStates(MacNum)(Channel) = NewState
                    retval = True
                    GoTo ReturnValue
                End If

                ' Uses <= because Count must reach Channel + 1 before index Channel exists.
                Do While bData.Count <= Channel
                    bData.Add(VolStates.Unchanged)
                Loop

                bData.Item(Channel) = NewState

                If AlreadyExists Then
                    m_BoxStates(MacNum) = bData
                Else
                    m_BoxStates.Add(MacNum, bData)
                End If

                retval = True
            End If

ReturnValue:
            Return retval

        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return retval
        End Try
    End Function
End Class
