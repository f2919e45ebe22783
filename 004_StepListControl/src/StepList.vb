Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Bar showing the current step's number and heading; a click opens a popup list of all steps below
''' it.
''' </summary>
Public Class StepList

#Region "Class Variables"

  ''' <summary>
  ''' Marks "no current step": the list was Nothing or empty, or ActiveItem was outside 0 to Count -
  ''' 1.
  ''' </summary>
  Private Const NO_ITEM As Integer = -1

  Private m_OwnerForm As Form = Nothing
  Private m_ItemsForm As frmListItems = Nothing

  ''' <summary>
  ''' Set when the owner form is reactivated by a click on this bar while the popup is open. That
  ''' same click then arrives in StepItem_Click and is swallowed, so the popup is not reopened at
  ''' once. It is cleared in that handler's Finally block.
  ''' </summary>
  Private m_CtrlClickActive As Boolean = False
  Private m_ListDisabled As Boolean = False
  Private m_CurrentItem As Integer = NO_ITEM
  Private m_ItemStrings As List(Of String) = Nothing

  Private ReadOnly TEXT_COLOR As Color = Color.Black
  Private ReadOnly ACTIVE_COLOR As Color = Color.ForestGreen
  Private ReadOnly HOVER_COLOR As Color = Color.PapayaWhip
  Private ReadOnly NORMAL_COLOR As Color = Color.LightYellow

#End Region

#Region "Constructor"

  Public Sub New()

    'Designer code...this is required for the control
    InitializeComponent()

  End Sub

#End Region

#Region "Public Interface"

  ''' <summary>
  ''' Copies the strings and keeps ActiveItem only if it indexes one of them. Call it after the
  ''' control is on a form, because FindForm returns Nothing before then and clicks are then
  ''' ignored.
  ''' </summary>
  Public Sub SetupControl(
                           ByVal StringValues As List(Of String) _
                          ,ByVal ActiveItem As Integer
                        )

    ' The Finally block always refreshes the labels, even if setup fails part way.
    Try
      'First, assume there are no list item strings and no active list item value
      m_CurrentItem = NO_ITEM

      'Similarly, assume we are going to have nothing BUT an active list item value
      If (StringValues Is Nothing) Then
        'No list strings then (make useful items nothing)
        m_ItemStrings = Nothing
      Else
        'Try to save the string to our object
        m_ItemStrings = New List(Of String)

        'Does the list exist and have at least one entry?
        If StringValues.Count > 0 Then
          'OK, loop through every item
          For ListIndex As Integer = 0 To StringValues.Count - 1
            Dim CurrString As String = StringValues.Item(ListIndex)
            m_ItemStrings.Add(CurrString)

            'If active item is valid then save it off
            If (ListIndex = ActiveItem) Then
              'This seems to be a valid active item
              m_CurrentItem = ActiveItem
            End If

          Next

        End If

      End If

      'Look for an existing form and dispose of it
      If (Not m_ItemsForm Is Nothing) Then
        'Close and remove existing item
        m_ItemsForm.Close()
        ' The popup only receives the strings and current item when it is created, so it is
        ' discarded here and rebuilt on the next click with the new values.
        m_ItemsForm.Dispose()
        m_ItemsForm = Nothing
      End If

      'Stop listening to any previously saved parent form
      If (Not m_OwnerForm Is Nothing) Then
        RemoveHandler m_OwnerForm.Activated, AddressOf OwnerForm_Activated
      End If

      'Save off this parent form
      m_OwnerForm = Me.FindForm

      'Listen for activation of the parent form if we have a valid one
      If (Not m_OwnerForm Is Nothing) Then
        AddHandler m_OwnerForm.Activated, AddressOf OwnerForm_Activated
      End If

    Catch ex As Exception
      'Write to debug window
      Trace.WriteLine(ex.ToString)

    Finally
      'Set current step
      SetupCurrentStep()

    End Try

  End Sub

  ''' <summary>
  ''' Names a step for SetupControl's ActiveItem: the value is the step's index in the list.
  ''' </summary>
  Public Enum LoadToEnum
    SecondStr = 1
  End Enum

  Public ReadOnly Property CurrentItem As Integer
    Get
      'Give back current item
      Return m_CurrentItem
    End Get
  End Property

  ''' <summary>
  ''' This is the control's own copy, or Nothing if SetupControl was given Nothing.
  ''' </summary>
  Public ReadOnly Property ItemStrings As List(Of String)
    Get
      Return m_ItemStrings
    End Get
  End Property

  Public Property ListDisabled As Boolean
    Get
      Return m_ListDisabled
    End Get
    Set(value As Boolean)
      ' Only disabling has a visible effect here. Re-enabling waits for the next MouseEnter to
      ' show the hover color.
      m_ListDisabled = value

      Try
        If (value) Then
          'Changing "enabled" to "disabled" so set backcolor area to "not hover" status
          TLP1.BackColor = NORMAL_COLOR

          'Is there a popup list control present?
          If (Not m_ItemsForm Is Nothing) Then
            'Is it visible?
            If (m_ItemsForm.Visible) Then
              'Hide
              m_ItemsForm.Hide()
            End If
          End If
        End If

      Catch ex As Exception
        'Write to debug window
        Trace.WriteLine(ex.ToString)

      End Try

    End Set
  End Property

