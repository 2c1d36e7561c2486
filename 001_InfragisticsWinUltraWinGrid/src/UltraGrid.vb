Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' The grid control: shows the rows of its data source in bands and columns, edits cells in
''' place, adds rows through the add-new box, deletes rows and raises events for all of it.
''' </summary>
<ToolboxItem(True)> _
Public Class UltraGrid
    Inherits UltraGridBase
    Implements ISupportInitialize

#Region "Member Variables"

    ''' <summary>
    ''' Counts of grid events currently being raised, created on first read of EventManager.
    ''' FireEvent checks it before raising, so an event raised again from inside one of its own
    ''' handlers is skipped rather than nested.
    ''' </summary>
    Private eventManagerValue As InProgressEvents(Of GridEventIds) = Nothing
    ''' <summary>
    ''' Created on first read of KeyActionMappings. GetKeyActionMappings and IsInputKey both go
    ''' through that property, so key handling and the input-key decision read the same mappings
    ''' instance.
    ''' </summary>
    Private keyActionMappingsValue As GridKeyActionMappings = Nothing
    ''' <summary>
    ''' Stays Nothing until the Selected property is first read. HasSelectedBeenAllocated tests this
    ''' field directly, so the clear and copy paths can return early without creating an empty
    ''' selection.
    ''' </summary>
    Private selectedValue As Selected = Nothing
    ''' <summary>
    ''' Created on first read of Layouts and kept for the life of the grid.
    ''' </summary>
    Private layoutsValue As LayoutsCollection = Nothing
    ''' <summary>
    ''' Created on first read of PrintManager.
    ''' </summary>
    Private printManagerValue As PrintManager = Nothing
    ''' <summary>
    ''' Created on first read of DragEffect. OnDragEnd reads this field rather than the property, so
    ''' ending a drag never creates one.
    ''' </summary>
    Private dragEffectValue As DragEffect = Nothing
    Private filterDropDownValue As ValueList = Nothing
    Private swapDropDownValue As ValueList = Nothing
    ''' <summary>
    ''' The only field Dispose releases. It is created on first read of RowSummariesDialog.
    ''' </summary>
    Private rowSummariesDialogValue As SummaryDialog = Nothing
    ''' <summary>
    ''' Defaults to OnCellChangeOrLostFocus, the one mode under which OnLeave writes a dirty active
    ''' row back to its list.
    ''' </summary>
    Private updateModeValue As UpdateMode = UpdateMode.OnCellChangeOrLostFocus
    ''' <summary>
    ''' True only while OnLeave runs its exit-edit and row-update steps, and reset in its Finally
    ''' block even when one of them throws. It is Friend, so other code in the assembly can read it
    ''' during those steps.
    ''' </summary>
    Friend inOnLeave As Boolean = False

#End Region ' Member Variables

    ''' <summary>
    ''' The constructor only runs the base constructor. Every helper object is created lazily by its
    ''' property.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Disposes only the summaries dialog, and only when called with disposing True. The field is
    ''' cleared afterward, so a later read of RowSummariesDialog builds a new dialog instead of
    ''' returning the disposed one. The base Dispose runs on both paths.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Me.rowSummariesDialogValue IsNot Nothing Then
            Me.rowSummariesDialogValue.Dispose()
            Me.rowSummariesDialogValue = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "ISupportInitialize"

    ''' <summary>
    ''' Forwards to the base class's init handling. The designer calls BeginInit before it sets
    ''' properties and EndInit after it has set them.
    ''' </summary>
    Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        Me.InternalBeginInit()
    End Sub

    Public Sub EndInit() Implements ISupportInitialize.EndInit
        Me.InternalEndInit()
    End Sub

#End Region ' ISupportInitialize

#Region "Properties"

    ' Layouts the designer keeps with the grid.
    Public ReadOnly Property Layouts() As LayoutsCollection
        Get
            ' The collection is created on the first read, and the same instance is returned
            ' afterward, so callers never receive Nothing.
            If Me.layoutsValue Is Nothing Then
                Me.layoutsValue = New LayoutsCollection()
            End If
            Return Me.layoutsValue
        End Get
    End Property

    ''' <summary>
    ''' Reading this property always allocates a selection. Code that only needs to know whether
    ''' anything is selected checks HasSelectedBeenAllocated first, as the Clear methods do.
    ''' </summary>
    Public ReadOnly Property Selected() As Selected
        Get
            If Me.selectedValue Is Nothing Then
                Me.selectedValue = New Selected()
            End If
            Return Me.selectedValue
        End Get
    End Property

    ''' <summary>
    ''' True once Selected has been read at least once, even if the selection is empty. It lets
    ''' callers avoid allocating an empty selection just to test it.
    ''' </summary>
    Friend ReadOnly Property HasSelectedBeenAllocated() As Boolean
        Get
            Return Me.selectedValue IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Lazily created guard table shared by FireEvent and IsEventInProgress.
    ''' </summary>
    Friend ReadOnly Property EventManager() As InProgressEvents(Of GridEventIds)
        Get
            If Me.eventManagerValue Is Nothing Then
                Me.eventManagerValue = New InProgressEvents(Of GridEventIds)()
            End If
            Return Me.eventManagerValue
        End Get
    End Property

    Public ReadOnly Property KeyActionMappings() As GridKeyActionMappings
        Get
            If Me.keyActionMappingsValue Is Nothing Then
                Me.keyActionMappingsValue = New GridKeyActionMappings()
            End If
            Return Me.keyActionMappingsValue
        End Get
    End Property

    ''' <summary>
    ''' In this class, only OnLeave reads this value. It decides whether losing focus commits a
    ''' dirty row.
    ''' </summary>
    Public Property UpdateMode() As UpdateMode
        Get
            Return Me.updateModeValue
        End Get
        Set(ByVal value As UpdateMode)
            Me.updateModeValue = value
        End Set
    End Property

    ''' <summary>
    ''' Always Cancel. No code path in this class changes it.
    ''' </summary>
    Friend ReadOnly Property RowUpdateCancelAction() As RowUpdateCancelAction
        Get
            Return RowUpdateCancelAction.Cancel
        End Get
    End Property

    ''' <summary>
    ''' True for any non-empty Text. For example, "Orders" gives True, while "" or Nothing gives
    ''' False.
    ''' </summary>
    Friend ReadOnly Property HasCaption() As Boolean
        Get
            Return Not String.IsNullOrEmpty(Me.Text)
        End Get
    End Property

    ''' <summary>
    ''' HasCaption depends on Text, so a text change marks the grid element dirty and the caption
    ''' area is laid out again.
    ''' </summary>
    Protected Overrides Sub OnTextChanged(ByVal e As EventArgs)
        MyBase.OnTextChanged(e)
        Me.DisplayLayout.DirtyGridElement()
    End Sub

    ''' <summary>
    ''' The drag effect is built with this grid as its owner on the first read.
    ''' </summary>
    Friend ReadOnly Property DragEffect() As DragEffect
        Get
            If Me.dragEffectValue Is Nothing Then
                Me.dragEffectValue = New DragEffect(Me)
            End If
            Return Me.dragEffectValue
        End Get
    End Property

    ' The list a column header's filter button drops down.
    Friend ReadOnly Property FilterDropDown() As ValueList
        Get
            If Me.filterDropDownValue Is Nothing Then
                Me.filterDropDownValue = New ValueList()
            End If
            Return Me.filterDropDownValue
        End Get
    End Property

    ' The list of columns a header's swap button drops down.
    Friend ReadOnly Property SwapDropDown() As ValueList
        Get
            If Me.swapDropDownValue Is Nothing Then
                Me.swapDropDownValue = New ValueList()
            End If
            Return Me.swapDropDownValue
        End Get
    End Property

    ''' <summary>
    ''' Created on first read. Dispose releases it if it exists.
    ''' </summary>
    Friend ReadOnly Property RowSummariesDialog() As SummaryDialog
        Get
            If Me.rowSummariesDialogValue Is Nothing Then
                Me.rowSummariesDialogValue = New SummaryDialog()
            End If
            Return Me.rowSummariesDialogValue
        End Get
    End Property

    Friend ReadOnly Property PrintManager() As PrintManager
        Get
            If Me.printManagerValue Is Nothing Then
                Me.printManagerValue = New PrintManager()
            End If
            Return Me.printManagerValue
        End Get
    End Property

    ''' <summary>
    ''' Returns the display layout itself, not a copy. Changes made through PrintLayout therefore
    ''' also change what the grid shows.
    ''' </summary>
    Friend ReadOnly Property PrintLayout() As UltraGridLayout
        Get
            Return Me.DisplayLayout
        End Get
    End Property

