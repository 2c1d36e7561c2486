#Region "Header"

Option Explicit On

#End Region ' Header

' The class for the column-header and group-header user interface elements.
' HeaderUIElementBase contains most of its implementation.
'
#Region "HeaderUIElement Class"

''' <summary>
''' Represents a column-header.
''' </summary>
''' <seealso cref="HeaderUIElementBase"/>
''' <seealso cref="GroupHeaderUIElement"/>
''' <seealso cref="BandHeaderUIElement"/>
''' <seealso cref="RowColRegionIntersectionUIElement"/>
''' <seealso cref="HeadersUIElement"/>
''' <seealso cref="UltraGridColumn"/>
''' <seealso cref="ColumnHeader"/>
Public Class HeaderUIElement
	Inherits HeaderUIElementBase

#Region "Constructor"

	''' <summary>
	''' Creates new instance of HeaderUIElement.
	''' </summary>
	''' <param name="parent">Parent UIElement</param>
	Public Sub New(ByVal parent As UIElement)
		MyBase.New(parent, True, False)
	End Sub

	''' <summary>
	''' Creates new instance of HeaderUIElement.
	''' </summary>
	''' <param name="parent">Parent UIElement</param>
	''' <param name="header">Header that this element represents.</param>
	Public Sub New(ByVal parent As UIElement, ByVal header As HeaderBase)
		Me.New(parent)
		Me.InitializeHeader(header)
	End Sub

#End Region ' Constructor

#Region "InitializeHeader"
	Friend Sub InitializeHeader(ByVal newHeader As HeaderBase)
		' GetContext answers HeaderBase requests from PrimaryContext, which is what makes the
		' Header property work.
		Me.PrimaryContext = newHeader
	End Sub
#End Region ' InitializeHeader

#Region "GetContext"

	''' <summary>
	''' Returns an object of the specified type supplied by the element (or its parents).
	''' </summary>
	''' <param name="type">Type of object requested</param>
	''' <param name="checkParentElementContexts">True to check parent elements for context, false to limit query to this element only.</param>
	''' <returns>An object of the specified type if one is available or null if object is not supplied by this element or its parent elements</returns>
	''' <remarks>
	''' <p class="body">This is primarily an internal method, but is documented and public to aid in customizing the grid's user interface.</p>
	''' <p class="body">This method overrides the <see cref="UIElement.GetContext"/> method to automatically hook up the <see cref="HeaderBase"/> associated with the column-header.</p>
	''' </remarks>
	Public Overrides Function GetContext(ByVal type As System.Type, ByVal checkParentElementContexts As Boolean) As Object
		If type IsNot Nothing AndAlso _
			(GetType(HeaderBase) Is type OrElse type.IsSubclassOf(GetType(HeaderBase))) Then
			If Me.PrimaryContext IsNot Nothing Then
				' The stored header is returned only if its runtime type is the requested type
				' or derives from it. Any other request falls to the base lookup.
				If Me.PrimaryContext.GetType() Is type OrElse Me.PrimaryContext.GetType().IsSubclassOf(type) Then
					Return Me.PrimaryContext
				End If
			End If
		End If

		Return MyBase.GetContext(type, checkParentElementContexts)
	End Function

#End Region ' GetContext

#Region "Header"
	''' <summary>
	''' The header associated with this user-interface element.
	''' </summary>
	Public ReadOnly Property Header As HeaderBase
		Get
			' Returns Nothing when neither PrimaryContext nor the base lookup supplies a
			' HeaderBase. Many members below dereference it without checking.
			Return DirectCast(Me.GetContext(GetType(HeaderBase)), HeaderBase)
		End Get
	End Property
#End Region ' Header

