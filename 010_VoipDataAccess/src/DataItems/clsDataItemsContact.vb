' Contact records for addresses and jobs, both built on the shared dbContactBase. Each constructor
' first sets its own fields to defaults, and the overload that takes a base object then passes it
' to the inherited CopyBase. Clone gives a shallow MemberwiseClone copy, so reference-typed fields
' are shared between the copy and the source. SettingsMatch applies the base comparison and then
' the type's own fields. Because Clone and SettingsMatch use Shadows, a call through a
' dbContactBase reference reaches the base versions, not these.
Namespace DataItems


#Region " ContactAccess Objects"

    Public Class dbContactAddress
        Inherits dbContactBase

#Region " Public Constructors"

        Public Sub New()
            Contractor = False
            Customer = False
            Support = False
        End Sub
        ''' <summary>
        ''' The flags are reset before CopyBase, so the result depends only on the base object's
        ''' data plus False flags.
        ''' </summary>
        Public Sub New(ByVal BaseObj As dbContactBase)
            Contractor = False
            Customer = False
            Support = False
            CopyBase(BaseObj)
        End Sub

		''' <summary>
		''' A shallow copy of every field, including the base fields and UtcLastModified.
		''' </summary>
		Public Shadows Function Clone() As dbContactAddress
			Return DirectCast(Me.MemberwiseClone, dbContactAddress)
		End Function

#End Region

#Region " Address Properties"

		Private _UtcLastModified As DateTime
		Public Property UtcLastModified() As DateTime
			Get
				Return _UtcLastModified
			End Get
			Set(ByVal value As DateTime)
				_UtcLastModified = value
			End Set
		End Property

#End Region

#Region " Properties"
        ''' <summary>
        ''' Value Indicating that This Address is Assigned to a Contractor Job
        ''' </summary>
        ''' <remarks></remarks>
        Private _Contractor As Boolean
        Public Property Contractor() As Boolean
            Get
                Return _Contractor
            End Get
            Set(ByVal value As Boolean)
                _Contractor = value
            End Set
        End Property

        ''' <summary>
        ''' Value Indicating that This Address is Assigned to a Customer Job
        ''' </summary>
        ''' <remarks></remarks>
        Private _Customer As Boolean
        Public Property Customer() As Boolean
            Get
                Return _Customer
            End Get
            Set(ByVal value As Boolean)
                _Customer = value
            End Set
        End Property

        ''' <summary>
        ''' Value Indicating that This Address is a Support Address
        ''' </summary>
        ''' <remarks></remarks>
        Private _Support As Boolean
        Public Property Support() As Boolean
            Get
                Return _Support
            End Get
            Set(ByVal value As Boolean)
                _Support = value
            End Set
        End Property

#End Region

#Region " Public Methods"
        ''' <summary>
        ''' The other address matches when it is not Nothing, passes the base comparison, and has
        ''' the same Contractor, Customer and Support flags. UtcLastModified is not compared. Any
        ''' exception is traced and gives False.
        ''' </summary>
        Public Shadows Function SettingsMatch(ByVal OtherItem As dbContactAddress) As Boolean
            Dim RetVal As Boolean
            Try
                Dim FailTest As Boolean = False
                If OtherItem Is Nothing Then
                    FailTest = True
                ElseIf Not MyBase.SettingsMatch(OtherItem) Then
                    FailTest = True
                ElseIf Me.Contractor <> OtherItem.Contractor Then
                    FailTest = True
                ElseIf Me.Customer <> OtherItem.Customer Then
                    FailTest = True
                ElseIf Me.Support <> OtherItem.Support Then
                    FailTest = True
                End If
                RetVal = Not FailTest
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                RetVal = False
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' True when at least one of the three role flags is set. Example: only Support set gives
        ''' True, and all three clear gives False.
        ''' </summary>
        Public Function TypeIsSet() As Boolean
            Dim RetVal As Boolean
            Try
                RetVal = False
                If Me.Contractor Then
                    RetVal = True
                ElseIf Me.Customer Then
                    RetVal = True
                ElseIf Me.Support Then
                    RetVal = True
                End If
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
            End Try
            Return RetVal
        End Function

#End Region

    End Class

    ''' <summary>
    ''' A contact linked to a job by JobNum, with an Integer ContactType. Both start at 0.
    ''' </summary>
    Public Class dbContactJob
        Inherits dbContactBase

        ''' <summary>
        ''' Options Constructor
        ''' </summary>
        Public Sub New()
            JobNum = 0
            ContactType = 0
        End Sub

        ''' <summary>
        ''' Job fields are reset before the base data is copied in through CopyBase.
        ''' </summary>
        Public Sub New(ByVal BaseObj As dbContactBase)
            JobNum = 0
            ContactType = 0
            CopyBase(BaseObj)
        End Sub

		''' <summary>
		''' A shallow copy, so reference-typed base fields stay shared with the source.
		''' </summary>
		Public Shadows Function Clone() As dbContactJob
			Return DirectCast(Me.MemberwiseClone, dbContactJob)
		End Function

#Region " Properties"
        ''' <summary>
        ''' Job Number Linked to this Contact
        ''' </summary>
        ''' <remarks></remarks>
        Private _JobNum As Integer
        Public Property JobNum() As Integer
            Get
                Return _JobNum
            End Get
            Set(ByVal value As Integer)
                _JobNum = value
            End Set
        End Property

        ''' <summary>
        ''' Contact ContactType is One of the Eight Options
        ''' </summary>
        ''' <remarks></remarks>
        Private _ContactType As Integer
        Public Property ContactType() As Integer
            Get
                Return _ContactType
            End Get
            Set(ByVal value As Integer)
                _ContactType = value
            End Set
        End Property

#End Region

#Region " Public Methods"

        ''' <summary>
        ''' The other job contact matches when it is not Nothing, passes the base comparison, and
        ''' has the same JobNum and ContactType. Any exception is traced and gives False.
        ''' </summary>
        Public Shadows Function SettingsMatch(ByVal OtherItem As dbContactJob) As Boolean
            Dim RetVal As Boolean
            Try
                Dim FailTest As Boolean = False
                If OtherItem Is Nothing Then
                    FailTest = True
                ElseIf Not MyBase.SettingsMatch(OtherItem) Then
                    FailTest = True
                ElseIf Me.JobNum <> OtherItem.JobNum Then
                    FailTest = True
                ElseIf Me.ContactType <> OtherItem.ContactType Then
                    FailTest = True
                End If
                RetVal = Not FailTest
            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                RetVal = False
            End Try
            Return RetVal
        End Function

#End Region

    End Class


#End Region

End Namespace
