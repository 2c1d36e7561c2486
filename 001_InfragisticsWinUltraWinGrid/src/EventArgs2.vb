Option Strict On
Option Explicit On

#Region ""

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Shared
Imports System.Drawing.Printing

#End Region ' 

#Region "BeforeGroupPosChangedEventArgs"

''' <summary>
''' <see cref="CancelEventArgs"/> class passed to the <see cref="UltraGrid.BeforeGroupPosChanged"/> Event of the UltraWinGrid.
''' </summary>
Public Class BeforeGroupPosChangedEventArgs
	Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeGroupPosChangedEventArgs"/> class.
       ''' </summary>
	Public Sub New( ByVal posChanged As PosChanged, ByVal groupHeaders() As GroupHeader )
		Me._posChanged   = posChanged
		' The array is stored as passed. Cancel, inherited from CancelEventArgs, starts False,
		' so the move goes ahead unless a handler sets it.
		Me._groupHeaders = groupHeaders
	End Sub 


	Private _posChanged   As PosChanged
	Private _groupHeaders() As GroupHeader 

       ''' <summary>
       ''' The current <see cref="PosChanged"/> that applies to this event.
       ''' </summary>
       Public ReadOnly Property PosChanged() As PosChanged
		Get
			Return Me._posChanged
		End Get
	End Property

       ''' <summary>
       ''' The <see cref="GroupHeader">GroupHeaders</see> that are affected by this event.  
       ''' </summary>
       Public ReadOnly Property GroupHeaders() As GroupHeader()
		Get
			Return Me._groupHeaders
		End Get
	End Property 

End Class ' BeforeGroupPosChangedEventArgs
#End Region  ' BeforeGroupPosChangedEventArgs


#Region "BeforeColRegionRemovedEventArgs"
''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeColRegionRemoved"/>.
''' </summary>
Public Class BeforeColRegionRemovedEventArgs
	Inherits CancelEventArgs


       ''' <summary>
       ''' Constructor for the <see cref="BeforeColRegionRemovedEventArgs"/> class.
       ''' </summary>         	
	Public Sub New( ByVal colScrollRegion As ColScrollRegion )
		' Cancel starts False, so the region is removed unless a handler sets it.
		Me._colScrollRegion = colScrollRegion
	End Sub

	Private _colScrollRegion As ColScrollRegion

       ''' <summary>
       ''' Returns the <see cref="ColScrollRegion"/> that is going to be removed if this event is not cancelled.
       ''' </summary>
       Public ReadOnly Property ColScrollRegion() As ColScrollRegion
		Get
			Return Me._colScrollRegion
		End Get
	End Property
End Class
#End Region ' BeforeColRegionRemovedEventArgs

#Region "BeforeColRegionSplitEventArgs"
''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeColRegionSplit"/>.
''' </summary>
Public Class BeforeColRegionSplitEventArgs
	Inherits CancelEventArgs

       ''' <summary>
       ''' Constructor for a <see cref="BeforeColRegionSplitEventArgs"/> class.
       ''' </summary>         	
	Public Sub New( ByVal originalColScrollRegion As ColScrollRegion, ByVal newColScrollRegion As ColScrollRegion )
		Me._originalColScrollRegion = originalColScrollRegion
		' No check that the two regions differ or are non-null.
		Me._newColScrollRegion = newColScrollRegion
	End Sub

	Private _originalColScrollRegion, _newColScrollRegion As ColScrollRegion

       ''' <summary>
       ''' The total <see cref="NewColScrollRegion"/> being created if this event is not canceled.
       ''' </summary>
	Public ReadOnly Property NewColScrollRegion() As ColScrollRegion
		Get
			Return Me._newColScrollRegion
		End Get
	End Property

       ''' <summary>
       ''' The original <see cref="ColScrollRegion"/> being modified if this event is not canceled.
       ''' </summary>
	Public ReadOnly Property OriginalColScrollRegion() As ColScrollRegion
		Get
			Return Me._originalColScrollRegion
		End Get
	End Property
End Class
#End Region ' BeforeColRegionSplitEventArgs

#Region "BeforeColRegionScrollEventArgs"

''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeColRegionScroll"/>.
''' </summary>
Public Class BeforeColRegionScrollEventArgs
	Inherits CancelEventArgs

       ''' <summary>
       ''' Constructor for a <see cref="BeforeColRegionScrollEventArgs"/> class.
       ''' </summary>        
	Public Sub New( ByVal newState As ColScrollRegion, ByVal oldState As ColScrollRegion )
		' Both parameters share a type, so callers must pass the new state first. Swapped
		' arguments compile and silently reverse the meaning.
		Me._newState = newState
		Me._oldState = oldState
	End Sub

	Private _newState, _oldState As ColScrollRegion

       ''' <summary>
       ''' The current <see cref="NewState"/> of the <see cref="ColScrollRegion"/> if this event is not canceled.
       ''' </summary>
	Public ReadOnly Property NewState() As ColScrollRegion
		Get
			Return Me._newState
		End Get
	End Property

       ''' <summary>
       ''' The current <see cref="OldState"/> of the <see cref="ColScrollRegion"/> if this event is not canceled.
       ''' </summary>
	Public ReadOnly Property OldState() As ColScrollRegion
		Get
			Return Me._oldState
		End Get
	End Property
End Class
#End Region

#Region "BeforeRowRegionRemovedEventArgs"
''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeRowRegionRemoved"/>.
''' </summary>
Public Class BeforeRowRegionRemovedEventArgs
	Inherits CancelEventArgs

       ''' <summary>
       ''' Constructor for a <see cref="BeforeRowRegionRemovedEventArgs"/> class.
       ''' </summary>         
	Public Sub New( ByVal rowScrollRegion As RowScrollRegion )
		Me._rowScrollRegion = rowScrollRegion
	End Sub

	Private _rowScrollRegion As RowScrollRegion

       ''' <summary>
       ''' The <see cref="RowScrollRegion"/> being removed if this event is not canceled.
       ''' </summary>
	Public ReadOnly Property RowScrollRegion() As RowScrollRegion
		Get
			Return Me._rowScrollRegion
		End Get
	End Property
