' Holds three groups of helpers. A nested settings holder ignores writes to most of its values
' while its lock flag is set. A most-recently-used file list is persisted through the VB
' GetSetting/SaveSetting store and mirrored as numbered items inside a ToolStrip drop-down menu,
' raising an event when one is clicked. A small tick-count stopwatch is also included. In
' clsMRUList, the name list in m_FileNames is the source of truth: LoadMRUList fills it from
' settings, each mutation calls SaveMRUList to rewrite the stored keys, and then RefreshDisplay
' rebuilds the menu items tracked in m_Items. Callers construct the list, call Initialize once to
' load and show it, and afterwards use Add, Remove or ClearAllFiles.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports VoipDeviceInfo

Partial Friend Class clsFileReader
    Partial Private Class clsReadVals
        ''' <summary>
        ''' While True, every setter below except Locked and NeedsUpdate silently ignores new
        ''' values, so the held values can be frozen after they are filled in.
        ''' </summary>
        Private m_Locked As Boolean = False
        Private m_MacNum As String = ""
        Private m_FilePath As String = ""
        Private m_DefaultsPath As String = ""
        Private m_DevType As Integer = 0
        Private m_PlatformTag As String = ""
        Private m_IPAddr As String = ""
        Private m_Channels As Integer = 0
        Private m_Inputs As Integer = 0
        Private m_Relays As Integer = 0
        Private m_VirtRelays As Integer = 0
        Private m_AuxInputs As Integer = 0
        Private m_SerialPorts As Integer = 0
        Private m_Flashers As Integer = 0
        Private m_InputChannels As Integer = 0
        Private m_InputConfig As Integer = 0
        Private m_ChangeDB As Boolean = False
        Private m_MissingOnly As Boolean = False
        Private m_SynchData As Boolean = False
        Private m_UseDefaults As Boolean = False
        Private m_SavedItems As DEFAULT_ITEMS_SAVED
        Private m_NeedsUpdate As Boolean = False
        Private m_VersObj As Version = VersFuncs.DefaultVersion
        Private m_FeatSet As New FeatureSet
        Public Property Locked() As Boolean
            Get
                Return m_Locked
            End Get
            Set(ByVal Value As Boolean)
                m_Locked = Value
            End Set
        End Property
        ''' <summary>
        ''' Compares case-insensitively (CompareMethod.Text), so "C:\Data\X.cfg" and "c:\data\x.cfg"
        ''' count as the default path; two empty paths also compare equal and return True.
        ''' </summary>
        Public ReadOnly Property PathIsDefault() As Boolean
            Get
                If (StrComp(m_FilePath, m_DefaultsPath, CompareMethod.Text) = 0) Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Each gated property follows the same pattern: the getter always returns the field, and
        ''' the setter assigns only while Locked is False, so a write to a locked instance is
        ''' dropped without error.
        ''' </summary>
        Public Property MacNum() As String
            Get
                Return m_MacNum
            End Get
            Set(ByVal Value As String)
                If (Not m_Locked) Then
                    m_MacNum = Value
                End If
            End Set
        End Property
        Public Property FilePath() As String
            Get
                Return m_FilePath
            End Get
            Set(ByVal Value As String)
                If (Not m_Locked) Then
                    m_FilePath = Value
                End If
            End Set
        End Property
        Public Property DefaultsPath() As String
            Get
                Return m_DefaultsPath
            End Get
            Set(ByVal Value As String)
                If (Not m_Locked) Then
                    m_DefaultsPath = Value
                End If
            End Set
        End Property

        Public Property DevType() As Integer
            Get
                Return m_DevType
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_DevType = Value
                End If
            End Set
        End Property
        Public Property PlatformTag() As String
            Get
                Return m_PlatformTag
            End Get
            Set(ByVal Value As String)
                If (Not m_Locked) Then
                    m_PlatformTag = Value
                End If
            End Set
        End Property
        Public Property IPAddr() As String
            Get
                Return m_IPAddr
            End Get
            Set(ByVal Value As String)
                If (Not m_Locked) Then
                    m_IPAddr = Value
                End If
            End Set
        End Property
        Public Property VersObj() As Version
            Get
                Return m_VersObj
            End Get
            Set(ByVal Value As Version)
                If (Not m_Locked) Then
                    m_VersObj = Value
                End If
            End Set
        End Property

        Public Property Channels() As Integer
            Get
                Return m_Channels
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_Channels = Value
                End If
            End Set
        End Property
        Public Property Inputs() As Integer
            Get
                Return m_Inputs
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_Inputs = Value
                End If
            End Set
        End Property
        Public Property Relays() As Integer
            Get
                Return m_Relays
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_Relays = Value
                End If
            End Set
        End Property
        Public Property VirtRelays() As Integer
            Get
                Return m_VirtRelays
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_VirtRelays = Value
                End If
            End Set
        End Property
        Public Property AuxInputs() As Integer
            Get
                Return m_AuxInputs
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_AuxInputs = Value
                End If
            End Set
        End Property
        Public Property SerialPorts() As Integer
            Get
                Return m_SerialPorts
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_SerialPorts = Value
                End If
            End Set
        End Property
        Public Property Flashers() As Integer
            Get
                Return m_Flashers
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_Flashers = Value
                End If
            End Set
        End Property
        Public Property InputChannels() As Integer
            Get
                Return m_InputChannels
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_InputChannels = Value
                End If
            End Set
        End Property
        Public Property InputConfig() As Integer
            Get
                Return m_InputConfig
            End Get
            Set(ByVal Value As Integer)
                If (Not m_Locked) Then
                    m_InputConfig = Value
                End If
            End Set
        End Property

        Public Property ChangeDB() As Boolean
            Get
                Return m_ChangeDB
            End Get
            Set(ByVal Value As Boolean)
                If (Not m_Locked) Then
                    m_ChangeDB = Value
                End If
            End Set
        End Property
        Public Property MissingOnly() As Boolean
            Get
                Return m_MissingOnly
            End Get
            Set(ByVal Value As Boolean)
                If (Not m_Locked) Then
                    m_MissingOnly = Value
                End If
            End Set
        End Property
        Public Property SynchData() As Boolean
            Get
                Return m_SynchData
            End Get
            Set(ByVal Value As Boolean)
                If (Not m_Locked) Then
                    m_SynchData = Value
                End If
            End Set
        End Property
        Public Property UseDefaults() As Boolean
            Get
                Return m_UseDefaults
            End Get
            Set(ByVal Value As Boolean)
                If (Not m_Locked) Then
                    m_UseDefaults = Value
                End If
            End Set
        End Property
        Public Property SavedItems() As DEFAULT_ITEMS_SAVED
            Get
                Return m_SavedItems
            End Get
            Set(ByVal Value As DEFAULT_ITEMS_SAVED)
                If (Not m_Locked) Then
                    m_SavedItems = Value
                End If
            End Set
        End Property
        ''' <summary>
        ''' A Nothing assignment is replaced by a fresh FeatureSet, so the getter never returns
        ''' Nothing after construction while unlocked writes are the only way to change it.
        ''' </summary>
        Public Property FeatSet() As FeatureSet
            Get
                Return m_FeatSet
            End Get
            Set(ByVal Value As FeatureSet)
                If Not m_Locked Then
                    If (Value Is Nothing) Then
                        m_FeatSet = New FeatureSet
                    Else
                        m_FeatSet = Value
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Not gated by Locked, so this flag can still be raised or cleared on a frozen instance.
        ''' </summary>
        Public Property NeedsUpdate() As Boolean
            Get
                Return m_NeedsUpdate
            End Get
            Set(ByVal Value As Boolean)
                m_NeedsUpdate = Value
            End Set
        End Property
    End Class
