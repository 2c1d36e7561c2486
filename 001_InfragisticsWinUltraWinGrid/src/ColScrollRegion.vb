' Models one horizontally scrolling column region of the grid: it holds a pixel scroll position,
' the overall content width and a visible-header list that is rebuilt lazily, and it turns
' scrollbar actions, scroll-into-view requests and drag scrolling into pixel scrolling of the grid
' control. Scrolling runs on a shallow clone. InternalScroll clones the region, and the clone's
' ScrollHeaders works out the new position, rebuilds its headers and fires BeforeColRegionScroll.
' Unless that event is cancelled, the clone copies position, width and headers back, and the
' original then resets its scrollbar, shifts or invalidates pixels and fires AfterColRegionScroll.
' A region may also own exclusive headers whose extents drive OverallWidth and a per-band
' origin/extent cache, Split carves a new region out of this one's width, and a nested converter
' lets designers emit the region through its extent constructor.
#Region "Imports"
Imports Infragistics.Win.UltraWinScrollBar
Imports System.ComponentModel
Imports Infragistics.Shared
Imports System.ComponentModel.Design.Serialization
Imports System.Runtime.Serialization

#End Region ' Imports

#Region "ColScrollRegion Class"

' NOTE: The '_General_' group of methods begin right 
' here and conclude at the end of the _Exclusive_ group
' of methods.

''' <summary>
''' A Column Scroll Region object.
''' </summary>
<Serializable(), TypeConverter(GetType(ColScrollRegion.ColScrollRegionTypeConverter))> _
Public NotInheritable Class ColScrollRegion
    Inherits ScrollRegionBase
    Implements ISerializable

    ''' <summary>
    ''' Cached horizontal start of lastBand in this region, filled by GetBandExtent; only meaningful
    ''' while originCached is True and lastBand is the band being asked about.
    ''' </summary>
    Private lastBandOrigin As Integer
    ''' <summary>
    ''' Cached extent of lastBand; GetBandExtent returns it directly on a repeat call for the same
    ''' band, and ResetExclusiveWidth and AdjustExclusiveWidth invalidate it by clearing lastBand.
    ''' </summary>
    Private lastBandExtent As Integer
    ''' <summary>
    ''' Created on first read of VisibleHeaders. Clone sets it to Nothing so the clone builds its
    ''' own list, and ScrollHeaders hands the clone's list back to the original when the scroll is
    ''' accepted.
    ''' </summary>
    Private visibleHeadersValue As VisibleHeadersCollection = Nothing
    ''' <summary>
    ''' Last header with a positive extent passed to AdjustExclusiveWidth; used to decide FirstItem
    ''' and to clear LastItem on the previous header of the same band.
    ''' </summary>
    Private priorHeader As HeaderBase = Nothing
    ''' <summary>
    ''' Anchor of a drag selection, stored by SetPivotItem; GetNearestSameBandHeader measures the
    ''' current drag position against it.
    ''' </summary>
    Private pivotItem As GridItemBase = Nothing
    Private pivotCell As UltraGridCell = Nothing
    Private lastBand As UltraGridBand = Nothing
    ''' <summary>
    ''' When True, the next RegenerateVisibleHeaders call rebuilds the header list; it starts True
    ''' so the first call always builds one.
    ''' </summary>
    Private destroyVisibleHeaders As Boolean = True
    ''' <summary>
    ''' Right edge of all content in pixels, taken either from the layout's overall extent or as the
    ''' largest right edge among exclusive headers; zero means not yet known.
    ''' </summary>
    Private overallWidthValue As Integer = 0
    ''' <summary>
    ''' Horizontal scroll offset in pixels. Internal code writes this field directly whenever a
    ''' Position change notification must not fire.
    ''' </summary>
    Private positionValue As Integer = 0
    ''' <summary>
    ''' Column kept by ScrollColIntoView when a left-aligned scroll is deferred during
    ''' InitializeLayout; the layout's ScrollColIntoViewPending flag marks that one is waiting.
    ''' </summary>
    Private columnToScrollIntoView As UltraGridColumn = Nothing

    ''' <summary>
    ''' Public constructor that takes the extent. ColScrollRegionTypeConverter looks up this exact
    ''' single-Integer signature by reflection, so changing the parameters makes designer code
    ''' generation fall back to the base conversion.
    ''' </summary>
    <Browsable(False), EditorBrowsable(EditorBrowsableState.Advanced)> _
    Public Sub New(ByVal extent As Integer)
        Me.Extent = extent
        destroyVisibleHeaders = True
    End Sub

''' <summary>
''' Constructor for a region that belongs to a collection; Split uses it for the region it inserts.
''' </summary>
Friend Sub New(ByVal colScrollRegions As ColScrollRegionsCollection)
MyBase.New(colScrollRegions)

        destroyVisibleHeaders = True
End Sub ' New

#Region "_General_"


''' <summary>
''' Overload chain whose defaults are: destroy the headers, keep the scroll position, and dirty the
''' grid element.
''' </summary>
Friend Sub SetDestroyVisibleHeaders()
Me.SetDestroyVisibleHeaders(True)
End Sub ' SetDestroyVisibleHeaders

Friend Sub SetDestroyVisibleHeaders(ByVal destroy As Boolean)
        Me.SetDestroyVisibleHeaders(destroy, False)
    End Sub ' SetDestroyVisibleHeaders

Friend Sub SetDestroyVisibleHeaders(ByVal destroy As Boolean, ByVal setScrollToBeginning As Boolean)
        SetDestroyVisibleHeaders(destroy, setScrollToBeginning, True)
    End Sub ' SetDestroyVisibleHeaders


    ''' <summary>
    ''' Flags the header list for rebuild on the next RegenerateVisibleHeaders. It can also dirty
    ''' the grid element without re-layout and reset the position to 0; that reset writes the field,
    ''' so no Position notification fires.
    ''' </summary>
    Friend Sub SetDestroyVisibleHeaders(ByVal destroy As Boolean, ByVal setScrollToBeginning As Boolean, ByVal dirtyElement As Boolean)
        If dirtyElement AndAlso (Not Me.Layout Is Nothing) Then
            Me.Layout.DirtyGridElement(False)
        End If

        Me.destroyVisibleHeaders = destroy

        If setScrollToBeginning Then
            Me.positionValue = 0
        End If
    End Sub ' SetDestroyVisibleHeaders

#Region "ISerializable Members"

    ''' <summary>
    ''' Deserialization constructor needed by ISerializable; the base class restores the shared
    ''' scroll-region state.
    ''' </summary>
    Private Sub New(ByVal info As SerializationInfo, ByVal context As StreamingContext)
        MyBase.New(info, context)
    End Sub

    Private Sub ISerializable_GetObjectData(ByVal info As SerializationInfo, ByVal context As StreamingContext) Implements System.Runtime.Serialization.ISerializable.GetObjectData
        info.AssemblyName = "Infragistics.Win.UltraWinGrid"
        ' A streaming context that does not carry PropertyCategories is treated as All, so plain
        ' serialization writes the region.
        Dim categories As PropertyCategories = If(TypeOf (context.Context) Is PropertyCategories, CType(context.Context, PropertyCategories), PropertyCategories.All)

        ' When the caller asked for other categories only, nothing is written and the region is
        ' left out of the stream.
        If (categories And PropertyCategories.ColScrollRegions) = 0 Then
            Return
        End If

        MyBase.GetObjectData(info, context)
    End Sub

#End Region ' ISerializable Members

''' <summary>
''' Copies only the user-settable properties through their setters. Width's setter dirties the grid
''' element and notifies when the value differs, so copying onto a live region can trigger a redraw.
''' </summary>
Friend Sub CopyState(ByVal target As ColScrollRegion, ByVal source As ColScrollRegion)
target.Width = source.Width
target.Origin = source.Origin
target.Scrollbar = source.Scrollbar
target.SizingMode = source.SizingMode
target.Hidden = source.Hidden
End Sub ' CopyState


''' <summary>
''' Makes the scratch region used during scrolling. MemberwiseClone shares reference fields such as
''' pivot items and ExclusiveItems with the original, while the visible-header list is reset so the
''' clone fills its own without disturbing what the original is painting.
''' </summary>
Friend Function Clone() As ColScrollRegion
Dim target As ColScrollRegion = _
CType(Me.MemberwiseClone(), ColScrollRegion)

If target Is Nothing Then
Debug.Assert(False, "MemberwiseClone() failed in ColScrollRegion.Clone!")
Return Nothing
End If

' ScrollHeaders does nothing on a region whose ClonedFrom is Nothing, so this link is what lets
' the clone compute and write back a scroll.
target.clonedFromRegion = Me
target.visibleHeadersValue = Nothing

' Reading VisibleHeaders creates a collection owned by the clone.
If target.VisibleHeaders Is Nothing Then
Debug.Assert(False, "MemberwiseClone() failed in ColScrollRegion.Clone!")
Return Nothing
End If

' Value fields already came across with MemberwiseClone; these lines set them again explicitly
' next to the Tag copy.
target.extentLastResize = Me.extentLastResize
target.overallWidthValue = Me.overallWidthValue

target.tagValue = Me.Tag

' The band cache and scrolling flags being cleared here belong to the original; the clone keeps
' the earlier values it got from MemberwiseClone.
Me.lastBand = Nothing
Me.lastBandExtent = 0
Me.lastBandOrigin = 0

Me.originCached = False


Me.scrolling = False


Me.regeneratedDuringScrolling = False


Me.CopyState(target, Me)

Return target
End Function ' Clone

Friend ReadOnly Property IsExclusive() As Boolean
Get
            ' True only when exclusive headers exist and the list is not empty; a missing
            ' collection counts as not exclusive.
            Return Not Me.ExclusiveItems Is Nothing AndAlso Me.ExclusiveItems.Count > 0

End Get
End Property ' IsExclusive

''' <summary>
''' A new value notifies listeners unless this is a clone, so the clone's position changes during
''' ScrollHeaders stay silent; setting the same value does nothing.
''' </summary>
<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public Property Position() As Integer
Get
Return Me.positionValue
End Get
Set(ByVal Value As Integer)
If Value <> Me.positionValue Then
	Me.positionValue = Value

	If Not Me.IsClone Then
		Me.NotifyPropChange(PropertyIds.Position, Nothing)
	End If
End If
End Set
End Property


