Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Security
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' A base class for UltraCombo edit boxes.
''' </summary>
<ToolboxItem(False)> _
Public MustInherit Class EditBoxBase
	Inherits TextBox

#Region "Private Member variables"

	''' <summary>
	''' Set once by the constructor, which throws when it is Nothing; the key and click
	''' forwarding below dereference it without checking.
	''' </summary>
	Protected gridControl As UltraGridBase = Nothing

#End Region ' Private Member variables

	Friend Sub New(ByVal gridControl As UltraGridBase)

		If gridControl Is Nothing Then
			Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_123"), SR.GetString("LE_ArgumentNullException_326"))
		End If

		Me.gridControl = gridControl

		Me.BorderStyle = BorderStyle.None
		Me.HideSelection = True

		' AutoSize is off so the height stays where the owner or PerformAutoSizeEdit puts it,
		' not where the font would put it.
		Me.AutoSize = False
	End Sub

#Region "Constants"

	Protected Const VK_F4 As Integer = &H73
	Protected Const VK_TAB As Integer = &H9
	Protected Const VK_RETURN As Integer = &HD
	Protected Const VK_PRIOR As Integer = &H21
	Protected Const VK_NEXT As Integer = &H22
	Protected Const VK_END As Integer = &H23
	Protected Const VK_HOME As Integer = &H24
	Protected Const VK_UP As Integer = &H26
	Protected Const VK_DOWN As Integer = &H28
	Protected Const VK_ESCAPE As Integer = &H1B

	Protected Const WM_KEYDOWN As Integer = &H100
	Protected Const WM_KEYUP As Integer = &H101
	Protected Const WM_CHAR As Integer = &H102

	Protected Const WM_LBUTTONDOWN As Integer = &H201
	Protected Const WM_RBUTTONDOWN As Integer = &H204

	Protected Const VK_RIGHT As Integer = &H27
	Protected Const VK_LEFT As Integer = &H25

#End Region ' Constants

	Protected Overrides Sub OnGotFocus(ByVal e As EventArgs)
		MyBase.OnGotFocus(e)

		' Selecting all text on focus means the first typed character replaces the whole
		' value.
		Me.SelectionStart = 0
		Me.SelectionLength = Me.Text.Length
	End Sub

	''' <summary>
	''' A left click on an unfocused box only focuses it. The message is swallowed, so the base
	''' WndProc never sees that click and the caret is not placed by it.
	''' </summary>
	Friend Sub WndProcHelper(ByRef msg As Message)

		If msg.Msg = EditBoxBase.WM_LBUTTONDOWN AndAlso Not Me.Focused Then
			Try
				' UIPermission is asserted only when this type shares the signing key checked
				' by HasSamePublicKey. Any exception from the assert or from Focus is
				' swallowed, and the click is still consumed.
				If (DisposableObject.HasSamePublicKey(Me.GetType())) Then

					Dim securityPermission As New UIPermission(UIPermissionWindow.AllWindows)
					securityPermission.Assert()

				End If
				Me.Focus()

			Catch
			End Try

			Return
		ElseIf msg.Msg = EditBoxBase.WM_RBUTTONDOWN AndAlso Not Me.Focused AndAlso SystemInformation.MouseButtonsSwapped Then
			Try
				If (DisposableObject.HasSamePublicKey(Me.GetType())) Then

					Dim securityPermission As New UIPermission(UIPermissionWindow.AllWindows)
					securityPermission.Assert()

				End If
				Me.Focus()

			Catch
			End Try

			Return
		End If

		MyBase.WndProc(msg)
	End Sub

	Public Property AutoSizeEdit() As Boolean
		Get
			Return m_autoSizeEdit
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_autoSizeEdit Then
				m_autoSizeEdit = Value
			End If
		End Set
	End Property

	Friend Property InAutoEditMode() As Boolean
		Get
			Return m_inAutoEditMode
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_inAutoEditMode Then
				m_inAutoEditMode = Value
			End If
		End Set
	End Property

	Protected Overrides Sub OnClick(ByVal e As EventArgs)

		' Clicks go to the owner only when it is an UltraGrid. The owner sees them before the
		' base Click event is raised.
		Dim grid As UltraGrid = TryCast(Me.gridControl, UltraGrid)

		If Not grid Is Nothing Then
			grid.OnClickForwarded(e)
		End If

		MyBase.OnClick(e)
	End Sub


	Protected Overrides Sub OnDoubleClick(ByVal e As EventArgs)
		Dim grid As UltraGrid = TryCast(Me.gridControl, UltraGrid)
		If Not grid Is Nothing Then
			grid.OnDoubleClickForwarded(e)
		End If

		MyBase.OnDoubleClick(e)
	End Sub


	Friend Sub PerformAutoSizeEdit()
		Dim originalText As String = Me.Text
		Dim clipRight As Integer = Me.gridControl.ActiveColScrollRegion.ClippedExtent + Me.gridControl.ActiveColScrollRegion.Left
		Dim clipBottom As Integer = Me.gridControl.ActiveRowScrollRegion.ClippedExtent + Me.gridControl.ActiveRowScrollRegion.Top
		' Only Size can change below. The Location is written back unchanged.
		Dim r As Rectangle = New Rectangle(Me.Location, Me.Size)

		' Set border style to single so we have an appropriate
		' start size 
		'
		Me.BorderStyle = BorderStyle.FixedSingle

		' Side effect: the border stays FixedSingle after this call.
		Dim grfx As Graphics = DrawUtility.CreateReferenceGraphics(Me.gridControl)

		Const EXTRA_WIDTH_SLOP As Integer = 4

		' Use the MeasureText overload that handles font sizes
		' bigger than default
		'
		Dim textSize As Size = Me.MeasureText(originalText)

		' add some extra slop to the width to account
		' for the failure to account for outlining that
		' causes a situation where text will scroll left
		'
		textSize.Width += grfx.MeasureString("W", Me.Font).ToSize.Width

		' enlarge the rect width if necessary
		'
		If textSize.Width > (r.Width - EXTRA_WIDTH_SLOP) Then
			r.Width = textSize.Width + EXTRA_WIDTH_SLOP
		End If

		' make sure that the edit does not grow larger than
		' the visible portion of the active column area
		'
		If r.Right > clipRight Then
			' Clipping can leave the box narrower than it was before the call.
			r.Width = clipRight - r.Left
		End If

		If Me.Multiline Then

			' GDI+ method of getting size to handle font sizes
			' bigger than default
			'
			textSize = grfx.MeasureString(originalText, Me.Font, r.Width).ToSize

			' add some extra slop to the height
			'
			textSize.Height += grfx.MeasureString("W", Me.Font).ToSize.Height + 2

			' enlarge the rect height if necessary
			'
			If textSize.Height > r.Height Then
				' The height also gets the 4 pixel slop, on top of the one-line "W" height
				' plus 2.
				r.Height = textSize.Height + EXTRA_WIDTH_SLOP
			End If

			' make sure that the edit does not grow larger than
			' the visible portion of the active region
			'
			If r.Bottom > clipBottom Then
				r.Height = clipBottom - r.Top
			End If
		End If

		grfx.Dispose()

		' set the location and size
		'
		Me.Location = r.Location
		Me.Size = r.Size
	End Sub

	''' <summary>
	''' Measures the size of the text taking into account the font
	''' of the owning grid.
	''' </summary>
	''' <param name="text">The string to measure.</param>
	''' <returns>The size of the text in pixels taking into account the font of the grid.</returns>
	Friend Function MeasureText(ByVal text As String) As Size

		' The layout area is the owner control's bounds. The default StringFormat wraps, so
		' text wider than the owner comes back taller rather than wider.
		Return MeasureText(text, New Rectangle(gridControl.Left, gridControl.Top, gridControl.Width, gridControl.Height))
	End Function

	''' <summary>
	''' Measures the size of the text taking into account the graphics context information.
	''' </summary>
	''' <param name="text">The string to measure.</param>
	''' <returns>The size of the text in pixels taking into account the graphics context information.</returns>
	Friend Function MeasureText(ByVal text As String, ByVal rect As Rectangle) As Size
		' Nothing and "" both give 0 x 0 without creating a Graphics.
		If text Is Nothing OrElse text.Length = 0 Then
			Return New Size(0, 0)
		Else

			Dim myGraphics As Graphics = DrawUtility.CreateReferenceGraphics(Me.gridControl)
			' A single range covering the whole string, so region 0 bounds all of the text.
			Dim myRanges() As CharacterRange = New CharacterRange() {New CharacterRange(0, text.Length)}
			Dim myFormat As New StringFormat()
			myFormat.SetMeasurableCharacterRanges(myRanges)

			Dim myRegions() As Region = myGraphics.MeasureCharacterRanges(text, Me.Font, rect, myFormat)

			Dim myRectF As RectangleF = myRegions(0).GetBounds(myGraphics)
			' Fractions are dropped, for example 52.9 x 14.6 gives 52 x 14.
			Dim myReturn As New Size(CInt(Math.Truncate(myRectF.Width)), CInt(Math.Truncate(myRectF.Height)))
			myRegions(0).Dispose()
			myFormat.Dispose()
			myGraphics.Dispose()

			Return myReturn
		End If
	End Function

