Public Module DataCommon

   Public Enum DataProviders
      MSAccess = 1
      SQLite = 2
   End Enum
   ''' <summary>
   ''' Access and SQLite version numbers never overlap: Access ends at 88 and SQLite starts at 100.
   ''' </summary>
   Friend Const LAST_ACCESS_VERSION As Integer = 88            'Last version of the Access DB
   Friend Const FIRST_SQLITE_VERSION As Integer = 100          'Initial version of the SQLiteDB
   Public Const CURRENT_DB_VERSION As Integer = 271
   Public Const CURRENT_DATA_PROVIDER As DataProviders = DataProviders.SQLite

   Public Enum LogMsgTypes
      None = 0              'Not really logged
      Info = 1
      Warn = 2
      [Error] = 3
   End Enum

End Module
