' Bundles the arguments for showing a message box. Each setting starts at a default (empty text,
' an OK button, no icon, first button as default), and each constructor overwrites only a leading
' run of settings in a fixed order, leaving the rest at those defaults.
Imports System.Windows.Forms

Class MessageBoxParams
	Public Property Prompt() As String = ""
	Public Property Title() As String = ""
	Public Property Buttons() As MessageBoxButtons = MessageBoxButtons.OK
	Public Property Icon() As MessageBoxIcon = MessageBoxIcon.None
	Public Property DefaultButton() As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1

	Public Sub New()
	End Sub

	Public Sub New(ByVal PromptStr As String)
		Prompt = PromptStr
	End Sub

	Public Sub New(ByVal PromptStr As String, ByVal TitleStr As String)
		Prompt = PromptStr
		Title = TitleStr
	End Sub

	Public Sub New(ByVal PromptStr As String, ByVal TitleStr As String, ByVal ButtonsVal As MessageBoxButtons)
		Prompt = PromptStr
		Title = TitleStr
		Buttons = ButtonsVal
	End Sub

	Public Sub New(ByVal PromptStr As String, ByVal TitleStr As String, ByVal ButtonsVal As MessageBoxButtons, ByVal IconVal As MessageBoxIcon)
		Prompt = PromptStr
		Title = TitleStr
		Buttons = ButtonsVal
		Icon = IconVal
	End Sub

	''' <summary>
	''' Only this overload sets the default button; every shorter form keeps the first button as the
	''' default.
	''' </summary>
	Public Sub New(ByVal PromptStr As String, ByVal TitleStr As String, ByVal ButtonsVal As MessageBoxButtons, ByVal IconVal As MessageBoxIcon, ByVal DefaultVal As MessageBoxDefaultButton)
		Prompt = PromptStr
		Title = TitleStr
		Buttons = ButtonsVal
		Icon = IconVal
		DefaultButton = DefaultVal
	End Sub
End Class
