Option Explicit On
Option Strict Off

Imports System.Windows.Forms

''' <summary>
''' Remembers a form's size and position in the Normal state, plus whether it was Normal or
''' Maximized, and reapplies them when a form is attached through InitializeForm.
''' </summary>
Friend Class clsFormTracker
	
	Private m_Form As Form = Nothing
	
	' to hold the size and location of the form
	Private _Initialized As Boolean = False
	''' <summary>
	''' Nothing assigned to an Integer gives 0, so until these are set InitializeForm keeps the
	''' form's own size and passes 0,0 as the location.
	''' </summary>
	Private _Left As Integer = Nothing
	Private _Top As Integer = Nothing
	Private _Width As Integer = Nothing
	Private _Height As Integer = Nothing
	Private _WindowState As FormWindowState = FormWindowState.Normal
	
	Public Property Initialized() As Boolean
		Get
			Return _Initialized
		End Get
		Set
			_Initialized = value
		End Set
	End Property

	Public Property Left() As Integer
		Get
			Return _Left
		End Get
		Set
			_Left = value
		End Set
	End Property

	Public Property Top() As Integer
		Get
			Return _Top
		End Get
		Set
			_Top = value
		End Set
	End Property

	Public Property Width() As Integer
		Get
			Return _Width
		End Get
		Set
			_Width = value
		End Set
	End Property

	Public Property Height() As Integer
		Get
			Return _Height
		End Get
		Set
			_Height = value
		End Set
	End Property

	Public Property WindowState() As FormWindowState
		Get
			Return _WindowState
		End Get
		Set
			_WindowState = value
		End Set
	End Property

       ''' <summary>
       '''	this function must be called from the form you wish to track in _Load
       ''' </summary>	
       ''' <param name="frm">the form to track</param>
       ''' <returns>Boolean</returns>
       Public Function InitializeForm(ByRef frm As Form) As Boolean
		Dim rtnVal As Boolean
		
		Try
			
			rtnVal = False
			' Detaches the handlers from any form tracked before, so one form's events never
			' update a tracker that has moved on. It also clears Initialized until this attach
			' succeeds.
			HaltTracker()
			
			' if a form is passed, map it to our private object
			If Not frm Is Nothing Then
				m_Form = frm
				
				' first set the size of the form
				
				' use the passed values if they are high enough.
				If _Width > 0 Then
					m_Form.Width = _Width
				End If
				If _Height > 0 Then
					m_Form.Height = _Height
				End If
				
				' The location is set after the size because SetFormLocation uses the form's
				' Width and Height when it pulls an off-screen position back.
				SetFormLocation(m_Form, _Left, _Top)
				
				' Read back what was actually applied, since SetFormLocation may have moved
				' the form.
				_Width = m_Form.Width
				_Height = m_Form.Height
				_Left = m_Form.Left
				_Top = m_Form.Top
				
				' Now set the window state of the form
				If _WindowState <> FormWindowState.Minimized Then
					m_Form.WindowState = _WindowState
				End If
				_WindowState = m_Form.WindowState
				
				' attach to the size and location events 
				AddHandler m_Form.SizeChanged, AddressOf HandleSizeChanged
				AddHandler m_Form.LocationChanged, AddressOf HandleLocationChanged
				
				rtnVal = True
			End If
			
			InitializeForm = rtnVal

           Catch e As Exception
               Trace.WriteLine(e.ToString())
               Return rtnVal

           Finally
               ' Initialized is True only after a successful attach. A Nothing form or an
               ' exception detaches everything again.
               If rtnVal Then
                   _Initialized = True
               Else
                   HaltTracker()
               End If
           End Try

	End Function
	
	''' <summary>
	'''	this function must be called from the FormClosing event of the form that is tracked
	''' </summary>	
	Public Function HaltTracker() As Boolean
		Try
			
			' The stored size, position and state are kept, so they can still be read after
			' the form has closed.
			Dim rtnVal As Boolean = True
			
			' Removing a handler that was never added does nothing, so this is harmless before
			' InitializeForm.
			If Not m_Form Is Nothing Then
				RemoveHandler m_Form.SizeChanged, AddressOf HandleSizeChanged
				RemoveHandler m_Form.LocationChanged, AddressOf HandleLocationChanged
			End If
			
			HaltTracker = rtnVal
			
		Catch e As Exception
			Trace.WriteLine(e.ToString)
			HaltTracker = False
		Finally
			_Initialized = False
		End Try
	End Function
	
	' the following functions will help keep the form on screen, specially on startup, 
	' when multiple monitors are being used.
	' also, keeps track of which screen the form was the last time it was closed.
	' with these functions, in multimonitor environments, the user does not have to track
	' down where the form is located. 
	
       ''' <summary>
       '''Returns a Rectangle (l, t, w, h) that represents the outer
       '''coordinates of the visible screen.  For a single display environment these
       '''will probably be 0, 0, ScreenWidth, and ScreenHeight in almost every case. 
       ''' In multiple display environments it will be according to the
       ''' arrangement of the displays.
       ''' </summary>
       Public Shared Function GetScreenCoordinates() As Rectangle
		Dim rtnVal As System.Drawing.Rectangle
		
		Dim screenWd As Integer
		Dim screenHt As Integer
		Dim rightVal As Integer
		Dim bottomVal As Integer
		Dim leftVal As Integer
		Dim topVal As Integer
		Dim aScreen As System.Windows.Forms.Screen
		
		Try
			
			' Starting from 0 keeps the primary screen's origin inside the result. For screens
			' at (-1920,0,1920,1080) and (0,0,2560,1440), the result is (-1920,0,4480,1440).
			rightVal = 0
			bottomVal = 0
			leftVal = 0
			topVal = 0
			
			' safety check
			If System.Windows.Forms.Screen.AllScreens.Length > 0 Then
				For Each aScreen In System.Windows.Forms.Screen.AllScreens
					
					If aScreen.Bounds.Left < leftVal Then leftVal = aScreen.Bounds.Left
					If aScreen.Bounds.Top < topVal Then topVal = aScreen.Bounds.Top
					If aScreen.Bounds.Right > rightVal Then rightVal = aScreen.Bounds.Right
					If aScreen.Bounds.Bottom > bottomVal Then bottomVal = aScreen.Bounds.Bottom
					
				Next 
				
				' Adding the absolute values equals right minus left because left is never
				' above 0 and right is never below 0.
				screenWd = System.Math.Abs(leftVal) + System.Math.Abs(rightVal)
				screenHt = System.Math.Abs(topVal) + System.Math.Abs(bottomVal)
				rtnVal = New Rectangle(leftVal, topVal, screenWd, screenHt)
			End If
			
			GetScreenCoordinates = rtnVal

           Catch e As Exception
               Trace.WriteLine(e.ToString())
               Return rtnVal
           End Try

	End Function
	
	''' <summary>
	'''	Sets a form object to a specified location if it
	'''	fits within the visible display device (monitor). Otherwise,
	'''	defaults the location to 0,0.
	''' </summary>
	''' <param name="LeftVal">The new left location of the form</param>
	''' <param name="TopVal">The new top location of the form</param>
	Public Shared Sub SetFormLocation(ByRef frm As System.Windows.Forms.Form, ByVal LeftVal As Integer, ByVal TopVal As Integer)
		Dim scn As System.Drawing.Rectangle
		
		Try
			
			If Not frm Is Nothing Then
				
				scn = GetScreenCoordinates()
				
				' if it's empty, we can't do anything
				If Not scn.IsEmpty Then
					
					' if the top or left values are off screen, fix them
					
					' if the passed value for Left is larger than the screen, set it to maximum value of screen - width
					If LeftVal > scn.Right Then LeftVal = scn.Right - frm.Width
					
					' if the passed value for Left is less than the minimum value of the screen, set it to the left most position
					If LeftVal < scn.Left Then LeftVal = scn.Left
					
					' if the passed value for Top is larger than the screen, set it to maximum value of screen - height
					If TopVal > scn.Bottom Then TopVal = scn.Bottom - frm.Height
					
					' if the passed value for Top is less than the minimum value of the screen, set it to the top most position
					If TopVal < scn.Top Then TopVal = scn.Top
					
				End If
				
			End If

           Catch e As Exception
               Trace.WriteLine(e.ToString())
           Finally
               ' The Finally always applies the values, unchanged if the screen area was empty or
               ' the clamping threw.
               If Not frm Is Nothing Then
                   frm.Left = LeftVal
                   frm.Top = TopVal
               End If
           End Try

	End Sub

       '-------------------------------------------------------------------------
       'SUB:   HandleLocationChanged
       'DESC:  when location is changed, reset the private variables
       '-------------------------------------------------------------------------
       Private Sub HandleLocationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		
		Try
			
			' Only the Normal position is recorded, so the saved position stays the one to
			' restore to after maximizing.
			If Not m_Form Is Nothing AndAlso m_Form.WindowState = FormWindowState.Normal Then
				_Left = m_Form.Left
				_Top = m_Form.Top
			End If

           Catch ex As Exception
           End Try

	End Sub
       '-------------------------------------------------------------------------
       'SUB:   HandleSizeChanged
       'DESC:  when the size is changed, read the width and height and window state
       '   of the form. if it is normal, set the private variables, if maximized,
       '   track that
       '-------------------------------------------------------------------------
       Private Sub HandleSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
		
		Dim wState As FormWindowState
		
		Try
			
			If Not m_Form Is Nothing Then
				
				wState = m_Form.WindowState
				' Minimized is ignored, so _WindowState keeps the last Normal or Maximized
				' state. Sizes are only recorded in Normal.
				Select Case wState
					Case FormWindowState.Normal
						_Width = m_Form.Width
						_Height = m_Form.Height
						_WindowState = FormWindowState.Normal
					Case FormWindowState.Maximized
						_WindowState = FormWindowState.Maximized
				End Select
				
			End If

           Catch ex As Exception
           End Try
	End Sub
End Class