End Class

''' <summary>
''' Carries the stored full path of the clicked MRU entry to OpenFile handlers, as opposed to the
''' shortened text shown in the menu.
''' </summary>
Friend Class MRUOpenEventArgs
    Inherits EventArgs

    Private m_FileName As String
    Public Sub New(ByVal File_Name As String)
        Try
            m_FileName = File_Name
        Catch ex As Exception
        End Try

    End Sub
    Public ReadOnly Property FileName() As String
        Get
            Return m_FileName
        End Get
    End Property
End Class

Friend Class clsMRUFile
    Private m_FileName As String
    Private m_DisplayName As String

    ''' <summary>
    ''' Lets list controls show the prepared display name, falling back to the full file name when
    ''' DisplayName is empty or Nothing (Len returns 0 for both).
    ''' </summary>
    Public Overrides Function ToString() As String
        If (Len(DisplayName) > 0) Then
            Return (m_DisplayName)
        Else
            Return (m_FileName)
        End If
    End Function
    Public Property FileName() As String
        Get
            Return m_FileName
        End Get
        Set(ByVal Value As String)
            m_FileName = Value
        End Set
    End Property
    Public Property DisplayName() As String
        Get
            Return m_DisplayName
        End Get
        Set(ByVal Value As String)
            m_DisplayName = Value
        End Set
    End Property