#Region "PositionChildElements"

	''' <summary>
	''' Displaces the elements in the 'ChildElements' collection.
	''' </summary>
	''' <remarks>
	''' <p class="note"><b>Note:</b> This method should not be called directly unless the developer is implementing their own UIElement and overriding this method.</p>
	''' </remarks>
	Protected Overrides Sub PositionChildElements()
		Dim textElem As TextUIElement = Nothing
		Dim sortElem As SortIndicatorUIElement = Nothing
		Dim swapElem As SwapButtonUIElement = Nothing
		Dim imageElem As ImageUIElement = Nothing
		Dim rowFilterDropDownElem As FilterDropDownButtonUIElement = Nothing

		' Add child element for row summary button
		Dim rowSummaryElem As RowSummariesButtonUIElement = Nothing

		' Existing children are pulled out before the clear so they can be reused. Any child
		' not added back below is dropped.
		If Me.childElementsCollection IsNot Nothing Then
			textElem = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(TextUIElement), True), TextUIElement)
			sortElem = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(SortIndicatorUIElement), True), SortIndicatorUIElement)
			swapElem = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(SwapButtonUIElement), True), SwapButtonUIElement)
			imageElem = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(ImageUIElement), True), ImageUIElement)
			rowFilterDropDownElem = DirectCast(UIElement.ExtractExistingElement(Me.childElementsCollection, GetType(FilterDropDownButtonUIElement), True), FilterDropDownButtonUIElement)

			Me.childElementsCollection.Clear()
		End If

		Dim appData As New AppearanceData()

		If Me.Header IsNot Nothing Then
			' The appearance is resolved once here, and the image and alignment values below
			' come from it.
			Me.Header.ResolveAppearance(appData, AppearancePropFlags.AllRender)
		End If

		If textElem Is Nothing Then
			' MultiLine and WrapText are set only on creation; a reused element keeps its
			' current settings.
			textElem = New TextUIElement(Me, String.Empty)

			textElem.MultiLine = True
			textElem.WrapText = False
		End If

		' Buttons are carved off the right of mainRect in this order: swap, filter, row
		' summaries, sort. Each one shrinks mainRect, so they sit right to left, and the text
		' gets whatever remains.
		Dim mainRect As Rectangle = Me.RectInsideBorders

		' Allocate space for the swap button at the right.
		' Also take into parent's BorderStyle into account in case it's set to 
		' UIElementBorderStyle.OverlappedSolid.
		'
		Dim swapRect As Rectangle = mainRect
		Dim drawSwap As Boolean = False

		If Me.Header.AllowSwapping Then
			swapRect.X = mainRect.Right - SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH
			swapRect.Width = SwapButtonUIElement.SWAP_DROPDOWN_BUTTON_WIDTH

			mainRect.Width = swapRect.Left - mainRect.Left
		End If

		Dim filterDropDownRect As Rectangle = mainRect

		If Me.Header.AllowRowFiltering Then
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

		' Add RowSummaries button
		If Me.Header.AllowRowSummaries Then
			' rowSummaryElem is never taken from the old children, so this creates a new
			' button on every layout pass.
			If rowSummaryElem Is Nothing Then
				rowSummaryElem = New RowSummariesButtonUIElement(Me)
			End If

			Dim rowSummaryRect As Rectangle = mainRect
			rowSummaryRect.X = mainRect.Right - RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH
			rowSummaryRect.Width = RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH

			mainRect.Width -= RowSummariesButtonUIElement.ROW_SUMMARIES_BUTTON_WIDTH

			rowSummaryElem.Rect = rowSummaryRect
			Me.ChildElements.Add(rowSummaryElem)
		End If

		' Allocate space for the sort indicator at the right side.
		' Also take into parent's BorderStyle into account in case it's set to 
		' UIElementBorderStyle.OverlappedSolid.
		'
		Dim sortRect As Rectangle = mainRect

		' make rect smaller

		If mainRect.Width > 40 Then
			' The sort indicator appears only when more than 40 pixels remain after the
			' buttons. Otherwise drawSwap stays False and no sort element is added.
			Select Case Me.Header.SortIndicator
				Case SortIndicator.Ascending, SortIndicator.Descending

					' drawSwap marks that the sort indicator is drawn, and is tested before
					' adding sortElem below.
					drawSwap = True

					sortRect = mainRect
					' This leaves a 1-pixel gap at the right. For example, with X=0 and
					' Width=60, sortRect is X=50, Width=9, and mainRect shrinks to 50.
					sortRect.X = mainRect.Right - 10
					sortRect.Width = 9

					mainRect.Width = sortRect.Left - mainRect.Left

			End Select
		End If

		' Now position the image
		'
		If appData.Image IsNot Nothing Then
			' An ImageList is available only when the control is an UltraGridBase; otherwise
			' Nothing is passed to GetImage.
			Dim headerImageList As ImageList = Nothing

			If TypeOf Me.Control Is UltraGridBase Then
				headerImageList = DirectCast(Me.Control, UltraGridBase).ImageList
			End If

			Dim headerImage As System.Drawing.Image = appData.GetImage(headerImageList)

			If headerImage IsNot Nothing Then
				If imageElem Is Nothing Then
					imageElem = New ImageUIElement(Me, headerImage)
				Else
					imageElem.Image = headerImage
				End If

				imageElem.Scaled = True

				' size of image
				Dim imageSize As Size = headerImage.Size

				' The image is scaled down to 2 pixels less than the height, keeping its
				' aspect ratio, and Fix truncates. For example, a 32x16 image in a height of
				' 12 becomes 20x10.
				If mainRect.Height > 2 Then
					' scale the image if necessary
					If imageSize.Height > mainRect.Height - 2 Then
						imageSize.Width = CInt(Fix(imageSize.Width * (CDbl(mainRect.Height - 2) / CDbl(imageSize.Height))))
						imageSize.Height = mainRect.Height - 2
					End If
				End If

				' The width clamp does not rescale the height, so a very narrow header can
				' distort the image.
				If mainRect.Width > 2 Then
					' scale the image if necessary
					If imageSize.Width > mainRect.Width - 2 Then
						imageSize.Width = mainRect.Width - 2
					End If
				End If

				' Find the rect that will hold the image
				Dim imageRect As Rectangle = mainRect
				imageRect.Width = imageSize.Width
				imageRect.Height = imageSize.Height

				DrawUtility.AdjustHAlign(appData.ImageHAlign, imageRect, mainRect)
				DrawUtility.AdjustVAlign(appData.ImageVAlign, imageRect, mainRect)

				' The image is inset one pixel from whichever vertical edge it was aligned to.
				If imageRect.Top = mainRect.Top Then
					imageRect.Y += 1
				ElseIf imageRect.Bottom = mainRect.Bottom Then
					imageRect.Y -= 1
				End If

				' Adjust the main rect in order to give room to the image
				Select Case appData.ImageHAlign
					Case Infragistics.Win.HAlign.Right
						imageRect.X -= 1
						mainRect.Width -= imageRect.Width + 1
					' Centered images leave mainRect unchanged, so the image and the text
					' overlap.
					Case Infragistics.Win.HAlign.Center
					Case Else
						' left and default alignment put the image at the left
						imageRect.X += 1
						' The text starts one pixel past the image. For example, a 16-pixel
						' image moves mainRect.X by 17 and reduces its width by 17.
						mainRect.Width -= imageRect.Width + 1
						mainRect.X += imageRect.Width + 1
				End Select

				imageElem.Rect = imageRect
				Me.ChildElements.Add(imageElem)
			End If
		End If

		' Intersect the mainrect with this element's base rect.
		' 
		Dim fixedHeadersMainRect As Rectangle = mainRect

		If Me.Header IsNot Nothing Then
			fixedHeadersMainRect.Intersect(mainRect)
		End If

		' Now calculate the appropriate text rect.
		'
		Dim adjustedHeight As Integer = mainRect.Height
		Dim adjustedLineHeight As Integer = fixedHeadersMainRect.Height
		Dim textVAlign As VAlign = appData.TextVAlign
		' If the Alignment is set to Top or Bottom then the height of the
		' parent element is different from the scrollable area height.
		'
		Select Case textVAlign
			Case VAlign.Bottom
				mainRect.Height = adjustedLineHeight
				mainRect.Y = mainRect.Bottom - adjustedLineHeight
			Case VAlign.Top
				mainRect.Height = adjustedLineHeight
			Case Else
				' default is middle
				'
				mainRect.Y = mainRect.Y + ((adjustedHeight - adjustedLineHeight) \ 2)
				mainRect.Height = mainRect.Top + adjustedLineHeight - mainRect.Y
		End Select

		' Set the main rect's y and height same as the sort indicator and
		' swap indicator.
		' 
		swapRect.Y = mainRect.Top
		' The swap and sort rects take the text rect's vertical extent, so all three line up.
		sortRect.Y = swapRect.Y
		swapRect.Height = mainRect.Height
		sortRect.Height = swapRect.Height

		If drawSwap Then
			sortRect.Height -= 1

			If sortElem Is Nothing Then
				sortElem = New SortIndicatorUIElement(Me, Me.Header.SortIndicator = SortIndicator.Ascending)
			Else
				' A reused indicator is reset to the header's current direction.
				sortElem.InitAscending(Me.Header.SortIndicator = SortIndicator.Ascending)
			End If

			sortElem.Rect = sortRect

			Me.ChildElements.Add(sortElem)
		End If

		' The swap element is added only when swapping is allowed; otherwise swapRect is
		' unused.
		If Me.Header.AllowSwapping Then
			If swapElem Is Nothing Then
				swapElem = New SwapButtonUIElement(Me)
			End If

			swapElem.Rect = swapRect

			Me.ChildElements.Add(swapElem)
		End If

		' The text is added last and gets the width left after every button and the image.
		textElem.Rect = mainRect

		textElem.Text = Me.Header.Caption
		Me.ChildElements.Add(textElem)
	End Sub
