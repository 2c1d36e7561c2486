Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' Everything about how a grid shows its data: bands and columns, scroll regions, special
''' boxes, value lists, appearances, the active row and cell, and the root UI element.
''' </summary>
Public Class UltraGridLayout
    Inherits SubObjectBase
    Implements IScrollableRowCountManagerOwner

#Region "Member Variables"

    ''' <summary>
    ''' The owning grid, or Nothing for a layout made with the parameterless constructor. Most
    ''' members test it before use, so a layout without a grid still answers with empty rectangles,
    ''' the first scroll region and the default font.
    ''' </summary>
    Private gridValue As UltraGridBase = Nothing
    ''' <summary>
    ''' This field and the sub-object fields below start as Nothing and are built on first read by
    ''' their public properties. The Has… properties test the fields directly, so asking whether a
    ''' part exists does not create it.
    ''' </summary>
    Private bandsValue As BandsCollection = Nothing
    Private bandsSerializerValue As BandsSerializer = Nothing
    Private overrideValue As UltraGridOverride = Nothing
    Private captionAppearanceValue As Appearance = Nothing
    Private appearancesValue As AppearancesCollection = Nothing
    Private valueListsValue As ValueListsCollection = Nothing
    Private addNewBoxValue As AddNewBox = Nothing
    Private groupByBoxValue As GroupByBox = Nothing
    Private colScrollRegionsValue As ColScrollRegionsCollection = Nothing
    Private rowScrollRegionsValue As RowScrollRegionsCollection = Nothing
    Private rowsValue As RowsCollection = Nothing
    ''' <summary>
    ''' The root element is created only by the UIElement property and only when a grid exists.
    ''' OnDispose disposes it and clears it.
    ''' </summary>
    Private uiElementValue As UltraGridUIElement = Nothing
    ''' <summary>
    ''' A cached counter of scroll positions over Rows. ListManagerUpdated and AddSerializedBand set
    ''' it to Nothing whenever the rows are rebuilt, so the next read of ScrollableRowCountManager
    ''' builds a fresh one over the new rows.
    ''' </summary>
    Private rowCountManager As ScrollableRowCountManager = Nothing

    ''' <summary>
    ''' Set only through InternalSetActiveRow and InternalSetActiveCell. The public getters drop a
    ''' stale value when it is read, not when the row or cell goes away.
    ''' </summary>
    Private activeRowValue As UltraGridRow = Nothing
    Private activeCellValue As UltraGridCell = Nothing

    Private viewStyleValue As ViewStyle = ViewStyle.MultiBand
    Private viewStyleBandValue As ViewStyleBand = ViewStyleBand.Vertical
    ''' <summary>
    ''' ViewStyleImpl compares these two snapshots with the current ViewStyle and ViewStyleBand. A
    ''' mismatch on either one makes it build a new implementation object on its next read.
    ''' </summary>
    Private viewStyleImplValue As ViewStyleBase = Nothing
    Private viewStyleImplStyle As ViewStyle
    Private viewStyleImplBand As ViewStyleBand

    Private borderStyleValue As UIElementBorderStyle = UIElementBorderStyle.Default
    Private borderStyleCaptionValue As UIElementBorderStyle = UIElementBorderStyle.Default
    Private autoFitColumnsValue As Boolean = False
    Private tabNavigationValue As TabNavigation = TabNavigation.NextCell
    Private maxColScrollRegionsValue As Integer = 10
    Private maxRowScrollRegionsValue As Integer = 10

    ''' <summary>
    ''' Editors are created on first use and then kept. hookedEditor is the one editor whose events
    ''' this layout currently handles; HookIntoEditor and UnHookFromEditor keep at most one hooked
    ''' at a time.
    ''' </summary>
    Private editorWithTextValue As EmbeddableEditorBase = Nothing
    Private checkEditorValue As EmbeddableEditorBase = Nothing
    Private checkEditorTriStateValue As EmbeddableEditorBase = Nothing
    Private hookedEditor As EmbeddableEditorBase = Nothing

    ''' <summary>
    ''' A value of -1 means the caption height is not computed yet. CachedCaptionHeight fills it in,
    ''' and every change that could alter the caption font or border sets it back to -1.
    ''' </summary>
    Private cachedCaptionHeightValue As Integer = -1
    ''' <summary>
    ''' Starts True, so the first VerifyMetrics does a full band layout even if nothing was dirtied.
    ''' </summary>
    Private metricsDirty As Boolean = True
    ''' <summary>
    ''' These counters are only ever incremented. A holder of an earlier reading can compare it with
    ''' the current value to see that the related cached data is out of date.
    ''' </summary>
    Private _cellChildElementsCacheVersion As Integer = 0
    Private _scrollRowPositionVersion As Integer = 0
    Private _scrollableRowCountVersion As Integer = 0
    Private _groupByStyleVersion As Integer = 0
    ''' <summary>
    ''' BeginDraw increments _drawSequence, and so does DirtyCachedCellAppearanceData. While
    ''' _isDrawing is set, DirtyGridElement does not invalidate the control, so changes made during
    ''' a paint do not queue another paint.
    ''' </summary>
    Private _drawSequence As Integer = 0
    Private _isDrawing As Boolean = False

    ' Edit state shared by the cells, scroll regions and the grid.
    Private _embeddableElementBeingEdited As EmbeddableUIElementBase = Nothing
    Private _editedColScrollRegion As ColScrollRegion = Nothing
    Private _editedRowScrollRegion As RowScrollRegion = Nothing
    ''' <summary>
    ''' OnEditorBeforeExitEditMode reads the first two flags. ForceExitEditOperationFlag stops a
    ''' failed commit from keeping the cell in edit mode. CancellingEditOperationFlag skips the
    ''' commit entirely.
    ''' </summary>
    Friend ForceExitEditOperationFlag As Boolean = False
    Friend CancellingEditOperationFlag As Boolean = False
    Friend DontFireCellChangeEvent As Boolean = False
    Friend DontUpdateWhenSelecting As Boolean = False
    Friend IgnoreDataSourePositionChange As Boolean = False
    Friend ScrollColIntoViewPending As Boolean = False
    Friend ScrollingColumns As Boolean = False
    ''' <summary>
    ''' Starts True. ValidateSynchronizedColLists is the only member here that clears it.
    ''' </summary>
    Friend SynchronizedColListsDirty As Boolean = True
    Friend LastAutoSizeEditEventArgs As Object = Nothing

#End Region ' Member Variables

#Region "Constructors"

    ' A layout of its own, e.g. one the designer keeps in the grid's Layouts.
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Binds the layout to a grid. Only a layout built this way can create its root element,
    ''' invalidate the control or forward editor keys.
    ''' </summary>
    Friend Sub New(ByVal grid As UltraGridBase)
        Me.gridValue = grid
    End Sub

    ''' <summary>
    ''' The editor is unhooked first, so a disposed layout gets no further key or exit events. Value
    ''' lists and the root element are disposed before the base class disposes itself.
    ''' </summary>
    Protected Overrides Sub OnDispose()
        Me.UnHookFromEditor()
        If Me.valueListsValue IsNot Nothing Then
            For Each list As ValueList In Me.valueListsValue
                list.Dispose()
            Next
        End If
        If Me.uiElementValue IsNot Nothing Then
            Me.uiElementValue.Dispose()
            Me.uiElementValue = Nothing
        End If
        MyBase.OnDispose()
    End Sub

#End Region ' Constructors

