' Holds one device's encryption setting for a given record type, keyed by MacNum and RecType, and
' answers three questions about it: whether a key is present, whether encryption is really in
' force, and whether its settings equal another item's. Clone gives a member-by-member copy that
' SettingsMatch can later compare against.
Option Explicit On
Option Infer Off

Imports VoipDeviceInfo.DeviceEnums

Namespace DataItems

Public Class dbEncryptComms
   Implements ICloneable

   'sqlite>
   'sqlite> CREATE TABLE EncryptComms(
   '   ...> MacNum TEXT NOT NULL,
   '   ...> RecType INT NOT NULL,
   '   ...> EncryptFlag INT NOT NULL,
   '   ...> EncryptAudio INT NOT NULL,
   '   ...> EncryptKey TEXT,
   '   ...> PRIMARY KEY (MacNum, RecType),
   '   ...> FOREIGN KEY (MacNum) REFERENCES FactoryConfig(MacNum) ON DELETE CASCADE);
   'sqlite>

   Public Property MacNum As String = ""
   Public Property RecType As EncryptRecTypes = 0
   Public Property EncryptFlag As Boolean = False
   Public Property EncryptAudio As Boolean = False
   Public Property EncryptKey As String = ""

   ''' <summary>
   ''' A key made only of whitespace counts as no key, as does Nothing.
   ''' </summary>
   Public ReadOnly Property IsConfigured As Boolean
      Get
         If Not String.IsNullOrWhiteSpace(EncryptKey) Then
            Return True
         End If
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Needs both the flag and a non-blank key, so a set EncryptFlag with an empty key still reports
   ''' False.
   ''' </summary>
   Public ReadOnly Property IsEncrypted As Boolean
      Get
         If EncryptFlag And Not String.IsNullOrWhiteSpace(EncryptKey) Then
            Return True
         End If
         Return False
      End Get
   End Property

   ''' <summary>
   ''' Kept private so ICloneable.Clone returns Object while the public Clone returns the typed
   ''' copy.
   ''' </summary>
   Private Function Cloner() As Object Implements System.ICloneable.Clone
      Return Me.Clone
   End Function

   Public Function Clone() As dbEncryptComms
      Return DirectCast(Me.MemberwiseClone, dbEncryptComms)
   End Function

   Public Function SettingsMatch( ByVal OtherItem As dbEncryptComms ) As Boolean

      Try
         Dim Flag As Boolean = False

         ' Nothing is treated as default settings of flag off, audio on and no key, so an item
         ' with EncryptAudio False never matches Nothing.
         If OtherItem Is Nothing Then
            'null item against default settings
            If Me.EncryptFlag Then
               Flag = True
            ElseIf Not Me.EncryptAudio Then
               Flag = True
            ElseIf Not String.IsNullOrWhiteSpace(Me.EncryptKey) Then
               Flag = True
            End If

         ElseIf Me.EncryptFlag <> OtherItem.EncryptFlag Then
            Flag = True
         ElseIf Me.EncryptAudio <> OtherItem.EncryptAudio Then
            Flag = True
         ElseIf StrComp(EncryptKey, OtherItem.EncryptKey, CompareMethod.Binary) <> 0 Then
            Flag = True
         End If

         Return Not Flag
      Catch ex As Exception
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

End Class

End Namespace
