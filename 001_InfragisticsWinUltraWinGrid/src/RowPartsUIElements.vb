Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' The row selector at the left of a row: it marks the active row; a click activates and
''' selects the row.
''' </summary>
Public Class RowSelectorUIElement
    Inherits UIElement

    Friend Sub New(ByVal parent As RowUIElement)
        MyBase.New(parent)
    End Sub

    ''' <summary>
    ''' The row is looked up through the parent element's context for UltraGridRow each time it is
    ''' read, not stored here, so the selector always reports the row its parent currently resolves
    ''' to.
    ''' </summary>
    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return CType(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
        End Get
    End Property

    ''' <summary>
    ''' Row selectors take the band's header border style rather than the row border style.
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me.Row.Band.BorderStyleHeaderResolved
        End Get
    End Property

    ''' <summary>
    ''' Returning the row makes selection logic treat a press on the selector as a press on the row
    ''' itself.
    ''' </summary>
    Public Overrides ReadOnly Property SelectableItem() As ISelectableItem
        Get
            Return Me.Row
        End Get
    End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.Row.ResolveRowSelectorAppearance(appearance, requestedProps)
    End Sub

    ' A small arrow on the active row.
    Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        ' Only the active row gets the arrow; every other selector draws nothing in the
        ' foreground.
        If Not Me.Row.IsActiveRow Then Return
        Dim r As Rectangle = Me.RectInsideBorders
        ' The arrow's half-height is capped at 4 pixels and at half the smaller side of the inner
        ' rect: a 14x18 rect gives min(4, 7) = 4, while a 3-pixel-wide rect gives 1, which is too
        ' small to draw.
        Dim size As Integer = Math.Min(4, Math.Min(r.Width, r.Height) \ 2)
        If size < 2 Then Return
        ' The arrow is centred horizontally and points right: for a 14x18 rect at (0,0), x = (14 -
        ' 4) \ 2 = 5 and y = 9, giving the points (5,5), (9,9) and (5,13).
        Dim x As Integer = r.Left + (r.Width - size) \ 2
        Dim y As Integer = r.Top + r.Height \ 2
        Using brush As New SolidBrush(drawParams.AppearanceData.ForeColor)
            drawParams.Graphics.FillPolygon(brush, New Point() {New Point(x, y - size), New Point(x + size, y), New Point(x, y + size)})
        End Using
    End Sub

    ' A click activates the row and selects it alone; Shift selects from the pivot row on,
    ' Ctrl adds or removes the row. (Activate returns True when the activation was refused.)
    Protected Overrides Sub OnClick()
        Dim gridRow As UltraGridRow = Me.Row
        ' The grid is found through the row's layout; if the row is missing or the layout's grid
        ' is not an UltraGrid, the click does nothing.
        Dim grid As UltraGrid = If(gridRow Is Nothing, Nothing, TryCast(gridRow.Layout.Grid, UltraGrid))
        ' OrElse keeps Activate from running when there is no grid, and selection only follows a
        ' successful activation.
        If grid Is Nothing OrElse gridRow.Activate() Then Return
        Dim modifiers As Keys = Control.ModifierKeys
        If (modifiers And Keys.Shift) = Keys.Shift Then
            ' With Shift the second argument is True only when Ctrl is not also held, so Shift and
            ' Shift+Ctrl reach SelectRange differently.
            grid.SelectRange(gridRow, (modifiers And Keys.Control) <> Keys.Control)
        ElseIf (modifiers And Keys.Control) = Keys.Control Then
            ' Ctrl toggles the row: a selected row is passed False, an unselected one True.
            grid.InternalSelectItem(gridRow, False, Not gridRow.Selected)
            ' The Ctrl-clicked row becomes the pivot, so a later Shift-click ranges from it.
            grid.SetPivotItem(gridRow, False)
        Else
            grid.SelectItem(gridRow, True)
        End If
    End Sub

End Class

''' <summary>
''' A group-by row: its expansion indicator and its description across the row.
''' </summary>
Friend Class GroupByRowUIElement
    Inherits RowUIElement

    Friend Sub New(ByVal parent As UIElement)
        MyBase.New(parent)
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            ' A group-by row is framed with the band's row border style, on all four sides.
            Return Me.Row.Band.BorderStyleRowResolved
        End Get
    End Property

    Public Overrides ReadOnly Property BorderSides() As Border3DSide
        Get
            Return Border3DSide.All
        End Get
    End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        ' The group-by row resolves its own row appearance rather than a header appearance.
        Me.Row.ResolveAppearance(appearance, requestedProps)
    End Sub

    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        ' An empty back colour fills nothing, so whatever lies beneath shows through.
        Dim back As Color = drawParams.AppearanceData.BackColor
        If Not back.IsEmpty Then drawParams.Graphics.FillRectangle(drawParams.GetBrush(back), Me.Rect)
    End Sub

    ''' <summary>
    ''' Children are rebuilt by detaching the old collection, taking matching elements back out of
    ''' it by type, and finally clearing whatever was not reused.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim area As Rectangle = Me.RectInsideBorders
        ' The indicator column is at least 15 pixels (the 9-pixel indicator plus 6): a band
        ' pre-row extent of 10 gives 15, and one of 20 gives 20.
        Dim indicatorWidth As Integer = Math.Max(Me.Row.Band.PreRowAreaExtent, PreRowAreaUIElement.EXPANSION_INDICATOR_SIZE + 6)

        Dim preRowArea As PreRowAreaUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(PreRowAreaUIElement), True), PreRowAreaUIElement)
        If preRowArea Is Nothing Then preRowArea = New PreRowAreaUIElement(Me)
        preRowArea.Rect = New Rectangle(area.Left, area.Top, indicatorWidth, area.Height)
        Me.ChildElements.Add(preRowArea)

        ' The description takes the width left after the indicator column, never below 0; in a
        ' 200-pixel row with a 15-pixel indicator column that is 185 pixels, and its text is
        ' vertically centred.
        AddTextElement(Me, oldElements, Me.Row.Description, New Rectangle(area.Left + indicatorWidth, area.Top, Math.Max(0, area.Width - indicatorWidth), area.Height)).TextVAlign = VAlign.Middle

        ' Old child elements that were not taken back out are cleared here.
        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

End Class

''' <summary>
''' The area left of a row's selector; it holds the row's expansion indicator.
''' </summary>
Public Class PreRowAreaUIElement
    Inherits UIElement

    ''' <summary>
    ''' The size of the expansion indicator in pixels, also used by GroupByRowUIElement to size its
    ''' indicator column.
    ''' </summary>
    Friend Const EXPANSION_INDICATOR_SIZE As Integer = 9

    Friend Sub New(ByVal parent As RowUIElement)
        MyBase.New(parent)
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return CType(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    ''' <summary>
    ''' Overridden with an empty body so this area paints no background of its own.
    ''' </summary>
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        ' Without an expansion indicator no child is added, and any previous indicator is dropped
        ' by the final clear.
        If Me.Row.HasExpansionIndicator Then
            Dim indicator As ExpansionIndicatorUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(ExpansionIndicatorUIElement), True), ExpansionIndicatorUIElement)
            If indicator Is Nothing Then indicator = New ExpansionIndicatorUIElement(Me)
            Dim r As Rectangle = Me.Rect
            ' The indicator is at most 9 pixels and shrinks to the smaller side of the area; a
            ' 15x20 area gets a 9x9 indicator at offset (3, 5), and a 6x20 area gets a 6x6 one.
            Dim size As Integer = Math.Min(EXPANSION_INDICATOR_SIZE, Math.Min(r.Width, r.Height))
            indicator.Rect = New Rectangle(r.Left + (r.Width - size) \ 2, r.Top + (r.Height - size) \ 2, size, size)
            Me.ChildElements.Add(indicator)
        End If

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

End Class

''' <summary>
''' The card area of a rows collection in card view: the cards (rows) in columns from the
''' first card shown on; the rows of a column are as many as fit in its height.
''' </summary>
Public Class CardAreaUIElement
    Inherits UIElement

    ''' <summary>
    ''' The index into the list of non-hidden cards (see GetCards), not into Rows, of the card
    ''' placed first at the top left.
    ''' </summary>
    Private firstCardIndex As Integer = 0
    ''' <summary>
    ''' The rows placed by the last layout pass, in placement order; ScrollCardIntoView reads it to
    ''' see whether a row made it onto the screen.
    ''' </summary>
    Private shownCards As New ArrayList()

    Friend Sub New(ByVal parent As UIElement, ByVal rows As RowsCollection)
        MyBase.New(parent)
        Me.Initialize(rows)
    End Sub

    Friend Sub Initialize(ByVal rows As RowsCollection)
        ' The scroll position is kept when the element is reinitialized with the same rows
        ' collection and reset to the first card only for a different one.
        If rows IsNot Me.PrimaryContext Then Me.firstCardIndex = 0
        Me.PrimaryContext = rows
    End Sub

    Public ReadOnly Property Rows() As RowsCollection
        Get
            Return CType(Me.PrimaryContext, RowsCollection)
        End Get
    End Property

    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.Rows.Band
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me.Band.BorderStyleCardAreaResolved
        End Get
    End Property

    Protected Overrides ReadOnly Property ClipChildren() As Boolean
        Get
            Return True
        End Get
    End Property

    ' The shown cards of the collection, in order.
    Private Function GetCards() As ArrayList
        Dim cards As New ArrayList()
        For i As Integer = 0 To Me.Rows.Count - 1
            ' Hidden rows are left out, so positions in this list differ from positions in Rows
            ' once any row is hidden.
            If Not Me.Rows(i).HiddenResolved Then cards.Add(Me.Rows(i))
        Next
        Return cards
    End Function

    Private ReadOnly Property CardRowCount() As Integer
        Get
            ' The number of cards per column is what the band says fits in this height, capped by
            ' MaxCardAreaRows when that is positive and never below 1: if 5 fit and the maximum is
            ' 3 the result is 3, and if none fit it is 1, so the Mod by this value in the
            ' navigation code never divides by zero.
            Dim count As Integer = Me.Band.GetTotalRowsInCardArea(Me.Rect.Height)
            If Me.Band.CardSettings.MaxCardAreaRows > 0 Then count = Math.Min(count, Me.Band.CardSettings.MaxCardAreaRows)
            Return Math.Max(1, count)
        End Get
    End Property

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing
        ' shownCards is rebuilt on every layout, so it only ever describes the current placement.
        Me.shownCards.Clear()

        Dim band As UltraGridBand = Me.Band
        Dim cards As ArrayList = Me.GetCards()
        Dim area As Rectangle = Me.RectInsideBorders
        Dim margin As Integer = band.CardAreaMarginsResolved
        ' The width of a single card is the width needed for a one-column area minus the margins
        ' and the spacing on both sides: 220 - 2*5 - 2*10 = 190.
        Dim cardWidth As Integer = band.CalculateRequiredCardAreaWidth(1) - 2 * margin - 2 * band.CardSpacingHorizontal
        Dim rowsPerColumn As Integer = Me.CardRowCount

        ' firstCardIndex is clamped into the current card list; with no cards, Min gives -1, Max
        ' gives 0, and the loop below does not run.
        Me.firstCardIndex = Math.Max(0, Math.Min(Me.firstCardIndex, cards.Count - 1))
        Dim x As Integer = area.Left + margin + band.CardSpacingHorizontal
        Dim y As Integer = area.Top + margin + band.CardSpacingVertical
        Dim rowInColumn As Integer = 0

        For i As Integer = Me.firstCardIndex To cards.Count - 1
            ' Placement stops once a column would start at or past the right edge; a column that
            ' starts inside but runs past the edge is still placed and clipped by ClipChildren.
            If x >= area.Right Then Exit For
            Dim row As UltraGridRow = CType(cards(i), UltraGridRow)
            Dim cardHeight As Integer = row.CardHeight

            Dim card As RowUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(RowUIElement), True), RowUIElement)
            If card Is Nothing Then card = New RowUIElement(Me)
            card.InitializeRow(row)
            ' A card is in the first area row when it heads its column, and in the first column
            ' when it is among the first rowsPerColumn cards from firstCardIndex; it is flagged as
            ' the last column when there is no card rowsPerColumn places after it.
            card.InFirstCardAreaRow = rowInColumn = 0
            card.InFirstCardAreaCol = i < Me.firstCardIndex + rowsPerColumn
            card.InLastCardAreaCol = i + rowsPerColumn >= cards.Count
            ' Cards may differ in height (row.CardHeight), so y advances by each card's actual
            ' height.
            card.Rect = New Rectangle(x, y, cardWidth, cardHeight)
            Me.ChildElements.Add(card)
            Me.shownCards.Add(row)

            rowInColumn += 1
            y += cardHeight + band.CardSpacingVertical
            ' Columns wrap by count, not by height: after rowsPerColumn cards, y returns to the
            ' top and x moves one card width plus spacing to the right.
            If rowInColumn >= rowsPerColumn Then
                rowInColumn = 0
                y = area.Top + margin + band.CardSpacingVertical
                x += cardWidth + band.CardSpacingHorizontal
            End If
        Next

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

    ' Makes the card one of the shown ones, moving the first shown card as little as needed.
    Friend Sub ScrollCardIntoView(ByVal row As UltraGridRow, ByVal exitEditMode As Boolean)
        Dim cards As ArrayList = Me.GetCards()
        Dim index As Integer = cards.IndexOf(row)
        ' AndAlso binds tighter than OrElse, so this returns for a row that is not among the
        ' non-hidden cards, or for one that is already placed and lies fully inside the area.
        If index < 0 OrElse Me.shownCards.Contains(row) AndAlso Me.IsFullyShown(row) Then Return

        ' When asked, the active cell leaves edit mode before the cards move.
        If exitEditMode AndAlso Me.Band.Layout.ActiveCell IsNot Nothing Then Me.Band.Layout.ActiveCell.ExitEditMode()

        Dim rowsPerColumn As Integer = Me.CardRowCount
        If index < Me.firstCardIndex Then
            ' Scrolling back snaps to the start of the card's column: with 3 per column, index 7
            ' gives 7 - 7 Mod 3 = 6.
            Me.firstCardIndex = index - index Mod rowsPerColumn
        Else
            ' Scrolling forward moves one column at a time, laying out again after each step so
            ' that shownCards reflects the new start; this stops once the row is placed or another
            ' step would start past it (with 3 per column and index 10, the start goes 3, 6, 9 at
            ' most).
            Me.firstCardIndex += rowsPerColumn
            Me.VerifyChildElements(False)
            Do While Not Me.shownCards.Contains(row) AndAlso Me.firstCardIndex + rowsPerColumn <= index
                Me.firstCardIndex += rowsPerColumn
                Me.DirtyChildElements()
                Me.VerifyChildElements(False)
            Loop
        End If
        ' The final dirty and invalidate make the new start position lay out and repaint.
        Me.DirtyChildElements()
        Me.Invalidate()
    End Sub

    Private Function IsFullyShown(ByVal row As UltraGridRow) As Boolean
        For i As Integer = 0 To Me.ChildElements.Count - 1
            Dim card As RowUIElement = TryCast(Me.ChildElements(i), RowUIElement)
            ' Only the row's card element counts; a card clipped by the area's edge is not fully
            ' shown, and a row with no card element gives False.
            If card IsNot Nothing AndAlso card.Row Is row Then Return Me.Rect.Contains(card.Rect)
        Next
        Return False
    End Function

    ' The card next to the row in the given direction; Next/Prev go along the cards, Below and
    ' Above along a column, the others to the ends.
    Friend Function GetRelatedVisibleCard(ByVal row As UltraGridRow, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridRow
        Dim cards As ArrayList = Me.GetCards()
        If Not includeNonActivateable Then
            ' Disabled rows are removed walking backward, so RemoveAt does not shift entries still
            ' to be checked.
            For i As Integer = cards.Count - 1 To 0 Step -1
                If CType(cards(i), UltraGridRow).ActivationResolved = Activation.Disabled Then cards.RemoveAt(i)
            Next
        End If
        If cards.Count = 0 Then Return Nothing

        ' The index is -1 when the row is not among the candidate cards, such as a hidden or
        ' disabled row.
        Dim index As Integer = cards.IndexOf(row)
        Dim rowsPerColumn As Integer = Me.CardRowCount
        Dim target As Integer
        Select Case navType
            Case NavigateType.Next
                target = index + 1
            Case NavigateType.Prev
                target = index - 1
            Case NavigateType.Below
                target = index + 1
            Case NavigateType.Above
                target = index - 1
            Case NavigateType.First, NavigateType.Topmost
                target = 0
            ' Any type not matched above, including Last, goes to the final card.
            Case Else
                target = cards.Count - 1
        End Select
        ' A row not found starts Next and Below at the first card; for Prev or Above, -1 gives -2,
        ' which the range check turns into Nothing.
        If index < 0 AndAlso (navType = NavigateType.Next OrElse navType = NavigateType.Below) Then target = 0
        If target < 0 OrElse target >= cards.Count Then Return Nothing
        ' Below and Above stay within a column, with columns counted from card 0: with 3 per
        ' column, Below from index 2 targets 3 (3 Mod 3 = 0) and gives Nothing, and Above from
        ' index 3 gives Nothing.
        If (navType = NavigateType.Below AndAlso target Mod rowsPerColumn = 0) OrElse (navType = NavigateType.Above AndAlso index Mod rowsPerColumn = 0) Then Return Nothing
        Return CType(cards(target), UltraGridRow)
    End Function

End Class

''' <summary>
''' The caption strip at the top of a card.
''' </summary>
Public Class CardCaptionUIElement
    Inherits UIElement

    Friend Sub New(ByVal parent As RowUIElement)
        MyBase.New(parent)
    End Sub

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return CType(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            ' The caption is drawn like a header, with the band header's border style and
            ' appearance.
            Return Me.Row.Band.BorderStyleHeaderResolved
        End Get
    End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.Row.Band.Header.ResolveAppearance(appearance, requestedProps)
    End Sub

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing
        ' The caption text fills the whole area inside the borders.
        AddTextElement(Me, oldElements, Me.Row.CardCaption, Me.RectInsideBorders)
    End Sub

End Class

''' <summary>
''' The labels of a card: one per shown column, stacked like the card's cells.
''' </summary>
Public Class CardLabelAreaUIElement
    Inherits UIElement

    Private inFirstCardAreaRowValue As Boolean = False

    Friend Sub New(ByVal parent As RowUIElement)
        MyBase.New(parent)
    End Sub

    Friend Property InFirstCardAreaRow() As Boolean
        Get
            Return Me.inFirstCardAreaRowValue
        End Get
        Set(ByVal value As Boolean)
            Me.inFirstCardAreaRowValue = value
        End Set
    End Property

    Public ReadOnly Property Row() As UltraGridRow
        Get
            Return CType(Me.Parent.GetContext(GetType(UltraGridRow)), UltraGridRow)
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim gridRow As UltraGridRow = Me.Row
        ' Labels follow the band's header order; headers that are not column headers, hidden
        ' headers, and columns not shown in a card for this row get no label.
        Dim headers As HeadersCollection = gridRow.Band.OrderedColumnHeaders
        Dim area As Rectangle = Me.Rect
        Dim y As Integer = area.Top
        For i As Integer = 0 To headers.Count - 1
            Dim header As ColumnHeader = TryCast(headers(i), ColumnHeader)
            If header Is Nothing OrElse header.Hidden OrElse Not header.Column.ShouldCellValueBeDisplayedInCard(gridRow) Then Continue For
            ' Each label is as tall as its column's card cell height, so labels stack down from
            ' the top with no gaps.
            Dim height As Integer = header.Column.CardCellHeight
            Dim label As CardLabelUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(CardLabelUIElement), True), CardLabelUIElement)
            If label Is Nothing Then label = New CardLabelUIElement(Me)
            label.InitializeHeader(header)
            label.Rect = New Rectangle(area.Left, y, area.Width, height)
            Me.ChildElements.Add(label)
            y += height
        Next

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

End Class

''' <summary>
''' The filter drop-down button of a column header; a click drops down the column's filter
''' list.
''' </summary>
Public Class FilterDropDownButtonUIElement
    Inherits UIElement

    Public Shared ReadOnly Property FILTER_DROPDOWN_BUTTON_WIDTH() As Integer
        Get
            ' The button has a fixed width of 13 pixels.
            Return 13
        End Get
    End Property

    Friend Sub New(ByVal parent As HeaderUIElement)
        MyBase.New(parent)
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.RaisedSoft
        End Get
    End Property

    Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        DrawDropDownArrow(drawParams, Me.RectInsideBorders)
    End Sub

    ' A small downward triangle in the middle of the rect.
    Friend Shared Sub DrawDropDownArrow(ByRef drawParams As UIElementDrawParams, ByVal r As Rectangle)
        ' The arrow's half-width is at most 3 pixels and at most half the smaller side; a rect
        ' less than 2 pixels on a side gives 0 and draws nothing.
        Dim half As Integer = Math.Min(3, Math.Min(r.Width, r.Height) \ 2)
        If half < 1 Then Return
        Dim cx As Integer = r.Left + r.Width \ 2
        Dim cy As Integer = r.Top + r.Height \ 2
        Using brush As New SolidBrush(drawParams.AppearanceData.ForeColor)
            ' For a 9x9 rect at (0,0), half = 3 and half \ 2 = 1, giving the points (1,3), (8,3)
            ' and (4,7), a triangle pointing down.
            drawParams.Graphics.FillPolygon(brush, New Point() {New Point(cx - half, cy - half \ 2), New Point(cx + half + 1, cy - half \ 2), New Point(cx, cy + half - half \ 2 + 1)})
        End Using
    End Sub

    ' The press stays with the button, so the header neither sorts nor starts a drag; a press
    ' on the header's sizing edge is left to the header.
    Protected Overrides Function OnMouseDown(ByVal e As MouseEventArgs, ByVal adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
        ' Any other button, or a press on the sizing edge, returns False and is handled as an
        ' ordinary header press.
        Return e.Button = MouseButtons.Left AndAlso Not adjustableArea
    End Function

    Protected Overrides Sub OnClick()
        ' The parent is always a HeaderUIElement, since the constructor only takes one; the Shift
        ' state at click time is passed on to the header.
        Dim headerElement As HeaderUIElement = CType(Me.Parent, HeaderUIElement)
        If headerElement.Header IsNot Nothing Then headerElement.Header.OnClickFilterDropDown(headerElement, (Control.ModifierKeys And Keys.Shift) = Keys.Shift)
    End Sub

End Class

''' <summary>
''' The swap button of a header; a click drops down the list of items to swap with.
''' </summary>
Public Class SwapButtonUIElement
    Inherits UIElement

    Public Shared ReadOnly Property SWAP_DROPDOWN_BUTTON_WIDTH() As Integer
        Get
            Return 13
        End Get
    End Property

    Friend Sub New(ByVal parent As HeaderUIElement)
        MyBase.New(parent)
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.RaisedSoft
        End Get
    End Property

    Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        FilterDropDownButtonUIElement.DrawDropDownArrow(drawParams, Me.RectInsideBorders)
    End Sub

    Protected Overrides Sub OnClick()
        Dim headerElement As HeaderUIElement = CType(Me.Parent, HeaderUIElement)
        ' The header element's rectangle is handed to the header along with the click.
        If headerElement.Header IsNot Nothing Then headerElement.Header.OnClickSwapButton(headerElement.Rect)
    End Sub

End Class

''' <summary>
''' One line of the fixed summary area: each summary of the line under its position column.
''' </summary>
Public Class FixedSummaryLineUIElement
    Inherits UIElement

    ''' <summary>
    ''' Selects which fixed summary line's summaries this element lays out.
    ''' </summary>
    Private lineIndex As Integer

    Friend Sub New(ByVal parent As FixedSummaryAreaUIElement, ByVal lineIndex As Integer)
        MyBase.New(parent)
        Me.lineIndex = lineIndex
    End Sub

    ''' <summary>
    ''' Lets a reused line element be pointed at a different line index.
    ''' </summary>
    Friend Sub Initialize(ByVal lineIndex As Integer)
        Me.lineIndex = lineIndex
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    ''' <summary>
    ''' Overridden with an empty body so no background is painted behind the values.
    ''' </summary>
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim summaryValues As SummaryValuesCollection = CType(Me.GetContext(GetType(SummaryValuesCollection), True), SummaryValuesCollection)
        Dim csr As ColScrollRegion = CType(Me.GetContext(GetType(ColScrollRegion), True), ColScrollRegion)
        ' Without a summaries collection or a column scroll region in the context, no values are
        ' placed and the old ones are cleared.
        If summaryValues IsNot Nothing AndAlso csr IsNot Nothing Then
            For Each summary As SummarySettings In summaryValues.GetFixedLineSummaries(Me.lineIndex)
                Dim header As HeaderBase = summary.SummaryPositionColumn.Header
                If header.Hidden Then Continue For
                ' Each value sits under its position column in this column scroll region, as wide
                ' as the header less its row-selector part: an extent of 100 with a 20-pixel
                ' selector gives 80.
                Dim valueRect As New Rectangle(header.GetOnScreenOrigin(csr, False), Me.Rect.Top, header.Extent - header.RowSelectorExtent, Me.Rect.Height)
                Dim value As SummaryValueUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(SummaryValueUIElement), True), SummaryValueUIElement)
                If value Is Nothing Then value = New SummaryValueUIElement(Me)
                ' The text is set again on each layout, so a reused element shows the current
                ' summary value.
                value.Text = summaryValues.GetSummaryText(summary)
                value.Rect = valueRect
                Me.ChildElements.Add(value)
            Next
        End If

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

    ''' <summary>
    ''' A summary value in its bordered box.
    ''' </summary>
    Friend Class SummaryValueUIElement
        Inherits UIElement

        Private textValue As String = String.Empty

        Friend Sub New(ByVal parent As UIElement)
            MyBase.New(parent)
        End Sub

        Friend Property Text() As String
            Get
                Return Me.textValue
            End Get
            Set(ByVal value As String)
                Me.textValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
            Get
                Dim summaryValues As SummaryValuesCollection = CType(Me.GetContext(GetType(SummaryValuesCollection), True), SummaryValuesCollection)
                ' The border style comes from the band of the summaries collection found in the
                ' context.
                Return summaryValues.Band.BorderStyleSummaryValueResolved
            End Get
        End Property

        Protected Overrides Sub PositionChildElements()
            Dim oldElements As UIElementsCollection = Me.childElementsCollection
            Me.childElementsCollection = Nothing
            ' Right-aligned and vertically centred; alignment is reapplied on each layout because
            ' AddTextElement sets only the text and the rect.
            Dim text As TextUIElement = AddTextElement(Me, oldElements, Me.textValue, Me.RectInsideBorders)
            text.TextHAlign = HAlign.Right
            text.TextVAlign = VAlign.Middle
        End Sub

    End Class

End Class

''' <summary>
''' The free-form summaries (those without a position column), one per line.
''' </summary>
Public Class FreeFormSummaryAreaUIElement
    Inherits UIElement

    Friend Sub New(ByVal parent As SummaryFooterUIElement)
        MyBase.New(parent)
    End Sub

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        Dim summaryValues As SummaryValuesCollection = CType(Me.GetContext(GetType(SummaryValuesCollection), True), SummaryValuesCollection)
        If summaryValues IsNot Nothing Then
            ' Free-form summaries stack one line height apart from the top of the area: with an
            ' 18-pixel line height, three summaries start at offsets 0, 18 and 36.
            Dim lineHeight As Integer = summaryValues.LineHeight
            Dim y As Integer = Me.RectInsideBorders.Top
            For Each summary As SummarySettings In summaryValues.GetFreeFormSummaries()
                AddTextElement(Me, oldElements, summaryValues.GetSummaryText(summary), New Rectangle(Me.RectInsideBorders.Left, y, Me.RectInsideBorders.Width, lineHeight))
                y += lineHeight
            Next
        End If

        If oldElements IsNot Nothing Then oldElements.Clear()
    End Sub

