' Represents one data row of the grid and links a position in a bound list to its band, its parent
' rows collection, and its lazily built cells and child bands. It answers layout, appearance,
' filtering, navigation, selection and editing questions for that row. Values come from the band's
' or collection's list through ListObject and the columns' property descriptors. Edits go through
' SetCellValue, BeginEdit, EndEdit, Update and Delete, which also move the binding managers so
' that ancestor rows are current first. Many answers are cached against version counters held by
' the layout, the band or the parent collection, and are recomputed when those counters move. Row
' height is stored as a root height without spacing and padding, and in multi-row-tier view styles
' it is kept in step with same-tier parent and child rows.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' An object that represents a row in a grid.
''' </summary>
Public Class UltraGridRow
    Inherits ActivateableGridItemBase
    Implements IScrollableRowCountManagerOwner, IUIElementTextProvider, IUIElementProvider

#Region "Private variables"

    ''' <summary>
    ''' Band this row belongs to. The constructor rejects Nothing, and many members dereference it
    ''' without a further check, so it must stay set for the life of the row.
    ''' </summary>
    Private _band As UltraGridBand
    ''' <summary>
    ''' Cached list item for this row. For bands without a BindingList it is re-read on every
    ''' ListObject call. For other bands it is re-read only when lastVerifiedVersion no longer
    ''' matches the parent collection's VerifyVersion.
    ''' </summary>
    Private _listObject As Object = Nothing
    ''' <summary>
    ''' Position of the row's item in the underlying list. ListIndex hands it to the parent
    ''' collection on each read and then returns it. InternalSetListIndex overwrites it directly.
    ''' </summary>
    Private cachedListIndex As Integer = -1
    ''' <summary>
    ''' VerifyVersion of the parent collection at the time _listObject was last fetched
    ''' successfully. InternalDecrementVerifiedVersion lowers it so that the next versioned
    ''' ListObject read fetches the item again.
    ''' </summary>
    Private lastVerifiedVersion As Integer = 0
    Private _parentCollection As RowsCollection = Nothing
    Private _cells As CellsCollection = Nothing
    Friend _childBands As ChildBandsCollection = Nothing
    ''' <summary>
    ''' A value of -1, or any negative value, means the row has no spacing of its own, so
    ''' RowSpacingBeforeResolved falls back to the band default. _rowSpacingAfter follows the same
    ''' rule.
    ''' </summary>
    Private _rowSpacingBefore As Integer = -1
    Private _rowSpacingAfter As Integer = -1
    ''' <summary>
    ''' Last known position of the row in its parent collection. It is only a hint: Index checks it
    ''' against the collection before trusting it and looks the row up again when it is stale.
    ''' </summary>
    Private _index As Integer = 0
    ''' <summary>
    ''' The band's SynchronizedRowHeightVersion captured when rootHeight was last initialised.
    ''' IsRowHeightDirty compares the band's counters against it to decide whether the height must
    ''' be rebuilt.
    ''' </summary>
    Private synchronizedRowHeightVersion As Integer = 0
    Private _activation As Activation = Activation.AllowEdit
    Private _appearance As Appearance = Nothing
    Private _cellAppearance As Appearance = Nothing
    Private _hidden As Boolean = False
    ''' <summary>
    ''' Set by OnDeleted. Once it is True, Hidden reports True, the Hidden setter does nothing,
    ''' GetCellText and GetCellValue return an empty string, and SetCellValue returns without
    ''' writing.
    ''' </summary>
    Friend deleted As Boolean = False
    Private _autoPreviewHidden As Boolean = False
    ''' <summary>
    ''' Re-entrancy guard for SetHeight, which resizes same-tier parent and child rows that can call
    ''' back into this row while the resize is still in progress.
    ''' </summary>
    Private resizing As Boolean = False
    Private _dataChanged As Boolean = False
    Private _description As String = String.Empty
    Private _cardCaption As String = String.Empty
    ''' <summary>
    ''' Raw expansion state. IsExpanded also requires IsExpandable. The Expanded setter copies the
    ''' value into the scrollable row count manager when one exists, so row counts follow it.
    ''' </summary>
    Private _expanded As Boolean = False

    ' Cached scroll position, matched against layout.ScrollRowPositionVersion.
    Private cachedScrollRowPositionVersion As Integer = -1
    ''' <summary>
    ''' Last scroll position computed by the row's scrollable row count manager. It is valid only
    ''' while cachedScrollRowPositionVersion equals the layout's ScrollRowPositionVersion.
    ''' </summary>
    Private cachedScrollRowPosition As Integer = 0

    ' Used for card view.
    Private drawSequence As Integer = 0
    ''' <summary>
    ''' A value below 1 makes CardHeight measure again. drawSequence records the layout draw
    ''' sequence the cached value belongs to, so a new draw pass also forces a new measurement.
    ''' </summary>
    Private cachedCardHeight As Integer = 0

    ''' <summary>
    ''' Row-level expansion indicator setting. Default defers to the band's resolved indicator in
    ''' HasExpansionIndicator.
    ''' </summary>
    Private _expansionIndicator As ShowExpansionIndicator = ShowExpansionIndicator.Default
    Private _fixedHeight As DefaultableBoolean = DefaultableBoolean.Default
    Private _rowSelectorAppearance As Appearance = Nothing
    Private _previewAppearance As Appearance = Nothing
    ''' <summary>
    ''' True only while the InitializeRow event is being raised for this row. It is exposed publicly
    ''' through InInitializeRowEvent.
    ''' </summary>
    Friend _inInitializeRowEvent As Boolean = False
    ''' <summary>
    ''' False until the first FireInitializeRow call. Its value is passed as the re-initialise flag
    ''' of the event arguments, so only the first raise reports a fresh initialisation.
    ''' </summary>
    Friend initializeRowEventFired As Boolean = False
    ''' <summary>
    ''' Guard that stops SynchSameTierParentRows and SynchSameTierChildRows from resizing this row
    ''' again while a resize they started is still running.
    ''' </summary>
    Private _synchronizing As Boolean = False
    ''' <summary>
    ''' Row height with cell spacing and cell padding removed on both sides, and with the auto
    ''' preview height removed when SetHeight sets it. HeightIncludingPadding adds spacing and
    ''' padding back.
    ''' </summary>
    Private rootHeight As Integer = 0
    Private _scrollableRowCountManager As ScrollableRowCountManager = Nothing
    ''' <summary>
    ''' Set once the measured auto height has been folded into rootHeight. HeightIncludingPadding
    ''' then skips CalculateAutoHeight until a dirty row height re-initialises the root height.
    ''' </summary>
    Private isAutoSized As Boolean = False
    ''' <summary>
    ''' Raw add-row flag. IsAddRow also requires that EndEdit has not run and that all ancestor rows
    ''' are current, and it may clear this flag itself.
    ''' </summary>
    Private _isAddRow As Boolean = False
    ''' <summary>
    ''' Set by EndEdit. From then on IsAddRow reports False, and CancelEdit no longer deletes the
    ''' row.
    ''' </summary>
    Private endEditCalled As Boolean = False
    ''' <summary>
    ''' Marks a height set through SetHeight while row sizing is not synchronized. InitRootHeight
    ''' then keeps the manual height instead of resetting it to the band's resolved row height.
    ''' </summary>
    Private heightSetManually As Boolean = False
    ''' <summary>
    ''' Result of the last filter evaluation. EnsureFiltersEvaluated re-reads it from _hidden after
    ''' raising FilterRow, so changes made by a handler are kept.
    ''' </summary>
    Private cachedIsFilteredOut As Boolean = False
    ''' <summary>
    ''' Filter versions of the band and of the parent collection at which this row was last
    ''' evaluated. EnsureFiltersEvaluated returns at once while both still match the current
    ''' versions.
    ''' </summary>
    Private verifiedBandFilteredOutVersion As Integer = 0
    Private verifiedRowsCollectionFilteredOutVersion As Integer = 0
    ''' <summary>
    ''' Re-entrancy guard for EnsureFiltersEvaluated, which sets Hidden and raises FilterRow while
    ''' it runs. Either step can lead back into Hidden or HiddenResolved on this row.
    ''' </summary>
    Private inEnsureFiltersEvaluated As Boolean = False
    ''' <summary>
    ''' Takes effect only when the row is a card and the band's card style is Compressed.
    ''' IsCardCompressed combines all three conditions.
    ''' </summary>
    Private _isCardCompressed As Boolean = True

    ' Caches the index the row was last visible at. -1 when invalid.
    Private cachedVisibleIndex As Integer = -1

#End Region 'Private variables

#Region "Constructors"

    ''' <summary>
    ''' Only the band is validated. listIndex seeds both the cached list index and the collection
    ''' index hint, and parentCollection may be Nothing here and supplied later through
    ''' InitRowsCollection.
    ''' </summary>
    Friend Sub New(ByVal band As UltraGridBand, ByVal listIndex As Integer, ByVal parentCollection As RowsCollection)
        Me.isAutoSized = False

        If band Is Nothing Then
            Throw New ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_225"))
        End If

        Me._band = band

        Me.cachedListIndex = listIndex
        Me._index = listIndex

        Me._parentCollection = parentCollection

        ' Must run after _band is assigned, because it reads the band's resolved row height, cell
        ' spacing, cell padding and synchronized height version.
        Me.InitRootHeight()
    End Sub

    ''' <summary>
    ''' Moves the row under another rows collection. An existing scrollable row count manager is
    ''' re-parented, so the row's counts roll up into the new collection's manager rather than the
    ''' old one.
    ''' </summary>
    Friend Sub InitRowsCollection(ByVal parentCollection As RowsCollection)
        Me._parentCollection = parentCollection

        If Not (Me._scrollableRowCountManager Is Nothing) Then
            Me._scrollableRowCountManager.ParentManager = parentCollection.ScrollableRowCountManager
        End If
    End Sub

#End Region 'Constructors

#Region "Internal Properties/Methods"

    Public Overrides ReadOnly Property Band() As UltraGridBand
        Get
            Return Me._band
        End Get
    End Property

    ''' <summary>
    ''' Returns whether to pivot on row scroll regions or col scroll regions.
    ''' </summary>
    Friend Overrides ReadOnly Property PivotOnRowScrollRegion() As Boolean
        Get
            ' Range selection of rows pivots on the row scroll region. PivotOnColScrollRegion
            ' below answers False for the same reason.
            Return True
        End Get
    End Property

    Friend Overrides ReadOnly Property PivotOnColScrollRegion() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Indicates whether the row is active and references to it can be held. 
    ''' </summary>
    Public Overridable ReadOnly Property IsStillValid() As Boolean
        Get
            ' Validity is decided from the top down. A row with a parent is valid only if its
            ' parent is valid. A top-level row is valid only if its collection is the layout's
            ' root Rows. Any exception raised while probing yields False instead of propagating.
            Try
                ' index is not less than zero and the row is not deleted.
                '
                If Me.Index < 0 OrElse Me.IsDeleted Then
                    Return False
                End If

                ' If parent row then return the parent row's valid property.
                '
                Dim row As UltraGridRow = Me.ParentRow
                If Not (row Is Nothing) Then
                    Return row.IsStillValid
                End If

                ' if row collection is not the top level row collection then the row is not valid.
                '
                Return Me._parentCollection Is Me.Layout.Rows
            Catch
                Return False
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property IsCard() As Boolean
        Get
            Return Me._band.CardView
        End Get
    End Property

    Friend ReadOnly Property IsCardStyleCompressed() As Boolean
        Get
            ' Compressed card behaviour needs this band style as well as IsCard. IsCardCompressed
            ' combines both with the row's own flag.
            If Not (Me.Band Is Nothing) AndAlso CardStyle.Compressed = Me.Band.CardSettings.Style Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public Overridable Property IsCardCompressed() As Boolean
        Get
            Return Me.IsCard AndAlso Me.IsCardStyleCompressed AndAlso Me._isCardCompressed
        End Get
        Set(ByVal value As Boolean)
            ' The flag can flip only when no cell remains in edit mode. If the active cell refuses
            ' to leave edit mode, the setter returns with the flag, the cached height and the
            ' display all unchanged.
            If Me._isCardCompressed <> value Then

                ' Exit compressed-view editing mode, if entered.
                '
                If Not (Me.Band Is Nothing) _
                    AndAlso Not (Me.Band.Layout Is Nothing) Then
                    Dim selCell As UltraGridCell = Me.Band.Layout.ActiveCell
                    If Not (selCell Is Nothing) AndAlso selCell.IsInEditMode Then
                        selCell.ExitEditMode()
                        ' If we failed to exit edit mode, then don't toggle the flag.
                        '
                        If selCell.IsInEditMode Then
                            Return
                        End If
                    End If
                End If

                ' Resetting the cached card height to -1 forces CardHeight to measure again, and
                ' dirtying the grid element makes the layout pick up the new card size on the next
                ' draw.
                Me._isCardCompressed = value
                Me.cachedCardHeight = -1
                If Not (Me.Layout Is Nothing) Then
                    Me.Layout.DirtyGridElement()
                End If
                Me.NotifyPropChange(PropertyIds.IsCardCompressed)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Flips compression, scrolls the card into the active row scroll region and, when selectCard
    ''' is True, selects it. Selection happens only when the band's row selection strategy is single
    ''' or multi select and the grid is an UltraGrid. Otherwise the current selection is left alone.
    ''' </summary>
    Friend Sub ToggleCardCompressedState(ByVal selectCard As Boolean)
        Me.IsCardCompressed = Not Me.IsCardCompressed

        ' Scroll the card into view.
        Dim rsr As RowScrollRegion = Me.Band.Layout.ActiveRowScrollRegion
        If Not (rsr Is Nothing) Then
            rsr.ScrollRowIntoView(Me)
        End If

        If selectCard Then
            ' Also select the card, if row selectors are currently in effect.
            Dim selectionStrategy As ISelectionStrategyProvider = Me.Band
            Dim strategy As SelectionStrategyBase = selectionStrategy.SelectionStrategyRow
            Dim grid As UltraGrid = If(Not (Me.Band.Layout Is Nothing), TryCast(Me.Band.Layout.Grid, UltraGrid), Nothing)
            If Not (grid Is Nothing) AndAlso Not (selectionStrategy Is Nothing) AndAlso Not (strategy Is Nothing) Then
                If strategy.IsSingleSelect OrElse strategy.IsMultiSelect Then
                    grid.InternalSelectItem(Me, True, True)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks up recursively, so every ancestor must pass before this row is checked. Group-by rows
    ''' have no list position and count as current. A data row counts only when its band's binding
    ''' manager sits on its ListIndex. A missing binding manager means not current.
    ''' </summary>
    Friend ReadOnly Property AreAllAncestorsCurrentRows() As Boolean
        Get
            Dim parent As UltraGridRow = Me.ParentRow

            If parent IsNot Nothing AndAlso Not parent.AreAllAncestorsCurrentRows Then
                Return False
            End If

            If TypeOf Me Is UltraGridGroupByRow Then
                Return True
            End If

            Dim bm As BindingManagerBase = Me.Band.BindingManager

            Return bm IsNot Nothing AndAlso bm.Position = Me.ListIndex
        End Get
    End Property

    ''' <summary>
    ''' If the direct parent is a GroupBy row, then this will return that GroupBy row's parent, 
    ''' otherwise, this returns our direct parent row. If there is no parent row, null will be returned.
    ''' </summary>
    Friend ReadOnly Property FindActualAncestorRow() As UltraGridRow
        Get
            ' Recursion skips any number of stacked group-by rows. For example, a row under two
            ' group-by rows that sit under a data row returns that data row.
            If Me.ParentRow IsNot Nothing AndAlso TypeOf Me.ParentRow Is UltraGridGroupByRow Then
                Return Me.ParentRow.FindActualAncestorRow
            End If

            Return Me.ParentRow
        End Get
    End Property

    ''' <summary>
    ''' Shifts lastVerifiedVersion one below its current value. While the collection's VerifyVersion
    ''' stays the same, the next ListObject read in the versioned branches sees a mismatch and
    ''' fetches the item again.
    ''' </summary>
    Friend Sub InternalDecrementVerifiedVersion()
        Me.lastVerifiedVersion = Me.lastVerifiedVersion - 1
    End Sub

    ''' <summary>
    ''' Raw access to the cached item, with no version check and no list lookup. Setting it does not
    ''' update lastVerifiedVersion.
    ''' </summary>
    Friend Property InternalCachedListObject() As Object
        Get
            Return Me._listObject
        End Get
        Set(ByVal value As Object)
            Me._listObject = value
        End Set
    End Property

    ''' <summary>
    ''' ListObject takes one of three paths. Bands without a BindingList read the item from the
    ''' parent collection's Data_List on every call. Child bands re-read only when the cache is
    ''' empty or stale. The root band uses the band's List with the same staleness test. Lookup
    ''' failures are swallowed and the previously cached object is returned. A row that is still
    ''' valid also dirties its collection so the rows get rebuilt.
    ''' </summary>
    Public ReadOnly Property ListObject() As Object
        Get
            If Me.Band.BindingList Is Nothing Then

                ' Get the data fresh since the new row may have been added
                ' to the underlying data source list.
                '
                Try
                    Dim childDataList As IList = Me.ParentCollection.Data_List
                    Me._listObject = childDataList(Me.ListIndex)
                Catch
                    ' Don't dirty rows if the row is invalid.
                    ' 
                    If Not (Me._parentCollection Is Nothing) AndAlso Me.IsStillValid Then
                        Me._parentCollection.DirtyRows()
                    End If
                End Try

                Return Me._listObject

            End If

            If Not (Me.Band.ParentBand Is Nothing) Then

                ' The cache is stale when nothing is cached or when the collection's VerifyVersion
                ' has moved since the last successful fetch. BumpChildRowsVerifyVersion on the
                ' parent row is one way to make it move.
                If Me._listObject Is Nothing OrElse Me.lastVerifiedVersion <> Me._parentCollection.VerifyVersion Then
                    ' Without a parent column descriptor there is no way to reach the child list.
                    ' Nothing is returned, and the cache and version are left untouched.
                    If Me.Band.ParentColumn Is Nothing OrElse Me.Band.ParentColumn.PropertyDescriptor Is Nothing Then
                        Return Nothing
                    End If

                    ' get the list with the parents
                    '
                    Dim childDataList As IList = Me._parentCollection.Data_List

                    ' When every ancestor is its binding manager's current row, the band's List is
                    ' the child list of those current items. The band's List can then be indexed
                    ' with this row's ListIndex instead of the collection's list.
                    If Me.ParentRow.AreAllAncestorsCurrentRows Then
                        childDataList = Me._band.List
                    End If

                    Try
                        Me._listObject = childDataList(Me.ListIndex)
                        ' Keep this assignment to lastVerifiedVersion in the same try block.
                        '
                        Me.lastVerifiedVersion = Me._parentCollection.VerifyVersion
                    Catch
                        ' Don't dirty rows if the row is invalid.
                        ' 
                        If Not (Me._parentCollection Is Nothing) AndAlso Me.IsStillValid Then
                            ' Only valid rows dirty the collection. This avoids rebuilding a
                            ' collection on behalf of a row that has already been removed from it.
                            Me._parentCollection.DirtyRows()
                        End If
                    End Try
                End If

                Return Me._listObject

            End If

            ' Root band path. It follows the same staleness rule as child bands but always reads
            ' from the band's List.
            If Me._listObject Is Nothing OrElse Me.lastVerifiedVersion <> Me._parentCollection.VerifyVersion Then

                Try
                    Me._listObject = Me.Band.List(Me.ListIndex)
                    ' Keep this assignment to lastVerifiedVersion in the same try block.
                    '
                    Me.lastVerifiedVersion = Me._parentCollection.VerifyVersion
                Catch
                    ' Don't dirty rows if the row is invalid.
                    ' 
                    If Not (Me._parentCollection Is Nothing) AndAlso Me.IsStillValid Then
                        Me._parentCollection.DirtyRows()
                    End If
                End Try

            End If

            Return Me._listObject
        End Get
    End Property

    ''' <summary>
    ''' Returns cachedListIndex after handing it to the parent collection's GetRowListIndex. Apart
    ''' from that call, the value changes only through the constructor and InternalSetListIndex.
    ''' </summary>
    Public ReadOnly Property ListIndex() As Integer
        Get
            Me.ParentCollection.GetRowListIndex(Me, Me.cachedListIndex)
            Return Me.cachedListIndex
        End Get
    End Property

    ''' <summary>
    ''' No range check or validation is made here. A wrong value makes later ListObject lookups fail
    ''' into the catch paths.
    ''' </summary>
    Friend Sub InternalSetListIndex(ByVal newIndex As Integer)
        Me.cachedListIndex = newIndex
    End Sub

    Friend Function InternalGetListIndex() As Integer
        Return Me.cachedListIndex
    End Function

#Region "IScrollableRowCountManagerOwner interface"

    ''' <summary>
    ''' Child rows can scroll only when the band has at least one child band counted by
    ''' GetChildBandCount(True).
    ''' </summary>
    Private ReadOnly Property IScrollableRowCountManagerOwner_CanScrollChildRows() As Boolean Implements IScrollableRowCountManagerOwner.CanScrollChildRows
        Get
            Return Me._band.GetChildBandCount(True) > 0
        End Get
    End Property

    Private ReadOnly Property IScrollableRowCountManagerOwner_Layout() As UltraGridLayout Implements IScrollableRowCountManagerOwner.Layout
        Get
            Return Me._band.Layout
        End Get
    End Property

    ''' <summary>
    ''' The manager is created on first use from the parent collection's manager and the current
    ''' expansion state. On later reads its parent is refreshed, because the row may since have
    ''' moved to another collection. Child managers are attached only once, and only for a row that
    ''' is expanded, not hidden and has child bands.
    ''' </summary>
    Private ReadOnly Property IScrollableRowCountManagerOwner_ScrollableRowCountManager() As ScrollableRowCountManager Implements IScrollableRowCountManagerOwner.ScrollableRowCountManager
        Get
            If Me._scrollableRowCountManager Is Nothing Then
                Me._scrollableRowCountManager = New ScrollableRowCountManager(Me._parentCollection.ScrollableRowCountManager, Me, Me._expanded)
            Else
                Me._scrollableRowCountManager.ParentManager = Me._parentCollection.ScrollableRowCountManager
            End If

            If Not (Me._scrollableRowCountManager Is Nothing) AndAlso Me._scrollableRowCountManager.ChildScrollableRowCountManagers Is Nothing _
                    AndAlso Me._expanded AndAlso Not Me.HiddenResolved AndAlso Not (Me.ChildBands Is Nothing) Then
                Me._scrollableRowCountManager.SetChildScrollableRowCountManagers(Me._childBands)
            End If

            Return Me._scrollableRowCountManager
        End Get
    End Property

    Private Sub IScrollableRowCountManagerOwner_OnRowCountDirtied() Implements IScrollableRowCountManagerOwner.OnRowCountDirtied
        ' Bumping the layout's scroll position version invalidates the cached ScrollPosition of
        ' every row, because each row compares its cached version against the layout's.
        Me.Band.Layout.BumpScrollRowPositionVersion()
    End Sub

