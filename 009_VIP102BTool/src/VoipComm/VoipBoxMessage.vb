' Carries the outcome of sending a message to one box: result flags, the encryption key used, and
' the box record.
Imports VoipDataAccess

Namespace VoipComm
Friend Class VoipBoxMessage
    Public Property Result As Boolean = False
    Public Property MsgSent As Boolean = False
    Public Property EncryptKey As String = String.Empty
    Public Property BoxRec As DataItems.dbBox = Nothing
End Class
End Namespace
