' Represents a dial code entry that can be sorted and copied. CompareTo orders items by dial code
' ignoring case, then by SortLevel. Clone returns a member-wise copy typed as dbCodeItem.
Imports VoipDeviceInfo
Imports VoipDeviceInfo.DeviceEnums

Namespace DataItems
Public Class dbCodeItem
    ' Contains common elements from the Codes table and the Speeds table.
    Implements ICloneable, IComparable

#Region "Public Properties"

    Public Property DialCode() As String = ""
    Public Property CodeType As CodeTypes = 0
    Public Property CurrentCode As String = ""
    Public Property MacNum As String = ""
    Public Property IPAddr As String = ""

    ' only used from Codelist table
    Public Property BaseIndex As Integer = -1
    Public Property ItemIndex As Integer = 0
    Public Property DevType As Integer = -1

    ' only used from Speeds table
    Public Property SortLevel As Integer = 0
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Example: "ab" at level 2 against "AB" at level 1 returns 1. A Nothing argument puts this
    ''' item after it. A non-dbCodeItem argument makes CType throw, which is traced and returns 0 as
    ''' if equal.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer _
        Implements IComparable.CompareTo

        Dim Result As Integer = 0

        Try
            If obj Is Nothing Then
                Result = 1
            Else
                Dim Item As dbCodeItem = CType(obj, dbCodeItem)
                Result = StrComp(DialCode, Item.DialCode, CompareMethod.Text)
                If Result = 0 Then
                    If SortLevel > Item.SortLevel Then
                        Result = 1
                    Else
                        If SortLevel < Item.SortLevel Then
                            Result = -1
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
            Result = 0
        End Try
        Return Result

    End Function

    ''' <summary>
    ''' The interface Clone is private, so callers see the typed Clone. Both yield the same shallow
    ''' copy, which is enough because every property is a string, integer or enum.
    ''' </summary>
    Private Function CloneObject() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    Public Function Clone() As dbCodeItem
        Return CType(MemberwiseClone(), dbCodeItem)
    End Function
#End Region

End Class
End Namespace
