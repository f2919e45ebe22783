Option Explicit On
Option Strict On
Option Compare Binary

Namespace DataSupport

    ' Data Cleanup Flags
    Public Class DataCleanupFlags
        Implements ICloneable

        ' flags
        Property BoxListFlagged As Boolean = False
        Property CodeListFlagged As Boolean = False
        Property GroupMemListFlagged As Boolean = False
        Property SIPAddressListFlagged As Boolean = False
        Property LockdownListFlagged As Boolean = False
        Property ExtSuperListFlagged As Boolean = False
        Property SecurityChanged As Boolean = False

        ' COPIED the base object.
        Private Function CloneObject() As Object Implements ICloneable.Clone
            ' The interface member passes through to the typed Clone, so both paths return the
            ' same kind of copy.
            Return Clone()
        End Function

        ' USE THIS: Creates a NEW, separate copy of the Original object.
        Public Function Clone() As DataCleanupFlags
            ' MemberwiseClone is a shallow copy. That gives a fully separate object only while
            ' every property stays a value type, as all the Booleans here are.
            Return DirectCast(Me.MemberwiseClone(), DataCleanupFlags)
        End Function

    End Class

End Namespace
