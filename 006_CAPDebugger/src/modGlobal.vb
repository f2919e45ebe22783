' Holds program-wide network port and multicast defaults, plus the shared error log and mutex.
Option Strict On
Option Explicit On
Option Infer On

Imports System.Threading

Module modGlobal

    'Constants-
    Public Const DEF_NET_SETUP_PORT As Integer = 4097
    Public Const DEF_NET_DEBUG_PORT As Integer = 4122
    Public Const DEF_NET_DEBUG_MCAST As String = "239.1.1.5"

    'Globals

    Public PATH_DATA As String      'EXE\Data folder path

    ''' <summary>
    ''' Must be assigned before the utility helpers run, because their catch blocks write to it.
    ''' </summary>
    Public ErrorLog As clsLogWriter           'Log object
    Public AppMutex As Mutex

End Module