End Class


Friend Class clsMRUList
    ''' <summary>
    ''' Selects how GetRecentFiles builds each DisplayName; any value other than FileOnly or
    ''' ShortPath is treated as FullPath.
    ''' </summary>
    Public Enum DisplayStyle
        FullPath = 1
        FileOnly
        ShortPath
    End Enum
    Public Const DEF_FILE_KEY_NAME As String = "FileName"
    Public Const DEF_SECT_KEY_NAME As String = "MRUList"
    ''' <summary>
    ''' NumEntries is clamped to the range 1 to MAX_MRU_ENTRIES, so at most ten names are kept,
    ''' loaded or saved.
    ''' </summary>
    Public Const DEF_MRU_ENTRIES As Integer = 4
    Public Const MAX_MRU_ENTRIES As Integer = 10
    ''' <summary>
    ''' DisplayLen outside MIN_DISPLAY_LEN to MAX_DISPLAY_LEN is replaced by this default, for
    ''' example 5 or 200 both become 50.
    ''' </summary>
    Public Const DEF_DISPLAY_LEN As Integer = 50
    Public Const MIN_DISPLAY_LEN As Integer = 10
    Public Const MAX_DISPLAY_LEN As Integer = 100
    ''' <summary>
    ''' Shell helper that shortens a path to fit a character count by replacing middle folders with
    ''' an ellipsis; the result is written into the caller-supplied string buffer.
    ''' </summary>
    Private Declare Auto Function PathCompactPathEx Lib "shlwapi.dll" (ByVal pszOut As String, ByVal pszSrc As String, _
                                                       ByVal cchMax As Integer, ByVal dwFlags As Integer) As Boolean

    ''' <summary>
    ''' Set only during construction so property setters skip their side effects: NumEntries does
    ''' not save and ParentMenu does not clear any items.
    ''' </summary>
    Private m_Locked As Boolean = False
    Private m_AppName As String = ""
    Private m_FileKeyName As String = DEF_FILE_KEY_NAME
    Private m_SectKeyName As String = DEF_SECT_KEY_NAME
    Private m_NumEntries As Integer = DEF_MRU_ENTRIES
    Private m_DisplayLen As Integer = DEF_DISPLAY_LEN
    ''' <summary>
    ''' Menu whose DropDownItems receive the MRU entries, starting at ParentIndex; when Nothing, the
    ''' list is still kept and saved but nothing is shown.
    ''' </summary>
    Private m_ParentMenu As ToolStripMenuItem = Nothing
    Private m_ParentIndex As Integer = 0
    Private m_SeparatorMenu As Boolean = False
    ''' <summary>
    ''' m_FileNames holds the full paths, newest first; m_Items holds exactly the separator and menu
    ''' items this class inserted, so they can be removed again without touching other menu entries.
    ''' </summary>
    Private m_FileNames As List(Of String) = Nothing
    Private m_Items As List(Of ToolStripItem) = Nothing
    ''' <summary>
    ''' Raised from MRUItem_Click with the clicked menu item as sender and the entry's full path in
    ''' the arguments.
    ''' </summary>
    Public Event OpenFile(ByVal sender As Object, ByVal e As MRUOpenEventArgs)

    Public Sub New()
        Me.New("", DEF_MRU_ENTRIES, Nothing, 0, False)
    End Sub
    Public Sub New(ByVal ApplicationName As String)
        Me.New(ApplicationName, DEF_MRU_ENTRIES, Nothing, 0, False)
    End Sub
    Public Sub New(ByVal ApplicationName As String, ByVal EntryCount As Integer)
        Me.New(ApplicationName, EntryCount, Nothing, 0, False)
    End Sub
    ''' <summary>
    ''' The lists must exist before the property setters run, because ParentMenu's unlocked path and
    ''' NumEntries' save path both use them. Locking matters here: an unlocked NumEntries change
    ''' would call SaveMRUList with the still-empty list and erase the stored entries before
    ''' Initialize could load them.
    ''' </summary>
    Public Sub New(ByVal ApplicationName As String, ByVal EntryCount As Integer, ByVal DestMenu As ToolStripMenuItem, _
                   ByVal DestIndex As Integer, ByVal ShowSeparator As Boolean)
        Try
            m_Locked = True
            m_FileNames = New List(Of String)
            m_Items = New List(Of ToolStripItem)
            Me.AppName = ApplicationName
            Me.NumEntries = EntryCount
            Me.ParentMenu = DestMenu
            Me.ParentIndex = DestIndex
            Me.SeparatorMenu = ShowSeparator
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        Finally
            m_Locked = False
        End Try
    End Sub
    ''' <summary>
    ''' Used as the application key for GetSetting and SaveSetting; an empty value falls back to the
    ''' assembly title in both the getter and the setter.
    ''' </summary>
    Public Property AppName() As String
        Get
            If (Len(m_AppName) > 0) Then
                Return m_AppName
            Else
                Return My.Application.Info.Title
            End If
        End Get
        Set(ByVal Value As String)
            If (Len(Value) > 0) Then
                m_AppName = Value
            Else
                m_AppName = My.Application.Info.Title
            End If
        End Set
    End Property
    ''' <summary>
    ''' The getter repeats the range check, so even an out-of-range field value yields
    ''' DEF_DISPLAY_LEN.
    ''' </summary>
    Public Property DisplayLen() As Integer
        Get
            If ((m_DisplayLen >= MIN_DISPLAY_LEN) And _
                (m_DisplayLen <= MAX_DISPLAY_LEN)) Then
                Return m_DisplayLen
            Else
                Return DEF_DISPLAY_LEN
            End If
        End Get
        Set(ByVal Value As Integer)
            If ((Value >= MIN_DISPLAY_LEN) And _
                (Value <= MAX_DISPLAY_LEN)) Then
                m_DisplayLen = Value
            Else
                m_DisplayLen = DEF_DISPLAY_LEN
            End If
        End Set
    End Property
    Public Property FileKeyName() As String
        Get
            If (Len(m_FileKeyName) > 0) Then
                Return m_FileKeyName
            Else
                Return DEF_FILE_KEY_NAME
            End If
        End Get
        Set(ByVal Value As String)
            If (Len(Value) > 0) Then
                m_FileKeyName = Value
            Else
                m_FileKeyName = DEF_FILE_KEY_NAME
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clamps the value: 0 or negative becomes 1 and 15 becomes 10. When unlocked and the count
    ''' actually changed, SaveMRUList trims the in-memory list to the new count and rewrites the
    ''' stored keys. The menu is not rebuilt here.
    ''' </summary>
    Public Property NumEntries() As Integer
        Get
            Return m_NumEntries
        End Get
        Set(ByVal Value As Integer)
            Dim tmpVal As Integer
            tmpVal = m_NumEntries
            If (Value < 1) Then
                m_NumEntries = 1
            ElseIf (Value > MAX_MRU_ENTRIES) Then
                m_NumEntries = MAX_MRU_ENTRIES
            Else
                m_NumEntries = Value
            End If
            ' tmpVal holds the count before clamping, so setting the same effective value, for
            ' example 12 when already 10, does not trigger a save.
            If ((Not m_Locked) AndAlso (tmpVal <> m_NumEntries)) Then
                SaveMRUList()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Negative positions are stored as 0; values larger than the menu's item count are clamped
    ''' later, inside RefreshDisplay.
    ''' </summary>
    Public Property ParentIndex() As Integer
        Get
            If (m_ParentIndex >= 0) Then
                Return m_ParentIndex
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If (Value >= 0) Then
                m_ParentIndex = Value
            Else
                m_ParentIndex = 0
            End If
        End Set
    End Property
    Public Property ParentMenu() As ToolStripMenuItem
        Get
            Return m_ParentMenu
        End Get
        Set(ByVal Value As ToolStripMenuItem)
            ' While locked the menu is simply assigned. Otherwise the items already inserted into
            ' the old menu are removed first, and if that removal fails the old menu is kept.
            If (m_Locked) Then
                m_ParentMenu = Value
            ElseIf (ClearDisplay()) Then
                m_ParentMenu = Value
            End If
        End Set
    End Property
    Public Property SectKeyName() As String
        Get
            If (Len(m_SectKeyName) > 0) Then
                Return m_SectKeyName
            Else
                Return DEF_SECT_KEY_NAME
            End If
        End Get
        Set(ByVal Value As String)
            If (Len(Value) > 0) Then
                m_SectKeyName = Value
            Else
                m_SectKeyName = DEF_SECT_KEY_NAME
            End If
        End Set
    End Property
    Public Property SeparatorMenu() As Boolean
        Get
            Return m_SeparatorMenu
        End Get
        Set(ByVal Value As Boolean)
            m_SeparatorMenu = Value
        End Set
    End Property
    ''' <summary>
    ''' Walks m_Items backwards so RemoveAt never shifts entries that are still to be visited. Each
    ''' item is removed from the parent's DropDownItems and from the tracking list. With no parent
    ''' menu only the tracking list is emptied. Returns False if any removal throws.
    ''' </summary>
    Private Function ClearDisplay() As Boolean
        Try
            If (m_ParentMenu Is Nothing) Then
                m_Items.Clear()
            Else
                If (m_Items.Count > 0) Then
                    For I As Integer = m_Items.Count - 1 To 0 Step -1
                        Dim oItem As ToolStripItem = m_Items(I)
                        m_ParentMenu.DropDownItems.Remove(oItem)
                        m_Items.RemoveAt(I)
                    Next
                End If
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns longName unchanged when it is empty, when the API call fails, when the compacted
    ''' result trims to nothing, or on any exception, so callers always get usable text.
    ''' </summary>
    Private Function GetShortDisplayName(ByVal longName As String, ByVal maxLen As Integer) As String
        Dim shortName As String
        Dim charList(1) As Char
        Try
            If (Len(longName) = 0) Then
                shortName = longName
            Else
                ' The buffer is padded with spaces to twice maxLen plus two characters, leaving
                ' room for the API's output and its terminating null inside the passed string.
                shortName = New String(" "c, maxLen + maxLen + 2)
                If PathCompactPathEx(shortName, longName, maxLen, 0) Then
                    charList(0) = Chr(0)
                    charList(1) = " "c
                    ' The first Trim drops the space padding; the second strips the null
                    ' terminator and any spaces around it, leaving only the compacted path text.
                    shortName = shortName.Trim()
                    shortName = shortName.Trim(charList)
                Else
                    shortName = longName
                End If
                If (Len(shortName) = 0) Then
                    shortName = longName
                End If
            End If
            Return shortName
        Catch ex As Exception
            Return longName
        End Try
    End Function
    ''' <summary>
    ''' Reads keys FileKeyName1 up to FileKeyName&lt;NumEntries&gt; from section SectKeyName. Empty
    ''' or missing keys are skipped, so a gap at FileName2 moves FileName3 up into the second slot
    ''' of the list.
    ''' </summary>
    Private Function LoadMRUList() As Boolean
        Try
            Dim I As Integer
            Dim sFile As String
            m_FileNames.Clear()
            For I = 1 To m_NumEntries
                sFile = GetSetting(Me.AppName, Me.SectKeyName, Me.FileKeyName & I, "")
                If (Len(sFile) > 0) Then
                    m_FileNames.Add(sFile)
                End If
            Next
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' The menu text holds the shortened name, so the full path is read back from the item's Tag.
    ''' Items with an empty Tag raise no event.
    ''' </summary>
    Private Sub MRUItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim objMenu As ToolStripMenuItem
            Dim sFile As String
            objMenu = CType(sender, ToolStripMenuItem)
            sFile = CStr(objMenu.Tag)
            If (Len(sFile) > 0) Then
                RaiseEvent OpenFile(objMenu, New MRUOpenEventArgs(sFile))
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes the whole section before writing so that keys from a longer earlier list do not
    ''' linger. For example, going from four saved names to two leaves no stale FileName3 or
    ''' FileName4.
    ''' </summary>
    Private Function SaveMRUList() As Boolean
        Try
            ' The section is deleted only when key 1 holds a value, so nothing is deleted when the
            ' stored list is already empty.
            If (Len(GetSetting(Me.AppName, Me.SectKeyName, Me.FileKeyName & "1", "")) > 0) Then
                DeleteSetting(Me.AppName, Me.SectKeyName)
            End If
            If (m_FileNames.Count > 0) Then
                ' Trims the oldest entries from the end until the list fits NumEntries, keeping
                ' the in-memory list consistent with what is stored.
                While (m_FileNames.Count > m_NumEntries)
                    m_FileNames.RemoveAt(m_FileNames.Count - 1)
                End While
            End If
            If (m_FileNames.Count > 0) Then
                For I As Integer = 0 To m_FileNames.Count - 1
                    ' Keys are numbered from the list position plus one, so the newest entry is
                    ' always stored under FileKeyName1.
                    If (Len(m_FileNames(I)) > 0) Then
                        SaveSetting(Me.AppName, Me.SectKeyName, Me.FileKeyName & CStr(I + 1), m_FileNames(I))
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Moves or inserts the name at the top, trims the list to NumEntries, saves and redraws. With
    ''' NumEntries 4 and list [a,b,c,d], Add "c" gives [c,a,b,d], while Add "e" gives [e,a,b,c] and
    ''' drops d. Returns False for an empty name or when saving or redrawing fails.
    ''' </summary>
    Public Function Add(ByVal FileName As String) As Boolean
        Try
            Dim bOK As Boolean = True
            If (Len(FileName) = 0) Then
                bOK = False
            Else
                Dim bDone As Boolean = False
                ' Removes every existing copy, not just the first. IndexOf uses ordinal,
                ' case-sensitive equality, so "C:\A.txt" and "c:\a.txt" are kept as separate
                ' entries.
                While (Not bDone)
                    Dim intPos As Integer
                    intPos = m_FileNames.IndexOf(FileName)
                    If (intPos >= 0) Then
                        m_FileNames.RemoveAt(intPos)
                    Else
                        bDone = True
                    End If
                End While
                m_FileNames.Insert(0, FileName)
                While (m_FileNames.Count > m_NumEntries)
                    m_FileNames.RemoveAt(m_FileNames.Count - 1)
                End While
                If Not (SaveMRUList()) Then
                    bOK = False
                End If
                If (Not (RefreshDisplay())) Then
                    bOK = False
                End If
            End If
            Return bOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Empties the list; SaveMRUList then removes the stored section, and RefreshDisplay takes the
    ''' items out of the menu, including any separator.
    ''' </summary>
    Public Function ClearAllFiles() As Boolean
        Try
            Dim bOK As Boolean = True
            m_FileNames.Clear()
            If Not (SaveMRUList()) Then
                bOK = False
            End If
            If (Not (RefreshDisplay())) Then
                bOK = False
            End If
            Return bOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    Public Function GetFileCount() As Integer
        Try
            Return m_FileNames.Count
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Builds a new list on every call, skipping empty names. On an outer failure it returns
    ''' whatever was collected so far, which can be Nothing only if the first allocation itself
    ''' fails.
    ''' </summary>
    Public Function GetRecentFiles(ByVal ItemStyle As DisplayStyle) As List(Of clsMRUFile)
        Dim ItemColl As List(Of clsMRUFile) = Nothing
        Dim I As Integer
        Dim sFile As String
        Dim oItem As clsMRUFile

        Try
            ItemColl = New List(Of clsMRUFile)
            If (m_FileNames.Count > 0) Then
                For I = 0 To m_FileNames.Count - 1
                    sFile = m_FileNames.Item(I)
                    If (Len(sFile) > 0) Then
                        oItem = New clsMRUFile
                        oItem.FileName = sFile
                        Try
                            Select Case ItemStyle
                                Case DisplayStyle.FileOnly
                                    oItem.DisplayName = Path.GetFileName(sFile)
                                Case DisplayStyle.ShortPath
                                    oItem.DisplayName = GetShortDisplayName(sFile, DisplayLen)
                                Case Else 'DisplayStyle.FullPath
                                    oItem.DisplayName = sFile
                            End Select
                        Catch ex As Exception
                            ' If deriving the styled display name throws, the entry is still
                            ' returned, showing its full path.
                            oItem.DisplayName = sFile
                        End Try
                        ItemColl.Add(oItem)
                    End If
                Next
            End If
            Return ItemColl
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return ItemColl
        End Try
    End Function
    ''' <summary>
    ''' Must run after construction to load the stored names and insert them into the menu. Both
    ''' steps are attempted even if loading fails.
    ''' </summary>
    Public Function Initialize() As Boolean
        Try
            Dim bOK As Boolean = True
            If (Not (LoadMRUList())) Then
                bOK = False
            End If
            If (Not (RefreshDisplay())) Then
                bOK = False
            End If
            Return bOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the menu from scratch: it removes previously inserted items, then inserts an
    ''' optional separator and one item per name, starting at ParentIndex. Nothing is inserted when
    ''' the list is empty, including no separator.
    ''' </summary>
    Public Function RefreshDisplay() As Boolean
        Try
            Dim bOK As Boolean = True
            If (Not (ClearDisplay())) Then
                bOK = False
            ElseIf (m_ParentMenu IsNot Nothing) Then
                If (m_FileNames.Count > 0) Then
                    Dim I As Integer
                    Dim intNum As Integer
                    Dim sTmp As String
                    Dim destIndex As Integer = ParentIndex
                    ' With ParentIndex 7 and only 3 existing drop-down items, insertion starts at
                    ' position 3, which is the end of the menu.
                    If (destIndex > m_ParentMenu.DropDownItems.Count) Then
                        destIndex = m_ParentMenu.DropDownItems.Count
                    End If
                    ' The separator is tracked in m_Items like the file items, so the next
                    ' ClearDisplay removes it too.
                    If (SeparatorMenu) Then
                        Dim oSep As New ToolStripSeparator
                        oSep.Tag = ""
                        m_ParentMenu.DropDownItems.Insert(destIndex, oSep)
                        m_Items.Add(oSep)
                        destIndex += 1
                    End If
                    For I = 0 To m_FileNames.Count - 1
                        intNum = I + 1
                        ' Builds an access-key prefix: entries 1 to 9 get "&1" to "&9", and entry
                        ' 10 gets "1&0" so that 0 becomes its key.
                        If (intNum < 10) Then
                            'Skip 10, 11, ... for now
                            sTmp = "&" & CStr(intNum)
                        ElseIf (intNum = 10) Then
                            '10 gets the digits swapped so it looks neater
                            sTmp = "1&0"
                        Else
                            sTmp = CStr(intNum)
                        End If
                        ' The visible text uses the compacted path limited by DisplayLen, while
                        ' the Tag keeps the full path for MRUItem_Click.
                        sTmp &= " " & GetShortDisplayName(m_FileNames(I), DisplayLen)
                        'Create the menu item
                        Dim newMenu As New ToolStripMenuItem(sTmp, Nothing, AddressOf MRUItem_Click)
                        newMenu.Tag = m_FileNames(I)
                        m_ParentMenu.DropDownItems.Insert(destIndex, newMenu)
                        m_Items.Add(newMenu)
                        destIndex += 1
                    Next
                End If
            End If
            Return bOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes every exact, case-sensitive copy of the name. Saving and redrawing happen only when
    ''' something was removed; otherwise the method returns True and leaves the list unchanged.
    ''' </summary>
    Public Function Remove(ByVal FileName As String) As Boolean
        Try
            Dim bOK As Boolean = True
            If (Len(FileName) = 0) Then
                bOK = False
            Else
                Dim bDone As Boolean = False
                Dim bFound As Boolean = False
                While (Not bDone)
                    Dim intPos As Integer
                    intPos = m_FileNames.IndexOf(FileName)
                    If (intPos >= 0) Then
                        m_FileNames.RemoveAt(intPos)
                        bFound = True
                    Else
                        bDone = True
                    End If
                End While
                If (bFound) Then
                    If Not (SaveMRUList()) Then
                        bOK = False
                    End If
                    If (Not (RefreshDisplay())) Then
                        bOK = False
                    End If
                End If
            End If

            Return bOK
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Measures elapsed milliseconds using Environment.TickCount between StartTimer and StopTimer.
''' </summary>
Friend Class clsTimer
    Private start As Integer
    Private finish As Integer
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub StartTimer()
        Try
            ' Resetting finish to 0 marks the timer as running, so Elapsed then measures against
            ' the current tick count.
            start = Environment.TickCount
            finish = 0
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    Public Sub StopTimer()
        Try
            finish = Environment.TickCount
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Returns milliseconds from start to the stop time, or to now while running. On an exception
    ''' it returns Integer.MaxValue.
    ''' </summary>
    Public ReadOnly Property Elapsed() As Integer
        Get
            Try
                If (finish = 0) Then
                    Return Math.Abs(Environment.TickCount - start)
                Else
                    Return Math.Abs(finish - start)
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return Integer.MaxValue
            End Try
        End Get
    End Property
End Class