#End Region ' PositionChildElements

#Region "Enabled"
	''' <summary>
	''' Determines if the element should be enabled.
	''' </summary>
	''' <remarks>
	''' <p class="body">
	''' Whenever the header is not enabled, this property will return false.
	''' </p>
	''' </remarks>
	''' <seealso cref="Column"/>
	''' <seealso cref="Band"/>
	''' <seealso cref="UltraGrid"/>
	Public Overrides ReadOnly Property Enabled As Boolean
		Get
			' A disabled header disables the element regardless of the base state.
			If Not Me.Header.Enabled Then
				Return False
			End If

			Return MyBase.Enabled
		End Get
	End Property
#End Region ' Enabled

#Region "InitAppearance"

	''' <summary>
	''' Initializes an <seealso>AppearanceData</seealso> structure.
	''' </summary>
	''' <param name="appearance">An <seealso>AppearanceData</seealso> structure to be initialized.</param>
	''' <param name="requestedProps">The appearance properties to resolve.</param>
	Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, _
		ByRef requestedProps As AppearancePropFlags)
		Me.Header.ResolveAppearance(appearance, requestedProps)
	End Sub
#End Region ' InitAppearance

#Region "BorderStyle"
	''' <summary>
	''' Returns the border style for the element.
	''' </summary>
	Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
		Get
			Return Me.Header.Band.BorderStyleHeaderResolved
		End Get
	End Property
#End Region ' BorderStyle

	' BorderSides of header elements should always include left and right sides. 
	' 
#Region "BorderSides"

	''' <summary>
	''' Returns the border sides for the element.
	''' </summary>
	''' <remarks>
	''' <p class="body">
	''' <b>BorderSides</b> property determines which sides of the user interface element should be drawn with borders.
	''' </p>
	''' </remarks>
	Public Overrides ReadOnly Property BorderSides As System.Windows.Forms.Border3DSide
		Get
			' All four sides are always bordered.
			Return Border3DSide.All
		End Get
	End Property

#End Region ' BorderSides

#Region "GetAdjustableCursor"

	''' <summary>
	''' Returns the cursor that should be displayed when the mouse is over a resizable edge.
	''' </summary>
	''' <param name="point">Point specifying the mouse position.</param>
	Public Overrides Function GetAdjustableCursor(ByVal point As System.Drawing.Point) As System.Windows.Forms.Cursor
		' Away from the resize zone, Nothing is returned.
		If Me.SupportsLeftRightAdjustmentsFromPoint(point) Then
			' Return the autosize cursor (if any)
			'
			If Me.SupportsAutoSizing Then
				' The layout's auto-size cursor signals that a double-click will auto-size;
				' without one, SizeWE is used.
				Dim autoSizeCursor As System.Windows.Forms.Cursor = Me.Header.Band.Layout.AutoSizeCursor
				If autoSizeCursor IsNot Nothing Then
					Return autoSizeCursor
				End If
			End If

			Return Cursors.SizeWE
		End If

		Return Nothing
	End Function

#End Region ' GetAdjustableCursor

#Region "Adjustable"
	''' <summary>
	''' Indicates whether the user is permitted to resize the header.
	''' </summary>
	''' <remarks>
	''' <p class="body">
	''' The <b>Adjustable</b> property determines whether the header's width can be changed by the end user by 
	''' dragging one of the header's edges.
	''' </p>
	''' </remarks>
	''' <seealso cref="HeaderBase.AllowSizing"/>
	''' <seealso cref="GroupHeaderUIElement"/>
	''' <seealso cref="BandHeaderUIElement"/>
	''' <seealso cref="RowColRegionIntersectionUIElement"/>
	''' <seealso cref="HeadersUIElement"/>
	Public Overrides ReadOnly Property Adjustable As Boolean
		Get
			Return Me.Header IsNot Nothing AndAlso _
				Me.Header.AllowSizing
		End Get
	End Property
#End Region ' Adjustable

#Region "ApplyAdjustment"

	''' <summary>
	''' Applies the specified adjustment to the element.
	''' </summary>
	''' <param name="delta">The change in position of the element</param>
	''' <remarks>
	''' <p class="body">
	''' This method is called by the base class when the user drags the mouse over an adjustable edge of a 
	''' UIElement that returns true in it's implementation of <seealso cref="UIElement.Adjustable"/> property.
	''' </p>
	''' </remarks>
	Public Overrides Sub ApplyAdjustment(ByVal delta As System.Drawing.Point)
		Dim currentHeader As HeaderBase = Me.Header

		If currentHeader Is Nothing Then
			Return
		End If

		Dim headerToAdjust As HeaderBase = currentHeader

		' When a column is the last item in its level inside a group, the group header is
		' resized instead, so dragging that column's right edge widens the whole group.
		' Non-group headers are expected to have a Column here.
		If Not headerToAdjust.IsGroup Then
			Dim lastColInGroup As UltraGridColumn = Me.Header.Column

			If lastColInGroup.Group IsNot Nothing AndAlso _
				lastColInGroup.LastItemInLevel Then
				headerToAdjust = lastColInGroup.Group.Header
			End If
		End If

		Dim layout As UltraGridLayout = Me.Header.Band.Layout

		' A cell in edit mode leaves edit mode before the width changes.
		If layout.ActiveCell IsNot Nothing AndAlso _
			layout.ActiveCell.IsInEditMode Then
			layout.ActiveCell.ExitEditMode()
		End If

		' The new width is the current extent plus the horizontal drag. For example, 80 with
		' delta.X of -15 gives 65.
		Dim newExtent As Integer = headerToAdjust.Extent

		' adjust the column width
		newExtent += delta.X

		' disable proportional column resizing for the adjustment
		headerToAdjust.proportionalResizeOverride = DefaultableBoolean.False

		Try
			' set the header's new width
			' 
			headerToAdjust.InternalSetWidth(newExtent, False)

			If headerToAdjust.Band IsNot Nothing Then
				headerToAdjust.Band.Layout.ColScrollRegions.InitializeMetrics()
			End If
		Finally
			' restore proportional column resizing
			headerToAdjust.proportionalResizeOverride = DefaultableBoolean.Default

			If headerToAdjust.Band IsNot Nothing Then
				' The metrics are marked dirty in the Finally block, so they are recalculated
				' later even when setting the width fails.
				headerToAdjust.Band.Layout.ColScrollRegions.DirtyMetrics()
			End If
		End Try
	End Sub
#End Region ' ApplyAdjustment

#Region "GetAdjustmentRange"
	''' <summary>
	''' Returns the range that the element can be adjusted.
	''' </summary>
	''' <param name="point">Point specifying the mouse position</param>
	''' <param name="range">Returns valid adjustment range.</param>
	''' <remarks>
	''' <p class="body">
	''' This is an internal method called by the UltraGrid to get the permitted range on an element.
	''' </p>
	''' </remarks>
	''' <seealso cref="UIElementAdjustmentRangeParams"/>
	''' <seealso cref="Adjustable"/>
	Public Overrides Sub GetAdjustmentRange(ByVal point As System.Drawing.Point, ByRef range As UIElementAdjustmentRangeParams)
		' The base range is kept unless the point is on the right-edge resize zone.
		MyBase.GetAdjustmentRange(point, range)

		If Not Me.SupportsLeftRightAdjustmentsFromPoint(point) Then
			Return
		End If

		' Both ancestors are assumed to exist; a missing one makes .Rect throw.
		Dim dataArea As Rectangle = Me.GetAncestor(GetType(DataAreaUIElement)).Rect
		' We need to use the RowColRegionIntersectionUIElement's rectangle instead of the DataArea
		' element.
		' 
		Dim rowColRegionIntsRect As Rectangle = Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)).Rect

		Dim minExtent As Integer = 0
		Dim availWidth As Integer = 0
		Me.Header.GetResizeRange(minExtent, availWidth)

		' maxDeltaLeft is negative and stops at the smaller of two limits: the header's
		' minimum width and the region's left edge. For example, with X=100, Width=80, region
		' left 50 and minExtent 20, it is -Min(130, 60) = -60. A header already at or below
		' its minimum cannot shrink.
		If Me.Rect.Width > minExtent Then
			range.maxDeltaLeft = -System.Math.Min(Me.Rect.Right - rowColRegionIntsRect.Left, _
				Me.Rect.Width - minExtent)
		Else
			range.maxDeltaLeft = 0
		End If

		' With a positive availWidth, growth is capped by that width and by the region's right
		' edge. Otherwise only the desktop work area at the header's right edge limits it.
		If availWidth > 0 Then
			If rowColRegionIntsRect.Right > Me.Rect.Right Then
				Dim headerVisiblePos As Integer = -1
				Dim rowSelWidth As Integer = 0

				headerVisiblePos = Me.Header.VisiblePosition
				' Only the header at visible position 0 subtracts the row selector width
				' before comparing against availWidth. For example, with availWidth 200, Rect
				' width 130 and selectors 30, the cap is 200 - 100 = 100, further limited by
				' the distance to the region's right edge.
				If 0 = headerVisiblePos Then
					If Me.Header.Band.HasRowSelectors Then
						rowSelWidth = Me.Header.Band.RowSelectorExtent
					End If
				End If

				range.maxDeltaRight = rowColRegionIntsRect.Right - Me.Rect.Right

				If availWidth > 0 Then
					range.maxDeltaRight = System.Math.Min(rowColRegionIntsRect.Right - Me.Rect.Right, availWidth - (Me.Rect.Width - rowSelWidth))
				End If
			Else
				' A right edge that is already at or past the region's right edge leaves no
				' room to grow.
				range.maxDeltaRight = 0
			End If
		Else
			' Calculate the extent of the column header associated with this element by processing
			' the work area that would contain it (to the right of the header's left edge)
			Dim workArea As New Rectangle(Me.Rect.Right - 1, Me.Rect.Top - 1, 0, 1)

			Dim deskTopWorkArea As Rectangle = UIElement.GetDeskTopWorkArea(workArea)

			range.maxDeltaRight = deskTopWorkArea.Right - Me.Rect.Right
		End If

		' The adjustment bar spans the data area's height, while the limits above use the
		' row/column region intersection.
		range.leftRightAdjustmentBar.Y = dataArea.Top
		range.leftRightAdjustmentBar.Height = dataArea.Height
	End Sub
#End Region ' GetAdjustmentRange

#Region "SupportsLeftRightAdjustmentsFromPoint"
	''' <summary>
	''' Returns whether this object supports left/right adjustments from the point.
	''' </summary>
	''' <param name="point">The mouse position.</param>
	''' <returns>True if the header supports left/right adjustments from the given point.</returns>
	''' <remarks>
	''' <p class="body">
	''' Returns whether the element supports adjustments from the given point. In this element it only returns 
	''' true when the point passed in is present on the right edge of the header.
	''' </p>
	''' </remarks>
	''' <seealso cref="UILocationFlags"/>
	''' <seealso cref="Adjustable"/>
	Public Overrides Function SupportsLeftRightAdjustmentsFromPoint(ByVal point As System.Drawing.Point) As Boolean
		If Not MyBase.SupportsLeftRightAdjustmentsFromPoint(point) Then
			Return False
		End If

		If Not Me.Adjustable Then
			Return False
		End If

		Dim bounds As Rectangle = Me.Rect

		' The hit zone starts two pixels inside the right edge, so points further left never
		' start a resize.
		bounds.X = bounds.Right - 2
		bounds.Width += 1

		If Not bounds.Contains(point) Then
			Return False
		End If

		Dim minExtent As Integer = 0
		Dim availWidth As Integer = 0
		Me.Header.GetResizeRange(minExtent, availWidth)

		' When the minimum equals the available width and the header is already at that size,
		' there is no room in either direction, so no resize is offered.
		If (minExtent = availWidth) AndAlso (Me.Rect.Width <= minExtent) Then
			Return False
		End If

		Return True
	End Function
