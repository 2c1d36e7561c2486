Imports Infragistics.Shared

''' <summary>
''' The sorted columns of a band, in sort order; group-by columns come first. The rows re-sort
''' (and re-group) lazily when they see a new sort version.
''' </summary>
Public Class SortedColumnsCollection
    Inherits SubObjectsCollectionBase

    Private bandValue As UltraGridBand
    Private sortVersionValue As Integer = 1
    Private lastGroupByColumns As New ArrayList()

    ' Set while the list is being rebuilt so the rows don't re-sort half way.
    Friend inProcessingNewSortedColumns As Boolean = False

    Friend Sub New(ByVal band As UltraGridBand)
        Me.bandValue = band
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 3
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
        Get
            Return CType(Me.GetItem(index), UltraGridColumn)
        End Get
    End Property

    Friend ReadOnly Property SortVersion() As Integer
        Get
            Return Me.sortVersionValue
        End Get
    End Property

    Friend Sub BumpSortVersion()
        Me.sortVersionValue += 1
    End Sub

    ' The last group-by column (group-by columns lead the list).
    Friend ReadOnly Property LastGroupByColumn() As UltraGridColumn
        Get
            Dim last As UltraGridColumn = Nothing
            For i As Integer = 0 To Me.Count - 1
                If Not Me(i).IsGroupByColumn Then Exit For
                last = Me(i)
            Next
            Return last
        End Get
    End Property

    Public Function Exists(ByVal key As String) As Boolean
        For i As Integer = 0 To Me.Count - 1
            If String.Compare(Me(i).Key, key, True) = 0 Then Return True
        Next
        Return False
    End Function

    Public Overloads Function IndexOf(ByVal column As UltraGridColumn) As Integer
        Return Me.List.IndexOf(column)
    End Function

    Friend Function GetColumnIndex(ByVal column As UltraGridColumn) As Integer
        Return Me.List.IndexOf(column)
    End Function

    ' Adds the column to the sort, after the columns of its kind (group-by columns before the
    ' others).
    Friend Overloads Sub InternalAdd(ByVal column As UltraGridColumn)
        If Me.List.Contains(column) Then Return
        Dim index As Integer = Me.Count
        If column.IsGroupByColumn Then
            index = 0
            Do While index < Me.Count AndAlso Me(index).IsGroupByColumn
                index += 1
            Loop
        End If
        MyBase.InternalInsert(index, column)
    End Sub

    Friend Overloads Sub InternalRemove(ByVal column As UltraGridColumn)
        If Me.List.Contains(column) Then MyBase.InternalRemove(column)
    End Sub

    ' Sorts (or groups) by the column through the band, so the sort events fire.
    Public Sub Add(ByVal column As UltraGridColumn, ByVal descending As Boolean, ByVal groupBy As Boolean)
        If groupBy Then
            If descending Then column.InternalSetSortIndicator(SortIndicator.Descending)
            column.SetGroupByColumnStatus(True)
        Else
            Me.bandValue.SetSortedColumn(column, If(descending, SortIndicator.Descending, SortIndicator.Ascending), True, False)
        End If
    End Sub

    ' Drops the column from the sort (a group-by column stops grouping).
    Public Sub Remove(ByVal column As UltraGridColumn)
        If column.IsGroupByColumn Then
            column.SetGroupByColumnStatus(False)
        Else
            Dim index As Integer = Me.IndexOf(column)
            If index >= 0 Then Me.Remove(index)
        End If
    End Sub

    Public Sub Remove(ByVal index As Integer)
        Dim column As UltraGridColumn = Me(index)
        MyBase.InternalRemove(index)
        column.InternalSetSortIndicator(SortIndicator.None)
        Me.BumpSortVersion()
        Me.OnSortChanged()
    End Sub

    ' The sort changed: the rows regroup when the group-by columns changed, and the row
    ' scroll regions rebuild their rows.
    Friend Sub OnSortChanged()
        Dim groupByColumns As New ArrayList()
        For i As Integer = 0 To Me.Count - 1
            If Me(i).IsGroupByColumn Then groupByColumns.Add(Me(i))
        Next

        Dim changed As Boolean = groupByColumns.Count <> Me.lastGroupByColumns.Count
        For i As Integer = 0 To groupByColumns.Count - 1
            If changed Then Exit For
            changed = groupByColumns(i) IsNot Me.lastGroupByColumns(i)
        Next
        Me.lastGroupByColumns = groupByColumns
        If changed Then Me.bandValue.BumpGroupByHierarchyVersion()

        Dim layout As UltraGridLayout = Me.bandValue.Layout
        If layout Is Nothing Then Return
        layout.RowScrollRegions.DirtyAllVisibleRows(False)
        layout.DirtyGridElement()
    End Sub

    ' A row of the band moved: the regions showing its collection rebuild their rows.
    Friend Sub OnSortChanged(ByVal row As UltraGridRow)
        Dim layout As UltraGridLayout = Me.bandValue.Layout
        If layout Is Nothing OrElse row Is Nothing Then Return

        Dim regions As RowScrollRegionsCollection = layout.RowScrollRegions
        For i As Integer = 0 To regions.Count - 1
            Dim rows As VisibleRowsCollection = regions(i).VisibleRows
            For j As Integer = 0 To rows.Count - 1
                If rows(j).Row IsNot Nothing AndAlso rows(j).Row.ParentCollection Is row.ParentCollection Then
                    regions(i).SetDestroyVisibleRows(True)
                    Exit For
                End If
            Next
        Next
    End Sub

