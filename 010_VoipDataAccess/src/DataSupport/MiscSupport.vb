Option Explicit On
Option Strict On
Option Compare Binary

Imports VoipDataAccess.DataCommon

Namespace DataSupport
    Public Module MiscSupport

        ' returns SQL string based on boolean field name and value to check for
        Friend Function BoolCond(ByVal FieldName As String, ByVal FieldValue As Boolean) As String
            ' FieldName is inserted unquoted and unescaped, so it must already be a valid field
            ' expression. BoolCond("Enabled", False) gives "(NOT Enabled)".
            If FieldValue Then
                Return "(" & FieldName & ")"
            Else
                Return "(NOT " & FieldName & ")"
            End If
        End Function

        ' returns integer based on boolean field name
        Friend Function FixBool(ByVal value As Boolean) As Integer
            ' Booleans are stored as 1 or 0 integers, never as -1.
            If value Then Return 1
            Return 0
        End Function

        ' turns string into SQL-insert-safe string (escapes single quotes)
        Friend Function FixString(ByVal strInput As String) As String
            Try
                ' empty result on Nothing
                If String.IsNullOrEmpty(strInput) Then Return String.Empty
                ' Each single quote is doubled so the result can sit inside a single-quoted SQL
                ' literal, for example it's becomes it''s. Nothing and "" both give "".
                Return Replace(strInput, "'", "''")

            Catch ex As Exception
                Trace.WriteLine(ex.ToString)
                ' On failure the input is returned unescaped.
                Return strInput
            End Try
        End Function

        ' returns a data provider type based on file name. If file is mdb, then use MSAccess, else SQLite
        Public Function GetProviderToUse(ByVal FileName As String) As DataCommon.DataProviders
            ' Only a ".mdb" extension, in any letter case, selects Access. Nothing, an empty name,
            ' no extension or any other extension gives SQLite.
            Dim ext As String
            Dim _Return As DataCommon.DataProviders

            ' set default
            _Return = DataProviders.SQLite

            Try
                ' make sure we have a filename
                If Not (FileName Is Nothing) Then

                    ' only check if greater than zero length
                    If (FileName.Length > 0) Then

                        ' got a file name, get the extension
                        ext = IO.Path.GetExtension(FileName)

                        ' make sure we have an extension
                        If Not (ext Is Nothing) Then

                            ' only check if greater than zero length
                            If (ext.Length > 0) Then

                                ' set to all lower case so we can compare it to our string
                                ext = ext.ToLower

                                ' see if the extension is .mdb
                                Select Case ext
                                    Case ".mdb"
                                        ' use Access Provider
                                        _Return = DataCommon.DataProviders.MSAccess

                                    Case Else
                                        ' use SQLite Provider
                                        _Return = DataCommon.DataProviders.SQLite

                                End Select

                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                ' An exception, such as one thrown by GetExtension for invalid path characters, is
                ' logged, and the SQLite default is returned.
                Trace.WriteLine(ex.ToString)
            End Try

            ' return the result
            Return (_Return)
        End Function

        Public Enum SortOrder
            SortNone = 0
            SortAscending = 1
            SortDescending = 2
        End Enum

        Public Enum SynchModes
            Off = 0
            Normal = 1
            Full = 2
        End Enum

        ''' <summary>
        ''' The numbering skips 2, so these values are not contiguous and cannot be used as a
        ''' zero-based index.
        ''' </summary>
        Public Enum JournalModes
            Delete = 0
            Persist = 1
            Truncate = 3
            Memory = 4
            Wal = 5
            NotSet = -1
        End Enum

    End Module
End Namespace
