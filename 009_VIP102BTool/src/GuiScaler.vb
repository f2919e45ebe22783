Imports System.Drawing.Imaging
Imports System.Windows.Forms

''' <summary>
''' Keeps one running scale factor that starts at 1 x 1, and scales sizes, grid and list columns,
''' image lists and tab padding by it or by a passed factor.
''' </summary>
Class GuiScaler

	Public Const SMALL_IMAGE_WIDTH As Integer = 16
	Public Const SMALL_IMAGE_HEIGHT As Integer = 16
	Public Const LARGE_IMAGE_WIDTH As Integer = 32
	Public Const LARGE_IMAGE_HEIGHT As Integer = 32
	''' <summary>
	''' The width factor at which UseLargeImages switches to the 32 x 32 icon set.
	''' </summary>
	Public Const IMAGE_SCALE_FACTOR As Single = 1.75

	Private m_CurrentScaleFactor As New SizeF(1.0, 1.0)

	Public ReadOnly Property CurrentScaleFactor() As SizeF
		Get
			Return m_CurrentScaleFactor
		End Get
	End Property

	Public ReadOnly Property UseLargeImages() As Boolean
		Get
			If m_CurrentScaleFactor.Width >= IMAGE_SCALE_FACTOR Then
				Return True
			Else
				Return False
			End If
		End Get
	End Property

	''' <summary>
	''' Factors multiply rather than replace, so repeated calls compound. For example 1.25 then 1.5
	''' gives 1.875, which turns on large images.
	''' </summary>
	Public Sub AdjustCurrentFactor(ByVal factor As SizeF)

		'adjust the current factor by applying the passed factor

		Try

			Dim newWidth As Single = m_CurrentScaleFactor.Width * factor.Width
			Dim newHeight As Single = m_CurrentScaleFactor.Height * factor.Height

			m_CurrentScaleFactor = New SizeF(newWidth, newHeight)

		Catch exp As Exception
			' On failure the previous factor is kept.
			Trace.WriteLine(exp.ToString())
		End Try
	End Sub

	Public Function ScaleHeightByCurrent(ByVal Height As Integer) As Integer
		Return ScaleHeight(Height, m_CurrentScaleFactor)
	End Function

	Public Function ScaleWidthByCurrent(ByVal Width As Integer) As Integer
		Return ScaleWidth(Width, m_CurrentScaleFactor)
	End Function

	Public Function ScaleImageListByCurrent(ByVal OldList As ImageList) As ImageList
		Return ScaleImageList(OldList, m_CurrentScaleFactor, False, Nothing)
	End Function

	Public Function ScaleImageListByCurrent(ByVal OldList As ImageList, ByVal GrowFrameOnly As Boolean) As ImageList
		Return ScaleImageList(OldList, m_CurrentScaleFactor, GrowFrameOnly, Nothing)
	End Function

	Public Function ScaleImageListByCurrent(ByVal OldList As ImageList, ByVal GrowFrameOnly As Boolean, ByVal BaseSize As Size) As ImageList
		Return ScaleImageList(OldList, m_CurrentScaleFactor, GrowFrameOnly, BaseSize)
	End Function

	''' <summary>
	''' For small list views the size is scaled from 16 x 16, not from the list's current size, so a
	''' list that was already scaled does not grow again.
	''' </summary>
	Public Function ScaleImageListByCurrent(ByVal OldList As ImageList, ByVal GrowFrameOnly As Boolean, ByVal ForSmallListView As Boolean) As ImageList
		Dim BaseSize As Size
		If ForSmallListView = True Then
			BaseSize = New Size(GuiScaler.SMALL_IMAGE_WIDTH, GuiScaler.SMALL_IMAGE_HEIGHT)
		Else
			' Nothing here is a 0 x 0 Size, which makes ScaleImageList scale from the list's own
			' size.
			BaseSize = Nothing
		End If
		Return ScaleImageList(OldList, m_CurrentScaleFactor, GrowFrameOnly, BaseSize)
	End Function

	Public Shared Function ScaleHeight(ByVal Height As Integer, ByVal factor As SizeF) As Integer

		'scale the height by the amount specified

		Dim newHeight As Integer = Height		'in case we fail

		Try
			' CInt rounds half to even, so 15 * 1.5 = 22.5 gives 22 and 25 * 1.5 = 37.5 gives 38.
			' A result outside the Integer range throws, and the unscaled height is returned.
			newHeight = CInt(Height * factor.Height)

		Catch exp As Exception
			Trace.WriteLine(exp.ToString())
		End Try

		Return newHeight

	End Function

	Public Shared Function ScaleWidth(ByVal Width As Integer, ByVal factor As SizeF) As Integer

		'scale the width by the amount specified

		Dim newWidth As Integer = Width		'in case we fail

		Try
			' Same rounding and overflow rule as ScaleHeight: 16 * 1.25 gives 20.
			newWidth = CInt(Width * factor.Width)

		Catch exp As Exception
			Trace.WriteLine(exp.ToString())
		End Try

		Return newWidth

	End Function

	Public Shared Sub ScaleDataGridViewColumns(ByVal dg As DataGridView, ByVal factor As SizeF)

		'scale the columns in the passed data list view by the amount specified

		Try
			Dim ColumnsFixed As Boolean
			' Columns that inherit the grid's mode are scaled only when the grid itself does not
			' auto-size them. The grid sets the width of auto-sized columns, so those are left
			' alone.
			If dg.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None Or dg.AutoSizeColumnsMode = CType(DataGridViewAutoSizeColumnMode.NotSet, DataGridViewAutoSizeColumnsMode) Then
				ColumnsFixed = True
			End If

			For Each column As DataGridViewColumn In dg.Columns
				' A column set explicitly to None is always scaled, whatever the grid mode is.
				If column.AutoSizeMode = DataGridViewAutoSizeColumnMode.None Then
					column.Width = ScaleWidth(column.Width, factor)
				ElseIf ColumnsFixed = True And column.AutoSizeMode = DataGridViewAutoSizeColumnMode.NotSet Then
					column.Width = ScaleWidth(column.Width, factor)
				End If
			Next

		Catch exp As Exception
			Trace.WriteLine(exp.ToString())
		End Try

	End Sub

	Public Shared Sub ScaleListViewColumns(ByVal lv As ListView, ByVal factor As SizeF)

		'scale the columns in the passed list view by the amount specified

		Try

			For Each column As ColumnHeader In lv.Columns
				column.Width = ScaleWidth(column.Width, factor)
			Next

		Catch exp As Exception
			Trace.WriteLine(exp.ToString())
		End Try

	End Sub

	Public Shared Function ScaleImageList(ByVal OldList As ImageList, ByVal factor As SizeF, ByVal GrowFrameOnly As Boolean) As ImageList
		Return ScaleImageList(OldList, factor, GrowFrameOnly, Nothing)
	End Function

	''' <summary>
	''' Always returns a list: Nothing for Nothing input, the input list when there is nothing to
	''' change or anything fails, otherwise a new list. The old list is not disposed here.
	''' </summary>
	Public Shared Function ScaleImageList(ByVal OldList As ImageList, ByVal factor As SizeF, ByVal GrowFrameOnly As Boolean, ByVal BaseSize As Size) As ImageList

		'create a new image list, scaled based on the input parameters
		'if an error occurs, simply return the input list
		'if GrowFrameOnly = True, don't scale the image, just grow the frame to be the new size

		Try
			'if input value is -nothing-, there's nothing to do

			If OldList Is Nothing Then
				Return Nothing
			End If

			'if input list is empty, there's nothing to do

			If OldList.Images.Count = 0 Then
				Return OldList
			End If

			'if scale factor is 1 for both width and height, nothing to do

			If factor.Width = 1.0 And factor.Height = 1.0 Then
				Return OldList
			End If

			'get the width and height of the base size

			Dim BaseWidth As Integer = OldList.ImageSize.Width
			Dim BaseHeight As Integer = OldList.ImageSize.Height
			Dim newWidth As Integer
			Dim newHeight As Integer

			' A 0 x 0 BaseSize, which is what Nothing gives, falls back to the list's own size.
			If BaseSize.Width > 0 And BaseSize.Height > 0 Then

				'scale from the base size

				newWidth = ScaleWidth(BaseSize.Width, factor)
				newHeight = ScaleHeight(BaseSize.Height, factor)
			Else
				'scale from the existing list size

				newWidth = ScaleWidth(BaseWidth, factor)
				newHeight = ScaleHeight(BaseHeight, factor)
			End If

			' Square images stay square, with the height following the width. A 16 x 16 list with
			' factor 1.5 x 1.25 becomes 24 x 24.
			If BaseWidth = BaseHeight Then			'= 16 for current imagelists.  supports small list

				If GrowFrameOnly = True And factor.Height <= 1.0 Then
					newHeight = BaseHeight
				Else
					newHeight = newWidth
				End If
			End If

			'if old list size = the new size, nothing to do

			If BaseWidth = newWidth And BaseHeight = newHeight Then
				Return OldList
			End If

			'set location of image draw relative to the frame

			Dim drawWidth As Integer = newWidth
			Dim drawHeight As Integer = newHeight
			Dim drawX As Integer = 0
			Dim drawY As Integer = 0

			' Draws the image unscaled and centred in the larger frame. If the frame would be
			' smaller in either direction, the old list is returned.
			If GrowFrameOnly = True Then

				Dim GoAheadAndScale As Boolean = True

				drawWidth = BaseWidth
				drawHeight = BaseHeight

				If BaseWidth > newWidth Then
					GoAheadAndScale = False
				Else
					' Integer division puts an odd leftover pixel on the right. 16 in 27 gives
					' drawX = 5.
					drawX = (newWidth - BaseWidth) \ 2
				End If

				If BaseHeight > newHeight Then
					GoAheadAndScale = False
				Else
					drawY = (newHeight - BaseHeight) \ 2
				End If

				If GoAheadAndScale = False Then
					Return OldList
				End If
			End If

			'create new image list

			Dim newList As New ImageList

			newList.ColorDepth = OldList.ColorDepth
			newList.TransparentColor = OldList.TransparentColor
			newList.ImageSize = New Size(newWidth, newHeight)


			'add the new images for each scaled element

			Dim CopyWithKeys As Boolean = False

			' Keys are copied only when there is one per image. Otherwise every image is added
			' with an empty key.
			If Not OldList.Images.Keys Is Nothing AndAlso OldList.Images.Count = OldList.Images.Keys.Count Then
				CopyWithKeys = True
			End If

			For indx As Integer = 0 To OldList.Images.Count - 1
				Dim ImageKey As String = String.Empty
				Dim NewImage As Image
				Dim OldImage As Image

				OldImage = OldList.Images(indx)

				If CopyWithKeys = True Then
					ImageKey = OldList.Images.Keys(indx)
				End If

				NewImage = New Bitmap(newWidth, newHeight)
				Using gr As Graphics = Graphics.FromImage(NewImage)
					gr.InterpolationMode = Drawing2D.InterpolationMode.HighQualityBicubic
					gr.DrawImage(OldImage, drawX, drawY, drawWidth, drawHeight)
				End Using
				OldImage.Dispose()
				newList.Images.Add(ImageKey, NewImage)
			Next

			Return newList

		Catch exp As Exception
			Trace.WriteLine(exp.ToString())
			Return OldList
		End Try
	End Function

	Public Shared Sub ScaleTabControlPadding(ByVal TabCtrl As TabControl, ByVal factor As SizeF)

		'scale the padding for a tab control

		Try
			' Scales from the control's current padding, so calling it twice compounds.
			ScaleTabControlPadding(TabCtrl, factor, TabCtrl.Padding)

		Catch exp As Exception
			Trace.WriteLine(exp.ToString())
		End Try
	End Sub

	Public Shared Sub ScaleTabControlPadding(ByVal TabCtrl As TabControl, ByVal factor As SizeF, ByVal Padding As Point)

		'scale the padding for a tab control

		Try
			Dim newX As Integer = ScaleWidth(Padding.X, factor)
			Dim newY As Integer = ScaleHeight(Padding.Y, factor)

			' A negative result, which only comes from a negative factor or padding, leaves the
			' padding unchanged.
			If newX >= 0 And newY >= 0 Then
				TabCtrl.Padding = New Point(newX, newY)
			End If

		Catch exp As Exception
			Trace.WriteLine(exp.ToString())
		End Try
	End Sub

End Class
