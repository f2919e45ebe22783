Option Explicit On
Option Infer Off

Namespace DataItems

''' <summary>
''' Email alert settings, one row per device MacNum. UseSSL is stored as INT. EmailPort stays 0
''' until loaded.
''' </summary>
Public Class dbEmail

   'CREATE TABLE EmailSettings(
   '   MacNum TEXT PRIMARY KEY NOT NULL,
   '   UseSSL INT,
   '   EmailServer TEXT,
   '   EmailPort INT,
   '   Dest1 TEXT,
   '   Dest2 TEXT,
   '   Installation TEXT,
   '   Location TEXT,
   '   ContactEmail TEXT,
   '   ContactPhone TEXT,
   '   ContactName TEXT);

   Public Property MacNum As String = ""
   Public Property UseSSL As Boolean = False
   Public Property EmailServer As String = ""
   Public Property EmailPort As Integer = 0
   Public Property Dest1 As String = ""
   Public Property Dest2 As String = ""
   Public Property Installation As String = ""
   Public Property Location As String = ""
   Public Property ContactEmail As String = ""
   Public Property ContactPhone As String = ""
   Public Property ContactName As String = ""

End Class

End Namespace
