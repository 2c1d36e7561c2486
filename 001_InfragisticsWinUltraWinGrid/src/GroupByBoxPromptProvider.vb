''' <summary>
''' Supplies a text element's text by reading the Prompt of the group-by box that belongs to the
''' GroupByBoxUIElement given to the constructor, so the element passed to GetText is ignored; it
''' returns an empty string when that element or its box is Nothing.
''' </summary>
Friend Class GroupByBoxPromptProvider
	Inherits TextProviderBase

	Private groupByBoxElement As GroupByBoxUIElement = Nothing

#Region "Constructor (Internal)"
	Friend Sub New(ByVal groupByBoxElement As GroupByBoxUIElement)
		MyBase.New(groupByBoxElement)
		Me.groupByBoxElement = groupByBoxElement
	End Sub
#End Region ' Constructor (Internal)

	' Added GroupByBox property.
	' 
#Region "GroupByBox"

	Private ReadOnly Property GroupByBox() As GroupByBox
		Get
			If groupByBoxElement Is Nothing Then Return Nothing
			Return groupByBoxElement.GroupByBox
		End Get
	End Property

#End Region ' GroupByBox

	' Overrode GetText.
	' 
	Public Overrides Function GetText(ByVal element As DependentTextUIElement) As String
		If Me.GroupByBox Is Nothing Then Return String.Empty

		Return Me.GroupByBox.Prompt
	End Function

End Class
