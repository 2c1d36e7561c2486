' Manages one horizontal band of a grid's data area. It tracks which row is at the top, the list
' of rows currently shown, the vertical scrollbar, splitting, and how the band repaints when it
' scrolls. Scrolling never edits the live region directly. OnScroll clones it, and the clone's
' ScrollRows lets the view style move the clone's first row and rebuild its rows.
' InternalScrollToNewFirstRow then copies the result back, but only if the BeforeRowRegionScroll
' event allows it. The visible-row list is rebuilt lazily: SetDestroyVisibleRows raises a flag and
' dirties the grid element, and RegenerateVisibleRows recreates the list only while that flag is
' set. FirstRow, the clipped-extent helpers and GetClientHeight supply the geometry for bringing
' rows into view and for drag selection.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinScrollBar

''' <summary>
''' RowScrollRegion object
''' </summary>
<Serializable(), TypeConverter(GetType(RowScrollRegion.RowScrollRegionTypeConverter))> _
Public NotInheritable Class RowScrollRegion
    Inherits Infragistics.Win.UltraWinGrid.ScrollRegionBase
    Implements System.Runtime.Serialization.ISerializable

    ''' <summary>
    ''' Offset carried with the first row. Clone copies it into the clone, and
    ''' InternalScrollToNewFirstRow copies it back to the original. When a scroll is cancelled while
    ''' it is nonzero, the data area is repainted.
    ''' </summary>
    Private scrollOffsetValue As Integer
    ''' <summary>
    ''' Where the thumb-drag scroll tip is placed. The clone running ScrollRows writes it onto the
    ''' original region (ClonedFrom), so the position and size survive across the fresh clone that
    ''' each scroll event makes.
    ''' </summary>
    Private scrollTipRectValue As Rectangle = Rectangle.Empty
    ''' <summary>
    ''' Anchor item for drag selection. GetNearestSameBandRow uses its row as the anchor only when
    ''' its type matches the last grid item's type.
    ''' </summary>
    Private pivotItem As GridItemBase
    ''' <summary>
    ''' Nothing means the collection must be created again. The VisibleRows property creates it on
    ''' demand.
    ''' </summary>
    Private visibleRowsValue As VisibleRowsCollection = Nothing
    ''' <summary>
    ''' Raw top row. The FirstRow getter repairs it before returning it, while SetFirstRow and the
    ''' internal paths write it without any checks.
    ''' </summary>
    Private firstRowValue As UltraGridRow = Nothing
    ''' <summary>
    ''' Starts True so that the first RegenerateVisibleRows call builds the row list.
    ''' </summary>
    Private destroyVisibleRowsValue As Boolean = True
    ''' <summary>
    ''' Multiplies a thumb position into a row scroll position. ResetScrollInfo sets it to 1, so
    ''' thumb position 37 maps to scroll position 37.
    ''' </summary>
    Private scrollbarFactor As Integer = 1
    ''' <summary>
    ''' One-shot request copied into the scroll context by OnScroll, which clears it right after.
    ''' ScrollToEnd raises it around its call.
    ''' </summary>
    Private forceScroll As Boolean = False
    ''' <summary>
    ''' True from the first thumb-track event that shows a tip until EndScroll hides the tip. Like
    ''' the tip rectangle, it is kept on the original region.
    ''' </summary>
    Private isScrollTipActive As Boolean = False

    ''' <summary>
    ''' Carried from the original to each clone and back, the same way as the scroll offset.
    ''' </summary>
    Friend lastScrollDelta As Integer = 0
    ''' <summary>
    ''' Net count of successful drag scrolls: +1 for each line down and -1 for each line up.
    ''' SetPivotItem resets it to zero. GetNearestSameBandRow uses its sign to place an anchor row
    ''' that has scrolled out of view.
    ''' </summary>
    Private rowsScrolledDuringDrag As Integer = 0

    ''' <summary>
    ''' Reentrancy guard for RegenerateVisibleRows. It is True only while the view style is
    ''' recreating the row list.
    ''' </summary>
    Private regeneratingRows As Boolean = False

    'ensures that the OnScroll logic does not update the display while
    'the row is being brought into view
    Friend dontUpdateInOnScroll As Boolean = False

    '/// <summary>
    '/// Internal constructor.
    '/// </summary>
    '/// <param name="rowScrollRegions">The 
    '/// RowScrollRegionsCollection control should be associated with.</param>
    Friend Sub New(rowScrollRegions As RowScrollRegionsCollection)
        MyBase.New(rowScrollRegions)
    End Sub 'New

    '/// <summary>
    '/// public constructor.
    '/// </summary>
    '/// <param name="extent">The height of the region in pixels</param>
    <EditorBrowsableAttribute(EditorBrowsableState.Never), Browsable(False)> _
    Public Sub New(extent As Integer)
        ' The type converter below emits code that calls this constructor with the region's
        ' Extent, so a designer recreates a region from its height alone.
        Me.Extent = extent
    End Sub 'New

    ''' <summary>
    ''' Constructor used during deserialization.
    ''' </summary>
    ''' <param name="info">The SerializationInfo is to be used to deserialize the object that implements this interface.</param>
    ''' <param name="context">The source and destination of this stream.</param>
    Private Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
        ' Only the base class restores state here. The visible rows and the first row start unset
        ' and are rebuilt lazily.
        MyBase.New(info, context)
    End Sub

#Region "ScrollTip"
    ''' <summary>
    ''' Only ScrollRows writes the underlying rectangle, and it does so only on the original region.
    ''' </summary>
    Friend ReadOnly Property ScrollTipRect() As Rectangle
        Get
            Return Me.scrollTipRectValue
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Copies the five layout properties from rsr into this region through CopyState. It then drops
    ''' the visible-row list so that the next read rebuilds it from the copied state. The tag is
    ''' copied only when the source would serialize it, so a default tag on rsr leaves this region's
    ''' tag unchanged.
    ''' </summary>
    Friend Sub InitializeFrom(rsr As RowScrollRegion)

        Me.CopyState(Me, rsr)

        'Setting VisibleRows to Nothing makes sure the collection
        'gets recreated the next time it is asked for
        Me.destroyVisibleRowsValue = True
        Me.visibleRowsValue = Nothing

        ' Copy the tag value
        '
        If rsr.ShouldSerializeTag() Then
            Me.tagValue = rsr.Tag
        End If
    End Sub

    ''' <summary>
    ''' Sets the assembly name before the base class writes the data, so deserialization resolves
    ''' the type from that assembly whichever assembly did the serializing.
    ''' </summary>
    Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AssemblyName = "Infragistics.Win.UltraWinGrid"
        Me.GetObjectData(info, context)
    End Sub

    '/// <summary>
    '/// Returns the RowScrollRegion we cloned if we are a clone, otherwise, nothing.
    '/// </summary>
    Friend ReadOnly Property ClonedFrom() As RowScrollRegion
        Get
            ' Nothing for a region that is not a clone. Clones use this to forward work such as
            ' scrollbar resets and region rectangles to the original.
            Return CType(MyBase.ClonedFrom, RowScrollRegion)
        End Get
    End Property

    Public Overrides Function ShouldSerialize() As Boolean
        Return MyBase.ShouldSerialize()
    End Function

    Public Overrides Sub Reset()
        MyBase.Reset()
    End Sub

    ''' <summary>
    ''' Row regions scroll vertically, so the shared base scrollbar logic always treats this
    ''' region's bar as vertical.
    ''' </summary>
    Protected Overrides ReadOnly Property IsVerticalScrollbar() As Boolean
        Get
            Return True
        End Get
    End Property

    '/// <summary>
    '/// A collection of the VisibleRow objects in the scrolling region.
    '/// </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property VisibleRows() As VisibleRowsCollection
        Get
            ' Created on demand, so Clone and InitializeFrom can discard the list by setting the
            ' field to Nothing.
            If Me.visibleRowsValue Is Nothing Then
                Me.visibleRowsValue = New VisibleRowsCollection(Me)
            End If

            Return Me.visibleRowsValue
        End Get
    End Property

    ''' <summary>
    ''' Turns a row's property-change notice into the cheapest repaint. Geometry changes dirty the
    ''' grid element and mark the visible rows for rebuilding. A delete also invalidates from the
    ''' row's original top to the bottom of the region. Selected and Activation repaint the row in
    ''' every region. A cell change repaints only that cell, and TabStop repaints nothing. Any other
    ''' id, and any PropId that is not a PropertyIds value, keeps invalidateRow True, so only the
    ''' row is repainted in this region.
    ''' </summary>
    Friend Sub OnRowPropChange(vr As VisibleRow, propChange As Infragistics.Shared.PropChangeInfo)
        Dim row As UltraGridRow = vr.Row
        Dim layoutSizeChanged As Boolean = False
        Dim dirtyGrid As Boolean = False
        Dim invalidateRow As Boolean = True
        Dim invalidateRowRegion As Boolean = False
        Dim activeCell As UltraGridCell = Nothing
        Dim cellPropChange As Infragistics.Shared.PropChangeInfo
        Dim propertyId As PropertyIds
        Dim region As Rectangle

        If TypeOf propChange.PropId Is PropertyIds Then
            propertyId = CType(propChange.PropId, PropertyIds)

            Select Case propertyId
                ' These properties change the geometry of the row
                '
                Case PropertyIds.Expanded
                    invalidateRowRegion = True
                    layoutSizeChanged = True
                Case PropertyIds.Delete
                    invalidateRowRegion = True
                    dirtyGrid = True
                Case PropertyIds.Hidden, PropertyIds.Height, PropertyIds.AutoPreviewHidden, PropertyIds.Width, PropertyIds.RowSpacingAfter, PropertyIds.RowSpacingBefore
                    layoutSizeChanged = True

                ' These properties change the active appearance of the row
                '
                Case PropertyIds.Selected, PropertyIds.Activation
                    ' Repaints the row in all regions, so the single-region invalidation at the
                    ' end is switched off.
                    row.InvalidateItemAllRegions(True)
                    invalidateRow = False

                ' When a cell in the row changes we only need to invalidate
                ' that cell. The only exception is if the TabStop property
                ' of the cell changed, which doesn't need any invalidation.
                '
                Case PropertyIds.Cells
                    ' A Cells change wraps the cell's own change. FindPropId digs out that nested
                    ' change, whose Source is the cell that changed.
                    cellPropChange = propChange.FindPropId(PropertyIds.Cell)

                    If Not cellPropChange Is Nothing Then
                        activeCell = TryCast(cellPropChange.Source, UltraGridCell)

                        ' If the nested source is not a cell, nothing is invalidated at all.
                        If activeCell Is Nothing Then Return

                        If TypeOf cellPropChange.PropId Is PropertyIds Then
                            propertyId = CType(cellPropChange.PropId, PropertyIds)

                            ' TabStop does not change how the cell looks, so both the cell and the
                            ' row invalidation are skipped.
                            If propertyId = PropertyIds.TabStop Then
                                activeCell = Nothing
                                invalidateRow = False
                            End If

                        End If
                    End If

            End Select
        End If

        ' Expanded and Delete both change which rows follow, so the row list must be rebuilt.
        If invalidateRowRegion Then
            Me.SetDestroyVisibleRows(True)
        End If

        ' layoutSizeChanged is tested first, so Expanded only dirties the grid and never takes the
        ' partial-invalidate path for deletes.
        If layoutSizeChanged Then
            Me.Layout.DirtyGridElement()
            Me.SetDestroyVisibleRows(True)
        ElseIf dirtyGrid Then
            ' GetRegionRect fills in this region's rectangle, and the area is then narrowed to
            ' start at the deleted row. For example, a region rectangle at Y=50 with Height=300
            ' and OrigTop=120 is invalidated from Y=170 with Height=180, so rows above the deleted
            ' one are not repainted.
            region = New Rectangle(0, 0, 0, 0)
            Me.GetRegionRect(region)

            region.Y += vr.OrigTop
            region.Height -= vr.OrigTop

            Me.Invalidate(region)
            Me.Layout.DirtyGridElement()
            Me.SetDestroyVisibleRows(True)
        ElseIf invalidateRow Then

            ' activeCell here holds the cell whose property changed, not the grid's active cell.
            If Not activeCell Is Nothing Then
                If Not activeCell Is Nothing Then
                    activeCell.InvalidateItem(Me)
                End If
            Else
                row.InvalidateItem(Me)
            End If

        End If

    End Sub

    Friend ReadOnly Property DestroyVisibleRows() As Boolean
        Get
            Return Me.destroyVisibleRowsValue
        End Get
    End Property

    ' Overridden from ScrollRegionBase. Returns true if
    ' a scrollbar will be shown.
    '
    Friend Overrides Function WillScrollbarBeShown(fAssumeColScrollbarsVisible As Boolean) As Boolean

        If Me.Layout.Bands.Count < 1 Then Return False
        If Me.Layout.Bands(0).CardView AndAlso (Not Me.Layout.Bands(0).HasGroupBySortColumns OrElse Not Me.Layout.Bands(0).Layout.ViewStyleImpl.SupportsGroupByRows) Then Return False

        Dim scrollbarSetting As Scrollbar = Me.ScrollbarResolved

        Select Case scrollbarSetting
            Case Scrollbar.Show, Scrollbar.ShowIfNeeded

                If Me.DestroyVisibleRows = True Then
                    Me.RegenerateVisibleRows()
                End If

                If Scrollbar.Show = scrollbarSetting Then Return True

                ' An empty row list means there is nothing to scroll.
                If Me.VisibleRows.Count < 1 Then
                    Return False
                End If

                Return Not Me.VisibleRows(0).IsAbsoluteFirstRow() OrElse Not Me.IsLastRowVisible(fAssumeColScrollbarsVisible)

            Case Scrollbar.Hide
                Return False
            Case Else
                Return True
        End Select

    End Function

    ''' <summary>
    ''' The drag counter is relative to the pivot, so it restarts whenever the pivot changes,
    ''' including when the pivot is cleared with Nothing.
    ''' </summary>
    Public Sub SetPivotItem(gridItem As GridItemBase)
        Me.pivotItem = gridItem
        Me.rowsScrolledDuringDrag = 0
    End Sub

    ''' <summary>
    ''' Starts from the data area's rectangle for the width, takes Extent as the height, and shifts
    ''' it vertically so its top sits at Origin. For example, a data area at Y=20 and an Origin of
    ''' 150 give an offset of 130, so the rectangle's top is 150.
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Overrides ReadOnly Property Rect() As Rectangle
        Get
            'Region that spans the width of the data area
            Dim rect2 As Rectangle = Me.Layout.DataArea
            rect2.Height = Me.Extent

            'Move the rect down to the origin of this region
            rect2.Offset(0, Me.Origin - rect2.Top)

            Return rect2
        End Get
    End Property

    ''' <summary>
    ''' Runs a Last scroll with forceScroll raised, and any exception thrown by OnScroll is
    ''' swallowed. OnScroll consumes and clears the flag, and the previous value is then put back.
    ''' </summary>
    Friend Sub ScrollToEnd()
        Dim oldForce As Boolean = Me.forceScroll

        Me.forceScroll = True

        Try
            Me.OnScroll(Me.ScrollBarInfo, System.Windows.Forms.ScrollEventType.Last)
        Catch
        End Try

        Me.forceScroll = oldForce
    End Sub

    Friend Sub RegenerateVisibleRows()
        Me.RegenerateVisibleRows(True)
    End Sub

    ''' <summary>
    ''' Rebuilds only when the destroy flag is set, and ignores reentrant calls made during the
    ''' rebuild. The flag is cleared before RecreateRowList runs, so any SetDestroyVisibleRows call
    ''' made during recreation leaves it set for the next rebuild. A scrollbar placement that
    ''' PositionScrollbar deferred is carried out here once the rows exist.
    ''' </summary>
    Friend Sub RegenerateVisibleRows(resetScrollInfo As Boolean)
        If Me.regeneratingRows Then Return
        If Me.destroyVisibleRowsValue Then
            Me.destroyVisibleRowsValue = False
            Me.regeneratingRows = True
            Try
                Me.Layout.ViewStyleImpl.RecreateRowList(Me)

                If Me.scrollbarPositionDirty Then Me.PositionScrollbar(True)
                If resetScrollInfo Then Me.ResetScrollInfo()

            Finally
                Me.regeneratingRows = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Called with a row that is about to be deleted. If that row is at the top, the next visible
    ''' row replaces it, or the previous one if there is no next row. If neither exists, the field
    ''' still points at the deleted row, and the FirstRow getter's IsStillValid check handles it
    ''' later.
    ''' </summary>
    Friend Sub AdjustFirstRow(rowBeingDeleted As UltraGridRow)

        If Not Me.firstRowValue Is Nothing Then

            'if the row we are deleting is the first row visible in this
            'scroll region we need to make sure firstRow is set to a
            'valid row. Get the next visible row. If there is none get the previous
            'visible row.
            If Not rowBeingDeleted Is Nothing AndAlso rowBeingDeleted Is Me.firstRowValue Then
                Dim newFirstRow As UltraGridRow = Me.firstRowValue.GetNextVisibleRow(True)

                If newFirstRow Is Nothing Then
                    newFirstRow = Me.firstRowValue.GetPrevVisibleRow()
                End If

                If Not newFirstRow Is Nothing Then
                    Me.firstRowValue = newFirstRow
                End If
            End If
        End If

    End Sub

    '/// <summary>
    '/// firstRow property of the RowScrollRegion class
    '/// </summary>
    Public Property FirstRow() As UltraGridRow
        Get
            ' Repairs the stored top row lazily and saves the repaired value. It climbs the parent
            ' chain while the row is under a collapsed ancestor, is no longer valid, or is hidden
            ' (as confirmed by the view style). For example, collapsing a child row's parent makes
            ' the parent the first row. If the chain runs out, it falls back to the first visible
            ' root row. For a card-view band 0 it then tries row 0, unless the view style says to
            ' remove it.
            Dim firstRowHidden As Boolean

            While Not Me.firstRowValue Is Nothing
                firstRowHidden = Me.firstRowValue.HiddenResolved

                ' Reading HiddenResolved may cause the rows to be regenerated,
                ' so check again.
                If Me.firstRowValue Is Nothing Then
                    Exit While
                End If

                ' Don't call these functions if our view style
                ' implementation is not instantiated yet.
                '
                If firstRowHidden AndAlso Not Me.Layout.ViewStyleImpl Is Nothing Then
                    firstRowHidden = Me.Layout.ViewStyleImpl.VerifyShouldRemoveHiddenRow(Me, Me.firstRowValue, False)
                End If

                If Me.firstRowValue.AllAncestorsExpanded _
                    AndAlso Me.firstRowValue.IsStillValid _
                    AndAlso (Not firstRowHidden) Then
                    Exit While
                End If

                ' move up to the parent row
                '
                Me.firstRowValue = Me.firstRowValue.ParentRow
            End While

            ' if firstRow is not set, set it to the first root row
            If Me.firstRowValue Is Nothing Then
                Me.firstRowValue = Me.Layout.Rows.GetFirstVisibleRow()
            End If

            ' If we're still null - then try to fall back to the first row in the first band
            ' (probably a card view)
            If Me.firstRowValue Is Nothing Then
                Dim gridLayout As UltraGridLayout = Me.Layout
                ' Used only when band 0 is a card view and the root collection has rows.
                If gridLayout IsNot Nothing AndAlso gridLayout.Bands IsNot Nothing AndAlso gridLayout.Bands.Count > 0 _
                    AndAlso gridLayout.Bands(0).CardView AndAlso gridLayout.Rows IsNot Nothing AndAlso gridLayout.Rows.Count > 0 Then

                    Dim row As UltraGridRow = gridLayout.Rows(0)
                    If Not Me.Layout.ViewStyleImpl.VerifyShouldRemoveHiddenRow(Me, row, False) Then
                        Me.firstRowValue = row
                    End If
                End If

            End If

            Return Me.firstRowValue
        End Get

        Set(Value As UltraGridRow)

            ' Only a real change does anything. A row from another layout is rejected before any
            ' state changes.
            If Not Value Is Me.firstRowValue Then
                If Not Value Is Nothing AndAlso Not Value.Band.Layout Is Me.Layout Then
                    Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_247"))
                End If

                ' Check if there is an outstanding queued active row change
                ' and if so process it immediately
                '
                If Not Me.Layout Is Nothing AndAlso _
                    Not Me.Layout.Grid Is Nothing AndAlso _
                    Not Me.Layout.Grid.TempActiveRow Is Nothing AndAlso _
                    Not Me.Layout.Grid.ActiveRow Is Me.Layout.Grid.TempActiveRow Then
                    ' The paint-timer handler is called directly with Nothing arguments to settle
                    ' the queued active row before the top row moves.
                    Me.Layout.Grid.PaintTimer_Tick(Nothing, Nothing)
                End If

                ' Ancestors are expanded so that the getter does not immediately climb from the
                ' new row back up to a collapsed parent. The row list is then marked stale and the
                ' region repainted.
                Me.firstRowValue = Value
                If Not Me.firstRowValue Is Nothing Then
                    Me.firstRowValue.ExpandAncestors()
                End If

                Me.SetDestroyVisibleRows()
                Me.VisibleRows.Dirty = True
                Me.Invalidate()
            End If
        End Set
    End Property

    Friend Function GetPivotItem() As GridItemBase
        Return Me.pivotItem
    End Function

    '/// <summary>
    '/// Height property of the RowScrollRegion class
    '/// </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public Property Height() As Integer

        Get
            ' The getter returns the clipped extent, but the setter writes the raw Extent. A value
            ' larger than the data area therefore reads back smaller. For example, setting 500
            ' with an Origin of 100 and a data area bottom of 420 reads back 320.
            Return Me.GetClippedExtent()
        End Get

        Set(Value As Integer)
            ' Changing the height dirties the grid element (the True argument), then raises a
            ' Height change notice. Setting the current value does neither.
            If Value <> Me.Extent Then
                Me.Extent = Value
                If Not Me.Layout Is Nothing Then
                    Me.Layout.DirtyGridElement(True)
                End If

                Me.NotifyPropChange(PropertyIds.Height, Nothing)
            End If
        End Set
    End Property 'Height

    ''' <summary>
    ''' Limits Extent so the region does not pass the inner bottom of the data area. For example, an
    ''' Extent of 400, an Origin of 100 and a data-area bottom of 420 give 320. This clipping
    ''' applies only to display and print layouts. For those, a missing layout element gives 0,
    ''' while a missing data-area element leaves Extent unchanged. A zero or negative Extent is
    ''' never clipped and ends as 0.
    ''' </summary>
    Friend Function GetClippedExtent() As Integer
        Dim calcExtent As Integer

        calcExtent = Me.Extent

        If calcExtent > 0 Then
            If Me.Layout.IsDisplayLayout OrElse Me.Layout.IsPrintLayout Then
                Dim elem As UIElement = Me.Layout.GetUIElement(False)

                If Not elem Is Nothing Then
                    elem = elem.GetDescendant(GetType(DataAreaUIElement))
                    If Not elem Is Nothing Then
                        Dim clipRect As Rectangle = elem.RectInsideBorders

                        If calcExtent > (clipRect.Bottom - Me.Origin) Then
                            calcExtent = (clipRect.Bottom - Me.Origin)
                        End If
                    End If
                Else
                    calcExtent = 0
                End If
            End If
        End If

        If calcExtent < 0 Then
            calcExtent = 0
        End If

        Return calcExtent
    End Function

    '/// <summary>
    '/// Width property of the RowScrollRegion class
    '/// </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Width() As Integer

        Get
            ' Intersects the layout's client rectangle with the data area's inner rectangle. If
            ' the elements are missing, the whole client width is used. An empty intersection
            ' gives width 0.
            Dim clipRect As Rectangle = Me.Layout.ClientRect

            Dim elem As UIElement = Me.Layout.GetUIElement(True)

            If Not elem Is Nothing Then
                elem = elem.GetDescendant(GetType(DataAreaUIElement))
                If Not elem Is Nothing Then
                    clipRect = Rectangle.Intersect(clipRect, elem.RectInsideBorders)
                End If
            End If

            Dim regionWidth As Integer = clipRect.Width

            If regionWidth < 0 Then regionWidth = 0

            Return regionWidth
        End Get
    End Property 'Width

    ''' <summary>
    ''' Gives the public API the same path that scrollbar input takes. Each action maps to the
    ''' matching ScrollEventType and goes through OnScroll. Clones are rejected. Afterwards
    ''' lastScrollType is left at EndScroll, as the keyboard and drag paths also do.
    ''' </summary>
    Public Sub Scroll(action As RowScrollAction)
        If Me.IsClone Then Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_248"))

        ' An uninitialized ScrollEventType value. Every valid action overwrites it, and any other
        ' action throws before it is used.
        Dim scrollType As System.Windows.Forms.ScrollEventType = Nothing

        Select Case action
            Case RowScrollAction.LineUp
                scrollType = System.Windows.Forms.ScrollEventType.SmallDecrement

            Case RowScrollAction.LineDown
                scrollType = System.Windows.Forms.ScrollEventType.SmallIncrement

            Case RowScrollAction.PageUp
                scrollType = System.Windows.Forms.ScrollEventType.LargeDecrement

            Case RowScrollAction.PageDown
                scrollType = System.Windows.Forms.ScrollEventType.LargeIncrement

            Case RowScrollAction.Top
                scrollType = System.Windows.Forms.ScrollEventType.First

            Case RowScrollAction.Bottom
                scrollType = System.Windows.Forms.ScrollEventType.Last

            Case Else
                Throw New InvalidEnumArgumentException()
        End Select

        Me.OnScroll(Me.ScrollBarInfo, scrollType)

        Me.lastScrollType = System.Windows.Forms.ScrollEventType.EndScroll
    End Sub

    ''' <summary>
    ''' Hidden cells are ignored. The row is scrolled vertically first, and then horizontally in the
    ''' validated column region. A card row is instead scrolled within its card area, so the cell's
    ''' column is not scrolled to.
    ''' </summary>
    Public Sub ScrollCellIntoView(cell As UltraGridCell, colScrollRegion As ColScrollRegion)
        If Not cell.Hidden Then

            Dim csr As ColScrollRegion = Me.Layout.ValidateColRegionParam(colScrollRegion)

            Me.ScrollRowIntoView(cell.Row)

            If cell.Row.IsCard Then
                cell.Row.ParentCollection.ScrollCardIntoView(cell.Row, csr)
            Else
                csr.ScrollColIntoView(cell.Column)
            End If
        End If

    End Sub

    ''' <summary>
    ''' When Extent is 0, fetching the layout element lets layout set the size, and Extent is read
    ''' again after that call.
    ''' </summary>
    Friend ReadOnly Property SafeExtent() As Integer
        Get
            'if the layout's container (e.g. the grid) has not been fully instantiated,
            'force its layout re-calculation.
            If Me.Extent = 0 Then
                Me.Layout.GetUIElement(False)
            End If

            Return Me.Extent
        End Get
    End Property

    ''' <summary>
    ''' The extent is compared before the base call updates it. Only a change of height marks the
    ''' rows stale: moving the origin from 100 to 140 with the same extent keeps the current row
    ''' list.
    ''' </summary>
    Friend Overrides Sub SetOriginAndExtent(origin As Integer, extent As Integer)
        Dim regenerateRows As Boolean = Not (Me.Extent = extent)

        MyBase.SetOriginAndExtent(origin, extent)

        If regenerateRows Then
            Me.SetDestroyVisibleRows()
        End If
    End Sub

    ''' <summary>
    ''' The trigger is a zero Extent, not a zero Origin, matching SafeExtent.
    ''' </summary>
    Private ReadOnly Property SafeOrigin() As Integer
        Get
            'if the layout's container (e.g. the grid) has not been fully instantiated,
            'force its layout re-calculation.
            If Me.Extent = 0 Then
                Me.Layout.GetUIElement(False)
            End If

            Return Me.Origin
        End Get
    End Property

    ''' <summary>
    ''' Like GetClippedExtent, but it applies only to display layouts and reads the size through
    ''' SafeExtent. It also differs on missing elements: when the data-area element is missing it
    ''' gives 0, and when the layout element is missing it keeps the extent. Negative results are
    ''' raised to 0.
    ''' </summary>
    Friend ReadOnly Property ClippedExtent() As Integer
        Get
            Dim clippedExtent_ As Integer

            clippedExtent_ = Me.SafeExtent

            If clippedExtent_ > 0 AndAlso Me.Layout.IsDisplayLayout Then
                Dim elem As UIElement = Me.Layout.GetUIElement(False)

                If Not elem Is Nothing Then
                    elem = elem.GetDescendant(GetType(DataAreaUIElement))
                    If Not elem Is Nothing Then
                        Dim clipRect As Rectangle = elem.RectInsideBorders

                        If clippedExtent_ > (clipRect.Bottom - Me.SafeOrigin) Then
                            clippedExtent_ = (clipRect.Bottom - Me.Origin)
                        End If
                    Else
                        clippedExtent_ = 0
                    End If
                End If
            End If

            If clippedExtent_ < 0 Then
                clippedExtent_ = 0
            End If

            Return clippedExtent_
        End Get

    End Property

    '/// <summary>
    '/// Index property of the RowScrollRegion class
    '/// </summary>
    <MergableProperty(False), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Index() As Integer
        Get
            ' -1 while the region belongs to no collection, for example a region built with the
            ' public constructor that has not been added yet.
            Return If(Me.collectionValue Is Nothing, -1, DirectCast(Me.collectionValue, RowScrollRegionsCollection).IndexOf(Me))
        End Get
    End Property 'Index

    '/// <summary>
    '/// splits the RowScrollRegion
    '/// </summary>
    Public Function Split() As RowScrollRegion
        ' An extent of 0 asks Split to divide this region into two halves.
        Return Me.Split(0)
    End Function

    ''' <summary>
    ''' Makes a new region of the given height above this one, separated by a splitter bar. It
    ''' requires an UltraGrid, a non-fixed sizing mode, a non-clone, a non-negative extent and room
    ''' under MaxRowScrollRegions (0 means no limit). For example, with a clipped extent of 400 and
    ''' a splitter width of 6, an extent of 100 leaves this region 294 high and the new one 100. An
    ''' extent of 0 gives 197 each.
    ''' </summary>
    Public Function Split(extent As Integer) As RowScrollRegion
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_51"))
        End If

        If Me.SizingMode = SizingMode.Fixed Then
            Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_52"))
        End If

        If Not Me.ClonedFrom Is Nothing Then
            Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_249"))
        End If

        If extent < 0 Then
            Throw New ArgumentOutOfRangeException(Infragistics.Shared.SR.GetString("LE_ArgumentOutOfRangeException_250"))
        End If

        If Me.Layout.MaxRowScrollRegions > 0 AndAlso Me.Layout.RowScrollRegions.Count >= Me.Layout.MaxRowScrollRegions Then
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_251"))
        End If

        ' Call this to have the UIElement positioned to its final dimensions.
        '
        Me.Layout.GetUIElement(True, True)

        Dim thisExtent As Integer = Me.ClippedExtent
        Dim newExtent As Integer = extent
        Dim splitterWidth As Integer = Me.Layout.SplitterBarWidth

        ' There must be room for the new height plus the splitter. For example, asking for 396 out
        ' of 400 with a splitter of 6 throws, because 400 < 402.
        If extent > 0 AndAlso thisExtent < (newExtent + splitterWidth) Then
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_56"))
        End If

        ' calculate the extents
        '
        Dim totalWidth As Integer

        ' The only way to get here with a positive extent is when exactly the splitter width would
        ' remain. For example, asking for 394 out of 400 with a splitter of 6 halves the region as
        ' if 0 had been passed.
        If newExtent <= 0 OrElse (thisExtent - newExtent) <= splitterWidth Then
            totalWidth = thisExtent

            thisExtent = (thisExtent - splitterWidth) \ 2

            newExtent = totalWidth - (thisExtent + splitterWidth)
        ElseIf newExtent < thisExtent Then
            thisExtent -= (newExtent + splitterWidth)
        Else
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_56"))
        End If

        ' A tiny region cannot be split. For example, a clipped extent of 5 with a splitter of 6
        ' halves to 0 and leaves -1 for the new region, so this throws.
        If thisExtent <= 0 OrElse _
            newExtent <= 0 Then
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_57"))
        End If

        ' The index is captured before the insert. The new region goes in at this region's old
        ' index, so it sits above this one.
        Dim origIndex As Integer = Me.Index

        Dim csrNew As New RowScrollRegion(CType(Me.collectionValue, RowScrollRegionsCollection))

        ' set the new region's extent and origin
        '
        csrNew.SetOriginAndExtent(Me.Origin, newExtent)

        Dim beforeEventArgs As New BeforeRowRegionSplitEventArgs(Me, csrNew)

        grid.FireEvent(GridEventIds.BeforeRowRegionSplit, beforeEventArgs)

        If beforeEventArgs.Cancel Then
            ' A cancelled split returns Nothing and leaves this region untouched. The new region
            ' was never inserted into the collection.
            Return Nothing
        End If

        ' Now that we checked for the event being cancelled,
        ' set the origin and extent of this region
        '
        Me.SetOriginAndExtent(Me.Origin + newExtent + splitterWidth, thisExtent)

        Me.Layout.RowScrollRegions.InternalInsert(csrNew, origIndex)

        Me.Layout.DirtyGridElement()

        ' notify that the size of the split scroll region(s) has changed.
        '
        Me.NotifyPropChange(PropertyIds.Width)
        Return csrNew
    End Function

    '/// <summary>
    '/// Returns the UIElement associated with 
    '/// this region/pair of regions.
    '/// </summary>
    '/// <param name="csr">col scroll region</param>
    '/// <returns>RowColRegionIntersectionUIElement or Nothing</returns>
    Public Function GetUIElement(csr As ColScrollRegion) As RowColRegionIntersectionUIElement
        ' First, get the UIElement for the layout.
        '
        Dim elem As UIElement = Me.Layout.GetUIElement(True)

        ' This method requires the col scroll region parameter
        ' to be valid.
        '
        Dim validatedCsr As ColScrollRegion = Me.Layout.ValidateColRegionParam(csr)

        ' Valid object, so return the UIElement.
        '
        Dim params As Object() = New Object() {validatedCsr, Me}

        elem = elem.GetDescendant(GetType(RowColRegionIntersectionUIElement), params)
        Return CType(elem, RowColRegionIntersectionUIElement)
    End Function

    '/// <summary>
    '/// Top property of the RowScrollRegion class
    '/// </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
    Public ReadOnly Property Top() As Integer
        Get
            ' Goes through SafeOrigin, so reading Top on a region that has no size yet first lets
            ' layout size it.
            Return Me.SafeOrigin
        End Get

    End Property

    ''' <summary>
    ''' Height available for rows in this region. Clones forward to the original. A Nothing column
    ''' region falls back to the active one, and the method throws if none exists. In the last
    ''' visible region, a horizontal bar on the column region takes space at the bottom. For
    ''' example, a clipped extent of 300 and a bar height of 17 leave 283. The result is never
    ''' negative.
    ''' </summary>
    Friend Function GetClientHeight(csr As ColScrollRegion) As Integer

        If Me.IsClone Then
            Return Me.ClonedFrom.GetClientHeight(csr)
        End If

        ' First try the parameter, then try getting the active
        ' colscrollRegion.
        '
        If csr Is Nothing Then
            csr = Me.Layout.GetActiveColScrollRegion(True)
        End If

        If csr Is Nothing Then
            Throw New InvalidOperationException(Infragistics.Shared.SR.GetString("LE_InvalidOperationException_252"))
        End If

        Dim clientHeight As Integer = Me.ClippedExtent

        If Me.IsLastVisibleRegion AndAlso csr.WillScrollbarBeShown() Then
            clientHeight -= System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight
            If clientHeight < 0 Then clientHeight = 0
        End If

        Return clientHeight
    End Function 'GetClientHeight

    '/// <summary>
    '/// Scrolls the region if necessary to bring the row into the view.
    '/// </summary>
    '/// <param name="row">UltraGridRow object</param>
    Public Sub ScrollRowIntoView(row As UltraGridRow)
        ' The public overload always leaves edit mode when it needs to scroll.
        Me.ScrollRowIntoView(row, True)
    End Sub

    ''' <summary>
    ''' First scrolls one line at a time while the target row is visible but cut off at the bottom.
    ''' If the row is not in view at all, it becomes the first row. If that leaves the last row
    ''' showing, the region moves up as far as it can while still keeping the last row fully
    ''' visible. The call paints synchronously at the end.
    ''' </summary>
    Friend Sub ScrollRowIntoView(row As UltraGridRow, exitEditMode As Boolean)
        Me.RegenerateVisibleRows()

        ' save the first row
        ' 
        Dim firstRowSave As UltraGridRow = Me.FirstRow

        If Not Me.Layout Is row.Layout Then
            Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_253"))
        End If

        ' Hidden rows cannot be shown, so the call does nothing for them.
        If row.HiddenResolved Then Return

        ' Cards are placed by their collection inside the card area, not by row scrolling.
        If row.IsCard Then
            row.ParentCollection.ScrollCardIntoView(row, Me)
            Return
        End If

        Dim visRows As VisibleRowsCollection
        ' first try to scroll the row into view without repositioning
        '
        Dim clientHeight As Integer = Me.GetClientHeight(Me.Layout.GetActiveColScrollRegion(False))

        ' During initialization clientHeight can legitimately be zero
        ' which would result in an infinite loop
        '
        If clientHeight = 0 Then
            ' With no client height, the scroll loop below could never fit the row. The row is
            ' simply made the first row, and the list is rebuilt on a later pass.
            Me.SetFirstRow(row, False)
            Me.SetDestroyVisibleRows(True)
            Return
        End If

        Do
            Me.Layout.ViewStyleImpl.VerifyRowList(Me)

            Dim i As Integer

            visRows = Me.VisibleRows

            Dim count As Integer = visRows.Count

            ' The loop stops as soon as the row fits. For example, a row at top 250 with
            ' TotalHeight 60 and a client height of 300 reaches 310, so the region scrolls one
            ' line and checks again. At top 230 it reaches 290 and fits.
            For i = 0 To count - 1
                Dim curVisibleRow As VisibleRow = visRows(i)

                If Not curVisibleRow.Row Is row Then Continue For

                If Me.VisibleRows(0) Is curVisibleRow Then Exit Sub

                If curVisibleRow.GetTopOfRow() + row.TotalHeight <= clientHeight Then Exit Sub

                ' If OnScroll fails, for example because edit mode could not be left or the scroll
                ' was cancelled, the method gives up without moving the first row.
                If Not Me.OnScroll(Me.ScrollBarInfo, System.Windows.Forms.ScrollEventType.SmallIncrement, exitEditMode, False) Then Exit Sub

                Me.lastScrollType = System.Windows.Forms.ScrollEventType.EndScroll

                ' the scroll succeeded so go through the whole loop again
                ' and see if we need to scroll again
                '
                Exit For
            Next i

            ' if the row was not found get out of the outer loop
            '
            If i >= count Then Exit Do
        Loop

        ' make the row the first row and regenerate the visible row list
        '
        Me.SetFirstRow(row, False)
        ' Passing False to RegenerateVisibleRows skips the scrollbar reset, because
        ' ResetScrollInfo runs once at the end.
        Me.SetDestroyVisibleRows()
        Me.RegenerateVisibleRows(False)

        ' we are at the bottom so try to scroll up now as far as we can
        '
        If Me.IsLastRowVisible(True) Then
            Try
                Me.dontUpdateInOnScroll = True

                Dim firstRowAfterScroll As UltraGridRow = Nothing
                ' Each pass records the first row and then scrolls up one line. The loop stops
                ' when the top no longer moves or when the last row stops being fully visible.
                ' firstRowAfterScroll is then the highest top row for which the last row was still
                ' visible, and the region is put back there.
                Do
                    firstRowAfterScroll = Me.FirstRow
                    Me.OnScroll(Me.ScrollBarInfo, System.Windows.Forms.ScrollEventType.SmallDecrement, exitEditMode, False)
                Loop While firstRowAfterScroll IsNot Me.FirstRow AndAlso
                    Me.IsLastRowVisible(False)

                ' Every pass of the loop above sets this variable, so the region is always put
                ' back on the recorded row.
                If firstRowAfterScroll IsNot Nothing Then
                    row = firstRowAfterScroll
                    Me.SetFirstRow(row, False)
                    Me.SetDestroyVisibleRows()
                    Me.RegenerateVisibleRows(False)
                End If

            Finally
                Me.dontUpdateInOnScroll = False
            End Try
        End If

        ' If we are displaying a partial row at the top
        ' and we scroll up, we'll have the partial row and the first
        ' full row in view. In that case, scroll down one line to position
        ' the target row at the top.
        '
        If Me.VisibleRows.Count > 1 _
            AndAlso firstRowSave Is Me.VisibleRows(1).Row Then
            Me.SetFirstRow(firstRowSave, False)
            Me.SetDestroyVisibleRows()
            Me.RegenerateVisibleRows(False)
            Me.OnScroll(Me.ScrollBarInfo, System.Windows.Forms.ScrollEventType.SmallDecrement, exitEditMode, False)
            Return
        End If

        ' otherwise redraw the row scroll region
        '
        Me.Invalidate()
        Me.ResetScrollInfo()

        CType(Me.Layout.Grid, System.Windows.Forms.Control).Update()
    End Sub

    ''' <summary>
    ''' Runs the card-area variant with scrollWholeCardArea True, so the whole card area is brought
    ''' into view.
    ''' </summary>
    Friend Sub EnsureRowIsFullyInView(row As UltraGridRow, exitEditMode As Boolean)
        Me.EnsureRowIsFullyInView(row, exitEditMode, True)
    End Sub

    ''' <summary>
    ''' Makes a child row, or a card's area, fully visible when its bottom falls below the client
    ''' height. The first pass finds the row and measures the shortfall. A row at index 0 or tier 0
    ''' is left as it is. The second pass picks the first row whose top is past the shortfall plus
    ''' the fixed header height, or the target itself. For a tier below 2 it scrolls one line,
    ''' otherwise that row becomes the first row. Example: a client height of 300, a top of 260 and
    ''' a required 80 give a shortfall of 40.
    ''' </summary>
    Friend Sub EnsureRowIsFullyInView(row As UltraGridRow, exitEditMode As Boolean, scrollWholeCardArea As Boolean)
        Dim visibleRowCount As Integer = Me.VisibleRows.Count
        Dim rowRequiredHeight As Integer = 0
        Dim extraRowsHeights As Integer = 0
        Dim foundTopRow As Boolean = False

        Dim clientHeight As Integer = Me.GetClientHeight(Me.Layout.GetActiveColScrollRegion(False))

        Dim i As Integer
        Dim availableHeight As Integer
        For i = 0 To visibleRowCount - 1
            Dim vr As VisibleRow = Me.VisibleRows(i)

            ' For a card, any visible row that shares the card's parent collection counts as the
            ' target's card area.
            If row.IsCard Then
                If row.ParentCollection Is vr.Row.ParentCollection Then

                    foundTopRow = True

                    ' set the height the row requires to be shown
                    '
                    If Not scrollWholeCardArea Then
                        rowRequiredHeight = row.CardHeight
                    Else
                        ' With scrollWholeCardArea, the band's required card-area height is used
                        ' instead of a single card's height.
                        rowRequiredHeight = vr.Band.CalculateRequiredCardAreaHeight(1)
                    End If
                End If
            ElseIf vr.Row Is row Then

                foundTopRow = True

                ' set the height the row requires to be shown
                '
                rowRequiredHeight = row.TotalHeight
            End If

            If foundTopRow Then

                ' if this is the first visible row or if this row is a level 0 row
                ' then get out
                '
                If i = 0 OrElse vr.Tier = 0 Then Exit Sub

                ' see if there is enough space in the client height to accomodate
                ' the required height of this row
                '
                availableHeight = clientHeight - vr.GetTopOfRow(True)

                If availableHeight >= rowRequiredHeight Then Exit For

                extraRowsHeights = rowRequiredHeight - availableHeight

                Exit For
            End If
        Next i

        ' if we didn't find the top row then set the new first row
        '
        If Not foundTopRow Then
            ' A row that is not in view is made the first row directly, and the visible list is
            ' left to be rebuilt.
            If exitEditMode AndAlso Not Me.Layout.ActiveCell Is Nothing Then
                Me.Layout.ActiveCell.ExitEditMode()
            End If

            Me.SetFirstRow(row, True)
            Me.SetDestroyVisibleRows()

            Exit Sub
        End If

        If extraRowsHeights < 1 Then Exit Sub

        If exitEditMode AndAlso Not Me.Layout.ActiveCell Is Nothing Then
            Me.Layout.ActiveCell.ExitEditMode()
        End If

        ' The fixed header height shifts the threshold, so the chosen row starts below both the
        ' shortfall and the header.
        Dim originalMinHeight As Integer = Me.Layout.ViewStyleImpl.GetFixedHeaderHeight()

        foundTopRow = False
        For i = 1 To visibleRowCount - 1
            Dim vr As VisibleRow = Me.VisibleRows(i)

            If row.IsCard Then
                If row.ParentCollection Is vr.Row.ParentCollection Then
                    foundTopRow = True
                End If
            Else
                If vr.Row Is row Then
                    foundTopRow = True
                End If
            End If

            'stop when the target row is reached or when a row is found below
            'the extra height that is needed
            If foundTopRow OrElse vr.GetTop() >= extraRowsHeights + originalMinHeight Then
                ' Rows in tiers 0 and 1 move by a line scroll. A successful scroll returns right
                ' away. Deeper rows become the first row directly.
                If vr.Tier < 2 Then
                    If Me.OnScroll(Me.ScrollBarInfo, System.Windows.Forms.ScrollEventType.SmallIncrement, exitEditMode, False) Then
                        Me.lastScrollType = System.Windows.Forms.ScrollEventType.EndScroll
                        Return
                    End If
                Else
                    Me.SetFirstRow(vr.Row, True)
                    Me.SetDestroyVisibleRows()
                End If

                Exit For
            End If
        Next i
    End Sub

    Friend Sub SetDestroyVisibleRows()
        Me.SetDestroyVisibleRows(True, False)
    End Sub

    Friend Sub SetDestroyVisibleRows([Set] As Boolean)
        Me.SetDestroyVisibleRows([Set], False)
    End Sub

    ''' <summary>
    ''' Dirties the grid element without dirtying the metrics, then sets the flag. Passing False
    ''' cancels a pending rebuild. setScrollToBeginning also clears the pivot and the first row, so
    ''' the FirstRow getter falls back to the first visible root row.
    ''' </summary>
    Friend Sub SetDestroyVisibleRows([Set] As Boolean, setScrollToBeginning As Boolean)
        'We're invalidating but there is no need to dirty the metrics
        'so the overload of DirtyGridElement is called explicitly

        If Not Me.Layout Is Nothing Then
            Me.Layout.DirtyGridElement(False, False)
        End If

        Me.destroyVisibleRowsValue = [Set]

        If setScrollToBeginning Then
            Me.SetPivotItem(Nothing)
            Me.SetFirstRow(Nothing)
        End If
    End Sub

    Private Sub GetRegionRect(ByRef regionRect As Rectangle)
        Me.GetRegionRect(regionRect, Nothing, True, False)
    End Sub

    Private Sub GetRegionRect(ByRef regionRect As Rectangle, csr As ColScrollRegion)
        Me.GetRegionRect(regionRect, csr, True, False)
    End Sub

    Private Sub GetRegionRect(ByRef regionRect As Rectangle, csr As ColScrollRegion, clipToParent As Boolean)
        Me.GetRegionRect(regionRect, csr, clipToParent, False)
    End Sub

    ''' <summary>
    ''' Computes this region's rectangle. Clones forward to the original with the default options,
    ''' whatever arguments they were given. The horizontal span comes from the given column region,
    ''' else from the data area element, else from the first visible column region's origin to the
    ''' end of the last one. For example, regions at 0 (300 wide) and 306 (200 wide) give X 0 and
    ''' Width 506. The vertical span comes from Origin and Extent. Shown scrollbars are then taken
    ''' off, with optional clipping to the data area and to the parent.
    ''' </summary>
    Private Sub GetRegionRect(ByRef regionRect As Rectangle, colRegion As ColScrollRegion, clipToParent As Boolean, clipToDataArea As Boolean)

        If Not Me.ClonedFrom Is Nothing Then
            Me.ClonedFrom.GetRegionRect(regionRect)
            Return
        End If

        Dim dataAreaRect As Rectangle = New Rectangle(0, 0, 0, 0)
        Dim dataAreaElement As UIElement = Nothing
        Dim regionElement As UIElement = Me.Layout.GetUIElement(False)

        If Not regionElement Is Nothing Then
            dataAreaElement = regionElement.GetDescendant(GetType(DataAreaUIElement))
            If Not dataAreaElement Is Nothing Then
                dataAreaRect = dataAreaElement.RectInsideBorders
            End If
        End If

        If Not colRegion Is Nothing Then
            regionRect.X = colRegion.Origin
            regionRect.Width = colRegion.Extent

        ElseIf Not dataAreaElement Is Nothing Then
            regionRect = dataAreaElement.Rect
        Else
            regionRect.X = Me.Layout.GetColScrollRegions(False).GetNextVisibleRegion(Nothing, False).Origin

            Dim lastVisibleRegion As ColScrollRegion = CType(Me.Layout.GetColScrollRegions(False).LastVisibleRegion, ColScrollRegion)

            regionRect.Width = lastVisibleRegion.Origin + lastVisibleRegion.Extent - regionRect.X
        End If

        regionRect.Y = Me.Origin
        regionRect.Height = Me.Extent

        If clipToDataArea AndAlso Not dataAreaElement Is Nothing Then
            regionRect = Rectangle.Intersect(regionRect, dataAreaRect)
        End If

        ' The horizontal bar is subtracted only when a column region was passed in. The vertical
        ' bar is subtracted whenever this region shows one.
        If Not colRegion Is Nothing AndAlso colRegion.WillScrollbarBeShown() Then
            regionRect.Height -= System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight
        End If
        If Me.WillScrollbarBeShown() Then
            regionRect.Width -= System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
        End If
        If clipToParent Then
            Me.Layout.ClipToParent(regionRect, True)
        End If
    End Sub

    ''' <summary>
    ''' Runs only on a clone made by OnScroll, and returns False on the original. Thumb events map
    ''' the thumb position to a row and move the clone there; other events let the view style
    ''' compute the scroll. At the end InternalScrollToNewFirstRow pushes the clone's result to the
    ''' original. A True result means the original now shows the new rows.
    ''' </summary>
    Friend Function ScrollRows(scrollType As System.Windows.Forms.ScrollEventType, ByRef src As ScrollRowsContext) As Boolean
        If Not Me.IsClone Then
            Return False
        End If

        Dim viewStyle As ViewStyleBase = Me.Layout.ViewStyleImpl

        If viewStyle Is Nothing Then
            Return False
        End If

        Select Case scrollType

            Case System.Windows.Forms.ScrollEventType.ThumbTrack

                Dim newFirstRowPos As Integer
                Dim newFirstRow As UltraGridRow

                Dim maxAllowableScrollPos As Integer = Me.Layout.RowScrollRange - 1
                ' The thumb position is scaled, then capped at the last scroll position. For
                ' example, a track position of 500 with a range of 300 maps to position 299.
                newFirstRowPos = src.scrollTrackPos * Me.scrollbarFactor

                If newFirstRowPos > maxAllowableScrollPos Then
                    newFirstRowPos = maxAllowableScrollPos
                End If

                newFirstRow = Me.Layout.GetRowAtScrollPos(newFirstRowPos)

                ' show the scroll tip for the row at the thumb position
                '
                If Not newFirstRow Is Nothing AndAlso newFirstRow.Band.ScrollTipsEnabled Then
                    Dim scrollTipText As String

                    Dim tipTool As ToolTip = Me.Layout.Grid.TooltipTool

                    If Not tipTool Is Nothing Then

                        ' The scrollbar rectangle is widened by one bar width on each side and
                        ' converted to screen coordinates. For example, a bar at X 480 and 17 wide
                        ' becomes X 463 and 51 wide.
                        Dim scrollbarRect As Rectangle = Me.ClonedFrom.ScrollbarRect

                        scrollbarRect.X -= System.Windows.Forms.SystemInformation.VerticalScrollBarWidth
                        scrollbarRect.Width += (2 * System.Windows.Forms.SystemInformation.VerticalScrollBarWidth)

                        scrollbarRect = CType(Me.Layout.Grid, System.Windows.Forms.Control).RectangleToScreen(scrollbarRect)

                        Dim cursorPos As Point = System.Windows.Forms.Cursor.Position

                        ' position the tip next to the cursor when the scroll tip
                        ' is first shown
                        '
                        If Not Me.ClonedFrom.isScrollTipActive Then
                            Dim tempScrollTipRect As Rectangle = Me.ClonedFrom.scrollTipRectValue
                            tempScrollTipRect.X = scrollbarRect.X
                            tempScrollTipRect.Y = Math.Max(cursorPos.Y, scrollbarRect.Y)
                            tempScrollTipRect.Size = System.Drawing.Size.Empty

                            Me.ClonedFrom.scrollTipRectValue = tempScrollTipRect
                            Me.ClonedFrom.isScrollTipActive = True
                        End If
                        Dim scrollTipRow As Integer = 0

                        scrollTipText = newFirstRow.GetScrollTip(scrollTipRow)

                        If scrollTipText IsNot Nothing AndAlso scrollTipText.Length > 0 Then
                            tipTool.SetMargin(3, 3, 0, 0)
                            tipTool.ToolTipText = scrollTipText

                            Dim requiredSize As Size = tipTool.CalcRequiredSize()

                            ' try to keep this on the same side as the scrollbar.
                            If Me.ClonedFrom.ScrollTipRect.X + requiredSize.Width > scrollbarRect.Left Then
                                Dim tempScrollTipRect As Rectangle = Me.ClonedFrom.scrollTipRectValue
                                tempScrollTipRect.Offset(-(tempScrollTipRect.X + requiredSize.Width - scrollbarRect.Left), 0)
                                Me.ClonedFrom.scrollTipRectValue = tempScrollTipRect
                            End If

                            ' if we need a bigger width than the one previously set
                            ' then reset it
                            '
                            If Me.ClonedFrom.ScrollTipRect.Width < requiredSize.Width Then
                                Dim tempScrollTipRect As Rectangle = Me.ClonedFrom.scrollTipRectValue
                                tempScrollTipRect.Width = requiredSize.Width
                                Me.ClonedFrom.scrollTipRectValue = tempScrollTipRect
                            End If

                            ' if we need a bigger height than the one previously set
                            ' then reset it
                            '
                            If Me.ClonedFrom.ScrollTipRect.Height < requiredSize.Height Then
                                Dim tempScrollTipRect As Rectangle = Me.ClonedFrom.scrollTipRectValue
                                tempScrollTipRect.Height = requiredSize.Height
                                Me.ClonedFrom.scrollTipRectValue = tempScrollTipRect
                            End If

                            tipTool.AutoPopDelay = 0
                            tipTool.Font = CType(Me.Layout.Grid, System.Windows.Forms.Control).Font

                            ' Only show the tip if it is not visible or doesn't cover the
                            ' scroll tip rect, to avoid flicker.
                            '
                            If Not tipTool.Control.Visible _
                            OrElse Not tipTool.Control.Bounds.Contains(Me.ClonedFrom.scrollTipRectValue) _
                            Then
                                tipTool.Show(Me.ClonedFrom.scrollTipRectValue, 0, True, True, True, scrollbarRect, True, False)
                            End If
                        End If
                    End If
                End If

                ' Outside the Immediate scroll style, thumb tracking only updates the tip.
                ' Returning False makes OnScroll stop, so the original region keeps its rows until
                ' ThumbPosition arrives.
                If ScrollStyle.Immediate <> Me.Layout.ScrollStyle Then
                    Return False
                Else
                    If newFirstRowPos > maxAllowableScrollPos Then
                        newFirstRowPos = maxAllowableScrollPos
                    End If

                    newFirstRow = Me.Layout.GetRowAtScrollPos(newFirstRowPos)

                    ' Only regenerate when the scroll actually changes.
                    Dim shouldRegenerate As Boolean = Me.firstRowValue IsNot newFirstRow

                    Me.SetFirstRow(newFirstRow)

                    If shouldRegenerate Then
                        viewStyle.RecreateRowList(Me)
                    End If

                    ' The original's list is flagged stale. invalidate True with a delta of 0
                    ' makes OnScroll repaint the whole region instead of moving pixels.
                    Me.ClonedFrom.SetDestroyVisibleRows(True)

                    src.invalidate = True

                    src.scrollDelta = 0
                End If

            Case System.Windows.Forms.ScrollEventType.ThumbPosition
                Dim maxAllowableScrollPos As Integer = Me.Layout.RowScrollRange - 1

                Dim newFirstRowPos As Integer = src.scrollTrackPos * Me.scrollbarFactor

                If newFirstRowPos > maxAllowableScrollPos Then
                    newFirstRowPos = maxAllowableScrollPos
                End If

                ' Only regenerate when the scroll actually changes.
                Dim newFirstRow As UltraGridRow = Me.Layout.GetRowAtScrollPos(newFirstRowPos)
                Dim shouldRegenerate2 As Boolean = Me.firstRowValue IsNot newFirstRow

                Me.SetFirstRow(newFirstRow)

                If shouldRegenerate2 Then
                    viewStyle.RecreateRowList(Me)
                End If

                Me.ClonedFrom.SetDestroyVisibleRows(True)

                src.invalidate = True

                src.scrollDelta = 0

            Case System.Windows.Forms.ScrollEventType.EndScroll

                ' Remove the scroll tip when we are done scrolling
                '
                If Me.ClonedFrom.isScrollTipActive Then
                    Me.ClonedFrom.isScrollTipActive = False
                    Dim tipTool As ToolTip = Me.Layout.Grid.TooltipTool
                    If Not tipTool Is Nothing Then
                        tipTool.Hide()
                    End If
                End If

                viewStyle.ScrollRows(src)

            Case Else
                viewStyle.ScrollRows(src)

        End Select

        ' If the commit fails and the clone had a nonzero scroll offset, the view style undoes its
        ' work and the data area is repainted. Because of that extra False passed to
        ' GetRegionRect, the rectangle is not clipped to the parent.
        If Not Me.InternalScrollToNewFirstRow(False) Then

            If Me.scrollOffsetValue <> 0 Then
                Dim dataAreaRect As Rectangle = New Rectangle(0, 0, 0, 0)
                Me.ClonedFrom.GetRegionRect(dataAreaRect, Nothing, False)

                viewStyle.ScrollRowsCancelled(src)

                If Not Me.Layout.Grid Is Nothing Then
                    Dim win As System.Windows.Forms.Control = Me.Layout.Grid.ControlForGridDisplay
                    win.Invalidate(dataAreaRect, False)
                End If
            End If

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Main scroll routine. It may first leave edit mode, and it fails with a cancelled scroll if
    ''' the cell stays in edit mode. It clones the region and runs ScrollRows on the clone. After a
    ''' commit it resets the scrollbar and repaints, either by moving the existing pixels by the
    ''' scroll delta and invalidating only the uncovered strip, or by invalidating the whole region.
    ''' AfterRowRegionScroll fires only when the first row changed. With exitEditMode False, an open
    ''' editor does not block the scroll.
    ''' </summary>
    Friend Overrides Function OnScroll(scrollBar As ScrollBarInfo, scrollType As System.Windows.Forms.ScrollEventType, _
        exitEditMode As Boolean, invalidateRegion As Boolean) As Boolean

        ' Exit edit mode on the active cell before scrolling rather than
        ' cancelling the scroll and losing the user's input.
        '
        If Not Me.Layout.ActiveCell Is Nothing Then
            If exitEditMode Then
                Me.Layout.ActiveCell.ExitEditMode()

                If Not Me.Layout.ActiveCell Is Nothing AndAlso Me.Layout.ActiveCell.IsInEditMode Then
                    scrollBar.CancelScroll(True)
                    Return False
                End If
            End If
        End If

        ' the scrolling is done on a clone of this region
        '
        Dim newCSR As RowScrollRegion = Me.Clone()

        If newCSR Is Nothing Then
            Return False
        End If

        ' determine if this occurs during a screen update
        '
        Dim duringScreenUpdate As Boolean = Not Me.Layout Is Nothing AndAlso _
            Not Me.Layout.Grid Is Nothing AndAlso Me.Layout.Grid.IsUpdating

        ' No synchronous painting happens while the grid is updating or while ScrollRowIntoView
        ' sets dontUpdateInOnScroll. In those cases invalidations are only queued.
        Dim wouldUpdate As Boolean = Not duringScreenUpdate AndAlso Not Me.dontUpdateInOnScroll

        Dim win As System.Windows.Forms.Control = If(Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing, Nothing, Me.Layout.Grid.ControlForGridDisplay)

        If wouldUpdate AndAlso Not _
            duringScreenUpdate AndAlso Not _
            Me.Layout.Grid Is Nothing AndAlso Not _
            win Is Nothing AndAlso _
            win.Created Then

            ' Any pending invalid areas are painted first, so the pixels that are about to be
            ' shifted are current.
            win.Update()
        End If

        Dim oldFirstRow As UltraGridRow = Me.firstRowValue

        ' Get the region's rectangle for all the following calculations.
        Dim regionRect As New Rectangle(0, 0, 0, 0)
        ' The rectangle is clipped to the data area but not to the parent. It is used for the
        ' scroll context and for all the repaint calculations below.
        Me.GetRegionRect(regionRect, Nothing, False, True)

        ' Cards are checked both before and after the scroll, and if either check finds cards, the
        ' whole region is invalidated instead of having its pixels moved.
        Dim cardsInView As Boolean = Me.AreCardsInView(True)

        Dim src As New ScrollRowsContext(scrollType, newCSR, Me.ScrollBarInfo.Value, _
            Me.ScrollBarInfo.Minimum, Me.ScrollBarInfo.Maximum, regionRect)

        ' forceScroll is consumed by one scroll only.
        src.forceScroll = Me.forceScroll
        Me.forceScroll = False

        Dim scrollSucceeded As Boolean = newCSR.ScrollRows(scrollType, src)

        ' On failure nothing is repainted, the scrollbar is not reset, and no After event fires.
        If Not scrollSucceeded Then Return False

        Me.ResetScrollInfo()

        Try

            If wouldUpdate AndAlso Not win Is Nothing AndAlso win.Created Then

                ' Since we do the scrolling ourselves, suspend the mouse enter
                ' synchronization so we don't get duplicate mouse enter events.
                Me.Layout.UIElement.InternalSuspendSyncMouseEnter()

                win.Update()
            End If

            If Not win Is Nothing AndAlso win.Created Then

                Dim scrollableRegions As RowScrollRegionsCollection = Me.Layout.RowScrollRegions
                ' In the last region the column regions' horizontal bars sit along the bottom.
                ' hsRegion starts one bar height above the bottom. For example, a region at Y 100
                ' that is 300 high gives 383, and with a bar height of 17 the region becomes 283
                ' high wherever a bar is shown. Under column regions without a bar, that strip is
                ' invalidated.
                If scrollableRegions IsNot Nothing AndAlso Me.IsLastVisibleRegion Then
                    ' Invalidate the area of the horizontal scrollbars of the
                    ' column regions along the bottom of this region
                    Dim hsRegion As Rectangle = regionRect
                    hsRegion.Y = regionRect.Bottom - System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight

                    Dim colRegions As ColScrollRegionsCollection = Me.Layout.GetColScrollRegions(False)
                    For i As Integer = 0 To colRegions.Count - 1

                        Dim column As ColScrollRegion = colRegions(i)
                        If column.WillScrollbarBeShown() Then

                            ' Keep the region above the horizontal scroll bar.
                            regionRect.Height = hsRegion.Top - regionRect.Top

                        Else

                            hsRegion.X = column.Origin
                            hsRegion.Width = column.Extent

                            If Not duringScreenUpdate Then
                                win.Invalidate(hsRegion, False)
                            End If

                        End If

                    Next i
                End If

                cardsInView = cardsInView OrElse Me.AreCardsInView(True)

                ' With a delta of 0 and no cards, only the explicit invalid rectangle below is
                ' repainted.
                If src.scrollDelta <> 0 OrElse cardsInView Then

                    Dim scrollFlags As Short = 0

                    ' force the scroll rect to be equal to the data area width
                    '
                    src.scrollRect.X = regionRect.Left
                    src.scrollRect.Width = regionRect.Width

                    ' make sure that the scroll rect is inside the data area
                    '
                    src.scrollRect = Rectangle.Intersect(src.scrollRect, regionRect)

                    ' For performance, don't do partial drawing on page scrolls
                    '
                    If scrollType = ScrollEventType.LargeDecrement OrElse scrollType = ScrollEventType.LargeIncrement Then
                        ' Page scrolls and unpainted states always repaint the whole region, not a
                        ' strip.
                        invalidateRegion = True
                    End If

                    If Not wouldUpdate Then invalidateRegion = True

                    ' Pixels are moved only when no cards are shown, the layout background allows
                    ' scrolling, there is something to scroll, and no full repaint has been
                    ' requested.
                    If Not cardsInView AndAlso _
                        Me.Layout.IsBackgroundScrollable(True) AndAlso _
                        Not src.scrollRect.IsEmpty AndAlso _
                        Not invalidateRegion Then

                        Dim scrollRect As Rectangle = src.scrollRect
                        Dim invalidScrollRect As Rectangle = src.scrollRect

                        ' Adjust the scroll rect for the scroll delta.
                        '
                        scrollRect.Offset(0, src.scrollDelta)

                        scrollRect = Rectangle.Intersect(scrollRect, regionRect)

                        If Not scrollRect.IsEmpty Then

                            ' The part the view style will invalidate anyway is cut from the moved
                            ' area at whichever end it overlaps, so those pixels are not moved and
                            ' then painted again.
                            If src.invalidate Then

                                src.invalidRect.X = regionRect.Left
                                src.invalidRect.Width = regionRect.Right - src.invalidRect.X

                                src.invalidRect = Rectangle.Intersect(src.invalidRect, regionRect)

                                ' Don't scroll the part that is going to be invalidated anyway.
                                '
                                Dim commonRect As Rectangle = Rectangle.Intersect(src.invalidRect, scrollRect)

                                If Not commonRect.IsEmpty Then
                                    If commonRect.Top = scrollRect.Top Then
                                        scrollRect.Y = commonRect.Bottom
                                    ElseIf commonRect.Bottom = scrollRect.Bottom Then
                                        scrollRect.Height = commonRect.Top - scrollRect.Top
                                    End If
                                End If

                            End If

                            If src.scrollDelta < 0 Then
                                ' Scrolling down.
                                '
                                invalidScrollRect.Y = scrollRect.Bottom

                                invalidScrollRect.Height = regionRect.Bottom - invalidScrollRect.Top
                            Else
                                ' Scrolling up.
                                '
                                invalidScrollRect.Height = scrollRect.Top - invalidScrollRect.Top
                            End If

                            invalidScrollRect = Rectangle.Intersect(invalidScrollRect, regionRect)

                            ' Adjusted by the negated delta, so a delta of -40 raises it by 40.
                            ' The full-repaint paths reset it to SCROLL_ORIGIN_BASE.
                            Me.cachedScrollOriginValue -= src.scrollDelta

                            Dim clipRect As Rectangle = Rectangle.Empty

                            If Not duringScreenUpdate Then
                                ' The grid's own scrolling method is used when the display control
                                ' is an UltraGridBase, and DrawUtility.ScrollControl otherwise.
                                ' Either way, only the uncovered strip is invalidated and it is
                                ' painted immediately.
                                If TypeOf win Is UltraGridBase Then
                                    CType(win, UltraGridBase).InternalScrollControl(0, src.scrollDelta, regionRect, scrollRect, clipRect, False, True, True, scrollFlags)
                                Else
                                    DrawUtility.ScrollControl(win, 0, src.scrollDelta, regionRect, scrollRect, clipRect, False, True, True, scrollFlags)
                                End If

                                ' Only invalidate the part that was uncovered by the scroll.
                                '
                                win.Invalidate(invalidScrollRect, False)

                                win.Update()
                            End If

                        Else

                            ' An empty moved area after clipping falls back to repainting the
                            ' whole region.
                            src.invalidRect = regionRect
                            src.invalidate = True

                            Me.cachedScrollOriginValue = UltraWinGrid.ScrollRegionBase.SCROLL_ORIGIN_BASE
                        End If
                    Else

                        src.invalidRect = regionRect
                        src.invalidate = True

                        Me.cachedScrollOriginValue = UltraWinGrid.ScrollRegionBase.SCROLL_ORIGIN_BASE
                    End If

                End If

                If src.invalidate Then

                    ' Any invalidation is kept inside the region rectangle and is skipped during a
                    ' screen update.
                    src.invalidRect = Rectangle.Intersect(src.invalidRect, regionRect)

                    If Not src.invalidRect.IsEmpty AndAlso Not duringScreenUpdate Then
                        win.Invalidate(src.invalidRect, False)
                    End If
                End If

                If wouldUpdate AndAlso Not duringScreenUpdate Then win.Update()

            End If

        Finally
            ' Mouse-enter synchronization is resumed only if it was suspended, and the grid is
            ' painted again afterwards when painting is allowed.
            If Not win Is Nothing AndAlso win.Created AndAlso Me.Layout.UIElement.InternalIsSyncMouseEnterSuspended Then
                Me.Layout.UIElement.InternalResumeSyncMouseEnter()
                If wouldUpdate Then
                    win.Update()
                End If
            End If
        End Try

        If oldFirstRow IsNot Me.firstRowValue AndAlso Not Me.Layout.Grid Is Nothing Then
            Me.Layout.Grid.FireAfterRowRegionScroll(New RowScrollRegionEventArgs(Me))
        End If

        Return True
    End Function

    ''' <summary>
    ''' A memberwise copy that shares references with the original. The clone records its source,
    ''' gets a new empty VisibleRows collection of its own, and receives the scroll fields, the tag,
    ''' the five layout properties and the first row, so that ScrollRows can rebuild its list
    ''' without touching the original's.
    ''' </summary>
    Friend Function Clone() As RowScrollRegion
        Dim csr As RowScrollRegion = CType(Me.MemberwiseClone(), RowScrollRegion)

        If csr Is Nothing Then Return Nothing

        csr.clonedFromRegion = Me
        csr.visibleRowsValue = Nothing

        If csr.VisibleRows Is Nothing Then Return Nothing

        csr.extentLastResize = Me.extentLastResize
        csr.scrollOffsetValue = Me.ScrollOffset
        csr.lastScrollDelta = Me.lastScrollDelta
        csr.lastScrollType = Me.lastScrollType
        csr.tagValue = MyBase.Tag

        Me.CopyState(csr, Me)

        csr.SetFirstRow(Me.firstRowValue)

        Return csr
    End Function

    ''' <summary>
    ''' The target comes first: InitializeFrom copies from another region into this one, and Clone
    ''' copies from this region into the clone.
    ''' </summary>
    Friend Sub CopyState(target As RowScrollRegion, source As RowScrollRegion)
        target.Extent = source.Extent
        target.Origin = source.Origin
        target.Scrollbar = source.Scrollbar
        target.SizingMode = source.SizingMode
        target.Hidden = source.Hidden
    End Sub

    ''' <summary>
    ''' 0 when there is no first row, or when the first row is a root row with no earlier sibling.
    ''' Otherwise it is the row's own scroll position.
    ''' </summary>
    Private Function GetScrollPosition() As Integer
        If Me.firstRowValue Is Nothing Then
            Return 0
        ElseIf Me.firstRowValue.ParentRow Is Nothing AndAlso _
            Not Me.firstRowValue.HasPrevSibling(True) Then
            Return 0
        Else
            Return Me.firstRowValue.ScrollPosition
        End If
    End Function

    ''' <summary>
    ''' Largest scroll position, RowScrollRange minus 1. With multi-row tiers it steps back one
    ''' position and up to the parent for as long as the row is the only visible row in its
    ''' collection. For example, with a range of 50, a last row that is its parent's only visible
    ''' child and a parent with siblings gives 48.
    ''' </summary>
    Friend Function GetMaxScrollPosition() As Integer
        Dim gridLayout As UltraGridLayout = Me.Layout
        Dim lastRowPos As Integer = 0

        If Not gridLayout Is Nothing Then
            lastRowPos = gridLayout.RowScrollRange - 1

            Dim viewStyle As ViewStyleBase = gridLayout.ViewStyleImpl

            If viewStyle.HasMultiRowTiers Then
                Dim lastRow As UltraGridRow = gridLayout.GetRowAtScrollPos(lastRowPos)

                Do While lastRowPos > 0 _
                    AndAlso Not lastRow Is Nothing _
                    AndAlso Not lastRow.ParentCollection Is Nothing _
                    AndAlso 1 = lastRow.ParentCollection.VisibleRowCount
                    lastRowPos -= 1
                    lastRow = lastRow.ParentRow
                Loop
            End If
        End If

        Return lastRowPos
    End Function

    ''' <summary>
    ''' Recomputes the scrollbar from the current top row. The page size is about two thirds of the
    ''' rows that fit in Extent: 300 pixels of 20-pixel rows gives 10. It is capped at the maximum
    ''' position, which it then extends; a maximum position of 99 with a page of 10 gives Maximum
    ''' 108. Clones forward, and the method does nothing before bands exist, with no scrollbar info,
    ''' while the grid is disabled, or when all rows fit.
    ''' </summary>
    Protected Overrides Sub ResetScrollInfo()
        If Me.IsClone Then
            Me.ClonedFrom.ResetScrollInfo()
            Return
        End If

        If Me.scrollBarInfoValue Is Nothing Then
            Return
        End If

        ' if there are no bands then it is not yet initialized
        If Me.Layout.Bands.Count < 1 Then
            Return
        End If

        Dim maxScrollValue As Integer = Me.GetMaxScrollPosition()
        Dim visibleCount As Integer = CInt(Math.Truncate(Me.Extent / Math.Max(Me.Layout.BandZero.RowHeightResolved, Me.Layout.BandZero.GetMinRowHeight()) * (2 / 3)))
        Dim scrollValue As Integer

        ' get the current scroll position

        scrollValue = Me.GetScrollPosition()

        If visibleCount > maxScrollValue Then
            visibleCount = maxScrollValue
        End If

        maxScrollValue += visibleCount - 1

        Me.scrollbarFactor = 1

        Dim minVal As Integer = 0
        Dim maxVal As Integer = maxScrollValue
        Dim largeChange As Integer = visibleCount
        Dim newVal As Integer = scrollValue

        If Not CType(Me.Layout.Grid, System.Windows.Forms.Control).Enabled Then
            Return
        End If

        Dim scroll As Boolean
        If Me.VisibleRows.Count < 1 Then
            scroll = False
        Else
            scroll = (Not Me.VisibleRows(0).IsFirstRow OrElse _
                Not Me.IsLastRowVisible(True))
        End If

        If scroll Then

            Try

                Me.ScrollBarInfo.Minimum = minVal
                Me.ScrollBarInfo.Maximum = maxVal
                Me.ScrollBarInfo.LargeChange = largeChange

                ' The value is clamped into the range. Any exception from the scrollbar's setters
                ' is swallowed, leaving the previous settings.
                Me.ScrollBarInfo.Value = Math.Max(minVal, Math.Min(maxVal, newVal))
            Catch
                ' ignore errors caused by getter and setter checks
            End Try

        End If

    End Sub

    ''' <summary>
    ''' False for an empty list. Otherwise it is True only when the top visible row is the absolute
    ''' first row.
    ''' </summary>
    Friend Function IsFirstRowVisible() As Boolean
        Dim vr As VisibleRow = If(Me.VisibleRows.Count > 0, Me.VisibleRows(0), Nothing)

        Return Not vr Is Nothing AndAlso _
                vr.IsAbsoluteFirstRow()
    End Function

    Friend Function IsLastRowVisible() As Boolean
        Return Me.IsLastRowVisible(False)
    End Function

    ''' <summary>
    ''' True only when the absolute last row, and the summaries that follow it, end inside the
    ''' region. For example, with Origin 100 and Extent 300 the bottom is 400. In the last region,
    ''' when horizontal bars are shown or assumed, a bar height of 17 lowers it to 383, so a last
    ''' row ending at 390 returns False. A lone visible row that is the absolute last row counts as
    ''' visible whatever its size.
    ''' </summary>
    Friend Function IsLastRowVisible(ByVal assumeColScrollbarsVisible As Boolean) As Boolean
        If Me.VisibleRows.Count < 1 Then Return False

        Dim lastVisibleRow As VisibleRow = Me.VisibleRows(Me.VisibleRows.Count - 1)

        Dim scrollBarHeight As Integer = System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight

        Dim bottom As Integer = Me.Origin + Me.Extent

        ' If the last row is the only one visible and it is the absolute last row, then return true.
        If Me.VisibleRows.Count = 1 AndAlso lastVisibleRow.IsAbsoluteLastRow(True) Then
            Return True
        End If

        ' If the last row is not fully visible at the bottom of the region then return False.
        If bottom < lastVisibleRow.BottomInClient Then Return False

        ' If this is the last row region and the column regions show their
        ' scrollbars, the horizontal scrollbar takes room at the bottom.
        If Me.IsLastVisibleRegion AndAlso (assumeColScrollbarsVisible OrElse Me.Layout.GetColScrollRegions(False).AreScrollbarsVisible(True)) Then
            bottom -= scrollBarHeight

            ' If the last visible row extends past the adjusted bottom then return false.
            If bottom <= lastVisibleRow.BottomInClient Then Return False
        End If

        If Not lastVisibleRow.IsAbsoluteLastRow(True) Then Return False

        ' Return false if the summaries that follow the last row
        ' are pushed past the bottom of the region.
        Dim heightDelta As Integer = lastVisibleRow.BottomInClient + lastVisibleRow.GetHeightForSummariesHelper()

        If bottom < heightDelta Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Commits a clone's scroll to the original. BeforeRowRegionScroll fires only when the first
    ''' row differs, and cancelling leaves the original unchanged. Offset, delta, scroll type,
    ''' visible rows (or an emptied list) and the first row are then copied over. The original's
    ''' list is flagged so that it is rebuilt on the next demand.
    ''' </summary>
    Private Function InternalScrollToNewFirstRow(ByVal invalidate As Boolean) As Boolean
        If Not Me.IsClone Then

            Return False
        End If

        If Not (Me.ClonedFrom.firstRowValue Is Me.firstRowValue) Then

            ' Fire the BeforeRowRegionScroll event before updating the
            ' original (non-clone) scroll region with data in this cloned region.
            Dim grid As UltraGridBase = Me.Layout.Grid

            If Not grid Is Nothing Then

                Dim consumer As New BeforeRowRegionScrollEventArgs(Me, Me.ClonedFrom)

                grid.FireBeforeRowRegionScroll(consumer)

                Dim cancel As Boolean = consumer.Cancel

                If cancel = True Then
                    Return False
                End If
            End If
        End If

        Me.ClonedFrom.scrollOffsetValue = Me.scrollOffsetValue
        Me.ClonedFrom.lastScrollDelta = lastScrollDelta
        Me.ClonedFrom.lastScrollType = lastScrollType

        ' If we have a visible rows collection then copy it to the
        ' non-clone
        '
        If Not Me.visibleRowsValue Is Nothing Then

            Me.ClonedFrom.VisibleRows.CopyFrom(Me.VisibleRows)
        Else

            Me.ClonedFrom.VisibleRows.InternalClear()
        End If

        Me.ClonedFrom.SetFirstRow(Me.firstRowValue, invalidate)

        Me.ClonedFrom.SetDestroyVisibleRows(True)

        Return True
    End Function

    Friend Sub SetFirstRow(newFirstRow As UltraGridRow)
        Me.SetFirstRow(newFirstRow, True)
    End Sub

    ''' <summary>
    ''' Raw setter with no validation and no ancestor expansion. Setting the same row does nothing.
    ''' Only non-clones dirty the grid element, and only when invalidate is True.
    ''' </summary>
    Friend Sub SetFirstRow(newFirstRow As UltraGridRow, invalidate As Boolean)
        If Me.firstRowValue Is newFirstRow Then
            Return
        End If

        If invalidate AndAlso Not Me.IsClone Then
            Me.Layout.DirtyGridElement(False)
        End If

        Me.firstRowValue = newFirstRow
    End Sub

    Friend Property LastScrollType() As System.Windows.Forms.ScrollEventType
        Get
            Return MyBase.lastScrollType
        End Get
        Set(Value As System.Windows.Forms.ScrollEventType)
            MyBase.lastScrollType = Value
        End Set
    End Property

    Friend Property ScrollOffset() As Integer
        Get
            Return Me.scrollOffsetValue
        End Get
        Set(Value As Integer)
            Me.scrollOffsetValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Works on the field, not the property, so the collection must already exist.
    ''' </summary>
    Friend Sub ClearVisibleRows()
        Me.visibleRowsValue.InternalClear()
    End Sub

    Friend Sub PopFrontVisibleRow()
        Dim vr As VisibleRow = Me.VisibleRows(0)

        If Not vr Is Nothing Then
            Me.VisibleRows.InternalRemove(vr)
        End If
    End Sub

    ''' <summary>
    ''' Fires AfterRowRegionSize when the clipped height differs from the height last reported.
    ''' During an AfterColRegionSize event it defers by setting eventInterrupted. It also skips an
    ''' invisible grid, a hidden region and the first draw. After firing with that flag set, the
    ''' grid element is dirtied so layout runs again.
    ''' </summary>
    Friend Overrides Sub CheckIfSizeChanged()
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If grid Is Nothing Then Return

        If grid.IsEventInProgress(GridEventIds.AfterColRegionSize) Then
            Me.eventInterrupted = True
            Return
        End If

        If Not CType(grid, System.Windows.Forms.Control).Visible OrElse _
            Me.Hidden OrElse _
            grid.FirstDraw Then Return

        Dim newExtent As Integer = Me.ClippedExtent

        If newExtent = Me.extentLastResize Then Return

        Me.extentLastResize = newExtent

        Dim args As New RowScrollRegionEventArgs(Me)

        grid.FireEvent(GridEventIds.AfterRowRegionSize, args)

        If Me.eventInterrupted Then
            Me.Layout.DirtyGridElement(False, True)
        End If
    End Sub

    Friend Sub RemoveVisibleRow(visibleRow As VisibleRow)
        Me.visibleRowsValue.InternalRemove(visibleRow)
    End Sub

    Friend Sub PopBackVisibleRow()
        Dim vr As VisibleRow = Me.visibleRowsValue.LastRow

        If Not vr Is Nothing Then
            Me.visibleRowsValue.InternalRemove(vr)
        End If
    End Sub

    ''' <summary>
    ''' Defers while the thumb is being dragged, or until the scrollbar rectangle has been set.
    ''' Clones forward. If the wanted visibility differs from the current rectangle, layout is
    ''' dirtied and the bar keeps its current state until layout places it again. Otherwise the
    ''' scroll info may be reset before ShowScrollbar.
    ''' </summary>
    Friend Overrides Sub PositionScrollbar(resetScrollInfo As Boolean)
        ' exit if the scroll info is being changed during
        ' a thumb drag
        '
        If Not Me.scrollBarInfoValue Is Nothing Then
            If Me.scrollBarInfoValue.IsThumbInDrag Then Return
        End If

        If Not Me.scrollbarRectSet Then
            Me.scrollbarPositionDirty = True
            Return
        End If

        If Me.IsClone Then
            Me.clonedFromRegion.PositionScrollbar(resetScrollInfo)
            Return
        End If

        Me.scrollbarPositionDirty = False

        ' see if the scrollbar visibility changed
        ' from previous setting
        '
        Dim displayScrollbar As Boolean = Me.WillScrollbarBeShown() AndAlso Not Me.Hidden

        If displayScrollbar <> (Not Me.ScrollbarRect.IsEmpty) Then
            Me.scrollbarRectSet = False
            Me.scrollbarPositionDirty = True
            Me.Layout.DirtyGridElement()

            displayScrollbar = Not displayScrollbar
        Else
            If resetScrollInfo Then
                Me.ResetScrollInfo()
            End If
        End If

        Me.ShowScrollbar(displayScrollbar, resetScrollInfo)
    End Sub

    ''' <summary>
    ''' Scans from the bottom and returns the lowest row of the band that ends within the client
    ''' height, which is the last fully visible row.
    ''' </summary>
    Friend Function GetLastVisibleRow(band As UltraGridBand) As UltraGridRow
        If Me.visibleRowsValue Is Nothing OrElse Me.visibleRowsValue.Count <= 0 Then
            Return Nothing
        End If

        Dim clientHeight As Integer = Me.GetClientHeight(Me.Layout.GetActiveColScrollRegion(False))

        Dim i As Integer
        For i = Me.visibleRowsValue.Count - 1 To 0 Step -1
            If Me.visibleRowsValue(i).Bottom <= clientHeight AndAlso Me.visibleRowsValue(i).Band Is band Then
                Return Me.visibleRowsValue(i).Row
            End If
        Next i

        Return Nothing
    End Function

    Friend Function GetVisibleRow(row As UltraGridRow) As VisibleRow
        Dim vrs As VisibleRowsCollection = Me.VisibleRows

        If vrs Is Nothing Then
            Return Nothing
        End If

        For i As Integer = 0 To vrs.Count - 1
            Dim vr As VisibleRow = vrs(i)

            If row Is vr.Row Then
                Return vr
            End If
        Next i

        Return Nothing
    End Function

    ''' <summary>
    ''' Row tops are converted to control coordinates by adding Origin. The first row of the band
    ''' whose top lies inside the region rectangle wins. The scan stops once a top reaches the
    ''' region's bottom.
    ''' </summary>
    Friend Function GetFirstVisibleRow(band As UltraGridBand) As UltraGridRow
        If Me.visibleRowsValue Is Nothing OrElse Me.visibleRowsValue.Count <= 0 Then
            Return Nothing
        End If

        Dim dataAreaRect As Rectangle = New Rectangle(0, 0, 0, 0)
        Me.GetRegionRect(dataAreaRect, Me.Layout.GetActiveColScrollRegion(False))

        Dim i As Integer
        For i = 0 To Me.visibleRowsValue.Count - 1
            Dim rowTop As Integer = Me.visibleRowsValue(i).GetTopOfRow() + Me.Origin

            If rowTop >= dataAreaRect.Bottom Then
                Return Nothing
            End If

            If rowTop >= dataAreaRect.Top AndAlso Me.visibleRowsValue(i).Band Is band Then
                Return Me.visibleRowsValue(i).Row
            End If
        Next i

        Return Nothing
    End Function

    Friend Sub KybdScroll(scrollType As System.Windows.Forms.ScrollEventType)
        Me.OnScroll(Me.ScrollBarInfo, scrollType)

        Me.lastScrollType = System.Windows.Forms.ScrollEventType.EndScroll
    End Sub

    ''' <summary>
    ''' Rows can be selected together only when they are in the same band and either both or neither
    ''' are group-by rows. Two group-by rows must also group by the same column.
    ''' </summary>
    Friend Function AreRowsSelectionCompatible(row1 As UltraGridRow, row2 As UltraGridRow) As Boolean
        If Not row1.Band Is row2.Band Then
            Return False
        End If

        If TypeOf row1 Is UltraGridGroupByRow AndAlso _
            Not TypeOf row2 Is UltraGridGroupByRow Then
            Return False
        End If

        If TypeOf row2 Is UltraGridGroupByRow AndAlso _
            Not TypeOf row1 Is UltraGridGroupByRow Then
            Return False
        End If

        If TypeOf row1 Is UltraGridGroupByRow AndAlso _
            TypeOf row2 Is UltraGridGroupByRow AndAlso _
            Not CType(row1, UltraGridGroupByRow).Column Is CType(row2, UltraGridGroupByRow).Column Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' With the flag False, any card area in view returns True. With the flag True, a
    ''' compressed-style card area counts, and so does a card area whose required height is less
    ''' than its total height. Otherwise a card area counts only if it reaches the region's bottom.
    ''' In the last region without AutoFitColumns, that bottom is raised by the horizontal bar
    ''' height.
    ''' </summary>
    Friend Function AreCardsInView(ByVal nonScrollableCardsOnly As Boolean) As Boolean
        ' If we're hidden, then nothing is in view.
        If (Me.Hidden) Then Return False

        If Not Me.visibleRowsValue Is Nothing Then
            For i As Integer = 0 To Me.visibleRowsValue.Count - 1

                If Me.visibleRowsValue(i).IsCardArea Then

                    If nonScrollableCardsOnly Then

                        If Not Me.visibleRowsValue(i).Row Is Nothing AndAlso Me.visibleRowsValue(i).Row.Band.CardView AndAlso Me.visibleRowsValue(i).Row.Band.HasCardSettings AndAlso CardStyle.Compressed = Me.visibleRowsValue(i).Row.Band.CardSettings.Style Then
                            Return True
                        End If

                        Dim extent As Integer = Me.Extent

                        If Not Me.Layout.AutoFitColumns AndAlso _
                            Me.IsLastVisibleRegion Then

                            extent -= System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight

                        End If

                        ' Check whether all the cards fit in the card area.
                        '
                        If Me.VisibleRows(i).Band.CalculateRequiredCardAreaHeight(1) < Me.VisibleRows(i).GetTotalHeight() Then
                            Return True
                        End If

                        ' Make sure the card area reaches the bottom of the region.
                        If Me.visibleRowsValue(i).Bottom < extent Then
                            Continue For
                        End If

                    End If

                    Return True
                End If
            Next i
        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds the visible row nearest to the point that can be selected together with the last item,
    ''' for extending a drag selection. The pivot's row is the anchor. An anchor that scrolled out
    ''' of view is treated as lying past the region's top or bottom, based on the sign of
    ''' rowsScrolledDuringDrag. A point above or below the region picks the first or last compatible
    ''' row. Otherwise the search runs downward when the point is at or above the anchor, and upward
    ''' when it is below.
    ''' </summary>
    Friend Function GetNearestSameBandRow(point As Point, LastGridItem As GridItemBase) As VisibleRow

        If Me.VisibleRows.Count < 1 OrElse LastGridItem Is Nothing Then
            Return Nothing
        End If

        Dim region As New Rectangle(0, 0, 0, 0)
        Me.GetRegionRect(region, Me.Layout.Grid.ActiveColScrollRegion)

        Dim anchorRow As UltraGridRow = Nothing

        If Not Me.pivotItem Is Nothing AndAlso Me.pivotItem.GetType() Is LastGridItem.GetType() Then
            anchorRow = Me.pivotItem.GetRow()

            If Not anchorRow Is Nothing AndAlso _
                Not Me.AreRowsSelectionCompatible(anchorRow, LastGridItem.GetRow()) Then
                anchorRow = Nothing
            End If
        End If
        Dim vr As VisibleRow
        Dim row As UltraGridRow
        Dim nearestRow As VisibleRow = Nothing

        Dim nearestStopRow As VisibleRow = Nothing
        Dim nearestStopRowTop As Integer = 0
        Dim nearestStopRowBottom As Integer = 0
        Dim rowTop As Integer
        Dim rowBottom As Integer

        Dim anchorRowFound As Boolean = False

        ' Go through the list of visible rows and find the anchor row
        ' or the row of the last grid item
        Dim i As Integer
        For i = 0 To Me.visibleRowsValue.Count - 1
            vr = Me.visibleRowsValue(i)

            If Not vr.Row Is Nothing AndAlso _
                Not vr.Row.HiddenResolved Then
                If Not anchorRow Is Nothing Then
                    If Not vr.Row Is anchorRow Then
                        Continue For
                    End If

                    nearestStopRowTop = Me.Origin + vr.GetTopOfRow()
                    nearestStopRowBottom = nearestStopRowTop + vr.Row.TotalHeight
                    anchorRowFound = True
                    Exit For
                Else
                    If LastGridItem.GetRow() Is vr.Row Then
                        nearestStopRow = vr
                        Exit For
                    End If
                End If
            End If
        Next i

        ' A positive count means the region scrolled down during the drag, so the anchor counts as
        ' above the top. A negative count places it below the bottom.
        If Not anchorRowFound Then
            If Me.rowsScrolledDuringDrag > 0 Then
                nearestStopRowTop = region.Top
                nearestStopRowBottom = region.Top
            End If
            If Me.rowsScrolledDuringDrag < 0 Then
                nearestStopRowTop = region.Bottom
                nearestStopRowBottom = region.Bottom
            End If
        End If

        ' points above or below the region
        If point.Y < region.Top Then
            If Me.AreRowsSelectionCompatible(LastGridItem.GetRow(), Me.visibleRowsValue(0).Row) Then
                Return Me.visibleRowsValue(0)
            End If
        ElseIf point.Y > region.Bottom Then
            ' Below the region, the lowest fully visible row is returned. The scan stops at the
            ' first row that is incompatible or hidden.
            For i = Me.visibleRowsValue.Count - 1 To 0 Step -1
                Dim nextRow As VisibleRow = Me.visibleRowsValue(i)

                If nextRow.Bottom <= region.Bottom Then
                    If Not Me.AreRowsSelectionCompatible(LastGridItem.GetRow(), nextRow.Row) Then
                        Exit For
                    End If

                    If nextRow.Row.HiddenResolved Then
                        Exit For
                    End If

                    Return nextRow
                End If
            Next i
        End If

        Dim ascending As Boolean = point.Y <= nearestStopRowTop OrElse anchorRow Is Nothing
        Dim start As Integer
        Dim [end] As Integer
        Dim inc As Integer
        If ascending Then
            start = 0
            [end] = Me.visibleRowsValue.Count - 1
            inc = 1
        Else
            start = Me.visibleRowsValue.Count - 1
            [end] = 0
            inc = -1
        End If

        For i = start To [end] Step inc
            vr = Me.visibleRowsValue(i)
            row = vr.Row

            If row.HiddenResolved Then
                Continue For
            End If

            ' only rows that can be selected together with the last item count
            If Me.AreRowsSelectionCompatible(vr.Row, LastGridItem.GetRow()) = False Then
                Continue For
            End If

            'Calculate the top and bottom
            '
            rowTop = Me.Origin + vr.GetTopOfRow()
            rowBottom = rowTop + row.TotalHeight

            ' skip rows that are not in view
            '
            If rowTop >= region.Bottom _
                OrElse rowBottom < region.Top Then Continue For

            ' When searching downward toward an anchor, the first row below the point at or above
            ' the anchor is taken. When searching upward, the first row above the point that
            ' starts at or after the anchor's bottom is taken. Without an anchor, only a row
            ' containing the point is taken, and otherwise the row of the last item is returned.
            If point.Y >= rowTop Then
                ' the point is on this row
                If point.Y <= rowBottom Then
                    nearestRow = vr
                    Exit For
                End If

                ' the point is below this row
                If anchorRow Is Nothing OrElse _
                    ascending OrElse _
                    rowTop < nearestStopRowBottom Then Continue For

                nearestRow = vr
                Exit For
            End If

            ' the point is above this row
            If Not anchorRow Is Nothing AndAlso _
                ascending AndAlso _
                rowTop <= nearestStopRowTop Then
                nearestRow = vr
                Exit For
            End If

        Next i

        If nearestRow Is Nothing Then Return nearestStopRow

        Return nearestRow
    End Function

    ''' <summary>
    ''' Scrolling is needed only while the mouse is above or below the region. The farther away it
    ''' is, the shorter the timer interval: 45 pixels out gives 150, and 5 pixels gives 500. It
    ''' returns False when the first or last row is already shown in the direction of the mouse.
    ''' </summary>
    Friend Function DoesDragNeedScroll(ByVal mouseLoc As Point, ByRef timerInterval As Integer) As Boolean
        Dim dataAreaRect As New Rectangle(0, 0, 0, 0)
        Me.GetRegionRect(dataAreaRect, Me.Layout.Grid.ActiveColScrollRegion)

        ' No scrolling is needed while the mouse is inside the region
        If mouseLoc.Y >= dataAreaRect.Top AndAlso mouseLoc.Y <= dataAreaRect.Bottom Then Return False

        Dim distance As Integer = 0

        If mouseLoc.Y < dataAreaRect.Top Then
            distance = dataAreaRect.Top - mouseLoc.Y
        Else
            distance = mouseLoc.Y - dataAreaRect.Bottom
        End If

        ' Set the timer interval based on how far outside the region the mouse is.
        '
        If distance > 100 Then
            timerInterval = 40
        ElseIf distance > 80 Then
            timerInterval = 65
        ElseIf distance > 60 Then
            timerInterval = 80
        ElseIf distance > 50 Then
            timerInterval = 100
        ElseIf distance > 40 Then
            timerInterval = 150
        ElseIf distance > 20 Then
            timerInterval = 200
        ElseIf distance > 10 Then
            timerInterval = 300
        ElseIf distance > 6 Then
            timerInterval = 400
        Else
            timerInterval = 500
        End If

        If mouseLoc.Y > dataAreaRect.Bottom AndAlso Me.IsLastRowVisible() Then Return False

        If mouseLoc.Y < dataAreaRect.Top AndAlso Me.IsFirstRowVisible() Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Scrolls one line toward the mouse. Only successful scrolls update rowsScrolledDuringDrag,
    ''' which GetNearestSameBandRow reads.
    ''' </summary>
    Friend Sub DoDragScroll(ByVal mouseLoc As Point, ByVal timerInterval As Integer)
        Dim dataAreaRect As New Rectangle(0, 0, 0, 0)
        Me.GetRegionRect(dataAreaRect, Me.Layout.Grid.ActiveColScrollRegion)

        'Determine if scrolling is needed
        Dim scrollFlag As System.Windows.Forms.ScrollEventType = New System.Windows.Forms.ScrollEventType

        'if the point is above or below the region then scroll
        If mouseLoc.Y < dataAreaRect.Top Then
            scrollFlag = ScrollEventType.SmallDecrement
        ElseIf mouseLoc.Y > dataAreaRect.Bottom Then
            scrollFlag = ScrollEventType.SmallIncrement
        Else
            Return
        End If

        'if the scroll succeeded then keep track of
        'the rows scrolled
        Dim bRedraw As Boolean = Me.OnScroll(Me.ScrollBarInfo, scrollFlag)

        Me.LastScrollType = ScrollEventType.EndScroll

        If bRedraw Then
            If scrollFlag = ScrollEventType.SmallDecrement Then
                Me.rowsScrolledDuringDrag -= 1
            ElseIf scrollFlag = ScrollEventType.SmallIncrement Then
                Me.rowsScrolledDuringDrag += 1
            End If
        End If
    End Sub

    ''/// <summary>
    ''/// typeconverter for this object
    ''/// </summary>
    Public NotInheritable Class RowScrollRegionTypeConverter
        Inherits ExpandableObjectConverter

        ''/// <summary>
        ''/// Returns whether the converter can convert to the specified type.
        ''/// </summary>
        ''/// <param name="context">supplies context for the type. This may be null.</param>
        ''/// <param name="destinationType">supplies the destination type.</param>
        ''/// <returns>Whether or not the type can be converted.</returns>
        Public Overrides Function CanConvertTo(context As System.ComponentModel.ITypeDescriptorContext, destinationType As System.Type) As Boolean
            ' Adds InstanceDescriptor, which designer code generation requests, to the types the
            ' base converter supports.
            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) Then
                Return True
            End If

            Return MyBase.CanConvertTo(context, destinationType)
        End Function 'CanConvertTo

        ''/// <summary>
        ''/// Converts the given value object to the specified type.
        ''/// </summary>
        ''/// <param name="context">The formatting context</param>
        ''/// <param name="culture">A System.Globalization.CultureInfo.  If null is passed, the current culture is assumed.</param>
        ''/// <param name="value">The System.Object to convert.</param>
        ''/// <param name="destinationType">The System.Type to convert the value parameter to.</param>
        ''/// <returns>An System.Object that represents the converted value.</returns>
        Public Overloads Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As System.Type) As Object
            ' A region becomes a call to the public Integer constructor with its Extent. The False
            ' flag marks the descriptor as incomplete, so the designer may serialize the remaining
            ' properties separately. Other values and destination types go to the base converter.
            If destinationType Is Nothing Then
                Throw New ArgumentNullException("destinationType")
            End If

            If destinationType Is GetType(System.ComponentModel.Design.Serialization.InstanceDescriptor) AndAlso _
                TypeOf value Is RowScrollRegion Then

                Dim rsr As RowScrollRegion = CType(value, RowScrollRegion)

                Dim ctor As System.Reflection.ConstructorInfo = GetType(RowScrollRegion).GetConstructor(New Type() {GetType(Integer)})

                If Not ctor Is Nothing Then
                    Return New System.ComponentModel.Design.Serialization.InstanceDescriptor(ctor, New Object() {rsr.Extent}, False)
                End If
            End If

            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function 'ConvertTo

        Public Sub New()
        End Sub
    End Class
End Class