#End Region ' SupportsLeftRightAdjustmentsFromPoint

#Region "SupportsAutoSizing"

	''' <summary>
	''' This requires a column header that is adjustable, outside card view and design mode,
	''' with an AutoSizeMode other than None.
	''' </summary>
	Private ReadOnly Property SupportsAutoSizing As Boolean
		Get
			' Don't support auto-sizing on column headers whose AutoSizeMode is set to None.
			'
			Return TypeOf Me.Header Is ColumnHeader _
				AndAlso Me.Adjustable _
				AndAlso Not Me.Header.Band.CardView _
				AndAlso Not Me.Header.Band.Layout.Grid.DesignMode _
				AndAlso ColumnAutoSizeMode.None <> Me.Header.Column.AutoSizeModeResolved
		End Get
	End Property

#End Region ' SupportsAutoSizing

#Region "OnDoubleClick"

	' Only auto-size if the header supports auto-sizing and the auto-size mode
	' is not None.
	'
	''' <summary>
	''' Called when we receive a double click on the element
	''' </summary>
	''' <param name="adjustableArea">True if this was an editable edge of the element</param>
	Protected Overrides Sub OnDoubleClick(ByVal adjustableArea As Boolean)
		MyBase.OnDoubleClick(adjustableArea)

		' Only double-clicks on the resizable edge auto-size, and only when SupportsAutoSizing
		' allows it.
		If Not adjustableArea OrElse _
			Not Me.SupportsAutoSizing Then
			Return
		End If

		Dim autoSizeMode As ColumnAutoSizeMode = Me.Header.Column.AutoSizeModeResolved

		' Without a RowsCollection in context, SiblingRowsOnly falls through to the
		' PerformAutoResize branch below.
		If ColumnAutoSizeMode.SiblingRowsOnly = autoSizeMode AndAlso _
			Me.GetContext(GetType(RowsCollection)) IsNot Nothing Then
			Me.Header.Column.PerformAutoResizeHelper(DirectCast(Me.GetContext(GetType(RowsCollection), True), RowsCollection), 0)
		ElseIf ColumnAutoSizeMode.AllRowsInBand = autoSizeMode Then
			' Nothing makes the resize cover all rows in the band.
			Me.Header.Column.PerformAutoResizeHelper(Nothing, 0)

		' None is the only case we don't need to handle. 
		'
		ElseIf autoSizeMode <> ColumnAutoSizeMode.None Then
			Me.Header.Column.PerformAutoResize()
		End If
	End Sub

