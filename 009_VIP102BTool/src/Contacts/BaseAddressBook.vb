Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports VoipDataAccess.DataItems

Namespace Contacts

    ''' <summary>
    ''' A set of contact addresses, keyed by ContactID, with the default contact of each type, as
    ''' kept in a Voip Address Book file (XML). Used for files the user loads, merges or saves
    ''' (frmContactList, frmContactSelect); ManagedAddressBook adds the tool's own working book.
    ''' Contacts handed out are copies, so a caller may change them or remove entries while it walks
    ''' through them.
    ''' </summary>
    Friend Class BaseAddressBook

        Private Const ROOT_NODE As String = "VoipAddressBook"
        Private Const CONTACT_NODE As String = "Contact"
        Private Const DEFAULTS_NODE As String = "Defaults"
        Private Const ATTR_TOOL_REV As String = "ToolRev"
        Private Const ATTR_FORMAT As String = "Format"
        Private Const ATTR_MODIFIED As String = "UtcLastModified"
        ''' <summary>
        ''' Format of the files this version writes; a file with a higher one is newer.
        ''' </summary>
        Private Const FILE_FORMAT As Integer = 1

        Protected m_Contacts As New Dictionary(Of String, dbContactAddress)
        Protected m_Defaults As New DefaultContacts
        Protected m_ToolRev As String = ""

        Public Sub New()
        End Sub