#Region "Grid and UI element"

    Public ReadOnly Property Grid() As UltraGridBase
        Get
            Return Me.gridValue
        End Get
    End Property

    ''' <summary>
    ''' True only when the grid's DisplayLayout is this very instance. A layout without a grid, or
    ''' any other layout of the same grid, returns False, and DirtyGridElement then does not
    ''' invalidate the control.
    ''' </summary>
    Friend ReadOnly Property IsDisplayLayout() As Boolean
        Get
            Return Me.gridValue IsNot Nothing AndAlso Me.gridValue.DisplayLayout Is Me
        End Get
    End Property

    ''' <summary>
    ''' Returns False for every instance of this class.
    ''' </summary>
    Friend ReadOnly Property IsPrintLayout() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Without a grid this returns Nothing, because the element cannot be built. With a grid it is
    ''' created once and reused until OnDispose.
    ''' </summary>
    Public ReadOnly Property UIElement() As UltraGridUIElement
        Get
            If Me.uiElementValue Is Nothing AndAlso Me.gridValue IsNot Nothing Then
                Me.uiElementValue = New UltraGridUIElement(Me.gridValue, Me, True)
            End If
            Return Me.uiElementValue
        End Get
    End Property

    ''' <summary>
    ''' Rectangle.Empty without a grid; otherwise the client area of the control the grid draws on.
    ''' </summary>
    Friend ReadOnly Property ClientRect() As Rectangle
        Get
            If Me.gridValue Is Nothing Then
                Return Rectangle.Empty
            End If
            Return Me.gridValue.ControlForGridDisplay.ClientRectangle
        End Get
    End Property

    ' The root element, sized to the control; verify lays its children out (force does it even
    ' when nothing was dirtied).
    Friend Function GetUIElement(ByVal verify As Boolean) As UIElement
        Return Me.GetUIElement(verify, False)
    End Function

    ''' <summary>
    ''' VerifyMetrics runs before the element is sized, so band origins are current when its
    ''' children are laid out. If the rectangle already matches and force is set, the children are
    ''' dirtied here so the verify below rebuilds them anyway. Returns Nothing when there is no
    ''' grid.
    ''' </summary>
    Friend Function GetUIElement(ByVal verify As Boolean, ByVal force As Boolean) As UIElement
        Dim element As UIElement = Me.UIElement
        If element Is Nothing Then
            Return Nothing
        End If
        Me.VerifyMetrics()
        Dim rect As Rectangle = Me.ClientRect
        If element.Rect <> rect Then
            element.Rect = rect
        ElseIf force Then
            element.DirtyChildElements()
        End If
        If verify OrElse force Then
            element.VerifyChildElements(True)
        End If
        Return element
    End Function

    ''' <summary>
    ''' Sizes the root element and lays its children out, discarding the result. This is the same as
    ''' GetUIElement(True).
    ''' </summary>
    Friend Sub EnsureUIElementRectInitialized()
        Me.GetUIElement(True)
    End Sub

    ''' <summary>
    ''' Falls back to the whole client rectangle while the root element or its data area does not
    ''' exist yet. Otherwise it uses the data area's rectangle inside its borders.
    ''' </summary>
    Friend ReadOnly Property DataArea() As Rectangle
        Get
            If Me.uiElementValue IsNot Nothing Then
                Dim dataAreaElement As UIElement = Me.uiElementValue.DataAreaElement
                If dataAreaElement IsNot Nothing Then
                    Return dataAreaElement.RectInsideBorders
                End If
            End If
            Return Me.ClientRect
        End Get
    End Property

    ''' <summary>
    ''' Changes rect in place to its intersection with the data area or the client rectangle. For
    ''' example, (0,0,500,50) clipped to a client area of (0,0,300,200) becomes (0,0,300,50). A rect
    ''' that does not overlap becomes empty.
    ''' </summary>
    Friend Sub ClipToParent(ByRef rect As Rectangle, ByVal toDataArea As Boolean)
        rect.Intersect(If(toDataArea, Me.DataArea, Me.ClientRect))
    End Sub

    ' dirtyMetrics lays bands and headers out again; dirtyCells also rebuilds cell contents.
    Friend Sub DirtyGridElement()
        Me.DirtyGridElement(True, False)
    End Sub

    Friend Sub DirtyGridElement(ByVal dirtyMetrics As Boolean)
        Me.DirtyGridElement(dirtyMetrics, False)
    End Sub

    ''' <summary>
    ''' Only flags are set here: metricsDirty waits for the next VerifyMetrics, and the cell cache
    ''' version is bumped for cell contents. The actual layout happens when GetUIElement or
    ''' GetOverallExtent next calls VerifyMetrics.
    ''' </summary>
    Friend Sub DirtyGridElement(ByVal dirtyMetrics As Boolean, ByVal dirtyCells As Boolean)
        If dirtyMetrics Then
            Me.metricsDirty = True
        End If
        If dirtyCells Then
            Me._cellChildElementsCacheVersion += 1
        End If
        If Me.uiElementValue IsNot Nothing Then
            Me.uiElementValue.DirtyChildElements()
        End If
        If Me.gridValue IsNot Nothing AndAlso Me.IsDisplayLayout AndAlso Not Me._isDrawing Then
            Me.gridValue.ControlForGridDisplay.Invalidate()
        End If
    End Sub

    ' Puts bands and headers in place again after a change of columns, widths or bands.
    Private Sub VerifyMetrics()
        ' The flag is cleared before the work. A re-entrant call from ResetBandOrigins or
        ' FitColumnsToWidth therefore returns at once instead of running the layout again.
        If Not Me.metricsDirty Then
            Return
        End If
        Me.metricsDirty = False
        Me.ResetBandOrigins()
        Me.ViewStyleImpl.FitColumnsToWidth()
        If Me.colScrollRegionsValue IsNot Nothing Then
            Me.colScrollRegionsValue.DirtyMetrics(False)
        End If
    End Sub

    ' Lays each band's headers out and places the bands as the view style asks.
    Friend Sub ResetBandOrigins()
        ' Every band resets its own headers, hidden or not. Hidden bands get no origin and never
        ' become prior, so each visible band is placed relative to the last visible band before
        ' it. When EnforceSingleFrame is set, every origin stays 0.
        Dim prior As UltraGridBand = Nothing
        For i As Integer = 0 To Me.Bands.Count - 1
            Dim band As UltraGridBand = Me.Bands(i)
            band.ResetBandOrigins(False)
            If band.HiddenResolved Then
                Continue For
            End If
            Dim origin As Integer = 0
            If Not Me.EnforceSingleFrame Then
                Me.ViewStyleImpl.AdjustBandOrigin(band, prior, origin)
            End If
            band.SetOrigin(origin)
            prior = band
        Next
    End Sub

    ''' <summary>
    ''' A band change affects both its headers and its cells, so metrics and cell caches are dirtied
    ''' together. Scroll positions are re-counted because row heights or visibility may have
    ''' changed.
    ''' </summary>
    Friend Sub OnBandChanged(ByVal band As UltraGridBand)
        Me.DirtyGridElement(True, True)
        Me.BumpScrollRowPositionVersion()
    End Sub

    ''' <summary>
    ''' There is no nesting count. One EndDraw clears _isDrawing no matter how many BeginDraw calls
    ''' came before it, but each BeginDraw still advances DrawSequence.
    ''' </summary>
    Friend Sub BeginDraw()
        Me._drawSequence += 1
        Me._isDrawing = True
    End Sub

    Friend Sub EndDraw()
        Me._isDrawing = False
    End Sub

    Friend ReadOnly Property IsDrawing() As Boolean
        Get
            Return Me._isDrawing
        End Get
    End Property

    Friend ReadOnly Property DrawSequence() As Integer
        Get
            Return Me._drawSequence
        End Get
    End Property

    ''' <summary>
    ''' Returns False for every instance of this class, so ResetBandOrigins asks the view style for
    ''' each visible band's origin.
    ''' </summary>
    Friend ReadOnly Property EnforceSingleFrame() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Function IsBackgroundScrollable(ByVal vertical As Boolean) As Boolean
        Return False
    End Function

#End Region ' Grid and UI element

