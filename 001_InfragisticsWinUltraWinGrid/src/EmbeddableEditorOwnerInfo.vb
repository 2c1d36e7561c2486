Imports Infragistics.Win

''' <summary>
''' The owner an UltraGridColumn hands to its embeddable editor. The owner context is the row
''' whose cell is shown or edited.
''' </summary>
Friend Class EmbeddableEditorOwnerInfo
    Inherits EmbeddableEditorOwnerBase

    Private ReadOnly column As UltraGridColumn

    Friend Sub New(ByVal column As UltraGridColumn)
        Me.column = column
    End Sub

    Friend Shared Function GetOwnerContext(ByVal cellElement As CellUIElement) As Object
        Return cellElement.Row
    End Function

    Public Overrides Function GetValue(ByVal ownerContext As Object) As Object
        Dim row As UltraGridRow = TryCast(ownerContext, UltraGridRow)
        Return If(row Is Nothing, Nothing, row.GetCellValue(Me.column))
    End Function

    Public Overrides Function GetText(ByVal ownerContext As Object) As String
        Return Me.column.GetCellText(TryCast(ownerContext, UltraGridRow))
    End Function

    Public Overrides Function GetDataType(ByVal ownerContext As Object) As Type
        Return Me.column.DataType
    End Function

    Public Overrides Function GetValueList(ByVal ownerContext As Object) As IValueList
        Return Me.column.ValueList
    End Function

    Public Overrides Function IsMultiLine(ByVal ownerContext As Object) As Boolean
        Return Me.column.IsCellMultiLine
    End Function

    ' A press on the cell's editor element starts activation and edit mode in the cell.
    Public Overrides Sub OnEditorMouseDown(ByVal element As EmbeddableUIElementBase, ByVal e As EmbeddableMouseDownEventArgs)
        Dim cellElement As CellUIElement = TryCast(element.Parent, CellUIElement)
        If cellElement IsNot Nothing Then cellElement.OnEmbeddableElementMouseDown(element, e)
    End Sub
End Class