''' <summary>
''' Typed view of the base ClonedFrom; it is Nothing on any region that was not made by Clone.
''' </summary>
Friend Shadows ReadOnly Property ClonedFrom() As ColScrollRegion
Get
Return CType(MyBase.ClonedFrom, ColScrollRegion)
End Get
End Property

Friend ReadOnly Property OverallWidth() As Integer
Get
Return Me.overallWidthValue
End Get
End Property

''' <summary>
''' A clone answers for the region it came from. Otherwise the region returns itself only while it
''' owns at least one exclusive header.
''' </summary>
Friend ReadOnly Property ExclusiveColScrollRegion() As ColScrollRegion
Get
If Me.IsClone Then
	Return Me.ClonedFrom.ExclusiveColScrollRegion
Else
	If Me.ExclusiveItems.Count > 0 Then
		Return Me
	Else
		Return Nothing
	End If
End If
End Get
End Property

''' <summary>
''' Pivot accessors keep the drag anchor between mouse events; they do no validation.
''' </summary>
Friend Function GetPivotItem() As GridItemBase
Return Me.pivotItem
End Function ' GetPivotItem


Friend Sub SetPivotItem(ByVal gridItem As GridItemBase)
Me.pivotItem = gridItem
End Sub ' SetPivotItem

Friend Overrides Sub SetOriginAndExtent(ByVal origin As Integer, ByVal extent As Integer)
        ' Compared before the base call, which replaces Extent.
        Dim needsRegeneration As Boolean = Me.Extent <> extent

MyBase.SetOriginAndExtent(origin, extent)

' Only a width change invalidates the visible headers. Moving the origin, for example from 100 to
' 300 at an unchanged extent of 200, keeps the current list.
If needsRegeneration Then
Me.destroyVisibleHeaders = True
End If
End Sub ' SetOriginAndExtent

Friend Sub SetPivotCell(ByVal newPivotCell As UltraGridCell)
Me.pivotCell = newPivotCell
End Sub ' SetPivotCell


Friend Function GetPivotCell() As UltraGridCell
Return Me.pivotCell
End Function ' GetPivotCell

''' <summary>
''' Drops all exclusive headers together with the width, prior-header and band caches built from
''' them, so AdjustExclusiveWidth can rebuild them from scratch. The header list is emptied in place
''' and flagged for rebuild.
''' </summary>
Public Sub ResetExclusiveWidth()
Me.priorHeader = Nothing
Me.overallWidthValue = 0

Me.lastBand = Nothing
Me.lastBandExtent = 0
Me.lastBandOrigin = 0

Me.originCached = False

Me.ExclusiveItems.InternalClear()


If Not (Me.visibleHeadersValue Is Nothing) Then
Me.visibleHeadersValue.InternalClear()
End If

Me.destroyVisibleHeaders = True
End Sub ' ResetExclusiveWidth


Protected Overrides ReadOnly Property IsVerticalScrollbar() As Boolean
Get
Return False
End Get
End Property

''' <summary>
''' Created lazily and owned by this region; each clone gets a fresh one because Clone clears the
''' field first.
''' </summary>
<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public ReadOnly Property VisibleHeaders() As VisibleHeadersCollection
Get
If Me.visibleHeadersValue Is Nothing Then
	Me.visibleHeadersValue = New VisibleHeadersCollection(Me)
End If

Return Me.visibleHeadersValue
End Get
End Property

''' <summary>
''' Turns a header property change into the smallest refresh that covers it. ValueList changes
''' refresh band fonts and mark synchronized column lists and column-region metrics dirty. Column
''' set, Hidden, Level and Width changes dirty the grid element. Header changes do both. Other ids,
''' or ids that are not PropertyIds, cause no refresh.
''' </summary>
Friend Sub OnHeaderPropChange(ByVal visibleHeader As VisibleHeader, ByVal propChange As Infragistics.Shared.PropChangeInfo)
Dim redoSpanHelper As Boolean = False
Dim redrawGrid As Boolean = False
Dim dirtyLayoutElement As Boolean = False

If TypeOf propChange.PropId Is PropertyIds Then
Dim propID As PropertyIds = CType(propChange.PropId, PropertyIds)

Select Case propID

	Case PropertyIds.ValueList
		If Not Me.Layout.Bands Is Nothing Then
			Me.Layout.Bands.OnBaseFontChanged()
		End If

		redoSpanHelper = True

	Case PropertyIds.Columns, _
		 PropertyIds.Hidden, _
		 PropertyIds.Level, _
		 PropertyIds.Width
		dirtyLayoutElement = True

	Case PropertyIds.Header
		dirtyLayoutElement = True
		redoSpanHelper = True

	Case Else

End Select
End If

If redoSpanHelper Then
' Synchronized column lists span every column region, so all region metrics are dirtied, not just
' this one's.
Me.Layout.SynchronizedColListsDirty = True
Me.Layout.GetColScrollRegions(False).DirtyMetrics()
End If

If dirtyLayoutElement Then
Me.Layout.DirtyGridElement()
End If

If redrawGrid Then
Me.Invalidate()
End If
End Sub ' OnHeaderPropChange

<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public Overrides ReadOnly Property Rect() As Rectangle
Get
' The vertical span comes from the data area and the horizontal span from this region. For
' example, a data area at X 5 with Origin 120 gives an offset of 115, so the rect starts at X 120
' with width Extent.
Dim rectText As Rectangle = Me.Layout.DataArea
rectText.Width = Me.Extent
rectText.Offset(Me.Origin - rectText.Left, 0)

Return rectText
End Get
End Property

''' <summary>
''' Called once per header as exclusive headers are appended in order. A header with nonzero extent
''' is FirstItem when there is no prior header or the prior header belongs to another band. The view
''' style adjusts its metrics against the prior header. A header with positive extent then becomes
''' its band's LastItem, takes that flag from the prior header of the same band, and can widen
''' OverallWidth.
''' </summary>
Friend Sub AdjustExclusiveWidth(ByVal header As HeaderBase, ByVal viewStyle As ViewStyleBase)
Dim extent As Integer = header.Extent

header.FirstItem = (extent <> 0) AndAlso _
((Me.priorHeader Is Nothing) OrElse (Not header.Band Is Me.priorHeader.Band))

viewStyle.AdjustExclusiveMetrics(Me, header, Me.priorHeader)


If extent > 0 Then
If Not Me.priorHeader Is Nothing AndAlso header.Band Is Me.priorHeader.Band Then
	Me.priorHeader.LastItem = False
End If

header.LastItem = True
Me.priorHeader = header

Me.UpdateExclusiveWidth(header)
End If

' Band extents change with every added header, so the GetBandExtent cache is dropped.
Me.lastBand = Nothing

Try
Me.ExclusiveItems.InternalAdd(header)
Catch
End Try
End Sub ' AdjustExclusiveWidth


''' <summary>
''' Copies the settable properties from another region, and copies its Tag only when that region
''' would serialize it.
''' </summary>
Friend Sub InitializeFrom(ByVal csr As ColScrollRegion)
CopyState(Me, csr)

If csr.ShouldSerializeTag() Then
Me.tagValue = csr.Tag
End If
End Sub ' InitializeFrom


''' <summary>
''' This method only ever raises OverallWidth. A header at origin 300 with extent 80 lifts it to 380
''' unless it is already wider.
''' </summary>
Friend Sub UpdateExclusiveWidth(ByVal header As HeaderBase)
Dim brExtent As Integer = header.Origin + header.Extent

Me.overallWidthValue = Math.Max(Me.overallWidthValue, brExtent)
End Sub ' UpdateExclusiveWidth

''' <summary>
''' Widens OverallWidth for card-view child bands only; root bands and non-card bands return at
''' once.
''' </summary>
Friend Sub UpdateExclusiveWidthWithCardBand(ByVal band As UltraGridBand)
        If (band Is Nothing) OrElse (Not band.CardView) Then
            Return
        End If
        
        If band.ParentBand Is Nothing Then
            Return
        End If

Dim brExtent As Integer

' With multi-row tiers, the card area starts after the parent band's span in this region and after
' the band's pre-row area. Otherwise it starts at the band's own origin. The card area width is
' added to that start, requested with an argument of 1.
If Me.Layout.ViewStyleImpl.HasMultiRowTiers Then
Dim parentOrigin As Integer = Me.GetBandOrigin(band.ParentBand)
            Dim parentExtent As Integer = Me.GetBandExtent(band.ParentBand)
            brExtent = parentOrigin + parentExtent + _
                        band.CalculateRequiredCardAreaWidth(1) + band.PreRowAreaExtent
Else
brExtent = band.GetOrigin() + band.CalculateRequiredCardAreaWidth(1)
End If

Me.overallWidthValue = Math.Max(Me.overallWidthValue, brExtent)
End Sub ' UpdateExclusiveWidthWithCardBand

''' <summary>
''' Rebuilds the header list only when it is flagged, clearing the flag first so each request causes
''' a single rebuild.
''' </summary>
Friend Sub RegenerateVisibleHeaders()
' Re-entry guard: the rebuild can lead back here, and that nested call must not start a second
' rebuild.
If regenerating Then



Return

End If

If Me.destroyVisibleHeaders Then
Me.destroyVisibleHeaders = False

' The regenerating flag prevents this method from being called recursively.
Try


	regenerating = True


	' Without exclusive headers, the overall width is read again from the layout so that
	' ResetScrollInfo sees the current content width.
	If Not Me.HasExclusiveItems Then
		Me.overallWidthValue = Me.Layout.GetOverallExtent(Me)
	End If

	Me.ResetScrollInfo()

	' Scrollbar visibility and scroll info are updated only when the view style reports that it
	' rebuilt the list.
	If Me.Layout.ViewStyleImpl.RecreateHeaderList(Me) Then


		Me.PositionScrollbar(True)
	End If

	regenerating = False


Catch
	' The guard is cleared on failure as well; otherwise every later call would return at the
	' first check. The exception is then rethrown.
	regenerating = False
	Throw

End Try


End If
End Sub ' RegenerateVisibleHeaders

Public Overrides Function ShouldSerialize() As Boolean
Return MyBase.ShouldSerialize()
End Function

Public Overrides Sub Reset()
MyBase.Reset()
End Sub

''' <summary>
''' Region height less the horizontal scrollbar when this region shows one, never below 0. The row
''' region argument is only validated.
''' </summary>
Public Function GetClientHeight(ByVal rsr As RowScrollRegion) As Integer
Dim rowRegion As RowScrollRegion = Nothing

' this method validates the row scroll region parameter
rowRegion = Me.Layout.ValidateRowRegionParam(rsr)

Dim clientHeight As Integer = Me.Height

