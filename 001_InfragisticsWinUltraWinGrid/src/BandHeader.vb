' Models the band-level header of a grid band and lays out the row of header elements drawn for
' one band. BandHeader wraps an UltraGridBand and takes its caption, extent, width, height and
' hidden state from that band and its layout. It overrides navigation, activation, selection and
' drop behaviour, so the band header can only be activated and is never selected or dropped onto.
' BandHeadersUIElement uses the band's BandHeader as its primary context and, in
' PositionChildElements, builds HeaderUIElement children: first the band header strip, then the
' group and column headers taken from the ancestor column scroll region's visible headers, reusing
' elements from the previous child list. When the layout allows it, the rectangles are adjusted so
' the borders of adjacent elements share pixels.
#Region "Imports"

Imports System.Runtime.Serialization
Imports System.ComponentModel
Imports System.Drawing
Imports Infragistics.Shared

#End Region 'Imports

#Region "BandHeader Class"

''' <summary>
''' Object that represents a band header.
''' </summary>
<Serializable()> _
Public NotInheritable Class BandHeader
    Inherits HeaderBase
    Implements ISerializable

#Region "Private Members"

''' <summary>
''' The owning band, which every band-derived member reads through; it is set by the Friend
''' constructor or by InitBand.
''' </summary>
Private bandValue As UltraGridBand = Nothing

#End Region 'Private Members

#Region "Constructor"

Friend Sub New(ByVal band As UltraGridBand)
MyBase.New()

Me.bandValue = band
End Sub

''' <summary>
''' Deserialization constructor reached through ISerializable; it resets visiblePos to -1 before
''' restoring the stored state, and the band is attached by InitBand, which also sets up the
''' appearance holder.
''' </summary>
Private Sub New(ByVal info As System.Runtime.Serialization.SerializationInfo, ByVal context As StreamingContext)
Me.visiblePos = -1
Me.DeserializeHelper(info, context)
End Sub

#End Region 'Constructor

#Region "Initialization"

''' <summary>
''' Binds the header to a band and then initializes its appearance holder.
''' </summary>
Friend Sub InitBand(ByVal band As UltraGridBand)
Me.bandValue = band
Me.InitAppearanceHolder()
End Sub

#End Region 'Initialization

#Region "ISerializable Interface"

' ISerializable interface
'
Private Sub System_Runtime_Serialization_ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements ISerializable.GetObjectData
' Forwards the explicit interface call to GetObjectData, so the band header writes the same
' serialized state that GetObjectData produces.
Me.GetObjectData(info, context)

End Sub

#End Region 'ISerializable Interface

#Region "Properties"

#Region "Private Properties"

Friend Overrides ReadOnly Property DefaultHeaderCaption() As String
Get
' Without an explicit caption, the header shows the band's Key.
Return Me.Band.Key
End Get
End Property

#End Region 'Private Properties

#Region "Friend Properties"

Friend Overrides ReadOnly Property Extent() As Integer
Get
' The extent is the band's extent measured from its row selector origin, so it includes the row
' selector area.
Return Me.Band.GetExtent(BandOrigin.RowSelector)
End Get
End Property

''' <summary>
''' Uses the region's own band extent only when the region has an exclusive column scroll region,
''' and subtracts the pre-row area; for example, 500 minus a PreRowAreaExtent of 20 gives 480.
''' Otherwise, including a Nothing region, it falls back to Extent. PositionChildElements uses the
''' result as the width of the band header strip.
''' </summary>
Friend Function GetExtent(ByVal csr As ColScrollRegion) As Integer
If Not (csr Is Nothing) AndAlso Not (csr.ExclusiveColScrollRegion Is Nothing) Then
            Return csr.GetBandExtent(Me.Band) - Me.Band.PreRowAreaExtent
End If
Return Me.Extent
End Function

#End Region 'Friend Properties

#Region "Public Properties"

<Browsable(False)> _
Public Overrides ReadOnly Property Band() As UltraGridBand
Get
Return Me.bandValue
End Get
End Property

#End Region 'Public Properties

#End Region 'Properties

#Region "Methods"

#Region "Friend Methods"

''' <summary>
''' When this header is the first item, the row selector extent is taken off before the width is
''' passed to the column; for example, 200 with a RowSelectorExtent of 15 sets the column width to
''' 185.
''' </summary>
Friend Overrides Sub InternalSetWidth(ByVal newWidth As Integer, ByVal autofit As Boolean)
' adjust for rowselector
If Me.FirstItem Then
newWidth -= Me.RowSelectorExtent
End If