#Region "Protected Methods"

	''' <summary>
	''' pressedChar is 0 after a key up, so text changes that don't come from a key press are
	''' allowed to auto-edit. Delete arrives here as 127 from OnKeyDown.
	''' </summary>
	Protected Function CanEnterAutoEditMode() As Boolean
		' Do not auto-edit for backspace, delete, line feed, carriage return or tab.
		' Also when editing multi line edit as in UltraGrid don't enter auto-edit mode
		' on enter. Will process it as edit in place char.
		'
		Return ChrW(8) <> Me.pressedChar AndAlso ChrW(127) <> Me.pressedChar AndAlso ChrW(10) <> Me.pressedChar AndAlso ChrW(13) <> Me.pressedChar AndAlso Not (ChrW(9) = Me.pressedChar)
	End Function

	''' <summary>
	''' Completes only when the caret is at the end. Example: typed "ap" with the caret at 2 and
	''' a match of "apple" gives text "apple" with "ple" selected, so the next keystroke
	''' overwrites the suggestion. Exceptions from setting the text are swallowed.
	''' </summary>
	Protected Sub AutoEditHelper(ByVal matchedText As String)

		Dim idx As Integer = Me.SelectionStart

		' Autoedit only if the selection start is at the end.
		'
		If idx = Me.Text.Length Then
			Try
				Me.Text = matchedText
				Me.SelectionStart = idx
				Me.SelectionLength = Me.Text.Length - idx
			Catch
			End Try
		End If
	End Sub

	Protected Overrides Sub OnKeyDown(ByVal e As KeyEventArgs)
		' Delete produces no KeyPress, so it is recorded here as character 127 for
		' CanEnterAutoEditMode.
		Me.gridControl.OnKeyDownForwarded(e)

		' For auto-edit functionality, we need to pass the delete key as
		' as the delete character so Grid can enter in the auto edit mode.
		'
		If e.KeyCode = Keys.Delete Then
			Me.pressedChar = ChrW(127)
		End If

		MyBase.OnKeyDown(e)
	End Sub

	Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
		Me.gridControl.OnKeyPressForwarded(e)

		' Used for auto-edit functionality
		'
		Me.pressedChar = e.KeyChar
		MyBase.OnKeyPress(e)
	End Sub

	Protected Overrides Sub OnKeyUp(ByVal e As KeyEventArgs)
		Me.gridControl.OnKeyUpForwarded(e)

		' Cleared so that later text changes are not blamed on this key.
		Me.pressedChar = ChrW(0)

		MyBase.OnKeyUp(e)
	End Sub

#End Region ' Protected Methods

	''' <summary>
	''' Tab and the arrow keys always count. Enter and Escape count only while an UltraCombo
	''' owner is dropped down.
	''' </summary>
	Private Function IsNavigationalKey(ByVal key As Integer) As Boolean
		Select Case key
			Case VK_TAB, VK_RIGHT, VK_LEFT, VK_UP, VK_DOWN
				Return True
		End Select

		' If the control is a combo, don't consider enter and escape keys
		' a navigational key unless the combo is dropped down
		'
		If TypeOf Me.gridControl Is UltraCombo Then
			If VK_RETURN = key OrElse VK_ESCAPE = key Then
				If CType(Me.gridControl, UltraCombo).IsDroppedDown Then
					Return True
				End If
			End If
		End If

		Return False
	End Function

	''' <summary>
	''' Converts a message WParam to KeyData
	''' </summary>
	''' <param name="wParam">The wParam Value for a message</param>
	''' <param name="keyData">The converted Message.WParam Value into KeyData</param>
	''' <returns>True if non keyboard processed; false if the call should continue processing the wParam</returns>
	Private Function GetKeyDataFromWParam(ByVal wParam As Integer, ByRef keyData As Keys) As Boolean
		' Only Home, End, Up, Down, Escape, F4, Tab and Return are mapped, each to the Keys
		' value with the same code and no modifiers. Any other key returns False with keyData
		' set to 0.
		Dim bHandled As Boolean = True

		keyData = CType(0, Keys)

		Select Case wParam

			Case VK_HOME
				keyData = CType(VK_HOME, Keys)
				Exit Select
			Case VK_END
				keyData = CType(VK_END, Keys)
				Exit Select
			Case VK_UP
				keyData = CType(VK_UP, Keys)
				Exit Select
			Case VK_DOWN
				keyData = CType(VK_DOWN, Keys)
				Exit Select
			Case VK_ESCAPE
				keyData = CType(VK_ESCAPE, Keys)
				Exit Select
			Case VK_F4
				keyData = CType(VK_F4, Keys)
				Exit Select
			Case VK_TAB
				keyData = Keys.Tab
				Exit Select
			Case VK_RETURN
				keyData = CType(VK_RETURN, Keys)
				Exit Select
			Case Else
				bHandled = False
				Exit Select
		End Select

		Return bHandled
	End Function

	''' <summary>
	''' Returning True means the message is consumed and the text box never sees it.
	''' </summary>
	Friend Function PreProcessMessageHelper(ByRef msg As Message) As Boolean
		' FROM GRDDLL.CPP UltraCombo::GridWndProc()
		' We have to look if a dialog key has been pressed, 
		' in that case the IsInputKey event is not raised
		' so we simulate the IsInputKey event to change the
		' behavior of the UltraCombo
		' 

		' If the alt key is down then there is no need for preprocessing as we are in
		' edit mode, so just use the default processing.
		' 
		If CInt(Control.ModifierKeys) = &H40000 Then
			Return MyBase.PreProcessMessage(msg)
		End If

		If msg.Msg = WM_KEYDOWN OrElse msg.Msg = WM_CHAR OrElse _
			 msg.Msg = WM_KEYUP Then
			Dim keyData As Keys
			' Only the eight keys mapped by GetKeyDataFromWParam enter this block.
			If Me.GetKeyDataFromWParam(CInt(msg.WParam), keyData) Then

				Dim bHandled As Boolean = False

				' has the key been already passed?
				If msg.Msg = WM_KEYDOWN Then
					Me.lastProcessedDialogKeyChar = ChrW(0)

					Dim bSend As Boolean = True

					If Not Me.gridControl Is Nothing AndAlso TypeOf Me.gridControl Is UltraGrid Then
						' check to see if the keydown mapped to an action. if so, then we
						' should send it to the grid. This fixes the case where ctrl-tab will
						' go to next tab if ctrl-tab is not mapped to a key action in the grid
						' or text box. 
						'
						Dim grid As UltraGrid = DirectCast(Me.gridControl, UltraGrid)

						' A key that, with the current modifiers, is mapped to an action in
						' the current state skips ProcessDialogKey. It is left for
						' ProcessKeyPreview and the forwarding switch below.
						If grid.KeyActionMappings.IsKeyMapped(keyData Or Control.ModifierKeys, CLng(CInt(grid.CurrentState))) Then
							bSend = False
						End If
					End If

					If Not Me.gridControl Is Nothing AndAlso TypeOf Me.gridControl Is UltraCombo Then
						Dim combo As UltraCombo = DirectCast(Me.gridControl, UltraCombo)

						If combo.KeyActionMappings.IsKeyMapped(keyData Or Control.ModifierKeys, CLng(CInt(combo.CurrentState))) Then
							bSend = False
						End If
					End If

					' Ctrl+Shift+Tab is being preprocessed by the grid. Basically check to see
					' if the ctrl key is down, and if so then don't pre-process.
					' 
					If bSend AndAlso Keys.Tab = keyData AndAlso 0 <> (CInt(Control.ModifierKeys) And CInt(Keys.Control)) Then
						' An unmapped Ctrl+Tab gets default processing, so the container can
						' act on it.
						Return MyBase.PreProcessMessage(msg)
					End If

					' First we check if the message is a system key or not. If it is not,
					' then pass the key to the grid for processing
					'
					If bSend AndAlso Not Me.IsNavigationalKey(CInt(msg.WParam)) AndAlso Me.ProcessDialogKey(keyData) Then

						' Save away the fact that we did process this ProcessDialogKey so that
						' we can bail out in general PreProcessMessage for the WM_CHAR that
						' follows a WM_KEYDOWN
						'
						Me.lastProcessedDialogKeyChar = ChrW(CInt(msg.WParam) And &HFFFF)

						Return True
					End If

					' Sometimes key before being sent to the grid through the IsInputKey is sent
					' throught the ProcessKeyPreview. We need to handle these as well
					'
					bHandled = ProcessKeyPreview(msg)
					If bHandled Then Return True
				End If

				If msg.Msg = WM_CHAR Then
					' if this is a WM_CHAR sent as a result of a WM_KEYDOWN being processed
					' through ProcessDialogKey, then we don't need to process this message
					If AscW(Me.lastProcessedDialogKeyChar) = (CInt(msg.WParam) And &HFFFF) Then
						Me.lastProcessedDialogKeyChar = ChrW(0)
						Return True
					End If

					Me.lastProcessedDialogKeyChar = ChrW(0)

					' Sometimes key before being sent to the grid through the IsInputKey is sent
					' throught the ProcessKeyPreview. We need to handle these as well
					' 
					bHandled = ProcessKeyPreview(msg)
					If bHandled Then Return True
				End If

				If msg.Msg = WM_KEYUP Then

					Me.lastProcessedDialogKeyChar = ChrW(0)

					' Sometimes key before being sent to the grid through the IsInputKey is sent
					' throught the ProcessKeyPreview. We need to handle these as well
					' 
					bHandled = ProcessKeyPreview(msg)
					If bHandled Then Return True
				End If
			End If
		End If

		' Second stage, for messages not consumed above. Home, End, Up, Down, Tab and Enter
		' key downs may be handed to the owner as KeyDown.
		If msg.Msg = WM_KEYDOWN Then
			Dim key As Integer = CInt(msg.WParam)

			Select Case key

				Case VK_END, VK_HOME
					' Process the home and end key down only if the Combo is dropped down

					If Me.IsDroppedDown Then
						' Home and End otherwise move the text caret.
						GoTo KeyDownCase
					End If

					Return MyBase.PreProcessMessage(msg)


				Case VK_UP, VK_DOWN

					' Process the up and down arrow keys down if the edit control is 
					' not multiline.

					If Not Me.Multiline Then
						' In a multiline box Up and Down stay with the text box to move
						' between lines.
						GoTo KeyDownCase
					End If

					Return MyBase.PreProcessMessage(msg)


				Case VK_TAB

					' This doesn't work in medium-trust, so wrap the following
					'
					Try
						Dim permission As New UIPermission(UIPermissionWindow.AllWindows)
						' Without UIPermission for all windows, Tab gets default text box
						' processing instead of being forwarded.
						permission.Demand()
					Catch ex As SecurityException
						Return MyBase.PreProcessMessage(msg)
					End Try

					GoTo KeyDownCase

				Case VK_RETURN

					' If we are in ultracombo, then process the enter if the
					' combo is dropped down
					'
					If TypeOf Me.gridControl Is UltraCombo Then
						If DirectCast(Me.gridControl, UltraCombo).IsDroppedDown Then
							GoTo KeyDownCase
						End If
					End If

					Return MyBase.PreProcessMessage(msg)


				Case Else

