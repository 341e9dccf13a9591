''' <summary>The module's formatting and loose-value helpers, in the Greek culture the web application runs in.</summary>
Public Class ModuleTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so the culture is set before every test; the
    ''' expectations below assume el-GR.
    ''' </summary>
    Public Sub New()
        CultureInfo.CurrentCulture = New CultureInfo("el-GR")
    End Sub

    ''' <summary>
    ''' A width wider than the text pads spaces on the left ("  5" for width 3), width 0 leaves the
    ''' text unpadded, and text that is not a number gives 0 with no decimals.
    ''' </summary>
    <Theory>
    <InlineData(3.456, 2, 8, ".", "    3.46")>
    <InlineData(12.5, 2, 0, ",", "12,50")>
    <InlineData(2.345, 2, 0, ".", "2.34")>
    <InlineData(5, 0, 3, ".", "  5")>
    <InlineData(99, 0, 4, ".", "  99")>
    <InlineData(99, 1, 4, ".", "99.0")>
    <InlineData(12, 0, 8, ".", "      12")>
    <InlineData(5.5, 3, 0, ".", "5.500")>
    <InlineData("abc", 2, 0, ".", "0")>
    <InlineData("abc", 2, 5, ".", "    0")>
    Public Sub γιαSQLΑριθμο_FixesDecimalsThenWidth(num As Object, decimals As Integer, width As Integer, separator As String, expected As String)
        Assert.Equal(expected, γιαSQLΑριθμο(num, decimals, width, separator))
    End Sub

    <Fact>
    Public Sub γιαSQLημερομηνια_KeepsTheDateOnly()
        ' The 10:30 time is dropped, and the overload taking year, month and day gives the same
        ' text.
        Assert.Equal("CONVERT(DATETIME, '2024-03-05', 102)", γιαSQLημερομηνια(New Date(2024, 3, 5, 10, 30, 0)))
        Assert.Equal("CONVERT(DATETIME, '2024-03-05', 102)", γιαSQLημερομηνια(2024, 3, 5))
    End Sub

    ''' <summary>
    ''' Text with either separator is read; Nothing and unreadable text both give the fallback 7.
    ''' </summary>
    <Theory>
    <InlineData("12,5", 12.5)>
    <InlineData("12.5", 12.5)>
    <InlineData("-0,5", -0.5)>
    <InlineData(Nothing, 7.0)>
    <InlineData("abc", 7.0)>
    Public Sub φερεΑριθμό_ReadsEitherSeparator(text As String, expected As Double)
        Assert.Equal(expected, φερεΑριθμό(text, 7))
    End Sub

    <Fact>
    Public Sub LooseValues_ConvertOrGiveTheFallback()
        Assert.True(φερεBoolean("1"))
        Assert.True(φερεBoolean("maybe", True))
        Assert.Equal("", φερεΚειμενο(DBNull.Value, "x"))
        Assert.Equal("x", φερεΚειμενο(Nothing, "x"))
        Dim id = Guid.NewGuid()
        Assert.Equal(id, φερεGUID(CObj(id)))
        ' The same Guid given as a string gives Guid.Empty rather than the Guid.
        Assert.Equal(Guid.Empty, φερεGUID(id.ToString()))
        ' "5/3/2024" reads day first in el-GR: 5 March.
        Assert.Equal(New Date(2024, 3, 5), φερεΗμερομηνια("5/3/2024", Date.MinValue))
        Assert.Equal(Date.MinValue, φερεΗμερομηνια(DBNull.Value, Date.MinValue))
    End Sub

    <Fact>
    Public Sub φερεSQL_ΠαραστατικαΓιαΕκτυπωση_DeclaresTheDocumentAndLabel()
        Dim id = Guid.NewGuid()
        Dim sql = φερεSQL_ΠαραστατικαΓιαΕκτυπωση(id, "ΤΙΜΟΛΟΓΙΟ Ο'Κ")
        Assert.Contains($"set @ΠαραστατικόGUID = '{id}'", sql)
        ' The quote in the label is doubled inside the SQL literal, and the two spaces after the
        ' variable name are part of the generated text.
        Assert.Contains("set @ΛεκτικόΕντύπου  = 'ΤΙΜΟΛΟΓΙΟ Ο''Κ'", sql)
    End Sub
End Class
