''' <summary>
''' Reads and stores program settings as strings through the Visual Basic GetSetting and SaveSetting
''' functions, all under the application title and the "Settings" section, with the REG_KEY_
''' constants naming the values for window placement, the two ports and the debug address. Booleans
''' are kept as "1" or "0": reading trims the text and compares its Val to 1, so "2" or "yes" reads
''' as False. Read helpers return the caller's default both when the value is missing and when an
''' exception is logged. Save helpers return True only when SaveSetting completes without throwing.
''' </summary>
Friend Module modRegSettings

    Public Const REG_KEY_SETTINGS As String = "Settings"
    Public Const REG_KEY_MAIN_LEFT As String = "MainLeft"
    Public Const REG_KEY_MAIN_TOP As String = "MainTop"
    Public Const REG_KEY_MAIN_WIDTH As String = "MainWidth"
    Public Const REG_KEY_MAIN_HEIGHT As String = "MainHeight"
    Public Const REG_KEY_MAIN_STATE As String = "MainWinState"
    Public Const REG_KEY_MAIN_SPLIT_DIST As String = "MainSplitDist"

    Public Const REG_KEY_SETUP_PORT As String = "PriSetupPort"
    Public Const REG_KEY_DEBUG_PORT As String = "SecDebugPort"
    Public Const REG_KEY_DEBUG_MCAST As String = "DebugAddress"

    Public Function GetBoolFromReg(ByVal KeyName As String, ByVal DefaultVal As Boolean) As Boolean

        Dim sDefault As String
        Try
            sDefault = If(DefaultVal, "1", "0")
            Return Val(Trim$(GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, sDefault))) = 1
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return DefaultVal
        End Try

    End Function

    Public Function GetStringFromReg(ByVal KeyName As String, ByVal DefaultStr As String) As String

        Try
            Return Trim$(GetSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, DefaultStr))
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return DefaultStr
        End Try

    End Function

    Public Function SaveBoolToReg(ByVal KeyName As String, ByVal ItemValue As Boolean) As Boolean

        Dim sValue As String
        Try
            sValue = If(ItemValue, "1", "0")
            SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, sValue)
            Return True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

    Public Function SaveStringToReg(ByVal KeyName As String, ByVal ItemStr As String) As Boolean

        Try
            SaveSetting(My.Application.Info.Title, REG_KEY_SETTINGS, KeyName, ItemStr)
            Return True
        Catch ex As Exception
            ErrorLog.WriteException(ex)
            Return False
        End Try

    End Function

End Module
