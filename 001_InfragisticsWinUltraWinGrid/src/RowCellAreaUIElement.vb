#Region "Using directives"

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Infragistics.Shared
#End Region

#Region "RowCellAreaUIElement class"
''' <summary>
''' UIElement class for all the cells in the Row
''' </summary>
Public Class RowCellAreaUIElement
    Inherits AdjustableUIElement

    Friend Sub New(ByVal parent As UIElement)
        MyBase.New(parent, False, True)
    End Sub

#Region "Row"

    ''' <summary>
    ''' The associated UltraGridRow
    ''' </summary>
    Public ReadOnly Property Row() As UltraGridRow
        Get
            ' A parent RowUIElement supplies the row directly; any other parent falls back to
            ' the context lookup.
            Dim rowElem As RowUIElement = TryCast(Me.parentElement, RowUIElement)

            If rowElem IsNot Nothing Then
                Return rowElem.Row
            Else
                Return CType(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
            End If
        End Get
    End Property

#End Region

#Region "OnClick"

    Protected Overrides Sub OnClick()
        ' The focus check applies only when the layout's grid is an UltraGrid; other grid
        ' types activate the row on every click.
        Dim grid As UltraGrid = TryCast(Me.Row.Layout.Grid, UltraGrid)

        ' In an Umg, we need to return if the grid currently
        ' doesn't have the focus.
        '
        If grid IsNot Nothing AndAlso Not grid.HasFocus Then
            Return
        End If

        Me.Row.Band.Layout.Grid.ActiveRow = Me.Row
    End Sub

#End Region

#Region "PositionChildElements"

    Protected Overrides Sub PositionChildElements()
        ' Cells are placed from the visible headers of the column scroll region owned by the
        ' enclosing row/column intersection element.
        Dim colScrollRegion As ColScrollRegion = DirectCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement).ColScrollRegion

        ' Do not attempt to create the cells if the column scroll region is null because it could not 
        ' possibly have time to determine what column to put at which location.
        If colScrollRegion Is Nothing Then
            Return
        End If

        ' Handle card rows differently from regular rows since the coordinates of the
        ' cell are calculated differently
        '
        If Me.Row.IsCard = True Then
            ' Card rows return here, before previousRow, wasActiveRow and wasSelectedRow are
            ' updated, so those fields track only non-card passes.
            Me.PositionChildElementsForCard()
            Return
        End If

        ' Blank out the array of cells
        Dim oldList As UIElementsCollection = Me.ChildElements
        ' GetCellElement sets each reused entry of oldList to Nothing, so no old element can
        ' be handed out twice in one pass.
        Me.childElementsCollection = Nothing

        Dim rcNew As New Rectangle(0, 0, 0, 0)
        Dim rcClip As Rectangle

        Dim foundFirstVisibleHeader As Boolean = False
        Dim row As UltraGridRow = Me.Row

        ' Put in a check for null.
        '
        If row Is Nothing OrElse row.Band Is Nothing Then

            ' In such a case, just return.
            '
            Return
        End If

        Dim band As UltraGridBand = row.Band

        Dim rowSelectorExtent As Integer = band.RowSelectorExtent
        Dim preRowAreaExtent As Integer = band.PreRowAreaExtent

        ' When this element lays out the same row again, GetCellElement can match old cells by
        ' column. previousRow is overwritten on every non-card pass.
        Dim isPreviouslyPositionedRow As Boolean = (row Is Me.previousRow)
        Me.previousRow = row

        ' A change in active state stops GetCellElement from only sliding an old cell; it then
        ' resets the cell's Rect instead.
        Dim activeRowStatusChanged As Boolean = (Me.wasActiveRow <> row.IsActiveRow)

        If Not activeRowStatusChanged Then
            ' AndAlso binds tighter than OrElse, so this reads as (band override has
            ' SelectedRowAppearance) OrElse (layout override has it). A selection change
            ' counts only in that case.
            If band IsNot Nothing AndAlso band.HasOverride AndAlso band.Override.HasSelectedRowAppearance _
                OrElse (band IsNot Nothing AndAlso band.Layout IsNot Nothing AndAlso band.Layout.HasOverride AndAlso band.Layout.Override.HasSelectedRowAppearance) Then

                activeRowStatusChanged = (Me.wasSelectedRow <> row.Selected)
            End If
        End If

        ' These values are compared with the row's state on the next pass.
        Me.wasActiveRow = row.IsActiveRow
        Me.wasSelectedRow = row.Selected

        rcClip = Me.ClipRect

        ' Cell borders merge between cells only with zero cell spacing. Between rows they also
        ' need no row border and cell spacing below 1.
        Dim mergeableCellBordersBetweenCells As Boolean = (band.CellSpacingResolved = 0 AndAlso row.Layout.CanMergeAdjacentBorders(band.BorderStyleCellResolved))

        Dim mergeableCellBordersBetweenRows As Boolean _
            = (row.Band.BorderStyleRowResolved = UIElementBorderStyle.None AndAlso row.Band.CellSpacingResolved < 1 AndAlso row.Layout.CanMergeAdjacentBorders(row.Band.BorderStyleCellResolved))

        Dim i As Integer
        ' This band's headers must be contiguous in VisibleHeaders. Headers of other bands are
        ' skipped until the first match, and the first non-matching header after that ends the
        ' loop.
        For i = 0 To colScrollRegion.VisibleHeaders.Count - 1

            Dim vh As VisibleHeader = colScrollRegion.VisibleHeaders(i)

            If Not vh.Header Is Nothing Then
                ' If the band isn't the row's band,
                ' skip it and return if we already 
                ' found the correct band
                '
                If vh.Header.Band IsNot band Then
                    If foundFirstVisibleHeader Then
                        Exit For
                    Else
                        Continue For
                    End If
                End If

                foundFirstVisibleHeader = True

                ' Every field of rcNew is reassigned for each header, so the in-place changes
                ' below never carry over to the next header.
                rcNew.Y = Me.Rect.Top
                rcNew.Height = Me.Rect.Height

                ' Width is the header extent minus its row selector part. Example: extent 120
                ' and row selector 20 give a 100-pixel cell. When auto-preview is enabled the
                ' height is reduced by the preview height.
                rcNew.X = vh.Header.GetOnScreenOrigin(colScrollRegion, False)

                ' fall through and add the child elements
                '
                rcNew.Width = vh.Header.Extent - vh.Header.RowSelectorExtent

                ' Check the Row.AutoPreviewEnabled before
                ' reducing the height of the cell. If the
                ' row is being displayed as a card in the 
                ' MergedLabels or SeparateLabels mode, the
                ' autopreview will be displayed in the card
                ' area, not the cell area
                '
                If row.AutoPreviewEnabled Then

                    ' Use AutoPreviewHeight, since the
                    ' auto-preview height is calculated based on the actual
                    ' auto-preview text and descriptor.
                    '
                    rcNew.Height -= row.AutoPreviewHeight
                End If

                ' Handle group columns
                If vh.Header.IsGroup Then

                    ' Get the cells in the group
                    Dim cols As GroupColumnsCollection = vh.Header.Group.Columns

                    ' If the group is not hidden then 
                    ' add the group's child elements
                    '
                    If Not cols Is Nothing Then

                        ' Add each cell in the group
                        '
                        Dim j As Integer
                        ' Example: a group at X=50, Width=200 and a column with RelativeOrigin
                        ' 80 start the column at X=130.
                        For j = 0 To cols.Count - 1

                            Dim col As UltraGridColumn = cols(j)

                            ' Start with the rect for the group cell
                            '
                            Dim rcColumn As Rectangle = rcNew

                            ' Compensate the left origin for each descendent.
                            rcColumn.X += col.RelativeOrigin
                            rcColumn.Width -= col.RelativeOrigin

                            ' If the group is the first item and the column is not the first item
                            ' then subtract out the row selector width here so it gets positioned
                            ' in the right place.
                            '
                            If vh.Header.FirstItem AndAlso Not col.FirstItem Then
                                rcColumn.X -= rowSelectorExtent
                            End If

                            ' Make the width of the last item in the level extend all the way to the right
                            ' engulfing any stray gaps.
                            '
                            If col.LastItemInLevel Then
                                ' Example: group right edge 250 and column left 130 give width
                                ' 120, however wide the column's own width is.
                                rcColumn.Width = rcNew.Right - rcColumn.Left
                            Else
                                rcColumn.Width = col.GetActualWidth()
                            End If

                            ' Only the first item in a level of the first header stays
                            ' unshifted; it is the band's left edge.
                            If mergeableCellBordersBetweenCells AndAlso _
                                (Not vh.Header.FirstItem OrElse Not col.FirstItemInLevel) Then

                                ' Since merging of adjacent borders is happening between cells, 
                                ' bump the left by 1 so that it will be drawn at the same spot 
                                ' as the right border of cell before it which can vary depending 
                                ' on the header row alignment. Do not do this for the column/cell 
                                ' at the start of the band (i.e. do not do it only when it's the 
                                ' first header and it's a level 0 item.
                                ' 
                                rcColumn.X -= 1
                                ' Moving left by 1 and growing by 1 keeps the right edge in
                                ' place. Example: X=130, Width=120 becomes X=129, Width=121.
                                rcColumn.Width += 1
                            End If

                            Me.AddElementHelper(oldList, GetType(CellUIElement), rcColumn, rcClip, _
                                row, col, isPreviouslyPositionedRow, _
                                activeRowStatusChanged, mergeableCellBordersBetweenRows)
                        Next j
                    End If
                Else
                    ' Make sure the cell rect's width includes the
                    ' group border now that we no longer draw both
                    ' the right and left cell borders
                    '
                    If mergeableCellBordersBetweenCells AndAlso _
                    (Not TypeOf row.Layout.Grid Is UltraGrid OrElse Not vh.Header.FirstItem) Then

                        ' Since merging of adjacent borders is happening between cells,
                        ' bump the left by 1 so that it will be drawn at the same spot
                        ' as the right border of cell before it which can vary depending
                        ' on the header row alignment. Do not do this for the column/cell
                        ' at the start of the band (i.e. do not do it only when it's the
                        ' first header and it's a level 0 item.
                        '
                        rcNew.X -= 1
                        ' For an UltraGrid the first header keeps its left edge. For any other
                        ' grid type every non-group cell moves one pixel left.
                        rcNew.Width += 1
                    End If

                    AddElementHelper(oldList, GetType(CellUIElement), rcNew, rcClip, _
                        row, vh.Header.Column, isPreviouslyPositionedRow, _
                        activeRowStatusChanged, mergeableCellBordersBetweenRows)
                End If
            End If
        Next i

        ' Check Row.AutoPreviewEnabled before 
        ' adding the autopreview text element. 
        ' The autopreview element may not 
        ' necessarily be in the cell area 
        ' (i.e. for card rows)

        Dim autoPreviewRect As Rectangle
        Dim autoPreviewTop As Integer

        If row.AutoPreviewEnabled Then

            ' The preview is placed against the bottom of this element's full rect, not the
            ' reduced cell height.
            autoPreviewRect = Me.rectValue
            ' Only add the autopreview text if there is room
            '
            If autoPreviewRect.Height > 0 AndAlso row.AutoPreviewHeight > 0 Then
                ' The autopreview element is positioned at the bottom of the
                ' row's area instead of the bottom of the cell.
                '
                autoPreviewTop = autoPreviewRect.Bottom - row.AutoPreviewHeight - 1

                ' Example: Bottom=300 and AutoPreviewHeight=40 give Y=259 and Height=41,
                ' ending at 300. With mergeable borders this becomes Y=258, Height=42,
                ' overlapping the border above by one pixel.
                autoPreviewRect.Height = row.AutoPreviewHeight + 1
                autoPreviewRect.Y = autoPreviewTop

                If Me.Row.Layout.CanMergeAdjacentBorders(Me.BorderStyle) Then
                    autoPreviewRect.Y -= 1
                    autoPreviewRect.Height += 1
                End If

                ' The preview has no column; AddElementHelper's preview branch does not use
                ' one.
                Me.AddElementHelper(oldList, GetType(RowAutoPreviewUIElement), autoPreviewRect, rcClip, _
                    row, Nothing, isPreviouslyPositionedRow, _
                    activeRowStatusChanged, mergeableCellBordersBetweenRows)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Elements whose rect misses the clip rect are skipped entirely. sameRow is ByRef down to
    ''' GetCellElement, so once it is cleared the caller's isPreviouslyPositionedRow stays False
    ''' for the rest of the pass.
    ''' </summary>
    Private Sub AddElementHelper(ByVal oldList As UIElementsCollection, _
        ByVal type As System.Type, _
        ByVal rcElement As Rectangle, _
        ByVal rcClip As Rectangle, _
        ByVal row As UltraGridRow, _
        ByVal column As UltraGridColumn, _
        ByRef sameRow As Boolean, _
        ByVal activeRowStatusChanged As Boolean, _
    ByVal mergeableCellBordersBetweenRows As Boolean)
        ' Make sure we need to draw the element (it intersects the clipping rect)
        '
        If rcElement.IntersectsWith(rcClip) = False Then Return

        ' Get a reference to the element in the old list if
        ' we can find it and also to the one with the same
        ' row if we are replicating the element list instead
        ' of creating it from scratch
        '
        Dim newElement As UIElement = Nothing

        If GetType(CellUIElement) Is type Then

            ' If there is no associated column, get out of here
            '
            If column Is Nothing Then
                Return
            End If

            ' Row-border, level and spacing adjustments come first; the merge offsets below
            ' are applied to the already adjusted rect.
            column.AdjustForRowBorders(rcElement)
            column.AdjustForCellLevel(rcElement, row)
            column.AdjustForCellSpacing(rcElement)

            If mergeableCellBordersBetweenRows Then
                ' Only level-0 cells of a row with no spacing before or after move up one
                ' pixel to share the border of the row above.
                If column.Level = 0 AndAlso row.RowSpacingBeforeResolved < 1 AndAlso row.RowSpacingAfterResolved < 1 Then
                    rcElement.Y -= 1
                    rcElement.Height += 1
                End If

                ' The first cell in a level moves one pixel left onto the row selector's
                ' border, but only when row selectors exist and the column is ungrouped or in
                ' the first group.
                If column.FirstItemInLevel AndAlso column.Band.RowSelectorExtent > 0 Then
                    If column.Group Is Nothing OrElse column.Group.FirstItem Then
                        rcElement.X -= 1
                        rcElement.Width += 1
                    End If
                End If
            End If

            ' A cell is disabled if either the row's resolved activation for the column or an
            ' existing cell's resolved activation is Disabled.
            newElement = Me.GetCellElement(oldList, rcElement, row, column, sameRow, activeRowStatusChanged)

            ' This is the same element code that is used to set the enabled 
            ' status shown at the bottom of CellUIElement.PositionChildElements.
            ' See the comment at that location for information about why this 
            ' code is necessary.
            '
            If (Activation.Disabled = Me.Row.GetResolvedCellActivation(column)) OrElse _
                (row IsNot Nothing AndAlso row.HasCell(column) AndAlso (Activation.Disabled = row.Cells(column).ActivationResolved)) Then

                newElement.Enabled = False
            Else

                newElement.Enabled = True

            End If
        ElseIf GetType(RowAutoPreviewUIElement) Is type Then

            ' If there is no associated row, get out of here
            ' 
            If row Is Nothing Then
                Return
            End If

            ' Make sure the position doesn't inadvertently
            ' end up being higher than the bottom of the clip
            ' region, but don't make the rectangle exceed the bounds
            ' of the original cell, which can happen if "clumping" occurs
            '
            rcElement.Width = Math.Max(rcElement.Right, rcElement.Left + 1) - rcElement.X
            ' Width and height are kept at least 1. Example: X=10 with Right=8 gives width 1;
            ' a positive width is unchanged.
            rcElement.Height = Math.Max(rcElement.Bottom, rcElement.Top + 1) - rcElement.Y

            If newElement Is Nothing Then
                newElement = New RowAutoPreviewUIElement(Me, rcElement)
            Else
                newElement.Rect = rcElement
            End If
        End If

        ' Add the new or reused element to the collection
        '
        If Not newElement Is Nothing Then
            Me.ChildElements.Add(newElement)
        End If
    End Sub

    ''' <summary>
    ''' Search order: with sameRow, the cell for the same column, then the last old cell;
    ''' without it, the cell for the same column anywhere, then the last old cell seen;
    ''' otherwise a new cell. Each taken element is removed from oldList.
    ''' </summary>
    Private Function GetCellElement(ByVal oldList As UIElementsCollection, _
            ByVal rcElement As Rectangle, _
            ByVal row As UltraGridRow, _
            ByVal column As UltraGridColumn, _
            ByRef sameRow As Boolean, _
            ByVal activeRowStatusChanged As Boolean) As CellUIElement

        Dim element As CellUIElement = Nothing
        Dim cell As CellUIElement

        ' First try to find one that contains the correct row and column
        '
        If sameRow Then
            ' With nothing to reuse, the by-column fast path is turned off for this and later
            ' calls in the pass.
            If oldList Is Nothing OrElse oldList.Count < 1 Then
                sameRow = False
            Else
                Dim i As Integer
                For i = 0 To oldList.Count - 1
                    cell = TryCast(oldList(i), CellUIElement)
                    ' Look for a matching column in the current row instead of
                    ' just returning the element just because its column matches
                    ' regardless of what row it is on.
                    '
                    If cell IsNot Nothing AndAlso column Is cell.Column Then
                        If cell.Row IsNot row Then
                            ' A column match on a different row shows that the old list
                            ' belongs to another row, so this and later calls use the general
                            ' search.
                            sameRow = False
                            Exit For
                        End If
                        element = cell
                        oldList(i) = Nothing
                        Exit For
                    End If
                Next i
            End If
        End If

        If Not element Is Nothing Then

            Dim oldRect As Rectangle = element.Rect

            ' If the rects are the same size then just "slide" the element
            ' to where it belongs
            '
            If Not activeRowStatusChanged AndAlso oldRect.Size = rcElement.Size AndAlso element.VerifiedCellChildElementsCacheVersion = (row.Band.Layout.CellChildElementsCacheVersion + column.CellChildElementsCacheVersion) Then
                element.Offset(rcElement.Left - oldRect.Left, rcElement.Top - oldRect.Top, True)
            Else
                element.Rect = rcElement
            End If
        Else
            If sameRow Then
                ' Didn't find it because we need to create a new one
                ' or we were going through the cells in the current
                ' row, and we could not find the cell for the current
                ' column, so grab the last one in this row.
                '
                Dim i As Integer
                ' When sameRow is still True here, oldList was found non-empty above.
                For i = oldList.Count - 1 To 0 Step -1
                    cell = TryCast(oldList(i), CellUIElement)
                    If cell IsNot Nothing Then
                        element = cell
                        oldList(i) = Nothing
                        Exit For
                    End If
                Next i

            Else
                Dim index As Int32 = -1
                Dim i As Integer
                For i = 0 To oldList.Count - 1
                    cell = TryCast(oldList(i), CellUIElement)
                    If cell IsNot Nothing Then
                        index = i
                        If cell.Column Is column Then
                            element = cell
                            oldList(i) = Nothing
                            Exit For

                        End If
                    End If
                Next i

                ' With no column match, index holds the last CellUIElement seen, because the
                ' loop only exits early on a match.
                If element Is Nothing AndAlso index >= 0 Then
                    element = TryCast(oldList(index), CellUIElement)
                    oldList(index) = Nothing
                End If
            End If

            If element Is Nothing Then
                element = New CellUIElement(Me)
            End If

            ' Only elements taken by the fallback searches or newly created are rebound to the
            ' column; a by-column match already shows it.
            element.InitializeCell(column)
            element.Rect = rcElement
        End If

        Return element
    End Function

    ''' <summary>
    ''' Card cells are stacked top to bottom in OrderedHeaders order, each CardCellHeight tall.
    ''' Example: heights 20, 20, 30 give tops Rect.Top+0, +20 and +40. Hidden or non-displayed
    ''' columns take no space.
    ''' </summary>
    Private Sub PositionChildElementsForCard()

        Dim colScrollRegion As ColScrollRegion = _
            DirectCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement).ColScrollRegion

        Dim rcNew As Rectangle

        Dim row As UltraGridRow = Me.Row
        Dim band As UltraGridBand = row.Band

        ' Blank out the array of cells
        Dim oldList As UIElementsCollection = Me.ChildElements
        Me.childElementsCollection = Nothing

        ' Is cell spacing of 0 and between-cell borders set to
        ' be merged?
        '
        Dim mergeBetweenCells As Boolean = (band.CellSpacingResolved = 0 AndAlso row.Layout.CanMergeAdjacentBorders(band.BorderStyleCellResolved))

        ' We have to take into account the borders that get drawn in the card area as well
        ' and if the merge adjacent borders is true for those borders then we need set overlap
        ' top to true which will result in the card header getting overlapped with the top card area
        ' border. When the row borders are not merged, use the cell borders unless the cards are
        ' spaced out horizontally with merged labels.
        '
        Dim overlapTop As Boolean
        ' If row borders do not merge, the top overlap follows the cell borders, except when
        ' cards are spaced horizontally with merged labels. If row borders merge, it follows
        ' the row border style.
        If row.Layout.CanMergeAdjacentBorders(band.BorderStyleRowResolved) = False Then
            If band.CardSpacingHorizontal <> 0 AndAlso band.CardSettings.Style = CardStyle.MergedLabels Then
                overlapTop = False
            Else
                overlapTop = band.CellSpacingResolved = 0 AndAlso row.Layout.CanMergeAdjacentBorders(band.BorderStyleCellResolved)
            End If
        Else
            overlapTop = band.CellSpacingResolved = 0 AndAlso row.Layout.CanMergeAdjacentBorders(band.BorderStyleRowResolved)
        End If

        ' If we have merged row borders then set the overlapBottom param to true
        '
        Dim overlapBottom As Boolean = (band.CellSpacingResolved = 0 AndAlso row.Layout.CanMergeAdjacentBorders(band.BorderStyleRowResolved))

        ' isLastItem compares the header, so every column of the last displayable group gets
        ' the bottom extension.
        Dim lastDisplayableHeader As HeaderBase = band.GetLastDisplayableCardLabel(Me.Row)

        Dim isFirstCardLabel As Boolean = True

        ' keep a running total of the number of pixels we have placed the card
        ' cells from after the card label.
        '
        Dim cardCellTop As Integer = 0
        Dim header As HeaderBase = Nothing
        Dim column As UltraGridColumn = Nothing

        ' Go through all ordered headers
        '
        Dim i As Integer
        For i = 0 To band.OrderedHeaders.Count - 1

            header = band.OrderedHeaders(i)

            If header IsNot Nothing AndAlso header.Hidden = False Then

                ' Handle group columns
                If header.IsGroup Then

                    ' Get the cells in the group
                    Dim cols As GroupColumnsCollection = header.Group.Columns

                    If cols IsNot Nothing Then

                        ' Add each cell in the group
                        '
                        Dim j As Integer
                        For j = 0 To cols.Count - 1

                            column = cols(j)

                            ' If the column is hidden skip to the next one
                            '
                            If column.Header.Hidden Then
                                Continue For
                            End If

                            ' Check the column's CellValueVisibleInCard to see if we
                            ' should show the cell in the card.
                            '
                            If Not column.ShouldCellValueBeDisplayedInCard(Me.Row) Then

                                Continue For
                            End If

                            ' start with the rect inside the borders
                            '
                            rcNew = Me.RectInsideBorders
                            rcNew.Y = Me.Rect.Top + cardCellTop

                            rcNew.Height = column.CardCellHeight

                            cardCellTop += rcNew.Height

                            Me.AddCardCellHelper(oldList, rcNew, row, band, column, mergeBetweenCells, _
                                overlapTop, overlapBottom, isFirstCardLabel, header.Equals(lastDisplayableHeader))
                            ' The flag is cleared even when AddCardCellHelper skipped the cell
                            ' for clipping, so only the first qualifying column is treated as
                            ' first.
                            isFirstCardLabel = False
                        Next j
                    End If
                Else
                    ' Check the column's CellValueVisibleInCard to see if we
                    ' should show the cell in the card.
                    '
                    If Not header.Column.ShouldCellValueBeDisplayedInCard(Me.Row) Then

                        Continue For
                    End If

                    rcNew = Me.RectInsideBorders
                    rcNew.Y = Me.Rect.Top + cardCellTop

                    rcNew.Height = header.Column.CardCellHeight

                    cardCellTop += rcNew.Height

                    Me.AddCardCellHelper(oldList, rcNew, row, band, header.Column, mergeBetweenCells, _
                        overlapTop, overlapBottom, isFirstCardLabel, header.Equals(lastDisplayableHeader))
                    isFirstCardLabel = False
                End If
            End If
        Next i

    End Sub

    Private Sub AddCardCellHelper(ByVal oldElements As UIElementsCollection, ByVal rcElement As Rectangle, ByVal row As UltraGridRow, ByVal band As UltraGridBand, ByVal column As UltraGridColumn, ByVal overlapTopCellBorder As Boolean, ByVal overlapLeftRightCellBorder As Boolean, ByVal overlapBottomCellBorder As Boolean, ByVal isFirstItem As Boolean, ByVal isLastItem As Boolean)

        ' Only create card cell elements if they intersect the clipping rectangle
        '
        If rcElement.IntersectsWith(Me.rectValue) = False Then
            Return
        End If

        column.AdjustForCellSpacing(rcElement)

        Me.AdjustElementRectForBorderOverlap(rcElement, row, band, overlapTopCellBorder, _
            overlapLeftRightCellBorder, overlapBottomCellBorder, isFirstItem, isLastItem)

        ' Card cells are reused by type only, with no column matching; InitializeCell rebinds
        ' each one.
        Dim newElement As CellUIElement = DirectCast(UIElement.ExtractExistingElement(oldElements, GetType(CellUIElement), True), CellUIElement)

        If newElement Is Nothing Then
            newElement = New CellUIElement(Me)
        End If

        newElement.InitializeCell(column)
        newElement.Rect = rcElement

        If (row.GetResolvedCellActivation(column) = Activation.Disabled) OrElse _
            (row IsNot Nothing AndAlso row.HasCell(column) AndAlso (Activation.Disabled = row.Cells(column).ActivationResolved)) Then
            newElement.Enabled = False
        Else
            newElement.Enabled = True
        End If

        Me.ChildElements.Add(newElement)
    End Sub

    ''' <summary>
    ''' Each rule grows the rect by one pixel so adjacent borders draw once: upward for the top,
    ''' leftward or rightward for the sides, downward for the last item.
    ''' </summary>
    Private Sub AdjustElementRectForBorderOverlap(ByRef rcElement As Rectangle, ByVal row As UltraGridRow, ByVal band As UltraGridBand, ByVal overlapTopCellBorder As Boolean, ByVal overlapLeftRightCellBorder As Boolean, ByVal overlapBottomCellBorder As Boolean, _
        ByVal isFirstItem As Boolean, ByVal isLastItem As Boolean)

        ' Merge the card area border with the inner label or cell borders
        ' in some instances instead of merging it with the header borders
        ' and row borders. This is done particularly so we
        ' are able to support negative card area spacing.
        '
        Dim mergeRowBorders As Boolean = band.Layout.CanMergeAdjacentBorders(band.BorderStyleRowResolved)
        Dim mergeCardAreaBorders As Boolean = band.Layout.CanMergeAdjacentBorders(band.BorderStyleCardAreaResolved)
        Dim mergeHeaderBorders As Boolean = band.Layout.CanMergeAdjacentBorders(band.BorderStyleHeaderResolved)

        Dim showCardLabel As Boolean = band.CardSettings.ShowCaption
        Dim mergedLabels As Boolean = band.CardSettings.Style = CardStyle.MergedLabels

        Dim isFirstCardAreaRow As Boolean = Me.InFirstCardAreaRow

        If overlapTopCellBorder Then

            If Not isFirstItem Then
                ' Bump the rect up so the top border overlaps the border
                ' of the item above it
                '
                rcElement.Y -= 1
                rcElement.Height += 1
            ElseIf Not showCardLabel Then

                ' When there is no card area spacing, we need to readjust the rect
                ' because the cells don't have a top margin
                '
                If isFirstCardAreaRow AndAlso Not mergeRowBorders AndAlso Not mergeCardAreaBorders _
                    AndAlso (Not mergeHeaderBorders OrElse Not band.HeaderVisible) Then
                    ' Leave the rect as it is.
                ElseIf (isFirstCardAreaRow AndAlso band.HeaderVisible AndAlso mergeHeaderBorders AndAlso Not mergeRowBorders AndAlso Not mergeCardAreaBorders AndAlso band.CardSpacingVertical <> 0) OrElse (Not showCardLabel AndAlso Not mergeRowBorders AndAlso band.CardSpacingVertical <> 0) Then
                    ' The card area spacing separates the cell from the border above it.
                Else
                    ' Bump the rect up because the cells don't have a top
                    ' margin
                    '
                    rcElement.Y -= 1
                    rcElement.Height += 1
                End If
            End If
        End If

        If overlapLeftRightCellBorder Then

            If mergedLabels OrElse mergeHeaderBorders Then
                ' bump the element rect to accommodate the overlapped border
                '
                rcElement.X -= 1
                rcElement.Width += 1
            End If

            If Me.InLastCardAreaCol Then
                ' AndAlso binds tighter: row borders merging, or card area borders merging
                ' with zero horizontal card spacing.
                If mergeRowBorders OrElse mergeCardAreaBorders AndAlso band.CardSpacingHorizontal = 0 Then

                    rcElement.Width += 1
                End If
            ElseIf mergeRowBorders Then

                rcElement.Width += 1
            ElseIf Not mergedLabels AndAlso Not mergeCardAreaBorders Then

                If mergeHeaderBorders AndAlso band.CardSpacingHorizontal = 0 Then

                    rcElement.Width += 1
                End If
            End If
        End If

        If overlapBottomCellBorder Then
            If isLastItem Then
                ' Example: the last cell at Height=20 becomes 21 and overlaps the row's bottom
                ' border.
                rcElement.Height += 1
            End If
        End If

    End Sub

#End Region

#Region "InitAppearance"

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.Row.ResolveAppearance(appearance, requestedProps)
    End Sub

#End Region

#Region "BorderStyle"

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            If Me.Row.IsCard Then
                ' Card rows draw no border on the cell area.
                Return UIElementBorderStyle.None
            Else
                Return Me.Row.Band.BorderStyleRowResolved
            End If
        End Get
    End Property

#End Region

#Region "DrawsFocusRect"

    Protected Overrides ReadOnly Property DrawsFocusRect() As Boolean
        Get

            ' A focus rect is drawn only for the active row when no cell is active, and only
            ' in the grid's active row and column scroll regions.
            Dim row As UltraGridRow = Me.Row

            ' If the row is not active or a cell
            ' has the focus then get out of here
            '
            If Not row.IsActiveRow OrElse Not row.Band.Layout.ActiveCell Is Nothing Then
                Return False
            End If


            ' Make sure the active element is part of the row's rowscrollregion
            ' and colscrollregion. This is necessary for "in scroll window" refresh
            '
            Dim rsr As RowScrollRegion = TryCast(Me.GetContext(GetType(RowScrollRegion)), RowScrollRegion)
            Dim csr As ColScrollRegion = TryCast(Me.GetContext(GetType(ColScrollRegion)), ColScrollRegion)

            If Not rsr Is row.Layout.Grid.ActiveRowScrollRegion OrElse Not csr Is row.Layout.Grid.ActiveColScrollRegion Then
                Return False
            End If

            Return True

        End Get
    End Property

#End Region

#Region "BorderSides"

    Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
        Get
            Return Border3DSide.Bottom Or Border3DSide.Top Or Border3DSide.Left Or Border3DSide.Right Or Border3DSide.Middle
        End Get
    End Property

#End Region

#Region "DrawBackColor"

    ' Overrode DrawBackColor and DrawImageBackground. We don't want to draw the band's
    ' background color when the row is a card. If the row style is set to CardSpacing,
    ' then all the space in that row that's going to show would be card spacing so showing
    ' the column background color is not desirable.
    '
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        If Me.Row.IsCard = True Then
            Return
        End If
        MyBase.DrawBackColor(drawParams)
    End Sub

#End Region

#Region "DrawImageBackground"

    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        If Me.Row.IsCard = True Then
            Return
        End If
        MyBase.DrawImageBackground(drawParams)
    End Sub

#End Region

#Region "Member Variables"

    ' An optimization for adding cell elements when a row with no previous siblings
    ' is added to avoid exhaustively going through a list of thousands of elements.
    ' If we know the previous row, then if the rows are the same then we don't have
    ' to go through the list of elements (unless the active row changes).
    '
    Private previousRow As UltraGridRow = Nothing
    Private wasActiveRow As Boolean = False
    Private wasSelectedRow As Boolean = False

#End Region

#Region "Adjustable Methods"

#Region "Adjustable"
    ''' <summary>
    ''' A row can be resized here only if it is not fixed height and row sizing is not limited
    ''' to the row selectors.
    ''' </summary>
    Public Overrides ReadOnly Property Adjustable() As Boolean
        Get
            ' If the row cannot be resized then return false;
            '
            Dim row As UltraGridRow = Me.Row
            Dim band As UltraGridBand = row.Band

            ' Only check if current row is fixed
            ' and band row sizing is set to RowSelectors only
            '
            Return Not row.IsFixedHeight AndAlso band.RowSizingAreaResolved <> RowSizingArea.RowSelectorsOnly

        End Get
    End Property
#End Region

#Region "GetAdjustableCursor"
    Public Overrides Function GetAdjustableCursor(ByVal point As Point) As System.Windows.Forms.Cursor

        If Me.SupportsUpDownAdjustments Then
            Return Cursors.SizeNS
        End If

        Return Nothing
    End Function
#End Region

#Region "GetAdjustmentRange"
    Public Overrides Sub GetAdjustmentRange(ByVal point As Point, ByRef range As UIElementAdjustmentRangeParams)
        MyBase.GetAdjustmentRange(point, range)

        ' Only calculate the adjustment range if support up down adjustments
        '
        If Me.SupportsUpDownAdjustments = False Then
            Return
        End If

        Dim row As UltraGridRow = Me.Row
        Dim band As UltraGridBand = Me.Row.Band

        If row Is Nothing OrElse band Is Nothing Then
            Return
        End If

        ' If the band is not row sizing fixed then calculate the range, otherwise
        ' get out
        '
        If band.IsRowSizingFixed Then
            Return
        End If

        ' Both ancestors must exist; their rects bound the adjustment.
        Dim dataAreaRect As Rectangle = MyBase.GetAncestor(GetType(DataAreaUIElement)).Rect
        Dim regionIntersectRect As Rectangle = MyBase.GetAncestor(GetType(RowColRegionIntersectionUIElement)).Rect


        Dim minRowHeight As Int32 = row.MinRowHeight

        ' Example: Top=100, Height=60, minRowHeight=20 and region bottom 500 give maxDeltaUp =
        ' -min(400, 40) = -40. maxDeltaDown = max(0, 500-160-1) = 339.
        If Me.Rect.Height > minRowHeight Then
            range.maxDeltaUp = -Math.Min(regionIntersectRect.Bottom - Me.Rect.Top, Me.Rect.Height - minRowHeight)
        Else
            range.maxDeltaUp = 0
        End If

        ' Allow the row to be sized all the way to the bottom of
        ' the grid area
        '
        range.maxDeltaDown = Math.Max(0, regionIntersectRect.Bottom - Me.Rect.Bottom - 1)

        ' The adjustment bar spans the full width of the data area.
        range.upDownAdjustmentBar.X = dataAreaRect.Left
        range.upDownAdjustmentBar.Width = dataAreaRect.Width

    End Sub
#End Region

#Region "ApplyAdjustment"
    Public Overrides Sub ApplyAdjustment(ByVal delta As Point)
        Dim row As UltraGridRow = Me.Row

        If delta.Y <> 0 Then

            ' Example: BaseHeight 40 and delta.Y of -10 request a base height of 30.
            Dim baseHeight As Int32 = row.BaseHeight + delta.Y

            If Not Me.Row.Layout.ActiveCell Is Nothing AndAlso Me.Row.Layout.ActiveCell.IsInEditMode Then
                Me.Row.Layout.ActiveCell.ExitEditMode()
            End If

            ' Always synchronize when resizing rows.
            '
            row.Band.ResizeRow(row, baseHeight, True)

            ' Scroll the row into view so that the scroll position and the origins of the
            ' UIElements are updated properly. We want to respect the other rows and bump
            ' this one row up instead of bumping the other rows up.
            '
            Dim rowScrollReg As RowScrollRegion = CType(Me.Parent.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)
            If Not rowScrollReg Is Nothing Then
                rowScrollReg.ScrollRowIntoView(row)
            End If
        End If

    End Sub
#End Region

#End Region

#Region "InFirstCardAreaRow / InLastCardAreaCol"

    ''' <summary>
    ''' Both flags default to False and are only read by AdjustElementRectForBorderOverlap, so
    ''' they must be set before a card row is positioned.
    ''' </summary>
    Friend Property InFirstCardAreaRow() As Boolean
        Get
            Return Me.inFirstCardAreaRowValue
        End Get
        Set(ByVal Value As Boolean)
            Me.inFirstCardAreaRowValue = Value
        End Set
    End Property


    Friend Property InLastCardAreaCol() As Boolean
        Get
            Return Me.inLastCardAreaColValue
        End Get
        Set(ByVal Value As Boolean)
            Me.inLastCardAreaColValue = Value
        End Set
    End Property

#End Region

#Region "Private Variables"


    Private inFirstCardAreaRowValue As Boolean = False
    Private inLastCardAreaColValue As Boolean = False

#End Region
End Class
#End Region
