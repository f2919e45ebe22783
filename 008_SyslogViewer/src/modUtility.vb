Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices

Module modUtility
	
	' public so they can be used from wihin the form
	Public ErrorLog As clsLogWriter
	Public PATH_APP As String
	Public PATH_DATA As String
	Public PATH_DOCS As String
	
	''' <summary>
	''' appends a \ to a path, if not there
	''' </summary>
	''' <param name="val">the path to examine</param>
	''' <returns>String with \ appended</returns>
	Public Function FixPath(ByVal val As String) As String
		' An empty or Nothing path becomes "\", because Right returns "" for both.
		If Right(val, 1) <> "\" Then
			val &= "\"
		End If
		Return val
	End Function
	
End Module
