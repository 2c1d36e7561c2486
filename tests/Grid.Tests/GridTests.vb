' The grid as frmWizard joins it: a shown form with an UltraGrid bound to a DataSet table,
' driven through the grid's own key actions, key presses and mouse clicks.
Public Class GridTests
    Implements IDisposable

    ' Opens the input paths the grid's window calls.
    Private Class TestGrid
        Inherits UltraGrid

        Public Sub Act(ByVal action As UltraGridAction)
            Me.PerformKeyAction(action, False, False)
        End Sub

        Public Sub Press(ByVal c As Char)
            Me.OnKeyPress(New KeyPressEventArgs(c))
        End Sub

        Public Sub ClickOn(ByVal element As UIElement)
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, element.Rect.X + element.Rect.Width \ 2, element.Rect.Y + element.Rect.Height \ 2, 0)
            Me.OnMouseDown(e)
            Me.OnMouseUp(e)
        End Sub
    End Class

    Private ReadOnly form As New Form() With {.Size = New Size(600, 300)}
    Private ReadOnly grid As New TestGrid() With {.Dock = DockStyle.Fill}
    Private ReadOnly table As New DataTable("Authorization")
    Private ReadOnly categories, types As ValueList

    Public Sub New()
        With table.Columns.Add("Key", GetType(Integer))
            .AutoIncrement = True
            .AutoIncrementSeed = 1000
        End With
        table.Columns.Add("Name")
        table.Columns.Add("Category")
        table.Columns.Add("FieldType", GetType(Integer))
        table.Rows.Add(Nothing, "Read", "Files", 3)
        table.Rows.Add(Nothing, "Write", "Files", 5)
        Dim ds As New DataSet()
        ds.Tables.Add(table)
        grid.DataSource = ds
        grid.DataMember = "Authorization"
        form.Controls.Add(grid)
        form.Show()
        ' As frmWizard's Gridlayout does on Load.
        Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
        categories = grid.DisplayLayout.ValueLists.Add("Categories")
        categories.ValueListItems.Add("Files", "Files")
        band.Columns("Category").ValueList = categories
        band.Columns("Category").Style = UltraWinGrid.ColumnStyle.DropDown
        types = grid.DisplayLayout.ValueLists.Add("FieldType")
        For Each t As String In {"Bool", "Date", "Money", "Number", "Text"}
            types.ValueListItems.Add(types.ValueListItems.Count + 1, t)
        Next
        band.Columns("FieldType").ValueList = types
        band.Columns("FieldType").Style = UltraWinGrid.ColumnStyle.DropDownList
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
    End Sub

    Private Function Cell(ByVal row As Integer, ByVal key As String) As UltraGridCell
        Return grid.Rows(row).Cells(key)
    End Function

    ' Types text into a cell: the first key starts edit mode, the rest goes to the editor.
    Private Sub Type(ByVal c As UltraGridCell, ByVal text As String)
        c.Activate()
        grid.Press(text(0))
        c.SelText = text.Substring(1)
    End Sub

    ' The texts of the value list window that is open.
    Private Function ListShown() As String()
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.Controls.Count = 1 AndAlso TypeOf f.Controls(0) Is ListBox Then
                Return DirectCast(f.Controls(0), ListBox).Items.Cast(Of String)().ToArray()
            End If
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub ShowsTheRowsAndColumnCaptions()
        Assert.Equal(2, grid.Rows.Count)
        Assert.Equal("Write", Cell(1, "Name").Text)
        Dim header As HeaderBase = grid.DisplayLayout.Bands(0).Columns("Name").Header
        Assert.Equal("Name", header.Caption)
        Assert.NotNull(grid.DisplayLayout.UIElement.GetDescendant(GetType(HeaderUIElement), header))
    End Sub

    <Fact>
    Public Sub TypingIntoACellEditsIt()
        Type(Cell(0, "Name"), "Grant")
        grid.Act(UltraGridAction.NextCellByTab)
        Assert.Equal("Grant", table.Rows(0)("Name"))
        Assert.Equal("Category", grid.ActiveCell.Column.Key)
    End Sub

    <Fact>
    Public Sub CategoryCellDropsDownTheCategories()
        categories.ValueListItems.Add("Admin", "Admin")
        Cell(1, "Category").DroppedDown = True
        Assert.True(Cell(1, "Category").DroppedDown)
        Assert.Equal({"Files", "Admin"}, ListShown())
    End Sub

    <Fact>
    Public Sub FieldTypeCellDropsDownItsFiveTypes()
        Cell(0, "FieldType").DroppedDown = True
        Assert.Equal({"Bool", "Date", "Money", "Number", "Text"}, ListShown())
    End Sub

    <Fact>
    Public Sub AddNewBoxAddsAnActiveRow()
        Dim box As UIElement = grid.DisplayLayout.UIElement.GetDescendant(GetType(AddNewBoxUIElement))
        grid.ClickOn(box.ChildElements(box.ChildElements.Count - 1))
        Assert.Equal(3, grid.Rows.Count)
        Assert.Same(grid.Rows(2), grid.ActiveRow)
        Type(grid.ActiveRow.Cells("Name"), "Audit")
        grid.Rows(0).Activate()
        Assert.Equal("Audit", table.Rows(2)("Name"))
    End Sub

    <Fact>
    Public Sub RowAddedToTheTableShows()
        table.Rows.Add(Nothing, "", "", DBNull.Value)
        Assert.Equal(3, grid.Rows.Count)
        Assert.Equal(1002, Cell(2, "Key").Value)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheActiveRow()
        grid.Rows(0).Activate()
        grid.ActiveRow.Delete(False)
        Assert.Equal(1, table.Rows.Count)
        Assert.Equal(1, grid.Rows.Count)
        Assert.Equal("Write", Cell(0, "Name").Text)
    End Sub

    <Fact>
    Public Sub ClearingTheTableEmptiesTheGrid()
        table.Clear()
        Assert.Equal(0, grid.Rows.Count)
    End Sub

    <Fact>
    Public Sub LeavingAnEditedCategoryRaisesBeforeExitEditMode()
        ' frmWizard's FillCategories.
        AddHandler grid.BeforeExitEditMode,
            Sub(s, e)
                Dim text As String = grid.ActiveCell.Text
                If grid.ActiveCell.Column.Key = "Category" AndAlso Not ListHas(text) Then categories.ValueListItems.Add(text, text)
            End Sub
        Type(Cell(0, "Category"), "Admin")
        Cell(1, "Name").Activate()
        Assert.True(ListHas("Admin"))
        Assert.Equal("Admin", table.Rows(0)("Category"))
    End Sub

    Private Function ListHas(ByVal text As String) As Boolean
        Dim index As Integer
        categories.GetValue(text, index)
        Return index >= 0
    End Function

    <Fact>
    Public Sub SortedColumnsOrderTheRows()
        Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
        band.SortedColumns.Add(band.Columns("Name"), True, False)
        Assert.Equal("Write", Cell(0, "Name").Text)
        band.SortedColumns.Add(band.Columns("Name"), False, False)
        Assert.Equal("Read", Cell(0, "Name").Text)
    End Sub

    <Fact>
    Public Sub ValueListCellShowsTheTextOfItsValueAndStoresTheValueOfItsText()
        Assert.Equal("Money", Cell(0, "FieldType").Text)
        Type(Cell(0, "FieldType"), "Number")
        grid.Act(UltraGridAction.ExitEditMode)
        Assert.Equal(4, table.Rows(0)("FieldType"))
    End Sub

End Class