#End Region 'IScrollableRowCountManagerOwner interface

    ''' <summary>
    ''' Searches under the data area of the grid's element for the RowUIElement whose context
    ''' matches this row and both scroll regions. The search result is returned as is, so a row that
    ''' is not displayed in those regions gets whatever GetDescendant yields.
    ''' </summary>
    Public Overrides Function GetUIElement(ByVal rsr As RowScrollRegion, ByVal csr As ColScrollRegion, ByVal verifyElements As Boolean) As UIElement
        Dim element As UIElement = Me._band.Layout.GetUIElement(verifyElements)
        If TypeOf element Is UltraGridUIElement Then
            element = CType(element, UltraGridUIElement).DataAreaElement
        End If

        If Not element Is Nothing Then
            element = element.GetDescendant(GetType(RowUIElement), New Object() {Me, rsr, csr})
        End If

        Return element
    End Function

    ''' <summary>
    ''' Edit transactions reach the list item only when it implements IEditableObject. Other items
    ''' have no begin step, and their values are written directly by the property descriptors.
    ''' </summary>
    Friend Sub BeginEdit()
        If Not (Me.ListObject Is Nothing) AndAlso TypeOf Me.ListObject Is IEditableObject Then
            Dim iEditObj As IEditableObject = CType(Me.ListObject, IEditableObject)
            iEditObj.BeginEdit()
        End If
    End Sub

    ''' <summary>
    ''' An editable item is rolled back and the row's and cells' data changed flags are cleared. For
    ''' other items, an add row that has not been ended, in a band whose single bound column uses a
    ''' ValuePropertyDescriptor, is deleted outright instead of reverted.
    ''' </summary>
    Friend Sub CancelEdit()
        If Not (Me.ListObject Is Nothing) AndAlso TypeOf Me.ListObject Is IEditableObject Then
            Dim iEditObj As IEditableObject = CType(Me.ListObject, IEditableObject)
            iEditObj.CancelEdit()
            Me.SetDataChanged(False)
            Return
        End If

        If Not Me.endEditCalled AndAlso Me.IsAddRow AndAlso Not Me.Band Is Nothing AndAlso Not Me.Band.Columns Is Nothing AndAlso 1 = Me.Band.Columns.BoundColumnsCount Then
            Dim column As UltraGridColumn = Me.Band.Columns(0)
            If TypeOf column.PropertyDescriptor Is ValuePropertyDescriptor Then
                ' Rather than reverting the values set by the filter auto-add-new-row 
                ' mechanism, delete the row.
                ' 
                Me.DeleteHelper()
            End If
        End If
    End Sub

    ''' <summary>
    ''' endEditCalled is set even when the item is not editable. This ends the row's add-row status,
    ''' and the data changed flags of the row and its existing cells are then cleared.
    ''' </summary>
    Friend Sub EndEdit()
        If Not (Me.ListObject Is Nothing) AndAlso TypeOf Me.ListObject Is IEditableObject Then
            Dim iEditObj As IEditableObject = CType(Me.ListObject, IEditableObject)
            iEditObj.EndEdit()
        End If

        Me.endEditCalled = True

        Me.SetDataChanged(False)
    End Sub

#End Region 'Internal Properties/Methods