End Class
#End Region ' BeforeRowRegionRemovedEventArgs

#Region "BeforeSortChangeEventArgs"

''' <summary>
''' <see cref="CancelEventArgs"/> class passed to the <see cref="UltraGrid.BeforeSortChange"/> Event of the UltraWinGrid.
''' </summary>
Public Class BeforeSortChangeEventArgs
	Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeSortChangeEventArgs"/> Class.
       ''' </summary>
       Public Sub New(ByVal band As UltraGridBand, ByVal sortedColumns As SortedColumnsCollection)
           ' Neither argument is checked for Nothing.
           Me._band = band
           Me._sortedColumns = sortedColumns
       End Sub

       ''' <summary>
       ''' The <see cref="UltraGridBand"/> being sorted in this event.
       ''' </summary>
       Private _band As UltraGridBand
       ''' <summary>
       ''' The <see cref="UltraGridColumn">columns</see> being sorted in this event.
       ''' </summary>
       Private _sortedColumns As SortedColumnsCollection

       ''' <summary>
       ''' Returns the <see cref="UltraGridBand"/> that is going to be sorted if this event is not cancelled.
       ''' </summary>
       Public ReadOnly Property Band() As UltraGridBand
           Get
               Return Me._band
           End Get
       End Property

       ''' <summary>
       ''' Returns the <see cref="SortedColumnsCollection"/> that is going to be sorted if this event is not cancelled.
       ''' </summary>
       Public ReadOnly Property SortedColumns() As SortedColumnsCollection
           Get
               Return Me._sortedColumns
           End Get
       End Property

   End Class

#End Region