#End Region ' Properties

#Region "Active cell"

    Public Property ActiveCell() As UltraGridCell
        Get
            ' The active cell is stored on the layout. This property only adds the checks that run
            ' before the layout's own setter.
            Return Me.DisplayLayout.ActiveCell
        End Get
        Set(ByVal value As UltraGridCell)
            Dim layout As UltraGridLayout = Me.DisplayLayout
            Dim oldCell As UltraGridCell = layout.ActiveCell
            ' Assigning the cell that is already active does nothing. No edit mode is ended, and
            ' nothing is repainted.
            If value Is oldCell Then
                Return
            End If
            ' The old cell must leave edit mode before anything moves. A True result from
            ' ExitEditMode means the cell stayed in edit mode, for example because its value was
            ' rejected, and the assignment is then dropped.
            If oldCell IsNot Nothing AndAlso oldCell.IsInEditMode Then
                If oldCell.ExitEditMode() Then
                    Return
                End If
            End If
            If value IsNot Nothing Then
                ' A disabled cell is never made active. The assignment is silently ignored.
                If value.IsDisabled Then
                    Return
                End If
                ' A cell in another row first needs its row activated. That row change can be
                ' refused, so the active row is compared again and the cell is not set when the
                ' row did not move.
                If value.Row IsNot Me.ActiveRow Then
                    Me.SetActiveRow(value.Row, False)
                    If value.Row IsNot Me.ActiveRow Then
                        Return
                    End If
                End If
            End If
            ' Both the previous and the new cell are repainted, so the active-cell appearance
            ' moves with the assignment.
            layout.InternalSetActiveCell(value)
            ' The old cell may have been disposed while the row changed, so it is only invalidated
            ' when it still exists.
            If oldCell IsNot Nothing AndAlso Not oldCell.Disposed Then
                oldCell.InvalidateItemAllRegions(True)
            End If
            If value IsNot Nothing Then
                value.InvalidateItemAllRegions(True)
            End If
        End Set
    End Property

    ' Leaving a row ends its edits and writes them to the list.
    Protected Friend Overrides Function OnActiveRowChange(ByVal newActiveRow As UltraGridRow, ByVal scrollIntoView As Boolean) As Boolean
        ' Both row-change overrides delegate to LeaveActiveRow. A False result refuses the change.
        Return Me.LeaveActiveRow(newActiveRow)
    End Function

    Protected Friend Overrides Function OnActiveRowCleared(ByVal update As Boolean) As Boolean
        ' Clearing passes Nothing as the new row, so any active cell counts as belonging to a
        ' different row and is cleared.
        Return Me.LeaveActiveRow(Nothing)
    End Function

    ''' <summary>
    ''' The cell step runs before the row step. First, an active cell in a row other than newRow is
    ''' taken out of edit mode; if it stays in edit mode, False is returned. Otherwise the cell is
    ''' cleared and repainted. Then a dirty old row is written back with Update, and a failed update
    ''' also returns False. For example, moving from a cell in row 3 to row 5 ends the edit, clears
    ''' the cell, and updates row 3 if it changed.
    ''' </summary>
    Private Function LeaveActiveRow(ByVal newRow As UltraGridRow) As Boolean
        Dim cell As UltraGridCell = Me.ActiveCell
        If cell IsNot Nothing AndAlso cell.Row IsNot newRow Then
            If cell.IsInEditMode AndAlso cell.ExitEditMode() Then
                Return False
            End If
            Me.DisplayLayout.InternalSetActiveCell(Nothing)
            cell.InvalidateItemAllRegions(True)
        End If
        Dim oldRow As UltraGridRow = Me.ActiveRow
        ' A disposed row is no longer written back. A row without changes needs no Update.
        If oldRow IsNot Nothing AndAlso Not oldRow.Disposed AndAlso oldRow.DataChanged Then
            If Not oldRow.Update() Then
                Return False
            End If
        End If
        Return True
    End Function

    ' The active row was deleted from the list: nothing stays active.
    Friend Sub OnActiveRowDeleted()
        Dim layout As UltraGridLayout = Me.DisplayLayout
        ' The row is already gone from its list, so nothing here can refuse. The edit is ended
        ' through the two-argument overload, its result is ignored, and both the cell and the row
        ' are cleared unconditionally.
        Dim cell As UltraGridCell = layout.ActiveCell
        If cell IsNot Nothing AndAlso cell.IsInEditMode Then
            cell.ExitEditMode(True, True)
        End If
        ' Uses the layout's internal setters instead of the ActiveCell setter. None of that
        ' setter's edit-exit, disabled or row checks run for a row that no longer exists.
        layout.InternalSetActiveCell(Nothing)
        layout.InternalSetActiveRow(Nothing)
        layout.DirtyGridElement(False)
    End Sub

    Friend Sub ClickCell(ByVal cell As UltraGridCell)
        ' Clicking the cell that is already active does not activate it again.
        If cell IsNot Me.ActiveCell Then
            cell.Activate()
        End If
    End Sub

    Protected Overrides Sub OnLeave(ByVal e As EventArgs)
        ' The order matters. The flag is raised, the edit is ended, the row may be committed, and
        ' the flag is lowered, all before the base OnLeave raises Leave. Leave handlers therefore
        ' see the committed row and inOnLeave as False.
        Me.inOnLeave = True
        Try
            Dim cell As UltraGridCell = Me.ActiveCell
            Dim stillInEdit As Boolean = False
            If cell IsNot Nothing AndAlso cell.IsInEditMode Then
                ' stillInEdit is True when the cell refused to leave edit mode. In that case the
                ' row is not committed below.
                stillInEdit = cell.ExitEditMode()
            End If
            ' A value the cell could not take has shown its data error and kept the cell in edit
            ' mode, so the row is not updated with it.
            If Not stillInEdit AndAlso Me.updateModeValue = UpdateMode.OnCellChangeOrLostFocus AndAlso Me.ActiveRow IsNot Nothing AndAlso Me.ActiveRow.DataChanged AndAlso Not Me.ActiveRow.IsAddRow Then
                ' An add row is left pending even when it is dirty. Only an existing row with
                ' changes is written back when focus is lost.
                Me.ActiveRow.Update()
            End If
        Finally
            ' Cleared in Finally, so an exception from ExitEditMode or Update cannot leave the
            ' flag set.
            Me.inOnLeave = False
        End Try
        MyBase.OnLeave(e)
    End Sub

#End Region ' Active cell

#Region "Selection"

    Friend Sub SetPivotItem(ByVal item As GridItemBase, ByVal colRegionOnly As Boolean)
        ' The pivot is the anchor that SelectRange measures from. With colRegionOnly True, only
        ' the active column scroll region moves its pivot.
        If Not colRegionOnly Then
            Me.ActiveRowScrollRegion.SetPivotItem(item)
        End If
        Me.ActiveColScrollRegion.SetPivotItem(item)
    End Sub

    ' Selects or deselects one item; clearExisting first drops everything else selected.
    Friend Sub InternalSelectItem(ByVal item As GridItemBase, ByVal clearExisting As Boolean, ByVal [select] As Boolean)
        ' Works on a copy rather than the live Selected, so BeforeSelectChange handlers see the
        ' proposed set, and a cancel leaves the current selection untouched. For example, with
        ' rows A and B selected, selecting C gives {A, B, C}, or just {C} when clearExisting is
        ' True.
        Dim newSelection As Selected = If(clearExisting, New Selected(), Me.CopySelection(True, True, True))
        If [select] Then
            item.AddToCollection(newSelection)
        Else
            item.RemoveFromCollection(newSelection)
        End If
        ' Passes the item's runtime type on to BeforeSelectChange as the kind of selection that
        ' changed.
        Me.ApplySelection(newSelection, item.GetType())
    End Sub

    Friend Function ClearSelectedRows() As Boolean
        ' Returns False when there is nothing to clear. Otherwise it returns ApplySelection's
        ' result, where True means a handler cancelled the change.
        If Not Me.HasSelectedBeenAllocated OrElse Me.Selected.Rows.Count = 0 Then
            Return False
        End If
        ' The copy keeps cells and columns and drops rows. Applying it deselects only the rows.
        Return Me.ApplySelection(Me.CopySelection(False, True, True), GetType(UltraGridRow))
    End Function

    Friend Function ClearSelectedCells() As Boolean
        If Not Me.HasSelectedBeenAllocated OrElse Me.Selected.Cells.Count = 0 Then
            Return False
        End If
        ' The copy keeps rows and columns and drops cells.
        Return Me.ApplySelection(Me.CopySelection(True, False, True), GetType(UltraGridCell))
    End Function

    Friend Function ClearAllSelected() As Boolean
        If Not Me.HasSelectedBeenAllocated Then
            Return False
        End If
        ' With nothing selected, no BeforeSelectChange is raised and False is returned.
        If Me.Selected.Rows.Count = 0 AndAlso Me.Selected.Cells.Count = 0 AndAlso Me.Selected.Columns.Count = 0 Then
            Return False
        End If
        ' An empty selection is applied with the row type, even when only cells or columns were
        ' selected.
        Return Me.ApplySelection(New Selected(), GetType(UltraGridRow))
    End Function

    ''' <summary>
    ''' Builds a new Selected that holds the chosen kinds of items from the current selection. When
    ''' Selected was never allocated, the copy comes back empty and the field stays Nothing.
    ''' </summary>
    Private Function CopySelection(ByVal rows As Boolean, ByVal cells As Boolean, ByVal columns As Boolean) As Selected
        Dim copy As New Selected()
        If Me.HasSelectedBeenAllocated Then
            If rows Then
                For i As Integer = 0 To Me.Selected.Rows.Count - 1
                    copy.Rows.InternalAdd(Me.Selected.Rows(i))
                Next
            End If
            If cells Then
                For i As Integer = 0 To Me.Selected.Cells.Count - 1
                    copy.Cells.InternalAdd(Me.Selected.Cells(i))
                Next
            End If
            If columns Then
                For i As Integer = 0 To Me.Selected.Columns.Count - 1
                    copy.Columns.InternalAdd(Me.Selected.Columns(i))
                Next
            End If
        End If
        Return copy
    End Function

    ' Makes newSelection the selection unless BeforeSelectChange cancels; True when cancelled.
    Private Function ApplySelection(ByVal newSelection As Selected, ByVal type As Type) As Boolean
        ' The event is raised before any change. A cancel returns True and leaves both the
        ' collections and the items' flags as they were.
        Dim e As New BeforeSelectChangeEventArgs(type, newSelection)
        RaiseEvent BeforeSelectChange(Me, e)
        If e.Cancel Then
            Return True
        End If

        ' The old and new items are snapshotted into lists first, because the live collections are
        ' cleared below and the old items are still needed to find those that leave the selection.
        Dim oldItems As New ArrayList()
        Dim old As Selected = Me.Selected
        For i As Integer = 0 To old.Rows.Count - 1
            oldItems.Add(old.Rows(i))
        Next
        For i As Integer = 0 To old.Cells.Count - 1
            oldItems.Add(old.Cells(i))
        Next
        For i As Integer = 0 To old.Columns.Count - 1
            oldItems.Add(old.Columns(i))
        Next
        Dim newItems As New ArrayList()
        For i As Integer = 0 To newSelection.Rows.Count - 1
            newItems.Add(newSelection.Rows(i))
        Next
        For i As Integer = 0 To newSelection.Cells.Count - 1
            newItems.Add(newSelection.Cells(i))
        Next
        For i As Integer = 0 To newSelection.Columns.Count - 1
            newItems.Add(newSelection.Columns(i))
        Next

        ' The live Selected object is emptied and refilled rather than replaced, so a reference a
        ' caller holds to Selected sees the new contents.
        old.Rows.InternalClear()
        old.Cells.InternalClear()
        old.Columns.InternalClear()
        ' Only items that leave the selection lose their flag and are repainted. For example,
        ' going from old {A, B} to new {B, C} deselects and repaints A, re-adds B without a
        ' repaint, and flags and repaints C.
        For Each item As GridItemBase In oldItems
            If Not newItems.Contains(item) Then
                item.selectedValue = False
                item.InvalidateItemAllRegions()
            End If
        Next
        ' Each new item adds itself back into the live selection. Its flag and repaint change only
        ' when it was not already selected.
        For Each item As GridItemBase In newItems
            item.AddToCollection(old)
            If Not item.selectedValue Then
                item.selectedValue = True
                item.InvalidateItemAllRegions()
            End If
        Next
        ' False means the new selection was applied.
        Return False
    End Function

    Friend Overrides Function ActivateItem(ByVal item As ISelectableItem) As Boolean
        ' Activate returns True when activation did not happen, so its result is inverted here.
        ' Items that are neither cells nor rows go to the base class.
        Dim cell As UltraGridCell = TryCast(item, UltraGridCell)
        If cell IsNot Nothing Then
            Return Not cell.Activate()
        End If
        Dim row As UltraGridRow = TryCast(item, UltraGridRow)
        If row IsNot Nothing Then
            Return Not row.Activate()
        End If
        Return MyBase.ActivateItem(item)
    End Function

    Friend Overrides Sub SelectItem(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean)
        Dim gridItem As GridItemBase = TryCast(item, GridItemBase)
        ' Items that are not GridItemBase are ignored. After selecting, the pivot moves to the
        ' item, so a later Shift-range starts from it.
        If gridItem IsNot Nothing Then
            Me.InternalSelectItem(gridItem, clearExistingSelection, True)
            Me.SetPivotItem(gridItem, False)
        End If
    End Sub

    ' Selects from the pivot item to the item.
    Friend Overrides Sub SelectRange(ByVal item As ISelectableItem, ByVal clearExistingSelection As Boolean)
        ' The selection is built from the current pivot to the item, and the pivot itself is not
        ' moved. Repeated Shift-selections therefore all extend from the same anchor.
        Dim gridItem As GridItemBase = TryCast(item, GridItemBase)
        If gridItem Is Nothing Then
            Return
        End If
        Dim newSelection As Selected = If(clearExistingSelection, New Selected(), Me.CopySelection(True, True, True))
        ' The current selection is passed along with the copy, so the range calculation can see
        ' what is selected now while it fills the new set.
        gridItem.CalcSelectionRange(newSelection, clearExistingSelection, True, Me.Selected)
        Me.ApplySelection(newSelection, item.GetType())
    End Sub

    ' A column drag ends with the drop of its header.
    Friend Overrides Sub OnDragEnd(ByVal cancelled As Boolean)
        ' No drag effect means no drag was ever shown, so there is nothing to hide or drop.
        If Me.dragEffectValue Is Nothing Then
            Return
        End If
        ' The strategy is read before Hide. Only a column-drag strategy ends in a drop, and a
        ' cancelled drag is only hidden.
        Dim strategy As DragStrategyColumn = TryCast(Me.dragEffectValue.DragStrategy, DragStrategyColumn)
        Me.dragEffectValue.Hide()
        If strategy IsNot Nothing AndAlso Not cancelled Then
            ' The drop point is the current mouse position, converted from screen coordinates to
            ' this control's client coordinates.
            strategy.Drop(Me.PointToClient(Control.MousePosition))
        End If
    End Sub

#End Region ' Selection

#Region "Events"

    ''' <summary>
    ''' FireEvent raises the events listed in its Select Case under the in-progress guard.
    ''' InitializeLayout, BeforeRowInsert, AfterRowInsert, BeforeCellListDropDown, CellListSelect,
    ''' the column-position events, AfterRowRegionScroll, BeforeRowRegionScroll, BeforeSelectChange
    ''' and Error are raised directly, without that guard.
    ''' </summary>
    Public Event InitializeLayout As InitializeLayoutEventHandler
    Public Event InitializeRow As InitializeRowEventHandler
    Public Event BeforeExitEditMode As BeforeExitEditModeEventHandler
    Public Event AfterCellCancelUpdate(ByVal sender As Object, ByVal e As CellEventArgs)
    Public Event AfterCellUpdate(ByVal sender As Object, ByVal e As CellEventArgs)
    Public Event AfterColPosChanged(ByVal sender As Object, ByVal e As AfterColPosChangedEventArgs)
    Public Event AfterColRegionScroll(ByVal sender As Object, ByVal e As ColScrollRegionEventArgs)
    Public Event AfterColRegionSize(ByVal sender As Object, ByVal e As ColScrollRegionEventArgs)
    Public Event AfterRowCancelUpdate(ByVal sender As Object, ByVal e As RowEventArgs)
    Public Event AfterRowCollapsed(ByVal sender As Object, ByVal e As RowEventArgs)
    Public Event AfterRowExpanded(ByVal sender As Object, ByVal e As RowEventArgs)
    Public Event AfterRowInsert(ByVal sender As Object, ByVal e As RowEventArgs)
    Public Event AfterRowRegionScroll(ByVal sender As Object, ByVal e As RowScrollRegionEventArgs)
    Public Event AfterRowRegionSize(ByVal sender As Object, ByVal e As RowScrollRegionEventArgs)
    Public Event AfterRowsDeleted(ByVal sender As Object, ByVal e As EventArgs)
    Public Event AfterRowUpdate(ByVal sender As Object, ByVal e As RowEventArgs)
    Public Event AfterSortChange(ByVal sender As Object, ByVal e As BandEventArgs)
    Public Event BeforeCellCancelUpdate(ByVal sender As Object, ByVal e As CancelableCellEventArgs)
    Public Event BeforeCellListDropDown(ByVal sender As Object, ByVal e As CancelableCellEventArgs)
    Public Event BeforeCellUpdate(ByVal sender As Object, ByVal e As BeforeCellUpdateEventArgs)
    Public Event BeforeColPosChanged(ByVal sender As Object, ByVal e As BeforeColPosChangedEventArgs)
    Public Event BeforeColRegionScroll(ByVal sender As Object, ByVal e As BeforeColRegionScrollEventArgs)
    Public Event BeforeColRegionSplit(ByVal sender As Object, ByVal e As BeforeColRegionSplitEventArgs)
    Public Event BeforeCustomRowFilterDialog(ByVal sender As Object, ByVal e As BeforeCustomRowFilterDialogEventArgs)
    Public Event BeforeRowCancelUpdate(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
    Public Event BeforeRowCollapsed(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
    Public Event BeforeRowExpanded(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
    Public Event BeforeRowFilterDropDown(ByVal sender As Object, ByVal e As BeforeRowFilterDropDownEventArgs)
    Public Event BeforeRowInsert(ByVal sender As Object, ByVal e As BeforeRowInsertEventArgs)
    Public Event BeforeRowRegionScroll(ByVal sender As Object, ByVal e As BeforeRowRegionScrollEventArgs)
    Public Event BeforeRowRegionSplit(ByVal sender As Object, ByVal e As BeforeRowRegionSplitEventArgs)
    Public Event BeforeRowsDeleted(ByVal sender As Object, ByVal e As BeforeRowsDeletedEventArgs)
    Public Event BeforeRowUpdate(ByVal sender As Object, ByVal e As CancelableRowEventArgs)
    Public Event BeforeSelectChange(ByVal sender As Object, ByVal e As BeforeSelectChangeEventArgs)
    Public Event BeforeSortChange(ByVal sender As Object, ByVal e As BeforeSortChangeEventArgs)
    Public Event BeforeSummaryDialog(ByVal sender As Object, ByVal e As BeforeSummaryDialogEventArgs)
    Public Event CellChange(ByVal sender As Object, ByVal e As CellEventArgs)
    Public Event CellDataError(ByVal sender As Object, ByVal e As CellDataErrorEventArgs)
    Public Event CellListSelect(ByVal sender As Object, ByVal e As CellEventArgs)
    Public Event ClickCellButton(ByVal sender As Object, ByVal e As CellEventArgs)
    Public Event [Error](ByVal sender As Object, ByVal e As ErrorEventArgs)
    Public Event FilterRow(ByVal sender As Object, ByVal e As FilterRowEventArgs)

    ' Raises the event of the id; an event already being raised is not raised again.
    Friend Sub FireEvent(ByVal id As GridEventIds, ByVal e As EventArgs)
        ' If the same id is already being raised further up the call stack, this call returns
        ' without raising anything. For example, a CellChange handler that changes a cell again
        ' does not trigger a nested CellChange.
        If Me.EventManager.InProgress(id) Then
            Return
        End If
        ' The count is raised before the handlers run and lowered in Finally, so a handler that
        ' throws still releases the guard for that id.
        Me.EventManager.IncrementInProgress(id)
        Try
            ' Each case casts e to the argument type of its event. An id not listed here raises
            ' nothing, but still passes through the guard.
            Select Case id
                Case GridEventIds.AfterCellCancelUpdate : RaiseEvent AfterCellCancelUpdate(Me, CType(e, CellEventArgs))
                Case GridEventIds.AfterCellUpdate : RaiseEvent AfterCellUpdate(Me, CType(e, CellEventArgs))
                Case GridEventIds.AfterColRegionScroll : RaiseEvent AfterColRegionScroll(Me, CType(e, ColScrollRegionEventArgs))
                Case GridEventIds.AfterColRegionSize : RaiseEvent AfterColRegionSize(Me, CType(e, ColScrollRegionEventArgs))
                Case GridEventIds.AfterRowCancelUpdate : RaiseEvent AfterRowCancelUpdate(Me, CType(e, RowEventArgs))
                Case GridEventIds.AfterRowCollapsed : RaiseEvent AfterRowCollapsed(Me, CType(e, RowEventArgs))
                Case GridEventIds.AfterRowExpanded : RaiseEvent AfterRowExpanded(Me, CType(e, RowEventArgs))
                Case GridEventIds.AfterRowRegionSize : RaiseEvent AfterRowRegionSize(Me, CType(e, RowScrollRegionEventArgs))
                ' AfterRowsDeleted is the one case that accepts Nothing for e, and it substitutes
                ' EventArgs.Empty.
                Case GridEventIds.AfterRowsDeleted : RaiseEvent AfterRowsDeleted(Me, If(e, EventArgs.Empty))
                Case GridEventIds.AfterRowUpdate : RaiseEvent AfterRowUpdate(Me, CType(e, RowEventArgs))
                Case GridEventIds.AfterSortChange : RaiseEvent AfterSortChange(Me, CType(e, BandEventArgs))
                Case GridEventIds.BeforeCellCancelUpdate : RaiseEvent BeforeCellCancelUpdate(Me, CType(e, CancelableCellEventArgs))
                Case GridEventIds.BeforeCellUpdate : RaiseEvent BeforeCellUpdate(Me, CType(e, BeforeCellUpdateEventArgs))
                Case GridEventIds.BeforeColRegionScroll : RaiseEvent BeforeColRegionScroll(Me, CType(e, BeforeColRegionScrollEventArgs))
                Case GridEventIds.BeforeColRegionSplit : RaiseEvent BeforeColRegionSplit(Me, CType(e, BeforeColRegionSplitEventArgs))
                Case GridEventIds.BeforeCustomRowFilterDialog : RaiseEvent BeforeCustomRowFilterDialog(Me, CType(e, BeforeCustomRowFilterDialogEventArgs))
                Case GridEventIds.BeforeExitEditMode : RaiseEvent BeforeExitEditMode(Me, CType(e, BeforeExitEditModeEventArgs))
                Case GridEventIds.BeforeRowCancelUpdate : RaiseEvent BeforeRowCancelUpdate(Me, CType(e, CancelableRowEventArgs))
                Case GridEventIds.BeforeRowCollapsed : RaiseEvent BeforeRowCollapsed(Me, CType(e, CancelableRowEventArgs))
                Case GridEventIds.BeforeRowExpanded : RaiseEvent BeforeRowExpanded(Me, CType(e, CancelableRowEventArgs))
                Case GridEventIds.BeforeRowFilterDropDown : RaiseEvent BeforeRowFilterDropDown(Me, CType(e, BeforeRowFilterDropDownEventArgs))
                Case GridEventIds.BeforeRowRegionSplit : RaiseEvent BeforeRowRegionSplit(Me, CType(e, BeforeRowRegionSplitEventArgs))
                Case GridEventIds.BeforeRowsDeleted : RaiseEvent BeforeRowsDeleted(Me, CType(e, BeforeRowsDeletedEventArgs))
                Case GridEventIds.BeforeRowUpdate : RaiseEvent BeforeRowUpdate(Me, CType(e, CancelableRowEventArgs))
                Case GridEventIds.BeforeSortChange : RaiseEvent BeforeSortChange(Me, CType(e, BeforeSortChangeEventArgs))
                Case GridEventIds.BeforeSummaryDialog : RaiseEvent BeforeSummaryDialog(Me, CType(e, BeforeSummaryDialogEventArgs))
                Case GridEventIds.CellChange : RaiseEvent CellChange(Me, CType(e, CellEventArgs))
                Case GridEventIds.CellDataError : RaiseEvent CellDataError(Me, CType(e, CellDataErrorEventArgs))
                Case GridEventIds.ClickCellButton : RaiseEvent ClickCellButton(Me, CType(e, CellEventArgs))
                Case GridEventIds.FilterRow : RaiseEvent FilterRow(Me, CType(e, FilterRowEventArgs))
                Case GridEventIds.InitializeRow : RaiseEvent InitializeRow(Me, CType(e, InitializeRowEventArgs))
            End Select
        Finally
            Me.EventManager.DecrementInProgress(id)
        End Try
    End Sub

    Friend Function IsEventInProgress(ByVal id As GridEventIds) As Boolean
        ' Lets callers check whether an event id is being raised without raising it.
        Return Me.EventManager.InProgress(id)
    End Function

    Protected Friend Overrides Sub FireInitializeLayout(ByVal e As InitializeLayoutEventArgs)
        ' Raised directly, not through FireEvent, so no re-entrancy guard applies to it.
        RaiseEvent InitializeLayout(Me, e)
    End Sub

    Protected Friend Overrides Sub FireInitializeRow(ByVal e As InitializeRowEventArgs)
        ' Goes through FireEvent, so an InitializeRow raised from within an InitializeRow handler
        ' is skipped.
        Me.FireEvent(GridEventIds.InitializeRow, e)
    End Sub

    Friend Sub FireBeforeExitEditMode(ByVal e As BeforeExitEditModeEventArgs)
        Me.FireEvent(GridEventIds.BeforeExitEditMode, e)
    End Sub

    Friend Sub FireBeforeRowInsert(ByVal e As BeforeRowInsertEventArgs)
        ' Raised directly, with no guard. The same holds for the other direct Fire methods below.
        RaiseEvent BeforeRowInsert(Me, e)
    End Sub

    Friend Sub FireAfterRowInsert(ByVal e As RowEventArgs)
        RaiseEvent AfterRowInsert(Me, e)
    End Sub

    Friend Sub FireBeforeCellListDropDown(ByVal e As CancelableCellEventArgs)
        RaiseEvent BeforeCellListDropDown(Me, e)
    End Sub

    Friend Sub FireCellListSelect(ByVal e As CellEventArgs)
        RaiseEvent CellListSelect(Me, e)
    End Sub

    Friend Overrides Sub FireAfterColPosChanged(ByVal e As AfterColPosChangedEventArgs)
        RaiseEvent AfterColPosChanged(Me, e)
    End Sub

    Friend Overrides Sub FireBeforeColPosChanged(ByVal e As BeforeColPosChangedEventArgs)
        RaiseEvent BeforeColPosChanged(Me, e)
    End Sub

    Friend Overrides Sub FireAfterRowRegionScroll(ByVal e As RowScrollRegionEventArgs)
        RaiseEvent AfterRowRegionScroll(Me, e)
    End Sub

    Friend Overrides Sub FireBeforeColRegionScroll(ByVal e As BeforeColRegionScrollEventArgs)
        ' BeforeColRegionScroll goes through the guarded FireEvent, unlike BeforeRowRegionScroll
        ' just below, which is raised directly.
        Me.FireEvent(GridEventIds.BeforeColRegionScroll, e)
    End Sub

    Friend Overrides Sub FireBeforeRowRegionScroll(ByVal e As BeforeRowRegionScrollEventArgs)
        RaiseEvent BeforeRowRegionScroll(Me, e)
    End Sub

    ' Raises Error; unless a handler cancels, the message is shown to the user.
    Friend Sub InternalHandleDataError(ByVal dataErrorInfo As DataErrorInfo)
        ' Error handlers can cancel the message box or change ErrorText before it is shown.
        Dim e As New ErrorEventArgs(dataErrorInfo)
        RaiseEvent [Error](Me, e)
        ' No message box appears in design mode. The box is owned by the containing form, which
        ' may be Nothing when the grid is not on a form.
        If Not e.Cancel AndAlso Not Me.DesignMode Then
            MessageBox.Show(Me.FindForm(), e.ErrorText, "Data Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Friend Sub OnClickForwarded(ByVal e As EventArgs)
        ' Lets other grid code raise this control's Click through the protected OnClick.
        Me.OnClick(e)
    End Sub

    Friend Sub OnDoubleClickForwarded(ByVal e As EventArgs)
        Me.OnDoubleClick(e)
    End Sub

#End Region ' Events

#Region "Keys"

    Protected Friend Overrides Function GetKeyActionMappings() As KeyActionMappingsBase
        ' Hands the base key handling the same lazily created mappings that IsInputKey checks.
        Return Me.KeyActionMappings
    End Function

    Public ReadOnly Property CurrentState() As UltraGridState
        Get
            ' The same flags as GetCurrentState, typed as the state enum.
            Return CType(Me.GetCurrentState(), UltraGridState)
        End Get
    End Property

    ' The state the key mappings are matched against.
    Protected Friend Overrides Function GetCurrentState() As Long
        ' Builds a bit set from the active row and cell, starting from no flags. For example, a
        ' dirty, non-group row that is first in the grid, with a non-editing cell in its first
        ' visible column, gives Row, RowDirty, FirstRowInGrid, Cell and CellFirst.
        Dim state As UltraGridState = 0
        Dim row As UltraGridRow = Me.ActiveRow
        Dim cell As UltraGridCell = Me.ActiveCell
        If row IsNot Nothing Then
            state = state Or UltraGridState.Row
            If TypeOf row Is UltraGridGroupByRow Then state = state Or UltraGridState.GroupByRow
            If row.DataChanged Then state = state Or UltraGridState.RowDirty
            ' A group-by row always counts as expandable, whatever its band says.
            If row.Band.Expandable OrElse TypeOf row Is UltraGridGroupByRow Then state = state Or UltraGridState.RowExpandable
            ' RowExpanded is only set together with RowExpandable, so an expanded row that has
            ' nothing to expand does not report as expanded.
            If row.Expanded AndAlso (state And UltraGridState.RowExpandable) <> 0 Then state = state Or UltraGridState.RowExpanded
            Dim layout As UltraGridLayout = Me.DisplayLayout
            ' No visible row before or after the active row makes it the first or last row of the
            ' grid.
            If layout.GetRelatedVisibleRow(row, NavigateType.Prev, True, True, True) Is Nothing Then state = state Or UltraGridState.FirstRowInGrid
            If layout.GetRelatedVisibleRow(row, NavigateType.Next, True, True, True) Is Nothing Then state = state Or UltraGridState.LastRowInGrid
        End If
        If cell IsNot Nothing Then
            state = state Or UltraGridState.Cell
            Dim column As UltraGridColumn = cell.Column
            If cell.IsInEditMode Then state = state Or UltraGridState.InEdit
            If column.HasDropDown Then state = state Or UltraGridState.HasDropdown
            If column.IsColumnStyleCheckBox Then state = state Or UltraGridState.IsCheckbox
            ' The dropped-down state comes from the layout's editor currently in edit mode, not
            ' from the cell's column.
            Dim editor As EmbeddableEditorBase = Me.DisplayLayout.EditorInEditMode
            If editor IsNot Nothing AndAlso editor.IsDroppedDown Then state = state Or UltraGridState.IsDroppedDown
            ' CellFirst and CellLast are only set when a row is also active.
            If row IsNot Nothing Then
                If column.Band.GetRelatedVisibleCol(column, NavigateType.Prev, False) Is Nothing Then state = state Or UltraGridState.CellFirst
                If column.Band.GetRelatedVisibleCol(column, NavigateType.Next, False) Is Nothing Then state = state Or UltraGridState.CellLast
            End If
        End If
        ' Widened to Long for the base class's mapping lookup.
        Return CLng(state)
    End Function

    ' Carries out a key action on the active row or cell.
    Protected Friend Overrides Function PerformKeyAction(ByVal actionCode As [Enum], ByVal shiftKeyDown As Boolean, ByVal ctlKeyDown As Boolean) As Boolean
        ' A code from another action enum is not handled here, and False tells the caller so.
        If Not TypeOf actionCode Is UltraGridAction Then
            Return False
        End If
        Dim action As UltraGridAction = CType(actionCode, UltraGridAction)
        Dim layout As UltraGridLayout = Me.DisplayLayout
        Dim row As UltraGridRow = Me.ActiveRow
        Dim cell As UltraGridCell = Me.ActiveCell

        ' Every listed action returns True even when there is no active row or cell, so the key
        ' counts as handled. Only unlisted actions, and cell moves with no active row, return
        ' False.
        Select Case action
            Case UltraGridAction.NextCell, UltraGridAction.NextCellByTab, UltraGridAction.NextCellInBand, _
                 UltraGridAction.PrevCell, UltraGridAction.PrevCellByTab, UltraGridAction.PrevCellInBand, _
                 UltraGridAction.FirstCellInRow, UltraGridAction.LastCellInRow
                Return Me.MoveToCellInRow(action)

            Case UltraGridAction.FirstCellInBand, UltraGridAction.FirstCellInGrid, UltraGridAction.LastCellInBand, UltraGridAction.LastCellInGrid
                ' The band and grid variants take the same path: the first or last visible row of
                ' the whole grid. The active cell's column is kept when one is active.
                Dim target As UltraGridRow = layout.GetRelatedVisibleRow(Nothing, If(action = UltraGridAction.FirstCellInBand OrElse action = UltraGridAction.FirstCellInGrid, NavigateType.First, NavigateType.Last), True, True, True)
                If target IsNot Nothing Then
                    Me.ActivateCellInRow(target, If(cell Is Nothing, Nothing, cell.Column), Nothing)
                End If
                Return True

            Case UltraGridAction.AboveCell, UltraGridAction.BelowCell, UltraGridAction.PageUpCell, UltraGridAction.PageDownCell
                ' The layout picks the target. A result that is not a row is dropped and nothing
                ' moves.
                Dim target As UltraGridRow = TryCast(layout.GetSelectableItem(action, shiftKeyDown, ctlKeyDown), UltraGridRow)
                If target IsNot Nothing Then
                    Me.ActivateCellInRow(target, If(cell Is Nothing, Nothing, cell.Column), Nothing)
                End If
                Return True

            Case UltraGridAction.NextRow, UltraGridAction.PrevRow, UltraGridAction.AboveRow, UltraGridAction.BelowRow, _
                 UltraGridAction.NextRowByTab, UltraGridAction.PrevRowByTab, UltraGridAction.FirstRowInBand, UltraGridAction.LastRowInBand, _
                 UltraGridAction.FirstRowInGrid, UltraGridAction.LastRowInGrid, UltraGridAction.PageUpRow, UltraGridAction.PageDownRow
                Dim target As UltraGridRow = TryCast(layout.GetSelectableItem(action, shiftKeyDown, ctlKeyDown), UltraGridRow)
                If target IsNot Nothing Then
                    ' Tabbing onto a row lands on its first cell when going forward and on its
                    ' last cell when going back.
                    If action = UltraGridAction.NextRowByTab OrElse action = UltraGridAction.PrevRowByTab Then
                        Me.ActivateCellInRow(target, Nothing, If(action = UltraGridAction.NextRowByTab, NavigateType.First, NavigateType.Last))
                    Else
                        ' The band's row strategy activates and selects (Shift extends, Ctrl only moves).
                        CType(target.Band, ISelectionStrategyProvider).SelectionStrategyRow.ProcessKeyBoardItem(target, shiftKeyDown, ctlKeyDown)
                    End If
                End If
                Return True

            Case UltraGridAction.ExpandRow
                ' With no active row, expand and collapse do nothing.
                If row IsNot Nothing Then row.Expanded = True
                Return True
            Case UltraGridAction.CollapseRow
                If row IsNot Nothing Then row.Expanded = False
                Return True

            Case UltraGridAction.ActivateCell
                ' Activates the first visible cell of the active row.
                If row IsNot Nothing Then Me.ActivateCellInRow(row, Nothing, NavigateType.First)
                Return True
            Case UltraGridAction.DeactivateCell
                ' Clearing the active cell goes through the setter, so an edit in progress is
                ' ended first and can refuse.
                Me.ActiveCell = Nothing
                Return True

            Case UltraGridAction.ToggleCellSel
                ' Without Ctrl, the rest of the selection is cleared. With Ctrl, only this cell
                ' toggles and the others stay selected.
                If cell IsNot Nothing Then Me.InternalSelectItem(cell, Not ctlKeyDown, Not cell.Selected)
                Return True
            Case UltraGridAction.ToggleRowSel
                If row IsNot Nothing Then Me.InternalSelectItem(row, Not ctlKeyDown, Not row.Selected)
                Return True

            Case UltraGridAction.EnterEditMode
                If cell IsNot Nothing Then cell.EnterEditMode(False)
                Return True
            Case UltraGridAction.EnterEditModeAndDropdown
                If cell IsNot Nothing Then
                    ' Edit mode is entered first, so the cell has an editor in edit mode when its
                    ' drop-down is shown.
                    cell.EnterEditMode(False, True)
                    cell.ShowDropDown()
                End If
                Return True
            Case UltraGridAction.ExitEditMode
                If cell IsNot Nothing Then cell.ExitEditMode()
                Return True
            Case UltraGridAction.ToggleEditMode
                If cell IsNot Nothing Then cell.ToggleEditMode()
                Return True
            Case UltraGridAction.ToggleDropdown
                If cell IsNot Nothing Then cell.ToggleDropDown()
                Return True
            Case UltraGridAction.ToggleCheckbox
                ' Only a cell that can be modified is toggled.
                If cell IsNot Nothing AndAlso cell.CanBeModified Then
                    Dim value As Object = cell.Value
                    ' Any value other than Boolean True counts as False. True becomes False, while
                    ' False, Nothing or DBNull becomes True.
                    cell.Value = Not (TypeOf value Is Boolean AndAlso CBool(value))
                End If
                Return True

            Case UltraGridAction.UndoCell
                ' UndoCell acts only on a cell in edit mode, ending the edit through the
                ' two-argument overload.
                If cell IsNot Nothing AndAlso cell.IsInEditMode Then cell.ExitEditMode(True, False)
                Return True
            Case UltraGridAction.UndoRow
                If row IsNot Nothing Then row.CancelUpdate()
                Return True

            Case UltraGridAction.DeleteRows
                ' Deletes the selected rows, or the active row when no rows are selected.
                Me.DeleteSelectedRows()
                Return True
        End Select
        Return False
    End Function

    ' Moves to the next, previous, first or last cell of the active row; Tab past the row
    ' goes on to the next (or previous) row.
    Private Function MoveToCellInRow(ByVal action As UltraGridAction) As Boolean
        ' With no active row there is nothing to move within, and False leaves the key unhandled.
        Dim row As UltraGridRow = Me.ActiveRow
        Dim cell As UltraGridCell = Me.ActiveCell
        If row Is Nothing Then
            Return False
        End If
        Dim byTab As Boolean = action = UltraGridAction.NextCellByTab OrElse action = UltraGridAction.PrevCellByTab
        ' Only the Next variants count as forward. FirstCellInRow and LastCellInRow pick their
        ' columns directly below, so this flag only affects them when no column is found.
        Dim forward As Boolean = action = UltraGridAction.NextCell OrElse action = UltraGridAction.NextCellByTab OrElse action = UltraGridAction.NextCellInBand
        Dim band As UltraGridBand = row.Band
        Dim target As UltraGridColumn = Nothing
        Select Case action
            Case UltraGridAction.FirstCellInRow
                target = band.GetRelatedVisibleCol(Nothing, NavigateType.First, False)
            Case UltraGridAction.LastCellInRow
                target = band.GetRelatedVisibleCol(Nothing, NavigateType.Last, False)
            Case Else
                If cell Is Nothing Then
                    ' With no active cell, a forward move starts at the first visible column and a
                    ' backward move starts at the last.
                    target = band.GetRelatedVisibleCol(Nothing, If(forward, NavigateType.First, NavigateType.Last), False)
                Else
                    target = band.GetRelatedVisibleCol(cell.Column, If(forward, NavigateType.Next, NavigateType.Prev), False)
                End If
        End Select

        If target Is Nothing Then
            ' Running off the end of the row without Tab does nothing. For example, Right on the
            ' last column keeps the cell where it is.
            If Not byTab Then
                Return True
            End If
            ' With Tab, the move continues into the next or previous visible row of the grid. For
            ' example, Tab on the last column of row 2 lands on the first cell of row 3.
            Dim nextRow As UltraGridRow = Me.DisplayLayout.GetRelatedVisibleRow(row, If(forward, NavigateType.Next, NavigateType.Prev), True, True, True)
            If nextRow Is Nothing Then
                ' Tab past the last cell of the grid leaves the grid.
                If cell IsNot Nothing AndAlso cell.IsInEditMode AndAlso cell.ExitEditMode() Then
                    Return True
                End If
                Dim form As Form = Me.FindForm()
                If form IsNot Nothing Then
                    ' Moves focus to the next or previous tab stop on the form, including nested
                    ' controls and wrapping around at the end.
                    form.SelectNextControl(Me, forward, True, True, True)
                End If
                Return True
            End If
            Me.ActivateCellInRow(nextRow, Nothing, If(forward, NavigateType.First, NavigateType.Last))
            Return True
        End If

        Dim targetCell As UltraGridCell = row.Cells(target)
        ' A True result means activation was refused, so the move stops there.
        If targetCell.Activate() Then
            Return True
        End If
        ' Only Tab puts the newly reached cell into edit mode. Arrow moves just activate it.
        If byTab AndAlso targetCell.CanEnterEditMode Then
            targetCell.EnterEditMode(False)
        End If
        Return True
    End Function

    ' Activates the cell of the given column in the row (or its first/last cell).
    Private Sub ActivateCellInRow(ByVal row As UltraGridRow, ByVal column As UltraGridColumn, ByVal navigation As Object)
        ' Group-by rows have no cells to activate, so the row itself is activated.
        If TypeOf row Is UltraGridGroupByRow Then
            row.Activate()
            Return
        End If
        ' The given column is kept only when it belongs to the row's band. Otherwise navigation
        ' chooses the first or last visible column, where Nothing means first.
        If column Is Nothing OrElse column.Band IsNot row.Band Then
            Dim navType As NavigateType = If(navigation Is Nothing, NavigateType.First, CType(navigation, NavigateType))
            column = row.Band.GetRelatedVisibleCol(Nothing, navType, False)
        End If
        ' A band with no visible columns falls back to activating the row.
        If column Is Nothing Then
            row.Activate()
            Return
        End If
        ' Read before activation, because the move changes which cell is active. Editing then
        ' carries over to the new cell.
        Dim wasEditing As Boolean = Me.ActiveCell IsNot Nothing AndAlso Me.ActiveCell.IsInEditMode
        Dim cell As UltraGridCell = row.Cells(column)
        If cell.Activate() Then
            Return
        End If
        If wasEditing AndAlso cell.CanEnterEditMode Then
            cell.EnterEditMode(False)
        End If
    End Sub

    ' Deletes the selected rows, or the active row when none is selected.
    Private Sub DeleteSelectedRows()
        ' The selected rows are copied into a list, and that snapshot is deleted. The loop is
        ' therefore not affected if deleting changes Selected.Rows, and rows already disposed are
        ' skipped.
        If Me.HasSelectedBeenAllocated AndAlso Me.Selected.Rows.Count > 0 Then
            Dim rows As New ArrayList()
            For i As Integer = 0 To Me.Selected.Rows.Count - 1
                rows.Add(Me.Selected.Rows(i))
            Next
            For Each r As UltraGridRow In rows
                If Not r.Disposed Then r.Delete(True)
            Next
        ElseIf Me.ActiveRow IsNot Nothing AndAlso Not TypeOf Me.ActiveRow Is UltraGridGroupByRow Then
            Me.ActiveRow.Delete(True)
        End If
    End Sub

    ' The grid reads arrows, Tab and Enter itself when a mapping wants them.
    Protected Overrides Function IsInputKey(ByVal keyData As Keys) As Boolean
        ' A key that has a mapping in the current state is treated as an input key. Windows Forms
        ' then delivers it to the grid instead of using it for dialog navigation, as it would for
        ' Tab or the arrow keys.
        If Me.KeyActionMappings.IsKeyMapped(keyData, Me.GetCurrentState()) Then
            Return True
        End If
        Return MyBase.IsInputKey(keyData)
    End Function

    ' A character typed on an active cell starts editing it with that character.
    Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
        ' The base class runs first, so KeyPress handlers can set Handled and stop the grid from
        ' starting an edit.
        MyBase.OnKeyPress(e)
        If e.Handled Then
            Return
        End If
        Dim cell As UltraGridCell = Me.ActiveCell
        ' Control characters such as Backspace, Enter and Tab never start an edit. A cell already
        ' in edit mode gets its keys through its editor.
        If cell Is Nothing OrElse cell.IsInEditMode OrElse Char.IsControl(e.KeyChar) Then
            Return
        End If
        If Not cell.CanEnterEditMode OrElse Not cell.CanBeModified Then
            Return
        End If
        ' Entering edit mode can be refused, so IsInEditMode is checked again before the typed
        ' character is used.
        cell.EnterEditMode(False)
        Dim editor As EmbeddableEditorBase = Me.DisplayLayout.EditorInEditMode
        If cell.IsInEditMode AndAlso editor IsNot Nothing AndAlso editor.SupportsSelectableText Then
            ' The character replaces the editor's selected text, so the typed key becomes the
            ' start of the new value.
            editor.SelectedText = e.KeyChar.ToString()
            e.Handled = True
        End If
    End Sub

#End Region ' Keys

End Class

''' <summary>
''' Counts which events (of the grid or the combo) are being raised, so that an event is not
''' raised from within its own handlers.
''' </summary>
Public Class InProgressEvents(Of TEventId)

    ''' <summary>
    ''' Holds a count per event id. An id with no entry counts as zero.
    ''' </summary>
    Private inProgressCounts As New Dictionary(Of TEventId, Integer)()

    Friend Function InProgress(ByVal id As TEventId) As Boolean
        Dim count As Integer = 0
        ' True only when the id has an entry with a count above zero.
        Return Me.inProgressCounts.TryGetValue(id, count) AndAlso count > 0
    End Function

    Friend Sub IncrementInProgress(ByVal id As TEventId)
        Dim count As Integer = 0
        ' A missing id is read as zero, so its first increment stores 1.
        Me.inProgressCounts.TryGetValue(id, count)
        Me.inProgressCounts(id) = count + 1
    End Sub

    Friend Sub DecrementInProgress(ByVal id As TEventId)
        Dim count As Integer = 0
        ' The count never drops below zero, and an unknown id is ignored. Entries that reach zero
        ' stay in the table rather than being removed.
        If Me.inProgressCounts.TryGetValue(id, count) AndAlso count > 0 Then
            Me.inProgressCounts(id) = count - 1
        End If
    End Sub

