' Creates one table through part 002 (DatabaseExtension) on the ADOX stand-in, which writes it to a
' SQLite file, then prints what the file holds.
' Usage: mono DatabaseExtensionExample.exe [file]
Imports DatabaseExtension
Imports SQLitePCL

Module Program
    Sub Main(args As String())
        Dim dbFile As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "DatabaseExtensionExample.db"))
        ' Deleting any earlier file makes each run start from an empty database, so the listing
        ' below shows only what this run created.
        If File.Exists(dbFile) Then File.Delete(dbFile)

        Dim db As New DatabasesUtilities()
        ' When CreateDatabase returns False the example ends here, before any table is built or
        ' anything is printed.
        If Not db.CreateDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbFile) Then Return

        Dim customers As Tables = db.CreateTable("Customers")
        customers.AddColumns("Customer_ID", DataTypes.Int1)
        customers.AddColumns("Customer_Name", DataTypes.VarChar, 100)
        customers.AddColumns("Customer_Since", DataTypes.DateTime)
        customers.AddColumns("Customer_Active", DataTypes.Bit)
        ' SetAutoNumber, AddKey, AddIndex and AddColumnAtributes all refer to columns by the names
        ' given to AddColumns above.
        customers.SetAutoNumber("Customer_ID")
        customers.AddKey("PK_Customers", KeyTypes.Primary, "Customer_ID")
        customers.AddIndex("Customer_Name", "IX_Customers_Name", False, False, True, IndexAllowNulls.DisallowNull)
        customers.AddColumnAtributes("Customer_Since", ColumnAttributes.AllowNull)
        ' The Tables object configured above is passed to AddTable, and its result is printed as
        ' returned.
        Console.WriteLine("AddTable: " & db.AddTable(customers))

        ' Read the file back with SQLite itself.
        Dim con As sqlite3 = Nothing
        Dim st As sqlite3_stmt = Nothing
        raw.sqlite3_open_v2(dbFile, con, raw.SQLITE_OPEN_READONLY, Nothing)
        ' Names starting with sqlite belong to SQLite itself and are left out; sorting type
        ' descending lists 'table' rows before 'index' rows, because t sorts after i.
        raw.sqlite3_prepare_v2(con, "SELECT type, name, sql FROM sqlite_master WHERE name NOT LIKE 'sqlite%' ORDER BY type DESC, name", st)
        Console.WriteLine("Tables of " & dbFile & ":")
        ' sqlite3_step returns SQLITE_ROW once per result row, so the loop stops at SQLITE_DONE or
        ' at any error code.
        While raw.sqlite3_step(st) = raw.SQLITE_ROW
            Console.WriteLine(raw.sqlite3_column_text(st, 0).utf8_to_string() & " " & raw.sqlite3_column_text(st, 1).utf8_to_string() & ": " & raw.sqlite3_column_text(st, 2).utf8_to_string())
        End While
        ' The statement is released before the connection it was prepared on.
        st.Dispose()
        con.Dispose()
    End Sub
End Module