#Region "BeforeRowInsertEventArgs"
''' <summary>
''' Event arguments for the <see cref="UltraGrid.BeforeRowInsert"/> event.
''' </summary>
Public Class BeforeRowInsertEventArgs
	Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeRowInsertEventArgs"/> class.
       ''' </summary>
	Public Sub New( ByVal band As UltraGridBand, ByVal parentRow As UltraGridRow )
		Me._band = band
		' parentRow is Nothing when the new row goes into the root level.
		Me._parentRow = parentRow
	End Sub

	Private _band As UltraGridBand	

       ''' <summary>
       ''' Returns the <see cref="UltraGridBand"/> to which the new row is being added
       ''' </summary>
	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me._band
		End Get
	End Property

       Private _parentRow As UltraGridRow

       ''' <summary>
       ''' Returns the parent <see cref="UltraGridRow"/>, or a null reference (<b>Nothing</b> in Visual Basic) if the new row is being added to the root 
       ''' level of the grid.
       ''' </summary>
       Public ReadOnly Property ParentRow() As UltraGridRow
           Get
               Return Me._parentRow
           End Get
       End Property

End Class 

#End Region ' BeforeRowInsertEventArgs

#Region "BeforeRowResizeEventArgs"
''' <summary>
''' Event arguments for the <see cref="UltraGrid.BeforeRowResize"/> event.
''' </summary>
Public Class BeforeRowResizeEventArgs
	Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeRowResizeEventArgs"/> class.
       ''' </summary>
	Public Sub New( ByVal row As UltraGridRow, ByVal newHeight As Integer )
		Me._row = row
		' newHeight is not range-checked. row is Nothing when several rows are sized at once.
		Me._newHeight = newHeight
	End Sub

       ''' <summary>
       ''' Returns the height that the <see cref="UltraGridRow"/> is being resized to, if this event is not cancelled.
       ''' </summary>
	Public ReadOnly Property NewHeight() As Integer
		Get
			Return Me._newHeight
		End Get
	End Property

	Private _newHeight As Integer


       ''' <summary>
       ''' Returns the <see cref="UltraGridRow"/> that is being resized, or Nothing if multiple rows are being sized at once.
       ''' </summary>
	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return Me._row
		End Get
	End Property

	Private _row As UltraGridRow
End Class 
#End Region ' BeforeRowResizeEventArgs 

#Region "BeforeRowsDeletedEventArgs"

''' <summary>
''' <see cref="CancelEventArgs"/> class passed to the <see cref="UltraGrid.BeforeRowsDeleted"/> Event of the UltraWinGrid.
''' </summary>
Public Class BeforeRowsDeletedEventArgs
	Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeRowsDeletedEventArgs"/> class.
       ''' </summary>
       ''' <param name="rows">A array of <see cref="UltraGridRow"/> objects that represents the rows that are about to be deleted.</param>
	Public Sub New( ByVal rows() As UltraGridRow, ByVal displayPromptMsg As Boolean )
		' The array is stored as passed, not copied.
		Me._rows = rows
		Me._displayPromptMsg	= displayPromptMsg
	End Sub 

	Private _rows() As UltraGridRow 

       ''' <summary>
       ''' Returns a array of the <see cref="UltraGridRow"/> objects that are being delete in this event.
       ''' </summary>
	Public ReadOnly Property Rows() As UltraGridRow()
		Get
			Return Me._rows
		End Get
	End Property

	Private _displayPromptMsg As Boolean

       ''' <summary>
       ''' Use this property, passed earlier to the <see cref="UltraGridRow.Delete">Row Delete method</see>
       ''' to identify whether a message box should appear prompting the user for confirmation on deleting the row.
       ''' </summary>
	Public Property DisplayPromptMsg() As Boolean		
		Get
			Return Me._displayPromptMsg
		End Get
		Set( ByVal Value As Boolean )
			' Handlers may turn the confirmation prompt on or off before the delete proceeds.
			Me._displayPromptMsg = Value
		End Set
	End Property

End Class ' BeforeRowsDeletedEventArgs
#End Region  ' BeforeRowsDeletedEventArgs

#Region "BeforeRowRegionScrollEventArgs"

''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeRowRegionScroll"/>.
''' </summary>
Public Class BeforeRowRegionScrollEventArgs
	Inherits CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeRowRegionScrollEventArgs"/> class.
       ''' </summary>        
	Public Sub New( ByVal newState As RowScrollRegion, ByVal oldState As RowScrollRegion )
		' Both parameters share a type, so the new state must come first. Swapped arguments
		' compile and reverse the meaning.
		Me._newState = newState
		Me._oldState = oldState
	End Sub

	Private _newState, _oldState As RowScrollRegion

       ''' <summary>
       ''' Returns the new <see cref="RowScrollRegion"/> state that the row is going to get to if this event is not cancelled.
       ''' </summary>
	Public ReadOnly Property NewState() As RowScrollRegion
		Get
			Return Me._newState
		End Get
	End Property

       ''' <summary>
       ''' Returns the current <see cref="RowScrollRegion"/> state of the grid.
       ''' </summary>
	Public ReadOnly Property OldState() As RowScrollRegion
		Get
			Return Me._oldState
		End Get
	End Property
End Class

#End Region  ' BeforeRowRegionScrollEventArgs

#Region "BeforeRowRegionSizeEventArgs"
''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeRowRegionSize"/>.
''' </summary>
Public Class BeforeRowRegionSizeEventArgs
	Inherits CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeRowRegionSizeEventArgs"/> class.
       ''' </summary>        
	Public Sub New( ByVal region1 As RowScrollRegion, ByVal region2 As RowScrollRegion )
		' Note: 'region1' is the region whose size has changed and
		' the 'region2' is the region below it.
           '
		Me._region1 = region1
		' Order matters: region1 is the one resized and region2 the one below it, and both
		' share a type.
		Me._region2 = region2
	End Sub

	Private _region1, _region2 As RowScrollRegion

       ''' <summary>
       ''' Returns the first <see cref="RowScrollRegion"/> being resized if this event is not cancelled. 
       ''' </summary>
	Public ReadOnly Property Region1() As RowScrollRegion
		Get
			Return Me._region1
		End Get
	End Property

       ''' <summary>
       ''' The second <see cref="RowScrollRegion"/> being resized if this event is not cancelled.
       ''' </summary>
	Public ReadOnly Property Region2() As RowScrollRegion
		Get
			Return Me._region2
		End Get
	End Property
End Class

#End Region ' BeforeRowRegionSizeEventArgs

#Region "BeforeRowRegionSplitEventArgs"
''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeRowRegionSplit"/>.
''' </summary>
Public Class BeforeRowRegionSplitEventArgs
	Inherits CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeRowRegionSplitEventArgs"/> class.
       ''' </summary>
       ''' <param name="originalRowScrollRegion">The <see cref="RowScrollRegion"/> that is being split</param>
	Public Sub New( ByVal originalRowScrollRegion As RowScrollRegion, ByVal newRowScrollRegion As RowScrollRegion )
		Me._originalRowScrollRegion = originalRowScrollRegion
		' The original region comes first and the new one second. Both share a type, so a swap
		' goes unnoticed.
		Me._newRowScrollRegion = newRowScrollRegion
	End Sub

	Private _originalRowScrollRegion, _newRowScrollRegion As RowScrollRegion

       ''' <summary>
       ''' The new <see cref="RowScrollRegion"/> object that is going to be created if this event is not cancelled.
       ''' </summary>
	Public ReadOnly Property NewRowScrollRegion() As RowScrollRegion
		Get
			Return Me._newRowScrollRegion
		End Get
	End Property

       ''' <summary>
       ''' The original <see cref="RowScrollRegion"/> object that is going to be split if this event is not cancelled.
       ''' </summary>
	Public ReadOnly Property OriginalRowScrollRegion() As RowScrollRegion
		Get
			Return Me._originalRowScrollRegion
		End Get
	End Property
