Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Shared

#Region "RowSummariesButtonUIElement"
''' <summary>
''' Button in a header that is clicked to work with the row summaries.
''' </summary>
Public Class RowSummariesButtonUIElement
    Inherits UIElement

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="parent">Parent element.</param>
    Public Sub New(parent As UIElement)
        MyBase.New(parent)
    End Sub

    Friend Shared ROW_SUMMARIES_BUTTON_WIDTH As Integer = 13

    Private ReadOnly Property Header As HeaderBase
        Get
            Return DirectCast(Me.GetContext(GetType(HeaderBase), True), HeaderBase)
        End Get
    End Property

    ''' <summary>
    ''' Returns the border style.
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
        Get
            Dim currentHeader As HeaderBase = Me.Header
            Dim grid As UltraGrid = If(currentHeader IsNot Nothing, TryCast(currentHeader.Band.Layout.Grid, UltraGrid), Nothing)
            ' No hover border is shown in design mode or when no grid is found.
            If grid Is Nothing OrElse grid.DesignMode Then
                Return UIElementBorderStyle.None
            End If

            Dim isHovering As Boolean = False
            Dim isSelected As Boolean = False
            Dim resultStyle As UIElementBorderStyle = UIElementBorderStyle.None

            ' Notice: We are doing own hit test testing here.
            '
            Dim ptMouse As System.Drawing.Point = Me.Control.PointToClient(System.Windows.Forms.Control.MousePosition)
            ' The hover state is read from the cursor's current position at paint time rather
            ' than tracked, so mouse enter and leave must invalidate for the border to change.
            If Me.PointInElement(ptMouse) Then
                isHovering = True
            End If

            If isSelected Then
                resultStyle = UIElementBorderStyle.InsetSoft   ' click state
            ElseIf isHovering Then
                resultStyle = UIElementBorderStyle.RaisedSoft  ' hover state
            End If

            Return resultStyle
        End Get
    End Property ' BorderStyle

    ''' <summary>
    ''' Draws the image using appropriate colors.
    ''' </summary>
    ''' <param name="drawParams">Draw parameters.</param>
    Protected Overrides Sub DrawForeground(ByRef drawParams As UIElementDrawParams)
        If Me.Header Is Nothing Then
            Return
        End If

        Dim layout As UltraGridLayout = Me.Header.Band.Layout
        If layout Is Nothing Then
            Return
        End If

        Dim buttonImage As Image = layout.SummaryButtonImage
        If buttonImage Is Nothing Then
            Return
        End If

        Dim buttonRect As System.Drawing.Rectangle = Me.Rect

        ' The image is kept inside the raised hover border so the border never covers it.
        Dim borderThickness As Integer = layout.GetBorderThickness(UIElementBorderStyle.RaisedSoft)
        buttonRect.Inflate(-borderThickness, -borderThickness)

        Dim imageWidth As Integer = buttonImage.Width
        Dim imageHeight As Integer = buttonImage.Height
        Dim scale As Double

        ' shrink the button if it's too big
        '
        If imageWidth > buttonRect.Width OrElse imageHeight > buttonRect.Height Then
            ' The image is scaled only down, never up, keeping its aspect ratio, and
            ' truncation keeps it within the rect. For example, an inner rect of 11x11 and an
            ' image of 16x12 give a scale of min(0.6875, 0.9167), producing an 11x8 image.
            scale = Math.Min(CDbl(buttonRect.Width) / CDbl(imageWidth), CDbl(buttonRect.Height) / CDbl(imageHeight))

            imageWidth = CInt(Math.Truncate(scale * imageWidth))
            imageHeight = CInt(Math.Truncate(scale * imageHeight))
        End If

        ' The image is centered; with an odd leftover the extra pixel goes to the right or
        ' bottom.
        Dim rcImage As System.Drawing.Rectangle = New Rectangle(buttonRect.X + (buttonRect.Width - imageWidth) \ 2, buttonRect.Y + (buttonRect.Height - imageHeight) \ 2, imageWidth, imageHeight)

        ' if the image is from resources, use colormaps
        If buttonImage IsNot layout.SummaryButtonImageFromResource Then
            ' A custom image is drawn with its own colors; only the resource image is
            ' recolored.
            drawParams.DrawImage(buttonImage, rcImage, New Rectangle(0, 0, buttonImage.Width, buttonImage.Height), Nothing)
        Else
            ' Get the correct appearance before we draw the image:
            Dim appData As New AppearanceData()
            Dim requestFlags As AppearancePropFlags = AppearancePropFlags.BackColor Or AppearancePropFlags.ForeColor _
                Or AppearancePropFlags.ForeColorDisabled Or AppearancePropFlags.BackColorDisabled

            Me.Header.ResolveAppearance(appData, requestFlags)

            ' Any color the header appearance leaves unset falls back to a system color.
            If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColor) Then
                appData.BackColor = SystemColors.Control
            End If

            If Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor) Then
                appData.ForeColor = SystemColors.WindowText
            End If

            If Not appData.HasPropertyBeenSet(AppearancePropFlags.BackColorDisabled) Then
                appData.BackColorDisabled = SystemColors.Control
            End If

            If Not appData.HasPropertyBeenSet(AppearancePropFlags.ForeColorDisabled) Then
                appData.ForeColorDisabled = SystemColors.WindowText
            End If

            Dim column As ColumnHeader = TryCast(Me.Header, ColumnHeader)

            Dim attr As New ImageAttributes()
            Dim cm As ColorMap

            ' A bound of 2 gives three slots, one for each mapping below; adding a mapping
            ' needs a larger array.
            Dim cmap As ColorMap() = New System.Drawing.Imaging.ColorMap(2) {}
            Dim count As Integer = 0

            cm = New ColorMap()
            ' Each fixed source color in the image is replaced by a color derived from the
            ' resolved appearance, so the image follows the header's colors.
            cm.OldColor = System.Drawing.Color.FromArgb(21, 29, 43)
            cm.NewColor = appData.ForeColor
            cmap(count) = cm
            count += 1

            cm = New ColorMap()
            cm.OldColor = System.Drawing.Color.FromArgb(141, 146, 156)
            cm.NewColor = Infragistics.Win.UltraWinGrid.UltraGridLayout.DarkenColor(appData.ForeColor, 80)
            cmap(count) = cm
            count += 1

            cm = New ColorMap()
            cm.OldColor = System.Drawing.Color.FromArgb(204, 204, 204)
            cm.NewColor = Infragistics.Win.UltraWinGrid.UltraGridLayout.DarkenColor(appData.BackColor, 40)
            cmap(count) = cm
            count += 1

            ' Pure white pixels become transparent.
            attr.SetColorKey(System.Drawing.Color.FromArgb(255, 255, 255),
                System.Drawing.Color.FromArgb(255, 255, 255))
            attr.SetRemapTable(cmap)

            drawParams.DrawImage(buttonImage, rcImage, New Rectangle(0, 0, buttonImage.Width, buttonImage.Height), attr)

            ' The attributes are disposed right after the single draw that uses them.
            If attr IsNot Nothing Then
                attr.Dispose()
            End If
            attr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Draws the background color.
    ''' </summary>
    ''' <param name="drawParams">Draw parameters.</param>
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
        ' The drawing is handled in the DrawForeground method
    End Sub

    ''' <summary>
    ''' Overridden. Suppresses ImageBackground by default since it will be handled in the ForegroundImage
    ''' </summary>
    ''' <param name="drawParams">UIElementDrawParams</param>
    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
        ' no-op - we draw this in the foreground image
    End Sub

    ''' <summary>
    ''' Draw Focus.
    ''' </summary>
    ''' <param name="drawParams">Draw parameters.</param>
    Protected Overrides Sub DrawFocus(ByRef drawParams As UIElementDrawParams)
    End Sub

    ''' <summary>
    ''' Called when the mouse enters the control.
    ''' </summary>
    Protected Overrides Sub OnMouseEnter()
        MyBase.OnMouseEnter()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Called when the mouse leaves the button.
    ''' </summary>
    Protected Overrides Sub OnMouseLeave()
        MyBase.OnMouseLeave()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Called when the mouse is clicked on the button.
    ''' </summary>
    ''' <param name="e">Event arguments.</param>
    ''' <param name="captureMouseForElement">returns back the element we want to capture the mouse for or null if you don't want to capture</param>
    ''' <returns>True if the mouse down was processed.</returns>
    Protected Overrides Function OnMouseDown(e As MouseEventArgs, adjustableArea As Boolean, ByRef captureMouseForElement As UIElement) As Boolean
        Dim currentHeader As HeaderBase = Me.Header

        If currentHeader Is Nothing Then
            Return False
        End If

        ' If a cell is in edit mode and user clicked the button, then
        ' end the edit mode.
        '
        If currentHeader.Band.Layout.ActiveCell IsNot Nothing AndAlso
            Me.Header.Band.Layout.ActiveCell.IsInEditMode Then
            ' When ExitEditMode returns True the click is consumed without opening the
            ' summaries.
            If currentHeader.Band.Layout.ActiveCell.ExitEditMode() Then
                ' the click should be discarded
                Return True
            End If
        End If

        ' A disabled button still consumes the click; it just does nothing.
        If Me.Enabled Then
            Dim headerElement As HeaderUIElement = DirectCast(Me.GetAncestor(GetType(HeaderUIElement)), HeaderUIElement)

            If headerElement IsNot Nothing Then
                Dim rcHeaderUIElement As System.Drawing.Rectangle = headerElement.Rect
                currentHeader.OnClickSummaryRowsButton(headerElement)
            End If
        End If

        ' The mouse is never captured, and the button is repainted to refresh its border
        ' state.
        captureMouseForElement = Nothing
        Me.Invalidate()

        ' True is returned even when no header element was found.
        Return True
    End Function
End Class
#End Region ' RowSummariesButtonUIElement

#Region "RowUIElement"
''' <summary>
''' <b>Class</b>: A class used to represent a row UI element.
''' </summary>
''' <remarks>
''' <p class="body">
''' This element positions the row selector, the pre row area and the cell area of a row,
''' or the caption, label area and cell area of a card.
''' </p>
''' </remarks>
Public Class RowUIElement
    Inherits AdjustableUIElement

    Private overlapTopBorder As Boolean
    Private _origParentSize As System.Drawing.Size

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="parent">Parent element.</param>
    Public Sub New(parent As UIElement)
        MyBase.New(parent, True, False)
    End Sub

    ''' <summary>
    ''' Handles SubObjectPropChange event of the row
    ''' </summary>
    ''' <remarks>
    ''' This method is intended to be overriden to handle notifications
    ''' raised by the sub objects
    ''' </remarks>
    ''' <param name="propChangeInfo"></param>
    Protected Overridable Sub OnSubObjectPropChanged(propChangeInfo As PropChangeInfo)
        ' Call DirtyChildElements when a sub-object changes so the 
        ' base element can reevaluate all its child elements
        ' (the summary UIElement in this case).
        '
        Me.DirtyChildElements()
    End Sub