Me.Column.SetWidth(newWidth, True, True, True, True, True)
End Sub

#End Region 'Friend Methods

#Region "Internal Methods"

''' <summary>
''' Actual width is the band's, so any dragging width is resolved by the band.
''' </summary>
Friend Overrides Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
Return Me.Band.GetActualWidth(ignoreDraggingWidth)
End Function

#End Region 'Internal Methods

#Region "Public Methods"

''' <summary>
''' Passes True, so Height reports the size the header would need even when the band hides its
''' header.
''' </summary>
Public Overrides ReadOnly Property Height() As Integer
Get
Return Me.GetBandHeaderHeight(True)
End Get
End Property

    ' Determines if the band header is visible before returning the height. 
    '
    Friend Function GetBandHeaderHeight() As Integer
        ' Honours HeaderVisible and returns 0 for a hidden header; layout code uses this form so a
        ' hidden strip takes no space.
        Return Me.GetBandHeaderHeight(False)
    End Function

    ' The ignoreHidden parameter determines if the header visible property is 
    ' taken into account or not.
    '
    Friend Function GetBandHeaderHeight(ByVal ignoreHidden As Boolean) As Integer
        ' The height is the taller of the font and the image, plus two border thicknesses, plus a
        ' fixed margin of 4.
        If Not ignoreHidden AndAlso Not Me.Band.HeaderVisible Then
            Return 0
        End If

        Dim headerHeight As Integer = 0
        Dim fontHeight As Integer = 0

        ' Only font and image data are resolved, because these are the only appearance values that
        ' affect the height.
        Dim resolvedAppearance As New AppearanceData()
        Dim flags As AppearancePropFlags = AppearancePropFlags.FontData Or AppearancePropFlags.Image

        Me.ResolveAppearance(resolvedAppearance, flags)
        fontHeight = Me.Band.Layout.CalculateFontHeight(resolvedAppearance)

        ' Image size stays empty when no image is set or when the image cannot be obtained from
        ' the grid's ImageList, so only the font then counts.
        Dim imageSize As Size = Size.Empty
        If Not (resolvedAppearance.Image Is Nothing) Then
            Dim img As Image = resolvedAppearance.GetImage(Me.Band.Layout.Grid.ImageList)
            If Not (img Is Nothing) Then
                imageSize = img.Size
            End If
        End If

        ' For example, a 13 pixel font and a 16 pixel image give 16; a border thickness of 1 adds
        ' 2, making 18, and the margin brings it to 22.
        headerHeight = Math.Max(fontHeight, imageSize.Height)

        headerHeight += 2 * Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleHeaderResolved)

        headerHeight += 4 ' HEADER_MARGIN

        Return headerHeight
    End Function

''' <summary>
''' Hidden from the browser, the editor and designer serialization; the band header's position can
''' be read but not assigned.
''' </summary>
<Browsable(False), _
EditorBrowsableAttribute(EditorBrowsableState.Never), _
DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public Overrides Property VisiblePosition() As Integer
Get
Return MyBase.VisiblePosition
End Get
Set(ByVal Value As Integer)
            ' throw an exception
            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_21")) 
End Set
End Property

''' <summary>
''' Never serialized, which matches the setter that always throws.
''' </summary>
Protected Overrides Function ShouldSerializeVisiblePosition() As Boolean
Return False
End Function

#End Region  'Public Methods

#End Region 'Methods

#Region "Properties"