' if the scroll region will have a scrollbar shown, then
' subtract the height of the scrollbar from the extent.
'
If Me.WillScrollbarBeShown() Then
clientHeight -= SystemInformation.HorizontalScrollBarHeight
End If

If clientHeight < 0 Then
clientHeight = 0
End If

Return clientHeight
End Function 'GetClientHeight

''' <summary>
''' A clone answers with its original's width. With no row region given, the grid's active one is
''' used, and if there is none an exception is thrown.
''' </summary>
Public Function GetClientWidth(ByVal rsr As RowScrollRegion) As Integer
If Me.IsClone Then
Return Me.ClonedFrom.GetClientWidth(rsr)
End If

If rsr Is Nothing Then
rsr = Me.Layout.Grid.ActiveRowScrollRegion
End If

If rsr Is Nothing Then


Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_46"))

End If

Dim clientWidth As Integer = Me.ClippedExtent

' Only the last visible column region hosts the row regions' vertical scrollbar. For example, a
' clipped extent of 300 with a 17 px scrollbar leaves 283.
If Me.IsLastVisibleRegion AndAlso rsr.WillScrollbarBeShown() Then
clientWidth -= SystemInformation.VerticalScrollBarWidth
End If

If clientWidth < 0 Then
clientWidth = 0
End If

Return clientWidth
End Function ' GetClientWidth

''' <summary>
''' Height is the grid's client area narrowed to the data area inside its borders when that element
''' exists. It depends only on the data area, so every column region reports the same height.
''' </summary>
<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public ReadOnly Property Height() As Integer
Get
'Get the client rectangle of the grid
Dim clientRect As Rectangle = Me.Layout.Grid.ClientRectangle

'Get the cached ui element
Dim element As UIElement = Me.Layout.GetUIElement(Not Me.scrolling AndAlso _
													Not Me.IsClone)
If element IsNot Nothing Then
	Dim dataAreaElement As DataAreaUIElement = _
		CType(element.GetDescendant(GetType(DataAreaUIElement)), DataAreaUIElement)
	If dataAreaElement IsNot Nothing Then
		clientRect = Rectangle.Intersect(clientRect, dataAreaElement.RectInsideBorders)
	End If
End If
Dim clientHeight As Integer = clientRect.Height


Return Math.Max(0, clientHeight)

End Get

End Property ' Height

''' <summary>
''' Width is the region's Extent. A changed value dirties the grid element and notifies; unlike
''' Position, it also notifies on a clone.
''' </summary>
<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public Property Width() As Integer
Get
Return Me.Extent
End Get

Set(ByVal Value As Integer)
If Value <> Me.Extent Then
	Me.Extent = Value

	If Not Me.Layout Is Nothing Then
		Me.Layout.DirtyGridElement(True)
	End If

	Me.NotifyPropChange(PropertyIds.Width, Nothing)
End If
End Set

End Property ' Width

<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public ReadOnly Property Left() As Integer
Get
Return Me.Origin
End Get
End Property ' Left

''' <summary>
''' Largest useful scroll position: content width minus the usable width. For example, content 1000,
''' extent 400 and a 17 px row scrollbar in the last region give 1000 - 383 = 617; content narrower
''' than the view gives 0.
''' </summary>
<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
Public ReadOnly Property Range() As Integer
Get
Dim overallColExtent As Integer

If 1 > Me.ExclusiveItems.Count Then
	overallColExtent = Me.Layout.GetOverallExtent(Me)
Else
	overallColExtent = Me.OverallWidth
End If

' If we have a vertical scrollbar shown, then make sure
' to subtract its width from the column range extent calculation
'
Dim vertSBWidth As Integer = If(Me.IsLastVisibleRegion AndAlso Me.Layout.RowScrollRegions.AreScrollbarsVisible(True), SystemInformation.VerticalScrollBarWidth, 0)

Dim rangeValue As Integer = overallColExtent - (Me.Extent - vertSBWidth)

Return Math.Max(0, rangeValue)
End Get
End Property ' Range

''' <summary>
''' Finds the element where the validated row region crosses this column region, passing both
''' regions as the match context for the descendant search.
''' </summary>
Public Function GetUIElement(ByVal rsr As RowScrollRegion) As RowColRegionIntersectionUIElement
Dim parentElem As UIElement = Me.Layout.GetUIElement(Not Me.scrolling AndAlso Not Me.IsClone)

Dim rowScrollRegion As RowScrollRegion = Nothing

' this method validates the row scroll region parameter
rowScrollRegion = Me.Layout.ValidateRowRegionParam(rsr)

Dim args() As Object = New Object(1) {}

args(0) = rowScrollRegion
args(1) = Me

Dim uiElement As RowColRegionIntersectionUIElement = _
CType(parentElem.GetDescendant(GetType(RowColRegionIntersectionUIElement), args), RowColRegionIntersectionUIElement)

Return uiElement
End Function 'GetUIElement

    'Scroll the portion of the display to the given location
    '
Public Sub Scroll(ByVal action As ColScrollAction)
If Me.IsClone Then
Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_47"))
End If

Dim scrollType As ScrollEventType = ScrollEventType.SmallDecrement

Select Case action
Case ColScrollAction.LineLeft
	scrollType = ScrollEventType.SmallDecrement

Case ColScrollAction.LineRight
	scrollType = ScrollEventType.SmallIncrement

Case ColScrollAction.PageLeft
	scrollType = ScrollEventType.LargeDecrement

Case ColScrollAction.PageRight
	scrollType = ScrollEventType.LargeIncrement

Case ColScrollAction.Left
	scrollType = ScrollEventType.First

Case ColScrollAction.Right
	scrollType = ScrollEventType.Last

Case Else
	' Any value outside the six handled actions is rejected before any scrolling happens.
	Throw New System.ComponentModel.InvalidEnumArgumentException(SR.GetString("LE_ArgumentException_48"))
End Select

Me.OnScroll(Me.ScrollBarInfo, scrollType)

' Marks the programmatic scroll as finished so it does not count as an ongoing scrollbar
' interaction.
Me.lastScrollType = ScrollEventType.EndScroll
End Sub ' Scroll

Public Sub ScrollCellIntoView(ByVal cell As UltraGridCell, ByVal rowScrollRegion As RowScrollRegion)
Me.ScrollCellIntoView(cell, rowScrollRegion, False)
End Sub ' ScrollCellIntoView

''' <summary>
''' Rejects cells from another layout and ignores hidden cells. It scrolls the row into view
''' vertically first and then the column horizontally, within this region.
''' </summary>
Public Sub ScrollCellIntoView(ByVal cell As UltraGridCell, ByVal rowScrollRegion As RowScrollRegion, ByVal leftAlign As Boolean)
If cell.Layout IsNot Me.Layout Then
Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_49"))
End If

If Not cell.Hidden Then
Dim rowRegion As RowScrollRegion = Nothing

rowRegion = Me.Layout.ValidateRowRegionParam(rowScrollRegion)

rowRegion.ScrollRowIntoView(cell.Row)
Me.ScrollColIntoView(cell.Column, leftAlign)
End If
End Sub ' ScrollCellIntoView

Public Sub ScrollColIntoView(ByVal column As UltraGridColumn)
Me.ScrollColIntoView(column, False)
End Sub	' ScrollColIntoView
''' <summary>
''' During InitializeLayout with synchronized column sizing, column widths are not settled, so a
''' left-aligned request is stored and flagged on the layout instead of being run. Requests without
''' left alignment go ahead at once.
''' </summary>
Public Sub ScrollColIntoView(ByVal column As UltraGridColumn, ByVal leftAlign As Boolean)
' While the layout is being initialized, the column sizing may not be resolved
' yet, so defer the scrolling.
'
If Me.Layout.Grid.InInitializeLayout AndAlso Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized = column.Band.AllowColSizingResolved Then
If leftAlign Then
	Me.columnToScrollIntoView = column
	Me.Layout.ScrollColIntoViewPending = True
	Return
End If
End If

Me.ScrollHeaderIntoView(column.Header, leftAlign)
End Sub ' ScrollColIntoView

Public Sub ScrollGroupIntoView(ByVal group As UltraGridGroup)
Me.ScrollGroupIntoView(group, False)
End Sub ' ScrollGroupIntoView

Public Sub ScrollGroupIntoView(ByVal group As UltraGridGroup, ByVal leftAlign As Boolean)
Me.ScrollHeaderIntoView(group.Header, leftAlign)
End Sub ' ScrollGroupIntoView

''' <summary>
''' A zero extent means the region has not been laid out yet; requesting the grid element with
''' rebuild forces the layout that sets it.
''' </summary>
Friend ReadOnly Property SafeExtent() As Integer
Get
If Me.Extent = 0 Then
	' Force a rebuild of the UIElement
	Me.Layout.GetUIElement(False, True)
End If

Return Me.Extent
End Get
End Property ' SafeExtent

''' <summary>
''' Extent cut at the data area's right edge, so a region that reaches past the visible grid reports
''' only its visible part. For example, origin 500, extent 400 and a data area right edge of 800
''' give 300.
''' </summary>
Friend ReadOnly Property ClippedExtent() As Integer
Get
Dim safeExtent As Integer = Me.SafeExtent

' Only do the clipping check if we have a (visible) scroll region
' that is wider than the grid.
'
            If safeExtent > 0 AndAlso Me.Layout.IsDisplayLayout Then
                Dim gridElement As UIElement = Me.Layout.GetUIElement(False)

	If Not gridElement Is Nothing Then
		Dim dataAreaElem As UIElement = gridElement.GetDescendant(GetType(DataAreaUIElement))

		If Not dataAreaElem Is Nothing Then
			Dim dataAreaRect As Rectangle = dataAreaElem.RectInsideBorders

			If safeExtent > dataAreaRect.Right - Me.SafeOrigin Then
				safeExtent = dataAreaRect.Right - Me.Origin
			End If
		Else
			' if we have no data area elem, the grid extent
			' is less than the splitbar, hence set the extent to 0.
			safeExtent = 0
		End If
	End If

End If

If safeExtent < 0 Then
	safeExtent = 0
End If

Return safeExtent
End Get
End Property

Friend ReadOnly Property SafeOrigin() As Integer
Get
If Me.Extent = 0 Then
	' Force a rebuild of the UIElement
	Me.Layout.GetUIElement(False, True)
End If

Return Me.Origin
End Get
End Property ' SafeOrigin

''' <summary>
''' Position within the owning collection, or -1 when the region is not in one.
''' </summary>
<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden), MergableProperty(False)> _
Public ReadOnly Property Index() As Integer
Get
If Me.collectionValue Is Nothing Then
	Return -1
