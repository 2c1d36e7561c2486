#Region "Imports"
Imports System
Imports System.Drawing
Imports Infragistics.Win
Imports Infragistics.Shared
#End Region ' Imports

#Region "VisibleRow Class"

''' <summary>
''' A row placed in a row scroll region. _top is relative to the region and includes any header
''' space above the row body. A card area stands for the whole card block of a rows collection.
''' </summary>
Public Class VisibleRow
	Inherits SubObjectBase

	#Region "Constructor"

	Public Sub New(ByVal rowScrollRegion As RowScrollRegion)
		Me._rowScrollRegion = rowScrollRegion
	End Sub

	#End Region ' Constructor

	#Region "Private Variables"

	Private _postRowSpacing As Int32
	Private _hasHeader As Boolean
	Private _row As UltraGridRow = Nothing
	Private _parentVisibleRow As VisibleRow = Nothing
	Private _tier As Int32 = 0
	Private _origTop As Int32 = 0
	Private _specialFlags As ViewStyleSpecialFlags = 0

	Private _top As Int32 = 0
	''' <summary>
	''' Records whether a handler was added, so unhooking removes only what was added.
	''' </summary>
	Private hookedIntoRowNotifications As Boolean = False

	Private cardArea As Boolean = False
	Private _rowScrollRegion As RowScrollRegion = Nothing

	Private nextCrossBandSibling As VisibleRow = Nothing
	Private prevCrossBandSibling As VisibleRow = Nothing

	#End Region ' Private Variables

	#Region "Properties"

	Public ReadOnly Property IsCardArea() As Boolean
		Get
			Return Me.cardArea
		End Get
	End Property

	''' <summary>
	''' Can be called repeatedly; it removes the handler only when one was added.
	''' </summary>
	Friend Sub UnhookFromRowNotifications()
		If Me.hookedIntoRowNotifications Then
			If Nothing IsNot Me._row Then
				RemoveHandler Me._row.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			End If

			Me.hookedIntoRowNotifications = False
		End If
	End Sub

	''' <summary>
	''' Without a parent visible row, the row must be in a root band. With one, the parent must
	''' be a group-by row or be in the row's parent band. Otherwise ArgumentException is thrown.
	''' </summary>
	Friend Sub Initialize(ByVal parentVisibleRow As VisibleRow, ByVal row As UltraGridRow)
		If Nothing Is parentVisibleRow Then
			If Nothing IsNot row.Band.ParentBand Then
				Throw New ArgumentException(SR.GetString("LE_ArgumentException_303"))
			End If
		Else
			If Not TypeOf parentVisibleRow.Row Is UltraGridGroupByRow AndAlso Not parentVisibleRow.Band Is row.Band.ParentBand Then
				Throw New ArgumentException(SR.GetString("LE_ArgumentException_304"))
			End If
		End If

		Me.UnhookFromRowNotifications()

		Me._parentVisibleRow = parentVisibleRow

		' A card area is anchored to the first visible row of the collection, falling back to
		' the given row. Card areas always have a header.
		If Not row Is Nothing AndAlso row.IsCard Then
			Me._row = row.ParentCollection.GetFirstVisibleRow
			If Nothing Is Me._row Then
				Me._row = row
			End If
			Me.cardArea = True
			Me._hasHeader = True
		Else
			Me._row = row
			Me.cardArea = False
		End If

		Me._top = 0
		Me._tier = 0

		' Card areas do not listen for row property changes.
		If Nothing IsNot Me._row AndAlso Not row.IsCard Then
			AddHandler Me._row.SubObjectPropChanged, Me.SubObjectPropChangeHandler
			Me.hookedIntoRowNotifications = True
		Else
			Me.hookedIntoRowNotifications = False
		End If
	End Sub

	Public ReadOnly Property RowScrollRegion() As RowScrollRegion
		Get
			Return Me._rowScrollRegion
		End Get
	End Property

	Public ReadOnly Property ParentVisibleRow() As VisibleRow
		Get
			Return Me._parentVisibleRow
		End Get
	End Property

	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return Me._row
		End Get
	End Property

	Public ReadOnly Property Origin() As Int32
		Get
			Return Me.Top
		End Get
	End Property

	Friend ReadOnly Property IsFirstRow() As Boolean
		Get
			Return Nothing Is Me._row.ParentRow AndAlso Not Me._row.HasPrevSibling(True)
		End Get
	End Property

	Friend Property HasHeader() As Boolean
		Get
			' The stored flag counts only when the band actually has header height.
			Return Me._hasHeader AndAlso Me._row.Band.GetTotalHeaderHeight >= 1
		End Get
		Set(ByVal Value As Boolean)
			' Card areas keep the header flag set whatever value is assigned.
			If Me.IsCardArea Then
				Me._hasHeader = True
			Else
				Me._hasHeader = Value
			End If
		End Set
	End Property

	Friend Function GetTopOfRow() As Int32
		Return Me.GetTopOfRow(True)
	End Function

	''' <summary>
	''' Top of the row body below any header. Example: _top 10, header 20, double border skipped
	''' gives 10 + 20 - 1 = 29.
	''' </summary>
	Friend Function GetTopOfRow(ByVal adjustForOverlappedBorders As Boolean) As Int32
		Dim leftOver As Int32 = Me._top

		If Me.HasHeader Then
			Dim band As UltraGridBand = Me._row.Band
			leftOver += band.GetTotalHeaderHeight
		End If

		' If the case is where we are going to be skipping the double top border display,
		' we need to adjust our top value by 1 so that the coordinate is computed properly.
		If adjustForOverlappedBorders AndAlso Me.SkipDblTopBorderDisplay Then
			leftOver -= 1
		End If

		Return leftOver
	End Function

	Friend Sub SetTopOfRow(ByVal top As Int32)
		Me.SetTopOfRow(top, True)
	End Sub

	''' <summary>
	''' Inverse of GetTopOfRow. Example: top 29, header 20, border skipped gives _top 9 + 1 =
	''' 10. HasHeader and the border state must match the read for the round trip to hold.
	''' </summary>
	Friend Sub SetTopOfRow(ByVal top As Int32, ByVal adjustForOverlappedBorders As Boolean)
		If Me.HasHeader Then
			Me._top = top - Me.Band.GetTotalHeaderHeight
		Else
			Me._top = top
		End If

		' If the case is where we are going to be skipping the double top border display,
		' we need to adjust our top value by 1 so that the coordinate is computed properly.
		If adjustForOverlappedBorders AndAlso Me.SkipDblTopBorderDisplay Then
			Me._top += 1
		End If
	End Sub

	''' <summary>
	''' Returns if a double top border will not be displayed
	''' </summary>
	''' <returns></returns>
	Friend Function SkipDblTopBorderDisplay() As Boolean
		' Check if the row has spacing before. If it is the bottom of the header
		' followed by a spacing before then we want a single top border.
		If Me._row.RowSpacingBeforeResolved > 0 Then
			Return False
		End If

		' Dump out if we are a groupbyrow.
		If TypeOf Me.Row Is UltraGridGroupByRow Then
			Return False
		End If

		' Check for the special case condition where we will skip the top border
		' display on a row when we are either displaying a header (obviously) or
		' we are the top most row and a header would be displayed.
		Dim hasCurrentHeaderDisplayed As Boolean = Me.HasHeader OrElse _
												   ((Me._tier = 0) AndAlso Me.Band.GetTotalHeaderHeight > 0) OrElse _
												   ((Me._specialFlags And ViewStyleSpecialFlags.HasPrintHeader) <> 0)

		' Check the card view logic if necessary, showing a double border if we might be able
		' to merge the adjacent borders.
		'
		If Me.Row.IsCard Then
			Return hasCurrentHeaderDisplayed AndAlso Me.Band.Layout.CanMergeAdjacentBorders(Me.Band.BorderStyleCardAreaResolved)
		End If

		' Since horizontally oriented row, qualify the condition that the adjacent
		' rows should have shared borders.
		Return hasCurrentHeaderDisplayed AndAlso Me.Band.ShareRowBorders
	End Function

	Friend Function IsAbsoluteFirstRow() As Boolean
		Return Nothing Is Me._row.ParentRow AndAlso Not Me._row.HasPrevSibling(False, True)
	End Function

	''' <summary>
	''' Last only if no later sibling exists, even in the next sibling band. It also needs no
	''' child bands, no children, or, with expandedOnly, a collapsed row.
	''' </summary>
	Friend Function IsAbsoluteLastRow(ByVal expandedOnly As Boolean) As Boolean
		If Me._row.HasNextSibling(False, True) OrElse Me._row.HasSiblingInNextSiblingBand(True) Then
			Return False
		End If

		If Not Me.Band.HasChildBands Then
			Return True
		End If

		Return (expandedOnly AndAlso Me._row.Expanded = False) OrElse Me._row.HasChild(True) = False
	End Function

	Friend ReadOnly Property Band() As UltraGridBand
		Get
			Return Me._row.Band
		End Get
	End Property

	Friend ReadOnly Property Bottom() As Int32
		Get
			' A card area's bottom covers its whole height from _top. A row's bottom is its
			' body top plus base height only.
			If Me.IsCardArea Then
				Return Me._top + GetTotalHeight()
			End If

			Return GetTopOfRow() + Me._row.BaseHeight
		End Get
	End Property

	Friend ReadOnly Property BottomInClient() As Int32
		Get
			' The -1 gives the last pixel inside the row rather than the first pixel after it.
			Return Me.Bottom + Me._rowScrollRegion.Origin - 1
		End Get
	End Property

	Public ReadOnly Property Top() As Int32
		Get
			Return Me._top
		End Get
	End Property

	Friend Function GetTop() As Int32
		Return Me._top
	End Function

	''' <summary>
	''' Sets both the current and original top and returns the previous top. Unlike SetTopOfRow,
	''' it makes no header or border adjustment.
	''' </summary>
	Friend Function SetTop(ByVal top As Int32) As Int32
		Dim prevTop As Int32 = Me._top
		Me._origTop = top
		Me._top = top
		Return prevTop
	End Function

	Friend Function GetTotalHeight() As Int32
		Return GetTotalHeight(True)
	End Function

	''' <summary>
	''' Function that correctly identifies the summaries to be rendered and returns their collection in an array. 
	''' </summary>
	''' <param name="row">UltraGridRow</param>
	''' <returns>Array of SummaryValuesCollection object</returns>
	Friend Function GetSummaryFootersToBeDisplayed(ByVal row As UltraGridRow) As SummaryValuesCollection()

		' Footers appear only under the last sibling of a collection when no visible child
		' band content follows. Ancestors are then walked while each is also last with nothing
		' after it. Summaries are collected innermost first. Returns Nothing when there are
		' none.
		Dim displayParentRowSummary As Boolean
		Dim viewStyleImpl As ViewStyleBase

		' Cards do not support summary footers.
		If row.IsCard = True Then Return Nothing

		viewStyleImpl = Me.Band.Layout.ViewStyleImpl
		displayParentRowSummary = True

		If displayParentRowSummary Then
			If row.HasNextSibling(False, True) Then
				' Only the last sibling displays the summary.
				displayParentRowSummary = False
			End If
		End If

		' Rows with childbands displayed will not display summary.
		If displayParentRowSummary Then
			If row.Expanded AndAlso Not row.IsCard Then
				Dim childBandExists As Boolean = False
				If Not row.ChildBands Is Nothing Then
					Dim iNumberOfChildBands As Integer
					Dim iEnumChildBands As Integer

					iNumberOfChildBands = row.ChildBands.Count

					For iEnumChildBands = 0 To iNumberOfChildBands - 1 Step 1
						Dim childBand As UltraGridChildBand

						childBand = row.ChildBands(iEnumChildBands)

						' Object sometime may exists but the Hidden may be set. It is important to 
						' check child band's hidden status.
						'
						If Not childBand.Band.HiddenResolved Then
							childBandExists = row.HasChild(childBand.Band, True)

							' When the special row filter code applies, a child band holding
							' rows counts as present even if HasChild reports none.
							If (Not childBandExists AndAlso
								childBand.Rows.Count > 0 AndAlso
								viewStyleImpl.ShouldApplySpecialRowFiltersCode()) Then

								childBandExists = True
							End If

							If childBandExists Then Exit For
						End If
					Next iEnumChildBands
				End If

				If childBandExists Then displayParentRowSummary = False
			End If
		End If

		If displayParentRowSummary = True Then

			Dim summaryArrayList As ArrayList = New ArrayList()
			Dim parentRow As UltraGridRow
			Dim summaryValues As SummaryValuesCollection()

			' Group-by row collections add no footer of their own here.
			If row.ParentCollection.IsGroupByRows = False AndAlso
			   row.ParentCollection.HasVisibleSummaryValues Then

				summaryArrayList.Add(row.ParentCollection.SummaryValues)
			End If

			Dim currentRow As UltraGridRow = row
			parentRow = currentRow.ParentRow
			While parentRow IsNot Nothing
				If parentRow.HasNextSibling(False, True) Then Exit While

				Dim childBandExists As Boolean = False
				If parentRow.ChildBands IsNot Nothing Then
					' Only child bands after the one holding currentRow are checked. If any
					' shows rows, content follows, so outer footers stop at this level.
					For iEnumChildBands As Integer = 1 + currentRow.ParentChildBand.Index To parentRow.ChildBands.Count - 1
						Dim childBand As UltraGridChildBand = parentRow.ChildBands(iEnumChildBands)

						If Not childBand.Band.HiddenResolved Then
							childBandExists = parentRow.HasChild(childBand.Band, True)

							If Not childBandExists AndAlso
								childBand.Rows.Count > 0 AndAlso
								viewStyleImpl.ShouldApplySpecialRowFiltersCode() Then

								childBandExists = True
							End If

							If childBandExists Then Exit For
						End If
					Next iEnumChildBands
				End If

				If childBandExists Then Exit While

				If parentRow.ParentCollection.IsGroupByRows = False AndAlso
				   parentRow.ParentCollection.HasVisibleSummaryValues Then
					summaryArrayList.Add(parentRow.ParentCollection.SummaryValues)
				End If

				currentRow = parentRow
				parentRow = currentRow.ParentRow
			End While

			If summaryArrayList IsNot Nothing Then
				If summaryArrayList.Count > 0 Then
					summaryValues = CType(summaryArrayList.ToArray(GetType(SummaryValuesCollection)), SummaryValuesCollection())
					Return summaryValues
				End If
			End If
		End If

		Return Nothing
	End Function

	''' <summary>
	''' Adds 1 for the top line once, then each nonzero footer height. Each level after the
	''' first adds 4, as does the first if its band differs from the row's. Example: own footer
	''' 20 plus parent footer 18 gives 1 + 20 + 18 + 4 = 43.
	''' </summary>
	Friend Function GetHeightForSummariesHelper() As Int32
		Dim summaryValues As SummaryValuesCollection()
		Dim summariesHeight As Int32 = 0

		summaryValues = GetSummaryFootersToBeDisplayed(Me.Row)

		If summaryValues IsNot Nothing Then
			Dim i As Integer

			For i = 0 To summaryValues.Length - 1 Step 1
				Dim summaryHeight As Int32 = summaryValues(i).GetSummaryFooterHeight()

				If summaryHeight > 0 Then
					If summariesHeight = 0 Then
						summariesHeight += 1 ' This is to add the space for the top line since summariesHeight is 0.
					End If
					summariesHeight += summaryHeight

					' Add the space between summary footers of different levels.
					'
					If i > 0 OrElse (Me.Row IsNot Nothing AndAlso
							Not Me.Row.Band Is summaryValues(i).Band) Then
						summariesHeight += 4
					End If
				End If
			Next i
		End If
		Return summariesHeight
	End Function

	Friend Function GetTotalHeight(ByVal adjustForOverlappedBorders As Boolean) As Int32
		' A hidden row still takes space for its header and summary footers.
		If Not Me.IsCardArea AndAlso Not Me._row Is Nothing AndAlso Me._row.HiddenResolved Then
			' Take into account the summaries
			'
			Dim headerHeight As Int32 = If(Me.HasHeader, Me._row.Band.GetTotalHeaderHeight, 0)
			Return headerHeight + GetHeightForSummariesHelper()
		End If

		Dim leftOver As Int32 = 0

		If Me.IsCardArea Then
			' Space left for cards: the region extent minus the header and the card top. On
			' the last visible region without auto-fit, a horizontal scrollbar's height is
			' also removed.
			Dim rowAreaExtent As Int32 = Me.RowScrollRegion.Extent - Me._row.Band.GetTotalHeaderHeight

			' Now minus off the top of the card and the space for the horizontal scrollbar (if any).
			rowAreaExtent -= Me.Top
			If Me.RowScrollRegion.IsLastVisibleRegion AndAlso Not Me.Band.Layout.AutoFitColumns Then
				If Me.Band.Layout.Scrollbars = Scrollbars.Both OrElse Me.Band.Layout.Scrollbars = Scrollbars.Automatic OrElse Me.Band.Layout.Scrollbars = Scrollbars.Horizontal Then
					rowAreaExtent -= System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight
				End If
			End If

			' Get the card area height. Watch out for the group by case. In that case, we
			' get the UltraGridGroupByRow object representing the group by occurrences.
			If Me._row.Band.Index = 0 AndAlso ((Not Me._row.Band.HasGroupBySortColumns) OrElse (Not Me._row.Layout.ViewStyleImpl.SupportsGroupByRows)) Then
				leftOver = rowAreaExtent
				adjustForOverlappedBorders = False
			Else
				leftOver = Me._row.ParentCollection.CardAreaHeight
				' When the stored height exceeds the space, variable-height and compressed
				' cards are clamped. Other styles recompute from the cards that fit and store
				' the result back on the collection.
				If leftOver > rowAreaExtent Then
					If Me._row.Band.CardSettings.Style = CardStyle.VariableHeight OrElse CardStyle.Compressed = Me._row.Band.CardSettings.Style Then
						leftOver = rowAreaExtent
					Else
						Dim cardsPerRowCountUp As Int32 = Me.Row.ParentCollection.GetTotalActualRowsInCardArea(rowAreaExtent)
						leftOver = Me.Band.CalculateRequiredCardAreaHeight(cardsPerRowCountUp)
						Me.Row.ParentCollection.CardAreaHeight = leftOver
					End If
				End If
			End If
		Else
			leftOver = Me._row.TotalHeight
		End If

		If Me.HasHeader Then
			leftOver += Me._row.Band.GetTotalHeaderHeight
		End If

		' Take into account the summaries
		leftOver += GetHeightForSummariesHelper()

		' If the case is where we are going to be skipping the double top border display,
		' we need to adjust our top value by 1 so that the coordinate is computed properly.
		If adjustForOverlappedBorders AndAlso Me.SkipDblTopBorderDisplay Then
			leftOver -= 1
		End If

		Return leftOver
	End Function

	Friend Property Tier() As Int32
		Get
			Return Me._tier
		End Get
		Set(ByVal Value As Int32)
			Me._tier = Value
		End Set
	End Property

	Friend ReadOnly Property HasSiblingInNextSiblingBand() As Boolean
		Get
			Return Me._row.HasSiblingInNextSiblingBand(True)
		End Get
	End Property

	Friend ReadOnly Property HasChildren() As Boolean
		Get
			Return Me._row.HasChild(True)
		End Get
	End Property

	Friend ReadOnly Property HasNextSibling() As Boolean
		Get
			Return Me._row.HasNextSibling(False, True)
		End Get
	End Property

	Friend Property PostRowSpacing() As Int32
		Get
			Return Me._postRowSpacing
		End Get
		Set(ByVal Value As Int32)
			Me._postRowSpacing = Value
		End Set
	End Property

	Friend ReadOnly Property OrigTop() As Int32
		Get
			Return Me._origTop
		End Get
	End Property

	Friend ReadOnly Property HasPrevSibling() As Boolean
		Get
			Return Me._row.HasPrevSibling(True)
		End Get
	End Property

	Friend Sub SetNextCrossBandSibling(ByVal nextCrossBandSibling As VisibleRow)
		Me.nextCrossBandSibling = nextCrossBandSibling
	End Sub

	Friend Sub SetPrevCrossBandSibling(ByVal prevCrossBandSibling As VisibleRow)
		Me.prevCrossBandSibling = prevCrossBandSibling
	End Sub

	Friend Property SpecialFlags() As ViewStyleSpecialFlags
		Get
			Return Me._specialFlags
		End Get
		Set(ByVal Value As ViewStyleSpecialFlags)
			Me._specialFlags = Value
		End Set
	End Property

	#End Region ' Properties

	#Region "Methods"

	Friend Function GetTopInClient() As Int32
		Return Me.GetTop() + Me._rowScrollRegion.Origin
	End Function

	Friend Function GetTopOfRowInClient() As Int32
		Return Me.GetTopOfRow() + Me._rowScrollRegion.Origin
	End Function

	Friend Function GetRowBaseWidthHelper(ByVal csr As ColScrollRegion) As Int32
		' For GroupByRows, we need to ignore the incoming width of the current column.
		' The GroupByRow is only associated with a single band, and needs to take up
		' the remainder of the width (at least).
		If TypeOf Me.Row Is UltraGridGroupByRow Then
			' Group-by rows run from the band origin to the right edge of the wider of extent
			' and overall width. Example: extent 500, overall 800, band origin 100 gives 700.
			Return System.Math.Max(csr.Extent, csr.OverallWidth) - csr.GetBandOrigin(Me.Band)
		Else
			Return csr.GetBandExtent(Me.Band)
		End If
	End Function

	Friend Function GetDimensions(ByVal csr As ColScrollRegion, ByVal dimensions As VisibleRowDimensions, ByVal originBase As DimOriginBase) As Rectangle
		' Row Indentation
		Dim indent As Int32 = 0
		If TypeOf Me.Row Is UltraGridGroupByRow Then
			indent = Me.Band.CalcGroupByRowIndent(CType(Me.Row, UltraGridGroupByRow))
		End If

		' Undefined enum values throw ArgumentException. A header-only request without a
		' header returns an empty rectangle.
		If Not System.Enum.IsDefined(GetType(VisibleRowDimensions), dimensions) Then Throw New ArgumentException(SR.GetString("LE_ArgumentException_305"))
		If Not System.Enum.IsDefined(GetType(DimOriginBase), originBase) Then Throw New ArgumentException(SR.GetString("LE_ArgumentException_306"))

		Dim rect As New Rectangle(0, 0, 0, 0)

		If dimensions = VisibleRowDimensions.HeaderOnly Then
			If Not Me.HasHeader Then
				Return rect
			End If

			Select Case originBase

				Case DimOriginBase.Normalized
					rect.X = 0
					rect.Y = 0

				Case DimOriginBase.OnScreen
					rect.X = csr.GetBandOrigin(Me.Band) + csr.Origin - csr.Position
					rect.Y = Me.GetTop + Me._rowScrollRegion.Origin

				Case DimOriginBase.Absolute
					rect.X = csr.GetBandOrigin(Me.Band)
					rect.Y = Me.GetTop

				Case DimOriginBase.Relative
					rect.X = csr.GetBandOrigin(Me.Band) - csr.Position
					rect.Y = Me.GetTop
			End Select

			rect.Width = Me.GetRowBaseWidthHelper(csr)

			AdjustForPreRowArea(rect)

			' Height is set after the pre-row adjustment, which changes only X and Width.
			rect.Height = Me.Band.GetTotalHeaderHeight

			' Row Indentation
			rect.X += indent
			rect.Width -= indent

			Return rect
		Else
			Dim bandOrigin As Int32 = csr.GetBandOrigin(Me.Band)

			Select Case originBase

				Case DimOriginBase.Normalized
					rect.X = 0
					rect.Y = 0

				Case DimOriginBase.OnScreen
					rect.X = bandOrigin + csr.Origin - csr.Position
					rect.Y = Me.GetTopOfRowInClient

				Case DimOriginBase.Absolute
					rect.X = bandOrigin
					rect.Y = Me.GetTopOfRow

				Case DimOriginBase.Relative
					rect.X = bandOrigin - csr.Position
					rect.Y = Me.GetTopOfRow
			End Select

			If Me.IsCardArea Then
				Dim preRowAreaExtent As Int32 = Me.Band.PreRowAreaExtent

				' Starts after the pre-row area. If the band is scrolled past that point, X
				' moves to the visible left edge. Example: origin 0, pre-row 10, position 50
				' gives X 10 + 40 = 50.
				rect.X += preRowAreaExtent

				' Take into account the amount of column that is scrolled out of view.
				'
				If (bandOrigin + preRowAreaExtent) < csr.Position Then
					rect.X += csr.Position - (bandOrigin + preRowAreaExtent)
				End If

				rect.Width = 1
			Else
				rect.Width = Me.GetRowBaseWidthHelper(csr)
			End If

			' Spacing before the row is added in every origin mode, including Normalized.
			rect.Y += Me._row.RowSpacingBeforeResolved ' Get resolved value, not direct from row
			If Me.IsCardArea Then
				rect.Height = Me.GetTotalHeight - Me._row.Band.GetTotalHeaderHeight + 1
			Else
				rect.Height = Me._row.BaseHeight
				' Relies on enum order: each later value also applies the adjustments of
				' earlier ones.
				If dimensions >= VisibleRowDimensions.IncludeRowSelectorArea Then
					Me.AdjustForPreRowArea(rect)
					Me.AdjustForRowSelectorArea(rect)

					If dimensions >= VisibleRowDimensions.IncludeRowBorders Then Me.AdjustForRowBorders(rect)
				End If
			End If

			' Row Indentation
			rect.X += indent
			rect.Width -= indent

			Return rect
		End If
	End Function

	Friend Sub AdjustForPreRowArea(ByRef rect As Rectangle)
		Dim preRowAreaExtent As Int32 = Me.Band.PreRowAreaExtent

		rect.X += preRowAreaExtent
		rect.Width -= preRowAreaExtent
	End Sub

	Friend Sub AdjustForRowSelectorArea(ByRef rect As Rectangle)
		Dim rowSelectorExtent As Int32 = Me.Band.RowSelectorExtent

		rect.X += rowSelectorExtent
		rect.Width -= rowSelectorExtent
	End Sub

	Friend Sub AdjustForRowBorders(ByRef rect As Rectangle)
		Dim rowBorderStyle As UIElementBorderStyle = Me.Band.BorderStyleRowResolved
		Dim amountToSetAside As Int32 = Me.Row.Layout.GetBorderThickness(rowBorderStyle)

		' Styles with no thickness leave the rectangle unchanged.
		If amountToSetAside < 1 Then Exit Sub

		rect.Y += amountToSetAside
		rect.Height -= (2 * amountToSetAside)

		' Top and bottom always lose a border thickness each. Horizontally, both sides are
		' trimmed unless the border can merge with a shown row selector; then only one
		' thickness comes off the width.
		If Not Me.Row.Layout.CanMergeAdjacentBorders(rowBorderStyle) OrElse Me.Band.RowSelectorExtent < 1 Then
			rect.X += amountToSetAside
			rect.Width -= (2 * amountToSetAside)
		Else
			rect.Width -= amountToSetAside
		End If
	End Sub

	Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
		Me.RowScrollRegion.OnRowPropChange(Me, propChange)
	End Sub

	#End Region ' Methods
End Class

#End Region ' VisibleRow Class