#End Region ' OnDoubleClick

	''' <summary>
	''' A pending sort click is carried out on mouse up and is cleared whenever a drag starts or
	''' ends.
	''' </summary>
	Private sortClickPending As Boolean = False
	''' <summary>
	''' This is the reference point for the 4-pixel drag threshold.
	''' </summary>
	Private lastClickedPoint As Point = Point.Empty



	' Added support for smooth scrolling of the grid.
	'
#Region "Added support for smooth scrolling"

	Private dragging As Boolean = False
	Private startDragging As Boolean = False

	''' <summary>
	''' The timer keeps scrolling while the mouse is held still outside the region. It is
	''' disposed on mouse up, on capture abort, or by its own tick once dragging ends.
	''' </summary>
	Private dragScrollTimer As System.Windows.Forms.Timer = Nothing

	Private Sub OnTimerTick(ByVal sender As Object, ByVal e As System.EventArgs)
		' A tick that finds the drag over, or the header-to-grid chain broken, stops and
		' disposes the timer.
		If Not Me.dragging OrElse Me.Header Is Nothing OrElse Me.Header.Band Is Nothing OrElse _
			Me.Header.Band.Layout Is Nothing OrElse Me.Header.Band.Layout.Grid Is Nothing Then
			If Me.dragScrollTimer IsNot Nothing Then
				Me.dragScrollTimer.Enabled = False
				Me.dragScrollTimer.Dispose()
				Me.dragScrollTimer = Nothing
			End If

			Return
		End If

		Dim selectionManager As ISelectionManager = TryCast(Me.Header.Band.Layout.Grid, ISelectionManager)

		' Update the column moving indictor and the drop position indicator when we scroll
		' as a result of holding mouse button down from outside the region.
		' 
		If selectionManager IsNot Nothing Then
			' The interval starts at 200, and the value left after the scroll calls becomes
			' the next tick interval. The cursor is read from Control.MousePosition because a
			' tick carries no mouse event.
			Dim interval As Integer = 200
			If selectionManager.DoesDragNeedScrollHorizontal(DirectCast(Me.Header.Band.Layout.Grid, System.Windows.Forms.Control).PointToClient(System.Windows.Forms.Control.MousePosition), interval) Then
				selectionManager.DoDragScrollHorizontal(interval)
				Me.dragScrollTimer.Interval = interval
			End If
		End If
	End Sub

#End Region ' Added support for smooth scrolling

#Region "OnMouseDown"
	' A left press outside the sizing area arms the drag start and, when header clicks sort,
	' the sort carried out on mouse up.
	Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
		If e.Button = MouseButtons.Left AndAlso Not adjustableArea AndAlso Me.Header IsNot Nothing Then
			Dim hca As HeaderClickAction = Me.Header.Band.HeaderClickActionResolved
			Me.lastClickedPoint = New Point(e.X, e.Y)
			Me.startDragging = True
			Me.sortClickPending = HeaderClickAction.SortMulti = hca OrElse HeaderClickAction.SortSingle = hca
		End If

		Return MyBase.OnMouseDown(e, adjustableArea, captureMouseForElement)
	End Function
#End Region ' OnMouseDown

#Region "OnMouseMove"
	' This will start dragging if user releases the mouse button.
	'
	''' <summary>
	''' Called when there is mouse move. 
	''' </summary>
	''' <param name="e">A MouseEventArgs that contains the event data.</param>
	Protected Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
		' Use the MouseEventArgs' X and Y to create the point passed to the selection manager
		Dim currClickedPoint As New Point(e.X, e.Y)
		Dim grid As UltraGrid = Nothing

		' Drag handling needs the layout's grid to be an UltraGrid; otherwise grid stays
		' Nothing and no drag starts.
		If Me.Header IsNot Nothing AndAlso _
			Me.Header.Band.Layout IsNot Nothing Then
			grid = TryCast(Me.Header.Band.Layout.Grid, UltraGrid)
		End If

		' Update the column moving indictor and the drop position indicator when we scroll
		' as a result of holding mouse button down from outside the region.
		' 
		If grid IsNot Nothing AndAlso Me.dragging Then
			' While dragging, each move may scroll, starts the repeat timer if needed and
			' updates the drag effect, and the base handler is skipped.
			Dim selectionManager As ISelectionManager = grid

			If selectionManager IsNot Nothing Then
				Dim interval As Integer = 200
				If selectionManager.DoesDragNeedScrollHorizontal(currClickedPoint, interval) Then
					selectionManager.DoDragScrollHorizontal(interval)

					If Me.dragScrollTimer Is Nothing Then
						Me.dragScrollTimer = Utilities.CreateTimer()

						AddHandler Me.dragScrollTimer.Tick, AddressOf Me.OnTimerTick

						' The first tick waits at least 500 ms; later ticks use the interval
						' the scroll calls return. For example, an interval of 200 still waits
						' 500 ms before the first tick.
						Me.dragScrollTimer.Interval = Math.Max(500, interval)
						Me.dragScrollTimer.Enabled = True
					Else
						Me.dragScrollTimer.Interval = interval
					End If
				End If
			End If

			' Added OnDragMove to DragEffect.
			' 
			grid.DragEffect.OnDragMove(currClickedPoint)

			Return
		End If

		If Me.startDragging Then
			' Use our new Point to keep track of the position
			Dim dx As Integer = currClickedPoint.X - Me.lastClickedPoint.X
			Dim dy As Integer = currClickedPoint.Y - Me.lastClickedPoint.Y

			' if more than 4 pixels moved then drag the column/groups
			If System.Math.Sqrt(CDbl(dx * dx + dy * dy)) > 4 Then
				Dim hca As HeaderClickAction = Me.Header.Band.HeaderClickActionResolved

				' if the grid is active then initiate the drag operation
				'
				If grid IsNot Nothing Then
					' Only initiate the drag-n-drop operation if the header is draggable.
					'
					If Me.Header.Draggable Then
						' A drag starts here only when header clicks sort. Clearing
						' sortClickPending keeps the later mouse up from also sorting.
						If HeaderClickAction.SortMulti = hca OrElse HeaderClickAction.SortSingle = hca Then
							Me.sortClickPending = False

							' Cache the start drag state so if any other sort code upon processing
							' the mouse down gets executed, we don't have to worry about doing a
							' sort on the click of the header.
							'
							Dim startDragDone As Boolean = False
							If TypeOf Me.Header Is ColumnHeader Then
								Dim chdr As ColumnHeader = DirectCast(Me.Header, ColumnHeader)

								' Start the drag of the column without selecting cells/columns etc... which is
								' undesirable for move operation.
								'
								startDragDone = chdr.StartDragNoSelection()
							ElseIf TypeOf Me.Header Is GroupHeader Then
								Dim ghdr As GroupHeader = DirectCast(Me.Header, GroupHeader)

								' Start the drag of the group without selecting the group contents 
								' etc... which is undesirable for move operation.
								'
								startDragDone = ghdr.StartDragNoSelection()
							End If

							' The state moves from armed to dragging only if the drag actually
							' started. Otherwise the move goes to the base with startDragging
							' still set.
							If startDragDone Then
								' Use our new Point to keep track of the position
								grid.DragEffect.OnDragMove(currClickedPoint)

								Me.startDragging = False
								Me.dragging = True

								If Not Me.IsDrawing Then
									Me.Invalidate()
								End If

								Return
							End If
						End If
					End If
				End If
			End If
		End If

		' Let the base class handle the mouse move event
		MyBase.OnMouseMove(e)
	End Sub
#End Region ' OnMouseMove

#Region "OnCaptureAborted"
	''' <summary>
	''' Notification that capture of the mouse has been aborted.
	''' </summary>
	Protected Overrides Sub OnCaptureAborted()
		If Me.dragScrollTimer IsNot Nothing Then
			Me.dragScrollTimer.Stop()
			Me.dragScrollTimer.Dispose()
			Me.dragScrollTimer = Nothing
		End If

		Dim grid As UltraGrid = Nothing

		If Me.Header IsNot Nothing AndAlso _
			Me.Header.Band.Layout IsNot Nothing Then
			grid = TryCast(Me.Header.Band.Layout.Grid, UltraGrid)
		End If

		Me.startDragging = False

		If Me.dragging AndAlso grid IsNot Nothing Then
			Me.dragging = False
			Me.sortClickPending = False

			' end the column drag operation
			'
			DirectCast(grid, ISelectionManager).OnDragEnd(True)

			If Not Me.IsDrawing Then
				Me.Invalidate()
			End If

			Return
		End If

		MyBase.OnCaptureAborted()
	End Sub