#Region "Properties"

        ''' <summary>
        ''' Version of the tool that wrote the file last read; blank when the file does not say.
        ''' </summary>
        Public ReadOnly Property ToolRev As String
            Get
                Return m_ToolRev
            End Get
        End Property

        Public ReadOnly Property NumContacts As Integer
            Get
                Return m_Contacts.Count
            End Get
        End Property

#End Region

#Region "Contacts"

        Public Function Contains(ByVal ContactID As String) As Boolean
            Return (ContactID IsNot Nothing) AndAlso m_Contacts.ContainsKey(ContactID)
        End Function

        ''' <summary>
        ''' A copy of the contact, or Nothing when the ID is not in the book.
        ''' </summary>
        Public Function GetContact(ByVal ContactID As String) As dbContactAddress
            Try
                If Contains(ContactID) Then Return m_Contacts(ContactID).Clone()
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return Nothing
        End Function

        ''' <summary>
        ''' Copies of all contacts, keyed by ContactID.
        ''' </summary>
        Public Function GetContacts() As Dictionary(Of String, dbContactAddress)
            Dim Contacts As New Dictionary(Of String, dbContactAddress)
            Try
                For Each Item As KeyValuePair(Of String, dbContactAddress) In m_Contacts
                    Contacts.Add(Item.Key, Item.Value.Clone())
                Next
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return Contacts
        End Function

        ''' <summary>
        ''' A copy of the default contacts.
        ''' </summary>
        Public Function GetDefaults() As DefaultContacts
            Return m_Defaults.Clone()
        End Function

        ''' <summary>
        ''' Adds a contact with a new ID; False when the ID is blank or already used.
        ''' </summary>
        Public Overridable Function AddContact(ByVal Item As dbContactAddress) As Boolean
            Try
                If Item Is Nothing OrElse Not Item.HasValidID OrElse Contains(Item.ContactID) Then Return False
                m_Contacts.Add(Item.ContactID, Item.Clone())
                m_Defaults.SynchForAddressItem(Item)
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Replaces the contact with the same ID; False when there is none.
        ''' </summary>
        Public Overridable Function EditContact(ByVal Item As dbContactAddress) As Boolean
            Try
                If Item Is Nothing OrElse Not Contains(Item.ContactID) Then Return False
                m_Contacts(Item.ContactID) = Item.Clone()
                ' A contact that lost a type is no longer that type's default.
                m_Defaults.SynchForAddressItem(Item)
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        Public Overridable Function RemoveContact(ByVal ContactID As String) As Boolean
            Try
                If Not Contains(ContactID) Then Return False
                m_Contacts.Remove(ContactID)
                m_Defaults.Clear(ContactID)
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' A separate book holding copies of these contacts and defaults.
        ''' </summary>
        Public Function CloneToBase() As BaseAddressBook
            Try
                Dim Book As New BaseAddressBook
                Book.m_Contacts = GetContacts()
                Book.m_Defaults = GetDefaults()
                Book.m_ToolRev = m_ToolRev
                Return Book
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return Nothing
            End Try
        End Function

#End Region

#Region "File"

        ''' <summary>
        ''' Replaces the contents with those of the file. NotPresent: no such file; InvalidFile: not
        ''' a Voip Address Book; NotLoaded: it could not be read; NewerFile: written by a newer
        ''' tool (its contents are loaded); LoadDone otherwise.
        ''' </summary>
        Public Function ReadFromFile(ByVal FileName As String) As AddrBookStates
            Dim Doc As XDocument
            Try
                If String.IsNullOrEmpty(FileName) OrElse Not File.Exists(FileName) Then Return AddrBookStates.NotPresent

                Try
                    Doc = XDocument.Load(FileName)
                Catch ex As Xml.XmlException
                    Trace.WriteLine(ex.ToString)
                    Return AddrBookStates.InvalidFile
                End Try

                Dim Root As XElement = Doc.Root
                If Root Is Nothing OrElse Root.Name.LocalName <> ROOT_NODE Then Return AddrBookStates.InvalidFile

                Dim Contacts As New Dictionary(Of String, dbContactAddress)
                For Each Node As XElement In Root.Elements(CONTACT_NODE)
                    Dim Item As dbContactAddress = ReadContact(Node)
                    If Item IsNot Nothing AndAlso Item.HasValidID AndAlso Not Contacts.ContainsKey(Item.ContactID) Then
                        Contacts.Add(Item.ContactID, Item)
                    End If
                Next

                Dim Defaults As New DefaultContacts
                Dim DefNode As XElement = Root.Element(DEFAULTS_NODE)
                If DefNode IsNot Nothing Then
                    Defaults.Contractor = AttrValue(DefNode, "Contractor", "")
                    Defaults.Customer = AttrValue(DefNode, "Customer", "")
                    Defaults.Support = AttrValue(DefNode, "Support", "")
                End If

                m_Contacts = Contacts
                m_Defaults = Defaults
                m_ToolRev = AttrValue(Root, ATTR_TOOL_REV, "")

                Dim FileFormat As Integer = 0
                Integer.TryParse(AttrValue(Root, ATTR_FORMAT, "0"), FileFormat)
                Dim FileVers As Version = Nothing
                If FileFormat > FILE_FORMAT OrElse
                   (Version.TryParse(m_ToolRev, FileVers) AndAlso FileVers > My.Application.Info.Version) Then
                    Return AddrBookStates.NewerFile
                End If

                Return AddrBookStates.LoadDone
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return AddrBookStates.NotLoaded
            End Try
        End Function

        ''' <summary>
        ''' Writes the book to FileName. IncludeDefaults also writes the default contacts (kept only
        ''' in the tool's own book); KeepBackup first copies an existing file to FileName.bak.
        ''' </summary>
        Public Function WriteToFile(ByVal FileName As String, ByVal IncludeDefaults As Boolean, ByVal KeepBackup As Boolean) As Boolean
            Try
                If String.IsNullOrEmpty(FileName) Then Return False

                Dim Root As New XElement(ROOT_NODE,
                                         New XAttribute(ATTR_FORMAT, FILE_FORMAT),
                                         New XAttribute(ATTR_TOOL_REV, My.Application.Info.Version.ToString))
                If IncludeDefaults Then
                    Root.Add(New XElement(DEFAULTS_NODE,
                                          New XAttribute("Contractor", If(m_Defaults.Contractor, "")),
                                          New XAttribute("Customer", If(m_Defaults.Customer, "")),
                                          New XAttribute("Support", If(m_Defaults.Support, ""))))
                End If
                For Each Item As dbContactAddress In m_Contacts.Values
                    Root.Add(WriteContact(Item))
                Next

                If KeepBackup AndAlso File.Exists(FileName) Then File.Copy(FileName, FileName & ".bak", True)
                Dim Folder As String = Path.GetDirectoryName(FileName)
                If Not String.IsNullOrEmpty(Folder) AndAlso Not Directory.Exists(Folder) Then Directory.CreateDirectory(Folder)
                Dim Doc As New XDocument(Root)
                Doc.Save(FileName)
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' The string and flag properties of a contact, written as attributes of the same name.
        ''' </summary>
        Private Shared Function ContactProperties() As IEnumerable(Of PropertyInfo)
            Return GetType(dbContactAddress).GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(
                Function(p) p.CanRead AndAlso p.CanWrite AndAlso p.GetIndexParameters().Length = 0 AndAlso
                            (p.PropertyType Is GetType(String) OrElse p.PropertyType Is GetType(Boolean)))
        End Function

        Private Shared Function AttrValue(ByVal Node As XElement, ByVal AttrName As String, ByVal DefaultValue As String) As String
            Dim Attr As XAttribute = Node.Attribute(AttrName)
            Return If(Attr Is Nothing, DefaultValue, Attr.Value)
        End Function

        Private Shared Function WriteContact(ByVal Item As dbContactAddress) As XElement
            Dim Node As New XElement(CONTACT_NODE)
            For Each Prop As PropertyInfo In ContactProperties()
                Dim Value As Object = Prop.GetValue(Item, Nothing)
                If TypeOf Value Is Boolean Then
                    Node.SetAttributeValue(Prop.Name, If(CBool(Value), "true", "false"))
                Else
                    Node.SetAttributeValue(Prop.Name, If(CStr(Value), ""))
                End If
            Next
            Node.SetAttributeValue(ATTR_MODIFIED, GetUtcTimeString(Item.UtcLastModified))
            Return Node
        End Function

        Private Shared Function ReadContact(ByVal Node As XElement) As dbContactAddress
            Try
                Dim Item As New dbContactAddress
                For Each Prop As PropertyInfo In ContactProperties()
                    Dim Attr As XAttribute = Node.Attribute(Prop.Name)
                    If Attr IsNot Nothing Then
                        If Prop.PropertyType Is GetType(Boolean) Then
                            Prop.SetValue(Item, String.Equals(Attr.Value, "true", StringComparison.OrdinalIgnoreCase), Nothing)
                        Else
                            Prop.SetValue(Item, Attr.Value, Nothing)
                        End If
                    End If
                Next
                Dim Modified As DateTime
                If TryParseUtcTimeString(AttrValue(Node, ATTR_MODIFIED, ""), Modified) Then
                    Item.UtcLastModified = Modified
                End If
                Item.AdjustFieldLengths()
                Return Item
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return Nothing
            End Try
        End Function

#End Region

    End Class

End Namespace