#Region "SubObjectPropChangeHandler"

    ''' <summary>
    ''' the event handler
    ''' </summary>
    Protected ReadOnly Property SubObjectPropChangeHandler As SubObjectPropChangeEventHandler
        Get
            ' One delegate instance is created and reused for both AddHandler and
            ' RemoveHandler.
            If Me._subObjectPropChangeHandler Is Nothing Then
                Me._subObjectPropChangeHandler = New SubObjectPropChangeEventHandler(AddressOf Me.OnSubObjectPropChanged)
            End If

            Return Me._subObjectPropChangeHandler
        End Get
    End Property

#End Region ' SubObjectPropChangeHandler

    ''' <summary>
    ''' Disposes the element
    ''' </summary>
    Protected Overrides Sub OnDispose()
        ' Removing the handler stops the row's event from keeping a reference to this element.
        Me.UnhookRromRowNotifications()

        MyBase.OnDispose()
    End Sub

    Private Sub UnhookRromRowNotifications()
        ' The flag is cleared first, and RemoveHandler runs only for a row that was actually
        ' hooked.
        If Me.hookedIntoNotifications Then
            Me.hookedIntoNotifications = False
            RemoveHandler Me.Row.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If
    End Sub

    ''' <summary>
    ''' A row target returns the row itself. A cell target returns the cell under the point, or
    ''' else the cell with the smallest sum of horizontal and vertical gaps to the point; on
    ''' ties the earlier cell wins. Returns Nothing when there is no cell area or no cells.
    ''' </summary>
    Friend Function GetItemNearestPoint(point As System.Drawing.Point, lastItem As ISelectableItem) As Infragistics.Shared.ISelectableItem
        ' Check to see if this element, or any of it's children contain the 
        ' last item 
        If TypeOf lastItem Is UltraGridRow Then
            Return Me.Row
        ElseIf TypeOf lastItem Is UltraGridCell Then
            Dim rowCellAreaElement As RowCellAreaUIElement = TryCast(Me.GetDescendant(GetType(RowCellAreaUIElement)), RowCellAreaUIElement)
            If rowCellAreaElement Is Nothing Then
                Return Nothing
            End If

            Dim cellElement As CellUIElement
            Dim closestCellElement As CellUIElement = Nothing
            Dim distance As Integer = 0
            Dim newDistance As Integer = 0

            For i As Integer = 0 To rowCellAreaElement.ChildElements.Count - 1
                cellElement = TryCast(rowCellAreaElement.ChildElements(i), CellUIElement)

                If cellElement IsNot Nothing Then
                    Dim cellRect As System.Drawing.Rectangle = cellElement.Rect

                    If cellRect.Contains(point) Then
                        Return cellElement.Cell
                    Else
                        ' For example, a point at (5,50) and a cell spanning X 20 and Y 0 to
                        ' 40 give a distance of 15 + 10 = 25. Right and Bottom are exclusive,
                        ' so a point on them is not contained but is at distance 0.
                        newDistance = 0

                        If point.X < cellRect.Left Then
                            newDistance += cellRect.Left - point.X
                        ElseIf point.X > cellRect.Right Then
                            newDistance += point.X - cellRect.Right
                        End If

                        If point.Y < cellRect.Top Then
                            newDistance += cellRect.Top - point.Y
                        ElseIf point.Y > cellRect.Bottom Then
                            newDistance += point.Y - cellRect.Bottom
                        End If

                        If closestCellElement Is Nothing OrElse newDistance < distance Then
                            closestCellElement = cellElement
                            distance = newDistance
                        End If
                    End If
                End If
            Next

            If closestCellElement IsNot Nothing Then
                Return closestCellElement.Cell
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Unhooking must come before PrimaryContext changes, because Me.Row reads PrimaryContext
    ''' and RemoveHandler would otherwise target the new row.
    ''' </summary>
    Friend Sub InitializeRow(gridRow As UltraGridRow)
        Me.UnhookRromRowNotifications()
        Me.PrimaryContext = gridRow
        Me._origParentSize = Me.Parent.Rect.Size

        ' Added Summaries to card caption and dock to card area's first row.
        '
        If gridRow.IsCard Then
            Me.hookedIntoNotifications = True
            AddHandler gridRow.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        End If
    End Sub

    ''' <summary>
    ''' Called when searching for the element which has the specified context.
    ''' </summary>
    ''' <param name="contextType">Type of the context object.</param>
    ''' <param name="contexts">Arguments list of contexts specified in the call to the 
    ''' GetAncestor.</param>
    ''' <returns>True to allow the search to go up the tree. False to stop the search and 
    ''' return false.</returns>
    Protected Overrides Function ContinueDescendantSearch(contextType As Type, contexts As Object()) As Boolean
        ' The first non-null context of a known type decides the result: a row must be this
        ' row, a cell must belong to this row, and a header stops the search. Contexts of
        ' other types are skipped.
        If contexts IsNot Nothing Then
            Dim currentRow As UltraGridRow = Me.Row

            For i As Integer = 0 To contexts.Length - 1
                Dim context As Object = contexts(i)

                If context IsNot Nothing Then
                    If TypeOf context Is UltraGridRow Then
                        Return context Is currentRow
                    ElseIf TypeOf context Is UltraGridCell Then
                        Return DirectCast(context, UltraGridCell).Row Is currentRow
                    ElseIf TypeOf context Is HeaderBase Then
                        Return False
                    End If
                End If
            Next
        End If

        Return True
    End Function

    Friend Sub InitializeOverlapTopBorder(overlapTopBorder As Boolean)
        Me.overlapTopBorder = overlapTopBorder
    End Sub

#Region "IsInFirstCardAreaCol"
    Private _inFirstCardAreaCol As Boolean = False

    Friend Property InFirstCardAreaCol As Boolean
        Get
            Return Me._inFirstCardAreaCol
        End Get
        Set(value As Boolean)
            Me._inFirstCardAreaCol = value
        End Set
    End Property
#End Region ' IsInFirstCardAreaCol

#Region "IsInFirstCardAreaRow"

    Private _inFirstCardAreaRow As Boolean = False

    Friend Property InFirstCardAreaRow As Boolean
        Get
            Return Me._inFirstCardAreaRow
        End Get
        Set(value As Boolean)
            Me._inFirstCardAreaRow = value
        End Set
    End Property
#End Region ' IsInFirstCardAreaRow

#Region "IsInLastCardAreaCol"

    Private _inLastCardAreaCol As Boolean = False

    Friend Property InLastCardAreaCol As Boolean
        Get
            Return Me._inLastCardAreaCol
        End Get
        Set(value As Boolean)
            Me._inLastCardAreaCol = value
        End Set
    End Property
#End Region ' IsInLastCardAreaCol

    Private ReadOnly Property MergeRowSelectorTop As Boolean
        Get
            Dim currentRow As UltraGridRow = Me.Row

            Dim mergeTop As Boolean = True

            ' For the first row under a GroupBy row, the top border is not merged when the
            ' parent GroupBy row appears above it among the visible rows. The loop stops at
            ' this row, so only rows above it count.
            If TypeOf currentRow.ParentRow Is UltraGridGroupByRow Then
                ' If this is first row in a GroupBy then check if parent GroupBy row
                ' is scrolled up or not so we can determine if we should be merging
                ' row selector.
                '
                If currentRow.ParentRow IsNot Nothing Then
                    Dim rsr As RowScrollRegion = DirectCast(Me.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)
                    If 0 = currentRow.Index AndAlso rsr IsNot Nothing Then
                        Dim visRows As VisibleRowsCollection = rsr.VisibleRows
                        For i As Integer = 0 To visRows.Count - 1
                            If visRows(i).Row Is currentRow.ParentRow Then
                                mergeTop = False
                                Exit For
                            ElseIf currentRow Is visRows(i).Row Then
                                Exit For
                            End If
                        Next
                    End If
                End If
            Else
                ' Otherwise check the previous visible row to see if it's scrolled up or
                ' the bottom merges somehow with the top of this row. If it does then we
                ' shouldn't be merging row selector border.
                '
                Dim rsr As RowScrollRegion = DirectCast(Me.GetContext(GetType(RowScrollRegion), True), RowScrollRegion)
                ' Don't assume there is a visible rows collection.
                '
                If rsr IsNot Nothing Then
                    Dim visRows As VisibleRowsCollection = rsr.VisibleRows
                    Dim prevVisRow As VisibleRow = Nothing

                    ' A row not found among the visible rows keeps the default of merging.
                    For i As Integer = 0 To visRows.Count - 1
                        If visRows(i).Row Is currentRow Then
                            ' Spacing before this row, or after the previous visible row,
                            ' separates the borders, so they cannot be merged.
                            If currentRow.RowSpacingBeforeResolved > 0 OrElse
                                (prevVisRow IsNot Nothing AndAlso prevVisRow.Row.RowSpacingAfterResolved > 0) Then
                                mergeTop = False
                            ElseIf prevVisRow IsNot Nothing AndAlso prevVisRow.Band IsNot currentRow.Band AndAlso
                                visRows(i).Tier > 0 AndAlso Not visRows(i).HasHeader AndAlso
                                currentRow.Layout.ViewStyleImpl.HasMultiRowTiers Then
                                mergeTop = False
                            End If
                            Exit For
                        End If

                        prevVisRow = visRows(i)
                    Next
                End If
            End If

            Return mergeTop
        End Get
    End Property

    Friend ReadOnly Property OrigParentSize As System.Drawing.Size
        Get
            Return Me._origParentSize
        End Get
    End Property

    ''' <summary>
    ''' The Row represented by this UIElement.
    ''' </summary>
    Public ReadOnly Property Row As UltraGridRow
        Get
            Return DirectCast(Me.PrimaryContext, UltraGridRow)
        End Get
    End Property

    ''' <summary>
    ''' Overridden. Used to position the child elements (cell area element and row selector, if any).
    ''' </summary>
    Protected Overrides Sub PositionChildElements()
        Dim currentRow As UltraGridRow = Me.Row

        If currentRow.IsCard Then
            Me.PositionChildElementsForCardArea()
            Return
        End If

        Dim preRowAreaExtent As Integer = currentRow.Band.PreRowAreaExtent
        Dim rowSelectorExtent As Integer = currentRow.Band.RowSelectorExtent

        Dim remainingRect As System.Drawing.Rectangle = Me.Rect

        ' The old children are kept aside while a new collection is built.
        ' ExtractExistingElement reuses matching elements from the old list, and any old
        ' element not extracted is dropped.
        Dim oldChildElements As UIElementsCollection = Me.ChildElements

        ' this will force the use of a new collection when allocating elements
        Me.childElementsCollection = Nothing

        Dim preRowRect As System.Drawing.Rectangle = New Rectangle()

        ' if we have any pre row area elements then position them first
        ' 
        If preRowAreaExtent > 0 Then
            ' carve out a rect for the pre row area
            '
            preRowRect = remainingRect
            preRowRect.Width = preRowAreaExtent
            remainingRect.Width -= preRowAreaExtent
            remainingRect.Offset(preRowAreaExtent, 0)

            ' only allocate or resuse elements that intersect with the visible rect
            If preRowRect.IntersectsWith(Me.Parent.Rect) Then
                ' reuse existing element or create new
                Dim preRowAreaElement As PreRowAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(PreRowAreaUIElement), True), PreRowAreaUIElement)

                If preRowAreaElement Is Nothing Then
                    preRowAreaElement = New PreRowAreaUIElement(Me)
                End If

                ' set the element's rect 
                preRowAreaElement.Rect = preRowRect

                Me.ChildElements.Add(preRowAreaElement)
            End If
        End If

        If rowSelectorExtent > 0 Then
            ' carve out a rect for the row selector
            '
            Dim rectSelector As System.Drawing.Rectangle = remainingRect
            rectSelector.Width = rowSelectorExtent
            remainingRect.Width -= rowSelectorExtent
            remainingRect.Offset(rowSelectorExtent, 0)

            ' With mergeable row borders the cell area is pulled one pixel left, so its left
            ' border overlaps the selector's right border (X 24, width 176 in the example
            ' above).
            If Me.Row.Layout.CanMergeAdjacentBorders(Me.Row.Band.BorderStyleRowResolved) Then
                remainingRect.X -= 1
                remainingRect.Width += 1
            End If

            ' The top pixel is left to the border of the row above.
            If Me.overlapTopBorder Then
                rectSelector.Y += 1
                rectSelector.Height -= 1
            End If

            ' only allocate or resuse elements that intersect with the visible rect
            If rectSelector.IntersectsWith(Me.Parent.Rect) Then
                ' reuse existing element or create new
                Dim rowSelector As RowSelectorUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(RowSelectorUIElement), True), RowSelectorUIElement)

                If rowSelector Is Nothing Then
                    rowSelector = New RowSelectorUIElement(Me)
                End If

                ' With mergeable header borders the selector also grows by one pixel left
                ' (only at origin 0 and not when printing) and one pixel up when
                ' MergeRowSelectorTop allows.
                If Me.Row.Layout.CanMergeAdjacentBorders(Me.Row.Band.BorderStyleHeaderResolved) Then
                    ' The row selector is only widened when it starts at the left edge
                    ' and the grid is not printing.
                    ' 
                    If 0 = Me.Row.Band.GetOrigin(BandOrigin.RowSelector) AndAlso Not Me.Row.Layout.Grid.IsPrinting Then
                        rectSelector.X -= 1
                        rectSelector.Width += 1
                    End If

                    If Me.MergeRowSelectorTop Then
                        rectSelector.Y -= 1
                        rectSelector.Height += 1
                    End If
                End If

                rowSelector.Rect = rectSelector

                Me.ChildElements.Add(rowSelector)
            End If
        End If

        ' only allocate or resuse elements that intersect with the visible rect
        If remainingRect.IntersectsWith(Me.Parent.Rect) Then
            ' reuse existing element or create new
            Dim cellArea As RowCellAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(RowCellAreaUIElement), True), RowCellAreaUIElement)

            If cellArea Is Nothing Then
                cellArea = New RowCellAreaUIElement(Me)
            End If

            ' set the element's rect using the remaining rect
            cellArea.Rect = remainingRect

            Me.ChildElements.Add(cellArea)
        End If
    End Sub

    ''' <summary>
    ''' Card layout, inside the borders: the caption sits at the top, labels fill the rest of
    ''' the left strip, and cells take the remainder. For example, with an inside rect of
    ''' (0,0,100,200), caption height 20 and label width 40, the labels get (0,20,40,180) and
    ''' the cells get (40,20,60,180).
    ''' </summary>
    Private Sub PositionChildElementsForCardArea()
        Dim currentRow As UltraGridRow = Me.Row
        Dim remainingRect As System.Drawing.Rectangle

        Dim oldChildElements As UIElementsCollection = Me.ChildElements

        ' this will force the use of a new collection when allocating elements
        Me.childElementsCollection = Nothing

        Dim captionHeightPerRow As Integer = 0

        If currentRow.Band.CardSettings.ShowCaption Then
            Dim cardCaption As CardCaptionUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(CardCaptionUIElement), True), CardCaptionUIElement)

            If cardCaption Is Nothing Then
                cardCaption = New CardCaptionUIElement(Me)
            End If

            remainingRect = Me.RectInsideBorders

            remainingRect.Height = currentRow.Band.CardCaptionHeight

            ' With no row border the caption is inset by the cell spacing on both sides.
            If currentRow.Band.BorderStyleRowResolved = UIElementBorderStyle.None Then
                remainingRect.Inflate(-Me.Row.Band.CellSpacingResolved, 0)
            End If

            ' set the element's rect using the remaining rect
            cardCaption.Rect = remainingRect

            Me.ChildElements.Add(cardCaption)

            captionHeightPerRow = remainingRect.Height
        End If

        If CardLabelStyle.Hidden <> currentRow.Band.CardSettings.Style Then
            Dim cardLabelArea As CardLabelAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(CardLabelAreaUIElement), True), CardLabelAreaUIElement)

            If cardLabelArea Is Nothing Then
                cardLabelArea = New CardLabelAreaUIElement(Me)
            End If

            cardLabelArea.InFirstCardAreaRow = Me.InFirstCardAreaRow

            remainingRect = Me.RectInsideBorders
            remainingRect.Y += captionHeightPerRow
            remainingRect.Height -= captionHeightPerRow
            remainingRect.Width = currentRow.Band.CardLabelWidthResolved

            ' Without a row border only the label area's left edge moves in; its right edge,
            ' and so the cell area's left edge, stays at the label width.
            If currentRow.Band.BorderStyleRowResolved = UIElementBorderStyle.None Then
                remainingRect.X += currentRow.Band.CellSpacingResolved
                remainingRect.Width -= currentRow.Band.CellSpacingResolved
            End If

            ' set the element's rect using the remaining rect
            cardLabelArea.Rect = remainingRect

            Me.ChildElements.Add(cardLabelArea)
        End If

        ' reuse existing element or create new
        Dim cellArea As RowCellAreaUIElement = DirectCast(UIElement.ExtractExistingElement(oldChildElements, GetType(RowCellAreaUIElement), True), RowCellAreaUIElement)

        If cellArea Is Nothing Then
            cellArea = New RowCellAreaUIElement(Me)
        End If

        cellArea.InFirstCardAreaRow = Me.InFirstCardAreaRow
        cellArea.InLastCardAreaCol = Me.InLastCardAreaCol

        ' set the element's rect 
        remainingRect = Me.RectInsideBorders
        remainingRect.Y += captionHeightPerRow
        remainingRect.Height -= captionHeightPerRow

        If CardLabelStyle.Hidden <> currentRow.Band.CardSettings.Style Then
            remainingRect.X += currentRow.Band.CardLabelWidthResolved
            remainingRect.Width -= currentRow.Band.CardLabelWidthResolved
        End If

        cellArea.Rect = remainingRect

        Me.ChildElements.Add(cellArea)
    End Sub

    ''' <summary>
    ''' Overridden. Does not draw a back color.
    ''' </summary>
    ''' <param name="drawParams">Draw parameters.</param>
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    ''' <summary>
    ''' Overridden. Does not draw a background image.
    ''' </summary>
    ''' <param name="drawParams">Draw parameters.</param>
    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
    End Sub

    ''' <summary>
    ''' Returns the border style.
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle As UIElementBorderStyle
        Get
            ' Only cards draw their own border (all sides) and clip children; regular rows
            ' rely on their child elements.
            If Me.Row.IsCard Then
                Return Me.Row.Band.BorderStyleRowResolved
            Else
                Return UIElementBorderStyle.None
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the border sides to draw.
    ''' </summary>
    Public Overrides ReadOnly Property BorderSides As System.Windows.Forms.Border3DSide
        Get
            If Me.Row.IsCard Then
                Return Border3DSide.All
            Else
                Return CType(0, Border3DSide)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Overridden. Returns true to indicate that the child elements should be clipped.
    ''' </summary>
    Protected Overrides ReadOnly Property ClipChildren As Boolean
        Get
            If Me.Row.IsCard Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

#Region "Adjustments"

    ''' <summary>
    ''' Implements UIElement.ApplyAdjustment
    ''' </summary>
    Public Overrides Sub ApplyAdjustment(delta As System.Drawing.Point)
        ' Adjust the card width

        Row.Band.CardSettings.Width = Me.Rect.Width + delta.X

        ' we dirty the entire control element since the cell sizes
        ' are dependent on the grand total of all columns widths
        Me.ControlElement.DirtyChildElements()
    End Sub

    ''' <summary>
    ''' Gets hit adjustment range information.
    ''' </summary>
    ''' <param name="point">Point hit.</param>
    ''' <param name="range">Returns the range information.</param>
    Public Overrides Sub GetAdjustmentRange(point As System.Drawing.Point, ByRef range As UIElementAdjustmentRangeParams)
        ' A fresh range is returned even when the point gives no adjustment, so the caller
        ' always receives a value.
        range = New UIElementAdjustmentRangeParams()

        If Me.SupportsLeftRightAdjustmentsFromPoint(point) Then
            ' Set the maximum delta.
            range.maxDeltaLeft = (Me.Rect.Width - 20) * -1

            Dim rowColRegionIntElem As RowColRegionIntersectionUIElement = TryCast(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)

            ' Growth is limited by the right edge of the enclosing row/column region
            ' intersection, or by the parent's right edge when there is none.
            If rowColRegionIntElem IsNot Nothing Then
                range.maxDeltaRight = rowColRegionIntElem.Rect.Right - Me.Rect.Right
            Else
                range.maxDeltaRight = Me.Parent.Rect.Right - Me.Rect.Right
            End If

            ' specify the left right adjustment bar
            range.leftRightAdjustmentBar.Height = Me.Parent.Rect.Height
            ' The zero-width bar runs the parent's height along the card's right edge,
            ' starting one pixel below the parent's top.
            range.leftRightAdjustmentBar.Width = 0
            range.leftRightAdjustmentBar.Offset(Me.Rect.Right, Me.Parent.Rect.Top + 1)
        End If
    End Sub

    ''' <summary>
    ''' This method gets called before adjustment starts.
    ''' </summary>
    Protected Overrides Sub OnElementAdjustmentStart(isUpDownAdjustment As Boolean, initialUpDownAdjustmentPointInBottomBorder As Boolean, isLeftRightAdjustment As Boolean, initialLeftRightAdjustmentPointInRightBorder As Boolean)
        ' Any cell editing is ended before the card is resized. The result is ignored here, so
        ' the resize proceeds either way.
        If Me.Row.Band.Layout.ActiveCell IsNot Nothing Then
            Me.Row.Band.Layout.ActiveCell.ExitEditMode()
        End If
    End Sub

    ''' <summary>
    ''' Overridden. Determines whether the element supports left right adjustment.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportsLeftRightAdjustmentsFromRightBorder As Boolean
        Get
            ' Only card view with sizing allowed and auto-fit off can be resized from the
            ' right border.
            Return Me.Row.Band.CardView AndAlso Me.Row.Band.CardSettings.AllowSizing AndAlso Not Me.Row.Band.CardSettings.AutoFit
        End Get
    End Property