#End Region ' OnCaptureAborted

#Region "OnMouseUp"
	''' <summary>
	''' Processes OnMouseUp events.
	''' </summary>
	''' <param name="e">A MouseEventArgs that contains the event data.</param>
	''' <returns>A boolean value indicating whether or not the subsequent conditional elements' MouseUp event procedure should be executed.</returns>
	Protected Overrides Function OnMouseUp(ByVal e As MouseEventArgs) As Boolean
		' Added support for smooth scrolling of the grid.
		'
		If Me.dragScrollTimer IsNot Nothing Then
			Me.dragScrollTimer.Stop()
			Me.dragScrollTimer.Dispose()
			Me.dragScrollTimer = Nothing
		End If

		Dim grid As UltraGrid = Nothing

		If Me.Header IsNot Nothing AndAlso _
			Me.Header.Band.Layout IsNot Nothing Then
			grid = TryCast(Me.Header.Band.Layout.Grid, UltraGrid)
		End If

		Me.startDragging = False

		' If we are dragging then quit from the drag state.
		'
		If Me.dragging AndAlso grid IsNot Nothing Then
			' Ending a drag returns early, so that release never sorts and never reaches the
			' base handler.
			Me.dragging = False
			Me.sortClickPending = False

			' end the header drag operation
			'
			DirectCast(grid, ISelectionManager).OnDragEnd(False)

			If Not Me.IsDrawing Then
				Me.Invalidate()
			End If

			Return True
		End If

		' Only column headers sort on click; for other headers the pending flag is just
		' cleared.
		If Me.sortClickPending Then
			Me.sortClickPending = False

			' Only Column Headers should be clickable.
			Dim colHdr As ColumnHeader = TryCast(Me.Header, ColumnHeader)

			If colHdr IsNot Nothing Then
				' ClickSortIndicator toggles the sort direction.
				'
				colHdr.Column.ClickSortIndicator()

				' MRS NAS v6.3 - Header Grouping
				Me.Invalidate()
			End If
		End If

		Return MyBase.OnMouseUp(e)
	End Function
#End Region ' OnMouseUp

#Region "RequiresSeparator"
	''' <summary>
	''' Indicates whether a separator is required when drawing MRU items.
	''' </summary>
	Protected Overrides ReadOnly Property RequiresSeparator As Boolean
		Get
			If TypeOf Me.Header Is BandHeader Then
				Return False
			Else
				Return True
			End If
		End Get
	End Property
