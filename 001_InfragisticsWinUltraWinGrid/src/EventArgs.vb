Option Strict On
Option Explicit On

#Region ""

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Shared

#End Region ' 

#Region "AfterGroupPosChangedEventArgs"
''' <summary>
''' SubClass for the <see cref="UltraGrid.AfterGroupPosChanged"/> Event of the UltraWinGrid
''' </summary>
Public Class AfterGroupPosChangedEventArgs
	Inherits EventArgs

       ''' <summary>
       ''' Constructor for the <see cref="AfterGroupPosChangedEventArgs"/> class.
       ''' </summary>
	Public Sub New( ByVal posChanged As PosChanged, ByVal groupHeaders() As GroupHeader )
		Me._posChanged   = posChanged
		' The array is kept as passed, not copied, so the caller and handlers share the same
		' elements.
		Me._groupHeaders = groupHeaders
	End Sub 

	Private _posChanged   As PosChanged
	Private _groupHeaders() As GroupHeader

       ''' <summary>
       ''' Returns the <see cref="PosChanged"/> specifying how group is being moved in this event.
       ''' </summary>
       Public ReadOnly Property PosChanged() As PosChanged
		Get
			Return Me._posChanged
		End Get
	End Property

       ''' <summary>
       ''' Returns the moved <see cref="GroupHeader"/>s for this event.
       ''' </summary>
	Public ReadOnly Property GroupHeaders() As GroupHeader()
		Get
			Return Me._groupHeaders
		End Get
	End Property 

End Class ' AfterGroupPosChangedEventArgs
#End Region  ' AfterGroupPosChangedEventArgs

#Region "AfterColPosChangedEventArgs"
''' <summary>
''' Subclass for the <see cref="UltraGrid.AfterColPosChanged"/> Event of the UltraWinGrid
''' </summary>
Public Class AfterColPosChangedEventArgs
	Inherits System.EventArgs

       ''' <summary>
       ''' Constructor for the <see cref="AfterColPosChangedEventArgs"/> class.
       ''' </summary>
       ''' <param name="columnHeaders">The moved <see cref="ColumnHeader"/> objects supplied to the grid when this event occurs.</param>
	Public Sub New( ByVal posChanged As PosChanged, ByVal columnHeaders() As ColumnHeader )
		Me._posChanged    = posChanged
		' The array is kept as passed, not copied, so the caller and handlers share the same
		' elements.
		Me._columnHeaders = columnHeaders
	End Sub 

	Private _posChanged      As PosChanged 
	Private _columnHeaders() As ColumnHeader

       ''' <summary>
       ''' The current <see cref="PosChanged"/> information for this event.
       ''' </summary>
       Public ReadOnly Property PosChanged() As PosChanged
		Get
			Return Me._posChanged
		End Get
	End Property
	
       ''' <summary>
       ''' The related <see cref="ColumnHeader"/>s for this event.
       ''' </summary>
	Public ReadOnly Property ColumnHeaders() As ColumnHeader()
		Get
			Return Me._columnHeaders
		End Get
	End Property 

End Class ' AfterColPosChangedEventArgs
#End Region  ' AfterColPosChangedEventArgs

#Region "BeforeSelectChangeEventArgs"

''' <summary>
''' EventArgs class for the <see cref="UltraGrid.BeforeSelectChange"/> Event of the UltraWinGrid.
''' </summary>
Public Class BeforeSelectChangeEventArgs
	Inherits System.ComponentModel.CancelEventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BeforeSelectChangeEventArgs"/> class.
       ''' </summary>
	Public Sub New( ByVal type As System.Type, ByVal newSelections As Selected )
		Me._type   = type
		' The property is read-only, but the Selected object is shared. Handlers change the
		' pending selection by editing its contents.
		Me._newSelections  = newSelections
	End Sub 

	Private _type As System.Type
	Private _newSelections As Selected 

       ''' <summary>
       ''' The type of object that is about to be selected.
       ''' </summary>
	Public ReadOnly Property Type() As System.Type
		Get
			Return Me._type
		End Get
	End Property

       ''' <summary>
       ''' Use the NewSelections property to add or remove objects from the pending change in selections.
       ''' </summary>
	Public ReadOnly Property NewSelections() As Selected
		Get
			Return Me._newSelections
		End Get
	End Property

End Class ' BeforeSelectChangeEventArgs 
#End Region ' BeforeSelectChangeEventArgs 

#Region "BandEventArgs"

''' <summary>
''' SubClass for all Band Events of the UltraWinGrid
''' </summary>
Public Class BandEventArgs
	Inherits System.EventArgs

       ''' <summary>
       ''' Constructor for the <see cref="BandEventArgs"/> class.
       ''' </summary>
	Public Sub New( ByVal band As UltraGridBand )
		' No null check. The band is stored as passed.
		Me._band = band
	End Sub 

	Private _band As UltraGridBand

       ''' <summary>
       ''' The <see cref="UltraGridBand">band</see> associated with this event.
       ''' </summary>
	Public ReadOnly Property Band() As UltraGridBand
		Get
			Return Me._band
		End Get
	End Property 

End Class ' BandEventArgs
#End Region  ' BandEventArgs

#Region "RowEventArgs"

''' <summary>
''' SubClass for all Row Events of the UltraWinGrid. 
   ''' Parent Class for the <see cref="CancelableRowEventArgs"/> Class
''' </summary>
Public Class RowEventArgs
	Inherits System.EventArgs

       ''' <summary>
       ''' Constructor for the <see cref="RowEventArgs"/> class.
       ''' </summary>
       ''' <param name="row">The <see cref="UltraGridRow"/> associated with this event.</param>
	Public Sub New( ByVal row As UltraGridRow )
		' CancelableRowEventArgs inherits CancelEventArgs, not this class, so a handler typed
		' to RowEventArgs cannot receive one.
		Me._row = row
	End Sub 

	Private _row As UltraGridRow

       ''' <summary>
       ''' The <see cref="UltraGridRow">row</see> associated with this event.
       ''' </summary>
	Public ReadOnly Property Row() As UltraGridRow
		Get
			Return Me._row
		End Get
	End Property 
End Class ' RowEventArgs
#End Region  ' RowEventArgs
