' Displays a row's description as wrapped, multi-line text inside a rectangle fixed when the
' element is built. The row, border style and appearance all come from the row found through the
' parent's context. Each layout pass reuses or creates one text child and fits it inside the
' borders, shifted by the band's indentation.
#Region "Using directives"

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Infragistics.Shared
#End Region

#Region "RowAutoPreviewUIElement class"
''' <summary>
''' The element that displays the text in the AutoPreview text string
''' </summary>
Public Class RowAutoPreviewUIElement
	Inherits UIElement

	''' <summary>
	''' The supplied rectangle becomes this element's bounds, and PositionChildElements derives the
	''' text area from it.
	''' </summary>
	Friend Sub New(ByVal parent As UIElement, ByVal rect As Rectangle)
		MyBase.New(parent)
		Me.rectValue = rect
	End Sub

	Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
		Get
			Return Me.Row.Band.BorderStyleRowResolved
		End Get
	End Property

#Region "Row"

	''' <summary>
	''' The associated UltraGridRow
	''' </summary>
	Public ReadOnly Property Row() As UltraGridRow
		Get
			' The row is looked up through the parent's context on every access rather than
			' cached.
			Return CType(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
		End Get
	End Property
#End Region

#Region "InitAppearance"

	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
		Me.Row.ResolveAppearance(appearance, requestedProps, True)
	End Sub

#End Region

#Region "PositionChildElements"

	Protected Overrides Sub PositionChildElements()
		Dim oldList As UIElementsCollection = Me.ChildElements
		' Detaching the old children lets the existing text element be pulled from oldList and
		' reused instead of reallocated.
		Me.childElementsCollection = Nothing

		Dim autoPreviewStr As String = Nothing

		autoPreviewStr = Me.Row.Description

		Dim newElement As TextUIElement = CType(UIElement.ExtractExistingElement(oldList, GetType(TextUIElement), True), TextUIElement)

		If (newElement Is Nothing) Then
			newElement = New TextUIElement(Me, autoPreviewStr)
		Else
			newElement.Text = autoPreviewStr
		End If

		' Make sure that the text wraps over however many lines
		' it takes
		newElement.MultiLine = True
		newElement.WrapText = True

		' Now set the rect
		Dim newRect As Rectangle = Me.rectValue


		' Uses the same resolved row border style that BorderStyle reports, so the text clears the
		' drawn border.
		Dim editBorderThickness As Int32 = Me.Row.Layout.GetBorderThickness(Me.Row.Band.BorderStyleRowResolved)

		Dim editMargins As Int32 = 0
		Dim paddingLeft As Int32 = 0

		' With margins and padding at zero only the border counts: X=10, Width=200, Height=30,
		' thickness 1 gives X=11, Width=198, Height=28, and Y moves down 2.
		newRect.X = newRect.X + editMargins + paddingLeft + editBorderThickness
		newRect.Width = newRect.Width - (2 * (editMargins + paddingLeft + editBorderThickness))
		newRect.Height = newRect.Height - (2 * editBorderThickness)
		newRect.Y += 1 + editMargins + editBorderThickness

		' Initialize the indentation to 0. We'll want to set it to something
		' valid if the Row is not null.
		'
		Dim indentation As Int32 = 0

		If Not Me.Row Is Nothing Then
			indentation = Me.Row.Band.AutoPreviewIndentation
		End If

		' Indentation applies only when it leaves some width: width 198 with indent 20 gives width
		' 178, while indent 250 is ignored.
		If indentation > 0 AndAlso indentation < newRect.Width Then
			newRect.Offset(indentation, 0)
			newRect.Width -= indentation
		End If

		newElement.Rect = newRect

		' Determine the appearance for this UIElement
		'
		Dim appearance As New AppearanceData()
		Dim flags As AppearancePropFlags = AppearancePropFlags.ForeColor Or AppearancePropFlags.FontData
		Me.InitAppearance(appearance, flags)

		Me.ChildElements.Add(newElement)
	End Sub

#End Region

#Region "BorderSides"

	Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
		Get
			' All four sides of the border are drawn.
			Return Border3DSide.Left Or Border3DSide.Top Or Border3DSide.Right Or Border3DSide.Bottom
		End Get
	End Property

#End Region

End Class
#End Region
