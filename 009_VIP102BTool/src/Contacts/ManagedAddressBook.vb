Imports System.IO
Imports VoipDataAccess.DataItems

Namespace Contacts

    ''' <summary>
    ''' The tool's working address book, kept in DataFile. Every change is written to the file at
    ''' once (with the defaults, the previous file kept as DataFile.bak). The window that shows it
    ''' (frmContactList) reads CurrentState to decide which commands are allowed.
    ''' </summary>
    Friend Class ManagedAddressBook
        Inherits BaseAddressBook

        Private m_DataFile As String = ""
        Private m_State As AddrBookStates = AddrBookStates.NotLoaded

        ''' <summary>
        ''' Reads the book from DataFile. A missing file gives an empty book that the first change
        ''' creates.
        ''' </summary>
        Public Sub New(ByVal DataFile As String)
            MyBase.New()
            Try
                m_DataFile = DataFile
                m_State = ReadFromFile(m_DataFile)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
        End Sub

        Public ReadOnly Property DataFile As String
            Get
                Return m_DataFile
            End Get
        End Property

        ''' <summary>
        ''' How the working file was found when read (NotPresent until the first change is saved).
        ''' </summary>
        Public ReadOnly Property CurrentState As AddrBookStates
            Get
                Return m_State
            End Get
        End Property

        ''' <summary>
        ''' The working file and its backup may not be used for loading or saving other books.
        ''' </summary>
        Public Function IsReservedFile(ByVal FileName As String) As Boolean
            Try
                If String.IsNullOrEmpty(FileName) OrElse String.IsNullOrEmpty(m_DataFile) Then Return False
                Dim FullName As String = Path.GetFullPath(FileName)
                Dim WorkFile As String = Path.GetFullPath(m_DataFile)
                Return String.Equals(FullName, WorkFile, StringComparison.OrdinalIgnoreCase) OrElse
                       String.Equals(FullName, WorkFile & ".bak", StringComparison.OrdinalIgnoreCase)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return True
            End Try
        End Function

        ''' <summary>
        ''' An ID not used by any contact of the book.
        ''' </summary>
        Public Function GetNewContactID() As String
            Dim NewID As String
            Do
                NewID = Guid.NewGuid().ToString("N").ToUpperInvariant()
            Loop While Contains(NewID)
            Return NewID
        End Function

        Public Overrides Function AddContact(ByVal Item As dbContactAddress) As Boolean
            Return MyBase.AddContact(Item) AndAlso SaveBook()
        End Function

        Public Overrides Function EditContact(ByVal Item As dbContactAddress) As Boolean
            Return MyBase.EditContact(Item) AndAlso SaveBook()
        End Function

        Public Overrides Function RemoveContact(ByVal ContactID As String) As Boolean
            Return MyBase.RemoveContact(ContactID) AndAlso SaveBook()
        End Function

        ''' <summary>
        ''' Stores the default contact of each type (an empty ID: none) and saves the book.
        ''' </summary>
        Public Function SetDefaults(ByVal Defaults As DefaultContacts) As Boolean
            Try
                If Not m_Defaults.CopyValues(Defaults) Then Return False
                Return SaveBook()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Empties the book, defaults included.
        ''' </summary>
        Public Function CreateNewAddressBook() As Boolean
            Try
                m_Contacts.Clear()
                m_Defaults.Clear()
                Return SaveBook()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Takes the contacts of Book (read from SourceFile) into this one: a contact with the same
        ''' ID is replaced. With ReplaceAll the book holds only Book's contacts afterwards.
        ''' </summary>
        Public Function Merge(ByVal Book As BaseAddressBook, ByVal ReplaceAll As Boolean, ByVal SourceFile As String) As Boolean
            Try
                If Book Is Nothing Then Return False

                If ReplaceAll Then
                    For Each ContactID As String In New List(Of String)(m_Contacts.Keys)
                        m_Defaults.Clear(ContactID)
                    Next
                    m_Contacts.Clear()
                End If

                For Each Item As dbContactAddress In Book.GetContacts().Values
                    m_Contacts(Item.ContactID) = Item
                    m_Defaults.SynchForAddressItem(Item)
                Next

                Trace.WriteLine("Address book: " & Book.NumContacts & " entries taken from " & SourceFile)
                Return SaveBook()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        Private Function SaveBook() As Boolean
            If WriteToFile(m_DataFile, True, True) Then
                If m_State <> AddrBookStates.LoadDone AndAlso m_State <> AddrBookStates.NewerFile Then m_State = AddrBookStates.LoadDone
                Return True
            End If
            Return False
        End Function

    End Class

End Namespace
