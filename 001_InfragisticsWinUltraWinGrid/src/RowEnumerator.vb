Option Explicit On

''' <summary>
''' The row enumerator class 
''' </summary>
Public Class RowEnumerator
	Inherits Infragistics.Shared.DisposableObjectEnumeratorBase

#Region "Constructor"

	''' <summary>
	''' The constructor
	''' </summary>
	''' <param name="rows">The row collection to enumerate through</param>
	Public Sub New(ByVal rows As RowsCollection)
		MyBase.New(rows)
	End Sub

	' New collection property
	' 
	''' <summary>
	''' The constructor
	''' </summary>
	''' <param name="rows">The row collection to enumerate through</param>
	Public Sub New(ByVal rows As SelectedRowsCollection)
		' Selected rows are walked with the same typed Current as an ordinary row collection.
		MyBase.New(rows)
	End Sub

#End Region

#Region "Current"

	''' <summary>
	''' Returns the current row
	''' </summary>
	Public ReadOnly Property Current() As UltraGridRow
		Get
			' This is a typed view of the base enumerator's item; an item that is not an
			' UltraGridRow raises InvalidCastException.
			Return CType(CType(Me, IEnumerator).Current, UltraGridRow)
		End Get
	End Property

#End Region

End Class
