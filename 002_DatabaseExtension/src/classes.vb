' Builds and changes a database schema through ADOX: DatabasesUtilities owns a catalog and an
' ADODB connection, and Tables wraps one ADOX table that collects columns, keys and indexes before
' it is appended. A connection must come first, from OpenConnection or CreateDatabase, because the
' catalog works through it. CreateTable ties the new table to the catalog, so provider properties
' such as autoincrement exist before AddTable appends it. Each method that can fail prints the
' exception to the console and swallows it, so a False result is the only sign of failure, and the
' Sub methods give none.
Imports ADODB
Imports ADOX
Imports System
Public Class DatabasesUtilities
    Private m_Catalog As ADOX.Catalog
    Private m_connection As ADODB.Connection
    ''' <summary>
    ''' CreateTable returns this field, so if construction throws, the caller gets the previously
    ''' made table, or the unnamed one created here.
    ''' </summary>
    Private catalog_table As New DatabaseExtension.Tables
    Sub New()
        m_Catalog = New ADOX.Catalog
        m_connection = New ADODB.Connection
    End Sub
    Public ReadOnly Property CurrentCatalog() As ADOX.Catalog
        Get
            Return m_Catalog
        End Get
    End Property
    ''' <summary>
    ''' Setting the catalog's ActiveConnection after Open lets later schema calls run against that
    ''' database. The parameter has no type, so any value is passed on to Open.
    ''' </summary>
    Public Function OpenConnection(ByVal connectionString) As Boolean


        Try

            m_connection.Open(connectionString)
            m_Catalog.ActiveConnection = m_connection

        Catch ex As Exception
            Console.WriteLine(ex.ToString)

            Return False
        End Try

        Return True
    End Function

    Public Function CloseConnection() As Boolean

        Try

            m_connection.Close()

        Catch ex As Exception
            Console.WriteLine(ex.ToString)

            Return False
        End Try

        Return True
    End Function

    Public Function CreateDatabase(ByVal connectionString As String) As Boolean

        Try
            m_Catalog.Create(connectionString)
            ' Create opens a connection to the new database, which replaces the constructor's
            ' connection so that CloseConnection closes this one.
            m_connection = CType(m_Catalog.ActiveConnection, ADODB.Connection)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)

            Return False
        End Try

        Return True
    End Function


    Public Function CreateTable(ByVal tableName As String) As DatabaseExtension.Tables
        Try
            catalog_table = New DatabaseExtension.Tables(tableName)

            ' A parent catalog makes provider-specific column properties available, which
            ' SetAutoNumber relies on. The table is still not in the database until AddTable.
            catalog_table.m_Table.ParentCatalog = m_Catalog
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

        Return catalog_table
    End Function
    Public Function AddTable(ByVal table As DatabaseExtension.Tables) As Boolean
        Try
            Me.m_Catalog.Tables.Append(table.m_Table)


        Catch ex As Exception
            Console.WriteLine(ex.ToString)

            Return False
        End Try

        Return True

    End Function

End Class
Public Class Tables
    Protected Friend m_Table As ADOX.Table
    Sub New()
        m_Table = New ADOX.Table
    End Sub
    Sub New(ByVal tableName As String)
        m_Table = New ADOX.Table
        m_Table.Name = tableName
    End Sub
    Property Name() As String

        Get
            Return m_Table.Name
        End Get

        Set(ByVal ColumnsName As String)
            m_Table.Name = ColumnsName
        End Set

    End Property
    Protected Friend Property ParentCatalog() As ADOX.Catalog
        Get
            Return Me.m_Table.ParentCatalog
        End Get

        Set(ByVal value As ADOX.Catalog)
            Me.m_Table.ParentCatalog = value
        End Set
    End Property
    Sub AddColumns(ByVal columnName As String)

        Try

            ' With no type given, the column is variable-length Unicode text, the same ADO code
            ' 202 as DataTypes.VarChar.
            m_Table.Columns.Append(columnName, ADOX.DataTypeEnum.adVarWChar)

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

    End Sub
    Sub AddColumns(ByVal columnName As String, ByVal dataType As DatabaseExtension.DataTypes)

        Try

            ' The DataTypes values are ADO type codes, so the enum passes straight through as the
            ' column type.
            m_Table.Columns.Append(columnName, dataType)

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

    End Sub
    Sub AddColumns(ByVal columnName As String, ByVal dataType As DatabaseExtension.DataTypes, ByVal defineSize As Integer)

        Try

            m_Table.Columns.Append(columnName, dataType, defineSize)

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

    End Sub
    Sub AddColumnAtributes(ByVal columnName As String, ByVal attributes As DatabaseExtension.ColumnAttributes)


        Try
            ' Replaces the column's attributes rather than adding to them; combine flags with Or,
            ' e.g. Fixed Or AllowNull = 3.
            Me.m_Table.Columns(columnName).Attributes = attributes


        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Builds a one-column index. The IndexAllowNulls values 0, 1, 2 and 4 are the ADOX
    ''' null-handling codes, so nullable is assigned directly.
    ''' </summary>
    Sub AddIndex(ByVal columnName As String, ByVal name As String, ByVal clustered As Boolean, ByVal primaryKey As Boolean, ByVal unique As Boolean, ByVal nullable As DatabaseExtension.IndexAllowNulls)

        Try

            Dim prmKey As ADOX.Index

            prmKey = New ADOX.Index()

            With prmKey

                .Clustered = clustered

                .Name = name

                .PrimaryKey = primaryKey


                .Unique = unique
                .IndexNulls = nullable
                .Columns.Append(columnName)
            End With


            Me.m_Table.Indexes.Append(prmKey)

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try

    End Sub

    Sub AddKey(ByVal keyName As String)
        Try
            Me.m_Table.Keys.Append(keyName, ADOX.KeyTypeEnum.adKeyPrimary)

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    Sub AddKey(ByVal keyName As String, ByVal keyType As DatabaseExtension.KeyTypes)
        Try
            Me.m_Table.Keys.Append(keyName, keyType)

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' KeyTypes 1, 2 and 3 match the ADOX primary, foreign and unique key codes. The empty string
    ''' leaves the related table unset, which suits primary and unique keys.
    ''' </summary>
    Sub AddKey(ByVal keyName As String, ByVal keyType As DatabaseExtension.KeyTypes, ByVal columnName As String)
        Try
            Me.m_Table.Keys.Append(keyName, keyType, columnName, "")

        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    Sub AddKey(ByVal keyName As String, ByVal keyType As DatabaseExtension.KeyTypes, ByVal columnName As String, ByVal realatedTable As String)
        Try
            Me.m_Table.Keys.Append(keyName, keyType, columnName, realatedTable, "")
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' For a foreign key, relatedColumn names the column in realatedTable that columnName refers
    ''' to.
    ''' </summary>
    Sub AddKey(ByVal keyName As String, ByVal keyType As DatabaseExtension.KeyTypes, ByVal columnName As String, ByVal realatedTable As String, ByVal relatedColumn As String)
        Try
            Me.m_Table.Keys.Append(keyName, keyType, columnName, realatedTable, relatedColumn)
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' The autoincrement property exists only once the table has a parent catalog, as CreateTable
    ''' sets it. On a table made with New Tables, this line fails and only logs the error.
    ''' </summary>
    Sub SetAutoNumber(ByVal columnName As String)
        Try
            Me.m_Table.Columns(columnName).Properties("autoincrement").Value = True
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub


End Class
