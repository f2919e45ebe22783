' Holds one stored file for a device, identified by MacNum and FileType, with its raw bytes and a
' SendFile flag. HasFileData tells whether any bytes are held, and Matches compares two records'
' identity and content.
Option Explicit On
Option Infer Off

Namespace DataItems

Public Class dbFileStore

   'CREATE TABLE FileStore(
   '   MacNum TEXT NOT NULL,
   '   FileType INT NOT NULL,
   '   SendFile INT DEFAULT 0,
   '   FileData BLOB,
   '   PRIMARY KEY (MacNum, FileType),
   '   FOREIGN KEY (MacNum) REFERENCES FactoryConfig(MacNum) ON DELETE CASCADE);

   Public Property MacNum As String = ""
   Public Property FileType As Integer = 0
   Public Property SendFile As Boolean = False
   Public Property FileData() As Byte() = Nothing

   ''' <summary>
   ''' Nothing and a zero-length array both count as no data.
   ''' </summary>
   Public Function HasFileData() As Boolean
      Dim Flag As Boolean = False

      If FileData IsNot Nothing Then
         If FileData.Length > 0 Then
            Flag = True
         End If
      End If

      Return Flag
   End Function

   ''' <summary>
   ''' SendFile is ignored; records match when MacNum (case-sensitive) and FileType agree and the
   ''' bytes are identical, with both Nothing counting as equal. Errors are traced and give False.
   ''' </summary>
   Public Function Matches( ByVal obj As dbFileStore ) As Boolean
      Dim Flag As Boolean = False

      Try
         If obj IsNot Nothing Then
            If StrComp(MacNum, obj.MacNum, CompareMethod.Binary) = 0 Then
               If FileType = obj.FileType Then
                  ' One Nothing and one zero-length array do not match, though HasFileData is
                  ' False for both.
                  If FileData Is Nothing And obj.FileData Is Nothing Then
                     Flag = True
                  ElseIf FileData IsNot Nothing And obj.FileData IsNot Nothing Then
                     If FileData.Length = obj.FileData.Length Then

                        If FileData.Length = 0 Then
                           Flag = True
                        Else
                           Dim AllMatch As Boolean = True

                           ' Lengths are already equal, so indexing obj.FileData with this array's
                           ' bounds stays in range; the loop stops at the first differing byte.
                           For ndx As Integer = FileData.GetLowerBound(0) To FileData.GetUpperBound(0)
                              If FileData(ndx) <> obj.FileData(ndx) Then
                                 AllMatch = False
                                 Exit For
                              End If
                           Next

                           Flag = AllMatch
                        End If

                     End If
                  End If
               End If
            End If
         End If
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
      End Try

      Return Flag
   End Function

End Class

End Namespace
