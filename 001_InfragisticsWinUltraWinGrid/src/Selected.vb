Imports Infragistics.Shared

''' <summary>
''' The selected rows, cells and column headers of a grid. Also used as a scratch selection
''' while a selection range is worked out.
''' </summary>
Public Class Selected

    ''' <summary>
    ''' Each of the three collections stays Nothing until its property is first read, so a Selected
    ''' that only ever holds rows never creates the cell or column lists.
    ''' </summary>
    Private rowsValue As SelectedRowsCollection = Nothing
    Private cellsValue As SelectedCellsCollection = Nothing
    Private columnsValue As SelectedColsCollection = Nothing

    Public ReadOnly Property Rows() As SelectedRowsCollection
        Get
            ' The first read creates an empty collection, and every later read returns that same
            ' instance, so a caller can keep the reference and still see later changes.
            If Me.rowsValue Is Nothing Then Me.rowsValue = New SelectedRowsCollection()
            Return Me.rowsValue
        End Get
    End Property

    Public ReadOnly Property Cells() As SelectedCellsCollection
        Get
            ' This uses the same lazy creation as Rows.
            If Me.cellsValue Is Nothing Then Me.cellsValue = New SelectedCellsCollection()
            Return Me.cellsValue
        End Get
    End Property

    Public ReadOnly Property Columns() As SelectedColsCollection
        Get
            If Me.columnsValue Is Nothing Then Me.columnsValue = New SelectedColsCollection()
            Return Me.columnsValue
        End Get
    End Property

End Class

''' <summary>
''' Selected rows, in selection order; an item is held once.
''' </summary>
Public Class SelectedRowsCollection
    Inherits SubObjectsCollectionBase

    Public Sub New()
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 10
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            ' The collection reports itself as read-only. In the shown code, items enter only
            ' through the Friend InternalAdd and InternalInsert methods and leave through Remove
            ' or InternalClear.
            Return True
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridRow
        Get
            ' The cast throws an InvalidCastException if the slot holds something other than an
            ' UltraGridRow, but the add methods here store only rows.
            Return CType(Me.GetItem(index), UltraGridRow)
        End Get
    End Property

    Public Overloads Function Contains(ByVal row As UltraGridRow) As Boolean
        Return Me.List.Contains(row)
    End Function

    Friend Overloads Sub InternalAdd(ByVal row As UltraGridRow)
        ' Nothing and rows already held are ignored without error, so each row is held at most
        ' once, and adding a duplicate leaves it at its first position. Contains is a linear
        ' search, so adding n rows costs on the order of n² comparisons.
        If row IsNot Nothing AndAlso Not Me.List.Contains(row) Then MyBase.InternalAdd(row)
    End Sub

    Friend Overloads Sub InternalInsert(ByVal index As Integer, ByVal row As UltraGridRow)
        If row Is Nothing OrElse Me.List.Contains(row) Then Return
        ' The index is clamped into 0..Count, so a position out of range appends or prepends
        ' instead of failing. For example, with 3 rows, index 7 becomes 3 (append) and index -2
        ' becomes 0.
        MyBase.InternalInsert(Math.Max(0, Math.Min(index, Me.List.Count)), row)
    End Sub

    Friend Overloads Sub InternalClear()
        MyBase.InternalClear()
    End Sub

    Public Sub Remove(ByVal row As UltraGridRow)
        ' Removing a row that is not held does nothing and raises no error.
        If Me.List.Contains(row) Then MyBase.InternalRemove(row)
    End Sub

    Public Overloads Function GetEnumerator() As RowEnumerator
        ' The typed enumerator lets For Each yield UltraGridRow without casts.
        Return New RowEnumerator(Me)
    End Function

End Class

''' <summary>
''' Selected cells; an item is held once.
''' </summary>
Public Class SelectedCellsCollection
    Inherits SubObjectsCollectionBase

    Public Sub New()
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 10
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
        Get
            Return CType(Me.GetItem(index), UltraGridCell)
        End Get
    End Property

    Friend Overloads Sub InternalAdd(ByVal cell As UltraGridCell)
        ' Like the row version, this skips Nothing and duplicates, so each cell is held once and
        ' keeps its first position.
        If cell IsNot Nothing AndAlso Not Me.List.Contains(cell) Then MyBase.InternalAdd(cell)
    End Sub

    Friend Overloads Sub InternalAdd(ByVal cells As Object())
        If cells Is Nothing Then Return
        For Each cell As Object In cells
            ' TryCast turns any element that is not a cell into Nothing, and the single-cell
            ' overload then drops it. A mixed array therefore adds only its cells, and a Nothing
            ' array adds nothing.
            Me.InternalAdd(TryCast(cell, UltraGridCell))
        Next
    End Sub

    Friend Overloads Sub InternalAdd(ByVal cells As UltraGridCell())
        If cells Is Nothing Then Return
        For Each cell As UltraGridCell In cells
            ' Each element goes through the single-cell overload, so nulls are skipped, and so are
            ' duplicates within the array or already held. Cells keep the order of their first
            ' appearance.
            Me.InternalAdd(cell)
        Next
    End Sub

    Friend Overloads Sub InternalClear()
        MyBase.InternalClear()
    End Sub

    Public Sub Remove(ByVal cell As UltraGridCell)
        If Me.List.Contains(cell) Then MyBase.InternalRemove(cell)
    End Sub

    Public Overloads Function GetEnumerator() As CellEnumerator
        Return New CellEnumerator(Me)
    End Function

End Class

''' <summary>
''' Selected column headers; an item is held once.
''' </summary>
Public Class SelectedColsCollection
    Inherits SubObjectsCollectionBase

    Public Sub New()
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 10
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As ColumnHeader
        Get
            Return CType(Me.GetItem(index), ColumnHeader)
        End Get
    End Property

    Friend Overloads Sub InternalAdd(ByVal header As ColumnHeader)
        ' Nothing and headers already held are skipped, as in the other collections.
        If header IsNot Nothing AndAlso Not Me.List.Contains(header) Then MyBase.InternalAdd(header)
    End Sub

    Friend Overloads Sub InternalClear()
        MyBase.InternalClear()
    End Sub

    Public Sub Remove(ByVal header As ColumnHeader)
        ' Removing a header that is not held does nothing.
        If Me.List.Contains(header) Then MyBase.InternalRemove(header)
    End Sub

    Public Overloads Function GetEnumerator() As ColumnHeaderEnumerator
        Return New ColumnHeaderEnumerator(Me)
    End Function

End Class

''' <summary>
''' Enumerates column headers.
''' </summary>
Public Class ColumnHeaderEnumerator
    Inherits DisposableObjectEnumeratorBase

    Public Sub New(ByVal headers As SelectedColsCollection)
        MyBase.New(headers)
    End Sub

    Public Overloads ReadOnly Property Current() As ColumnHeader
        Get
            ' The cast throws if the enumerated collection yields anything other than a
            ' ColumnHeader.
            Return CType(MyBase.Current, ColumnHeader)
        End Get
    End Property

End Class
