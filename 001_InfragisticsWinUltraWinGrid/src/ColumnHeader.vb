' Binds a grid header to one UltraGridColumn and answers most header questions by delegating to
' that column or its band: caption, size, origin, visibility, synchronization slots, drag-and-drop
' rules and selection ranges. Changes raised by the column arrive through the handler attached in
' the constructor and are re-raised as Header changes. A filter button click makes the grid's
' shared FilterDropDown use a RowFilterDropDownOwner, fills it, and fires BeforeRowFilterDropDown
' before dropping it. When an item is committed, the owner turns it into conditions on the chosen
' ColumnFiltersCollection and then rebuilds the visible rows of the active row scroll region. The
' visible position is read from the column once it is attached to a band; until then it comes from
' the locally stored visiblePos.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Runtime.Serialization
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' Class used in the <see cref="Selected"/> collection as well as collection of headers in the grid.
''' </summary>
''' <seealso cref="Selected"/>
''' <seealso cref="SelectedHeadersCollection"/>
<Serializable()>
Partial Public NotInheritable Class ColumnHeader
    Inherits HeaderBase
    Implements ISerializable

    ''' <summary>
    ''' The column this header stands for. It is null only after deserialization and before
    ''' InitColumn, so members that guard against null can run in that window.
    ''' </summary>
    Private headerColumn As UltraGridColumn = Nothing

    ''' <exclude />
    Friend Sub New(col As UltraGridColumn)
        ' Sets visiblePos to -1, meaning no position stored yet, and subscribes to the column's
        ' SubObjectPropChanged so that column changes flow into OnSubObjectPropChanged below.
        Me.headerColumn = col

        Me.visiblePos = -1

        If Me.headerColumn IsNot Nothing Then
            AddHandler DirectCast(Me.headerColumn, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
        End If
    End Sub

    ''' <summary>
    ''' Deserialization path: no column is known yet, so no handler is attached here. InitColumn
    ''' supplies the column later.
    ''' </summary>
    Private Sub New(info As SerializationInfo, context As StreamingContext)
        Me.visiblePos = -1

        Me.DeserializeHelper(info, context)
    End Sub

    ''' <exclude/>
    Protected Overrides Sub OnSubObjectPropChanged(propChange As PropChangeInfo)
        ' Changes from the owning column are re-raised as a Header change that wraps the original
        ' notification. Changes from any other sub-object follow the base handling.
        If propChange.Source Is Me.headerColumn Then
            ' ColumnUIElement shows a tool tip when the header text is truncated. To do that
            ' it notifies on the UltraGridColumn with the Header property id. That notification
            ' should not cause dirtying of the grid metrics, so it is not passed on.
            '
            If TypeOf propChange.PropId Is PropertyIds AndAlso CType(propChange.PropId, PropertyIds) = PropertyIds.Header Then
                Return
            End If

            Me.NotifyPropChange(PropertyIds.Header, propChange)
        Else
            MyBase.OnSubObjectPropChanged(propChange)
        End If
    End Sub

    ' The default header caption is the column's key.
    '
    Friend Overrides ReadOnly Property DefaultHeaderCaption As String
        Get
            ' Falls back to an empty caption while no column is attached.
            Return If(Me.headerColumn Is Nothing, String.Empty, Me.headerColumn.Key)
        End Get
    End Property

    ''' <summary>
    ''' Returns the band to which the header belongs.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overrides ReadOnly Property Band As UltraGridBand
        Get
            ' Without a column the header cannot resolve a band. Callers such as Draggable rely on
            ' this returning null.
            If Me.headerColumn Is Nothing Then
                Return Nothing
            End If

            Return Me.headerColumn.Band
        End Get
    End Property

    ''' <exclude/>
    Protected Friend Overrides ReadOnly Property Draggable As Boolean
        Get
            ' Decides whether a drag may start. Any moving mode other than NotAllowed allows it.
            ' Under NotAllowed, a drag is allowed in design mode, or at run time only when the
            ' layout's element tree has a GroupByBoxUIElement and the column resolves AllowGroupBy
            ' to True, so the header can still be dropped into the group-by box.
            If Me.Band Is Nothing OrElse Me.Column Is Nothing Then
                Return False
            End If

            If AllowColMoving.NotAllowed <> Me.Band.AllowColMovingResolved Then
                Return True
            End If

            ' When AllowColMoving is set to NotAllowed, we only display headers
            ' for sorting or to show the group by box. In that case we don't
            ' want to be able to drag the columns for moving, but we should
            ' be able to allow dragging into the GroupByBox.
            '
            If Me.Band.Layout Is Nothing OrElse Me.Band.Layout.Grid Is Nothing Then
                Return False
            End If

            If Me.Band.Layout.Grid.DesignMode Then
                Return True
            End If

            ' The group-by box is found by searching the layout's UI element tree. If the layout
            ' has no element yet, elem stays null and the drag is refused.
            Dim elem As UIElement = Me.Column.Layout.UIElement

            If elem IsNot Nothing Then
                elem = elem.GetDescendant(GetType(GroupByBoxUIElement))
            End If

            If elem IsNot Nothing AndAlso Me.Column.AllowGroupByResolved = DefaultableBoolean.True Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Attaches the column after deserialization and creates its appearance holder. This must run
    ''' before members that dereference headerColumn without a null check, such as Hidden or
    ''' RowSelectorExtent.
    ''' </summary>
    Friend Sub InitColumn(col As UltraGridColumn)
        Me.headerColumn = col
        ' Create an AppearanceHolder for the Column Appearance and add it to the AppearancesCollection.
        Me.InitAppearanceHolder()
    End Sub

    ''' <summary>
    ''' Range selection of column headers keeps its pivot per column scroll region, not per row
    ''' scroll region. CalcSelectionRange reads it from ActiveColScrollRegion.
    ''' </summary>
    Friend Overrides ReadOnly Property PivotOnRowScrollRegion As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overrides ReadOnly Property PivotOnColScrollRegion As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Returns the group to which the header's column belongs; returns a null reference if
    ''' the column is not in a group.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overrides ReadOnly Property Group As UltraGridGroup
        Get
            ' The header's group is always the column's group. A null column gives no group.
            If Me.headerColumn IsNot Nothing Then
                Return Me.headerColumn.Group
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The header is wider than its column by the row selector extent when it is the first item.
    ''' Example: column extent 100 with a 20 px row selector gives 120. Any other header gets 100.
    ''' </summary>
    Friend Overrides ReadOnly Property Extent As Integer
        Get
            If Me.headerColumn Is Nothing Then
                Return 0
            End If

            Return Me.headerColumn.Extent + Me.RowSelectorExtent
        End Get
    End Property

    ''' <summary>
    ''' Row selector width is charged only to the first header on the left: this header must be the
    ''' first item, and its column must have no group or its group must itself be the first item.
    ''' Every other header gets 0.
    ''' </summary>
    Friend Overrides ReadOnly Property RowSelectorExtent As Integer
        Get
            If Me.FirstItem Then
                ' if this header represents the first (leftmost) column of the group
                ' then look at the group's first item
                '
                If Me.headerColumn.Group Is Nothing OrElse Me.headerColumn.Group.FirstItem Then
                    Return Me.Band.RowSelectorExtent
                End If
            End If

            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Width always comes from the column. The flag is passed through to control whether a width
    ''' set during dragging is ignored.
    ''' </summary>
    Friend Overrides Function GetActualWidth(ignoreDraggingWidth As Boolean) As Integer
        Return Me.Column.GetActualWidth(ignoreDraggingWidth)
    End Function

    ''' <summary>
    ''' Returns the unresolved height of the header's column.
    ''' </summary>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Overrides ReadOnly Property Height As Integer
        Get
            ' Splits the band's header height over the display levels. Example: 61 px over 3
            ' levels gives 61 \ 3 = 20 for levels 0 and 1, and 61 - 40 = 21 for the last level.
            ' Integer division leaves any remainder to the bottom level, so the level heights add
            ' up to the total.
            Dim totalHeight As Integer = Me.Band.GetColumnHeaderHeightIgnoreHidden()

            Dim colDisplayLevels As Integer = Me.Band.ActualColDisplayLevels

            ' With one level or fewer, the full height is used unchanged.
            If colDisplayLevels > 1 Then
                Dim headerHeight As Integer = totalHeight \ colDisplayLevels

                If Me.Column.Level < colDisplayLevels - 1 Then
                    totalHeight = headerHeight
                Else
                    totalHeight -= headerHeight * (colDisplayLevels - 1)
                End If
            End If
            Return totalHeight
        End Get
    End Property

    ''' <exclude/>
    Friend Overrides Function GetFirstVisibleCol(includeNonActivateable As Boolean) As UltraGridColumn
        ' A column header holds exactly one column, so first, last, above and below all resolve to
        ' that column when it is visible. Disabled columns are returned only when
        ' includeNonActivateable is set.
        If Not Me.headerColumn.Hidden Then
            If Not includeNonActivateable AndAlso Me.IsDisabled Then
                Return Nothing
            Else
                Return Me.headerColumn
            End If
        End If

        Return Nothing
    End Function

    ''' <exclude/>
    Friend Overrides Function GetNextVisibleCol(col As UltraGridColumn, includeNonActivateable As Boolean) As UltraGridColumn
        ' A single-column header has no next or previous column inside itself, so navigation must
        ' move on to a neighbouring header.
        Return Nothing
    End Function

    ''' <exclude/>
    Friend Overrides Function GetPrevVisibleCol(col As UltraGridColumn, includeNonActivateable As Boolean) As UltraGridColumn
        Return Nothing
    End Function

    ''' <exclude/>
    Friend Overrides Function GetLastVisibleCol(includeNonActivateable As Boolean) As UltraGridColumn
        ' With one column, the last visible column is the same as the first.
        Return Me.GetFirstVisibleCol(includeNonActivateable)
    End Function

    Friend Overrides Function GetVisibleColAbove(col As UltraGridColumn, topMost As Boolean, includeNonActivateable As Boolean) As UltraGridColumn
        ' Only the topmost request is answered. A request for a column above a specific one yields
        ' null, because this header has a single level.
        Return If(topMost AndAlso Me.Hidden = False, Me.GetFirstVisibleCol(includeNonActivateable), Nothing)
    End Function

    Friend Overrides Function GetVisibleColBelow(col As UltraGridColumn, bottomMost As Boolean, includeNonActivateable As Boolean) As UltraGridColumn
        ' Mirror of GetVisibleColAbove: only the bottommost request returns the column.
        Return If(bottomMost AndAlso Me.Hidden = False, Me.GetFirstVisibleCol(includeNonActivateable), Nothing)
    End Function

    ''' <summary>
    ''' Specifies whether the col will be 'seen' by the user.
    ''' </summary>
    Friend Overrides ReadOnly Property Hidden As Boolean
        Get
            ' Visibility is taken from the column. The header keeps no hidden flag of its own.
            Return Me.headerColumn.Hidden
        End Get
    End Property

    ''' <summary>
    ''' Narrows a cell rectangle to this column's display level inside a multi-level row. Example:
    ''' rect Y=0, Height=60, level offset 20 and level height 20 gives Y=20, then Height = min(60,
    ''' 20 + 20) - 20 = 20. The Min with the original bottom keeps the result inside the starting
    ''' rectangle.
    ''' </summary>
    Friend Overrides Sub AdjustForCellLevel(ByRef rect As Rectangle, row As UltraGridRow)
        Dim bottom As Integer = rect.Bottom
        Dim displayLevel As Integer = Me.headerColumn.GetDisplayLevel()
        Dim offset As Integer = row.GetLevelOffset(displayLevel, True)
        rect.Y += offset
        rect.Height -= offset
        offset = Math.Min(bottom, rect.Top + row.GetLevelHeight(displayLevel))
        rect.Height = offset - rect.Top
    End Sub

    ''' <summary>
    ''' A disabled header is never sizable. In design mode any enabled header is sizable, whatever
    ''' the band's sizing setting. At run time sizing needs a setting other than None and a column
    ''' whose width is not locked.
    ''' </summary>
    Friend Overrides ReadOnly Property AllowSizing As Boolean
        Get
            If Not Me.Enabled Then
                Return False
            End If

            Dim colSizing As AllowColSizing = Me.Band.AllowColSizingResolved

            If Me.Band.Layout.Grid.DesignMode Then
                Return True
            End If

            Return colSizing <> AllowColSizing.None AndAlso False = Me.headerColumn.LockedWidth
        End Get
    End Property

    ''' <summary>
    ''' Defers to the column's resolved setting for row summaries.
    ''' </summary>
    Friend Overrides ReadOnly Property AllowRowSummaries As Boolean
        Get
            Return Me.Column.AllowRowSummariesResolved
        End Get
    End Property

    ''' <exclude/>
    Friend Overrides ReadOnly Property AllowRowFiltering As Boolean
        Get
            ' Row filtering is only allowed in the UltraGrid.
            '
            Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
            ' Grids other than UltraGrid never offer row filtering, whatever the column setting
            ' is.
            If grid Is Nothing Then
                Return False
            End If

            Return DefaultableBoolean.True = Me.Column.AllowRowFilteringResolved
        End Get
    End Property

    ''' <summary>
    ''' Checks to see if any filters are applied for the header's column.
    ''' </summary>
    ''' <param name="rows">May be null. If specified then this method will
    ''' return true if any filters are applied for the header's column for
    ''' the specified rows.</param>
    Friend Function AreFiltersActive(rows As RowsCollection) As Boolean
        ' Under AllRowsInBand, or when no rows are given, only the band-wide filters count. Under
        ' other modes the given rows collection's own filters are consulted. A filter is active
        ' only if it exists for this column and has at least one condition.
        Dim filterMode As RowFilterMode = Me.Band.RowFilterModeResolved

        Dim col As UltraGridColumn = Me.Column

        If col Is Nothing OrElse Me.Band Is Nothing Then
            Return False
        End If

        ' This takes care of group by rows.
        '
        If rows IsNot Nothing AndAlso rows.Band IsNot Me.Band Then
            ' Rows from another band, such as group-by rows, cannot carry this column's filters,
            ' so the answer is false.
            Return False
        End If

        Dim colFilter As ColumnFilter = Nothing

        ' null rows indicates that we want to see if there are any filters in general
        If rows Is Nothing OrElse RowFilterMode.AllRowsInBand = filterMode Then
            If Me.Band.HasColumnFilters AndAlso Me.Band.ColumnFilters.HasColumnFilter(col) Then
                colFilter = Me.Band.ColumnFilters(col)
            End If
        Else
            If rows.HasColumnFilters AndAlso rows.ColumnFilters.HasColumnFilter(col) Then
                colFilter = rows.ColumnFilters(col)
            End If
        End If

        Return colFilter IsNot Nothing AndAlso colFilter.HasFilterConditions
    End Function

    ''' <exclude/>
    Friend Overrides Sub OnClickFilterDropDown(headerElem As HeaderUIElement, shiftKeyDown As Boolean)
        ' The source of the filter collection depends on the band's mode. AllRowsInBand uses the
        ' band filters and leaves rows null in the event args. SiblingRowsOnly uses the filters of
        ' the rows collection found from the clicked element. Any other mode does nothing.
        If headerElem Is Nothing Then
            Return
        End If

        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
        If Me.Band Is Nothing OrElse grid Is Nothing OrElse grid.DesignMode Then
            Return
        End If

        Dim columnFilters As ColumnFiltersCollection = Nothing
        Dim rows As RowsCollection = Nothing

        If RowFilterMode.AllRowsInBand = Me.Band.RowFilterModeResolved Then
            columnFilters = Me.Band.ColumnFilters
        ElseIf RowFilterMode.SiblingRowsOnly = Me.Band.RowFilterModeResolved Then
            ' The rows collection comes from the header element's context. For band 0 with no
            ' context, the layout's root rows are used. If neither is found, the drop-down is not
            ' shown.
            rows = DirectCast(headerElem.GetContext(GetType(RowsCollection), True), RowsCollection)

            ' Check if we are in the root
            '
            If rows Is Nothing AndAlso Me.Band IsNot Nothing AndAlso 0 = Me.Band.Index Then
                rows = Me.Band.Layout.Rows
            End If

            If rows Is Nothing Then
                Return
            End If

            columnFilters = rows.ColumnFilters
        Else
            Return
        End If

        ' A single FilterDropDown is shared by the grid. Activating it with a new owner sends its
        ' commit and close-up callbacks to this header and the chosen filters collection.
        Dim valueList As ValueList = grid.FilterDropDown

        DirectCast(valueList, IValueList).Activate(New ColumnHeader.RowFilterDropDownOwner(Me, columnFilters))

        ' The wait cursor covers value-list loading. The Finally block puts the default cursor
        ' back even when the event cancels the drop-down or loading throws.
        Cursor.Current = Cursors.WaitCursor

        Try
            Me.Band.LoadFilterValueList(valueList, headerElem, shiftKeyDown)

            ' Fire the BeforeRowFilterDropDown event.
            '
            Dim ea As New BeforeRowFilterDropDownEventArgs(Me.headerColumn, rows, valueList)

            ' Handlers may change or cancel the loaded list before it appears. A cancel leaves the
            ' list loaded but never dropped.
            grid.FireEvent(GridEventIds.BeforeRowFilterDropDown, ea)

            If ea.Cancel Then
                Return
            End If

            ' The header element's rectangle is in grid client coordinates, so it is converted to
            ' screen coordinates for the drop-down.
            Dim dropLoc As Rectangle = Me.Band.Layout.Grid.RectangleToScreen(headerElem.Rect)

            DirectCast(valueList, IValueList).DropDown(dropLoc, -1, Nothing)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Shows the row summaries dialog for this column unless a BeforeSummaryDialog handler cancels
    ''' it. Design mode and grids other than UltraGrid are ignored.
    ''' </summary>
    Friend Overrides Sub OnClickSummaryRowsButton(headerElement As HeaderUIElement)
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        If grid Is Nothing OrElse grid.DesignMode Then
            Return
        End If

        ' Fire the BeforeSummaryDialog event at column level.
        '
        Dim ea As New BeforeSummaryDialogEventArgs(Me.Column)
        grid.FireEvent(GridEventIds.BeforeSummaryDialog, ea)
        If ea.Cancel Then Return

        ' The dialog is placed 5 px below the header's bottom edge. Example: header at (40, 10)
        ' with height 22 gives client point (40, 37), which is then converted to screen
        ' coordinates.
        Dim loc As Point = headerElement.Rect.Location
        loc.Offset(0, 5 + headerElement.Rect.Height)
        grid.RowSummariesDialog.Location = grid.PointToScreen(loc)

        grid.RowSummariesDialog.Show(Me.headerColumn)
    End Sub

    ''' <exclude/>
    Friend Overrides Sub Synchronize()
        ' This just syncs this ColumnHeader as opposed to all the headers.
        '
        Me.Column.Synchronize()
    End Sub

    ''' <exclude/>
    Friend Overrides ReadOnly Property OverallOrigin As Integer
        Get
            ' A column outside a group uses the base origin. A grouped column's origin is relative
            ' to its group, so the group header's overall origin is added. Example: origin 30 in a
            ' group at 100 gives 130. A hidden grouped column reports 0.
            If Me.headerColumn.Group Is Nothing Then
                Return MyBase.OverallOrigin
            End If

            If Me.Hidden Then
                Return 0
            Else
                Return Me.Origin + Me.headerColumn.Group.Header.OverallOrigin
            End If
        End Get
    End Property

    ''' <summary>
    ''' The column supplies the range. The minimum is then raised by any row selector width the
    ''' header adds. Example: column extent 100 and header extent 120 raise the minimum by 20, so
    ''' the column part can never go below its own minimum.
    ''' </summary>
    Friend Overrides Sub GetResizeRange(ByRef minWidth As Integer, ByRef maxWidth As Integer)
        ' return the column sizing range
        Me.Column.GetResizeRange(minWidth, maxWidth)

        ' ColumnHeader.Extent takes into account the width of the
        ' row selectors. So we need to account for that as well.
        '
        If Me.Column.Extent <> Me.Extent Then
            minWidth += Me.Extent - Me.Column.Extent
        End If
    End Sub

    ''' <exclude/>
    Friend Overrides Sub InitSynchronization()
        ' Clears the column's sync state so that a new synchronization pass starts from a width of
        ' 0.
        Me.Column.synchronizedWidth = 0
        Me.Column.isSynchronized = False
    End Sub

    ''' <summary>
    ''' A column spanning N sync positions is anchored at its last slot, N - 1. Example: ColSpan 2
    ''' gives 1. A hidden column, or any other column, gives -1.
    ''' </summary>
    Friend Overrides Function GetRelativeColSyncPosition(col As UltraGridColumn) As Integer
        If col IsNot Me.Column Then
            Return -1
        End If

        Return If(Me.Column.Hidden, -1, Me.Column.ColSpan - 1)
    End Function

    Friend Overrides Function GetTotalColSyncPositions(exclusiveRegion As ColScrollRegion) As Integer
        ' Counts sync slots only for a visible column in the requested exclusive region. Otherwise
        ' the header takes no slots.
        Return If(Me.Column.Hidden OrElse exclusiveRegion IsNot Me.ExclusiveColScrollRegion, 0, Me.Column.ColSpan)
    End Function

    ''' <summary>
    ''' The width handed in includes the row selector for the first header, so that part is removed
    ''' before it reaches the column. Example: 120 with a 20 px selector sets the column to 100.
    ''' </summary>
    Friend Overrides Sub InternalSetWidth(newWidth As Integer, autofit As Boolean)
        ' If this is the first column header then don't include the
        ' row selector extent in the width.
        '
        If Me.FirstItem Then
            newWidth -= Me.Band.RowSelectorExtent
        End If

        ' The autofit flag decides the second and third SetWidth arguments: autofit passes False
        ' for both, a user resize passes True for both.
        If autofit Then
            Me.Column.SetWidth(newWidth, False, Not autofit, True, True, True)
        Else
            Me.Column.SetWidth(newWidth, True, Not autofit, True, True, True)
        End If
    End Sub

    Friend Overrides ReadOnly Property AllowSwapping As Boolean
        Get
            Return Me.Column.AllowSwapping
        End Get
    End Property

    ''' <summary>
    ''' Checks run in two stages. The drop point must fall in a column scroll region compatible with
    ''' this header's exclusive region; then the band's column-moving mode decides whether the
    ''' target header or group may take this column.
    ''' </summary>
    Friend Overrides Function IsValidDropArea(dropLocationInfo As DropLocationInfo, point As Point) As Boolean
        Dim regions As ColScrollRegionsCollection = Me.Column.Layout.GetColScrollRegions(False)
        If regions IsNot Nothing Then
            Dim exclusiveRegion As ColScrollRegion = Me.ExclusiveColScrollRegionResolved
            Dim targetRegion As ColScrollRegion = regions.GetRegionFromOrigin(point.X)

            If targetRegion Is Nothing Then
                Return False
            End If

            ' An exclusive header may land only in an exclusive region with the same origin. A
            ' non-exclusive header may enter an exclusive region only in card view or when columns
            ' autofit.
            If exclusiveRegion IsNot Nothing Then
                If Not targetRegion.IsExclusive OrElse targetRegion.SafeOrigin <> exclusiveRegion.SafeOrigin Then
                    Return False
                End If
            ElseIf targetRegion.IsExclusive Then
                If Not Me.Band.CardView AndAlso Not Me.Band.Layout.AutoFitColumns Then
                    Return False
                End If
            End If
        End If

        ' Design mode with moving NotAllowed is treated like WithinGroup when the target is
        ' grouped, or like WithinBand otherwise, so the designer can still rearrange columns.
        Dim colMoving As AllowColMoving = Me.Band.AllowColMovingResolved
        Dim retVal As Boolean = False

        If dropLocationInfo.IsDropTargetColumn Then
            Dim targetHeader As ColumnHeader = dropLocationInfo.ColumnHeader

            If targetHeader IsNot Nothing Then
                Dim targetGroup As UltraGridGroup = targetHeader.Group

                Dim inDesignMode As Boolean = False

                If Me.Column.Layout.Grid IsNot Nothing Then
                    inDesignMode = Me.Column.Layout.Grid.DesignMode AndAlso colMoving = AllowColMoving.NotAllowed
                End If

                ' Example: WithinGroup over a header in group G is valid only if this column is
                ' also in G. WithinBand over any header of the same band is valid.
                If (colMoving = AllowColMoving.WithinGroup OrElse inDesignMode) AndAlso targetGroup IsNot Nothing Then
                    retVal = targetGroup Is Me.Group
                ElseIf colMoving = AllowColMoving.WithinBand OrElse (colMoving = AllowColMoving.WithinGroup AndAlso targetGroup Is Nothing) OrElse inDesignMode Then
                    ' make sure this column is being dropped within its band
                    '
                    Dim targetBand As UltraGridBand = dropLocationInfo.GridItem.Band
                    Dim sourceBand As UltraGridBand = Me.Band

                    retVal = targetBand Is sourceBand
                End If
            End If
        ElseIf dropLocationInfo.IsDropTargetGroup OrElse dropLocationInfo.IsDropTargetEmptyLevel Then
            Dim targetGroup As UltraGridGroup = dropLocationInfo.GroupHeader.Group

            If targetGroup IsNot Nothing AndAlso targetGroup.Band IsNot Me.Band Then
                Return False
            End If

            If colMoving = AllowColMoving.WithinGroup AndAlso targetGroup IsNot Nothing Then
                retVal = targetGroup Is Me.Group
            ElseIf colMoving = AllowColMoving.WithinBand Then
                retVal = True
            End If
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Swapping is carried out entirely by the column: it fills the swap list and performs the swap
    ''' with the other header's column.
    ''' </summary>
    Friend Overrides Sub CreateSwapList(swapDropDown As ValueList)
        Me.Column.CreateSwapList(swapDropDown)
    End Sub

    Friend Overrides Sub Swap(swapItem As HeaderBase)
        Me.Column.Swap(swapItem.Column)
    End Sub

    ''' <exclude/>
    Friend Function StartDragNoSelection() As Boolean
        ' Starts a drag of this header alone, with no current selection passed to the strategy.
        Return Me.StartDragNoSelection(False)
    End Function

    ''' <exclude/>
    Friend Function StartDragNoSelection(isGroupByButton As Boolean) As Boolean
        ' Both drag entry points need an UltraGrid and an enabled header. The drag is reported as
        ' started only when the strategy accepts it and the grid has a DragEffect to display it.
        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)
        Dim ownerBand As UltraGridBand = Me.Band

        If grid Is Nothing OrElse Me.IsDisabled Then
            Return False
        End If

        ' Pass along the flag indicating whether the click was on the group by button.
        '
        Dim dragStrategy As New DragStrategyColumn(ownerBand, grid, Nothing, isGroupByButton)

        If dragStrategy.BeginDrag(Me) Then
            Dim effect As DragEffect = grid.DragEffect

            If effect IsNot Nothing Then
                effect.Setup(dragStrategy, DragType.Bitmap)
                effect.Display()
                Return True
            End If
        End If

        Return False
    End Function

    ''' <exclude/>
    Friend Function StartDrag() As Boolean
        ' Unlike StartDragNoSelection, this requires at least one selected column in the grid. The
        ' strategy is built from that selection so that all selected columns move together.
        Dim grid As UltraGrid = TryCast(Me.Column.Layout.Grid, UltraGrid)
        Dim ownerBand As UltraGridBand = Me.Band

        If grid Is Nothing OrElse Me.IsDisabled Then
            Return False
        End If

        ' get the selected object
        '
        Dim currentSelection As Selected = grid.Selected

        ' if we couldn't get it then bail
        '
        If currentSelection Is Nothing Then
            Return False
        End If

        ' if there are no selected columns then bail
        '
        If currentSelection.Columns Is Nothing OrElse currentSelection.Columns.Count = 0 Then
            Return False
        End If

        Dim dragStrategy As New DragStrategyColumn(ownerBand, grid, currentSelection)

        If dragStrategy.BeginDrag(Me) Then
            Dim effect As DragEffect = grid.DragEffect

            If effect IsNot Nothing Then
                effect.Setup(dragStrategy, DragType.Bitmap)
                effect.Display()
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Keeps the column's RelativeOrigin equal to the header origin, so code that reads either one
    ''' sees the same value.
    ''' </summary>
    Friend Overrides Sub SetOrigin(newOrigin As Integer)
        MyBase.SetOrigin(newOrigin)
        Me.Column.RelativeOrigin = newOrigin
    End Sub

    ''' <summary>
    ''' Finds where this visible column belongs in the sync order. Bands above are walked from
    ''' nearest to farthest until one has a column at the same sync position, level and exclusive
    ''' region. This column is then linked after that column. If none matches, the list is left
    ''' unchanged.
    ''' </summary>
    Friend Overrides Sub AddColsToSyncColsList(pSynchedBandAbove As SynchedBandAbove)
        If pSynchedBandAbove Is Nothing Then
            Return
        End If

        If Me.Hidden Then
            Return
        End If

        Dim desiredPosition As Integer = Me.Band.GetSyncPosition(Me.headerColumn)

        Dim lastColToAddAfter As UltraGridColumn = Nothing

        Dim synchedBand As SynchedBandAbove = pSynchedBandAbove
        While synchedBand IsNot Nothing AndAlso lastColToAddAfter Is Nothing
            lastColToAddAfter = synchedBand.Band.GetColAtSyncPosition(desiredPosition, Me.Column.Level, Me.ExclusiveColScrollRegion)
            synchedBand = synchedBand.synchedBandAbove
        End While

        If lastColToAddAfter IsNot Nothing Then
            Me.Column.InsertAfterLinkedList(lastColToAddAfter)
        End If
    End Sub

    ''' <summary>
    ''' Returns the column only when every key matches: it is visible, its last span slot equals the
    ''' requested position, it is on the requested level, and it is in the requested exclusive
    ''' region. Otherwise it returns null.
    ''' </summary>
    Friend Overrides Function GetColAtRelativeSyncPosition(nRelativeSyncPosition As Integer, nLevel As Integer, nTotalSyncPositions As Integer, exclusiveRegion As ColScrollRegion) As UltraGridColumn
        Return If(Me.headerColumn.Hidden _
            OrElse Me.headerColumn.ColSpan - 1 <> nRelativeSyncPosition _
            OrElse nLevel <> Me.headerColumn.Level _
            OrElse exclusiveRegion IsNot Me.headerColumn.Header.ExclusiveColScrollRegion, Nothing, Me.headerColumn)
    End Function

    ''' <summary>
    ''' Activation and sort indicator are column properties, so the header only reads them through.
    ''' </summary>
    Friend Overrides ReadOnly Property ActivationResolved As Activation
        Get
            Return Me.headerColumn.ActivationResolved
        End Get
    End Property

    Friend Overrides ReadOnly Property SortIndicator As SortIndicator
        Get
            Return Me.headerColumn.SortIndicator
        End Get
    End Property

    ''' <exclude/>
    Friend Overrides ReadOnly Property SelectChangeType As SelectChange
        Get
            ' Tells the selection code that this item changes the column selection.
            Return SelectChange.Col
        End Get
    End Property

    ''' <exclude/>
    Friend Function Clone() As ColumnHeader
        ' MemberwiseClone is a shallow copy, so the clone shares the same column reference as this
        ' header.
        Dim clonedHeader As ColumnHeader = TryCast(Me.MemberwiseClone(), ColumnHeader)

        If clonedHeader Is Nothing Then
            Return Nothing
        End If

        Return clonedHeader
    End Function

#Region "Serialization"

    ''' <summary>
    ''' Serialization goes through the inherited GetObjectData, so this header adds no data of its
    ''' own.
    ''' </summary>
    Private Sub ISerializable_GetObjectData(info As SerializationInfo, context As StreamingContext) Implements ISerializable.GetObjectData
        Me.GetObjectData(info, context)
    End Sub

#End Region

    ''' <summary>
    ''' Selection behaviour comes from the band's column strategy through its
    ''' ISelectionStrategyProvider implementation.
    ''' </summary>
    Friend Overrides ReadOnly Property SelectionStrategyDefault As ISelectionStrategy
        Get
            Return DirectCast(Me.Band, ISelectionStrategyProvider).SelectionStrategyColumn
        End Get
    End Property

    ''' <summary>
    ''' A null selection throws ArgumentNullException. Otherwise the header goes into the
    ''' selection's column list through InternalAdd.
    ''' </summary>
    Friend Overrides Sub AddToCollection(selection As Selected)
        If selection Is Nothing Then
            Throw New System.ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_112"))
        End If

        selection.Columns.InternalAdd(Me)
    End Sub

    Friend Overrides Sub RemoveFromCollection(selection As Selected)
        selection.Columns.Remove(Me)
    End Sub

    ''' <summary>
    ''' Copies each header currently in the selection into the initial selection. CalcSelectionRange
    ''' later uses that snapshot to keep columns outside the dragged range.
    ''' </summary>
    Friend Overrides Sub SetInitialSelection(currentSelection As Selected, initialSelection As Selected)
        If currentSelection.Columns IsNot Nothing Then
            Dim e As ColumnHeaderEnumerator = currentSelection.Columns.GetEnumerator()
            While e.MoveNext()
                Dim header As ColumnHeader = e.Current
                initialSelection.Columns.InternalAdd(header)
            End While
        End If
    End Sub

    ''' <summary>
    ''' Returns the VisiblePosition of this header within its band.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">VisiblePosition excludes sync band headers.</p>
    ''' </remarks>
    <Browsable(False)>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public ReadOnly Property VisiblePositionWithinBand As Integer
        Get
            ' -1 means no position can be found, for example a column without a group while groups
            ' are displayed. With groups, the position is the column's index within its group plus
            ' the column counts of every group ordered before it. Example: groups A (3 columns)
            ' and B, with the column at index 1 in B, gives 1 + 3 = 4.
            Dim retVal As Integer = -1

            If Me.Band.GroupsDisplayed Then
                If Me.Column.Group IsNot Nothing Then
                    retVal = Me.Column.Group.Columns.IndexOf(Me.Column)

                    For i As Integer = 0 To Me.Band.OrderedGroupHeaders.Count - 1
                        If Me.Band.OrderedGroupHeaders(i).Group Is Me.Column.Group Then
                            Exit For
                        End If

                        retVal += Me.Band.OrderedGroupHeaders(i).Group.Columns.Count
                    Next
                End If
            Else
                ' Without groups, the position is simply the header's index in the band's ordered
                ' column headers.
                retVal = Me.Band.OrderedColumnHeaders.IndexOf(Me.Column.Header)
            End If

            Return retVal
        End Get
    End Property

#Region "SelectionThroughSortOrder"

    ''' <summary>
    ''' Builds the range between the pivot and this header. When the pivot is a group header, the
    ''' range runs to that group's last selectable column if that group lies to the right of this
    ''' column's group, and to its first selectable column otherwise.
    ''' </summary>
    Friend Overrides Sub CalcSelectionRange(ByRef newSelection As Selected, clearExistingSelection As Boolean, [select] As Boolean, initialSelection As Selected)
        ' Add columns to the select or remove them.
        '
        Dim pivotItem As GridItemBase = Me.Band.Layout.Grid.ActiveColScrollRegion.GetPivotItem()
        Dim pivot As ColumnHeader = TryCast(pivotItem, ColumnHeader)
        Dim groupClicked As UltraGridGroup

        ' If it's not this header, they clicked on the group, so don't do
        ' anything but select this new group
        '
        If TypeOf pivotItem Is GroupHeader Then
            groupClicked = DirectCast(pivotItem, GroupHeader).Group

            If groupClicked IsNot Me.Column.Group Then
                Dim firstColToSelect As UltraGridColumn = Nothing
                If groupClicked.Header.VisiblePosition > Me.Column.Group.Header.VisiblePosition Then
                    firstColToSelect = groupClicked.Columns.LastSelectableColumn
                Else
                    firstColToSelect = groupClicked.Columns.FirstSelectableColumn
                End If

                If firstColToSelect IsNot Nothing Then
                    pivot = firstColToSelect.Header
                End If
            End If
        End If

        ' The base class works out which headers lie between the pivot and this header. Each of
        ' them is added to the new selection.
        Dim pValidHeaders As HeadersCollection = Me.GetHeadersForSelection([select], pivot)

        For k As Integer = 0 To pValidHeaders.Count - 1
            newSelection.Columns.InternalAdd(DirectCast(pValidHeaders(k), ColumnHeader))
        Next

        pValidHeaders = Nothing

        ' We need to remove all the cells, rows and cols that are outside the new range
        ' that we have just added
        '
        If Not clearExistingSelection Then
            Dim visiblePosition As Integer
            Dim thisVisiblePosition As Integer = Me.Column.InternalGetVisiblePosition()
            Dim pivotVisiblePosition As Integer = pivot.VisiblePosition

            Dim e As ColumnHeaderEnumerator = initialSelection.Columns.GetEnumerator()
            While e.MoveNext()
                Dim col As ColumnHeader = e.Current
                visiblePosition = col.VisiblePosition

                If thisVisiblePosition > pivotVisiblePosition Then
                    If visiblePosition < pivotVisiblePosition OrElse visiblePosition > thisVisiblePosition Then
                        newSelection.Columns.InternalAdd(col)
                    End If
                ElseIf (visiblePosition < thisVisiblePosition) OrElse (visiblePosition > pivotVisiblePosition) Then
                    newSelection.Columns.InternalAdd(col)
                End If
            End While

            ' Also deal with rows which may be selected outside the viewable range
            ' due to the keyboard navigation.
            '
            Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
            ' Rows and cells selected by keyboard may lie outside the viewed range, so they are
            ' copied from the grid's current selection, not from the initial snapshot.
            If grid IsNot Nothing Then
                ' Copy all the selected rows from the grid.
                '
                Dim re As RowEnumerator = grid.Selected.Rows.GetEnumerator()
                While re.MoveNext()
                    newSelection.Rows.InternalAdd(re.Current)
                End While

                ' Copy all the selected cells from the grid.
                '
                Dim ce As CellEnumerator = grid.Selected.Cells.GetEnumerator()
                While ce.MoveNext()
                    newSelection.Cells.InternalAdd(ce.Current)
                End While
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only a real change has any effect. Deselecting always clears the group header's flag.
    ''' Selecting sets it only once every column header in the group is selected.
    ''' </summary>
    Friend Overrides Sub InternalSelect(value As Boolean)
        If Me.selectedValue <> value Then
            Me.selectedValue = value

            ' If the underlying group is associated to a header, then take care of updating its select status.
            '
            If Me.Column.Group IsNot Nothing AndAlso Me.Column.Group.Header IsNot Nothing Then
                If Not value Then
                    Me.Column.Group.Header.SetSelectedFlag(value)
                Else
                    Dim allSelected As Boolean = True
                    For i As Integer = 0 To Me.Column.Group.Columns.Count - 1
                        If Not Me.Column.Group.Columns(i).Header.Selected Then
                            allSelected = False
                            Exit For
                        End If
                    Next

                    If allSelected Then
                        Me.Column.Group.Header.SetSelectedFlag(value)
                    End If
                End If
            End If

            ' Make sure that the row's cell child elements column span, row span
            ' and sort marker metrics get reset.
            '
            Me.Column.NotifyPropChange(PropertyIds.Selected, Nothing)

            ' Also increment the cell child elements cache version.
            '
            Me.Column.BumpCellChildElementsCacheVersion()
        End If
    End Sub

#End Region

    ''' <exclude />
    Friend Overrides Function GetColumn() As UltraGridColumn
        Return Me.headerColumn
    End Function

    ''' <summary>
    ''' The default position is the column's index within its collection. Without a band there is no
    ''' default, which is signalled by -1.
    ''' </summary>
    Friend Overrides ReadOnly Property DefaultVisiblePosition As Integer
        Get
            If Me.headerColumn Is Nothing OrElse Me.headerColumn.Band Is Nothing Then
                Return -1
            End If

            Return Me.headerColumn.Index
        End Get
    End Property

    ''' <exclude />
    Public Overrides Property VisiblePosition As Integer
        Get
            ' A position from the column is used when it is 0 or more. Otherwise, or with no
            ' column or band, the stored visiblePos is returned.
            If Me.headerColumn IsNot Nothing AndAlso Me.headerColumn.Band IsNot Nothing Then
                Dim vp As Integer = Me.SerializedVisiblePosition

                Dim rv As Integer = Me.headerColumn.InternalGetVisiblePosition()
                If rv >= 0 Then
                    Return rv
                End If
            End If

            Return Me.visiblePos
        End Get
        Set(value As Integer)
            ' Before the column belongs to a band, the value is only stored locally. Once
            ' attached, the column applies it and the base stores the position the column actually
            ' took, which may differ from the requested value.
            If Me.headerColumn Is Nothing OrElse Me.headerColumn.Band Is Nothing Then
                Me.visiblePos = value
                Return
            End If

            Me.headerColumn.InternalSetVisiblePosition(value)

            MyBase.VisiblePosition = Me.headerColumn.InternalGetVisiblePosition()
        End Set
    End Property

    ''' <exclude />
    Protected Overrides Function ShouldSerializeVisiblePosition() As Boolean
        ' Columns with a group, or with a nonzero GroupId, never serialize a position. With no
        ' default, a position is serialized only when one was stored. Otherwise it is serialized
        ' when it differs from the column index.
        If Me.headerColumn IsNot Nothing Then
            If Me.headerColumn.Group IsNot Nothing OrElse 0 <> Me.headerColumn.GroupId Then
                Return False
            End If
        End If

        Dim defaultPosition As Integer = Me.DefaultVisiblePosition
        Return If(defaultPosition < 0, Me.SerializedVisiblePosition >= 0, (Me.VisiblePosition <> defaultPosition))
    End Function

#Region "RowFilterDropDownOwner class"

    ''' <summary>
    ''' Acts as the value-list owner of the shared filter drop-down for a single click. It holds the
    ''' header and the filters collection chosen in OnClickFilterDropDown, so a commit updates
    ''' exactly that collection.
    ''' </summary>
    Friend Class RowFilterDropDownOwner
        Implements IValueListOwner

        Private owningHeader As ColumnHeader = Nothing
        Private columnFilters As ColumnFiltersCollection = Nothing

#Region "Constructor"

        ''' <summary>
        ''' Both arguments are required. A null header or a null filters collection throws
        ''' ArgumentNullException.
        ''' </summary>
        Friend Sub New(header As ColumnHeader, filters As ColumnFiltersCollection)
            If header Is Nothing Then
                Throw New System.ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_108"), Infragistics.Shared.SR.GetString("LE_ArgumentNullException_321"))
            End If

            If filters Is Nothing Then
                Throw New System.ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_110"), Infragistics.Shared.SR.GetString("LE_ArgumentNullException_322"))
            End If

            Me.columnFilters = filters
            Me.owningHeader = header
        End Sub

#End Region

#Region "ColumnHeader"

        Friend ReadOnly Property ColumnHeader As ColumnHeader
            Get
                Return Me.owningHeader
            End Get
        End Property

#End Region

#Region "IValueListOwner Members"

        ''' <summary>
        ''' The drop-down is hosted by the header's grid and uses its image list. It has no edit
        ''' control, no value-list collection and no image size, and it behaves as a drop-down list.
        ''' </summary>
        Private ReadOnly Property OwnerControl As Control Implements IValueListOwner.Control
            Get
                Return Me.ColumnHeader.Band.Layout.Grid
            End Get
        End Property

        Private ReadOnly Property EditControl As Control Implements IValueListOwner.EditControl
            Get
                Return Nothing
            End Get
        End Property

        Private ReadOnly Property OwnerImageList As ImageList Implements IValueListOwner.ImageList
            Get
                Return Me.ColumnHeader.Band.Layout.Grid.ImageList
            End Get
        End Property

        Private ReadOnly Property ValueLists As ValueListsCollection Implements IValueListOwner.ValueLists
            Get
                Return Nothing
            End Get
        End Property

        Private Sub OnListGotFocus() Implements IValueListOwner.OnListGotFocus
        End Sub

        ''' <summary>
        ''' Those flag bits are removed from the request. The remaining appearance is then resolved
        ''' from the layout, starting from the system window colours.
        ''' </summary>
        Private Sub ResolveValueListAppearance(ByRef appData As AppearanceData, requestedProps As AppearancePropFlags) Implements IValueListOwner.ResolveValueListAppearance
            requestedProps = requestedProps And Not CType(&H1100L, AppearancePropFlags)

            Dim context As New ResolveAppearanceContext(GetType(UltraGridLayout), requestedProps)

            Me.ColumnHeader.Band.Layout.ResolveColors(appData, context, SystemColors.Window, SystemColors.WindowFrame, SystemColors.WindowText, False)

            Me.ColumnHeader.Band.Layout.ResolveAppearance(appData, context)
        End Sub

        Private ReadOnly Property SizeOfImages As Size Implements IValueListOwner.SizeOfImages
            Get
                Return New Size(0, 0)
            End Get
        End Property

        Private ReadOnly Property IsDropDownList As Boolean Implements IValueListOwner.IsDropDownList
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' When the list closes, focus goes back to the grid. A UIPermission for all windows is
        ''' asserted only when the grid's type has the same public key as this assembly, and any
        ''' exception from the assert or Focus is swallowed. The header is then invalidated so its
        ''' filter indicator repaints.
        ''' </summary>
        Private Sub OnCloseUp() Implements IValueListOwner.OnCloseUp
            Dim grid As UltraGrid = TryCast(DirectCast(Me, IValueListOwner).Control, UltraGrid)

            If grid IsNot Nothing Then
                Try
                    ' If this grid class has the same public key as this assembly then assert the
                    ' UIPermission so the focus can be set programatically.
                    '
                    If DisposableObject.HasSamePublicKey(grid.GetType()) Then
                        Dim uiPermission As New System.Security.Permissions.UIPermission(System.Security.Permissions.UIPermissionWindow.AllWindows)

                        uiPermission.Assert()
                    End If
                    grid.Focus()
                Catch
                End Try
            End If

            If Me.ColumnHeader IsNot Nothing Then
                Me.ColumnHeader.InvalidateItem()
            End If
        End Sub

        Private Sub OnSelectedItemChanged() Implements IValueListOwner.OnSelectedItemChanged
        End Sub

        Private Sub OnSelectionChangeCommitted() Implements IValueListOwner.OnSelectionChangeCommitted
            Dim grid As UltraGrid = TryCast(DirectCast(Me, IValueListOwner).Control, UltraGrid)

            If grid Is Nothing Then Return

            ' An index outside the item range, including -1 for no selection, leaves every filter
            ' unchanged.
            Dim index As Integer = DirectCast(grid.FilterDropDown, IValueList).SelectedItemIndex

            If index < 0 OrElse index >= grid.FilterDropDown.ValueListItems.Count Then
                Return
            End If

            Dim item As ValueListItem = grid.FilterDropDown.ValueListItems(index)

            If Me.columnFilters IsNot Nothing Then
                ' The display text is compared, case-insensitively and with the current culture,
                ' against the special entries. A null text is treated as empty so the comparisons
                ' still work.
                Dim filterString As String = item.DisplayText
                If filterString Is Nothing Then filterString = ""

                Dim columnFilter As ColumnFilter = Me.columnFilters(Me.ColumnHeader.Column)
                ' All clears the conditions. Blanks matches DBNull, null or "" by joining three
                ' Equals conditions with Or. Non-blanks needs all three NotEquals conditions to
                ' hold, joined with And.
                If String.Compare(filterString, ColumnFiltersCollection.FILTER_ALL, True, CultureInfo.CurrentCulture) = 0 Then
                    columnFilter.ClearFilterConditions()
                ElseIf String.Compare(filterString, ColumnFiltersCollection.FILTER_BLANKS, True, CultureInfo.CurrentCulture) = 0 Then
                    columnFilter.ClearFilterConditions()

                    columnFilter.FilterConditions.Add(FilterComparisionOperator.Equals, DBNull.Value)

                    columnFilter.FilterConditions.Add(FilterComparisionOperator.Equals, Nothing)

                    columnFilter.FilterConditions.Add(FilterComparisionOperator.Equals, "")

                    columnFilter.LogicalOperator = FilterLogicalOperator.Or
                ElseIf String.Compare(filterString, ColumnFiltersCollection.FILTER_NONBLANKS, True, CultureInfo.CurrentCulture) = 0 Then
                    columnFilter.ClearFilterConditions()

                    columnFilter.FilterConditions.Add(FilterComparisionOperator.NotEquals, DBNull.Value)

                    columnFilter.FilterConditions.Add(FilterComparisionOperator.NotEquals, Nothing)

                    columnFilter.FilterConditions.Add(FilterComparisionOperator.NotEquals, "")

                    columnFilter.LogicalOperator = FilterLogicalOperator.And
                ElseIf String.Compare(filterString, ColumnFiltersCollection.FILTER_CUSTOM, True, CultureInfo.CurrentCulture) = 0 Then
                    ' Custom opens the dialog, prepared with this column and its filter. A
                    ' BeforeCustomRowFilterDialog handler may cancel it or show it itself; in
                    ' either case it is not shown again here. The dialog is disposed in Finally
                    ' whichever way it ends.
                    Dim filtersDialog As New CustomRowFiltersDialog(grid)

                    filtersDialog.InitializeDialog(Me.ColumnHeader.Column, Me.columnFilters(Me.ColumnHeader.Column))

                    Dim ea As New BeforeCustomRowFilterDialogEventArgs(filtersDialog)

                    Try
                        grid.FireEvent(GridEventIds.BeforeCustomRowFilterDialog, ea)

                        If Not ea.Cancel AndAlso Not filtersDialog.Visible Then
                            ' InternalShowDialog handles applying the changes.
                            '
                            Dim dr As DialogResult = filtersDialog.InternalShowDialog()
                        End If
                    Finally
                        If filtersDialog IsNot Nothing Then
                            filtersDialog.Dispose()
                        End If

                        filtersDialog = Nothing
                    End Try
                Else
                    ' Any other item replaces the conditions with a single Equals on the item's
                    ' data value.
                    columnFilter.ClearFilterConditions()

                    columnFilter.FilterConditions.Add(FilterComparisionOperator.Equals, item.DataValue)
                End If
            End If

            Dim vl As IValueList

            If grid IsNot Nothing Then
                vl = grid.FilterDropDown

                If vl IsNot Nothing Then
                    ' If it is no longer in the dropped state, then hide the underlying
                    ' editor.
                    '
                    If False = vl.IsDroppedDown Then
                        DirectCast(Me, IValueListOwner).OnCloseUp()
                    End If
                End If
            End If

            If Me.ColumnHeader IsNot Nothing Then
                Me.ColumnHeader.InvalidateItem()
            End If

            ' Invalidate the filter rows on dialog closing.
            '
            Dim rsr As RowScrollRegion = Me.ColumnHeader.Column.Layout.ActiveRowScrollRegion
            ' Filtering changes which rows are visible, so the active row scroll region rebuilds
            ' its visible rows. This only happens when the root rows have at least one visible
            ' row.
            If rsr IsNot Nothing AndAlso Me.ColumnHeader.Column.Layout.Rows.VisibleRowCount > 0 Then
                ' Save the first visible row because SetDestroyVisibleRows changes it
                ' on RowScrollRegion.
                '
                Dim savedFirstRow As UltraGridRow = rsr.FirstRow

                ' The first row is saved before this call because SetDestroyVisibleRows changes
                ' the region's FirstRow.
                rsr.SetDestroyVisibleRows()
                rsr.RegenerateVisibleRows()

                ' If the last row is visible but the first is not, the region is reset to the
                ' first visible row and rebuilt. If that leaves the last row out of view, the
                ' saved first row is put back.
                If rsr.IsLastRowVisible() AndAlso Not rsr.IsFirstRowVisible() Then
                    ' Set the first row so the bottom most row is visible.
                    '
                    rsr.FirstRow = Me.ColumnHeader.Column.Layout.Rows.GetFirstVisibleRow()
                    rsr.SetDestroyVisibleRows()
                    rsr.RegenerateVisibleRows(False)

                    ' If the last row is invisible then restore the previous first row.
                    '
                    If Not rsr.IsLastRowVisible() Then
                        rsr.FirstRow = savedFirstRow
                        rsr.SetDestroyVisibleRows()
                    End If
                End If
            End If
        End Sub

#End Region

    End Class

#End Region

End Class
