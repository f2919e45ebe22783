' Brightness level for one HourID of the sign named by MacNum, with a typed copy method.
Namespace DataItems
Public Class dbSignBrightness
    Implements ICloneable

    Property MacNum As String = ""
    Property HourID As Integer = 0
    Property BrightLevel As Integer = 0

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' A shallow MemberwiseClone gives an independent copy, since the fields are only Strings and
    ''' Integers.
    ''' </summary>
    Public Shadows Function Clone() As dbSignBrightness
        Dim cloneItem As dbSignBrightness
        cloneItem = Me.MemberwiseClone()
        Return cloneItem
    End Function

End Class
End Namespace