Else
	Return CType(Me.collectionValue, ColScrollRegionsCollection).IndexOf(Me)
End If
End Get
End Property ' Index

''' <summary>
''' Derives scrollbar metrics from the overall width. For extent 400, a 17 px row scrollbar and
''' content 1000: visible width 383, LargeChange 344 (90 %), Maximum 344 + 617 - 1 = 960, and
''' highest position 960 - 344 + 1 = 617, which matches Range.
''' </summary>
Protected Overrides Sub ResetScrollInfo()
' Without a known content width there is nothing to compute, so the scrollbar keeps its current
' values.
If Me.overallWidthValue = 0 Then


Return

End If

' Don't reset the scroll info if the scroll bar rect has not yet been set. This means the
' col scroll region is hidden.
If Me.scrollbarRectSet = False Then
Return
End If

Dim colScrollInfoMin As Integer = 0
Dim colScrollInfoMax As Integer
Dim colScrollInfoLargeChange As Integer
Dim colScrollInfoPosition As Integer

' With no exclusive headers, the width is refreshed from the layout; with exclusive headers, the
' width AdjustExclusiveWidth built up is used.
If 1 > Me.ExclusiveItems.Count Then
Me.overallWidthValue = Me.Layout.GetOverallExtent(Me)
End If


Dim vertSBWidth As Integer = If(Me.IsLastVisibleRegion AndAlso Me.Layout.RowScrollRegions.AreScrollbarsVisible(True), SystemInformation.VerticalScrollBarWidth, 0)
Dim horzSBHeight As Integer = Me.Extent - vertSBWidth
horzSBHeight = CInt(Fix(horzSBHeight * 0.9F))
colScrollInfoLargeChange = Math.Max(1, horzSBHeight)

' First clamp: the position is limited to content width minus LargeChange. In the example, a
' position of 700 becomes 656.
colScrollInfoPosition = Math.Max(0, Math.Min(Me.Position, Me.overallWidthValue - colScrollInfoLargeChange))

' Maximum is at least the position, so the scrollbar never gets a Maximum below its Value.
colScrollInfoMax = Math.Max(colScrollInfoPosition, horzSBHeight + (Me.OverallWidth - (Me.Extent - vertSBWidth)) - 1)

' Make sure the position isn't beyond the maximum less the large change
'
If colScrollInfoPosition > 0 AndAlso colScrollInfoPosition > 1 + colScrollInfoMax - colScrollInfoLargeChange Then
colScrollInfoPosition = Math.Max(colScrollInfoMin, 1 + colScrollInfoMax - colScrollInfoLargeChange)
Me.destroyVisibleHeaders = True
End If

' A clone needs only the clamped position; the real scrollbar is updated by the original after the
' write-back.
If Me.IsClone Then
Me.positionValue = colScrollInfoPosition
Return
End If


' A disabled grid keeps its scrollbar and stored position unchanged.
If Not Me.Layout.Grid.Enabled Then
Return
End If


Me.ScrollBarInfo.Minimum = colScrollInfoMin
Me.ScrollBarInfo.Maximum = colScrollInfoMax
Me.ScrollBarInfo.LargeChange = colScrollInfoLargeChange
' Line steps use the shared per-line pixel delta.
Me.ScrollBarInfo.SmallChange = ColScrollRegion.COL_LINE_SCROLL_DELTA
Me.positionValue = colScrollInfoPosition
Me.ScrollBarInfo.Value = colScrollInfoPosition
End Sub 'ResetScrollInfo

''' <summary>
''' Hidden headers and card-view bands are ignored, and a header owned exclusively by another region
''' throws. The header's screen rect is computed and compared with the data area less the vertical
''' scrollbar. Without leftAlign, a header that is already fully visible needs no scroll; otherwise
''' the rect goes to InternalScroll, which derives the position change from it.
''' </summary>
Public Sub ScrollHeaderIntoView(ByVal header As HeaderBase, ByVal leftAlign As Boolean)
If header.Hidden OrElse header.Band.CardView Then
Return
End If

If Not header.ExclusiveColScrollRegion Is Nothing AndAlso _
Me IsNot header.ExclusiveColScrollRegion Then


Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_50"))

End If

Dim dataAreaRect As Rectangle = Nothing

Me.GetRegionRect(dataAreaRect, Me.Layout.Grid.ActiveRowScrollRegion)

' We want to make sure we're not including the vertical scrollbar
Dim clientWidth As Integer = dataAreaRect.Left + Me.GetClientWidth(Me.Layout.Grid.ActiveRowScrollRegion)
If clientWidth < dataAreaRect.Right Then
dataAreaRect.Width = clientWidth - dataAreaRect.Left
End If

Dim headerRect As Rectangle = dataAreaRect
Dim headerOrigin As Integer = 0
Dim headerExtent As Integer = 0

header.GetDimensions(PositionDimensions.InsidePreRowSelectors, Infragistics.Win.DimOriginBase.Relative, _
				 headerOrigin, headerExtent, Me)

' GetDimensions returns an origin relative to this region; adding Origin converts it to control
' coordinates like dataAreaRect.
headerOrigin += Me.Origin

headerRect.X = headerOrigin
headerRect.Width = headerExtent

If Not leftAlign Then
Dim isect As Rectangle = _
	Rectangle.Intersect(headerRect, dataAreaRect)

' Fully visible means the intersection equals the whole header rect; a partly visible header still
' scrolls.
If Not isect.IsEmpty AndAlso isect.Equals(headerRect) Then
	Return
End If
End If

Me.InternalScroll(ScrollEventType.EndScroll, 0, headerRect, leftAlign)
End Sub ' ScrollHeaderIntoView

''' <summary>
''' Scrolls horizontally so that the row band's first visible header, from its first to its last
''' visible column, is shown. Exclusive regions search their own headers; other regions search the
''' band's ordered headers that no exclusive region owns. If no header qualifies, the method returns
''' quietly.
''' </summary>
Public Sub ScrollRowIntoView(ByVal row As UltraGridRow)
Me.ScrollRowIntoView(row, Me.Layout.ActiveRowScrollRegion)

End Sub 'ScrollRowIntoView

Public Sub ScrollRowIntoView(ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion)
Dim regionRect As Rectangle = rsr.Rect

Dim elemRect As Rectangle = regionRect
Dim firstItemHeader As HeaderBase = Nothing

If Me.ExclusiveItems.Count > 0 Then
Dim e As HeadersCollection.HeaderEnumerator = Me.ExclusiveItems.GetEnumerator()

Do While (e.MoveNext())
	Dim eHdr As HeaderBase = e.Current

	If Not eHdr.Hidden AndAlso eHdr.Band Is row.Band _
												AndAlso Not eHdr.GetFirstVisibleCol(True) Is Nothing Then
		firstItemHeader = eHdr
		Exit Do
	End If
Loop
Else
Dim orderedHeaders As HeadersCollection = row.Band.OrderedHeaders

If Not orderedHeaders Is Nothing Then
	Dim e As HeadersCollection.HeaderEnumerator = orderedHeaders.GetEnumerator()

	Do While (e.MoveNext())
		Dim tempHeader As HeaderBase = e.Current

		If Not tempHeader.Hidden AndAlso tempHeader.ExclusiveColScrollRegion Is Nothing _
												AndAlso Not tempHeader.GetFirstVisibleCol(True) Is Nothing Then
			firstItemHeader = tempHeader
			Exit Do
		End If
	Loop
End If
End If

If firstItemHeader Is Nothing Then


Return

End If

Debug.Assert(firstItemHeader.Band Is row.Band, "Improper first header")

Dim origCol As UltraGridColumn = firstItemHeader.GetFirstVisibleCol(True)
If origCol Is Nothing Then


Return

End If

' The last related visible column bounds the span; when there is none, the first column alone is
' used.
Dim lastColForGroup As UltraGridColumn = origCol.Band.Header.GetRelatedVisibleCol(origCol, NavigateType.Last, True)

If lastColForGroup Is Nothing Then
lastColForGroup = origCol
End If

' Screen offsets are content origins minus Position. For example, Position 300, a first column at
' 500 and a last column at 700 with extent 100 give X 200 and width 800 - 300 - 200 = 300.
elemRect.X = origCol.Header.OverallOrigin - Me.Position
elemRect.Width = (lastColForGroup.Header.OverallOrigin + lastColForGroup.Extent) - Me.Position - elemRect.X

Dim isect As Rectangle = Rectangle.Intersect(elemRect, regionRect)

If Not isect.IsEmpty AndAlso System.Object.Equals(isect, elemRect) Then


Return

End If

Me.InternalScroll(ScrollEventType.EndScroll, 0, elemRect)
End Sub 'ScrollRowIntoView

''' <summary>
''' Scroll entry point for the scrollbar. When a cell is editing and exitEditMode is set, editing is
''' ended first. If the cell is still editing afterwards, the scrollbar's scroll is cancelled and
''' False is returned, so the view never moves away from an active editor.
''' </summary>
Friend Overloads Overrides Function OnScroll(ByVal scrollBar As Infragistics.Win.UltraWinScrollBar.ScrollBarInfo, ByVal scrollType As System.Windows.Forms.ScrollEventType, ByVal exitEditMode As Boolean, ByVal invalidateRegion As Boolean) As Boolean
If Not Me.Layout.ActiveCell Is Nothing AndAlso _
Me.Layout.ActiveCell.IsInEditMode Then
If exitEditMode Then
	Me.Layout.ActiveCell.ExitEditMode()

	If Not Me.Layout.ActiveCell Is Nothing AndAlso
			Me.Layout.ActiveCell.IsInEditMode Then
		scrollBar.CancelScroll(True)
		Return False
	End If
End If
End If

Return Me.InternalScroll(scrollType, ColScrollRegion.COL_LINE_SCROLL_DELTA)
End Function 'OnScroll

