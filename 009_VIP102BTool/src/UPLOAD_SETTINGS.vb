''' <summary>
''' A structure, so assigning it copies all three fields.
''' </summary>
Friend Structure UPLOAD_SETTINGS
    Public DestName As String              'This is the TFTP Alias Name
    Public StorageDir As String          'This is the Device Storage Directory (NOT MAC specific)
    Public KeepUpload As Boolean            'Flag to Retain the file after the upload completes
End Structure
