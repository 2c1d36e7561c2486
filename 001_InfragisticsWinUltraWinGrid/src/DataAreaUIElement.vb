Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Win

''' <summary>
''' The area of the grid that shows the scroll regions. It sizes the row and column scroll
''' regions to its rect and holds one intersection element per pair of shown regions, the
''' row regions' vertical scroll bars along its right edge and the column regions'
''' horizontal scroll bars along its bottom.
''' </summary>
Public Class DataAreaUIElement
    Inherits UIElement

    Private gridLayout As UltraGridLayout

    Friend Sub New(ByVal parent As UltraGridUIElement)
        MyBase.New(parent)
        Me.gridLayout = parent.Layout
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    ' Every layout pass of the grid element lays the data area out again, since the regions'
    ' rows and headers may have changed without the rect changing.
    Public Overrides Property Rect() As Rectangle
        Get
            Return MyBase.Rect
        End Get
        Set(ByVal value As Rectangle)
            ' The setter always dirties the children, even when the new rect equals the old one.
            MyBase.Rect = value
            Me.DirtyChildElements(False)
        End Set
    End Property

    ' Makes the element and everything below it lay out again before the next paint.
    Friend Shared Sub DirtyElementTree(ByVal element As UIElement)
        ' Recurses depth first, so every descendant, not just direct children, lays out again.
        element.DirtyChildElements(False)
        For i As Integer = 0 To element.ChildElements.Count - 1
            DirtyElementTree(element.ChildElements(i))
        Next
    End Sub

    ' The grid element has drawn the background already.
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
    End Sub

    Protected Overrides Sub PositionChildElements()
        ' The old children are set aside so that matching ones can be taken out and reused while
        ' the list is rebuilt. Whatever is left over is cleared at the end.
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim area As Rectangle = Me.RectInsideBorders
        Dim colRegions As ColScrollRegionsCollection = Me.gridLayout.ColScrollRegions
        Dim rowRegions As RowScrollRegionsCollection = Me.gridLayout.RowScrollRegions

        ' Regions get their origin and extent along their own axis first, since the visible
        ' headers and rows generated next depend on those sizes.
        colRegions.SetRegionMetrics(area.X, area.Width)
        rowRegions.SetRegionMetrics(area.Y, area.Height)

        For i As Integer = 0 To colRegions.Count - 1
            If Not colRegions(i).Hidden Then colRegions(i).RegenerateVisibleHeaders()
        Next
        For i As Integer = 0 To rowRegions.Count - 1
            If Not rowRegions(i).Hidden Then rowRegions(i).RegenerateVisibleRows()
        Next

        Dim lastColRegion As ColScrollRegion = CType(colRegions.LastVisibleRegion, ColScrollRegion)
        Dim lastRowRegion As RowScrollRegion = CType(rowRegions.LastVisibleRegion, RowScrollRegion)
        ' Without a shown region on either axis, no intersection or bar is placed. The set-aside
        ' children are then neither re-added nor cleared.
        If lastColRegion Is Nothing OrElse lastRowRegion Is Nothing Then Return

        Dim barWidth As Integer = SystemInformation.VerticalScrollBarWidth
        Dim barHeight As Integer = SystemInformation.HorizontalScrollBarHeight
        ' Whether any row region shows a vertical bar. A horizontal bar of the last column region
        ' is shortened by this, and the reverse below, so the two bars never overlap at the
        ' corner.
        Dim anyVertical As Boolean = rowRegions.AreScrollbarsVisible(False)
        Dim anyHorizontal As Boolean = colRegions.AreScrollbarsVisible(False)

        For i As Integer = 0 To rowRegions.Count - 1
            Dim rsr As RowScrollRegion = rowRegions(i)
            If rsr.Hidden Then Continue For
            Dim showVertical As Boolean = rsr.WillScrollbarBeShown()

            For j As Integer = 0 To colRegions.Count - 1
                Dim csr As ColScrollRegion = colRegions(j)
                If csr.Hidden Then Continue For

                ' Example: a column region at 0 with extent 300 and a row region at 0 with extent
                ' 200, with a 17-pixel bar. Width drops to 283 when the row region shows a
                ' vertical bar and this is the last column region. Height drops to 183 when this
                ' is the last row region and the column region shows a horizontal bar.
                Dim rect As New Rectangle(csr.Origin, rsr.Origin, csr.Extent, rsr.Extent)
                If showVertical AndAlso csr Is lastColRegion Then rect.Width -= barWidth
                If rsr Is lastRowRegion AndAlso csr.WillScrollbarBeShown() Then rect.Height -= barHeight

                ' Any old intersection is reused, whatever regions it had before. Initialize
                ' rebinds it to this pair.
                Dim intersection As RowColRegionIntersectionUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(RowColRegionIntersectionUIElement), True), RowColRegionIntersectionUIElement)
                If intersection Is Nothing Then
                    intersection = New RowColRegionIntersectionUIElement(Me, rsr, csr)
                Else
                    intersection.Initialize(rsr, csr)
                End If
                intersection.Rect = rect
                ' Dirtied so the intersection places its rows and headers again for its new
                ' regions and rect.
                intersection.DirtyChildElements(False)
                Me.ChildElements.Add(intersection)
            Next

            ' The vertical bar runs along the right edge, above the horizontal bars.
            Dim barRect As Rectangle = Rectangle.Empty
            If showVertical Then
                ' The bar sits at the right edge of the last shown column region. For example,
                ' origin 300 and extent 400 put a 17-pixel bar at x 683, level with this row
                ' region.
                barRect = New Rectangle(lastColRegion.Origin + lastColRegion.Extent - barWidth, rsr.Origin, barWidth, rsr.Extent)
                ' Only the bottom row region's bar is shortened, leaving the corner free for the
                ' horizontal bars.
                If rsr Is lastRowRegion AndAlso anyHorizontal Then barRect.Height -= barHeight
                Dim bar As RowScrollbarUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(RowScrollbarUIElement), True), RowScrollbarUIElement)
                If bar Is Nothing Then bar = New RowScrollbarUIElement(Me, rsr.ScrollBarInfo)
                ' Initialize runs on new bars too, so a reused bar and a new one end up bound the
                ' same way.
                bar.initialize(rsr, rsr.ScrollBarInfo)
                bar.Rect = barRect
                Me.ChildElements.Add(bar)
            End If
            ' Set even when no bar shows, as Rectangle.Empty, so the region never keeps a stale
            ' bar rect.
            rsr.ScrollbarRect = barRect
        Next

        For j As Integer = 0 To colRegions.Count - 1
            Dim csr As ColScrollRegion = colRegions(j)
            If csr.Hidden Then Continue For

            Dim barRect As Rectangle = Rectangle.Empty
            If csr.WillScrollbarBeShown() Then
                ' The bar's top is the bottom of the last shown row region minus the bar height,
                ' under this column region's full width.
                barRect = New Rectangle(csr.Origin, lastRowRegion.Origin + lastRowRegion.Extent - barHeight, csr.Extent, barHeight)
                If csr Is lastColRegion AndAlso anyVertical Then barRect.Width -= barWidth
                Dim bar As ColScrollbarUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(ColScrollbarUIElement), True), ColScrollbarUIElement)
                If bar Is Nothing Then bar = New ColScrollbarUIElement(Me, csr.ScrollBarInfo)
                bar.initialize(csr, csr.ScrollBarInfo)
                bar.Rect = barRect
                Me.ChildElements.Add(bar)
            End If
            csr.ScrollbarRect = barRect
        Next

        ' Old elements that were not reused are cleared here.
        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

