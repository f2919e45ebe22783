Option Explicit On
Option Infer Off

Namespace DataItems

''' <summary>
''' One flasher per (MacNum, FlashNum). TextPage, AudioPage, UseGroups and FlashOnCalls are INT
''' columns mapped to Boolean properties.
''' </summary>
Public Class dbFlasher

   'CREATE TABLE FlasherUnits(
   '   MacNum TEXT NOT NULL,
   '   FlashNum INT NOT NULL,
   '   TextPage INT,
   '   AudioPage INT,
   '   TextPriority INT,
   '   AudioPriority INT,
   '   UseGroups INT,
   '   FlashOnCalls INT,
   '   PRIMARY KEY (MacNum, FlashNum),
   '   FOREIGN KEY (MacNum) REFERENCES FactoryConfig(MacNum) ON DELETE CASCADE);


   Public Property MacNum As String = ""
   Public Property FlashNum As Integer = 0
   Public Property TextPage As Boolean = False
   Public Property AudioPage As Boolean = False
   Public Property TextPriority As Integer = 0
   Public Property AudioPriority As Integer = 0
   Public Property UseGroups As Boolean = False
   Public Property FlashOnCalls As Boolean = False

End Class

End Namespace