#Region "Public Properties/Methods"

    ''' <summary>
    ''' The fast path returns the cached _index only when the collection still holds this very row
    ''' at that position. An out-of-range probe is swallowed. Otherwise the row is looked up with
    ''' IndexOf and whatever that returns is cached, including a negative value, which IsStillValid
    ''' treats as invalid.
    ''' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            If Me._index >= 0 Then
                Try
                    If Me Is Me._parentCollection(Me._index) Then
                        Return Me._index
                    End If
                Catch
                End Try
            End If

            Me._index = Me._parentCollection.IndexOf(Me)
            Return Me._index
        End Get
    End Property

    <EditorBrowsable(EditorBrowsableState.Never)> _
    Public ReadOnly Property VisibleIndex() As Integer
        Get
            ' Asks the collection to recompute its visible indexes before the cached value is
            ' read. A hidden row, or one not found in its collection, reports -1 whatever the
            ' cached value is.
            Me._parentCollection.CalcualteVisibleIndexes()

            If Me.Hidden OrElse Me.Index < 0 Then
                Return -1
            End If

            Return Me.cachedVisibleIndex
        End Get
    End Property

    ''' <summary>
    ''' Packs the scroll position into the high 32 bits and the collection index into the low bits,
    ''' so positions compare by scroll order first. For example, scroll position 3 and index 2 give
    ''' 3 × 2^32 + 2. Range selection uses these values to order rows.
    ''' </summary>
    Friend ReadOnly Property OverallSelectionPosition() As Long
        Get
            Return (CLng(Me.ScrollPosition) << 32) + Me.Index
        End Get
    End Property

    ''' <summary>
    ''' Checks every ancestor recursively, so one collapsed ancestor anywhere up the chain returns
    ''' False. A top-level row has no ancestors and returns True.
    ''' </summary>
    Public ReadOnly Property AllAncestorsExpanded() As Boolean
        Get
            Dim row As UltraGridRow = Me.ParentRow
            If row Is Nothing Then
                Return True
            End If

            If Not row.Expanded Then
                Return False
            End If

            Return row.AllAncestorsExpanded
        End Get
    End Property

    Public ReadOnly Property InInitializeRowEvent() As Boolean
        Get
            Return Me._inInitializeRowEvent
        End Get
    End Property

    Friend ReadOnly Property Synchronizing() As Boolean
        Get
            Return Me._synchronizing
        End Get
    End Property

    ' Virtual so it can be overridden in derived classes such as UltraGridGroupByRow.
    '
    Friend Overridable Sub FireInitializeRow()
        ' The event arguments carry initializeRowEventFired, so the first raise reports a fresh
        ' initialisation and later raises report a re-initialisation.
        Me._inInitializeRowEvent = True

        Try
            Me._band.Layout.Grid.FireInitializeRow(New InitializeRowEventArgs(Me, Me.initializeRowEventFired))
        Catch
            ' On an exception the two flags are updated exactly as on success before the exception
            ' is rethrown. The row is therefore not left marked as inside the event, and later
            ' raises still count as re-initialisations.
            Me.initializeRowEventFired = True
            Me._inInitializeRowEvent = False

            Throw
        End Try

        Me.initializeRowEventFired = True
        Me._inInitializeRowEvent = False
    End Sub

    ''' <summary>
    ''' Returns the collection of child bands of this row.
    ''' </summary>
    Public Overridable ReadOnly Property ChildBands() As ChildBandsCollection
        Get
            ' Child bands are created once, and only for a band that has child bands according to
            ' HasChildBands(False). Rows of bands without children keep Nothing and report no
            ' child bands.
            If (Me._childBands Is Nothing) AndAlso Me._band.HasChildBands(False) Then
                Me._childBands = New ChildBandsCollection(Me)

                ' create the child bands and initialize them
                '
                Dim i As Integer = 1
                ' Band 0 is skipped because the loop starts at 1. Every later band whose
                ' ParentBand is this row's band gets an UltraGridChildBand, in layout band order,
                ' which is also the order sibling navigation across bands follows.
                Do While i < Me._band.Layout.Bands.Count
                    If Me._band.Layout.Bands(i).ParentBand Is Me._band Then
                        Me._childBands.InternalAdd(New UltraGridChildBand(Me._childBands, Me._band.Layout.Bands(i)))
                    End If

                    i += 1
                Loop
            End If

            Return Me._childBands
        End Get
    End Property

    ''' <summary>
    ''' Only child bands whose rows have already been initialised are touched. Bumping each
    ''' collection's verify version makes the ListObject caches of its rows stale, and dirtying the
    ''' rows makes the collection resync with its list.
    ''' </summary>
    Friend Sub BumpChildRowsVerifyVersion()
        If Not (Me._childBands Is Nothing) Then
            Dim i As Integer = 0
            Do While i < Me._childBands.Count
                Dim childBand As UltraGridChildBand = Me._childBands(i)
                If Not (childBand Is Nothing) AndAlso childBand.HaveRowsBeenInitialized Then
                    Dim rowsColl As RowsCollection = childBand.Rows
                    If Not (rowsColl Is Nothing) Then
                        rowsColl.BumpVerifyVersion()
                        rowsColl.DirtyRows()
                    End If
                End If
                i = i + 1
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Looks only at child bands that already exist, so it never builds ChildBands. It returns
    ''' False when there are no child bands or when the band is not among them.
    ''' </summary>
    Friend Function HaveChildRowsBeenCreated(ByVal band As UltraGridBand) As Boolean
        If Me._childBands Is Nothing OrElse Me._childBands.Count <= 0 Then
            Return False
        End If

        For Each childBand As UltraGridChildBand In Me._childBands
            If band Is childBand.Band Then
                Return childBand.HaveRowsBeenInitialized
            End If
        Next

        Return False
    End Function

    Friend ReadOnly Property HasChildRows() As Boolean
        Get
            ' The short-circuit avoids creating the ChildBands collection for rows whose band has
            ' no child bands at all.
            If Me._childBands Is Nothing AndAlso Me._band.GetChildBandCount() = 0 Then
                Return False
            End If

            Return (Not Me.ChildBands Is Nothing) AndAlso Me.ChildBands.HasChildRows
        End Get
    End Property

    ''' <summary>
    ''' Returns the collection of cells of this row.
    ''' </summary>
    Public Overridable ReadOnly Property Cells() As CellsCollection
        Get
            ' Cells are created on first access. HasCell and the appearance code test _cells
            ' directly so that asking about cells does not allocate the collection.
            If Me._cells Is Nothing Then
                Me._cells = New CellsCollection(Me)
            End If

            Return Me._cells
        End Get
    End Property

    Friend Function HasCell(ByVal column As UltraGridColumn) As Boolean
        ' Testing _cells first means checking for a cell never allocates the cells collection.
        Return Not Me._cells Is Nothing AndAlso Me.Cells.HasCell(column)
    End Function

    ''' <summary>
    ''' Marks the row deleted and hidden directly through the fields, so no Hidden side effects run.
    ''' Nothing in this class clears the deleted flag again.
    ''' </summary>
    Friend Sub OnDeleted()
        Me.deleted = True
        Me._hidden = True
    End Sub

    ''' <summary>
    ''' Whether the row is deleted or not.
    ''' </summary>
    Public ReadOnly Property IsDeleted() As Boolean
        Get
            Return Me.deleted
        End Get
    End Property

    ''' <summary>
    ''' Returns itself. Overrides GridItemBase.GetRow().
    ''' </summary> 
    Friend Overrides Function GetRow() As UltraGridRow
        Return Me
    End Function

    ''' <summary>
    ''' Convenience overload that measures the cell in the layout's active row scroll region and
    ''' active column scroll region.
    ''' </summary>
    Friend Sub GetCellRect(ByVal column As UltraGridColumn, ByRef rect As Rectangle, _
            ByRef appData As AppearanceData)
        Dim rsr As RowScrollRegion = Me.Layout.ActiveRowScrollRegion
        Dim csr As ColScrollRegion = Me.Layout.GetActiveColScrollRegion(False)

        Me.GetCellRect(column, rect, appData, rsr, csr)
    End Sub

    ' Overload that lets the cell pass in the right scroll regions.
    '
    Friend Sub GetCellRect(ByVal column As UltraGridColumn, ByRef rect As Rectangle, _
            ByRef appData As AppearanceData, ByVal rsr As RowScrollRegion, _
            ByVal csr As ColScrollRegion)
        If rsr Is Nothing Then
            Throw New ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_226"), Infragistics.Shared.SR.GetString("LE_ArgumentNullException_339"))
        End If

        If csr Is Nothing Then
            Throw New ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_228"), Infragistics.Shared.SR.GetString("LE_ArgumentNullException_340"))
        End If

        ' A row that is not currently shown in the row scroll region has no VisibleRow, and the
        ' caller gets an empty rectangle.
        Dim visRow As VisibleRow = Nothing

        If Not rsr Is Nothing Then
            visRow = rsr.GetVisibleRow(Me)
        End If

        If visRow Is Nothing OrElse csr Is Nothing OrElse rsr Is Nothing Then
            rect = Rectangle.Empty
            Return
        End If

        ' The cell appearance is resolved first because the header's GetDimensions takes it when
        ' computing the text and picture area of the cell.
        Me.ResolveCellAppearance(column, appData, AppearancePropFlags.AllCellAppearances)
        Dim captionBounds As Rectangle = Rectangle.Empty

        column.Header.GetDimensions(visRow, PositionDimensions.CellTextAndPicture, DimOriginBase.OnScreen, rect, csr, appData, captionBounds)

        ' Size cells based on the relative size of the levels in the row.
        '
        Dim levelCount As Integer = Me.Band.LevelCount
        ' For multi-level rows the header rectangle covers the whole row height. The cell is moved
        ' down by its level offset and given a rounded per-level height, while its horizontal
        ' bounds are kept from the header.
        If levelCount > 1 Then
            Dim x As Integer = rect.Left
            Dim r As Integer = rect.Right

            ' Adjust for the level offset.
            '
            Dim displayLevel As Integer = column.GetDisplayLevel()
            Dim levelOffset As Integer = Me.GetLevelOffset(displayLevel, True)
            rect.Y += levelOffset

            Dim rowHeight As Integer = rect.Bottom - rect.Top
            ' This is rounded integer division. A 61-pixel row over 3 levels gives (61 + 1) \ 3 =
            ' 20 pixels per level, and a 60-pixel row also gives 20.
            Dim levelHeight As Integer = (rowHeight + levelCount \ 2) \ levelCount

            rect.Height = rect.Bottom - rect.Y + rect.Top + levelHeight - 1

            column.AdjustForRowBorders(rect)
            column.Header.AdjustForCellPadding(rect)

            rect.X = x
            rect.Width = rect.Right - rect.X + r
        End If
    End Sub

    ''' <summary>
    ''' gets the cell text of the cell for specified column in the row
    ''' </summary>
    ''' <param name="column">column for which the text has to be returned</param>
    ''' <returns>the formatted cell text of the specified column in the row</returns>
    Public Function GetCellText(ByVal column As UltraGridColumn) As String
        ' Deleted rows show empty text without asking the column.
        If Me.deleted Then
            Return String.Empty
        End If

        Return column.GetCellText(Me)
    End Function

    Friend Function GetSampleDataForType(ByVal type As Type) As Object
        ' The table is shared by every row. It is built on the first call and reused afterwards,
        ' so the random sample values stay the same for the life of the process. DateTime samples
        ' are midnight on 1 January of the current year, and String samples are a fixed word.
        If sampleData Is Nothing Then
            sampleData = New Hashtable(10)
            Dim now As DateTime = DateTime.Now
            Dim generator As Random = New Random()
            sampleData(GetType(DateTime)) = New DateTime(now.Year, 1, 1, 0, 0, 0)
            sampleData(GetType(DayOfWeek)) = now.DayOfWeek
            sampleData(GetType(Integer)) = generator.Next(100)
            sampleData(GetType(UInteger)) = generator.Next(100)
            sampleData(GetType(Short)) = generator.Next(100)
            sampleData(GetType(UShort)) = generator.Next(100)
            sampleData(GetType(Long)) = generator.Next(100)
            sampleData(GetType(ULong)) = generator.Next(100)
            sampleData(GetType(Single)) = 0.5 * generator.Next(100)
            sampleData(GetType(Double)) = 0.5 * generator.Next(100)
            sampleData(GetType(Decimal)) = 0.5 * generator.Next(100)
            sampleData(GetType(Byte)) = generator.Next(100)
            sampleData(GetType(Single)) = generator.Next(100)
            sampleData(GetType(SByte)) = generator.Next(100)
            sampleData(GetType(String)) = "Text"
            sampleData(GetType(Color)) = Color.FromArgb(0, 0, 0)
            sampleData(GetType(Boolean)) = (0 = (generator.Next(100) Mod 2))
        End If

        If sampleData.ContainsKey(type) Then
            Return sampleData(type)
        End If

        ' Types with no sample entry get DBNull.Value, which design mode then shows as an empty
        ' value.
        Return DBNull.Value
    End Function

    ''' <summary>
    ''' gets the cell value of the cell for specified column in the row
    ''' </summary>
    ''' <param name="column">column for which the value needs to be returned</param>
    Public Function GetCellValue(ByVal column As UltraGridColumn) As Object
        ' The checks run in order. Unbound columns read the cell's stored value. Bound columns in
        ' design mode get sample data for their type. Deleted rows return an empty string.
        ' Everything else reads the list item through the column's property descriptor.
        If Not column.IsBound Then
            Return Me.Cells(column).Value
        End If

        If Me._band.Layout.Grid.DesignMode Then
            Return Me.GetSampleDataForType(column.DataType)
        End If

        If Me.deleted Then
            Return String.Empty
        End If

        Try
            ' Read errors from the descriptor, including a list object that could not be fetched,
            ' are swallowed and surface as Nothing.
            Return column.PropertyDescriptor.GetValue(Me.ListObject)
        Catch
            ' all errors are ignored here by design
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Uses an existing cell's own resolved activation. Without a cell it combines row and column
    ''' activation, so no cell object is created just to answer this.
    ''' </summary>
    Friend Function GetCellActivationResolved(ByVal column As UltraGridColumn) As Activation
        Dim cell As UltraGridCell = If(Me.HasCell(column), Me.Cells(column), Nothing)

        If cell Is Nothing Then
            Return Me.GetResolvedCellActivation(column)
        End If

        Return cell.ActivationResolved
    End Function

    ''' <summary>
    ''' sets the cell value of the cell for specified column in the row
    ''' </summary>
    Friend Sub SetCellValue(ByVal column As UltraGridColumn, ByVal val As Object)
        ' Writes one value into the bound item. The order is: begin an edit on the item, convert
        ' the value to the column's data type, write it through the descriptor, then dirty
        ' summaries and, for the preview column, the grid element.
        If Me.deleted Then
            Return
        End If

        If column Is Nothing Then
            Return
        End If

        ' Call begin edit before changing the values.
        '
        Me.BeginEdit()

        Dim dataValue As Object = Nothing
        ' Conversion is skipped only for a Nothing value on a column whose Nullable setting is
        ' Nothing. In that case dataValue stays Nothing and Nothing is written.
        If Not val Is Nothing OrElse Nullable.[Nothing] <> column.Nullable Then
            dataValue = column.ConvertValueToDataType(val)
        End If

        If dataValue Is Nothing Then

            ' A conversion that produced Nothing from a real input counts as a failure. During
            ' CommitEditValue it throws, so the commit can react. Elsewhere it is reported through
            ' the grid's data error handling, and the value is not written.
            If Not val Is Nothing OrElse Nullable.[Nothing] <> column.Nullable Then
                Dim cell As UltraGridCell = If(Me.HasCell(column), Me.Cells(column), Nothing)

                If Not cell Is Nothing AndAlso cell.InCommitEditValue Then
                    Throw New Exception(Infragistics.Shared.SR.GetString("DataErrorCellUpdateUnableToConvert", val.GetType(), column.PropertyDescriptor.PropertyType))
                End If

                Dim errorInfo As DataErrorInfo = New DataErrorInfo(Nothing, val, Me, Me.Cells(column), DataErrorSource.SetCellValue, Infragistics.Shared.SR.GetString("DataErrorCellUpdateUnableToConvert", val.GetType(), column.PropertyDescriptor.PropertyType))
                CType(Me.Layout.Grid, UltraGrid).InternalHandleDataError(errorInfo)

                Return
            End If
        End If

        If Not column.PropertyDescriptor Is Nothing Then

            ' A ValuePropertyDescriptor is given the row itself instead of the list item, and that
            ' path does not raise the row's data changed flag.
            If TypeOf column.PropertyDescriptor Is ValuePropertyDescriptor Then
                column.PropertyDescriptor.SetValue(Me, dataValue)
            Else
                column.PropertyDescriptor.SetValue(Me.ListObject, dataValue)

                Me.SetDataChanged(True)
            End If

            ' Summaries are dirtied here only when the band is not bound to an IBindingList.
            If Me.Band IsNot Nothing AndAlso Not Me.Band.IsBoundToIBindingList AndAlso Me.ParentCollection IsNot Nothing Then
                Me.ParentCollection.DataChanged_DirtySummaries()
            End If

            ' If the value of the autopreview field is changed, dirty the grid element.
            '
            If Me.Band IsNot Nothing AndAlso _
                Me.Band.Layout IsNot Nothing AndAlso _
                Me.Band.AutoPreviewEnabled AndAlso _
                Me.Band.AutoPreviewField IsNot Nothing AndAlso _
                column.Key IsNot Nothing AndAlso _
                String.Compare(Me.Band.AutoPreviewField, column.Key, True, Globalization.CultureInfo.CurrentCulture) = 0 Then
                ' The preview text comes from the AutoPreviewField column, matched to the column
                ' key case-insensitively with the current culture. A new value there can change
                ' the row's preview height, so the whole grid element is dirtied.
                Me.Band.Layout.DirtyGridElement(True, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gets the sibling row specified by the sibling parameter.
    ''' </summary>
    ''' <param name="sibling">Which sibling to return.</param>
    ''' <returns>Returns an object of UltraGridRow.</returns>
    Public Function GetSibling(ByVal sibling As SiblingRow) As UltraGridRow
        ' The shorter overloads default to no band spanning and no card band exclusion, so they
        ' stay inside this row's own collection.
        Return Me.GetSibling(sibling, False)
    End Function

    Public Function GetSibling(ByVal sibling As SiblingRow, ByVal spanBands As Boolean) As UltraGridRow
        Return Me.GetSibling(sibling, spanBands, False)
    End Function

    Public Function GetSibling(ByVal sibling As SiblingRow, ByVal spanBands As Boolean, ByVal excludeCardBands As Boolean) As UltraGridRow
        Dim rowObj As UltraGridRow = Nothing
        Dim rowsColl As RowsCollection

        Dim childBand As UltraGridChildBand
        Dim prevChildBand As UltraGridChildBand

        Select Case sibling
            Case SiblingRow.First

                ' With spanBands and a parent row, First and Last search across all of the parent
                ' row's child bands. Otherwise they are the ends of this row's own collection.
                If spanBands AndAlso Not Me.ParentRow Is Nothing Then
                    rowObj = Me.ParentRow.ChildBands.GetFirstRow(excludeCardBands)
                Else
                    rowObj = Me._parentCollection(0)
                End If

            Case SiblingRow.Next

                ' Inside the collection the neighbour is taken by Index. At the last row, and with
                ' spanBands, the parent's following child bands are tried in order. Empty bands
                ' are skipped until one with rows yields its first row. Without a parent row there
                ' is nothing to span.
                If Me.Index < Me._parentCollection.Count - 1 Then
                    rowObj = Me._parentCollection(Me.Index + 1)

                ElseIf spanBands AndAlso Not Me.ParentRow Is Nothing Then
                    childBand = Me.ParentRow.ChildBands.GetNextChildBand(Me.ParentChildBand, excludeCardBands)
                    Do While rowObj Is Nothing AndAlso Not childBand Is Nothing

                        rowsColl = childBand.Rows

                        If rowsColl.Count > 0 Then
                            rowObj = rowsColl(0)
                        Else
                            childBand = Me.ParentRow.ChildBands.GetNextChildBand(childBand, excludeCardBands)
                        End If

                    Loop

                End If

            Case SiblingRow.Previous

                ' Mirror of Next. At the first row, earlier child bands of the parent are tried
                ' and the last row of the nearest non-empty one is returned.
                If Me.Index > 0 Then
                    rowObj = Me._parentCollection(Me.Index - 1)

                ElseIf spanBands AndAlso Not Me.ParentRow Is Nothing Then
                    prevChildBand = Me.ParentRow.ChildBands.GetPreviousChildBand(Me.ParentChildBand, excludeCardBands)

                    Do While rowObj Is Nothing AndAlso Not prevChildBand Is Nothing

                        rowsColl = prevChildBand.Rows

                        If rowsColl.Count > 0 Then
                            rowObj = rowsColl(rowsColl.Count - 1)
                        Else
                            prevChildBand = Me.ParentRow.ChildBands.GetPreviousChildBand(prevChildBand, excludeCardBands)
                        End If

                    Loop
                End If

            Case SiblingRow.Last

                If spanBands AndAlso Not Me.ParentRow Is Nothing Then
                    rowObj = Me.ParentRow.ChildBands.GetLastRow(excludeCardBands)
                Else
                    rowObj = Me._parentCollection(Me._parentCollection.Count - 1)
                End If
        End Select

        ' Nothing means there is no sibling in the requested direction within the allowed scope.
        Return rowObj
    End Function

    ''' <summary>
    ''' The child band object of the parent row that holds this row's band. Top-level rows have none
    ''' and report Nothing.
    ''' </summary>
    Friend ReadOnly Property ParentChildBand() As UltraGridChildBand
        Get
            If Me.ParentRow Is Nothing Then
                Return Nothing
            End If

            Return Me.ParentRow.ChildBands(Me._band)
        End Get
    End Property

    ''' <summary>
    ''' Gets the collection of rows the current row belongs to.
    ''' </summary>
    Public ReadOnly Property ParentCollection() As RowsCollection
        Get
            Return Me._parentCollection
        End Get
    End Property

    ''' <summary>
    ''' Walks up the parent chain. A row is not its own descendant, and a Nothing argument returns
    ''' False.
    ''' </summary>
    Friend Function IsDescendantOf(ByVal row As UltraGridRow) As Boolean
        If Not row Is Nothing Then
            If Me.ParentRow Is row Then
                Return True
            ElseIf Not Me.ParentRow Is Nothing Then
                Return Me.ParentRow.IsDescendantOf(row)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns the parent row of this row.
    ''' </summary>
    Public ReadOnly Property ParentRow() As UltraGridRow
        Get
            ' Verify the group by versioning first since it can remove the parent rows altogether.
            ' 
            If Not Me._parentCollection Is Nothing Then
                Me._parentCollection.TopLevelRowsCollection.VerifyGroupByVersionHelper()
            End If

            If Not Me._parentCollection Is Nothing Then
                ' The parent is whichever row owns the collection. That can be a group-by row;
                ' FindActualAncestorRow skips such rows.
                Return Me._parentCollection.ParentRow
            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the rows collection that contains this row.
    ''' </summary>
    Friend ReadOnly Property ContainedByRows() As RowsCollection
        Get
            Return Me._parentCollection
        End Get
    End Property

    ''' <summary>
    ''' Top-level rows report row counts to the layout. Child rows report them to the
    ''' UltraGridChildBand that holds them.
    ''' </summary>
    Friend ReadOnly Property ParentRowCountManager() As IScrollableRowCountManagerOwner
        Get
            If Me.ParentChildBand Is Nothing Then
                Return Me._band.Layout
            End If

            Return Me.ParentChildBand
        End Get
    End Property

    Public Property RowSpacingBefore() As Integer
        Get
            Return Me._rowSpacingBefore
        End Get
        Set(ByVal Value As Integer)
            ' Any negative value makes the resolved spacing fall back to the band default. Change
            ' notification is sent only on a real change.
            If Value <> Me._rowSpacingBefore Then
                Me._rowSpacingBefore = Value
                Me.NotifyPropChange(PropertyIds.RowSpacingBefore, Nothing)
            End If
        End Set
    End Property

    Public Property RowSpacingAfter() As Integer
        Get
            Return Me._rowSpacingAfter
        End Get
        Set(ByVal Value As Integer)
            If Value <> Me._rowSpacingAfter Then
                Me._rowSpacingAfter = Value
                Me.NotifyPropChange(PropertyIds.RowSpacingAfter, Nothing)
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property RowSpacingBeforeResolved() As Integer
        Get
            ' Example: a row value of -1 with a band default of 3 resolves to 3, while a row value
            ' of 0 resolves to 0.
            Dim spacing As Integer = If(Me._rowSpacingBefore >= 0, Me._rowSpacingBefore, Me._band.RowSpacingBeforeDefault)

            ' Apply the sync rows spacing outside the tier.
            '
            If Not (Me.ParentRow Is Nothing) Then
                Dim viewStyleImpl As ViewStyleBase = Me._band.Layout.ViewStyleImpl
                ' In multi-row-tier views, the first visible row of a tier, with no visible
                ' previous sibling in its own or an earlier sibling band, also takes the parent's
                ' resolved spacing when that is larger. For example, own spacing 2 and parent 5
                ' resolve to 5.
                If viewStyleImpl.HasMultiRowTiers AndAlso Not Me.HasPrevSibling(False, True) AndAlso _
                    Not Me.HasSiblingInPrevSiblingBand(True) Then
                    spacing = Math.Max(spacing, Me.ParentRow.RowSpacingBeforeResolved)
                End If
            End If

            Return spacing
        End Get
    End Property

    Public Overridable ReadOnly Property RowSpacingAfterResolved() As Integer
        Get
            Dim spacing As Integer = If(Me._rowSpacingAfter >= 0, Me._rowSpacingAfter, Me._band.RowSpacingAfterDefault)

            ' Apply the sync rows spacing outside the tier.
            '
            If Not (Me.ParentRow Is Nothing) Then
                Dim viewStyleImpl As ViewStyleBase = Me._band.Layout.ViewStyleImpl
                If viewStyleImpl.HasMultiRowTiers AndAlso Not Me.HasPrevSibling(False, True) AndAlso _
                    Not Me.HasSiblingInPrevSiblingBand(True) Then
                    spacing = Math.Max(spacing, Me.ParentRow.RowSpacingAfterResolved)
                End If
            End If

            Return spacing
        End Get
    End Property

    Public Overridable Property Height() As Integer
        Get
            Return Me.BaseHeight
        End Get
        Set(ByVal Value As Integer)
            ' Heights are applied through the band's ResizeRow, which then decides how the new
            ' height is stored and synchronised. The getter returns BaseHeight.
            Me._band.ResizeRow(Me, Value, True)
        End Set
    End Property

    Private Sub ResetHeight()
        ' Clearing the root height leaves HeightIncludingPadding with only spacing, padding and
        ' preview until the height is initialised again. MinRowHeight still sets a floor for
        ' BaseHeight.
        Me.rootHeight = 0
    End Sub

    Public Overridable Property Hidden() As Boolean
        Get
            ' Evaluate the filters every time.
            ' 
            Me.EnsureFiltersEvaluated()

            Return Me._hidden OrElse Me.deleted
        End Get
        Set(ByVal value As Boolean)
            ' Deleted rows ignore Hidden changes, and setting the current value again does nothing
            ' at all.
            If value <> Me._hidden AndAlso Not Me.deleted Then
                Me._hidden = value

                ' When a row is hidden exit any cell edit mode.
                ' 
                If Me._hidden Then
                    ' Hiding the row that holds the active cell forces that cell out of edit mode
                    ' first.
                    Dim activeCell As UltraGridCell = If(Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing, Me._band.Layout.ActiveCell, Nothing)
                    If Not activeCell Is Nothing AndAlso activeCell.IsInEditMode AndAlso Me Is activeCell.Row Then
                        activeCell.ExitEditMode(False, True)
                    End If
                End If

                ' Dirty the row count so that the new visible rows get calculated properly.
                '
                If Not (Me._scrollableRowCountManager Is Nothing) Then
                    ' With a count manager, the parent manager's row count is dirtied. Otherwise
                    ' only the collection's visible index cache is dropped, which is enough for
                    ' VisibleIndex and IsAlternate.
                    Me._scrollableRowCountManager.ParentManager.DirtyRowCount()
                ElseIf Not (Me._parentCollection Is Nothing) Then
                    Me._parentCollection.DirtyCachedVisibleIndexes()
                End If

                ' Don't dirty grid elements if the parent row is hidden or collapsed.
                '
                If Me.ParentRow Is Nothing OrElse (Not Me.ParentRow.Hidden AndAlso Me.ParentRow.Expanded) Then
                    If Me._band IsNot Nothing AndAlso Me._band.Layout IsNot Nothing Then
                        Me._band.Layout.DirtyGridElement()
                    End If
                End If

                If Not (Me._parentCollection Is Nothing) Then
                    ' The parent collection's summaries are marked dirty after any visibility
                    ' change, and property change notification follows.
                    Me._parentCollection.DataChanged_DirtySummaries()
                End If

                Me.NotifyPropChange(PropertyIds.Hidden, Nothing)

            End If
        End Set
    End Property

    ''' <summary>
    ''' Tells whether any non-empty child band has filters that could be hiding its rows. Child
    ''' bands with initialised rows ask their own collection, and the others fall back to the
    ''' band-wide filters. Reading Rows.Count can load child rows.
    ''' </summary>
    Private Function AreFiltersActiveOnChildRowsAndHasChildRows() As Boolean
        If Not Me.ChildBands Is Nothing Then
            For i As Integer = 0 To Me.ChildBands.Count - 1
                Dim cb As UltraGridChildBand = Me.ChildBands(i)
                If cb.Rows.Count > 0 Then
                    If cb.HaveRowsBeenInitialized Then
                        If cb.Rows.AreAnyFiltersActive Then
                            Return True
                        End If
                    ElseIf cb.Band.AreAnyBandFiltersActive Then
                        Return True
                    End If
                End If
            Next i
        End If

        Return False
    End Function

    ''' <summary>
    ''' Re-evaluates the row filter only when a filter version has moved. It sets Hidden from the
    ''' result, raises FilterRow so handlers can override it, and records the version it evaluated.
    ''' </summary>
    Friend Overridable Sub EnsureFiltersEvaluated()
        ' Add rows are not evaluated here, so filters never hide a row that is being added.
        If Me.IsAddRow Then
            Return
        End If

        Dim rowBand As UltraGridBand = Me.Band
        Dim rows As RowsCollection = Me.ParentCollection

        If rowBand Is Nothing OrElse rows Is Nothing Then
            Return
        End If

        ' Nothing to do while both filter versions match the ones last evaluated.
        If rows.RowFiltersVersion = Me.verifiedRowsCollectionFilteredOutVersion AndAlso _
                rowBand.RowFiltersVersion = Me.verifiedBandFilteredOutVersion Then
            Return
        End If

        ' Setting Hidden and raising FilterRow can read Hidden or HiddenResolved on this row, and
        ' those getters call back here. The guard ends that recursion.
        If Me.inEnsureFiltersEvaluated Then
            Return
        End If

        Me.inEnsureFiltersEvaluated = True

        Try
            Dim filterMode As RowFilterMode = rowBand.RowFilterModeResolved
            ' SiblingRowsOnly uses the filters of this row's own collection and records only the
            ' collection version. In this mode a change to the band version alone does not cause
            ' re-evaluation.
            If RowFilterMode.SiblingRowsOnly = filterMode Then
                If rows.RowFiltersVersion <> Me.verifiedRowsCollectionFilteredOutVersion Then
                    ' If the Filters collection is empty then treat all rows as passing filters.
                    ' 
                    If rows.HasColumnFilters Then
                        Me.cachedIsFilteredOut = Not rows.ColumnFilters.DoesRowPassFilters(Me)
                    Else
                        Me.cachedIsFilteredOut = False
                    End If

                    ' Hidden is set before FilterRow is raised, so handlers see the filter result
                    ' and may change it.
                    Me.Hidden = Me.cachedIsFilteredOut

                    ' Fire the FilterRow event.
                    ' 
                    Dim grid As UltraGrid = TryCast(rowBand.Layout.Grid, UltraGrid)
                    If grid IsNot Nothing Then
                        Dim e As New FilterRowEventArgs(Me)
                        grid.FireEvent(GridEventIds.FilterRow, e)
                    End If

                    ' Re-reading _hidden keeps any change a FilterRow handler made.
                    Me.cachedIsFilteredOut = Me._hidden

                    Me.verifiedRowsCollectionFilteredOutVersion = rows.RowFiltersVersion
                End If
            ElseIf RowFilterMode.AllRowsInBand = filterMode AndAlso rowBand.RowFiltersVersion <> Me.verifiedBandFilteredOutVersion Then
                ' If the Filters collection is empty then treat all rows as passing filters.
                ' 
                If rowBand.HasColumnFilters Then
                    ' AllRowsInBand applies the band-wide filters and records only the band
                    ' version. An empty band filter collection lets every row pass.
                    Me.cachedIsFilteredOut = Not rowBand.ColumnFilters.DoesRowPassFilters(Me)
                Else
                    Me.cachedIsFilteredOut = False
                End If

                Me.Hidden = Me.cachedIsFilteredOut

                ' Fire the FilterRow event.
                ' 
                Dim grid As UltraGrid = TryCast(rowBand.Layout.Grid, UltraGrid)
                If grid IsNot Nothing Then
                    Dim e As New FilterRowEventArgs(Me)
                    grid.FireEvent(GridEventIds.FilterRow, e)
                End If

                Me.cachedIsFilteredOut = Me._hidden

                Me.verifiedBandFilteredOutVersion = rowBand.RowFiltersVersion
            End If
        Finally
            Me.inEnsureFiltersEvaluated = False
        End Try
    End Sub

    ''' <summary>
    ''' A row is hidden when it is hidden itself (including by filters, which are evaluated first),
    ''' when its band is hidden, or when any ancestor is hidden. The last case is checked
    ''' recursively.
    ''' </summary>
    Public Overridable ReadOnly Property HiddenResolved() As Boolean
        Get
            Me.EnsureFiltersEvaluated()

            If Me._hidden Then
                Return True
            End If

            If Me.Band.HiddenResolved Then
                Return True
            End If

            Return Not Me.ParentRow Is Nothing AndAlso Me.ParentRow.HiddenResolved
        End Get
    End Property

    Friend Sub InternalSetCachedVisibleIndex(ByVal newVisibleIndex As Integer)
        Me.cachedVisibleIndex = newVisibleIndex
    End Sub

    Friend Function InternalGetCachedVisibleIndex() As Integer
        Return Me.cachedVisibleIndex
    End Function

    ''' <summary>
    ''' Alternation follows VisibleIndex parity. A hidden row reports -1, and -1 Mod 2 is -1 in
    ''' Visual Basic, so such a row counts as alternate.
    ''' </summary>
    Public ReadOnly Property IsAlternate() As Boolean
        Get
            Return Not (0 = Me.VisibleIndex Mod 2)
        End Get
    End Property

    Public Property Activation() As Activation
        Get
            Return Me._activation
        End Get
        Set(ByVal Value As Activation)
            ' Values that are not defined in the Activation enum are rejected before anything
            ' changes.
            If Not System.Enum.IsDefined(GetType(Activation), Value) Then
                Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_32"))
            End If

            If Me._activation <> Value Then
                Me._activation = Value
                ' re-evaluate and apply the activation requirements
                Me.InvalidateItemAllRegions(True)
                Me.NotifyPropChange(PropertyIds.Activation, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reading Appearance creates and hooks an empty Appearance when none exists. Code that only
    ''' needs to know whether one exists should use HasAppearance, which the cell appearance caching
    ''' relies on.
    ''' </summary>
    Public Property Appearance() As Appearance
        Get
            If Me._appearance Is Nothing Then
                Me._appearance = New Appearance()
                ' Hook up for propagating prop change notifications.
                '
                AddHandler CType(Me._appearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._appearance
        End Get
        Set(ByVal Value As Appearance)
            ' Swapping appearances moves the SubObjectPropChanged handler from the old object to
            ' the new one, so only the current appearance reports changes to this row.
            If Not (Me._appearance Is Value) Then
                If Not (Me._appearance Is Nothing) Then
                    RemoveHandler CType(Me._appearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me._appearance = Value

                If Not (Me._appearance Is Nothing) Then
                    AddHandler CType(Me._appearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me.NotifyPropChange(PropertyIds.Appearance, Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property HasAppearance() As Boolean
        Get
            Return Not (Me._appearance Is Nothing)
        End Get
    End Property

    Public Property CellAppearance() As Appearance
        Get
            ' Same lazy creation and handler rules as Appearance. Once present, it takes part in
            ' resolving every cell of this row and turns off the column's cached cell appearance
            ' for them.
            If Me._cellAppearance Is Nothing Then
                Me._cellAppearance = New Appearance()
                ' Hook up for propagating prop change notifications.
                '
                AddHandler CType(Me._cellAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._cellAppearance
        End Get
        Set(ByVal Value As Appearance)
            If Not (Me._cellAppearance Is Value) Then
                If Not (Me._cellAppearance Is Nothing) Then
                    RemoveHandler CType(Me._cellAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me._cellAppearance = Value

                If Not (Me._cellAppearance Is Nothing) Then
                    AddHandler CType(Me._cellAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me.NotifyPropChange(PropertyIds.CellAppearance, Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property HasCellAppearance() As Boolean
        Get
            Return Not (Me._cellAppearance Is Nothing)
        End Get
    End Property

    ' A row can have its preview hidden even if the band allows it.
    '
    Public Property AutoPreviewHidden() As Boolean
        Get
            Return Me._autoPreviewHidden
        End Get
        Set(ByVal Value As Boolean)
            If Me._autoPreviewHidden <> Value Then
                Me._autoPreviewHidden = Value

                Me.NotifyPropChange(PropertyIds.AutoPreviewHidden, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reports a change also while the active cell of this row holds a changed edit value that has
    ''' not been written yet.
    ''' </summary>
    Public ReadOnly Property DataChanged() As Boolean
        Get
            ' The cell edit value can change before edit mode is actually started.
            Dim activeCell As UltraGridCell = If(Me.Layout IsNot Nothing, Me.Layout.ActiveCell, Nothing)

            If activeCell IsNot Nothing AndAlso Me Is activeCell.Row AndAlso activeCell.EditValueChanged Then
                Return True
            End If

            Return Me._dataChanged
        End Get
    End Property

    ''' <summary>
    ''' An explicit caption wins. Otherwise the text of the band's CaptionField column is used.
    ''' Nothing is returned when no field is set or no such column exists.
    ''' </summary>
    Public Overridable Property CardCaption() As String
        Get
            If Not (Me._cardCaption Is Nothing) AndAlso Me._cardCaption.Length > 0 Then
                Return Me._cardCaption
            End If

            Dim captionColumn As String = Me._band.CardSettings.CaptionField
            If Not (captionColumn Is Nothing) AndAlso captionColumn.Length > 0 Then

                Dim column As UltraGridColumn = Nothing

                ' get the column
                '
                Try
                    ' An exception while looking up the column is turned into ArgumentException
                    ' naming the caption field. A field that names no column just yields Nothing.
                    If Me._band.Columns.Exists(captionColumn) Then
                        column = Me._band.Columns(captionColumn)
                    End If
                Catch
                    Throw New ArgumentException(Infragistics.Shared.SR.GetString("LER_Exception_315", captionColumn))
                End Try

                If Not (column Is Nothing) Then
                    Return Me.GetCellText(column)
                End If
            End If

            Return Nothing
        End Get
        Set(ByVal Value As String)
            ' A caption set to Nothing or to an empty string makes the getter fall back to the
            ' CaptionField column again.
            If Not String.Equals(Me._cardCaption, Value) Then
                Me._cardCaption = Value
                Me.NotifyPropChange(PropertyIds.CardCaption)
            End If
        End Set
    End Property

    Friend ReadOnly Property CardHeight() As Integer
        Get
            Select Case Me._band.CardSettings.Style
                ' Label styles use the band-wide card height. Compressed uses the compressed
                ' height unless this card has been expanded out of compression.
                Case CardStyle.MergedLabels, CardStyle.StandardLabels
                    Return Me._band.CardHeight

                Case CardStyle.Compressed
                    If Not Me.IsCardCompressed Then
                        Return Me.Band.CardHeight
                    End If
                    Return Me.Band.CardHeightCompressed

                Case Else
                    ' Other styles measure the card. The value is kept until the layout's draw
                    ' sequence changes or the cache is reset to a value below 1.
                    If (Me.cachedCardHeight < 1) OrElse (Me.drawSequence <> Me.Layout.DrawSequence) Then
                        Dim total As Integer = 0
                        Dim j As Integer
                        Dim k As Integer

                        ' Sums the card cell heights of visible columns that
                        ' ShouldCellValueBeDisplayedInCard allows. Group headers are expanded
                        ' column by column, and hidden headers contribute nothing.
                        For j = 0 To Me._band.OrderedHeaders.Count - 1
                            If Not Me._band.OrderedHeaders(j).Hidden Then

                                If TypeOf Me._band.OrderedHeaders(j) Is GroupHeader Then

                                    Dim gp As UltraGridGroup = CType(Me._band.OrderedHeaders(j), GroupHeader).Group

                                    For k = 0 To gp.Columns.Count - 1
                                        If Not gp.Columns(k).Hidden AndAlso gp.Columns(k).ShouldCellValueBeDisplayedInCard(Me) Then
                                            total += gp.Columns(k).CardCellHeight
                                        End If
                                    Next k
                                ElseIf TypeOf Me._band.OrderedHeaders(j) Is ColumnHeader AndAlso CType(Me._band.OrderedHeaders(j), ColumnHeader).Column.ShouldCellValueBeDisplayedInCard(Me) Then
                                    total += CType(Me._band.OrderedHeaders(j), ColumnHeader).Column.CardCellHeight
                                End If
                            End If
                        Next j

                        Dim borderThickness As Integer = Me.Layout.GetBorderThickness(Me._band.BorderStyleRowResolved)
                        ' Example: cells of 18, 18 and 20, a caption of 16 and a 1-pixel row
                        ' border give 56 + 16 + 2 = 74.
                        Me.cachedCardHeight = total + Me._band.CardCaptionHeight + 2 * borderThickness
                    End If
                    ' The draw sequence is recorded even on a cache hit, so the cached value stays
                    ' valid for the rest of the current draw.
                    Me.drawSequence = Me.Layout.DrawSequence
                    Return Me.cachedCardHeight
            End Select
        End Get
    End Property

    Public Overridable Property Description() As String
        Get
            ' An explicit description wins. Otherwise the text of the band's AutoPreviewField
            ' column is used, and Nothing is returned when there is no field or column.
            If Not (Me._description Is Nothing) AndAlso Me._description.Length > 0 Then
                Return Me._description
            End If

            Dim previewColumn As String = Me._band.AutoPreviewField
            If Not (previewColumn Is Nothing) AndAlso previewColumn.Length > 0 Then

                Dim column As UltraGridColumn = Nothing

                ' get the column
                '
                Try
                    If Me._band.Columns.Exists(previewColumn) Then
                        column = Me._band.Columns(previewColumn)
                    End If
                Catch
                    Throw New ArgumentException(Infragistics.Shared.SR.GetString("LER_Exception_315", previewColumn))
                End Try

                If Not (column Is Nothing) Then
                    Return Me.GetCellText(column)
                End If
            End If

            Return Nothing
        End Get
        Set(ByVal Value As String)
            ' A description change dirties the grid element only when a RowUIElement for this row
            ' currently exists, so rows that are not displayed cost no relayout.
            If Not String.Equals(Me._description, Value) Then

                Me._description = Value
                If Not (Me.Layout Is Nothing) Then

                    Dim el As UIElement = Me.Layout.UIElement
                    If Not (el Is Nothing) Then
                        If Not (el.GetDescendant(GetType(RowUIElement), Me) Is Nothing) Then
                            Me.Layout.DirtyGridElement(True)
                        End If
                    End If
                End If

                Me.NotifyPropChange(PropertyIds.Description)
            End If
        End Set
    End Property

    Public Property Expanded() As Boolean
        Get
            Return Me._expanded
        End Get
        Set(ByVal value As Boolean)

            ' Expansion needs an UltraGrid to raise its events. Any other grid causes
            ' NotSupportedException, even when the value would not change.
            Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
            If grid Is Nothing Then
                Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_230"))
            End If

            ' no need to do anything if the state hasn't changed
            If Me._expanded <> value Then

                ' Before and After events are raised only on a real change. A cancelled Before
                ' event leaves the row, its count manager and its notifications untouched.
                Dim e As New CancelableRowEventArgs(Me)
                If value Then
                    grid.FireEvent(GridEventIds.BeforeRowExpanded, e)
                Else
                    grid.FireEvent(GridEventIds.BeforeRowCollapsed, e)
                End If

                If e.Cancel Then
                    Return
                End If

                Me._expanded = value

                If Not (Me._scrollableRowCountManager Is Nothing) Then
                    ' Keeping the count manager's expanded flag in step makes the scrollable
                    ' counts include or drop this row's child rows.
                    Me._scrollableRowCountManager.Expanded = value
                End If

                ' Don't notify prop change if cancelled.
                '
                Me.NotifyPropChange(PropertyIds.Expanded, Nothing)

                Dim e2 As New RowEventArgs(Me)
                If value Then
                    grid.FireEvent(GridEventIds.AfterRowExpanded, e2)
                Else
                    grid.FireEvent(GridEventIds.AfterRowCollapsed, e2)
                End If
            End If
        End Set
    End Property

    Public Overridable ReadOnly Property IsExpandable() As Boolean
        Get
            ' Rows are not expandable when the band disallows it, when they are cards, or when the
            ' band has no child bands counted by HasChildBands(True).
            If Not Me.Band.Expandable OrElse Me.IsCard OrElse Not Me.Band.HasChildBands(True) Then
                Return False
            End If

            ' first check if any child bands have not been initialized.
            ' This check is only done if the band's property is set
            ' to check on expand
            If Me.Band.ExpansionIndicatorResolved = ShowExpansionIndicator.CheckOnExpand Then
                ' if the child bands have not been created then the row
                ' can be expanded so return true
                If Me._childBands Is Nothing Then
                    ' With CheckOnExpand, child rows that are not loaded yet count as expandable,
                    ' so a row can be expanded before its child lists have been read.
                    Return True
                End If

                ' if any visible child band's rows have not been created return true
                Dim i As Integer = 0
                ' Only visible child bands whose rows are not initialised qualify here.
                ' Initialised bands are judged by their actual rows below.
                Do While i < Me._childBands.Count
                    If Not Me._childBands(i).HaveRowsBeenInitialized _
                            AndAlso Not Me._childBands(i).Band.HiddenResolved Then
                        Return True
                    End If
                    i += 1
                Loop
            End If

            ' Otherwise a visible child row is needed, or a non-empty child band with active
            ' filters. This lets a row whose children are all filtered out still be expanded.
            Dim childExists As Boolean = Me.HasChild(True)
            If childExists Then
                Return True
            End If

            Return Me.AreFiltersActiveOnChildRowsAndHasChildRows()
        End Get
    End Property

    Public Overridable ReadOnly Property HasExpansionIndicator() As Boolean
        Get
            Dim indicator As ShowExpansionIndicator
            If Me._expansionIndicator = ShowExpansionIndicator.Default Then
                indicator = Me.Band.ExpansionIndicatorResolved
            Else
                indicator = Me._expansionIndicator
            End If

            ' A setting that is still Default after consulting the band shows no indicator in
            ' single-band view styles and behaves as CheckOnExpand in multi-band ones.
            If indicator = ShowExpansionIndicator.Default Then
                ' resolve the default based on the current view style
                If Me.Layout.ViewStyleImpl.IsMultiBandDisplay Then
                    indicator = ShowExpansionIndicator.CheckOnExpand
                Else
                    Return False
                End If
            End If

            Select Case indicator
                Case ShowExpansionIndicator.Never
                    Return False

                Case ShowExpansionIndicator.Always
                    Return True

                Case ShowExpansionIndicator.CheckOnExpand
                    ' CheckOnExpand shows the indicator on any collapsed row whose band has a
                    ' visible child band, without looking at data. An expanded row keeps it only
                    ' if children are actually present.
                    If Me._band.GetChildBandCount(True) < 1 Then
                        Return False
                    End If

                    If Not Me._expanded Then
                        Return True
                    End If
            End Select

            Dim childExists As Boolean = Me.HasChild(True)
            If childExists Then
                Return True
            End If

            Return Me.AreFiltersActiveOnChildRowsAndHasChildRows()
        End Get
    End Property

    Public ReadOnly Property IsExpanded() As Boolean
        Get
            Return Me._expanded AndAlso Me.IsExpandable
        End Get
    End Property

    Public ReadOnly Property ShowAsExpanded() As Boolean
        Get
            ' If the row has an expansion indicator then just return the expanded field.
            '
            If Me.HasExpansionIndicator Then
                ' With an indicator, the drawn state follows the raw flag even if the row turns
                ' out to have no children. Without one, the row must also be expandable.
                Return Me._expanded
            End If

            Return Me.IsExpanded
        End Get
    End Property

    Public Property ExpansionIndicator() As ShowExpansionIndicator
        Get
            Return Me._expansionIndicator
        End Get
        Set(ByVal Value As ShowExpansionIndicator)
            If Not System.Enum.IsDefined(GetType(ShowExpansionIndicator), Value) Then
                Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_231"))
            End If

            If Me._expansionIndicator <> Value Then
                Me._expansionIndicator = Value
                Me.NotifyPropChange(PropertyIds.ExpansionIndicator, Nothing)
            End If
        End Set
    End Property

    Public Property FixedHeight() As DefaultableBoolean
        Get
            Return Me._fixedHeight
        End Get
        Set(ByVal Value As DefaultableBoolean)
            If Not System.Enum.IsDefined(GetType(DefaultableBoolean), Value) Then
                Throw New ArgumentException(Infragistics.Shared.SR.GetString("LE_ArgumentException_232"))
            End If

            If Me._fixedHeight <> Value Then
                Me._fixedHeight = Value
                Me.NotifyPropChange(PropertyIds.FixedHeight, Nothing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Design mode always reports a fixed height. Default defers to the band's row sizing, False
    ''' means not fixed, and True keeps the initial True.
    ''' </summary>
    Friend ReadOnly Property IsFixedHeight() As Boolean
        Get
            If Me.Layout.Grid.DesignMode Then
                Return True
            End If

            Dim fixedHeightBool As Boolean = True

            Select Case Me._fixedHeight
                Case DefaultableBoolean.Default
                    fixedHeightBool = Me.Band.IsRowSizingFixed
                Case DefaultableBoolean.False
                    fixedHeightBool = False
            End Select

            Return fixedHeightBool
        End Get
    End Property

    Public Property RowSelectorAppearance() As Appearance
        Get
            If Me._rowSelectorAppearance Is Nothing Then
                Me._rowSelectorAppearance = New Appearance()
                ' Hook up for propagating prop change notifications.
                '
                AddHandler CType(Me._rowSelectorAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._rowSelectorAppearance
        End Get
        Set(ByVal Value As Appearance)
            If Not (Me._rowSelectorAppearance Is Value) Then
                If Not (Me._rowSelectorAppearance Is Nothing) Then
                    RemoveHandler CType(Me._rowSelectorAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me._rowSelectorAppearance = Value

                If Not (Me._rowSelectorAppearance Is Nothing) Then
                    AddHandler CType(Me._rowSelectorAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me.NotifyPropChange(PropertyIds.RowSelectorAppearance, Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property HasRowSelectorAppearance() As Boolean
        Get
            Return Not (Me._rowSelectorAppearance Is Nothing)
        End Get
    End Property

    Public Property PreviewAppearance() As Appearance
        Get
            If Me._previewAppearance Is Nothing Then
                Me._previewAppearance = New Appearance()
                ' Hook up for propagating prop change notifications.
                '
                AddHandler CType(Me._previewAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
            End If

            Return Me._previewAppearance
        End Get
        Set(ByVal Value As Appearance)
            If Not (Me._previewAppearance Is Value) Then
                If Not (Me._previewAppearance Is Nothing) Then
                    RemoveHandler CType(Me._previewAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If

                Me._previewAppearance = Value

                If Not (Me._previewAppearance Is Nothing) Then
                    AddHandler CType(Me._previewAppearance, SubObjectBase).SubObjectPropChanged, MyBase.SubObjectPropChangeHandler
                End If
                Me.NotifyPropChange(PropertyIds.RowPreviewAppearance, Nothing)
            End If
        End Set
    End Property

    Public ReadOnly Property HasPreviewAppearance() As Boolean
        Get
            Return Not (Me._previewAppearance Is Nothing)
        End Get
    End Property

    Public Overrides Property Activated() As Boolean
        Get
            ' A row is active exactly when it is the layout's ActiveRow object.
            Return Me Is Me._band.Layout.ActiveRow
        End Get
        Set(ByVal Value As Boolean)
            ' A disabled row cannot be activated or deactivated through this setter.
            If Me.IsDisabled Then
                Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_233"))
            End If

            If Value Then
                Me._band.Layout.Grid.ActiveRow = Me
                Return
            End If

            ' Setting False clears the grid's active row only when this row is the active one.
            If Me.Activated Then
                Me._band.Layout.Grid.ActiveRow = Nothing
            End If
        End Set
    End Property

    Public Overrides Property Selected() As Boolean
        Get
            Return Me.selectedValue
        End Get
        Set(ByVal value As Boolean)
            If Me.selectedValue <> value Then

                ' Use InternalSelectItem so the right thing happens at design-time.
                Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)
                If grid IsNot Nothing Then

                    Dim singleSelect As Boolean = True
                    ' Selection goes through the grid, so the band's row selection strategy
                    ' decides whether other rows stay selected. A missing strategy is treated as
                    ' single select.
                    Dim strategy As SelectionStrategyBase = CType(Me.Band, ISelectionStrategyProvider).SelectionStrategyRow
                    If Not strategy Is Nothing Then
                        singleSelect = strategy.IsSingleSelect
                    End If

                    ' A True result from ClearSelectedCells ends the call without selecting this
                    ' row.
                    If grid.ClearSelectedCells() Then
                        Return
                    End If

                    grid.InternalSelectItem(Me, singleSelect, value)
                    Return
                End If

                ' Without an UltraGrid the flag is set directly and change notification is sent.
                Me.selectedValue = value
                Me.NotifyPropChange(PropertyIds.Selected, Nothing)
            End If
        End Set
    End Property

    Public Sub CollapseAll()
        ' Nothing happens when the layout cannot leave edit mode. Descendants are then collapsed
        ' depth-first, and this row last.
        If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing AndAlso Not Me.Band.Layout.ExitEditModeHelper() Then
            Return
        End If

        If Me.HasChildRows Then
            Dim row As UltraGridRow
            For Each childBand As UltraGridChildBand In Me.ChildBands
                Dim rowEnum As RowEnumerator = childBand.Rows.GetEnumerator()

                Do While rowEnum.MoveNext()
                    row = rowEnum.Current
                    row.CollapseAll()
                Loop
            Next childBand
        End If

        Me.Expanded = False
    End Sub

    Public Sub ExpandAll()
        ' This row is expanded before its children are visited, so HasChildRows and the child
        ' collections are read after expansion. Each Expanded set can still be cancelled by
        ' BeforeRowExpanded.
        If Not Me.Band Is Nothing AndAlso Not Me.Band.Layout Is Nothing AndAlso Not Me.Band.Layout.ExitEditModeHelper() Then
            Return
        End If

        Me.Expanded = True

        If Me.HasChildRows Then
            Dim row As UltraGridRow
            For Each childBand As UltraGridChildBand In Me.ChildBands
                Dim rowEnum As RowEnumerator = childBand.Rows.GetEnumerator()

                Do While rowEnum.MoveNext()
                    row = rowEnum.Current
                    row.ExpandAll()
                Loop
            Next childBand
        End If
    End Sub

    ''' <summary>
    ''' Gets the first or last child row.
    ''' </summary>
    ''' <param name="child">Whether the first or the last child row is returned.</param>
    ''' <returns>Returns an object of UltraGridRow.</returns>
    Public Function GetChild(ByVal child As ChildRow) As UltraGridRow
        ' A typed Nothing selects the band overload, and Nothing there means any child band.
        Return Me.GetChild(child, CType(Nothing, UltraGridBand))
    End Function

    ''' <summary>
    ''' Gets the first or last child row in the specified band. If band is null
    ''' the first or last child row across all child bands is returned.
    ''' </summary>
    ''' <param name="child">Whether the first or the last child row is returned.</param>
    ''' <param name="band">Band for which the child row is to be fetched.</param>
    ''' <returns>Returns an object of UltraGridRow.</returns>
    Public Function GetChild(ByVal child As ChildRow, ByVal band As UltraGridBand) As UltraGridRow
        If Not Me.HasChildRows Then
            Return Nothing
        End If

        Dim rowObj As UltraGridRow = Nothing

        Dim childBand As UltraGridChildBand

        Select Case child
            Case ChildRow.First
                ' With no band, this is the first or last row across all child bands. With a band,
                ' it is the matching end of that band's rows, or Nothing when the band is not a
                ' child band or has no rows.
                If band Is Nothing Then
                    rowObj = Me.ChildBands.FirstRow
                Else
                    childBand = Me.ChildBands(band)
                    If Not (childBand Is Nothing) AndAlso childBand.Rows.Count > 0 Then
                        rowObj = childBand.Rows(0)
                    End If
                End If

            Case ChildRow.Last
                If band Is Nothing Then
                    rowObj = Me.ChildBands.LastRow
                Else
                    childBand = Me.ChildBands(band)
                    If Not (childBand Is Nothing) AndAlso childBand.Rows.Count > 0 Then
                        rowObj = childBand.Rows(childBand.Rows.Count - 1)
                    End If
                End If
        End Select

        Return rowObj
    End Function

    ''' <summary>
    ''' Gets the parent row of the current row.
    ''' </summary>
    Friend Function GetParent() As UltraGridRow
        Return Me.ParentRow
    End Function

    ''' <summary>
    ''' Determines whether the current row has a child row.
    ''' </summary>
    Public Function HasChild() As Boolean
        Return Me.HasChild(CType(Nothing, UltraGridBand))
    End Function

    Public Function HasChild(ByVal band As UltraGridBand) As Boolean
        Return Me.HasChild(band, False)
    End Function

    Public Function HasChild(ByVal excludeHidden As Boolean) As Boolean
        Return Me.HasChild(Nothing, excludeHidden)
    End Function

    Public Function HasChild(ByVal band As UltraGridBand, ByVal excludeHidden As Boolean) As Boolean
        ' Reading ChildBands may build the child band collection, and reading Rows may load child
        ' rows. With excludeHidden, hidden bands are skipped and a row must have Hidden False.
        ' Without it, any existing row counts.
        If Me.ChildBands Is Nothing Then
            Return False
        End If

        Dim i As Integer = 0
        Do While i < Me.ChildBands.Count

            Dim childBand As UltraGridChildBand = Me.ChildBands(i)
            If band Is Nothing OrElse band Is childBand.Band Then

                If Not excludeHidden OrElse Not childBand.Band.HiddenResolved Then

                    Dim j As Integer = 0
                    Do While j < childBand.Rows.Count

                        Dim row As UltraGridRow = childBand.Rows(j)
                        If Not row Is Nothing Then
                            If Not excludeHidden OrElse Not row.Hidden Then
                                Return True
                            End If
                        End If
                        j += 1
                    Loop
                End If
            End If
            i += 1
        Loop

        Return False
    End Function

    Public Function HasParent(ByVal band As UltraGridBand) As Boolean
        ' With a band, the result is True when some ancestor belongs to that band. With Nothing,
        ' any parent row at all is enough.
        If Not Me.ParentRow Is Nothing Then

            If Not band Is Nothing Then
                Dim match As Boolean = (band Is Me.ParentRow.Band)
                If match Then
                    Return True
                End If

                Return Me.ParentRow.HasParent(band)
            End If

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Determines whether the current row has a next sibling row.
    ''' </summary>
    Public Function HasNextSibling() As Boolean
        Return Me.HasNextSibling(False)
    End Function

    Public Function HasNextSibling(ByVal spanBands As Boolean) As Boolean
        Return Me.HasNextSibling(spanBands, True)
    End Function

    Public Function HasNextSibling(ByVal spanBands As Boolean, ByVal excludeHidden As Boolean) As Boolean
        ' Steps over siblings while they are HiddenResolved, if excludeHidden is set. The
        ' one-argument overload excludes hidden rows, and the parameterless one also turns off
        ' band spanning.
        Dim row As UltraGridRow = Me
        Do
            row = row.GetSibling(SiblingRow.Next, spanBands)
        Loop While excludeHidden AndAlso Not row Is Nothing AndAlso row.HiddenResolved

        Return Not row Is Nothing
    End Function

    ''' <summary>
    ''' Determines whether the current row has a previous sibling row.
    ''' </summary>
    Public Function HasPrevSibling() As Boolean
        Return Me.HasPrevSibling(False)
    End Function

    Public Function HasPrevSibling(ByVal spanBands As Boolean) As Boolean
        Return Me.HasPrevSibling(spanBands, True)
    End Function

    Public Function HasPrevSibling(ByVal spanBands As Boolean, ByVal excludeHidden As Boolean) As Boolean
        ' Mirror of HasNextSibling, walking backwards, with the same overload defaults.
        Dim row As UltraGridRow = Me
        Do
            row = row.GetSibling(SiblingRow.Previous, spanBands)
        Loop While excludeHidden AndAlso Not row Is Nothing AndAlso row.HiddenResolved

        Return Not row Is Nothing
    End Function

    ''' <summary>
    ''' Refreshes the display of the current row.
    ''' </summary>
    Public Sub Refresh()
        Me.Refresh(RefreshRow.RefreshDisplay)
    End Sub

    ''' <summary>
    ''' Performs the specified refresh action for the current row.
    ''' </summary>
    ''' <param name="action">The refresh action.</param>
    Public Sub Refresh(ByVal action As RefreshRow)
        Me.Refresh(action, False)
    End Sub

    Public Sub Refresh(ByVal action As RefreshRow, ByVal refreshDescendantRows As Boolean)
        Select Case action
            Case RefreshRow.RefreshDisplay
                Me.InvalidateItemAllRegions()

            Case RefreshRow.FireInitializeRow
                Me.InvalidateItemAllRegions()

                If Not Me.Layout.Grid Is Nothing Then
                    ' Refiring InitializeRow with reInitialize True also saves the current values
                    ' of existing unbound cells as their originals.
                    Me.InitializeRow(True)
                End If
        End Select

        ' Descendants are refreshed only when child bands already exist. No child bands are
        ' created just for this.
        If refreshDescendantRows AndAlso Not Me._childBands Is Nothing Then
            Me._childBands.Refresh(action, True)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the sort position of this row.
    ''' </summary>
    ''' <remarks>
    ''' <para class="body">This method can be used to refresh the sort position of a row.
    ''' This is useful for row sorting/grouping. More specifically when in a group-by row,
    ''' underlying row's position may need to be refreshed. Note that this will make sure
    ''' that this row is in the correct group-by row and placed in the correct sort position
    ''' in the group-by row.
    ''' </para>
    ''' </remarks>
    Public Overridable Sub RefreshSortPosition()
        ' If in a group-by row, and if the group-by columns don't match this group-by row's
        ' group column values, then move it to the correct group-by row.
        '
        If Me.IsStillValid AndAlso Not Me.ParentRow Is Nothing AndAlso TypeOf Me.ParentRow Is UltraGridGroupByRow Then
            Dim parentGroupByRow As UltraGridGroupByRow = CType(Me.ParentRow, UltraGridGroupByRow)
            ' DoesRowMatchGroup decides membership. A mismatching row is removed from its group-by
            ' collection and added again through the top-level collection, so that collection can
            ' place it under a matching group.
            If Not parentGroupByRow.DoesRowMatchGroup(Me, True) Then
                parentGroupByRow.Rows.SyncRows_Remove(Me, False)
                parentGroupByRow.Rows.DirtyScrollabelRowCountHelper()

                ' Re-sync the top level rows, otherwise stale group by rows are left around.
                ' 
                parentGroupByRow.Rows.TopLevelRowsCollection.SyncRows_Add(Me)

                Me.ParentCollection.DirtyScrollabelRowCountHelper()
            End If
        End If

        ' The sort position is then fixed within whichever collection now holds the row, and all
        ' visible rows are dirtied so the display follows.
        Me.ParentCollection.EnsureCorrectSortPosition(Me)
        Me.Layout.RowScrollRegions.DirtyAllVisibleRows()

        ' Fixed rows are separate from other rows, so the grid element needs to sync them.
        ' 
        Me.Layout.DirtyGridElement()
    End Sub

    Friend Overridable Sub InitializeRow(ByVal reInitialize As Boolean)
        ' The in-event flag is raised only while the event runs. Unbound cell originals are saved
        ' after handlers have had a chance to set values.
        If Not Me.Layout.Grid Is Nothing Then
            Me._inInitializeRowEvent = True
            Dim e As InitializeRowEventArgs = New InitializeRowEventArgs(Me, reInitialize)

            Me.Layout.Grid.FireInitializeRow(e)

            ' Stores the values of existing unbound cells as originals, which
            ' RestoreAllUnboundCells later puts back.
            Me.SaveOriginalValForUnboundCells()

            Me._inInitializeRowEvent = False
        End If
    End Sub

    Friend Sub InternalPositionToRow()
        Me.InternalPositionToRow(Nothing)
    End Sub

    Friend Overridable Sub InternalPositionToRow(ByVal oldPositions As Stack)
        ' Only UltraGrid layouts move binding positions. Group-by rows pass the request to their
        ' parent without touching any position or stack.
        If Not TypeOf Me.Layout.Grid Is UltraGrid Then
            Return
        End If

        ' If group-by row don't change data source position. Reposition only the parent rows.
        '
        If TypeOf Me Is UltraGridGroupByRow Then
            If Not Me.ParentRow Is Nothing Then
                Me.ParentRow.InternalPositionToRow(oldPositions)
            End If

            Return
        End If

        ' Each data row level pushes its band's current position before anything moves: the row
        ' first, then its ancestors through recursion. The root's position therefore ends on top
        ' of the stack.
        If Not oldPositions Is Nothing Then
            oldPositions.Push(Me._band.BindingManager.Position)
        End If

        If Not Me.ParentRow Is Nothing Then

            ' Parent positions are set with data source position changes ignored. The previous
            ' flag is restored only when it was False, including when the parent throws.
            Dim oldIgnoreFlag As Boolean = Me.Layout.IgnoreDataSourePositionChange
            Me.Layout.IgnoreDataSourePositionChange = True

            Try
                Me.ParentRow.InternalPositionToRow(oldPositions)
            Catch
                If Not oldIgnoreFlag Then
                    Me.Layout.IgnoreDataSourePositionChange = False
                End If

                Throw
            End Try

            If Not oldIgnoreFlag Then
                Me.Layout.IgnoreDataSourePositionChange = False
            End If

        End If

        ' In related binding managers the child list depends on the parent's current item, so the
        ' parent is positioned first and this row's position is set last.
        If Not TypeOf Me Is UltraGridGroupByRow AndAlso Me._band.BindingManager.Position <> Me.ListIndex Then

            Dim oldVal As Boolean = Me.Layout.IgnoreDataSourePositionChange
            Try
                If Not oldVal Then
                    Me.Layout.IgnoreDataSourePositionChange = True
                End If

                Me._band.BindingManager.Position = Me.ListIndex
            Finally
                If Not oldVal Then
                    Me.Layout.IgnoreDataSourePositionChange = False
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Unwinds the stack in the order InternalPositionToRow filled it: ancestors pop first, from
    ''' the top, then this row. For example, a child that pushed 4 under a parent that pushed 1
    ''' restores the parent to 1 and then the child to 4.
    ''' </summary>
    Friend Sub restoreOldPositions(ByVal oldPositions As Stack)
        If Not Me.ParentRow Is Nothing Then
            Me.ParentRow.restoreOldPositions(oldPositions)
        End If

        Dim pos As Integer = CInt(oldPositions.Pop())

        If Me._band.BindingManager.Position <> pos Then
            Me._band.BindingManager.Position = pos
        End If
    End Sub

#Region "EditorUpdate and EditorLeave Handlers"

    ''' <summary>
    ''' Synchronizes the data displayed in the row with the data in the underlying data store.
    ''' Notifies you via the BeforeRowUpdate event immediately before sending the update to the data source.
    ''' Gives you the opportunity to modify the data about to be committed on an individual row by row basis.
    ''' </summary>
    ''' <returns><b>True</b> if successful, <b>False</b> if failed</returns>
    ''' <remarks>
    ''' <p class="body">You can update the cell values of a row to the underlying data store by calling this method.</p>
    ''' </remarks>
    Public Overridable Function Update() As Boolean
        ' Commits this row's pending edits to the data source. BeforeRowUpdate can cancel. An
        ' active cell of this row that is still editing is committed first, then EndEdit runs and
        ' AfterRowUpdate follows. Returns False on cancel or failure.
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_234"))
        End If

        ' If the row has no changes, return True.
        '
        If Not Me.DataChanged Then
            ' Nothing is pending, so no events are raised and the update counts as successful.
            Return True
        End If

        Dim e As CancelableRowEventArgs
        If grid IsNot Nothing Then
            e = New CancelableRowEventArgs(Me)

            grid.FireEvent(GridEventIds.BeforeRowUpdate, e)
            ' A cancelled BeforeRowUpdate reports failure. The pending edits are also discarded,
            ' but only when the grid's RowUpdateCancelAction is Cancel.
            If e.Cancel Then
                ' If the update was canceled then cancel the edit
                ' based on the RowUpdateCancelAction property.
                If RowUpdateCancelAction.Cancel = grid.RowUpdateCancelAction Then
                    Me.CancelEdit()
                End If

                Return False
            End If
        End If

        ' If the cell is currently in edit mode, then commit the edit value first.
        '
        If Not Me.Layout Is Nothing AndAlso Not Me.Layout.ActiveCell Is Nothing _
                AndAlso Me Is Me.Layout.ActiveCell.Row _
                AndAlso Me.Layout.ActiveCell.IsInEditMode AndAlso Not Me.Layout.ActiveCell.InCommitEditValue Then
            ' A cell of this row still in edit mode is committed first, so its value reaches the
            ' list item before EndEdit runs. A cell already in the middle of committing is left
            ' alone.
            Dim cancel As Boolean = True
            Me.Layout.ActiveCell.CommitEditValue(cancel, False)
        End If

        Try
            ' EndEdit failures are routed to the grid's data error handling. The update then
            ' returns False and AfterRowUpdate is not raised.
            Me.EndEdit()
        Catch ex As Exception
            Dim errorInfo As DataErrorInfo = New DataErrorInfo(ex, Nothing, Me, Nothing, DataErrorSource.EndUpdate, Infragistics.Shared.SR.GetString("DataErrorRowUpdateUnableToUpdateRow", ex.Message))
            If Not (Me.Layout.Grid Is Nothing) Then
                grid.InternalHandleDataError(errorInfo)
            End If

            Return False
        End Try

        ' Fire AfterRowUpdate when the row's changes have been committed.
        '
        If grid IsNot Nothing Then
            Dim e2 As New RowEventArgs(Me)
            grid.FireEvent(GridEventIds.AfterRowUpdate, e2)
        End If

        Return True
    End Function

    ''' <summary>
    ''' Cancels the pending changes of the row.
    ''' </summary>
    Public Sub CancelUpdate()
        ' Discards pending edits of this row, between BeforeRowCancelUpdate, which can cancel, and
        ' AfterRowCancelUpdate. Without pending changes nothing happens.
        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        ' If the row has no changes, just return
        '
        If Not Me.DataChanged Then
            Return
        End If

        If Not grid Is Nothing Then
            Dim e As CancelableRowEventArgs = New CancelableRowEventArgs(Me)

            grid.FireEvent(GridEventIds.BeforeRowCancelUpdate, e)
            If e.Cancel Then
                Return
            End If
        End If

        ' CancelEdit and the explicit reset clear the data changed flags of the row and its cells.
        ' The row is then repainted in every region.
        Me.CancelEdit()

        Me.SetDataChanged(False)

        If Not grid Is Nothing Then
            grid.FireEvent(GridEventIds.AfterRowCancelUpdate, New RowEventArgs(Me))
        End If

        Me.InvalidateItemAllRegions()
    End Sub

#End Region 'EditorUpdate and EditorLeave Handlers

    Friend Function EnsureAllAncestorsCurrentRow(ByVal row As UltraGridRow) As Boolean
        ' Positions every actual ancestor recursively, root first and skipping group-by rows, then
        ' this row. Returns False when a binding manager is missing, the list index is negative or
        ' a position could not be set.
        Dim ancestor As UltraGridRow = row.FindActualAncestorRow

        If Not ancestor Is Nothing AndAlso Not ancestor.EnsureAllAncestorsCurrentRow(ancestor) Then
            Return False
        End If

        Dim bm As BindingManagerBase = row.Band.BindingManager
        If bm Is Nothing Then
            Return False
        End If

        If row.ListIndex < 0 Then
            Return False
        End If

        ' Synchronize the binding manager position with the row.
        '
        If bm.Position <> row.ListIndex Then
            bm.Position = row.ListIndex

            ' The binding manager may refuse or adjust a position, so success is checked by
            ' reading the position back.
            Return bm.Position = row.ListIndex
        End If

        Return True
    End Function

    ''' <summary>
    ''' Helper for the Delete method.
    ''' </summary>
    Friend Sub DeleteHelper()
        ' Removes this row's item from its list. Band delete flags and ignoring of position
        ' changes wrap the removal, and the row count of whichever owner reports it is dirtied
        ' afterwards.
        Dim bm As BindingManagerBase = Me._band.BindingManager

        Dim oldIgnoreFlag As Boolean = Me.Band.Layout.IgnoreDataSourePositionChange
        Try
            ' Make the layout ignore the "delete row" data source event.
            Me.Band.inDeleteRow = True
            ' The band must have a reference to the row that is being deleted.
            Me.Band.rowBeingDeleted = Me

            ' Position changes raised by the removal are ignored while the row is removed. The
            ' flag is restored only if it was False before.
            If Not Me.ParentCollection.TopLevelRowsCollection Is Nothing Then
                Me.Band.Layout.IgnoreDataSourePositionChange = True
            End If

            ' Save the list index before calling EndCurrentEdit, which can re-sort the list.
            ' 
            Dim oldListIndex As Integer = Me.ListIndex

            Try
                ' Pending edits are ended before removal. Failures here are ignored so the delete
                ' still goes ahead.
                bm.EndCurrentEdit()
            Catch
            End Try

            Try
                ' For lists that are not IBindingList, a position on the last item is first moved
                ' back one. For example, Count 5 and Position 4 become Position 3. With fewer than
                ' two items nothing moves.
                If Not Me.Band.IsBoundToIBindingList AndAlso bm.Position >= bm.Count - 1 AndAlso bm.Count - 2 >= 0 Then
                    bm.Position = bm.Count - 2
                End If
            Catch
            End Try

            Dim ancestor As UltraGridRow = Me.FindActualAncestorRow

            ' Removing through the binding manager is correct only when this row's item is in the
            ' manager's current child list. Otherwise the item is removed from the collection's
            ' own BindingList at the saved index.
            If ancestor Is Nothing OrElse ancestor.AreAllAncestorsCurrentRows OrElse Me.ParentCollection.BindingList Is Nothing Then
                bm.RemoveAt(oldListIndex)
            Else
                ' If the ancestors are not the current rows, don't modify the current data
                ' source position; remove from the child band's list directly.
                CType(Me.ParentCollection.BindingList, IList).RemoveAt(oldListIndex)
            End If

            If Not oldIgnoreFlag Then
                Me.Band.Layout.IgnoreDataSourePositionChange = False
            End If

            ' Bands that are not hooked into list change events rebuild their rows explicitly
            ' after the removal.
            If Not Me.Band.HookIntoList AndAlso Me.ParentCollection.TopLevelRowsCollection IsNot Nothing Then
                Me.ParentCollection.TopLevelRowsCollection.SyncRows()
            End If

        Finally
            ' Cleared in Finally, so a failed delete never leaves the band in delete mode or the
            ' layout ignoring position changes.
            Me.Band.inDeleteRow = False
            Me.Band.rowBeingDeleted = Nothing

            If Not oldIgnoreFlag Then
                Me.Band.Layout.IgnoreDataSourePositionChange = False
            End If
        End Try

        ' Row counts are dirtied on whichever owner reports them for this row: its child band, or
        ' the layout for top-level rows.
        If Not Me.ParentChildBand Is Nothing Then
            CType(Me.ParentChildBand, IScrollableRowCountManagerOwner).ScrollableRowCountManager.DirtyRowCount()
        Else
            CType(Me.Layout, IScrollableRowCountManagerOwner).ScrollableRowCountManager.DirtyRowCount()
        End If
    End Sub

    ''' <summary>
    ''' Deletes the current row.
    ''' </summary>
    Public Function Delete() As Boolean
        Return Me.Delete(True)
    End Function

    Public Function Delete(ByVal displayPrompt As Boolean) As Boolean
        ' Deletion needs an UltraGrid. A row no longer in its collection, or a band without a
        ' list, returns False without raising any event.
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

        If grid Is Nothing Then
            Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LE_NotSupportedException_235"))
        End If

        ' Return false if the row has already been deleted.
        '
        If Not Me._parentCollection.Contains(Me) Then
            Return False
        End If

        Dim list As IList = Me._band.List

        If list Is Nothing Then
            Return False
        End If

        ' BeforeRowsDeleted receives this single row and may cancel the delete or turn the
        ' confirmation prompt off.
        Dim e As New BeforeRowsDeletedEventArgs(New UltraGridRow() {Me}, True)

        ' Set the display prompt flag.
        '
        e.DisplayPromptMsg = displayPrompt

        grid.FireEvent(GridEventIds.BeforeRowsDeleted, e)
        If e.Cancel Then
            Return False
        End If

        ' Show the default prompt if still requested after the event.
        '
        If e.DisplayPromptMsg Then
            ' Any answer other than Yes abandons the delete and returns False.
            Dim result As DialogResult = MessageBox.Show(Infragistics.Shared.SR.GetString("DeleteSingleRowPrompt"), Infragistics.Shared.SR.GetString("DeleteRowsMessageTitle"), MessageBoxButtons.YesNo, MessageBoxIcon.Question)

            If result <> DialogResult.Yes Then
                Return False
            End If
        End If

        Try
            ' Exceptions from the removal are reported through the grid's data error handling. The
            ' call then returns False without AfterRowsDeleted.
            Me.DeleteHelper()

            ' Remove the row from the selected rows when it gets deleted.
            ' 
            If grid IsNot Nothing AndAlso grid.HasSelectedBeenAllocated AndAlso grid.Selected.Rows IsNot Nothing AndAlso grid.Selected.Rows.Contains(Me) Then
                grid.Selected.Rows.Remove(Me)
            End If
        Catch ex As Exception
            Dim errorInfo As DataErrorInfo = New DataErrorInfo(ex, Nothing, Me, Nothing, DataErrorSource.DeleteRow, Infragistics.Shared.SR.GetString("DataErrorDeleteRowUnableToDelete", ex.Message))
            grid.InternalHandleDataError(errorInfo)

            Return False
        End Try

        ' After a successful delete the event carries no arguments, and visible rows and the grid
        ' element are dirtied so the display is rebuilt.
        grid.FireEvent(GridEventIds.AfterRowsDeleted, Nothing)
        Me.Layout.RowScrollRegions.DirtyAllVisibleRows(False)

        Me.Layout.DirtyGridElement()

        Return True
    End Function

    ''' <summary>
    ''' Returns the root ancestor row of the current row.
    ''' </summary>
    Friend Function GetBand_0_Row() As UltraGridRow
        ' Walks to the top-level row. Group-by rows count as parents here, so the result can be a
        ' group-by row.
        If Me.ParentRow Is Nothing Then
            Return Me
        End If

        ' recurse up the object model
        Return Me.ParentRow.GetBand_0_Row()
    End Function

    Public ReadOnly Property IsActiveRow() As Boolean
        Get
            Return Me._band.Layout.ActiveRow Is Me
        End Get
    End Property

    Public Sub ResolveRowSelectorAppearance(ByRef appData As AppearanceData)
        Me.ResolveRowSelectorAppearance(appData, AppearancePropFlags.AllRowAppearances)
    End Sub

    Public Sub ResolveRowSelectorAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
        Dim context As New ResolveAppearanceContext(Me.GetType(), requestedProps)

        ' Selector appearance overrides the band's row appearance
        '
        If Not Me._rowSelectorAppearance Is Nothing Then
            ' The row selector appearance takes precedence. The band is consulted, with
            ' IsRowSelector set, only for properties that appearance leaves unresolved.
            Me._rowSelectorAppearance.MergeData(appData, context.UnresolvedProps)
            If AppearancePropFlags.None = context.UnresolvedProps Then
                Return
            End If
        End If

        context.IsRowSelector = True

        Me._band.ResolveAppearance(appData, context)

        If context.UnresolvedProps <> AppearancePropFlags.None Then
            ' Any properties still unresolved get system control colours.
            Me._band.Layout.ResolveColors(appData, context, SystemColors.Control, SystemColors.WindowFrame, SystemColors.ControlText, False)
        End If
    End Sub

    ''' <summary>
    ''' This method resolves the row appearances
    ''' </summary>
    ''' <param name="appData">Pass in an appearance data object with uninitialized members. The object's UsesXXXX properties will be referenced to determine which appearance attributes should be resolved.</param>
    ''' <seealso cref="ResolveCellAppearance"></seealso>
    Public Sub ResolveAppearance(ByRef appData As AppearanceData)
        Me.ResolveAppearance(appData, AppearancePropFlags.AllRowAppearances)
    End Sub

    ''' <summary>
    ''' This method resolves the row appearances
    ''' </summary>
    ''' <param name="appData">Pass in an appearance data object with uninitialized members. The object's UsesXXXX properties will be referenced to determine which appearance attributes should be resolved.</param>
    ''' <param name="requestedProps">Flags parameter that can be used to specify which properties need to be resolved.</param>
    ''' <seealso cref="ResolveCellAppearance"></seealso>
    Public Overridable Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
        Me.ResolveAppearance(appData, requestedProps, False)
    End Sub

    Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags, ByVal previewArea As Boolean)
        Dim context As New ResolveAppearanceContext(GetType(UltraGridRow), requestedProps)
        If Me.IsCard Then
            context.IsCard = True
        End If

        ' Precedence runs through the active row, selected, the preview area, the row's own
        ' appearance, the alternate row, then the band and finally system colours. Each stage
        ' stops as soon as nothing is left unresolved. Context flags are switched off after their
        ' stage so later band lookups do not reuse them.
        If Me.IsActiveRow Then
            context.IsActiveRow = True

            Me._band.ResolveAppearance(appData, context)
            If AppearancePropFlags.None = context.UnresolvedProps Then
                Return
            End If
            context.IsActiveRow = False
        End If

        Dim grid As UltraGrid = TryCast(Me.Layout.Grid, UltraGrid)

        ' Add the selected appearance here
        If Me.Selected Then
            context.IsSelected = True
            Me._band.ResolveAppearance(appData, context)
            If context.UnresolvedProps = AppearancePropFlags.None Then
                Return
            End If
            context.IsSelected = False
        End If

        ' For the data preview area, merge the preview appearance first.
        ' 
        If previewArea Then
            ' The preview appearance and the band's preview settings take part only when resolving
            ' for the preview area.
            If Not Me._previewAppearance Is Nothing Then
                Me._previewAppearance.MergeData(appData, context.UnresolvedProps)
                If context.UnresolvedProps = AppearancePropFlags.None Then
                    Return
                End If
            End If

            context.IsRowPreview = True
            Me._band.ResolveAppearance(appData, context)
            If context.UnresolvedProps = AppearancePropFlags.None Then
                Return
            End If
            context.IsRowPreview = False
        End If

        ' Merge the row's own appearance before the band hierarchy.
        If Not Me._appearance Is Nothing Then
            Me._appearance.MergeData(appData, context.UnresolvedProps)
            If AppearancePropFlags.None = context.UnresolvedProps Then
                Return
            End If
        End If

        ' Alternate appearance
        '
        If Me.IsAlternate Then
            context.IsAlternate = True
            Me._band.ResolveAppearance(appData, context)
            If AppearancePropFlags.None = context.UnresolvedProps Then
                Return
            End If
            context.IsAlternate = False
        End If

        Me._band.ResolveAppearance(appData, context)
        Me._band.Layout.ResolveColors(appData, context, SystemColors.Control, SystemColors.WindowFrame, SystemColors.WindowText, False)
    End Sub

    ''' <summary>
    ''' This function summarizes the appearance from all sources for a cell in this row.
    ''' </summary>
    ''' <param name="appData">Pass in an appearance data object with uninitialized members. The object's UsesXXXX properties will be referenced to determine which appearance attributes should be resolved.</param>
    Public Sub ResolveCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData)
        Me.ResolveCellAppearance(column, appData, AppearancePropFlags.AllCellAppearances)
    End Sub

    ''' <summary>
    ''' This method resolves all appearances for a given Cell in this row.
    ''' </summary>
    ''' <param name="column">Pass in the Column of the Cell.</param>
    ''' <param name="appData">Pass in an appearance data object with uninitialized members. The object's UsesXXXX properties will be referenced to determine which appearance attributes should be resolved.</param>
    Public Sub ResolveCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags)
        Me.ResolveCellAppearance(column, appData, requestedProps, False, False)
    End Sub

    Friend Sub ResolveCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags, ByVal cellAppearanceOnly As Boolean)
        Me.ResolveCellAppearance(column, appData, requestedProps, cellAppearanceOnly, False)
    End Sub

    ' Takes requestedProps by reference. Resolved appearances are cached in the column
    ' where possible so they don't have to be resolved from scratch every time.
    '
    Friend Sub InternalResolveCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByRef requestedProps As AppearancePropFlags, ByVal cellAppearanceOnly As Boolean, ByVal forceSelected As Boolean)
        ' Cell precedence is: edit mode, active cell or row, selected, the cell's appearance, the
        ' row's CellAppearance, the column, the row's Appearance, band then layout override cell
        ' appearances, alternate row, the band, and finally system window colours.
        Dim context As New ResolveAppearanceContext(GetType(UltraGridCell), requestedProps)

        If Me.IsCard Then
            context.IsCard = True
        End If

        If Not (column Is Nothing) AndAlso column.IsGroupByColumn Then
            context.IsGroupByColumn = True
        End If

        ' The column's cached result can stand in only when all cell properties are requested and
        ' no per-cell, per-row or alternate-row source could make this cell differ from other
        ' cells of its column. Each such source below turns caching off.
        Dim lookForCachedAppearance As Boolean = _
            Not cellAppearanceOnly AndAlso _
            Not forceSelected AndAlso _
            AppearancePropFlags.AllCellAppearances = requestedProps

        Dim cell As UltraGridCell = Nothing
        If Not Me._cells Is Nothing AndAlso Me._cells.HasCell(column) Then
            cell = Me._cells(column)
        End If

        ' First check if in edit.
        '
        If Not cell Is Nothing AndAlso cell.IsInEditMode Then
            ' Edit mode appearance outranks every other source for this cell.
            context.IsInEdit = True
            Me.Band.ResolveAppearance(appData, context)

            ' if all props are resolved then get out here
            '
            If context.UnresolvedProps = AppearancePropFlags.None Then
                Return
            End If

            context.IsInEdit = False

            ' Reset the background gradient which the edit appearance may have cleared.
            ' 
            If 0L <> (268435456L And CLng(context.UnresolvedProps)) Then
                ' When the bit tested here is still set, the gradient style is fixed to None and
                ' BackGradientStyle is removed from the unresolved set, so later stages cannot
                ' supply a gradient.
                appData.BackGradientStyle = GradientStyle.None
                context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.BackGradientStyle
            End If

            lookForCachedAppearance = False
        End If

        ' If this is the active cell or the active row then merge the active appearances.
        '
        If (Not cell Is Nothing AndAlso cell.IsActiveCell) OrElse Me.IsActiveRow Then

            ' With cellAppearanceOnly only the active cell state is used. Otherwise the active row
            ' state is applied as well.
            If Not cell Is Nothing Then
                context.IsActiveCell = cell.IsActiveCell
            End If

            If cellAppearanceOnly Then
                context.IsCellOnly = True
            Else
                context.IsActiveRow = Me.IsActiveRow
                context.IsCellOnly = False
            End If

            Me.Band.ResolveAppearance(appData, context)
            If context.UnresolvedProps = AppearancePropFlags.None Then
                Return
            End If
            context.IsActiveCell = False
            context.IsActiveRow = False

            lookForCachedAppearance = False
        End If

        Dim addedSelectedAppearance As Boolean = False

        ' Merge the selected appearance if the cell, the row or the column is selected.
        '
        If forceSelected OrElse _
                (Not cell Is Nothing AndAlso cell.Selected) OrElse _
                Me.Selected OrElse _
                column.Header.Selected Then

            ' Selection of the cell, the row, its column header, or a forced selection applies the
            ' selected appearance. The same flag is part of the column cache key.
            addedSelectedAppearance = True

            context.IsSelected = True
            Me.Band.ResolveAppearance(appData, context)
            If context.UnresolvedProps = AppearancePropFlags.None Then
                Return
            End If
            context.IsSelected = False
        End If

        ' Cell object's appearance data
        '
        If Not cell Is Nothing AndAlso cell.HasAppearance Then
            cell.Appearance.MergeData(appData, context.UnresolvedProps)
            If AppearancePropFlags.None = context.UnresolvedProps Then
                Return
            End If

            lookForCachedAppearance = False
        End If

        If cell Is Nothing AndAlso column.HasValueList Then
            cell = Me.Cells(column)
        End If

        If Me.HasCellAppearance Then
            Me._cellAppearance.MergeData(appData, context.UnresolvedProps)
            If AppearancePropFlags.None = context.UnresolvedProps Then
                Return
            End If

            lookForCachedAppearance = False
        End If

        ' A row Appearance makes the cell depend on this row, so the column cache is not used.
        If lookForCachedAppearance AndAlso Me.HasAppearance Then
            lookForCachedAppearance = False
        End If

        ' Alternate rows still use the cache unless the band or layout override defines a row
        ' alternate appearance.
        If lookForCachedAppearance AndAlso Me.IsAlternate Then
            If Me._band.HasOverride AndAlso Me._band.Override.HasRowAlternateAppearance Then
                lookForCachedAppearance = False
            ElseIf Me.Layout.HasOverride AndAlso Me.Layout.Override.HasRowAlternateAppearance Then
                lookForCachedAppearance = False
            End If
        End If

        ' A cache hit fills appData and returns before the Try, so nothing is written back to the
        ' cache.
        If lookForCachedAppearance AndAlso column.GetCachedCellAppearance(addedSelectedAppearance, appData, context) Then
            Return
        End If

        Try
            column.ResolveAppearance(appData, context)
            If context.UnresolvedProps = AppearancePropFlags.None Then
                Return
            End If

            ' When the tested bit is set, ImageBackground is kept out of the unresolved set while
            ' the row's Appearance is merged and put back afterwards. The row's Appearance
            ' therefore does not supply that property to cells.
            If Not cellAppearanceOnly AndAlso Me.HasAppearance Then

                ' Filter out the background gradient before merging the row's appearance
                ' and add it back afterwards.
                '
                Dim bFilteredResolved As Boolean = False
                If 0L <> (CLng(context.UnresolvedProps) And 4096L) Then
                    bFilteredResolved = True

                    context.UnresolvedProps = context.UnresolvedProps And Not AppearancePropFlags.ImageBackground
                End If

                Me.Appearance.MergeData(appData, context.UnresolvedProps)

                If bFilteredResolved Then
                    context.UnresolvedProps = context.UnresolvedProps Or AppearancePropFlags.ImageBackground
                End If

                If context.UnresolvedProps = AppearancePropFlags.None Then
                    Return
                End If

            End If

            ' Add override appearances.
            '
            Me.Band.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.Cell)
            Me.Band.Layout.MergeOverrideAppearances(appData, context, UltraGridOverride.OverrideAppearanceIndex.Cell)

            If Not cellAppearanceOnly Then

                If Me.IsAlternate Then
                    context.IsAlternate = True
                    Me.Band.ResolveAppearance(appData, context)
                    If context.UnresolvedProps = AppearancePropFlags.None Then
                        Return
                    End If

                    context.IsAlternate = False
                End If

                Me.Band.ResolveAppearance(appData, context)
                Me.Band.Layout.ResolveColors(appData, context, SystemColors.Window, SystemColors.WindowFrame, SystemColors.WindowText, False)
            End If

        Finally
            ' The Finally block runs on every return inside the Try, so a resolution that stayed
            ' eligible is stored in the column cache under the selected flag.
            If lookForCachedAppearance Then
                column.SetCachedCellAppearance(addedSelectedAppearance, appData)
            End If
        End Try
    End Sub

    ' Gets called from the UltraGridCell.
    ' 
    Friend Sub ResolveCellAppearance(ByVal column As UltraGridColumn, ByRef appData As AppearanceData, ByVal requestedProps As AppearancePropFlags, ByVal cellAppearanceOnly As Boolean, ByVal forceSelected As Boolean)
        Me.InternalResolveCellAppearance(column, appData, requestedProps, cellAppearanceOnly, forceSelected)
    End Sub

    Public ReadOnly Property IsAddRow() As Boolean
        Get
            ' A row counts as an add row only while the raw flag is set, EndEdit has not run, and
            ' its ancestors are current or the band is inside AddNew.
            If Not Me._isAddRow Then
                Return False
            End If

            If Me.endEditCalled Then
                Return False
            End If

            ' A row is not an add row unless all the ancestor rows are current rows.
            '
            If Not Me.Band Is Nothing AndAlso Not Me.Band.inAddNew AndAlso Not Me.AreAllAncestorsCurrentRows Then
                ' Dropping the flag here is permanent. Once the ancestors move away outside an
                ' AddNew, the row no longer counts as an add row even if they return.
                Me.InternalSetIsAddRow(False)
                Return False
            End If

            Return True
        End Get
    End Property

    Friend ReadOnly Property InternalIsAddRow() As Boolean
        Get
            Return Me._isAddRow
        End Get
    End Property

    ''' <summary>
    ''' Raising the flag also registers the row with the band as its last added row.
    ''' </summary>
    Friend Sub InternalSetIsAddRow(ByVal val As Boolean)
        Me._isAddRow = val

        If Me._isAddRow Then
            Me.Band.InternalSetLastAddedRow(Me)
        End If
    End Sub

    ' Called when the columns collection of the band this row belongs to is changed.
    '
    Friend Sub OnColumnsChanged()
        ' Column changes during InitializeLayout, or while the layout is initialising all
        ' sub-items, do not re-fire InitializeRow.
        If Me.Layout.Grid.InInitializeLayout Then
            Return
        End If

        If Not Me.Layout.InitializingAllSubItems Then
            Me.InitializeRow(True)
        End If
    End Sub