End Class

''' <summary>
''' A row standing for the rows of a band that share a value of a group-by column. Its child
''' rows (data rows, or the group-by rows of the next group-by column) are in Rows.
''' </summary>
Public Class UltraGridGroupByRow
    Inherits UltraGridRow

    Private columnValue As UltraGridColumn
    Private valueValue As Object

    Friend Sub New(ByVal band As UltraGridBand, ByVal parentCollection As RowsCollection, ByVal column As UltraGridColumn, ByVal value As Object)
        MyBase.New(band, -1, parentCollection)
        Me.columnValue = column
        Me.valueValue = value
    End Sub

    Public ReadOnly Property Column() As UltraGridColumn
        Get
            Return Me.columnValue
        End Get
    End Property

    Public ReadOnly Property Value() As Object
        Get
            Return Me.valueValue
        End Get
    End Property

    ' The value a group-by evaluator chose for the group.
    Friend Sub InitializeCommonValue(ByVal value As Object)
        Me.valueValue = value
    End Sub

    ' One child band: the row's own band, holding the rows of the group.
    Public Overrides ReadOnly Property ChildBands() As ChildBandsCollection
        Get
            If Me._childBands Is Nothing Then
                Me._childBands = New ChildBandsCollection(Me)
                Me._childBands.InternalAdd(New UltraGridChildBand(Me._childBands, Me.Band))
            End If
            Return Me._childBands
        End Get
    End Property

    Public ReadOnly Property Rows() As RowsCollection
        Get
            Return Me.ChildBands(0).Rows
        End Get
    End Property

    Public Overrides ReadOnly Property IsExpandable() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property HasExpansionIndicator() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property IsCard() As Boolean
        Get
            Return False
        End Get
    End Property

    ' "Caption : value (n items)".
    Public Overrides Property Description() As String
        Get
            Dim valueText As String = If(Me.valueValue Is Nothing OrElse TypeOf Me.valueValue Is DBNull, String.Empty, Me.valueValue.ToString())
            Return String.Format("{0} : {1} ({2})", Me.columnValue.Header.Caption, valueText, Me.Rows.Count)
        End Get
        Set(ByVal value As String)
            MyBase.Description = value
        End Set
    End Property

    Friend Function DoesRowMatchGroup(ByVal row As UltraGridRow) As Boolean
        Return Me.DoesRowMatchGroup(row, True)
    End Function

    ' True when the row's value of the group-by column is the group's value; with
    ' checkParentGroups, the enclosing group-by rows must match too.
    Friend Function DoesRowMatchGroup(ByVal row As UltraGridRow, ByVal checkParentGroups As Boolean) As Boolean
        Dim rowValue As Object
        Dim evaluator As IGroupByEvaluator = Me.columnValue.GroupByEvaluator
        If evaluator IsNot Nothing Then
            rowValue = evaluator.GetGroupByValue(Me, row)
        Else
            rowValue = row.GetCellValue(Me.columnValue)
        End If

        If RowsCollection.DefaultCompare(Me.valueValue, rowValue) <> 0 Then Return False

        If checkParentGroups Then
            Dim parentGroup As UltraGridGroupByRow = TryCast(Me.ParentRow, UltraGridGroupByRow)
            If parentGroup IsNot Nothing Then Return parentGroup.DoesRowMatchGroup(row, True)
        End If
        Return True
    End Function

End Class
