Imports Infragistics.Shared

''' <summary>
''' The row filters of a band (or of one rows collection): one ColumnFilter per column, made
''' when first asked for. A row passes when it passes every column's filter. Changes are
''' passed on as a property change of this collection.
''' </summary>
Public Class ColumnFiltersCollection
    Inherits SubObjectsCollectionBase

    Public Shared ReadOnly Property FILTER_ALL() As String
        Get
            Return "(All)"
        End Get
    End Property

    Public Shared ReadOnly Property FILTER_CUSTOM() As String
        Get
            Return "(Custom)"
        End Get
    End Property

    Public Shared ReadOnly Property FILTER_BLANKS() As String
        Get
            Return "(Blanks)"
        End Get
    End Property

    Public Shared ReadOnly Property FILTER_NONBLANKS() As String
        Get
            Return "(NonBlanks)"
        End Get
    End Property

    Friend Sub New(ByVal band As UltraGridBand)
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 4
        End Get
    End Property

    ''' <summary>
    ''' Filters enter only through the Item getter on first lookup, by InternalAdd, so callers
    ''' cannot add or remove them directly.
    ''' </summary>
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    ' The column's filter, made on first use.
    Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As ColumnFilter
        Get
            ' Asking for a column's filter creates and keeps one, even if no condition is ever
            ' added. Such an empty filter passes every row and does not count as active.
            Dim filter As ColumnFilter = Me.Find(column)
            If filter Is Nothing Then
                filter = New ColumnFilter(column)
                ' Hooked so that a change inside the new filter reaches OnSubObjectPropChanged
                ' below and is passed on.
                AddHandler filter.SubObjectPropChanged, Me.SubObjectPropChangeHandler
                MyBase.InternalAdd(filter)
            End If
            Return filter
        End Get
    End Property

    Private Function Find(ByVal column As UltraGridColumn) As ColumnFilter
        For i As Integer = 0 To Me.Count - 1
            Dim filter As ColumnFilter = CType(Me.GetItem(i), ColumnFilter)
            ' Matching is by object reference, not by key, so a different column object with the
            ' same key gets a filter of its own.
            If filter.Column Is column Then Return filter
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Unlike Item, this only looks and never creates a filter.
    ''' </summary>
    Friend Function HasColumnFilter(ByVal column As UltraGridColumn) As Boolean
        Return Me.Find(column) IsNot Nothing
    End Function

    Friend ReadOnly Property IsAnyColumnFilterActive() As Boolean
        Get
            For i As Integer = 0 To Me.Count - 1
                ' Active means at least one filter holds a condition; with no filters at all the
                ' answer is False.
                If CType(Me.GetItem(i), ColumnFilter).HasFilterConditions Then Return True
            Next
            Return False
        End Get
    End Property

    Friend Function DoesRowPassFilters(ByVal row As UltraGridRow) As Boolean
        For i As Integer = 0 To Me.Count - 1
            ' Column filters are joined by And: the first failing filter decides. With no filters,
            ' every row passes.
            If Not CType(Me.GetItem(i), ColumnFilter).DoesRowPassFilter(row) Then Return False
        Next
        Return True
    End Function

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' The inner change goes on as the trigger of a Value change of this collection, so
        ' listeners see one notification per condition change.
        Me.NotifyPropChange(PropertyIds.Value, propChange)
    End Sub

End Class

