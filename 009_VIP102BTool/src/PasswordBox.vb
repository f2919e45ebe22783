Imports System.ComponentModel

''' ---------------------------------------------------------------------------------------------------------------
''' <summary>
''' A control derived from UserControl that implements a TextBox where
''' the password characters are bullets (or a user-defined character) by 
''' default but can be shown by clicking an eyeball image. The image can
''' be visible or invisible.
''' </summary>
''' ---------------------------------------------------------------------------------------------------------------
Partial Friend Class PasswordBox
    Inherits UserControl

    ''' <summary>
    ''' Pixel margins around the inner text box. The eye panel's side margins use the same 3.
    ''' </summary>
    Private Const PAD_WIDTH As Integer = 3
    Private Const PAD_HEIGHT As Integer = 3

    ''' <summary>
    ''' Stored internally, but PasswordChar reports it as NullChar so that it matches the
    ''' DefaultValue and is not serialized.
    ''' </summary>
    Private Const DEF_PASSWORD_CHAR As Char = "●"c

    ''' <summary>
    ''' Shared and equal to the designer font. ShouldSerializeFont and a Nothing font both refer to
    ''' it.
    ''' </summary>
    Private Shared m_DefaultFont As New Font("Consolas", 9.0!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))

    ''' <summary>
    ''' Eye panel background while enabled, whatever BackColor is set to.
    ''' </summary>
    Private IMAGE_BACK_COLOR As Color = Color.White
    Private ENABLED_BACK_COLOR As Color = SystemColors.Window
    Private ENABLED_FORE_COLOR As Color = SystemColors.WindowText
    Private DISABLED_BACK_COLOR As Color = SystemColors.Control
    Private DISABLED_FORE_COLOR As Color = SystemColors.ControlText

    Private m_IsShowing As Boolean
    ''' <summary>
    ''' Set by SetPassword for a loaded password. While True, a click on the eye erases the text
    ''' instead of revealing it.
    ''' </summary>
    Private m_MustClear As Boolean
    Private m_ShowPasswordEye As Boolean
    Private m_PasswordChar As Char = DEF_PASSWORD_CHAR
    ''' <summary>
    ''' Show, hide and clear are passed on to this box. Linking two boxes to each other is allowed,
    ''' since each call updates its own state before calling the other.
    ''' </summary>
    Private m_SiblingBox As PasswordBox = Nothing

    ''' <summary>
    ''' The user's colours. RefreshColors swaps in the disabled colours without changing these.
    ''' </summary>
    Private m_BackColor As Color = ENABLED_BACK_COLOR
    Private m_ForeColor As Color = ENABLED_FORE_COLOR

    ''' <summary>
    ''' Owned by this control and disposed in Dispose.
    ''' </summary>
    Private m_ShowImage As Image = My.Resources.EyeShow
    Private m_HideImage As Image = My.Resources.EyeHide
    Private m_ClearImage As Image = My.Resources.BlackXLarge

    ''' <summary>
    ''' Raised for changes in the inner TextBox, which holds the text.
    ''' </summary>
    Public Event TextChanged(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New()
        Me.InitializeComponent()
        Me.Font = m_DefaultFont
        m_PasswordChar = DEF_PASSWORD_CHAR
        Me.txtPassword.PasswordChar = m_PasswordChar
        ' Must be False, or the system bullet would override the custom PasswordChar.
        Me.txtPassword.UseSystemPasswordChar = False
        Me.RefreshColors()
    End Sub

    ''' <summary>
    ''' Only "None" and "FixedSingle" allowed.
    ''' </summary>
    <DefaultValue(BorderStyle.FixedSingle)> _
    Public Overloads Property BorderStyle() As BorderStyle
        Get
            Return MyBase.BorderStyle
        End Get
        Set(ByVal value As BorderStyle)
            MyBase.BorderStyle = value
        End Set
    End Property

    ''' <summary>
    ''' Allows you to read or change the background color of the control.
    ''' </summary>
    Public Shadows Property BackColor() As Color
        Get
            ' Returns the colour that was set, not the disabled colour shown while disabled.
            Return Me.m_BackColor
        End Get
        Set(ByVal value As Color)
            Me.m_BackColor = value
            Me.RefreshColors()
        End Set
    End Property

    ''' <summary>
    ''' Resets the background color to the default value.
    ''' </summary>
    Private Sub ResetBackColor()
        Me.BackColor = ENABLED_BACK_COLOR
    End Sub

    ''' <summary>
    ''' Determines whether Me.BackColor has changed.
    ''' </summary>
    ''' <returns>True if the color has changed, False otherwise.</returns>
    Private Function ShouldSerializeBackColor() As Boolean
        ' The designer finds this and ResetBackColor by name to decide serialization and the Reset
        ' menu.
        Return Not Me.BackColor.Equals(ENABLED_BACK_COLOR)
    End Function

    ''' <summary>
    ''' Allows you to read or change the foreground color of the control.
    ''' </summary>
    Public Shadows Property ForeColor() As Color
        Get
            Return Me.m_ForeColor
        End Get
        Set(ByVal value As Color)
            Me.m_ForeColor = value
            Me.RefreshColors()
        End Set
    End Property

    ''' <summary>
    ''' Resets the foreground color to the default value.
    ''' </summary>
    Private Sub ResetForeColor()
        Me.ForeColor = ENABLED_FORE_COLOR
    End Sub

    ''' <summary>
    ''' Determines whether Me.ForeColor has changed.
    ''' </summary>
    ''' <returns>True if the color has changed, False otherwise.</returns>
    Private Function ShouldSerializeForeColor() As Boolean
        Return Not Me.ForeColor.Equals(ENABLED_FORE_COLOR)
    End Function

    ''' <summary>
    ''' Allows you to read or change the font of the text used in the control.
    ''' </summary>
    Public Shadows Property Font() As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal value As Font)
            ' Nothing restores the default font, which is how ResetFont works.
            If value Is Nothing Then
                MyBase.Font = m_DefaultFont
            Else
                MyBase.Font = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resets the font to the default value.
    ''' </summary>
    Private Sub ResetFont()
        Me.Font = Nothing
    End Sub

    ''' <summary>
    ''' Determines whether Me.Font has changed.
    ''' </summary>
    ''' <returns>True if the font has changed, False otherwise.</returns>
    Private Function ShouldSerializeFont() As Boolean
        Return Not Me.Font.Equals(m_DefaultFont)
    End Function

    ''' <summary>
    ''' Runtime state only, so it is hidden from the property grid.
    ''' </summary>
    <Browsable(False)> _
    <Description("Indicates whether the password is currently being shown.")> _
    Public ReadOnly Property IsShowing() As Boolean
        Get
            Return Me.m_IsShowing
        End Get
    End Property

    <Browsable(False)> _
    <Description("Whether the current password must be cleared before showing passwords.")> _
    Public ReadOnly Property MustClear() As Boolean
        Get
            Return Me.m_MustClear
        End Get
    End Property

    <Description("Specifies the maximum number of characters that can be entered.")> _
    <Category("Behavior")> _
    <DefaultValue(32767)> _
    Public Property MaxLength() As Integer
        Get
            Return Me.txtPassword.MaxLength
        End Get
        Set(ByVal value As Integer)
            Me.txtPassword.MaxLength = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates the specific character to display for password input other than the default.
    ''' </summary>
    ''' <value>The specific character to display for password input other than the default.</value>
    ''' <returns>The current password character.  Can be Chr(0) to indicate the default "●" character.</returns>
    <Description("Indicates the specific character to display for password input other than the default.")> _
    <Category("Behavior")> _
    <DefaultValue(ControlChars.NullChar)> _
    Public Property PasswordChar() As Char
        Get
            ' Reports the default bullet as NullChar so the designer treats it as unset.
            If (Me.m_PasswordChar = DEF_PASSWORD_CHAR) Then
                Return ControlChars.NullChar
            Else
                Return Me.m_PasswordChar
            End If
        End Get
        Set(ByVal value As Char)
            If (value = ControlChars.NullChar) Then
                Me.m_PasswordChar = DEF_PASSWORD_CHAR
            Else
                Me.m_PasswordChar = value
            End If
            ' While revealed, the text box keeps NullChar. HidePassword applies the new character
            ' later.
            If (Not Me.m_IsShowing) Then
                Me.txtPassword.PasswordChar = Me.m_PasswordChar
            End If
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether or not to show the image for displaying passwords.
    ''' </summary>
    ''' <value>Whether to hide or show the eyeball image used to show passwords.</value>
    ''' <returns>Whether the eyeball image is currently visible.</returns>
    <Description("Whether the image to show the password should be visible.")> _
    <Category("Appearance")> _
    <DefaultValue(False)> _
    Public Property ShowPasswordEye() As Boolean
        Get
            Return Me.m_ShowPasswordEye
        End Get
        Set(ByVal value As Boolean)
            ' Re-mask first, so hiding the eye never leaves the text revealed with no way to mask
            ' it.
            Me.Reset()
            Me.m_ShowPasswordEye = value
            Me.EyePanel.Visible = value
            Me.RedrawControls()
        End Set
    End Property

    ''' <summary>
    ''' Set/returns the sibling PasswordBox used to confirm the password.
    ''' </summary>
    ''' <value>The sibling PasswordBox used to confirm the password.</value>
    ''' <returns>The sibling PasswordBox used to confirm the password.</returns>
    <Description("Sibling PasswordBox used to confirm the password.")> _
    <Category("Behavior")> _
    Public Property SiblingBox() As PasswordBox
        Get
            Return Me.m_SiblingBox
        End Get
        Set(ByVal value As PasswordBox)
            ' Assigning the box to itself is ignored and keeps the previous sibling.
            If (Object.ReferenceEquals(value, Me)) Then Return
            Me.m_SiblingBox = value
        End Set
    End Property

    ''' <summary>
    ''' Resets the sibling box to Nothing.
    ''' </summary>
    Private Sub ResetSiblingBox()
        Me.m_SiblingBox = Nothing
    End Sub

    ''' <summary>
    ''' Determines whether Me.SiblingBox has changed.
    ''' </summary>
    ''' <returns>True if the sibling has been set, False otherwise.</returns>
    Private Function ShouldSerializeSiblingBox() As Boolean
        Return (Not Me.m_SiblingBox Is Nothing)
    End Function

    ''' <summary>
    ''' Returns the password text.
    ''' </summary>
    ''' <value>The password being set.</value>
    ''' <returns>The current password text.</returns>
    <Description("The text associated with the control.")> _
    <Category("Appearance")> _
    <DefaultValue("")> _
    Public Overloads Property Text() As String
        Get
            Return Me.txtPassword.Text
        End Get
        Set(ByVal value As String)
            Me.txtPassword.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Raises a change event.
    ''' </summary>
    ''' <param name="e">Event information</param>
    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        Try
            MyBase.OnEnabledChanged(e)
            Me.RefreshColors()
            ' Disabling the control always re-masks the password.
            If Not Me.Enabled Then Me.Reset()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Called when the font changes.
    ''' </summary>
    ''' <param name="e">Event information</param>
    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        Me.RedrawControls()
    End Sub

    ''' <summary>
    ''' Called when the control is resized.
    ''' </summary>
    ''' <param name="sender">User control</param>
    ''' <param name="e">Event information</param>
    Private Sub PasswordBox_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.RedrawControls()
    End Sub

    ''' <summary>
    ''' Respond to clicks on the eyeball image.
    ''' </summary>
    ''' <param name="sender">Eyeball image or panel</param>
    ''' <param name="e">Mouse event data</param>
    Private Sub EyeButton_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles EyePanel.MouseClick, EyeButton.MouseClick
        Try
            If (e.Button = MouseButtons.Left) Then
                ' Checked first, so a click can never reveal a password that still must be
                ' cleared.
                If m_MustClear Then
                    Me.ClearPassword()
                ElseIf m_IsShowing Then
                    Me.HidePassword()
                Else
                    Me.ShowPassword()
                End If
                ' Focus returns to the text box only while enabled.
                If (Me.Enabled) Then
                    Me.txtPassword.Focus()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Raise an event when the password text changes.
    ''' </summary>
    ''' <param name="sender">Password TextBox</param>
    ''' <param name="e">Event data</param>
    Private Sub txtPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        Try
            ' Raised before the flag is updated, so handlers still see MustClear as True on the
            ' change that empties the text.
            RaiseEvent TextChanged(Me, e)
            If Not Me.m_MustClear Then Return
            ' Erasing every character by hand also counts as clearing and allows revealing again.
            ' Unlike ClearPassword, this does not clear the sibling.
            If Me.txtPassword.Text Is Nothing OrElse Me.txtPassword.Text.Length = 0 Then
                Me.EyeButton.Image = Me.m_ShowImage
                m_MustClear = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Redraws the image and password TextBox.
    ''' </summary>
    Private Sub RedrawControls()
        Try
            Dim cx As Integer = Me.ClientRectangle.Width
            Dim iPass As Integer = Me.txtPassword.Height
            ' Height is fixed to the text box plus padding. For example, a 15-pixel text box gives
            ' a 21-pixel client height.
            Dim cy As Integer = iPass + 2 * PAD_HEIGHT
            If Me.ClientRectangle.Height <> cy Then
                ' Resizing raises Resize, which calls this method again, so layout happens on the
                ' second pass.
                Me.SetClientSizeCore(cx, cy)
            Else
                Dim iEye As Integer = cy
                ' For example, cy 21 gives a 27-pixel-wide eye panel. With a client 173 wide and
                ' the eye shown, the text box is 173 - 6 - 27 = 140 wide; without the eye it is
                ' 167.
                Dim cxEye As Integer = iEye + 2 * PAD_HEIGHT
                Dim cxPass As Integer
                If (Me.m_ShowPasswordEye) Then
                    cxPass = cx - 2 * PAD_WIDTH - cxEye
                Else
                    cxPass = cx - 2 * PAD_WIDTH
                End If

                Try
                    Me.SuspendLayout()
                    Me.txtPassword.SetBounds(PAD_WIDTH, PAD_HEIGHT, cxPass, iPass)
                    Me.EyePanel.SetBounds(cx - cxEye, 0, cxEye, cy)
                    ' Coordinates are inside EyePanel, not the user control.
                    Me.EyeButton.SetBounds(PAD_WIDTH, 0, iEye, cy)
                Catch ex As Exception
                Finally
                    Me.ResumeLayout()
                End Try
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the background and foreground colors for the user control.
    ''' </summary>
    Private Sub RefreshColors()
        Try
            If Me.Enabled Then
                MyBase.BackColor = Me.m_BackColor
                MyBase.ForeColor = Me.m_ForeColor
                Me.txtPassword.BackColor = Me.m_BackColor
                Me.txtPassword.ForeColor = Me.m_ForeColor
                Me.EyePanel.BackColor = IMAGE_BACK_COLOR
            Else
                MyBase.BackColor = DISABLED_BACK_COLOR
                MyBase.ForeColor = DISABLED_FORE_COLOR
                Me.txtPassword.BackColor = DISABLED_BACK_COLOR
                Me.txtPassword.ForeColor = DISABLED_FORE_COLOR
                Me.EyePanel.BackColor = DISABLED_BACK_COLOR
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Clears the current password, if that is required.
    ''' </summary>
    Private Sub ClearPassword()
        Try
            If Me.m_MustClear Then
                ' This raises TextChanged while the flag is still True, so the handler also resets
                ' the image and the flag. The lines below repeat that harmlessly.
                Me.txtPassword.Text = String.Empty
                Me.EyeButton.Image = Me.m_ShowImage
                ' Cleared before the sibling call, so two linked boxes do not clear each other
                ' endlessly.
                Me.m_MustClear = False
                If (Not Me.m_SiblingBox Is Nothing) AndAlso Me.m_SiblingBox.MustClear Then
                    Me.m_SiblingBox.ClearPassword()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the password entered rather than replacing it with other characters.
    ''' </summary>
    Private Sub ShowPassword()
        Try
            If Not Me.m_MustClear Then
                ' Set before calling the sibling, so a sibling linked back stops at its IsShowing
                ' check.
                Me.m_IsShowing = True
                ' NullChar shows plain text, because UseSystemPasswordChar is False.
                Me.txtPassword.PasswordChar = ControlChars.NullChar
                Me.EyeButton.Image = Me.m_HideImage
                ' A sibling is revealed only if its own eye is visible.
                If (Not Me.m_SiblingBox Is Nothing) AndAlso (Not Me.m_SiblingBox.IsShowing) AndAlso (Me.m_SiblingBox.ShowPasswordEye) Then
                    Me.m_SiblingBox.ShowPassword()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Hides the password entered by replacing it with other characters.
    ''' </summary>
    Private Sub HidePassword()
        Try
            ' Cleared before calling the sibling, so a mutual link stops after one round.
            Me.m_IsShowing = False
            Me.txtPassword.PasswordChar = Me.m_PasswordChar
            ' Shows the clear image while clearing is still required.
            Me.EyeButton.Image = If(Me.m_MustClear, Me.m_ClearImage, Me.m_ShowImage)
            If (Not Me.m_SiblingBox Is Nothing) AndAlso Me.m_SiblingBox.IsShowing Then
                Me.m_SiblingBox.HidePassword()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resets the password to be character masked.
    ''' </summary>
    Public Sub Reset()
        Try
            If Me.m_IsShowing Then
                Me.HidePassword()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Sets the password.
    ''' </summary>
    ''' <param name="Passwd"></param>
    ''' <remarks>Whether the password must be cleared is determined by its length.</remarks>
    Public Sub SetPassword(ByVal Passwd As String)
        ' Any non-empty password must be cleared before it can be shown. An empty one never needs
        ' clearing.
        Me.SetPassword(Passwd, True)
    End Sub

    ''' <summary>
    ''' Sets the password.
    ''' </summary>
    ''' <param name="Passwd"></param>
    ''' <remarks>Indicates whether the password must be cleared.</remarks>
    Public Sub SetPassword(ByVal Passwd As String, ByVal RequireClear As Boolean)
        Try
            ' Re-mask before loading, so a new password never appears revealed from an earlier
            ' state.
            Me.Reset()
            ' Nothing and an empty string are handled alike: the text is emptied and no clear is
            ' required.
            If Passwd Is Nothing Then
                Me.txtPassword.Text = String.Empty
                Me.m_MustClear = False
            ElseIf Passwd.Length = 0 Then
                Me.txtPassword.Text = String.Empty
                Me.m_MustClear = False
            Else
                ' The text is set before the flag, so the TextChanged raised here sees the
                ' previous MustClear value.
                Me.txtPassword.Text = Passwd
                Me.m_MustClear = RequireClear
            End If
            Me.EyeButton.Image = If(Me.m_MustClear, Me.m_ClearImage, Me.m_ShowImage)
        Catch ex As Exception
        End Try
    End Sub

End Class
