' An UltraGrid and an UltraCombo on a form over a small DataTable.
Module Program

    Sub Main()
        ' Six rows in three categories, two in each, so grouping by Category yields three groups
        ' of two rows.
        Dim table As New DataTable("Products")
        table.Columns.Add("Id", GetType(Integer))
        table.Columns.Add("Name")
        table.Columns.Add("Category")
        table.Columns.Add("Price", GetType(Decimal))
        table.Columns.Add("Stock", GetType(Integer))
        table.Rows.Add(1, "Apple", "Fruit", 1.2D, 40)
        table.Rows.Add(2, "Pear", "Fruit", 1.5D, 25)
        table.Rows.Add(3, "Carrot", "Vegetable", 0.8D, 60)
        table.Rows.Add(4, "Leek", "Vegetable", 2.1D, 12)
        table.Rows.Add(5, "Bread", "Bakery", 2.5D, 8)
        table.Rows.Add(6, "Cake", "Bakery", 9.9D, 3)

        Dim form As New Form() With {.Text = "Grid example", .Size = New Size(720, 480)}
        Dim grid As New UltraGrid() With {.Dock = DockStyle.Fill, .DataSource = table}
        With grid.DisplayLayout
            ' OutlookGroupBy shows an area where a column header can be dropped to group the rows,
            ' for example Category into Fruit, Vegetable and Bakery.
            .ViewStyleBand = ViewStyleBand.OutlookGroupBy
            .Override.HeaderClickAction = HeaderClickAction.SortSingle
            .Override.AllowRowFiltering = DefaultableBoolean.True
            .Override.AllowRowSummaries = AllowRowSummaries.BasedOnDataType
        End With
        ' The combo binds to the same DataTable, showing each product's Name while its value is
        ' the Integer Id; picking Pear gives 2.
        Dim combo As New UltraCombo() With {.Dock = DockStyle.Top, .DataSource = table, .ValueMember = "Id", .DisplayMember = "Name"}
        ' Adding the filling grid first keeps it in front of the z-order, so WinForms docks the
        ' combo to the top first and the grid fills only the space left below it.
        form.Controls.Add(grid)
        form.Controls.Add(combo)
        ' Application.Run shows the form and returns only when the form is closed.
        Application.Run(form)
    End Sub

End Module
