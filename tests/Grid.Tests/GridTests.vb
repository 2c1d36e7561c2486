' The grid as frmWizard joins it: a shown form with an UltraGrid bound to a DataSet table,
' driven through the grid's own key actions, key presses and mouse clicks.
Public Class GridTests
    Implements IDisposable

    ' Opens the input paths the grid's window calls.
    Private Class TestGrid
        Inherits UltraGrid

        ''' <summary>
        ''' Runs one of the grid's own key actions, with both trailing flags False, so a test can
        ''' move between cells or leave edit mode without real keyboard input.
        ''' </summary>
        Public Sub Act(ByVal action As UltraGridAction)
            Me.PerformKeyAction(action, False, False)
        End Sub

        ''' <summary>
        ''' Sends one character through OnKeyPress as the window would; Type relies on this first
        ''' key to put an idle cell into edit mode.
        ''' </summary>
        Public Sub Press(ByVal c As Char)
            Me.OnKeyPress(New KeyPressEventArgs(c))
        End Sub

        Public Sub ClickOn(ByVal element As UIElement)
            ' Aims at the element's middle using integer halves, e.g. Rect X=10 and Width=41 gives
            ' X=30. The same args go to down and up, so no move happens between the press and the
            ' release.
            Dim e As New MouseEventArgs(MouseButtons.Left, 1, element.Rect.X + element.Rect.Width \ 2, element.Rect.Y + element.Rect.Height \ 2, 0)
            Me.OnMouseDown(e)
            Me.OnMouseUp(e)
        End Sub

        ' Presses at a, moves to b and releases there (a drop reads the pointer's position).
        Public Sub Drag(ByVal a As Point, ByVal b As Point)
            Me.OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, a.X, a.Y, 0))
            ' Four moves at quarter steps from a to b; with a.X=0 and b.X=40 they land at 10, 20,
            ' 30 and 40, so the last move already reaches b before the release.
            For i As Integer = 1 To 4
                Me.OnMouseMove(New MouseEventArgs(MouseButtons.Left, 0, a.X + (b.X - a.X) * i \ 4, a.Y + (b.Y - a.Y) * i \ 4, 0))
            Next
            ' PointToScreen converts b from grid client coordinates, because Cursor.Position is in
            ' screen coordinates.
            Cursor.Position = Me.PointToScreen(b)
            Me.OnMouseUp(New MouseEventArgs(MouseButtons.Left, 1, b.X, b.Y, 0))
        End Sub

        ''' <summary>
        ''' Modifiers travel inside keyData, e.g. Keys.Down Or Keys.Shift extends a row selection.
        ''' </summary>
        Public Sub Key(ByVal keyData As Keys)
            Me.OnKeyDown(New KeyEventArgs(keyData))
        End Sub
    End Class

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own form,
    ''' grid, table and value lists, and Dispose tears them down.
    ''' </summary>
    Private ReadOnly form As New Form() With {.Size = New Size(600, 300)}
    Private ReadOnly grid As New TestGrid() With {.Dock = DockStyle.Fill}
    Private ReadOnly table As New DataTable("Authorization")
    Private ReadOnly categories, types As ValueList

    Public Sub New()
        With table.Columns.Add("Key", GetType(Integer))
            .AutoIncrement = True
            ' The seed is 1000 with the default step of 1, so the two rows below get keys 1000 and
            ' 1001, and the next added row gets 1002.
            .AutoIncrementSeed = 1000
        End With
        table.Columns.Add("Name")
        table.Columns.Add("Category")
        table.Columns.Add("FieldType", GetType(Integer))
        ' Nothing for Key lets AutoIncrement fill it. FieldType 3 and 5 are item values in the
        ' FieldType list built below, so they show as Money and Text.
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
        ' Category uses DropDown so free text such as Admin can be typed, while FieldType below
        ' uses DropDownList, whose typed text is matched to an item and stored as that item's
        ' value.
        band.Columns("Category").Style = UltraWinGrid.ColumnStyle.DropDown
        types = grid.DisplayLayout.ValueLists.Add("FieldType")
        For Each t As String In {"Bool", "Date", "Money", "Number", "Text"}
            ' Item values are 1-based positions taken from the growing count: Bool=1, Date=2,
            ' Money=3, Number=4, Text=5.
            types.ValueListItems.Add(types.ValueListItems.Count + 1, t)
        Next
        band.Columns("FieldType").ValueList = types
        band.Columns("FieldType").Style = UltraWinGrid.ColumnStyle.DropDownList
        ' Lets queued window messages run so the shown form and grid have handled them before a
        ' test starts.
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
        ' Activating alone does not start edit mode; the first pressed character does, and SelText
        ' then puts the rest into the editor at its selection. The text needs at least one
        ' character, because text(0) is read.
        c.Activate()
        grid.Press(text(0))
        c.SelText = text.Substring(1)
    End Sub

    ' The list box of the value list window that is open.
    Private Shared Function OpenList() As ListBox
        ' A dropped-down list is found as a visible form whose only control is a ListBox; Nothing
        ' when no such window is open, which ListShown passes on so Assert.Null can check a list
        ' stayed closed.
        For Each f As Form In Application.OpenForms
            If f.Visible AndAlso f.Controls.Count = 1 AndAlso TypeOf f.Controls(0) Is ListBox Then Return DirectCast(f.Controls(0), ListBox)
        Next
        Return Nothing
    End Function

    ' The texts of the value list window that is open.
    Private Function ListShown() As String()
        Dim box As ListBox = OpenList()
        Return If(box Is Nothing, Nothing, box.Items.Cast(Of String)().ToArray())
    End Function

    <Fact>
    Public Sub TypingIntoACellEditsIt()
        Type(Cell(0, "Name"), "Grant")
        ' Tabbing out commits the edit to the DataTable and moves from Name to the next column,
        ' Category.
        grid.Act(UltraGridAction.NextCellByTab)
        Assert.Equal("Grant", table.Rows(0)("Name"))
        Assert.Equal("Category", grid.ActiveCell.Column.Key)
    End Sub

    <Fact>
    Public Sub CategoryCellDropsDownTheCategories()
        ' An item added after setup still shows, after Files in insertion order.
        categories.ValueListItems.Add("Admin", "Admin")
        Cell(1, "Category").DroppedDown = True
        Assert.True(Cell(1, "Category").DroppedDown)
        Assert.Equal({"Files", "Admin"}, ListShown())
    End Sub

    <Fact>
    Public Sub ValueListPicksByKeysAndRaisesTheGridsListEvents()
        categories.ValueListItems.Add("Admin", "Admin")
        Dim picked As UltraGridCell = Nothing
        ' Cancelling BeforeCellListDropDown for FieldType keeps that list closed, so ListShown
        ' gives Nothing at the first assertion.
        AddHandler grid.BeforeCellListDropDown, Sub(s, e) e.Cancel = e.Cell.Column.Key = "FieldType"
        AddHandler grid.CellListSelect, Sub(s, e) picked = e.Cell
        Cell(0, "FieldType").DroppedDown = True
        Assert.Null(ListShown())
        Cell(0, "Category").DroppedDown = True
        ' Down moves from Files to Admin, and Enter picks it, which raises CellListSelect for the
        ' Category cell.
        PressKeys(OpenList(), Keys.Down, Keys.Enter)
        Assert.Same(Cell(0, "Category"), picked)
        ' The picked value reaches the DataTable only once edit mode ends.
        grid.Act(UltraGridAction.ExitEditMode)
        Assert.Equal("Admin", table.Rows(0)("Category"))
    End Sub

    <Fact>
    Public Sub AddNewBoxAddsAnActiveRow()
        Dim box As UIElement = grid.DisplayLayout.UIElement.GetDescendant(GetType(AddNewBoxUIElement))
        ' The box's last child element is clicked; it adds a third row and makes it active.
        grid.ClickOn(box.ChildElements(box.ChildElements.Count - 1))
        Assert.Equal(3, grid.Rows.Count)
        Assert.Same(grid.Rows(2), grid.ActiveRow)
        Type(grid.ActiveRow.Cells("Name"), "Audit")
        ' Activating another row commits the new row's typed Name into the DataTable as its third
        ' row.
        grid.Rows(0).Activate()
        Assert.Equal("Audit", table.Rows(2)("Name"))
    End Sub

    <Fact>
    Public Sub RowAddedToTheTableShows()
        table.Rows.Add(Nothing, "", "", DBNull.Value)
        Assert.Equal(3, grid.Rows.Count)
        ' Through the binding, a row added to the table appears in the grid with the next key,
        ' 1002.
        Assert.Equal(1002, Cell(2, "Key").Value)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheActiveRow()
        grid.Rows(0).Activate()
        ' Removes the row from both the grid and the DataTable, so Write moves up to index 0.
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
        ' GetValue returns the item's index through the ByRef argument; a negative index means the
        ' text is not in the list.
        categories.GetValue(text, index)
        Return index >= 0
    End Function

    <Fact>
    Public Sub ValueListCellShowsTheTextOfItsValueAndStoresTheValueOfItsText()
        ' The stored 3 is shown as the text of its item, Money; typing Number stores that item's
        ' value, 4.
        Assert.Equal("Money", Cell(0, "FieldType").Text)
        Type(Cell(0, "FieldType"), "Number")
        grid.Act(UltraGridAction.ExitEditMode)
        Assert.Equal(4, table.Rows(0)("FieldType"))
    End Sub

    ' --- Features a host turns on ---

    Private Function HeaderOf(ByVal key As String) As UIElement
        ' The header element is found by passing the column's Header as the element's context.
        Return grid.DisplayLayout.UIElement.GetDescendant(GetType(HeaderUIElement), grid.DisplayLayout.Bands(0).Columns(key).Header)
    End Function

    Private Shared Function Center(ByVal element As UIElement) As Point
        Return New Point(element.Rect.X + element.Rect.Width \ 2, element.Rect.Y + element.Rect.Height \ 2)
    End Function

    Private Function Names() As String()
        ' Only rows not hidden after filtering count, read in display order, so sorting, filtering
        ' and grouping show up in the result.
        Return Enumerable.Range(0, grid.Rows.Count).Where(Function(i) Not grid.Rows(i).HiddenResolved).Select(Function(i) Cell(i, "Name").Text).ToArray()
    End Function

    ' A click on an item of the open value list window.
    Private Shared Sub Pick(ByVal text As String)
        ' The pick clicks 2 pixels inside the item's top-left corner and raises only a mouse-up on
        ' the list window.
        Dim box As ListBox = OpenList()
        Dim r As Rectangle = box.GetItemRectangle(box.Items.IndexOf(text))
        MouseUp(box, New Point(r.X + 2, r.Y + 2))
    End Sub

    Private Shared Sub MouseUp(ByVal control As Control, ByVal p As Point)
        Raise(control, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, 0))
    End Sub

    ' Keys pressed in a window that has the focus.
    Private Shared Sub PressKeys(ByVal control As Control, ByVal ParamArray keys As Keys())
        For Each k As Keys In keys
            Raise(control, "OnKeyDown", New KeyEventArgs(k))
        Next
    End Sub

    Private Shared Sub Raise(ByVal control As Control, ByVal method As String, ByVal e As EventArgs)
        ' OnMouseUp and OnKeyDown are Protected on Control, so they are found by reflection on the
        ' Control type and invoked with the event args.
        GetType(Control).GetMethod(method, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(control, {e})
    End Sub

    ' Runs fill on the modal dialog (form class name) once it shows.
    Private Shared Sub WhenShown(ByVal name As String, ByVal fill As Action(Of Form))
        ' The handler is declared first so the lambda can remove itself. A modal dialog blocks the
        ' click that opens it, so fill runs from Application.Idle inside the dialog's loop, only
        ' once the named form is visible, and only once.
        Dim handler As EventHandler = Nothing
        handler = Sub(s, e)
                      Dim f As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible AndAlso x.GetType().Name = name)
                      If f Is Nothing Then Return
                      RemoveHandler Application.Idle, handler
                      fill(f)
                  End Sub
        AddHandler Application.Idle, handler
    End Sub

    Private Function FooterTexts() As String()
        ' Missing area gives an empty array; otherwise VerifyChildElements(True) rebuilds the
        ' child elements from current data before every TextUIElement text is gathered
        ' depth-first.
        Dim area As UIElement = grid.DisplayLayout.UIElement.GetDescendant(GetType(FixedSummaryAreaUIElement))
        Dim texts As New List(Of String)
        Dim walk As Action(Of UIElement) = Nothing
        walk = Sub(el)
                   If TypeOf el Is TextUIElement Then texts.Add(DirectCast(el, TextUIElement).Text)
                   For Each child As UIElement In el.ChildElements
                       walk(child)
                   Next
               End Sub
        If area IsNot Nothing Then
            area.VerifyChildElements(True)
            walk(area)
        End If
        Return texts.ToArray()
    End Function

    <Fact>
    Public Sub HeaderClickSortsAndAgainReverses()
        table.Rows.Add(Nothing, "Audit", "Admin", 1)
        ' The first click sorts ascending and the second click reverses it; clicking Category then
        ' sorts by Admin before Files, giving Audit, Read, Write again.
        grid.ClickOn(HeaderOf("Name"))
        Assert.Equal({"Audit", "Read", "Write"}, Names())
        grid.ClickOn(HeaderOf("Name"))
        Assert.Equal({"Write", "Read", "Audit"}, Names())
        grid.ClickOn(HeaderOf("Category"))
        Assert.Equal({"Audit", "Read", "Write"}, Names())
    End Sub

    <Fact>
    Public Sub HeaderDraggedIntoTheGroupByBoxGroupsAndGroupRowsExpandAndCollapse()
        table.Rows.Add(Nothing, "Audit", "Admin", 1)
        ' The group-by box is present only in the OutlookGroupBy view style.
        grid.DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy
        grid.Drag(Center(HeaderOf("Category")), Center(grid.DisplayLayout.UIElement.GetDescendant(GetType(GroupByBoxUIElement))))
        ' Grouping by Category gives two top-level group rows: Admin at index 0 and Files at index
        ' 1, holding Read and Write.
        Dim group As UltraGridGroupByRow = Assert.IsType(Of UltraGridGroupByRow)(grid.Rows(1))
        Assert.Equal(2, grid.Rows.Count)
        Assert.Equal({"Read", "Write"}, {group.Rows(0).Cells("Name").Text, group.Rows(1).Cells("Name").Text})
        Dim indicator As UIElement = grid.DisplayLayout.UIElement.GetDescendant(GetType(UltraWinGrid.ExpansionIndicatorUIElement), group)
        grid.ClickOn(indicator)
        Assert.True(group.Expanded)
        ' A row element exists only while its group is expanded, so a collapsed group leaves
        ' Write's element absent.
        Assert.NotNull(grid.DisplayLayout.UIElement.GetDescendant(GetType(RowUIElement), group.Rows(1)))
        grid.ClickOn(indicator)
        Assert.False(group.Expanded)
        Assert.Null(grid.DisplayLayout.UIElement.GetDescendant(GetType(RowUIElement), group.Rows(1)))
        ' Regrouping with the active row inside the collapsed group activates that group's row.
        group.Rows(1).Activate()
        group.Expanded = False
        grid.Rows(0).Expanded = True
        Assert.Same(group.Rows(1), grid.ActiveRow)
        grid.Drag(Center(HeaderOf("FieldType")), Center(grid.DisplayLayout.UIElement.GetDescendant(GetType(GroupByBoxUIElement))))
        ' Category stays the first grouping level, so grid.Rows(1) is still the Files group row
        ' that now takes the active state.
        Assert.Same(grid.Rows(1), grid.ActiveRow)
    End Sub

    <Fact>
    Public Sub ColumnResizesAndMovesWithTheMouse()
        grid.DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
        Dim name As UltraGridColumn = grid.DisplayLayout.Bands(0).Columns("Name")
        Dim width As Integer = name.Width
        Dim r As Rectangle = HeaderOf("Name").Rect
        ' The sizing edge begins over the filter button.
        grid.Drag(New Point(r.Right - 2, r.Y + r.Height \ 2), New Point(r.Right + 38, r.Y + r.Height \ 2))
        Assert.Equal(width + 40, name.Width)
        ' Clearing the maximum width leaves the width as it is.
        name.MaxWidth = width + 100
        name.ResetMaxWidth()
        Assert.Equal(width + 40, name.Width)
        ' Dropping the FieldType header 3 pixels inside Name's left edge places it before Name.
        grid.Drag(Center(HeaderOf("FieldType")), New Point(HeaderOf("Name").Rect.X + 3, r.Y + r.Height \ 2))
        Assert.True(grid.DisplayLayout.Bands(0).Columns("FieldType").Header.VisiblePosition < name.Header.VisiblePosition)
    End Sub

    <Fact>
    Public Sub FilterDropDownHidesTheRowsThatFailAndAllShowsThemAgain()
        grid.DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
        Dim button As Func(Of UIElement) = Function() HeaderOf("Name").GetDescendant(GetType(FilterDropDownButtonUIElement))
        grid.ClickOn(button())
        ' The special entries come first, then the column's distinct values.
        Assert.Equal({"(All)", "(Custom)", "(Blanks)", "(NonBlanks)", "Read", "Write"}, ListShown())
        Pick("Write")
        Assert.Equal({"Write"}, Names())
        ' A filter no row meets keeps the headers, so it can be cleared.
        grid.ClickOn(button())
        ' No row has a blank Name, so every row is hidden.
        Pick("(Blanks)")
        Assert.Empty(Names())
        grid.ClickOn(button())
        Pick("(All)")
        Assert.Equal({"Read", "Write"}, Names())
    End Sub

    <Fact>
    Public Sub CustomRowFiltersDialogConditionHidesTheRowsThatFail()
        grid.DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
        WhenShown("CustomRowFiltersDialog",
            Sub(f)
                Dim conditions As UltraGrid = DirectCast(f, CustomRowFiltersDialog).Grid
                conditions.Rows(0).Cells("Operator").DroppedDown = True
                Pick("Greater than")
                ' Greater than 1000 hides Read (key 1000) and keeps Write (key 1001).
                conditions.Rows(0).Cells("Operand").Value = "1000"
                f.AcceptButton.PerformClick()
            End Sub)
        grid.ClickOn(HeaderOf("Key").GetDescendant(GetType(FilterDropDownButtonUIElement)))
        Pick("(Custom)")
        Assert.Equal({"Write"}, Names())
        grid.DisplayLayout.Bands(0).ColumnFilters(grid.DisplayLayout.Bands(0).Columns("Key")).ClearFilterConditions()
        Assert.Equal({"Read", "Write"}, Names())
    End Sub

    <Fact>
    Public Sub CustomRowFiltersDialogOffersTheOperandsOfTheOperator()
        grid.DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
        Dim offered As New List(Of String())
        ' Starts True so the assertion fails when the dialog handler never runs.
        Dim columnSelected As Boolean = True
        WhenShown("CustomRowFiltersDialog",
            Sub(f)
                Dim conditions As UltraGrid = DirectCast(f, CustomRowFiltersDialog).Grid
                For Each op As String In {"Equals", "Matches regular expression"}
                    conditions.Rows(0).Cells("Operator").DroppedDown = True
                    Pick(op)
                    conditions.Rows(0).Cells("Operand").DroppedDown = True
                    offered.Add(ListShown())
                Next
                conditions.DisplayLayout.Bands(0).Columns("Operand").Header.Selected = True
                columnSelected = conditions.Selected.Columns.Count > 0
                f.CancelButton.PerformClick()
            End Sub)
        grid.ClickOn(HeaderOf("Name").GetDescendant(GetType(FilterDropDownButtonUIElement)))
        Pick("(Custom)")
        ' Equals offers special operands then the other columns in brackets, leaving out Name, the
        ' column being filtered.
        Assert.Equal({"(Blanks)", "(DBNull)", "(Empty Text)", "[Key]", "[Category]", "[FieldType]"}, offered(0))
        Assert.Equal("^[A-Z]", offered(1)(0))
        Assert.False(columnSelected)
    End Sub

    <Fact>
    Public Sub FooterFollowsTheFilterAndEditsAndShowsTwoDecimals()
        table.Rows.Add(Nothing, "Open", "Files", 0)
        Dim band As UltraGridBand = grid.DisplayLayout.Bands(0)
        band.Columns("FieldType").ValueList = Nothing
        ' With the value list removed the raw numbers are summarised: (3 + 5 + 0) / 3 = 2.67 at
        ' two decimals; excluding Open gives (3 + 5) / 2 = 4; typing 8 into Write gives (3 + 8) /
        ' 2 = 5.5.
        band.Summaries.Add(SummaryType.Average, Nothing, band.Columns("FieldType"), SummaryPosition.UseSummaryPositionColumn, band.Columns("FieldType"))
        Assert.Equal({"Average = 2.67"}, FooterTexts())
        band.ColumnFilters(band.Columns("Name")).FilterConditions.Add(FilterComparisionOperator.NotEquals, "Open")
        Assert.Equal({"Average = 4"}, FooterTexts())
        Type(Cell(1, "FieldType"), "8")
        grid.Act(UltraGridAction.ExitEditMode)
        Assert.Equal({"Average = 5.5"}, FooterTexts())
    End Sub

    <Fact>
    Public Sub SummaryDialogAddsSummariesTheFooterShows()
        ' BasedOnDataType puts a summary button on the integer Key header but none on the text
        ' Name header.
        grid.DisplayLayout.Override.AllowRowSummaries = AllowRowSummaries.BasedOnDataType
        Assert.Null(HeaderOf("Name").GetDescendant(GetType(RowSummariesButtonUIElement)))
        WhenShown("SummaryDialog",
            Sub(f)
                For Each box As String In {"sumCheckBox", "maximumCheckBox"}
                    DirectCast(f.Controls.Find(box, True)(0), CheckBox).Checked = True
                Next
                f.AcceptButton.PerformClick()
            End Sub)
        grid.ClickOn(HeaderOf("Key").GetDescendant(GetType(RowSummariesButtonUIElement)))
        ' Sum is 1000 + 1001 = 2001, and Maximum is 1001.
        Assert.Equal({"Sum = 2001", "Maximum = 1001"}, FooterTexts())
    End Sub

    <Fact>
    Public Sub ComboDropsDownItsRowsAndThePickedRowGivesValueAndText()
        ' Bound straight to the DataTable: the picked row's Key becomes Value and its Name becomes
        ' Text.
        Dim combo As New UltraCombo() With {.Dock = DockStyle.Top, .DataSource = table, .ValueMember = "Key", .DisplayMember = "Name"}
        Dim picks As Integer = 0
        AddHandler combo.RowSelected, Sub(s, e) picks += 1
        form.Controls.Add(combo)
        combo.ToggleDropdown()
        Application.DoEvents()
        ' The drop-down is taken as the last visible open form other than the test form; its first
        ' control is reused for the second opening.
        Dim list As Control = Application.OpenForms.Cast(Of Form)().Last(Function(f) f.Visible AndAlso f IsNot form).Controls(0)
        MouseUp(list, Center(combo.DisplayLayout.UIElement.GetDescendant(GetType(RowUIElement), combo.Rows(1))))
        Assert.False(combo.IsDroppedDown)
        Assert.Equal(1001, combo.Value)
        Assert.Equal("Write", combo.Text)
        Assert.Equal(1, picks)
        ' Keys in the open list: Up moves to the row above, Enter picks it.
        combo.ToggleDropdown()
        ' From the current row Write, Up moves to Read and Enter picks it, raising RowSelected a
        ' second time.
        PressKeys(list, Keys.Up, Keys.Enter)
        Assert.False(combo.IsDroppedDown)
        Assert.Equal("Read", combo.Text)
        Assert.Equal(2, picks)
    End Sub

    <Fact>
    Public Sub RowsSelectWithTheMouseAndTheKeysAndTabMovesBetweenCells()
        table.Rows.Add(Nothing, "Audit", "Admin", 1)
        Dim selector As Func(Of Integer, UIElement) = Function(i) grid.DisplayLayout.UIElement.GetDescendant(GetType(RowSelectorUIElement), grid.Rows(i))
        grid.ClickOn(selector(0))
        Assert.Equal({grid.Rows(0)}, grid.Selected.Rows.Cast(Of UltraGridRow)())
        ' Each Shift+Down extends the selection one row, ending at row 2 with three rows selected;
        ' plain Up then leaves only row 1 selected.
        grid.Key(Keys.Down Or Keys.Shift)
        grid.Key(Keys.Down Or Keys.Shift)
        Assert.Same(grid.Rows(2), grid.ActiveRow)
        Assert.Equal(3, grid.Selected.Rows.Count)
        grid.Key(Keys.Up)
        Assert.Equal({grid.Rows(1)}, grid.Selected.Rows.Cast(Of UltraGridRow)())
        Cell(1, "Name").Activate()
        ' Tab moves from Name to Category and Shift+Tab moves back.
        grid.Key(Keys.Tab)
        Assert.Equal("Category", grid.ActiveCell.Column.Key)
        grid.Key(Keys.Tab Or Keys.Shift)
        Assert.Equal("Name", grid.ActiveCell.Column.Key)
    End Sub

End Class
