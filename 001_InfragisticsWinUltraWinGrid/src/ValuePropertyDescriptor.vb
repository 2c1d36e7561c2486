' Exposes each item of a band's list as a single property whose value is the item itself. GetValue
' returns the component unchanged. SetValue replaces the list entry at the row's ListIndex, then
' decrements the row's verified version. Whether the property is read-only follows the band.
Option Strict On

#Region "Using directives"

Imports System.ComponentModel

#End Region

Friend Class ValuePropertyDescriptor
Inherits PropertyDescriptor

Private type As Type = Nothing
Private band As UltraGridBand = Nothing

Friend Sub New(ByVal type As Type, ByVal band As UltraGridBand, ByVal name As String)
MyBase.New(name, Nothing)
        Me.type = type
        Me.band = band
End Sub

Public Overrides ReadOnly Property IsReadOnly() As Boolean
Get
            Return Me.band.IsReadOnly

End Get
End Property

Public Overrides ReadOnly Property PropertyType() As System.Type
Get
Return Me.type

End Get
End Property

Public Overrides ReadOnly Property ComponentType() As System.Type
Get
Return Me.type

End Get
End Property

Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
Return False
End Function

Public Overrides Function GetValue(ByVal component As Object) As Object
Return component
End Function

Public Overrides Sub ResetValue(ByVal component As Object)
End Sub

Public Overrides Sub SetValue(ByVal rowObject As Object, ByVal value As Object)
' The cast throws unless rowObject is an UltraGridRow. The value overwrites the whole list entry
' rather than a member of it.
Dim row As UltraGridRow = CType(rowObject, UltraGridRow)

Me.band.List(row.ListIndex) = value
row.InternalDecrementVerifiedVersion()
End Sub

Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
Return True
End Function

End Class
