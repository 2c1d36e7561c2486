#Region "Header"

Option Explicit On
Option Strict On

#End Region ' Header

#Region "CardLabelUIElement class"

#Region "CardLabelUIElement Class"

''' <summary>
''' Represents the label in a card
''' </summary>
''' <seealso cref="UIElement"/>
''' <seealso cref="RowCellAreaUIElement"/>
''' <seealso cref="CardAreaUIElement"/>
''' <seealso cref="CardUIElement"/>
''' <seealso cref="UltraGridColumn"/>
''' <seealso cref="ColumnHeader"/>
Public Class CardLabelUIElement
	Inherits HeaderUIElement

#Region "Constructor"
	''' <summary>
	''' Creates new instance of CardLabelUIElement.
	''' </summary>
	''' <param name="parent">Parent UIElement</param>
	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent)
	End Sub
#End Region ' Constructor

#Region "DrawTheme"
	''' <summary>
	''' Overridden base class method that indicates whether theme should be drawn for this element.
	''' </summary>
	''' <param name="drawParams">Current drawing params. The Default value is the DrawParams property of the <b>DrawParams</b> class associated with this element.</param>
	''' <returns>true if the theme should be drawn; false otherwise.</returns>
	Protected Overrides Function DrawTheme(ByRef drawParams As UIElementDrawParams) As Boolean
		' Card labels are never drawn with a theme, whatever the theme settings.
		Return False
	End Function
#End Region ' DrawTheme

#Region "GetContext"
	''' <summary>
	''' Returns an object of the specified type supplied by the element (or its parents).
	''' </summary>
	''' <param name="type">Type of object requested</param>
	''' <param name="checkParentElementContexts">True to check parent elements for context, false to limit query to this element only.</param>
	''' <returns>An object of the specified type if one is available or null if object is not supplied by this element or its parent elements</returns>
	''' <remarks>
	''' <p class="body">This is primarily an internal method, but is documented and public to aid in customizing the grid's user interface.</p>
	''' </remarks>
	Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
		' This uses the same HeaderBase lookup as HeaderUIElement, answering from
		' PrimaryContext before the base.
		If type IsNot Nothing AndAlso _
			(GetType(HeaderBase) Is type OrElse type.IsSubclassOf(GetType(HeaderBase))) Then
			If Me.PrimaryContext IsNot Nothing Then
				If Me.PrimaryContext.GetType() Is type OrElse Me.PrimaryContext.GetType().IsSubclassOf(type) Then
					Return Me.PrimaryContext
				End If
			End If
		End If

		Return MyBase.GetContext(type, checkParentElementContexts)
	End Function
#End Region ' GetContext

#Region "SupportsLeftRightAdjustmentsFromPoint"
	''' <summary>
	''' Returns whether this object supports left/right adjustments from the point.
	''' </summary>
	''' <param name="point">The mouse position.</param>
	''' <returns>Returns true/false if left/right adjustments are possible</returns>
	''' <remarks>
	''' <p class="body">
	''' Returns whether the element supports adjustments from the given point. In this element it returns 
	''' false.
	''' </p>
	''' </remarks>
	''' <seealso cref="UILocationFlags"/>
	''' <seealso cref="Adjustable"/>
	Public Overrides Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As System.Drawing.Point) As Boolean
		' Card labels never resize by dragging, so no resize cursor, resize range or edge
		' double-click auto-size applies.
		Return False
	End Function
#End Region ' SupportsLeftRightAdjustmentsFromPoint