#End Region

#Region "Internal Events and Supporting Routines"

  ''' <summary>
  ''' The owner window becoming active again means focus left the popup, so the popup is hidden.
  ''' </summary>
  Private Sub OwnerForm_Activated(
                                   ByVal sender As System.Object _
                                  ,ByVal e As System.EventArgs
                                )

    Try
      'If the items window is visible then hide it
      If ((Not m_ItemsForm Is Nothing) AndAlso
          (m_ItemsForm.Visible)) Then

        'If mouse cursor is over ME then set "kill click" flag (CTRL-Click on main form)
        If (lblStepMsg.BackColor = HOVER_COLOR) Then
          'Disable a mouse over "mouse enter" event we might get immediately after woe
          m_CtrlClickActive = True
        End If

        'Hide form
        m_ItemsForm.Hide()
      End If

    Catch ex As Exception
      'Write to debug window
      Trace.WriteLine(ex.ToString)

    End Try

  End Sub

  Private Sub StepItem_Click(
                              ByVal sender As System.Object _
                             ,ByVal e As System.EventArgs
                            ) _
          Handles TLP1.Click _
                , lblStepNum.Click _
                , lblStepMsg.Click
    'Attaches to click event of "step item"

    Try
      'Check for exclusions
      If ((Not m_CtrlClickActive) AndAlso
          (Not m_ListDisabled) AndAlso
          (Not m_ItemStrings Is Nothing) AndAlso
          (m_ItemStrings.Count > 0) AndAlso
          (Not m_OwnerForm Is Nothing)) Then

        'If necessary spawn the popup list
        Dim ShowItemsForm As Boolean = False
        ' The popup is created on the first click and reused afterwards. Only its position is
        ' recalculated each time it is shown.
        If (m_ItemsForm Is Nothing) Then
          'Create a new instance of the items form
          m_ItemsForm = New frmListItems
          m_ItemsForm.CurrentItem = m_CurrentItem
          m_ItemsForm.ItemStrings = m_ItemStrings

          'We need to display the item form
          ShowItemsForm = True
        ElseIf (Not m_ItemsForm.Visible) Then
          'We need to display the item form
          ShowItemsForm = True
        End If

        'Show the items form?
        If (ShowItemsForm) Then
          'Calculate screen location of current control
          Dim pt As Point = Me.PointToScreen(New Point(TLP1.Left, TLP1.Top))
          m_ItemsForm.FormLeft = pt.X
          ' Places the popup 1 pixel below the bar and makes it the same width. For example, a bar
          ' at screen Y 200 with height 34 puts the popup top at 235.
          m_ItemsForm.FormTop = pt.Y + Me.Height + 1
          m_ItemsForm.FormWidth = Me.Width

          'Set form location
          m_ItemsForm.SetFormLocation()

          'Display the form
          m_ItemsForm.Show(m_OwnerForm)
        End If

      End If

    Catch ex As Exception
      'Write to debug window
      Trace.WriteLine(ex.ToString)

    Finally
      'Reset mouse click active
      m_CtrlClickActive = False

    End Try

  End Sub

  Private Sub StepItem_MouseEnter(
                                   ByVal sender As System.Object _
                                  ,ByVal e As System.EventArgs
                                 ) _
          Handles TLP1.MouseEnter _
                , lblStepNum.MouseEnter _
                , lblStepMsg.MouseEnter

    Try
      'Don't do anything if disabled
      If (Not m_ListDisabled) Then
        TLP1.BackColor = HOVER_COLOR
      End If

    Catch ex As Exception
      'Write to debug window
      Trace.WriteLine(ex.ToString)

    End Try

  End Sub

  Private Sub StepItem_MouseLeave(
                                   ByVal sender As System.Object _
                                  ,ByVal e As System.EventArgs
                                 ) _
          Handles TLP1.MouseLeave _
                , lblStepNum.MouseLeave _
                , lblStepMsg.MouseLeave
    Try
      ' This runs even while disabled, so the normal color always comes back.
      TLP1.BackColor = NORMAL_COLOR

    Catch ex As Exception
      'Write to debug window
      Trace.WriteLine(ex.ToString)

    End Try

  End Sub

  ''' <summary>
  ''' Both labels are blanked first, so an invalid current item leaves the bar empty. The displayed
  ''' number is 1-based: index 2 shows "3".
  ''' </summary>
  Private Sub SetupCurrentStep()

    Try
      'What do we need to set for "normal operation? (looks like a label...same color and such as parent
      TLP1.BackColor = NORMAL_COLOR
      TLP1.ForeColor = TEXT_COLOR

      'Step "Number" -- Formatted so that it is a "number list" like you'd see in a document
      lblStepNum.Text = ""
      lblStepMsg.Text = ""
      lblStepNum.Margin = New Padding(0)
      lblStepNum.AutoSize = False
      lblStepNum.TextAlign = ContentAlignment.MiddleCenter
      If (lblStepNum.Font.Name <> "Arial" OrElse lblStepNum.Font.Size <> 9.75F OrElse
          lblStepNum.Font.Style <> FontStyle.Bold OrElse lblStepNum.Font.Unit <> GraphicsUnit.Point) Then
        lblStepNum.Font = New Font("Arial", 9.75, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
      End If
      lblStepNum.ForeColor = TEXT_COLOR

      'Step "Message" -- The step "Heading"
      lblStepMsg.Margin = New Padding(0)
      lblStepMsg.AutoSize = True
      lblStepMsg.TextAlign = ContentAlignment.MiddleCenter
      If (lblStepMsg.Font.Name <> "Arial" OrElse lblStepMsg.Font.Size <> 8.25F OrElse
          lblStepMsg.Font.Style <> FontStyle.Bold OrElse lblStepMsg.Font.Unit <> GraphicsUnit.Point) Then
        lblStepMsg.Font = New Font("Arial", 8.25, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
      End If
      lblStepMsg.ForeColor = ACTIVE_COLOR

      'Are we to form a concept of "current step"?
      If (Not m_ItemStrings Is Nothing) AndAlso
         (m_ItemStrings.Count > 0) AndAlso
         (m_CurrentItem >= 0 And m_CurrentItem <= (m_ItemStrings.Count - 1)) Then
        'Set step number
        lblStepNum.Text = CStr(m_CurrentItem + 1)

        'Set step message
        lblStepMsg.Text = m_ItemStrings.Item(m_CurrentItem)
      End If

    Catch ex As Exception
      'Write to debug window
      Trace.WriteLine(ex.ToString)

    End Try

  End Sub

#End Region

End Class