''' <summary>
''' Selection changes made through this header are reported as band changes.
''' </summary>
Friend Overrides ReadOnly Property SelectChangeType() As SelectChange
Get
Return SelectChange.Band
End Get
End Property

    ' Hidden is at the Band level. 
    Friend Overrides ReadOnly Property Hidden() As Boolean
        Get
            ' Hidden state comes from the band rather than from the header itself.
            Return Not Me.Band.HeaderVisible
        End Get
    End Property

#End Region 'Properties

#Region "Navigation Methods"

    Friend Overrides ReadOnly Property PivotOnRowScrollRegion() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overrides ReadOnly Property PivotOnColScrollRegion() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Finds a column to move to from the given column. Vertical moves go to the column's group
    ''' header, or to its own header when it has no group. Horizontal moves walk the band's ordered
    ''' headers, counting only headers that are not hidden and that share the column header's
    ''' exclusive column scroll region.
    ''' </summary>
    Friend Overrides Function GetRelatedVisibleCol(ByVal column As UltraGridColumn, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridColumn

        Dim orderedHeaders As HeadersCollection = Me.Band.OrderedHeaders
        ' Without ordered headers there is nothing to move to, so the result is Nothing.
        If orderedHeaders Is Nothing Then
            Return Nothing
        End If

        Dim columnGroup As UltraGridGroup = column.Group
        Dim navigateToColumn As UltraGridColumn = Nothing
        Dim exclusiveRegion As ColScrollRegion = column.Header.ExclusiveColScrollRegion
        Dim foundThisColumn As Boolean = False

        ' If we're navigating up or down, delegate to the group header 
        ' or the column header.
        If navType = NavigateType.Above OrElse _
            navType = NavigateType.Below OrElse _
            navType = NavigateType.Topmost OrElse _
            navType = NavigateType.Bottommost Then
            If columnGroup IsNot Nothing Then
                Return columnGroup.Header.GetRelatedVisibleCol(column, navType, includeNonActivateable)
            Else
                Return column.Header.GetRelatedVisibleCol(column, navType, includeNonActivateable)
            End If
        End If

        ' Loop through our ordered headers to find the relative one. 
        Dim currentHeader As HeaderBase
        ' First stops at the first header that yields a visible column. Next tries the column's
        ' own header (or group header) and then the first visible column of each later header.
        ' Prev uses the previous column in the own header, or else the last column of an earlier
        ' header. Last keeps overwriting, so it ends at the last header that has a visible column.
        For Each currentHeader In orderedHeaders
            ' Ignore hidden headers and headers in other scroll regions
            If Not currentHeader.Hidden AndAlso currentHeader.ExclusiveColScrollRegion Is exclusiveRegion Then

                If (navType = NavigateType.First) Then
                    navigateToColumn = currentHeader.GetFirstVisibleCol(includeNonActivateable)
                    If (navigateToColumn IsNot Nothing) Then
                        Exit For
                    End If

                ElseIf (navType = NavigateType.Next) Then
                    ' This branch runs only for headers after the one holding the column, because
                    ' the flag is set further down in the same pass.
                    If (foundThisColumn) Then
                        navigateToColumn = currentHeader.GetFirstVisibleCol(includeNonActivateable)

                        If (navigateToColumn IsNot Nothing) Then
                            Exit For
                        End If
                    End If
                End If

                ' Search for our column if we haven't found it yet. 
                If (columnGroup IsNot Nothing AndAlso columnGroup.Header Is currentHeader) OrElse _
                    column.Header Is currentHeader Then

                    ' mark that we found our column.
                    foundThisColumn = True

                    If (navType = NavigateType.Next) Then
                        navigateToColumn = currentHeader.GetNextVisibleCol(column, includeNonActivateable)
                        If (navigateToColumn IsNot Nothing) Then
                            Exit For
                        End If

                    ElseIf (navType = NavigateType.Prev) Then
                        ' When the header has no previous column, the result keeps the last column
                        ' of an earlier header, set below on earlier passes; on the very first
                        ' header it stays Nothing.
                        Dim prevCol As UltraGridColumn = currentHeader.GetPrevVisibleCol(column, includeNonActivateable)
                        If (prevCol IsNot Nothing) Then
                            navigateToColumn = prevCol
                        End If
                        Exit For

                    End If
                End If

                ' If we fell through to here and the last column is requested then 
                ' set it.
                If (navType = NavigateType.Last) OrElse _
                    (navType = NavigateType.Prev) Then

                    Dim lastCol As UltraGridColumn = currentHeader.GetLastVisibleCol(includeNonActivateable)
                    If Not lastCol Is Nothing Then
                        navigateToColumn = lastCol
                    End If
                End If
            End If
        Next

        ' Nothing when no header qualifies, for example Next from the final column.
        Return navigateToColumn

    End Function

    Friend Function Clone() As BandHeader

        ' MemberwiseClone makes a shallow copy, so the clone refers to the same band and the same
        ' reference-typed fields as this header.
        Dim newBandHeader As BandHeader = DirectCast(Me.MemberwiseClone(), BandHeader)

        If newBandHeader Is Nothing Then
            Return Nothing
        End If
        Return newBandHeader

    End Function

#End Region

#Region "Activation Methods"

    ''' <summary>
    ''' The header is disabled when the band has no header or its header is not enabled; otherwise
    ''' it can be activated but offers nothing beyond activation.
    ''' </summary>
    Friend Overrides ReadOnly Property ActivationResolved() As Activation
        Get
            ' If the header is disabled, then the band header should be disabled as well.
            ' 
            If Me.Band.Header Is Nothing OrElse Not Me.Band.Header.Enabled Then
                Return Activation.Disabled
            End If

            Return Activation.ActivateOnly

        End Get
    End Property

    ''' <summary>
    ''' There is no default selection strategy for the band header.
    ''' </summary>
    Friend Overrides ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy

        Get
            Return Nothing
        End Get
    End Property

