Imports System.ComponentModel
Imports System.Windows.Forms
Imports Infragistics.Shared

''' <summary>This object contains a strongly typed collection of UltraGridRow objects which can be enumerated to access the rows or counted to determine the number of rows in this collection.</summary>
''' <remarks>The collection can be enumerated using a For-Each statement. In addition, an integer indexer is provided which returns the element of the collection at the specified index. A count of the elements can be obtained using the Count property of the collection.</remarks>
Public Class RowsCollection
    Inherits SubObjectsCollectionBase
    Implements IComparer

#Region "Private Members"

    Private _band As UltraGridBand
    Private _parentRow As UltraGridRow
    Private verifiedGroupBySortDirectionAscending As Boolean
    Private _unsortedActualRows As ArrayList = Nothing
    Private _firstVisibleCard As UltraGridRow = Nothing
    Private _verifyVersion As Integer = 0
    Private _cardAreaHeight As Integer = 0
    Private _cardAreaHeightInCards As Integer = 0
    Private rowsDirty As Boolean = False
    Private sorting As Boolean = False
    Private sortVersion As Integer = 0
    Private _groupByColumn As UltraGridColumn = Nothing

    ' Cached versions so that the rows collection gets resorted whenever
    ' the group-by hierarchy changes.
    Private verifiedGroupByHierarchyVersion As Integer = -1
    Private verifiedGroupByHierarchyBandsVersion As Integer = -1
    Private verifiedGroupByStyleVersion As Integer = -1

    ' Reentrancy flags for InitNonGroupByRows and InitGroupByRows.
    Private inInitGroupByRows As Boolean = False
    Private inInitNonGroupByRows As Boolean = False

    Private inSyncRows As Boolean = False

    Private oldBoundList As IBindingList = Nothing
    Private _listChangedHandler As ListChangedEventHandler = Nothing

    Private _rowFiltersVersion As Integer = 0
    Private _columnFilters As ColumnFiltersCollection = Nothing

    Private _summaryValues As SummaryValuesCollection = Nothing
    Private dataChangedVersionNumber As Integer = 0

    ' Getting the list directly off the parent row every time is expensive,
    ' so the list is cached along with the parent list object it came from.
    Private lastParentListObject As Object = Nothing
    Private cachedList As IList = Nothing

    Private verifiedVisibleIndexVersion As Integer = -1
    Private cachedVisibleRowCount As Integer = -1

    Private fireInitializeRowsOnAllRow As Boolean = False

#End Region

#Region "Constructor"

    Friend Sub New(ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow)
        Me.Initialize(band, parentRow, Nothing)
    End Sub

    ' Overload that takes the group-by column, for callers that know which
    ' column they want to group by before constructing this object.
    Friend Sub New(ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow, ByVal groupByColumn As UltraGridColumn)
        Me.Initialize(band, parentRow, groupByColumn)
    End Sub

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The empty collection has no band or parent row, and Initialize is never called for it.
    ''' </summary>
    Friend Shared Function CreateEmptyRowsCollection() As RowsCollection
        Return New RowsCollection()
    End Function

    Friend Sub Initialize(ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow, ByVal groupByColumn As UltraGridColumn)
        ' A band is required. Binding happens only for bands that hook into their list.
        If band Is Nothing Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_238"))
        End If

        Me._band = band
        Me._parentRow = parentRow
        Me._groupByColumn = groupByColumn

        If band IsNot Nothing Then
            If band.HookIntoList Then
                Me.BindToList()
            End If
        End If
    End Sub

#End Region

#Region "SummaryValues"

    ''' <summary>
    ''' Contains the Summary Values for the rows in this collection
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">
    ''' The <b>SummaryValues</b> contains <see cref="SummaryValue"/> instances, representing
    ''' the summary values for the rows. The collection of summary values are what appears in the
    ''' summary footer of the rows.
    ''' </p>
    ''' </remarks>
    Public ReadOnly Property SummaryValues() As SummaryValuesCollection
        Get
            If Me._summaryValues Is Nothing Then
                Me._summaryValues = New SummaryValuesCollection(Me)
            End If

            Return Me._summaryValues
        End Get
    End Property

    Friend ReadOnly Property HasVisibleSummaryValues() As Boolean
        Get
            ' Band-level checks come first, so SummaryValues is allocated only for bands that
            ' show footer summaries.
            Return Me.Band.HasSummaries AndAlso Me.Band.Summaries.HasSummaryVisibleInFooter AndAlso
                Me.HasSummaryValues AndAlso Me.SummaryValues.GetSummaryFooterHeight() > 0
        End Get
    End Property

    Friend ReadOnly Property HasSummaryValues() As Boolean
        Get
            Return Me.SummaryValues.Count > 0
        End Get
    End Property

    Friend ReadOnly Property HasSummaryValuesAllocated() As Boolean
        Get
            Return Me._summaryValues IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Summaries are dirtied from the top-level collection, which owns the data-changed
    ''' counter. Nested group-by collections forward the call there.
    ''' </summary>
    Friend Sub DataChanged_DirtySummaries()
        If Me.IsTopLevel Then
            Me.dataChangedVersionNumber += 1

            ' Don't allocate the summaries collection just for the sake of dirtying it.
            Dim dirtySummaries As Boolean = Me.HasSummaryValuesAllocated AndAlso Me.HasSummaryValues

            ' This collection and every ancestor collection with summaries are told that this
            ' band changed. The data area is redrawn if any of them reported dirty summaries.
            Dim rows As RowsCollection = Me
            While rows IsNot Nothing
                If rows.HasSummaryValuesAllocated AndAlso rows.HasSummaryValues Then
                    dirtySummaries = If(rows.SummaryValues.DirtySummaryValues(Me.Band), True, dirtySummaries)
                End If
                rows = If(rows.ParentRow IsNot Nothing, rows.ParentRow.ParentCollection, Nothing)
            End While

            If dirtySummaries Then
                Dim gridElement As UIElement = Nothing

                If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing Then
                    gridElement = Me.Band.Layout.UIElement
                End If

                If gridElement IsNot Nothing Then
                    Dim dataAreaElement As UIElement = gridElement.GetDescendant(GetType(DataAreaUIElement))

                    If dataAreaElement IsNot Nothing Then
                        dataAreaElement.DirtyChildElements()
                    End If
                End If
            End If
        Else
            Me.TopLevelRowsCollection.DataChanged_DirtySummaries()
        End If
    End Sub

    Friend ReadOnly Property DataChangedVersion() As Integer
        Get
            If Me.IsTopLevel Then
                Return Me.dataChangedVersionNumber
            End If

            Return Me.TopLevelRowsCollection.dataChangedVersionNumber
        End Get
    End Property

#End Region