''' <summary>
''' The filter conditions of one column, joined by And or Or.
''' </summary>
Public Class ColumnFilter
    Inherits SubObjectBase

    Private columnValue As UltraGridColumn
    ''' <summary>
    ''' Stays Nothing until FilterConditions is first read, so HasFilterConditions and
    ''' DoesRowPassFilter can answer without creating it.
    ''' </summary>
    Private conditionsValue As FilterConditionsCollection = Nothing
    Private logicalOperatorValue As FilterLogicalOperator = FilterLogicalOperator.And

    Friend Sub New(ByVal column As UltraGridColumn)
        Me.columnValue = column
    End Sub

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.columnValue
        End Get
    End Property

    Public ReadOnly Property FilterConditions() As FilterConditionsCollection
        Get
            If Me.conditionsValue Is Nothing Then
                ' Created and hooked once; later reads return the same collection, so the handler
                ' is never added twice.
                Me.conditionsValue = New FilterConditionsCollection(Me)
                AddHandler Me.conditionsValue.SubObjectPropChanged, Me.SubObjectPropChangeHandler
            End If
            Return Me.conditionsValue
        End Get
    End Property

    Friend ReadOnly Property HasFilterConditions() As Boolean
        Get
            Return Me.conditionsValue IsNot Nothing AndAlso Me.conditionsValue.Count > 0
        End Get
    End Property

    Public Property LogicalOperator() As FilterLogicalOperator
        Get
            Return Me.logicalOperatorValue
        End Get
        Set(ByVal value As FilterLogicalOperator)
            ' Setting the same operator again raises no notification.
            If value <> Me.logicalOperatorValue Then
                Me.logicalOperatorValue = value
                Me.NotifyPropChange(PropertyIds.ComparisionOperator)
            End If
        End Set
    End Property

    Public Sub ClearFilterConditions()
        ' When no conditions were ever added, nothing is cleared and no Remove change is raised.
        If Me.HasFilterConditions Then Me.conditionsValue.Clear()
    End Sub

    Friend Function DoesRowPassFilter(ByVal row As UltraGridRow) As Boolean
        ' A filter with no conditions passes every row, whichever operator is set.
        If Not Me.HasFilterConditions Then Return True

        ' Example with condition results True, False, True: And returns False at the second, and
        ' Or returns True at the first. Reaching the end means all passed under And (True) or none
        ' passed under Or (False), which is why isAnd is returned.
        Dim isAnd As Boolean = Me.logicalOperatorValue = FilterLogicalOperator.And
        For i As Integer = 0 To Me.conditionsValue.Count - 1
            Dim passes As Boolean = Me.conditionsValue(i).DoesRowPassCondition(row)
            If isAnd AndAlso Not passes Then Return False
            If Not isAnd AndAlso passes Then Return True
        Next
        Return isAnd
    End Function

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        Me.NotifyPropChange(PropertyIds.Value, propChange)
    End Sub

End Class

''' <summary>
''' The conditions of a column filter.
''' </summary>
Public Class FilterConditionsCollection
    Inherits SubObjectsCollectionBase

    Private columnFilterValue As ColumnFilter

    Friend Sub New(ByVal columnFilter As ColumnFilter)
        Me.columnFilterValue = columnFilter
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 3
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.columnFilterValue.Column
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As FilterCondition
        Get
            Return CType(Me.GetItem(index), FilterCondition)
        End Get
    End Property

    Public Function Add(ByVal comparisionOperator As FilterComparisionOperator, ByVal compareValue As Object) As FilterCondition
        ' The condition is hooked before it is added, so its later changes reach this collection;
        ' the add itself is then reported as a CompareValue change.
        Dim condition As New FilterCondition(Me, comparisionOperator, compareValue)
        AddHandler condition.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        MyBase.InternalAdd(condition)
        Me.NotifyPropChange(PropertyIds.CompareValue)
        Return condition
    End Function

    Public Sub Clear()
        For i As Integer = 0 To Me.Count - 1
            ' Handlers are removed first so removed conditions no longer raise changes into this
            ' collection. Remove is reported even when the list was already empty.
            RemoveHandler Me(i).SubObjectPropChanged, Me.SubObjectPropChangeHandler
        Next
        MyBase.InternalClear()
        Me.NotifyPropChange(PropertyIds.Remove)
    End Sub

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        Me.NotifyPropChange(PropertyIds.CompareValue, propChange)
    End Sub

End Class