''' <summary>
''' Overloads default to an empty rect, which means scroll by event type, and to no left alignment.
''' </summary>
Friend Function InternalScroll(ByVal scrollType As ScrollEventType, ByVal lineDelta As Integer) As Boolean
Return Me.InternalScroll(scrollType, lineDelta, New Rectangle(0, 0, 0, 0))
End Function ' InternalScroll

Friend Function InternalScroll(ByVal scrollType As ScrollEventType, ByVal lineDelta As Integer, ByVal scrollIntoViewRect As Rectangle) As Boolean
Return Me.InternalScroll(scrollType, lineDelta, scrollIntoViewRect, False)
End Function ' InternalScroll

''' <summary>
''' Returns True only when the position actually changed. The clone computes the new position and
''' fires BeforeColRegionScroll. This region then resyncs its scroll info, moves or invalidates
''' pixels, dirties the data area's children, repaints, moves any edit text box, and fires
''' AfterColRegionScroll.
''' </summary>
Friend Function InternalScroll(ByVal scrollType As ScrollEventType, ByVal lineDelta As Integer, ByVal scrollIntoViewRect As Rectangle, ByVal leftAlign As Boolean) As Boolean
' While the BeforeColRegionScroll event is in progress, remember that the
' grid element must be dirtied afterwards.
'
Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
' A scroll started from inside a BeforeColRegionScroll handler cannot dirty the element at once;
' ScrollHeaders reads this flag after the event returns and dirties the element then.
If Not grid Is Nothing AndAlso Not grid.EventManager Is Nothing AndAlso _
grid.EventManager.InProgress(GridEventIds.BeforeColRegionScroll) Then

Me.dirtyGridElement = True
End If

' The starting position is kept to tell whether the clone changed anything and to get the pixel
' distance to shift.
Dim position As Integer = Me.Position

' Scrolling runs on a shallow copy, so the clone shares this region's reference fields
' but has its own visible headers collection. The clone works out the new position and
' headers, and its state is copied back only if BeforeColRegionScroll is not
' cancelled.
Dim target As ColScrollRegion = Me.Clone()

If target Is Nothing Then


Debug.Assert(False, "Clone failed for ColScrollRegion.Clone!")
Return False

Else
' The scrolling flag changes how Height and GetUIElement request the grid element.
' regeneratedDuringScrolling starts False so the clone can tell whether this region rebuilt its
' headers while the event ran.
Me.regeneratedDuringScrolling = False
Me.scrolling = True
End If


Dim control As Control = If(Me.Layout Is Nothing OrElse Me.Layout.Grid Is Nothing, Nothing, Me.Layout.Grid.ControlForGridDisplay)

If Not control Is Nothing AndAlso control.Created Then
' Make sure any pending painting is completed before the scroll is executed.
control.Update()
End If


' The clone writes any accepted position, width and header list straight back into this region's
' fields.
target.ScrollHeaders(scrollType, lineDelta, scrollIntoViewRect, leftAlign)

Me.scrolling = False
Me.regeneratedDuringScrolling = False

' A cancelled scroll or one that changes nothing leaves Position equal to the start; nothing is
' repainted and no After event fires.
If position = Me.Position Then

' set this instance of the ColScrollRegion object
Me.lastScrollType = scrollType
Return False
End If


' Brings the real scrollbar in line with the position the clone wrote back.
Me.ResetScrollInfo()

' While the grid is updating, all state still changes, but no painting or invalidation is done.
Dim scrollbarsSuppressed As Boolean = Not Me.Layout Is Nothing AndAlso Not Me.Layout.Grid Is Nothing AndAlso Me.Layout.Grid.IsUpdating

If Not scrollbarsSuppressed AndAlso Not control Is Nothing AndAlso control.Created Then
' Make sure any pending painting is completed before the scroll is executed.
control.Update()
End If

If Not control Is Nothing AndAlso control.Created Then
' Perform any necessary painting after running the scroll
Dim gridControl As Control = Me.Layout.Grid.ControlForGridDisplay
Dim client As Rectangle = New Rectangle(0, 0, 0, 0)

' The area over the scrollbar of the last visible region is not part
' of the scrolled area; it is invalidated next.
Me.GetRegionRect(client, Nothing, False, True)

Dim lastView As ColScrollRegionsCollection = Me.Layout.ColScrollRegions
Dim lastRowScrollRegions As RowScrollRegionsCollection = Me.Layout.RowScrollRegions

If lastView IsNot Nothing AndAlso lastRowScrollRegions IsNot Nothing Then
	' Only the last region sits next to the row scrollbars. If any row region shows a scrollbar,
	' the moved area is narrowed to leave it out. Row regions without one get that right strip
	' invalidated instead, because it holds content.
	If Me.IsLastVisibleRegion Then
		Dim lastInvalidateRect As Rectangle = client
                    lastInvalidateRect.X = client.Right - SystemInformation.VerticalScrollBarWidth

		' Only invalidate the scroll bar area of rows that are not scrolling the scroll bar with them.
		For Each rowRegion As RowScrollRegion In lastRowScrollRegions
			If rowRegion.WillScrollbarBeShown() Then
				client.Width = lastInvalidateRect.Left - client.Left
			Else
				lastInvalidateRect.Y = rowRegion.Origin
				lastInvalidateRect.Height = rowRegion.Extent

				If Not scrollbarsSuppressed Then
					gridControl.Invalidate(lastInvalidateRect, False)
				End If
			End If
		Next
	End If
End If


Dim scrollFlags As Short = 0

Dim scrollRect As Rectangle = client
' Positive when the position decreased (scrolling left) and negative when it increased. Going from
' 300 to 340 gives -40, so the source rect starts 40 px further right and is 40 px narrower.
Dim scrollDistance As Integer = (position - Me.Position)

If scrollDistance < 0 Then

	' Scrolling right ==> move scroll area left
	scrollRect.X -= scrollDistance
	scrollRect.Width += scrollDistance
Else

	' Scrolling left ==> move scroll area right
	scrollRect.Width -= scrollDistance
End If

scrollRect = Rectangle.Intersect(scrollRect, client)
' Pixels are copied only when the background moves with the content and no cards are in view;
' otherwise the whole client area is repainted.
Dim bgScrollable As Boolean = Me.Layout.IsBackgroundScrollable(False)

' Make sure cards are not in view.
'
If bgScrollable AndAlso Not scrollRect.IsEmpty AndAlso Not Me.Layout.RowScrollRegions.AreCardsInView Then
	' Scroll the area of the control and leave an area on the left/right
	' that wasn't scrolled yet, which is then invalidated.
	Dim shiftRect As Rectangle = scrollRect

	' The inverse of the shift rectangle is the part of the control
	' that is not covered by the shifted area.
	Dim shiftRectInverse As Rectangle = scrollRect ' cloned and modified below

	' shiftRect is where the surviving pixels land and the inverse is the strip they uncover. In a
	' 0..400 client with distance -40, pixels 40..400 move to 0..360 and 360..400 is invalidated;
	' with +40, 0..360 moves to 40..400 and 0..40 is invalidated.
	shiftRect.Offset(scrollDistance, 0)
	If scrollDistance < 0 Then
		Dim oldX As Integer = shiftRectInverse.X
		shiftRectInverse.X = shiftRect.Right
		shiftRectInverse.Width -= shiftRectInverse.X - oldX
	Else
		shiftRectInverse.Width = shiftRect.Left - shiftRectInverse.Left
	End If
	shiftRect = Rectangle.Intersect(shiftRect, client)

	' An empty shift means the distance is at least the region width; nothing survives, so the
	' client area is invalidated and the cached scroll origin reset.
	If Not shiftRect.IsEmpty Then

		shiftRectInverse = Rectangle.Intersect(shiftRectInverse, client)

		' The cached scroll origin moves by the same distance as the pixels.
		Me.cachedScrollOriginValue -= scrollDistance
		Dim invalidRect As Rectangle = Rectangle.Empty

		If Not scrollbarsSuppressed Then

			' Pending paints must finish before the copy, or stale pixels would be moved.
			gridControl.Update()

			' The grid control uses its own scroll routine; any other display control uses
			' DrawUtility with the same arguments.
			If TypeOf gridControl Is UltraGridBase Then
				CType(gridControl, UltraGridBase).InternalScrollControl(scrollDistance, 0, client, _
						shiftRect, invalidRect, False, True, True, scrollFlags)
			Else
				DrawUtility.ScrollControl(gridControl, scrollDistance, 0, client, _
									shiftRect, invalidRect, False, True, True, scrollFlags)

			End If

			' The inverse of the scroll rect is invalidated so that
			' the correct area is painted.
			gridControl.Invalidate(shiftRectInverse, False)

		End If

	Else
		' the shift distance is >= the region width, invalidate the entire region
		Me.cachedScrollOriginValue = ScrollRegionBase.SCROLL_ORIGIN_BASE

		If Not scrollbarsSuppressed Then
			' Invalidate does NOT require Update.
			gridControl.Invalidate(client, False)
		End If
	End If
Else
	Me.cachedScrollOriginValue = ScrollRegionBase.SCROLL_ORIGIN_BASE

	If Not scrollbarsSuppressed Then
		' Invalidate does NOT require Update.
		gridControl.Invalidate(client, False)
	End If
End If

' The data area's children are dirtied so their positions are recomputed for the new scroll
' offset.
Dim dataAreaElem As UIElement = Me.Layout.UIElement.GetDescendant(GetType(DataAreaUIElement))

If Not dataAreaElem Is Nothing Then
	dataAreaElem.DirtyChildElements(False)
End If

If Not scrollbarsSuppressed Then


	' Sets the flag while the columns are being scrolled
	Me.Layout.ScrollingColumns = True

	' Paints synchronously while the layout knows columns are scrolling.
	gridControl.Update()

	' Resets the flag.
	Me.Layout.ScrollingColumns = False

End If

' ... reposition the active cell edit text box control if scrolling.
Dim activeCell As UltraGridCell = Me.Layout.CellInEditMode

' The edit text box is placed over the cell's new position; any exception while doing so is caught
' and ignored.
If Not activeCell Is Nothing Then
	Try
                    activeCell.RepositionTextBoxCtl()
	Catch

	End Try
End If

End If

' set this instance of the ColScrollRegion object
Me.lastScrollType = scrollType

        ' The After event fires only for a scroll that really moved, and only on an UltraGrid.
        If (Not grid Is Nothing) Then
            grid.FireEvent(Infragistics.Win.UltraWinGrid.GridEventIds.AfterColRegionScroll, New ColScrollRegionEventArgs(Me))
        End If

        Return True
End Function 'InternalScroll 

''' <summary>
''' Runs on the clone. It works out the new position from a rect to bring into view or from the
''' scrollbar event, clamps it, rebuilds the clone's headers and fires BeforeColRegionScroll with
''' the clone and the original. Unless the event is cancelled, it copies position, width and header
''' list back to the original.
''' </summary>
Friend Sub ScrollHeaders(ByVal scrollType As ScrollEventType, ByVal lineDelta As Integer, ByVal scrollIntoViewRect As Rectangle, ByVal leftAlign As Boolean)
If Me.ClonedFrom Is Nothing Then


Return

End If

Dim csr As ColScrollRegion = Me.ClonedFrom
Dim clientWidth, scrollLimit, rangePosn As Integer


' A non-empty rect means scroll-into-view; the event type is then ignored.
If Not scrollIntoViewRect.IsEmpty Then
Dim dataAreaRect As New Rectangle(0, 0, 0, 0)
Dim relScrollPos As Integer = 0

Me.GetRegionRect(dataAreaRect, Me.Layout.Grid.ActiveRowScrollRegion, _
	(Not scrollIntoViewRect.IsEmpty))

' We don't want to include the vertical scrollbar area because this means that some
' of the Header cannot be seen when scrolled all the way.
clientWidth = dataAreaRect.Left + Me.GetClientWidth(Me.Layout.Grid.ActiveRowScrollRegion)
If clientWidth < dataAreaRect.Right Then
	dataAreaRect.Width = clientWidth - dataAreaRect.Left
End If

' Left alignment moves the rect's left edge to the data area's left edge.
If leftAlign Then
	relScrollPos = scrollIntoViewRect.Left - dataAreaRect.Left
Else
	' Scroll the minimum needed to show the header fully.
	'
	' If the right side of the header rect is greater than
	' the data area width then we must scroll over the entire
	' width.
	'
	If scrollIntoViewRect.Right > dataAreaRect.Right Then
		relScrollPos = scrollIntoViewRect.Right - dataAreaRect.Right
	End If

	If scrollIntoViewRect.Left < dataAreaRect.Left + relScrollPos Then
		' by default scroll the minimum
		relScrollPos = scrollIntoViewRect.Left - dataAreaRect.Left
	End If
End If

' Result clamped to 0..Range, so a request past the content end stops at the last scrollable
' pixel.
Me.Position = Math.Max(0, Me.Position + relScrollPos)

scrollLimit = Me.Range
Me.Position = Math.Min(Me.Position, scrollLimit)
Else
' Highest reachable position, for example 960 + 1 - 344 = 617.
rangePosn = 1 + Me.ScrollBarInfo.Maximum - _
	Me.ScrollBarInfo.LargeChange

Select Case scrollType
	Case ScrollEventType.LargeDecrement
		Me.Position = Math.Max(0, Me.Position - Me.ScrollBarInfo.LargeChange)

	Case ScrollEventType.LargeIncrement
		Me.Position = Math.Min(rangePosn, Me.Position + Me.ScrollBarInfo.LargeChange)

	Case ScrollEventType.SmallDecrement
		Me.Position = Math.Max(0, Me.Position - lineDelta)

	Case ScrollEventType.SmallIncrement
		Me.Position = Math.Min(rangePosn, Me.Position + lineDelta)

	Case ScrollEventType.First
		Me.Position = 0

	Case ScrollEventType.Last
		Me.Position = rangePosn

	' For thumb events the scrollbar already holds the new value.
	Case ScrollEventType.ThumbPosition, ScrollEventType.ThumbTrack
		Me.Position = Me.ScrollBarInfo.Value

	' EndScroll only ends an interaction; nothing is copied back, so the caller sees no change.
	Case ScrollEventType.EndScroll
		Return

End Select
End If


Me.ResetScrollInfo()


If csr.Position = Me.Position Then
csr.lastScrollType = scrollType
End If


' The clone's own list is rebuilt for the new position.
Me.destroyVisibleHeaders = True
Me.RegenerateVisibleHeaders()

Dim grid As UltraGridBase = Me.Layout.Grid


If Not grid Is Nothing Then
Dim initialPosition As Integer = Me.Position

' Handlers receive both the clone and the original and may change the clone's position or cancel.
Dim e As New BeforeColRegionScrollEventArgs(Me, Me.ClonedFrom)

grid.FireBeforeColRegionScroll(e)

Dim cancelFlag As Boolean = e.Cancel


' The grid element is dirtied here rather than during the
' BeforeColRegionScroll event.
'
If Me.ClonedFrom.dirtyGridElement Then
	Me.Layout.DirtyGridElement()
	Me.dirtyGridElement = False
End If


' Cancelling returns before the write-back, so the original keeps its position and headers.
If cancelFlag Then
	Return
End If


' If the original rebuilt its headers while the event ran, the clone rebuilds too so the list
' handed back is current; otherwise it rebuilds only when a handler moved the position.
If Me.ClonedFrom.regeneratedDuringScrolling Then
	' Note: we must set the clone's flag so that the real
	' collection will be regenerated too.
	'
	Me.SetDestroyVisibleHeaders(True)

	Me.RegenerateVisibleHeaders()
Else
	If initialPosition <> Me.Position Then
		Me.destroyVisibleHeaders = True
		Me.RegenerateVisibleHeaders()
	End If
End If
End If

' Field writes, so the original raises no Position notification. The original takes over the
' header list the clone built.
csr.positionValue = Me.Position
csr.overallWidthValue = Me.overallWidthValue
csr.visibleHeadersValue = Me.visibleHeadersValue
End Sub 'ScrollHeaders

''' <summary>
''' Overloads default to no row region, clipping to the parent, and no clipping to the data area.
''' </summary>
Private Sub GetRegionRect(ByRef regionRect As Rectangle)
Me.GetRegionRect(regionRect, Nothing, True, False)
End Sub ' GetRegionRect

