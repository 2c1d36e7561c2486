Imports System
Imports System.Drawing
Imports Infragistics.Win

''' <summary>
''' The UIElement that draws the text in the combo
''' </summary>
''' <remarks>
''' <seealso cref="ComboTextUIRole (Class)"/>
''' </remarks>
Public Class ComboTextUIElement
	Inherits TextUIElementBase

	''' <summary>
	''' Constructor.
	''' </summary>
	''' <param name="parent">The containing element.</param>
	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub

	''' <summary>
	''' Returns the owning combo as a context reference for convienence.
	''' </summary>
	Public ReadOnly Property Combo() As UltraCombo
		Get
			' Looked up from the parent element's context on every access; it is not cached.
			Return TryCast(MyBase.Parent.GetContext(GetType(UltraCombo)), UltraCombo)
		End Get
	End Property

	''' <summary>
	''' Determines whether the display area will include a backcolor fill as
	''' specified by <see cref="TextUIElementBase.BackColor"/>
	''' </summary>
	Protected Overrides ReadOnly Property DrawsBackColor() As Boolean
		Get
			' Fills the back color only in the same state in which InitAppearance switches to
			' the highlight colors.
			Return Me.Combo.Focused AndAlso Me.Combo.DropDownStyle = UltraComboStyle.DropDownList
		End Get
	End Property

	''' <summary>
	''' Overridden. Gets the combo's text.
	''' </summary>
	Public Overrides Property Text() As String
		Get
			' The text always comes from the combo, so the setter throws rather than keep a
			' separate value.
			Return Me.Combo.Text
		End Get
		Set(ByVal Value As String)
			' can't set text - not using the internal textValue
			'
			Throw New NotSupportedException()
		End Set
	End Property

	''' <summary>
	''' Not supported. See <see cref="TextUIElementBase.MultiLine"/>.
	''' </summary>
	Public Overrides Property MultiLine() As Boolean
		Get
			' This element is always single-line, unwrapped and horizontal. The setters throw
			' instead of silently ignoring a value.
			Return False
		End Get
		Set(ByVal Value As Boolean)
			Throw New NotSupportedException()
		End Set
	End Property

	''' <summary>
	''' Not supported. See <see cref="TextUIElementBase.WrapText"/>.		
	''' </summary>
	Public Overrides Property WrapText() As Boolean
		Get
			Return False
		End Get
		Set(ByVal Value As Boolean)
			Throw New NotSupportedException()
		End Set
	End Property

	''' <summary>
	''' Not supported. See <see cref="TextUIElementBase.Vertical"/>.
	''' </summary>
	Public Overrides Property Vertical() As Boolean
		Get
			Return False
		End Get
		Set(ByVal Value As Boolean)
			Throw New NotSupportedException()
		End Set
	End Property

	''' <summary>
	''' Overridden. Returns the combo's padding.
	''' </summary>
	Public Overrides Property Padding() As System.Drawing.Size
		Get
			Return Me.Combo.Padding
		End Get
		Set(ByVal Value As System.Drawing.Size)
			Throw New NotSupportedException()
		End Set
	End Property

	''' <summary>
	''' Has access to the requested props AppearancePropFlags. Gives the opportunity
	''' to change the requiested props flag to retrieve some properties before calling
	''' the base class.
	''' </summary>
	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		' right now we only need to change for focus
		'
		If Me.Combo.Focused AndAlso Me.Combo.DropDownStyle = UltraComboStyle.DropDownList Then

			' get the selection colors
			'
			' Use select colors and don't do 3D shading when
			' dropped down 
			'
			If Not Me.Combo.IsDroppedDown Then
				appearance.BackColor = System.Drawing.SystemColors.Highlight
				appearance.ForeColor = System.Drawing.SystemColors.HighlightText
			End If
		End If
	End Sub

	''' <summary>
	''' Determines whether the display area will include a focus rect if
	''' the control has the focus as specified by <see cref="TextUIElementBase.PerformAutoSize"/> and <see cref="TextUIElementBase.DrawEraseRectangle"/>
	''' </summary>
	Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
		Get

			' Don't draw the focus rect is the combo is dropped down
			' It will look messed up
			'
			Return Me.Combo.DropDownStyle = UltraComboStyle.DropDownList AndAlso Not Me.Combo.IsDroppedDown
		End Get
	End Property

	''' <summary>
	''' The prefix character used for making text keyboard accessible.
	''' </summary>
	Public Overrides Property HotkeyPrefix() As System.Drawing.Text.HotkeyPrefix
		Get
			' With None, an "&" in the combo text is drawn as a literal character, not as a
			' mnemonic underline.
			Return System.Drawing.Text.HotkeyPrefix.None
		End Get
		Set(ByVal Value As System.Drawing.Text.HotkeyPrefix)
			Throw New NotSupportedException()
		End Set
	End Property
End Class
