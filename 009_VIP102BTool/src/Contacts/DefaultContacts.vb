Namespace Contacts
    ''' <summary>
    ''' Supports the program settings feature to remember default choices for contacts
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class DefaultContacts
        Implements ICloneable

        Public Sub New()
            'Public constructor
            Me.Contractor = ""  'set to unknown ID
            Me.Customer = ""
            Me.Support = ""
        End Sub

#Region "Interface Methods"

        ''' <summary>
        ''' The ICloneable member is private, so callers using the class directly get the typed
        ''' Clone rather than Object.
        ''' </summary>
        Private Function Clone1() As Object Implements System.ICloneable.Clone
            Return Me.Clone()
        End Function

        ''' <summary>
        ''' MemberwiseClone makes a shallow copy. All three fields are immutable strings, so later
        ''' changes to the copy never reach this instance.
        ''' </summary>
        Public Function Clone() As DefaultContacts
            Return DirectCast(Me.MemberwiseClone(), DefaultContacts)
        End Function
#End Region

#Region "Public Methods - General"

        Public Sub Clear()
            'Resets item to default state for WriteLine, etc.

            Try  'make sure we don't error out
                Me.Contractor = ""  'set to unknown ID
                Me.Customer = ""
                Me.Support = ""
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Sub

        Public Sub Clear(ByVal ContactID As String)
            'Clears all ID references for a given ContactID

            Try  'make sure we don't error out
                ' One contact can hold several roles, so every matching role is cleared, not just
                ' the first. A Nothing ID compares equal to "" here, so only roles that are
                ' already empty match it.
                If ContactID = Me.Contractor Then Me.Contractor = ""
                If ContactID = Me.Customer Then Me.Customer = ""
                If ContactID = Me.Support Then Me.Support = ""
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Sub

        Public Function CopyValues(ByVal src As DefaultContacts) As Boolean
            'Copies in the properties from the source - does NOT do data access

            Try
                ' A Nothing source resets this item to the empty state and still reports success.
                If src Is Nothing Then  'default to empty
                    Me.Clear()  'resets to empty item
                Else
                    'copy valid source data
                    Me.Contractor = src.Contractor
                    Me.Customer = src.Customer
                    Me.Support = src.Support
                End If

                Return True

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try

        End Function

        Public Function IsDefaultItem(ByVal ContactID As String, ByVal ContactType As ContactTypes) As Boolean
            'Returns true if the supplied contact ID matches the type specified 

            Try
                ' A Nothing or empty ID never matches, so an unset "" default is never reported as
                ' a default. ContactTypes.None also falls through to False.
                IsDefaultItem = False

                If ContactID IsNot Nothing Then
                    If ContactID.Length > 0 Then

                        'Now we can check
                        Select Case ContactType
                            Case ContactTypes.Contractor
                                If ContactID = Me.Contractor Then IsDefaultItem = True
                            Case ContactTypes.Customer
                                If ContactID = Me.Customer Then IsDefaultItem = True
                            Case ContactTypes.Support
                                If ContactID = Me.Support Then IsDefaultItem = True
                        End Select

                    End If
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try

        End Function

        Public Function SettingsMatch(ByVal OtherItem As DefaultContacts) As Boolean
            'Returns true if all default settings match those of the other item

            Try
                Dim DisqualifyingDifference As Boolean = False
                If OtherItem Is Nothing Then

                    DisqualifyingDifference = True
                ElseIf StrComp(Me.Contractor, OtherItem.Contractor) <> 0 Then

                    DisqualifyingDifference = True
                ElseIf StrComp(Me.Customer, OtherItem.Customer) <> 0 Then

                    DisqualifyingDifference = True
                ElseIf StrComp(Me.Support, OtherItem.Support) <> 0 Then

                    DisqualifyingDifference = True
                End If

                Return Not DisqualifyingDifference

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return False
            End Try
        End Function

        Public Function SynchForAddressItem(ByVal Item As VoipDataAccess.DataItems.dbContactAddress) As Boolean
            'Checks for de-facto default settings to verify that the ID is still an active default
            'Returns false only if the incoming item is missing or has missing information 
            'Call this to ensure we're still pointing to an active default ID

            Try
                ' True means the item could be checked, even when a default was cleared along the
                ' way.
                SynchForAddressItem = True  'default to valid ID 

                If Item Is Nothing Then
                    SynchForAddressItem = False  'no way we can have a valid setting
                Else
                    Dim idString As String = Item.ContactID
                    ' A Nothing ContactID throws here, and the catch turns that into False.
                    If idString.Length = 0 Then  'we are missing our default join ID field - nothing we can do
                        SynchForAddressItem = False
                    Else 'find out if it's a default contractor, customer, or support person and clear if not
                        ' Defaults are only cleared here and never assigned. A saved default stays
                        ' only while the record still carries the matching role flag.
                        If Me.Contractor = idString AndAlso Item.Contractor = False Then Me.Contractor = ""
                        If Me.Customer = idString AndAlso Item.Customer = False Then Me.Customer = ""
                        If Me.Support = idString AndAlso Item.Support = False Then Me.Support = ""
                    End If
                End If

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                SynchForAddressItem = False
            End Try

        End Function

#End Region

#Region "Public Properties"

        Public Property Contractor() As String
        Public Property Customer() As String
        Public Property Support() As String

#End Region

    End Class

End Namespace