#End Region 'Activation Methods

#Region "Drag and Drop Methods"

    ''' <summary>
    ''' The band header is never accepted as a drop target.
    ''' </summary>
    Friend Overrides Function IsValidDropArea(ByVal dropLocationInfo As DropLocationInfo, ByVal point As Point) As Boolean

        Return False

    End Function

#End Region 'Drag and Drop Methods

#Region "Selection Methods"

    ''' <summary>
    ''' Leaves newSelection untouched, so selecting through the band header adds nothing to the
    ''' selection.
    ''' </summary>
    Friend Overrides Sub CalcSelectionRange(ByRef newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)
        Return

    End Sub

#End Region 'Selection Methods

End Class 'BandHeader

#End Region 'BandHeader Class

''' <summary>
''' UI element that holds the band header, group header and column header elements of one band
''' inside a row and column scroll region intersection.
''' </summary>
Public Class BandHeadersUIElement
    Inherits Infragistics.Win.UIElement

#Region "Private Variables"

    ''' <summary>
    ''' Row collection that GetContext returns for RowsCollection queries; it also decides which
    ''' RowsCollection contexts ContinueDescendantSearch accepts.
    ''' </summary>
    Private rowsContext As RowsCollection = Nothing
''' <summary>
''' When True, the leftmost header elements are stretched left by the band's origin in the column
''' scroll region.
''' </summary>
Private forceAlignLeft As Boolean = False

#End Region 'Private Variables

#Region "Constructor"

Friend Sub New(ByVal parent As UIElement)
MyBase.New(parent)
End Sub

Public Sub New(ByVal parent As UIElement, ByVal band As UltraGridBand, ByVal forceAlignLeft As Boolean, ByVal rowsContext As RowsCollection)
Me.New(parent)

Me.InitializeBand(band, forceAlignLeft, rowsContext)
End Sub

#End Region 'Constructor

#Region "Initialization/Finalization"

''' <summary>
''' The primary context is the band's header; the Band property casts it back to BandHeader, so it
''' must be one.
''' </summary>
Friend Sub InitializeBand(ByVal band As UltraGridBand, ByVal forceAlignLeft As Boolean, ByVal rowsContext As RowsCollection)
Me.PrimaryContext = band.Header
Me.forceAlignLeft = forceAlignLeft
Me.rowsContext = rowsContext
End Sub

#End Region 'Initialization/Finalization

#Region "Public Properties/Methods"

    ''' <summary>
    ''' Answers RowsCollection requests with the stored collection when one is set; every other
    ''' request goes to the base lookup.
    ''' </summary>
    Public Overrides Function GetContext(ByVal type As Type, ByVal checkParentElementContexts As Boolean) As Object
        If Not type Is Nothing AndAlso Not Me.rowsContext Is Nothing AndAlso GetType(RowsCollection) Is type Then
            Return Me.rowsContext
        End If
        Return MyBase.GetContext(type, checkParentElementContexts)
    End Function

    ''' <summary>
    ''' Returning False prunes the search below this element. This happens when any context is a row
    ''' or cell, is a different object of the primary context's type, or is a RowsCollection other
    ''' than this element's own. A Nothing context array always continues.
    ''' </summary>
    Protected Overrides Function ContinueDescendantSearch(ByVal type As Type, ByVal contexts() As Object) As Boolean
        If Not contexts Is Nothing Then
            Dim primaryCtx As Object = Me.PrimaryContext
            Dim primaryCtxType As Type = If(primaryCtx Is Nothing, Nothing, primaryCtx.GetType())

            For Each ctx As Object In contexts
                If Not ctx Is Nothing Then
                    ' If the collection contains a row then the collection 
                    ' belongs to that row so don't check the current element.
                    '
                    If TypeOf ctx Is UltraGridRow OrElse TypeOf ctx Is UltraGridCell Then
                        Return False
                    End If

                    Dim type2 As Type = ctx.GetType()

                    ' Don't check the same type as the primary context type.
                    '
                    If primaryCtxType Is type2 AndAlso Not Me.PrimaryContext Is ctx Then
                        Return False
                    End If

                    ' Don't check the rows collection.
                    '
                    If GetType(RowsCollection) Is type2 AndAlso Not Me.rowsContext Is ctx Then
                        Return False
                    End If
                End If
            Next
        End If

        Return True
    End Function

