' Does the web application's part: calls the library in the Greek culture, on the database that
' App.config names (the SQL Server stand-in, started with example/adam2.sql).
Module Program
    Sub Main()
        ' Set first so that every call below runs in the Greek culture, where the comma is the
        ' decimal separator, which is why the number text passed to φερεΑριθμό uses a comma.
        CultureInfo.CurrentCulture = New CultureInfo("el-GR")
        ' The module tests show this gives '    3.46': 3.456 is rounded to 2 decimals, written
        ' with '.', then padded on the left to width 8.
        Console.WriteLine($"γιαSQLΑριθμο(3,456; 2; 8; "".""): '{γιαSQLΑριθμο(3.456, 2, 8, ".")}'")
        Console.WriteLine($"γιαSQLΑριθμο(12; 2; 0; "",""): '{γιαSQLΑριθμο(12, 2, 0, ",")}'")
        Console.WriteLine($"γιαSQLημερομηνια(5/3/2024 10:30): {γιαSQLημερομηνια(New Date(2024, 3, 5, 10, 30, 0))}")
        Console.WriteLine($"φερεΑριθμό(""12,5""): {φερεΑριθμό("12,5")}")
        Console.WriteLine($"Είδη: {φερε_αποSQL_σεInteger("SELECT COUNT(*) FROM Είδη")}")
        Console.WriteLine($"Σύνολο τιμών: {φερε_αποSQL_σεDouble("SELECT SUM(Τιμή) FROM Είδη")}")
        Console.WriteLine($"Περιγραφή Α001: {φερε_αποSQL_σεString("SELECT Περιγραφή FROM Είδη WHERE Κωδικός = 'Α001'")}")
        Dim id = φερε_αποSQL_σεGUID("SELECT id FROM Είδη WHERE Κωδικός = 'Α001'")
        Console.WriteLine($"id Α001: {id}")
        ' Select is deferred, so the rows become Product objects only when the serializer below
        ' enumerates the query.
        Dim products = φερε_αποSQL_σεDataTable("SELECT id, Κωδικός, Τύπος, Περιγραφή FROM Είδη ORDER BY Κωδικός").Rows.Cast(Of DataRow).
            Select(Function(row) New Product With {.id = row("id"), .Κωδικός = row("Κωδικός"), .Τύπος = row("Τύπος"), .Περιγραφή = row("Περιγραφή")})
        Dim options As New JsonSerializerOptions With {.IncludeFields = True, .Encoder = JavaScriptEncoder.Create(UnicodeRanges.All)}
        Console.WriteLine(JsonSerializer.Serialize(products, options))
        ' Prints only the generated line that declares @ΠαραστατικόGUID; First throws if there is
        ' no such line.
        Console.WriteLine(φερεSQL_ΠαραστατικαΓιαΕκτυπωση(id, "ΤΙΜΟΛΟΓΙΟ").Split(vbLf).First(Function(line) line.Contains("declare @ΠαραστατικόGUID")).Trim())
    End Sub
End Module
