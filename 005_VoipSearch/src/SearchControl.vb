' Provides a search box with a results popup and a settings popup. Callers register categories,
' react to the Search event by adding results with AddResultItem, and then call ShowResults. The
' category order, descriptions and per-category result lists are three collections kept in step by
' category ID. The popup shows either all categories, each trimmed to NumResults items and
' grouped, or one full category. Changes to NumResults are held back while the settings popup is
' open and raised as SettingsChanged when it closes, unless they happen between BeginInitProps and
' EndInitProps.
Imports System.Windows.Threading
Imports System.ComponentModel

Imports System

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media.Imaging
Imports System.Windows.Documents

Partial Public Class SearchControl
	Inherits UserControl

	''' <summary>
	''' Raised with the trimmed, non-empty search text when Enter is pressed or the search button is
	''' clicked; handlers are expected to fill results and call ShowResults.
	''' </summary>
	Public Event Search(ByVal sender As Object, ByVal e As SearchArgs)
	''' <summary>
	''' Raised with the clicked result just before the search is cleared and the popup closes.
	''' </summary>
	Public Event Result_Click(ByVal sender As Object, ByVal e As SearchResult)
	''' <summary>
	''' Carries the new NumResults; raised at most once per pending change, because
	''' RaiseSettingsEvent resets m_NotifySettings after raising.
	''' </summary>
	Public Event SettingsChanged(ByVal sender As Object, ByVal e As SettingsArgs)

	Public Const MIN_NUM_RESULTS As Integer = 1
	Public Const MAX_NUM_RESULTS As Integer = 10
	Public Const DEF_NUM_RESULTS As Integer = 4
	Public Const DEF_TITLE As String = "Search"

	''' <summary>
	''' Sentinel for m_Category meaning the grouped all-categories view rather than one category.
	''' </summary>
	Private Const SHOW_ALL As Integer = -1
	''' <summary>
	''' Reserved ID for the catch-all category; AddCategories rejects IDs of 0 or below, so only
	''' AddMiscCategory can register it.
	''' </summary>
	Private Const MISC_ID As Integer = 0
	Private Const MISC_DESC As String = "Miscellaneous"
	''' <summary>
	''' Set by the minimize button so that PopResults_Closed keeps the typed text; reset in that
	''' handler's Finally.
	''' </summary>
	Private m_KeepText As Boolean = False
	Private m_Category As Integer = SHOW_ALL
	Private m_NumResults As Integer = DEF_NUM_RESULTS
	Private m_ViewDetails As Boolean = True
	Private m_AreInitProps As Boolean = False
	''' <summary>
	''' While True, cboNumResults_SelectionChanged ignores selection changes made by code.
	''' </summary>
	Private m_IgnoreClicks As Boolean = False
	''' <summary>
	''' Marks a NumResults change that has not yet been reported through SettingsChanged.
	''' </summary>
	Private m_NotifySettings As Boolean = False
	''' <summary>
	''' The next three collections stay Nothing until InitializeCategories runs, so AddResultItem
	''' returns False before categories are set.
	''' </summary>
	Private m_OrderList As List(Of Integer) = Nothing
	Private m_Descriptions As Dictionary(Of Integer, String) = Nothing
	Private m_Results As Dictionary(Of Integer, List(Of SearchResult)) = Nothing
	Private m_ResultImages As Dictionary(Of Integer, BitmapImage)

	Public Property Hint As String
		Get
			Return lblHint.Text
		End Get
		Set(value As String)
			lblHint.Text = value
		End Set
	End Property

	Public Property NumResults As Integer
		Get
			Return m_NumResults
		End Get
		Set(value As Integer)
			' Only values present in the combo (1 to 10) are applied once it is filled; any other
			' value leaves everything unchanged.
			Dim i As Integer
			Dim ignore As Boolean

			Try
				' The combo is filled in the constructor, so this branch only covers an empty
				' combo; ChangeNumResults still range-checks the value.
				If cboNumResults.Items.Count = 0 Then
					ChangeNumResults(value)
					Return
				End If

				For i = 0 To cboNumResults.Items.Count - 1
					If CType(cboNumResults.Items(i), Integer) = value Then
						Try
							' Suppressing the SelectionChanged handler keeps it from closing the
							' settings popup and moving focus; the previous flag value is restored
							' in Finally.
							ignore = m_IgnoreClicks
							m_IgnoreClicks = True
							cboNumResults.SelectedIndex = i
							ChangeNumResults(value)
							Exit For
						Catch ex As Exception
							Trace.WriteLine(ex.ToString)
						Finally
							m_IgnoreClicks = ignore
						End Try
					End If
				Next
			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			End Try
		End Set
	End Property

	Public Property ResultImages As Dictionary(Of Integer, BitmapImage)
		Get
			Return m_ResultImages
		End Get
		Set(value As Dictionary(Of Integer, BitmapImage))
			Try
				' The converter is looked up first, so the field is only updated if the resource
				' exists and is a ResultImageConverter.
				CType(FindResource("ResultImgConverter"), ResultImageConverter).ResultImages = value
				m_ResultImages = value
			Catch ex As Exception
				Trace.WriteLine(ex.ToString)
			End Try
		End Set
	End Property

	Public Property ViewDetails As String
		Get
			Return m_ViewDetails
		End Get
		Set(value As String)
			If value Then
				BorderDetails.Visibility = Windows.Visibility.Visible
			Else
				BorderDetails.Visibility = Windows.Visibility.Collapsed
			End If
			m_ViewDetails = value
		End Set
	End Property

	Public Sub New()
		InitializeComponent()
		FillNumResults()
	End Sub

	Private Sub cmdBack_Click(sender As Object, e As RoutedEventArgs) Handles cmdBack.Click
		Try
			ShowAllResults()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdClose_Click(sender As Object, e As RoutedEventArgs) Handles cmdClose.Click
		Try
			ClearSearch()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdMinimize_Click(sender As Object, e As RoutedEventArgs) Handles cmdMinimize.Click
		Try
			' Set before closing so that PopResults_Closed leaves the search text in place.
			m_KeepText = True
			PopResults.IsOpen = False
			txtSearch.Focus()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdSearch_Click(sender As Object, e As RoutedEventArgs) Handles cmdSearch.Click
		Try
			RaiseSearchEvent()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdSettings_Click(sender As Object, e As RoutedEventArgs) Handles cmdSettings.Click
		Try
			' Closes the results popup and empties the text before the settings popup opens.
			ClearSearch()
			PopSettings.IsOpen = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cboNumResults_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cboNumResults.SelectionChanged
		Try
			If m_IgnoreClicks Then Return
			If cboNumResults.SelectedIndex < 0 Then Return

			' Applies the new value while the settings popup is still open, so SetSettingsChanged
			' only flags it; closing the popup next triggers PopSettings_Closed, which raises
			' SettingsChanged.
			Dim value As Integer = CType(cboNumResults.SelectedItem, Integer)
			ChangeNumResults(value)
			PopSettings.IsOpen = False
			txtSearch.Focus()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub cmdSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles cmdSearch.KeyDown
		Try
			If e.Key = Key.Escape Then ClearSearch()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub txtSearch_KeyDown(sender As Object, e As KeyEventArgs) Handles txtSearch.KeyDown
		Try
			' Any key typed into the box closes the settings popup, which also delivers a pending
			' settings change.
			PopSettings.IsOpen = False

			Select Case e.Key
				Case Key.Enter
					RaiseSearchEvent()

				Case Key.Escape
					ClearSearch()
			End Select
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub PopResults_Closed(sender As Object, e As EventArgs) Handles PopResults.Closed
		Try
			' Closing drops the list binding and empties every category's result list but keeps
			' the categories, so the next search reuses them.
			lstItems.ItemsSource = Nothing
			ClearResults()

			' Text is kept after a minimize, or when focus is still on the box or the search
			' button.
			If Not m_KeepText AndAlso Not txtSearch.IsFocused And Not cmdSearch.IsFocused Then txtSearch.Text = ""
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			' Resetting to SHOW_ALL means the next ShowResults opens the grouped view, not the
			' category viewed before.
			m_Category = SHOW_ALL
			m_KeepText = False
		End Try
	End Sub

	Private Sub PopResults_KeyDown(sender As Object, e As KeyEventArgs) Handles PopResults.KeyDown
		Try
			If e.Key = Key.Escape Then ClearSearch()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub PopSettings_Closed(sender As Object, e As EventArgs) Handles PopSettings.Closed
		Try
			' Passes False so that a change deferred while the popup was open is raised now.
			RaiseSettingsEvent(False)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub GroupLink_Click(sender As Object, e As RoutedEventArgs)
		Try
			' The clicked Hyperlink's CommandParameter is taken as the category ID; a missing
			' parameter does nothing, but the event is still marked handled.
			Dim objID As Object = CType(e.OriginalSource, Hyperlink).CommandParameter
			If Not objID Is Nothing Then
				Dim catID As Integer = objID
				ShowCategoryResults(catID)
			End If

			e.Handled = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub ResultItemMouseEnter(sender As Object, e As MouseEventArgs)
		Try
			' Maps the element under the mouse to its ListBoxItem so the bound SearchResult can be
			' read.
			Dim item As ListBoxItem = CType(ItemsControl.ContainerFromElement(lstItems, CType(e.OriginalSource, DependencyObject)), ListBoxItem)
			If Not item Is Nothing Then
				Dim res As SearchResult = CType(item.Content, SearchResult)
				Dim desc As String = res.MatchValue

				' A non-empty DetailsText wins; otherwise the details pane shows MatchValue.
				If Not res.DetailsText Is Nothing Then
					If res.DetailsText.Length > 0 Then
						desc = res.DetailsText
					End If
				End If

				txtDetails.Text = desc
			End If

			e.Handled = True
		Catch ex As Exception
		End Try
	End Sub

	Private Sub ResultItemMouseLeave(sender As Object, e As MouseEventArgs)
		Try
			txtDetails.Text = ""
			e.Handled = True
		Catch ex As Exception
		End Try
	End Sub

	Private Sub ResultLink_Click(sender As Object, e As RoutedEventArgs)
		Try
			Dim item As ListBoxItem = CType(ItemsControl.ContainerFromElement(lstItems, CType(e.OriginalSource, DependencyObject)), ListBoxItem)

			If Not item Is Nothing Then
				' Selecting the container makes SelectedItem the clicked result, which is then
				' read back.
				item.IsSelected = True
				If Not lstItems.SelectedItem Is Nothing Then
					Dim sres As SearchResult = CType(lstItems.SelectedItem, SearchResult)
					RaiseEvent Result_Click(Me, sres)
					' Clearing closes the popup, whose Closed handler empties all result lists, so
					' the event is raised first while the result is still intact.
					ClearSearch()
				End If
			End If

			e.Handled = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Appends categories in list order, skipping Nothing entries, IDs of 0 or below, blank
	''' descriptions and IDs already registered. For example, IDs 3, 3, 0 and 5 register only 3 and
	''' 5, in that order.
	''' </summary>
	Private Function AddCategories(cats As List(Of SearchCategory)) As Boolean
		Dim returnValue As Boolean
		Dim catID As Integer
		Dim catDesc As String

		Try
			returnValue = True

			If Not cats Is Nothing Then
				For Each cat As SearchCategory In cats
					If Not cat Is Nothing Then
						catID = cat.ID
						catDesc = cat.Description

						If catID > 0 And catID <> MISC_ID Then
							If Not catDesc Is Nothing Then
								If catDesc.Trim.Length > 0 Then
									If Not CategoryPresent(catID) Then
										m_OrderList.Add(catID)
										m_Descriptions.Add(catID, catDesc)
										m_Results.Add(catID, New List(Of SearchResult))
									End If
								End If
							End If
						End If
					End If
				Next
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			returnValue = False
		End Try

		Return returnValue
	End Function

	''' <summary>
	''' Registers category 0 once, falling back to MISC_DESC for a Nothing or blank description;
	''' returns False if it already exists.
	''' </summary>
	Private Function AddMiscCategory(Description As String) As Boolean
		Dim returnValue As Boolean

		Try
			returnValue = True

			If Description Is Nothing Then
				Description = MISC_DESC
			ElseIf Description.Trim.Length = 0 Then
				Description = MISC_DESC
			End If

			If CategoryPresent(MISC_ID) Then
				returnValue = False
				Return returnValue
			End If

			m_OrderList.Add(MISC_ID)
			m_Descriptions.Add(MISC_ID, Description)
			m_Results.Add(MISC_ID, New List(Of SearchResult))
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			returnValue = False
		End Try

		Return returnValue
	End Function

	''' <summary>
	''' Reports True if the ID is in any of the three collections, so a partly registered ID still
	''' counts as present.
	''' </summary>
	Private Function CategoryPresent(catID As Integer) As Boolean
		Dim returnValue As Boolean = False

		If Not returnValue Then
			If Not m_Results Is Nothing Then
				If m_Results.ContainsKey(catID) Then returnValue = True
			End If
		End If

		If Not returnValue Then
			If Not m_Descriptions Is Nothing Then
				If m_Descriptions.ContainsKey(catID) Then returnValue = True
			End If
		End If

		If Not returnValue Then
			If Not m_OrderList Is Nothing Then
				If m_OrderList.Contains(catID) Then returnValue = True
			End If
		End If

		Return returnValue
	End Function

	''' <summary>
	''' Ignores values outside 1 to 10 and unchanged values, so repeated sets raise no settings
	''' event.
	''' </summary>
	Private Sub ChangeNumResults(value As Integer)
		Try
			If value < MIN_NUM_RESULTS Then Return
			If value > MAX_NUM_RESULTS Then Return
			If value = m_NumResults Then Return

			m_NumResults = value
			SetSettingsChanged()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Fills the combo with 1 to 10 and selects the entry matching m_NumResults; with the default
	''' of 4 that is index 3. The flag stops the selection from being treated as a user change.
	''' </summary>
	Private Sub FillNumResults()
		Dim i As Integer
		Dim ignore As Boolean

		Try
			ignore = m_IgnoreClicks
			m_IgnoreClicks = True

			cboNumResults.Items.Clear()
			For i = MIN_NUM_RESULTS To MAX_NUM_RESULTS
				cboNumResults.Items.Add(i)
				If i = m_NumResults Then cboNumResults.SelectedIndex = cboNumResults.Items.Count - 1
			Next
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		Finally
			m_IgnoreClicks = ignore
		End Try
	End Sub

	''' <summary>
	''' Returns the category's registered description, or DEF_TITLE for an unknown ID.
	''' </summary>
	Private Function GetTitle(catID As Integer) As String
		Dim returnValue As String = DEF_TITLE

		Try
			If Not m_Descriptions Is Nothing Then
				If m_Descriptions.ContainsKey(catID) Then returnValue = m_Descriptions(catID)
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return returnValue
	End Function

	''' <summary>
	''' Reuses existing collections and clears them, creating them only when they are Nothing.
	''' </summary>
	Private Function InitializeCategories() As Boolean
		Dim returnValue As Boolean

		Try
			m_OrderList = IIf(m_OrderList Is Nothing, New List(Of Integer), m_OrderList)
			m_OrderList.Clear()

			m_Descriptions = IIf(m_Descriptions Is Nothing, New Dictionary(Of Integer, String), m_Descriptions)
			m_Descriptions.Clear()

			m_Results = IIf(m_Results Is Nothing, New Dictionary(Of Integer, List(Of SearchResult)), m_Results)
			m_Results.Clear()

			returnValue = True
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
			returnValue = False
		End Try

		Return returnValue
	End Function

	''' <summary>
	''' TopLevel groups items by CategoryID using the description and count converters; otherwise
	''' one plain GroupStyle is added with no grouping. Nothing or an empty list shows the "none"
	''' text instead.
	''' </summary>
	Private Sub PrepareResults(TopLevel As Boolean, ResultsToShow As List(Of SearchResult), CountTotals As Dictionary(Of Integer, Integer))
		Try
			lstItems.ItemsSource = Nothing
			lstItems.GroupStyle.Clear()

			If ResultsToShow Is Nothing Then
				lstItems.Visibility = Visibility.Hidden
				txtNone.Visibility = Visibility.Visible
				Return
			End If

			If ResultsToShow.Count = 0 Then
				lstItems.Visibility = Visibility.Hidden
				txtNone.Visibility = Visibility.Visible
				Return
			End If

			' The default view is cached for each source list, so group descriptions from an
			' earlier call on the same list are cleared first.
			Dim cv As ListCollectionView = CollectionViewSource.GetDefaultView(ResultsToShow)
			cv.GroupDescriptions.Clear()

			Dim gstyle As GroupStyle
			If Not TopLevel Then
				gstyle = New GroupStyle
				lstItems.GroupStyle.Add(gstyle)
			Else
				gstyle = New GroupStyle
				gstyle.ContainerStyle = CType(FindResource("GroupItemStyle"), Style)
				lstItems.GroupStyle.Add(gstyle)

				' The totals are the full per-category counts, not the trimmed counts shown in the
				' list.
				CType(FindResource("CatCountConverter"), CategoryCountConverter).Counts = CountTotals

				Dim cdc As CategoryDescConverter = CType(FindResource("CatDescConverter"), CategoryDescConverter)
				cdc.Descriptions = m_Descriptions
				' Uses the registered description of category 0 when it exists, otherwise the
				' constant.
				cdc.MiscDesc = MISC_DESC
				If Not m_Descriptions Is Nothing Then
					If m_Descriptions.ContainsKey(MISC_ID) Then
						cdc.MiscDesc = m_Descriptions(MISC_ID)
					End If
				End If

				cv.GroupDescriptions.Add(New PropertyGroupDescription("CategoryID", cdc))
			End If

			lstItems.ItemsSource = cv
			lstItems.Visibility = Visibility.Visible
			txtNone.Visibility = Visibility.Hidden
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub RaiseSearchEvent()
		Try
			Dim value As String

			' Closing settings first delivers any pending settings change before the search is
			' raised.
			PopSettings.IsOpen = False

			value = Trim(txtSearch.Text)
			' Blank or whitespace-only text raises no event.
			If value.Length = 0 Then Return

			Dim sargs As New SearchArgs(value)
			RaiseEvent Search(Me, sargs)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub RaiseSettingsEvent(MustBeClosed As Boolean)
		Try
			Dim raise As Boolean = True

			' With MustBeClosed True, an open settings popup defers the event; the flag stays set
			' until the popup closes.
			If MustBeClosed And PopSettings.IsOpen Then raise = False
			If raise AndAlso m_NotifySettings Then
				Dim args As New SettingsArgs
				args.NumResults = m_NumResults

				RaiseEvent SettingsChanged(Me, args)

				m_NotifySettings = False
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub SetSettingsChanged()
		Try
			' Between BeginInitProps and EndInitProps changes are not flagged at all, so
			' EndInitProps raises nothing afterwards.
			If Not m_AreInitProps Then
				m_NotifySettings = True
				RaiseSettingsEvent(True)
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub ShowAllResults()
		Dim ResMax As Integer
		Dim CategoryID As Integer
		Dim CatResults As List(Of SearchResult)
		Dim ResultsAll As List(Of SearchResult)
		Dim CountTotals As Dictionary(Of Integer, Integer)

		Try
			SetBusy()
			m_Category = SHOW_ALL

			lblTitle.Text = DEF_TITLE
			lstItems.ItemsSource = Nothing

			cmdBack.Visibility = Visibility.Hidden

			ResultsAll = New List(Of SearchResult)
			CountTotals = New Dictionary(Of Integer, Integer)

			' Walks categories in registration order (category 0 last after SetCategories) and
			' adds at most m_NumResults non-Nothing items from each. For example, with NumResults
			' 4, a category holding 9 results adds 4 items and records 9 in CountTotals.
			If Not m_OrderList Is Nothing And Not m_Results Is Nothing Then
				For Each CategoryID In m_OrderList
					ResMax = 0
					If m_Results.ContainsKey(CategoryID) Then
						CatResults = m_Results(CategoryID)
						If Not CatResults Is Nothing Then
							CountTotals.Add(CategoryID, CatResults.Count)
							For Each src As SearchResult In CatResults
								If Not src Is Nothing Then
									ResultsAll.Add(src)
									ResMax += 1
									If ResMax >= m_NumResults Then Exit For
								End If
							Next
						End If
					End If
				Next
			End If

			PrepareResults(True, ResultsAll, CountTotals)
			PopResults.IsOpen = True
			txtSearch.Focus()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Private Sub ShowCategoryResults(catID As Integer)
		Dim CatResults As List(Of SearchResult) = Nothing

		Try
			SetBusy()
			m_Category = catID
			lstItems.ItemsSource = Nothing

			' Unknown IDs get DEF_TITLE and a Nothing list, which PrepareResults shows as no
			' results.
			lblTitle.Text = GetTitle(catID)
			cmdBack.Visibility = Visibility.Visible

			If Not m_Results Is Nothing Then
				If m_Results.ContainsKey(catID) Then
					CatResults = m_Results(catID)
				End If
			End If

			' The category's full list is shown without trimming to NumResults.
			PrepareResults(False, CatResults, Nothing)

			PopResults.IsOpen = True
			txtSearch.Focus()
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' A result whose category is not registered is moved to category 0 when that exists, and its
	''' CategoryID is changed to 0. For example, ID 7 with no category 7 ends up in the catch-all
	''' list; it is rejected only when neither category exists.
	''' </summary>
	Public Function AddResultItem(Item As SearchResult) As Boolean
		Dim catID As Integer
		Dim returnValue As Boolean = False
		Dim ok As Boolean

		Try
			ok = False
			If Not Item Is Nothing And Not m_Results Is Nothing Then
				catID = Item.CategoryID
				If m_Results.ContainsKey(catID) Then
					ok = True
				ElseIf m_Results.ContainsKey(0) Then
					ok = True
					catID = 0
					Item.CategoryID = 0
				End If

				If ok Then
					m_Results(catID).Add(Item)
					returnValue = True
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		Return returnValue
	End Function

	''' <summary>
	''' Leaves only the catch-all category with the default description.
	''' </summary>
	Public Sub ClearCategories()
		Try
			InitializeCategories()
			AddMiscCategory(MISC_DESC)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Empties each category's result list but keeps the categories themselves.
	''' </summary>
	Public Sub ClearResults()
		Dim cEnum As Dictionary(Of Integer, List(Of SearchResult)).Enumerator

		Try
			If Not m_Results Is Nothing Then
				If m_Results.Count > 0 Then
					cEnum = m_Results.GetEnumerator()
					While cEnum.MoveNext()
						If Not cEnum.Current.Value Is Nothing Then cEnum.Current.Value.Clear()
					End While
				End If
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Public Sub ClearSearch()
		Try
			' Closing PopResults runs its Closed handler, which empties the result lists and
			' resets the category view.
			PopResults.IsOpen = False
			PopSettings.IsOpen = False
			txtSearch.Text = ""
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	''' <summary>
	''' Call before setting properties at startup so that NumResults changes raise no
	''' SettingsChanged; pair it with EndInitProps.
	''' </summary>
	Public Sub BeginInitProps()
		m_AreInitProps = True
	End Sub

	Public Sub EndInitProps()
		m_AreInitProps = False
	End Sub

	Public Sub SetBusy()
		Try
			UiServices.SetBusy(Me.Dispatcher)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

	Public Function SetCategories(cats As List(Of SearchCategory)) As Boolean
		Try
			Return SetCategories(cats, MISC_DESC)
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try

		' Nothing converts to False for a Boolean return.
		Return Nothing
	End Function

	Public Function SetCategories(cats As List(Of SearchCategory), MiscDesc As String) As Boolean
		Dim returnValue As Boolean

		Try
			returnValue = True

			' Each step runs only if the previous one succeeded; category 0 is added last, so it
			' is last in the display order.
			If returnValue Then If Not InitializeCategories() Then returnValue = False
			If returnValue Then If Not AddCategories(cats) Then returnValue = False
			If returnValue Then If Not AddMiscCategory(MiscDesc) Then returnValue = False
		Catch ex As Exception
			returnValue = False
			Trace.WriteLine(ex.ToString)
		End Try

		Return returnValue
	End Function

	Public Sub ShowResults()
		Dim CatID As Integer = SHOW_ALL

		Try
			' Keeps the single-category view only while m_Category is still registered; otherwise
			' the grouped view is shown.
			If m_Category <> SHOW_ALL Then
				If Not m_Results Is Nothing Then
					If m_Results.ContainsKey(m_Category) Then
						CatID = m_Category
					End If
				End If
			End If

			If CatID = SHOW_ALL Then
				ShowAllResults()
			Else
				ShowCategoryResults(CatID)
			End If
		Catch ex As Exception
			Trace.WriteLine(ex.ToString)
		End Try
	End Sub

End Class
