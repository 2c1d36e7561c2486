#Region "Imports"

Imports System
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.Security.Permissions
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid.Design

#End Region

#Region "CellsCollection"

'''<summary>
''' Represents a collection of UltraGridCell objects.
''' </summary>
'''<remarks>			
''' Obtained by accessing the <see cref="UltraGridRow.Cells"/> property of an
''' UltraGridRow object. This collection automatically creates new UltraGridCell
''' objects when an indexer refers to an index that does not currently exist in
''' the collection. </remarks>
''' <seealso cref="UltraGridRow.Cells"/>
Public Class CellsCollection
    Inherits KeyedSubObjectsCollectionBase

#Region "Data"

    ''' <summary>
    ''' The row that owns these cells. Its band's columns decide how many slots exist and in
    ''' which order.
    ''' </summary>
    Private ownerRow As UltraGridRow

    ' Cached version of the band's columns collection.
    '
    Private columnsCollectionVersion As Integer

#End Region 'Data

#Region "Constructor"

    '/// <exclude/>
    '''<summary>
    ''' Creates a cells collection for the given row.
    ''' </summary>
    Public Sub New(ByVal row As UltraGridRow)
        MyBase.New()

        Me.ownerRow = row

        ' Cache the current column collection version number.
        '
        Me.columnsCollectionVersion = row.Band.ColumnsVersion
    End Sub

#End Region 'Constructor

#Region "Public Properties"

    '/// <exclude/>
    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            ' Callers cannot add or remove items; cells are created only by GetItem, one per
            ' column.
            Return True
        End Get
    End Property

    '/// <exclude/>
    Friend ReadOnly Property Row() As UltraGridRow
        Get
            Return Me.ownerRow
        End Get
    End Property

    '''<summary>
    ''' Returns a specific UltraGridCell object by index.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal index As Integer) As UltraGridCell
        Get
            ' Synchronizing first makes the index match the column's current position. A
            ' missing cell is created on access.
            Me.SynchronizeWithColumnsColection()

            Return CType(Me.GetItem(index), UltraGridCell)
        End Get
    End Property

    '''<summary>
    ''' Returns a specific UltraGridCell object by key.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal key As String) As UltraGridCell
        Get
            Me.SynchronizeWithColumnsColection()

            Return CType(Me.GetItem(key), UltraGridCell)
        End Get
    End Property

''' <summary>
''' Neither synchronizes nor creates cells. Empty slots mean the cell was never created, and
''' they are skipped.
''' </summary>
Friend Sub ResetOriginalValues()
For i As Integer = 0 To Me.List.Count - 1

' Get the cell.
Dim cell As UltraGridCell = CType(Me.List(i), UltraGridCell)

' If the cell is created, reset its original value.
If cell IsNot Nothing Then
	cell.ResetOriginalValue()
End If
Next
End Sub

    '''<summary>
    ''' Returns a specific UltraGridCell object by column.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal column As UltraGridColumn) As UltraGridCell
        Get
            Me.SynchronizeWithColumnsColection()

            Return CType(Me.GetItem(column.Index), UltraGridCell)
        End Get
    End Property

    '''<summary>
    ''' Returns whether the collection has an UltraGridCell associated
    ''' with the given index. 
    ''' </summary>
    ''' <param name="index">Index of Cell to test for</param>
    Public Function HasCell(ByVal index As Integer) As Boolean
        ' Reports only cells already created. Unlike Item, this never creates a cell.
        Me.SynchronizeWithColumnsColection()

        Return Not (Nothing Is Me.List.Item(index))
    End Function

    '''<summary>
    ''' Returns whether the collection has an UltraGridCell associated
    ''' with the given key. 
    ''' </summary>
    ''' <param name="key">Key of Cell to test for</param>
    Public Function HasCell(ByVal key As String) As Boolean
        Return Me.HasCell(Me.Row.Band.Columns.IndexOf(key))
    End Function

    '''<summary>
    ''' Returns whether the collection has an UltraGridCell associated
    ''' with the given column. 
    ''' </summary>
    ''' <param name="column">Column of Cell to test for</param>
    Public Function HasCell(ByVal column As UltraGridColumn) As Boolean
        Dim index As Integer = column.Index
        Return Me.HasCell(index)
    End Function

    '''<summary>
    ''' Returns the index of the UltraGridCell associated
    ''' with the given key.
    ''' </summary>
    ''' <param name="key">Key of Cell to be found</param>
    Public Overrides Function IndexOf(ByVal key As String) As Integer
        ' we can't count on the secondary key, so if the cell hasn't been
        ' created, get the column from the primary key and get the cell from
        ' the column
        Return Me.Row.Band.Columns.IndexOf(key)
    End Function

