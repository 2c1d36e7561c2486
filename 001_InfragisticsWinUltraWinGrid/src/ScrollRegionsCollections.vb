Imports Infragistics.Shared

''' <summary>
''' Base of the layout's row and column scroll region collections.
''' </summary>
Public MustInherit Class ScrollRegionsCollectionBase
    Inherits SubObjectsCollectionBase

    ''' <summary>
    ''' May be Nothing; SetRegionMetrics and InitializeMetrics check for that before using it.
    ''' </summary>
    Private layoutValue As UltraGridLayout

    Friend Sub New(ByVal layout As UltraGridLayout)
        Me.layoutValue = layout
    End Sub

    Public ReadOnly Property Layout() As UltraGridLayout
        Get
            Return Me.layoutValue
        End Get
    End Property

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' The collection is read-only to outside code; regions are added only through the Friend
    ''' InternalAdd and InternalInsert.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Friend ReadOnly Property FirstVisibleRegion() As ScrollRegionBase
        Get
            Return Me.GetNextVisibleRegionBase(Nothing, False)
        End Get
    End Property

    Friend ReadOnly Property LastVisibleRegion() As ScrollRegionBase
        Get
            ' Searching from the end gives the last region that is not hidden.
            For i As Integer = Me.Count - 1 To 0 Step -1
                Dim region As ScrollRegionBase = CType(Me.GetItem(i), ScrollRegionBase)
                If Not region.Hidden Then Return region
            Next
            Return Nothing
        End Get
    End Property

    ' The first visible region after 'region' (after none: the first); with wrap, the search
    ' goes on from the start.
    Protected Function GetNextVisibleRegionBase(ByVal region As ScrollRegionBase, ByVal wrap As Boolean) As ScrollRegionBase
        Dim start As Integer = If(region Is Nothing, 0, Me.IndexOf(region) + 1)
        For i As Integer = start To Me.Count - 1
            Dim candidate As ScrollRegionBase = CType(Me.GetItem(i), ScrollRegionBase)
            If Not candidate.Hidden Then Return candidate
        Next
        ' Wrapping searches again from the start only when the first pass did not already begin
        ' there; with three regions and the last one passed in, the result is the first visible
        ' region, which may be the one passed in.
        If wrap AndAlso start > 0 Then Return Me.GetNextVisibleRegionBase(Nothing, False)
        Return Nothing
    End Function

    Friend Overloads Sub InternalAdd(ByVal region As ScrollRegionBase)
        ' The region is tied to this collection before it is stored.
        region.InitCollection(Me)
        MyBase.InternalAdd(region)
    End Sub

    Friend Overloads Sub InternalInsert(ByVal region As ScrollRegionBase, ByVal index As Integer)
        region.InitCollection(Me)
        ' The index is clamped into 0..Count: with two regions, -5 inserts at the front and 10
        ' appends.
        MyBase.InternalInsert(Math.Max(0, Math.Min(index, Me.Count)), region)
    End Sub

    Friend Function AreScrollbarsVisible(ByVal assumeOtherScrollbarsVisible As Boolean) As Boolean
        For i As Integer = 0 To Me.Count - 1
            Dim region As ScrollRegionBase = CType(Me.GetItem(i), ScrollRegionBase)
            If Not region.Hidden AndAlso region.WillScrollbarBeShown(assumeOtherScrollbarsVisible) Then Return True
        Next
        Return False
    End Function

    Friend Sub CheckIfSizeChanged()
        For i As Integer = 0 To Me.Count - 1
            CType(Me.GetItem(i), ScrollRegionBase).CheckIfSizeChanged()
        Next
    End Sub

    ' Lays the visible regions out along [origin, origin + extent): each keeps its extent,
    ' the last takes what is left; splitter bars sit between them.
    Friend Sub SetRegionMetrics(ByVal origin As Integer, ByVal extent As Integer)
        Dim last As ScrollRegionBase = Me.LastVisibleRegion
        ' Without a layout, no space is left for splitter bars.
        Dim splitterWidth As Integer = If(Me.layoutValue Is Nothing, 0, Me.layoutValue.SplitterBarWidth)
        Dim position As Integer = origin
        Dim endPosition As Integer = origin + extent
        ' With origin 0, extent 500, splitter 4 and visible extents 200, 150 and 100, the regions
        ' get 200 at 0 and 150 at 204; the last gets 500 - 358 = 142 at 358, its own stored extent
        ' being ignored.
        For i As Integer = 0 To Me.Count - 1
            Dim region As ScrollRegionBase = CType(Me.GetItem(i), ScrollRegionBase)
            If region.Hidden Then Continue For
            Dim regionExtent As Integer
            If region Is last Then
                regionExtent = endPosition - position
            Else
                ' A region that is not last is trimmed so that at least a splitter's width remains
                ' after it.
                regionExtent = Math.Min(region.Extent, endPosition - position - splitterWidth)
            End If
            regionExtent = Math.Max(0, regionExtent)
            region.SetOriginAndExtent(position, regionExtent)
            position += regionExtent + splitterWidth
        Next
    End Sub

End Class

''' <summary>
''' The layout's column scroll regions.
''' </summary>
Public Class ColScrollRegionsCollection
    Inherits ScrollRegionsCollectionBase

    Friend Sub New(ByVal layout As UltraGridLayout)
        MyBase.New(layout)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As ColScrollRegion
        Get
            Return CType(Me.GetItem(index), ColScrollRegion)
        End Get
    End Property

    Friend Function GetNextVisibleRegion(ByVal region As ColScrollRegion, ByVal wrap As Boolean) As ColScrollRegion
        Return CType(Me.GetNextVisibleRegionBase(region, wrap), ColScrollRegion)
    End Function

    ' The visible region whose horizontal span holds x.
    Friend Function GetRegionFromOrigin(ByVal x As Integer) As ColScrollRegion
        For i As Integer = 0 To Me.Count - 1
            Dim csr As ColScrollRegion = Me(i)
            ' A region's span is half-open: x equal to Origin + Extent belongs to the next region.
            If Not csr.Hidden AndAlso x >= csr.Origin AndAlso x < csr.Origin + csr.Extent Then Return csr
        Next
        Return Nothing
    End Function

    Friend Sub DirtyMetrics()
        Me.DirtyMetrics(True)
    End Sub

    ' Makes every region rebuild its visible headers (the header origins may have moved).
    Friend Sub DirtyMetrics(ByVal dirtyGridElement As Boolean)
        For i As Integer = 0 To Me.Count - 1
            ' Hidden regions are marked as well.
            Me(i).SetDestroyVisibleHeaders(True, False, dirtyGridElement)
        Next
    End Sub

    ' Recomputes the column metrics at once: the view style fits the columns, then every
    ' visible region rebuilds its header list.
    Friend Sub InitializeMetrics()
        If Me.Layout Is Nothing Then Return
        ' Column widths are fitted before any region rebuilds its headers, so the rebuilt headers
        ' use the new widths; hidden regions are skipped.
        Me.Layout.ViewStyleImpl.FitColumnsToWidth()
        For i As Integer = 0 To Me.Count - 1
            If Not Me(i).Hidden Then
                Me(i).SetDestroyVisibleHeaders(True, False, False)
                Me(i).RegenerateVisibleHeaders()
            End If
        Next
    End Sub

