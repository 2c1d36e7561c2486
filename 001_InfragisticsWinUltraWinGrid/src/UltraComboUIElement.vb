#Region "Using directives"
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Security.Permissions

#End Region ' Using directives

#Region "UltraComboUIElement"
''  <summary>
''  An UltraComboUIElement represents an UltraCombo. It is the root element
''  in the UIElement hierarchy.
''  </summary>
Public Class UltraComboUIElement
	Inherits ControlUIElementBase

#Region "Private Vars"

	Private _dropDownButtonElement As DropDownButtonUIElement = Nothing
	Private _textElement As ComboTextUIElement = Nothing

#End Region ' Private Vars

#Region "Constructor"

	''' <summary>
	''' The combo serves as both the owning control and the primary context.
	''' </summary>
	Friend Sub New(ByVal combo As UltraCombo)
		MyBase.New(combo, combo)
		MyBase.PrimaryContext = combo
	End Sub

#End Region ' Constructor

#Region "Properties"
	Public ReadOnly Property Combo() As UltraCombo
		Get
			Return CType(Me.Control, UltraCombo)
		End Get
	End Property

	Public ReadOnly Property DropDownButtonElement() As DropDownButtonUIElement
		Get
			If Me._dropDownButtonElement Is Nothing Then
				Me._dropDownButtonElement = New UltraComboDropDownButtonUIElement(Me)

				' Hook up the ElementClick event to toggle the dropdown
				'
				AddHandler CType(Me._dropDownButtonElement, ButtonUIElementBase).ElementClick, AddressOf OnClick
			End If

			Return Me._dropDownButtonElement
		End Get
	End Property

	Private Sub OnClick(ByVal sender As Object, ByVal eventArgs As UIElementEventArgs)
		Me.Combo.ToggleDropdown()
	End Sub

	Public ReadOnly Property TextElement() As ComboTextUIElement
		Get
			If Me._textElement Is Nothing Then
				Me._textElement = New ComboTextUIElement(Me)
			End If

			Return Me._textElement
		End Get
	End Property

	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.Combo.ResolveAppearance(appearance, requestedProps)

		' Set the appearance's TextVAlign to middle.
		'
		appearance.TextVAlign = VAlign.Middle

		Dim style As EmbeddableElementDisplayStyle = Me.Combo.DisplayStyle

		Select Case style
			Case EmbeddableElementDisplayStyle.OfficeXP, EmbeddableElementDisplayStyle.Office2003
				' use the border color of toolbars
				appearance.BorderColor = Office2003Colors.ToolBorder

				' the border color has been set above
				requestedProps = requestedProps And Not AppearancePropFlags.BorderColor
		End Select

	End Sub

	''  <summary>
	''   Indicates whether the elements area should be drawn in a state
	''   that indicates that it is focused or mouse is over.
	''  </summary>
	''  <remarks>
	''   For the Office2000, OfficeXP and Office2003 display styles the element
	''   is drawn in a focused/mouse over state while the control has the focus
	''   or as long as the mouse is anywhere over the control.
	''  </remarks>
	Friend ReadOnly Property DrawAsActive() As Boolean
		Get
			Dim style As EmbeddableElementDisplayStyle = Me.Combo.DisplayStyle

			Select Case style
				Case EmbeddableElementDisplayStyle.Office2000, EmbeddableElementDisplayStyle.OfficeXP, EmbeddableElementDisplayStyle.Office2003
					' Design mode always counts as active, so the Office borders stay visible
					' in the designer.
					If (Me.Combo.DesignMode OrElse Me.Combo.ContainsFocus) Then
						Return True
					End If

					' consider it active if the control isn't disposed and the mouse
					' is over the control.
					'
					Dim pt As Point = System.Windows.Forms.Control.MousePosition
					Dim ctl As System.Windows.Forms.Control
					ctl = Me.Combo

					' The mouse position is in screen coordinates, so it is converted before
					' testing against the client area. A disposed or missing control is never
					' active.
					If Not ctl Is Nothing AndAlso Not ctl.IsDisposed Then
						pt = ctl.PointToClient(pt)
						Return ctl.ClientRectangle.Contains(pt)
					End If

			End Select

			Return False
		End Get
	End Property

	Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
		Get
			Dim style As EmbeddableElementDisplayStyle = Me.Combo.DisplayStyle

			Select Case style
				Case EmbeddableElementDisplayStyle.Office2000, _
					 EmbeddableElementDisplayStyle.OfficeXP, _
					 EmbeddableElementDisplayStyle.Office2003

					Dim drawAsActive As Boolean = Me.DrawAsActive

					' no border unless active
					If (Not drawAsActive) Then
						Return UIElementBorderStyle.None
					End If

					' the Office2000 style gets an inset border, the others a solid one
					If style <> EmbeddableElementDisplayStyle.Office2000 Then
						Return UIElementBorderStyle.Solid
					End If

					Return UIElementBorderStyle.Inset
				Case Else
					Dim resolvedStyle As UIElementBorderStyle = Me.Combo.BorderStyle
					' The default border style should be Inset.
					If resolvedStyle = UIElementBorderStyle.Default Then
						resolvedStyle = UIElementBorderStyle.Inset
					End If
					Return resolvedStyle
			End Select
		End Get
	End Property

	Protected Overrides Sub OnMouseEnter()
		' when mouse enters/leaves we need to see if it changes whether we draw
		' as active or not
		Me.DirtyChildElements()
		MyBase.OnMouseEnter()
	End Sub

	Protected Overrides Sub OnMouseLeave()
		Me.DirtyChildElements()
		MyBase.OnMouseLeave()
	End Sub

	Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
		Get
			' Middle is included with all four sides, so the fill between the borders is drawn
			' as well.
			Return Border3DSide.Left Or Border3DSide.Bottom Or Border3DSide.Top Or Border3DSide.Right Or _
				System.Windows.Forms.Border3DSide.Middle
		End Get
	End Property

	Protected Overrides ReadOnly Property ClipChildren() As Boolean
		Get
			Return True
		End Get
	End Property

	Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
		Dim control As UltraControlBase = TryCast(Me.Control, UltraControlBase)

		If control Is Nothing OrElse control.SupportThemes = False Then
			Return False
		End If

		' only the standard display style uses the xp theme
		If Me.Combo.DisplayStyle <> EmbeddableElementDisplayStyle.Standard Then
			Return False
		End If

		Dim state As ThemedEdit.EditState = ThemedEdit.EditState.Normal

		If Me.Combo.ReadOnly Then
			state = ThemedEdit.EditState.ReadOnly
		End If

		' Disabled is checked after ReadOnly, so a disabled read-only combo draws as disabled.
		If Me.Enabled = False Then
			state = ThemedEdit.EditState.Disabled
		End If

		Return XPThemes.Edit.DrawEditArea(state, drawParams, Me.Rect, drawParams.InvalidRect)
	End Function

	Protected Overrides Sub PositionChildElements()
		' Children are cleared and the cached text and button elements are re-added, so
		' repeated layouts never duplicate them.
		Me.ChildElements.Clear()

		Dim rect As Rectangle = Me.Rect
		Dim displayStyle As EmbeddableElementDisplayStyle = Me.Combo.DisplayStyle

		' When the displayStyle is Standard, we need to take out the borders before computing
		' the areas for the button and the text.
		If displayStyle = EmbeddableElementDisplayStyle.Standard Then
			' Standard subtracts the real border widths. The Office styles use fixed insets
			' instead: 2 px for Office2000 and 1 px for OfficeXP and Office2003.
			rect = Me.RectInsideBorders
		ElseIf EmbeddableElementDisplayStyle.Office2000 = displayStyle Then
			rect.Inflate(-2, -2)
		ElseIf EmbeddableElementDisplayStyle.OfficeXP = displayStyle OrElse EmbeddableElementDisplayStyle.Office2003 = displayStyle Then
			rect.Inflate(-1, -1)
		End If

		' Save a copy of the rect.
		Dim rectClone1 As Rectangle = rect

		' Office styles use a fixed 14 px button. Standard matches the system vertical scroll
		' bar width.
		Dim buttonWidth As Integer = 14
		If Me.Combo.DisplayStyle = EmbeddableElementDisplayStyle.Standard Then
			buttonWidth = System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
		End If

		rect.X = rect.Right - buttonWidth
		rect.Width = buttonWidth
		Me.DropDownButtonElement.Rect = rect
		Me.ChildElements.Add(Me.DropDownButtonElement)

		' The text area is everything left of the button, clamped at 0 when the control is
		' narrower than the button. For example, an inner rect at X=2 with width 100 and a 14
		' px button puts the button at X=88 and gives the text a width of 86.
		rectClone1.Width = System.Math.Max(0, rect.Left - rectClone1.Left)

		' If we have more height than the text needs, adjust the text area.
		Dim textHeight As Integer = Me.Combo.TextHeight
		' This is the height the text needs: the text height, padding above and below, plus
		' one pixel. For example, a text height of 13 with Padding.Height 2 gives 13 + 4 + 1 =
		' 18.
		Dim ht As Integer = textHeight + 2 * Me.Combo.Padding.Height + 1

		' The text rect is only narrowed when there is spare height. If the control is equal
		' to or shorter than the needed height, the text keeps the full height.
		If rectClone1.Height > ht Then
			' Calculate the text area's height.
			'
			Dim textAreaAppData As New AppearanceData
			' Only TextVAlign is resolved here, straight from the combo. So the consumer's
			' alignment still places the text area, even though InitAppearance below forces
			' Middle inside it.
			Dim textAreaAppDataFlags As AppearancePropFlags = AppearancePropFlags.TextVAlign

			' Resolve the text area's appearance.
			'
			Me.Combo.ResolveAppearance(textAreaAppData, textAreaAppDataFlags)

			' Vertically adjust the text area rect as per the text's alignment
			' in text area.
			Select Case textAreaAppData.TextVAlign
				Case VAlign.Bottom
					rectClone1.Y = rectClone1.Bottom - ht
				Case VAlign.Top
					' In this case, there is nothing to do here
					' because the rectClone1's Y is already at the top.
				Case Else 'VAlign.Middle, VAlign.Default
					' Integer division centres the text and puts any odd pixel below. For
					' example, a height of 24 with ht 18 moves Y down by 3.
					rectClone1.Y = rectClone1.Y + (rectClone1.Height - ht) \ 2
			End Select

			rectClone1.Height = ht
		End If

		Me.TextElement.Rect = rectClone1
		Me.ChildElements.Add(Me.TextElement)

	End Sub

	Protected Overrides Function OnPreMouseDown(ByRef msgInfo As MouseMessageInfo) As Boolean
		Dim ctl As System.Windows.Forms.Control = Me.Combo

		' focus the combo editor when the combo is clicked - this will just focus the edit portion
		If (ctl.Enabled AndAlso Not ctl.ContainsFocus) Then
			' Any exception while asserting or focusing is swallowed, so the mouse down still
			' proceeds to the drop-down handling below.
			Try
				' Assert the window permission while focusing when the combo
				' comes from an assembly with the same public key.
				'
				Dim uiPermission As UIPermission = Nothing

				' The window permission is asserted only for a combo type sharing this
				' assembly's public key. RevertAssert is called only when an assert was made.
				If DisposableObject.HasSamePublicKey(Me.Combo.GetType()) Then
					uiPermission = New UIPermission(UIPermissionWindow.AllWindows)
					uiPermission.Assert()
				End If

				ctl.Focus()

				If uiPermission IsNot Nothing Then
					System.Security.CodeAccessPermission.RevertAssert()
				End If
			Catch
			End Try
		End If

		' Focus is attempted first. So a single press on an unfocused list-style combo toggles
		' the list in the same press if focus was gained. Returning True consumes the mouse
		' down only for DropDownList.
		If Me.Combo.DropDownStyle = UltraComboStyle.DropDownList Then
			' we should dismiss on mouse down if we're already dropped down
			' Check for null
			'
			If Not Me.Combo Is Nothing AndAlso (ctl.ContainsFocus OrElse Me.Combo.IsDroppedDown) Then
				Me.Combo.ToggleDropdown()
			End If

			Return True
		End If

		Return False
	End Function

	Public Overrides ReadOnly Property Cursor() As System.Windows.Forms.Cursor
		Get
			Dim resolvedAppearance As New AppearanceData
			Combo.ResolveAppearance(resolvedAppearance, AppearancePropFlags.Cursor)

			If Not resolvedAppearance.Cursor Is Nothing Then
				Return resolvedAppearance.Cursor
			End If

			Return MyBase.Cursor
		End Get
	End Property

	Protected Overrides ReadOnly Property KeyActionMappings() As Infragistics.Win.KeyActionMappingsBase
		Get
			Return Me.Combo.KeyActionMappings
		End Get
	End Property

	Protected Overrides ReadOnly Property CurrentState() As Long
		Get
			' The combo's state flags are widened to Long, as the key action mappings expect.
			Return CType(Me.Combo.CurrentState, Long)
		End Get
	End Property

	Protected Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
		Return Me.Combo.PerformKeyAction(actionCode, shiftKeyDown, ctlKeyDown)
	End Function

#End Region ' Properties
End Class
#End Region ' UltraComboUIElement

#Region "UltraComboDropDownButtonUIElement"
Public Class UltraComboDropDownButtonUIElement
	Inherits DropDownButtonUIElement


	Friend Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	Private ReadOnly Property Combo() As UltraCombo
		Get
			' The combo is found by type through the element's context chain rather than
			' through the parent element.
			Return CType(Me.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraCombo)), UltraCombo)
		End Get
	End Property

	Public Overrides ReadOnly Property ButtonStyle() As UIElementButtonStyle
		Get
			If Me.Combo.DisplayStyle = EmbeddableElementDisplayStyle.Standard Then
				Return UIElementButtonStyle.ComboBox
			Else
				Return UIElementButtonStyle.Button3D
			End If
		End Get
	End Property

	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedPropFlags As AppearancePropFlags)
		Dim ue As UltraComboUIElement = TryCast(Me.parentElement, UltraComboUIElement)

		' this should only be used by combos
		If ue Is Nothing Then
			MyBase.InitAppearance(appearance, requestedPropFlags)
			Return
		End If

		Dim style As EmbeddableElementDisplayStyle = Me.Combo.DisplayStyle
		Dim isPressed As Boolean = Me.IsMouseDown

		If (EmbeddableElementDisplayStyle.OfficeXP = style OrElse EmbeddableElementDisplayStyle.Office2003 = style) Then
			' when active, use the highlight colors
			'
			If (ue.DrawAsActive) Then
				If (EmbeddableElementDisplayStyle.OfficeXP = style) Then
					If (Not isPressed) Then
						appearance.BackColor = XPItemColor.HighlightMouseOver
					Else
						appearance.BackColor = XPItemColor.HighlightMouseDown
					End If

					' the back color will be set by the code above
					requestedPropFlags = (requestedPropFlags And Not (AppearancePropFlags.BackColor))

				ElseIf (EmbeddableElementDisplayStyle.Office2003 = style) Then
					If (Not isPressed) Then
						appearance.BackColor = Office2003Colors.HighlightNotPressedGradientLight
						appearance.BackColor2 = Office2003Colors.HighlightNotPressedGradientDark
					Else
						' Pressed reverses the gradient, dark to light, so the button looks
						' sunken.
						appearance.BackColor = Office2003Colors.HighlightMouseDownGradientDark
						appearance.BackColor2 = Office2003Colors.HighlightMouseDownGradientLight
					End If

					appearance.BackGradientStyle = GradientStyle.Vertical
					requestedPropFlags = requestedPropFlags And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.BackColor2 _
						Or AppearancePropFlags.BackGradientStyle)

				End If

				If (isPressed) Then

					' if we aren't using themes, use the highlight text color
					Dim control As UltraControlBase = TryCast(Me.Control, UltraControlBase)

					' The highlight text colour is used when pressed if themes are
					' unsupported, or if an OfficeXP control has themes turned off. Office2003
					' keeps the normal colour while themes are supported.
					If (EmbeddableElementDisplayStyle.Office2003 <> style AndAlso control IsNot Nothing AndAlso control.SupportThemes = False) _
						OrElse Not XPThemes.ThemesSupported Then
						appearance.ForeColor = SystemColors.HighlightText
						requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.ForeColor
					End If
				End If

			Else
				If (EmbeddableElementDisplayStyle.Office2003 = style) Then
					appearance.BackColor = Office2003Colors.ToolbarGradientLight
					appearance.BackColor2 = Office2003Colors.ToolbarGradientDark
					appearance.BackGradientStyle = GradientStyle.Vertical
					requestedPropFlags = requestedPropFlags And Not (AppearancePropFlags.BackColor Or AppearancePropFlags.BackColor2 _
						Or AppearancePropFlags.BackGradientStyle)
				Else
					MyBase.InitAppearance(appearance, requestedPropFlags)
				End If
			End If
		Else

			' for a standard combo, the button should be its normal gray color when it is
			' unpushed - so don't use the caption color if that is the consumer's backcolor
			If ((requestedPropFlags And AppearancePropFlags.BackColor) <> 0) _
				AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then

				appearance.BackColor = SystemColors.Control
				requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.BackColor
			End If

			' and make the text gray if it is disabled or R/O
			If ((requestedPropFlags And AppearancePropFlags.ForeColor) <> 0) _
				AndAlso Not appearance.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
				Dim disabled As Boolean = Not ue.Enabled
				Dim readOnly_ As Boolean = Me.Combo.ReadOnly

				' Both disabled and read-only draw the arrow in ControlDark.
				If (disabled OrElse readOnly_) Then
					appearance.ForeColor = SystemColors.ControlDark
				Else
					appearance.ForeColor = SystemColors.ControlText
				End If

				requestedPropFlags = requestedPropFlags And Not AppearancePropFlags.ForeColor
			End If
		End If
	End Sub

	Protected Overrides Sub DrawBorders(ByRef drawParams As UIElementDrawParams)
		Dim style As EmbeddableElementDisplayStyle = Me.Combo.DisplayStyle

		If style = EmbeddableElementDisplayStyle.Standard Then
			MyBase.DrawBorders(drawParams)
			Return
		End If

		Dim ue As UltraComboUIElement = TryCast(Me.parentElement, UltraComboUIElement)

		Dim hilightPen As Pen = drawParams.GetPen(DrawCache.PenType.XPMenuHighlightBorderOuter, SystemColors.ControlLightLight)
		Dim ctlPen As Pen = drawParams.GetPen(DrawCache.PenType.XPToolbarGradientLight, SystemColors.Control)
		Dim darkPen As Pen = drawParams.GetPen(DrawCache.PenType.XPMenuBorderShadow, SystemColors.ControlDark)
		' drawOnLeft stays False, so the Else branches below run. The side edges and separator
		' are drawn on the button's left, facing the text area.
		Dim drawOnLeft As Boolean = False

		Dim borderRect As Rectangle = Me.Rect

		If style = EmbeddableElementDisplayStyle.Office2000 Then

			If (Me.Pushed) Then
				' draw it as sunken dark border
				drawParams.Graphics.DrawLine(darkPen, borderRect.Left, borderRect.Top, borderRect.Right - 1, borderRect.Top)
				drawParams.Graphics.DrawLine(hilightPen, borderRect.Left, borderRect.Bottom - 1, borderRect.Right - 1, borderRect.Bottom - 1)

				If drawOnLeft Then
					drawParams.Graphics.DrawLine(ctlPen, borderRect.Right, borderRect.Top, borderRect.Right, borderRect.Bottom - 1)
					drawParams.Graphics.DrawLine(darkPen, borderRect.Right - 1, borderRect.Top, borderRect.Right - 1, borderRect.Bottom - 2)
				Else
					drawParams.Graphics.DrawLine(ctlPen, borderRect.Left, borderRect.Top, borderRect.Left, borderRect.Bottom - 1)
					drawParams.Graphics.DrawLine(darkPen, borderRect.Left + 1, borderRect.Top, borderRect.Left + 1, borderRect.Bottom - 2)
				End If

				drawParams.Graphics.DrawLine(hilightPen, borderRect.Right - 1, borderRect.Top, borderRect.Right - 1, borderRect.Bottom - 1)

			Else
				If (ue.DrawAsActive) Then
					' for this, draw it raised (like the editor)
					drawParams.Graphics.DrawLine(hilightPen, borderRect.Left, borderRect.Top, borderRect.Right - 1, borderRect.Top)
					drawParams.Graphics.DrawLine(darkPen, borderRect.Left, borderRect.Bottom - 1, borderRect.Right - 1, borderRect.Bottom - 1)

					If drawOnLeft Then
						drawParams.Graphics.DrawLine(ctlPen, borderRect.Right, borderRect.Top, borderRect.Right, borderRect.Bottom - 1)
						drawParams.Graphics.DrawLine(hilightPen, borderRect.Right - 1, borderRect.Top, borderRect.Right - 1, borderRect.Bottom - 2)
					Else
						drawParams.Graphics.DrawLine(ctlPen, borderRect.Left, borderRect.Top, borderRect.Left, borderRect.Bottom - 1)
						drawParams.Graphics.DrawLine(hilightPen, borderRect.Left + 1, borderRect.Top, borderRect.Left + 1, borderRect.Bottom - 2)
					End If

					drawParams.Graphics.DrawLine(darkPen, borderRect.Right - 1, borderRect.Top, borderRect.Right - 1, borderRect.Bottom - 1)
				ElseIf Not ue.DrawAsActive Then
					' draw the 1 pixel edges so it outlines the
					' non-active area of the embedded button
					Dim pen As Pen = drawParams.GetPen(DrawCache.PenType.SolidBrush, drawParams.AppearanceData.BackColor)

					drawParams.Graphics.DrawLine(pen, borderRect.Left, borderRect.Top, borderRect.Right - 1, borderRect.Top)
					drawParams.Graphics.DrawLine(pen, borderRect.Left, borderRect.Top, borderRect.Left, borderRect.Bottom - 1)
					drawParams.Graphics.DrawLine(pen, borderRect.Left, borderRect.Bottom - 1, borderRect.Right - 1, borderRect.Bottom - 1)
					drawParams.Graphics.DrawLine(pen, borderRect.Right - 1, borderRect.Top, borderRect.Right - 1, borderRect.Bottom - 1)
				End If
			End If

		ElseIf style = EmbeddableElementDisplayStyle.OfficeXP _
			OrElse style = EmbeddableElementDisplayStyle.Office2003 Then

			' in the flat style, the border is a solid color pen
			If Not ue.DrawAsActive Then
				Dim pen As Pen = drawParams.GetPen(DrawCache.PenType.SolidBrush, drawParams.AppearanceData.BackColor)

				drawParams.Graphics.DrawLine(pen, borderRect.Left, borderRect.Top, borderRect.Right - 1, borderRect.Top)
				drawParams.Graphics.DrawLine(pen, borderRect.Left, borderRect.Top, borderRect.Left, borderRect.Bottom - 1)
				drawParams.Graphics.DrawLine(pen, borderRect.Left, borderRect.Bottom - 1, borderRect.Right - 1, borderRect.Bottom - 1)
				drawParams.Graphics.DrawLine(pen, borderRect.Right - 1, borderRect.Top, borderRect.Right - 1, borderRect.Bottom - 1)

			ElseIf ue.DrawAsActive Then
				' draw the separator line beside the button
				Dim pen As Pen = drawParams.GetPen(DrawCache.PenType.SolidBrush, Office2003Colors.ToolBorder)
				If drawOnLeft Then
					drawParams.Graphics.DrawLine(pen, borderRect.Right, borderRect.Top, borderRect.Right, borderRect.Bottom - 1)
				Else
					drawParams.Graphics.DrawLine(pen, borderRect.Left, borderRect.Top, borderRect.Left, borderRect.Bottom - 1)
				End If
			End If
		End If
	End Sub

	Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
		Dim style As EmbeddableElementDisplayStyle = Me.Combo.DisplayStyle

		If style = EmbeddableElementDisplayStyle.Office2000 Then
			If Pushed Then
				' Office2000 draws a flat arrow, switching only its pushed state. The raised
				' and sunken look comes from DrawBorders.
				drawParams.DrawArrowIndicator(System.Windows.Forms.ScrollButton.Down, Me.Rect, Me.Rect.Size, UIElementButtonState.Pushed, UIElementButtonStyle.Flat, Me.ButtonType, True, False)
			Else
				drawParams.DrawArrowIndicator(System.Windows.Forms.ScrollButton.Down, Me.Rect, Me.Rect.Size, UIElementButtonState.Normal, UIElementButtonStyle.Flat, Me.ButtonType, True, False)
			End If
		Else
			MyBase.DrawForeground(drawParams)
		End If
	End Sub

	Private ReadOnly Property Pushed() As Boolean
		Get
			Return Me.IsMouseDown
		End Get
	End Property

	Protected Overrides ReadOnly Property CanClickButton() As Boolean
		Get
			' The button only clicks while the combo has focus or is dropped down.
			' OnPreMouseDown focuses the combo first, so the first click on an unfocused combo
			' can still qualify.
			Return MyBase.CanClickButton AndAlso Not Me.Combo Is Nothing AndAlso (Me.Combo.ContainsFocus OrElse Me.Combo.IsDroppedDown)
		End Get
	End Property

End Class
#End Region ' UltraComboDropDownButtonUIElement
