''' <summary>
''' Two SQL Server stand-ins over fresh SQLite files: the setting's database, seeded through the
''' module as a caller sends SQL, and another one, made by a script, that only constr names.
''' </summary>
Public Class StandInDatabases
    Public ReadOnly OtherConnectionString As String

    Public Sub New()
        Dim folder = Directory.CreateTempSubdirectory().FullName
        ' Port 0 lets the system pick a free port, which is read back through Port; with no
        ' script, SQLite makes the file empty in the fresh temp folder.
        Dim main As New SqlServerStandIn.TdsServer(0, Path.Combine(folder, "adam2.db"))
        ' Set before the seeding SQL, which is sent without a connection string and so goes
        ' through this setting. The seed gives prices of 10.50 and 2.25 and a third row that is
        ' NULL in every column.
        CalreRio.My.MySettings.Default("Adam2ConnectionString") = ConnectionString(main.Port)
        εκτελεσε_scalar_αποSQL(
            "CREATE TABLE Είδη (id uniqueidentifier, Κωδικός nvarchar(50), Τιμή decimal(18,2), ΕίναιΕνεργό bit, Ημερομηνία datetime);
             INSERT INTO Είδη VALUES ('6f9619ff-8b86-d011-b42d-00c04fc964ff', 'A1', 10.50, 1, '2024-03-05 10:30:00');
             INSERT INTO Είδη VALUES ('1b4e28ba-2fa1-11d2-883f-0016d3cca427', 'Β2', 2.25, 0, '2024-03-06');
             INSERT INTO Είδη VALUES (NULL, NULL, NULL, NULL, NULL);")
        Dim script = Path.Combine(folder, "other.sql")
        File.WriteAllText(script, "CREATE TABLE Είδη (ΕίναιΕνεργό bit); INSERT INTO Είδη VALUES (1); INSERT INTO Είδη VALUES (1);")
        ' Two rows here, both with ΕίναιΕνεργό = 1, against three rows in the main database, so
        ' counts tell the two apart.
        OtherConnectionString = ConnectionString(New SqlServerStandIn.TdsServer(0, Path.Combine(folder, "other.db"), script).Port)
    End Sub

    Private Shared Function ConnectionString(port As Integer) As String
        Return $"Data Source=127.0.0.1,{port};Initial Catalog=Adam2;User ID=adam2;Password=adam2"
    End Function
End Class

''' <summary>
''' IClassFixture makes xUnit build one StandInDatabases for every test in this class, so the
''' servers, the setting and the seeded rows are shared and no test may change the rows.
''' </summary>
Public Class DatabaseTests
    Implements IClassFixture(Of StandInDatabases)

    Private ReadOnly other As String

    Public Sub New(databases As StandInDatabases)
        other = databases.OtherConnectionString
    End Sub

    <Fact>
    Public Sub TypedReads_GiveTheSeededValues()
        Assert.Equal(3, φερε_αποSQL_σεInteger("SELECT COUNT(*) FROM Είδη"))
        ' 10.50 + 2.25 = 12.75; SUM skips the NULL price of the third row.
        Assert.Equal(12.75, φερε_αποSQL_σεDouble("SELECT SUM(Τιμή) FROM Είδη"))
        Assert.True(φερε_αποSQL_σεBoolean("SELECT ΕίναιΕνεργό FROM Είδη WHERE Κωδικός = 'A1'"))
        Assert.Equal(Guid.Parse("1b4e28ba-2fa1-11d2-883f-0016d3cca427"), φερε_αποSQL_σεGUID("SELECT id FROM Είδη WHERE Κωδικός = 'Β2'"))
        Assert.Equal("Β2", φερε_αποSQL_σεString("SELECT Κωδικός FROM Είδη WHERE Τιμή = 2.25"))
        Assert.Equal(Of Object)("A1", φερε_αποSQL_σεObject("SELECT Κωδικός FROM Είδη WHERE Τιμή = 10.5"))
        Assert.Equal(Of Object)(New Date(2024, 3, 5, 10, 30, 0), εκτελεσε_scalar_αποSQL("SELECT Ημερομηνία FROM Είδη WHERE Κωδικός = 'A1'"))
    End Sub

    <Fact>
    Public Sub NullNoRowAndFailure_GiveTheDocumentedResults()
        ' Only the all-NULL row has a NULL Κωδικός, WHERE 1 = 0 gives no row, and a missing table
        ' makes the query fail, so each case is covered in turn.
        Const NullRow = "FROM Είδη WHERE Κωδικός IS NULL"
        Assert.Equal(0.0, φερε_αποSQL_σεDouble("SELECT Τιμή " & NullRow))
        Assert.Equal(0.0, φερε_αποSQL_σεDouble("SELECT Τιμή FROM Είδη WHERE 1 = 0"))
        Assert.False(φερε_αποSQL_σεBoolean("SELECT ΕίναιΕνεργό " & NullRow))
        Assert.Equal(Guid.Empty, φερε_αποSQL_σεGUID("SELECT id " & NullRow))
        ' A NULL value gives "" here, while no row at all, on the next line, gives Nothing.
        Assert.Equal(Of Object)("", φερε_αποSQL_σεObject("SELECT Κωδικός " & NullRow))
        Assert.Null(φερε_αποSQL_σεObject("SELECT Κωδικός FROM Είδη WHERE 1 = 0"))
        Assert.Equal("", φερε_αποSQL_σεString("SELECT Κωδικός " & NullRow))
        Assert.Equal(Of Object)(DBNull.Value, εκτελεσε_scalar_αποSQL("SELECT Τιμή " & NullRow))
        ' A failing query gives Nothing from the scalar call and 0 from the Integer form, not an
        ' exception.
        Assert.Null(εκτελεσε_scalar_αποSQL("SELECT * FROM ΚανέναςΠίνακας"))
        Assert.Equal(0, φερε_αποSQL_σεInteger("SELECT * FROM ΚανέναςΠίνακας"))
    End Sub

    <Fact>
    Public Sub φερε_αποSQL_σεDataTable_FillsTblInOrderOrGivesNothing()
        Dim table = φερε_αποSQL_σεDataTable("SELECT Κωδικός, Τιμή FROM Είδη WHERE Τιμή IS NOT NULL ORDER BY Τιμή")
        Assert.Equal("tbl", table.TableName)
        ' ORDER BY Τιμή puts Β2 (2.25) before A1 (10.50).
        Assert.Equal({"Β2", "A1"}, table.Rows.Cast(Of DataRow).Select(Function(r) r("Κωδικός")))
        Assert.Equal(Of Object)(10.5, table.Rows(1)("Τιμή"))
        Assert.Null(φερε_αποSQL_σεDataTable("SELECT * FROM ΚανέναςΠίνακας"))
    End Sub

    <Fact>
    Public Sub ConstrForms_ReachTheDatabaseConstrNames()
        ' 2, not the main database's 3, shows that the query ran on the database that other names.
        Assert.Equal(2, φερε_αποSQL_σεInteger("SELECT COUNT(*) FROM Είδη", other))
        ' MIN of the two stored 1s is 1, which reads as True.
        Assert.True(φερε_αποSQL_σεBoolean("SELECT MIN(ΕίναιΕνεργό) FROM Είδη", other))
        Assert.Equal(2, φερε_αποSQL_σεDataTable("SELECT * FROM Είδη", other).Rows.Count)
    End Sub
End Class