#Region "Column Filters Related"

    ''' <summary>
    ''' Returns the collection of column filters whose <b>ColumnFilter.ColumnName</b> can be
    ''' the column key of any column in the <b>UltraGridBand</b>.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">You can use column filters to specify different filter conditions for different
    ''' columns in the band.
    ''' </p>
    ''' </remarks>
    Public ReadOnly Property ColumnFilters() As ColumnFiltersCollection
        Get
            If Me._columnFilters Is Nothing Then
                Me._columnFilters = New ColumnFiltersCollection(Me.Band)
                AddHandler Me._columnFilters.SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._columnFilters
        End Get
    End Property

    Friend ReadOnly Property HasColumnFilters() As Boolean
        Get
            Return Me._columnFilters IsNot Nothing AndAlso Me._columnFilters.Count > 0
        End Get
    End Property

    Friend ReadOnly Property AreAnyFiltersActive() As Boolean
        Get
            Dim filterMode As RowFilterMode = Me.Band.RowFilterModeResolved

            ' In AllRowsInBand mode the band's filters apply. Otherwise this collection's own
            ' column filters apply.
            If RowFilterMode.AllRowsInBand = filterMode Then
                Return Me.Band.AreAnyBandFiltersActive
            Else
                Return Me.HasColumnFilters AndAlso Me.ColumnFilters.IsAnyColumnFilterActive
            End If
        End Get
    End Property

    ''' <summary>
    ''' The sum of this collection's and the layout's filter versions, so bumping either one
    ''' invalidates cached filter results.
    ''' </summary>
    Friend ReadOnly Property RowFiltersVersion() As Integer
        Get
            Dim ret As Integer = Me._rowFiltersVersion

            ' Guard against null layout
            If Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing Then
                ret += Me._band.Layout.RowFiltersVersion
            End If

            Return ret
        End Get
    End Property

    Friend Sub BumpRowFiltersVersion()
        Me._rowFiltersVersion += 1
    End Sub

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        If Me._columnFilters IsNot Nothing AndAlso propChange.Source Is Me._columnFilters Then
            Me.BumpRowFiltersVersion()

            ' Only in SiblingRowsOnly mode do this collection's column filters decide
            ' visibility, so only then are the rows relaid.
            If RowFilterMode.SiblingRowsOnly = Me.Band.RowFilterModeResolved Then
                Me.RowsChangedHelper()
            End If
        End If
    End Sub

    Friend Function InternalTraverseRowsHelper(ByVal band As UltraGridBand, ByVal rowCallback As RowsCollection.IRowCallback, ByVal recursive As Boolean) As Boolean
        Dim i As Integer = 0
        While i < Me.Count
            Dim row As UltraGridRow = Me.Item(i)

            ' Make sure the row's band is the one we're looking for.
            If row.Band Is band Then
                ' Execute callback for every row.
                If Not rowCallback.ProcessRow(row) Then
                    ' Bail if indicated by the callback.
                    Return False
                End If
            End If

            ' Check for null for the childBands collection.
            If recursive AndAlso row.ChildBands IsNot Nothing Then
                Dim testBand As UltraGridBand = band
                Dim testParentBand As UltraGridBand = row.Band

                ' Only descend if the band asked for is the row's band or a descendant of it.
                If testBand.IsDescendantOfBand(testParentBand) OrElse testBand Is testParentBand Then
                    For ic As Integer = 0 To row.ChildBands.Count - 1
                        Dim childBand As UltraGridChildBand = row.ChildBands(ic)
                        Dim bandChild As UltraGridBand = childBand.Band

                        If bandChild Is testBand OrElse testBand.IsDescendantOfBand(bandChild) Then
                            ' At most one child band leads to the requested band, so the loop
                            ' stops after it unless the callback asked to stop.
                            If childBand.Rows.InternalTraverseRowsHelper(band, rowCallback, recursive) Then
                                Exit For
                            Else
                                Return False ' Bail if indicated by the callback's children.
                            End If
                        End If
                    Next
                End If
            End If

            i += 1
        End While

        Return True ' Tell whoever invoked me to continue on.
    End Function

    ''' <summary>
    ''' Same as above but all rows
    ''' </summary>
    ''' <param name="rowCallback">Callback to execute for one row.</param>
    ''' <returns>Whether traversing should continue.  False if the callback told us to bail.</returns>
    ''' <param name = "recursive"></param>
    ''' <param name = "onlyAllocatedRows"></param>
    Friend Function InternalTraverseRowsHelper(ByVal rowCallback As RowsCollection.IRowCallback, ByVal recursive As Boolean, ByVal onlyAllocatedRows As Boolean) As Boolean
        Dim i As Integer = 0
        While i < Me.Count
            Dim row As UltraGridRow = Me.Item(i)

            ' Execute callback for every row.
            If Not rowCallback.ProcessRow(row) Then
                ' Bail if indicated by the callback.
                Return False
            End If

            If recursive Then
                If Not onlyAllocatedRows OrElse row.childBands IsNot Nothing Then
                    ' Check for null for the childBands collection.
                    If row.ChildBands IsNot Nothing Then
                        For ic As Integer = 0 To row.ChildBands.Count - 1
                            Dim childBand As UltraGridChildBand = row.ChildBands(ic)

                            ' With onlyAllocatedRows, child bands whose rows were never
                            ' initialized are skipped, so traversal does not create them.
                            If Not onlyAllocatedRows OrElse childBand.HaveRowsBeenInitialized Then
                                If childBand.Rows IsNot Nothing Then
                                    ' Bail if indicated by the callback's children.
                                    If Not childBand.Rows.InternalTraverseRowsHelper(rowCallback, recursive, onlyAllocatedRows) Then
                                        Return False
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            i += 1
        End While

        Return True ' Tell whoever invoked me to continue on.
    End Function

#End Region

#Region "List Binding"

    ''' <summary>
    ''' The handler delegate is created once and reused, so RemoveHandler and AddHandler always
    ''' receive the same instance.
    ''' </summary>
    Private ReadOnly Property ListChangedHandler() As ListChangedEventHandler
        Get
            If Me._listChangedHandler Is Nothing Then
                Me._listChangedHandler = New ListChangedEventHandler(AddressOf Me.OnListChanged)
            End If

            Return Me._listChangedHandler
        End Get
    End Property

    Friend ReadOnly Property VerifyVersion() As Integer
        Get
            Return Me.TopLevelRowsCollection._verifyVersion
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing for rows of other collections and for list indexes outside the current
    ''' list, for example when the list shrank before a resync.
    ''' </summary>
    Friend Function InternalGetListObjectForRow(ByVal row As UltraGridRow) As Object
        If Me IsNot row.ParentCollection Then
            Return Nothing
        End If

        Dim listIndex As Integer = row.ListIndex

        Dim dataList As IList = Me.Data_List

        If dataList Is Nothing Then
            Return Nothing
        End If

        If listIndex < 0 OrElse listIndex >= dataList.Count Then
            Return Nothing
        End If

        Return dataList(listIndex)
    End Function

    ''' <summary>
    ''' For a child band, the list is read from the parent row's list object through the parent
    ''' column. A group-by parent is first replaced by its actual ancestor row.
    ''' </summary>
    Friend ReadOnly Property Data_List() As IList
        Get
            If Me.Band Is Nothing Then
                Return Nothing
            End If

            If Me.Band.ParentBand Is Nothing Then
                Return Me.Band.List
            End If

            ' Check for the parent row and if it's a group-by row get the actual ancestor row
            Dim ancestorRow As UltraGridRow = Me.ParentRow
            If ancestorRow IsNot Nothing AndAlso TypeOf ancestorRow Is UltraGridGroupByRow Then
                ancestorRow = ancestorRow.FindActualAncestorRow
            End If

            If ancestorRow Is Nothing Then
                Return Nothing
            End If

            Dim parentListObject As Object = ancestorRow.ParentCollection.InternalGetListObjectForRow(ancestorRow)

            If parentListObject Is Nothing Then
                Return Nothing
            End If

            ' Use the list cached off the parent list object if it hasn't changed.
            If Me.lastParentListObject Is parentListObject AndAlso Me.cachedList IsNot Nothing Then
                Return Me.cachedList
            End If

            Me.lastParentListObject = parentListObject

            Me.cachedList = TryCast(Me._band.ParentColumn.PropertyDescriptor.GetValue(parentListObject), IList)

            ' A new child list is hooked for ListChanged as soon as it is seen.
            If Me.cachedList IsNot Nothing AndAlso Me.cachedList IsNot Me.oldBoundList Then
                Me.BindToList(TryCast(Me.cachedList, IBindingList))
            End If

            Return Me.cachedList
        End Get
    End Property

    Friend ReadOnly Property IsBoundToBindingList() As Boolean
        Get
            Return Me.Band.BindingList IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property BindingList() As IBindingList
        Get
            Return TryCast(Me.Data_List, IBindingList)
        End Get
    End Property

    ' If we are not bound to the binding list anymore, make sure we unhook ourselves.
    Friend Sub UnBind()
        If Me.oldBoundList IsNot Nothing Then
            RemoveHandler Me.oldBoundList.ListChanged, Me.ListChangedHandler
            Me.oldBoundList = Nothing
        End If
    End Sub

    Friend Sub BindToList()
        Me.BindToList(Me.BindingList)
    End Sub

    ''' <summary>
    ''' Only top-level collections whose band allows it listen to ListChanged. Passing the same
    ''' list again does nothing, so the handler is never added twice.
    ''' </summary>
    Friend Sub BindToList(ByVal newList As IBindingList)
        If Me._band Is Nothing OrElse Not Me.Band.HookIntoList Then
            Return
        End If

        ' Only the top level rows collection hooks into the list.
        If Not Me.IsTopLevel Then
            Return
        End If

        If newList Is Nothing Then
            ' A null list turns HookIntoList off, so later calls return at the first check.
            Me._band.HookIntoList = False
        End If

        If newList Is Me.oldBoundList Then
            Return
        End If

        If Me.oldBoundList IsNot Nothing Then
            RemoveHandler Me.oldBoundList.ListChanged, Me.ListChangedHandler
        End If

        Me.oldBoundList = Nothing

        If newList IsNot Nothing Then
            AddHandler newList.ListChanged, Me.ListChangedHandler
            Me.oldBoundList = newList
        End If
    End Sub

    Private Function AllocateNewRow(ByVal listIndex As Integer) As UltraGridRow
        ' Create a new row
        Dim row As UltraGridRow = New UltraGridRow(Me.Band, listIndex, Me)

        Return row
    End Function

    Friend Sub GetRowListIndex(ByVal row As UltraGridRow, ByRef cachedIndex As Integer)
        ' The cached index is reused while it is in range and still points to this row.
        ' Otherwise it is looked up again.
        If cachedIndex >= 0 AndAlso cachedIndex < Me.UnSortedActualRows.Count AndAlso row Is Me.UnSortedActualRows(cachedIndex) Then
            Return
        End If

        cachedIndex = Me.UnSortedActualRows.IndexOf(row)
    End Sub

    ' Common method used by various actions that indicate that rows have changed
    ' in any way such as the group by mode changed, or the sorted columns changed etc.
    Private Sub RowsChangedHelper()
        ' The row count is dirtied even when the parent row is collapsed. Scroll regions and
        ' layout are only dirtied when the rows can be seen.
        Me.DirtyScrollabelRowCountHelper()

        ' Don't mess around with scroll positions if the parent row is collapsed.
        If Me.ParentRow Is Nothing OrElse Me.ParentRow.Expanded Then
            If Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing Then
                ' Dirty the row scroll regions since they may contain rows that
                ' are no longer valid in their current place.
                Me._band.Layout.RowScrollRegions.DirtyAllVisibleRows()

                ' It is safer to dirty the grid element to get everything relayed out.
                Me._band.Layout.DirtyGridElement()
            End If
        End If
    End Sub

    ''' <summary>
    ''' When every ancestor is the current row, the band's own list is the one the data source
    ''' exposes. Otherwise the per-row list is used.
    ''' </summary>
    Friend ReadOnly Property ResolvedDataList() As IList
        Get
            If Me._band IsNot Nothing Then
                If Me._band.ParentBand Is Nothing OrElse (Me._parentRow IsNot Nothing AndAlso Me._parentRow.AreAllAncestorsCurrentRows) Then
                    Return Me._band.List
                End If
            End If

            Return Me.Data_List
        End Get
    End Property

    ''' <summary>
    ''' Handles one ListChanged notification by patching the actual rows in place where
    ''' possible, so the whole collection does not have to be resynchronized.
    ''' </summary>
    Friend Sub OnListChangedHelper(ByVal e As ListChangedEventArgs)
        ' While row synchronization is suspended just mark the rows dirty.
        Dim grid As UltraGridBase = Me.Band.Layout.Grid
        ' While row synchronization is suspended, changes are only recorded as dirty rows. The
        ' next access then does a full SyncRows.
        If grid IsNot Nothing AndAlso grid.RowSynchronizationSuspended Then
            Me.DirtyRows()
            Return
        End If

        ' Unbind if this collection no longer belongs to a valid parent row or to the layout.
        If (Me.ParentRow IsNot Nothing AndAlso Not Me.ParentRow.IsStillValid) OrElse (Me.ParentRow Is Nothing AndAlso Me IsNot Me.Band.Layout.Rows) Then
            Me.UnBind()
            Return
        End If

        ' Check if the list has changed (we may need to hook into the list changed event now)
        If Me.BindingList IsNot Me.oldBoundList Then
            Me.BindToList()
        End If

        ' The verify version is bumped before the checks below, so child collections and
        ' summaries are invalidated even when the event itself is ignored.
        Me.BumpVerifyVersion() ' let us know something about the rows has changed

        ' Use the UnSortedActualRows instead of the list because in group-by mode
        ' that's the place from where rows are removed.
        Dim actualRows As ArrayList = Me.UnSortedActualRows

        Dim resolvedBindingList As IBindingList = TryCast(Me.ResolvedDataList, IBindingList)
        ' Without an IBindingList there is no reliable count to check the events against, so
        ' nothing is patched here.
        If resolvedBindingList Is Nothing Then
            Return
        End If

        Select Case e.ListChangedType
            Case ListChangedType.ItemChanged
                Dim index As Integer = e.NewIndex

                ' An index outside the known rows is ignored. An index below zero reports a
                ' structural change and triggers a full resynchronization.
                If index >= 0 AndAlso index < actualRows.Count Then
                    Dim row As UltraGridRow = DirectCast(actualRows(index), UltraGridRow)

                    ' Set the child rows collections to dirty so they get reinitialized
                    ' the next time they are used.
                    If row IsNot Nothing Then
                        ' Child row collections are marked stale because the changed record
                        ' may now expose different child lists.
                        row.BumpChildRowsVerifyVersion()
                    End If

                    If row IsNot Nothing Then
                        If row.ParentRow Is Nothing OrElse row.ParentRow.Expanded Then
                            row.InvalidateItemAllRegions()
                        End If
                    End If

                    ' This condition only holds for a child collection whose ancestors are not
                    ' all current rows.
                    If Me._parentRow IsNot Nothing AndAlso Not Me._parentRow.AreAllAncestorsCurrentRows Then
                        ' Fire InitializeRow event off of existing rows
                        row.FireInitializeRow()
                    End If
                ElseIf index < 0 Then
                    Me.InitRows() ' Done because the data structure has changed
                End If

            Case ListChangedType.Reset
                Me.InitRows()

            Case ListChangedType.ItemDeleted
                ' The list of the underlying view can lag the logical list by one record,
                ' so only proceed if the actual rows are longer than the list.
                If actualRows.Count <= resolvedBindingList.Count Then
                    Return
                End If

                Dim index As Integer = e.NewIndex ' index of deleted rec.
                If index >= 0 AndAlso index < actualRows.Count Then
                    Dim r As UltraGridRow = DirectCast(actualRows(index), UltraGridRow)
                    ' The row is removed from the data-order list first. SyncRows_Remove then
                    ' removes it from whichever sorted or grouped collection holds it.
                    actualRows.RemoveAt(index)

                    Me.SyncRows_Remove(r)

                    ' flag current deleted row.
                    r.OnDeleted()

                    If Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing Then
                        Me._band.Layout.RowScrollRegions.DirtyAllVisibleRows()
                    End If

                    Me.RowsChangedHelper()
                End If

            Case ListChangedType.ItemAdded
                ' The list of the underlying view can lag the logical list by one record,
                ' so only proceed if the actual rows are shorter than the list.
                If actualRows.Count >= resolvedBindingList.Count Then
                    Return
                End If

                Dim index As Integer = e.NewIndex

                ' NewIndex may equal the current count, which appends the row at the end.
                If index >= 0 AndAlso index <= actualRows.Count Then
                    If Me.Band.HookIntoList Then
                        ' The data-order list now matches the data list, so a pending dirty
                        ' flag must not throw this incremental add away with a full resync.
                        Me.rowsDirty = False
                    End If

                    Dim row As UltraGridRow = Me.AllocateNewRow(index)

                    ' Alert the view so the rows are in sync.
                    actualRows.Insert(index, row)

                    ' Only sort the rows if there are sorted columns. Otherwise, insert
                    ' the row at the right index.
                    If Me.Band IsNot Nothing AndAlso Not Me.Band.HasSortedColumns Then
                        Me.SyncRows_Add(row, index)
                    Else
                        Me.SyncRows_Add(row)
                    End If

                    ' The row is flagged as an add row before InitializeRow fires.
                    row.InternalSetIsAddRow(True)

                    ' Update Band.addedRow
                    If Me.Band.inAddNew Then
                        Me.Band.addedRow = row
                    End If

                    ' Row counts and scroll regions are refreshed before InitializeRow so
                    ' handlers see a consistent layout.
                    Me.RowsChangedHelper()

                    ' Alert the grid that the row has been added so it can be initialized as
                    ' necessary. This needs to be done after the row is added to the list.
                    row.FireInitializeRow()
                End If

            Case ListChangedType.ItemMoved
                Dim oldIndex As Integer = e.OldIndex
                Dim newIndex As Integer = e.NewIndex

                If oldIndex >= 0 AndAlso oldIndex < actualRows.Count AndAlso
                    newIndex >= 0 AndAlso newIndex < actualRows.Count Then
                    Dim r As UltraGridRow = DirectCast(actualRows(oldIndex), UltraGridRow)

                    ' If the rows don't match, leave the indexes as they are.
                    If r.ListIndex = oldIndex Then
                        actualRows.RemoveAt(oldIndex)
                        ' Only the moved row's list index is updated here.
                        r.InternalSetListIndex(newIndex)
                        actualRows.Insert(newIndex, r)

                        Me.RowsChangedHelper()
                    End If
                End If
        End Select

        ' Drop-downs are notified after every handled event, including ignored ones that
        ' return before this point only through the early Returns above.
        If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing AndAlso
            TypeOf Me.Band.Layout.Grid Is UltraDropDownBase Then
            DirectCast(Me.Band.Layout.Grid, UltraDropDownBase).FireListChanged()
        End If
    End Sub

    ' Fired by the IBindingList.ListChanged event - when this occurs, we
    ' resync the rows in the list to the rows collection.
    Private Sub OnListChanged(ByVal sender As Object, ByVal e As ListChangedEventArgs)
        Try
            Me.OnListChangedHelper(e)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region

#Region "Row Remove Methods"

    ''' <summary>
    ''' Child collections use the row count manager of their parent child band. Root collections
    ''' use the layout's.
    ''' </summary>
    Friend ReadOnly Property ScrollableRowCountManager() As ScrollableRowCountManager
        Get
            ' If this rows collection is a child row's rows collection then
            ' delegate the task to the child band.
            If Me._parentRow IsNot Nothing Then
                Return DirectCast(Me.ParentChildBand, IScrollableRowCountManagerOwner).ScrollableRowCountManager
            Else
                Return DirectCast(Me._band.Layout, IScrollableRowCountManagerOwner).ScrollableRowCountManager
            End If
        End Get
    End Property

    Private Sub InternalRemoveHelper(ByVal row As UltraGridRow)
        Try
            MyBase.InternalRemove(row)

            If Me._unsortedActualRows IsNot Nothing Then
                Me._unsortedActualRows.Remove(row)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub InternalAddHelper(ByVal row As UltraGridRow)
        MyBase.InternalAdd(row)

        If Me._unsortedActualRows IsNot Nothing Then
            Me._unsortedActualRows.Add(row)
        End If
    End Sub

    ''' <summary>
    ''' Clearing also drops the data-order list. It is recreated empty on the next access.
    ''' </summary>
    Friend Sub InternalClearHelper()
        MyBase.InternalClear()

        If Me._unsortedActualRows IsNot Nothing Then
            Me._unsortedActualRows.Clear()
            Me._unsortedActualRows = Nothing
        End If
    End Sub

#End Region

#Region "Dirty Rows Methods"

    ''' <summary>
    ''' While synchronization is suspended, the next SyncRows is also asked to fire
    ''' InitializeRow on every reused row.
    ''' </summary>
    Friend Sub DirtyRows()
        Me.rowsDirty = True

        ' While row synchronization is suspended remember to fire InitializeRow
        ' on all rows during the next synchronization.
        If Not Me.fireInitializeRowsOnAllRow AndAlso Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing _
            AndAlso Me._band.Layout.Grid IsNot Nothing AndAlso Me._band.Layout.Grid.RowSynchronizationSuspended Then
            Me.fireInitializeRowsOnAllRow = True
        End If

        Me.BumpVerifyVersion()
    End Sub

    Friend Sub BumpVerifyVersion()
        Me._verifyVersion += 1

        Me.DataChanged_DirtySummaries()
    End Sub

    Friend ReadOnly Property IsRowsDirty() As Boolean
        Get
            Return Me.rowsDirty
        End Get
    End Property

#End Region

#Region "UnSortedActualRows property"

    ''' <summary>
    ''' Collections under group-by rows share the data-order list of their top-level collection
    ''' instead of keeping one of their own.
    ''' </summary>
    Friend ReadOnly Property UnSortedActualRows() As ArrayList
        Get
            If Me.ParentRow IsNot Nothing AndAlso TypeOf Me.ParentRow Is UltraGridGroupByRow Then
                Dim gbr As UltraGridGroupByRow = DirectCast(Me.ParentRow, UltraGridGroupByRow)

                Return gbr.ParentCollection.UnSortedActualRows
            Else
                If Me._unsortedActualRows Is Nothing Then
                    Me._unsortedActualRows = New ArrayList()
                End If

                Return Me._unsortedActualRows
            End If
        End Get
    End Property

#End Region

#Region "SortGroupByRows"

    ' Sorts the group by rows without reiniting all the rows.
    ' Used when the groupby sort direction is changed.
    Private Sub SortGroupByRowsHelper()
        ' The group-by rows are already in order for the old direction, so reversing the list
        ' gives the new order. Only this level is reversed; nested collections check their own
        ' direction when accessed.
        If Me.List.Count > 0 Then
            If SortIndicator.Ascending = Me.GroupByColumn.SortIndicator Then
                If Not Me.verifiedGroupBySortDirectionAscending Then
                    Me.List.Reverse()

                    Me.verifiedGroupBySortDirectionAscending = True
                End If
            Else
                If Me.verifiedGroupBySortDirectionAscending Then
                    Me.List.Reverse()

                    Me.verifiedGroupBySortDirectionAscending = False
                End If
            End If
        End If
    End Sub

#End Region

