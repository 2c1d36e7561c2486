Imports Infragistics.Shared

''' <summary>
''' The bands of a layout, parents before their children.
''' </summary>
Public Class BandsCollection
    Inherits KeyedSubObjectsCollectionBase

    Private layoutValue As UltraGridLayout

    Friend Sub New(ByVal layout As UltraGridLayout)
        Me.layoutValue = layout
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

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridBand
        Get
            Return CType(Me.GetItem(index), UltraGridBand)
        End Get
    End Property

    Friend Overloads Sub InternalAdd(ByVal band As UltraGridBand)
        MyBase.InternalAdd(band)
    End Sub

    Friend Overloads Sub InternalClear()
        MyBase.InternalClear()
    End Sub

    ' Adds the child band for a chaptered column. A band of the same key and parent from
    ' before the rebind is reused, so its settings survive.
    Friend Overloads Function InternalAdd(ByVal parentBand As UltraGridBand, ByVal parentColumn As UltraGridColumn, ByVal oldBands() As UltraGridBand) As UltraGridBand
        Dim band As UltraGridBand = Nothing
        If oldBands IsNot Nothing Then
            For Each old As UltraGridBand In oldBands
                If old IsNot Nothing AndAlso old IsNot parentBand AndAlso String.Compare(old.Key, parentColumn.Key, True) = 0 AndAlso Not Me.Contains(old) Then
                    band = old
                    Exit For
                End If
            Next
        End If
        If band Is Nothing Then
            band = New UltraGridBand(Me.layoutValue, parentColumn.Key, parentBand, parentColumn)
        Else
            band.InitParent(parentBand, parentColumn)
            band.InitLayout(Me.layoutValue)
        End If
        MyBase.InternalAdd(band)
        Return band
    End Function

    Friend Sub OnBaseFontChanged()
        For i As Integer = 0 To Me.Count - 1
            Me(i).OnBaseFontChanged()
        Next
    End Sub

End Class

''' <summary>
''' Where the designer puts the bands it writes; they join the layout's bands at once and are
''' matched to the data's lists when the grid binds.
''' </summary>
Public Class BandsSerializer

    Private layoutValue As UltraGridLayout

    Friend Sub New(ByVal layout As UltraGridLayout)
        Me.layoutValue = layout
    End Sub

    Public Sub Add(ByVal band As UltraGridBand)
        Me.layoutValue.AddSerializedBand(band)
    End Sub

End Class

''' <summary>
''' The columns of a band.
''' </summary>
Public Class ColumnsCollection
    Inherits KeyedSubObjectsCollectionBase

    Private bandValue As UltraGridBand

    Friend Sub New(ByVal band As UltraGridBand)
        Me.bandValue = band
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 10
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridColumn
        Get
            Return CType(Me.GetItem(index), UltraGridColumn)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal key As String) As UltraGridColumn
        Get
            Return CType(Me.GetItem(key), UltraGridColumn)
        End Get
    End Property

    ' Adds a column the designer or the application created.
    Public Function Add(ByVal column As UltraGridColumn) As UltraGridColumn
        If column Is Nothing Then
            Throw New ArgumentNullException("column")
        End If
        MyBase.InternalAdd(column)
        column.InitBand(Me.bandValue, False)
        Me.HookColumn(column)
        Me.NotifyPropChange(PropertyIds.Columns)
        Return column
    End Function

    ' A column's own changes reach the band as changes of this collection with a trigger.
    Private Sub HookColumn(ByVal column As UltraGridColumn)
        RemoveHandler column.SubObjectPropChanged, Me.SubObjectPropChangeHandler
        AddHandler column.SubObjectPropChanged, Me.SubObjectPropChangeHandler
    End Sub

    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        Me.NotifyPropChange(PropertyIds.Columns, propChange)
    End Sub

    Public Overloads Function Contains(ByVal column As UltraGridColumn) As Boolean
        Return MyBase.Contains(column)
    End Function

    Public Overloads Function IndexOf(ByVal column As UltraGridColumn) As Integer
        Return MyBase.IndexOf(column)
    End Function

    ' Replaces the contents with the given columns, in that order.
    Friend Sub InternalSetColumns(ByVal columns As ArrayList)
        MyBase.InternalClear()
        For Each column As UltraGridColumn In columns
            MyBase.InternalAdd(column)
            column.InitBand(Me.bandValue, False)
            Me.HookColumn(column)
        Next
        Me.NotifyPropChange(PropertyIds.Columns)
    End Sub

    Public ReadOnly Property BoundColumnsCount() As Integer
        Get
            Dim count As Integer = 0
            For i As Integer = 0 To Me.Count - 1
                If Me(i).IsBound Then
                    count += 1
                End If
            Next
            Return count
        End Get
    End Property

    Friend Function AreThereAnyOtherVisibleColumns(ByVal column As UltraGridColumn) As Boolean
        For i As Integer = 0 To Me.Count - 1
            If Me(i) IsNot column AndAlso Not Me(i).Hidden Then
                Return True
            End If
        Next
        Return False
    End Function

End Class

''' <summary>
''' Layouts kept with a grid (as the designer stores them).
''' </summary>
Public Class LayoutsCollection
    Inherits SubObjectsCollectionBase

    Friend Sub New()
    End Sub

    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return 2
        End Get
    End Property

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Function Add(ByVal layout As UltraGridLayout) As Integer
        Return MyBase.InternalAdd(layout)
    End Function

End Class
