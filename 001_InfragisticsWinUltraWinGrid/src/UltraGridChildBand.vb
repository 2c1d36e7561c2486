#Region "UltraGridChildBand Class"

' <summary>
' Represents a child band, which can be used to retrieve child rows of a row. 
' </summary>
Public Class UltraGridChildBand
    Inherits Infragistics.Shared.KeyedSubObjectBase
    Implements IScrollableRowCountManagerOwner

#Region "Member Variables"

    Private bandValue As UltraGridBand
    Private parentCollection As ChildBandsCollection
    Private rowsValue As RowsCollection = Nothing
    Private rowCountManager As ScrollableRowCountManager = Nothing

#End Region ' Member Variables

#Region "Constructor"

    ' <summary>
    ' Initializes a new ChildBand for a specific parent band.
    ' </summary>
    ' <param name="parentCollection">The collection of which this instance is a member</param>
    ' <param name="childBand">The band this ChildBand applies to.</param>
    Friend Sub New(ByVal parentCollection As ChildBandsCollection, ByVal childBand As UltraGridBand)

        ' Both the owning collection and the band are required. ParentRow and Index depend on
        ' the collection.
        If parentCollection Is Nothing Then
            Throw New ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_43"))
        End If

        If childBand Is Nothing Then
            Throw New ArgumentNullException(Infragistics.Shared.SR.GetString("LE_ArgumentNullException_44"))
        End If

        Me.parentCollection = parentCollection
        Me.bandValue = childBand
    End Sub

#End Region 'Constructor

#Region "Public Interface"

#Region "Public Properties"

    ' <summary>
    ' Returns the band of rows that this ChildBand represents.
    ' </summary>
    Public ReadOnly Property Band() As UltraGridBand
        Get
            Return Me.bandValue
        End Get
    End Property

    ' <summary>
    ' Returns the parent row.
    ' </summary>
    ' <value>The parent row of which this instance's rows collection is a child.</value>
    Public ReadOnly Property ParentRow() As UltraGridRow
        Get
            Return Me.parentCollection.ParentRow
        End Get
    End Property

    ' <summary>
    ' Returns the index of this instances position in the collection of child rows.
    ' </summary>
    Public ReadOnly Property Index() As Integer
        Get
            Return Me.parentCollection.IndexOf(Me)
        End Get
    End Property

#End Region ' Public Properties

#End Region ' Public Interface

#Region "Internal Interface"