Private Sub GetRegionRect(ByRef regionRect As Rectangle, ByVal rsr As RowScrollRegion)
Me.GetRegionRect(regionRect, rsr, True, False)
End Sub ' GetRegionRect

Private Sub GetRegionRect(ByRef regionRect As Rectangle, ByVal rsr As RowScrollRegion, ByVal clipToParent As Boolean)
Me.GetRegionRect(regionRect, rsr, clipToParent, False)
End Sub ' GetRegionRect

''' <summary>
''' The vertical span comes from the given row region, else the data area element, else the first to
''' last visible row regions. The horizontal span is always this region's origin and extent. The
''' rect is then optionally clipped to the data area, reduced by the scrollbars, and optionally
''' clipped to the parent.
''' </summary>
Private Sub GetRegionRect(ByRef region As Rectangle, ByVal rowRegion As RowScrollRegion, ByVal clipToParent As Boolean, ByVal clipToDataArea As Boolean)

Dim dataAreaRect As New Rectangle(0, 0, 0, 0)

Dim dataAreaElem As Infragistics.Win.UIElement = Nothing

Dim uiElem As Infragistics.Win.UIElement = Me.Layout.UIElement
If Not uiElem Is Nothing Then
dataAreaElem = uiElem.GetDescendant(GetType(DataAreaUIElement))

If Not dataAreaElem Is Nothing Then
	dataAreaRect = dataAreaElem.RectInsideBorders
End If
End If

If rowRegion IsNot Nothing Then
region.Y = rowRegion.Origin
region.Height = rowRegion.Extent
ElseIf dataAreaElem IsNot Nothing Then
region = dataAreaElem.Rect
Else
region.Y = Me.Layout.RowScrollRegions.GetNextVisibleRegion(Nothing, False).Origin
Dim lastRegion As RowScrollRegion = CType(Me.Layout.RowScrollRegions.LastVisibleRegion, RowScrollRegion)
region.Height = lastRegion.Origin + lastRegion.Extent - region.Y
End If

region.X = Me.Origin
region.Width = Me.Extent

If clipToDataArea AndAlso Not dataAreaElem Is Nothing Then
region = Rectangle.Intersect(region, dataAreaRect)
End If

' if we have a scrollbar, then we need to subtract
' from the width of the area
'
If (Not rowRegion Is Nothing) AndAlso rowRegion.WillScrollbarBeShown() Then
region.Width -= SystemInformation.VerticalScrollBarWidth
End If

' subtract for the horizontal scrollbar if it would be shown
'
If Me.WillScrollbarBeShown() Then
region.Height -= SystemInformation.HorizontalScrollBarHeight
End If

' clip the region to the parent
'
If clipToParent Then
Me.Layout.ClipToParent(region, True)
End If
End Sub ' GetRegionRect

''' <summary>
''' Fires AfterColRegionSize when the clipped extent differs from the last reported one. A call made
''' during that event only sets eventInterrupted; after the event, that flag causes the grid element
''' to be dirtied so the nested change is still laid out.
''' </summary>
Friend Overrides Sub CheckIfSizeChanged()
        Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        If (grid Is Nothing) Then
            Return
        End If


If grid.IsEventInProgress(GridEventIds.AfterColRegionSize) Then
Me.eventInterrupted = True
Return
End If


        ' Size changes are not reported while the grid is invisible, the region is hidden, or the
        ' grid has not drawn for the first time.
        If (grid.Visible = False OrElse Me.Hidden OrElse grid.FirstDraw) Then
            Return
        End If

        Dim e As Integer = Me.ClippedExtent

        If (e = Me.extentLastResize) Then
            Return
        End If

        Me.extentLastResize = e
        Dim args As New ColScrollRegionEventArgs(Me)

grid.FireEvent(GridEventIds.AfterColRegionSize, args)


If Me.eventInterrupted Then
Me.Layout.DirtyGridElement(False, True)
End If
End Sub 'CheckIfSizeChanged


''' <summary>
''' With exclusive headers and multi-row tiers, a band starts at its first header's cached origin
''' or, if it has none, right after its parent band. For example, a parent at 0 with extent 250 puts
''' the child at 250; a root band starts at 0.
''' </summary>
Friend Function GetBandOrigin(ByVal band As UltraGridBand) As Integer
If False = Me.HasExclusiveItems Then
Return band.GetOrigin()
End If

If Not Me.Layout.ViewStyleImpl.HasMultiRowTiers Then
Return band.GetOrigin()
End If

' GetBandExtent fills lastBandOrigin and originCached for the band, so it must run before they are
' read.
If Not Me.lastBand Is band Then
Me.GetBandExtent(band)
End If

If Me.originCached Then
Return Me.lastBandOrigin
End If


If Not band.ParentBand Is Nothing Then
Return GetBandOrigin(band.ParentBand) + GetBandExtent(band.ParentBand)
End If


Return 0


End Function ' GetBandOrigin

''' <summary>
''' Without exclusive headers the band reports its own extent. Otherwise it sums the pre-row area
''' and row selector with each visible exclusive header of the band, less that header's own row
''' selector. With pre-row 20, selector 15 and headers of 100 and 80 (15 of selector each): 35 + 85
''' + 65 = 185.
''' </summary>
Friend Function GetBandExtent(ByVal band As UltraGridBand) As Integer
If False = Me.HasExclusiveItems Then
Return band.GetExtent()
End If