#Region "Bands, rows and binding"

    Public ReadOnly Property Bands() As BandsCollection
        Get
            If Me.bandsValue Is Nothing Then
                Me.bandsValue = New BandsCollection(Me)
            End If
            Return Me.bandsValue
        End Get
    End Property

    ''' <summary>
    ''' Unlike Rows, this returns Nothing when there are no bands, and it never creates the
    ''' placeholder band.
    ''' </summary>
    Friend ReadOnly Property BandZero() As UltraGridBand
        Get
            Return If(Me.Bands.Count > 0, Me.Bands(0), Nothing)
        End Get
    End Property

    Public ReadOnly Property BandsSerializer() As BandsSerializer
        Get
            If Me.bandsSerializerValue Is Nothing Then
                Me.bandsSerializerValue = New BandsSerializer(Me)
            End If
            Return Me.bandsSerializerValue
        End Get
    End Property

    ' A band the designer wrote joins the bands right away (replacing one of the same key),
    ' so its columns can be reached before the grid is bound.
    Friend Sub AddSerializedBand(ByVal band As UltraGridBand)
        ' An empty band made only to show no rows gives way.
        If Me.Bands.Count = 1 AndAlso Me.Bands(0).Key.Length = 0 AndAlso Me.Bands(0).BindingManager Is Nothing Then
            Me.Bands.InternalClear()
            Me.rowsValue = Nothing
            Me.rowCountManager = Nothing
        End If
        ' Replacing by key keeps the band order. For bands [A, B, C] and a new B', the collection
        ' is cleared and refilled from the array as [A, B', C]. A new key is appended at the end.
        Dim existing As Integer = Me.Bands.IndexOf(band.Key)
        If existing >= 0 Then
            Dim all As Object() = Me.Bands.All
            all(existing) = band
            Me.Bands.InternalClear()
            For Each b As UltraGridBand In all
                Me.Bands.InternalAdd(b)
            Next
        Else
            Me.Bands.InternalAdd(band)
        End If
        ' The band is attached to this layout and subscribed before the grid is dirtied, so its
        ' first layout already sees its settings.
        band.InitLayout(Me)
        AddHandler band.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        Me.DirtyGridElement()
    End Sub

    ' Rebuilds the bands and rows from the list the binding manager serves. Bands of the same
    ' key from before (or from the designer) are reused with their settings.
    Friend Sub ListManagerUpdated(ByVal bindingManager As BindingManagerBase, ByVal dataMember As String)
        ' The current bands are copied before the collection is cleared. That copy is the only way
        ' the settings of bands with a matching key can be carried into the new binding.
        Dim oldBands() As UltraGridBand = Nothing
        If Me.Bands.Count > 0 Then
            oldBands = New UltraGridBand(Me.Bands.Count - 1) {}
            Me.Bands.CopyTo(oldBands, 0)
        End If

        ' The active cell leaves edit mode, and the active row and cell are cleared, before the
        ' old rows are unbound.
        If Me.activeCellValue IsNot Nothing AndAlso Me.activeCellValue.IsInEditMode Then
            Me.activeCellValue.ExitEditMode(True, True)
        End If
        Me.activeCellValue = Nothing
        Me.activeRowValue = Nothing
        If Me.rowsValue IsNot Nothing Then
            Me.rowsValue.UnBind()
        End If
        Me.rowsValue = Nothing
        Me.Bands.InternalClear()

        ' Unbinding leaves no bands at all. The next read of Rows then creates the empty
        ' placeholder band.
        If bindingManager Is Nothing Then
            Me.rowCountManager = Nothing
            Me.DirtyGridElement(True, True)
            Return
        End If

        ' The band key is the last segment of the data member: "Customers.Orders" gives "Orders".
        ' With no data member, it is the name the typed list reports, or an empty string when the
        ' list is not an ITypedList.
        Dim key As String = dataMember
        If String.IsNullOrEmpty(key) Then
            Dim cm As CurrencyManager = TryCast(bindingManager, CurrencyManager)
            Dim typedList As ITypedList = If(cm Is Nothing, Nothing, TryCast(cm.List, ITypedList))
            key = If(typedList Is Nothing, String.Empty, typedList.GetListName(Nothing))
        ElseIf key.IndexOf("."c) >= 0 Then
            key = key.Substring(key.LastIndexOf("."c) + 1)
        End If

        Dim band As UltraGridBand = Nothing
        If oldBands IsNot Nothing Then
            For Each old As UltraGridBand In oldBands
                ' Only a former root band, with no parent, can be reused as the root. The key
                ' match ignores case, so "orders" matches "Orders".
                If old.ParentBand Is Nothing AndAlso String.Compare(old.Key, key, True) = 0 Then
                    band = old
                    Exit For
                End If
            Next
        End If
        If band Is Nothing Then
            band = New UltraGridBand(Me, key, Nothing, Nothing)
            AddHandler band.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        Else
            ' A reused band is moved back to the root and attached to this layout. A new band is
            ' subscribed to change notifications here; a reused band is not subscribed again at
            ' this point.
            band.InitParent(Nothing, Nothing)
            band.InitLayout(Me)
        End If
        Me.Bands.InternalAdd(band)
        band.InitListManager(bindingManager, dataMember, oldBands)

        ' Bands created for relations need the layout's change notifications too.
        For i As Integer = 1 To Me.Bands.Count - 1
            ' RemoveHandler does nothing for a handler that was never added, so removing first
            ' leaves every band with exactly one subscription. This holds whether the band is new
            ' or was already subscribed.
            RemoveHandler Me.Bands(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
            AddHandler Me.Bands(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
        Next

        ' The row counter is dropped, so it is rebuilt over these rows on next use.
        Me.rowsValue = New RowsCollection(band, Nothing)
        Me.rowCountManager = Nothing
        Me.rowsValue.DirtyRows()

        ' The old rows are gone, so every row scroll region loses its first row. Visible rows are
        ' rebuilt, and the group-by, row count and scroll position versions all move on.
        Me._groupByStyleVersion += 1
        Me._scrollableRowCountVersion += 1
        Me.BumpScrollRowPositionVersion()
        If Me.rowScrollRegionsValue IsNot Nothing Then
            For i As Integer = 0 To Me.rowScrollRegionsValue.Count - 1
                Me.rowScrollRegionsValue(i).SetFirstRow(Nothing, False)
            Next
            Me.rowScrollRegionsValue.DirtyAllVisibleRows()
        End If
        Me.DirtyGridElement(True, True)
    End Sub

    Public ReadOnly Property Rows() As RowsCollection
        Get
            ' Without data the rows of band zero are an empty collection.
            If Me.rowsValue Is Nothing Then
                ' This placeholder band has an empty key and no binding manager. AddSerializedBand
                ' and ListManagerUpdated both remove it once real bands arrive.
                If Me.Bands.Count = 0 Then
                    Dim band As New UltraGridBand(Me, String.Empty, Nothing, Nothing)
                    AddHandler band.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                    Me.Bands.InternalAdd(band)
                End If
                Me.rowsValue = New RowsCollection(Me.Bands(0), Nothing)
            End If
            Return Me.rowsValue
        End Get
    End Property

    Friend ReadOnly Property MaxBandDepthEnforced() As Integer
        Get
            Return UltraGridBand.MAX_BAND_DEPTH
        End Get
    End Property

    Friend ReadOnly Property InitializingAllSubItems() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The layout gets notified by its override, boxes, caption appearance and bands. An override
    ''' change refreshes each band's font-dependent sizes. A box or caption change drops the cached
    ''' caption height. Every change then dirties layout and cells and is passed up as an Appearance
    ''' change.
    ''' </summary>
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        If propChange.Source Is Me.overrideValue Then
            For i As Integer = 0 To Me.Bands.Count - 1
                Me.Bands(i).OnBaseFontChanged()
            Next
        End If
        If propChange.Source Is Me.groupByBoxValue OrElse propChange.Source Is Me.addNewBoxValue OrElse propChange.Source Is Me.captionAppearanceValue Then
            Me.cachedCaptionHeightValue = -1
        End If
        Me.DirtyGridElement(True, True)
        Me.NotifyPropChange(PropertyIds.Appearance, propChange)
    End Sub

#End Region ' Bands, rows and binding

#Region "Scrollable row count"

    ''' <summary>
    ''' Built on first use, with this layout as owner and the root rows as its children. It is
    ''' implemented privately, so other code reaches it through the interface or through
    ''' RowScrollRange and GetRowAtScrollPos.
    ''' </summary>
    Private ReadOnly Property ScrollableRowCountManager() As ScrollableRowCountManager Implements IScrollableRowCountManagerOwner.ScrollableRowCountManager
        Get
            If Me.rowCountManager Is Nothing Then
                Me.rowCountManager = New ScrollableRowCountManager(Nothing, Me, True)
                Me.rowCountManager.SetChildScrollableRowCountManagers(Me.Rows)
            End If
            Return Me.rowCountManager
        End Get
    End Property

    Private ReadOnly Property CanScrollChildRows() As Boolean Implements IScrollableRowCountManagerOwner.CanScrollChildRows
        Get
            Return True
        End Get
    End Property

    Private ReadOnly Property OwnerLayout() As UltraGridLayout Implements IScrollableRowCountManagerOwner.Layout
        Get
            Return Me
        End Get
    End Property

    ''' <summary>
    ''' The row counter calls back here when its counts change, which moves the scroll position
    ''' version on.
    ''' </summary>
    Private Sub OnRowCountDirtied() Implements IScrollableRowCountManagerOwner.OnRowCountDirtied
        Me.BumpScrollRowPositionVersion()
    End Sub

    ' Number of scroll positions: one per visible row at any level.
    Friend ReadOnly Property RowScrollRange() As Integer
        Get
            Return Me.ScrollableRowCountManager.ScrollableRowCount
        End Get
    End Property

    ''' <summary>
    ''' A negative position gives Nothing here. Positions past the end are left to the row counter.
    ''' </summary>
    Friend Function GetRowAtScrollPos(ByVal scrollPosition As Integer) As UltraGridRow
        If scrollPosition < 0 Then
            Return Nothing
        End If
        Return Me.ScrollableRowCountManager.GetRowAtScrollPosition(scrollPosition)
    End Function

    Friend ReadOnly Property ScrollRowPositionVersion() As Integer
        Get
            Return Me._scrollRowPositionVersion
        End Get
    End Property

    Friend Sub BumpScrollRowPositionVersion()
        Me._scrollRowPositionVersion += 1
    End Sub

    Friend ReadOnly Property ScrollableRowCountVersion() As Integer
        Get
            Return Me._scrollableRowCountVersion
        End Get
    End Property

    ''' <summary>
    ''' This and RowFiltersVersion return a fixed 0, so a holder of an earlier reading never sees
    ''' them change.
    ''' </summary>
    Friend ReadOnly Property BandCardViewVersion() As Integer
        Get
            Return 0
        End Get
    End Property

    Friend ReadOnly Property GroupByStyleVersion() As Integer
        Get
            Return Me._groupByStyleVersion
        End Get
    End Property

    Friend ReadOnly Property RowFiltersVersion() As Integer
        Get
            Return 0
        End Get
    End Property

    Friend ReadOnly Property CellChildElementsCacheVersion() As Integer
        Get
            Return Me._cellChildElementsCacheVersion
        End Get
    End Property

    Friend Sub BumpCellChildElementsCacheVersion()
        Me._cellChildElementsCacheVersion += 1
    End Sub

    ' The visible row next to (or first/last of) the grid's rows, in display order.
    Friend Function GetRelatedVisibleRow(ByVal row As UltraGridRow, ByVal navigation As NavigateType, ByVal spanBands As Boolean, ByVal spanParents As Boolean, ByVal includeGroupByRows As Boolean) As UltraGridRow
        ' Examples: First or Topmost gives scroll position 0. Last gives RowScrollRange - 1, which
        ' is -1 and therefore Nothing when there are no rows. Next with no row starts at the first
        ' row. Prev, Above and any other value with no row give Nothing.
        Select Case navigation
            Case NavigateType.First, NavigateType.Topmost
                Return Me.GetRowAtScrollPos(0)
            Case NavigateType.Last, NavigateType.Bottommost
                Return Me.GetRowAtScrollPos(Me.RowScrollRange - 1)
            Case NavigateType.Next, NavigateType.Below
                If row Is Nothing Then Return Me.GetRowAtScrollPos(0)
                Return row.GetNextVisibleRow()
            Case Else
                If row Is Nothing Then Return Nothing
                Return row.GetPrevVisibleRow()
        End Select
    End Function

#End Region ' Scrollable row count

#Region "Scroll regions"

    ''' <summary>
    ''' The collection is created with one region, so index 0 exists. ActiveColScrollRegion relies
    ''' on that when there is no grid.
    ''' </summary>
    Public ReadOnly Property ColScrollRegions() As ColScrollRegionsCollection
        Get
            If Me.colScrollRegionsValue Is Nothing Then
                Me.colScrollRegionsValue = New ColScrollRegionsCollection(Me)
                Me.colScrollRegionsValue.InternalAdd(New ColScrollRegion(Me.colScrollRegionsValue))
            End If
            Return Me.colScrollRegionsValue
        End Get
    End Property

    Public ReadOnly Property RowScrollRegions() As RowScrollRegionsCollection
        Get
            If Me.rowScrollRegionsValue Is Nothing Then
                Me.rowScrollRegionsValue = New RowScrollRegionsCollection(Me)
                Me.rowScrollRegionsValue.InternalAdd(New RowScrollRegion(Me.rowScrollRegionsValue))
            End If
            Return Me.rowScrollRegionsValue
        End Get
    End Property

    ''' <summary>
    ''' With verify set, the root element is laid out first, so the regions' extents and positions
    ''' are current when they are read.
    ''' </summary>
    Friend Function GetColScrollRegions(ByVal verify As Boolean) As ColScrollRegionsCollection
        If verify Then
            Me.GetUIElement(True)
        End If
        Return Me.ColScrollRegions
    End Function

    ''' <summary>
    ''' The grid decides which region is active. A layout without a grid reports its first region.
    ''' </summary>
    Public ReadOnly Property ActiveColScrollRegion() As ColScrollRegion
        Get
            If Me.gridValue IsNot Nothing Then
                Return Me.gridValue.ActiveColScrollRegion
            End If
            Return Me.ColScrollRegions(0)
        End Get
    End Property

    Public ReadOnly Property ActiveRowScrollRegion() As RowScrollRegion
        Get
            If Me.gridValue IsNot Nothing Then
                Return Me.gridValue.ActiveRowScrollRegion
            End If
            Return Me.RowScrollRegions(0)
        End Get
    End Property

    ''' <summary>
    ''' Like GetColScrollRegions, verify lays the element out before the active region is returned.
    ''' </summary>
    Friend Function GetActiveColScrollRegion(ByVal verify As Boolean) As ColScrollRegion
        If verify Then
            Me.GetUIElement(True)
        End If
        Return Me.ActiveColScrollRegion
    End Function

    ' Nothing means the active region; a region of another layout is refused.
    Friend Function ValidateColRegionParam(ByVal csr As ColScrollRegion) As ColScrollRegion
        If csr Is Nothing Then
            Return Me.ActiveColScrollRegion
        End If
        If Not Me.ColScrollRegions.Contains(csr) Then
            Throw New ArgumentException("csr")
        End If
        Return csr
    End Function

    Friend Function ValidateRowRegionParam(ByVal rsr As RowScrollRegion) As RowScrollRegion
        If rsr Is Nothing Then
            Return Me.ActiveRowScrollRegion
        End If
        If Not Me.RowScrollRegions.Contains(rsr) Then
            Throw New ArgumentException("rsr")
        End If
        Return rsr
    End Function

    ' The width of all bands side by side, as laid out in the region.
    Friend Function GetOverallExtent(ByVal csr As ColScrollRegion) As Integer
        ' VerifyMetrics runs first so the origins are current. The extent is the furthest right
        ' edge of any visible band: with band 0 at origin 0 and width 400, and band 1 at origin 30
        ' and width 500, it is 530. With no visible bands it is 0.
        Me.VerifyMetrics()
        Dim extent As Integer = 0
        For i As Integer = 0 To Me.Bands.Count - 1
            Dim band As UltraGridBand = Me.Bands(i)
            If Not band.HiddenResolved Then
                extent = Math.Max(extent, band.GetOrigin() + band.GetExtent())
            End If
        Next
        Return extent
    End Function

    ''' <summary>
    ''' Defaults to 10. The setter stores any value without checking it or dirtying the grid.
    ''' </summary>
    Public Property MaxColScrollRegions() As Integer
        Get
            Return Me.maxColScrollRegionsValue
        End Get
        Set(ByVal value As Integer)
            Me.maxColScrollRegionsValue = value
        End Set
    End Property

    Public Property MaxRowScrollRegions() As Integer
        Get
            Return Me.maxRowScrollRegionsValue
        End Get
        Set(ByVal value As Integer)
            Me.maxRowScrollRegionsValue = value
        End Set
    End Property

    ''' <summary>
    ''' The members from here to Snaking return fixed values and have no setters.
    ''' </summary>
    Friend ReadOnly Property SplitterBarWidth() As Integer
        Get
            Return 6
        End Get
    End Property

    Friend ReadOnly Property Scrollbars() As Scrollbars
        Get
            Return Scrollbars.Automatic
        End Get
    End Property

    Friend ReadOnly Property ScrollbarsResolved() As Scrollbars
        Get
            Return Scrollbars.Automatic
        End Get
    End Property

    Friend ReadOnly Property ScrollStyle() As ScrollStyle
        Get
            Return ScrollStyle.Immediate
        End Get
    End Property

    Friend ReadOnly Property ScrollBarLook() As Object
        Get
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property PriorityScrolling() As Object
        Get
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property InterBandSpacing() As Integer
        Get
            Return 10
        End Get
    End Property

    Friend ReadOnly Property Snaking() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Only clears the dirty flag; nothing is rebuilt here.
    ''' </summary>
    Friend Sub ValidateSynchronizedColLists()
        Me.SynchronizedColListsDirty = False
    End Sub

#End Region ' Scroll regions

#Region "View style"

    Public Property ViewStyle() As ViewStyle
        Get
            Return Me.viewStyleValue
        End Get
        Set(ByVal value As ViewStyle)
            ' Setting the same value again does nothing, so no layout work or version bump
            ' happens.
            If Me.viewStyleValue <> value Then
                Me.viewStyleValue = value
                Me.OnViewStyleChanged()
            End If
        End Set
    End Property

    Public Property ViewStyleBand() As ViewStyleBand
        Get
            Return Me.viewStyleBandValue
        End Get
        Set(ByVal value As ViewStyleBand)
            If Me.viewStyleBandValue <> value Then
                Me.viewStyleBandValue = value
                Me.OnViewStyleChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The view style object is not replaced here. ViewStyleImpl rebuilds it on its next read
    ''' because its snapshot no longer matches. This method bumps the group-by and scroll versions,
    ''' rebuilds visible rows and dirties the whole element.
    ''' </summary>
    Private Sub OnViewStyleChanged()
        Me._groupByStyleVersion += 1
        Me.BumpScrollRowPositionVersion()
        If Me.rowScrollRegionsValue IsNot Nothing Then
            Me.rowScrollRegionsValue.DirtyAllVisibleRows()
        End If
        Me.DirtyGridElement(True, True)
    End Sub

    ' The view style object that lays rows and headers out for the current settings.
    Friend ReadOnly Property ViewStyleImpl() As ViewStyleBase
        Get
            ' Selection: SingleBand with OutlookGroupBy gives ViewStyleOutlookGroupBySingle, and
            ' SingleBand with anything else gives ViewStyleSingle. Any other ViewStyle with
            ' OutlookGroupBy gives ViewStyleOutlookGroupBy, with Horizontal gives
            ' ViewStyleHorizontal, and otherwise ViewStyleVertical. The defaults, MultiBand and
            ' Vertical, give ViewStyleVertical.
            If Me.viewStyleImplValue Is Nothing OrElse Me.viewStyleImplStyle <> Me.viewStyleValue OrElse Me.viewStyleImplBand <> Me.viewStyleBandValue Then
                Me.viewStyleImplStyle = Me.viewStyleValue
                Me.viewStyleImplBand = Me.viewStyleBandValue
                If Me.viewStyleValue = ViewStyle.SingleBand Then
                    If Me.viewStyleBandValue = ViewStyleBand.OutlookGroupBy Then
                        Me.viewStyleImplValue = New ViewStyleOutlookGroupBySingle(Me)
                    Else
                        Me.viewStyleImplValue = New ViewStyleSingle(Me)
                    End If
                ElseIf Me.viewStyleBandValue = ViewStyleBand.OutlookGroupBy Then
                    Me.viewStyleImplValue = New ViewStyleOutlookGroupBy(Me)
                ElseIf Me.viewStyleBandValue = ViewStyleBand.Horizontal Then
                    Me.viewStyleImplValue = New ViewStyleHorizontal(Me)
                Else
                    Me.viewStyleImplValue = New ViewStyleVertical(Me)
                End If
            End If
            Return Me.viewStyleImplValue
        End Get
    End Property

    Public Property AutoFitColumns() As Boolean
        Get
            Return Me.autoFitColumnsValue
        End Get
        Set(ByVal value As Boolean)
            ' Dirtying metrics makes the next VerifyMetrics call FitColumnsToWidth with the new
            ' setting.
            If Me.autoFitColumnsValue <> value Then
                Me.autoFitColumnsValue = value
                Me.DirtyGridElement()
            End If
        End Set
    End Property

    Public Property TabNavigation() As TabNavigation
        Get
            Return Me.tabNavigationValue
        End Get
        Set(ByVal value As TabNavigation)
            ' Stored without dirtying the grid, since it affects only navigation and not layout.
            Me.tabNavigationValue = value
        End Set
    End Property

    Friend ReadOnly Property RowConnectorStyle() As RowConnectorStyle
        Get
            Return RowConnectorStyle.Inset
        End Get
    End Property

    Friend ReadOnly Property RowConnectorColor() As Color
        Get
            Return SystemColors.ControlDark
        End Get
    End Property

#End Region ' View style

#Region "Special boxes, caption and value lists"

    Public ReadOnly Property AddNewBox() As AddNewBox
        Get
            If Me.addNewBoxValue Is Nothing Then
                ' Subscribing routes the box's changes to OnSubObjectPropChanged, which also
                ' resets the cached caption height.
                Me.addNewBoxValue = New AddNewBox(Me)
                AddHandler Me.addNewBoxValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me.addNewBoxValue
        End Get
    End Property

    ' Height of the add-new box (its prompt and buttons); nothing when it is hidden.
    Friend ReadOnly Property AddNewBoxMaxHeight() As Integer
        Get
            ' Reading this creates the add-new box if it does not exist yet, because it goes
            ' through AddNewBox.
            If Me.AddNewBox.Hidden Then
                Return 0
            End If
            Return Me.AddNewBox.IdealHeight
        End Get
    End Property

    Public ReadOnly Property GroupByBox() As GroupByBox
        Get
            If Me.groupByBoxValue Is Nothing Then
                Me.groupByBoxValue = New GroupByBox(Me)
                AddHandler Me.groupByBoxValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me.groupByBoxValue
        End Get
    End Property

    Friend ReadOnly Property HasGroupByBox() As Boolean
        Get
            ' Tests the field, so asking does not create the box.
            Return Me.groupByBoxValue IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property CaptionAppearance() As AppearanceBase
        Get
            If Me.captionAppearanceValue Is Nothing Then
                ' Subscribed so that font changes reach OnSubObjectPropChanged and reset the
                ' cached caption height.
                Me.captionAppearanceValue = New Appearance()
                AddHandler Me.captionAppearanceValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me.captionAppearanceValue
        End Get
    End Property

    ' Height of the caption area: one line of the caption font plus borders and margins.
    Friend ReadOnly Property CachedCaptionHeight() As Integer
        Get
            ' Example: with a caption font 13 pixels high and BorderStyleCaption left at Default
            ' (1 pixel per side), the height is 13 + 2 + 6 = 21. With Inset it is 13 + 4 + 6 = 23.
            ' Without a caption appearance, the grid's own font is used.
            If Me.cachedCaptionHeightValue < 0 Then
                Dim appData As New AppearanceData()
                If Me.captionAppearanceValue IsNot Nothing Then
                    Me.captionAppearanceValue.MergeData(appData, AppearancePropFlags.FontData)
                End If
                Me.cachedCaptionHeightValue = Me.CalculateFontHeight(appData) + 2 * Me.GetBorderThickness(Me.BorderStyleCaption) + 6
            End If
            Return Me.cachedCaptionHeightValue
        End Get
    End Property

    Friend Sub ClearCachedCaptionHeight()
        Me.cachedCaptionHeightValue = -1
    End Sub

    ''' <summary>
    ''' Unlike the other sub-objects, value lists get no change handler. OnDispose disposes each
    ''' list in the collection.
    ''' </summary>
    Public ReadOnly Property ValueLists() As ValueListsCollection
        Get
            If Me.valueListsValue Is Nothing Then
                Me.valueListsValue = New ValueListsCollection()
            End If
            Return Me.valueListsValue
        End Get
    End Property

    Friend ReadOnly Property HasValueLists() As Boolean
        Get
            ' False both when the collection was never created and when it is empty. Neither case
            ' creates it.
            Return Me.valueListsValue IsNot Nothing AndAlso Me.valueListsValue.Count > 0
        End Get
    End Property

    Public ReadOnly Property Appearances() As AppearancesCollection
        Get
            If Me.appearancesValue Is Nothing Then
                Me.appearancesValue = New AppearancesCollection()
            End If
            Return Me.appearancesValue
        End Get
    End Property

    Friend ReadOnly Property SizeOfImages() As Size
        Get
            Return New Size(16, 16)
        End Get
    End Property

    Friend ReadOnly Property SummaryButtonImageFromResource() As Image
        Get
            ' A Static local in an instance member is kept per layout instance. The 11 by 11
            ' bitmap is drawn once, with one bold character on a transparent background, and is
            ' returned on every later read.
            Static image As Image = Nothing
            If image Is Nothing Then
                Dim bmp As New Bitmap(11, 11)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.Transparent)
                    Using font As New Font(FontFamily.GenericSansSerif, 7.0F, FontStyle.Bold)
                        g.DrawString(ChrW(&H3A3), font, Brushes.Black, -1, -1)
                    End Using
                End Using
                image = bmp
            End If
            Return image
        End Get
    End Property

    Friend ReadOnly Property SummaryButtonImage() As Image
        Get
            Return Me.SummaryButtonImageFromResource
        End Get
    End Property

    Friend ReadOnly Property AutoSizeCursor() As Cursor
        Get
            Return Cursors.SizeWE
        End Get
    End Property

#End Region ' Special boxes, caption and value lists

#Region "Override and appearances"

    Public ReadOnly Property Override() As UltraGridOverride
        Get
            If Me.overrideValue Is Nothing Then
                ' Subscribing makes override changes refresh each band's font-dependent sizes
                ' through OnSubObjectPropChanged.
                Me.overrideValue = New UltraGridOverride()
                AddHandler Me.overrideValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me.overrideValue
        End Get
    End Property

    Friend ReadOnly Property HasOverride() As Boolean
        Get
            Return Me.overrideValue IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Without an override, appData is left unchanged. Otherwise only the properties still flagged
    ''' unresolved in the context are merged from the given override appearance.
    ''' </summary>
    Friend Sub MergeOverrideAppearances(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal index As UltraGridOverride.OverrideAppearanceIndex)
        If Me.overrideValue IsNot Nothing Then
            Me.overrideValue.MergeAppearance(index, appData, context.UnresolvedProps)
        End If
    End Sub

    ' The built-in look of the grid's parts.
    Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
        ' Returns early when every requested property has already been resolved elsewhere.
        If context.UnresolvedProps = AppearancePropFlags.None Then
            Return
        End If

        ' The type test is identity with the Type object, so only the exact types UltraGridLayout
        ' and SpecialBoxBase get these colors. Every other type gets only the vertical alignment
        ' default below.
        If context.ObjectType Is GetType(UltraGridLayout) Then
            Me.ResolveColors(appData, context, SystemColors.Window, SystemColors.ControlDark, SystemColors.WindowText, False)
        ElseIf context.ObjectType Is GetType(SpecialBoxBase) Then
            Me.ResolveColors(appData, context, SystemColors.ControlDark, SystemColors.ControlDark, SystemColors.ControlText, False)
        End If

        If (context.UnresolvedProps And AppearancePropFlags.TextVAlign) <> 0 Then
            ' The flag is cleared after setting the value so that later resolvers do not set
            ' TextVAlign again.
            appData.TextVAlign = VAlign.Middle
            context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.TextVAlign
        End If
    End Sub

    ' Fills the colors still unresolved with the given defaults.
    Friend Sub ResolveColors(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal backColor As Color, ByVal borderColor As Color, ByVal foreColor As Color, ByVal onlyIfNotSet As Boolean)
        ' Each color is set only while its flag is still unresolved. When onlyIfNotSet is True, a
        ' color already present in appData is kept and its flag stays unresolved. Both calls in
        ' ResolveAppearance pass False, so there a flagged color is overwritten.
        If (context.UnresolvedProps And AppearancePropFlags.BackColor) <> 0 AndAlso Not (onlyIfNotSet AndAlso appData.HasPropertyBeenSet(AppearancePropFlags.BackColor)) Then
            appData.BackColor = backColor
            context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.BackColor
        End If
        If (context.UnresolvedProps And AppearancePropFlags.BorderColor) <> 0 AndAlso Not (onlyIfNotSet AndAlso appData.HasPropertyBeenSet(AppearancePropFlags.BorderColor)) Then
            appData.BorderColor = borderColor
            context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.BorderColor
        End If
        If (context.UnresolvedProps And AppearancePropFlags.ForeColor) <> 0 AndAlso Not (onlyIfNotSet AndAlso appData.HasPropertyBeenSet(AppearancePropFlags.ForeColor)) Then
            appData.ForeColor = foreColor
            context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.ForeColor
        End If
    End Sub

    Friend Sub ResolvedCachedCellAppearance(ByVal row As UltraGridRow, ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags)
        ' Passes the request straight to the row with both flags False. The row fills appData and
        ' updates requestedProps.
        row.InternalResolveCellAppearance(column, appData, requestedProps, False, False)
    End Sub

    ' Cell appearances the columns cached in this paint pass are not used again.
    Friend Sub DirtyCachedCellAppearanceData()
        ' This shares its counter with BeginDraw, so DrawSequence changes on each paint and on
        ' each call here.
        Me._drawSequence += 1
    End Sub

    Friend Sub OnBaseFontChanged()
        ' The caption height is reset and band sizes are refreshed before scroll positions and
        ' visible rows are rebuilt and the whole element is dirtied.
        Me.cachedCaptionHeightValue = -1
        Me.Bands.OnBaseFontChanged()
        Me.BumpScrollRowPositionVersion()
        If Me.rowScrollRegionsValue IsNot Nothing Then
            Me.rowScrollRegionsValue.DirtyAllVisibleRows()
        End If
        Me.DirtyGridElement(True, True)
    End Sub

    Friend Shared Function DarkenColor(ByVal color As Color, ByVal amount As Integer) As Color
        ' Alpha is kept, and each channel is lowered by amount but not below 0. For example, (200,
        ' 100, 30) darkened by 50 becomes (150, 50, 0).
        Return Color.FromArgb(color.A, Math.Max(0, color.R - amount), Math.Max(0, color.G - amount), Math.Max(0, color.B - amount))
    End Function

    Friend Function CalculateFontHeight(ByVal appData As AppearanceData) As Integer
        ' The font from CreateFont is a separate object, so it is disposed as soon as its height
        ' is read.
        Using font As Font = Me.CreateFont(appData)
            Return font.Height
        End Using
    End Function

    Friend Function CalculateFontSize(ByVal appData As AppearanceData, ByVal text As String) As Size
        Using font As Font = Me.CreateFont(appData)
            ' Nothing is measured as an empty string, using GDI text measurement with the resolved
            ' font.
            Return TextRenderer.MeasureText(If(text, String.Empty), font)
        End Using
    End Function

    ' A font of the grid's font changed by the appearance's font data (a copy to dispose).
    Private Function CreateFont(ByVal appData As AppearanceData) As Font
        ' Without a grid, Control.DefaultFont is the base font. When appData has no font data, or
        ' gives back no font, the base font is cloned, so the caller's Using does not dispose the
        ' grid's own font.
        Dim baseFont As Font = If(Me.gridValue Is Nothing, Control.DefaultFont, CType(Me.gridValue, Control).Font)
        If appData.HasFontData Then
            Dim font As Font = appData.CreateFont(baseFont)
            If font IsNot Nothing Then
                Return font
            End If
        End If
        Return CType(baseFont.Clone(), Font)
    End Function

#End Region ' Override and appearances

#Region "Borders"

    Public Property BorderStyle() As UIElementBorderStyle
        Get
            Return Me.borderStyleValue
        End Get
        Set(ByVal value As UIElementBorderStyle)
            If Me.borderStyleValue <> value Then
                Me.borderStyleValue = value
                ' Border thickness changes element sizes, so layout and cells are dirtied when the
                ' style changes.
                Me.DirtyGridElement()
            End If
        End Set
    End Property

    Public Property BorderStyleCaption() As UIElementBorderStyle
        Get
            Return Me.borderStyleCaptionValue
        End Get
        Set(ByVal value As UIElementBorderStyle)
            If Me.borderStyleCaptionValue <> value Then
                Me.borderStyleCaptionValue = value
                ' The caption border's thickness is part of CachedCaptionHeight, so the cached
                ' value is discarded too.
                Me.cachedCaptionHeightValue = -1
                Me.DirtyGridElement()
            End If
        End Set
    End Property

    Friend ReadOnly Property BorderStyleResolved() As UIElementBorderStyle
        Get
            ' Default resolves to Solid; every other style is returned as set.
            Return If(Me.borderStyleValue = UIElementBorderStyle.Default, UIElementBorderStyle.Solid, Me.borderStyleValue)
        End Get
    End Property

    Friend ReadOnly Property BorderStyleHeaderDefault() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.RaisedSoft
        End Get
    End Property

    ' Pixels a border of the style takes on each side.
    Friend Function GetBorderThickness(ByVal borderStyle As UIElementBorderStyle) As Integer
        ' None is 0 pixels, Inset and Raised are 2, and every other style (including Default,
        ' Solid and RaisedSoft) is 1. For example, Raised adds 4 to a height that has a border on
        ' both sides.
        Select Case borderStyle
            Case UIElementBorderStyle.None
                Return 0
            Case UIElementBorderStyle.Inset, UIElementBorderStyle.Raised
                Return 2
            Case Else
                Return 1
        End Select
    End Function

    ' One-pixel line borders of neighbours can be drawn as one line.
    Friend Function CanMergeAdjacentBorders(ByVal borderStyle As UIElementBorderStyle) As Boolean
        ' Only Solid and Dotted merge. Default is not resolved here, so it gives False.
        Select Case borderStyle
            Case UIElementBorderStyle.Solid, UIElementBorderStyle.Dotted
                Return True
            Case Else
                Return False
        End Select
    End Function

    Friend Function CanMergeAdjacentBorders(ByVal borderStyle As UIElementBorderStyle, ByVal otherBorderStyle As UIElementBorderStyle) As Boolean
        ' Two neighbouring borders merge only when both styles can merge.
        Return Me.CanMergeAdjacentBorders(borderStyle) AndAlso Me.CanMergeAdjacentBorders(otherBorderStyle)
    End Function

#End Region ' Borders

#Region "Active row and cell"

    Public ReadOnly Property ActiveRow() As UltraGridRow
        Get
            ' A row that was disposed, or is no longer valid, is forgotten when it is read. A row
            ' removed after being set therefore stops being reported without any explicit
            ' clearing.
            If Me.activeRowValue IsNot Nothing AndAlso (Me.activeRowValue.Disposed OrElse Not Me.activeRowValue.IsStillValid) Then
                Me.activeRowValue = Nothing
            End If
            Return Me.activeRowValue
        End Get
    End Property

    Public ReadOnly Property ActiveCell() As UltraGridCell
        Get
            ' Checks that the cell and its row are not disposed. Unlike ActiveRow, it does not
            ' check the row's validity.
            If Me.activeCellValue IsNot Nothing AndAlso (Me.activeCellValue.Disposed OrElse Me.activeCellValue.Row.Disposed) Then
                Me.activeCellValue = Nothing
            End If
            Return Me.activeCellValue
        End Get
    End Property

    Friend Sub InternalSetActiveRow(ByVal row As UltraGridRow)
        ' Stores the reference as given. The checks happen only when ActiveRow and ActiveCell are
        ' read.
        Me.activeRowValue = row
    End Sub

    Friend Sub InternalSetActiveCell(ByVal cell As UltraGridCell)
        Me.activeCellValue = cell
    End Sub

    Friend ReadOnly Property CellInEditMode() As UltraGridCell
        Get
            ' Goes through ActiveCell, so a disposed cell or row gives Nothing instead of a stale
            ' edit cell.
            Dim cell As UltraGridCell = Me.ActiveCell
            If cell IsNot Nothing AndAlso cell.IsInEditMode Then
                Return cell
            End If
            Return Nothing
        End Get
    End Property

    ' True when no cell is left in edit mode (none was, or it left).
    Friend Function ExitEditModeHelper() As Boolean
        Dim cell As UltraGridCell = Me.CellInEditMode
        If cell Is Nothing Then
            Return True
        End If
        Return Not cell.ExitEditMode()
    End Function

    ' The row or cell a navigation action moves to from the active one.
    Friend Function GetSelectableItem(ByVal action As UltraGridAction, ByVal shift As Boolean, ByVal control As Boolean) As GridItemBase
        Dim row As UltraGridRow = Me.ActiveRow
        Select Case action
            ' The band and grid variants of First and Last go to the same row: scroll position 0,
            ' or the last scroll position.
            Case UltraGridAction.FirstRowInBand, UltraGridAction.FirstRowInGrid
                Return Me.GetRelatedVisibleRow(Nothing, NavigateType.First, True, True, True)
            Case UltraGridAction.LastRowInBand, UltraGridAction.LastRowInGrid
                Return Me.GetRelatedVisibleRow(Nothing, NavigateType.Last, True, True, True)
            Case UltraGridAction.NextRow, UltraGridAction.BelowRow, UltraGridAction.NextRowByTab, UltraGridAction.BelowCell
                Return Me.GetRelatedVisibleRow(row, NavigateType.Next, True, True, True)
            Case UltraGridAction.PrevRow, UltraGridAction.AboveRow, UltraGridAction.PrevRowByTab, UltraGridAction.AboveCell
                Return Me.GetRelatedVisibleRow(row, NavigateType.Prev, True, True, True)
            Case UltraGridAction.PageDownRow, UltraGridAction.PageDownCell, UltraGridAction.PageUpRow, UltraGridAction.PageUpCell
                ' The page size is one less than the active region's visible rows, and at least 1:
                ' 20 visible rows give 19 steps. Stepping stops early at either end. With no
                ' active row, paging down starts from the first row, while paging up finds nothing
                ' on the first step and falls back to the first row.
                Dim down As Boolean = action = UltraGridAction.PageDownRow OrElse action = UltraGridAction.PageDownCell
                Dim steps As Integer = Math.Max(1, Me.ActiveRowScrollRegion.VisibleRows.Count - 1)
                Dim target As UltraGridRow = row
                For i As Integer = 1 To steps
                    Dim nextRow As UltraGridRow = Me.GetRelatedVisibleRow(target, If(down, NavigateType.Next, NavigateType.Prev), True, True, True)
                    If nextRow Is Nothing Then Exit For
                    target = nextRow
                Next
                If target Is Nothing Then
                    target = Me.GetRelatedVisibleRow(Nothing, If(down, NavigateType.Last, NavigateType.First), True, True, True)
                End If
                Return target
        End Select
        ' Any action not listed above gives Nothing.
        Return Nothing
    End Function

#End Region ' Active row and cell

#Region "Editing"

    Friend ReadOnly Property EditorWithText() As EmbeddableEditorBase
        Get
            ' Created once per layout and shared by EditorWithMask, DateTimeEditor and
            ' ColorPickerEditor.
            If Me.editorWithTextValue Is Nothing Then
                Me.editorWithTextValue = New Infragistics.Win.EditorWithText()
            End If
            Return Me.editorWithTextValue
        End Get
    End Property

    ' Masks, dates and colors are edited as text.
    Friend ReadOnly Property EditorWithMask() As EmbeddableEditorBase
        Get
            ' All three return the same EditorWithText instance, so hooking one of them counts as
            ' hooking the others in HookIntoEditor.
            Return Me.EditorWithText
        End Get
    End Property

    Friend ReadOnly Property DateTimeEditor() As EmbeddableEditorBase
        Get
            Return Me.EditorWithText
        End Get
    End Property

    Friend ReadOnly Property ColorPickerEditor() As EmbeddableEditorBase
        Get
            Return Me.EditorWithText
        End Get
    End Property

    Friend ReadOnly Property CheckEditor() As EmbeddableEditorBase
        Get
            If Me.checkEditorValue Is Nothing Then
                Me.checkEditorValue = New Infragistics.Win.CheckEditor()
            End If
            Return Me.checkEditorValue
        End Get
    End Property

    Friend ReadOnly Property CheckEditorTriState() As EmbeddableEditorBase
        Get
            If Me.checkEditorTriStateValue Is Nothing Then
                ' A separate instance from CheckEditor, built the same way, so the two do not
                ' share state.
                Me.checkEditorTriStateValue = New Infragistics.Win.CheckEditor()
            End If
            Return Me.checkEditorTriStateValue
        End Get
    End Property

    Friend ReadOnly Property EditorInEditMode() As EmbeddableEditorBase
        Get
            If Me._embeddableElementBeingEdited Is Nothing Then
                Return Nothing
            End If
            ' Nothing while no element is being edited; otherwise the editor of that element.
            Return Me._embeddableElementBeingEdited.Editor
        End Get
    End Property

    Friend Property EmbeddableElementBeingEdited() As EmbeddableUIElementBase
        Get
            Return Me._embeddableElementBeingEdited
        End Get
        Set(ByVal value As EmbeddableUIElementBase)
            ' Setting Nothing also clears both edited regions. Callers must therefore set the
            ' element before setting its regions, or the regions would be wiped.
            Me._embeddableElementBeingEdited = value
            If value Is Nothing Then
                Me._editedColScrollRegion = Nothing
                Me._editedRowScrollRegion = Nothing
            End If
        End Set
    End Property

    Friend Property EmbeddableElementBeingEdited_ColScrollRegion() As ColScrollRegion
        Get
            Return Me._editedColScrollRegion
        End Get
        Set(ByVal value As ColScrollRegion)
            Me._editedColScrollRegion = value
        End Set
    End Property

    Friend Property EmbeddableElementBeingEdited_RowScrollRegion() As RowScrollRegion
        Get
            Return Me._editedRowScrollRegion
        End Get
        Set(ByVal value As RowScrollRegion)
            Me._editedRowScrollRegion = value
        End Set
    End Property

    ' Listens to the editor of the cell entering edit mode: its keys go to the grid's key
    ' actions, and leaving edit mode commits the value to the cell.
    Friend Sub HookIntoEditor(ByVal editor As EmbeddableEditorBase)
        ' Hooking the same editor again returns at once, so its handlers are not added twice. A
        ' different editor first unhooks the previous one, so only one editor at a time reports to
        ' the layout.
        If editor Is Me.hookedEditor Then
            Return
        End If
        Me.UnHookFromEditor()
        Me.hookedEditor = editor
        AddHandler editor.KeyDown, AddressOf Me.OnEditorKeyDown
        AddHandler editor.KeyPress, AddressOf Me.OnEditorKeyPress
        AddHandler editor.KeyUp, AddressOf Me.OnEditorKeyUp
        AddHandler editor.BeforeExitEditMode, AddressOf Me.OnEditorBeforeExitEditMode
        AddHandler editor.BeforeDropDown, AddressOf Me.OnEditorBeforeDropDown
        AddHandler editor.SelectionChangeCommitted, AddressOf Me.OnEditorSelectionChangeCommitted
    End Sub

    Friend Sub UnHookFromEditor()
        ' Does nothing when no editor is hooked, which is what OnDispose relies on.
        If Me.hookedEditor Is Nothing Then
            Return
        End If
        RemoveHandler Me.hookedEditor.KeyDown, AddressOf Me.OnEditorKeyDown
        RemoveHandler Me.hookedEditor.KeyPress, AddressOf Me.OnEditorKeyPress
        RemoveHandler Me.hookedEditor.KeyUp, AddressOf Me.OnEditorKeyUp
        RemoveHandler Me.hookedEditor.BeforeExitEditMode, AddressOf Me.OnEditorBeforeExitEditMode
        RemoveHandler Me.hookedEditor.BeforeDropDown, AddressOf Me.OnEditorBeforeDropDown
        RemoveHandler Me.hookedEditor.SelectionChangeCommitted, AddressOf Me.OnEditorSelectionChangeCommitted
        Me.hookedEditor = Nothing
    End Sub

    Private Sub OnEditorKeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)
        ' Keys are forwarded only when there is a grid; a layout without a grid drops them.
        If Me.gridValue IsNot Nothing Then
            Me.gridValue.OnKeyDownForwarded(e)
        End If
    End Sub

    Private Sub OnEditorKeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Me.gridValue IsNot Nothing Then
            Me.gridValue.OnKeyPressForwarded(e)
        End If
    End Sub

    Private Sub OnEditorKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        If Me.gridValue IsNot Nothing Then
            Me.gridValue.OnKeyUpForwarded(e)
        End If
    End Sub

    ' The edited cell's value list drops down only when BeforeCellListDropDown lets it.
    Private Sub OnEditorBeforeDropDown(ByVal sender As Object, ByVal e As CancelEventArgs)
        Dim cell As UltraGridCell = Me.CellInEditMode
        Dim grid As UltraGrid = TryCast(Me.gridValue, UltraGrid)
        ' With no cell in edit mode, or a grid that is not an UltraGrid, the drop-down goes ahead
        ' unchanged.
        If cell Is Nothing OrElse grid Is Nothing Then
            Return
        End If
        Dim args As New CancelableCellEventArgs(cell)
        grid.FireBeforeCellListDropDown(args)
        e.Cancel = args.Cancel
    End Sub

    ' An item picked from the edited cell's value list raises CellListSelect.
    Private Sub OnEditorSelectionChangeCommitted(ByVal sender As Object, ByVal e As EventArgs)
        Dim cell As UltraGridCell = Me.CellInEditMode
        Dim grid As UltraGrid = TryCast(Me.gridValue, UltraGrid)
        If cell IsNot Nothing AndAlso grid IsNot Nothing Then
            grid.FireCellListSelect(New CellEventArgs(cell))
        End If
    End Sub

    ' Raises the grid's BeforeExitEditMode, then writes the edited value to the cell. A failed
    ' write keeps the cell in edit mode unless the exit is forced.
    Private Sub OnEditorBeforeExitEditMode(ByVal sender As Object, ByVal e As Infragistics.Win.BeforeExitEditModeEventArgs)
        Dim cell As UltraGridCell = Me.CellInEditMode
        Dim grid As UltraGrid = TryCast(Me.gridValue, UltraGrid)
        If cell Is Nothing OrElse grid Is Nothing Then
            Return
        End If

        ' The grid's event receives the editor's ForceExit and the inverse of its ApplyChanges.
        Dim args As New BeforeExitEditModeEventArgs(e.ForceExit, Not e.ApplyChanges)
        grid.FireBeforeExitEditMode(args)
        ' A cancel from the grid's handler is honoured only when the exit is not forced. A forced
        ' exit goes on to the commit.
        If args.Cancel AndAlso Not e.ForceExit Then
            e.Cancel = True
            Return
        End If

        ' No commit happens when the editor discards its changes or when an edit is being
        ' cancelled.
        If e.ApplyChanges AndAlso Not Me.CancellingEditOperationFlag Then
            Dim stayInEdit As Boolean = False
            ' The exit is cancelled only if the commit fails, the commit asks to stay in edit
            ' mode, and neither the editor's ForceExit nor ForceExitEditOperationFlag is set. A
            ' failed commit during a forced exit lets the cell leave edit mode.
            If Not cell.CommitEditValue(stayInEdit, True) AndAlso stayInEdit AndAlso Not e.ForceExit AndAlso Not Me.ForceExitEditOperationFlag Then
                e.Cancel = True
            End If
        End If
    End Sub

#End Region ' Editing

End Class
