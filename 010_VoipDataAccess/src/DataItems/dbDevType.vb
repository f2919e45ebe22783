Option Explicit On
Option Infer Off

Imports VoipDeviceInfo.DeviceEnums
Imports VoipDeviceInfo.VersFuncs

Namespace DataItems

''' <summary>
''' One DevTypes row per DevType. Version parts default to 0 until loaded.
''' </summary>
Public Class dbDevType

   'CREATE TABLE DevTypes(
   '   DevType INT PRIMARY KEY,
   '   Description TEXT NOT NULL,
   '   ReqVersMajor INT DEFAULT 0,
   '   ReqVersMinor INT DEFAULT 0,
   '   CurrVersMajor INT DEFAULT 0,
   '   CurrVersMinor INT DEFAULT 0,
   '   CurrVersBuild INT DEFAULT 0,
   '   ParentStyle INT DEFAULT 0,
   '   ParentType INT DEFAULT 0);

   Public Property DevType As Integer = 0
   Public Property Description As String = ""
   Public Property ReqVersMajor As Integer = 0
   Public Property ReqVersMinor As Integer = 0
   Public Property CurrVersMajor As Integer = 0
   Public Property CurrVersMinor As Integer = 0
   Public Property CurrVersBuild As Integer = 0
   Public Property ParentStyle As ParentStyles = 0
   Public Property ParentType As Integer = 0

   ''' <summary>
   ''' Returns Description so bound lists show the text rather than the type name.
   ''' </summary>
   Public Overrides Function ToString() As String
      Return _Description
   End Function

   Public Function GetCurrVersion() As Version
      Return BuildVersion(_CurrVersMajor, _CurrVersMinor, _CurrVersBuild)
   End Function

   Public Function GetReqVersion() As Version
      ' Required version carries no build part. For example, ReqVersMajor 2 and ReqVersMinor 5
      ' pass 2, 5, 0.
      Return BuildVersion(_ReqVersMajor, _ReqVersMinor, 0)
   End Function

End Class

End Namespace
