Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win

''' <summary>
''' Base of the view styles. It fills a row scroll region with visible rows (forward from the
''' region's first row, or backward from the last row when the region is scrolled to the end),
''' fills a column scroll region with visible headers and scrolls rows. The derived styles
''' decide where each visible row goes and which rows get band headers.
''' </summary>
Friend MustInherit Class ViewStyleBase

    ' Horizontal indent of each group-by level.
    Friend Const GROUP_BY_ROW_INDENT As Integer = 20

    Private layoutValue As UltraGridLayout
    Private cachedFixedHeaderHeight As Integer = -1

    ' The last row below the top that showed band headers in the previous fill; when it shows
    ' up again it keeps its headers.
    Protected lastVisibleRowHadHeaders As VisibleRow = Nothing

    Friend Sub New(ByVal layout As UltraGridLayout)
        Me.layoutValue = layout
    End Sub

    Friend ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me.layoutValue
        End Get
    End Property

#Region "Traits"

    Friend Overridable ReadOnly Property IsMultiBandDisplay() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property HasMultiRowTiers() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property HasFixedHeaders() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend Overridable ReadOnly Property IsOutlookGroupBy() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable ReadOnly Property SupportsGroupByRows() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable Function IsLastRow(ByVal row As UltraGridRow) As Boolean
        Return row.IsAbsoluteLastRow(True)
    End Function

#End Region ' Traits

#Region "Headers and band origins"

    ' Adds the headers of every shown band; True when any header was added.
    Friend Overridable Function RecreateHeaderList(ByVal csr As ColScrollRegion) As Boolean
        csr.VisibleHeaders.InternalClear()

        Dim added As Boolean = False
        For i As Integer = 0 To csr.Layout.Bands.Count - 1
            If Not csr.Layout.Bands(i).HiddenResolved Then
                added = Me.AddBandHeaders(csr, csr.Layout.Bands(i)) Or added
            End If
        Next
        Return added
    End Function

    ' Adds the band's shown headers, in order, to the region's visible headers. Headers bound
    ' to another exclusive region stay out. True when any header was added.
    Friend Function AddBandHeaders(ByVal csr As ColScrollRegion, ByVal band As UltraGridBand) As Boolean
        Dim headers As HeadersCollection = band.OrderedHeaders
        If headers Is Nothing Then Return False

        Dim added As Boolean = False
        For i As Integer = 0 To headers.Count - 1
            Dim header As HeaderBase = headers(i)
            If header.Hidden Then Continue For

            Dim exclusive As ColScrollRegion = header.ExclusiveColScrollRegionResolved
            If exclusive IsNot Nothing AndAlso exclusive IsNot csr Then Continue For
            If exclusive Is Nothing AndAlso csr.IsExclusive Then Continue For

            Dim vh As VisibleHeader = csr.VisibleHeaders.GetVisibleHeaderFromCache()
            vh.Initialize(header, header.OverallOrigin)
            csr.VisibleHeaders.InternalAdd(vh)
            added = True
        Next
        Return added
    End Function

    ' Places a header of an exclusive region after the prior header of the same band.
    Friend Overridable Sub AdjustExclusiveMetrics(ByVal csr As ColScrollRegion, ByVal header As HeaderBase, ByVal priorHeader As HeaderBase)
        Dim origin As Integer = 0
        If priorHeader IsNot Nothing AndAlso priorHeader.Band Is header.Band Then
            origin = priorHeader.Origin + priorHeader.Extent
        End If
        Me.SetExclusiveMetrics(header, origin)
    End Sub

    Friend Sub SetExclusiveMetrics(ByVal header As HeaderBase, ByVal origin As Integer)
        header.SetOrigin(origin)
    End Sub

    ' Bands start at the left edge in this style.
    Friend Overridable Sub AdjustBandOrigin(ByVal band As UltraGridBand, ByVal priorBand As UltraGridBand, ByRef origin As Integer)
        origin = 0
    End Sub

    ' The extent of a band moves no other band in this style.
    Friend Overridable Sub AdjustDescendantBandOrigins(ByVal band As UltraGridBand, ByVal adjustment As Integer)
    End Sub

    ' With AutoFitColumns, each shown band is sized to end at the right edge of the client
    ' area, left of the vertical scroll bar (FitColumnsToWidth takes that right edge).
    Friend Overridable Sub FitColumnsToWidth()
        If Not Me.Layout.AutoFitColumns OrElse Me.Layout.Grid Is Nothing OrElse Not Me.Layout.Grid.Created Then Return

        Dim rect As Rectangle = Me.Layout.Grid.ClientRectangle
        If rect.IsEmpty Then Return

        Dim availableExtent As Integer = rect.Right - SystemInformation.VerticalScrollBarWidth - Me.Layout.GetBorderThickness(Me.Layout.BorderStyleResolved)

        For i As Integer = 0 To Me.Layout.Bands.Count - 1
            Dim band As UltraGridBand = Me.Layout.Bands(i)
            If band.HiddenResolved OrElse band.CardView Then Continue For

            If availableExtent > band.GetOrigin() Then
                band.FitColumnsToWidth(availableExtent)
                band.ResetBandOrigins(True)
            End If
        Next
    End Sub

    ' Bands whose headers are shown above the rows instead of with them; none in this style.
    Friend Overridable Sub GetFixedHeaderBands(ByVal visibleRows As VisibleRowsCollection, ByVal headerBands As UltraGridBand(), ByRef headerBandCount As Integer)
        headerBandCount = 0
    End Sub

    Friend Function GetFixedHeaderHeight() As Integer
        Return Me.GetFixedHeaderHeight(False)
    End Function

    ' Height of the header strip above the rows: only styles with several row tiers and fixed
    ' headers have one, as high as the tallest shown band header. recalculate refreshes the
    ' cached value.
    Friend Function GetFixedHeaderHeight(ByVal recalculate As Boolean) As Integer
        If recalculate OrElse Me.cachedFixedHeaderHeight < 0 Then
            Dim height As Integer = 0
            If Me.HasMultiRowTiers AndAlso Me.HasFixedHeaders Then
                For i As Integer = 0 To Me.Layout.Bands.Count - 1
                    Dim band As UltraGridBand = Me.Layout.Bands(i)
                    If Not band.HiddenResolved AndAlso Not band.CardView Then
                        height = Math.Max(height, band.GetTotalHeaderHeight)
                    End If
                Next
            End If
            Me.cachedFixedHeaderHeight = height
        End If
        Return Me.cachedFixedHeaderHeight
    End Function

    ' Indent of the band's data rows: one level per group-by column.
    Friend Function CalculateGroupByIndent(ByVal band As UltraGridBand) As Integer
        If band Is Nothing OrElse Not band.HasGroupBySortColumns Then Return 0

        Dim levels As Integer = 0
        For i As Integer = 0 To band.SortedColumns.Count - 1
            If band.SortedColumns(i).IsGroupByColumn Then levels += 1
        Next
        Return levels * GROUP_BY_ROW_INDENT
    End Function

#End Region ' Headers and band origins

#Region "Row list"

    ' Rebuilds the region's visible rows from its first row down. When the rows run out
    ' before the region does, the first row moves up so the last page is full.
    Friend Sub RecreateRowList(ByVal rsr As RowScrollRegion)
        Dim rows As VisibleRowsCollection = rsr.VisibleRows

        Me.lastVisibleRowHadHeaders = Nothing
        For i As Integer = rows.Count - 1 To 0 Step -1
            If rows(i).Row IsNot Nothing AndAlso rows(i).Tier > 0 AndAlso rows(i).HasHeader Then
                Me.lastVisibleRowHadHeaders = rows(i)
                Exit For
            End If
        Next

        rows.InternalClear()
        rows.Dirty = False
        Me.GetFixedHeaderHeight(True)

        Dim firstRow As UltraGridRow = rsr.FirstRow
        If firstRow Is Nothing OrElse rsr.Extent <= 0 Then Return

        Dim context As New VisibleRowFetchRowContext(rsr, False)
        Me.FillForward(context, firstRow)

        If context.lastRowInserted Is Nothing OrElse Me.IsRegionFull(context, context.lastRowInserted) Then Return
        If Me.GetPrevDisplayRow(rsr, firstRow) Is Nothing Then Return

        Dim newFirstRow As UltraGridRow = Me.GetFirstRowForLastPage(rsr)
        If newFirstRow Is Nothing OrElse newFirstRow Is firstRow Then Return

        rsr.SetFirstRow(newFirstRow, False)
        rows.InternalClear()
        context = New VisibleRowFetchRowContext(rsr, False)
        Me.FillForward(context, newFirstRow)
    End Sub

    ' Rebuilds the list when it is stale or holds a row that can no longer be shown.
    Friend Sub VerifyRowList(ByVal rsr As RowScrollRegion)
        If Not rsr.DestroyVisibleRows Then
            Dim rows As VisibleRowsCollection = rsr.VisibleRows
            For i As Integer = 0 To rows.Count - 1
                Dim row As UltraGridRow = rows(i).Row
                If row Is Nothing OrElse Not row.IsStillValid OrElse (row.HiddenResolved AndAlso Me.VerifyShouldRemoveHiddenRow(rsr, row, False)) Then
                    rsr.SetDestroyVisibleRows(True)
                    Exit For
                End If
            Next
        End If

        rsr.RegenerateVisibleRows(False)
    End Sub

    ' True when a hidden row is to be left out of the region. With row filters active, the
    ' first row of a collection whose rows are all filtered out stays, so the collection
    ' still shows its band headers and summaries. removeVisibleRow also takes a left-out row
    ' off the region's list.
    Friend Function VerifyShouldRemoveHiddenRow(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow, ByVal removeVisibleRow As Boolean) As Boolean
        Dim remove As Boolean = True

        If Me.ShouldApplySpecialRowFiltersCode() AndAlso Not row.Band.HiddenResolved AndAlso Not row.IsDeleted Then
            Dim rows As RowsCollection = row.ParentCollection
            If rows IsNot Nothing AndAlso rows.Count > 0 AndAlso rows(0) Is row AndAlso rows.VisibleRowCount = 0 AndAlso Not row.Hidden Then
                remove = False
            End If
        End If

        If remove AndAlso removeVisibleRow AndAlso rsr IsNot Nothing Then
            Dim vr As VisibleRow = rsr.GetVisibleRow(row)
            If vr IsNot Nothing Then rsr.RemoveVisibleRow(vr)
        End If

        Return remove
    End Function

    ' True while any shown band filters its rows.
    Friend Function ShouldApplySpecialRowFiltersCode() As Boolean
        For i As Integer = 0 To Me.Layout.Bands.Count - 1
            If Not Me.Layout.Bands(i).HiddenResolved AndAlso Me.Layout.Bands(i).AreAnyBandFiltersActive Then Return True
        Next
        Return False
    End Function

    Private Function IsRowSkipped(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow) As Boolean
        If row.Band.HiddenResolved Then Return True
        Return row.HiddenResolved AndAlso Me.VerifyShouldRemoveHiddenRow(rsr, row, False)
    End Function

    ' True when the row's child rows are listed under it in this style.
    Private Function ShowsChildRows(ByVal row As UltraGridRow) As Boolean
        Return row.Expanded AndAlso Not row.IsCard AndAlso Not row.HiddenResolved AndAlso (Me.IsMultiBandDisplay OrElse TypeOf row Is UltraGridGroupByRow)
    End Function

    Private Function IsRegionFull(ByRef context As VisibleRowFetchRowContext, ByVal vr As VisibleRow) As Boolean
        If context.maxTiersToAdd > 0 AndAlso context.tiersAdded >= context.maxTiersToAdd Then Return True
        Return vr.GetTop() + vr.GetTotalHeight() >= context.regionHeight + context.rowScrollRegion.ScrollOffset
    End Function

    ' Fills the region from firstRow on: the row, its shown descendants, its later siblings,
    ' then the later siblings of its ancestors.
    Private Sub FillForward(ByRef context As VisibleRowFetchRowContext, ByVal firstRow As UltraGridRow)
        context.beginAtRow = firstRow

        Dim parentVisibleRow As VisibleRow = Me.CreateAncestorVisibleRows(context, firstRow)
        Dim row As UltraGridRow = firstRow

        Do While row IsNot Nothing
            If Me.AddRow(context, parentVisibleRow, row) Then Return

            Dim nextRow As UltraGridRow = Me.GetNextSibling(context.rowScrollRegion, row)
            Do While nextRow Is Nothing AndAlso row.ParentRow IsNot Nothing
                row = row.ParentRow
                parentVisibleRow = If(parentVisibleRow Is Nothing, Nothing, parentVisibleRow.ParentVisibleRow)
                nextRow = Me.GetNextSibling(context.rowScrollRegion, row)
            Loop
            row = nextRow
        Loop
    End Sub

    ' Visible rows for the ancestors of a first row that is a child row. Styles with row
    ' tiers show them beside it; the others keep them only as parents.
    Private Function CreateAncestorVisibleRows(ByRef context As VisibleRowFetchRowContext, ByVal row As UltraGridRow) As VisibleRow
        Dim ancestors As New ArrayList()
        Dim ancestor As UltraGridRow = row.ParentRow
        Do While ancestor IsNot Nothing
            ancestors.Insert(0, ancestor)
            ancestor = ancestor.ParentRow
        Loop

        Dim parentVisibleRow As VisibleRow = Nothing
        For Each ancestorRow As UltraGridRow In ancestors
            Dim vr As VisibleRow
            If Me.HasMultiRowTiers Then
                vr = context.rowScrollRegion.VisibleRows.GetVisibleRow(ancestorRow)
                vr.Initialize(parentVisibleRow, ancestorRow)
                Me.InsertVisibleRow(context, vr)
            Else
                vr = New VisibleRow(context.rowScrollRegion)
                vr.Initialize(parentVisibleRow, ancestorRow)
                vr.UnhookFromRowNotifications()
            End If
            parentVisibleRow = vr
        Next
        Return parentVisibleRow
    End Function

    Private Sub InsertVisibleRow(ByRef context As VisibleRowFetchRowContext, ByVal vr As VisibleRow)
        context.rowScrollRegion.VisibleRows.InternalAdd(vr)
        Me.OrientVisibleRowForward(context, vr)
        If vr.Tier <> context.lastTierAdded Then
            context.lastTierAdded = vr.Tier
            context.tiersAdded += 1
        End If
        context.lastRowInserted = vr
    End Sub

    ' Adds the row and, when expanded, its shown descendants. True once the region is full.
    Private Function AddRow(ByRef context As VisibleRowFetchRowContext, ByVal parentVisibleRow As VisibleRow, ByVal row As UltraGridRow) As Boolean
        Dim vr As VisibleRow = context.rowScrollRegion.VisibleRows.GetVisibleRow(row)
        vr.Initialize(parentVisibleRow, row)
        Me.InsertVisibleRow(context, vr)

        If Me.IsRegionFull(context, vr) Then Return True

        If row.Expanded AndAlso Not row.IsCard AndAlso Not row.HiddenResolved Then
            Return Me.AddChildRows(context, vr, Nothing)
        End If
        Return False
    End Function

    ' Adds the shown child rows of the row (of childBand only, when given) with their
    ' descendants. True once the region is full.
    Protected Overridable Function AddChildRows(ByRef context As VisibleRowFetchRowContext, ByVal parentVisibleRow As VisibleRow, ByVal childBand As UltraGridBand) As Boolean
        Dim childBands As ChildBandsCollection = parentVisibleRow.Row.ChildBands
        If childBands Is Nothing Then Return False

        For i As Integer = 0 To childBands.Count - 1
            Dim child As UltraGridChildBand = childBands(i)
            If childBand IsNot Nothing AndAlso child.Band IsNot childBand Then Continue For
            If child.Band.HiddenResolved Then Continue For

            Dim rows As RowsCollection = child.Rows
            For j As Integer = 0 To rows.Count - 1
                Dim row As UltraGridRow = rows(j)
                If Me.IsRowSkipped(context.rowScrollRegion, row) Then Continue For
                If Me.AddRow(context, parentVisibleRow, row) Then Return True
                ' One card area stands for the whole collection.
                If row.IsCard Then Exit For
            Next
        Next
        Return False
    End Function

    ' The next shown sibling, going on into the parent's later child bands. A card area
    ' ends with its collection.
    Private Function GetNextSibling(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow) As UltraGridRow
        If row.IsCard AndAlso row.ParentCollection IsNot Nothing AndAlso row.ParentCollection.Count > 0 Then
            row = row.ParentCollection(row.ParentCollection.Count - 1)
        End If

        Dim nextRow As UltraGridRow = row.GetSibling(SiblingRow.Next, True)
        Do While nextRow IsNot Nothing AndAlso Me.IsRowSkipped(rsr, nextRow)
            nextRow = nextRow.GetSibling(SiblingRow.Next, True)
        Loop
        Return nextRow
    End Function

    Private Function GetPrevSibling(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow) As UltraGridRow
        If row.IsCard AndAlso row.ParentCollection IsNot Nothing AndAlso row.ParentCollection.Count > 0 Then
            row = row.ParentCollection(0)
        End If

        Dim prevRow As UltraGridRow = row.GetSibling(SiblingRow.Previous, True)
        Do While prevRow IsNot Nothing AndAlso Me.IsRowSkipped(rsr, prevRow)
            prevRow = prevRow.GetSibling(SiblingRow.Previous, True)
        Loop
        Return prevRow
    End Function

    ' The last shown row of the row's subtree, in display order.
    Private Function GetLastDescendant(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow) As UltraGridRow
        Do While Me.ShowsChildRows(row) AndAlso row.ChildBands IsNot Nothing
            Dim lastChild As UltraGridRow = Nothing
            For i As Integer = row.ChildBands.Count - 1 To 0 Step -1
                Dim child As UltraGridChildBand = row.ChildBands(i)
                If child.Band.HiddenResolved Then Continue For
                For j As Integer = child.Rows.Count - 1 To 0 Step -1
                    If Not Me.IsRowSkipped(rsr, child.Rows(j)) Then
                        lastChild = child.Rows(j)
                        Exit For
                    End If
                Next
                If lastChild IsNot Nothing Then Exit For
            Next
            If lastChild Is Nothing Then Exit Do
            row = lastChild
        Loop
        Return row
    End Function

    ' The row shown right below 'row'.
    Private Function GetNextDisplayRow(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow) As UltraGridRow
        If Me.ShowsChildRows(row) AndAlso row.ChildBands IsNot Nothing Then
            For i As Integer = 0 To row.ChildBands.Count - 1
                Dim child As UltraGridChildBand = row.ChildBands(i)
                If child.Band.HiddenResolved Then Continue For
                For j As Integer = 0 To child.Rows.Count - 1
                    If Not Me.IsRowSkipped(rsr, child.Rows(j)) Then Return child.Rows(j)
                Next
            Next
        End If

        Do While row IsNot Nothing
            Dim nextRow As UltraGridRow = Me.GetNextSibling(rsr, row)
            If nextRow IsNot Nothing Then Return nextRow
            row = row.ParentRow
        Loop
        Return Nothing
    End Function

    ' The row shown right above 'row'.
    Private Function GetPrevDisplayRow(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow) As UltraGridRow
        Dim prevRow As UltraGridRow = Me.GetPrevSibling(rsr, row)
        If prevRow IsNot Nothing Then Return Me.GetLastDescendant(rsr, prevRow)
        Return row.ParentRow
    End Function

    Private Function GetFirstDisplayRow(ByVal rsr As RowScrollRegion) As UltraGridRow
        Dim rows As RowsCollection = Me.Layout.Rows
        If rows Is Nothing Then Return Nothing
        For i As Integer = 0 To rows.Count - 1
            If Not Me.IsRowSkipped(rsr, rows(i)) Then Return rows(i)
        Next
        Return Nothing
    End Function

    Private Function GetLastDisplayRow(ByVal rsr As RowScrollRegion) As UltraGridRow
        Dim rows As RowsCollection = Me.Layout.Rows
        If rows Is Nothing Then Return Nothing
        For i As Integer = rows.Count - 1 To 0 Step -1
            If Not Me.IsRowSkipped(rsr, rows(i)) Then Return Me.GetLastDescendant(rsr, rows(i))
        Next
        Return Nothing
    End Function

    ' The first row of the last page: rows are stacked upward from the last row until the
    ' top of the region is reached; then the first row is moved down while the last row
    ' does not fit.
    Private Function GetFirstRowForLastPage(ByVal rsr As RowScrollRegion) As UltraGridRow
        Dim row As UltraGridRow = Me.GetLastDisplayRow(rsr)
        If row Is Nothing Then Return Nothing

        Dim context As New VisibleRowFetchRowContext(rsr, True)
        Dim created As New Hashtable()
        Dim firstRow As UltraGridRow = row

        Do While row IsNot Nothing
            Dim vr As VisibleRow = Me.GetBackwardVisibleRow(rsr, row, created)
            Me.OrientVisibleRowBackward(context, vr)
            context.lastRowInserted = vr
            firstRow = row
            If vr.GetTop() <= rsr.ScrollOffset Then Exit Do
            row = Me.GetPrevDisplayRow(rsr, row)
        Loop

        For Each vr As VisibleRow In created.Values
            vr.UnhookFromRowNotifications()
        Next

        ' Check with a real fill: the last row must be fully shown.
        Dim rows As VisibleRowsCollection = rsr.VisibleRows
        Do
            rows.InternalClear()
            Dim fillContext As New VisibleRowFetchRowContext(rsr, False)
            Me.FillForward(fillContext, firstRow)
            If Me.IsLastRowFullyShown(rsr) Then Exit Do
            Dim nextRow As UltraGridRow = Me.GetNextDisplayRow(rsr, firstRow)
            If nextRow Is Nothing Then Exit Do
            firstRow = nextRow
        Loop

        Return firstRow
    End Function

    ' True when the region's rows end with the last row and that row (with the summary footers
    ' below it) fits in the client height, measured as RowScrollRegion.ScrollRowIntoView does.
    Private Function IsLastRowFullyShown(ByVal rsr As RowScrollRegion) As Boolean
        Dim rows As VisibleRowsCollection = rsr.VisibleRows
        If rows.Count = 0 Then Return True

        Dim lastRow As VisibleRow = rows.LastRow
        If Me.GetNextDisplayRow(rsr, lastRow.Row) IsNot Nothing Then Return False

        Dim height As Integer = If(lastRow.IsCardArea, lastRow.GetTotalHeight(False), lastRow.Row.TotalHeight + lastRow.GetHeightForSummariesHelper())
        Return lastRow.GetTopOfRow() + height <= rsr.GetClientHeight(Me.Layout.GetActiveColScrollRegion(False))
    End Function

    ' A visible row for the backward fill; its ancestors get theirs first, so a parent is
    ' the same object when the fill reaches it.
    Private Function GetBackwardVisibleRow(ByVal rsr As RowScrollRegion, ByVal row As UltraGridRow, ByVal created As Hashtable) As VisibleRow
        Dim vr As VisibleRow = TryCast(created(row), VisibleRow)
        If vr Is Nothing Then
            Dim parentVisibleRow As VisibleRow = Nothing
            If row.ParentRow IsNot Nothing Then parentVisibleRow = Me.GetBackwardVisibleRow(rsr, row.ParentRow, created)
            vr = New VisibleRow(rsr)
            vr.Initialize(parentVisibleRow, row)
            created(row) = vr
        End If
        Return vr
    End Function

    ' Places a row below the last one; the first row gets the band headers, later rows get
    ' them when the band or the parent row changes. Group-by rows have none.
    Protected Overridable Sub OrientVisibleRowForward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        Dim lastRow As VisibleRow = context.lastRowInserted
        Dim isGroupByRow As Boolean = TypeOf visibleRow.Row Is UltraGridGroupByRow

        visibleRow.PostRowSpacing = 0

        If lastRow Is Nothing Then
            visibleRow.Tier = 0
            visibleRow.HasHeader = Not isGroupByRow
            visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
        Else
            visibleRow.Tier = lastRow.Tier + 1
            visibleRow.HasHeader = Not isGroupByRow AndAlso (visibleRow.Band IsNot lastRow.Band OrElse visibleRow.Row.ParentRow IsNot lastRow.Row.ParentRow)
            lastRow.PostRowSpacing = 0
            visibleRow.SetTop(lastRow.GetTop() + lastRow.GetTotalHeight() + lastRow.PostRowSpacing)
            Me.SetNextCrossBandSibling(context, visibleRow)
        End If

        visibleRow.SpecialFlags = Me.CalculateRowSpecialFlags(visibleRow, lastRow)
    End Sub

    ' Places a row above the last one (fills go upward from the bottom of the region).
    Protected Overridable Sub OrientVisibleRowBackward(ByRef context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        Dim lastRow As VisibleRow = context.lastRowInserted
        Dim isGroupByRow As Boolean = TypeOf visibleRow.Row Is UltraGridGroupByRow

        visibleRow.PostRowSpacing = 0

        If lastRow Is Nothing Then
            visibleRow.Tier = 5000
            visibleRow.HasHeader = False
            visibleRow.SetTop(context.regionHeight - visibleRow.GetTotalHeight())
            If visibleRow.Band.GetTotalHeaderHeight >= visibleRow.GetTop() + context.rowScrollRegion.ScrollOffset Then
                visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
            End If
            visibleRow.HasHeader = Not isGroupByRow AndAlso visibleRow.GetTop() <= context.rowScrollRegion.ScrollOffset
            Return
        End If

        visibleRow.Tier = lastRow.Tier - 1

        ' The row below gets its headers now that the row above it is known.
        lastRow.HasHeader = Not TypeOf lastRow.Row Is UltraGridGroupByRow AndAlso (visibleRow.Band IsNot lastRow.Band OrElse visibleRow.Row.ParentRow IsNot lastRow.Row.ParentRow)
        If lastRow.HasHeader Then lastRow.SetTop(lastRow.GetTop() - lastRow.Band.GetTotalHeaderHeight)

        visibleRow.HasHeader = False
        visibleRow.SetTop(lastRow.GetTop() - visibleRow.GetTotalHeight())
        If visibleRow.GetTop() <= context.rowScrollRegion.ScrollOffset Then
            visibleRow.HasHeader = Not isGroupByRow
            visibleRow.SetTop(context.rowScrollRegion.ScrollOffset)
        End If
    End Sub

    Protected Overridable Function CalculateRowSpecialFlags(ByVal visibleRow As VisibleRow, ByVal lastVisibleRow As VisibleRow) As ViewStyleSpecialFlags
        Dim flags As ViewStyleSpecialFlags = 0

        If visibleRow.Row.ParentRow IsNot Nothing Then
            flags = flags Or ViewStyleSpecialFlags.DrawShortParentConnector
        End If

        If lastVisibleRow Is Nothing AndAlso Me.Layout.IsPrintLayout Then
            flags = flags Or ViewStyleSpecialFlags.HasPrintHeader
        End If

        Return flags
    End Function

    ' Links the row with the nearest row above it that has the same parent row but another
    ' band.
    Protected Sub SetNextCrossBandSibling(ByVal context As VisibleRowFetchRowContext, ByVal visibleRow As VisibleRow)
        Dim rows As VisibleRowsCollection = context.rowScrollRegion.VisibleRows
        For i As Integer = rows.Count - 1 To 0 Step -1
            Dim other As VisibleRow = rows(i)
            If other Is visibleRow Then Continue For
            If other.Row.ParentRow Is visibleRow.Row.ParentRow Then
                If other.Band IsNot visibleRow.Band Then
                    other.SetNextCrossBandSibling(visibleRow)
                    visibleRow.SetPrevCrossBandSibling(other)
                End If
                Exit For
            End If
        Next
    End Sub

#End Region ' Row list

#Region "Scrolling"

    ' Scrolls the region (a clone made by RowScrollRegion.OnScroll) by moving its first row
    ' and rebuilding its rows; the scrolled region is repainted as a whole.
    Friend Sub ScrollRows(ByRef src As ScrollRowsContext)
        Dim rsr As RowScrollRegion = src.rowScrollRegion
        Me.RecreateRowList(rsr)

        Dim currentFirstRow As UltraGridRow = rsr.FirstRow
        If currentFirstRow Is Nothing Then Return

        Dim newFirstRow As UltraGridRow = currentFirstRow

        Select Case src.scrollType
            Case ScrollEventType.SmallIncrement
                If Not Me.IsLastRowFullyShown(rsr) Then newFirstRow = Me.GetNextDisplayRow(rsr, currentFirstRow)

            Case ScrollEventType.SmallDecrement
                newFirstRow = Me.GetPrevDisplayRow(rsr, currentFirstRow)

            Case ScrollEventType.LargeIncrement
                If Not Me.IsLastRowFullyShown(rsr) Then
                    ' The last, partly shown row goes to the top.
                    Dim rows As VisibleRowsCollection = rsr.VisibleRows
                    If rows.Count > 1 AndAlso rows.LastRow.Row IsNot currentFirstRow Then
                        newFirstRow = rows.LastRow.Row
                    Else
                        newFirstRow = Me.GetNextDisplayRow(rsr, currentFirstRow)
                    End If
                End If

            Case ScrollEventType.LargeDecrement
                ' Step back while the rows passed still fit in the region.
                Dim used As Integer = 0
                Dim row As UltraGridRow = Me.GetPrevDisplayRow(rsr, currentFirstRow)
                Do While row IsNot Nothing
                    used += row.TotalHeight
                    If used > rsr.Extent - row.Band.GetTotalHeaderHeight AndAlso newFirstRow IsNot currentFirstRow Then Exit Do
                    newFirstRow = row
                    row = Me.GetPrevDisplayRow(rsr, row)
                Loop

            Case ScrollEventType.First
                newFirstRow = Me.GetFirstDisplayRow(rsr)

            Case ScrollEventType.Last
                newFirstRow = Me.GetFirstRowForLastPage(rsr)
        End Select

        src.scrollDelta = 0

        If newFirstRow IsNot Nothing AndAlso newFirstRow IsNot currentFirstRow Then
            rsr.SetFirstRow(newFirstRow, False)
            Me.RecreateRowList(rsr)
            src.invalidate = True
        End If
    End Sub

    ' The scroll was refused: the clone is dropped, and its pixel offset with it.
    Friend Sub ScrollRowsCancelled(ByRef src As ScrollRowsContext)
        src.rowScrollRegion.ScrollOffset = 0
        src.scrollDelta = 0
        src.invalidate = True
    End Sub

#End Region ' Scrolling

End Class