#Region "Internal Properties"

    ' <summary>
    ' Returns a boolean value denoting whether the rows collection for the child band has been initalized.
    ' </summary>
    Friend ReadOnly Property HaveRowsBeenInitialized() As Boolean
        Get
            ' True only after Rows has been read once, so callers can test this without
            ' creating the collection.
            Return Not (Nothing Is Me.rowsValue)
        End Get
    End Property

    ' <summary>
    ' Returns the top level rows collection of the child rows collection.
    ' </summary>
    Friend ReadOnly Property TopLevelRows() As RowsCollection
        Get
            ' Reading this creates Rows if needed.
            Return Me.Rows.TopLevelRowsCollection
        End Get
    End Property

    ''' <summary>
    ''' For a parent row of another band, this is the first sorted column. For a group-by parent
    ''' row, it is the sorted column after the parent's own. For example, with sorted columns A,
    ''' B, a parent grouping on A gives B, and one grouping on B gives Nothing.
    ''' </summary>
    Friend ReadOnly Property GroupByColumn() As UltraGridColumn
        Get
            If Not Me.IsGroupByChildBand Then
                Return Nothing
            End If

            If Me.Band.HasGroupBySortColumns Then
                If Not Me.ParentRow.Band Is Me.Band Then
                    Return Me.Band.SortedColumns(0)
                End If

                If TypeOf Me.ParentRow Is UltraGridGroupByRow Then
                    Dim parentGroupByRow As UltraGridGroupByRow = DirectCast(Me.ParentRow, UltraGridGroupByRow)
                    Dim currIndex As Integer = parentGroupByRow.Band.SortedColumns.IndexOf(parentGroupByRow.Column)

                    If currIndex >= 0 Then
                        Dim nextCol As UltraGridColumn = Nothing

                        If 1 + currIndex < parentGroupByRow.Band.SortedColumns.Count Then
                            nextCol = parentGroupByRow.Band.SortedColumns(1 + currIndex)
                        End If

                        Return nextCol
                    End If
                End If

            End If

            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' This must stay in step with GroupByColumn, which returns Nothing whenever this is False.
    ''' For a group-by parent row, the next sorted column must itself be a group-by column.
    ''' </summary>
    Friend ReadOnly Property IsGroupByChildBand() As Boolean
        Get
            If Me.Band.HasGroupBySortColumns Then
                If Not Me.ParentRow.Band Is Me.Band Then
                    ' This is always True here, since the outer If already tested the same
                    ' property.
                    Return Me.Band.HasGroupBySortColumns
                End If

                If TypeOf Me.ParentRow Is UltraGridGroupByRow Then
                    Dim parentGroupByRow As UltraGridGroupByRow = DirectCast(Me.ParentRow, UltraGridGroupByRow)
                    Dim currIndex As Integer = parentGroupByRow.Band.SortedColumns.IndexOf(parentGroupByRow.Column)

                    If currIndex >= 0 Then
                        Dim nextCol As UltraGridColumn = Nothing

                        If 1 + currIndex < parentGroupByRow.Band.SortedColumns.Count Then
                            nextCol = parentGroupByRow.Band.SortedColumns(1 + currIndex)
                        End If

                        If Not nextCol Is Nothing AndAlso nextCol.IsGroupByColumn Then
                            Return True
                        End If
                    End If
                End If

            End If

            Return False
        End Get
    End Property
#End Region ' Internal Properties

#End Region ' Internal Interface

#Region "Public Interface"

#Region "Public Properties"

    ' <summary>
    ' Returns the RowsCollection that represents the data set managed by this instance.
    ' </summary>
    Public ReadOnly Property Rows() As RowsCollection
        Get
            ' The rows collection is created lazily and marked dirty right after creation.
            If Nothing Is Me.rowsValue Then
                Me.rowsValue = New RowsCollection(Me.bandValue, Me.ParentRow)
                Me.rowsValue.DirtyRows()
            End If

            Return Me.rowsValue
        End Get
    End Property

#End Region ' Public Properties

#End Region ' Public Interface

#Region "IScrollableRowCountManagerOwner Members"

    Private ReadOnly Property IScrollableRowCountManagerOwner_CanScrollChildRows() As Boolean Implements IScrollableRowCountManagerOwner.CanScrollChildRows
        Get
            ' Child rows scroll only in a multi-band view, and only when the band is not
            ' hidden.
            Return Me.Band.Layout.ViewStyleImpl.IsMultiBandDisplay AndAlso Not Me.bandValue.HiddenResolved
        End Get
    End Property

    Private ReadOnly Property IScrollableRowCountManagerOwner_Layout() As UltraGridLayout Implements IScrollableRowCountManagerOwner.Layout
        Get
            Return Me.bandValue.Layout
        End Get
    End Property

    Private ReadOnly Property IScrollableRowCountManagerOwner_ScrollableRowCountManager() As ScrollableRowCountManager Implements IScrollableRowCountManagerOwner.ScrollableRowCountManager
        Get
            ' Created on first use and chained under the parent row's manager. ParentRow must
            ' implement IScrollableRowCountManagerOwner, or DirectCast throws
            ' InvalidCastException. This also creates Rows.
            If Nothing Is Me.rowCountManager Then
                Me.rowCountManager = New ScrollableRowCountManager(DirectCast(Me.ParentRow, IScrollableRowCountManagerOwner).ScrollableRowCountManager, Me, True)
                Me.rowCountManager.SetChildScrollableRowCountManagers(Me.Rows)
            End If

            Return Me.rowCountManager
        End Get
    End Property

    Private Sub IScrollableRowCountManagerOwner_OnRowCountDirtied() Implements IScrollableRowCountManagerOwner.OnRowCountDirtied
        ' OnRowCountDirtied is part of the IScrollableRowCountManagerOwner interface. 
        ' 
        Me.Band.Layout.BumpScrollRowPositionVersion()
    End Sub

#End Region

#Region "Overridden Properties"

    ''' <summary>
    ''' The key mirrors the band's and is not serialized. Setting it always throws
    ''' NotSupportedException.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)> _
    Public Overrides Property Key() As String
        Get
            Return Me.bandValue.Key
        End Get
        Set(ByVal Value As String)
            Throw New NotSupportedException(Infragistics.Shared.SR.GetString("LER_NotSupportedException_345"))
        End Set
    End Property

#End Region ' Overridden Properties

End Class

#End Region 'UltraGridChildBand Class