If Me.lastBand Is band Then
Return Me.lastBandExtent
End If

' Only one band is cached at a time; asking for another band recomputes and replaces the cache.
Me.lastBand = band

Me.lastBandExtent = band.PreRowAreaExtent + band.RowSelectorExtent
Me.lastBandOrigin = 0
Me.originCached = False


Dim header As HeaderBase

For i As Integer = 0 To Me.ExclusiveItems.Count - 1

header = Me.ExclusiveItems(i)

If Not header.Hidden AndAlso header.Band Is band Then
	If Not Me.originCached Then
		Me.originCached = True
		' get band origin from the first in band header
		Me.lastBandOrigin = header.OverallOrigin - header.Band.PreRowAreaExtent
	End If

	Me.lastBandExtent += header.Extent - header.RowSelectorExtent
End If

Next i


Return Me.lastBandExtent


End Function 'GetBandExtent


#End Region ' _General_

#Region "Splitting"

    Public Function Split() As ColScrollRegion
        Return Me.Split(0)
    End Function ' Split

    ''' <summary>
    ''' Checks run in order: the grid must be an UltraGrid, sizing not Fixed, the region not a
    ''' clone, the extent not negative, and the region count below MaxColScrollRegions when that
    ''' limit is positive.
    ''' </summary>
    Public Function Split(ByVal extent As Integer) As ColScrollRegion
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
        If grid Is Nothing Then


            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_51"))

        End If


        If Me.SizingMode = Infragistics.Win.UltraWinGrid.SizingMode.Fixed Then


            Throw New NotSupportedException(SR.GetString("LE_NotSupportedException_52"))

        End If

        If Not Me.ClonedFrom Is Nothing Then


            Throw New ArgumentException(SR.GetString("LE_ArgumentException_53"))

        End If


        If extent < 0 Then


            Throw New ArgumentOutOfRangeException(SR.GetString("LE_ArgumentOutOfRangeException_54"))

        End If


        If (Me.Layout.MaxColScrollRegions > 0) AndAlso Me.Layout.ColScrollRegions.Count >= Me.Layout.MaxColScrollRegions Then
            Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_55"))
        End If

        ' ensure that the layout is dirtied and the UIElement
        ' is re-generated before working with pixels
        Me.Layout.GetUIElement(True, True)

        Dim clippedExtent As Integer = Me.ClippedExtent
        Dim newExtent As Integer = extent
        Dim scrollSplitBarExtent As Integer = Me.Layout.SplitterBarWidth

        ' A nonzero request must leave room for the new region plus a splitter bar.
        If Not extent <= 0 AndAlso
            clippedExtent < newExtent + scrollSplitBarExtent Then


            Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_56"))

        End If

        Dim oldExtent As Integer

        ' An extent of 0, or one that would leave no more than a splitter bar, halves the region.
        ' For example, a clipped width of 600 with a 6 px bar keeps (600 - 6) \ 2 = 297 here and
        ' gives the new region 600 - 303 = 297. Otherwise this region keeps 600 - 200 - 6 = 394
        ' when the extent is 200.
        If Not (newExtent <= 0 OrElse clippedExtent - newExtent <= scrollSplitBarExtent) Then
            If newExtent < clippedExtent Then
                ' shrink this region by the amount needed to fit the new region
                ' into the current one
                clippedExtent -= newExtent + scrollSplitBarExtent
            Else


                Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_56"))

            End If
        Else

            ' otherwise we are going to split up the existing member evenly
            oldExtent = clippedExtent

            clippedExtent = (clippedExtent - scrollSplitBarExtent) \ 2

            newExtent = oldExtent - (clippedExtent + scrollSplitBarExtent)
        End If


        ' Both parts must end up wider than zero.
        If Not (clippedExtent > 0 AndAlso newExtent > 0) Then


            Throw New InvalidOperationException(SR.GetString("LE_InvalidOperationException_57"))

        End If

        ' save the index of this col scroll region
        Dim index As Integer = Me.Index

        ' create a new scroll region
        Dim newScrReg As New ColScrollRegion(CType(collectionValue, ColScrollRegionsCollection))

        ' initialize the scroll region
        newScrReg.SetOriginAndExtent(Me.Origin, newExtent)

' Cancelling returns Nothing and leaves this region unchanged; the new region is never inserted.
If Not Me.Layout.Grid Is Nothing Then
Dim e As New BeforeColRegionSplitEventArgs(Me, newScrReg)

grid.FireEvent(GridEventIds.BeforeColRegionSplit, e)
If e.Cancel Then
	Return Nothing
End If
End If

' set this instance of the ColScrollRegion object and move
' the left edge over by the amount needed to fit the new region
' into the current one
Me.SetOriginAndExtent(Me.Origin + newExtent + scrollSplitBarExtent, clippedExtent)

' Inserting at this region's old index places the new region before it, matching its left
' position.
Me.Layout.ColScrollRegions.InternalInsert(newScrReg, index)

Me.Layout.DirtyGridElement()

' notify the property change of the Collection
Me.NotifyPropChange(PropertyIds.Width)

Return newScrReg
    End Function ' Split

#End Region ' Splitting

#Region "_Exclusive_"


' Obsolete
Friend ReadOnly Property HorizontalAdjustment() As Integer
Get
Debug.Assert(False)
Return Me.Origin - Me.Position
End Get
End Property

    ''' <summary>
    ''' Never shown with auto-fit columns, no bands, or a card-view root band. For ShowIfNeeded in
    ''' the last region with extent 400 and a 17 px scrollbar, content of 390 shows a scrollbar only
    ''' when row scrollbars are visible or assumed: 390 &gt; 383 then, while 390 &gt; 400 is False
    ''' otherwise.
    ''' </summary>
    Friend Overrides Function WillScrollbarBeShown(ByVal assumeRowScrollbarsVisible As Boolean) As Boolean
        Dim willShowHorizontalScrollbar As Boolean = True

        If Me.Layout.AutoFitColumns OrElse
            1 > Me.Layout.Bands.Count OrElse
            Me.Layout.Bands(0).CardView Then
            Return False
        End If

        Select Case Me.ScrollbarResolved

            Case Infragistics.Win.UltraWinGrid.Scrollbar.Show
                willShowHorizontalScrollbar = True

            Case Infragistics.Win.UltraWinGrid.Scrollbar.ShowIfNeeded
                Dim scrollbarWidth As Integer
                Dim extentBasting As Integer
                Dim columnRange As Integer

                ' Resolve the show scrollbar setting based on 
                ' whether the column scroll region can show its
                ' data range within its extent
                '
                scrollbarWidth = SystemInformation.VerticalScrollBarWidth
                extentBasting = 0

                If 1 > Me.ExclusiveItems.Count Then


                    columnRange = Me.Layout.GetOverallExtent(Me)


                    Debug.Assert((columnRange = Me.Layout.GetOverallExtent(Me)) OrElse Me.Layout.AutoFitColumns, "[LAYOUT]: Rows must be sorted before calling XXX.")
                Else
                    columnRange = Me.OverallWidth
                End If

                If columnRange > Me.Extent - scrollbarWidth AndAlso Me.IsLastVisibleRegion Then
                    ' Only add adjustment for the vertical scrollbar if
                    ' it will be shown.
                    '
                    If (assumeRowScrollbarsVisible OrElse
                            Me.Layout.RowScrollRegions.AreScrollbarsVisible(True)) Then
                        extentBasting = scrollbarWidth
                    End If
                End If

                willShowHorizontalScrollbar = columnRange > Me.Extent - extentBasting


            Case Infragistics.Win.UltraWinGrid.Scrollbar.Hide
                willShowHorizontalScrollbar = False
            Case Else
        End Select

        Return willShowHorizontalScrollbar
    End Function 'WillScrollbarBeShown

''' <summary>
''' Skipped while the thumb is being dragged or before the scrollbar rect is set. A clone forwards
''' to its original. Otherwise the scrollbar is shown or hidden assuming row scrollbars are visible;
''' a hidden region never shows one.
''' </summary>
Friend Overrides Sub PositionScrollbar(ByVal resetScrollInfo As Boolean)
        If Not Me.scrollBarInfoValue Is Nothing AndAlso scrollBarInfoValue.IsThumbInDrag Then


            Return

        ElseIf Not Me.scrollbarRectSet Then


            Return

        End If


        If Me.IsClone Then
            Me.ClonedFrom.PositionScrollbar(resetScrollInfo)
            Return
        End If

        Me.scrollbarPositionDirty = False

        ' Resolve the show scrollbar setting.
        Dim showSB As Boolean = (Not Me.Hidden AndAlso Me.WillScrollbarBeShown(True))

        Me.ShowScrollbar(showSB, resetScrollInfo)
    End Sub ' PositionScrollbar

''' <summary>
''' Reapplies view-style exclusive metrics to every visible exclusive header in order, chaining each
''' header as the prior of the next, as AdjustExclusiveWidth does.
''' </summary>
Friend Sub AdjustWidthDuringColSynch(ByVal headerParam As HeaderBase, ByVal adjustment As Integer)
Dim innerVisHdr As HeaderBase
Dim priorHeader As HeaderBase = Nothing
Dim viewStyle As ViewStyleBase = Me.Layout.ViewStyleImpl

For i As Integer = 0 To Me.ExclusiveItems.Count - 1
innerVisHdr = Me.ExclusiveItems(i)

If Not innerVisHdr.Hidden Then
	viewStyle.AdjustExclusiveMetrics(Me, innerVisHdr, priorHeader)
	priorHeader = innerVisHdr
End If
Next i
End Sub 'AdjustWidthDuringColSynch