End Class

''' <summary>
''' The layout's row scroll regions.
''' </summary>
Public Class RowScrollRegionsCollection
    Inherits ScrollRegionsCollectionBase

    Friend Sub New(ByVal layout As UltraGridLayout)
        MyBase.New(layout)
    End Sub

    Default Public ReadOnly Property Item(ByVal index As Integer) As RowScrollRegion
        Get
            Return CType(Me.GetItem(index), RowScrollRegion)
        End Get
    End Property

    Friend Function GetNextVisibleRegion(ByVal region As RowScrollRegion, ByVal wrap As Boolean) As RowScrollRegion
        Return CType(Me.GetNextVisibleRegionBase(region, wrap), RowScrollRegion)
    End Function

    Friend ReadOnly Property AreCardsInView() As Boolean
        Get
            For i As Integer = 0 To Me.Count - 1
                If Not Me(i).Hidden AndAlso Me(i).AreCardsInView(False) Then Return True
            Next
            Return False
        End Get
    End Property

    Friend Sub DirtyAllVisibleRows()
        Me.DirtyAllVisibleRows(True)
    End Sub

    Friend Sub DirtyAllVisibleRows(ByVal invalidate As Boolean)
        For i As Integer = 0 To Me.Count - 1
            Me(i).SetDestroyVisibleRows(True)
            ' Every region is marked; a repaint is requested only for a display layout that has a
            ' grid.
            If invalidate AndAlso Me.Layout IsNot Nothing AndAlso Me.Layout.Grid IsNot Nothing AndAlso Me.Layout.IsDisplayLayout Then Me(i).Invalidate()
        Next
    End Sub

    Friend Sub OnRowDeleted(ByVal row As UltraGridRow)
        For i As Integer = 0 To Me.Count - 1
            ' Each region's first row is adjusted for the deleted row before its visible rows are
            ' marked for rebuilding.
            Me(i).AdjustFirstRow(row)
            Me(i).SetDestroyVisibleRows(True)
        Next
    End Sub

    ' Regions whose first row lies in 'rows' (or below it) start again from the top.
    Friend Sub ResetFirstRowIfDescendantOf(ByVal rows As RowsCollection)
        For i As Integer = 0 To Me.Count - 1
            Dim row As UltraGridRow = Me(i).FirstRow
            ' The walk climbs ancestor rows, so a first row nested any depth below a row of 'rows'
            ' also resets its region.
            Do While row IsNot Nothing
                If row.ParentCollection Is rows Then
                    Me(i).SetFirstRow(Nothing, False)
                    Me(i).SetDestroyVisibleRows(True)
                    Exit Do
                End If
                row = row.ParentRow
            Loop
        Next
    End Sub

End Class

''' <summary>
''' The rows shown in a row scroll region, top to bottom. Visible row objects are reused for
''' the same row when the list is rebuilt.
''' </summary>
Public Class VisibleRowsCollection
    Inherits SubObjectsCollectionBase

    Private rowScrollRegionValue As RowScrollRegion
    Private dirtyValue As Boolean = True
    ''' <summary>
    ''' Keyed by UltraGridRow, it holds visible rows kept from the last clear until a fill asks for
    ''' them again.
    ''' </summary>
    Private recycled As New Hashtable()

    Public Sub New(ByVal rowScrollRegion As RowScrollRegion)
        Me.rowScrollRegionValue = rowScrollRegion
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 30
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As VisibleRow
        Get
            Return CType(Me.GetItem(index), VisibleRow)
        End Get
    End Property

    Public ReadOnly Property LastRow() As VisibleRow
        Get
            If Me.Count < 1 Then Return Nothing
            Return Me(Me.Count - 1)
        End Get
    End Property

    Public Property Dirty() As Boolean
        Get
            Return Me.dirtyValue
        End Get
        Set(ByVal value As Boolean)
            Me.dirtyValue = value
        End Set
    End Property

    ' A visible row for 'row': the one it had before the last clear, else a new one.
    Friend Function GetVisibleRow(ByVal row As UltraGridRow) As VisibleRow
        Dim vr As VisibleRow = TryCast(Me.recycled(row), VisibleRow)
        If vr Is Nothing Then Return New VisibleRow(Me.rowScrollRegionValue)
        ' Once handed out, an entry leaves the table, so a row gets its old visible row back at
        ' most once.
        Me.recycled.Remove(row)
        Return vr
    End Function

    Friend Overloads Sub InternalAdd(ByVal vr As VisibleRow)
        MyBase.InternalAdd(vr)
    End Sub

    Friend Overloads Sub InternalRemove(ByVal vr As VisibleRow)
        ' A row is unhooked from its row's notifications before it leaves the collection.
        vr.UnhookFromRowNotifications()
        MyBase.InternalRemove(vr)
    End Sub

    ' Empties the list; its rows are kept for reuse by the next fill.
    Friend Shadows Sub InternalClear()
        ' Rows kept by the previous clear but never asked for again are unhooked and dropped
        ' first.
        For Each vrs As VisibleRow In Me.recycled.Values
            vrs.UnhookFromRowNotifications()
        Next
        Me.recycled.Clear()
        For i As Integer = 0 To Me.Count - 1
            Dim vr As VisibleRow = Me(i)
            ' Only rows that have a row and belong to this region are kept for reuse; others, such
            ' as those taken in by CopyFrom, are unhooked.
            If vr.Row IsNot Nothing AndAlso vr.RowScrollRegion Is Me.rowScrollRegionValue Then
                Me.recycled(vr.Row) = vr
            Else
                vr.UnhookFromRowNotifications()
            End If
        Next
        MyBase.InternalClear()
    End Sub

    Friend Sub CopyFrom(ByVal source As VisibleRowsCollection)
        Me.InternalClear()
        ' The source's VisibleRow objects themselves are added, together with its Dirty flag,
        ' after this collection's own rows have been kept for reuse.
        For i As Integer = 0 To source.Count - 1
            MyBase.InternalAdd(source(i))
        Next
        Me.dirtyValue = source.dirtyValue
    End Sub

End Class
