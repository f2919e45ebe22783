' Describes one accessory type code: its tag, its description, whether it is an expansion, and how
' many inputs, relays, audio inputs and outputs, Nacs and zone annunciators it provides.
Namespace DataItemsLSS
    Public Class dbAccessoryType
        Public Property AccessoryType As Integer = 0
        Public Property Tag As String = ""
        Public Property Description As String = ""
        Public Property IsExpansion As Boolean = False

        Public Property Inputs As Integer = 0
        Public Property Relays As Integer = 0
        Public Property AudioInputs As Integer = 0
        Public Property AudioOutputs As Integer = 0
        Public Property Nacs As Integer = 0
        Public Property ZoneAnnunciators As Integer = 0

    End Class

End Namespace
