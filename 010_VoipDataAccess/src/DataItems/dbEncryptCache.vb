Option Explicit On
Option Infer Off

Namespace DataItems

''' <summary>
''' Pool of encryption keys. EncryptKey is unique in the table. RetainKey and LastAssigned are INT
''' columns mapped to Boolean.
''' </summary>
Public Class dbEncryptCache

   'CREATE TABLE EncryptCache(
   '   KeyID INTEGER PRIMARY KEY AUTOINCREMENT,
   '   EncryptKey TEXT UNIQUE NOT NULL,
   '   EncryptGroup TEXT,
   '   RetainKey INT NOT NULL,
   '   LastAssigned INT NOT NULL,
   '   NumUsed INT NOT NULL);

   Public Property KeyID As Integer = 0
   Public Property EncryptKey As String = ""
   Public Property EncryptGroup As String = ""
   Public Property RetainKey As Boolean = False
   Public Property LastAssigned As Boolean = False
   Public Property NumUsed As Integer = 0

End Class

End Namespace