#End Region 'Public Properties

#Region "Private Methods"

    '/// <exclude/>
    Protected Overrides Function GetItem(ByVal key As String) As IKeyedSubObject
        ' Goes through Item(column), so the list is synchronized before the cell is found or
        ' created.
        Dim column As UltraGridColumn = Me.Row.Band.Columns.Item(key)

        ' have the collection find or create the Cell object
        Return Me.Item(column)
    End Function


    '/// <exclude/>
    '''<summary>
    ''' Returns a specific UltraGridCell object by index. (Added for code gen
    ''' consistency with other collections, so they can all be accessed as
    ''' plain lists.)
    ''' </summary>
    Public Overrides Function GetItem(ByVal index As Integer) As Object
        ' No synchronization here; callers synchronize first so that the index matches the
        ' column.
        Dim cell As UltraGridCell = CType(Me.List.Item(index), UltraGridCell)

        If Nothing Is cell Then
            cell = New UltraGridCell(Me, Me.Row.Band.Columns.Item(index))

            ' Property changes of the cell bubble up through OnSubObjectPropChanged.
            AddHandler cell.SubObjectPropChanged, Me.SubObjectPropChangeHandler

            ' Stored so that later lookups return the same instance.
            Me.List.Item(index) = cell
        End If

        Return cell
    End Function


    '''<summary>
    ''' Syncs the cell collection with the band's column collection.
    ''' </summary>
    Private Sub SynchronizeWithColumnsColection()
        ' Afterwards List.Count always equals the column count, with Nothing in each slot
        ' whose cell has not been created yet.
        Dim columns As ColumnsCollection = Me.Row.Band.Columns
        Dim columnCount As Integer = columns.Count

        ' shortcut
        If (Me.List.Count = columnCount) AndAlso _
            (columnsCollectionVersion = Me.Row.Band.ColumnsVersion) Then

            Return
        End If

        ' UltraGridCell cells correspond to UltraGridColumn contexts
        ' if the column doesn't exist, remove the cell unless it was
        ' created by the user. To sync up, adjust for added, removed,
        ' or moved columns before creating the new collection
        If columnCount = 0 Then
            Me.InternalClear()
        Else
            Me.List.Capacity = Me.List.Count

            Dim columnIndex As Integer = 0
            ' Each created cell's column index is the slot where it must end up; empty slots
            ' are left as they are. Example: cells A and B sit at 0 and 1, and a column is
            ' inserted first. A now reports 1, so Nothing is inserted at 0, and then A and B
            ' match positions 1 and 2.
            While columnIndex < Me.List.Count
                If Not (Nothing Is Me.List.Item(columnIndex)) Then
                    Dim keyIndex As Integer = CType(Me.List.Item(columnIndex), UltraGridCell).Column.Index

                    If (keyIndex < 0) Then
                        ' if the column corresponding to the column key doesn't exist,
                        ' remove the cell
                        Me.InternalRemove(columnIndex)
                        ' Stepping back makes the cell that shifted into this slot the next
                        ' one checked.
                        columnIndex -= 1
                    ElseIf (keyIndex < columnIndex) Then
                        ' Removing the slot in front moves this cell one place earlier.
                        ' Stepping back two rechecks it at that place, repeating until its
                        ' index matches.
                        Me.InternalRemove(columnIndex - 1) ' cell was moved, remove
                        columnIndex -= 2              ' original position in new list;
                    ElseIf (keyIndex > columnIndex) Then
                        ' The cell shifts one place later and is checked again on the next
                        ' pass.
                        Me.List.Insert(columnIndex, Nothing) ' space for added or moved cell
                    End If
                End If
                columnIndex += 1
            End While

            ' shortcut for usual case (value may have gotten set into the declared
            ' length of the list during adjustment).
            If columnCount < Me.List.Count Then
                ' All cells have been matched. Get rid of any
                ' unused displaced cells on the bottom of the list
                Me.List.RemoveRange(columnCount, Me.List.Count - columnCount)
            Else
                Do While columnCount > Me.List.Count
                    ' Add a position for any cell column added at the bottom of the
                    ' list
                    Me.List.Add(Nothing)
                Loop
            End If
        End If

        ' Reset the columns collection version cached flag.
        '
        Me.columnsCollectionVersion = Me.ownerRow.Band.ColumnsVersion
    End Sub

    '/// <exclude/>
    Protected Overrides ReadOnly Property InitialCapacity() As Integer
        Get
            Return Me.Row.Band.Columns.Count
        End Get
    End Property

