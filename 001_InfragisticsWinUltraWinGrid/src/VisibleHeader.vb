' Pairs one header with its horizontal origin inside a column scroll region. Initialize rebinds
' the pair and moves the property-change subscription from the old header to the new one. Any
' change raised by the bound header is then passed to the owning region through
' OnHeaderPropChange.
#Region "Imports"
Imports System
Imports System.Drawing
Imports Infragistics.Win
Imports Infragistics.Shared
#End Region ' Imports

#Region "VisibleHeader Class"

Public NotInheritable Class VisibleHeader
	Inherits SubObjectBase

	Friend Sub New(ByVal colScrollRegion As ColScrollRegion)
		Me.colScrollRegion = colScrollRegion
	End Sub

	#Region "Private Vars"

	Private _origin As Int32 = 0
	Private _header As HeaderBase = Nothing
	Private colScrollRegion As ColScrollRegion = Nothing

	#End Region 'Private Vars

	Friend Sub Initialize(ByVal header As HeaderBase, ByVal origin As Int32)
		' Unhooking first stops a reused instance from still passing on changes from its former
		' header. Passing Nothing leaves it unbound.
		If Nothing IsNot Me._header Then RemoveHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler

		Me._header = header

		Me._origin = origin

		If Nothing IsNot Me._header Then AddHandler Me._header.SubObjectPropChanged, Me.SubObjectPropChangeHandler
	End Sub

	Public ReadOnly Property Header() As HeaderBase
		Get
			Return Me._header
		End Get
	End Property

	Public ReadOnly Property Origin() As Int32
		Get
			Return Me._origin
		End Get
	End Property

	Public ReadOnly Property Extent() As Int32
		Get
			' Extent is read live from the bound header, so it only has meaning after Initialize
			' was given a header.
			Return Me._header.Extent
		End Get
	End Property

	Protected Overrides Sub OnSubObjectPropChanged(ByVal propChange As PropChangeInfo)
		Me.colScrollRegion.OnHeaderPropChange(Me, propChange)
	End Sub

End Class

#End Region ' VisibleHeader Class