#End Region 'Public Properties/Methods

#Region "Private Properties/Methods"

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Routes sub-object changes to this row's property notifications. Cell changes go straight
        ' through, appearance changes also refresh the display, and each source maps to its own
        ' property id.
        If propChange.Source Is Me._cells Then
            Me.NotifyPropChange(PropertyIds.Cells, propChange)
            Return
        End If

        If propChange.Source Is Me._appearance OrElse _
            propChange.Source Is Me._cellAppearance Then
            ' Any change to the row or cell appearance bumps the layout's cell child elements
            ' cache version.
            Me.Band.Layout.BumpCellChildElementsCacheVersion()

            ' Font or image changes can change sizes, so the grid element is dirtied. The other
            ' listed appearance ids, including BackColor, only repaint the row.
            If Not propChange.FindPropId(AppearancePropIds.FontData) Is Nothing OrElse _
               Not propChange.FindPropId(AppearancePropIds.Image) Is Nothing Then

                Me._band.Layout.DirtyGridElement(True)

            ElseIf Not propChange.FindPropId(CType(7, AppearancePropIds)) Is Nothing OrElse _
               Not propChange.FindPropId(CType(8, AppearancePropIds)) Is Nothing OrElse _
               Not propChange.FindPropId(CType(6, AppearancePropIds)) Is Nothing OrElse _
               Not propChange.FindPropId(AppearancePropIds.BackColor) Is Nothing Then

                Me.InvalidateItemAllRegions(True)
            End If

            ' Changes from the cell appearance are reported as CellAppearance, and changes from
            ' the row appearance as Appearance.
            If Me._cellAppearance Is propChange.Source Then
                Me.NotifyPropChange(PropertyIds.CellAppearance, propChange)
                Return
            End If

            Me.NotifyPropChange(PropertyIds.Appearance, propChange)
            Return
        End If

        If Me._rowSelectorAppearance Is propChange.Source Then
            Me.NotifyPropChange(PropertyIds.RowSelectorAppearance, propChange)
            Return
        End If

        If Me._previewAppearance Is propChange.Source Then
            Me.NotifyPropChange(PropertyIds.RowPreviewAppearance, propChange)
            Return
        End If
    End Sub

    ''' <summary>
    ''' Vertical offset of a level within the row. Measured from outside the row, one border
    ''' thickness is added. Levels at or beyond LevelCount get only that part. With several levels
    ''' and groups displayed, the per-level offset is added.
    ''' </summary>
    Friend Function GetLevelOffset(ByVal nLevel As Integer, ByVal fromInsideTopBorder As Boolean) As Integer
        Dim ret As Integer = 0
        Dim lvlCount As Integer = Me.Band.LevelCount
        Dim borderStyle As UIElementBorderStyle = Me.Band.BorderStyleRowResolved

        If Not fromInsideTopBorder Then
            ret += Me.Layout.GetBorderThickness(borderStyle)
        End If

        If nLevel >= lvlCount Then
            Return ret
        End If

        ' Top level row doesn't get anything else added to it
        '
        If lvlCount > 1 AndAlso Me.Band.GroupsDisplayed Then
            ret += Me.GetOffsetPerLevelHelper(nLevel)
        End If

        Return ret
    End Function

    ''' <summary>
    ''' Returns the height of the row inside the row borders.
    ''' </summary>
    Private ReadOnly Property HeightInsideRowBorders() As Integer
        Get
            ' BaseHeight minus one border at the top and one at the bottom. For example, 24 pixels
            ' with a 1-pixel row border gives 22.
            Dim result As Integer = Me.BaseHeight
            Dim borderStyle As UIElementBorderStyle = Me.Band.BorderStyleRowResolved

            Dim borderThickness As Integer = Me.Layout.GetBorderThickness(borderStyle)

            result -= borderThickness * 2

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Height available to one level: the inside height less any auto preview, split at the
    ''' per-level offsets. A level at or beyond LevelCount gets the whole remainder.
    ''' </summary>
    Friend Function GetLevelHeight(ByVal level As Integer) As Integer
        Dim result As Integer = Me.HeightInsideRowBorders

        If Me.AutoPreviewEnabled Then
            result -= Me.AutoPreviewHeight
        End If

        Dim levelCount As Integer = Me.Band.LevelCount

        ' Bottom level row doesn't get anything else taken off of it
        '
        If level >= levelCount Then
            Return result
        End If

        If levelCount > 1 AndAlso Me.Band.GroupsDisplayed Then

            Dim offset As Integer = Me.GetOffsetPerLevelHelper(level)

            ' The last level takes everything below its offset. Other levels take the gap to the
            ' next offset. With inside height 60 over 3 levels and merged borders: level 0 gives
            ' 19 + 1 = 20, level 1 gives 39 - 19 + 1 = 21, and level 2 gives 60 - 39 = 21.
            If level = levelCount - 1 Then
                ' The last level takes on no more.
                '
                result -= offset
            Else
                Dim nextOffset As Integer = Me.GetOffsetPerLevelHelper(level + 1)

                result = nextOffset - offset

                ' When cell spacing is zero and borders merge, adjust by one pixel
                ' so all levels get the same visible height.
                '
                If 0 = Me._band.CellSpacingResolved AndAlso Me.Layout.CanMergeAdjacentBorders(Me._band.BorderStyleCellResolved) Then
                    result += 1
                End If
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Level 0 starts at 0. Other levels start at heightToDivide × nLevel \ lvlCount. For example,
    ''' 60 over 3 levels puts level 2 at 40, or at 39 when cell spacing is 0 and borders merge.
    ''' </summary>
    Private Function GetOffsetPerLevelHelper(ByVal nLevel As Integer) As Integer
        If nLevel < 1 Then
            Return 0
        End If

        Dim lvlCount As Integer = Me.Band.LevelCount
        Dim heightToDivide As Integer = Me.HeightInsideRowBorders

        ' If autopreview is turned on, the height is less by the autopreview height
        '
        If Me.AutoPreviewEnabled Then
            heightToDivide -= Me.AutoPreviewHeight
        End If

        Dim offset As Integer = heightToDivide * nLevel \ lvlCount

        ' When cell spacing is zero and borders merge, adjust by one pixel.
        '
        If nLevel > 0 AndAlso offset > 1 AndAlso 0 = Me._band.CellSpacingResolved AndAlso Me.Layout.CanMergeAdjacentBorders(Me._band.BorderStyleCellResolved) Then
            offset -= 1
        End If

        Return offset
    End Function

    Friend ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me._band.Layout
        End Get
    End Property

    ''' <summary>
    ''' Full vertical space the row takes: spacing before, the base height, and spacing after.
    ''' </summary>
    Friend Overridable ReadOnly Property TotalHeight() As Integer
        Get
            Return Me.RowSpacingBeforeResolved + Me.BaseHeight + Me.RowSpacingAfterResolved
        End Get
    End Property

    ''' <summary>
    ''' Recomputed only when the layout's scroll position version moves. OnRowCountDirtied bumps
    ''' that version whenever a row count changes.
    ''' </summary>
    Friend ReadOnly Property ScrollPosition() As Integer
        Get
            If Me.cachedScrollRowPositionVersion <> Me.Layout.ScrollRowPositionVersion Then
                Me.cachedScrollRowPosition = CType(Me, IScrollableRowCountManagerOwner).ScrollableRowCountManager.GetScrollPosition()
                Me.cachedScrollRowPositionVersion = Me.Layout.ScrollRowPositionVersion
            End If

            Return Me.cachedScrollRowPosition
        End Get
    End Property

    ''' <summary>
    ''' The height is dirty when the band's major row height version is newer than this row's, or
    ''' when synchronized sizing is in effect and the band's synchronized version differs or the
    ''' band itself reports a dirty height.
    ''' </summary>
    Protected ReadOnly Property IsRowHeightDirty() As Boolean
        Get
            If Me._band.MajorRowHeightVersion > Me.synchronizedRowHeightVersion Then
                Return True
            End If

            If Me._band.RowSizingResolved = RowSizing.Sychronized AndAlso Me._band.SynchronizedRowHeightVersion <> Me.synchronizedRowHeightVersion Then
                Return True
            End If

            If Me._band.IsRowHeightDirty AndAlso Me._band.RowSizingResolved = RowSizing.Sychronized Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Starts from the band's resolved row height minus spacing and padding on both sides. For
    ''' example, 20 with spacing 1 and padding 2 gives 20 - 2 × 3 = 14. A manual height survives
    ''' unless sizing is synchronized.
    ''' </summary>
    Private Sub InitRootHeight()
        Dim needToSetRowHeight As Boolean = True

        If Me.heightSetManually Then
            If Me.Band.RowSizingResolved <> RowSizing.Sychronized Then
                needToSetRowHeight = False
            Else
                ' if row sizing is synchronized, drop the manual setting
                Me.heightSetManually = False
            End If
        End If

        If needToSetRowHeight Then
            Me.rootHeight = Me._band.RowHeightResolved - 2 * (Me._band.CellSpacingResolved + Me._band.CellPaddingResolved)
        End If

        ' Used to check whether the height is dirty.
        '
        Me.synchronizedRowHeightVersion = Me._band.SynchronizedRowHeightVersion
    End Sub

    ''' <summary>
    ''' Measures the tallest visible, non-chaptered column: editor height plus row and cell borders
    ''' on both sides, capped by the maximum line count for auto sizing. Returns 0 when the band or
    ''' columns are missing.
    ''' </summary>
    Friend Overridable Function CalculateAutoHeight() As Integer
        If Me.Band Is Nothing OrElse Me.Band.Columns Is Nothing Then
            Return 0
        End If

        Dim ret As Integer = 0
        For i As Integer = 0 To Me.Band.Columns.Count - 1
            Dim col As UltraGridColumn = Me.Band.Columns(i)

            If Not (col Is Nothing) AndAlso Not col.Hidden AndAlso Not col.IsChaptered Then
                Dim spacing As Integer = 2 * (Me.Band.CellSpacingResolved + Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleCellResolved))
                ' The editor is measured at the column width less cell spacing and cell borders on
                ' both sides, but never narrower than MinWidth.
                Dim availableWidth As Integer = Math.Max(col.MinWidth, col.Width - spacing)
                Dim cellHeight As Integer = 0

                Dim editor As EmbeddableEditorBase = col.Editor
                If Not editor Is Nothing Then
                    Dim editorSize As Size = editor.GetSize(CType(col.EditorOwnerInfo, EmbeddableEditorOwnerBase), Me, False, True, False, availableWidth)
                    cellHeight = Math.Max(cellHeight, editorSize.Height)
                End If

                Dim appData As AppearanceData = New AppearanceData()
                Me.ResolveCellAppearance(col, appData, AppearancePropFlags.AllCellAppearances)
                ' The cap for each column is RowSizingAutoMaxLinesResolved lines of its resolved
                ' font. A value that is not positive means no cap.
                Dim maxLinesHeight As Integer = Me.Band.RowSizingAutoMaxLinesResolved * Me.Layout.CalculateFontHeight(appData)

                ' Example: an editor 17 pixels high with 1-pixel row and cell borders gives 17 + 2
                ' + 2 = 21.
                cellHeight += 2 * Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleRowResolved)
                cellHeight += 2 * Me.Band.Layout.GetBorderThickness(Me.Band.BorderStyleCellResolved)

                If maxLinesHeight > 0 Then
                    If RowSizing.AutoFixed = Me.Band.RowSizingResolved OrElse RowSizing.AutoFree = Me.Band.RowSizingResolved Then
                        cellHeight = Math.Min(cellHeight, maxLinesHeight)
                    End If
                End If

                If ret < cellHeight Then
                    ret = cellHeight
                End If
            End If
        Next

        Return ret
    End Function

    ''' <summary>
    ''' Returns a boolean value determining whether the auto preview is
    ''' enabled for the row. This checks the band's setting and the row's
    ''' AutoPreviewHidden value.
    ''' </summary>
    Public ReadOnly Property AutoPreviewEnabled() As Boolean
        Get
            ' A row can override the band's setting and hide the area.
            '
            If Me._autoPreviewHidden Then
                Return False
            End If

            Return Me._band.AutoPreviewEnabled
        End Get
    End Property

    ''' <summary>
    ''' Returns the normal height for the row that includes the cell padding.
    ''' </summary>
    Private ReadOnly Property HeightIncludingPadding() As Integer
        Get
            ' If the row height is dirty, re-initialize the root height.
            '
            Dim preserveHeight As Boolean = False

            ' A dirty height first resets rootHeight from the band. That reset also forces the
            ' auto height to be folded in again below.
            If Me.IsRowHeightDirty Then
                Me.InitRootHeight()
                preserveHeight = True
            End If

            ' Calculate the auto height to determine the minimum height of the row.
            '
            If preserveHeight OrElse Not Me.isAutoSized Then
                ' For auto-sized rows the measured content height is a lower bound on rootHeight.
                ' It is computed once per initialisation, not on every read.
                If Me._band.RowSizingResolved = RowSizing.AutoFree OrElse Me._band.RowSizingResolved = RowSizing.AutoFixed Then
                    Dim calculatedHeight As Integer = Me.CalculateAutoHeight()

                    If calculatedHeight > 0 Then
                        Me.rootHeight = Math.Max(Me.rootHeight, calculatedHeight)
                    End If

                    Me.isAutoSized = True
                End If
            End If

            ' Example: root height 14 with spacing 1 and padding 2 gives 14 + 6 = 20, and an
            ' enabled 12-pixel preview makes it 32.
            Dim result As Integer = Me.rootHeight + 2 * (Me._band.CellSpacingResolved + Me._band.CellPaddingResolved)

            ' If autopreview is turned on, then it gets added to the height
            '
            If Me.AutoPreviewEnabled Then
                result += Me.AutoPreviewHeight
            End If

            Return result
        End Get
    End Property

    ''' <summary>
    ''' Returns the min allowed height for this row (depends on rowsizing, auto preview etc).
    ''' Overridden in UltraGridGroupByRow.
    ''' </summary>
    Friend Overridable ReadOnly Property MinRowHeight() As Integer
        Get
            ' The smallest height the row may take. Free and auto sizing use the resolved font
            ' height scaled against the grid font, but never less than the band minimum. Other
            ' modes use the band minimum. The auto preview height is added on top.
            Dim sizing As RowSizing = Me.Band.RowSizingResolved
            Dim min As Integer = 0

            Select Case sizing
                Case RowSizing.Free, RowSizing.AutoFixed, RowSizing.AutoFree

                    ' Use the resolved font to calculate the min height.
                    '
                    Dim appData As AppearanceData = New AppearanceData()
                    Me.ResolveAppearance(appData, AppearancePropFlags.FontData)

                    Dim fontHeight As Integer = CType(Me._band.Layout.Grid, Control).Font.Height

                    If appData.HasFontData AndAlso appData.FontData.SizeInPoints > 0.0F Then
                        ' Scales the grid font height by the ratio of point sizes. For example, 13
                        ' pixels at 8.25 points with a 12-point resolved font gives 13 × 12 / 8.25
                        ' = 18.9, truncated to 18.
                        fontHeight = CInt(Fix(fontHeight * appData.FontData.SizeInPoints / CType(Me._band.Layout.Grid, Control).Font.SizeInPoints))
                    End If

                    ' The band's MinRowHeight specifies the minimum rows can be shrunk down to.
                    ' 
                    fontHeight = Math.Max(fontHeight, Me.Band.GetMinRowHeight())

                    min = fontHeight

                Case Else
                    min = Me.Band.GetMinRowHeight()
            End Select

            ' If autopreview is turned on, then it gets added to the min height
            '
            min += Me.AutoPreviewHeight
            Return min
        End Get
    End Property

    Public Overridable ReadOnly Property AutoPreviewHeight() As Integer
        Get
            ' The band setting alone gates the preview height here, and a row with no description
            ' text gets 0.
            If Not Me._band.AutoPreviewEnabled Then
                Return 0
            End If

            Dim rowDescription As String = Me.Description

            If Not rowDescription Is Nothing AndAlso rowDescription.Length > 0 Then

                ' Calculate the preview height
                Dim appearanceCalc As AppearanceData = New AppearanceData()
                Me.ResolveAppearance(appearanceCalc, AppearancePropFlags.FontData, True)

                Dim clientFont As Font = CType(Me._band.Layout.Grid, Control).Font
                Dim createdFont As Font = Nothing

                If appearanceCalc.HasFontData Then
                    createdFont = appearanceCalc.CreateFont(clientFont)
                    If Not createdFont Is Nothing Then
                        clientFont = createdFont
                    End If
                End If

                ' The preview height is at least one line high.
                '
                Dim refGraphics As Graphics = DrawUtility.CreateReferenceGraphics(CType(Me.Layout.Grid, Control))

                ' The description is measured at the width of the band's row cell area, so
                ' wrapping matches the row. A sample string gives the height of one line.
                Dim previewSize As Size = refGraphics.MeasureString(rowDescription, clientFont, Me._band.GetExtent(BandOrigin.RowCellArea)).ToSize()
                Dim lineSize As Size = refGraphics.MeasureString("lg", clientFont).ToSize()

                Dim maxHeight As Integer = lineSize.Height * Me.Band.AutoPreviewMaxLines

                ' release font and graphics object
                refGraphics.Dispose()

                If Not createdFont Is Nothing Then
                    createdFont.Dispose()
                End If

                ' Example: a 13-pixel line, a 52-pixel measured text and 3 maximum lines give
                ' min(39, max(13, 52)) = 39, plus 2 and a 1-pixel border on both sides, which is
                ' 43.
                Dim previewHeight As Integer = Math.Max(lineSize.Height, previewSize.Height)

                ' Limit the lines to the max height
                previewHeight = Math.Min(maxHeight, previewHeight)

                ' Add padding so the final line is not drawn off
                previewHeight += 2 + 2 * Me.Layout.GetBorderThickness(Me.Band.BorderStyleRowResolved)

                Return previewHeight

            End If

            Return 0
        End Get
    End Property

    Friend Overridable ReadOnly Property BaseHeight() As Integer
        Get
            ' Base height is the padded height, floored by MinRowHeight.
            Dim paddedHeight As Integer = Me.HeightIncludingPadding
            Dim min As Integer = Me.MinRowHeight

            Dim retValue As Integer = Math.Max(paddedHeight, min)

            ' Make the child at least as high as its parent in the same tier.
            '
            If Not Me.ParentRow Is Nothing Then

                Dim viewStyleImpl As ViewStyleBase = Me._band.Layout.ViewStyleImpl

                ' In multi-row-tier views, a first visible row with no following row in a later
                ' sibling band is made at least as tall as its parent, so both line up in the same
                ' tier.
                If Not viewStyleImpl Is Nothing AndAlso viewStyleImpl.HasMultiRowTiers AndAlso _
                        Not Me.HasPrevSibling(True) AndAlso _
                        Not Me.HasSiblingInNextSiblingBand(True) Then

                    paddedHeight = Me.ParentRow.BaseHeight
                    retValue = Math.Max(retValue, paddedHeight)

                End If
            End If

            Return retValue
        End Get
    End Property

    ' Synchronize the parent's height with the child.
    '
    Friend Sub SynchSameTierParentRows(ByVal newHeight As Integer)
        ' Resizes this row to newHeight when it differs and no synchronisation is running, then
        ' walks up while the row is the first visible row of its tier. Only view styles with
        ' multi-row tiers take part.
        Dim viewStyleImpl As ViewStyleBase = Me._band.Layout.ViewStyleImpl

        If Not viewStyleImpl.HasMultiRowTiers Then
            Return
        End If

        If Not Me._synchronizing AndAlso Me.HeightIncludingPadding <> newHeight Then
            Me._synchronizing = True

            Try
                Me._band.ResizeRow(Me, newHeight, False)
            Catch
                Throw
            End Try

            Me._synchronizing = False
        End If

        If Not Me.ParentRow Is Nothing AndAlso Not Me.HasPrevSibling(False, True) AndAlso _
                Not Me.HasSiblingInPrevSiblingBand(True) Then
            Me.ParentRow.SynchSameTierParentRows(newHeight)
        End If
    End Sub

    ''' <summary>
    ''' Resizes this row to newHeight when needed, then walks down through the first child of each
    ''' expanded row, so a whole tier takes the same height.
    ''' </summary>
    Friend Sub SynchSameTierChildRows(ByVal newHeight As Integer)
        Dim viewStyleImpl As ViewStyleBase = Me._band.Layout.ViewStyleImpl

        If Not viewStyleImpl.HasMultiRowTiers Then
            Return
        End If

        If Not Me._synchronizing AndAlso Me.HeightIncludingPadding <> newHeight Then
            Me._synchronizing = True
            Try
                Me._band.ResizeRow(Me, newHeight, False)
            Catch
                Throw
            End Try

            Me._synchronizing = False
        End If

        If Me.IsExpanded AndAlso Me.HasChildRows Then
            Dim row As UltraGridRow = Me.GetChild(ChildRow.First)

            If Not row Is Nothing Then
                row.SynchSameTierChildRows(newHeight)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expands ancestors root first. Returns False as soon as an ancestor cannot be expanded, for
    ''' example when BeforeRowExpanded cancels or the ancestor is not expandable. A top-level row
    ''' returns True.
    ''' </summary>
    Public Function ExpandAncestors() As Boolean
        If Me.ParentRow Is Nothing Then
            Return True
        End If

        If Not Me.ParentRow.ExpandAncestors() Then
            Return False
        End If

        If Not Me.ParentRow.IsExpanded Then
            Me.ParentRow.Expanded = True
        End If

        Return Me.ParentRow.IsExpanded
    End Function

    ' Returns the closest common parent row of this row and the specified row, or
    ' Nothing if they are not from the same root.
    '
    Friend Function GetCommonParent(ByVal row As UltraGridRow) As UltraGridRow
        ' For each ancestor of this row, starting with the row itself, the other row's chain is
        ' searched. If the other row descends from this row, the result is this row. Rows with
        ' different roots give Nothing.
        Dim rA, rB As UltraGridRow

        rA = Me

        Do While Not rA Is Nothing
            rB = row

            Do While Not rB Is Nothing
                If rB Is rA Then
                    Return rA
                End If
                rB = rB.ParentRow
            Loop

            rA = rA.ParentRow
        Loop

        Return Nothing
    End Function

    Friend Sub SetHeight(ByVal newHeight As Integer)
        Me.SetHeight(newHeight, True)
    End Sub

    ''' <summary>
    ''' Applies a new height to this row and then to its same-tier relatives. Outside synchronized
    ''' sizing the height is marked as manual so InitRootHeight keeps it.
    ''' </summary>
    Friend Sub SetHeight(ByVal newHeight As Integer, ByVal notify As Boolean)
        ' prevent infinite recursion when resizing the same rows
        '
        If Me.resizing Then
            Return
        End If
        Me.resizing = True

        If Me.Band.RowSizingResolved <> RowSizing.Sychronized Then
            Me.heightSetManually = True
        End If

        If newHeight <> Me.HeightIncludingPadding Then
            ' Don't go below the min allowed height.
            '
            If newHeight < Me.MinRowHeight Then
                ' Heights below MinRowHeight are raised to it.
                newHeight = Me.MinRowHeight
            End If

            ' Example: a new height of 30 with spacing 1, padding 2 and a 12-pixel preview stores
            ' 30 - 6 - 12 = 12, and HeightIncludingPadding then reports 30 again.
            Me.rootHeight = newHeight - 2 * (Me._band.CellSpacingResolved + Me._band.CellPaddingResolved)

            If Me.AutoPreviewEnabled Then
                Me.rootHeight -= Me.AutoPreviewHeight
            End If

            If notify Then
                Me.NotifyPropChange(PropertyIds.Height)
            End If

        End If

        ' After the change, same-tier parents and expanded first children are resized to the
        ' resulting height.
        If Not Me.ParentRow Is Nothing Then
            Me.SynchSameTierParentRows(Me.HeightIncludingPadding)
        End If

        Me.SynchSameTierChildRows(Me.HeightIncludingPadding)

        Me.resizing = False
    End Sub

#End Region 'Private Properties/Methods

#Region "Protected Properties/Methods"

    Friend Overrides ReadOnly Property SelectChangeType() As SelectChange
        Get
            Return SelectChange.Row
        End Get
    End Property

    ''' <summary>
    ''' Checks whether the row has a following sibling in a next sibling band.
    ''' </summary>
    Friend Function HasSiblingInNextSiblingBand(ByVal excludeHidden As Boolean) As Boolean
        Return Me.HasSiblingInNextSiblingBand(excludeHidden, False)
    End Function

    ''' <summary>
    ''' Uses GetSibling with band spanning, so a following row in the same collection counts as well
    ''' as one in a later child band of the parent.
    ''' </summary>
    Friend Function HasSiblingInNextSiblingBand(ByVal excludeHidden As Boolean, ByVal excludeCardBands As Boolean) As Boolean
        Dim row As UltraGridRow = Me
        Do
            row = row.GetSibling(SiblingRow.Next, True, excludeCardBands)
        Loop While excludeHidden AndAlso Not row Is Nothing AndAlso row.HiddenResolved

        Return Not row Is Nothing
    End Function

    ''' <summary>
    ''' Checks whether the row has a preceding sibling in a previous sibling band.
    ''' </summary>
    Friend Function HasSiblingInPrevSiblingBand(ByVal excludeHidden As Boolean) As Boolean
        Return Me.HasSiblingInPrevSiblingBand(excludeHidden, False)
    End Function

    ''' <summary>
    ''' Backward counterpart of HasSiblingInNextSiblingBand, with band spanning and optional
    ''' skipping of hidden rows.
    ''' </summary>
    Friend Function HasSiblingInPrevSiblingBand(ByVal excludeHidden As Boolean, ByVal excludeCardBands As Boolean) As Boolean
        Dim row As UltraGridRow = Me
        Do
            row = row.GetSibling(SiblingRow.Previous, True, excludeCardBands)
        Loop While excludeHidden AndAlso Not row Is Nothing AndAlso row.HiddenResolved

        Return Not row Is Nothing
    End Function

    Friend Function GetPrevVisibleRelative() As UltraGridRow
        ' Default search: spans bands and parents and starts from the row before this one.
        Return Me.GetPrevVisibleRelative(True, False, True)
    End Function

    Friend Function GetNextVisibleRelative(ByVal spanBands As Boolean, ByVal skipThisRow As Boolean, ByVal spanParents As Boolean) As UltraGridRow
        ' A hidden row whose count owner has no scrollable rows has nothing to search from.
        If Me.HiddenResolved Then
            Dim countManager As ScrollableRowCountManager = Me.ParentRowCountManager.ScrollableRowCountManager

            If countManager.ScrollableRowCount < 1 Then
                Return Nothing
            End If
        End If

        ' With skipThisRow False, a visible row is its own answer.
        If Not skipThisRow AndAlso Not Me.HiddenResolved Then
            Return Me
        End If

        ' find the next sibling that isn't hidden
        '
        If Not Me._band.HiddenResolved Then

            If Me.ParentRow Is Nothing OrElse Not Me.ParentRow.HiddenResolved Then

                Dim nextSibling As UltraGridRow = Me

                ' Spanning bands for siblings only applies when there is a parent row.
                '
                Dim spanSiblings As Boolean = If(Me.ParentRow Is Nothing, False, spanBands)

                Do While Not nextSibling Is Nothing
                    nextSibling = nextSibling.GetSibling(SiblingRow.Next, spanSiblings)

                    If Not nextSibling Is Nothing AndAlso Not nextSibling.HiddenResolved Then
                        Return nextSibling
                    End If
                Loop
            End If
        End If

        If Not Me.ParentRow Is Nothing Then
            If spanBands Then
                If spanParents AndAlso Not Me.ParentRow.Band.HiddenResolved Then
                    ' The parent is asked with skipThisRow False, so a visible parent is itself
                    ' the answer.
                    Return Me.ParentRow.GetNextVisibleRelative(spanBands, False, spanParents)
                End If
            End If
        End If

        ' didn't find it, and not allowed to try outside the current branch
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' True only for a top-level row with no visible previous sibling in its own collection.
    ''' </summary>
    Friend Function IsAbsoluteFirstRow() As Boolean
        If Not Me.ParentRow Is Nothing OrElse Me.HasPrevSibling(False, True) Then
            Return False
        End If

        Return True
    End Function

    Friend Function GetNextVisibleRow() As UltraGridRow
        Return Me.GetNextVisibleRow(False)
    End Function

    ' Get the next row in order of display, i.e. the first child if the row is expanded,
    ' or the parent's sibling if there is no next sibling.
    '
    Friend Function GetNextVisibleRow(ByVal skipThisRowDescendants As Boolean) As UltraGridRow
        ' Next row in display order: the first visible child of an expanded row, else the next
        ' visible sibling across bands, else the next visible sibling of the parent. Hidden
        ' candidates are stepped over.
        Dim row As UltraGridRow = Nothing

        If Not skipThisRowDescendants AndAlso Me.Expanded AndAlso Not Me.HiddenResolved Then
            row = Me.GetChild(ChildRow.First)

            Do While Not row Is Nothing AndAlso row.HiddenResolved
                row = row.GetSibling(SiblingRow.Next, True, False)
            Loop
        End If

        If row Is Nothing OrElse row.HiddenResolved Then
            row = Me.GetSibling(SiblingRow.Next, True, False)

            Do While Not row Is Nothing AndAlso row.HiddenResolved
                row = row.GetSibling(SiblingRow.Next, True, False)
            Loop
        End If

        If row Is Nothing OrElse row.HiddenResolved Then
            ' Only the immediate parent's following siblings are tried after this row's own
            ' siblings.
            row = If(Not Me.ParentRow Is Nothing, Me.ParentRow.GetSibling(SiblingRow.Next, True, False), Nothing)

            Do While Not row Is Nothing AndAlso row.HiddenResolved
                row = row.GetSibling(SiblingRow.Next, True, False)
            Loop
        End If

        If Not row Is Nothing AndAlso Not row.HiddenResolved Then
            Return row
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Deepest visible descendant reached through expanded rows, taking last or first children at
    ''' each level. includeThisRow decides whether the row itself is returned when there is nothing
    ''' below it.
    ''' </summary>
    Private Function GetVisibleDescendant(ByVal last As Boolean, ByVal includeThisRow As Boolean) As UltraGridRow
        If Me.HiddenResolved Then
            Return Nothing
        End If

        If Me.Expanded Then
            Dim child As UltraGridRow = Me.GetChild(If(last, ChildRow.Last, ChildRow.First))
            Do While Not child Is Nothing AndAlso child.HiddenResolved
                child = child.GetSibling(If(last, SiblingRow.Previous, SiblingRow.Next), True, False)
            Loop

            If Not child Is Nothing AndAlso Not child.HiddenResolved Then
                child = child.GetVisibleDescendant(last, True)
                If Not child Is Nothing AndAlso Not child.HiddenResolved Then
                    Return child
                End If
            End If
        End If

        Return If(includeThisRow, Me, Nothing)
    End Function

    ''' <summary>
    ''' Previous row in display order: the deepest last visible descendant of the previous visible
    ''' sibling, else the visible parent, else something before a hidden parent.
    ''' </summary>
    Friend Function GetPrevVisibleRow() As UltraGridRow
        Dim row As UltraGridRow = Nothing

        row = Me.GetSibling(SiblingRow.Previous, True, False)
        Do While Not row Is Nothing AndAlso row.HiddenResolved
            row = row.GetSibling(SiblingRow.Previous, True, False)
        Loop

        If Not row Is Nothing AndAlso Not row.HiddenResolved Then
            Return row.GetVisibleDescendant(True, True)
        End If

        If Not Me.ParentRow Is Nothing AndAlso Not Me.ParentRow.HiddenResolved Then
            Return Me.ParentRow
        End If

        row = Me.ParentRow
        Do While Not row Is Nothing AndAlso row.HiddenResolved
            row = row.GetSibling(SiblingRow.Previous, True, False)
        Loop

        If Not row Is Nothing AndAlso Not row.HiddenResolved Then
            Return row.GetVisibleDescendant(True, True)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' True when no visible row follows this one at any ancestor level and the row shows no visible
    ''' children.
    ''' </summary>
    Friend Function IsAbsoluteLastRow(ByVal expandedOnly As Boolean) As Boolean
        ' If it has any sibling rows following it or siblings in the following sibling 
        ' band then this row can't be the absolute last row
        '
        If Me.HasNextSibling(False, True) OrElse Me.HasSiblingInNextSiblingBand(True) Then
            Return False
        End If

        Dim ancestor As UltraGridRow = Me.ParentRow
        Do While Not ancestor Is Nothing
            ' Ancestors are checked with band spanning, so any later visible sibling of an
            ' ancestor ends the search.
            If ancestor.HasNextSibling(True, True) Then
                Return False
            End If

            ancestor = ancestor.ParentRow
        Loop

        If Not Me.Band.HasChildBands() Then
            Return True
        End If

        ' When only expanded rows count, a collapsed row is the last row.
        '
        If expandedOnly AndAlso Not Me.Expanded Then
            ' When only expanded rows count, a collapsed row is treated as the last row without
            ' looking at its children.
            Return True
        End If

        Return Not Me.HasChild(True)
    End Function

    Friend Function GetPrevVisibleRelative(ByVal spanBands As Boolean, ByVal skipThisRow As Boolean, ByVal spanParents As Boolean) As UltraGridRow
        If Me.HiddenResolved Then
            Dim countManager As ScrollableRowCountManager = Me.ParentRowCountManager.ScrollableRowCountManager

            If countManager.ScrollableRowCount < 1 Then
                Return Nothing
            End If
        End If

        If Not skipThisRow AndAlso Not Me.HiddenResolved Then
            Return Me
        End If

        ' find the previous sibling that isn't hidden
        '
        If Not Me._band.HiddenResolved Then

            If Me.ParentRow Is Nothing OrElse Not Me.ParentRow.HiddenResolved Then

                Dim prevSibling As UltraGridRow = Me

                ' Spanning bands for siblings only applies when there is a parent row.
                '
                Dim spanSiblings As Boolean = If(Me.ParentRow Is Nothing, False, spanBands)

                Do While Not prevSibling Is Nothing
                    prevSibling = prevSibling.GetSibling(SiblingRow.Previous, spanSiblings)

                    If Not prevSibling Is Nothing AndAlso Not prevSibling.HiddenResolved Then
                        Return prevSibling
                    End If
                Loop
            End If
        End If

        If Not Me.ParentRow Is Nothing Then
            If spanBands Then
                If spanParents AndAlso Not Me.ParentRow.Band.HiddenResolved Then
                    Return Me.ParentRow.GetPrevVisibleRelative(spanBands, False, spanParents)
                End If
            End If
        End If

        ' didn't find it, and not allowed to try outside the current branch
        '
        Return Nothing
    End Function

    ''' <summary>
    ''' The larger of the row and column activation values wins, which relies on the enum's numeric
    ''' order.
    ''' </summary>
    Friend Function GetResolvedCellActivation(ByVal column As UltraGridColumn) As Activation
        Dim activationFromColumn As Activation = column.ActivationResolved
        ' Return the more restricted version
        '
        Return CType(Math.Max(CInt(Me._activation), CInt(activationFromColumn)), Activation)
    End Function

    ''' <summary>
    ''' Returns the activation from the row. (Overrides GridItemBase.ActivationResolved)
    ''' </summary>
    Friend Overrides ReadOnly Property ActivationResolved() As Activation
        Get
            Return Me._activation
        End Get
    End Property

    ''' <summary>
    ''' Builds the scroll tip from the root down. Each data row adds a line with its band's scroll
    ''' tip column caption and value, indented four spaces per line already emitted. lineCount is
    ''' carried by reference through the recursion.
    ''' </summary>
    Friend Function GetScrollTip(ByRef lineCount As Integer) As String
        Dim labelStr As String = Nothing

        If Not Me.ParentRow Is Nothing Then
            ' Get the parent tip
            '
            labelStr = Me.ParentRow.GetScrollTip(lineCount)
        End If

        ' Check for turned off
        '
        If TipStyle.Hide = Me.Band.TipStyleScrollResolved Then
            ' When this band hides scroll tips, only the ancestors' part is returned.
            Return labelStr
        End If

        ' Get the column object
        '
        Dim col As UltraGridColumn = Me.Band.ScrollTipCol

        If col Is Nothing Then
            Return labelStr
        End If

        Dim cellTextTip As String = String.Empty

        If TypeOf Me Is UltraGridGroupByRow Then
            Dim i As Integer
            ' Group-by rows add their indented description and do not increase lineCount.
            For i = 0 To lineCount - 1
                cellTextTip &= "    "
            Next i

            Return If(labelStr Is Nothing OrElse labelStr.Length = 0, String.Empty, labelStr & vbCrLf & cellTextTip) & CType(Me, UltraGridGroupByRow).Description
        End If

        ' Not a group row: get the label to be shown
        '
        Dim str As String = Me.GetCellText(col)

        Dim j As Integer
        ' Example: a root row gives "Name: A" and raises lineCount to 1, and its child then
        ' appends a line break and "    Qty: 3".
        For j = 0 To lineCount - 1
            cellTextTip &= "    "
        Next j

        cellTextTip &= col.Header.Caption
        cellTextTip &= ": "

        If str IsNot Nothing Then
            cellTextTip &= str
        End If

        If labelStr Is Nothing Then
            labelStr = String.Empty
        End If

        If Not Me.ParentRow Is Nothing AndAlso labelStr.Length > 0 Then
            labelStr &= vbCrLf
        End If

        labelStr &= cellTextTip

        ' bump lineCount
        ' 
        lineCount += 1

        Return labelStr
    End Function

#End Region 'Protected Properties/Methods

#Region "Activateable"

    Friend Overrides Function SetFocusAndActivate() As Boolean
        Return Me.SetFocusAndActivate(True, False, False)
    End Function

    Friend Overrides Function SetFocusAndActivate(ByVal byMouse As Boolean) As Boolean
        Return Me.SetFocusAndActivate(byMouse, False, False)
    End Function

    Friend Overrides Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean) As Boolean
        Return Me.SetFocusAndActivate(byMouse, enterEditMode, False)
    End Function

    ''' <summary>
    ''' The mouse, edit mode and tab key flags are not used. The result is simply Activate's result.
    ''' </summary>
    Friend Overrides Function SetFocusAndActivate(ByVal byMouse As Boolean, ByVal enterEditMode As Boolean, ByVal byTabKey As Boolean) As Boolean
        If Me.Activate() Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns True when the requested state could not be reached and False on success. For the row
    ''' that is already active, the active cell is cleared. Otherwise the row is made active and
    ''' scrolled into view.
    ''' </summary>
    Public Function Activate() As Boolean
        If Me.Layout.ActiveRow Is Me Then

            Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)

            If Not grid Is Nothing Then
                grid.ActiveCell = Nothing
                If Not grid.ActiveCell Is Nothing Then
                    Return True
                End If
            End If

            Return False
        End If

        Me.Layout.Grid.ActiveRow = Me
        If Not Me.Layout.ActiveRow Is Me Then
            Return True
        End If

        Me.Layout.Grid.ActiveRowScrollRegion.ScrollRowIntoView(Me)

        Return False
    End Function

#End Region 'Activateable

#Region "Friends/Privates Methods"

    ''' <summary>
    ''' Sets the value of the data changed flag.
    ''' </summary>
    Friend Sub SetDataChanged(ByVal newValue As Boolean)
        ' Notification is sent only on a real change. A reset to False also clears the flag on
        ' every cell that exists.
        If newValue <> Me._dataChanged Then
            Me._dataChanged = newValue
            Me.NotifyPropChange(PropertyIds.DataChanged)
        End If

        ' When resetting the flag also reset it on the cells.
        '
        If Not newValue Then
            ' Reading Cells creates the collection if needed, but only cells that already exist
            ' are reset.
            Dim cellsColl As CellsCollection = Me.Cells

            If Not (cellsColl Is Nothing) Then
                Dim i As Integer = 0
                Do While i < cellsColl.Count
                    If cellsColl.HasCell(i) Then
                        cellsColl(i).SetDataChanged(newValue)
                    End If

                    i += 1
                Loop
            End If
        End If
    End Sub

    Private Function IUIElementProvider_GetBorderStyle(ByVal element As UIElement) As UIElementBorderStyle Implements IUIElementProvider.GetBorderStyle
        ' Row elements served by this provider draw no border of their own and report no border
        ' sides.
        Return UIElementBorderStyle.None
    End Function

    Private Function IUIElementProvider_GetBorderSides(ByVal element As UIElement) As Border3DSide Implements IUIElementProvider.GetBorderSides
        Return CType(0, Border3DSide)
    End Function

    Private Function IUIElementProvider_GetCursor(ByVal element As UIElement) As Cursor Implements IUIElementProvider.GetCursor
        ' The cursor is taken from the element's parent element.
        Return element.Parent.Cursor
    End Function

    Private Sub IUIElementProvider_InitElementAppearance(ByVal element As UIElement, ByRef appearanceData As AppearanceData, ByRef requestedProps As AppearancePropFlags) Implements IUIElementProvider.InitElementAppearance
    End Sub

    ''' <summary>
    ''' The column comes from the element's context. Text from GetCellText is formatted for the
    ''' column's mask display mode, and Nothing becomes an empty string, as does a missing column.
    ''' </summary>
    Private Function IUIElementTextProvider_GetText(ByVal element As DependentTextUIElement) As String Implements IUIElementTextProvider.GetText
        Dim column As UltraGridColumn = CType(element.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)
        Dim text As String = Nothing

        If Not column Is Nothing Then

            text = Me.GetCellText(column)

            ' Take into account the MaskDisplayMode property.
            ' 
            If text IsNot Nothing AndAlso column IsNot Nothing Then
                text = column.FormatWithMaskMode(text, column.MaskDisplayMode)
            End If

            If text Is Nothing Then
                text = String.Empty
            End If

            Return text
        End If

        Return String.Empty
    End Function

    Private Function IUIElementTextProvider_IsMultiLine(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsMultiLine
        Dim column As UltraGridColumn = CType(element.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)

        ' Elements without a column context are treated as multi-line, and WrapText gives the same
        ' answer.
        Return column Is Nothing OrElse column.IsCellMultiLine
    End Function

    Private Function IUIElementTextProvider_WrapText(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.WrapText
        Return CType(Me, IUIElementTextProvider).IsMultiLine(element)
    End Function

    Private Sub IUIElementTextProvider_GetTextPadding(ByVal element As DependentTextUIElement, ByRef padding As Size) Implements IUIElementTextProvider.GetTextPadding
    End Sub

    ''' <summary>
    ''' A pressed cell button shifts its text two pixels right and down so it looks pressed.
    ''' </summary>
    Private Sub IUIElementTextProvider_AdjustTextDisplayRect(ByVal element As DependentTextUIElement, ByRef displayRect As Rectangle) Implements IUIElementTextProvider.AdjustTextDisplayRect
        Dim column As UltraGridColumn = CType(element.GetContext(GetType(UltraGridColumn), True), UltraGridColumn)

        If Not column Is Nothing AndAlso ColumnStyle.Button = column.StyleResolved Then
            Dim button As CellButtonUIElement = CType(element.GetAncestor(GetType(CellButtonUIElement)), CellButtonUIElement)

            If Not button Is Nothing AndAlso button.IsPressed Then
                displayRect.Offset(2, 2)
            End If
        End If
    End Sub

    Private Function IUIElementTextProvider_IsVertical(ByVal element As DependentTextUIElement) As Boolean Implements IUIElementTextProvider.IsVertical
        Return False
    End Function

    Private Function IUIElementTextProvider_HotkeyPrefix( _
        ByVal element As DependentTextUIElement _
    ) As Drawing.Text.HotkeyPrefix Implements IUIElementTextProvider.HotkeyPrefix
        Return Drawing.Text.HotkeyPrefix.None
    End Function

    ''' <summary>
    ''' Finds the nearest row in the same band, or in any band with spanBands, under a neighbouring
    ''' parent. The search walks ancestor siblings that have such children, recursing upwards, and
    ''' returns the last child when going backwards or the first otherwise.
    ''' </summary>
    Friend Function GetCrossParentSibling(ByVal previous As Boolean, ByVal spanBands As Boolean) As UltraGridRow
        If Me.ParentRow Is Nothing Then
            Return Nothing
        End If

        Dim ancestor As UltraGridRow = Me.ParentRow
        Dim siblingRow As UltraGridRow = Nothing

        Do While Not ancestor Is Nothing

            siblingRow = ancestor.GetSiblingWithChildrenInBand(If(spanBands, Nothing, Me._band), previous)

            If Not siblingRow Is Nothing Then
                ancestor = siblingRow
                Exit Do
            End If

            siblingRow = ancestor.GetCrossParentSibling(previous, spanBands)
            ancestor = siblingRow

            If Not ancestor Is Nothing Then
                Dim childExists As Boolean = False

                childExists = ancestor.HasChild(If(spanBands, Nothing, Me._band))

                If childExists Then
                    Exit Do
                End If
            End If

        Loop

        If ancestor Is Nothing Then
            Return Nothing
        End If

        Return ancestor.GetChild(If(previous, ChildRow.Last, ChildRow.First), If(spanBands, Nothing, Me._band))
    End Function

    ''' <summary>
    ''' Walks siblings in one direction until one has children. With a child band that has a parent
    ''' band, only children in that band count and siblings stay within the collection. Otherwise
    ''' any child counts and siblings span bands. Returns Nothing at the end.
    ''' </summary>
    Friend Function GetSiblingWithChildrenInBand(ByVal childBand As UltraGridBand, ByVal previous As Boolean) As UltraGridRow
        Dim rowBase As UltraGridRow = Me
        Dim sib As SiblingRow = If(previous, SiblingRow.Previous, SiblingRow.Next)

        ' If the child band is in a card band then card band siblings are ignored.
        '
        Dim childBandColIndex As Integer = If(Not childBand Is Nothing AndAlso Not childBand.ParentBand Is Nothing, childBand.ParentColumn.Index, -1)

        Dim hasChildBand As Boolean = False

        Do While Not hasChildBand

            Dim rowSibling As UltraGridRow = Nothing

            rowSibling = rowBase.GetSibling(sib, childBandColIndex < 0)

            If rowSibling Is Nothing Then
                Return Nothing
            End If

            rowBase = rowSibling

            If childBandColIndex < 0 Then
                hasChildBand = rowBase.HasChild(False)
            Else
                hasChildBand = rowBase.HasChild(childBand)
            End If

        Loop

        Return rowBase
    End Function

    ''' <summary>
    ''' Puts back the saved original values of existing unbound cells. The originals are stored by
    ''' SaveOriginalValForUnboundCells after InitializeRow.
    ''' </summary>
    Friend Sub RestoreAllUnboundCells()
        If Not Me._cells Is Nothing Then
            For i As Integer = 0 To Me._cells.Count - 1
                If Not Me._cells(i) Is Nothing Then
                    Me._cells(i).RestoreUnboundData()
                End If
            Next
        End If
    End Sub

    Friend Sub SaveOriginalValForUnboundCells()
        If Not Me._cells Is Nothing Then
            For i As Integer = 0 To Me._cells.Count - 1
                If Not Me._cells(i) Is Nothing Then
                    Me._cells(i).SaveOriginalVal()
                End If
            Next
        End If
    End Sub

#End Region 'Friends/Privates Methods

#Region "ISelectionStrategy Related"

    ''' <summary>
    ''' This is an internal method which won't be executed at design-time.
    ''' </summary>
    Friend Overrides ReadOnly Property SelectionStrategyDefault() As ISelectionStrategy
        Get
            ' Rows use the band's row selection strategy by default.
            Return CType(Me.Band, ISelectionStrategyProvider).SelectionStrategyRow
        End Get
    End Property

    Friend Overrides Sub AddToCollection(ByVal selection As Selected)
        ' A missing selection is rejected before anything is added.
        If selection Is Nothing Then
            Throw New ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_237"))
        End If

        selection.Rows.InternalAdd(Me)
    End Sub

    Friend Overrides Sub RemoveFromCollection(ByVal selection As Selected)
        selection.Rows.Remove(Me)
    End Sub

    ' Selection is based on whether the band's selection strategy allows it.
    '
    Friend Function GetRowsForSelection(ByVal [select] As Boolean) As SelectedRowsCollection
        ' Builds the rows between the active row scroll region's pivot and this row in display
        ' order. A cell pivot stands for its row, and with no pivot the result is empty. When
        ' deselecting, the result is also empty.
        Dim rows As New SelectedRowsCollection()
        Dim pivotItem As GridItemBase = Me.Layout.Grid.ActiveRowScrollRegion.GetPivotItem()
        Dim row1 As UltraGridRow = TryCast(pivotItem, UltraGridRow)
        If row1 Is Nothing AndAlso pivotItem IsNot Nothing AndAlso GetType(UltraGridCell) Is pivotItem.GetType() Then
            row1 = CType(pivotItem, UltraGridCell).Row
        End If

        If row1 Is Nothing Then
            Return rows
        End If

        Dim i1 As Long = Me.OverallSelectionPosition
        Dim i2 As Long = row1.OverallSelectionPosition

        ' The walk direction comes from OverallSelectionPosition. Each visible row from the pivot
        ' towards this row is added, ending with this row, and the pivot is inserted at the front.
        If i1 <> i2 Then
            If [select] Then

                Dim dir As NavigateType
                If i1 > i2 Then
                    dir = NavigateType.Next
                Else
                    dir = NavigateType.Prev
                End If

                Dim row As UltraGridRow = Me.Layout.GetRelatedVisibleRow(row1, dir, False, True, True)

                Do While Not row Is Nothing
                    rows.InternalAdd(row)
                    If row Is Me Then
                        Exit Do
                    End If

                    row = Me.Layout.GetRelatedVisibleRow(row, dir, False, True, True)
                Loop

            End If
        End If

        If [select] Then
            rows.InternalInsert(0, row1)
        End If

        Return rows
    End Function

    ''' <summary>
    ''' Extends the selection from the pivot to this row. A missing or cell pivot is first replaced
    ''' by this row and the call repeats once. Without clearing, earlier rows outside the range and
    ''' the selected columns are kept.
    ''' </summary>
    Friend Overrides Sub CalcSelectionRange(ByRef newSelection As Selected, ByVal clearExistingSelection As Boolean, ByVal [select] As Boolean, ByVal initialSelection As Selected)
        Dim activeRowScrollRegionPivotItem As GridItemBase = Me.Layout.Grid.ActiveRowScrollRegion.GetPivotItem()

        ' If the pivot item is not a row, make this row the pivot item.
        '
        If activeRowScrollRegionPivotItem Is Nothing OrElse activeRowScrollRegionPivotItem.GetType() Is GetType(UltraGridCell) Then
            Me.Layout.Grid.ActiveRowScrollRegion.SetPivotItem(Me)
            Me.CalcSelectionRange(newSelection, clearExistingSelection, [select], initialSelection)
            Return
        End If

        Dim pvtItem As UltraGridRow = TryCast(activeRowScrollRegionPivotItem, UltraGridRow)

        Dim rows As SelectedRowsCollection = Me.GetRowsForSelection([select])
        Dim j As Integer = 0
        Do While j < rows.Count
            newSelection.Rows.InternalAdd(rows(j))
            j += 1
        Loop

        rows = Nothing

        ' After extending the selection, get rid of any rows from the initial
        ' selection that are outside the extended range.
        '
        If Not clearExistingSelection Then

            Dim i As Long
            Dim i1 As Long = Me.OverallSelectionPosition
            Dim i2 As Long = pvtItem.OverallSelectionPosition

            Dim row As UltraGridRow
            Dim grid As UltraGrid
            Dim header As ColumnHeader
            Dim ie As RowEnumerator = initialSelection.Rows.GetEnumerator()

            ' Scan the initial selection
            Do While ie.MoveNext()
                row = ie.Current
                i = row.OverallSelectionPosition

                ' Initial rows are kept only when they lie outside the range between this row and
                ' the pivot, whichever way round the two are ordered.
                If i1 > i2 Then
                    If i < i2 OrElse i > i1 Then
                        newSelection.Rows.InternalAdd(row)
                    End If
                ElseIf i < i1 OrElse i > i2 Then
                    newSelection.Rows.InternalAdd(row)
                End If
            Loop

            ' Also keep the existing column selection
            '
            grid = TryCast(Me.Layout.Grid, UltraGrid)
            ' Column selections already in the grid are carried into the new selection.
            If Not grid Is Nothing Then
                Dim col As ColumnHeaderEnumerator = grid.Selected.Columns.GetEnumerator()

                Do While col.MoveNext()
                    header = col.Current
                    newSelection.Columns.InternalAdd(header)
                Loop
            End If
        End If
    End Sub

    ''' <summary>
    ''' Records every currently selected row as the initial selection, which CalcSelectionRange
    ''' later compares against.
    ''' </summary>
    Friend Overrides Sub SetInitialSelection(ByVal currentSelection As Selected, ByVal initialSelection As Selected)
        If Not currentSelection.Rows Is Nothing Then

            Dim row As UltraGridRow
            Dim rowsEnum As RowEnumerator = currentSelection.Rows.GetEnumerator()

            Do While rowsEnum.MoveNext()
                row = rowsEnum.Current
                initialSelection.Rows.InternalAdd(row)
            Loop

        End If
    End Sub

#End Region

#Region "CopyRowPropertiesFrom Related"

    ' Copies the properties from the source row and applies them to this row.
    ' Properties that are not supported by this row are ignored.
    '
    Friend Sub CopyRowPropertiesFrom(ByVal source As UltraGridRow, ByVal rowProperties As RowPropertyCategories)

        ' Appearances are assigned through the property setters, so each new appearance is hooked
        ' for change notifications. Only appearances the source actually has are taken.
        If RowPropertyCategories.RowAppearance = (rowProperties And RowPropertyCategories.RowAppearance) Then

            If source.HasAppearance Then
                Me.Appearance = CType(CType(source.Appearance, AppearanceBase).Clone(), Appearance)
            End If

            If source.HasCellAppearance Then
                Me.CellAppearance = CType(CType(source.CellAppearance, AppearanceBase).Clone(), Appearance)
            End If

            If source.HasPreviewAppearance Then
                Me.PreviewAppearance = CType(CType(source.PreviewAppearance, AppearanceBase).Clone(), Appearance)
            End If

            If source.HasRowSelectorAppearance Then
                Me.RowSelectorAppearance = CType(CType(source.RowSelectorAppearance, AppearanceBase).Clone(), Appearance)
            End If

        End If

        ' Access the fields directly so property change notifications are not sent.
        '
        If RowPropertyCategories.IsExpanded = (RowPropertyCategories.IsExpanded And rowProperties) Then
            Me._expanded = source._expanded
        End If

        If RowPropertyCategories.IsHidden = (RowPropertyCategories.IsHidden And rowProperties) Then
            ' Hidden is read through the property, so the source's filters are evaluated first and
            ' a deleted source is copied as hidden.
            Me._hidden = source.Hidden
        End If

        If RowPropertyCategories.RowSpacing = (RowPropertyCategories.RowSpacing And rowProperties) Then
            Me._rowSpacingBefore = source._rowSpacingBefore
            Me._rowSpacingAfter = source._rowSpacingAfter
        End If

        If RowPropertyCategories.CellValue = (RowPropertyCategories.CellValue And rowProperties) _
                    AndAlso Me.GetType() Is GetType(UltraGridRow) _
                    AndAlso Not (source.Band Is Nothing) _
                    AndAlso Not (source.Band.Columns Is Nothing) Then

            ' Cell values are copied only into plain UltraGridRow instances, only for unbound
            ' columns the source already has cells for, and matched to this band by column key.
            Dim i As Integer = 0
            Do While i < source.Band.Columns.Count
                Dim column As UltraGridColumn = source.Band.Columns(i)

                If Not column Is Nothing AndAlso Not column.IsBound AndAlso source.HasCell(column) AndAlso Me.Band.Columns.Exists(column.Key) Then
                    Me.Cells(column.Key).Value = source.Cells(column).Value
                End If
                i += 1
            Loop
        End If

        If RowPropertyCategories.RowDescription = (RowPropertyCategories.RowDescription And rowProperties) Then
            Me._description = source._description
        End If
    End Sub

#End Region 'CopyRowPropertiesFrom Related

    ''' <summary>
    ''' Shared sample data for design mode, built on first use by GetSampleDataForType and kept for
    ''' all rows afterwards.
    ''' </summary>
    Private Shared sampleData As Hashtable = Nothing

End Class
