Imports System.ComponentModel
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' One level of the data hierarchy: the columns of a list, how its rows and headers are laid
''' out, and the list manager its rows come from.
''' </summary>
Public Class UltraGridBand
    Inherits KeyedSubObjectBase
    Implements ISelectionStrategyProvider

#Region "Constants"

    Friend Shared ReadOnly Property MAX_BAND_DEPTH() As Integer
        Get
            Return 100
        End Get
    End Property

    ' Width of the row selector (and of the pre-row area of an expandable band).
    Friend Shared ReadOnly Property PRE_ROW_SELECTOR_WIDTH() As Integer
        Get
            Return 18
        End Get
    End Property

    ''' <summary>
    ''' Extra height added once to a column header on top of the tallest header font and both
    ''' borders, in GetColumnHeaderHeightIgnoreHidden.
    ''' </summary>
    Private Const HEADER_MARGIN As Integer = 4
    ''' <summary>
    ''' Extra height added once to a row on top of the tallest cell font, both borders, padding and
    ''' spacing, in GetMinRowHeight.
    ''' </summary>
    Private Const CELL_TEXT_MARGIN As Integer = 4

#End Region ' Constants

#Region "Member Variables"

    Private _layout As UltraGridLayout = Nothing
    ''' <summary>
    ''' Index of the parent band in the layout's Bands. Only the designer constructor sets it, and
    ''' -1 marks a root band. InitLayout turns it into _parentBand.
    ''' </summary>
    Private _parentIndex As Integer = -1
    Private _parentBand As UltraGridBand = Nothing
    Private _parentColumn As UltraGridColumn = Nothing
    Private _columns As ColumnsCollection = Nothing
    Private _override As UltraGridOverride = Nothing
    Private _cardSettings As UltraGridCardSettings = Nothing
    Private _header As BandHeader = Nothing
    Private _sortedColumns As SortedColumnsCollection = Nothing
    Private _groups As GroupsCollection = Nothing
    Private _summaries As SummarySettingsCollection = Nothing
    Private _columnFilters As ColumnFiltersCollection = Nothing

    ''' <summary>
    ''' Built by VerifyOrderedHeaders. Read them only through OrderedColumnHeaders and
    ''' OrderedGroupHeaders, which rebuild them when they are stale.
    ''' </summary>
    Private _orderedColumnHeaders As HeadersCollection = Nothing
    Private _orderedGroupHeaders As HeadersCollection = Nothing
    ' Set to -1 to rebuild the ordered headers; else the columns version they were built for.
    Private orderedHeadersVersion As Integer = -1
    ' Column headers in the order the user arranged them; rebuilt against the columns.
    Private headerOrder As New ArrayList()

    ''' <summary>
    ''' The list manager set by InitListManager. For a root band its PositionChanged event is
    ''' hooked, so UnhookBindingManager must run before the manager is replaced or the band is
    ''' disposed.
    ''' </summary>
    Private bindingManagerValue As BindingManagerBase = Nothing
    Private dataMemberValue As String = Nothing
    ''' <summary>
    ''' Reset to True on every InitListManager call, whatever it was before.
    ''' </summary>
    Private _hookIntoList As Boolean = True
    Private _hidden As Boolean = False

    ''' <summary>
    ''' Left edge of the band in layout coordinates, where the pre-row area starts. GetOrigin adds
    ''' the pre-row and row selector widths to this value to reach the other origins.
    ''' </summary>
    Private origin As Integer = 0
    ''' <summary>
    ''' Running total from AdjustWidthDuringColSynch. ResetBandOrigins sets it back to zero.
    ''' </summary>
    Private originAdjustment As Integer = 0
    ''' <summary>
    ''' Version counters. Each is only increased here (the group-by one can also be set), so a
    ''' reader that kept an earlier value can tell the matching data changed. _columnsVersion tracks
    ''' the set of columns, _rowFiltersVersion the column filters, and _majorRowHeightVersion any
    ''' band or font change that can alter row heights.
    ''' </summary>
    Private _columnsVersion As Integer = 0
    Private _groupByHierarchyVersion As Integer = 0
    Private _rowFiltersVersion As Integer = 0
    Private _majorRowHeightVersion As Integer = 0
    Private _synchronizedRowHeightVersion As Integer = 0
    ''' <summary>
    ''' Height shared by all rows under synchronized row sizing. It stays -1 until ResizeRow sets
    ''' one, and RowHeightResolved ignores it unless it is above zero.
    ''' </summary>
    Private synchronizedRowHeight As Integer = -1
    ''' <summary>
    ''' -1 means GetColumnHeaderHeightIgnoreHidden must recompute. Any routed sub-object change and
    ''' any font change reset it.
    ''' </summary>
    Private cachedHeaderHeight As Integer = -1
    Private lastAddedRow As UltraGridRow = Nothing

    ''' <summary>
    ''' Created on first use by the ISelectionStrategyProvider members, with one instance for each
    ''' kind of item.
    ''' </summary>
    Private selectionStrategyRowValue As ISelectionStrategy = Nothing
    Private selectionStrategyCellValue As ISelectionStrategy = Nothing
    Private selectionStrategyColumnValue As ISelectionStrategy = Nothing

    ' Row add and delete bookkeeping read by the rows collections.
    Friend addedRow As UltraGridRow = Nothing
    ''' <summary>
    ''' While True, OnBindingManagerPositionChanged does nothing. AddNew reads addedRow after
    ''' calling the list's AddNew, so whatever creates the new row has to set addedRow while this
    ''' flag is set.
    ''' </summary>
    Friend inAddNew As Boolean = False
    Friend inDeleteRow As Boolean = False
    Friend rowBeingDeleted As UltraGridRow = Nothing
    Friend parentGroupByRowToAddTheRowTo As UltraGridGroupByRow = Nothing

#End Region ' Member Variables