#Region "VerifyGroupByVersion"

    ''' <summary>
    ''' Rebuilds or reorders the rows when the group-by style, the band's group-by hierarchy,
    ''' the column's hierarchy, or the group-by sort direction changed since the last check.
    ''' </summary>
    Private Sub VerifyGroupByVersion()
        ' Prevent the infinite recursion from SyncRows.
        If Me.inSyncRows Then
            Return
        End If

        ' rowsAreGrouped is HasSortedColumns, as the code is written. Grouping itself is
        ' checked further down through ViewStyleBand and GroupByColumn.
        Dim rowsAreGrouped As Boolean = Me.Band.HasSortedColumns

        If rowsAreGrouped OrElse Me.Band.IsSortedColumnsCollectionCreated Then
            ' Prevent the recursive calls while the sorted columns are being processed.
            If Me.Band.SortedColumns.inProcessingNewSortedColumns Then
                Return
            End If
        End If

        If Me.verifiedGroupByStyleVersion <> Me._band.Layout.GroupByStyleVersion OrElse
            Me.verifiedGroupByHierarchyBandsVersion <> Me._band.GroupByHierarchyVersion Then

            ' Collections under group-by rows are rebuilt by their top-level collection, not
            ' here.
            If Not (TypeOf Me.ParentRow Is UltraGridGroupByRow) Then
                If ViewStyleBand.OutlookGroupBy = Me._band.Layout.ViewStyleBand AndAlso Me._band.HasGroupBySortColumns Then
                    Me.InitGroupByRows()
                Else
                    Me.InitNonGroupByRows()
                End If

                ' These don't get updated in the init methods, so do it now so we won't
                ' tight loop calling them.
                Me.verifiedGroupByStyleVersion = Me._band.Layout.GroupByStyleVersion
                Me.verifiedGroupByHierarchyBandsVersion = Me._band.GroupByHierarchyVersion

                ' Save the new column hierarchy version and sort direction
                If Me.GroupByColumn IsNot Nothing Then
                    Me.verifiedGroupByHierarchyVersion = Me.GroupByColumn.GroupByHierarchyVersion
                    Me.verifiedGroupBySortDirectionAscending = SortIndicator.Ascending = Me.GroupByColumn.SortIndicator
                End If

                Me.DirtyScrollabelRowCountHelper()
            End If
        End If

        ' The remaining checks only apply in OutlookGroupBy view when there are sorted
        ' columns.
        If Not rowsAreGrouped OrElse ViewStyleBand.OutlookGroupBy <> Me._band.Layout.ViewStyleBand Then
            Return
        End If

        If Me.GroupByColumn Is Nothing Then
            Return
        End If

        If Me.verifiedGroupByHierarchyVersion <> Me.GroupByColumn.GroupByHierarchyVersion Then
            Me.InitGroupByRows()

            Me.verifiedGroupBySortDirectionAscending = SortIndicator.Ascending = Me.GroupByColumn.SortIndicator
            Me.verifiedGroupByHierarchyVersion = Me.GroupByColumn.GroupByHierarchyVersion
            Me.verifiedGroupByHierarchyBandsVersion = Me._band.GroupByHierarchyVersion

            ' Reset the column scroll positions
            Me.Band.Layout.ColScrollRegions.DirtyMetrics(False)
            Me.DirtyScrollabelRowCountHelper()
        End If

        ' When only the direction flipped, the existing group-by rows are reversed instead of
        ' rebuilt.
        If Me.verifiedGroupBySortDirectionAscending <> (SortIndicator.Ascending = Me.GroupByColumn.SortIndicator) Then
            Me.SortGroupByRowsHelper()

            Me.DirtyScrollabelRowCountHelper()

            Me.verifiedGroupBySortDirectionAscending = SortIndicator.Ascending = Me.GroupByColumn.SortIndicator
        End If
    End Sub

#End Region

#Region "EnsureSortOrder"

    ''' <summary>
    ''' Sorts the list in place when the band's sort version differs from the version last
    ''' applied. Group-by collections are skipped because they are built already in order.
    ''' </summary>
    Private Sub EnsureSortOrder()
        ' if there are sortedcolumns...
        Dim sc As SortedColumnsCollection = If(Me.Band.IsSortedColumnsCollectionCreated, Me._band.SortedColumns, Nothing)

        ' If null or we are currently in the process of
        ' updating the sortedcolumns just bail
        If sc Is Nothing OrElse sc.inProcessingNewSortedColumns Then
            Return
        End If

        ' No sorting is needed when the versions match, when there are no sorted columns, or
        ' when this collection holds group-by rows.
        If sc.SortVersion = Me.sortVersion OrElse sc.Count < 1 OrElse Me.GroupByColumn IsNot Nothing Then
            Return
        End If

        ' The version is recorded before sorting so the sort is not attempted again, even if
        ' it fails.
        Me.sortVersion = Me._band.SortedColumns.SortVersion

        ' Use the internal copy of the list in order to call Array.Sort
        ' passing this object as the IComparer.
        If Me.List.Count > 1 Then
            Dim temp As Object() = Me.All
            ' Now sort using the IComparer interface implemented by this class
            Array.Sort(temp, DirectCast(Me, IComparer))

            ' IsReadOnly reports False only while sorting is set, so the sorted array can be
            ' written back through All.
            Me.sorting = True
            Me.All = temp
            Me.sorting = False
        End If

        ' clear the cached visible indexes
        Me.Band.Layout.BumpScrollRowPositionVersion()
    End Sub

#End Region

#Region "IComparer interface implemented"

    ''' <summary>
    ''' Sorts rows by the band's sorted columns in order. The first column that differs decides,
    ''' and a descending indicator negates that result.
    ''' </summary>
    Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        Dim nResult As Integer = 0

        ' A Nothing entry sorts before every row, or after every row when the first sorted
        ' column is descending.
        If x Is Nothing Then
            If y Is Nothing Then
                Return 0
            End If

            If Me._band.SortedColumns(0).SortIndicator = SortIndicator.Descending Then
                Return 1
            Else
                Return -1
            End If
        End If

        If y Is Nothing Then
            If Me._band.SortedColumns(0).SortIndicator = SortIndicator.Descending Then
                Return -1
            Else
                Return 1
            End If
        End If

        Dim xval As Object, yval As Object
        Dim row1 As UltraGridRow = TryCast(x, UltraGridRow)
        Dim row2 As UltraGridRow = TryCast(y, UltraGridRow)

        Dim column As UltraGridColumn

        Dim comparer As IComparer = Nothing

        For i As Integer = 0 To Me._band.SortedColumns.Count - 1
            ' Loop through the sorted columns and compare the
            ' respective cell values that are in the sorted columns
            column = Me._band.SortedColumns(i)

            ' Ensure we only compare against the columns that exist on the grid
            If column.Index >= 0 Then
                ' Get the user specified sort comparer first off the column.
                comparer = column.SortComparer

                Dim cell1 As UltraGridCell = Nothing
                Dim cell2 As UltraGridCell = Nothing

                xval = Nothing
                yval = Nothing

                ' A column's SortComparer receives the two cells, not their values.
                If comparer IsNot Nothing Then
                    ' A user-defined comparer compares the cells.
                    cell1 = row1.Cells(column)
                    cell2 = row2.Cells(column)

                    nResult = comparer.Compare(cell1, cell2)
                Else
                    ' If the column is bound then use the row's GetCellValue method to
                    ' get the data source value of the cell
                    If column.IsBound Then
                        xval = row1.GetCellValue(column)
                        yval = row2.GetCellValue(column)
                    Else
                        xval = row1.Cells(column).Value
                        yval = row2.Cells(column).Value
                    End If

                    ' Compare the text if the editor doesn't compare by value.
                    Dim editor As EmbeddableEditorBase = column.Editor

                    ' When the editor does not compare by value, the displayed text is
                    ' compared instead of the value.
                    If editor IsNot Nothing AndAlso Not editor.ComparesByValue(column.EditorOwnerInfo, Nothing) Then
                        xval = row1.GetCellText(column)
                        yval = row2.GetCellText(column)
                    End If

                    nResult = DefaultCompare(xval, yval)
                End If

                If nResult <> 0 Then
                    If Me._band.SortedColumns(i).SortIndicator = SortIndicator.Descending Then
                        nResult *= -1
                    End If

                    Return nResult
                End If
            End If
        Next

        ' If the values were equal then use the original ListIndex of the two
        ' rows for their return value. This will ensure that the sort stays consistent.
        If nResult = 0 AndAlso
            row1 IsNot Nothing AndAlso
            row2 IsNot Nothing AndAlso
            row1 IsNot row2 Then
            nResult = If(row1.ListIndex < row2.ListIndex, -1, 1)
        End If

        Return nResult
    End Function

    ' Compares objects using the default comparison method.
    Friend Shared Function DefaultCompare(ByVal x As Object, ByVal y As Object) As Integer
        If x Is Nothing OrElse x.GetType() Is GetType(DBNull) Then
            If y Is Nothing OrElse y.GetType() Is GetType(DBNull) Then ' added DBNull condition
                Return 0
            Else
                Return -1
            End If
        End If

        If y Is Nothing OrElse y.GetType() Is GetType(DBNull) Then ' added DBNull condition
            Return 1
        End If

        ' compare for different types is not implemented
        If x.GetType() IsNot y.GetType() Then
            Throw New Exception(SR.GetString("LE_Exception_240"))
        End If

        ' IComparable is tried first. The type checks below apply only to values that do not
        ' implement it, and any other type falls back to comparing ToString text in the
        ' current culture.
        Dim ix As IComparable = TryCast(x, IComparable)
        If ix IsNot Nothing Then
            Return ix.CompareTo(y)
        End If

        ' Check for value ordering of the known types if IComparable
        ' interface is not implemented.
        Dim nResult As Integer = 0

        Dim xType As Type = x.GetType()
        If xType Is GetType(String) Then
            Dim xs As String = DirectCast(x, String)
            Dim ys As String = DirectCast(y, String)

            nResult = String.Compare(xs, ys, False, System.Globalization.CultureInfo.CurrentCulture)
        ElseIf xType Is GetType(Char) Then
            Dim xc As Char = DirectCast(x, Char)
            Dim yc As Char = DirectCast(y, Char)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(Integer) Then
            Dim xc As Integer = DirectCast(x, Integer)
            Dim yc As Integer = DirectCast(y, Integer)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(UInteger) Then
            Dim xc As UInteger = DirectCast(x, UInteger)
            Dim yc As UInteger = DirectCast(y, UInteger)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(Long) Then
            Dim xc As Long = DirectCast(x, Long)
            Dim yc As Long = DirectCast(y, Long)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(ULong) Then
            Dim xc As ULong = DirectCast(x, ULong)
            Dim yc As ULong = DirectCast(y, ULong)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(Short) Then
            Dim xc As Short = DirectCast(x, Short)
            Dim yc As Short = DirectCast(y, Short)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(UShort) Then
            Dim xc As UShort = DirectCast(x, UShort)
            Dim yc As UShort = DirectCast(y, UShort)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(Double) Then
            Dim xc As Double = DirectCast(x, Double)
            Dim yc As Double = DirectCast(y, Double)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(Single) Then
            Dim xc As Single = DirectCast(x, Single)
            Dim yc As Single = DirectCast(y, Single)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(Decimal) Then
            Dim xc As Decimal = DirectCast(x, Decimal)
            Dim yc As Decimal = DirectCast(y, Decimal)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(DateTime) Then
            Dim xc As DateTime = DirectCast(x, DateTime)
            Dim yc As DateTime = DirectCast(y, DateTime)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(DayOfWeek) Then
            Dim xc As Integer = CInt(DirectCast(x, DayOfWeek))
            Dim yc As Integer = CInt(DirectCast(y, DayOfWeek))

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(Byte) Then
            Dim xc As Byte = DirectCast(x, Byte)
            Dim yc As Byte = DirectCast(y, Byte)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(SByte) Then
            Dim xc As SByte = DirectCast(x, SByte)
            Dim yc As SByte = DirectCast(y, SByte)

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        ElseIf xType Is GetType(System.Drawing.Color) Then
            ' Colors compare by their ARGB integer.
            Dim xc As Integer = DirectCast(x, System.Drawing.Color).ToArgb()
            Dim yc As Integer = DirectCast(y, System.Drawing.Color).ToArgb()

            If xc < yc Then
                nResult = -1
            ElseIf xc > yc Then
                nResult = 1
            End If
        Else
            Dim xs As String = x.ToString()
            Dim ys As String = y.ToString()

            nResult = String.Compare(xs, ys, False, System.Globalization.CultureInfo.CurrentCulture)
        End If

        Return nResult
    End Function

#End Region

#Region "Properties and Methods"

    ''' <summary>
    ''' The row to which this collection belongs. If the value is nothing (or VB null) then it is a root rows collection.
    ''' </summary>
    ''' <remarks>Please refer to the help topics on the <seealso cref="UltraGridBand.Hierarchy"/> to understand the concept of root rows collection.</remarks>
    Public ReadOnly Property ParentRow() As UltraGridRow
        Get
            Return Me._parentRow
        End Get
    End Property

    ''' <summary>Returns a reference to the band that represents this collection's columns or fields.</summary>
    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me._band
        End Get
    End Property

    ''' <summary>
    ''' Returns true unless the collection is being sorted internally.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            If Me.sorting Then
                Return False
            Else
                Return True
            End If
        End Get
    End Property

    ''' <summary>
    ''' Initial capacity of our base 'List' object
    ''' </summary>
    <DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            ' This determines the initial size of our array list - the first time rows
            ' are added to us from the data source.
            Return 10
        End Get
    End Property

    ' Doesn't return a column when the rows collection is scrolled out of view in groupbyrow mode.
    Friend ReadOnly Property GroupByColumn() As UltraGridColumn
        Get
            ' The group-by column follows the sorted columns in order. Example: sorted A and B
            ' are both group-by and C is not. The root uses A, collections under A groups use
            ' B, and collections under B groups get Nothing, so they hold data rows.
            If Me.ParentRow Is Nothing Then
                If Me._band.HasGroupBySortColumns Then
                    Return Me._band.SortedColumns(0)
                End If
            ElseIf TypeOf Me.ParentRow Is UltraGridGroupByRow Then
                ' The group-by column of this rows collection is the sorted column
                ' following the parent group-by row's column.
                Dim gbr As UltraGridGroupByRow = DirectCast(Me.ParentRow, UltraGridGroupByRow)
                Dim gbrColIndex As Integer = gbr.Band.SortedColumns.IndexOf(gbr.Column)
                If gbrColIndex >= 0 Then
                    Dim column As UltraGridColumn = Nothing
                    If 1 + gbrColIndex < gbr.Band.SortedColumns.Count Then
                        column = gbr.Band.SortedColumns(1 + gbrColIndex)
                    End If

                    If column IsNot Nothing AndAlso column.IsGroupByColumn Then
                        Return column
                    End If
                End If
            Else
                If Me.IsTopLevel AndAlso Me._band.HasGroupBySortColumns Then
                    Return Me._band.SortedColumns(0)
                End If
            End If

            Return Nothing
        End Get
    End Property

    Private ReadOnly Property ParentChildBand() As UltraGridChildBand
        Get
            If Me.ParentRow Is Nothing Then
                Return Nothing
            End If

            Return Me.ParentRow.ChildBands(Me._band)
        End Get
    End Property