End Class

''' <summary>
''' The part of the data area where a row scroll region and a column scroll region cross. It
''' shows the region's visible rows: the band headers of rows that have them, the rows (or
''' card areas) and the summary footers below them; with fixed headers, those come first.
''' </summary>
Public Class RowColRegionIntersectionUIElement
    Inherits UIElement

    Private rowScrollRegionValue As RowScrollRegion
    Private colScrollRegionValue As ColScrollRegion

    Friend Sub New(ByVal parent As UIElement, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)
        MyBase.New(parent)
        Me.Initialize(rsr, csr)
    End Sub

    Friend Sub Initialize(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion)
        Me.rowScrollRegionValue = rsr
        Me.colScrollRegionValue = csr
        ' The row region is the primary context; GetContext below still answers for the column
        ' region.
        Me.PrimaryContext = rsr
    End Sub

    Public ReadOnly Property RowScrollRegion() As RowScrollRegion
        Get
            Return Me.rowScrollRegionValue
        End Get
    End Property

    Public ReadOnly Property ColScrollRegion() As ColScrollRegion
        Get
            Return Me.colScrollRegionValue
        End Get
    End Property

    Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
        ' Both region types are answered from this element before the base lookup is tried.
        If type Is GetType(RowScrollRegion) Then Return Me.rowScrollRegionValue
        If type Is GetType(ColScrollRegion) Then Return Me.colScrollRegionValue
        Return MyBase.GetContext(type, checkParentElementContexts)
    End Function

    ' Regions other than this element's rule the element out.
    Protected Overrides Function ContinueDescendantSearch(ByVal type As Type, ByVal contexts() As Object) As Boolean
        ' A search naming another row or column region stops here, so elements of other
        ' intersections are never reached through this one.
        If contexts IsNot Nothing Then
            For Each context As Object In contexts
                If TypeOf context Is RowScrollRegion AndAlso context IsNot Me.rowScrollRegionValue Then Return False
                If TypeOf context Is ColScrollRegion AndAlso context IsNot Me.colScrollRegionValue Then Return False
            Next
        End If
        Return True
    End Function

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    Protected Overrides ReadOnly Property ClipChildren() As Boolean
        Get
            ' Rows, headers and footers reaching past the intersection are cut at its edge.
            Return True
        End Get
    End Property

    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
    End Sub

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim rsr As RowScrollRegion = Me.rowScrollRegionValue
        Dim csr As ColScrollRegion = Me.colScrollRegionValue
        Dim layout As UltraGridLayout = rsr.Layout
        ' Without a layout nothing is placed, and the set-aside children are not re-added.
        If layout Is Nothing Then Return

        ' Regenerated again here, since the regions' rows or headers may have changed since the
        ' data area last laid out.
        rsr.RegenerateVisibleRows()
        csr.RegenerateVisibleHeaders()

        Dim viewStyle As ViewStyleBase = layout.ViewStyleImpl
        Dim fixedHeaderHeight As Integer = viewStyle.GetFixedHeaderHeight()
        If fixedHeaderHeight > 0 Then
            ' Visual Basic bounds give Count + 1 slots; slots that GetFixedHeaderBands leaves as
            ' Nothing are skipped below.
            Dim headerBands(layout.Bands.Count) As UltraGridBand
            Dim headerBandCount As Integer = 0
            viewStyle.GetFixedHeaderBands(rsr.VisibleRows, headerBands, headerBandCount)
            For Each band As UltraGridBand In headerBands
                ' Fixed headers sit at the element's top with the shared fixed height, and no rows
                ' collection is passed for them.
                If band IsNot Nothing Then Me.AddBandHeaders(oldElements, band, Me.Rect.Top, fixedHeaderHeight, Nothing)
            Next
        End If

        Dim rows As VisibleRowsCollection = rsr.VisibleRows
        ' Without a visible row (a filter hid them all) band 0's headers still show, so the
        ' filter can be changed back.
        If rows.Count = 0 AndAlso fixedHeaderHeight <= 0 AndAlso layout.Bands.Count > 0 Then
            Me.AddBandHeaders(oldElements, layout.Bands(0), rsr.Origin, layout.Bands(0).GetTotalHeaderHeight, layout.Rows)
        End If
        For i As Integer = 0 To rows.Count - 1
            Dim vr As VisibleRow = rows(i)
            Dim row As UltraGridRow = vr.Row
            Dim band As UltraGridBand = vr.Band

            If vr.HasHeader Then Me.AddBandHeaders(oldElements, band, vr.GetTopInClient(), band.GetTotalHeaderHeight, row.ParentCollection)

            ' The band's left edge on screen. For example, origin 0, scroll position 50 and band
            ' origin 20 give -30, so the band is partly scrolled off the left.
            Dim bandLeft As Integer = csr.Origin - csr.Position + csr.GetBandOrigin(band)
            Dim bottom As Integer

            If vr.IsCardArea Then
                ' A card area starts after the band's pre-row area and takes the row's total
                ' height, less the header height when that header is drawn above. Its width runs
                ' to the element's right edge.
                Dim cardRect As New Rectangle(bandLeft + band.PreRowAreaExtent, vr.GetTopOfRowInClient(), 0, vr.GetTotalHeight(False) - If(vr.HasHeader, band.GetTotalHeaderHeight, 0))
                cardRect.Width = Me.Rect.Right - cardRect.X
                Dim cardArea As CardAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(CardAreaUIElement), True), CardAreaUIElement)
                If cardArea Is Nothing Then cardArea = New CardAreaUIElement(Me, row.ParentCollection)
                cardArea.Initialize(row.ParentCollection)
                cardArea.Rect = cardRect
                DataAreaUIElement.DirtyElementTree(cardArea)
                Me.ChildElements.Add(cardArea)
                ' A card area stands for its whole rows collection, so no row element or footer is
                ' added for it.
                Continue For
            End If

            ' The row starts below its spacing-before and is BaseHeight tall; its width comes from
            ' the column region.
            Dim rowRect As New Rectangle(bandLeft, vr.GetTopOfRowInClient() + row.RowSpacingBeforeResolved, vr.GetRowBaseWidthHelper(csr), row.BaseHeight)
            Dim groupByRow As UltraGridGroupByRow = TryCast(row, UltraGridGroupByRow)
            If groupByRow IsNot Nothing Then
                ' The group-by row moves right by its indent and narrows by the same amount, so
                ' its right edge stays put.
                Dim indent As Integer = band.CalcGroupByRowIndent(groupByRow)
                rowRect.X += indent
                rowRect.Width -= indent
            End If
            ' Bottom includes the spacing after the row; the footers below start from it.
            bottom = rowRect.Bottom + row.RowSpacingAfterResolved

            If row.HiddenResolved Then
                ' A hidden row gets no element, and any footers start at the row's top.
                bottom = vr.GetTopOfRowInClient()
            ElseIf rowRect.IntersectsWith(Me.Rect) Then
                ' A row outside the element's rect gets no element, but its footers are still
                ' placed below it.
                Dim rowElement As RowUIElement = Me.ExtractRowElement(oldElements, row)
                If rowElement Is Nothing Then rowElement = If(groupByRow Is Nothing, New RowUIElement(Me), New GroupByRowUIElement(Me))
                rowElement.InitializeRow(row)
                rowElement.Rect = rowRect
                DataAreaUIElement.DirtyElementTree(rowElement)
                Me.ChildElements.Add(rowElement)
            End If

            Dim footers As SummaryValuesCollection() = vr.GetSummaryFootersToBeDisplayed(row)
            If footers IsNot Nothing Then
                ' One pixel of gap goes above the first footer and four below each footer.
                bottom += 1
                For Each summaryValues As SummaryValuesCollection In footers
                    Dim height As Integer = summaryValues.GetSummaryFooterHeight()
                    ' A footer of no height is skipped and does not move bottom.
                    If height <= 0 Then Continue For
                    Dim footerBand As UltraGridBand = summaryValues.Band
                    Dim footerLeft As Integer = csr.Origin - csr.Position + csr.GetBandOrigin(footerBand) + footerBand.PreRowAreaExtent
                    ' The footer starts past the footer band's pre-row area and spans the rest of
                    ' that band's extent in this region.
                    Dim footerRect As New Rectangle(footerLeft, bottom, csr.GetBandExtent(footerBand) - footerBand.PreRowAreaExtent, height)
                    Dim footer As SummaryFooterUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(SummaryFooterUIElement), True), SummaryFooterUIElement)
                    If footer Is Nothing Then
                        footer = New SummaryFooterUIElement(Me, summaryValues.Rows)
                    Else
                        footer.Initialize(summaryValues.Rows)
                    End If
                    footer.Rect = footerRect
                    DataAreaUIElement.DirtyElementTree(footer)
                    Me.ChildElements.Add(footer)
                    bottom = footerRect.Bottom + 4
                Next
            End If
        Next

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

    ' The old element of the row if there is one, else any old element of the kind the row
    ' needs (group-by rows have their own).
    Private Function ExtractRowElement(ByVal oldElements As UIElementsCollection, ByVal row As UltraGridRow) As RowUIElement
        If oldElements Is Nothing Then Return Nothing
        ' The element type must match exactly, so a GroupByRowUIElement is reused only for a
        ' group-by row, and a plain RowUIElement only for other rows.
        Dim elementType As Type = If(TypeOf row Is UltraGridGroupByRow, GetType(GroupByRowUIElement), GetType(RowUIElement))
        Dim candidate As Integer = -1
        For i As Integer = 0 To oldElements.Count - 1
            Dim element As RowUIElement = TryCast(oldElements(i), RowUIElement)
            If element Is Nothing OrElse element.GetType() IsNot elementType Then Continue For
            ' An element already showing this row wins. Otherwise the first element of the right
            ' kind is kept as the fallback.
            If element.Row Is row Then
                candidate = i
                Exit For
            End If
            If candidate < 0 Then candidate = i
        Next
        If candidate < 0 Then Return Nothing
        Dim found As RowUIElement = CType(oldElements(candidate), RowUIElement)
        ' Taken out of the old list so the same element cannot be handed out twice.
        oldElements.RemoveAt(candidate)
        Return found
    End Function

    Private Sub AddBandHeaders(ByVal oldElements As UIElementsCollection, ByVal band As UltraGridBand, ByVal top As Integer, ByVal height As Integer, ByVal rows As RowsCollection)
        ' Zero height (for example, a band with no headers) adds nothing.
        If height <= 0 Then Return
        Dim csr As ColScrollRegion = Me.colScrollRegionValue
        Dim rect As New Rectangle(csr.Origin - csr.Position + csr.GetBandOrigin(band), top, csr.GetBandExtent(band), height)
        ' Headers lying wholly outside the element are skipped.
        If Not rect.IntersectsWith(Me.Rect) Then Return

        Dim element As BandHeadersUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(BandHeadersUIElement), True), BandHeadersUIElement)
        If element Is Nothing Then element = New BandHeadersUIElement(Me)
        ' Rows is Nothing for fixed headers; otherwise it is the collection the headers belong to.
        element.InitializeBand(band, False, rows)
        element.Rect = rect
        DataAreaUIElement.DirtyElementTree(element)
        Me.ChildElements.Add(element)
    End Sub

End Class