Public ReadOnly Property Band() As UltraGridBand
Get
' DirectCast throws if the primary context is not a BandHeader.
Return DirectCast(Me.PrimaryContext, BandHeader).Band
End Get
End Property

#End Region 'Public Properties/Methods

#Region "Base Class Overrides"

#Region "ChildElementPostionOverride"

    ''' <summary>
    ''' Rebuilds the children in order: the band header strip, then for each visible header of this
    ''' band its group or column header, and for groups the columns beneath them. Old elements are
    ''' reused where possible.
    ''' </summary>
    Protected Overrides Sub PositionChildElements()

        Dim csr As ColScrollRegion = (CType(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)).ColScrollRegion
        ' Without a column scroll region the children are not rebuilt.
        If Nothing Is csr Then
            Return
        End If


        ' The old children are kept for reuse, and the collection is cleared so AddElementHelper
        ' adds to a fresh ChildElements.
        Dim oldList As Infragistics.Win.UIElementsCollection = Me.ChildElements

        Me.childElementsCollection = Nothing

        Dim rowRect As New Rectangle(0, 0, 0, 0)
        Dim foundFirstHeader As Boolean = False
        Dim bDrawHeaderCut As [Boolean] = False

        ' This form returns 0 when the band header is hidden, so group and column headers then
        ' start at the element's top.
        Dim bandHeaderHeight As Integer = Me.Band.Header.GetBandHeaderHeight()
        Dim bandOriginOffset As Integer = 0
        Dim rcrUIElement As RowColRegionIntersectionUIElement = CType(Me.GetAncestor(GetType(RowColRegionIntersectionUIElement)), RowColRegionIntersectionUIElement)
        ' For example, a band origin of 30 and, with group-by rows, a PreRowAreaExtent of 20 give
        ' an offset of 50; the first element moves 50 left and widens by 50, so its right edge
        ' stays in place.
        If Me.forceAlignLeft Then
            bandOriginOffset = rcrUIElement.ColScrollRegion.GetBandOrigin(Me.Band)

            ' Adjust for the row selectors
            If Me.Band.Layout.Rows.IsGroupByRows Then bandOriginOffset += Me.Band.PreRowAreaExtent
        End If

        If Me.Band.HeaderVisible Then
            If Me.Band.CardView Then
                ' In card view the band header fills the whole element, and no group or column
                ' headers are placed (see below).
                rowRect = Me.Rect
            Else

                ' Call the extent on bandheader which in turn calls the band
                ' getextent which handles multi column bands 
                rowRect.Y = Me.Rect.Top
                rowRect.X = Me.Band.Header.GetOnScreenOrigin(csr, Me.Band.HasRowSelectors)
                rowRect.Height = bandHeaderHeight

                rowRect.Width = Me.Band.Header.GetExtent(csr)


                If Me.forceAlignLeft Then
                    rowRect.X -= bandOriginOffset
                    rowRect.Width += bandOriginOffset
                End If

                ' With mergeable borders the strip grows by one pixel toward each edge it shares
                ' with the parent, so the borders overlap instead of doubling.
                If Me.Band.Layout.CanMergeAdjacentBorders(Me.Band.BorderStyleHeaderResolved) Then
                    Dim gridView As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

                    If Me.Parent.Rect.Top = Me.Rect.Top Then
                        ' The upward overlap is skipped while the grid is printing.
                        If gridView Is Nothing OrElse Not gridView.IsPrinting Then

                            rowRect.Y -= 1
                            rowRect.Height += 1

                        End If
                    End If

                    ' If both headers are visible then increment the 
                    ' height to make the borders line up.
                    '
                    If Me.Band.ColHeadersVisibleResolved _
                        OrElse Me.Band.GroupsDisplayed _
                        AndAlso Me.Band.GroupHeadersVisibleResolved Then
                        rowRect.Height += 1
                    End If

                    ' Following code makes the borders of two adjacent elements share
                    ' same pixels. 
                    '

                    If Me.Parent.Rect.Left = Me.Rect.Left Then
                        rowRect.X -= 1
                        rowRect.Width += 1
                    End If

                    If Me.Parent.Rect.Right = Me.Rect.Right Then
                        rowRect.Width += 1
                    End If
                End If

            End If

            ' The band header element is the only one here that always gets the header-cut flag
            ' set to True.
            Me.AddElementHelper(oldList, GetType(HeaderUIElement), rowRect, Me.Band.Header, True)
        End If

        If Me.Band.CardView Then
            Return
        End If

        'END OF BANDHEADER
        Dim currentVisibleHeader As VisibleHeader

        Dim i As Integer
        ' Only the contiguous run of this band's headers is used: headers of other bands are
        ' skipped until the first match, and the next header of another band ends the method.
        For i = 0 To csr.VisibleHeaders.Count - 1
            currentVisibleHeader = csr.VisibleHeaders(i)

            If currentVisibleHeader.Header Is Nothing Then
                Continue For
            End If

            ' Skip headers of other bands.
            If currentVisibleHeader.Header.Band IsNot Me.Band Then
                If foundFirstHeader Then
                    Return
                End If
                Continue For
            End If
            foundFirstHeader = True

            Dim bDrawGroup As Boolean = False
            Dim bDrawHeader As Boolean = False
            If currentVisibleHeader.Header.IsGroup Then
                bDrawGroup = True
            Else
                bDrawHeader = True
            End If

            'Like other areas, relocate the Col with RowRect.
            If bDrawGroup Then
                ' Group headers sit directly under the band header strip.
                rowRect.Y = Me.Rect.Top + bandHeaderHeight
                rowRect.Height = Me.Band.GroupHeaderHeight
            End If

            If bDrawHeader Then
                ' Column headers fill what remains below the group row; for example, a Top of 100
                ' and a Height of 60 with a 22 pixel band header and 18 pixel groups give Y 140
                ' and height 20.
                rowRect.Y = Me.Rect.Top + bandHeaderHeight + Me.Band.GroupHeaderHeight
                rowRect.Height = Me.Rect.Height - (bandHeaderHeight + Me.Band.GroupHeaderHeight)
            End If

            rowRect.X = currentVisibleHeader.Header.GetOnScreenOrigin(csr, True)
            rowRect.Width = currentVisibleHeader.Header.Extent

            bDrawHeaderCut = False
            ' Only the first header takes the left-align offset, and it gets a header cut when a
            ' pre-row area exists but no band header strip is there to cover it.
            If currentVisibleHeader.Header.FirstItem Then
                If Me.forceAlignLeft Then
                    rowRect.X -= bandOriginOffset
                    rowRect.Width += bandOriginOffset
                End If

                If Me.Band.PreRowAreaExtent > 0 AndAlso Not Me.Band.HeaderVisible Then
                    bDrawHeaderCut = True
                End If
            End If

            Dim bDraw As [Boolean]
            If currentVisibleHeader.Header.IsGroup Then
                bDraw = Me.Band.GroupHeadersVisibleResolved
            Else
                bDraw = Me.Band.ColHeadersVisibleResolved
            End If

            ' no need to draw the Header if it is hidden
            If bDraw Then
                ' Only merge adjacent borders if the borders allow it.
                If Me.Band.Layout.CanMergeAdjacentBorders(currentVisibleHeader.Header.Band.BorderStyleHeaderResolved) Then

                    ' When printing, only headers after the first overlap their left neighbour; on
                    ' screen the first one also overlaps when this element sits at the parent's
                    ' left edge.
                    Dim gridView As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
                    If Not gridView Is Nothing AndAlso gridView.IsPrinting Then
                        If Not currentVisibleHeader.Header.FirstItem Then
                            rowRect.X -= 1
                            rowRect.Width += 1
                        End If

                    ElseIf Not currentVisibleHeader.Header.FirstItem OrElse Me.Parent.Rect.Left = Me.Rect.Left Then
                        ' Following code makes the borders of two adjacent elements share
                        ' same pixels. 
                        '

                        rowRect.X -= 1
                        rowRect.Width += 1
                    End If

                    If Me.Parent.Rect.Top = Me.Rect.Top Then

                        ' When printing, the borders along the y-axis are only merged
                        ' if the band header is visible.
                        '
                        If gridView Is Nothing OrElse Not gridView.IsPrinting OrElse Me.Band.HeaderVisible Then
                            rowRect.Y -= 1
                            rowRect.Height += 1
                        End If
                    End If
                End If

                Me.AddElementHelper(oldList, GetType(HeaderUIElement), rowRect, currentVisibleHeader.Header, bDrawHeaderCut)
                'DRAWING COLUMNS
            End If

            'If group was split columns need to be drawn
            If currentVisibleHeader.Header.IsGroup AndAlso Me.Band.ColHeadersVisibleResolved Then
                Dim col As UltraGridColumn
                Dim gColumns As GroupColumnsCollection = currentVisibleHeader.Header.Group.Columns
                If Nothing Is gColumns Then
                    Continue For
                End If
                Dim vCol As UltraGridColumn
                Dim rcCol As New Rectangle(0, 0, 0, 0)
                Dim iCols As Integer
                For iCols = 0 To gColumns.Count - 1
                    col = gColumns(iCols)
                    If col.Hidden Then
                        'skip hidden
                        Continue For
                    End If
                    vCol = col
                    Dim dummyRect As New Rectangle(0, 0, 0, 0)
                    ' The column rectangle comes back relative to the group, so it is moved by the
                    ' group's left edge plus the column's relative origin, and down to the group
                    ' row's bottom.
                    col.CalculateHeaderRect(rcCol, dummyRect)

                    ' Since the orgY of all rows is reset to 0, we need
                    ' to add an offset to the y coordinate of the header being
                    ' drawn.
                    rcCol.Offset(rowRect.Left + col.RelativeOrigin, rowRect.Bottom)

                    ' The columns of the first group inherit the left shift through rowRect.Left,
                    ' so the first column widens by the offset and the later columns move back
                    ' right by the same amount.
                    If currentVisibleHeader.Header.FirstItem AndAlso Me.forceAlignLeft Then
                        If iCols = 0 Then
                            rcCol.Width += bandOriginOffset
                        Else
                            rcCol.X += bandOriginOffset
                        End If
                    End If

                    If Me.Band.Layout.CanMergeAdjacentBorders(currentVisibleHeader.Header.Band.BorderStyleHeaderResolved) Then
                        If Me.Parent.Rect.Left = Me.Rect.Left Then
                            rcCol.X -= 1
                            rcCol.Width += 1
                        Else
                            ' added the !FirstItem check in case invisible group column is
                            ' the first column.
                            ' Invisible columns are added with 0 extent
                            If Not currentVisibleHeader.Header.FirstItem Then
                                rcCol.Width += 1
                            ElseIf Not vCol.FirstItemInLevel Then
                                rcCol.X -= 1
                                rcCol.Width += 1
                            End If
                        End If

                        ' A column overlaps upward at the parent's top, under a visible group row,
                        ' or on any level below the first.
                        If Me.Parent.Rect.Top = Me.Rect.Top OrElse Me.Band.GroupHeadersVisibleResolved OrElse vCol.Level > 0 Then
                            rcCol.Y -= 1
                            rcCol.Height += 1
                        End If
                    End If

                    ' The cut flag reaches only the first column, and only when group headers are
                    ' hidden; it is then cleared for the rest.
                    Me.AddElementHelper(oldList, GetType(HeaderUIElement), rcCol, vCol.Header, IIf(CBool(Me.Band.GroupHeadersVisibleResolved), False, bDrawHeaderCut))
                    ' The child element should only have bDrawHeaderCut be true for the very first header.
                    ' The group header child might have bDrawHeaderCut true but none of its child headers
                    ' should have the bDrawHeaderCut value of true.
                    bDrawHeaderCut = False

                Next iCols
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Skips rectangles outside this element, takes a HeaderUIElement from the old list when one is
    ''' there or creates one, then binds it to the header and rectangle before adding it to the
    ''' current children.
    ''' </summary>
    Private Sub AddElementHelper(ByVal oldList As Infragistics.Win.UIElementsCollection, ByVal type As Type, ByVal rect As Rectangle, ByVal header As HeaderBase, ByVal bDrawHeaderCut As [Boolean])

        If Not rect.IntersectsWith(Me.rectValue) Then
            Return
        End If

        ' Collections are guaranteed to not be null.
        '
        Dim elem As HeaderUIElement = CType(UIElement.ExtractExistingElement(oldList, GetType(HeaderUIElement), True), HeaderUIElement)
        If elem Is Nothing Then
            elem = New HeaderUIElement(Me)
        End If

        elem.InitializeHeader(header)
        elem.Rect = rect

        If Not elem Is Nothing Then
            Me.ChildElements.Add(elem)
        End If
    End Sub


    ' Override DrawBackcolor so we don't draw in the brush that was
    ' used to create the metafile since there is a memory leak in
    ' .Net when sending that brush back to GDI+.
    '
    Protected Overrides Sub DrawBackColor(ByRef drawParams As UIElementDrawParams)
    End Sub

    ''' <summary>
    ''' No background image is painted for this container, so only its child elements draw.
    ''' </summary>
    Protected Overrides Sub DrawImageBackground(ByRef drawParams As UIElementDrawParams)
    End Sub

    ''' <summary>
    ''' The container has no border of its own; the header elements draw the borders.
    ''' </summary>
    Public Overrides ReadOnly Property BorderStyle() As Infragistics.Win.UIElementBorderStyle
        Get
            Return UIElementBorderStyle.None
        End Get
    End Property

    Public Overrides ReadOnly Property BorderSides() As System.Windows.Forms.Border3DSide
        Get
            ' no border sides
            Return CType(0, System.Windows.Forms.Border3DSide)
        End Get
    End Property

#End Region 'ChildElementPostionOverride

#End Region 'Base Class Overrides

End Class 'BandHeadersUIElement
