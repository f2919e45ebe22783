' Keeps encryption-key records in the database in step through dbAccess. One routine caches a
' newly found key, with its group computed by VoipEncryptor. The other runs after a device reset:
' it moves the device's DynamicBoot record to CommServer, deletes the DynamicBoot record and
' writes the recomputed group to Boxes. Each step runs only if the one before it succeeded.
Imports VoipDataAccess.DataItems
Imports VoipDeviceInfo

Friend Module EncryptSupport

    Public Function AddFoundKeyToCache(ByVal EncryptKey As String) As Integer
        Dim newcache As dbEncryptCache
        Dim newid As Integer

        Try
            If String.IsNullOrWhiteSpace(EncryptKey) Then Exit Try

            newcache = New dbEncryptCache
            newcache.EncryptKey = EncryptKey
            newcache.EncryptGroup = VIP102BTool.VoipComm.VoipEncryptor.GetGroupHexFromKey(EncryptKey)
            newcache.RetainKey = False
            newcache.LastAssigned = False
            newid = dbAccess.EncryptCache_StoreKey(newcache, False)
        Catch ex As Exception
            Trace.WriteLine(ex.ToString)
        End Try

        ' newid stays 0 when the key is blank or storing throws.
        Return newid
    End Function

    Public Function RefreshEncryptAfterReset(ByVal MacNum As String) As Boolean
        Dim EncryptItem As dbEncryptComms = Nothing
        Dim result As Boolean
        Dim EncryptCacheDeleted As Boolean

        Dim EncryptGroup As String

        Try

            ' result starts True, so a box with no DynamicBoot record returns True with nothing
            ' changed.
            result = True

            If (dbAccess.EncryptComms_GetItem(MacNum, DeviceEnums.EncryptRecTypes.DynamicBoot, EncryptItem)) Then
                'Box has EncryptRecTypes.DynamicBoot item
                'Now it has left the box.
                EncryptItem.RecType = DeviceEnums.EncryptRecTypes.CommServer
                ' The CommServer copy is stored before the DynamicBoot record is deleted, so a
                ' failed store leaves the original record in place.
                If (Not dbAccess.EncryptComms_AddEdit(EncryptItem)) Then
                    'failed to store record type move out.
                    result = False
                Else
                    If (Not dbAccess.EncryptComms_Delete(MacNum, DeviceEnums.EncryptRecTypes.DynamicBoot, EncryptCacheDeleted)) Then
                        'failed to clear record type move out.
                        result = False
                    Else
                        'Regenerate and store the EncryptGroup
                        EncryptGroup = String.Empty
                        ' An unencrypted item gets an empty group, and that empty string is what
                        ' gets written to Boxes.
                        If EncryptItem.IsEncrypted Then
                            EncryptGroup = VIP102BTool.VoipComm.VoipEncryptor.GetGroupHexFromKey(EncryptItem.EncryptKey)
                        End If

                        'Store the new EncryptGroup
                        If (result) Then
                            If (Not dbAccess.Boxes_SetEncryptGroup(MacNum, EncryptGroup)) Then
                                'failed to store EncryptGroup in Boxes table
                                result = False
                            End If
                        End If

                    End If
                End If
            End If

        Catch ex As Exception
            ' Any exception from the dbAccess or encryptor calls reports failure. Steps that
            ' already succeeded are not undone.
            result = False
            Trace.WriteLine(ex.ToString)
        End Try

        Return result
    End Function

End Module