#Region "Constructors"

    ' A band as the designer writes it: key and the index of its parent band (-1 for the root).
    Public Sub New(ByVal key As String, ByVal parentIndex As Integer)
        ' Only the parent index is stored here. The layout and the parent band are filled in later
        ' by InitLayout or InitParent.
        MyBase.New(key)
        Me._parentIndex = parentIndex
    End Sub

    Friend Sub New(ByVal layout As UltraGridLayout, ByVal key As String, ByVal parentBand As UltraGridBand, ByVal parentColumn As UltraGridColumn)
        MyBase.New(key)
        Me._parentBand = parentBand
        Me._parentColumn = parentColumn
        ' Runs after the parent fields are set, so InitLayout does not replace the given parent
        ' band with one looked up by index.
        Me.InitLayout(layout)
    End Sub

    ' Attaches the band (and its columns) to a layout.
    Friend Sub InitLayout(ByVal layout As UltraGridLayout)
        Me._layout = layout
        ' The index is resolved only when no parent band is set yet and the layout already holds
        ' that many bands. A parent must therefore be in Bands before its children are attached;
        ' otherwise _parentBand stays Nothing and the band behaves as a root.
        If Me._parentIndex >= 0 AndAlso Me._parentBand Is Nothing AndAlso layout IsNot Nothing AndAlso Me._parentIndex < layout.Bands.Count Then
            Me._parentBand = layout.Bands(Me._parentIndex)
        End If
        ' Only columns that already exist are rebound. Columns is not created here if nothing has
        ' asked for it yet.
        If Me._columns IsNot Nothing Then
            For i As Integer = 0 To Me._columns.Count - 1
                Me._columns(i).InitBand(Me, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sets both parents directly, with no checks and no change notification.
    ''' </summary>
    Friend Sub InitParent(ByVal parentBand As UltraGridBand, ByVal parentColumn As UltraGridColumn)
        Me._parentBand = parentBand
        Me._parentColumn = parentColumn
    End Sub

    Protected Overrides Sub OnDispose()
        ' The event handler is removed before the base disposal, so the list manager no longer
        ' calls into a disposed band.
        Me.UnhookBindingManager()
        MyBase.OnDispose()
    End Sub

#End Region ' Constructors

#Region "Hierarchy"

    Public ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me._layout
        End Get
    End Property

    Public ReadOnly Property ParentBand() As UltraGridBand
        Get
            Return Me._parentBand
        End Get
    End Property

    Public ReadOnly Property ParentColumn() As UltraGridColumn
        Get
            Return Me._parentColumn
        End Get
    End Property

    Public ReadOnly Property Index() As Integer
        Get
            ' A band not yet attached to a layout has no index. Otherwise the result is also -1
            ' when the layout's Bands does not contain this band.
            If Me._layout Is Nothing Then
                Return -1
            End If
            Return Me._layout.Bands.IndexOf(Me)
        End Get
    End Property

    Public ReadOnly Property HierarchicalLevel() As Integer
        Get
            ' Counts parent links up to the root: a root band is at level 0, its child at 1 and a
            ' grandchild at 2.
            Dim level As Integer = 0
            Dim band As UltraGridBand = Me._parentBand
            While band IsNot Nothing
                level += 1
                band = band.ParentBand
            End While
            Return level
        End Get
    End Property

    ''' <summary>
    ''' Follows parent links only, so a band is never its own descendant. The result is True for any
    ''' ancestor, not just the direct parent.
    ''' </summary>
    Friend Function IsDescendantOfBand(ByVal band As UltraGridBand) As Boolean
        Dim parent As UltraGridBand = Me._parentBand
        While parent IsNot Nothing
            If parent Is band Then
                Return True
            End If
            parent = parent.ParentBand
        End While
        Return False
    End Function

    Friend Function GetChildBandCount() As Integer
        Return Me.GetChildBandCount(False)
    End Function

    ' Counts the bands whose parent is this band; excludeHidden leaves hidden ones out.
    Friend Function GetChildBandCount(ByVal excludeHidden As Boolean) As Integer
        ' Scans every band of the layout, because bands record only their parent and keep no child
        ' list. With no layout the count is 0.
        Dim count As Integer = 0
        If Me._layout IsNot Nothing Then
            For i As Integer = 0 To Me._layout.Bands.Count - 1
                Dim band As UltraGridBand = Me._layout.Bands(i)
                ' The resolved hidden state is used, so a child whose own flag is clear but whose
                ' ancestor is hidden is also left out.
                If band.ParentBand Is Me AndAlso Not (excludeHidden AndAlso band.HiddenResolved) Then
                    count += 1
                End If
            Next
        End If
        Return count
    End Function

    Friend Function HasChildBands() As Boolean
        Return Me.GetChildBandCount(False) > 0
    End Function

    Friend Function HasChildBands(ByVal excludeHidden As Boolean) As Boolean
        Return Me.GetChildBandCount(excludeHidden) > 0
    End Function

    Friend ReadOnly Property HasSiblingBands() As Boolean
        Get
            ' Counts the parent's non-hidden children, which includes this band if it is not
            ' hidden. A root band never has siblings.
            Return Me._parentBand IsNot Nothing AndAlso Me._parentBand.GetChildBandCount(True) > 1
        End Get
    End Property

    ' Rows of a band can be expanded only when it has child bands or group-by rows to show.
    Friend ReadOnly Property Expandable() As Boolean
        Get
            ' Both branches need the layout's view style, so a band that is not attached to a
            ' layout is never expandable.
            If Me._layout Is Nothing Then Return False
            Return (Me.HasChildBands(True) AndAlso Me._layout.ViewStyleImpl.IsMultiBandDisplay) OrElse (Me._layout.ViewStyleBand = ViewStyleBand.OutlookGroupBy AndAlso Me.HasGroupBySortColumns)
        End Get
    End Property

    Friend ReadOnly Property ExpansionIndicatorResolved() As ShowExpansionIndicator
        Get
            ' Returns a fixed value; neither the band's override nor the layout's override is
            ' consulted.
            Return ShowExpansionIndicator.CheckOnExpand
        End Get
    End Property

    Public Property Hidden() As Boolean
        Get
            Return Me._hidden
        End Get
        Set(ByVal value As Boolean)
            ' The notification is raised only on a real change, so assigning the current value
            ' again causes no layout update.
            If Me._hidden <> value Then
                Me._hidden = value
                Me.NotifyPropChange(PropertyIds.Hidden)
            End If
        End Set
    End Property

    ' A band is hidden when it or any of its ancestors is.
    Friend ReadOnly Property HiddenResolved() As Boolean
        Get
            ' Recurses up the parent chain. If the root band is hidden, every band below it
            ' reports hidden even when its own flag is clear.
            Return Me._hidden OrElse (Me._parentBand IsNot Nothing AndAlso Me._parentBand.HiddenResolved)
        End Get
    End Property

    Public ReadOnly Property Header() As BandHeader
        Get
            ' Sub-objects are created on first access, and their change events are routed to
            ' OnSubObjectPropChanged. Any later setting change on them therefore clears the band's
            ' caches.
            If Me._header Is Nothing Then
                Me._header = New BandHeader(Me)
                AddHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me._header
        End Get
    End Property

#End Region ' Hierarchy

#Region "Sub objects"

    Public ReadOnly Property Columns() As ColumnsCollection
        Get
            If Me._columns Is Nothing Then
                Me._columns = New ColumnsCollection(Me)
                AddHandler Me._columns.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me._columns
        End Get
    End Property

    Public ReadOnly Property Override() As UltraGridOverride
        Get
            If Me._override Is Nothing Then
                Me._override = New UltraGridOverride()
                AddHandler Me._override.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me._override
        End Get
    End Property

    ''' <summary>
    ''' Tests the field without creating the override, so resolving settings on a band nobody
    ''' customized allocates nothing.
    ''' </summary>
    Friend ReadOnly Property HasOverride() As Boolean
        Get
            Return Me._override IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property CardSettings() As UltraGridCardSettings
        Get
            If Me._cardSettings Is Nothing Then
                Me._cardSettings = New UltraGridCardSettings()
                AddHandler Me._cardSettings.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me._cardSettings
        End Get
    End Property

    Friend ReadOnly Property HasCardSettings() As Boolean
        Get
            Return Me._cardSettings IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property SortedColumns() As SortedColumnsCollection
        Get
            ' Unlike Header, Columns, Override, CardSettings and ColumnFilters, the sorted
            ' columns, groups and summaries collections are created without the change handler.
            ' Their changes do not pass through OnSubObjectPropChanged.
            If Me._sortedColumns Is Nothing Then
                Me._sortedColumns = New SortedColumnsCollection(Me)
            End If
            Return Me._sortedColumns
        End Get
    End Property

    Friend ReadOnly Property IsSortedColumnsCollectionCreated() As Boolean
        Get
            Return Me._sortedColumns IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property HasSortedColumns() As Boolean
        Get
            ' False both when the collection was never created and when it is empty.
            Return Me._sortedColumns IsNot Nothing AndAlso Me._sortedColumns.Count > 0
        End Get
    End Property

    ' True when some sorted column is a group-by column and the view groups rows.
    Friend ReadOnly Property HasGroupBySortColumns() As Boolean
        Get
            If Not Me.HasSortedColumns Then
                Return False
            End If
            ' Only the sorted columns' group-by flags are checked here. The view style is tested
            ' by callers such as Expandable.
            For i As Integer = 0 To Me._sortedColumns.Count - 1
                If Me._sortedColumns(i).IsGroupByColumn Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    Public ReadOnly Property Groups() As GroupsCollection
        Get
            If Me._groups Is Nothing Then
                Me._groups = New GroupsCollection()
            End If
            Return Me._groups
        End Get
    End Property

    Friend ReadOnly Property HasGroups() As Boolean
        Get
            Return Me._groups IsNot Nothing AndAlso Me._groups.Count > 0
        End Get
    End Property

    Friend ReadOnly Property GroupsDisplayed() As Boolean
        Get
            ' CardView returns False for this band, so in practice this equals HasGroups.
            Return Me.HasGroups AndAlso Not Me.CardView
        End Get
    End Property

    Public ReadOnly Property Summaries() As SummarySettingsCollection
        Get
            If Me._summaries Is Nothing Then
                Me._summaries = New SummarySettingsCollection(Me)
            End If
            Return Me._summaries
        End Get
    End Property

    Friend ReadOnly Property HasSummaries() As Boolean
        Get
            Return Me._summaries IsNot Nothing AndAlso Me._summaries.Count > 0
        End Get
    End Property

    Public ReadOnly Property ColumnFilters() As ColumnFiltersCollection
        Get
            If Me._columnFilters Is Nothing Then
                Me._columnFilters = New ColumnFiltersCollection(Me)
                AddHandler Me._columnFilters.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me._columnFilters
        End Get
    End Property

    Friend ReadOnly Property HasColumnFilters() As Boolean
        Get
            Return Me._columnFilters IsNot Nothing AndAlso Me._columnFilters.Count > 0
        End Get
    End Property

    Friend ReadOnly Property AreAnyBandFiltersActive() As Boolean
        Get
            ' Short-circuits on an uncreated or empty collection, so the filters object is never
            ' created just to answer this question.
            Return Me.HasColumnFilters AndAlso Me._columnFilters.IsAnyColumnFilterActive
        End Get
    End Property

    Friend ReadOnly Property RowFiltersVersion() As Integer
        Get
            Return Me._rowFiltersVersion
        End Get
    End Property

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Only the column filters and the columns collection get special handling. Changes from
        ' any other routed sub-object go straight to the common invalidation below.
        If Me._columnFilters IsNot Nothing AndAlso propChange.Source Is Me._columnFilters Then
            ' The filter version is bumped and all visible rows are dirtied, so the visible rows
            ' are redrawn and anything keyed to RowFiltersVersion sees the change.
            Me._rowFiltersVersion += 1
            If Me._layout IsNot Nothing Then
                Me._layout.RowScrollRegions.DirtyAllVisibleRows()
            End If
        ElseIf propChange.Source Is Me._columns Then
            ' Without a trigger the set of columns changed; with one, a column's setting.
            If propChange.Trigger Is Nothing Then
                Me._columnsVersion += 1
            End If
            ' Both kinds of column change clear the ordered headers' version, so the next
            ' OrderedColumnHeaders access rebuilds them.
            Me.orderedHeadersVersion = -1
        End If

        ' Any setting of the band changes what the grid shows.
        Me.cachedHeaderHeight = -1
        Me._majorRowHeightVersion += 1
        If Me._layout IsNot Nothing Then
            Me._layout.OnBandChanged(Me)
        End If

        ' The change is passed on to this band's own listeners under the Columns id, whichever
        ' sub-object it came from, with the original change attached.
        Me.NotifyPropChange(PropertyIds.Columns, propChange)
    End Sub

#End Region ' Sub objects

#Region "Data binding"

    Public ReadOnly Property DataMember() As String
        Get
            Return Me.dataMemberValue
        End Get
    End Property

    Public ReadOnly Property BindingManager() As BindingManagerBase
        Get
            Return Me.bindingManagerValue
        End Get
    End Property

    ' The list the rows of this band come from (for a child band, the list of the current
    ' parent row).
    Friend ReadOnly Property List() As IList
        Get
            ' Only a CurrencyManager exposes a list. Any other manager, or no manager at all,
            ' gives Nothing.
            Dim cm As CurrencyManager = TryCast(Me.bindingManagerValue, CurrencyManager)
            If cm Is Nothing Then
                Return Nothing
            End If
            ' Any exception raised while reading List is turned into Nothing, so callers only ever
            ' have to handle a missing list.
            Try
                Return cm.List
            Catch
                Return Nothing
            End Try
        End Get
    End Property

    Friend ReadOnly Property BindingList() As Object
        Get
            ' Nothing when there is no list, or when the list does not implement IBindingList.
            Return TryCast(Me.List, IBindingList)
        End Get
    End Property

    Friend ReadOnly Property IsBoundToIBindingList() As Boolean
        Get
            Return Me.BindingList IsNot Nothing
        End Get
    End Property

    Friend Property HookIntoList() As Boolean
        Get
            Return Me._hookIntoList
        End Get
        Set(ByVal value As Boolean)
            Me._hookIntoList = value
        End Set
    End Property

    Friend ReadOnly Property IsReadOnly() As Boolean
        Get
            Dim list As IList = Me.List
            ' A missing list counts as writable here. AllowUpdateResolved relies on this, turning
            ' True into False only for a list that is really read-only.
            Return list IsNot Nothing AndAlso list.IsReadOnly
        End Get
    End Property

    ' Binds the band to a list manager and builds its columns from the list's properties. A
    ' column the designer added keeps its settings when the list has a property of that name.
    Friend Sub InitListManager(ByVal bindingManager As BindingManagerBase, ByVal dataMember As String, ByVal oldBands() As UltraGridBand)
        ' Unhooking first keeps the old manager from calling OnBindingManagerPositionChanged after
        ' the switch.
        Me.UnhookBindingManager()
        Me.bindingManagerValue = bindingManager
        Me.dataMemberValue = dataMember
        Me._hookIntoList = True

        ' With no manager the band keeps its columns unchanged and stays unbound; the old manager
        ' has already been unhooked at this point.
        If bindingManager Is Nothing Then
            Return
        End If

        ' Only a root band hooks PositionChanged. UnhookBindingManager applies the same test when
        ' removing the handler.
        If Me._parentBand Is Nothing Then
            AddHandler bindingManager.PositionChanged, AddressOf Me.OnBindingManagerPositionChanged
        End If

        Dim props As PropertyDescriptorCollection = bindingManager.GetItemProperties()
        ' A copy of the current columns, from which matched columns are removed as they are
        ' claimed. Whatever remains afterwards are the columns that no property matched.
        Dim existing As New ArrayList(Me.Columns.All)
        Dim ordered As New ArrayList()

        For Each pd As PropertyDescriptor In props
            Dim col As UltraGridColumn = Nothing
            For Each c As UltraGridColumn In existing
                ' Keys match case-insensitively, and the first matching column wins. For example,
                ' a designer column keyed "name" is reused for a property "Name" and keeps its
                ' settings.
                If String.Compare(c.Key, pd.Name, True) = 0 Then
                    col = c
                    Exit For
                End If
            Next
            If col Is Nothing Then
                col = New UltraGridColumn(Me, pd.Name)
            Else
                existing.Remove(col)
            End If
            ' The new column order follows the list's property order, not the designer's order.
            ' The user's visible order is kept separately in headerOrder.
            ordered.Add(col)
        Next

        ' Unbound columns stay; bound columns without a property in this list are dropped.
        For Each c As UltraGridColumn In existing
            ' Bound columns with no matching property are dropped. For example, after rebinding to
            ' a list without an "Age" property, a bound Age column disappears, while an unbound
            ' column survives at the end.
            If Not c.IsBound Then
                ordered.Add(c)
            End If
        Next

        ' The collection is replaced in one step before the descriptors are assigned, so the
        ' lookup by pd.Name below finds every column, whether new or reused.
        Me.Columns.InternalSetColumns(ordered)

        For Each pd As PropertyDescriptor In props
            Dim col As UltraGridColumn = Me.Columns(pd.Name)
            col.InitPropertyDescriptor(pd, oldBands)
        Next

        ' Binding always counts as a change to the set of columns. Headers are rebuilt on next
        ' access, keeping the user's order for the columns that survived.
        Me._columnsVersion += 1
        Me.orderedHeadersVersion = -1
    End Sub

    Private Sub UnhookBindingManager()
        ' Mirrors the condition in InitListManager. A child band never added the handler, so there
        ' is nothing to remove.
        If Me.bindingManagerValue IsNot Nothing AndAlso Me._parentBand Is Nothing Then
            RemoveHandler Me.bindingManagerValue.PositionChanged, AddressOf Me.OnBindingManagerPositionChanged
        End If
    End Sub

    ' Moving the list's current position moves the grid's active row with it.
    Private Sub OnBindingManagerPositionChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' Position moves made while the layout is told to ignore them, or while AddNew is running,
        ' are skipped, so the grid does not chase its own changes.
        If Me._layout Is Nothing OrElse Me._layout.IgnoreDataSourePositionChange OrElse Me.inAddNew Then
            Return
        End If
        Dim grid As UltraGrid = TryCast(Me._layout.Grid, UltraGrid)
        ' Only a display layout of an UltraGrid that has rows follows the list position.
        If grid Is Nothing OrElse Not Me._layout.IsDisplayLayout OrElse Me._layout.Rows Is Nothing Then
            Return
        End If
        Dim position As Integer = Me.bindingManagerValue.Position
        Dim rows As RowsCollection = Me._layout.Rows
        ' Searches the top-level rows for the row at the list position; for example, Position 3
        ' picks the row whose ListIndex is 3. If no row matches, the active row stays as it was.
        For i As Integer = 0 To rows.Count - 1
            If rows(i).ListIndex = position Then
                grid.TempActiveRow = rows(i)
                Exit For
            End If
        Next
    End Sub

    Friend Sub InternalSetLastAddedRow(ByVal row As UltraGridRow)
        Me.lastAddedRow = row
    End Sub

    ' Adds a new row to the band's list. BeforeRowInsert can cancel it; the new row becomes
    ' the active row and AfterRowInsert is raised.
    Public Function AddNew() As UltraGridRow
        ' Every case where the add cannot happen returns Nothing instead of throwing: no layout or
        ' list manager, no UltraGrid, an edit that will not commit, no parent row, a cancelled
        ' event, a failing list, or no row found for the new item.
        If Me._layout Is Nothing OrElse Me.bindingManagerValue Is Nothing Then
            Return Nothing
        End If
        Dim grid As UltraGrid = TryCast(Me._layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Return Nothing
        End If

        ' An edit in progress has to be committed first.
        If Not Me._layout.ExitEditModeHelper() Then
            Return Nothing
        End If
        ' A pending change to the active row is written to the list before the new item is added.
        If grid.ActiveRow IsNot Nothing AndAlso grid.ActiveRow.DataChanged Then
            grid.ActiveRow.Update()
        End If

        Dim parentRow As UltraGridRow = Nothing
        ' For a child band the new row must go under a row of the parent band, so the walk climbs
        ' from the active row until it meets one. If the active row lies in an unrelated part of
        ' the hierarchy, the walk ends at Nothing and the add is refused.
        If Me._parentBand IsNot Nothing AndAlso grid.ActiveRow IsNot Nothing Then
            parentRow = grid.ActiveRow
            While parentRow IsNot Nothing AndAlso parentRow.Band IsNot Me._parentBand
                parentRow = parentRow.ParentRow
            End While
            If parentRow Is Nothing Then
                Return Nothing
            End If
        End If

        Dim e As New BeforeRowInsertEventArgs(Me, parentRow)
        grid.FireBeforeRowInsert(e)
        If e.Cancel Then
            Return Nothing
        End If

        ' Done before the list's AddNew, so the parent is current and its child rows, which are
        ' searched below, are shown.
        If parentRow IsNot Nothing Then
            parentRow.Activate()
            parentRow.Expanded = True
        End If

        ' Clearing addedRow stops a row from an earlier add being taken for the new one. inAddNew
        ' makes the position handler ignore the list moving to its new item.
        Me.addedRow = Nothing
        Me.inAddNew = True
        ' The old flag is saved and restored on both paths, rather than reset to False, so an
        ' outer caller that had set it keeps its setting.
        Dim oldIgnore As Boolean = Me._layout.IgnoreDataSourePositionChange
        Me._layout.IgnoreDataSourePositionChange = True
        Try
            Me.bindingManagerValue.AddNew()
        Catch ex As Exception
            Me.inAddNew = False
            Me._layout.IgnoreDataSourePositionChange = oldIgnore
            grid.InternalHandleDataError(New DataErrorInfo(ex, Nothing, Nothing, Nothing, DataErrorSource.Unspecified, ex.Message))
            Return Nothing
        End Try
        Me._layout.IgnoreDataSourePositionChange = oldIgnore

        Dim row As UltraGridRow = Me.addedRow
        Try
            ' The list may raise ItemAdded only when asked for its rows again.
            If row Is Nothing Then
                Dim rows As RowsCollection = If(parentRow Is Nothing, Me._layout.Rows, parentRow.ChildBands(Me).Rows)
                rows.SyncRows()
                row = Me.addedRow
            End If
        Finally
            ' The Finally clears inAddNew even if SyncRows throws, so later position changes are
            ' not ignored.
            Me.inAddNew = False
        End Try

        If row Is Nothing Then
            Return Nothing
        End If

        ' Any pending position-driven activation is discarded first, so it cannot replace the new
        ' active row afterwards.
        grid.TempActiveRow = Nothing
        grid.ActiveRow = row
        Dim firstCol As UltraGridColumn = Me.GetFirstActivateableColumn()
        ' Setting ActiveRow can be refused, so the first cell is activated only when the new row
        ' really became the active row.
        If firstCol IsNot Nothing AndAlso grid.ActiveRow Is row Then
            grid.ActiveCell = row.Cells(firstCol)
        End If
        Me._layout.ActiveRowScrollRegion.ScrollRowIntoView(row)

        ' AfterRowInsert is raised only once the row is active and scrolled into view.
        grid.FireAfterRowInsert(New RowEventArgs(row))
        Return row
    End Function

    Private Function GetFirstActivateableColumn() As UltraGridColumn
        ' Uses the user's header order, so "first" means the leftmost visible, non-disabled column
        ' as shown on screen, not the first column in Columns.
        Dim headers As HeadersCollection = Me.OrderedColumnHeaders
        For i As Integer = 0 To headers.Count - 1
            Dim col As UltraGridColumn = headers(i).Column
            If col IsNot Nothing AndAlso Not col.Hidden AndAlso col.ActivationResolved <> Activation.Disabled Then
                Return col
            End If
        Next
        Return Nothing
    End Function

    ' The caption of this band's button in the add-new box.
    Friend ReadOnly Property AddButtonCaptionResolved() As String
        Get
            ' Returns the band header's caption; the header is created on first use if needed.
            Return Me.Header.Caption
        End Get
    End Property

    Friend ReadOnly Property AllowAddNewResolved() As AllowAddNew
        Get
            ' Follows the same chain as ResolveOverride, written out by hand: the band override
            ' first, then the layout override, then Yes when both say Default.
            Dim value As AllowAddNew = AllowAddNew.Default
            If Me.HasOverride Then value = Me._override.AllowAddNew
            If value = AllowAddNew.Default AndAlso Me._layout IsNot Nothing AndAlso Me._layout.HasOverride Then value = Me._layout.Override.AllowAddNew
            If value = AllowAddNew.Default Then value = AllowAddNew.Yes
            Return value
        End Get
    End Property

#End Region ' Data binding

#Region "Resolved settings"

    ' The band's override wins over the layout's; the result is the first value that is not
    ' the default sentinel.
    Private Function ResolveOverride(Of T)(ByVal getter As Func(Of UltraGridOverride, T), ByVal defaultValue As T, ByVal unset As T) As T
        ' Example with AllowColSizingResolved: a band override of Default falls through, and a
        ' layout override of Synchronized is returned. If both are Default, or neither exists, the
        ' result is Free. Values are compared with Object.Equals, so enums and integers compare by
        ' value.
        If Me.HasOverride Then
            Dim v As T = getter(Me._override)
            If Not Object.Equals(v, unset) Then Return v
        End If
        If Me._layout IsNot Nothing AndAlso Me._layout.HasOverride Then
            Dim v As T = getter(Me._layout.Override)
            If Not Object.Equals(v, unset) Then Return v
        End If
        Return defaultValue
    End Function

    Friend ReadOnly Property AllowColMovingResolved() As AllowColMoving
        Get
            ' Fixed value that ignores both overrides. The same holds for the other Resolved
            ' properties below that return a constant.
            Return AllowColMoving.WithinBand
        End Get
    End Property

    Friend ReadOnly Property AllowColSizingResolved() As AllowColSizing
        Get
            Return Me.ResolveOverride(Function(o) o.AllowColSizing, AllowColSizing.Free, AllowColSizing.Default)
        End Get
    End Property

    Friend ReadOnly Property AllowColSwappingResolved() As AllowColSwapping
        Get
            Return AllowColSwapping.NotAllowed
        End Get
    End Property

    Friend ReadOnly Property AllowGroupByResolved() As DefaultableBoolean
        Get
            Return DefaultableBoolean.True
        End Get
    End Property

    Friend ReadOnly Property AllowRowFilteringResolved() As DefaultableBoolean
        Get
            Return Me.ResolveOverride(Function(o) o.AllowRowFiltering, DefaultableBoolean.False, DefaultableBoolean.Default)
        End Get
    End Property

    Friend ReadOnly Property AllowRowSummariesResolved() As AllowRowSummaries
        Get
            Return Me.ResolveOverride(Function(o) o.AllowRowSummaries, AllowRowSummaries.False, AllowRowSummaries.Default)
        End Get
    End Property

    Friend ReadOnly Property AllowUpdateResolved() As DefaultableBoolean
        Get
            Dim value As DefaultableBoolean = Me.ResolveOverride(Function(o) o.AllowUpdate, DefaultableBoolean.True, DefaultableBoolean.Default)
            ' An explicit False stays False. A True, whether set or defaulted, becomes False when
            ' the bound list is read-only.
            If value = DefaultableBoolean.True AndAlso Me.IsReadOnly Then
                Return DefaultableBoolean.False
            End If
            Return value
        End Get
    End Property

    ' A click in a drop-down's list picks the row; in the grid it edits the cell.
    Friend ReadOnly Property CellClickActionResolved() As CellClickAction
        Get
            ' The drop-down test runs first, so a CellClickAction override has no effect inside a
            ' drop-down.
            If Me._layout IsNot Nothing AndAlso TypeOf Me._layout.Grid Is UltraDropDownBase Then
                Return CellClickAction.RowSelect
            End If
            Return Me.ResolveOverride(Function(o) o.CellClickAction, CellClickAction.Edit, CellClickAction.Default)
        End Get
    End Property

    Friend ReadOnly Property CellMultiLineResolved() As DefaultableBoolean
        Get
            Return DefaultableBoolean.False
        End Get
    End Property

    Friend ReadOnly Property CellPaddingResolved() As Integer
        Get
            ' -1 is the unset marker for padding and spacing, so an explicit 0 on the band is kept
            ' instead of falling through to the layout.
            Return Me.ResolveOverride(Function(o) o.CellPadding, 0, -1)
        End Get
    End Property

    Friend ReadOnly Property CellSpacingResolved() As Integer
        Get
            Return Me.ResolveOverride(Function(o) o.CellSpacing, 0, -1)
        End Get
    End Property

    Friend ReadOnly Property ColumnAutoSizeModeResolved() As ColumnAutoSizeMode
        Get
            Return ColumnAutoSizeMode.SiblingRowsOnly
        End Get
    End Property

    ' No band-wide width: columns size to their caption and font.
    Friend ReadOnly Property ColWidthResolved() As Integer
        Get
            Return 0
        End Get
    End Property

    Friend ReadOnly Property GroupByColumnsHiddenResolved() As DefaultableBoolean
        Get
            Return DefaultableBoolean.False
        End Get
    End Property

    Friend ReadOnly Property HeaderClickActionResolved() As HeaderClickAction
        Get
            Return Me.ResolveOverride(Function(o) o.HeaderClickAction, HeaderClickAction.SortSingle, HeaderClickAction.Default)
        End Get
    End Property

    Friend ReadOnly Property RowFilterModeResolved() As RowFilterMode
        Get
            Return RowFilterMode.AllRowsInBand
        End Get
    End Property

    Friend ReadOnly Property RowSizingResolved() As RowSizing
        Get
            Return Me.ResolveOverride(Function(o) o.RowSizing, RowSizing.Free, RowSizing.Default)
        End Get
    End Property

    Friend ReadOnly Property RowSizingAreaResolved() As RowSizingArea
        Get
            Return RowSizingArea.RowSelectorsOnly
        End Get
    End Property

    Friend ReadOnly Property RowSizingAutoMaxLinesResolved() As Integer
        Get
            ' Here the unset marker and the default are both 0. A band value of 0 therefore always
            ' falls through to the layout, and the result is 0 when neither sets a value.
            Return Me.ResolveOverride(Function(o) o.RowSizingAutoMaxLines, 0, 0)
        End Get
    End Property

    Friend ReadOnly Property IsRowSizingFixed() As Boolean
        Get
            ' Both Fixed and AutoFixed count as fixed sizing.
            Return Me.RowSizingResolved = RowSizing.Fixed OrElse Me.RowSizingResolved = RowSizing.AutoFixed
        End Get
    End Property

    Friend ReadOnly Property RowSpacingAfterDefault() As Integer
        Get
            Return Me.ResolveOverride(Function(o) o.RowSpacingAfter, 0, -1)
        End Get
    End Property

    Friend ReadOnly Property RowSpacingBeforeDefault() As Integer
        Get
            Return Me.ResolveOverride(Function(o) o.RowSpacingBefore, 0, -1)
        End Get
    End Property

    Friend ReadOnly Property SelectTypeGroupByRowResolved() As SelectType
        Get
            Return SelectType.Default
        End Get
    End Property

    Friend ReadOnly Property TipStyleCellResolved() As TipStyle
        Get
            Return TipStyle.Default
        End Get
    End Property

    Friend ReadOnly Property TipStyleScrollResolved() As TipStyle
        Get
            Return TipStyle.Hide
        End Get
    End Property

    Friend ReadOnly Property ScrollTipsEnabled() As Boolean
        Get
            ' TipStyleScrollResolved is fixed at Hide, so this property is False.
            Return Me.TipStyleScrollResolved <> TipStyle.Hide
        End Get
    End Property

    ' The column whose text a scroll tip shows: the first visible one.
    Friend ReadOnly Property ScrollTipCol() As UltraGridColumn
        Get
            ' Reuses GetFirstActivateableColumn, so disabled columns are skipped as well as hidden
            ' ones. The result is Nothing when every column is hidden or disabled.
            Return Me.GetFirstActivateableColumn()
        End Get
    End Property

    Friend ReadOnly Property AutoPreviewEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property AutoPreviewField() As String
        Get
            Return Nothing
        End Get
    End Property

    Friend ReadOnly Property AutoPreviewIndentation() As Integer
        Get
            Return 0
        End Get
    End Property

    Friend ReadOnly Property AutoPreviewMaxLines() As Integer
        Get
            Return 3
        End Get
    End Property

    Friend ReadOnly Property SummaryFooterCaptionVisibleResolved() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend ReadOnly Property ShareRowBorders() As Boolean
        Get
            ' The layout decides from the row border style whether neighbouring rows draw one
            ' shared border. A band with no layout never shares borders.
            Return Me._layout IsNot Nothing AndAlso Me._layout.CanMergeAdjacentBorders(Me.BorderStyleRowResolved)
        End Get
    End Property

#End Region ' Resolved settings

#Region "Border styles"

    Private Function ResolveBorderStyle(ByVal getter As Func(Of UltraGridOverride, UIElementBorderStyle), ByVal defaultValue As UIElementBorderStyle) As UIElementBorderStyle
        ' UIElementBorderStyle.Default is the unset marker for every border style resolved through
        ' this helper.
        Return Me.ResolveOverride(getter, defaultValue, UIElementBorderStyle.Default)
    End Function

    Friend ReadOnly Property BorderStyleCellResolved() As UIElementBorderStyle
        Get
            Return Me.ResolveBorderStyle(Function(o) o.BorderStyleCell, UIElementBorderStyle.Solid)
        End Get
    End Property

    Friend ReadOnly Property BorderStyleHeaderResolved() As UIElementBorderStyle
        Get
            Return Me.ResolveBorderStyle(Function(o) o.BorderStyleHeader, UIElementBorderStyle.RaisedSoft)
        End Get
    End Property

    Friend ReadOnly Property BorderStyleRowResolved() As UIElementBorderStyle
        Get
            Return Me.ResolveBorderStyle(Function(o) o.BorderStyleRow, UIElementBorderStyle.Solid)
        End Get
    End Property

    Friend ReadOnly Property BorderStyleCardAreaResolved() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    Friend ReadOnly Property BorderStyleSummaryFooterResolved() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    Friend ReadOnly Property BorderStyleSummaryFooterCaptionResolved() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

    Friend ReadOnly Property BorderStyleSummaryValueResolved() As UIElementBorderStyle
        Get
            Return UIElementBorderStyle.Solid
        End Get
    End Property

#End Region ' Border styles

#Region "Headers"

    Friend ReadOnly Property HeaderVisible() As Boolean
        Get
            ' Fixed at False, so GetTotalHeaderHeight never adds a band header.
            Return False
        End Get
    End Property

    Friend ReadOnly Property ColHeadersVisibleResolved() As Boolean
        Get
            Return Not Me.CardView
        End Get
    End Property

    Friend ReadOnly Property GroupHeadersVisibleResolved() As Boolean
        Get
            Return Me.GroupsDisplayed
        End Get
    End Property

    Friend ReadOnly Property ActualColDisplayLevels() As Integer
        Get
            ' LevelCount returns 1, so every column sits on a single level.
            Return Me.LevelCount
        End Get
    End Property

    Public ReadOnly Property LevelCount() As Integer
        Get
            Return 1
        End Get
    End Property

    Friend ReadOnly Property ColumnsVersion() As Integer
        Get
            Return Me._columnsVersion
        End Get
    End Property

    ' Rebuilds the ordered header lists when the columns changed since the last build.
    Private Sub VerifyOrderedHeaders()
        ' The check needs both a matching version and an existing collection, so the first access
        ' always builds. A version of -1 never matches, because _columnsVersion starts at 0 and
        ' only grows.
        If Me.orderedHeadersVersion = Me._columnsVersion AndAlso Me._orderedColumnHeaders IsNot Nothing Then
            Return
        End If
        ' The version is stored before rebuilding because ResetBandOrigins at the end reads
        ' OrderedHeaders again. With the version already current, that nested call returns at once
        ' instead of recursing.
        Me.orderedHeadersVersion = Me._columnsVersion

        ' Keep the user's order for columns still there; new columns go where their header's
        ' visible position asks, else at the end.
        Dim kept As New ArrayList()
        For Each h As ColumnHeader In Me.headerOrder
            ' A header is kept only if its column is still in Columns and still owns that header
            ' object. Otherwise the stale header is dropped, and the column's current header is
            ' placed as a new one below.
            If h.Column IsNot Nothing AndAlso Me.Columns.Contains(h.Column) AndAlso h.Column.Header Is h Then
                kept.Add(h)
            End If
        Next
        For i As Integer = 0 To Me.Columns.Count - 1
            Dim h As ColumnHeader = Me.Columns(i).Header
            If Not kept.Contains(h) Then
                ' New headers are inserted one at a time in Columns order, and each insert sees
                ' the earlier ones. For example, with kept [A,B,C], a new D at position 1 gives
                ' [A,D,B,C], while a new E at position 9 or -1 is appended.
                Dim pos As Integer = h.SerializedVisiblePosition
                If pos >= 0 AndAlso pos < kept.Count Then
                    kept.Insert(pos, h)
                Else
                    kept.Add(h)
                End If
            End If
        Next
        Me.headerOrder = kept

        If Me._orderedColumnHeaders Is Nothing Then
            Me._orderedColumnHeaders = New HeadersCollection()
            Me._orderedGroupHeaders = New HeadersCollection()
        End If
        ' The collections are cleared and refilled rather than replaced, so any reference already
        ' handed out through the properties stays current.
        Me._orderedColumnHeaders.InternalClear()
        For Each h As ColumnHeader In kept
            Me._orderedColumnHeaders.InternalAdd(h)
        Next
        Me._orderedGroupHeaders.InternalClear()
        ' Group headers simply follow the order of the Groups collection; no user reordering
        ' applies to them here.
        If Me._groups IsNot Nothing Then
            For i As Integer = 0 To Me._groups.Count - 1
                Me._orderedGroupHeaders.InternalAdd(Me._groups(i).Header)
            Next
        End If
        ' Header origins depend on the order, so they are laid out again after every rebuild.
        Me.ResetBandOrigins(False)
    End Sub

    Friend ReadOnly Property OrderedColumnHeaders() As HeadersCollection
        Get
            Me.VerifyOrderedHeaders()
            Return Me._orderedColumnHeaders
        End Get
    End Property

    Friend ReadOnly Property OrderedGroupHeaders() As HeadersCollection
        Get
            Me.VerifyOrderedHeaders()
            Return Me._orderedGroupHeaders
        End Get
    End Property

    ' The headers laid out side by side: group headers when groups show, else column headers.
    Friend ReadOnly Property OrderedHeaders() As HeadersCollection
        Get
            If Me.GroupsDisplayed Then
                Return Me.OrderedGroupHeaders
            End If
            Return Me.OrderedColumnHeaders
        End Get
    End Property

    Friend Function GetVisiblePosition(ByVal column As UltraGridColumn) As Integer
        ' The index counts hidden headers too. It is -1 when the column's header is not in this
        ' band.
        Return Me.OrderedColumnHeaders.IndexOf(column.Header)
    End Function

    ' Moves a column to a new place among the band's column headers.
    Friend Sub SetVisiblePosition(ByVal column As UltraGridColumn, ByVal newPosition As Integer, ByRef posChanged As Boolean)
        Me.VerifyOrderedHeaders()
        posChanged = False
        Dim header As ColumnHeader = column.Header
        ' Positions refer to headerOrder, which includes hidden headers.
        Dim oldPosition As Integer = Me.headerOrder.IndexOf(header)
        ' Clamped into range: with four headers [A,B,C,D], moving A to 10 gives 3. The header is
        ' removed and then reinserted, so the index is its final place; moving A to 2 gives
        ' [B,C,A,D].
        newPosition = Math.Max(0, Math.Min(newPosition, Me.headerOrder.Count - 1))
        ' A column that is not in this band's order, or that is already at the requested place,
        ' changes nothing, and posChanged stays False.
        If oldPosition < 0 OrElse oldPosition = newPosition Then
            Return
        End If
        Me.headerOrder.RemoveAt(oldPosition)
        Me.headerOrder.Insert(newPosition, header)
        ' Forces the next access to copy headerOrder into the ordered collections and recompute
        ' the header origins.
        Me.orderedHeadersVersion = -1
        posChanged = True
        If Me._layout IsNot Nothing Then
            Me._layout.OnBandChanged(Me)
        End If
    End Sub

    Friend Function GetColumnAtOverallPosition(ByVal position As Integer) As UltraGridColumn
        Dim headers As HeadersCollection = Me.OrderedColumnHeaders
        If position < 0 OrElse position >= headers.Count Then
            Return Nothing
        End If
        Return headers(position).Column
    End Function

    ' The visible column next to (or first/last of) the band's columns.
    Friend Function GetRelatedVisibleCol(ByVal column As UltraGridColumn, ByVal navigation As Object, ByVal includeNonActivateable As Boolean) As UltraGridColumn
        ' navigation arrives as an Object and is cast to NavigateType. Topmost and Bottommost act
        ' like First and Last.
        Dim navType As NavigateType = CType(navigation, NavigateType)
        Dim visible As New ArrayList()
        Dim headers As HeadersCollection = Me.OrderedColumnHeaders
        For i As Integer = 0 To headers.Count - 1
            Dim col As UltraGridColumn = headers(i).Column
            If col IsNot Nothing AndAlso Not col.Hidden AndAlso (includeNonActivateable OrElse col.ActivationResolved <> Activation.Disabled) Then
                visible.Add(col)
            End If
        Next
        If visible.Count = 0 Then
            Return Nothing
        End If
        ' -1 when the given column is hidden, disabled (unless includeNonActivateable is set) or
        ' not in this band. In that case Next and Prev find nothing, while First and Last still
        ' answer.
        Dim index As Integer = visible.IndexOf(column)
        Select Case navType
            Case NavigateType.First, NavigateType.Topmost
                Return CType(visible(0), UltraGridColumn)
            Case NavigateType.Last, NavigateType.Bottommost
                Return CType(visible(visible.Count - 1), UltraGridColumn)
            Case NavigateType.Next
                If index >= 0 AndAlso index < visible.Count - 1 Then Return CType(visible(index + 1), UltraGridColumn)
            Case NavigateType.Prev
                If index > 0 Then Return CType(visible(index - 1), UltraGridColumn)
        End Select
        ' Also reached for Next at the last column, Prev at the first column, and any other
        ' navigation kind.
        Return Nothing
    End Function

    Friend Shared Function MapToNavigateType(ByVal relation As VisibleRelation) As NavigateType
        Select Case relation
            Case VisibleRelation.First
                Return NavigateType.First
            Case VisibleRelation.Last
                Return NavigateType.Last
            Case VisibleRelation.Next
                Return NavigateType.Next
            Case Else
                ' Every relation other than First, Last and Next maps to Prev.
                Return NavigateType.Prev
        End Select
    End Function

    ' The column's place among the band's synchronization slots (its ordered position).
    Friend Function GetSyncPosition(ByVal column As UltraGridColumn) As Integer
        ' Sums the spans of earlier visible columns on the same level, then returns the last slot
        ' the column covers. Example, all on one level: A with span 1, B with span 2 and C with
        ' span 1 give A 0, B 2 (slots 1 to 2) and C 3. The column itself need not be visible; -1
        ' means it is not in this band.
        Dim position As Integer = 0
        Dim headers As HeadersCollection = Me.OrderedColumnHeaders
        For i As Integer = 0 To headers.Count - 1
            Dim col As UltraGridColumn = headers(i).Column
            If col Is column Then
                Return position + col.ColSpan - 1
            End If
            If col IsNot Nothing AndAlso Not col.Hidden AndAlso col.Level = column.Level Then
                position += col.ColSpan
            End If
        Next
        Return -1
    End Function

    Friend Function GetColAtSyncPosition(ByVal syncPosition As Integer, ByVal level As Integer, ByVal exclusiveRegion As ColScrollRegion) As UltraGridColumn
        Dim headers As HeadersCollection = Me.OrderedColumnHeaders
        For i As Integer = 0 To headers.Count - 1
            Dim col As UltraGridColumn = headers(i).Column
            ' A column matches only if its ExclusiveColScrollRegion is exactly the given region,
            ' so passing Nothing matches columns that have no exclusive region.
            If col IsNot Nothing AndAlso Not col.Hidden AndAlso col.Level = level AndAlso col.Header.ExclusiveColScrollRegion Is exclusiveRegion AndAlso Me.GetSyncPosition(col) = syncPosition Then
                Return col
            End If
        Next
        Return Nothing
    End Function

    Friend Function GetColumnHeaderHeight() As Integer
        If Not Me.ColHeadersVisibleResolved Then
            Return 0
        End If
        Return Me.GetColumnHeaderHeightIgnoreHidden()
    End Function

    ' The height the column headers need for the tallest header font.
    Friend Function GetColumnHeaderHeightIgnoreHidden() As Integer
        ' Computed once and cached until cachedHeaderHeight is reset to -1 by a sub-object change,
        ' ClearCachedHeaderFontHeights or OnBaseFontChanged.
        If Me.cachedHeaderHeight < 0 Then
            Dim fontHeight As Integer = 0
            If Me._layout IsNot Nothing AndAlso Me._layout.Grid IsNot Nothing Then
                fontHeight = CType(Me._layout.Grid, Control).Font.Height
            End If
            ' The grid's font sets the floor, and a header font can only raise it. Hidden columns
            ' count too, so the height does not change when columns are hidden or shown.
            For i As Integer = 0 To Me.Columns.Count - 1
                Dim appData As New AppearanceData()
                Me.Columns(i).Header.ResolveAppearance(appData, AppearancePropFlags.FontData)
                If appData.HasFontData AndAlso Me._layout IsNot Nothing Then
                    fontHeight = Math.Max(fontHeight, Me._layout.CalculateFontHeight(appData))
                End If
            Next
            Dim border As Integer = If(Me._layout Is Nothing, 0, Me._layout.GetBorderThickness(Me.BorderStyleHeaderResolved))
            ' For example, a font height of 13 with a 1-pixel header border gives 13 + 2*1 + 4 =
            ' 19.
            Me.cachedHeaderHeight = fontHeight + 2 * border + HEADER_MARGIN
        End If
        Return Me.cachedHeaderHeight
    End Function

    ' Group headers take a line only when they show.
    Friend ReadOnly Property GroupHeaderHeight() As Integer
        Get
            ' Uses the column header height, so the group header line and the column header line
            ' are equally tall.
            Return If(Me.GroupHeadersVisibleResolved, Me.GetColumnHeaderHeightIgnoreHidden(), 0)
        End Get
    End Property

    ' Band header, group headers and column headers stacked.
    Friend ReadOnly Property GetTotalHeaderHeight() As Integer
        Get
            Dim height As Integer = 0
            If Me.HeaderVisible Then
                height += Me.Header.GetBandHeaderHeight()
            End If
            height += Me.GroupHeaderHeight
            height += Me.GetColumnHeaderHeight()
            Return height
        End Get
    End Property

    Friend Sub ClearCachedHeaderFontHeights()
        Me.cachedHeaderHeight = -1
    End Sub

    Friend Sub OnBaseFontChanged()
        ' A base font change can alter every header and row height. The header cache and each
        ' column's font cache are cleared, and the row height version is bumped.
        Me.cachedHeaderHeight = -1
        Me._majorRowHeightVersion += 1
        For i As Integer = 0 To Me.Columns.Count - 1
            Me.Columns(i).ClearFontCache()
        Next
    End Sub

#End Region ' Headers

#Region "Origins and extents"

    Friend ReadOnly Property HasRowSelectors() As Boolean
        Get
            ' Row selectors are on by default; an override has to say False to remove them.
            Dim value As DefaultableBoolean = Me.ResolveOverride(Function(o) o.RowSelectors, DefaultableBoolean.True, DefaultableBoolean.Default)
            Return value = DefaultableBoolean.True AndAlso Not Me.CardView
        End Get
    End Property

    Friend ReadOnly Property RowSelectorWidthResolved() As Integer
        Get
            Return PRE_ROW_SELECTOR_WIDTH
        End Get
    End Property

    Friend ReadOnly Property RowSelectorExtent() As Integer
        Get
            Return If(Me.HasRowSelectors, Me.RowSelectorWidthResolved, 0)
        End Get
    End Property

    ' Room in front of the row selector for expansion indicators.
    Friend ReadOnly Property PreRowAreaExtent() As Integer
        Get
            ' For example, an expandable band with row selectors reserves 18 + 18 = 36 pixels
            ' before its first cell.
            If Me.CardView Then
                Return 0
            End If
            If Me.Expandable Then
                Return PRE_ROW_SELECTOR_WIDTH
            End If
            Return 0
        End Get
    End Property

    Friend Function GetOrigin() As Integer
        Return Me.GetOrigin(BandOrigin.PreRowArea)
    End Function

    ''' <summary>
    ''' Each origin is a fixed offset from the band's left edge. With origin 20 on an expandable
    ''' band with row selectors, PreRowArea is 20, RowSelector is 38 and RowCellArea is 56.
    ''' </summary>
    Friend Function GetOrigin(ByVal bandOrigin As BandOrigin) As Integer
        Select Case bandOrigin
            Case bandOrigin.RowSelector
                Return Me.origin + Me.PreRowAreaExtent
            Case bandOrigin.RowCellArea
                Return Me.origin + Me.PreRowAreaExtent + Me.RowSelectorExtent
            Case Else
                Return Me.origin
        End Select
    End Function

    Friend Function GetExtent() As Integer
        Return Me.GetExtent(BandOrigin.PreRowArea)
    End Function

    Friend Function GetExtent(ByVal bandOrigin As BandOrigin) As Integer
        ' Measured from the chosen origin to the band's right edge, so origin plus extent is the
        ' same for every choice. With 300 pixels of columns and the band above, 56 + 300 = 38 +
        ' 318 = 20 + 336 = 356.
        Dim extent As Integer = Me.GetActualWidth(False)
        Select Case bandOrigin
            Case bandOrigin.RowCellArea
                Return extent
            Case bandOrigin.RowSelector
                Return extent + Me.RowSelectorExtent
            Case Else
                Return extent + Me.RowSelectorExtent + Me.PreRowAreaExtent
        End Select
    End Function

    ' Total width of the visible columns (or groups).
    Friend Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
        Dim width As Integer = 0
        ' OrderedHeaders returns group headers when groups are displayed, so the width then comes
        ' from the groups rather than from the columns.
        Dim headers As HeadersCollection = Me.OrderedHeaders
        For i As Integer = 0 To headers.Count - 1
            If Not headers(i).Hidden Then
                width += headers(i).GetActualWidth(ignoreDraggingWidth)
            End If
        Next
        Return width
    End Function

    Friend Sub AdjustOrigin(ByVal adjustment As Integer)
        ' Shifts the stored origin by the given amount; a negative value moves it left.
        Me.origin += adjustment
    End Sub

    Friend ReadOnly Property OriginAdjustmentDuringColSynch() As Integer
        Get
            Return Me.originAdjustment
        End Get
    End Property

    Friend Sub AdjustWidthDuringColSynch(ByVal adjustment As Integer)
        Me.originAdjustment += adjustment
    End Sub

    ' Places the bands one after another as the view style asks and lays the band's headers
    ' out from the row selector origin; allBands also repositions every band of the layout.
    Friend Sub ResetBandOrigins(ByVal allBands As Boolean)
        If Me._layout Is Nothing Then
            Return
        End If
        If allBands Then
            Me._layout.ResetBandOrigins()
            Return
        End If

        ' Header origins are relative to the band's cell area and start at 0. For example, widths
        ' 60, hidden, 80 give origins 0, 0 and 60. The first and last non-hidden headers are
        ' flagged FirstItem and LastItem.
        Dim headers As HeadersCollection = Me.OrderedHeaders
        Dim position As Integer = 0
        Dim first As HeaderBase = Nothing
        Dim last As HeaderBase = Nothing
        For i As Integer = 0 To headers.Count - 1
            Dim h As HeaderBase = headers(i)
            ' Every flag is cleared first, so a header that was first or last before a reorder or
            ' a hide loses its flag.
            h.FirstItem = False
            h.LastItem = False
            If Not h.Hidden Then
                If first Is Nothing Then
                    first = h
                    h.FirstItem = True
                End If
                last = h
            End If
        Next
        If last IsNot Nothing Then
            last.LastItem = True
        End If
        For i As Integer = 0 To headers.Count - 1
            Dim h As HeaderBase = headers(i)
            If h.Hidden Then
                h.SetOrigin(0)
            Else
                h.SetOrigin(position)
                position += h.Extent
            End If
        Next
        ' Any width added by AdjustWidthDuringColSynch is discarded once the origins are laid out
        ' afresh.
        Me.originAdjustment = 0
    End Sub

    Friend Sub SetOrigin(ByVal newOrigin As Integer)
        Me.origin = newOrigin
    End Sub

    ' Spreads the available width over the visible columns in proportion to their widths.
    Friend Sub FitColumnsToWidth(ByVal requiredExtent As Integer)
        ' The cell area width left inside requiredExtent after the band's origin, pre-row area and
        ' row selector. For example, required 400, origin 0, and 18 + 18 for the pre-row area and
        ' selector give 364.
        Dim available As Integer = requiredExtent - Me.PreRowAreaExtent - Me.RowSelectorExtent - Me.GetOrigin()
        Dim current As Integer = Me.GetActualWidth(True)
        ' Nothing to do when there is no room, no width to scale, or the widths already fit
        ' exactly.
        If available <= 0 OrElse current <= 0 OrElse available = current Then
            Return
        End If
        Dim headers As HeadersCollection = Me.OrderedColumnHeaders
        Dim visible As New ArrayList()
        For i As Integer = 0 To headers.Count - 1
            If Not headers(i).Hidden AndAlso headers(i).Column IsNot Nothing Then
                visible.Add(headers(i).Column)
            End If
        Next
        Dim remaining As Integer = available
        ' Each column except the last is scaled by available/current and rounded down. The last
        ' column takes whatever is left, so rounding loses no pixels: widths 50 and 150 fitted
        ' into 300 give floor(50*300/200) = 75, then 300 - 75 = 225. Minimum widths win over the
        ' proportion, so earlier columns raised to their minimum leave less for the last one.
        For i As Integer = 0 To visible.Count - 1
            Dim col As UltraGridColumn = CType(visible(i), UltraGridColumn)
            Dim w As Integer
            If i = visible.Count - 1 Then
                w = remaining
            Else
                w = CInt(Math.Floor(CDbl(col.GetActualWidth(True)) * available / current))
            End If
            w = Math.Max(w, col.MinWidthActual)
            col.SetWidth(w, False, False, False, False, False)
            ' Subtracts the width the column reports after SetWidth, not w, so the remainder
            ' follows the widths actually applied.
            remaining -= col.GetActualWidth(True)
        Next
        Me.ResetBandOrigins(False)
    End Sub

#End Region ' Origins and extents

#Region "Rows"

    ' The height a row needs for the band's font, borders and padding.
    Friend Function GetMinRowHeight() As Integer
        Dim fontHeight As Integer = 0
        If Me._layout IsNot Nothing AndAlso Me._layout.Grid IsNot Nothing Then
            ' The grid's font sets the floor, and each column's cell font can only raise it.
            fontHeight = CType(Me._layout.Grid, Control).Font.Height
            For i As Integer = 0 To Me.Columns.Count - 1
                Dim appData As New AppearanceData()
                Dim context As New ResolveAppearanceContext(GetType(UltraGridCell), AppearancePropFlags.FontData)
                Me.Columns(i).ResolveAppearance(appData, context)
                If appData.HasFontData Then
                    fontHeight = Math.Max(fontHeight, Me._layout.CalculateFontHeight(appData))
                End If
            Next
        End If
        ' Without a layout, a 1-pixel border is assumed and the font height stays 0.
        Dim border As Integer = If(Me._layout Is Nothing, 1, Me._layout.GetBorderThickness(Me.BorderStyleCellResolved))
        ' For example, font 13, a 1-pixel border, padding 0 and spacing 0 give 13 + 4 + 2 = 19.
        ' Padding 2 and spacing 1 would add 2*(2+1) = 6 more.
        Return fontHeight + CELL_TEXT_MARGIN + 2 * border + 2 * (Me.CellPaddingResolved + Me.CellSpacingResolved)
    End Function

    Friend ReadOnly Property RowHeightResolved() As Integer
        Get
            ' A synchronized height set by ResizeRow wins. Otherwise DefaultRowHeight applies
            ' (band, then layout, with -1 unset and 0 default), but never below the minimum: a
            ' default of 15 with a minimum of 19 gives 19.
            If Me.RowSizingResolved = RowSizing.Sychronized AndAlso Me.synchronizedRowHeight > 0 Then
                Return Me.synchronizedRowHeight
            End If
            Return Math.Max(Me.ResolveOverride(Function(o) o.DefaultRowHeight, 0, -1), Me.GetMinRowHeight())
        End Get
    End Property

    Friend ReadOnly Property MajorRowHeightVersion() As Integer
        Get
            Return Me._majorRowHeightVersion
        End Get
    End Property

    Friend ReadOnly Property SynchronizedRowHeightVersion() As Integer
        Get
            Return Me._synchronizedRowHeightVersion
        End Get
    End Property

    Friend ReadOnly Property IsRowHeightDirty() As Boolean
        Get
            Return False
        End Get
    End Property

    ' Gives a row a new height; with synchronized sizing every row of the band follows.
    Friend Sub ResizeRow(ByVal row As UltraGridRow, ByVal newHeight As Integer, ByVal byMouse As Boolean)
        ' In synchronized mode the row itself is not resized. The stored height and its new
        ' version make RowHeightResolved return that height for every row of the band.
        If Me.RowSizingResolved = RowSizing.Sychronized Then
            Me.synchronizedRowHeight = newHeight
            Me._synchronizedRowHeightVersion += 1
        Else
            row.SetHeight(newHeight)
        End If
        If Me._layout IsNot Nothing Then
            ' Any resize moves the rows below it, so the scroll positions, the visible rows and
            ' the grid element are all marked for recalculation.
            Me._layout.BumpScrollRowPositionVersion()
            Me._layout.RowScrollRegions.DirtyAllVisibleRows()
            Me._layout.DirtyGridElement()
        End If
    End Sub

    ' Indent of a group-by row: one step per group-by level above it.
    Friend Function CalcGroupByRowIndent(ByVal groupByRow As UltraGridGroupByRow) As Integer
        Dim level As Integer = 0
        Dim parent As UltraGridRow = groupByRow.ParentRow
        ' Counting stops at the first ancestor that is not a group-by row, such as a data row of
        ' the parent band. For example, a group-by row under two group-by rows is indented 2 *
        ' GROUP_BY_ROW_INDENT.
        While parent IsNot Nothing AndAlso TypeOf parent Is UltraGridGroupByRow
            level += 1
            parent = parent.ParentRow
        End While
        Return level * ViewStyleBase.GROUP_BY_ROW_INDENT
    End Function

    Friend Property GroupByHierarchyVersion() As Integer
        Get
            Return Me._groupByHierarchyVersion
        End Get
        Set(ByVal value As Integer)
            ' The setter and BumpGroupByHierarchyVersion both bump the layout's scroll position
            ' version, since a change in grouping moves rows.
            Me._groupByHierarchyVersion = value
            If Me._layout IsNot Nothing Then
                Me._layout.BumpScrollRowPositionVersion()
            End If
        End Set
    End Property

    Friend Sub BumpGroupByHierarchyVersion()
        Me._groupByHierarchyVersion += 1
        If Me._layout IsNot Nothing Then
            Me._layout.BumpScrollRowPositionVersion()
        End If
    End Sub

    ' Gives the new row the group-by values of the group it is added to.
    Friend Sub SetGroupByValues(ByVal groupByRow As UltraGridGroupByRow, ByVal row As UltraGridRow)
        Dim gbr As UltraGridGroupByRow = groupByRow
        ' Walks from the innermost group upward. Grouped by Country then City, a row added under
        ' "Paris" inside "France" gets City = Paris and Country = France. The walk ends at the
        ' first parent that is not a group-by row.
        While gbr IsNot Nothing
            row.Cells(gbr.Column).Value = gbr.Value
            gbr = TryCast(gbr.ParentRow, UltraGridGroupByRow)
        End While
    End Sub

    ' Changes the sort of a column. Without add (or with singleSort) the other non-group-by
    ' sorted columns are dropped. A header click comes here: under SortSingle it sorts by the
    ' clicked column alone.
    Friend Sub SetSortedColumn(ByVal column As UltraGridColumn, ByVal sortIndicator As SortIndicator, ByVal add As Boolean)
        ' With SortSingle as the header click action, singleSort is True, so even add = True drops
        ' the other sorted columns.
        Me.SetSortedColumn(column, sortIndicator, add, Me.HeaderClickActionResolved = HeaderClickAction.SortSingle)
    End Sub

    Friend Sub SetSortedColumn(ByVal column As UltraGridColumn, ByVal sortIndicator As SortIndicator, ByVal add As Boolean, ByVal singleSort As Boolean)
        Dim grid As UltraGrid = If(Me._layout Is Nothing, Nothing, TryCast(Me._layout.Grid, UltraGrid))
        ' While the grid is initializing, no sort events are raised, so the change cannot be
        ' cancelled and is applied silently.
        If grid IsNot Nothing AndAlso Not grid.Initializing Then
            Dim e As New BeforeSortChangeEventArgs(Me, Me.SortedColumns)
            grid.FireEvent(GridEventIds.BeforeSortChange, e)
            If e.Cancel Then
                Return
            End If
        End If

        Dim sorted As SortedColumnsCollection = Me.SortedColumns
        If sortIndicator = SortIndicator.None OrElse sortIndicator = SortIndicator.Disabled Then
            ' A group-by column stays in the sorted columns when its sort is turned off; only its
            ' indicator changes below.
            If Not column.IsGroupByColumn Then
                sorted.InternalRemove(column)
            End If
        Else
            If Not add OrElse singleSort Then
                ' Iterates backward because items are removed inside the loop. Group-by columns
                ' and the target column are kept: sorted [Country (group-by), Name, Age] with a
                ' single sort on Age leaves [Country, Age], and Name's indicator is cleared.
                For i As Integer = sorted.Count - 1 To 0 Step -1
                    Dim other As UltraGridColumn = sorted(i)
                    If other IsNot column AndAlso Not other.IsGroupByColumn Then
                        sorted.InternalRemove(other)
                        other.InternalSetSortIndicator(SortIndicator.None)
                    End If
                Next
            End If
            ' A column that is already sorted keeps its place in the sort order; only its
            ' indicator changes.
            If sorted.IndexOf(column) < 0 Then
                sorted.InternalAdd(column)
            End If
        End If
        column.InternalSetSortIndicator(sortIndicator)
        ' The sort version is bumped and listeners are told before the rows are dirtied and
        ' AfterSortChange is raised.
        sorted.BumpSortVersion()
        sorted.OnSortChanged()

        If Me._layout IsNot Nothing Then
            Me._layout.RowScrollRegions.DirtyAllVisibleRows()
            Me._layout.DirtyGridElement()
        End If
        If grid IsNot Nothing AndAlso Not grid.Initializing Then
            grid.FireEvent(GridEventIds.AfterSortChange, New BandEventArgs(Me))
        End If
    End Sub

    ' The value a filter compares: the cell's value, or its text for a value list column.
    Friend Shared Function GetValueForFilterComparision(ByVal row As UltraGridRow, ByVal column As UltraGridColumn) As Object
        ' With a value list, the displayed text is compared, so a filter on a shown text matches
        ' rows whose stored value displays as that text.
        If column.HasValueList Then
            Return row.GetCellText(column)
        End If
        Return row.GetCellValue(column)
    End Function

    ' Fills the filter drop-down of a column: the special entries, then the distinct values.
    Friend Sub LoadFilterValueList(ByVal valueList As ValueList, ByVal headerElem As HeaderUIElement, ByVal shiftKeyDown As Boolean)
        ' The list is rebuilt from scratch each time. The four special entries are always added
        ' first, even when no values follow.
        valueList.ValueListItems.Clear()
        valueList.ValueListItems.Add(ColumnFiltersCollection.FILTER_ALL, ColumnFiltersCollection.FILTER_ALL)
        valueList.ValueListItems.Add(ColumnFiltersCollection.FILTER_CUSTOM, ColumnFiltersCollection.FILTER_CUSTOM)
        valueList.ValueListItems.Add(ColumnFiltersCollection.FILTER_BLANKS, ColumnFiltersCollection.FILTER_BLANKS)
        valueList.ValueListItems.Add(ColumnFiltersCollection.FILTER_NONBLANKS, ColumnFiltersCollection.FILTER_NONBLANKS)

        Dim header As ColumnHeader = TryCast(headerElem.Header, ColumnHeader)
        If header Is Nothing OrElse header.Column Is Nothing OrElse Me._layout Is Nothing Then
            Return
        End If
        Dim column As UltraGridColumn = header.Column
        Dim seen As New Hashtable()
        Dim values As New ArrayList()
        Dim rows As RowsCollection = Me._layout.Rows
        ' Distinct values come only from the top-level rows, and only for a root band; a child
        ' band's drop-down gets just the special entries.
        If Me._parentBand Is Nothing AndAlso rows IsNot Nothing Then
            For i As Integer = 0 To rows.Count - 1
                Dim value As Object = rows(i).GetCellValue(column)
                ' Nothing and DBNull are skipped, and the Hashtable removes duplicates by Equals
                ' and hash code, keeping the order in which values were first seen until sorting.
                If value IsNot Nothing AndAlso Not TypeOf value Is DBNull AndAlso Not seen.ContainsKey(value) Then
                    seen(value) = True
                    values.Add(value)
                End If
            Next
        End If
        ' Sorting throws when the values cannot be compared with each other, for example mixed
        ' types. The error is swallowed, and the values are added in whatever order the list then
        ' holds.
        Try
            values.Sort()
        Catch
        End Try
        For Each value As Object In values
            ' Each item keeps the raw value as its data and the value's string form as its display
            ' text.
            valueList.ValueListItems.Add(value, Convert.ToString(value))
        Next
    End Sub

#End Region ' Rows

#Region "Card view"

    Public ReadOnly Property CardView() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend ReadOnly Property CardAreaMarginsResolved() As Integer
        Get
            Return 6
        End Get
    End Property

    Friend ReadOnly Property CardSpacingHorizontal() As Integer
        Get
            Return 6
        End Get
    End Property

    Friend ReadOnly Property CardSpacingVertical() As Integer
        Get
            Return 6
        End Get
    End Property

    Friend ReadOnly Property CardCaptionHeight() As Integer
        Get
            ' A shown caption takes the height of a column header; a hidden caption takes none.
            Return If(Me.CardSettings.ShowCaption, Me.GetColumnHeaderHeightIgnoreHidden(), 0)
        End Get
    End Property

    Friend ReadOnly Property CardLabelHeightDefault() As Integer
        Get
            Return Me.GetMinRowHeight()
        End Get
    End Property

    ' Labels are as wide as the widest column caption.
    Friend ReadOnly Property CardLabelWidthResolved() As Integer
        Get
            Dim width As Integer = 0
            For i As Integer = 0 To Me.Columns.Count - 1
                If Not Me.Columns(i).Hidden Then
                    ' Zero when every column is hidden.
                    width = Math.Max(width, Me.Columns(i).CardLabelSize.Width)
                End If
            Next
            Return width
        End Get
    End Property

    Private ReadOnly Property CardCellWidth() As Integer
        Get
            ' A positive card width setting wins; otherwise cells are as wide as the widest
            ' visible column.
            Dim width As Integer = Me.CardSettings.Width
            If width <= 0 Then
                For i As Integer = 0 To Me.Columns.Count - 1
                    If Not Me.Columns(i).Hidden Then
                        width = Math.Max(width, Me.Columns(i).Width)
                    End If
                Next
            End If
            Return width
        End Get
    End Property

    Friend ReadOnly Property CardHeight() As Integer
        Get
            ' The caption plus each visible column's cell height, so hiding a column shortens
            ' every card.
            Dim height As Integer = Me.CardCaptionHeight
            For i As Integer = 0 To Me.Columns.Count - 1
                If Not Me.Columns(i).Hidden Then
                    height += Me.Columns(i).CardCellHeight
                End If
            Next
            Return height
        End Get
    End Property

    Friend ReadOnly Property CardHeightCompressed() As Integer
        Get
            Return Me.CardCaptionHeight
        End Get
    End Property

    Friend Function CalculateRequiredCardAreaHeight(ByVal rowCount As Integer) As Integer
        ' Each card row takes its card height plus one spacing, then one extra spacing and both
        ' margins are added. For example, 2 rows of 100-pixel cards with spacing 6 and margins 6
        ' give 2*106 + 6 + 12 = 230.
        Return rowCount * (Me.CardHeight + Me.CardSpacingVertical) + Me.CardSpacingVertical + 2 * Me.CardAreaMarginsResolved
    End Function

    Friend Function CalculateRequiredCardAreaWidth(ByVal cardCount As Integer) As Integer
        ' Each card is as wide as its label column plus its cell column plus one spacing; one
        ' extra spacing and both margins are added once.
        Return cardCount * (Me.CardLabelWidthResolved + Me.CardCellWidth + Me.CardSpacingHorizontal) + Me.CardSpacingHorizontal + 2 * Me.CardAreaMarginsResolved
    End Function

    Friend Function GetTotalRowsInCardArea(ByVal cardAreaHeight As Integer) As Integer
        Dim perCard As Integer = Me.CardHeight + Me.CardSpacingVertical
        ' Guards against division by zero when the cards have no height.
        If perCard <= 0 Then
            Return 1
        End If
        ' Rounds down but never goes below one. For example, 230 pixels with 106-pixel steps and
        ' 12 pixels of margins gives (230 - 12) \ 106 = 2, and even a too-small area reports 1.
        Return Math.Max(1, (cardAreaHeight - 2 * Me.CardAreaMarginsResolved) \ perCard)
    End Function

    Friend Function GetLastDisplayableCardLabel(ByVal row As UltraGridRow) As HeaderBase
        Dim headers As HeadersCollection = Me.OrderedColumnHeaders
        ' Scans the ordered headers from the end. The row is not consulted, so every card gets the
        ' same last label.
        For i As Integer = headers.Count - 1 To 0 Step -1
            If Not headers(i).Hidden Then
                Return headers(i)
            End If
        Next
        Return Nothing
    End Function

    Friend Sub ValidateColumnCardFontCache()
    End Sub

#End Region ' Card view

#Region "Appearances"

    ' Merges the appearance the override holds for the context: edit, active, selected,
    ' alternate or row selector states first, then the plain cell, row or header appearance.
    Friend Sub MergeOverrideAppearances(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal index As UltraGridOverride.OverrideAppearanceIndex)
        If Me.HasOverride Then
            ' Only the band's own override is merged here; ResolveAppearance merges the layout's
            ' override afterwards.
            Me._override.MergeAppearance(index, appData, context.UnresolvedProps)
        End If
    End Sub

    Friend Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
        Dim index As UltraGridOverride.OverrideAppearanceIndex
        Dim isCell As Boolean = context.ObjectType Is GetType(UltraGridCell)
        Dim isHeader As Boolean = context.ObjectType IsNot Nothing AndAlso GetType(HeaderBase).IsAssignableFrom(context.ObjectType)

        ' Exactly one override appearance is chosen, by this priority: edit, active cell, active
        ' row, selected, alternate, row selector, preview, then by object type. For example, a
        ' selected cell in an alternate row uses SelectedCell, not RowAlternate.
        If context.IsInEdit Then
            index = UltraGridOverride.OverrideAppearanceIndex.EditCell
        ElseIf context.IsActiveCell Then
            index = UltraGridOverride.OverrideAppearanceIndex.ActiveCell
        ElseIf context.IsActiveRow Then
            index = UltraGridOverride.OverrideAppearanceIndex.ActiveRow
        ElseIf context.IsSelected Then
            ' SelectedRow is used for anything selected that is not a cell, headers included.
            index = If(isCell, UltraGridOverride.OverrideAppearanceIndex.SelectedCell, UltraGridOverride.OverrideAppearanceIndex.SelectedRow)
        ElseIf context.IsAlternate Then
            index = UltraGridOverride.OverrideAppearanceIndex.RowAlternate
        ElseIf context.IsRowSelector Then
            index = UltraGridOverride.OverrideAppearanceIndex.RowSelector
        ElseIf context.IsRowPreview Then
            index = UltraGridOverride.OverrideAppearanceIndex.RowPreview
        ElseIf isHeader Then
            index = UltraGridOverride.OverrideAppearanceIndex.Header
        ElseIf isCell Then
            index = UltraGridOverride.OverrideAppearanceIndex.Cell
        Else
            index = UltraGridOverride.OverrideAppearanceIndex.Row
        End If

        ' The band's override is merged before the layout's, and both receive the unresolved flags
        ' carried by the same context.
        Me.MergeOverrideAppearances(appData, context, index)
        If Me._layout IsNot Nothing Then
            Me._layout.MergeOverrideAppearances(appData, context, index)
        End If

        ' The built-in look of the states: the active row and selections are highlighted,
        ' the cell being edited shows the window colors.
        If context.IsInEdit Then
            Me.ResolveStateColors(appData, context, SystemColors.Window, SystemColors.WindowText)
        ElseIf context.IsSelected OrElse (context.IsActiveRow AndAlso Not context.IsActiveCell) Then
            Me.ResolveStateColors(appData, context, SystemColors.Highlight, SystemColors.HighlightText)
        End If

        ' Cells and rows fall back to the layout's appearance; headers look like buttons.
        If Not context.IsInEdit AndAlso Not context.IsSelected AndAlso Not context.IsActiveRow AndAlso Not context.IsActiveCell AndAlso Not context.IsAlternate AndAlso Me._layout IsNot Nothing Then
            Me._layout.ResolveAppearance(appData, context)
            If isHeader Then
                Me._layout.ResolveColors(appData, context, SystemColors.Control, SystemColors.ControlDark, SystemColors.ControlText, False)
            End If
        End If
    End Sub

    Private Sub ResolveStateColors(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext, ByVal backColor As Color, ByVal foreColor As Color)
        ' Only colors that are still unresolved are set, and their flags are cleared so later
        ' resolution steps do not overwrite them.
        If (context.UnresolvedProps And AppearancePropFlags.BackColor) <> 0 Then
            appData.BackColor = backColor
            context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.BackColor
        End If
        If (context.UnresolvedProps And AppearancePropFlags.ForeColor) <> 0 Then
            appData.ForeColor = foreColor
            context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.ForeColor
        End If
    End Sub

#End Region ' Appearances

#Region "ISelectionStrategyProvider"

    Private ReadOnly Property SelectionStrategyCell() As ISelectionStrategy Implements ISelectionStrategyProvider.SelectionStrategyCell
        Get
            If Me.selectionStrategyCellValue Is Nothing Then
                ' Created on first request for the grid the layout belongs to. The layout must be
                ' set and its grid must implement ISelectionManager, or the cast fails.
                Me.selectionStrategyCellValue = New SelectionStrategyExtended(CType(Me._layout.Grid, ISelectionManager))
            End If
            Return Me.selectionStrategyCellValue
        End Get
    End Property

    Private ReadOnly Property SelectionStrategyColumn() As ISelectionStrategy Implements ISelectionStrategyProvider.SelectionStrategyColumn
        Get
            If Me.selectionStrategyColumnValue Is Nothing Then
                ' Same extended strategy type as for cells, but a separate instance for columns.
                Me.selectionStrategyColumnValue = New SelectionStrategyExtended(CType(Me._layout.Grid, ISelectionManager))
            End If
            Return Me.selectionStrategyColumnValue
        End Get
    End Property

    Private ReadOnly Property SelectionStrategyRow() As ISelectionStrategy Implements ISelectionStrategyProvider.SelectionStrategyRow
        Get
            If Me.selectionStrategyRowValue Is Nothing Then
                ' Same extended strategy type again, but a separate instance for rows.
                Me.selectionStrategyRowValue = New SelectionStrategyExtended(CType(Me._layout.Grid, ISelectionManager))
            End If
            Return Me.selectionStrategyRowValue
        End Get
    End Property

#End Region ' ISelectionStrategyProvider

End Class

''' <summary>
''' A band above another one whose columns the lower band's columns line up with.
''' </summary>
Friend Class SynchedBandAbove

    ''' <summary>
    ''' The band this node stands for in the chain.
    ''' </summary>
    Private bandValue As UltraGridBand
    ''' <summary>
    ''' The next band further up the synchronized chain; Nothing ends the chain.
    ''' </summary>
    Friend synchedBandAbove As SynchedBandAbove

    Friend Sub New(ByVal band As UltraGridBand, ByVal above As SynchedBandAbove)
        Me.bandValue = band
        Me.synchedBandAbove = above
    End Sub

    Friend ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.bandValue
        End Get
    End Property

End Class