#End Region ' Adjustments

#Region "Private Vars"

    Private hookedIntoNotifications As Boolean = False
    Private _subObjectPropChangeHandler As Infragistics.Shared.SubObjectPropChangeEventHandler = Nothing

#End Region ' Private Vars
End Class
#End Region ' RowUIElement

#Region "ScrollableRowCountManager Class"

' Keeps track of the scrollable row counts and the scroll positions of GroupBy rows
' and regular rows using common code.
'
Public Class ScrollableRowCountManager
    Private _parentManager As ScrollableRowCountManager
    Private owner As IScrollableRowCountManagerOwner

    Private _expanded As Boolean
    Private _childScrollableRowCountManagers As SubObjectsCollectionBase = Nothing
    Private _scrollableRowCount As Integer = 0
    Private _scrollableRowCountDirty As Boolean = True
    Private bandCardViewVersion As Integer = 0
    Private verifiedScrollableRowCountVersion As Integer = -1

#Region "Constructor"

    Friend Sub New(parent As ScrollableRowCountManager,
        owner As IScrollableRowCountManagerOwner, isExpanded As Boolean)
        Me._parentManager = parent
        Me.owner = owner

        Me._expanded = isExpanded
    End Sub

#End Region ' Constructor

#Region "ParentManager"

    Friend Property ParentManager As ScrollableRowCountManager
        Get
            Return Me._parentManager
        End Get
        Set(value As ScrollableRowCountManager)
            ' Only this manager is marked dirty; neither the old nor the new parent is
            ' notified.
            If value IsNot Me._parentManager Then
                Me._parentManager = value

                Me._scrollableRowCountDirty = True
            End If
        End Set
    End Property

