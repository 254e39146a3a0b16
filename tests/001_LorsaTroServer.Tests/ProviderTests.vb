Imports LorsaTro.Server

''' <summary>
''' The provider as a caller uses it, against the service stand-in and MariaDB.
''' </summary>
Public Class ProviderTests
    Implements IClassFixture(Of ServiceFixture)

    ''' <summary>
    ''' xUnit makes one ServiceFixture for the whole class and hands it to every test instance, so
    ''' all tests here reach the same server through its ConnectionString.
    ''' </summary>
    Private ReadOnly fixture As ServiceFixture

    Sub New(fixture As ServiceFixture)
        Me.fixture = fixture
    End Sub

    ''' <summary>
    ''' Each connection comes from the provider's factory and is opened before it is returned, so a
    ''' server that cannot be reached fails at this call. The caller owns the connection and
    ''' disposes it with Using.
    ''' </summary>
    Private Function Open() As DbConnection
        Dim connection = DbProviderFactoryService.Instance.CreateConnection()
        connection.ConnectionString = fixture.ConnectionString
        connection.Open()
        Return connection
    End Function

    ''' <summary>Opens a connection on an emptied table.</summary>
    Private Function OpenItems() As DbConnection
        Dim connection = Open()
        Run(connection, "CREATE TABLE IF NOT EXISTS provider_tests (id INT AUTO_INCREMENT PRIMARY KEY, name VARCHAR(50), qty INT, price DOUBLE, made DATETIME)")
        Run(connection, "TRUNCATE TABLE provider_tests")
        Return connection
    End Function

    Private Function Command(connection As DbConnection, sql As String, ParamArray values() As Object) As DbCommand
        Dim cmd = connection.CreateCommand()
        cmd.CommandText = sql
        For i = 0 To values.Length - 1
            Dim parameter = cmd.CreateParameter()
            parameter.ParameterName = "@p" & i
            parameter.Value = values(i)
            cmd.Parameters.Add(parameter)
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' The result is the affected-row count from ExecuteNonQuery, which the write tests compare
    ''' with 1 and 2.
    ''' </summary>
    Private Function Run(connection As DbConnection, sql As String, ParamArray values() As Object) As Integer
        Return Command(connection, sql, values).ExecuteNonQuery()
    End Function

    <Fact>
    Public Sub SelectReadsTheRowsThroughTheReader()
        Using connection = OpenItems()
            Run(connection, "INSERT INTO provider_tests (name, qty, price) VALUES ('bolts', 40, 0.25), ('nuts', 25, 0.5)")
            ' The rows are sorted by id, and after the truncate 'bolts' gets id 1, so it is always
            ' read first.
            Using reader As IDataReader = Command(connection, "SELECT id, name, qty, price FROM provider_tests ORDER BY id").ExecuteReader()
                Assert.Equal(4, reader.FieldCount)
                Assert.True(reader.Read())
                Assert.Equal("name", reader.GetName(1))
                ' Column lookup by name ignores case: "QTY" finds the column created as qty at
                ' ordinal 2.
                Assert.Equal(2, reader.GetOrdinal("QTY"))
                ' The INT columns come back boxed as Long (1L here, 40L in the values array),
                ' while GetInt32 and GetInt64 give the same stored 40 as either width.
                Assert.Equal(1L, reader.GetValue(0))
                Assert.Equal("bolts", reader.GetString(1))
                Assert.Equal(40, reader.GetInt32(2))
                Assert.Equal(40L, reader.GetInt64(2))
                Assert.Equal(0.25, reader.GetDouble(3))
                Assert.Equal("bolts", reader("name"))
                Assert.Equal("bolts", reader(1))
                ' In VB, values(5) makes six slots, indexes 0 to 5. GetValues fills only the first
                ' FieldCount slots, 4 of them, and returns 4, so the last two stay Nothing, as the
                ' next assertion expects.
                Dim values(5) As Object
                Assert.Equal(4, reader.GetValues(values))
                Assert.Equal({1L, "bolts", 40L, 0.25, Nothing, Nothing}, values)
                Assert.True(reader.Read())
                Assert.Equal("nuts", reader(1))
                Assert.False(reader.Read())
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ParameterisedWritesCommitForOtherConnections()
        Using connection = OpenItems()
            ' The commands never set a Transaction property. The test relies on statements run on
            ' the connection joining the transaction opened on it.
            Dim transaction = connection.BeginTransaction()
            Assert.Equal(1, Run(connection, "INSERT INTO provider_tests (name, qty) VALUES (@p0, @p1)", "bolts", 40))
            Assert.Equal(1, Run(connection, "INSERT INTO provider_tests (name, qty) VALUES (@p0, @p1)", "nuts", 25))
            ' Both rows match qty > 0 (40 and 25), so 2 rows change, and nuts goes from 25 to 30.
            Assert.Equal(2, Run(connection, "UPDATE provider_tests SET qty = qty + @p0 WHERE qty > @p1", 5, 0))
            transaction.Commit()
        End Using
        ' A second connection sees the rows only because the transaction was committed before the
        ' first connection was disposed.
        Using other = Open()
            ' 30L is the updated qty of nuts, boxed as Long like every INT read here. COUNT(*)
            ' also comes back as a Long.
            Assert.Equal(30L, Command(other, "SELECT qty FROM provider_tests WHERE name = @p0", "nuts").ExecuteScalar())
            Assert.Equal(2L, Command(other, "SELECT COUNT(*) FROM provider_tests").ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub RollbackLeavesNothingBehind()
        Using connection = OpenItems()
            Dim transaction = connection.BeginTransaction()
            Run(connection, "INSERT INTO provider_tests (name, qty) VALUES (@p0, @p1)", "bolts", 40)
            transaction.Rollback()
            ' The count runs on the same connection after the rollback. The table was emptied by
            ' OpenItems, so 0 means the insert was undone.
            Assert.Equal(0L, Command(connection, "SELECT COUNT(*) FROM provider_tests").ExecuteScalar())
        End Using
    End Sub

    <Fact>
    Public Sub ParametersOfSeveralTypesRoundTrip()
        ' The time has whole seconds because a plain DATETIME column keeps no fractions of a
        ' second, so milliseconds would not come back equal.
        Dim made = New Date(2024, 2, 29, 13, 45, 10)
        Using connection = OpenItems()
            ' In VB, "" inside a string is one quote mark, so the name is wing nut "M8". It
            ' round-trips only if the value reaches the server intact as a parameter.
            Dim insert = Command(connection, "INSERT INTO provider_tests (name, qty, price, made) VALUES (@p0, @p1, @p2, @p3)", "wing nut ""M8""", 7, 1.125, made)
            ' The explicit Int32 type on @p1 is set after Command has built the parameter. The
            ' value still reads back as 7L.
            insert.Parameters(1).DbType = DbType.Int32
            insert.ExecuteNonQuery()
            ' DBNull.Value in all four parameters stores SQL NULL in every column of the second
            ' row.
            Run(connection, "INSERT INTO provider_tests (name, qty, price, made) VALUES (@p0, @p1, @p2, @p3)", DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value)
            Using reader = Command(connection, "SELECT name, qty, price, made FROM provider_tests ORDER BY id").ExecuteReader()
                reader.Read()
                ' 1.125 is exact in binary (9/8), so the DOUBLE compares equal with no tolerance.
                Assert.Equal(New Object() {"wing nut ""M8""", 7L, 1.125, made}, Enumerable.Range(0, 4).Select(Function(i) reader.GetValue(i)))
                reader.Read()
                ' The provider's reader hands back Nothing for NULL columns, not DBNull.Value,
                ' which is why Assert.Null holds.
                Assert.All(Enumerable.Range(0, 4), Sub(i) Assert.Null(reader.GetValue(i)))
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub ParametersAreFoundByNameAndByObject()
        ' The connection is never opened, so building and searching the parameter collection needs
        ' no server.
        Dim parameters = Command(DbProviderFactoryService.Instance.CreateConnection(), "SELECT @p0 + @p1", 2, 3).Parameters
        Assert.True(parameters.Contains("@p1"))
        ' Contains looks up parameter names, not values: 3 is the value of @p1, so "3" is not
        ' found.
        Assert.False(parameters.Contains("3"))
        Assert.Equal(1, parameters.IndexOf(parameters(1)))
    End Sub

    <Fact>
    Public Sub DataAdapterFillsATable()
        Using connection = OpenItems()
            Run(connection, "INSERT INTO provider_tests (name, qty) VALUES ('bolts', 40), ('nuts', 25)")
            Dim adapter = DbProviderFactoryService.Instance.CreateDataAdapter()
            adapter.SelectCommand = Command(connection, "SELECT name, qty FROM provider_tests ORDER BY id")
            Dim table As New DataTable
            Assert.Equal(2, adapter.Fill(table))
            Assert.Equal({"name", "qty"}, table.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
            Assert.Equal("nuts", table.Rows(1)("name"))
            Assert.Equal(25L, table.Rows(1)("qty"))
        End Using
    End Sub

    <Fact>
    Public Sub BadSqlReachesTheCallerAsAnException()
        Using connection = Open()
            ' The server's error reaches the caller as a DataException whose message names the
            ' missing table.
            Dim failure = Assert.Throws(Of DataException)(Sub() Command(connection, "SELECT * FROM no_such_table").ExecuteReader())
            Assert.Contains("no_such_table", failure.Message)
            ' A simple query on the same connection after the failure shows that the error left
            ' the connection usable.
            Assert.Equal(1L, Command(connection, "SELECT 1").ExecuteScalar())
        End Using
    End Sub

End Class
