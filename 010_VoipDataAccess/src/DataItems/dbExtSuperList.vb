Option Explicit On
Option Infer Off

Namespace DataItems

''' <summary>
''' One supervised item per ItemMac under a device MacNum. Rows are removed with their FactoryConfig
''' row by the cascade.
''' </summary>
Public Class dbExtSuperList

   'CREATE TABLE ExtSuperList(
   '   MacNum TEXT NOT NULL,
   '   ItemMac TEXT NOT NULL,
   '   BaseIndex INT DEFAULT 0,
   '   InputNum INT DEFAULT 0,
   '   Channel INT DEFAULT 0,
   '   SyslogMsg TEXT,
   '   PRIMARY KEY (MacNum, ItemMac),
   '   FOREIGN KEY (MacNum) REFERENCES FactoryConfig(MacNum) ON DELETE CASCADE);


   Public Property MacNum As String = ""
   Public Property ItemMac As String = ""
   Public Property BaseIndex As Integer = 0
   Public Property InputNum As Integer = 0
   Public Property Channel As Integer = 0
   Public Property SyslogMsg As String = ""

End Class

End Namespace
