Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' What the grid and the drop-downs share: the display layout, binding to a data source
''' through the form's binding context, the active row and scroll regions, painting and key
''' handling through the layout's UI element.
''' </summary>
Public MustInherit Class UltraGridBase
    Inherits UltraControlBase
    Implements ISelectionManager

#Region "Member Variables"

    ''' <summary>
    ''' Created in the constructor and never replaced; most members use it without a null check, so
    ''' it must exist for the control's whole life.
    ''' </summary>
    Private displayLayoutValue As UltraGridLayout = Nothing
    ''' <summary>
    ''' Compared by reference in the DataSource setter, so only a different object triggers Rebind.
    ''' </summary>
    Private dataSourceValue As Object = Nothing
    ''' <summary>
    ''' Never Nothing: the DataMember setter turns Nothing into an empty string before storing it.
    ''' </summary>
    Private dataMemberValue As String = String.Empty
    ''' <summary>
    ''' The list manager last handed to the layout by Rebind; a new manager equal to this one makes
    ''' Rebind return early, so InitializeLayout is not raised twice for the same list.
    ''' </summary>
    Private boundManager As BindingManagerBase = Nothing
    ''' <summary>
    ''' Set when Rebind had to wait (during initialization, with no binding context, or when the
    ''' context rejected the source); EnsureBound and OnCreateControl retry while it is True.
    ''' </summary>
    Private bindPending As Boolean = False
    ''' <summary>
    ''' True between InternalBeginInit and InternalEndInit; Rebind only marks binding as pending
    ''' while it is set.
    ''' </summary>
    Private initializingValue As Boolean = False
    ''' <summary>
    ''' True only while Rebind runs FireInitializeLayout; reset in a Finally block.
    ''' </summary>
    Private inInitializeLayoutValue As Boolean = False
    Private imageListValue As ImageList = Nothing
    ''' <summary>
    ''' Cached choice that the ActiveColScrollRegion getter checks against the layout's current
    ''' regions before returning it.
    ''' </summary>
    Private activeColScrollRegionValue As ColScrollRegion = Nothing
    Private activeRowScrollRegionValue As RowScrollRegion = Nothing
    ''' <summary>
    ''' Row waiting to be activated by PaintTimer_Tick, which runs at the start of every OnPaint.
    ''' </summary>
    Private tempActiveRowValue As UltraGridRow = Nothing
    ''' <summary>
    ''' Created on first use by TooltipTool and disposed in Dispose.
    ''' </summary>
    Private tooltipToolValue As Infragistics.Win.ToolTip = Nothing
    ''' <summary>
    ''' Stays True until the first OnPaint has finished, even if painting throws.
    ''' </summary>
    Private firstDrawValue As Boolean = True
    ''' <summary>
    ''' Built once by SubObjectPropChangeHandler so every use gets the same delegate instance.
    ''' </summary>
    Private subObjectPropChangeHandlerValue As SubObjectPropChangeEventHandler = Nothing

#End Region ' Member Variables