''' <summary>
''' Picks the visible header in the last grid item's band that a drag from the pivot should extend
''' to. Pivot and current items resolve to their group header when grouped, else to their column
''' header, and a pivot in another band is dropped. A header under point.X is returned at once;
''' otherwise the search may stop at a header on the far side of the pivot, or falls back to the
''' header of the current item.
''' </summary>
Friend Function GetNearestSameBandHeader(ByVal point As Point, ByVal lastGridItem As GridItemBase) As VisibleHeader

Dim region As New Rectangle(0, 0, 0, 0)

Me.GetRegionRect(region)


        ' Get the last grid item's band. This space is under consideration.
Dim scopeBand As UltraGridBand = lastGridItem.Band
Dim lastGridItemType As Type = lastGridItem.GetType()


Dim pivotPriorHdr As HeaderBase = Nothing
Dim pivotCol As UltraGridColumn = Nothing
Dim pivotPriorGrp As UltraGridGroup = Nothing

Dim currentPriorHdr As HeaderBase = Nothing
Dim currentCol As UltraGridColumn = Nothing
Dim currentPriorGrp As UltraGridGroup = Nothing

If Not Me.pivotItem Is Nothing Then
' Pivot item is a group.
If lastGridItemType Is GetType(GroupHeader) AndAlso _
	Me.pivotItem.GetType() Is GetType(GroupHeader) Then

	currentPriorGrp = CType(lastGridItem, GroupHeader).Group

	If CType(Me.pivotItem, GroupHeader).IsGroup Then
		pivotPriorGrp = CType(Me.pivotItem, GroupHeader).Group
	End If

	' Pivot item is column.
ElseIf lastGridItemType Is GetType(ColumnHeader) AndAlso _
	Me.pivotItem.GetType() Is GetType(ColumnHeader) Then

	currentCol = CType(lastGridItem, ColumnHeader).Column

	If Not CType(Me.pivotItem, ColumnHeader).IsGroup Then
		pivotCol = CType(Me.pivotItem, ColumnHeader).Column
	End If

ElseIf lastGridItemType Is GetType(UltraGridCell) Then
	' This works whether the pivot item is a cell, or a column header.
	' In either case, (pivot's column != last grid item's column) indicates 
	' that user has now expanded beyond this column.
	currentCol = lastGridItem.GetColumn()
	pivotCol = Me.pivotItem.GetColumn()

End If


End If

If Not pivotCol Is Nothing Then
pivotPriorGrp = pivotCol.Group
End If


If Not currentCol Is Nothing Then
currentPriorGrp = currentCol.Group
End If


If Not pivotPriorGrp Is Nothing Then
pivotPriorHdr = pivotPriorGrp.Header
ElseIf Not pivotCol Is Nothing Then
pivotPriorHdr = pivotCol.Header
End If


If Not currentPriorGrp Is Nothing Then
currentPriorHdr = currentPriorGrp.Header
ElseIf Not currentCol Is Nothing Then
currentPriorHdr = currentCol.Header
End If


If Not pivotPriorHdr Is Nothing AndAlso _
pivotPriorHdr.Band IsNot lastGridItem.Band Then
pivotPriorHdr = Nothing
End If

' Determine the origin and extent of the pivot group or pivot
' column.
Dim pivotGroupLeft As Integer = 0
Dim pivotGroupRight As Integer = 0

If Not pivotPriorHdr Is Nothing Then
' Screen X is the header's content origin plus region origin minus scroll position; for example
' 300 + 0 - 120 = 180.
pivotGroupLeft = pivotPriorHdr.OverallOrigin + Me.Origin - Me.Position

pivotGroupRight = pivotGroupLeft + pivotPriorHdr.Extent
End If

Dim firstVisibleHdr As VisibleHeader = Nothing
Dim firstVisiblePosterior As VisibleHeader = Nothing

Dim firstVisibleHdrLeft As Integer = 0
Dim firstVisibleHdrRight As Integer = 0

' At or left of the pivot, or with no pivot, the scan runs left to right; otherwise it runs right
' to left.
Dim startPosteriorHdr As Boolean = (point.X <= pivotGroupLeft) _
OrElse pivotPriorHdr Is Nothing

' determine whether we should search forwards or backwards through the visible headers
' collection
Dim index As Integer = If(startPosteriorHdr, 0, Me.VisibleHeaders.Count - 1)

Do While index >= 0 AndAlso index < Me.VisibleHeaders.Count
Dim visHdr As VisibleHeader = Me.VisibleHeaders(index)
Dim header As HeaderBase = visHdr.Header

If Not header.Hidden AndAlso _
	header.Band Is scopeBand Then

	firstVisibleHdrLeft = header.OverallOrigin + Me.Origin - Me.Position
	firstVisibleHdrRight = firstVisibleHdrLeft + header.Extent

	' Exact point in header (not pivot).
	If point.X >= firstVisibleHdrLeft Then
		If point.X <= firstVisibleHdrRight Then
			Return visHdr
		End If

		' In the right-to-left scan, a header lying wholly left of the point but starting at or
		' past the pivot's right edge ends the search.
		If Not (pivotPriorHdr Is Nothing OrElse _
			startPosteriorHdr OrElse firstVisibleHdrLeft < pivotGroupRight) Then

			firstVisiblePosterior = visHdr

			Exit Do
		End If
	ElseIf Not pivotPriorHdr Is Nothing AndAlso _
		startPosteriorHdr AndAlso firstVisibleHdrLeft <= pivotGroupLeft Then

		firstVisiblePosterior = visHdr

		Exit Do
	End If

	If currentPriorHdr Is header Then
		firstVisibleHdr = visHdr
	End If
End If

index += If(startPosteriorHdr, 1, -1)
Loop

If firstVisiblePosterior Is Nothing Then
Return firstVisibleHdr
Else
' Otherwise, use the earliest (farthest at the left).
Return firstVisiblePosterior
End If

End Function ' GetNearestSameBandHeader


''' <summary>
''' Returns True when the mouse is horizontally outside the region and sets a timer interval that
''' shrinks as the distance grows. For example, 70 px past the left edge gives 80, and 5 px gives
''' 500.
''' </summary>
Friend Function DoesDragNeedScroll(ByVal mouseLoc As Point, ByRef timerInterval As Integer) As Boolean
Dim region As New Rectangle(0, 0, 0, 0)

Me.GetRegionRect(region, Me.Layout.Grid.ActiveRowScrollRegion)

If mouseLoc.X >= region.Left AndAlso
mouseLoc.X <= region.Right Then
Return False
End If

Dim delta As Integer

If mouseLoc.X < region.Left Then
delta = region.Left - mouseLoc.X
Else
delta = mouseLoc.X - region.Right
End If

' Set timer interval based on the distance we are from the col
' scroll region's borders.
'
If delta > 100 Then
timerInterval = 40
ElseIf delta > 80 Then
timerInterval = 65
ElseIf delta > 60 Then
timerInterval = 80
ElseIf delta > 50 Then
timerInterval = 100
ElseIf delta > 40 Then
timerInterval = 150
ElseIf delta > 20 Then
timerInterval = 200
ElseIf delta > 10 Then
timerInterval = 300
ElseIf delta > 6 Then
timerInterval = 400
Else
timerInterval = 500
End If


Return True

End Function ' DoesDragNeedScroll


''' <summary>
''' Turns the interval back into a step count (above 400: 1, above 300: 3, above 200: 5, else 8)
''' times the line delta, so an interval of 150 scrolls 80 px. The scrollbar value is clamped to
''' Minimum..Maximum - 1 before InternalScroll runs with the same delta.
''' </summary>
Friend Sub DoDragScroll(ByVal mouseLoc As Point, ByVal timerInterval As Integer)
Dim region As New Rectangle(0, 0, 0, 0)

Me.GetRegionRect(region, Me.Layout.Grid.ActiveRowScrollRegion)


Dim scrollEventCode As ScrollEventType = ScrollEventType.SmallDecrement

If mouseLoc.X < region.Left Then
scrollEventCode = ScrollEventType.SmallDecrement
ElseIf mouseLoc.X > region.Right Then
scrollEventCode = ScrollEventType.SmallIncrement
Else


Debug.Assert(False, "DoDragScroll should not have been called for this mouseLoc!")
Return

End If

' calculate a scrolling factor
'
Dim scrollDeltaFactor As Integer

If timerInterval > 400 Then
scrollDeltaFactor = 1
ElseIf timerInterval > 300 Then
scrollDeltaFactor = 3
ElseIf timerInterval > 200 Then
scrollDeltaFactor = 5
Else
scrollDeltaFactor = 8
End If

scrollDeltaFactor *= ColScrollRegion.COL_LINE_SCROLL_DELTA

' set the scroll position
'
Dim newScrollPosn As Integer = Me.ScrollBarInfo.Value

newScrollPosn += If(scrollEventCode = ScrollEventType.SmallIncrement, scrollDeltaFactor, -scrollDeltaFactor)

' we must subtract 1 from the Maximum value
'
Me.ScrollBarInfo.Value = Math.Max(Me.ScrollBarInfo.Minimum, Math.Min(Me.ScrollBarInfo.Maximum - 1, If(newScrollPosn >= 0, newScrollPosn, 0)))

' force a scroll of the portion of the display
'
Me.InternalScroll(scrollEventCode, scrollDeltaFactor)

End Sub ' DoDragScroll

#End Region ' _Exclusive_

    ''' <summary>
    ''' Pixels per line step: the scrollbar's SmallChange, the line delta used by OnScroll, and the
    ''' unit of drag-scroll speed.
    ''' </summary>
    Private Shared ReadOnly COL_LINE_SCROLL_DELTA As Integer = 10


    ''' <summary>
    ''' Lets the designer write a region as a call to the Integer extent constructor; any other
    ''' target type goes to ExpandableObjectConverter.
    ''' </summary>
    Public NotInheritable Class ColScrollRegionTypeConverter
        Inherits ExpandableObjectConverter

        Public Overrides Function CanConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal destinationType As System.Type) As Boolean

            If (destinationType Is GetType(InstanceDescriptor)) Then
                Return True
            End If

            Return MyBase.CanConvertTo(context, destinationType)
        End Function

        Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
            If destinationType Is Nothing Then
                Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_20"))
            End If

            ' Create an InstanceDescriptor if the destination type is an InstanceDescriptor
            ' and the object is serializable with code
            '
            If (destinationType Is GetType(InstanceDescriptor) AndAlso TypeOf (value) Is ColScrollRegion) Then
                Dim colScrollReg As ColScrollRegion = CType(value, ColScrollRegion)

                Dim methCol As System.Reflection.ConstructorInfo
                Dim paramTypes(0) As System.Type
                paramTypes(0) = GetType(Integer)

                ' if we have a constructor taking the extent, then we can generate code for this
                ' object
                methCol = GetType(ColScrollRegion).GetConstructor(paramTypes)

                If (methCol IsNot Nothing) Then
                    Dim paramVals(0) As Object
                    paramVals(0) = colScrollReg.Extent

                    ' Passing False marks the descriptor as incomplete, so the designer serializer
                    ' also writes the region's other properties after construction.
                    Return New InstanceDescriptor(methCol, paramVals, False)

                End If
            End If ' can be serialized

            Return MyBase.ConvertTo(context, culture, value, destinationType)
        End Function

    End Class

End Class ' ColScrollRegion

#End Region  ' ColScrollRegion Class
