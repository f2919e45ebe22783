' Base contact record holding company, address, phone, mail, web, business and technical contact
' fields as strings that default to "". Description and ToString build display labels. CompareTo
' orders contacts case-insensitively by Company, then State, then City. SettingsMatch tests exact,
' case-sensitive equality of every field, and AdjustFieldLengths truncates fields to the MAX_
' limits. Clone makes a new shallow copy, while CopyBase overwrites an existing instance so
' derived classes can copy the base fields.
Option Explicit On
Option Strict On
Option Infer Off

Namespace DataItems


    Public Class dbContactBase
        Implements ICloneable, IComparable

        ''' <summary>
        ''' Within this class these limits are used only by AdjustFieldLengths. Names share 100
        ''' characters with address lines, City, State and Country.
        ''' </summary>
        Public Const MAX_NAME_LENGTH As Integer = 100
        Public Const MAX_ADDR_LENGTH As Integer = 100
        Public Const MAX_ZIP_LENGTH As Integer = 20
        Public Const MAX_PHONE_LENGTH As Integer = 20
        Public Const MAX_MAIL_LENGTH As Integer = 255
        Public Const MAX_WEB_LENGTH As Integer = 255


        Public Property ContactID As String = ""
        Public Property Company As String = ""
        Public Property Addr1 As String = ""
        Public Property Addr2 As String = ""
        Public Property Addr3 As String = ""
        Public Property City As String = ""
        Public Property State As String = ""
        Public Property Country As String = ""
        Public Property ZipCode As String = ""
        Public Property MainPhone As String = ""
        Public Property MainMail As String = ""
        Public Property Website As String = ""
        Public Property BusName As String = ""
        Public Property BusPhone As String = ""
        Public Property BusMobile As String = ""
        Public Property BusMail As String = ""
        Public Property TechName As String = ""
        Public Property TechPhone As String = ""
        Public Property TechMobile As String = ""
        Public Property TechMail As String = ""


        Sub New()

        End Sub


        ''' <summary>
        ''' Falls back from Company to ContactID to the literal "Contact". The Length checks need
        ''' both fields to be non-null.
        ''' </summary>
        Public ReadOnly Property Description() As String
            Get
                If Company.Length > 0 Then
                    Return Company
                ElseIf ContactID.Length > 0 Then
                    Return ContactID
                Else
                    Return "Contact"
                End If
            End Get
        End Property


        ''' <summary>
        ''' For example, Company "Acme" with City "Springfield" and State "IL" gives "Acme - (
        ''' Springfield, IL )", and State alone gives "Acme - ( IL )". Any exception, such as a
        ''' field set to Nothing, gives "Contact".
        ''' </summary>
        Public Overrides Function ToString() As String
            Try
                Dim buf As String = Description
                'add location if present
                If City.Length > 0 Or State.Length > 0 Then
                    buf = buf & " - ( "
                    If City.Length > 0 Then
                        buf = buf & City
                        If State.Length > 0 Then
                            buf = buf & ", " & State
                        End If
                    Else
                        buf = buf & State
                    End If
                    buf = buf & " )"
                End If

                Return buf
            Catch ex As Exception
                Return "Contact"
            End Try
        End Function


        Public Function Clone() As Object Implements ICloneable.Clone
            Return DirectCast(MemberwiseClone(), dbContactBase)
        End Function


        ''' <summary>
        ''' Returns 1 for Nothing, so null entries sort first. An object that is not a dbContactBase
        ''' makes DirectCast throw, and the catch then reports it as equal (0).
        ''' </summary>
        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim Result As Integer

            Try
                Dim OtherItem As dbContactBase

                Result = 0

                If obj Is Nothing Then
                    Return 1
                End If

                OtherItem = DirectCast(obj, dbContactBase)

                ' Return a standard string compare on Location and Description
                Result = StrComp(Company, OtherItem.Company, CompareMethod.Text)
                If Result = 0 Then
                    Result = StrComp(State, OtherItem.State, CompareMethod.Text)
                    If Result = 0 Then
                        Result = StrComp(City, OtherItem.City, CompareMethod.Text)
                    End If
                End If
                Return Result

            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
                Return 0

            End Try
        End Function


        ''' <summary>
        ''' Mid$ starting at 1 keeps at most the first n characters, so a 150-character Company
        ''' becomes 100 while shorter values are unchanged. Returns False only on an exception, and
        ''' fields already truncated before the failure stay truncated.
        ''' </summary>
        Public Function AdjustFieldLengths() As Boolean

            Try
                Company = Mid$(Company, 1, MAX_NAME_LENGTH)
                BusName = Mid$(BusName, 1, MAX_NAME_LENGTH)
                TechName = Mid$(TechName, 1, MAX_NAME_LENGTH)

                Addr1 = Mid$(Addr1, 1, MAX_ADDR_LENGTH)
                Addr2 = Mid$(Addr2, 1, MAX_ADDR_LENGTH)
                Addr3 = Mid$(Addr3, 1, MAX_ADDR_LENGTH)

                City = Mid$(City, 1, MAX_ADDR_LENGTH)
                State = Mid$(State, 1, MAX_ADDR_LENGTH)
                Country = Mid$(Country, 1, MAX_ADDR_LENGTH)
                ZipCode = Mid$(ZipCode, 1, MAX_ZIP_LENGTH)

                MainPhone = Mid$(MainPhone, 1, MAX_PHONE_LENGTH)
                BusPhone = Mid$(BusPhone, 1, MAX_PHONE_LENGTH)
                BusMobile = Mid$(BusMobile, 1, MAX_PHONE_LENGTH)

                TechPhone = Mid$(TechPhone, 1, MAX_PHONE_LENGTH)
                TechMobile = Mid$(TechMobile, 1, MAX_PHONE_LENGTH)

                MainMail = Mid(MainMail, 1, MAX_MAIL_LENGTH)
                BusMail = Mid(BusMail, 1, MAX_MAIL_LENGTH)
                TechMail = Mid(TechMail, 1, MAX_MAIL_LENGTH)

                Website = Mid(Website, 1, MAX_WEB_LENGTH)

                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
                Return False

            End Try
        End Function


        ''' <summary>
        ''' Copies all twenty string properties from src into this instance. Unlike Clone, it keeps
        ''' the current object, so derived types can refresh their base part in place. A Nothing src
        ''' throws.
        ''' </summary>
        Protected Sub CopyBase(ByVal src As VoipDataAccess.DataItems.dbContactBase)

            ContactID = src.ContactID
            Company = src.Company
            Addr1 = src.Addr1
            Addr2 = src.Addr2
            Addr3 = src.Addr3
            City = src.City
            State = src.State
            Country = src.Country
            ZipCode = src.ZipCode
            MainPhone = src.MainPhone
            MainMail = src.MainMail
            Website = src.Website
            BusName = src.BusName
            BusPhone = src.BusPhone
            BusMobile = src.BusMobile
            BusMail = src.BusMail
            TechName = src.TechName
            TechPhone = src.TechPhone
            TechMobile = src.TechMobile
            TechMail = src.TechMail

        End Sub


        ''' <summary>
        ''' True when ContactID is non-null and non-empty. Whitespace counts, so " " returns True.
        ''' </summary>
        Public Function HasValidID() As Boolean
            Dim Result As Boolean

            Try
                Result = False
                If ContactID IsNot Nothing Then
                    If ContactID.Length > 0 Then
                        Result = True
                    End If
                End If

                Return Result

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                Return Result

            End Try
        End Function


        ''' <summary>
        ''' Uses binary, case-sensitive comparison, unlike CompareTo, and stops at the first
        ''' differing field. Nothing returns False, and so does any exception.
        ''' </summary>
        Public Function SettingsMatch(ByVal OtherItem As dbContactBase) As Boolean
            Dim FailMatch As Boolean

            Try
                FailMatch = False
                If OtherItem Is Nothing Then
                    FailMatch = True
                ElseIf StrComp(ContactID, OtherItem.ContactID, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(Company, OtherItem.Company, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(Addr1, OtherItem.Addr1, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(Addr2, OtherItem.Addr2, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(Addr3, OtherItem.Addr3, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(City, OtherItem.City, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(State, OtherItem.State, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(Country, OtherItem.Country, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(ZipCode, OtherItem.ZipCode, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(MainPhone, OtherItem.MainPhone, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(MainMail, OtherItem.MainMail, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(Website, OtherItem.Website, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(BusName, OtherItem.BusName, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(BusPhone, OtherItem.BusPhone, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(BusMobile, OtherItem.BusMobile, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(BusMail, OtherItem.BusMail, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(TechName, OtherItem.TechName, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(TechPhone, OtherItem.TechPhone, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(TechMobile, OtherItem.TechMobile, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                ElseIf StrComp(TechMail, OtherItem.TechMail, CompareMethod.Binary) <> 0 Then
                    FailMatch = True
                End If

                Return (Not FailMatch)
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
                Return False

            End Try
        End Function


    End Class
End Namespace
