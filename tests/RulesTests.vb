Imports Convertir_BBDD_Cobros_Milenio_a_ASCII

Public Class RulesTests

    ' Runs frmEntrada's checks on one row, as cargarDatos does, and returns the flags.
    Private Shared Function Flags(refe As String, nomb As String, cuen As String, cpos As String) As String
        ' Each call uses its own form, so flags from one case cannot leak into another.
        Using f As New frmEntrada
            f.refe = refe : f.nomb = nomb : f.cuen = cuen : f.cpos = cpos
            ' The flags start as eight zeros, and controlDatos is expected to set only the
            ' positions of the failed checks.
            f.sLiBas = "00000000"
            f.controlDatos()
            Return f.sLiBas
        End Using
    End Function

    <Fact>
    Public Sub StartBuildsTheWindowWithItsPicture()
        Using f As New frmEntrada
            Assert.StartsWith("Exportar LIBRADOS", f.Text)
            Assert.NotNull(f.Image1.Image)
        End Using
    End Sub

    <Theory>
    <InlineData("R1", "ANA", "00000000")> ' An empty account and postal code are not flagged either.
    <InlineData(" ", "ANA", "10000000")>
    <InlineData("R1", "", "01000000")>
    Public Sub ReferenceAndNameMustBeFilled(refe As String, nomb As String, expected As String)
        ' Account and postal code are passed empty; the first case shows that empty values raise
        ' no flag.
        Assert.Equal(expected, Flags(refe, nomb, "", ""))
    End Sub

    <Theory>
    <InlineData("21000418450200051332", "00000000")>
    <InlineData("2100041845020005133", "00100000")>
    <InlineData("2100041845020005133A", "00100000")>
    <InlineData("00000418450200051332", "00100000")>
    <InlineData("21000418450000000000", "00100000")>
    <InlineData("21000418990200051332", "00100000")>
    Public Sub AccountMustBeTwentyDigitsWithItsCheckDigits(cuen As String, expected As String)
        ' The bad cases alter one thing in the valid account: length 19, a letter, first four
        ' digits zero, last ten zero, or digits 9–10 changed from 45 to 99. Each one sets only the
        ' third flag.
        Assert.Equal(expected, Flags("R1", "ANA", cuen, ""))
    End Sub

    <Theory>
    <InlineData("01001", "00000000")>
    <InlineData("52001", "00000000")>
    <InlineData("28O13", "00000001")>
    <InlineData("2801", "00000001")>
    <InlineData("00001", "00000001")>
    <InlineData("53001", "00000001")>
    Public Sub PostalCodeMustBeFiveDigitsOfAProvince(cpos As String, expected As String)
        ' Per these cases, 01 and 52 pass as leading pairs while 00 and 53 fail, as do a letter O
        ' and four digits; each failure sets only the eighth flag.
        Assert.Equal(expected, Flags("R1", "ANA", "", cpos))
    End Sub

    <Theory>
    <InlineData("21000418", "0200051332", "45")>
    <InlineData("00000002", "0000000002", "11")>
    <InlineData("00000000", "0000000000", "00")>
    Public Sub HallarDCMapsTenToOneAndElevenToZero(v1 As String, v2 As String, expected As String)
        Using f As New frmEntrada
            ' dDC is preset to two spaces, so the assertion shows that HallarDC wrote both
            ' characters itself; "45" matches digits 9–10 of the valid account above.
            f.dDC = "  "
            f.HallarDC(v1, v2)
            Assert.Equal(expected, f.dDC)
        End Using
    End Sub
End Class
