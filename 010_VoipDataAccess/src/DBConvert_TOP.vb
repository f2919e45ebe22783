' Copies web-interface settings from the old database host into the new one inside a single
' transaction. Each old row is mapped column by column onto a row built from the new table's
' schema, unless DoDropRow rejects it for the MAC set in DropMacs. Sources older than version 248
' get default HTTPS values instead.
Imports System
Imports System.Collections.Generic
Imports System.Data.Common
Imports System.Diagnostics
Imports Nortavio.Common

Partial Public Class DBConvert
    Implements IDisposable, IProgressEvent

   Private Delegate Function ConvertDBDelegate(SrcFile As String, SrcProvider As DataCommon.DataProviders, DstFile As String, DefaultFile As String,
                                               DBPasswd As String, LoadItems As HashSet(Of DataFlags), Token As Threading.CancellationToken,
                                               ByRef ErrorMsg As String) As Boolean

   ''' <summary>
   ''' Item kinds a conversion can load, numbered 1 to 10, passed as a set in LoadItems.
   ''' </summary>
   Public Enum DataFlags
      JobInfo = 1
      Subnets = 2
      NetOptions = 3
      IgnoreList = 4
      Devices = 5
      ScopeDefs = 6
      Security = 7
      EncryptCache = 8
      CSRInfo = 9
      Unknown = 10
   End Enum

   ''' <summary>
   ''' Returns True when the old table is empty or the commit succeeds, and False when the
   ''' transaction cannot begin, the commit fails or any exception occurs.
   ''' </summary>
   Private Function ImportWebInterface(OldDBVersion As Integer, DropMacs As HashSet(Of String)) As Boolean
      Dim tid As String = ""
      Dim rcode As Boolean = True
      Dim sql As String = "SELECT * FROM WEBINTERFACE ORDER BY MacNum"
      Try
         Using dt As DataTable = m_HostOld.FillDataTable("WEBINTERFACE", sql, True)
            If dt.Rows.Count > 0 Then
               If Not m_HostNew.Transaction_Begin(tid) Then
                  rcode = False
               Else
                  Using dtNew As New DataTable("WEBINTERFACE")
                     Using dadp As DbDataAdapter = m_HostNew.GetDbDataAdapter(sql)
                        ' Takes the columns from the new database, so each row is built against
                        ' the target layout while old values are read by name.
                        dadp.FillSchema(dtNew, SchemaType.Source)
                        For Each drOld As DataRow In dt.Rows
                           If Not DoDropRow(drOld, DropMacs) Then
                              Dim dr As DataRow = dtNew.NewRow

                              dr("MacNum") = drOld("MacNum")

                              dr("WebEnabled") = drOld("WebEnabled")
                              dr("WebLoginDur") = drOld("WebLoginDur")
                              dr("WebUserName") = drOld("WebUserName")
                              dr("WebPassword") = drOld("WebPassword")
                              dr("WebPassHash") = drOld("WebPassHash")

                              ' HTTPS columns exist only from version 248 on. For example, a
                              ' version 240 source gets HttpsFlag and HttpsOnly False and an empty
                              ' HttpsCert.
                              If OldDBVersion >= 248 Then
                                 dr("HttpsFlag") = drOld("HttpsFlag")
                                 dr("HttpsOnly") = drOld("HttpsOnly")
                                 dr("HttpsCert") = drOld("HttpsCert")
                              Else
                                 dr("HttpsFlag") = False
                                 dr("HttpsOnly") = False
                                 dr("HttpsCert") = ""
                              End If

                              dtNew.Rows.Add(dr)
                           End If
                        Next

                        ' If every row was dropped, no insert runs, but the empty transaction is
                        ' still committed.
                        If dtNew.Rows.Count > 0 Then
                           Using cmdBldr As DbCommandBuilder = m_HostNew.GetDbCommandBuilder(dadp)
                              ' The builder derives the INSERT from the adapter's SELECT on
                              ' WEBINTERFACE.
                              dadp.InsertCommand = cmdBldr.GetInsertCommand
                              m_HostNew.PerformUpdate(dadp, dtNew)
                           End Using
                        End If
                     End Using
                  End Using
                  If rcode Then
                     rcode = m_HostNew.Transaction_Commit
                  Else
                     m_HostNew.Transaction_Rollback()
                  End If
               End If
            End If
         End Using
         Return rcode
      Catch ex As Exception
         ' Any failure is rolled back, traced and reported as False rather than rethrown.
         m_HostNew.Transaction_Rollback(tid)
         Trace.WriteLine(ex.ToString)
         Return False
      End Try
   End Function

End Class