#End Region 'Private Methods

#Region "Base Class Overrides"

    '/// <exclude/>
    Public Overrides Property [All]() As Object()
        Get
            Me.SynchronizeWithColumnsColection()

            ' Forces every cell to be created. With no columns, allCopy(-1) is an empty array.
            Dim allCopy(Me.Count - 1) As Object

            Dim i As Integer
            For i = 0 To Me.Count - 1
                allCopy(i) = Me.GetItem(i)
            Next i

            Return allCopy
        End Get
        Set(ByVal Value As Object())
            ' Cells cannot be replaced from outside the collection.
            Throw New NotSupportedException
        End Set
    End Property

    '/// <exclude/>
    Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
        ' Re-raised as a Cell property change of this collection.
        Me.NotifyPropChange( PropertyIds.Cell, propChange )
    End Sub

    '/// <exclude/>
    '''<summary>
    ''' Returns an enumerator that enumerates the elements of a Cells collection
    ''' </summary>
    Public Overloads Function GetEnumerator() As CellEnumerator
        Me.SynchronizeWithColumnsColection()

        Return New CellEnumerator(Me)
    End Function

    Public Overrides ReadOnly Property Count() As Integer
        Get
            ' Synchronizing makes Count equal the band's current column count.
            Me.SynchronizeWithColumnsColection()

            Return MyBase.Count
        End Get
    End Property

#End Region 'Base Class Overrides

End Class

#End Region 'CellsCollection

#Region "CellEnumerator"

'/// <exclude/>
'''<summary>
''' CellEnumerator
''' </summary>
Public Class CellEnumerator
    Inherits DisposableObjectEnumeratorBase

#Region "Constructors"

    '/// <exclude/>
    '''<summary>
    ''' CellEnumerator
    ''' </summary>
    Public Sub New(ByVal cells As CellsCollection)
        MyBase.New(cells)
    End Sub

    '/// <exclude/>
    '''<summary>
    ''' CellEnumerator
    ''' </summary>
    Public Sub New(ByVal cells As SelectedCellsCollection)
        MyBase.New(cells)
    End Sub

#End Region 'Constructors

#Region "Properties"

    '/// <exclude/>
Public Overloads ReadOnly Property Current() As UltraGridCell
        Get
            Return CType(MyBase.Current, UltraGridCell)
        End Get
    End Property

#End Region 'Properties

End Class

#End Region 'CellEnumerator
