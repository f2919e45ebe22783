Option Explicit On
Option Infer Off
Option Strict On

Imports System
Imports System.Collections.Generic
Imports System.Text.RegularExpressions

Public Module DeviceSupport
#Region "Variables"

#End Region
#Region "Module Methods"
	''' <summary>List entries are converted and expanded to complete Pattern()</summary>
	''' <param name="IPAddr">d.d.d.d (d = decimal octet)</param>
	''' <returns>ddd.ddd.ddd.ddd</returns>
	''' <remarks>No invalid entries (ie 1000) are allowed.  Number is structure checked only</remarks>
	Public Function BuildIPSeq(ByVal IPAddr As String) As String
		Dim RetBuf As String

		Try
			Dim CurChar As Char
			Dim chIndex As Integer
			Dim Oct As Integer

			RetBuf = ""
			Dim rex As New Regex("\A\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}\z")

			If (rex.Match(IPAddr).Success = True) Then
				For Oct = 1 To 4
					Dim NextOct As String
					Dim TempOct As String

					NextOct = ""
					If (Oct < 4) Then
						Dim DotPos As Integer

						' IPAddr is consumed one octet per pass; after three passes it holds only
						' the last octet.
						DotPos = InStr(1, IPAddr, ".")		  ' Get next dot
						NextOct = Mid(IPAddr, 1, (DotPos - 1)) 'Strip next octet (count back 1 for dot pos)
						IPAddr = Mid(IPAddr, (DotPos + 1))	 'Strip current octet Left (Count forward by 1 for dot pos)
					Else
						For chIndex = 1 To IPAddr.Length
							CurChar = CType(GetChar(IPAddr, chIndex), Char)
							If (CurChar >= "0"c And CurChar <= "9"c) Then
								NextOct = NextOct + CurChar
							Else
								Exit For
							End If
						Next chIndex
					End If
					TempOct = Right((New String("0"c, 3)) + NextOct, 3)
					RetBuf = RetBuf + TempOct
				Next Oct
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return ""
		End Try

		Return RetBuf

	End Function
	''' <summary>Check an entered IP address and set to the default (0.0.0.0) if it is blank</summary>
	''' <param name="IPAddr">Entered Address</param>
	''' <returns>Default address or trimmed, entered address"</returns>
	Public Function EnsureIPData(ByVal IPAddr As String) As String
		Dim RetVal As String

		Try
			If (Trim(IPAddr) = "") Then

				RetVal = "0.0.0.0"
			Else
				RetVal = Trim(IPAddr)
			End If

		Catch ex As Exception
			RetVal = IPAddr
		Finally
		End Try

		Return RetVal

	End Function
	''' <summary>Check for a valid IP address</summary>
	''' <param name="Addr">d.d.d.d (d = decimal octet)</param>
	''' <returns>False for blank address or 0.0.0.0</returns>
	Public Function IsDefinedAddress(ByVal Addr As String) As Boolean
		Dim RetVal As Boolean

		Try
			RetVal = False

			If (Not String.IsNullOrWhiteSpace(Addr)) Then
				If (Addr <> "0.0.0.0") Then
					RetVal = True
				End If
			End If

			Return RetVal
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			Return RetVal

		End Try
	End Function

#End Region
End Module