#End Region ' RequiresSeparator

#Region "ActiveThemeMouseTracking"
	''' <summary>
	''' Indicates whether the element should be able to track the mouse.
	''' </summary>
	Protected Overrides ReadOnly Property ActiveThemeMouseTracking As Boolean
		Get
			Return Not (TypeOf Me.Header Is BandHeader)
		End Get
	End Property
#End Region ' ActiveThemeMouseTracking

#Region "HeaderState"

	''' <summary>
	''' Returns a member of the <seealso>UIElementButtonState</seealso> enumeration that serves 
	''' as a rough indicator of the elements state.
	''' </summary>
	Protected Overrides ReadOnly Property HeaderState As UIElementButtonState
		Get
			Dim bandHeader As BandHeader = TryCast(Me.Header, BandHeader)

			' Leave the initial state unchanged for a BandHeader; we don't want to
			' muck with its appearance.
			If bandHeader IsNot Nothing Then
				Return UIElementButtonState.None
			End If

			' A selected header, or one that has the capture (e.g. while moving), is shown
			' in the selected state.
			If Me.Header.Selected OrElse Me.HasCapture Then
				' This check runs before the base, so the theme state never overrides a
				' selected or captured header.
				Return CType(3, UIElementButtonState)
			End If

			' Base this element's state on the theme's state.
			'
			Return MyBase.HeaderState
		End Get
	End Property
#End Region ' HeaderState
End Class

#End Region ' HeaderUIElement Class