End Class

''' <summary>
''' The caption line of a summary footer.
''' </summary>
Public Class SummaryFooterCaptionUIElement
    Inherits UIElement

    Friend Sub New(ByVal parent As SummaryFooterUIElement)
        MyBase.New(parent)
    End Sub

    Private ReadOnly Property Rows() As RowsCollection
        Get
            ' The parent is always a SummaryFooterUIElement, since the constructor only takes one.
            Return CType(Me.Parent, SummaryFooterUIElement).Rows
        End Get
    End Property

    Public Overrides ReadOnly Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me.Rows.Band.BorderStyleSummaryFooterCaptionResolved
        End Get
    End Property

    Protected Overrides Sub InitAppearance(ByRef appearance As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        Me.Rows.SummaryValues.ResolveSummaryFooterAppearance(appearance, requestedProps)
    End Sub

    ' "Grand Summaries" under the top level rows, "Summaries for ..." under a parent row.
    Protected Overrides Sub PositionChildElements()
        Dim oldElements As UIElementsCollection = Me.childElementsCollection
        Me.childElementsCollection = Nothing

        ' A group-by parent row uses its description and any other parent row uses the band
        ' header's caption; rows with no parent row are the top level.
        Dim parentRow As UltraGridRow = Me.Rows.ParentRow
        Dim caption As String
        If parentRow Is Nothing Then
            caption = "Grand Summaries"
        ElseIf TypeOf parentRow Is UltraGridGroupByRow Then
            caption = "Summaries for " & parentRow.Description
        Else
            caption = "Summaries for " & Me.Rows.Band.Header.Caption
        End If
        AddTextElement(Me, oldElements, caption, Me.RectInsideBorders)
    End Sub

End Class

' The text element taken from oldElements (or a new one) showing text in rect, added to parent.
Friend Module TextElements

    Friend Function AddTextElement(ByVal parent As UIElement, ByVal oldElements As UIElementsCollection, ByVal text As String, ByVal rect As Rectangle) As TextUIElement
        ' A reused element gets only its Text and Rect set, so callers that need an alignment set
        ' it after every call.
        Dim element As TextUIElement = CType(UIElement.ExtractExistingElement(oldElements, GetType(TextUIElement), True), TextUIElement)
        If element Is Nothing Then element = New TextUIElement(parent, text) Else element.Text = text
        element.Rect = rect
        parent.ChildElements.Add(element)
        Return element
    End Function

End Module
