Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices

Partial Module modUtility
	
	' public so they can be used from wihin the form
	Public ErrorLog As clsLogWriter
	Public PATH_APP As String
	Public PATH_DATA As String
	Public PATH_DOCS As String
	
End Module
