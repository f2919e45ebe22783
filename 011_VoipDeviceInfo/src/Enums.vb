Option Explicit On
Option Infer Off

Imports System.Text.RegularExpressions

Public Class EnumSupport
	Private Const DIGITS_EXPRESSION As String = "\A[0-9]+\z"
#Region "Class Methods"
	''' <summary>Check a sting to determine if it can be converted to valid integers or not</summary>
	''' <param name="x">Enumeration Type To Check </param>
	''' <param name="str">String to be analyzed</param>
	''' <param name="BadValues">Any bad value entries from a comma separated string list (No entries means conversion would be OK)</param>
	''' <returns>True when string list would work without errors.  False otherwise with bad entries listed</returns>
	Public Shared Function EnumSupportsAllValues(x As Type, str As String, ByRef BadValues As String) As Boolean
		' Blank input returns True with BadValues empty. A null or non-enum type returns False
		' with BadValues set to the whole input. For example, "1,x,2" where 1 and 2 are defined
		' returns False with BadValues "x".
		Dim RetVal As Boolean

		Try
			RetVal = True

			' First, check for blank lists (Accepted and would remove the list)
			If (String.IsNullOrWhiteSpace(str) = True) Then
				BadValues = String.Empty
			Else
				' Likely has values, test for bad values
				BadValues = str
				' First check for nulls
				If (x Is Nothing) Then
					RetVal = False
					' Not an enumerated list
				ElseIf (x.IsEnum = False) Then
					RetVal = False
				Else
					' Make list and test
					Dim Ents() As String

					' Only the whole list is trimmed, so an entry such as " 3" keeps its space,
					' fails the digit pattern and is reported bad. Empty entries, as in "1,,2",
					' are skipped.
					Ents = Split(Trim(str), ",")	  ' List from string
					' Split on a non-blank string returns at least one element, so this test
					' always passes.
					If (Ents.Length > 0) Then
						Dim CurVal As Integer
						Dim ent As String
						Dim bufBadVals As New Text.StringBuilder(str.Length)		' List of bad values
						Dim isOK As Boolean
						Dim rex As New Regex(DIGITS_EXPRESSION)

						' List has items.  Test each one for valid conversion
						For Each ent In Ents
							isOK = False
							' Ignore blank entries
							If (Not String.IsNullOrWhiteSpace(ent)) Then
								' A digit string too large for Integer makes CInt throw. The outer
								' catch then returns False with BadValues set to the whole input,
								' not just that entry.
								If (rex.Match(ent).Success = True) Then
									' Numeric string only
									CurVal = CInt(ent)
									If (System.Enum.IsDefined(x, CurVal) = True) Then
										' item converts without error
										isOK = True
									End If
								End If
								' Some kind of issue with enumeration on that entry
								If (isOK = False) Then
									RetVal = False
									If (bufBadVals.Length > 0) Then
										bufBadVals.Append(",")
									End If
									bufBadVals.Append(ent)
								End If
							End If
						Next ent

						' Update the BadValues string for the output
						If (RetVal = True) Then
							BadValues = String.Empty
						Else
							BadValues = bufBadVals.ToString
						End If
					End If
				End If
			End If

		Catch ex As Exception
			RetVal = False
			BadValues = str
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function
	''' <summary>Create a list of the current enumerated type for list boxes, drop downs, etc</summary>
	''' <param name="x">ENUM Type variable</param>
	''' <param name="ExcludeVals">Any values to note be included in the return list</param>
	''' <returns>Enumerated Integer Values for diplay in comma separated list</returns>
	Public Shared Function EnumToStringList(ByVal x As Type, Optional ExcludeVals As HashSet(Of Integer) = Nothing) As String
		Dim RetVal As String = String.Empty

		Try
			If (x IsNot Nothing) Then
				If (x.IsEnum = True) Then
					Dim i As Integer
					Dim iMax As Integer
					Dim EnumList As Array

					' Get Enumeration Values and count
					EnumList = System.Enum.GetValues(x)
					If ((EnumList IsNot Nothing) AndAlso (EnumList.Length > 0)) Then
						iMax = (EnumList.Length - 1)
						Dim bufList As New Text.StringBuilder(EnumList.Length * 3)

						' Make the list
						For i = 0 To iMax
							Dim isIncl As Boolean
							Dim cVal As Integer

							isIncl = True
							' A failure here, such as an enumeration value too large for Integer,
							' leaves the result empty. RetVal is only assigned after the loop
							' completes, so a partial list is never returned.
							cVal = CInt(EnumList(i))

							' Only show value if it is not to be excluded
							If (ExcludeVals IsNot Nothing) Then
								If (ExcludeVals.Contains(cVal) = True) Then
									isIncl = False
								End If
							End If

							If (isIncl = True) Then
								If (bufList.Length > 0) Then
									bufList.Append(",")
								End If
								bufList.Append(cVal)
							End If
						Next i

						' Convert to string list version once completed
						RetVal = bufList.ToString
					End If
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function
	''' <summary>Take the integer values from a list and prepare a comma separated string list</summary>
	''' <param name="vals">List of values to be strung to a list</param>
	''' <returns>String list of values in their input order.  Duplicates are eliminated in the return list</returns>
	Public Shared Function EnumValsToStringList(ByVal vals As List(Of Integer)) As String
		Dim RetVal As String = String.Empty

		Try
			If ((vals IsNot Nothing) AndAlso (vals.Count > 0)) Then
				' Populate hashset with unique values and create list
				Dim val As Integer
				Dim bufList As New Text.StringBuilder(vals.Count * 3)
				Dim UniqueVals As New HashSet(Of Integer)

				' Keeps the first occurrence of each value in input order, so [3, 1, 3, 2] gives
				' "3,1,2".
				For Each val In vals
					If (UniqueVals.Contains(val) = False) Then
						If (bufList.Length > 0) Then
							bufList.Append(",")
						End If
						bufList.Append(val)
						UniqueVals.Add(val)
					End If
				Next val

				RetVal = bufList.ToString
			End If

		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function
	''' <summary>Take a string list of numbers and convert to an enumerated hash list</summary>
	''' <param name="str">String List of comma separated numbers</param>
	''' <returns>HashSet of integers.  Will be the empty set if bad structure or parse issue arise in parameter</returns>
	Public Shared Function StringListToValues(ByVal str As String) As HashSet(Of Integer)
		Dim RetVal As New HashSet(Of Integer)

		Try
			If (Not String.IsNullOrWhiteSpace(str)) Then
				Dim Ents() As String
				Dim ent As String

				' Trim the input list and split
				str = Trim(str)
				Ents = Split(str, ",")

				If (Ents.Length > 0) Then
					Dim CurVal As Integer
					Dim rex As New Regex(DIGITS_EXPRESSION)

					' List has items.  Test each one for valid conversion
					For Each ent In Ents
						' This per-entry Try lets an entry that overflows Integer be dropped while
						' the rest still parse. Entries with spaces, signs or other characters are
						' dropped silently, and duplicates collapse, so "1,2, 3,x,2" gives {1, 2}.
						Try
							If (Not String.IsNullOrWhiteSpace(ent)) Then
								If (rex.Match(ent).Success = True) Then
									' Numeric string only
									CurVal = CInt(ent)
									RetVal.Add(CurVal)
								End If
							End If
						Catch ex As Exception
						End Try
					Next ent
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return RetVal
	End Function
#End Region
#Region "Event Methods"

#End Region

End Class
Public Class FeatureDef
	Implements ICloneable

#Region "Variables"
	Private _GroupTag As String
	Private _FeatTag As String
	Private _FeatValue As String
#End Region		   ' End variables region
#Region "Constructors and Initialization"
	''' <summary>
	''' Starting all three fields as empty strings means a new instance returns no Nothing values
	''' until a caller assigns one.
	''' </summary>
	Sub New()
		GroupTag = ""
		FeatTag = ""
		FeatValue = ""
	End Sub

#End Region		   ' End constructor region
#Region "Functions and Subs"
	''' <summary>Group name in config file</summary>
	''' <value>[groupname]</value>
	''' <returns>[groupname]</returns>
	Public Property GroupTag() As String
		Get
			Return _GroupTag
		End Get
		Set(ByVal value As String)
			_GroupTag = value
		End Set
	End Property
	''' <summary>Feature tag 
	''' TAG = VALUE</summary>
	''' <value>TAG label</value>
	''' <returns>String</returns>
	Public Property FeatTag() As String
		Get
			Return _FeatTag
		End Get
		Set(ByVal value As String)
			_FeatTag = value
		End Set
	End Property
	''' <value>Tag value to be assigned to tag</value>
	Public Property FeatValue() As String
		Get
			Return _FeatValue
		End Get
		Set(ByVal value As String)
			_FeatValue = value
		End Set
	End Property

#Region "Standard Public Functions"
	' This class supports a clone method for creating duplicates of the class
	Private Function System_ICloneable_Clone() As Object Implements ICloneable.Clone
		Return (Clone())
	End Function
	Public Function Clone() As FeatureDef
		' A shallow copy is enough because every field is an immutable string, so the copy and the
		' original share no mutable state.
		Return (MemberwiseClone())
	End Function
#End Region
#End Region		   ' End functions and subs region
End Class