End Class

''' <summary>
''' Printing state of a grid. The grid is not printed here, so no page is ever current.
''' </summary>
Friend Class PrintManager

    Friend ReadOnly Property CurrentPrintingPage() As Point
        Get
            ' Always Point.Empty, since no page is ever being printed.
            Return Point.Empty
        End Get
    End Property

    Friend Function GetLogicalPageInfo(ByVal pageRow As Integer) As LogicalPageInfo
        ' Always Nothing, so callers get no page info for any page row.
        Return Nothing
    End Function

End Class

''' <summary>
''' A logical page of a print out: the page header and footer of its layout.
''' </summary>
Public Class LogicalPageInfo

    ''' <summary>
    ''' The page header and footer settings that this logical page reports.
    ''' </summary>
    Private layoutInfo As LogicalPageLayoutInfo

    Friend Sub New(ByVal layoutInfo As LogicalPageLayoutInfo)
        Me.layoutInfo = layoutInfo
    End Sub

    Public ReadOnly Property LogicalPageLayoutInfo() As LogicalPageLayoutInfo
        Get
            Return Me.layoutInfo
        End Get
    End Property

End Class

''' <summary>
''' Page header and footer settings of a print out.
''' </summary>
Public Class LogicalPageLayoutInfo

    ''' <summary>
    ''' A plain flag with no logic of its own. Its setter only stores the value.
    ''' </summary>
    Private _inInitializePrintPageEvent As Boolean = False
    ''' <summary>
    ''' Heights start at zero and borders at None. The setters below store values as given, with no
    ''' range checks, so for example a negative height is kept as is.
    ''' </summary>
    Private _pageHeaderHeight As Integer = 0
    Private _pageFooterHeight As Integer = 0
    Private _pageHeaderBorderStyle As UIElementBorderStyle = UIElementBorderStyle.None
    Private _pageFooterBorderStyle As UIElementBorderStyle = UIElementBorderStyle.None

    Friend Property InInitializePrintPageEvent() As Boolean
        Get
            Return Me._inInitializePrintPageEvent
        End Get
        Set(ByVal value As Boolean)
            Me._inInitializePrintPageEvent = value
        End Set
    End Property

    Public Property PageHeaderHeight() As Integer
        Get
            Return Me._pageHeaderHeight
        End Get
        Set(ByVal value As Integer)
            Me._pageHeaderHeight = value
        End Set
    End Property

    Public Property PageFooterHeight() As Integer
        Get
            Return Me._pageFooterHeight
        End Get
        Set(ByVal value As Integer)
            Me._pageFooterHeight = value
        End Set
    End Property

    Public Property PageHeaderBorderStyle() As UIElementBorderStyle
        Get
            Return Me._pageHeaderBorderStyle
        End Get
        Set(ByVal value As UIElementBorderStyle)
            Me._pageHeaderBorderStyle = value
        End Set
    End Property

    Public Property PageFooterBorderStyle() As UIElementBorderStyle
        Get
            Return Me._pageFooterBorderStyle
        End Get
        Set(ByVal value As UIElementBorderStyle)
            Me._pageFooterBorderStyle = value
        End Set
    End Property

End Class

''' <summary>
''' Print preview settings handed to the print preview events.
''' </summary>
Public Class PrintPreviewSettings
End Class
