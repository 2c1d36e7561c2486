Imports System.Drawing
Imports Infragistics.Win

''' <summary>
''' Base of the grid's drag strategies.
''' </summary>
Friend Class DragStrategy

    Friend Sub New()
    End Sub

    ' Column headers of the items: headers as they are, columns by their header.
    Friend Shared Function ToColumnHeaderArray(ByVal items As Object()) As ColumnHeader()
        Dim headers As New ArrayList()
        If items IsNot Nothing Then
            For Each item As Object In items
                If TypeOf item Is ColumnHeader Then
                    headers.Add(item)
                ElseIf TypeOf item Is UltraGridColumn Then
                    headers.Add(CType(item, UltraGridColumn).Header)
                End If
            Next
        End If
        Return CType(headers.ToArray(GetType(ColumnHeader)), ColumnHeader())
    End Function

End Class

''' <summary>
''' Drags column headers (or a group, or a group-by button of the group-by box). Dropped on
''' another header of the band, the column takes that header's position; dropped on the
''' group-by box, the band is grouped by it; a group-by button dropped elsewhere ungroups.
''' </summary>
Friend Class DragStrategyColumn
    Inherits DragStrategy

    Private bandValue As UltraGridBand
    Private isDraggingGroupByButtonValue As Boolean
    Private draggedHeader As ColumnHeader = Nothing
    Private draggedGroupValue As UltraGridGroup = Nothing

    Friend Sub New(ByVal band As UltraGridBand, ByVal grid As UltraGrid, ByVal selection As Selected)
        Me.New(band, grid, selection, False)
    End Sub

    Friend Sub New(ByVal band As UltraGridBand, ByVal grid As UltraGrid, ByVal selection As Selected, ByVal isDraggingGroupByButton As Boolean)
        Me.bandValue = band
        Me.isDraggingGroupByButtonValue = isDraggingGroupByButton
    End Sub

    Friend ReadOnly Property IsDraggingGroupByButton() As Boolean
        Get
            Return Me.isDraggingGroupByButtonValue
        End Get
    End Property

    Friend Property DraggedGroup() As UltraGridGroup
        Get
            Return Me.draggedGroupValue
        End Get
        Set(ByVal value As UltraGridGroup)
            Me.draggedGroupValue = value
        End Set
    End Property

    ' Starts the drag on the header; it must belong to the strategy's band and be draggable.
    Friend Function BeginDrag(ByVal header As ColumnHeader) As Boolean
        If header Is Nothing OrElse header.Band IsNot Me.bandValue Then Return False
        If Not Me.isDraggingGroupByButtonValue AndAlso Not header.Draggable Then Return False
        Me.draggedHeader = header
        Return True
    End Function

    ' What lies under the point (client coordinates of the grid).
    Friend Function GetDropLocationInfo(ByVal point As Point) As DropLocationInfo
        Dim element As UIElement = Nothing
        Dim layoutElement As UIElement = Me.bandValue.Layout.GetUIElement(False)
        If layoutElement IsNot Nothing Then element = layoutElement.ElementFromPoint(point)
        Return New DropLocationInfo(element)
    End Function

    ' Completes the drag at the point; True when something changed.
    Friend Function Drop(ByVal point As Point) As Boolean
        If Me.draggedHeader Is Nothing Then Return False

        Dim info As DropLocationInfo = Me.GetDropLocationInfo(point)
        Dim column As UltraGridColumn = Me.draggedHeader.Column
        Dim sortedColumns As SortedColumnsCollection = Me.bandValue.SortedColumns

        If info.IsDropTargetGroupByBox Then
            If column.IsGroupByColumn OrElse Me.bandValue.AllowGroupByResolved = DefaultableBoolean.False Then Return False
            sortedColumns.Add(column, column.SortIndicator = SortIndicator.Descending, True)
            Return True
        End If

        If Me.isDraggingGroupByButtonValue Then
            If info.GridItem IsNot Nothing OrElse Not column.IsGroupByColumn Then Return False
            sortedColumns.Remove(column)
            Return True
        End If

        If Me.draggedGroupValue IsNot Nothing Then
            If info.IsDropTargetGroup AndAlso Me.draggedGroupValue.Header.IsValidDropArea(info, point) Then
                Me.draggedGroupValue.Header.VisiblePosition = info.GroupHeader.VisiblePosition
                Return True
            End If
            Return False
        End If

        If Not Me.draggedHeader.IsValidDropArea(info, point) Then Return False
        If info.IsDropTargetColumn AndAlso info.ColumnHeader IsNot Me.draggedHeader Then
            Me.draggedHeader.VisiblePosition = info.ColumnHeader.VisiblePosition
            Return True
        End If
        Return False
    End Function

End Class

''' <summary>
''' The drop target under a point of a drag.
''' </summary>
Friend Class DropLocationInfo

    Private element As UIElement

    Friend Sub New(ByVal element As UIElement)
        Me.element = element
    End Sub

    ' The header under the point, if any.
    Friend ReadOnly Property GridItem() As GridItemBase
        Get
            If Me.element Is Nothing Then Return Nothing
            Dim headerElement As HeaderUIElement = TryCast(Me.element, HeaderUIElement)
            If headerElement Is Nothing Then headerElement = TryCast(Me.element.GetAncestor(GetType(HeaderUIElement)), HeaderUIElement)
            If headerElement Is Nothing Then Return Nothing
            Return headerElement.Header
        End Get
    End Property

    Friend ReadOnly Property ColumnHeader() As ColumnHeader
        Get
            Return TryCast(Me.GridItem, ColumnHeader)
        End Get
    End Property

    Friend ReadOnly Property GroupHeader() As GroupHeader
        Get
            Return TryCast(Me.GridItem, GroupHeader)
        End Get
    End Property

    Friend ReadOnly Property IsDropTargetColumn() As Boolean
        Get
            Return Me.ColumnHeader IsNot Nothing
        End Get
    End Property

    Friend ReadOnly Property IsDropTargetGroup() As Boolean
        Get
            Return Me.GroupHeader IsNot Nothing
        End Get
    End Property

    ' A level of a group with no columns; groups here always fill their levels.
    Friend ReadOnly Property IsDropTargetEmptyLevel() As Boolean
        Get
            Dim group As GroupHeader = Me.GroupHeader
            Return group IsNot Nothing AndAlso group.Group.Columns.Count = 0
        End Get
    End Property

    Friend ReadOnly Property IsDropTargetGroupByBox() As Boolean
        Get
            If Me.element Is Nothing Then Return False
            Return TypeOf Me.element Is GroupByBoxUIElement OrElse Me.element.GetAncestor(GetType(GroupByBoxUIElement)) IsNot Nothing
        End Get
    End Property

End Class