#Region "PositionChildElements"
	''' <summary>
	''' Displaces the elements in the 'ChildElements' collection.
	''' </summary>
	Protected Overrides Sub PositionChildElements()
		Dim mainRect As Rectangle = Me.RectInsideBorders
		' elements keeps the old collection. After the field is cleared, only children
		' extracted from elements are reused, and everything is re-added through
		' ChildElements.
		Dim elements As UIElementsCollection = Me.ChildElements

		' We always start from scratch
		'
		Me.childElementsCollection = Nothing
		Dim appData As New AppearanceData()
		Dim requestedProps As AppearancePropFlags = CType(448L, AppearancePropFlags)

		Me.InitAppearance(appData, requestedProps)

		If appData.Image IsNot Nothing Then
			' Position the image first
			'
			Dim labelImage As System.Drawing.Image = appData.GetImage(DirectCast(Me.Control, UltraGridBase).ImageList)

			' The DirectCast requires the control to be an UltraGridBase.
			If labelImage IsNot Nothing Then
				Dim imageElem As ImageUIElement = DirectCast(UIElement.ExtractExistingElement(elements, GetType(ImageUIElement), True), ImageUIElement)

				If imageElem Is Nothing Then
					imageElem = New ImageUIElement(Me, labelImage)
				Else
					imageElem.Image = labelImage
				End If

				imageElem.Scaled = True

				' size of image
				Dim imageSize As Size = labelImage.Size

				' Scaling uses RectInsideBorders rather than mainRect, with the same 2-pixel
				' margin and aspect rule as the column header.
				If Me.RectInsideBorders.Height > 2 Then
					' scale the image if necessary
					If imageSize.Height > Me.RectInsideBorders.Height - 2 Then
						imageSize.Width = CInt(Fix(imageSize.Width * (CDbl(Me.RectInsideBorders.Height - 2) / CDbl(imageSize.Height))))
						imageSize.Height = Me.RectInsideBorders.Height - 2
					End If
				End If

				If Me.RectInsideBorders.Width > 2 Then
					' scale the image if necessary
					If imageSize.Width > Me.RectInsideBorders.Width - 2 Then
						imageSize.Width = Me.RectInsideBorders.Width - 2
					End If
				End If

				' Find the rect that will hold the image
				Dim imageRect As Rectangle = Me.RectInsideBorders
				imageRect.Width = imageSize.Width
				imageRect.Height = imageSize.Height

				DrawUtility.AdjustHAlign(appData.ImageHAlign, imageRect, Me.RectInsideBorders)
				DrawUtility.AdjustVAlign(appData.ImageVAlign, imageRect, Me.RectInsideBorders)

				If imageRect.Top = Me.RectInsideBorders.Top Then
					imageRect.Y += 1
				ElseIf imageRect.Bottom = Me.RectInsideBorders.Bottom Then
					imageRect.Y -= 1
				End If

				imageElem.Rect = imageRect
				Me.ChildElements.Add(imageElem)

				' Adjust the main rect in order to give room to the image
				Select Case appData.ImageHAlign
					' Centered images leave mainRect unchanged, so the text may overlap the
					' image.
					Case Infragistics.Win.HAlign.Center
					Case Infragistics.Win.HAlign.Right
						imageRect.X -= 1
						mainRect.Width -= imageRect.Width + 1
					Case Else
						' left and default alignment put the image at the left
						imageRect.X += 1
						' The text starts one pixel past the image.
						mainRect.Width -= imageRect.Width + 1
						mainRect.X += imageRect.Width + 1
				End Select
			End If
		End If

		' Reserve space for the SwapButton
		Dim swapRect As Rectangle = mainRect
		' In a card, the image is placed first from the left, then swap, filter and sort are
		' taken from the right, in that order.
		If Me.Header.AllowSwapping Then
			swapRect = mainRect
			' mainRect then ends at swapRect.Left, so 10 pixels are taken from the right
			' whatever the button width.
			swapRect.X = mainRect.Right - 10
			swapRect.Width = SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH

			mainRect.Width = swapRect.Left - mainRect.Left

			Dim swapElem As SwapButtonUIElement = DirectCast(UIElement.ExtractExistingElement(elements, GetType(SwapButtonUIElement), True), SwapButtonUIElement)

			If swapElem Is Nothing Then
				swapElem = New SwapButtonUIElement(Me)
			End If

			swapElem.Rect = swapRect

			Me.ChildElements.Add(swapElem)
		End If

		Dim filterDropDownRect As Rectangle = mainRect
		If Me.Header.AllowRowFiltering Then
			Dim rowFilterDropDownElem As FilterDropDownButtonUIElement = Nothing
			rowFilterDropDownElem = DirectCast(UIElement.ExtractExistingElement(elements, GetType(FilterDropDownButtonUIElement), True), FilterDropDownButtonUIElement)

			If rowFilterDropDownElem Is Nothing Then
				rowFilterDropDownElem = New FilterDropDownButtonUIElement(Me)
			End If

			filterDropDownRect = mainRect
			filterDropDownRect.X = mainRect.Right - FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH
			filterDropDownRect.Width = FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH

			mainRect.Width -= FilterDropDownButtonUIElement.FILTER_DROPDOWN_BUTTON_WIDTH

			rowFilterDropDownElem.Rect = filterDropDownRect
			Me.ChildElements.Add(rowFilterDropDownElem)
		End If

		' Allocate space for the sort indicator at the right sides
		'
		Dim sortRect As Rectangle = mainRect

		' make rect smaller

		Select Case Me.Header.SortIndicator
			Case SortIndicator.Ascending, SortIndicator.Descending

				sortRect = mainRect
				sortRect.X = mainRect.Right - 10
				sortRect.Width = 9

				mainRect.Width = sortRect.Left - mainRect.Left

				Dim sortElem As SortIndicatorUIElement = DirectCast(UIElement.ExtractExistingElement(elements, GetType(SortIndicatorUIElement), True), SortIndicatorUIElement)

				If sortElem Is Nothing Then
					sortElem = New SortIndicatorUIElement(Me, Me.Header.SortIndicator = SortIndicator.Ascending)
				Else
					sortElem.InitAscending(Me.Header.SortIndicator = SortIndicator.Ascending)
				End If

				sortElem.Rect = sortRect

				Me.ChildElements.Add(sortElem)

		End Select

		Dim textElem As TextUIElement = DirectCast(UIElement.ExtractExistingElement(elements, GetType(TextUIElement), True), TextUIElement)

		' A new text element takes the caption unchanged. A reused one has its alignments
		' reset to Default and receives the trimmed caption.
		If textElem Is Nothing Then
			textElem = New TextUIElement(Me, DirectCast(Me.PrimaryContext, HeaderBase).Caption)
		Else
			textElem.TextHAlign = HAlign.Default
			textElem.TextVAlign = VAlign.Default

			' Trim the text of a reused text element.
			'
			textElem.Text = DirectCast(Me.PrimaryContext, HeaderBase).Caption.Trim()
		End If

		textElem.Rect = mainRect

		' The text is added last and gets the width left after the buttons and the image.
		Me.ChildElements.Add(textElem)
	End Sub
#End Region ' PositionChildElements

#Region "Band"
	Friend ReadOnly Property Band As UltraGridBand
		Get
			' Returns Nothing when the label is not inside a CardAreaUIElement.
			Dim cui As CardAreaUIElement = TryCast(Me.GetAncestor(GetType(CardAreaUIElement)), CardAreaUIElement)
			If cui IsNot Nothing Then
				Return cui.Band
			End If

			Return Nothing
		End Get
	End Property
#End Region ' Band

End Class
#End Region ' CardLabelUIElement Class

#End Region ' CardLabelUIElement class
