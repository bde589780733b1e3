''' <summary>
''' Checks the formatting helper one input at a time against one exact output. It covers conversions
''' that turn empty input into zero, False, an empty string or a fixed date, and number formats and
''' SQL literals. It also covers rounding of amounts to set steps, fixed-width text fields, amounts
''' in Spanish words, an arithmetic evaluator, and BCD, binary and hex conversions.
''' </summary>
Public Class RenvenixFormatoTest

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so this helper is not shared between
    ''' tests.
    ''' </summary>
    Private Formato As New RenvenixFormato

    <Fact>
    Public Sub ConvierteValoresSueltos()
        Assert.True(Formato.CTBool("True"))
        Assert.Equal(12, Formato.CTInt("12"))
        Assert.Equal(9999999999L, Formato.CTLng("9999999999"))
        Assert.Equal(2.5D, Formato.CTDec(2.5D))
        Assert.Equal(-1D, Formato.CTDec("-1"))
        Assert.Equal(7S, Formato.CTShort("7"))
        Assert.Equal("5", Formato.CNullStr(5))
        Assert.Equal(#3/5/2024#, Formato.CNullDate(#3/5/2024#))
    End Sub

    <Fact>
    Public Sub ValoresVaciosDanElValorIndefinido()
        ' A lone blank counts as empty just like Nothing and DBNull, so each converter returns its
        ' zero or False.
        For Each Vacio As Object In New Object() {Nothing, DBNull.Value, " "}
            Assert.False(Formato.CTBool(Vacio))
            Assert.Equal(0, Formato.CTInt(Vacio))
            Assert.Equal(0L, Formato.CTLng(Vacio))
            Assert.Equal(0D, Formato.CTDec(Vacio))
            Assert.Equal(0S, Formato.CTShort(Vacio))
        Next
        Assert.Equal("", Formato.CNullStr(Nothing))
        Assert.Equal("", Formato.CNullStr(DBNull.Value))
        ' DBNull becomes the fixed date 1 January 1950.
        Assert.Equal(#1/1/1950#, Formato.CNullDate(DBNull.Value))
    End Sub

    <Fact>
    Public Sub FormateaNumeros()
        ' The expected strings assume invariant separators: comma for thousands and point for
        ' decimals.
        Globalization.CultureInfo.CurrentCulture = Globalization.CultureInfo.InvariantCulture
        ' Two decimals by default, so 1234.567 rounds to 1,234.57; non-numeric input is formatted
        ' as zero.
        Assert.Equal("1,234.57", Formato.CNumFto(1234.567))
        Assert.Equal("0.000", Formato.CNumFto("x", 3))
        ' FtoNumero returns a pattern string: the count sets the zeros after the point and the
        ' flag adds thousands grouping.
        Assert.Equal("#,##0.00", Formato.FtoNumero(2, True))
        Assert.Equal("##0", Formato.FtoNumero(0, False))
    End Sub

    <Fact>
    Public Sub ArmaLiteralesSQL()
        Assert.Equal("'20240305'", Formato.FechaSQL(#3/5/2024#))
        ' Dates become quoted yyyyMMdd and times use 24 hours, so 1:04:05 PM is written 13:04:05.
        Assert.Equal("'20240305 13:04:05'", Formato.FechaHoraSQL(#3/5/2024 1:04:05 PM#))
        Assert.Equal("1.5", Formato.NumSQL(1.5))
        Assert.Equal("0", Formato.NumSQL("x"))
        ' Embedded quotes are doubled before the text is quoted; the LIKE variants then add % on
        ' the chosen side or on both sides.
        Assert.Equal("'O''Brien'", Formato.TextoSQL("O'Brien"))
        Assert.Equal("'%a''b'", Formato.TextoLikeSQL("a'b", RenvenixFormato.TIPO_LIKE.tlIzquierda))
        Assert.Equal("'a''b%'", Formato.TextoLikeSQL("a'b", RenvenixFormato.TIPO_LIKE.tlDerecha))
        Assert.Equal("'%a''b%'", Formato.TextoLikeSQL("a'b", RenvenixFormato.TIPO_LIKE.tlAmbos))
        Assert.Equal("1", Formato.LogSQL(True))
        Assert.Equal("0", Formato.LogSQL(False))
    End Sub

    <Fact>
    Public Sub RedondeaImportes()
        ' Two decimals by default: 2.346 becomes 2.35, or 2.3 with one decimal. RedNoAplica still
        ' rounds to two decimals, and Red1_00 rounds to whole units.
        Assert.Equal(2.35D, Formato.Redondeo(2.346D))
        Assert.Equal(2.3D, Formato.Redondeo(2.346D, 1))
        Assert.Equal(12.35D, Formato.RedImporte(12.346D, RenvenixFormato.TIPO_REDONDEO.RedNoAplica))
        Assert.Equal(3D, Formato.RedImporte(2.6D, RenvenixFormato.TIPO_REDONDEO.Red1_00))
    End Sub

    <Fact>
    Public Sub RedImporteCadaPaso()
        ' Each row holds an input, a step and the expected result. Red0_05 moves 12.22 down to
        ' 12.2 and 12.24 up to 12.25. Red0_10 sends the ties 2.25 and 2.35 to the even tenths 2.2
        ' and 2.4. Red0_50 gives 12, 12.5 and 13. Negatives round by size, so -12.3 becomes -12.5.
        Dim Casos As Object(,) = {
            {12.22D, RenvenixFormato.TIPO_REDONDEO.Red0_05, 12.2D},
            {12.24D, RenvenixFormato.TIPO_REDONDEO.Red0_05, 12.25D},
            {12.28D, RenvenixFormato.TIPO_REDONDEO.Red0_05, 12.3D},
            {-12.347D, RenvenixFormato.TIPO_REDONDEO.Red0_05, -12.35D},
            {2.25D, RenvenixFormato.TIPO_REDONDEO.Red0_10, 2.2D},
            {2.35D, RenvenixFormato.TIPO_REDONDEO.Red0_10, 2.4D},
            {12.2D, RenvenixFormato.TIPO_REDONDEO.Red0_50, 12D},
            {12.3D, RenvenixFormato.TIPO_REDONDEO.Red0_50, 12.5D},
            {12.8D, RenvenixFormato.TIPO_REDONDEO.Red0_50, 13D},
            {-12.3D, RenvenixFormato.TIPO_REDONDEO.Red0_50, -12.5D}}
        For i As Integer = 0 To Casos.GetUpperBound(0)
            Assert.Equal(CDec(Casos(i, 2)), CDec(Formato.RedImporte(CDec(Casos(i, 0)), CType(Casos(i, 1), RenvenixFormato.TIPO_REDONDEO))))
        Next
    End Sub

    <Fact>
    Public Sub AjustaCamposDeAnchoFijo()
        ' LTrim and RTrim cut to the width or pad to it, LTrim on the left and RTrim on the right;
        ' CTrim centers and puts the odd blank on the right.
        Assert.Equal("abc", Formato.LTrim("abcdefgh", 3))
        Assert.Equal("  abc", Formato.LTrim("abc", 5))
        Assert.Equal("abc  ", Formato.RTrim("abc", 5))
        Assert.Equal("abcde", Formato.RTrim("abcdefgh", 5))
        Assert.Equal("  ab   ", Formato.CTrim("ab", 7))
        ' With 0 and 0 only the leading blanks go. Otherwise the numbers are 1-based inclusive
        ' positions: 7 to 10 on an 8-character text yields gh, padded to width 4 on the side the
        ' alignment sets.
        Assert.Equal("ab  ", Formato.AjustoTexto("  ab  ", RenvenixFormato.TIPO_ALINTEXTO.cIzquierda, 0, 0))
        Assert.Equal("cde", Formato.AjustoTexto("abcdefgh", RenvenixFormato.TIPO_ALINTEXTO.cIzquierda, 3, 5))
        Assert.Equal("  gh", Formato.AjustoTexto("abcdefgh", RenvenixFormato.TIPO_ALINTEXTO.cDerecha, 7, 10))
        Assert.Equal(" gh ", Formato.AjustoTexto("abcdefgh", RenvenixFormato.TIPO_ALINTEXTO.cCentrado, 7, 10))
        Assert.Equal("cde", Formato.AjustoTexto("abcdefgh", RenvenixFormato.TIPO_ALINTEXTO.cNoAlinear, 3, 5))
        Assert.Equal("bcdefg", Formato.AjustoTexto("abcdefgh", RenvenixFormato.TIPO_ALINTEXTO.cNoAlinear, 2, 7))
        ' 12.3 with two decimals becomes 1230, zero-filled to 8 digits with no decimal point.
        Assert.Equal("00001230", Formato.AjustoNumero(12.3D, 8, 2))
    End Sub

    <Fact>
    Public Sub EscribeImportesEnPalabras()
        ' Words end with a blank, and zero gives an empty string. uno shortens to un before mil
        ' and millon, and 1000 is mil alone. cien is used when the hundreds have nothing after
        ' them and ciento otherwise, and one million is singular. Cents come as con 50/100 with no
        ' trailing blank.
        Dim Casos As Object(,) = {
            {0D, ""}, {21D, "veintiuno "}, {2021D, "dos mil veintiuno "}, {1000D, "mil "},
            {21000D, "veintiun mil "}, {31000D, "treinta y un mil "}, {100000D, "cien mil "},
            {200000D, "doscientos mil "}, {500000D, "quinientos mil "},
            {1000000D, "un millon "}, {1500000D, "un millon quinientos mil "},
            {1001000D, "un millon mil "},
            {21000000D, "veintiun millones "}, {31000000D, "treinta y un millones "},
            {100000000D, "cien millones "}, {101000000D, "ciento un millones "},
            {200000000D, "doscientos millones "}, {1001000000D, "mil un millones "},
            {1200000000D, "mil doscientos millones "}, {2000000000D, "dos mil millones "},
            {1234.5D, "mil doscientos treinta y cuatro con 50/100"}}
        For i As Integer = 0 To Casos.GetUpperBound(0)
            Assert.Equal(CStr(Casos(i, 1)), Formato.EscribirNumero(CDec(Casos(i, 0))))
        Next
    End Sub

    <Fact>
    Public Sub CalculaExpresiones()
        ' * binds tighter than + and -, and 3-5+1 gives -1, so operators of the same level run
        ' left to right. ! is factorial, making 4!+1 equal 25.
        Assert.Equal(9D, Formato.Calcular("2+3*4-5"))
        Assert.Equal(2.5D, Formato.Calcular("10/4"))
        Assert.Equal(8D, Formato.Calcular("2^3"))
        Assert.Equal(25D, Formato.Calcular("4!+1"))
        Assert.Equal(-1D, Formato.Calcular("3-5+1"))
    End Sub

    <Fact>
    Public Sub CalculaParentesis()
        Assert.Equal(15D, Formato.Calcular("(2+3)*(4-1)"))
        Assert.Equal(12D, Formato.Calcular("2*(3+(4-1))"))
        ' Unbalanced or reversed parentheses give 0 rather than an exception.
        Assert.Equal(0D, Formato.Calcular(")1+2("))
        Assert.Equal(0D, Formato.Calcular("(1+2"))
    End Sub

    <Fact>
    Public Sub ConvierteBCDBinarioYHexa()
        ' Two digits go in each byte: 123 is padded to 0123 and packed as 0x01 0x23, that is 1 and
        ' 35. With True the pad goes on the right, giving 0x12 0x30, and a length of 3 adds a
        ' leading zero byte.
        Assert.Equal(Chr(1) & Chr(35), Formato.ASCIItoBCD("123"))
        Assert.Equal(Chr(18) & Chr(48), Formato.ASCIItoBCD("123", 0, True))
        Assert.Equal(Chr(0) & Chr(1) & Chr(35), Formato.ASCIItoBCD("123", 3))
        ' BCDtoASCII unpacks every nibble, so the pad digit comes back too.
        Assert.Equal("0123", Formato.BCDtoASCII(Chr(1) & Chr(35)))
        Assert.Equal("AF", Formato.BINtoHEX("10101111"))
        Assert.Equal("10101111", Formato.HEXtoBIN("AF"))
        Assert.Equal("00001010", Formato.PasaDECABinario(10, 8))
    End Sub

End Class