#Region "Internal Methods"

    ''' <summary>
    ''' Fills the deepest group-by level with the data rows of one group. The rows are consumed
    ''' from startIndex until a row no longer matches the parent group.
    ''' </summary>
    Private Sub CreateGroupByRowRows(ByVal rows As ArrayList, ByRef startIndex As Integer)
        Dim childRowsList As ArrayList = Me.List

        childRowsList.Clear()

        Dim bandRows As ArrayList = rows

        Dim parentGroupByRow As UltraGridGroupByRow = TryCast(Me.ParentRow, UltraGridGroupByRow)

        While startIndex < bandRows.Count
            Dim testRow As UltraGridRow = DirectCast(bandRows(startIndex), UltraGridRow)

            ' If the test row matches this parent row's group then add it to this
            ' child collection. If the child list is empty we have just started a new
            ' set of rows, so don't check.
            If parentGroupByRow Is Nothing OrElse childRowsList.Count <= 0 OrElse parentGroupByRow.DoesRowMatchGroup(testRow, True) Then
                childRowsList.Add(testRow)

                ' Initialize the test row's rows collection.
                testRow.InitRowsCollection(Me)

                startIndex += 1
            Else
                Exit While
            End If
        End While

        ' Make sure we are not trying to run again
        Me.rowsDirty = False

        ' Update the sortVersion
        Me.sortVersion = Me._band.SortedColumns.SortVersion
    End Sub

    ''' <summary>
    ''' Builds one level of group-by rows from rows that are already sorted. startIndex is
    ''' shared ByRef across the recursion, so each level consumes a contiguous run of rows and
    ''' returns where the next group starts.
    ''' </summary>
    Private Sub CreateGroupByRowsHelper(ByVal rows As ArrayList, ByRef startIndex As Integer)
        Dim groupByCol As UltraGridColumn = Me.GroupByColumn

        Me.List.Clear()

        Dim bandRows As ArrayList = rows

        Dim parentGroupByRow As UltraGridGroupByRow = TryCast(Me.ParentRow, UltraGridGroupByRow)

        Dim previousGroupByRow As UltraGridGroupByRow = Nothing

        While startIndex < bandRows.Count
            Dim testRow As UltraGridRow = DirectCast(bandRows(startIndex), UltraGridRow)

            ' If the test row doesn't match this parent row's group then stop. If the list
            ' is empty we have just started a new set of rows, so don't check.
            If parentGroupByRow IsNot Nothing AndAlso Me.List.Count > 0 AndAlso Not parentGroupByRow.DoesRowMatchGroup(testRow, True) Then
                Exit While
            End If

            ' If the previous group-by row doesn't match, create a new group-by row
            ' and add it to the collection's list.
            If previousGroupByRow Is Nothing OrElse Not previousGroupByRow.DoesRowMatchGroup(testRow, False) Then
                ' A group's value comes from the first row of its run. A GroupByEvaluator can
                ' replace it with a common value.
                Dim groupbyrow As UltraGridGroupByRow = New UltraGridGroupByRow(Me._band, Me, groupByCol, testRow.GetCellValue(groupByCol))

                previousGroupByRow = groupbyrow

                Me.List.Add(groupbyrow)

                ' Let the group by evaluator provide the common value of the group.
                Dim groupByEvaluator As IGroupByEvaluator = groupByCol.GroupByEvaluator

                If groupByEvaluator IsNot Nothing Then
                    groupbyrow.InitializeCommonValue(groupByEvaluator.GetGroupByValue(groupbyrow, testRow))
                End If

                ' If the start index doesn't change, increment it by 1, otherwise we
                ' would loop forever.
                Dim oldStartIndex As Integer = startIndex

                ' Initialize the child band rows of the group-by row with all the matching rows.
                If groupbyrow.ChildBands(0).IsGroupByChildBand Then
                    groupbyrow.ChildBands(0).Rows.CreateGroupByRowsHelper(rows, startIndex)
                Else
                    groupbyrow.ChildBands(0).Rows.CreateGroupByRowRows(rows, startIndex)
                End If

                ' If the child level consumed nothing, one row is skipped so the loop always
                ' advances.
                If startIndex <= oldStartIndex Then
                    startIndex = 1 + oldStartIndex
                End If

                ' Protect the row initialization code from exceptions thrown by the user.
                Try
                    groupbyrow.FireInitializeRow()
                Catch ex As Exception
                End Try
            End If
        End While

        ' Make sure we are not trying to run again
        Me.rowsDirty = False

        ' We're done so save the current sort direction and versions
        Me.verifiedGroupBySortDirectionAscending = SortIndicator.Ascending = Me.GroupByColumn.SortIndicator
        Me.verifiedGroupByHierarchyVersion = Me.GroupByColumn.GroupByHierarchyVersion
        Me.verifiedGroupByHierarchyBandsVersion = Me._band.GroupByHierarchyVersion
    End Sub

    Private Sub CreateGroupByRowsHelper(ByVal rows As ArrayList)
        Dim startIndex As Integer = 0

        Me.CreateGroupByRowsHelper(rows, startIndex)
    End Sub

    Private Sub InitNonGroupByRows()
        ' Reentrancy check
        If Me.inInitNonGroupByRows Then
            Return
        End If

        Me.inInitNonGroupByRows = True

        Try
            If Me.ParentRow IsNot Nothing AndAlso TypeOf Me.ParentRow Is UltraGridGroupByRow Then
                Return
            End If

            Dim actualRows As ArrayList = Me.UnSortedActualRows

            Dim arr As UltraGridRow() = DirectCast(actualRows.ToArray(GetType(UltraGridRow)), UltraGridRow())
            If Me._band.HasSortedColumns Then
                Array.Sort(arr, DirectCast(Me, IComparer))
            End If

            Me.List.Clear()
            For j As Integer = 0 To arr.Length - 1
                Me.List.Add(arr(j))
                arr(j).InitRowsCollection(Me)
            Next

            If Me._band.HasSortedColumns Then
                Me.sortVersion = Me._band.SortedColumns.SortVersion
            End If
        Catch ex As Exception
            Me.inInitNonGroupByRows = False
            Throw
        End Try

        Me.inInitNonGroupByRows = False
    End Sub

    ''' <summary>
    ''' Rebuilds the whole group-by tree. Only the top-level collection does this, so a call on
    ''' a nested group collection is forwarded there.
    ''' </summary>
    Private Sub InitGroupByRows()
        ' Reentrancy check
        If Me.inInitGroupByRows Then
            Return
        End If

        If Not Me.IsTopLevel Then
            Me.TopLevelRowsCollection.InitGroupByRows()
            Return
        End If

        Me.inInitGroupByRows = True

        Try
            ' set the versions to make sure we don't end up in here again.
            Me.BumpVerifyVersion()
            Me.rowsDirty = False

            Dim actualRows As ArrayList = Nothing

            actualRows = Me.UnSortedActualRows

            ' A copy is sorted so UnSortedActualRows keeps the data order.
            actualRows = DirectCast(actualRows.Clone(), ArrayList)

            ' Sort the actual rows.
            actualRows.Sort(DirectCast(Me, IComparer))

            ' Remember the active row
            Dim activeRow As UltraGridRow = Me.Band.Layout.ActiveRow

            ' Build all the group by rows
            Me.CreateGroupByRowsHelper(actualRows)

            ' If the active row was a group-by row of this band, activate its actual ancestor row.
            If activeRow IsNot Nothing AndAlso activeRow.Band Is Me.Band AndAlso TypeOf activeRow Is UltraGridGroupByRow Then
                Dim groupByRow As UltraGridGroupByRow = DirectCast(activeRow, UltraGridGroupByRow)
                Dim topRow As UltraGridRow = groupByRow.FindActualAncestorRow
                Me.Band.Layout.Grid.ActiveRow = topRow
            End If

            If Me.ParentRow Is Nothing OrElse Me.ParentRow.Expanded Then
                Me.Band.Layout.RowScrollRegions.ResetFirstRowIfDescendantOf(Me)
                Me.Band.Layout.RowScrollRegions.DirtyAllVisibleRows(False)
            End If

            Dim nextActiveRow As UltraGridRow = Me.Band.Layout.ActiveRow
            ' With no active row, the first root row is used. It stays Nothing if there are no
            ' root rows.
            If nextActiveRow Is Nothing Then
                nextActiveRow = If(Me.Band.Layout.Rows.Count > 0, Me.Band.Layout.Rows(0), Nothing)
            Else
                ' Get the first visible row
                nextActiveRow = nextActiveRow.GetNextVisibleRelative(True, False, True)

                ' If the row is in a collapsed group, use the collapsed ancestor instead.
                Dim vr As UltraGridRow = nextActiveRow
                While nextActiveRow IsNot Nothing AndAlso nextActiveRow.ParentRow IsNot Nothing
                    If Not nextActiveRow.ParentRow.Expanded Then
                        vr = nextActiveRow.ParentRow
                    End If

                    nextActiveRow = nextActiveRow.ParentRow
                End While

                nextActiveRow = vr

                ' If walking up the parent chain leaves no row, the first root row is used.
                If nextActiveRow Is Nothing Then
                    nextActiveRow = If(Me.Band.Layout.Rows.Count > 0, Me.Band.Layout.Rows(0), Nothing)
                End If
            End If

            ' Only the display layout sets the active row, so the activation events fire
            ' there. A selectable active row is also selected and made the pivot item.
            If Me.Band.Layout.IsDisplayLayout Then
                ' Set the ActiveRow property so that the appropriate events are fired.
                Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
                Me.Band.Layout.Grid.ActiveRow = nextActiveRow

                ' Make sure that the active row is selected.
                If grid IsNot Nothing AndAlso
                    Me.Band.Layout.Grid.ActiveRow IsNot Nothing AndAlso
                    SelectType.None <> Me.Band.SelectTypeGroupByRowResolved AndAlso
                    Not grid.Selected.Rows.Contains(Me.Band.Layout.Grid.ActiveRow) Then
                    ' Selection is done with DontUpdateWhenSelecting set, and the old value is
                    ' always restored.
                    Dim oldDontUpdate As Boolean = Me.Band.Layout.DontUpdateWhenSelecting
                    Me.Band.Layout.DontUpdateWhenSelecting = True

                    Try
                        grid.InternalSelectItem(Me.Band.Layout.Grid.ActiveRow, True, True)
                        grid.SetPivotItem(Me._band.Layout.ActiveRow, False)
                    Finally
                        Me.Band.Layout.DontUpdateWhenSelecting = oldDontUpdate
                    End Try
                End If
            End If
        Catch ex As Exception
            Me.inInitGroupByRows = False
            Throw
        End Try

        ' Force the row count properties to dirty themselves in case
        ' the number of rows changed
        Me.DirtyScrollabelRowCountHelper()

        Me.inInitGroupByRows = False
    End Sub

    ' Dirties the cached row count and increments the scroll row position
    ' version which causes the row scroll regions to get dirtied too.
    Friend Sub DirtyScrollabelRowCountHelper()
        If Me.ParentChildBand IsNot Nothing Then
            DirectCast(Me.ParentChildBand, IScrollableRowCountManagerOwner).ScrollableRowCountManager.DirtyRowCount()
        Else
            DirectCast(Me._band.Layout, IScrollableRowCountManagerOwner).ScrollableRowCountManager.DirtyRowCount()
        End If

        Me.Band.Layout.BumpScrollRowPositionVersion()
    End Sub

    Friend Sub InitRows()
        Me.SyncRows()
    End Sub

    ''' <summary>
    ''' Climbs through group-by parents to the collection that owns the data-order list and the
    ''' version counters.
    ''' </summary>
    Friend ReadOnly Property TopLevelRowsCollection() As RowsCollection
        Get
            If Me.IsTopLevel Then
                Return Me
            Else
                Return Me.ParentRow.ParentCollection.TopLevelRowsCollection
            End If
        End Get
    End Property

    ''' <summary>
    ''' Only collections under group-by rows are not top level. A collection under an ordinary
    ''' data row is top level for its own data.
    ''' </summary>
    Friend ReadOnly Property IsTopLevel() As Boolean
        Get
            Return Not (TypeOf Me._parentRow Is UltraGridGroupByRow)
        End Get
    End Property

    Friend ReadOnly Property IsGroupByRows() As Boolean
        Get
            Return Me.GroupByColumn IsNot Nothing
        End Get
    End Property

    Friend Sub SyncRows_Add(ByVal row As UltraGridRow)
        Me.SyncRows_Add(row, -1)
    End Sub

    ' Inserts the row at desiredIndex when it is valid, otherwise appends it.
    Friend Sub SyncRows_Add(ByVal row As UltraGridRow, ByVal desiredIndex As Integer)
        ' A collection without a group-by column takes the row directly, at desiredIndex if
        ' that index is inside the list and otherwise at the end.
        If Not Me.IsGroupByRows Then
            If desiredIndex >= 0 AndAlso desiredIndex < Me.List.Count Then
                Me.List.Insert(desiredIndex, row)
            Else
                Me.List.Add(row)
            End If

            If Me IsNot row.ParentCollection Then
                row.InitRowsCollection(Me)
            End If

            Return
        End If

        Dim rowList As ArrayList = Me.List
        Dim groupByRow As UltraGridGroupByRow = Nothing
        Dim i As Integer

        ' The row is added to the first group-by row it matches. This is a linear scan over
        ' this level.
        For i = 0 To rowList.Count - 1
            groupByRow = DirectCast(rowList(i), UltraGridGroupByRow)

            If groupByRow.DoesRowMatchGroup(row) Then
                Exit For
            End If

            groupByRow = Nothing
        Next

        If groupByRow IsNot Nothing Then
            ' If we found the group by row then add the row to the group by row.
            groupByRow.Rows.SyncRows_Add(row)
        Else
            ' If we didn't find a group by row, create one.
            Dim groupByCol As UltraGridColumn = Me.GroupByColumn

            Dim newGroupByRow As UltraGridGroupByRow = New UltraGridGroupByRow(Me._band, Me, groupByCol, row.GetCellValue(groupByCol))
            Dim groupByEvaluator As IGroupByEvaluator = groupByCol.GroupByEvaluator

            If groupByEvaluator IsNot Nothing Then
                newGroupByRow.InitializeCommonValue(groupByEvaluator.GetGroupByValue(newGroupByRow, row))
            End If

            Me.List.Add(newGroupByRow)
            newGroupByRow.InitRowsCollection(Me)

            newGroupByRow.Rows.SyncRows_Add(row)

            Try
                newGroupByRow.FireInitializeRow()
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Removing a row can empty its group. Empty group-by rows are removed and marked deleted
    ''' level by level up the tree. Example: the last row under group B inside group X removes
    ''' B, and also X if X is then empty.
    ''' </summary>
    Private Sub SyncRows_RemoveHelper()
        ' Remove empty parent group-by rows.
        Dim parentGroupByRow As UltraGridGroupByRow = TryCast(Me.ParentRow, UltraGridGroupByRow)
        If parentGroupByRow IsNot Nothing AndAlso parentGroupByRow.Rows.Count = 0 Then
            parentGroupByRow.ParentCollection.List.Remove(parentGroupByRow)
            parentGroupByRow.deleted = True

            parentGroupByRow.ParentCollection.SyncRows_RemoveHelper()
        End If
    End Sub

    Friend Sub SyncRows_Remove(ByVal row As UltraGridRow)
        Me.SyncRows_Remove(row, True)
    End Sub

    Friend Sub EnsureProperFirstRowInRowScrollRegions(ByVal rowBeingDeleted As UltraGridRow)
        Dim rsrColl As RowScrollRegionsCollection = If(Me.Band Is Nothing OrElse Me.Band.Layout Is Nothing, Nothing, Me.Band.Layout.RowScrollRegions)

        If rsrColl IsNot Nothing Then
            For i As Integer = 0 To rsrColl.Count - 1
                Dim rsr As RowScrollRegion = rsrColl(i)
                rsr.AdjustFirstRow(rowBeingDeleted)
            Next
        End If
    End Sub

    ' Removes the row from the rows collection, optionally without setting the
    ' row's deleted flag.
    Friend Sub SyncRows_Remove(ByVal row As UltraGridRow, ByVal setDeletedFlag As Boolean)
        ' Make sure we have proper first visible row in the scroll regions.
        Me.EnsureProperFirstRowInRowScrollRegions(row)

        ' The row is removed from its own parent collection, which may be a nested group-by
        ' collection rather than this one.
        row.ParentCollection.List.Remove(row)

        If setDeletedFlag Then
            row.deleted = True
        End If

        row.ParentCollection.SyncRows_RemoveHelper()
    End Sub

    ''' <summary>
    ''' Moves a single data row to its sorted position after its values changed, without
    ''' re-sorting the whole collection.
    ''' </summary>
    Friend Sub EnsureCorrectSortPosition(ByVal row As UltraGridRow)
        If row Is Nothing Then
            Return
        End If

        ' Group-by rows are not handled.
        If TypeOf row Is UltraGridGroupByRow Then
            Return
        End If

        ' Make sure the row is in this collection.
        If Not MyBase.Contains(row) Then
            Return
        End If

        ' Pending synchronization, regrouping and sorting are done first so the positions
        ' compared below are current.
        If Me.rowsDirty Then
            Me.SyncRows()
        End If

        Me.VerifyGroupByVersion()
        Me.EnsureSortOrder()

        If Not Me.Band.HasSortedColumns Then
            Return
        End If

        ' Find the first row in the list before which the specified row should go.
        Dim idxRowToGoBefore As Integer = -1
        Dim rowsCount As Integer = Me.Count

        ' Get the list here so we don't trigger the verification during the
        ' loops below.
        Dim rowList As ArrayList = Me.List
        rowsCount = rowList.Count

        ' Get the index of the specified row.
        Dim rowIdx As Integer = rowList.IndexOf(row)
        If rowIdx < 0 Then
            Return
        End If

        ' Find the first other row that sorts after this row. Example: values [1,6,5,7] where
        ' the row at index 1 changed to 6. The first greater value is 7 at index 3.
        For i As Integer = 0 To rowsCount - 1
            Dim r As UltraGridRow = DirectCast(rowList(i), UltraGridRow)
            If r Is row Then
                Continue For
            End If

            Dim compareResult As Integer = DirectCast(Me, IComparer).Compare(r, row)
            If compareResult > 0 Then
                idxRowToGoBefore = i
                Exit For
            End If
        Next

        ' No row sorts after this one, so its place is the end of the list.
        If idxRowToGoBefore < 0 Then
            idxRowToGoBefore = rowsCount
        End If

        ' Rows just before the target that compare equal are walked backwards. If this row is
        ' among them, it is already in a correct place and is not moved.
        For i As Integer = idxRowToGoBefore - 1 To 0 Step -1
            Dim r As UltraGridRow = Me.Item(i)
            Dim compareResult As Integer = DirectCast(Me, IComparer).Compare(r, row)
            If 0 <> compareResult Then
                Exit For
            End If

            If r Is row Then
                Return
            End If
        Next

        ' Move the row into the right spot.
        If idxRowToGoBefore >= 0 AndAlso idxRowToGoBefore <= rowsCount Then
            If rowIdx = idxRowToGoBefore Then
                Return
            End If

            ' Notify the sorted columns collection so the row scroll regions
            ' make sure their first row is valid.
            If Me.Band.HasSortedColumns Then
                Dim firstRowNow As UltraGridRow = DirectCast(rowList(0), UltraGridRow)
                If idxRowToGoBefore = 0 Then
                    firstRowNow = row
                End If

                Me.Band.SortedColumns.OnSortChanged(firstRowNow)
            End If

            ' Move the row in the right spot in the collection.
            rowList.RemoveAt(rowIdx)

            ' Removing the row first shifts later indexes down by one. In the example above,
            ' target 3 becomes 2 and the result is [1,5,6,7].
            If idxRowToGoBefore > rowIdx Then
                idxRowToGoBefore -= 1
            End If

            rowList.Insert(idxRowToGoBefore, row)

            If Me.Band.HasSortedColumns Then
                Dim firstRowNow As UltraGridRow = DirectCast(rowList(0), UltraGridRow)
                If idxRowToGoBefore = 0 Then
                    firstRowNow = row
                End If

                Me.Band.SortedColumns.OnSortChanged(firstRowNow)
            End If
        End If
    End Sub

    Private Sub UnSelectRowsNotInCollection()
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
        If grid Is Nothing OrElse Not grid.HasSelectedBeenAllocated Then
            Return
        End If

        ' Remove all the selected rows that are no longer valid.
        For i As Integer = grid.Selected.Rows.Count - 1 To 0 Step -1
            Dim row As UltraGridRow = grid.Selected.Rows(i)
            If row IsNot Nothing AndAlso Not row.IsStillValid Then
                grid.Selected.Rows.Remove(row)
            End If
        Next

        For i As Integer = grid.Selected.Cells.Count - 1 To 0 Step -1
            Dim cell As UltraGridCell = grid.Selected.Cells(i)
            Dim row As UltraGridRow = If(cell IsNot Nothing, cell.Row, Nothing)
            If row IsNot Nothing AndAlso Not row.IsStillValid Then
                grid.Selected.Cells.Remove(cell)
            End If
        Next
    End Sub

    Friend Function GetObjectForRowComparision(ByVal listObject As Object) As Object
        Dim dataRowView As DataRowView = TryCast(listObject, DataRowView)
        If dataRowView IsNot Nothing Then
            Return dataRowView.Row
        End If

        Return listObject
    End Function

    Friend Sub SyncRows()
        ' Avoid recursion.
        If Me.inSyncRows Then
            Return
        End If

        Me.BindToList()

        ' The lock is the top-level collection's data-order list. Group-by child collections
        ' return that same list from UnSortedActualRows, so they lock the same object.
        SyncLock Me.UnSortedActualRows.SyncRoot
            ' Set the versions to make sure we don't end up in here again.
            Me.BumpVerifyVersion()
            Me.rowsDirty = False
            Me.inSyncRows = True

            Try
                ' Only the layout's root rows collection or a collection under a parent row
                ' synchronizes. Any other root collection has nothing to do.
                If Me._band Is Nothing OrElse (Me._parentRow Is Nothing AndAlso Me._band.Layout.Rows IsNot Me) Then
                    Return
                End If

                ' Only need to do this for the top level rows collection
                If Not Me.IsTopLevel Then
                    Return
                End If

                ' If we don't have a band.BindingManager we just bail
                If Me._band.BindingManager Is Nothing Then
                    Return
                End If

                Dim dataList As IList = Nothing

                Try
                    ' Get a handle to the member data list
                    If Me.Band.Layout.Grid.DesignMode Then
                        ' In design mode there is no real data, so the list is two Nothing
                        ' entries and the collection gets two rows with no list object.
                        dataList = New ArrayList(2)

                        dataList.Add(Nothing)
                        dataList.Add(Nothing)
                    ElseIf Me._band.ParentBand Is Nothing Then
                        Dim mgr As CurrencyManager = TryCast(Me._band.BindingManager, CurrencyManager)

                        If mgr IsNot Nothing Then
                            dataList = mgr.List
                        End If
                    Else
                        ' The row object may have changed.
                        Me._parentRow.InternalDecrementVerifiedVersion()

                        ' When every ancestor is the current row, the band's own list is the
                        ' child list. Otherwise the child list is read through the parent
                        ' column's property descriptor from the parent row's list object.
                        If Me._parentRow IsNot Nothing AndAlso Me._parentRow.AreAllAncestorsCurrentRows Then
                            dataList = Me._band.List
                        End If

                        If dataList Is Nothing Then
                            dataList = TryCast(Me._band.ParentColumn.PropertyDescriptor.GetValue(Me._parentRow.ListObject), IList)
                        End If
                    End If
                Catch ex As Exception
                End Try

                ' With no list at all, every row is dropped and the scrollable row count is
                ' recomputed.
                If dataList Is Nothing Then
                    Me.InternalClearHelper()

                    Me.DirtyScrollabelRowCountHelper()

                    Return
                End If

                Dim actualRows As ArrayList = Me.UnSortedActualRows

                Dim listCount As Integer = dataList.Count
                ' The row count is dirtied at the end only if the number of rows changed.
                Dim dirtyScrollableRowCount As Boolean = actualRows.Count <> listCount

                ' An empty collection is about to be filled, so the stored sort version is put
                ' out of step to make sure the new rows get sorted.
                If 0 = actualRows.Count Then
                    Me.sortVersion -= 1
                End If

                ' Remember the current active row, so that we can try to set it back
                ' in case of changes.
                Dim currentActiveRow As UltraGridRow = Me._band.Layout.ActiveRow
                Dim currentActiveRowsParentRow As UltraGridRow = If(currentActiveRow IsNot Nothing, currentActiveRow.ParentRow, Nothing)
                Dim currentActiveRowsParentRowIndex As Integer = If(currentActiveRowsParentRow IsNot Nothing, currentActiveRowsParentRow.Index, -1)
                Dim currentActiveRowParentRowsCollection As RowsCollection = If(currentActiveRowsParentRow IsNot Nothing, currentActiveRowsParentRow.ParentCollection, Nothing)

                Dim groupByRows As Boolean = Me.Band.HasGroupBySortColumns

                ' If only the row being deleted has been removed, don't regroup.
                If 1 = actualRows.Count - listCount AndAlso Me.Band.inDeleteRow AndAlso Me.Band.rowBeingDeleted IsNot Nothing Then
                    groupByRows = False
                End If

                ' If only one row is being added to a group-by row, don't regroup as that
                ' can throw off the order of the existing rows.
                If 1 = listCount - actualRows.Count AndAlso Me.Band.inAddNew AndAlso Me.Band.parentGroupByRowToAddTheRowTo IsNot Nothing Then
                    groupByRows = False
                End If

                ' Make sure that the list of actual rows is in sync with the data list.
                Dim i As Integer = 0
                ' Reconcile the actual rows with the data list by position. For each index i,
                ' the row that held i is compared against the list object now at i, and is
                ' reused, replaced by a new row or dropped. Example: actual rows [a,b,c] and
                ' list [a,c] give: i=0 a matches a; i=1 b differs from c and the list is
                ' shorter, so b is deleted; i=1 is examined again and c matches c.
                While i < listCount
                    ' Past the end of the actual rows there is no working row, which makes
                    ' every remaining list entry an added row.
                    Dim workingRow As UltraGridRow = If(i < actualRows.Count, DirectCast(actualRows(i), UltraGridRow), Nothing)
                    ' DataRowView entries are unwrapped to their DataRow (see
                    ' GetObjectForRowComparision), so a view object that was recreated for the
                    ' same DataRow still counts as the same record.
                    Dim workingListObject As Object = If(workingRow IsNot Nothing, Me.GetObjectForRowComparision(workingRow.InternalCachedListObject), Nothing)
                    Dim newListObject As Object = If(i < dataList.Count, Me.GetObjectForRowComparision(dataList(i)), Nothing)

                    ' If the row exists only in the collection and not in the list then it is
                    ' a deleted row. If the row exists only in the list and not in the rows
                    ' collection then it is a new row.
                    Dim dirtyValues As Boolean = False
                    Dim deletedRow As Boolean = False
                    Dim addedRow As Boolean = False

                    ' Classification order matters. A missing row always means an add. The row
                    ' being deleted always means a delete, even when the list object still
                    ' matches. Only after those two checks are the list objects compared.
                    If workingRow Is Nothing Then
                        addedRow = True
                    ElseIf Me._band.inDeleteRow AndAlso Me._band.rowBeingDeleted Is workingRow Then
                        ' Set the deleted row flag if this row is the one being deleted.
                        deletedRow = True
                    ElseIf workingListObject IsNot Nothing AndAlso newListObject IsNot Nothing Then
                        ' Different objects at the same index are resolved by comparing
                        ' lengths. A longer list is read as an insert before this row, a
                        ' shorter one as a delete of this row, and equal lengths as the row
                        ' now showing a different record.
                        If workingListObject IsNot newListObject Then
                            If actualRows.Count < dataList.Count Then
                                addedRow = True
                            ElseIf actualRows.Count > dataList.Count Then
                                deletedRow = True
                            Else
                                dirtyValues = True
                            End If
                        Else
                            dirtyValues = True
                        End If
                    ElseIf newListObject IsNot Nothing Then ' Added a new row.
                        addedRow = True
                    ElseIf workingListObject IsNot Nothing Then ' Deleted a row.
                        deletedRow = True
                    ElseIf workingRow IsNot Nothing Then ' Changed one row to another.
                        dirtyValues = True
                    Else
                        addedRow = True
                    End If

                    If dirtyValues Then
                        ' Fire InitializeRow if the list object associated with the row has changed.
                        Dim fireInitializeRow As Boolean = Me.fireInitializeRowsOnAllRow OrElse Not (workingListObject Is newListObject)

                        ' Always make sure that the row's list index is in sync with its position.
                        workingRow.InternalSetListIndex(i)

                        ' Clear the delete flag
                        workingRow.deleted = False
                        workingRow.InternalSetIsAddRow(False)

                        If fireInitializeRow Then
                            workingRow.FireInitializeRow()
                        End If
                    ElseIf addedRow Then
                        ' We need to add a new row to the collection
                        workingRow = New UltraGridRow(Me._band, i, Me)

                        workingRow.InternalCachedListObject = dataList(i)

                        ' Insert at the appropriate spot
                        actualRows.Insert(i, workingRow)

                        ' While regrouping is pending, the new row is only placed in
                        ' UnSortedActualRows. InitGroupByRows after the loop builds the
                        ' group-by structure from that list.
                        If Not groupByRows Then
                            ' A new row can get added to a specific group-by rows collection.
                            If Me.Band.parentGroupByRowToAddTheRowTo IsNot Nothing Then
                                ' If the groupby row doesn't correspond to the row
                                ' then SetGroupByValues would throw an exception.
                                Try
                                    Me.Band.SetGroupByValues(Me.Band.parentGroupByRowToAddTheRowTo, workingRow)
                                Catch ex As Exception
                                End Try

                                Me.Band.parentGroupByRowToAddTheRowTo.Rows.List.Add(workingRow)
                                workingRow.InitRowsCollection(Me.Band.parentGroupByRowToAddTheRowTo.Rows)
                            ElseIf Me._band.HasSortedColumns Then
                                Me.SyncRows_Add(workingRow)
                            Else
                                ' Insert the row at the right index.
                                Me.SyncRows_Add(workingRow, i)
                            End If
                        End If

                        ' During AddNew the new row becomes the band's add row. For a
                        ' collection under current ancestor rows, it also becomes the grid's
                        ' temporary active row.
                        If Me._band.inAddNew Then
                            workingRow.InternalSetIsAddRow(True)
                            Me._band.addedRow = workingRow

                            ' In add mode the grid's active row should be the add row.
                            If Me._parentRow Is Nothing OrElse Me._parentRow.AreAllAncestorsCurrentRows Then
                                Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
                                If grid IsNot Nothing Then
                                    grid.TempActiveRow = Me.Band.addedRow
                                End If
                            End If
                        End If

                        ' Fire InitializeRow event for the newly added row
                        workingRow.FireInitializeRow()
                    ElseIf deletedRow Then
                        ' Current record has been deleted. Remove it from the collection
                        ' and back up the loop index to ensure that we don't skip a record.
                        actualRows.RemoveAt(i)
                        i -= 1

                        If workingRow IsNot Nothing Then
                            ' When regrouping follows, SyncRows_Remove is skipped because the
                            ' group-by rows are rebuilt anyway.
                            If Not groupByRows Then
                                Me.SyncRows_Remove(workingRow)
                            End If

                            workingRow.deleted = True
                        End If
                    End If

                    i += 1
                End While

                ' The loop leaves i at the list count, so any actual rows from i onward have
                ' no list object. They are removed from the end backwards so the indexes still
                ' to be visited stay valid.
                For lci As Integer = actualRows.Count - 1 To i Step -1
                    ' Delete the row.
                    Dim rowDeleted As UltraGridRow = DirectCast(actualRows(lci), UltraGridRow)

                    actualRows.RemoveAt(lci)

                    If Not groupByRows Then
                        Me.SyncRows_Remove(rowDeleted)
                    End If

                    rowDeleted.deleted = True
                Next

                ' groupByRows was taken from HasGroupBySortColumns before the loop. The Else
                ' branch is reached only if that setting has become False since then, and it
                ' falls back to a flat list that is re-sorted later.
                If groupByRows Then
                    If Me.Band.HasGroupBySortColumns Then
                        Me.InitGroupByRows()
                    Else
                        Me.List.Clear()
                        Me.List.AddRange(actualRows)
                        ' Making sortVersion differ from SortedColumns.SortVersion forces the
                        ' next EnsureSortOrder to sort again.
                        Me.sortVersion -= 1 ' Causes the sort to be done later.
                    End If
                End If

                ' Order the active row correctly.
                If TypeOf Me.Band.Layout.Grid Is UltraGrid Then
                    If Me.Band.ParentBand Is Nothing AndAlso Not Me.Band.Layout.IsPrintLayout Then
                        ' The binding manager reports -1 for an empty list, so the position is
                        ' clamped to 0 before it is used as an index.
                        Dim position As Integer = Me.Band.BindingManager.Position
                        If position < 0 Then
                            position = 0
                        End If

                        Me.Band.Layout.Grid.TempActiveRow = Nothing
                        Dim displayGrid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
                        Dim setTempActiveRow As Boolean = False
                        ' If the active row sat under a group-by row, the row now at that
                        ' group-by row's former index in the same collection becomes the
                        ' temporary active row. This keeps the focus inside the regrouped
                        ' area.
                        If displayGrid IsNot Nothing AndAlso currentActiveRowsParentRow IsNot Nothing AndAlso currentActiveRowParentRowsCollection IsNot Nothing _
                            AndAlso TypeOf currentActiveRowsParentRow Is UltraGridGroupByRow AndAlso currentActiveRowsParentRowIndex >= 0 _
                            AndAlso currentActiveRowsParentRowIndex < currentActiveRowParentRowsCollection.Count Then
                            displayGrid.TempActiveRow = currentActiveRowParentRowsCollection(currentActiveRowsParentRowIndex)
                            setTempActiveRow = True
                        End If

                        ' Otherwise the row at the binding manager's position becomes the
                        ' temporary active row, provided that position still exists.
                        If Not setTempActiveRow AndAlso position < actualRows.Count Then
                            Me.Band.Layout.Grid.TempActiveRow = DirectCast(actualRows(position), UltraGridRow)
                        End If
                    End If

                    Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
                    If grid IsNot Nothing Then
                        Dim activeCell As UltraGridCell = grid.ActiveCell
                    End If
                End If

                If dirtyScrollableRowCount Then
                    Me.DirtyScrollabelRowCountHelper()
                End If

                ' Dirty all visible rows.
                If Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing Then
                    Me._band.Layout.RowScrollRegions.DirtyAllVisibleRows()
                End If

                Me.OnListContentsChanged()

                ' Also unselect rows that are no longer valid.
                Me.UnSelectRowsNotInCollection()
            Catch ex As Exception
                ' The catch and the finally both clear inSyncRows, so an exception from an
                ' event handler does not leave the collection locked out of future
                ' synchronization.
                Me.inSyncRows = False
                Throw
            Finally
                Me.inSyncRows = False
                ' The request to fire InitializeRow on all rows is used up by this pass.
                Me.fireInitializeRowsOnAllRow = False
            End Try
        End SyncLock

        ' Drop-downs are told about the change only after the lock is released and the rows
        ' are consistent.
        If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing AndAlso TypeOf Me.Band.Layout.Grid Is UltraDropDownBase Then
            Dim ddBase As UltraDropDownBase = DirectCast(Me.Band.Layout.Grid, UltraDropDownBase)
            ddBase.FireListChanged()
        End If
    End Sub

    ''' <summary>
    ''' The active row is checked even when the row was not in this collection any more.
    ''' </summary>
    Friend Sub OnRowDeleted(ByVal row As UltraGridRow)
        Dim rowDeletedInAlteredList As Boolean = MyBase.Contains(row)

        If rowDeletedInAlteredList Then
            Me.InternalRemoveHelper(row)

            ' notify the external object collection of the change
            Me.OnListContentsChanged()
        End If

        ' Check whether the row is the active row of the grid, even if it has
        ' already been removed from this collection.
        If row Is Me._band.Layout.ActiveRow Then
            Dim grid As UltraGrid = TryCast(Me._band.Layout.Grid, UltraGrid)

            ' Let the grid reset the active row so we don't get a stale dropdown.
            If grid IsNot Nothing Then
                grid.OnActiveRowDeleted()
            End If
        End If

        Me._band.Layout.RowScrollRegions.OnRowDeleted(row)
    End Sub

    Friend Sub OnRowDeleted(ByVal index As Integer)
        Dim grid As UltraGrid = TryCast(Me._band.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Return
        End If

        ' Retain a reference to the freshly deleted row
        Dim deletedRow As UltraGridRow = Me.Item(index)

        If Me._unsortedActualRows IsNot Nothing Then
            ' The data-order list is searched by reference, because the row's position there
            ' can differ from its sorted index.
            Me._unsortedActualRows.Remove(Me.List(index))
        End If

        Me.List.RemoveAt(index)

        ' notify the external object collection of the change
        Me.OnListContentsChanged()

        If deletedRow Is Me._band.Layout.ActiveRow Then
            grid.OnActiveRowDeleted()
        End If

        Me._band.Layout.RowScrollRegions.OnRowDeleted(deletedRow)
    End Sub

    Friend Sub OnRowChanged(ByVal oldIndex As Integer, ByVal newIndex As Integer)
        ' The new row index could be out of bounds. If so just bail.
        If newIndex < 0 OrElse newIndex >= Me.Count Then
            Return
        End If

        Dim newRow As UltraGridRow = Me.Item(newIndex)

        ' Trigger the initialization of the row.
        newRow.Refresh(RefreshRow.FireInitializeRow)
    End Sub

    ''' <summary>Causes the underlying grid control to perform all the recalculations it performs when the contents of the list changes.</summary>
    Friend Sub OnListContentsChanged()
        Me.DirtyScrollabelRowCountHelper()

        Me._band.Layout.DirtyGridElement()
    End Sub

    ''' <summary>
    ''' The parameters are newIndex first, then oldIndex.
    ''' </summary>
    Friend Sub OnRowMoved(ByVal newIndex As Integer, ByVal oldIndex As Integer)
        Dim o As Object = Me.List(oldIndex)
        Me.List.RemoveAt(oldIndex)
        Me.List.Insert(newIndex, o)

        Me.OnListContentsChanged()
    End Sub

#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Refreshes all the rows in the collection that are currently visible.
    ''' </summary>
    ''' <param name="action">An value of the RefreshRow enumeration indicating the action to be taken regarding refreshing the rows.</param>
    ''' <remarks>
    ''' <p class="body">
    ''' If the value passed in is RefreshRow.FireInitializeRow, the InitializeRow event of the
    ''' UltraGridRow is fired. If the value passed in is RefreshRow.ReloadData, then the
    ''' data from the datasource is reloaded in the row. If the value passed in is
    ''' RefreshRow.RefreshDisplay, the rows are just redrawn with the values that are currently
    ''' in the cells of the row.
    ''' </p>
    ''' </remarks>
    ''' <seealso cref="UltraGridRow.Refresh(RefreshRow)"/>
    Public Sub Refresh(ByVal action As RefreshRow)
        Me.Refresh(action, False)
    End Sub

    ''' <summary>Refreshes all the rows in the collection.</summary>
    ''' <param name="action">An value of the RefreshRow enumeration indicating the action to be taken</param>
    ''' <param name="recursive">A flag indicating whether to refresh all the rows in all bands</param>
    ''' <remarks>If the value passed in is RefreshRow.FireInitializeRow, the InitializeRow event of the UltraGridRow is fired. If the value passed in is RefreshRow.ReloadData, then the data from the datasource is reloaded in the row. If the value passed in is RefreshRow.RefreshDisplay, the rows are just redrawn with the values that are currently in the cells of the row.</remarks>
    ''' <seealso cref="UltraGridRow.Refresh(RefreshRow)">UltraGridRow.Refresh(RefreshRow)</seealso>
    Public Sub Refresh(ByVal action As RefreshRow, ByVal recursive As Boolean)
        Me.BumpVerifyVersion()

        Dim dataList As IList = Nothing

        ' Collections not bound to a binding list get no change events, so a count mismatch
        ' with the data triggers a resync here.
        If Not Me.IsBoundToBindingList Then
            dataList = Me.Data_List

            If dataList IsNot Nothing AndAlso dataList.Count <> Me.Count Then
                Me.SyncRows()
            End If
        End If

        Dim grid As UltraGridBase = If(Me._band Is Nothing, Nothing, TryCast(Me._band.Layout.Grid, UltraGrid))

        If grid Is Nothing Then
            Return
        End If

        Dim gridControl As Control = grid.ControlForGridDisplay

        ' Without a created grid control nothing is refreshed or redrawn.
        If gridControl Is Nothing OrElse Not gridControl.Created Then
            Return
        End If

        Select Case action
            Case RefreshRow.FireInitializeRow
                If Me.List.Count > 0 Then
                    Dim i As Integer = 0
                    While i < Me.Count
                        Me.Item(i).Refresh(action, recursive)
                        i += 1
                    End While
                End If

            Case RefreshRow.ReloadData
                ' ReloadData refreshes the currency manager and marks the rows dirty, so the
                ' next access resynchronizes them. Only top-level collections do this.
                If Me.IsTopLevel Then
                    ' Refresh the currency manager so the rows reflect the changes in the data source.
                    If TypeOf Me.Band.BindingManager Is CurrencyManager Then
                        Dim mgr As CurrencyManager = DirectCast(Me.Band.BindingManager, CurrencyManager)
                        mgr.Refresh()
                    End If

                    Me.rowsDirty = True

                    If recursive Then
                        Dim i As Integer = 0
                        While i < Me.Count
                            Me.Item(i).Refresh(action, recursive)
                            i += 1
                        End While
                    End If
                End If
        End Select

        gridControl.Invalidate()
        gridControl.Update()
    End Sub

    ''' <summary>Expands all the rows in the collection. If recursive is set to true, it expands all rows from this collection all the way down the hierarchy.</summary>
    ''' <param name="recursive">A flag indicating whether to expand all the rows in all bands</param>
    Public Sub ExpandAll(ByVal recursive As Boolean)
        ' Expanding is abandoned if the active cell cannot leave edit mode.
        If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing AndAlso Not Me.Band.Layout.ExitEditModeHelper() Then
            Return
        End If

        Dim i As Integer = 0
        While i < Me.Count
            Me.Item(i).Expanded = True
            If recursive AndAlso Me.Item(i).HasChildRows Then
                For Each childband As UltraGridChildBand In Me.Item(i).ChildBands
                    childband.Rows.ExpandAll(recursive)
                Next
            End If
            i += 1
        End While
    End Sub

    ''' <summary>Collapses all the rows in the collection. If recursive is set to true, it collapses all rows from this collection all the way down the hierarchy.</summary>
    ''' <param name="recursive">A flag indicating whether to collapse all the rows in all bands</param>
    Public Sub CollapseAll(ByVal recursive As Boolean)
        If Me.Band IsNot Nothing AndAlso Me.Band.Layout IsNot Nothing AndAlso Not Me.Band.Layout.ExitEditModeHelper() Then
            Return
        End If

        Dim i As Integer = 0
        While i < Me.Count
            ' Children are collapsed before their parent row.
            If recursive AndAlso Me.Item(i).HasChildRows Then
                For Each childband As UltraGridChildBand In Me.Item(i).ChildBands
                    childband.Rows.CollapseAll(recursive)
                Next
            End If
            Me.Item(i).Expanded = False
            i += 1
        End While
    End Sub

    Friend Function GetRelatedVisibleCard(ByVal row As UltraGridRow, ByVal navType As NavigateType, ByVal includeNonActivateable As Boolean) As UltraGridRow
        If row Is Nothing Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_241"))
        End If

        If Not row.IsCard Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_242"), SR.GetString("LE_ArgumentNullException_241"))
        End If

        If row.ParentCollection IsNot Me Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentNullException_245"), SR.GetString("LE_ArgumentNullException_241"))
        End If

        Dim cardAreaElem As CardAreaUIElement = Me.GetCardAreaElement(Nothing, Nothing, False, False)
        Dim partiallyVisibleCard As UltraGridRow = Nothing

        If cardAreaElem IsNot Nothing Then
            partiallyVisibleCard = cardAreaElem.GetRelatedVisibleCard(row, navType, includeNonActivateable)
        End If

        ' If there is no partially visible card, try again with a fresh card area element.
        If partiallyVisibleCard Is Nothing Then
            cardAreaElem = Me.GetCardAreaElement(Nothing, Nothing, False, False)

            If cardAreaElem IsNot Nothing Then
                partiallyVisibleCard = cardAreaElem.GetRelatedVisibleCard(row, navType, includeNonActivateable)
            End If
        End If

        Return partiallyVisibleCard
    End Function

    Private Function GetCardAreaElement(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion,
                                        ByVal scrollIntoView As Boolean, ByVal exitEditMode As Boolean) As CardAreaUIElement
        Return Me.GetCardAreaElement(rsr, csr, scrollIntoView, Nothing, exitEditMode)
    End Function

    Private Function GetCardAreaElement(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion,
                                        ByVal scrollIntoView As Boolean, ByVal row As UltraGridRow, ByVal exitEditMode As Boolean) As CardAreaUIElement
        Dim grid As UltraGrid = TryCast(Me._band.Layout.Grid, UltraGrid)
        If grid Is Nothing Then
            Return Nothing
        End If

        If rsr Is Nothing Then
            rsr = grid.ActiveRowScrollRegion
        End If

        If csr Is Nothing Then
            csr = grid.ActiveColScrollRegion
        End If

        Dim gridElement As UIElement = Me._band.Layout.UIElement

        If gridElement Is Nothing Then
            Return Nothing
        End If

        ' Child elements are verified first so the lookup sees the current element tree.
        gridElement.VerifyChildElements(True)

        ' Get the intersection element of the row and column scroll regions
        Dim intersectionElement As RowColRegionIntersectionUIElement =
            TryCast(gridElement.GetDescendant(GetType(RowColRegionIntersectionUIElement), New Object() {rsr, csr}), RowColRegionIntersectionUIElement)

        If intersectionElement Is Nothing Then
            Return Nothing
        End If

        ' Scrolling can change which card elements exist, so the intersection's children are
        ' verified again afterwards.
        If scrollIntoView Then
            ' Ensure that the card is fully visible
            If row IsNot Nothing Then
                rsr.EnsureRowIsFullyInView(row, exitEditMode, False)
            Else
                rsr.EnsureRowIsFullyInView(Me.FirstVisibleCard, exitEditMode)
            End If

            ' Verify the child elements so that we get any newly created card area elements.
            intersectionElement.VerifyChildElements(True)
        End If

        Dim cardAreaElement As CardAreaUIElement = TryCast(intersectionElement.GetDescendant(GetType(CardAreaUIElement), New Object() {Me}), CardAreaUIElement)

        ' Scrolling may have caused the card area element to be replaced, so
        ' dirty the data area's child elements and look again.
        If cardAreaElement Is Nothing Then
            If scrollIntoView Then
                intersectionElement.GetAncestor(GetType(DataAreaUIElement)).DirtyChildElements()
                intersectionElement.VerifyChildElements(True)

                cardAreaElement = TryCast(intersectionElement.GetDescendant(GetType(CardAreaUIElement), New Object() {Me}), CardAreaUIElement)
            End If
        End If

        Return cardAreaElement
    End Function

    ''' <summary>
    ''' Scrolls the card into view.
    ''' </summary>
    ''' <param name="row">Card to bring into view.</param>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Sub ScrollCardIntoView(ByVal row As UltraGridRow)
        Me.ScrollCardIntoView(row, Nothing, Nothing, True)
    End Sub

    ''' <summary>
    ''' Scrolls the card into view.
    ''' </summary>
    ''' <param name="row">Card to bring into view.</param>
    ''' <param name="csr">Column scroll region to use to scroll the card into view.</param>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Sub ScrollCardIntoView(ByVal row As UltraGridRow, ByVal csr As ColScrollRegion)
        Me.ScrollCardIntoView(row, Nothing, csr, True)
    End Sub

    ''' <summary>
    ''' Scrolls the card into view.
    ''' </summary>
    ''' <param name="row">Card to bring into view.</param>
    ''' <param name="rsr">Row scroll region to make the row fully visible or come into view.</param>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Sub ScrollCardIntoView(ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion)
        Me.ScrollCardIntoView(row, rsr, Nothing, True)
    End Sub

    ''' <summary>
    ''' Scrolls the card into view.
    ''' </summary>
    ''' <param name="row">Card to bring into view.</param>
    ''' <param name="rsr">Row scroll region to make the row fully visible or come into view. Can be null or VB.Nothing in which case defaults to the active row scroll region.</param>
    ''' <param name="csr">Column scroll region to use to scroll the card into view. Can be null or VB.Nothing in which case defaults to the active column scroll region.</param>
    ''' <param name="exitEditMode">Indicates whether an active cell should exit edit mode if one is activated to scroll the card into view.</param>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Sub ScrollCardIntoView(ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal exitEditMode As Boolean)
        If row Is Nothing Then
            Throw New ArgumentNullException(SR.GetString("LE_ArgumentNullException_241"))
        End If

        If Not row.IsCard Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_242"), SR.GetString("LE_ArgumentNullException_241"))
        End If

        If row.ParentCollection IsNot Me Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentNullException_245"), SR.GetString("LE_ArgumentNullException_241"))
        End If

        Dim cardAreaElement As CardAreaUIElement = Me.GetCardAreaElement(rsr, csr, True, row, exitEditMode)
        If cardAreaElement IsNot Nothing Then
            cardAreaElement.ScrollCardIntoView(row, exitEditMode)

            cardAreaElement.Parent.VerifyChildElements(True)
        End If
    End Sub

    ''' <summary>
    ''' Returns true if the specified card is visible in the active row and column scroll regions.
    ''' </summary>
    ''' <param name="row">Card to check if it's visible.</param>
    ''' <returns>True if the card is visible.</returns>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Function IsCardVisible(ByVal row As UltraGridRow) As Boolean
        Return Me.IsCardVisible(row, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Returns true if the specified card is visible in the specified column scroll region and the active row scroll region.
    ''' </summary>
    ''' <param name="row">Card to check if it's visible.</param>
    ''' <param name="csr">Column scroll region to be used for determining the visibility.</param>
    ''' <returns>True if the card is visible.</returns>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Function IsCardVisible(ByVal row As UltraGridRow, ByVal csr As ColScrollRegion) As Boolean
        Return Me.IsCardVisible(row, Nothing, csr)
    End Function

    ''' <summary>
    ''' Returns true if the specified card is visible in the specified row scroll region and the active column scroll region.
    ''' </summary>
    ''' <param name="row">Card to check if it's visible.</param>
    ''' <param name="rsr">Row scroll region to be used for determining the visibility.</param>
    ''' <returns>True if the card is visible.</returns>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Function IsCardVisible(ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion) As Boolean
        Return Me.IsCardVisible(row, rsr, Nothing)
    End Function

    ''' <summary>
    ''' Returns true if the specified card is visible in the specified column scroll region and the specified row scroll region.
    ''' </summary>
    ''' <param name="row">Card to check if it's visible.</param>
    ''' <param name="rsr">Row scroll region to be used for determining the visibility.</param>
    ''' <param name="csr">Column scroll region to be used for determining the visibility.</param>
    ''' <returns>True if the card is visible.</returns>
    ''' <seealso cref="UltraGridBand.CardView"/>
    Public Function IsCardVisible(ByVal row As UltraGridRow, ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion) As Boolean
        If Not row.IsCard Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_242"), SR.GetString("LE_ArgumentNullException_241"))
        End If

        If row.ParentCollection IsNot Me Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentNullException_245"), SR.GetString("LE_ArgumentNullException_241"))
        End If

        Dim grid As UltraGrid = TryCast(Me._band.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Return False
        End If

        If rsr Is Nothing Then
            rsr = grid.ActiveRowScrollRegion
        End If

        If csr Is Nothing Then
            csr = grid.ActiveColScrollRegion
        End If

        Dim rowElement As UIElement = Me._band.Layout.UIElement.GetDescendant(GetType(RowUIElement), New Object() {rsr, csr, row})

        Return rowElement IsNot Nothing
    End Function

    Friend Function FindFirstNonCompressedCard() As UltraGridRow
        Dim i As Integer = 0
        While i < Me.Count
            If Not Me.Item(i).IsCardCompressed Then
                Return Me.Item(i)
            End If
            i += 1
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Counts how many groups of cards the scroll bar steps through, and where the first
    ''' visible card falls. A card that does not fit in the remaining height starts a new group.
    ''' Example: height 100, spacing 10 and three cards of 40: the first two fit, the third
    ''' starts group 2. This returns 1, and a first visible card index of 2 gives scrollBarValue
    ''' 1.
    ''' </summary>
    Friend Function CalculateCardAreaScrollRange(ByVal heightAvailableForCards As Integer, ByVal firstVisibleCardIndex As Integer, ByRef scrollBarValue As Integer) As Integer
        scrollBarValue = -1

        ' Spacing between cards.
        Dim promptElemHeight As Integer = Me.Band.CardSpacingVertical

        Dim heightLeft As Integer = heightAvailableForCards
        Dim scrollableRows As Integer = 0

        ' Traverse each row and check if the remaining height can accommodate the row.
        ' If not then increment the scrollable rows counter.
        Dim i As Integer = 0
        While i < Me.Count
            Dim r As UltraGridRow = Me.Item(i)

            If Not r.Hidden Then
                Dim cardHeight As Integer = r.CardHeight

                If heightLeft < cardHeight Then
                    ' the card can't be fitted into the remaining height
                    heightLeft = heightAvailableForCards - cardHeight - promptElemHeight
                    scrollableRows += 1
                Else
                    heightLeft -= cardHeight + promptElemHeight
                    If scrollableRows = 0 Then
                        scrollableRows = 1
                    End If
                End If

                ' Set the scroll bar value to the position of the first visible card.
                If -1 = scrollBarValue AndAlso firstVisibleCardIndex <= i Then
                    scrollBarValue = scrollableRows - 1
                End If
            End If

            i += 1
        End While

        ' If the scroll bar value is not set then set it to the last position.
        If -1 = scrollBarValue Then
            scrollBarValue = scrollableRows
        End If

        Return scrollableRows - 1
    End Function

    ''' <summary>
    ''' Reports a single-column height for a compressed card area in which no card is expanded.
    ''' This applies only when the stacked cards are shorter than the one-row area height.
    ''' </summary>
    Friend Function ForceSingleColumnCompressedCardView(ByRef height As Integer) As Boolean
        height = 0

        Dim reqcah As Integer = Me.Band.CalculateRequiredCardAreaHeight(1)

        If CardStyle.Compressed = Me.Band.CardSettings.Style AndAlso
            Me.FindFirstNonCompressedCard() Is Nothing Then
            Dim cardSpacingVertical As Integer = Me.Band.CardSpacingVertical
            Dim h As Integer = 0

            ' Add the border thickness of the card area to the height requirement.
            Dim borderThickness As Integer = Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleCardAreaResolved)

            ' Example: a 17 px scroll bar plus margins 5 and border 1 on both sides gives 29.
            ' Three cards of 20 with spacing 2 bring it to 93, which is returned if the
            ' one-row height is above 93.
            h += SystemInformation.HorizontalScrollBarHeight + 2 * (Me.Band.CardAreaMarginsResolved + borderThickness)

            Dim i As Integer = 0
            While i < Me.Count
                Dim card As UltraGridRow = Me.Item(i)
                h += card.CardHeight

                If i > 0 Then
                    h += cardSpacingVertical
                End If

                If h >= reqcah Then
                    Exit While
                End If

                i += 1
            End While

            If h < reqcah Then
                height = h
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Determines the total height of the card area.
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">
    ''' This property calculates the card area size based on the MaxCardAreaRows setting and the card style.
    ''' </p>
    ''' </remarks>
    Friend Property CardAreaHeight() As Integer
        Get
            Dim reqcah As Integer = Me.Band.CalculateRequiredCardAreaHeight(1)

            ' With no height stored yet, the one-row height is returned, or the shorter
            ' compressed height, and nothing is cached.
            If Me._cardAreaHeight < 1 Then
                Dim height As Integer = 0

                If Me.ForceSingleColumnCompressedCardView(height) AndAlso height > 0 Then
                    reqcah = height
                End If

                Return reqcah ' reqcah could have changed
            End If

            Dim calculatedCardAreaHeight As Integer

            ' Only variable height and compressed card styles are automatically adjusted in size.
            If Me._band.CardSettings.Style = CardStyle.VariableHeight OrElse
                CardStyle.Compressed = Me._band.CardSettings.Style Then
                calculatedCardAreaHeight = Math.Max(Me._cardAreaHeight, reqcah)
            Else
                ' Make sure that the number of rows doesn't go beyond the actual rows.
                If Me._cardAreaHeightInCards > Me.VisibleRowCount Then
                    Me._cardAreaHeightInCards = Me.VisibleRowCount
                End If

                If Me._cardAreaHeightInCards > 1 Then
                    calculatedCardAreaHeight = Me.Band.CalculateRequiredCardAreaHeight(Me._cardAreaHeightInCards)
                Else
                    calculatedCardAreaHeight = reqcah
                End If
            End If

            ' A height above one row is capped at the height for MaxCardAreaRows. For fixed
            ' styles that cap is also limited by the stored row count.
            If calculatedCardAreaHeight > reqcah Then
                Dim maxRows As Integer = Me._band.CardSettings.MaxCardAreaRows
                Dim maxAreaHeight As Integer = calculatedCardAreaHeight

                If Me._band.CardSettings.Style <> CardStyle.VariableHeight AndAlso
                    CardStyle.Compressed <> Me._band.CardSettings.Style Then
                    If maxRows > 0 Then
                        maxRows = Math.Min(maxRows, Math.Max(1, Me._cardAreaHeightInCards))
                    Else
                        maxRows = Math.Max(1, Me._cardAreaHeightInCards)
                    End If
                End If

                If maxRows > 0 Then
                    maxAreaHeight = Me.Band.CalculateRequiredCardAreaHeight(maxRows)
                End If

                ' Use whichever is smaller of the calculated height and the height for MaxCardAreaRows.
                calculatedCardAreaHeight = Math.Min(calculatedCardAreaHeight, maxAreaHeight)
            End If

            Me._cardAreaHeight = calculatedCardAreaHeight

            Return calculatedCardAreaHeight
        End Get
        Set(ByVal value As Integer)
            Me._cardAreaHeight = value
            ' The card-row count behind the height is kept at one or more.
            Me._cardAreaHeightInCards = Math.Max(1, Me.GetTotalActualRowsInCardArea(value))
        End Set
    End Property

    Friend ReadOnly Property CardAreaHeightInCards() As Integer
        Get
            Return Me._cardAreaHeightInCards
        End Get
    End Property

    ''' <summary>
    ''' The result is capped at the visible row count. Zero visible rows count as one for this
    ''' cap.
    ''' </summary>
    Friend Function GetTotalActualRowsInCardArea(ByVal totalCardAreaHeight As Integer) As Integer
        ' The number of cards that fit in the card area, not exceeding the visible row count.
        Return Math.Min(Me.Band.GetTotalRowsInCardArea(totalCardAreaHeight), Math.Max(1, Me.VisibleRowCount))
    End Function

    Friend ReadOnly Property InternalFirstVisibleCard() As UltraGridRow
        Get
            Return Me._firstVisibleCard
        End Get
    End Property

    ''' <summary>
    ''' First visible card of the collection. If not explicitly set, it returns and remembers the
    ''' first visible row.
    ''' </summary>
    Friend Property FirstVisibleCard() As UltraGridRow
        Get
            ' Reset the first visible card if it no longer belongs to this collection.
            If Me._firstVisibleCard IsNot Nothing Then
                ' A remembered card is dropped once it has left this collection or has no
                ' index.
                If Me._firstVisibleCard.ParentCollection IsNot Me OrElse Me._firstVisibleCard.Index < 0 Then
                    Me._firstVisibleCard = Nothing
                End If
            End If

            If Me._firstVisibleCard IsNot Nothing Then
                ' If the card is hidden use the next or previous visible card.
                If Me._firstVisibleCard.HiddenResolved Then
                    Dim row As UltraGridRow = Me._firstVisibleCard.GetNextVisibleRelative(False, True, False)
                    If row Is Nothing Then
                        row = Me._firstVisibleCard.GetPrevVisibleRelative(False, True, False)
                    End If

                    Me._firstVisibleCard = row
                End If
            Else
                Me._firstVisibleCard = Me.GetFirstVisibleRow()
            End If

            Return Me._firstVisibleCard
        End Get
        Set(ByVal value As UltraGridRow)
            Dim vfc As UltraGridRow = value

            If vfc IsNot Nothing Then
                ' Only a row of this collection with a valid index may be set. Nothing clears
                ' the value, and the getter then falls back to the first visible row.
                If vfc.ParentCollection IsNot Me OrElse vfc.Index < 0 Then
                    Throw New ArgumentException(SR.GetString("LE_ArgumentException_245"))
                End If
            End If

            Me._firstVisibleCard = vfc
        End Set
    End Property

    ''' <summary>
    ''' Adds a row to the end of the rows collection.
    ''' </summary>
    Friend Sub Add(ByVal row As UltraGridRow)
        Me.InternalAddHelper(row)

        ' tell the underlying view that the view has changed
        Me.OnListContentsChanged()
    End Sub

    ''' <summary>
    ''' Inserts a row in the rows collection.
    ''' </summary>
    ''' <param name="index"></param>
    ''' <param name="row"></param>
    Friend Sub Insert(ByVal index As Integer, ByVal row As UltraGridRow)
        ' Unlike Add, this inserts only into the sorted list; UnSortedActualRows is not
        ' touched.
        MyBase.InternalInsert(index, row)

        ' tell the underlying view that the view has changed
        Me.OnListContentsChanged()
    End Sub

    ''' <summary>
    ''' An index inside the list returns the existing row. Any other index creates a row that is
    ''' appended at the end, not inserted at that index.
    ''' </summary>
    Friend Function OnRowAdded(ByVal index As Integer) As UltraGridRow
        Dim row As UltraGridRow

        Dim dataList As IList = Nothing

        If TypeOf Me._band.BindingManager Is CurrencyManager Then
            Dim manager As CurrencyManager = DirectCast(Me._band.BindingManager, CurrencyManager)
            dataList = manager.List
        End If

        ' Verify that index is within valid range.
        If index >= 0 AndAlso index <= Me.List.Count - 1 Then
            row = DirectCast(Me.List(index), UltraGridRow)
        Else
            If dataList Is Nothing Then
                row = New UltraGridRow(Me._band, index, Me)
            Else
                row = New UltraGridRow(Me._band, index, Me)
            End If

            ' Update the actual rows collection so we're synched to the data source
            Me.InternalAddHelper(row)

            row.FireInitializeRow()
        End If

        ' Tell the underlying view that the view has changed
        Me.OnListContentsChanged()

        Return row
    End Function

    Friend Sub VerifyGroupByVersionHelper()
        If Me.rowsDirty Then
            Me.SyncRows()
        End If

        Me.VerifyGroupByVersion()
    End Sub

    ''' <summary> Returns the nth UltraGridRow object in the collection.
    ''' Indexes are zero-based.</summary>
    ''' <remarks>
    ''' <p class="body">Verifies the actual collection is in sync with the underlying data source before returning the row.</p>
    ''' </remarks>
    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
        Get
            ' Every indexed access brings rows, grouping and sort order up to date first, so
            ' indexes always refer to the current order.
            If Me.rowsDirty Then
                Me.SyncRows()
            End If

            Me.VerifyGroupByVersion()

            Me.EnsureSortOrder()

            Return DirectCast(MyBase.GetItem(index), UltraGridRow)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first visible row in the collection.
    ''' </summary>
    ''' <returns>The first visible row in the collection.</returns>
    Friend Function GetFirstVisibleRow() As UltraGridRow
        Dim enumerator As RowEnumerator = Me.GetEnumerator()
        While enumerator.MoveNext()
            Dim row As UltraGridRow = enumerator.Current

            If Not row.Hidden Then
                Return row
            End If
        End While

        Return Nothing
    End Function

    ' Analogous to GetFirstVisibleRow.
    Friend Function GetLastVisibleRow() As UltraGridRow
        For i As Integer = Me.Count - 1 To 0 Step -1
            If Not Me.Item(i).Hidden Then
                Return Me.Item(i)
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the object at the specified index in the collection.
    ''' </summary>
    ''' <param name="index">Integer indexer</param>
    ''' <returns>The object at the specified index in the collection</returns>
    Public Overrides Function GetItem(ByVal index As Integer) As Object
        If Me.rowsDirty Then
            Me.InitRows()
        End If

        Me.VerifyGroupByVersion()

        Me.EnsureSortOrder()

        Return MyBase.GetItem(index)
    End Function

    Friend ReadOnly Property ActualRowsCount_NoSync() As Integer
        Get
            Return Me.UnSortedActualRows.Count
        End Get
    End Property

    Friend ReadOnly Property ActualRowsCount() As Integer
        Get
            If Me.rowsDirty Then
                Me.SyncRows()
            End If

            Return Me.UnSortedActualRows.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the row at the specified index in the block of rows that is represented by the collection
    ''' </summary>
    ''' <param name="listIndex">Index of the row that is to be returned from the block</param>
    ''' <returns>UltraGridRow at the specified index or null if listIndex exceeds the block length</returns>
    Public Function GetRowWithListIndex(ByVal listIndex As Integer) As UltraGridRow
        Return Me.GetRowWithListIndex(listIndex, False)
    End Function

    ''' <summary>
    ''' The list index refers to data order, so the row is taken from UnSortedActualRows, not
    ''' from the sorted list.
    ''' </summary>
    Friend Function GetRowWithListIndex(ByVal listIndex As Integer, ByVal dontSyncRows As Boolean) As UltraGridRow
        If Not dontSyncRows Then
            If Me.rowsDirty Then
                Me.SyncRows()
            End If

            Me.VerifyGroupByVersion()
        End If

        If listIndex < 0 OrElse listIndex >= Me.UnSortedActualRows.Count Then
            Return Nothing
        End If

        Return DirectCast(Me.UnSortedActualRows(listIndex), UltraGridRow)
    End Function

    ''' <summary>
    ''' Same as  <seealso cref = "SubObjectsCollectionBase.Count"/>
    ''' </summary>
    ''' <remarks>
    ''' <p class="body">Verifies and synchronizes with the datasource and then calls the base class(SubObjectsCollectionBase) Count.</p>
    ''' </remarks>
    Public Overrides ReadOnly Property Count() As Integer
        Get
            ' The sort is re-checked here only after a resync. VerifyGroupByVersion runs on
            ' every call.
            If Me.rowsDirty Then
                Me.SyncRows()

                Me.EnsureSortOrder()
            End If

            Me.VerifyGroupByVersion()

            Return MyBase.Count
        End Get
    End Property

    Friend Function HasAnyVisibleRows() As Boolean
        Dim i As Integer = 0
        While i < Me.Count
            If Not Me.Item(i).Hidden Then
                Return True
            End If
            i += 1
        End While

        Return False
    End Function

    ''' <summary>
    ''' Returns the count of visible rows in the collection.
    ''' </summary>
    Public ReadOnly Property VisibleRowCount() As Integer
        Get
            Me.CalcualteVisibleIndexes()

            Return Me.cachedVisibleRowCount
        End Get
    End Property

    ''' <summary>
    ''' Returns the row at the specified Visible index in the collection.
    ''' </summary>
    ''' <param name="visibleIndex">Index of the visible row. Remember that excludes hidden rows.</param>
    ''' <remarks>Similar to the indexer, just that this takes into account the visible row.</remarks>
    Public Function GetRowAtVisibleIndex(ByVal visibleIndex As Integer) As UltraGridRow
        ' Binary search over the cached visible indexes. These never decrease along the
        ' collection, and a hidden row carries the visible index of the next visible row.
        Me.CalcualteVisibleIndexes()

        ' The visible count never exceeds Count, so an index at or beyond Count cannot match.
        If visibleIndex < 0 OrElse visibleIndex >= Me.Count Then
            Return Nothing
        End If

        ' Binary search, since iterating is too slow with many rows.
        Dim low As Integer = 0
        Dim high As Integer = Me.Count - 1
        ' A row's visible index is never greater than its position, so the search starts at
        ' the position equal to the wanted index.
        Dim idx As Integer = visibleIndex

        While low <= high
            Dim vr As UltraGridRow = Me.Item(idx)
            Dim vi As Integer = vr.InternalGetCachedVisibleIndex()

            If visibleIndex < vi Then
                high = idx - 1
            ElseIf visibleIndex > vi Then
                low = idx + 1
            Else
                ' A matching cached index with a VisibleIndex below zero is a hidden row. The
                ' visible row with that index lies further right. Example: A(0) B hidden(1)
                ' C(1). Asking for 1 lands on B first, then moves right to C.
                If vr.VisibleIndex < 0 Then
                    low = idx + 1
                Else
                    Return vr
                End If
            End If

            idx = (low + high) \ 2
        End While

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the row at the Visible index offset from the specified row.
    ''' </summary>
    ''' <param name="startAtRow">Row to start the positioning at.</param>
    ''' <param name="visibleIndexOffset">Index offset from the visible index of the specified row. If the specified row is hidden then the next visible row is used as the starting row.</param>
    ''' <remarks>If GetRowAtVisibleIndexOffset(theRow, 1) then you would get the visible row after theRow.</remarks>
    ''' <returns></returns>
    Public Function GetRowAtVisibleIndexOffset(ByVal startAtRow As UltraGridRow, ByVal visibleIndexOffset As Integer) As UltraGridRow
        If startAtRow IsNot Nothing AndAlso startAtRow.Index < 0 Then
            Throw New ArgumentException(SR.GetString("LE_ArgumentException_246"))
        End If

        If startAtRow Is Nothing Then
            Return Me.GetRowAtVisibleIndex(visibleIndexOffset)
        End If

        ' A hidden start row is replaced by the following rows until a visible one is found.
        ' If none remains, the result is Nothing.
        While startAtRow.Hidden
            Dim idx As Integer = 1 + startAtRow.Index
            If idx < Me.Count Then
                startAtRow = Me.Item(idx)
            Else
                Return Nothing
            End If
        End While

        Return Me.GetRowAtVisibleIndex(startAtRow.VisibleIndex + visibleIndexOffset)
    End Function

    ' returns true if the list is empty
    Friend ReadOnly Property IsListEmpty() As Boolean
        Get
            Return 0 = Me.List.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns an enumerator for the elements in the collection
    ''' </summary>
    ''' <returns>A RowEnumerator object for the collection</returns>
    ''' <remarks>
    ''' <p class="body">RowsCollection can be enumerated using a For Each statement in Visual Basic.</p>
    ''' </remarks>
    Public Function GetEnumerator() As RowEnumerator
        If Me.rowsDirty Then
            Me.SyncRows()
        End If

        Me.VerifyGroupByVersion()

        Me.EnsureSortOrder()

        Return New RowEnumerator(Me)
    End Function

    ''' <summary>Enables copying of the contents of the collection to an array.</summary>
    ''' <param name="array">The array being copied to.</param>
    ''' <param name="index">The starting index within the array</param>
    ''' <remarks>The array is passed by the caller and should be large enough otherwise an exception is raised.</remarks>
    Public Sub CopyTo(ByVal array As UltraGridRow(), ByVal index As Integer)
        If Me.rowsDirty Then
            Me.SyncRows()
        End If

        Me.VerifyGroupByVersion()

        Me.EnsureSortOrder()

        MyBase.CopyTo(array, index)
    End Sub

    Friend Sub DirtyCachedVisibleIndexes()
        Me.cachedVisibleRowCount = -1
    End Sub

    ''' <summary>
    ''' Assigns every row a cached visible index: the count of visible rows before it. Example:
    ''' visible, hidden, visible gives 0, 1, 1, and a count of 2.
    ''' </summary>
    Friend Sub CalcualteVisibleIndexes()
        Dim layout As UltraGridLayout = If(Me._band IsNot Nothing, Me._band.Layout, Nothing)

        ' The cache is keyed on the sum of the layout's scrollable row count and scroll
        ' position versions. During SyncRows it is always recomputed, and the key is left
        ' unchanged.
        If layout IsNot Nothing AndAlso Not Me.inSyncRows Then
            Dim currentVerifyVersion As Integer = layout.ScrollableRowCountVersion + layout.ScrollRowPositionVersion

            If Me.cachedVisibleRowCount >= 0 AndAlso Me.verifiedVisibleIndexVersion = currentVerifyVersion Then
                Return
            End If

            Me.verifiedVisibleIndexVersion = currentVerifyVersion
        End If

        Dim nextVisibleIndex As Integer = 0

        Dim i As Integer = 0
        While i < Me.Count
            Dim r As UltraGridRow = Me.Item(i)
            r.InternalSetCachedVisibleIndex(nextVisibleIndex)

            ' If the row is not hidden, increment the index counter
            If Not r.Hidden Then
                nextVisibleIndex += 1
            End If

            i += 1
        End While

        Me.cachedVisibleRowCount = nextVisibleIndex
    End Sub

#End Region

#End Region

#Region "GroupByRowComparer Class"

    Private Class GroupByRowComparer
        Implements IComparer

        Private _rowsCollection As RowsCollection = Nothing
        Private _column As UltraGridColumn = Nothing
        Private firstTime As Boolean = True

        Friend Sub New(ByVal rows As RowsCollection)
            Me._rowsCollection = rows
        End Sub

        ''' <summary>
        ''' The group-by column is read once on first use and reused for the rest of the
        ''' comparer's life.
        ''' </summary>
        Private ReadOnly Property Column() As UltraGridColumn
            Get
                If Me.firstTime AndAlso Me._column Is Nothing Then
                    Me._column = Me._rowsCollection.GroupByColumn
                    Me.firstTime = False
                End If

                Return Me._column
            End Get
        End Property

        Private Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim nResult As Integer = 0

            Dim xObj As Object, yObj As Object
            Dim row1 As UltraGridGroupByRow = TryCast(x, UltraGridGroupByRow)
            Dim row2 As UltraGridGroupByRow = TryCast(y, UltraGridGroupByRow)

            If x Is Nothing Then
                If y Is Nothing Then
                    Return 0
                End If

                If Me._rowsCollection.GroupByColumn.SortIndicator = SortIndicator.Descending Then
                    Return 1
                Else
                    Return -1
                End If
            End If

            If y Is Nothing Then
                If Me._rowsCollection.GroupByColumn.SortIndicator = SortIndicator.Descending Then
                    Return -1
                Else
                    Return 1
                End If
            End If

            Dim groupByCol As UltraGridColumn = Me.Column

            xObj = row1.Value
            yObj = row2.Value

            Dim comparer As IComparer = groupByCol.SortComparer
            If comparer IsNot Nothing Then
                nResult = comparer.Compare(xObj, yObj)
            Else
                nResult = RowsCollection.DefaultCompare(xObj, yObj)
            End If

            ' For a descending group-by column the result is negated. Nothing sorts first when
            ' ascending and last when descending.
            If nResult <> 0 Then
                ' Reverse the result if the group by column is sorted in descending order
                If Me._rowsCollection.GroupByColumn.SortIndicator = SortIndicator.Descending Then
                    nResult *= -1
                End If

                Return nResult
            End If

            Return nResult
        End Function

    End Class

#End Region

#Region "IRowCallback interface definition"

    ''' <summary>
    ''' ProcessRow returns False to stop the whole traversal, including the levels above.
    ''' </summary>
    Friend Interface IRowCallback
        ' The return value of false indicates that traversing for rows should stop.
        Function ProcessRow(ByVal row As UltraGridRow) As Boolean
    End Interface

#End Region

End Class