' Keys outside the map make bHandled False and fall through to the base PreProcessMessage.
KeyDownCase:
					Dim keyData As Keys
					Dim bHandled As Boolean

					bHandled = GetKeyDataFromWParam(CInt(msg.WParam), keyData)

					' process only when the key has been handled
					'
					If bHandled Then
						' convert to a keyargs
						' We need to preserve modifiers which were being dropped if the
						' rows were still filtering.
						'
						keyData = keyData Or Control.ModifierKeys

						Dim e As KeyEventArgs = New KeyEventArgs(keyData)

						Me.gridControl.OnKeyDownForwarded(e)

						' always return true if handled
						'
						Return True
					End If

					Exit Select

			End Select

		ElseIf msg.Msg = WM_KEYUP Then
			Dim key As Integer = CInt(msg.WParam)

			' Single line EditBox should handle the VK_Return
			'
			If key = VK_RETURN AndAlso (Not Me.Multiline OrElse Not Me.AcceptsReturn) Then

				Dim keyData As Keys = CType(Keys.Enter, Keys)

				keyData = keyData Or Control.ModifierKeys

				Dim keyArgs As KeyEventArgs = New KeyEventArgs(keyData)

				Me.gridControl.OnKeyUpForwarded(keyArgs)
				Return True
			End If

		ElseIf msg.Msg = WM_CHAR Then
			If CInt(msg.WParam) = VK_RETURN AndAlso (Not Me.Multiline OrElse Not Me.AcceptsReturn) Then
				Dim keyData As Char = ChrW(13)
				Dim keyPressArgs As KeyPressEventArgs = New KeyPressEventArgs(keyData)

				Me.gridControl.OnKeyPressForwarded(keyPressArgs)
				Return True
			End If
		End If

		Return MyBase.PreProcessMessage(msg)
	End Function

	''' <summary>
	''' Up, Down, Left, Shift+Left, Right and F4 are reported as input keys, so they reach the
	''' key events instead of dialog navigation.
	''' </summary>
	Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
		' If it is an up or down arrow key, we will treat it as an input key.
		'
		If keyData = Keys.Up OrElse _
			keyData = Keys.Down Then
			Return True
		End If

		' Left and right keys are also considered as the Input keys.
		'
		If keyData = Keys.Left OrElse (Keys.Left Or Keys.Shift) = keyData Then
			Return True
		ElseIf keyData = Keys.Right OrElse (Keys.Left Or Keys.Shift) = keyData Then
			Return True
		End If

		' F4 toggles the dropdown visibiliy.
		'
		If keyData = Keys.F4 Then
			Return True
		End If

		Return MyBase.IsInputKey(keyData)
	End Function

	''' <summary>
	''' Used to decide whether Home and End key downs are forwarded to the owner.
	''' </summary>
	Friend MustOverride ReadOnly Property IsDroppedDown() As Boolean

#Region "Private Variables"

	' Initialize the variable to zero.
	Private pressedChar As Char = ChrW(0)
	Private m_inAutoEditMode As Boolean = False
	Private m_autoSizeEdit As Boolean = False

	' Added this member variable for the multicharacter globalization fix.
	' 
	Private lastProcessedDialogKeyChar As Char = ChrW(0)

#End Region ' Private Variables

End Class