End Class
#End Region ' BeforeRowRegionSplitEventArgs

''' <summary>
''' Event arguments for the <see cref="UltraGrid.BeforeCellUpdate"/> event.
''' </summary>
   Public Class BeforeCellUpdateEventArgs
       Inherits CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeCellUpdateEventArgs"/> class.
       ''' </summary>
       Public Sub New(ByVal cell As UltraGridCell, ByVal newValue As Object)

           Me._cell = cell
           ' newValue is the underlying data value, not display text. It is read-only, so a
           ' handler can cancel the update but not substitute a value.
           Me._newValue = newValue
       End Sub

       Private _cell As UltraGridCell
       Private _newValue As Object

       ''' <summary>
       ''' The new value that will be applied to the cell.
       ''' </summary>
       ''' <remarks>
       ''' <p class="note"><b>Note:</b> This is the new value of the cell's underlying data value, and will be different than the display text if the ValueList.DisplayStyle is to anything other than DisplayText.</p>
       ''' </remarks>
       Public ReadOnly Property NewValue() As Object
           Get
               Return Me._newValue
           End Get
       End Property

       ''' <summary>
       ''' The cell whose value is going to be updated if this event is not cancelled.
       ''' </summary>
       Public ReadOnly Property Cell() As UltraGridCell
           Get
               Return Me._cell
           End Get
       End Property


   End Class ' BeforeCellUpdateEventArgs 

#Region "BeforeColRegionSizeEventArgs"
''' <summary>
''' Event arguments for <see cref="UltraGrid.BeforeColRegionSize"/>.
''' </summary>
Public Class BeforeColRegionSizeEventArgs
	Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeColRegionSizeEventArgs"/> class.
       ''' </summary>        
	Public Sub New( ByVal region1 As ColScrollRegion, ByVal region2 As ColScrollRegion )
           ' Note: 'region1' is the region whose size has changed and
           ' the 'region2' is the region to the right of it.
           '
           Me._region1 = region1
           ' Order matters: region1 is the one resized and region2 the one to its right.
           Me._region2 = region2
       End Sub

       Private _region1, _region2 As ColScrollRegion

       ''' <summary>
       ''' The first <see cref="ColScrollRegion"/> being resized if this event is not cancelled.
       ''' </summary>
       Public ReadOnly Property Region1() As ColScrollRegion
           Get
               Return Me._region1
           End Get
       End Property

       ''' <summary>
       ''' The second <see cref="ColScrollRegion"/> being resized if this event is not cancelled.
       ''' </summary>
       Public ReadOnly Property Region2() As ColScrollRegion
           Get
               Return Me._region2
           End Get
       End Property
   End Class

#End Region  'BeforeColRegionSizeEventArgs

#Region "BeforeColPosChangedEventArgs"
   ''' <summary>
   ''' Event argument class for the <see cref="UltraGrid.BeforeColPosChanged"/> Event of the UltraGrid.
   ''' </summary>
   Public Class BeforeColPosChangedEventArgs
       Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeColPosChangedEventArgs"/> class.
       ''' </summary>
       Public Sub New(ByVal posChanged As PosChanged, ByVal columnHeaders() As ColumnHeader)
           Me._posChanged = posChanged
           ' The array is stored as passed, not copied.
           Me._columnHeaders = columnHeaders
       End Sub

       Private _posChanged As PosChanged
       Private _columnHeaders() As ColumnHeader

       ''' <summary>
       ''' Current <see cref="PosChanged"/> information for this event.
       ''' </summary>
       Public ReadOnly Property PosChanged() As PosChanged
           Get
               Return Me._posChanged
           End Get
       End Property

       ''' <summary>
       ''' The related column <see cref="ColumnHeader">headers</see> for this event
       ''' </summary>
       Public ReadOnly Property ColumnHeaders() As ColumnHeader()
           Get
               Return Me._columnHeaders
           End Get
       End Property

   End Class ' BeforeColPosChangedEventArgs
#End Region  ' BeforeColPosChangedEventArgs



#Region "CancelableRowEventArgs"

   ''' <summary>
   ''' Subclass for cancellable row events of the UltraWinGrid
   ''' </summary>
   Public Class CancelableRowEventArgs
       Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for a new <see cref="CancelableRowEventArgs"/> class.
       ''' </summary>
       ''' <param name="row">The <see cref="UltraGridRow"/> associated with this event.</param>
       Public Sub New(ByVal row As UltraGridRow)
           ' Unlike InitializeRowEventArgs, a Nothing row is accepted here.
           Me._row = row
       End Sub

       Private _row As UltraGridRow

       ''' <summary>
       ''' Returns the <see cref="UltraGridRow">row</see> associated with this event.
       ''' </summary>
       Public ReadOnly Property Row() As UltraGridRow
           Get
               Return Me._row
           End Get
       End Property

   End Class ' CancelableRowEventArgs
#End Region  ' CancelableRowEventArgs
