' Holds the ordered visible headers of one column scroll region and keeps a pool of spare
' VisibleHeader objects. Outside callers see a read-only list, and changes go through the Friend
' Internal methods. Whenever InternalRemove or InternalClear drops an item, it is first reset and
' pushed onto a stack. GetVisibleHeaderFromCache pops from that stack before it builds a new one.
' Because of this, a rebuild that clears the list and then adds headers again reuses the same
' objects. Dirty is only stored here and is set or read by callers.
#Region "Imports"

Imports System
Imports System.ComponentModel
Imports System.Collections

Imports Infragistics.Shared
Imports Infragistics.Win

#End Region ' Imports

#Region "VisibleHeadersCollection Class"

Public Class VisibleHeadersCollection
	Inherits SubObjectsCollectionBase

	#Region "Constructor"

	Public Sub New(ByVal colScrollRegion As ColScrollRegion)
		Me._colScrollRegion = colScrollRegion
	End Sub

	#End Region ' Constructor

	#Region "Private Vars"

	Private _colScrollRegion As ColScrollRegion
	Private _dirty As Boolean = True

	''' <summary>
	''' The pool of detached headers. It stays Nothing until VisibleHeaderCache first builds it with
	''' a starting capacity of 100, which the stack can grow past.
	''' </summary>
	Private _visibleHeaderCache As Stack = Nothing

	#End Region 'Private Vars

	#Region "Base Class Overrides"

	Public Overrides ReadOnly Property IsReadOnly() As Boolean
		Get
			Return True
		End Get
	End Property

	#End Region ' Base Class Overrides

	#Region "Properties"

	Public ReadOnly Property ColScrollRegion() As ColScrollRegion
		Get
			Return Me._colScrollRegion
		End Get
	End Property

	Default Public ReadOnly Property Item(ByVal index As Int32) As VisibleHeader
		Get
			Return CType(Me.GetItem(index), VisibleHeader)
		End Get
	End Property

	#End Region ' Properties 

	#Region "Methods"

	<DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)> _
	Protected Overrides ReadOnly Property InitialCapacity() As Integer
		Get
			Return 30
		End Get
	End Property

	''' <summary>
	''' Indicates whether or not the collection state is dirty and therefore needs to be recalculated.
	''' </summary>
	Public Property Dirty() As Boolean
		Get
			Return Me._dirty
		End Get
		Set(ByVal Value As Boolean)
			Me._dirty = Value
		End Set
	End Property

	Protected ReadOnly Property VisibleHeaderCache() As Stack
		Get
			If Nothing Is Me._visibleHeaderCache Then
				Me._visibleHeaderCache = New Stack(100)
			End If

			Return Me._visibleHeaderCache
		End Get
	End Property

	''' <summary>
	''' Returns either a pooled instance, which has no header and origin 0, or a new one bound to
	''' this region. The caller must call Initialize before using Extent.
	''' </summary>
	Friend Function GetVisibleHeaderFromCache() As VisibleHeader
		If Me.VisibleHeaderCache.Count > 0 Then
			Return CType(Me.VisibleHeaderCache.Pop(), VisibleHeader)
		End If

		Return New VisibleHeader(Me.ColScrollRegion)
	End Function

	Friend Function InternalAdd(ByVal visibleHeader As VisibleHeader) As Int32
		Return MyBase.List.Add(visibleHeader)
	End Function

	Friend Sub InternalInsert(ByVal index As Int32, ByVal visibleHeader As VisibleHeader)
		MyBase.InternalInsert(index, visibleHeader)
	End Sub

	''' <summary>
	''' Initialize(Nothing, 0) unhooks the old header's change handler, so a pooled object no longer
	''' sends notifications to the region.
	''' </summary>
	Protected Sub CacheVisibleHeaderForRecycling(ByVal visibleHeader As VisibleHeader)
		Me.VisibleHeaderCache.Push(visibleHeader)
		visibleHeader.Initialize(Nothing, 0)
	End Sub

	Friend Sub InternalRemove(ByVal visibleHeader As VisibleHeader)
		Me.CacheVisibleHeaderForRecycling(visibleHeader)
		MyBase.List.Remove(visibleHeader)
	End Sub

	''' <summary>
	''' Each current item goes to the pool before the list is emptied. For example, clearing 12
	''' headers leaves 12 objects ready for the next rebuild.
	''' </summary>
	Friend Sub InternalClear()
		Dim visibleHeader As VisibleHeader
		Dim enumerator As VisibleHeaderEnumerator = Me.GetEnumerator()

		While enumerator.MoveNext
			visibleHeader = enumerator.Current
			Me.CacheVisibleHeaderForRecycling(visibleHeader)
		End While

		MyBase.List.Clear()
	End Sub

	Public Overloads Function GetEnumerator() As VisibleHeaderEnumerator
		Return New VisibleHeaderEnumerator(Me)
	End Function

	Public Overloads Sub CopyTo(ByVal array() As VisibleHeader, ByVal index As Int32)
		MyBase.CopyTo(array, index)
	End Sub

	#End Region ' Methods 

	#Region "VisibleHeaderEnumerator Class"

	Public Class VisibleHeaderEnumerator
		Inherits DisposableObjectEnumeratorBase

		Public Sub New(ByVal visibleHeaders As VisibleHeadersCollection)
			MyBase.New(visibleHeaders)
		End Sub

		''' <summary>
		''' Typed Current, which casts the base enumerator's untyped item to VisibleHeader.
		''' </summary>
		Public Overloads ReadOnly Property Current() As VisibleHeader
			Get
				Return CType(DirectCast(Me, IEnumerator).Current, VisibleHeader)
			End Get
		End Property

	End Class

	#End Region ' VisibleHeaderEnumerator Class

End Class

#End Region ' VisibleHeadersCollection Class
