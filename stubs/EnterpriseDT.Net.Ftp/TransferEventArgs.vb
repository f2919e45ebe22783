' Stand-in for the third-party EnterpriseDT.Net.Ftp component (no registry serves it).
' The event arguments of SecureFTPConnection's BytesTransferred and Uploaded events.

Namespace EnterpriseDT.Net

    Public Class BytesTransferredEventArgs
        Inherits EventArgs

        Public Sub New(ByteCount As Long)
            Me.ByteCount = ByteCount
        End Sub

        'Bytes sent so far in the current transfer
        Public ReadOnly Property ByteCount As Long
    End Class

End Namespace

Namespace EnterpriseDT.Net.Ftp

    Public Class FTPFileTransferEventArgs
        Inherits EventArgs

        Public Sub New(LocalPath As String, RemoteFile As String, BytesTransferred As Long, Succeeded As Boolean)
            Me.LocalPath = LocalPath
            Me.RemoteFile = RemoteFile
            Me.BytesTransferred = BytesTransferred
            Me.Succeeded = Succeeded
        End Sub

        'The paths as they were passed to BeginUploadFile
        Public ReadOnly Property LocalPath As String
        Public ReadOnly Property RemoteFile As String
        Public ReadOnly Property BytesTransferred As Long
        Public ReadOnly Property Succeeded As Boolean
    End Class

End Namespace
