Imports System
Imports System.ComponentModel
Imports Infragistics.Shared

''' <summary>
''' The UltraCombo text box.
''' </summary>
<ToolboxItem(False)> _
Public Class ComboTextBox
	Inherits EditBoxBase

	Friend Sub New(ByVal combo As UltraCombo)
		MyBase.New(combo)

		If combo Is Nothing Then
			Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_121"), SR.GetString("LE_ArgumentNullException_325"))
		End If
	End Sub

	''' <summary>
	''' Nothing if gridControl holds anything other than an UltraCombo.
	''' </summary>
	Public ReadOnly Property Combo() As UltraCombo
		Get
			Return TryCast(Me.gridControl, UltraCombo)
		End Get
	End Property

#Region "Auto Edit & SelectItemFromeText"

	''' <summary>
	''' Overridden. Computes and selects the list item that best matches 
	''' the text entered by the user.
	''' </summary>
	''' <param name="e">Standard EventArgs.</param>
	Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)

		' Only the outermost call sets and clears m_inAutoEdit. A nested TextChanged raised by
		' AutoEditHelper setting Text sees it already set, and Finally clears it even on an
		' exception.
		Dim setInAutoEdit As Boolean = False

		If Not Me.m_inAutoEdit Then
			Me.m_inAutoEdit = True
			setInAutoEdit = True
		End If

		Try
			' Text set through SetText skips the combo sync and the matching, but still raises
			' the base TextChanged.
			If Not Me.settingTextInternally Then
				' make sure the underlying text propert for the combo is in sync
				'
				Me.Combo.Text = Me.Text

				Dim comboControl As UltraCombo = TryCast(Me.gridControl, UltraCombo)

				If Not comboControl Is Nothing Then

					' Cache property values
					Dim autoEdit As Boolean = comboControl.AutoEdit

					' Put code in appropriate auto-edit mode.
					' 
					Dim matchedText As String = Nothing
					Dim currentText As String = Me.Text

					' AutoEdit completes the typed text and selects the added tail. It is
					' skipped for Backspace, Delete, line feed, Enter and Tab, so deleting is
					' not undone by completion.
					If autoEdit Then
						' No need to do autoedit if we don't entering in the auto edit mode.
						' Otherwise when the pressedChar is a delete, then this code gets 
						' processed too which is wrong.
						' 
						If Me.CanEnterAutoEditMode Then

							' This property tells us that we are in the auto-edit mode. This mostly
							' has affect on the code that selects the item when it's being updated
							'
							Me.InAutoEditMode = True

							matchedText = comboControl.SelectDropDownItemFromText(currentText)

							If (Not matchedText Is Nothing) Then
								Me.AutoEditHelper(matchedText)
							End If

							Me.InAutoEditMode = False
						End If
					Else
						' Without AutoEdit the match only updates the display text and puts
						' the caret at the end with nothing selected. A Nothing or empty match
						' leaves the text as typed.
						matchedText = comboControl.SelectDropDownItemFromText(currentText)

						If Not matchedText Is Nothing AndAlso matchedText.Length > 0 Then

							comboControl.UpdateDisplayText(matchedText)

							Me.SelectionStart = Me.Text.Length
						End If
					End If
				End If
			End If

			MyBase.OnTextChanged(e)
		Finally
			If setInAutoEdit Then
				Me.m_inAutoEdit = False
			End If
		End Try
	End Sub

#End Region ' Auto Edit & SelectItemFromeText

	Friend ReadOnly Property InAutoEdit() As Boolean
		Get
			Return Me.m_inAutoEdit
		End Get
	End Property

	Friend Overrides ReadOnly Property IsDroppedDown() As Boolean
		Get
			Return Combo.IsDroppedDown
		End Get
	End Property

	Friend Sub SetText(ByVal text As String)
		' Setting the same text does nothing, so no TextChanged is raised. The flag is reset
		' in Finally even if setting Text throws.
		If text <> Me.Text Then
			Me.settingTextInternally = True
			Try
				Me.Text = text
			Finally
				Me.settingTextInternally = False
			End Try
		End If
	End Sub

#Region "Private Members"

	Private settingTextInternally As Boolean = False

	Private m_inAutoEdit As Boolean = False

#End Region ' Private Members

End Class

Friend Class ComboTextBoxEx
	Inherits ComboTextBox

	Friend Sub New(ByVal combo As UltraCombo)
		MyBase.New(combo)
	End Sub

	Protected Overrides Sub WndProc(ByRef msg As System.Windows.Forms.Message)
		' ComboTextBoxEx routes window messages and preprocessing through the shared helpers
		' in EditBoxBase.
		Me.WndProcHelper(msg)
	End Sub

	Public Overrides Function PreProcessMessage(ByRef msg As System.Windows.Forms.Message) As Boolean
		Return Me.PreProcessMessageHelper(msg)
	End Function
End Class
