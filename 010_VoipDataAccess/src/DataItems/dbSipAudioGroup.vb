' Record linking a MacNum channel and extension number to a GroupID.
Namespace DataItems
Public Class dbSIPAudioGroup
    Property MacNum As String = ""
    Property Channel As Integer = 0
    Property ExtensionNum As Integer = 0
    Property GroupID As String = ""
End Class
End Namespace
