Imports System.Diagnostics
Imports System.Drawing
Imports System.Windows.Forms

Imports Infragistics.Win

#Region "ScrollRowsContext struct"
''' <summary>
''' Structure for passing scrolling parameters..
''' </summary>
Friend Structure ScrollRowsContext
	Friend scrollType As ScrollEventType

	' RowScrollRegion in which we're scrolling.
	'
	Friend rowScrollRegion As RowScrollRegion

	' New scroll thumb position.
	'
	Friend scrollTrackPos As Integer

	' Minimum scroll position.
	'
	Friend scrollMin As Integer

	' Maximum scroll position.
	'
	Friend scrollMax As Integer

	' Rectangle encompassing the region to be scrolled.
	'
	Friend scrollRect As Rectangle

	' Rectangle encompassing the region to be invalidated.
	'
	Friend invalidRect As Rectangle

	' The scroll delta.
	'
	Friend scrollDelta As Integer

	' True if the scroll region should be invalidated.
	Friend invalidate As Boolean

	' Forces ScrollControlPos to actually scroll by resetting the 
	' scroll offset in the column/row scroll region.
	'
	Friend forceScroll As Boolean

	' Constructor.
	' 
	Friend Sub New(ByVal scrollType As ScrollEventType, _
		ByVal rowScrollRegion As RowScrollRegion, _
		ByVal scrollTrackPos As Integer, _
		ByVal scrollMin As Integer, _
		ByVal scrollMax As Integer, _
		ByVal regionRect As Rectangle)

		Me.scrollType = scrollType
		Me.rowScrollRegion = rowScrollRegion
		Me.scrollTrackPos = scrollTrackPos
		Me.scrollMin = scrollMin
		Me.scrollMax = scrollMax
		Me.scrollRect = regionRect
		' The invalid rectangle starts equal to the scroll rectangle. The delta and flags stay
		' cleared until the scrolling code sets them.
		Me.invalidRect = regionRect
		Me.scrollDelta = 0
		Me.invalidate = False
		Me.forceScroll = False
	End Sub

End Structure
#End Region 'ScrollRowsContext struct

#Region "VisibleRowFetchRowContext struct"
Friend Structure VisibleRowFetchRowContext

	Friend rowScrollRegion As RowScrollRegion
	Friend fetchBackward As Boolean
	Friend regionHeight As Integer
	Friend lastTierAdded As Integer
	Friend tiersAdded As Integer
	Friend maxTiersToAdd As Integer
	Friend lastRowInserted As VisibleRow
	Friend insertBefore As VisibleRow
	Friend insertAfter As VisibleRow
	Friend beginAtRow As UltraGridRow
	Friend beginAtVisibleRow As VisibleRow

	' Track the last header in each Band using the Level of the
	' Band as the index. This will facilitate the joining of multiple bands
	' into the same tier.
	'
	Friend headerBands As UltraGridBand()

	Friend Sub New(ByVal rowScrollRegion As RowScrollRegion)
		Me.rowScrollRegion = rowScrollRegion
		' The region extent is read once here, so later changes to the region are not seen by
		' this context.
		Me.regionHeight = rowScrollRegion.Extent
		Me.fetchBackward = False
		Me.maxTiersToAdd = 0
		' The value -1 means no tier has been added yet.
		Me.lastTierAdded = -1
		Me.tiersAdded = 0
		Me.lastRowInserted = Nothing
		Me.insertBefore = Nothing
		Me.insertAfter = Nothing
		Me.beginAtRow = Nothing
		Me.beginAtVisibleRow = Nothing

		' The header array is indexed by band hierarchical level, so its length caps the
		' levels it can hold. MAX_BAND_DEPTH is used when there is no layout.
		Dim nHeaderBands As Integer = If(rowScrollRegion.Layout Is Nothing, UltraGridBand.MAX_BAND_DEPTH, rowScrollRegion.Layout.MaxBandDepthEnforced)
		Me.headerBands = New UltraGridBand(nHeaderBands - 1) {}
	End Sub

	Friend Sub New(ByVal rowScrollRegion As RowScrollRegion, ByVal fetchBackward As Boolean)
		Me.rowScrollRegion = rowScrollRegion
		Me.regionHeight = rowScrollRegion.Extent
		Me.fetchBackward = fetchBackward
		Me.maxTiersToAdd = 0
		Me.lastTierAdded = -1
		Me.tiersAdded = 0
		Me.lastRowInserted = Nothing
		Me.insertBefore = Nothing
		Me.insertAfter = Nothing
		Me.beginAtRow = Nothing
		Me.beginAtVisibleRow = Nothing

		Dim nHeaderBands As Integer = If(rowScrollRegion.Layout Is Nothing, UltraGridBand.MAX_BAND_DEPTH, rowScrollRegion.Layout.MaxBandDepthEnforced)
		Me.headerBands = New UltraGridBand(nHeaderBands - 1) {}
	End Sub

End Structure
#End Region 'VisibleRowFetchRowContext struct

Friend MustInherit Class ViewStyleMultiBase
	Inherits ViewStyleBase

	' ************************************************************************************
	' ViewStyle - ctor.
	' ************************************************************************************
	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

#Region "Properties & functions which are always overridden in derived classes"

	' ************************************************************************************
	' IsMultiBandDisplay - Shortcut property to determine if we are in a multiband
	' display style.
	' ************************************************************************************
	Friend Overrides ReadOnly Property IsMultiBandDisplay() As Boolean
		Get
			Return True
		End Get
	End Property

	' ************************************************************************************
	' IsLastRow - Return true if the specified row is the absolute last data row.
	' This function is only called for the multi-band horizontal and hierarchial view
	' styles.
	' ************************************************************************************
	Friend Overrides Function IsLastRow(ByVal row As UltraGridRow) As Boolean

		' A row is not last if anything follows it: a next sibling, expanded children, or a
		' sibling in a following sibling band.
		Dim res As Boolean = row.HasNextSibling(False, True) OrElse (row.Expanded AndAlso row.HasChild(True)) OrElse row.HasSiblingInNextSiblingBand(True)

		If res Then
			Return False
		End If

		Dim parentRow As UltraGridRow = row.ParentRow
		Do While Not parentRow Is Nothing
			' Ancestors are checked for siblings only, because the row itself lies among their
			' children.
			res = parentRow.HasNextSibling(False, True) OrElse parentRow.HasSiblingInNextSiblingBand(True)

			If res Then
				Return False
			End If

			parentRow = parentRow.ParentRow
		Loop
		Return True
	End Function
#End Region ' Properties & functions which are always overridden in derived classes

End Class

Friend Class ViewStyleHorizontal
	Inherits ViewStyleMultiBase

	' ************************************************************************************
	' ViewStyleHorizontal - ctor.
	' ************************************************************************************
	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

#Region "Properties & Functions Which Are Always Overridden In Derived Classes"

	' ************************************************************************************
	' MultiRows - If true, indicates rows in the grid can use more than one tier (row) of
	' columns to display themselves.  
	'
	' For example, in the vertical view style and the single band view style, each
	' row is displayed in only one tier.  For the horizontal view style of the
	' child view style, rows can occupy as many tiers as there are bands.
	' ************************************************************************************
	Friend Overrides ReadOnly Property HasMultiRowTiers() As Boolean
		Get
			Return True
		End Get
	End Property

	' ************************************************************************************
	' FitColumnsToWidth - Expands or shrinks headers if AutoFitColumns is enabled.
	' ************************************************************************************
	Friend Overrides Sub FitColumnsToWidth()

		' Nothing is fitted when auto-fit is off or the grid has no created window.
		If Not Me.Layout.AutoFitColumns OrElse _
		   Nothing Is Me.Layout.Grid OrElse _
		   Not Me.Layout.Grid.Created Then
			Return
		End If

		Dim rect As Rectangle = Me.Layout.Grid.ClientRectangle

		If rect.IsEmpty Then
			Return
		End If

		' The available width is the client right edge minus the vertical scroll bar width and
		' the border. For example, 800 − 17 − 2 gives 781.
		Dim availableExtent As Integer = rect.Right - SystemInformation.VerticalScrollBarWidth - Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved)

		If availableExtent <= 0 Then
			Return
		End If

		Dim requiredExtent As Integer

		' -----------------------------------------------------------------------------
		' Need to figure out how much band zero's pre-row area is wider or
		' narrower than it needs to be.
		'
		' Start by adding up the total required width based on band level
		' of its own width at its own level.

		' Initialize globals.
		'
		Dim maxCurBandLevel As Integer = -1
		Dim maxBandLevelWithChildren As Integer = -1
		Dim maxLevelWidth As Integer() = New Integer(Me.Layout.Bands.Count - 1) {}

		' Initialize locals.
		'
		Dim i As Integer

		Dim lastTierRight As Integer = 0

		Dim band As UltraGridBand
		Dim bandLevel As Integer

		' Loop over the band collection.
		'
		For i = 0 To Me.Layout.Bands.Count - 1

			' Cache band and bandLevel for more efficient access.
			'
			band = Me.Layout.Bands(i)

			' Don't size if a band or any of its parents are hidden.
			'
			If band.HiddenResolved Then
				Continue For
			End If

			bandLevel = band.HierarchicalLevel

			maxCurBandLevel = Math.Max(bandLevel, maxCurBandLevel)

			' Card view bands don't take part in the pre-row area.
			'
			If band.CardView Then
				Continue For
			End If

			maxBandLevelWithChildren = Math.Max(bandLevel, maxBandLevelWithChildren)

			' Need pre-row area extent to be tallied.
			lastTierRight = Math.Max(lastTierRight, band.GetOrigin(BandOrigin.PreRowArea) + band.GetExtent(BandOrigin.PreRowArea))
			maxLevelWidth(bandLevel) = Math.Max(maxLevelWidth(bandLevel), band.GetExtent(BandOrigin.PreRowArea))

		Next i

		' This occurs if no bands have columns in the pre-row area.
		'
		If maxBandLevelWithChildren < 0 Then
			Return
		End If

		' Deeper levels that hold only card-view bands are estimated at the average width of
		' the non-card levels. For example, widths 200 and 100 at levels 0 and 1 with a
		' deepest level of 3 add 150 × 2 = 300.
		If maxCurBandLevel > maxBandLevelWithChildren Then
			Dim totalLevelWidth As Integer = 0
			Dim j As Integer
			For j = 0 To maxBandLevelWithChildren
				totalLevelWidth += maxLevelWidth(j)
			Next
			Dim averageLevelWidth As Integer = totalLevelWidth \ (maxBandLevelWithChildren + 1)

			' Add the last tier's width and the average level width for each tier
			' that needs to be added.
			'
			lastTierRight += averageLevelWidth * (maxCurBandLevel - maxBandLevelWithChildren)
		End If

		' If it all fits perfectly, we are done!
		'
		If lastTierRight = availableExtent Then
			Return
		End If

		' We need to figure this much difference per band.
		'
		Dim increaseDecreaseRatio As Double = CDbl(availableExtent) / CDbl(lastTierRight)

		' Loop over the band collection.
		'
		Dim scrollableArea As Integer
		For i = 0 To Me.Layout.Bands.Count - 1

			' Cache band and bandLevel for more efficient access.
			'
			band = Me.Layout.Bands(i)

			' Don't size if band or any of its parents are hidden.
			'
			If band.HiddenResolved OrElse _
			   band.CardView Then

				Continue For
			End If

			bandLevel = band.HierarchicalLevel

			' The deepest level takes the full available width. Shallower levels scale their
			' cumulative width through their level. For example, widths {200, 100} at ratio
			' 0.781 give 156 for level 0 and 234 for level 1.
			If bandLevel = maxCurBandLevel Then
				requiredExtent = availableExtent
			Else

				' We need to get the sum of the maxLevelWidths until and
				' including bandLevel.  I called this scrollableArea, 
				' since this is the total width if each scrolled band's
				' pre-row area were not rendered.
				'
				scrollableArea = 0

				Dim k As Integer
				For k = 0 To bandLevel
					scrollableArea += maxLevelWidth(k)
				Next k

				' Resize scrollable band's controls to fit into the scroll 
				' region.
				'
				requiredExtent = CInt(Math.Truncate(increaseDecreaseRatio * scrollableArea))
			End If

			band.FitColumnsToWidth(requiredExtent)
			' Origins are reset after each band is resized, so bands later in the loop see
			' updated positions.
			band.ResetBandOrigins(True)

		Next i

	End Sub

	' ************************************************************************************
	' RecreateHeaderList - Called to build up the header list for a column scroll region.
	' Derived view styles will implement appropriate logic.
	' ************************************************************************************
	Friend Overrides Function RecreateHeaderList(ByVal csr As ColScrollRegion) As Boolean
		Debug.Assert(Not csr Is Nothing)

		csr.VisibleHeaders.InternalClear()

		If csr.Layout.Bands.Count < 1 Then
			Return False
		End If

		Dim extentAdded As Boolean = False
		Dim csrLeft As Integer = csr.Position
		Dim csrRight As Integer = csrLeft + csr.Extent
		Dim bandOrigin As Integer
		Dim bandExtent As Integer
		Dim band As UltraGridBand

		Dim i As Integer
		For i = 0 To csr.Layout.Bands.Count - 1

			band = csr.Layout.Bands(i)
			bandOrigin = csr.GetBandOrigin(band)
			bandExtent = csr.GetBandExtent(band)

			' If the band has columns in the scroll region, then add 
			' its columns.
			'
			If (Not band.HiddenResolved) AndAlso (bandOrigin + bandExtent >= csrLeft) AndAlso (bandOrigin <= csrRight) Then
				' The operator is Or rather than OrElse, so AddBandHeaders runs for every
				' qualifying band even after extentAdded becomes True. Changing it to OrElse
				' would stop adding headers after the first band that reports an extent
				' change.
				extentAdded = extentAdded Or AddBandHeaders(csr, band)
			End If
		Next
		Return extentAdded
	End Function

	Protected Sub SetContextHeaderArray(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
		Dim bandLevel As Integer = visibleRow.Band.HierarchicalLevel

		' Only fill in the array when the header for the level of the band
		' isn't there yet. Then assign the parent bands down to the first level that
		' already holds a header. This facilitates the joining of multiple bands into
		' the same tier.
		'
		If (Nothing Is context.headerBands(bandLevel)) Then
			context.headerBands(bandLevel) = visibleRow.Band

			For i As Integer = bandLevel - 1 To 0 Step -1
				If (Not Nothing Is context.headerBands(i)) Then
					Exit For
				End If
				' headerBands(i + 1) is never Nothing here, because level bandLevel was just
				' set and each pass fills the level below before moving down. The loop stops
				' at the first level that already holds a band, so earlier registrations are
				' kept.
				context.headerBands(i) = context.headerBands(i + 1).ParentBand
			Next i
		End If
	End Sub

	' ************************************************************************************
	' OrientVisibleRowForward - Derived classes implement logic to provide appropriate
	' orientation of the VisibleRow.
	' ************************************************************************************
	Protected Overrides Sub OrientVisibleRowForward(ByRef context As VisibleRowFetchRowContext, _
		ByVal visibleRow As VisibleRow)

		' Reset the HasHeaders. In horizontal we don't reset the has headers
		' in fetch rows code for deallocated rows (becuase we don't set the band origins
		' before recreating the header list).
		'
		visibleRow.HasHeader = False

		' Also reset the PostRowSpacing.
		'
		visibleRow.PostRowSpacing = 0

		Dim origTop As Integer, deltaTop As Integer
		Dim tempVisibleRow As VisibleRow

		If context.lastRowInserted Is Nothing Then

			' The original top is captured before the row moves, so the same delta can be
			' applied to each ancestor and parents stay aligned with the first row.
			origTop = visibleRow.GetTop()

			visibleRow.Tier = 0

			' Position the first row right below the fixed headers.
			'
			visibleRow.SetTop(GetFixedHeaderHeight(True) + context.rowScrollRegion.ScrollOffset)

			visibleRow.SpecialFlags = CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)

			deltaTop = visibleRow.GetTop() - origTop

			' If the first visibleRow has a parent, set the parent's offset appropriately
			tempVisibleRow = visibleRow.ParentVisibleRow

			' With a zero delta the ancestors are left untouched.
			Do While Not tempVisibleRow Is Nothing AndAlso deltaTop <> 0

				' Adjust the top of the parent VisibleRow.
				'
				tempVisibleRow.SetTop(tempVisibleRow.GetTop() + deltaTop)

				tempVisibleRow = tempVisibleRow.ParentVisibleRow

			Loop

			SetContextHeaderArray(context, visibleRow)

			Return

		End If ' context.lastRowInserted Is Nothing

		' If applicable, update the top for this row.  Then again,
		' the initial assignments are the same for both cases, at
		' least until the specific tier increment is dealt with.
		'
		Dim currentTier As Integer = context.lastRowInserted.Tier
		Dim incrementTier As Boolean = False
		Dim postRowSpacing As Boolean = False
		Dim lastRowHasSiblingBand As Boolean = False

		Dim row As UltraGridRow = visibleRow.Row
		Dim lastRowInsertedRow As UltraGridRow = context.lastRowInserted.Row

		' If the last row inserted is in the same band as this row,
		' increment the tier.
		'
		If (row.Band Is lastRowInsertedRow.Band) Then

			incrementTier = True
			' OrigTop is used as the base, and GetTotalHeight(True) includes the previous
			' row's PostRowSpacing, which has not yet been reassigned at this point.
			visibleRow.SetTop(context.lastRowInserted.OrigTop + context.lastRowInserted.GetTotalHeight(True))

		Else ' Not on the same band...

			' Get whether this row has sibling bands
			lastRowHasSiblingBand = row.Band.HasSiblingBands

			' If not, check whether any other visible band is on the
			' same level as this row's band.
			If Not lastRowHasSiblingBand Then

				Dim band As UltraGridBand
				Dim i As Integer
				For i = 0 To Me.Layout.Bands.Count - 1
					band = Me.Layout.Bands(i)

					If (Not band.HiddenResolved) AndAlso _
						(Not band Is row.Band) AndAlso _
						(band.HierarchicalLevel = row.Band.HierarchicalLevel) Then

						lastRowHasSiblingBand = True
						Exit For
					End If

				Next i
			End If

			' A child row that directly follows its parent stays in the parent's tier.
			'
			If (visibleRow.ParentVisibleRow Is context.lastRowInserted) Then
				' A child that directly follows its parent takes the parent's top, and
				' incrementTier stays False, so both share one tier.
				visibleRow.SetTop(visibleRow.ParentVisibleRow.OrigTop)
			Else
				incrementTier = True
				postRowSpacing = True
				Dim commonRow As UltraGridRow = row.GetCommonParent(lastRowInsertedRow)

				' GetTotalHeight(True) includes:
				'
				'	RowHeight + PostRowSpacing
				'
				Dim tempTop As Integer = context.lastRowInserted.GetTop() + _
					context.lastRowInserted.GetTotalHeight(True)

				tempVisibleRow = context.lastRowInserted.ParentVisibleRow

				' If the parent of the last row inserted is in the same tier
				' and is a lower level band, don't include the post row spacing
				' after the parent row.
				'
				If Not tempVisibleRow Is Nothing AndAlso _
					currentTier = tempVisibleRow.Tier AndAlso _
					context.lastRowInserted.Band.HierarchicalLevel < visibleRow.Band.HierarchicalLevel Then

					postRowSpacing = False
				End If

				' Walk up from the previous row's parents until the common parent, keeping the
				' lowest bottom, so the new row clears ancestors that are taller than their
				' descendants. For example, the previous row spans 100 to 120 and its parent
				' spans 80 to 140, so the new row starts at 140 plus InterBandSpacing when
				' spacing applies.
				Do While Not tempVisibleRow Is Nothing
					If commonRow Is tempVisibleRow.Row Then
						Exit Do
					End If

					' Take the max of the tempTop and the parent Visiblerow.
					' This takes into account that some parent rows might be
					' taller than descendant rows.
					'
					tempTop = Math.Max(tempTop, tempVisibleRow.GetTop() + tempVisibleRow.GetTotalHeight(False))

					tempVisibleRow = tempVisibleRow.ParentVisibleRow
				Loop

				visibleRow.SetTop(tempTop + If(postRowSpacing, Me.Layout.InterBandSpacing, 0))

				' The last row inserted always gets the post row spacing.
				'
				postRowSpacing = True

			End If ' Expanded row same tier

		End If ' Same Band

		If incrementTier Then
			' Increment the current tier for this VisibleRow
			currentTier += 1
		End If

		visibleRow.Tier = currentTier

		' ****************************************************************************
		' Handle setting the post row spacing just implied above for the last
		' row inserted.
		'
		context.lastRowInserted.PostRowSpacing = If(postRowSpacing, Me.Layout.InterBandSpacing, 0)

		' ****************************************************************************
		' Handle header logic
		'
		Dim hasHeader As Boolean = False

		' If this row's band has sibling bands and the row is below the fixed headers,
		' the row gets a header when its band differs from the last header at its level.
		If lastRowHasSiblingBand AndAlso visibleRow.OrigTop > GetFixedHeaderHeight(False) + 1 Then

			' Note, we can track the last band added to the header list based
			' on the level of the band in the headerBands array. We'll use the highest
			' level band, i.e. the one with the matching level.
			'
			Dim level As Integer = visibleRow.Band.HierarchicalLevel
			' If nothing is recorded at this level yet, seed it with a visible band of that
			' level. The first row of a different band at that level then shows a header.
			If context.headerBands(level) Is Nothing Then

				Dim levelBand As UltraGridBand
				Dim i As Integer
				For i = 0 To Me.Layout.Bands.Count - 1
					levelBand = Me.Layout.Bands(i)
					If Not levelBand.HiddenResolved AndAlso levelBand.HierarchicalLevel = level Then

						' If the parent of the level band is not
						' included in the header array, then try and find one.
						'
						If level > 0 Then
							' Account for skipped bands.
							'
							Dim prevLevelBand As UltraGridBand = Nothing
							' Only rows placed before this one are searched, since the inner
							' loop stops at visibleRow. The search looks for a row one level
							' above prevLevel that is not an ancestor of this row. Its band
							' decides whether levelBand belongs to the same branch.
							For prevLevel As Integer = level To 0 Step -1

								' Pick the first visible row with the prev level whether
								' it is a parent or not.
								' 
								For j As Integer = 0 To context.rowScrollRegion.VisibleRows.Count - 1
									If context.rowScrollRegion.VisibleRows(j) Is visibleRow Then
										Exit For
									End If

									' Make sure the row's band isn't a parent of the band for the
									' row we are adding
									' 
									If Not row.IsDescendantOf(context.rowScrollRegion.VisibleRows(j).Row) AndAlso _
										context.rowScrollRegion.VisibleRows(j).Row.Band.HierarchicalLevel = prevLevel - 1 Then

										prevLevelBand = context.rowScrollRegion.VisibleRows(j).Row.Band
										Exit For
									End If
								Next j

								If Not prevLevelBand Is Nothing Then
									Exit For
								End If
							Next prevLevel

							' Account for level skipping so the child band depends
							' on the skipped parent band instead of the next level band. Otherwise,
							' there will be a header mismatch.
							' 
							If Not prevLevelBand Is Nothing AndAlso Not levelBand.IsDescendantOfBand(prevLevelBand) Then
								' A band outside the found branch is skipped, and the search
								' moves on to the next band at this level.
								Continue For
							End If

						End If

						context.headerBands(level) = levelBand
						Exit For
					End If
				Next i
			End If

			' A header is shown only when the band differs from the last header band recorded
			' at this level. Recording it here makes later rows of the same band skip their
			' header.
			If Not context.headerBands(level) Is visibleRow.Band Then
				context.headerBands(level) = visibleRow.Band
				hasHeader = True
			End If
		ElseIf currentTier = 0 Then

			' Tier 0 rows sit under the fixed headers, so they only register their band chain
			' and get no header of their own.
			SetContextHeaderArray(context, visibleRow)

		End If

		' The row held in lastVisibleRowHadHeaders always gets a header, regardless of the
		' decision above.
		If visibleRow Is lastVisibleRowHadHeaders Then
			hasHeader = True
		End If

		visibleRow.HasHeader = hasHeader

		visibleRow.SpecialFlags = CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)

		' ***************************************************************************
		' Handle setting the 'top' for all the rows in the same tier. We need to do
		' this because they may be parent or child rows and they can mess up our 
		' uniform 'top' for the same tier.
		' 
		If (Not context.lastRowInserted Is Nothing) Then
			AlignTopsOfSameTierRows(visibleRow)
		End If

		' ***************************************************************************
		' Next cross band sibling
		'
		Me.SetNextCrossBandSibling(context, visibleRow)

	End Sub

	' ************************************************************************************
	' AlignTopsOfSameTierRows - aligns the tops of rows in the horizontal view style
	' ************************************************************************************
	Protected Sub AlignTopsOfSameTierRows(ByVal visibleRow As VisibleRow)
		' Handle setting the 'top' for all the rows in the same tier. We need to do
		' this because they may be parent or child rows and they can mess up our 
		' uniform 'top' for the same tier.
		' 
		If visibleRow.Tier > 0 AndAlso _
			Not visibleRow.HasPrevSibling AndAlso _
			Not visibleRow.Row.HasSiblingInPrevSiblingBand(True) Then

			Dim tier As Integer = visibleRow.Tier
			Dim top As Integer = visibleRow.GetTopOfRow(False)
			Dim parentsAdjusted As Boolean = False

			Dim parentVisibleRow As VisibleRow = visibleRow.ParentVisibleRow
			' The first pass finds the lowest top among this row and its same-tier ancestors,
			' stopping at an ancestor that has a previous sibling, since that ancestor's
			' parents belong to an earlier run. For example, row top 120 and parent top 130
			' gives 130 for both.
			Do While Not parentVisibleRow Is Nothing AndAlso _
				   parentVisibleRow.Tier = tier

				parentsAdjusted = True
				top = Math.Max(top, parentVisibleRow.GetTopOfRow(False))

				' If the parent row has a prev sibling, we can't adjust the parent row's
				' parents.
				If parentVisibleRow.Row.HasPrevSibling(True) _
					OrElse parentVisibleRow.Row.HasSiblingInPrevSiblingBand(True) Then
					Exit Do
				End If

				parentVisibleRow = parentVisibleRow.ParentVisibleRow

			Loop

			visibleRow.SetTopOfRow(top, False)

			parentVisibleRow = visibleRow.ParentVisibleRow
			' The second pass applies the common top over the same chain of ancestors.
			Do While Not parentVisibleRow Is Nothing AndAlso _
				parentVisibleRow.Tier = tier

				parentVisibleRow.SetTopOfRow(top, False)

				' If the parent row has a prev sibling, we can't adjust the parent row's
				' parents.
				If parentVisibleRow.Row.HasPrevSibling(False, True) _
					OrElse parentVisibleRow.Row.HasSiblingInPrevSiblingBand(True) Then
					Exit Do
				End If

				parentVisibleRow = parentVisibleRow.ParentVisibleRow
			Loop

			' Make sure that the ui element's height is set properly.
			'
			If parentsAdjusted Then
				' The row height is reapplied from BaseHeight after ancestors moved, so its
				' element height matches.
				visibleRow.Row.SetHeight(visibleRow.Row.BaseHeight, False)
			End If

		End If
	End Sub

	' ************************************************************************************
	' OrientVisibleRowBackward - Derived classes implement logic to provide appropriate
	' orientation of the VisibleRow.
	' ************************************************************************************
	Protected Overrides Sub OrientVisibleRowBackward(ByRef context As VisibleRowFetchRowContext, _
		ByVal visibleRow As VisibleRow)

		' Reset the HasHeaders. In horizontal we don't reset the has headers
		' in fetch rows code for deallocated rows (becuase we don't set the band origins
		' before recreating the header list).
		'
		visibleRow.HasHeader = False

		visibleRow.PostRowSpacing = 0

		If context.lastRowInserted Is Nothing Then

			' Rows fetched backward take tiers counting down from this value, one per new
			' tier.
			visibleRow.Tier = 5000
			' The first backward row is bottom-aligned in the region, then clamped below the
			' fixed headers.
			visibleRow.SetTop(context.regionHeight - visibleRow.GetTotalHeight())

			' If this visible row plus the scroll offset is above the fixed header height,
			' then move it below the fixed headers so that they don't overlap.
			'
			If (GetFixedHeaderHeight(False) >= visibleRow.OrigTop + context.rowScrollRegion.ScrollOffset) Then
				visibleRow.SetTop(GetFixedHeaderHeight() + context.rowScrollRegion.ScrollOffset)
			End If

			Return
		End If

		Dim currentTier As Integer = context.lastRowInserted.Tier
		Dim incrementTier As Boolean = False
		Dim postRowSpacing As Boolean = False
		Dim lastRowHasSiblingBand As Boolean = False

		Dim row As UltraGridRow = visibleRow.Row
		Dim lastRowInsertedRow As UltraGridRow = context.lastRowInserted.Row

		' If the last row inserted is in the same band as this row,
		' increment the tier.
		If (row.Band Is lastRowInsertedRow.Band) Then
			incrementTier = True
			visibleRow.SetTop(context.lastRowInserted.GetTop() - visibleRow.GetTotalHeight())

			' If this visible row plus the scroll offset is above the fixed header height,
			' then move it below the fixed headers so that they don't overlap.
			'
			If (GetFixedHeaderHeight(False) >= visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset) Then
				visibleRow.SetTop(GetFixedHeaderHeight() + context.rowScrollRegion.ScrollOffset)
			End If
		Else ' Not on the same band...
			Dim tempTop As Integer

			lastRowHasSiblingBand = lastRowInsertedRow.Band.HasSiblingBands

			' The previous row is this row's child, so the parent takes the child's top and
			' the same tier.
			If context.lastRowInserted.ParentVisibleRow Is visibleRow Then
				visibleRow.SetTop(context.lastRowInserted.GetTop())
			Else
				incrementTier = True
				postRowSpacing = True

				tempTop = context.lastRowInserted.GetTop() - visibleRow.GetTotalHeight()

				visibleRow.SetTop(tempTop)

				' If this visible row plus the scroll offset is above the fixed header height,
				' then move it below the fixed headers so that they don't overlap.
				'
				If (GetFixedHeaderHeight(False) >= visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset) Then
					visibleRow.SetTop(GetFixedHeaderHeight() + context.rowScrollRegion.ScrollOffset)
				End If

				Dim commonRow As UltraGridRow = lastRowInsertedRow.GetCommonParent(row)

				tempTop = visibleRow.GetTop() + visibleRow.GetTotalHeight()

				Dim tempVisibleRow As VisibleRow = visibleRow.ParentVisibleRow

				Do While Not tempVisibleRow Is Nothing
					If commonRow Is tempVisibleRow.Row Then
						Exit Do
					End If

					tempTop = Math.Max(tempTop, tempVisibleRow.GetTop() + tempVisibleRow.GetTotalHeight())

					tempVisibleRow = tempVisibleRow.ParentVisibleRow
				Loop

				' Going backward, the previous row is moved rather than the new one. It goes
				' to the lowest bottom of this row and its ancestors below the common parent,
				' plus InterBandSpacing. For example, this row ends at 120 and its parent at
				' 140, so lastRowInserted moves to 140 plus the spacing.
				context.lastRowInserted.SetTop(tempTop + Me.Layout.InterBandSpacing)

			End If

		End If

		If incrementTier Then
			currentTier -= 1
		End If

		visibleRow.Tier = currentTier

		' Going backward, the spacing goes on the new row, which sits above the previous one.
		' Going forward it goes on the previous row.
		visibleRow.PostRowSpacing = If(postRowSpacing, Me.Layout.InterBandSpacing, 0)

		' Handle the header logic.
		' Take into account the fixed header height.
		'
		context.lastRowInserted.HasHeader = lastRowHasSiblingBand AndAlso _
			context.lastRowInserted.GetTop() > GetFixedHeaderHeight(False) + 1

		If Not context.lastRowInserted Is Nothing Then
			' The row aligned here is lastRowInserted, not the new row, because its top may
			' have just been moved.
			Me.AlignTopsOfSameTierRows(context.lastRowInserted)
		End If

	End Sub

	' ************************************************************************************
	' AdjustDescendantBandOrigins - Derived classes determine which band origins are
	' affected by a change in the extent of UltraGridBand 'band'.
	' ************************************************************************************
	Friend Overrides Sub AdjustDescendantBandOrigins(ByVal band As UltraGridBand, _
		ByVal adjustment As Integer)

		Debug.Assert(Nothing Is Me.Layout OrElse Not Me.Layout.EnforceSingleFrame, "Single Frame is set on for this layout. This method shouldn't be called in that case.")

		Dim curBand As UltraGridBand

		Dim i As Integer
		Dim descendentBand As Boolean = False
		For i = 0 To Me.Layout.Bands.Count - 1

			If Me.Layout.Bands(i).HiddenResolved Then
				Continue For
			End If

			' Only bands after band in collection order are checked, so descendants must
			' follow their ancestor in the collection. Each hidden band is skipped, and each
			' descendant is shifted once.
			If Me.Layout.Bands(i) Is band Then
				descendentBand = True
			ElseIf descendentBand Then
				curBand = Me.Layout.Bands(i).ParentBand

				Do While Not curBand Is Nothing

					If (band Is curBand) Then
						Me.Layout.Bands(i).AdjustOrigin(adjustment)
						Exit Do
					End If

					curBand = curBand.ParentBand

				Loop

			End If
		Next i

	End Sub

	' ************************************************************************************
	' AdjustBandOrigin - Derived classes determine which band origin is affected by a parent
	' bands extent.  In the horizontal view style, this can have an effect on the first band
	' in the next group
	' ************************************************************************************
	Friend Overrides Sub AdjustBandOrigin(ByVal band As UltraGridBand, _
		ByVal priorBand As UltraGridBand, _
		ByRef origin As Integer)

		Debug.Assert(Nothing Is Me.Layout OrElse Not Me.Layout.EnforceSingleFrame, "Single Frame is set on for this layout. This method shouldn't be called in that case.")

		origin = 0

		' If the prior band or one of its ancestors is the parent of this band,
		' the band starts right after its parent band.
		'
		Do While Not priorBand Is Nothing
			' The band starts at its parent's right edge only if the prior band or one of its
			' ancestors is that parent. Otherwise it starts at 0, beginning a new group.
			If priorBand Is band.ParentBand Then
				origin = band.ParentBand.GetOrigin() + band.ParentBand.GetExtent()
				Return
			End If

			priorBand = priorBand.ParentBand
		Loop
	End Sub

	' ************************************************************************************
	' AdjustExclusiveMetrics - Set the header for multi band grouping.
	' ************************************************************************************
	Friend Overrides Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, _
		ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)

		Debug.Assert(Nothing Is Me.Layout OrElse Not Me.Layout.EnforceSingleFrame, "Single Frame is set on for this layout. This method shouldn't be called in that case.")

		Dim origin As Integer
		If Not priorHeader Is Nothing Then
			' If the header band is not the same as the prior header band,
			' and it is not the band after its band's parent, assume that
			' it is the first band in a group (then set the origin).
			' Either way, set the exclusive metrics using the original origin.
			'
			If Not header.Band Is priorHeader.Band AndAlso _
				Not header.Band.ParentBand Is priorHeader.Band Then

				origin = csr.GetBandOrigin(header.Band.ParentBand) + _
					csr.GetBandExtent(header.Band.ParentBand)
			Else
				origin = priorHeader.Origin + priorHeader.Extent
			End If
		Else
			origin = 0
		End If

		SetExclusiveMetrics(header, origin)

	End Sub

	' ************************************************************************************
	' GetFixedHeaderBands - Derived classes determine which UltraGridBand objects should
	' appear in the fixed headers.
	' ************************************************************************************
	Friend Overrides Sub GetFixedHeaderBands(ByVal visibleRows As VisibleRowsCollection, _
		ByVal headerBands() As UltraGridBand, _
		ByRef headerBandCount As Integer)

		Debug.Assert(Nothing Is Me.Layout OrElse Not Me.Layout.EnforceSingleFrame, "Single Frame is set on for this layout. This method shouldn't be called in that case.")

		headerBandCount = 0

		If Me.Layout.Bands.Count < 1 Then
			Return
		End If

		Dim bandLevel As Integer = 0

		Dim vr As VisibleRow
		Dim visibleRow As VisibleRow = _
			If(visibleRows.Count > 0, visibleRows(0), Nothing)
		Dim origBand As UltraGridBand = Nothing

		If Not visibleRow Is Nothing Then

			Dim firstTier As Integer = visibleRow.Tier

			Dim i As Integer
			' Take the last row of the first tier, stopping at a card area. That row's band
			' chain becomes the fixed header bands.
			For i = 0 To visibleRows.Count - 1
				vr = visibleRows(i)
				If vr.IsCardArea OrElse vr.Tier <> firstTier Then
					Exit For
				Else
					visibleRow = vr
				End If
			Next i

		End If

		Dim currentRow As UltraGridRow
		If Not visibleRow Is Nothing Then

			currentRow = visibleRow.Row
			origBand = currentRow.Band
			bandLevel = currentRow.Band.HierarchicalLevel
			headerBandCount = bandLevel + 1

			' Fill in the bands of the row and all its ancestors.
			'
			Do While Not currentRow Is Nothing
				' Each level of the chain fills its slot from the deepest level up.
				' headerBands must be longer than the row's band level.
				headerBands(bandLevel) = CType(currentRow.Band, UltraGridBand)
				currentRow = currentRow.ParentRow
				bandLevel -= 1
			Loop

		End If

		' With no usable row, the fixed headers fall back to band 0 alone.
		If headerBandCount < 1 Then
			headerBandCount = 1
			bandLevel = 0
			headerBands(bandLevel) = Me.Layout.Bands(0)
		Else
			bandLevel = headerBandCount - 1
		End If

		Dim maxLevel As Integer = bandLevel
		Dim childBandLevel As Integer

		' Loop over children of the highest band (which was indexed in the
		' header bands array.
		'
		If maxLevel + 1 < Me.Layout.Bands.Count Then
			Dim band As UltraGridBand

			Dim i As Integer
			For i = 0 To Me.Layout.Bands.Count - 1

				band = Me.Layout.Bands(i)

				' Don't set header bands if band is hidden or card view.
				'
				If band.HiddenResolved OrElse _
				   band.CardView Then
					Continue For
				End If

				' Is the parent band as specified in the header bands
				' array?  If so, add the band into the header bands
				' at the next level - the band level plus one!
				'
				If band.ParentBand Is headerBands(bandLevel) Then
					bandLevel += 1
					headerBands(bandLevel) = band
					headerBandCount += 1
					childBandLevel = bandLevel
				Else
					childBandLevel = band.HierarchicalLevel
				End If

				maxLevel = Math.Max(maxLevel, childBandLevel)
			Next i
		End If

		' If we didn't get all the bands filled in above because we don't a tree-like
		' top down heirarchy structure, then make sure we set the headerBands array
		' at the right band level index.
		'
		If (maxLevel >= headerBandCount) Then

			Dim band As UltraGridBand
			Dim i As Integer
			For i = 0 To Me.Layout.Bands.Count - 1

				band = Me.Layout.Bands(i)

				' Don't set header bands if band is hidden.
				'
				If band.HiddenResolved Then
					Continue For
				End If

				If Not origBand Is Nothing Then
					If Not band.IsDescendantOfBand(origBand) Then
						Continue For
					End If
				End If

				childBandLevel = band.HierarchicalLevel
				If headerBands(childBandLevel) Is Nothing Then
					headerBands(childBandLevel) = band
					headerBandCount += 1
				End If
			Next

		End If

	End Sub

#End Region ' Properties & Functions Which Are Always Overridden In Derived Classes

End Class

Friend Class ViewStyleVertical
	Inherits ViewStyleMultiBase

	' ************************************************************************************
	' ViewStyleVertical - ctor.
	' ************************************************************************************
	Friend Sub New(ByVal layout As UltraGridLayout)
		MyBase.New(layout)
	End Sub

#Region "Properties & Functions Which Are Always Overridden In Derived Classes"

	' ************************************************************************************
	' HasFixedHeaders - Implemented to provide appropriate behavior based on
	' view style.
	' ************************************************************************************
	Friend Overrides ReadOnly Property HasFixedHeaders() As Boolean
		Get
			' No fixed headers exist in this style; each band's headers are placed with its
			' rows.
			Return False
		End Get
	End Property

	' ************************************************************************************
	' RecreateHeaderList - Called to build up the header list for a column scroll region.
	' Derived view styles will implement appropriate logic.
	' ************************************************************************************
	Friend Overrides Function RecreateHeaderList(ByVal csr As ColScrollRegion) As Boolean
		Debug.Assert(Not csr Is Nothing)

		csr.VisibleHeaders.InternalClear()

		If csr.Layout.Bands.Count < 1 Then
			Return False
		End If

		Dim extentAdded As Boolean = False
		Dim extent As Integer = csr.Extent
		Dim position As Integer = csr.Position
		Dim bandOrigin As Integer
		Dim bandExtent As Integer
		Dim band As UltraGridBand

		Dim i As Integer
		For i = 0 To csr.Layout.Bands.Count - 1

			band = csr.Layout.Bands(i)

			bandOrigin = csr.GetBandOrigin(band)
			bandExtent = csr.GetBandExtent(band)

			' If the band has columns in the scroll region, then add 
			' prerow area and band columns.
			'
			If (Not band.HiddenResolved) AndAlso bandOrigin + bandExtent >= position Then

				' If this band's origin is past the scroll region extent, then all
				' other bands are, so break out.
				'
				If bandOrigin > position + extent Then
					Exit For
				End If

				' Add band headers to the column scroll region.
				'
				extentAdded = extentAdded Or AddBandHeaders(csr, band)

			End If

		Next i

		Return extentAdded
	End Function

	' ************************************************************************************
	' AdjustBandOrigin - Derived classes determine which band origin is affected by a parent
	' bands extent.  In this view style a band starts after its parent band's pre-row area.
	' ************************************************************************************
	Friend Overrides Sub AdjustBandOrigin(ByVal band As UltraGridBand, _
		ByVal priorBand As UltraGridBand, _
		ByRef origin As Integer)
		Debug.Assert(Nothing Is Me.Layout OrElse Not Me.Layout.EnforceSingleFrame, "Single Frame is set on for this layout. This method shouldn't be called in that case.")

		If Not band.ParentBand Is Nothing Then
			' A child band starts after its parent's pre-row area, which indents it under the
			' parent.
			origin = band.ParentBand.GetOrigin() + band.ParentBand.PreRowAreaExtent
		Else
			origin = 0
		End If

	End Sub

	' ************************************************************************************
	' AdjustExclusiveMetrics - Set the header for vertical grouping.
	' ************************************************************************************
	Friend Overrides Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, _
		ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)

		Debug.Assert(Nothing Is Me.Layout OrElse Not Me.Layout.EnforceSingleFrame, "Single Frame is set on for this layout. This method shouldn't be called in that case.")

		Dim origin As Integer = 0
		If header.FirstItem Then
			If Not header.Band.ParentBand Is Nothing Then
				' The child's first header starts after the parent's pre-row area, matching
				' the band origin. For example, origin 0 and pre-row 40 give 40.
				origin = header.Band.ParentBand.GetOrigin() + _
					header.Band.ParentBand.PreRowAreaExtent
			Else
				' Root band in vertical or single band.
				origin = 0
			End If
		ElseIf Not priorHeader Is Nothing Then
			origin = priorHeader.Extent + priorHeader.Origin
		Else
			origin = 0
		End If

		SetExclusiveMetrics(header, origin)

	End Sub

	' ************************************************************************************
	' OrientVisibleRowForward - Derived classes implement logic to provide appropriate
	' orientation of the VisibleRow.
	' ************************************************************************************
	Protected Overrides Sub OrientVisibleRowForward(ByRef context As VisibleRowFetchRowContext, _
		ByVal visibleRow As VisibleRow)

		' If there is no last row inserted for relative positioning,
		' set the row to the first logical position.
		'
		If context.lastRowInserted Is Nothing Then
			visibleRow.Tier = 0
			visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)

			' The first row always shows its header.
			'
			visibleRow.HasHeader = True

			' Make sure no post row spacing is there.
			'
			visibleRow.PostRowSpacing = 0

			' Set the special flags
			'
			visibleRow.SpecialFlags = Me.CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)

			Return
		End If

		' Each row gets its own tier in this style.
		visibleRow.Tier = context.lastRowInserted.Tier + 1
		Dim sameBand As Boolean = visibleRow.Band Is context.lastRowInserted.Band
		visibleRow.HasHeader = Not sameBand

		' Only put spacing after the last row inserted when the band changes.
		'
		context.lastRowInserted.PostRowSpacing = If(sameBand, 0, Me.Layout.InterBandSpacing)
		visibleRow.SetTop(context.lastRowInserted.GetTop() + context.lastRowInserted.GetTotalHeight() + context.lastRowInserted.PostRowSpacing)

		' ***************************************************************************
		' Next cross band sibling
		'
		Me.SetNextCrossBandSibling(context, visibleRow)

		' Set the special flags
		'
		visibleRow.SpecialFlags = Me.CalculateRowSpecialFlags(visibleRow, context.lastRowInserted)

	End Sub

	' ************************************************************************************
	' OrientVisibleRowBackward - Derived classes implement logic to provide appropriate
	' orientation of the VisibleRow.
	' ************************************************************************************
	Protected Overrides Sub OrientVisibleRowBackward(ByRef context As VisibleRowFetchRowContext, _
		ByVal visibleRow As VisibleRow)

		' If there is no last row inserted for relative positioning,
		' set the row to the last logical position.
		'
		If context.lastRowInserted Is Nothing Then
			visibleRow.Tier = 5000
			visibleRow.SetTop(context.rowScrollRegion.Extent - visibleRow.GetTotalHeight())

			' If the band's headers would reach above the top of the region,
			' move the row to the top of the region.
			'
			If (visibleRow.Band.GetTotalHeaderHeight() >= visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset) Then
				visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
			End If

			' The header shows only when the row starts at or above the region top.
			visibleRow.HasHeader = 0 >= visibleRow.GetTop()

			' Make sure no post row spacing so the boundaries work properly.
			'
			visibleRow.PostRowSpacing = 0

			Return
		End If

		visibleRow.Tier = context.lastRowInserted.Tier - 1
		Dim sameBand As Boolean = visibleRow.Band Is context.lastRowInserted.Band
		context.lastRowInserted.HasHeader = Not sameBand

		' Always set the top of the band headers when going backwards. In this case,
		' if the header was visible its at the bottom of the row we marked as having
		' a header, but this row is going to be placed before that - above that row.
		'
		If context.lastRowInserted.HasHeader Then
			' The previous row moves up by its band's header height to make room for its
			' header. The new row is then placed above that.
			context.lastRowInserted.SetTop(context.lastRowInserted.GetTop() - context.lastRowInserted.Band.GetTotalHeaderHeight())
		End If

		visibleRow.PostRowSpacing = If(sameBand, 0, Me.Layout.InterBandSpacing)
		visibleRow.SetTop(context.lastRowInserted.GetTop() - (visibleRow.GetTotalHeight() + visibleRow.PostRowSpacing))

		' Make the header visible if we reached the top of the row scroll region.
		'
		If (visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset <= 0) Then
			visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
			visibleRow.HasHeader = True
		Else
			visibleRow.HasHeader = False
		End If

	End Sub

	''' <summary>
	''' Used to determine the special flags.
	''' </summary>
	Protected Overrides Function CalculateRowSpecialFlags(ByVal visibleRow As VisibleRow, ByVal lastVisibleRow As VisibleRow) As ViewStyleSpecialFlags
		' default to the base
		Dim flags As ViewStyleSpecialFlags = MyBase.CalculateRowSpecialFlags(visibleRow, lastVisibleRow)

		' Set the DrawLongParentConnector in the special flags so that we paint
		' the relationship lines for this visible row up to its parent visible
		' row even though they might not be consecutive.
		'
		flags = flags And Not ViewStyleSpecialFlags.DrawShortParentConnector
		flags = flags Or ViewStyleSpecialFlags.DrawLongParentConnector

		Return flags
	End Function

#End Region ' Properties & Functions Which Are Always Overridden In Derived Classes

End Class