#Region "Constructor"

    ''' <summary>
    ''' Sets the paint styles, then creates the layout with this control as owner before listening
    ''' to its sub-object changes.
    ''' </summary>
    Protected Sub New()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw Or ControlStyles.Selectable, True)
        Me.displayLayoutValue = New UltraGridLayout(Me)
        ' Routes the layout's sub-object property changes through OnBasePropChanged to the
        ' PropertyChanged event.
        AddHandler Me.displayLayoutValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
    End Sub

    ''' <summary>
    ''' Only managed objects are released, and only when disposing is True; the tooltip field is
    ''' cleared so HasTooltipTool reports False afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Me.tooltipToolValue IsNot Nothing Then
                Me.tooltipToolValue.Dispose()
                Me.tooltipToolValue = Nothing
            End If
            If Me.displayLayoutValue IsNot Nothing Then
                Me.displayLayoutValue.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region ' Constructor

#Region "Layout and UI element"

    Public ReadOnly Property DisplayLayout() As UltraGridLayout
        Get
            Return Me.displayLayoutValue
        End Get
    End Property

    Protected Overrides ReadOnly Property ControlUIElement() As ControlUIElementBase
        Get
            ' Passes False to GetUIElement, whereas OnPaint passes True just before painting.
            Return CType(Me.displayLayoutValue.GetUIElement(False), ControlUIElementBase)
        End Get
    End Property

    ' The control the rows are drawn on (the drop-down window for a combo).
    Protected Friend Overridable ReadOnly Property ControlForGridDisplay() As Control
        Get
            ' Derived controls that draw rows in another window override this; invalidation and
            ' drag-scroll code always go through it.
            Return Me
        End Get
    End Property

    ' DesignMode for the grid's own objects (Component.DesignMode is protected).
    Friend Shadows ReadOnly Property DesignMode() As Boolean
        Get
            Return MyBase.DesignMode
        End Get
    End Property

    Public Property ImageList() As ImageList
        Get
            Return Me.imageListValue
        End Get
        Set(ByVal value As ImageList)
            ' Reassigning the same list does nothing; a different one marks the grid element dirty
            ' so it is drawn again.
            If Me.imageListValue IsNot value Then
                Me.imageListValue = value
                Me.displayLayoutValue.DirtyGridElement()
            End If
        End Set
    End Property

    Friend ReadOnly Property TooltipTool() As Infragistics.Win.ToolTip
        Get
            ' Created lazily; use HasTooltipTool to test for it without creating one.
            If Me.tooltipToolValue Is Nothing Then
                Me.tooltipToolValue = New Infragistics.Win.ToolTip(Me)
            End If
            Return Me.tooltipToolValue
        End Get
    End Property

    Friend ReadOnly Property HasTooltipTool() As Boolean
        Get
            Return Me.tooltipToolValue IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property FirstDraw() As Boolean
        Get
            Return Me.firstDrawValue
        End Get
    End Property

    Friend ReadOnly Property IsPrinting() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property IsUpdating() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property RowSynchronizationSuspended() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property HasFocus() As Boolean
        Get
            Return Me.ContainsFocus
        End Get
    End Property

    ' Pending row activation runs before the grid is painted.
    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        ' EnsureBound runs first so a binding that waited for a parent happens before anything is
        ' drawn; a row queued in TempActiveRow is then activated, so the frame shows it as active.
        Me.EnsureBound()
        ' The arguments are not used by PaintTimer_Tick, so Nothing is passed for both.
        Me.PaintTimer_Tick(Nothing, Nothing)
        Me.displayLayoutValue.GetUIElement(True)
        ' BeginDraw and EndDraw bracket the base paint; the Finally block keeps them paired if
        ' painting throws.
        Me.displayLayoutValue.BeginDraw()
        Try
            MyBase.OnPaint(e)
        Finally
            Me.displayLayoutValue.EndDraw()
            Me.firstDrawValue = False
        End Try
    End Sub

    Protected Overrides Sub OnResize(ByVal e As EventArgs)
        MyBase.OnResize(e)
        ' A new size marks the grid element dirty, so its layout is worked out again on the next
        ' paint.
        Me.displayLayoutValue.DirtyGridElement(True)
    End Sub

    Protected Overrides Sub OnFontChanged(ByVal e As EventArgs)
        MyBase.OnFontChanged(e)
        Me.displayLayoutValue.OnBaseFontChanged()
    End Sub

    ' Scrolls part of the control: the area is simply drawn again.
    Friend Sub InternalScrollControl(ByVal dx As Integer, ByVal dy As Integer, ByVal regionRect As Rectangle, ByVal scrollRect As Rectangle, ByVal clipRect As Rectangle, ByVal invalidate As Boolean, ByVal update As Boolean, ByVal scrollChildren As Boolean, ByVal flags As Short)
        ' Only regionRect and update are used: the region is invalidated and, when update is True,
        ' painted at once; the offsets and the other rectangles have no effect here.
        Me.ControlForGridDisplay.Invalidate(regionRect)
        If update Then
            Me.ControlForGridDisplay.Update()
        End If
    End Sub

#End Region ' Layout and UI element

#Region "Property change notifications"

    Public Event PropertyChanged As EventHandler(Of Infragistics.Shared.PropertyChangedEventArgs)

    ' One delegate for the sub objects the control listens to.
    Protected ReadOnly Property SubObjectPropChangeHandler() As SubObjectPropChangeEventHandler
        Get
            ' Caching the delegate means a later RemoveHandler with this property removes exactly
            ' the delegate that was added.
            If Me.subObjectPropChangeHandlerValue Is Nothing Then
                Me.subObjectPropChangeHandlerValue = New SubObjectPropChangeEventHandler(AddressOf Me.OnBasePropChanged)
            End If
            Return Me.subObjectPropChangeHandlerValue
        End Get
    End Property

    Protected Overridable Sub OnBasePropChanged(ByVal propChange As PropChangeInfo)
        ' Wraps the sub-object's change info unchanged, so listeners see the original source and
        ' property id.
        Me.OnPropertyChanged(New Infragistics.Shared.PropertyChangedEventArgs(propChange))
    End Sub

    Protected Overridable Sub OnPropertyChanged(ByVal e As Infragistics.Shared.PropertyChangedEventArgs)
        RaiseEvent PropertyChanged(Me, e)
    End Sub

    Friend Sub NotifyPropChange(ByVal propId As Object)
        ' Reports a change of this control's own property with no triggering change.
        Me.NotifyPropChange(propId, Nothing)
    End Sub

    Friend Sub NotifyPropChange(ByVal propId As Object, ByVal trigger As PropChangeInfo)
        ' The new PropChangeInfo names this control as the source and chains the triggering
        ' change, if any, so listeners can follow a change back to where it began.
        Me.OnPropertyChanged(New Infragistics.Shared.PropertyChangedEventArgs(New PropChangeInfo(Me, propId, trigger)))
    End Sub

#End Region ' Property change notifications

#Region "Data binding"

    ' The list (a DataSet, a DataTable, an IList...) whose rows the grid shows.
    <DefaultValue(CType(Nothing, Object)), AttributeProvider(GetType(IListSource))> _
    Public Property DataSource() As Object
        Get
            Return Me.dataSourceValue
        End Get
        Set(ByVal value As Object)
            ' Reference comparison: reassigning the same object never rebinds, while any other
            ' object (even Nothing) does.
            If Me.dataSourceValue IsNot value Then
                Me.dataSourceValue = value
                Me.Rebind()
            End If
        End Set
    End Property

    ' The table or relation path within DataSource.
    <DefaultValue("")> _
    Public Property DataMember() As String
        Get
            Return Me.dataMemberValue
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string, so setting Nothing when DataMember is already
            ' empty does not rebind.
            If value Is Nothing Then value = String.Empty
            If Me.dataMemberValue <> value Then
                Me.dataMemberValue = value
                Me.Rebind()
            End If
        End Set
    End Property

    Friend ReadOnly Property Initializing() As Boolean
        Get
            Return Me.initializingValue
        End Get
    End Property

    Friend Sub InternalBeginInit()
        ' While set, Rebind only records that binding is pending.
        Me.initializingValue = True
    End Sub

    Friend Sub InternalEndInit()
        Me.initializingValue = False
        ' Always calls Rebind, which binds now or again leaves binding pending if it still cannot
        ' proceed.
        Me.Rebind()
    End Sub

    ' Binds to the list manager the form's binding context keeps for DataSource/DataMember.
    ' Without a binding context yet (no parent), or while the data source cannot serve the
    ' list yet (a DataSet still initializing), binding waits; the bands keep their settings.
    Private Sub Rebind()
        ' The only place binding happens; every path either binds, unbinds, returns early for an
        ' unchanged manager, or sets bindPending so a later call retries.
        If Me.initializingValue Then
            Me.bindPending = True
            Return
        End If
        Me.bindPending = False

        ' With no data source, manager stays Nothing and the grid unbinds, provided it was bound
        ' before; no InitializeLayout is raised then.
        Dim manager As BindingManagerBase = Nothing
        If Me.dataSourceValue IsNot Nothing Then
            Dim context As BindingContext = Me.BindingContext
            ' The binding context comes from the parent chain, so a control not yet on a form has
            ' none and must wait.
            If context Is Nothing Then
                Me.bindPending = True
                Return
            End If
            Try
                ' The binding context indexer returns the same manager for the same source and
                ' member, which is what the identity check below relies on.
                manager = context(Me.dataSourceValue, Me.dataMemberValue)
            Catch ex As ArgumentException
                ' An ArgumentException from the context is treated as not ready yet rather than as
                ' a failure; binding is retried later.
                Me.bindPending = True
                Return
            End Try
        End If
        ' Example: a new DataSet gets a new manager, so the layout is updated and InitializeLayout
        ' is raised; a BindingContextChanged that yields the same manager returns here with
        ' nothing raised.
        If manager Is Me.boundManager Then
            Return
        End If
        Me.boundManager = manager

        ' The layout switches to the new list before FireInitializeLayout, so event handlers see
        ' the layout for that list.
        Me.displayLayoutValue.ListManagerUpdated(manager, Me.dataMemberValue)
        If manager IsNot Nothing Then
            ' InInitializeLayout is True only during the event; the Finally block clears it even
            ' if a handler throws.
            Me.inInitializeLayoutValue = True
            Try
                Me.FireInitializeLayout(New InitializeLayoutEventArgs(Me.displayLayoutValue))
            Finally
                Me.inInitializeLayoutValue = False
            End Try
            ' Runs only after a non-Nothing manager was bound and InitializeLayout has been
            ' raised.
            Me.OnListManagerBound()
        End If
    End Sub

    ' Binds now if binding had to wait.
    Friend Sub EnsureBound()
        ' Called from OnPaint and the Rows getter, so rows are bound on first use once a binding
        ' context exists.
        If Me.bindPending AndAlso Not Me.initializingValue Then
            Me.Rebind()
        End If
    End Sub

    ' Called after the grid bound to a new list.
    Protected Friend Overridable Sub OnListManagerBound()
    End Sub

    Protected Overrides Sub OnBindingContextChanged(ByVal e As EventArgs)
        MyBase.OnBindingContextChanged(e)
        ' A control that gains a parent gets a binding context this way; Rebind's identity check
        ' makes a change to an equivalent context harmless.
        If Me.dataSourceValue IsNot Nothing AndAlso Not Me.initializingValue Then
            Me.Rebind()
        End If
    End Sub

    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        ' A control without a parent still binds, through a binding context of its own.
        If Me.bindPending AndAlso Not Me.initializingValue Then
            If Me.BindingContext Is Nothing Then
                ' A control with no parent gets a BindingContext of its own; assigning it may
                ' already rebind through OnBindingContextChanged, and the following Rebind then
                ' finds the same manager and returns.
                Me.BindingContext = New BindingContext()
            End If
            Me.Rebind()
        End If
    End Sub

    Protected Friend Overridable ReadOnly Property InInitializeLayout() As Boolean
        Get
            ' Lets overrides and layout code tell whether they are running inside the
            ' InitializeLayout event raised by Rebind.
            Return Me.inInitializeLayoutValue
        End Get
    End Property

    ''' <summary>
    ''' The base class raises no events; derived controls override these Fire methods to raise their
    ''' own.
    ''' </summary>
    Protected Friend Overridable Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
    End Sub

    Protected Friend Overridable Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
    End Sub

    Friend Overridable Sub FireAfterColPosChanged(ByVal e As AfterColPosChangedEventArgs)
    End Sub

    Friend Overridable Sub FireBeforeColPosChanged(ByVal e As BeforeColPosChangedEventArgs)
    End Sub

    Friend Overridable Sub FireAfterRowRegionScroll(ByVal e As RowScrollRegionEventArgs)
    End Sub

    Friend Overridable Sub FireBeforeColRegionScroll(ByVal e As BeforeColRegionScrollEventArgs)
    End Sub

    Friend Overridable Sub FireBeforeRowRegionScroll(ByVal e As BeforeRowRegionScrollEventArgs)
    End Sub

#End Region ' Data binding

#Region "Rows"

    Public ReadOnly Property Rows() As RowsCollection
        Get
            ' Reading Rows binds first, so a pending data source is in place before its rows are
            ' returned.
            Me.EnsureBound()
            Return Me.displayLayoutValue.Rows
        End Get
    End Property

    Public Property ActiveRow() As UltraGridRow
        Get
            Return Me.displayLayoutValue.ActiveRow
        End Get
        Set(ByVal value As UltraGridRow)
            ' Assigning ActiveRow always asks for the row to be scrolled into view.
            Me.SetActiveRow(value, True)
        End Set
    End Property

    ' Makes the row active: the old row's edits are ended, the list moves to the row and the
    ' row is scrolled into view when asked.
    Friend Sub SetActiveRow(ByVal row As UltraGridRow, ByVal scrollIntoView As Boolean)
        Dim layout As UltraGridLayout = Me.displayLayoutValue
        Dim oldRow As UltraGridRow = layout.ActiveRow
        ' Setting the row that is already active returns before any veto hook runs or any
        ' repainting happens.
        If row Is oldRow Then
            Return
        End If
        ' A row from another layout is rejected before anything changes.
        If row IsNot Nothing AndAlso row.Band.Layout IsNot layout Then
            Throw New ArgumentException("row")
        End If

        ' Clearing and changing use separate hooks; a False from either leaves the old active row
        ' and TempActiveRow untouched.
        If row Is Nothing Then
            If Not Me.OnActiveRowCleared(True) Then
                Return
            End If
        ElseIf Not Me.OnActiveRowChange(row, scrollIntoView) Then
            Return
        End If

        layout.InternalSetActiveRow(row)
        ' An explicit activation drops any queued TempActiveRow so a later paint cannot replace
        ' this row.
        Me.tempActiveRowValue = Nothing

        ' The old row is repainted unless it has been disposed in the meantime.
        If oldRow IsNot Nothing AndAlso Not oldRow.Disposed Then
            oldRow.InvalidateItemAllRegions()
        End If
        If row IsNot Nothing Then
            ' Group-by rows and the add row do not move the list position; any exception from
            ' positioning is caught, so the row remains active and is still repainted and
            ' scrolled.
            If Not TypeOf row Is UltraGridGroupByRow AndAlso Not row.IsAddRow Then
                Try
                    row.InternalPositionToRow(Nothing)
                Catch
                End Try
            End If
            row.InvalidateItemAllRegions()
            If scrollIntoView Then
                ' The ActiveRowScrollRegion getter falls back to the first region when none is
                ' chosen.
                Me.ActiveRowScrollRegion.ScrollRowIntoView(row)
            End If
        End If
    End Sub

    ' Called before a new row becomes active; False keeps the old one.
    Protected Friend Overridable Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
        ' Default: every new active row is accepted.
        Return True
    End Function

    ' Called before the active row is cleared; False keeps it.
    Protected Friend Overridable Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
        ' Default: clearing the active row is always accepted.
        Return True
    End Function

    ' A row that is to become active at the next chance (e.g. after the rows were rebuilt).
    Friend Property TempActiveRow() As UltraGridRow
        Get
            Return Me.tempActiveRowValue
        End Get
        Set(ByVal value As UltraGridRow)
            Me.tempActiveRowValue = value
            ' Setting a row invalidates the display once a handle exists, so the next OnPaint
            ' activates it; setting Nothing repaints nothing.
            If value IsNot Nothing AndAlso Me.IsHandleCreated Then
                Me.ControlForGridDisplay.Invalidate()
            End If
        End Set
    End Property

    ' Activates the pending TempActiveRow.
    Friend Sub PaintTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
        Dim row As UltraGridRow = Me.tempActiveRowValue
        If row Is Nothing Then
            Return
        End If
        ' Cleared before any check, so a queued row is tried once at most, even if activation is
        ' vetoed or throws.
        Me.tempActiveRowValue = Nothing
        ' A row that was disposed, is no longer valid or is already active is dropped without
        ' activating anything.
        If row.Disposed OrElse Not row.IsStillValid OrElse row Is Me.ActiveRow Then
            Return
        End If
        Dim layout As UltraGridLayout = Me.displayLayoutValue
        Dim oldIgnore As Boolean = layout.IgnoreDataSourePositionChange
        ' Data source position changes are ignored while the row is activated, and the previous
        ' setting is restored in Finally so a nested call keeps the outer value.
        layout.IgnoreDataSourePositionChange = True
        Try
            ' Queued activations never scroll the row into view.
            Me.SetActiveRow(row, False)
        Finally
            layout.IgnoreDataSourePositionChange = oldIgnore
        End Try
    End Sub

#End Region ' Rows

#Region "Scroll regions"

    Public Property ActiveColScrollRegion() As ColScrollRegion
        Get
            Dim regions As ColScrollRegionsCollection = Me.displayLayoutValue.ColScrollRegions
            ' If the cached region was removed from the layout, the first region is chosen and
            ' cached instead; this relies on the collection having at least one region.
            If Me.activeColScrollRegionValue Is Nothing OrElse Not regions.Contains(Me.activeColScrollRegionValue) Then
                Me.activeColScrollRegionValue = regions(0)
            End If
            Return Me.activeColScrollRegionValue
        End Get
        Set(ByVal value As ColScrollRegion)
            ' Any region can be stored; the getter replaces it when the layout's collection does
            ' not contain it.
            Me.activeColScrollRegionValue = value
        End Set
    End Property

    Public Property ActiveRowScrollRegion() As RowScrollRegion
        Get
            Dim regions As RowScrollRegionsCollection = Me.displayLayoutValue.RowScrollRegions
            If Me.activeRowScrollRegionValue Is Nothing OrElse Not regions.Contains(Me.activeRowScrollRegionValue) Then
                Me.activeRowScrollRegionValue = regions(0)
            End If
            Return Me.activeRowScrollRegionValue
        End Get
        Set(ByVal value As RowScrollRegion)
            Me.activeRowScrollRegionValue = value
        End Set
    End Property

    Friend Sub InternalResetActiveColScrollRegion()
        ' After a reset, the next read of ActiveColScrollRegion chooses the first region.
        Me.activeColScrollRegionValue = Nothing
    End Sub

    Friend Sub InternalResetActiveRowScrollRegion()
        Me.activeRowScrollRegionValue = Nothing
    End Sub

#End Region ' Scroll regions

#Region "Keys"

    Protected Friend Overridable Function GetKeyActionMappings() As KeyActionMappingsBase
        ' No key mappings, no state bits and no key actions in the base class; derived controls
        ' supply them.
        Return Nothing
    End Function

    Protected Friend Overridable Function GetCurrentState() As Long
        Return 0
    End Function

    Protected Friend Overridable Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
        Return False
    End Function

    ' Keys of an edit control working for the grid reach the grid's key handling.
    Friend Sub OnKeyDownForwarded(ByVal e As KeyEventArgs)
        ' Forwarded keys go through this control's own OnKeyDown, so they reach its key handling
        ' and its KeyDown handlers.
        Me.OnKeyDown(e)
    End Sub

    Friend Sub OnKeyPressForwarded(ByVal e As KeyPressEventArgs)
        Me.OnKeyPress(e)
    End Sub

    Friend Sub OnKeyUpForwarded(ByVal e As KeyEventArgs)
        Me.OnKeyUp(e)
    End Sub

#End Region ' Keys

#Region "ISelectionManager"

    ' Items are selected through the grid, which knows the layout's selection.
    Friend Overridable Function GetSelectionStrategy(ByVal item As ISelectableItem) As ISelectionStrategy Implements ISelectionManager.GetSelectionStrategy
        ' Only grid items have a selection strategy; any other item gets Nothing.
        Dim gridItem As GridItemBase = TryCast(item, GridItemBase)
        If gridItem Is Nothing Then
            Return Nothing
        End If
        Return gridItem.SelectionStrategyDefault
    End Function

    ' Makes the row (or the cell) active; True when it is.
    Friend Overridable Function ActivateItem(ByVal item As ISelectableItem) As Boolean Implements ISelectionManager.ActivateItem
        Dim row As UltraGridRow = TryCast(item, UltraGridRow)
        If row IsNot Nothing Then
            ' Reading ActiveRow back detects a veto by OnActiveRowChange: the result is True only
            ' if the row really became active; items that are not rows return False.
            Me.ActiveRow = row
            Return Me.ActiveRow Is row
        End If
        Return False
    End Function

    ' The drop-downs keep no selection besides the active row.
    Friend Overridable Sub SelectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) Implements ISelectionManager.SelectItem
    End Sub

    Friend Overridable Sub SelectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean) Implements ISelectionManager.SelectRange
    End Sub

    Friend Overridable Sub DoDragScrollHorizontal(ByVal timerInterval As Integer) Implements ISelectionManager.DoDragScrollHorizontal
        Dim csr As ColScrollRegion = Me.ActiveColScrollRegion
        ' The mouse is measured in client coordinates of the display control and compared with the
        ' region's span; example: Origin 0, Extent 300, X of -5 scrolls a line left, X of 310 a
        ' line right, X of 150 does nothing.
        Dim mouse As Point = Me.ControlForGridDisplay.PointToClient(Control.MousePosition)
        If mouse.X < csr.Origin Then
            csr.Scroll(ColScrollAction.LineLeft)
        ElseIf mouse.X > csr.Origin + csr.Extent Then
            csr.Scroll(ColScrollAction.LineRight)
        End If
    End Sub

    Friend Overridable Function DoesDragNeedScrollHorizontal(ByVal mouseLocation As Point, ByRef timerInterval As Integer) As Boolean Implements ISelectionManager.DoesDragNeedScrollHorizontal
        Dim csr As ColScrollRegion = Me.ActiveColScrollRegion
        ' The interval is always 100; the test matches the one DoDragScrollHorizontal uses, but on
        ' the location passed in rather than the current mouse position.
        timerInterval = 100
        Return mouseLocation.X < csr.Origin OrElse mouseLocation.X > csr.Origin + csr.Extent
    End Function

    ''' <summary>
    ''' The base class keeps no drag state, so ending a drag needs no clean-up here.
    ''' </summary>
    Friend Overridable Sub OnDragEnd(ByVal cancelled As Boolean) Implements ISelectionManager.OnDragEnd
    End Sub

#End Region ' ISelectionManager

End Class
