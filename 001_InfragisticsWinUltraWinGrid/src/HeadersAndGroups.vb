Imports System.Drawing
Imports Infragistics.Shared
Imports Infragistics.Win

''' <summary>
''' An ordered list of headers (a band's ordered headers, a region's exclusive headers, a
''' selection range).
''' </summary>
Public Class HeadersCollection
    Inherits SubObjectsCollectionBase

    ''' <summary>
    ''' Capacity handed to the base collection, never below 1.
    ''' </summary>
    Private initialCapacityValue As Integer

    Friend Sub New()
        Me.New(10)
    End Sub

    Friend Sub New(ByVal initialCapacity As Integer)
        ' Clamped so that 0 or a negative request becomes 1.
        Me.initialCapacityValue = Math.Max(1, initialCapacity)
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return Me.initialCapacityValue
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            ' Read-only to callers. Contents change only through the Friend InternalAdd and
            ' InternalClear.
            Return True
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As HeaderBase
        Get
            Return CType(Me.GetItem(index), HeaderBase)
        End Get
    End Property

    ' The first column header that is not hidden.
    Public ReadOnly Property FirstVisibleHeader() As ColumnHeader
        Get
            ' Scans in list order. TryCast skips headers that are not column headers, such as
            ' group headers. Returns Nothing when every column header is hidden or none exists.
            For i As Integer = 0 To Me.Count - 1
                Dim header As ColumnHeader = TryCast(Me(i), ColumnHeader)
                If header IsNot Nothing AndAlso Not header.Hidden Then Return header
            Next
            Return Nothing
        End Get
    End Property

    Public Overloads Function IndexOf(ByVal header As HeaderBase) As Integer
        ' Returns -1 when the header is not in the list.
        Return Me.List.IndexOf(header)
    End Function

    Friend Overloads Sub InternalAdd(ByVal header As HeaderBase)
        MyBase.InternalAdd(header)
    End Sub

    Friend Overloads Sub InternalClear()
        MyBase.InternalClear()
    End Sub

    ''' <summary>
    ''' A typed enumerator, so For Each over the collection yields HeaderBase items.
    ''' </summary>
    Public Overloads Function GetEnumerator() As HeaderEnumerator
        Return New HeaderEnumerator(Me)
    End Function

    Public Class HeaderEnumerator
        Inherits DisposableObjectEnumeratorBase

        Public Sub New(ByVal headers As HeadersCollection)
            MyBase.New(headers)
        End Sub

        Public Overloads ReadOnly Property Current() As HeaderBase
            Get
                Return CType(MyBase.Current, HeaderBase)
            End Get
        End Property

    End Class

End Class

''' <summary>
''' The groups of a band.
''' </summary>
Public Class GroupsCollection
    Inherits KeyedSubObjectsCollectionBase

    Friend Sub New()
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 4
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return True
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridGroup
        Get
            Return CType(Me.GetItem(index), UltraGridGroup)
        End Get
    End Property

    ''' <summary>
    ''' Linear search by internal ID rather than key. With duplicate IDs the first match wins, and
    ''' Nothing comes back when none matches.
    ''' </summary>
    Friend Function GetGroupFromInternalID(ByVal id As Integer) As UltraGridGroup
        For i As Integer = 0 To Me.Count - 1
            If Me(i).InternalID = id Then Return Me(i)
        Next
        Return Nothing
    End Function

End Class

''' <summary>
''' A group of columns under one group header. Its columns sit in levels; a level is as wide as
''' the group, its last column taking what its other columns leave.
''' </summary>
Public Class UltraGridGroup
    Inherits KeyedSubObjectBase

    Private bandValue As UltraGridBand
    Private columnsValue As GroupColumnsCollection = Nothing
    Private headerValue As GroupHeader = Nothing
    Private hiddenValue As Boolean = False
    Private internalIDValue As Integer = 0

    Friend Sub New(ByVal band As UltraGridBand, ByVal key As String)
        MyBase.New(key)
        Me.bandValue = band
    End Sub

    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.bandValue
        End Get
    End Property

    Friend Property InternalID() As Integer
        Get
            Return Me.internalIDValue
        End Get
        Set(ByVal value As Integer)
            Me.internalIDValue = value
        End Set
    End Property

    Public ReadOnly Property Columns() As GroupColumnsCollection
        Get
            ' Created lazily on first access; later calls return the same instance.
            If Me.columnsValue Is Nothing Then Me.columnsValue = New GroupColumnsCollection(Me)
            Return Me.columnsValue
        End Get
    End Property

    Public ReadOnly Property Header() As HeaderBase
        Get
            ' Lazily created like Columns, so Header and FirstItem never see Nothing.
            If Me.headerValue Is Nothing Then Me.headerValue = New GroupHeader(Me)
            Return Me.headerValue
        End Get
    End Property

    Public Property Hidden() As Boolean
        Get
            Return Me.hiddenValue
        End Get
        Set(ByVal value As Boolean)
            ' Notifies Hidden only on an actual change.
            If value <> Me.hiddenValue Then
                Me.hiddenValue = value
                Me.NotifyPropChange(PropertyIds.Hidden)
            End If
        End Set
    End Property

    Friend ReadOnly Property FirstItem() As Boolean
        Get
            Return Me.Header.FirstItem
        End Get
    End Property

    ' Width of the widest level of shown columns.
    Friend ReadOnly Property Width() As Integer
        Get
            ' Keeps a running total per level, keyed by Level. A level not yet seen reads back as
            ' Nothing, which the If turns into 0. Hidden columns add nothing. For example, level 0
            ' with widths 50 and 70 gives 120, and level 1 with 100 gives 100, so Width is 120.
            ' With no shown columns it is 0.
            Dim levelWidths As New Hashtable()
            Dim widest As Integer = 0
            For i As Integer = 0 To Me.Columns.Count - 1
                Dim column As UltraGridColumn = Me.Columns(i)
                If column.Hidden Then Continue For
                Dim levelWidth As Integer = CInt(If(levelWidths(column.Level), 0)) + column.GetActualWidth(False)
                levelWidths(column.Level) = levelWidth
                widest = Math.Max(widest, levelWidth)
            Next
            Return widest
        End Get
    End Property

    ' The group's width with the band's row selector when the group comes first.
    Friend ReadOnly Property OverallWidth() As Integer
        Get
            ' Only the group that comes first carries the band's row selector extent.
            ' GetActualWidth and the column ranges use Width without it.
            Return Me.Width + If(Me.FirstItem, Me.bandValue.RowSelectorExtent, 0)
        End Get
    End Property

    ' Sets each shown column's origin within its level and marks the first and last column of
    ' each level; notify raises a width change on the group.
    Friend Sub AdjustAllColumnWidths(ByVal recalculateOrigins As Boolean, ByVal notify As Boolean, ByVal byMouse As Boolean, ByVal proportional As Boolean, ByVal keepGroupWidth As Boolean, ByVal column As UltraGridColumn)
        ' Origins accumulate per level in list order. For level 0 with widths 50 and 70, the
        ' origins are 0 and 50. A column is first in its level when its level has no entry yet.
        ' lastInLevel is overwritten each time, so it ends holding each level's final shown
        ' column.
        If recalculateOrigins Then
            Dim origins As New Hashtable()
            Dim lastInLevel As New Hashtable()
            For i As Integer = 0 To Me.Columns.Count - 1
                Dim col As UltraGridColumn = Me.Columns(i)
                If col.Hidden Then Continue For
                Dim origin As Integer = CInt(If(origins(col.Level), 0))
                col.RelativeOrigin = origin
                col.FirstItemInLevel = Not origins.ContainsKey(col.Level)
                ' Cleared for every shown column first, so that only the columns found by the
                ' second loop end up marked last.
                col.LastItemInLevel = False
                origins(col.Level) = origin + col.GetActualWidth(False)
                lastInLevel(col.Level) = col
            Next
            For Each col As UltraGridColumn In lastInLevel.Values
                col.LastItemInLevel = True
            Next
        End If

        ' Callers inside GroupColumnsCollection pass False, so reordering columns recomputes
        ' origins without raising Width.
        If notify Then Me.NotifyPropChange(PropertyIds.Width)
    End Sub

    ' The header rect of the group, at the fixed headers' origin.
    Friend Sub CalculateHeaderRect(ByRef rect As Rectangle, ByRef fixedHeadersRect As Rectangle)
        ' Only the fixed rect's X and Y are used. Width is OverallWidth and height is the band's
        ' group header height.
        rect = New Rectangle(fixedHeadersRect.X, fixedHeadersRect.Y, Me.OverallWidth, Me.bandValue.GroupHeaderHeight)
    End Sub

    ' A column may shrink to its minimum; it may grow to its maximum, and the last column of a
    ' level only to the group's edge unless the group grows with it.
    Friend Sub GetColumnWidthRange(ByVal byMouse As Boolean, ByVal adjustGroupWidthAlso As Boolean, ByVal column As UltraGridColumn, ByRef minimumWidth As Integer, ByRef maximumWidth As Integer)
        ' A maximum of 0 or less means unbounded. For example, a group width of 200 and a last
        ' column at origin 120 leave room 80. A maximum of 0 or 150 becomes 80, and a maximum of
        ' 60 stays 60. If the minimum is 100, Math.Max raises the cap to 100. RelativeOrigin comes
        ' from the last AdjustAllColumnWidths run.
        minimumWidth = column.MinWidthActual
        maximumWidth = column.MaxWidthActual
        If Not adjustGroupWidthAlso AndAlso column.LastItemInLevel Then
            Dim room As Integer = Me.Width - column.RelativeOrigin
            If maximumWidth <= 0 OrElse room < maximumWidth Then maximumWidth = Math.Max(minimumWidth, room)
        End If
    End Sub

    Public Sub ResolveAppearance(ByRef appData As AppearanceData, ByRef context As ResolveAppearanceContext)
        ' The group has no appearance of its own here and resolves through its band.
        Me.bandValue.ResolveAppearance(appData, context)
    End Sub

End Class

''' <summary>
''' The columns of a group, in visible order.
''' </summary>
Public Class GroupColumnsCollection
    Inherits SubObjectsCollectionBase

    Private groupValue As UltraGridGroup

    Friend Sub New(ByVal group As UltraGridGroup)
        Me.groupValue = group
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 5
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

    Public Overloads Function IndexOf(ByVal column As UltraGridColumn) As Integer
        Return Me.List.IndexOf(column)
    End Function

    ''' <summary>
    ''' Scans from the front for the first column that is neither hidden nor has a disabled header.
    ''' Returns Nothing if there is none.
    ''' </summary>
    Friend ReadOnly Property FirstSelectableColumn() As UltraGridColumn
        Get
            For i As Integer = 0 To Me.Count - 1
                If Not Me(i).Hidden AndAlso Not Me(i).Header.IsDisabled Then Return Me(i)
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same test as FirstSelectableColumn, scanning from the back.
    ''' </summary>
    Friend ReadOnly Property LastSelectableColumn() As UltraGridColumn
        Get
            For i As Integer = Me.Count - 1 To 0 Step -1
                If Not Me(i).Hidden AndAlso Not Me(i).Header.IsDisabled Then Return Me(i)
            Next
            Return Nothing
        End Get
    End Property

    ' Position of the column among the columns of its level.
    Friend Sub GetVisiblePosition(ByVal column As UltraGridColumn, ByRef position As Integer)
        ' Counts the earlier list entries that share the column's level, hidden ones included. For
        ' example, with levels [0,1,0,column at level 0] the position is 2. The result stays -1
        ' when the column is not in the collection.
        position = -1
        Dim levelPosition As Integer = 0
        For i As Integer = 0 To Me.Count - 1
            If Me(i) Is column Then
                position = levelPosition
                Return
            End If
            If Me(i).Level = column.Level Then levelPosition += 1
        Next
    End Sub

    ' Adds the column at a position of a level.
    Friend Overloads Sub InternalAdd(ByVal column As UltraGridColumn, ByVal visiblePos As Integer, ByVal level As Integer)
        ' Removing the column first prevents a duplicate entry and keeps its old slot from
        ' shifting the index computed for the target level.
        If Me.List.Contains(column) Then Me.List.Remove(column)
        column.InternalSetLevel(level, False)
        MyBase.InternalInsert(Me.GetListIndex(level, visiblePos), column)
        Me.groupValue.AdjustAllColumnWidths(True, False, False, False, False, column)
    End Sub

    Friend Overloads Sub InternalRemove(ByVal column As UltraGridColumn)
        ' Nothing happens, and origins are not recomputed, when the column is absent.
        If Me.List.Contains(column) Then
            MyBase.InternalRemove(column)
            Me.groupValue.AdjustAllColumnWidths(True, False, False, False, False, Nothing)
        End If
    End Sub

    Friend Sub SetLevel(ByVal column As UltraGridColumn, ByVal level As Short, ByRef levelChanged As Boolean)
        levelChanged = column.Level <> level
        ' Nothing is moved when the level is unchanged. Otherwise Integer.MaxValue places the
        ' column after the last existing column of its new level.
        If Not levelChanged Then Return
        Me.List.Remove(column)
        column.InternalSetLevel(level, False)
        MyBase.InternalInsert(Me.GetListIndex(level, Integer.MaxValue), column)
        Me.groupValue.AdjustAllColumnWidths(True, False, False, False, False, column)
    End Sub

    Friend Sub SetVisiblePosition(ByVal column As UltraGridColumn, ByVal visiblePos As Short, ByRef posChanged As Boolean)
        Dim current As Integer
        Me.GetVisiblePosition(column, current)
        posChanged = current <> visiblePos
        ' Only a change of position within the column's current level moves it. Its level is left
        ' as is.
        If Not posChanged Then Return
        Me.List.Remove(column)
        MyBase.InternalInsert(Me.GetListIndex(column.Level, visiblePos), column)
        Me.groupValue.AdjustAllColumnWidths(True, False, False, False, False, column)
    End Sub

    Friend Sub Swap(ByVal column1 As UltraGridColumn, ByVal column2 As UltraGridColumn)
        Dim index1 As Integer = Me.IndexOf(column1)
        Dim index2 As Integer = Me.IndexOf(column2)
        ' Does nothing unless both columns belong to this group.
        If index1 < 0 OrElse index2 < 0 Then Return

        Dim level1 As Integer = column1.Level
        column1.InternalSetLevel(column2.Level, False)
        column2.InternalSetLevel(level1, False)
        ' Each column takes the other's list slot and level, so the two fully trade places, across
        ' levels too.
        Me.List(index1) = column2
        Me.List(index2) = column1
        Me.groupValue.AdjustAllColumnWidths(True, False, False, False, False, column1)
    End Sub

    ' The list index for the visiblePos-th place of a level (after its last column when
    ' past the end).
    Private Function GetListIndex(ByVal level As Integer, ByVal visiblePos As Integer) As Integer
        ' Returns the list index of the visiblePos-th column of the level. Otherwise it returns
        ' the slot after the last column of that level or of any lower level, and Count when
        ' neither exists. For levels [0,0,1,1], level 1 position 1 gives 3, and position 5 gives
        ' 4. For [0,0,2], level 1 position 0 gives 2, which lands before the level 2 column.
        Dim levelPosition As Integer = 0
        Dim afterLevel As Integer = -1
        For i As Integer = 0 To Me.Count - 1
            If Me(i).Level = level Then
                If levelPosition = visiblePos Then Return i
                levelPosition += 1
                afterLevel = i + 1
            ElseIf Me(i).Level < level Then
                afterLevel = Math.Max(afterLevel, i + 1)
            End If
        Next
        Return If(afterLevel < 0, Me.Count, afterLevel)
    End Function

End Class

''' <summary>
''' The header of a group.
''' </summary>
Public Class GroupHeader
    Inherits HeaderBase

    Private groupValue As UltraGridGroup

    Friend Sub New(ByVal group As UltraGridGroup)
        Me.groupValue = group
    End Sub

    Public Overrides ReadOnly Property Group() As UltraGridGroup
        Get
            Return Me.groupValue
        End Get
    End Property

    Public Overrides ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.groupValue.Band
        End Get
    End Property

    Friend Overrides ReadOnly Property IsGroup() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' A group header is hidden exactly when its group is.
    ''' </summary>
    Friend Overrides ReadOnly Property Hidden() As Boolean
        Get
            Return Me.groupValue.Hidden
        End Get
    End Property

    Friend Overrides ReadOnly Property DefaultHeaderCaption() As String
        Get
            Return Me.groupValue.Key
        End Get
    End Property

    Friend Overrides ReadOnly Property Extent() As Integer
        Get
            ' A hidden group takes no space. Otherwise the extent includes the row selector when
            ' the group comes first.
            If Me.Hidden Then Return 0
            Return Me.groupValue.OverallWidth
        End Get
    End Property

    Public Overrides ReadOnly Property Height() As Integer
        Get
            Return Me.Band.GroupHeaderHeight
        End Get
    End Property

    Friend Overrides Function GetActualWidth(ByVal ignoreDraggingWidth As Boolean) As Integer
        ' Plain group width, without the row selector that Extent adds.
        Return Me.groupValue.Width
    End Function

    Protected Friend Overrides ReadOnly Property Draggable() As Boolean
        Get
            Return Not Me.IsDisabled
        End Get
    End Property

    ' A group may be dropped on another group of its band.
    Friend Overrides Function IsValidDropArea(ByVal dropLocationInfo As DropLocationInfo, ByVal point As Point) As Boolean
        ' Valid only over a different group header of the same band, and only when the band allows
        ' column moving.
        If dropLocationInfo Is Nothing OrElse Not dropLocationInfo.IsDropTargetGroup Then Return False
        Dim target As GroupHeader = dropLocationInfo.GroupHeader
        Return target IsNot Nothing AndAlso target IsNot Me AndAlso target.Band Is Me.Band AndAlso Me.Band.AllowColMovingResolved <> AllowColMoving.NotAllowed
    End Function

    ' Starts dragging the group without selecting it.
    Friend Function StartDragNoSelection() As Boolean
        ' Requires an UltraGrid, an enabled header and at least one selectable column.
        Dim grid As UltraGrid = TryCast(Me.Band.Layout.Grid, UltraGrid)
        If grid Is Nothing OrElse Me.IsDisabled OrElse Me.groupValue.Columns.Count = 0 Then Return False

        Dim firstColumn As UltraGridColumn = Me.groupValue.Columns.FirstSelectableColumn
        If firstColumn Is Nothing Then Return False

        ' The drag starts through a column drag strategy on the first selectable column's header,
        ' and DraggedGroup then marks the whole group as the item being moved.
        Dim dragStrategy As New DragStrategyColumn(Me.Band, grid, Nothing, False)
        If dragStrategy.BeginDrag(firstColumn.Header) Then
            dragStrategy.DraggedGroup = Me.groupValue
            If grid.DragEffect IsNot Nothing Then
                grid.DragEffect.Setup(dragStrategy, DragType.Bitmap)
                grid.DragEffect.Display()
                Return True
            End If
        End If
        ' Also reached when BeginDrag succeeded but the grid has no drag effect, so True means the
        ' drag image is actually shown.
        Return False
    End Function

End Class

''' <summary>
''' Where a column sits: its group, level and position.
''' </summary>
Friend Class PositionInfo

    ''' <summary>
    ''' A plain holder of a column's group, level and visible position; it does no checking of its
    ''' own.
    ''' </summary>
    Private groupValue As UltraGridGroup
    Private levelValue As Integer
    Private visiblePosValue As Integer

    Friend Sub New()
    End Sub

    Friend Property Group() As UltraGridGroup
        Get
            Return Me.groupValue
        End Get
        Set(ByVal value As UltraGridGroup)
            Me.groupValue = value
        End Set
    End Property

    Friend Property Level() As Integer
        Get
            Return Me.levelValue
        End Get
        Set(ByVal value As Integer)
            Me.levelValue = value
        End Set
    End Property

    Friend Property VisiblePos() As Integer
        Get
            Return Me.visiblePosValue
        End Get
        Set(ByVal value As Integer)
            Me.visiblePosValue = value
        End Set
    End Property

End Class