#End Region ' ParentManager

#Region "ChildScrollableRowCountManagers"

    Friend ReadOnly Property ChildScrollableRowCountManagers As SubObjectsCollectionBase
        Get
            Return Me._childScrollableRowCountManagers
        End Get
    End Property

    Friend Sub SetChildScrollableRowCountManagers(managers As SubObjectsCollectionBase)
        ' Only a new collection instance dirties the counts; changes inside the same
        ' collection do not.
        If Me._childScrollableRowCountManagers IsNot managers Then
            Me._childScrollableRowCountManagers = managers
            Me.DirtyRowCount()
        End If
    End Sub

    ''' <summary>
    ''' Pushes the same delta up through every ancestor so their cached totals stay correct
    ''' without a recount. A card owner's stored count is never changed here, which is why
    ''' callers count each visible card child as exactly one row rather than asking it.
    ''' </summary>
    Private Sub AdjustScrollableRowCount(deltaRows As Integer)
        If 0 = deltaRows Then
            Return
        End If

        If TypeOf Me.owner Is UltraGridRow AndAlso DirectCast(Me.owner, UltraGridRow).IsCard Then
            Return
        End If

        Me._scrollableRowCount += deltaRows

        If _parentManager IsNot Nothing Then
            _parentManager.AdjustScrollableRowCount(deltaRows)
        End If
    End Sub

#End Region ' ChildScrollableRowCountManagers

#Region "ScrollableRowCount"

    Friend ReadOnly Property ScrollableRowCount As Integer
        Get
            ' A hidden row contributes nothing, and its dirty flag stays untouched until it is
            ' shown again.
            If Me.Hidden Then
                Return 0
            End If

            If Me.ScrollableRowCountDirty Then
                ' The flag is cleared before recounting, so any read of this property during
                ' the recount gets the cached value instead of starting another recount.
                Me._scrollableRowCountDirty = False

                ' The layout versions are snapshotted here; a later bump of either version
                ' makes ScrollableRowCountDirty report true for every manager without visiting
                ' each one.
                If Me.Layout IsNot Nothing Then
                    Me.bandCardViewVersion = Me.Layout.BandCardViewVersion
                End If

                If Me.Layout IsNot Nothing Then
                    Me.verifiedScrollableRowCountVersion = Me.Layout.ScrollableRowCountVersion
                End If

                Dim tmpScrollableRowCount As Integer = 0

                Dim isCard As Boolean = False
                If TypeOf Me.owner Is UltraGridRow Then
                    isCard = DirectCast(Me.owner, UltraGridRow).IsCard
                    ' A row owner counts one position for itself, ahead of its children.
                    tmpScrollableRowCount += 1
                End If

                ' A card's children are never counted, so a card always occupies a single
                ' scroll position.
                If Me._expanded AndAlso Not isCard Then
                    Dim childManagers As SubObjectsCollectionBase = Me.ChildScrollableRowCountManagers

                    If childManagers IsNot Nothing AndAlso childManagers.Count > 0 Then
                        For i As Integer = 0 To childManagers.Count - 1
                            Dim childManager As ScrollableRowCountManager = DirectCast(childManagers.GetItem(i), IScrollableRowCountManagerOwner).ScrollableRowCountManager

                            If childManager IsNot Nothing AndAlso Not childManager.Hidden Then
                                If TypeOf childManager.owner Is UltraGridRow AndAlso DirectCast(childManager.owner, UltraGridRow).IsCard Then
                                    tmpScrollableRowCount += 1
                                Else
                                    tmpScrollableRowCount += childManager.ScrollableRowCount
                                End If
                            End If
                        Next
                    End If
                End If

                ' Applying the difference instead of assigning keeps every ancestor's total
                ' consistent, even though children read in the loop above may already have
                ' pushed their own deltas into this manager. For example, with 10 cached here
                ' and a child that grew from 3 to 5, the child has already added 2 (giving
                ' 12); the loop then sums 12, so the delta is 0.
                Me.AdjustScrollableRowCount(tmpScrollableRowCount - Me._scrollableRowCount)
            End If

            Return Me._scrollableRowCount
        End Get
    End Property

    ''' <summary>
    ''' Marks this manager and every ancestor dirty and notifies each owner; owner must not be
    ''' Nothing here.
    ''' </summary>
    Friend Sub DirtyRowCount()
        Me._scrollableRowCountDirty = True
        owner.OnRowCountDirtied()

        If Me._parentManager IsNot Nothing Then
            Me._parentManager.DirtyRowCount()
        End If
    End Sub

#End Region ' ScrollableRowCount

#Region "Hidden"

    Friend ReadOnly Property Hidden As Boolean
        Get
            ' Only row owners can be hidden; a manager without an owner is never hidden.
            Return Me.owner IsNot Nothing _
                AndAlso (TypeOf Me.owner Is UltraGridRow AndAlso DirectCast(Me.owner, UltraGridRow).Hidden)
        End Get
    End Property

#End Region ' Hidden

#Region "Expanded"

    Friend Property Expanded As Boolean
        Get
            Return Me._expanded
        End Get
        Set(value As Boolean)
            ' Expanding or collapsing changes which children are counted, so the whole chain
            ' is dirtied.
            If value <> Me._expanded Then
                Me._expanded = value

                If Me._expanded Then
                    Me._expanded = True
                End If

                Me.DirtyRowCount()

                If Me._parentManager IsNot Nothing Then
                    Me._parentManager.DirtyRowCount()
                End If
            End If
        End Set
    End Property

#End Region ' Expanded

#Region "GetScrollPosition"

    Friend Function GetScrollPosition() As Integer
        If Me._parentManager Is Nothing Then
            Return 0
        End If

        Dim position As Integer = 0
        ' A visible card is placed one position past its parent's position, and its siblings
        ' are not summed.
        If TypeOf Me.owner Is UltraGridRow AndAlso DirectCast(Me.owner, UltraGridRow).IsCard Then
            If Not Me.Hidden Then
                position += 1
            End If
        Else
            Dim parentChildManagers As SubObjectsCollectionBase = Me._parentManager.ChildScrollableRowCountManagers

            If parentChildManagers IsNot Nothing Then
                ' The preceding siblings' spans are summed until this owner is reached; a
                ' child band owner adds one more position for itself.
                For i As Integer = 0 To parentChildManagers.Count - 1
                    If DirectCast(parentChildManagers.GetItem(i), IScrollableRowCountManagerOwner) Is Me.owner Then
                        If TypeOf Me.owner Is UltraGridChildBand Then
                            position += 1
                        End If

                        Exit For
                    Else
                        Dim m As ScrollableRowCountManager = DirectCast(parentChildManagers.GetItem(i), IScrollableRowCountManagerOwner).ScrollableRowCountManager
                        If m IsNot Nothing Then
                            position += m.ScrollableRowCount
                        End If
                    End If
                Next
            End If
        End If

        ' The result is the position relative to the parent plus the parent's own absolute
        ' position, ending at 0 at the root.
        Return position + Me._parentManager.GetScrollPosition()
    End Function

#End Region ' GetScrollPosition

#Region "GetRowAtScrollPosition"

    Friend Function GetRowAtScrollPosition(scrollPosition As Integer) As UltraGridRow
        Dim hasCardsUpto As Boolean = False

        If Me.Hidden Then
            Return Nothing
        ElseIf TypeOf Me.owner Is UltraGridRow Then
            ' On a row owner, position 0 is the row itself; its children start at 1, hence the
            ' decrement below.
            If 0 = scrollPosition Then
                Return TryCast(Me.owner, UltraGridRow)
            End If

            scrollPosition -= 1
            hasCardsUpto = DirectCast(Me.owner, UltraGridRow).IsCard
        End If

        Dim childManagers As SubObjectsCollectionBase = Me.ChildScrollableRowCountManagers

        If childManagers IsNot Nothing AndAlso Not hasCardsUpto Then
            Dim owner As IScrollableRowCountManagerOwner = Nothing
            Dim childManager As ScrollableRowCountManager = Nothing
            Dim rowCount As Integer
            For i As Integer = 0 To childManagers.Count - 1
                owner = DirectCast(childManagers.GetItem(i), IScrollableRowCountManagerOwner)
                childManager = owner.ScrollableRowCountManager
                If childManager IsNot Nothing AndAlso Not childManager.Hidden Then
                    If TypeOf owner Is UltraGridRow AndAlso DirectCast(owner, UltraGridRow).IsCard Then
                        rowCount = 1
                    Else
                        rowCount = childManager.ScrollableRowCount
                    End If
                Else
                    rowCount = 0
                End If

                ' Clearing the owner for an empty or hidden child means nothing is returned if
                ' the loop ends on it.
                If 0 = rowCount Then
                    owner = Nothing
                End If

                ' Walks the children, subtracting each child's span until the remaining
                ' position falls inside one of them. For example, with child counts 3, 0 and 4
                ' and position 5, the first child leaves 2, the empty one is skipped, and the
                ' third (4 > 2) is searched at offset 2.
                If rowCount > scrollPosition Then
                    Exit For
                End If

                scrollPosition -= rowCount
            Next

            If owner IsNot Nothing AndAlso childManager IsNot Nothing Then
                ' A row child at offset 0 is that row, so it is returned without descending
                ' into it.
                If TypeOf owner Is UltraGridRow AndAlso 0 = scrollPosition Then
                    Return TryCast(owner, UltraGridRow)
                End If

                Return owner.ScrollableRowCountManager.GetRowAtScrollPosition(scrollPosition)
            End If
        End If

        Return Nothing
    End Function

#End Region ' GetRowAtScrollPosition

#Region "ScrollableRowCountDirty"

    Friend ReadOnly Property ScrollableRowCountDirty As Boolean
        Get
            If Me._scrollableRowCountDirty Then
                Return True
            End If

            ' The count is also stale when the layout's scrollable row count or card view
            ' version has moved past the snapshot taken at the last recount.
            If Me.Layout IsNot Nothing AndAlso Me.verifiedScrollableRowCountVersion <> Me.Layout.ScrollableRowCountVersion Then
                Return True
            End If

            Return Me.Layout IsNot Nothing AndAlso Layout.BandCardViewVersion <> Me.bandCardViewVersion
        End Get
    End Property

    Private ReadOnly Property Layout As UltraGridLayout
        Get
            ' Without an owner there is no layout, so only the explicit dirty flag applies.
            If Me.owner Is Nothing Then
                Return Nothing
            End If

            Return Me.owner.Layout
        End Get
    End Property

#End Region ' ScrollableRowCountDirty

End Class

#End Region ' ScrollableRowCountManager Class
