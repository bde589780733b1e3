' Converts, formats and computes values: loose Object-to-number, boolean and date conversions that
' fall back to 0, False or a fixed date; format strings and SQL literal text; rounding of amounts
' to cash steps; fixed-width text and number fields; Spanish words for amounts; an
' arithmetic-expression calculator; and hex, binary and BCD conversions. Calcular removes
' parentheses innermost first and passes each flat piece to givePrecedence, which calls solveFor
' once per operation until one number remains. solveFor reads operands partly through GetNumFrom
' and applies them with Eval or fact. The bit conversions share the nibble helpers
' PasaHEXABinario, PasaBINASCII and PasaBINADecimal, and the only instance state is the word
' tables read by EscribirNumero.
Imports System.Globalization

Public Class RenvenixFormato

    ''' <summary>
    ''' Indexed by one digit, with index 0 empty so a zero digit adds no word. The 1 is the short
    ''' form "un", used before "mil" and "millones".
    ''' </summary>
    Private UNIDADES() As String = {"", "un", "dos", "tres", "cuatro", "cinco", "seis", "siete", "ocho", "nueve"}
    Private DECENAS() As String = {"", "diez", "veinte", "treinta", "cuarenta", "cincuenta", "sesenta", "setenta", "ochenta", "noventa"}
    ''' <summary>
    ''' DECEN_1 holds 11–19 and DECEN_2 holds 21–29, both indexed by the units digit. EscribirNumero
    ''' reads them only when the tens digit is 1 or 2 and the units digit is not 0.
    ''' </summary>
    Private DECEN_1() As String = {"", "once", "doce", "trece", "catorce", "quince", "dieciseis", "diecisiete", "dieciocho", "diecinueve"}
    Private DECEN_2() As String = {"", "veintiun", "veintidos", "veintitres", "veinticuatro", "veinticinco", "veintiseis", "veintisiete", "veintiocho", "veintinueve"}
    ''' <summary>
    ''' EscribirNumero handles a hundreds digit of 1 on its own, writing "cien" or "ciento", and
    ''' reads this table only for digits 2–9.
    ''' </summary>
    Private CENTENAS() As String = {"", "cien", "doscientos", "trescientos", "cuatrocientos", "quinientos", "seiscientos", "setecientos", "ochocientos", "novecientos"}

    Private Const STRING_UNDEF As String = ""
    ''' <summary>
    ''' Fallback date that CNullDate parses with CDate when it receives a database null.
    ''' </summary>
    Private Const DATE_UNDEF As String = "1950-1-1"
    Private Const BOOL_UNDEF As Boolean = False

    Public Const StrNumEntero As String = "0123456789"

    ''' <summary>
    ''' Used by AjustoTexto. With a field range, it sets the side the text sits on. Without a range,
    ''' it sets which end is trimmed.
    ''' </summary>
    Public Enum TIPO_ALINTEXTO
        cDerecha = 1
        cIzquierda = 2
        cCentrado = 3
        cNoAlinear = 4
    End Enum

    ''' <summary>
    ''' Sets where TextoLikeSQL puts the % wildcard: tlIzquierda before the text, tlDerecha after
    ''' it, tlAmbos on both sides.
    ''' </summary>
    Public Enum TIPO_LIKE
        tlIzquierda = 1
        tlDerecha = 2
        tlAmbos = 3
    End Enum

    Public Enum TIPO_REDONDEO
        RedNoAplica = 0
        Red0_05 = 1
        Red0_10 = 2
        Red0_50 = 3
        Red1_00 = 4
    End Enum

    ''' <summary>
    ''' Nothing, a database null, or text that is blank after trimming gives False. Anything else
    ''' goes through CBool, which throws InvalidCastException for text it cannot read as a boolean
    ''' or a number.
    ''' </summary>
    Public Function CTBool(ByVal Texto As Object) As Boolean
        If Not IsNothing(Texto) Then
            If IsDBNull(Texto) Then Return BOOL_UNDEF
            If Trim(Texto) = "" Then Return BOOL_UNDEF
        Else
            Return BOOL_UNDEF
        End If
        Return CBool(Texto)
    End Function

    ''' <summary>
    ''' Anything IsNumeric rejects, Nothing included, gives 0 instead of an error. An accepted value
    ''' is turned into text and then converted, so a value outside the Integer range throws
    ''' OverflowException. CTLng, CTDec and CTShort follow the same pattern for their own types.
    ''' </summary>
    Public Function CTInt(ByVal Texto As Object) As Integer
        If IsNumeric(Texto) Then
            Return CType(CStr(Texto), Integer)
        Else
            Return 0
        End If
    End Function

    Public Function CTLng(ByVal Texto As Object) As Long
        If IsNumeric(Texto) Then
            Return CType(CStr(Texto), Long)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Redondeo, AjustoNumero and the calculator read numbers through this function. Text that is
    ''' not numeric, including an empty string, becomes 0.
    ''' </summary>
    Public Function CTDec(ByVal Texto As Object) As Decimal
        If IsNumeric(Texto) Then
            Return CType(CStr(Texto), Decimal)
        Else
            Return 0
        End If
    End Function

    Public Function CTShort(ByVal Texto As Object) As Short
        If IsNumeric(Texto) Then
            Return CType(CStr(Texto), Short)
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Formats the value as a Double with thousands grouping and exactly Decimales fixed decimals.
    ''' A non-numeric value is shown as zero in the same format, and zero or negative Decimales give
    ''' an integer format.
    ''' </summary>
    Public Function CNumFto(ByVal Numero As Object, Optional ByVal Decimales As Short = 2) As String
        Dim Formato As String

        Formato = "#,##0"
        If Decimales > 0 Then
            Formato = Formato & "."
            ' Decimales is reused as the target length of the format. With 2, "#,##0." has 6
            ' characters, so padding to 8 with zeros gives "#,##0.00".
            Decimales = Decimales + Formato.Length
            Formato = Formato.PadRight(Decimales, "0")
        End If
        If IsNumeric(Numero) Then
            Return Format(CType(Numero, Double), Formato)
        Else
            Return Format(0, Formato)
        End If
    End Function

    ''' <summary>
    ''' Returns the format string itself, not a formatted value. Example: 3 and True give
    ''' "#,##0.000", while 0 and False give "##0".
    ''' </summary>
    Public Function FtoNumero(ByVal Decimales As Short, ByVal SepMil As Boolean) As String
        Dim Formato As String

        Formato = "##0"
        If Decimales > 0 Then
            Formato = Formato & "."
            Formato = Formato.PadRight(Decimales + Formato.Length, "0")
        End If
        If SepMil Then Return "#," & Formato
        Return Formato
    End Function

    ''' <summary>
    ''' Builds a quoted yyyyMMdd literal and drops the time of day. FechaHoraSQL keeps the time, on
    ''' a 24-hour clock.
    ''' </summary>
    Public Function FechaSQL(ByVal Fecha As Date) As String
        Return "'" & Format(Fecha, "yyyyMMdd") & "'"
    End Function

    Public Function FechaHoraSQL(ByVal Fecha As Date) As String
        Return "'" & Format(Fecha, "yyyyMMdd HH:mm:ss") & "'"
    End Function

    ''' <summary>
    ''' Any comma in the value's text is replaced by a point, so "12,5" under a decimal-comma
    ''' culture gives "12.5". Non-numeric input gives "0", and the result is not quoted.
    ''' </summary>
    Public Function NumSQL(ByVal Numero As Object) As String
        Dim Temp As String
        If IsNumeric(Numero) Then
            Temp = Replace(CStr(Numero), ",", ".")
        Else
            Temp = "0"
        End If
        Return Temp
    End Function

    ''' <summary>
    ''' Doubles every single quote and then wraps the text in quotes, so it's becomes 'it''s'. Texto
    ''' must not be Nothing, because String.Replace is called on it.
    ''' </summary>
    Public Function TextoSQL(ByVal Texto As String) As String
        Return "'" & Texto.Replace("'", "''") & "'"
    End Function

    ''' <summary>
    ''' Quotes are doubled as in TextoSQL before the wildcard is added. A TipoLike outside the enum
    ''' returns an empty string, not a quoted literal.
    ''' </summary>
    Public Function TextoLikeSQL(ByVal Texto As String, ByVal TipoLike As TIPO_LIKE) As String
        Dim Temp As String = ""
        Select Case TipoLike
            Case TIPO_LIKE.tlIzquierda : Temp = "'%" & Texto.Replace("'", "''") & "'"
            Case TIPO_LIKE.tlDerecha : Temp = "'" & Texto.Replace("'", "''") & "%'"
            Case TIPO_LIKE.tlAmbos : Temp = "'%" & Texto.Replace("'", "''") & "%'"
        End Select
        Return Temp
    End Function

    Public Function LogSQL(ByVal Logico As Boolean) As String
        Dim Temp As String
        If Logico Then
            Temp = "1"
        Else
            Temp = "0"
        End If
        Return Temp
    End Function

    ''' <summary>
    ''' Rounds by formatting. The format is "0." padded with zeros to Decimales + 2 characters, so 2
    ''' gives "0.00", and CTDec reads the text back. Format and CTDec both use the current culture's
    ''' separator.
    ''' </summary>
    Public Function Redondeo(ByVal Numero As Decimal, Optional ByVal Decimales As Byte = 2) As Decimal
        Dim Formato As String = "0."
        Redondeo = CTDec(Format(Numero, Formato.PadRight(Decimales + 2, "0")))
    End Function


    ''' <summary>
    ''' Rounds the amount to the step chosen by nRed and returns a boxed Decimal. The plain
    ''' Math.Round cases round a Decimal midpoint to the even neighbour, so with Red1_00 2.5 gives 2
    ''' and 3.5 gives 4. An nRed outside the enum returns 0.
    ''' </summary>
    Public Function RedImporte(ByVal nImp As Decimal, ByVal nRed As TIPO_REDONDEO) As Object
        Dim dBase, dDiff, dVal As Decimal
        Select Case nRed
            Case TIPO_REDONDEO.RedNoAplica
                dVal = Math.Round(nImp, 2)
            Case TIPO_REDONDEO.Red0_05
                dVal = Math.Round(nImp, 3)
                ' Ten integer digits, the separator and three decimals make 14 characters.
                ' Characters 1–12 keep the amount truncated to tenths, and 13–14 are the last two
                ' decimals. Example: 12.347 gives base 12.3 and 47, which rounds to 12.35. A
                ' negative amount is rounded by its absolute value and keeps its sign.
                Dim Tmp As String = Format(Math.Abs(dVal), "0000000000.000")
                dBase = CTDec(Mid(Tmp, 1, 12))
                dDiff = CTDec(Mid(Tmp, 13, 2))
                ' dDiff holds the hundredths and thousandths as a whole number from 0 to 99.
                ' Example: 12.376 gives 76, which adds 0.1 for 12.4, while 12.325 gives 25 and
                ' stays 12.3.
                Select Case dDiff
                    Case Is < 26 : dDiff = 0
                    Case 26 To 75 : dDiff = 0.05
                    Case Is > 75 : dDiff = 0.1
                End Select
                dVal = Math.Sign(nImp) * (dBase + dDiff)
            Case TIPO_REDONDEO.Red0_10
                dVal = Math.Round(nImp, 1)
            Case TIPO_REDONDEO.Red0_50
                dVal = Math.Round(nImp, 2)
                ' Fix truncates toward zero, so only the fraction decides. Under 0.26 it adds 0,
                ' up to 0.75 it adds 0.5, and above that it adds 1, away from zero. Example: 12.30
                ' gives 12.5, 12.80 gives 13 and -12.30 gives -12.5.
                dBase = Fix(dVal)
                dDiff = Math.Round(Math.Abs(nImp - dBase), 2)
                Select Case dDiff
                    Case Is < 0.26 : dDiff = 0
                    Case 0.26 To 0.75 : dDiff = 0.5
                    Case Is > 0.75 : dDiff = 1
                End Select
                dVal = dBase + Math.Sign(nImp) * dDiff
            Case TIPO_REDONDEO.Red1_00
                dVal = Math.Round(nImp, 0)
        End Select
        Return dVal
    End Function

    '----------------------------------------------------------
    '       MANEJO DE CADENAS
    '====================================

    Public Function CNullStr(ByVal Value As Object) As String
        ' Nothing and DBNull become STRING_UNDEF, and any other value goes through CStr. The
        ' calculator uses this to turn Decimal results back into text with the current culture's
        ' decimal separator.
        Dim Temp As String = STRING_UNDEF
        If Not IsNothing(Value) AndAlso Not IsDBNull(Value) Then
            Temp = CStr(Value)
        End If
        Return Temp
    End Function

    ''' <summary>
    ''' Only a database null, which has VarType Null, gets the DATE_UNDEF fallback. Anything else
    ''' goes straight to CDate, which throws for text it cannot read as a date.
    ''' </summary>
    Public Function CNullDate(ByVal Value As Object) As Date
        If VarType(Value) = VariantType.Null Then
            Return CDate(DATE_UNDEF)
        Else
            Return CDate(Value)
        End If
    End Function

    ''' <summary>
    ''' Unlike the one-argument VB function of the same name, this overload returns exactly Largo
    ''' characters with the text right-aligned. It keeps the first Largo characters and pads spaces
    ''' on the left, so "abc", 5 gives "  abc" and "abcdef", 4 gives "abcd".
    ''' </summary>
    Public Function LTrim(ByVal Cadena As String, ByVal Largo As Integer) As String
        Return Space(Largo - Len(Left(Cadena, Largo))) & Left(Cadena, Largo)
    End Function

    ''' <summary>
    ''' Same fixed-width field as LTrim, but left-aligned with padding on the right: "abc", 5 gives
    ''' "abc  ".
    ''' </summary>
    Public Function RTrim(ByVal Cadena As String, ByVal Largo As Integer) As String
        Return Left(Cadena, Largo) & Space(Largo - Len(Left(Cadena, Largo)))
    End Function

    Public Function CTrim(ByVal Cadena As String, ByVal Largo As Integer) As String
        Cadena = Left(Cadena, Largo).Trim()
        ' The left pad uses integer division, while the right pad uses floating division whose .5
        ' is rounded to even when passed to Space. The two pads can therefore come up one short.
        ' Example: Largo 8 and "abc" leave 5, the pads are 2 and 2 (2.5 rounds down), and the
        ' result has 7 characters, so the next line adds a space. Largo 6 leaves 3, the pads are 1
        ' and 2, and the result is already 6.
        Dim Valor As String = Space(((Largo - Cadena.Length) \ 2)) & Cadena & Space((Largo - Cadena.Length) / 2)
        If Len(Valor) <> Largo Then Valor &= Space(1)
        Return Valor
    End Function

    ''' <summary>
    ''' With Desde and Hasta both 0, only trimming is done, on the side the text aligns to:
    ''' cIzquierda drops leading spaces, cDerecha trailing ones and cCentrado both. Otherwise Desde
    ''' must be at least 1, since Mid throws for a start of 0. An Alinear outside the enum returns
    ''' Nothing.
    ''' </summary>
    Public Function AjustoTexto(ByVal Cadena As String, ByVal Alinear As TIPO_ALINTEXTO, ByVal Desde As Integer, ByVal Hasta As Integer) As String
        Dim sTmp As String
        If Desde = 0 And Hasta = 0 Then
            Select Case Alinear
                Case TIPO_ALINTEXTO.cIzquierda : Return Cadena.TrimStart()
                Case TIPO_ALINTEXTO.cDerecha : Return Cadena.TrimEnd()
                Case TIPO_ALINTEXTO.cCentrado : Return Cadena.Trim()
                Case TIPO_ALINTEXTO.cNoAlinear : Return Cadena
            End Select
        Else
            Select Case Alinear
                ' Mid takes Hasta characters starting at Desde. The aligned results are then cut or
                ' padded to Hasta - Desde + 1 characters; cNoAlinear takes just those characters.
                Case TIPO_ALINTEXTO.cIzquierda : sTmp = RTrim(Mid(Cadena, Desde, Hasta), Hasta - Desde + 1)
                Case TIPO_ALINTEXTO.cDerecha : sTmp = LTrim(Mid(Cadena, Desde, Hasta), Hasta - Desde + 1)
                Case TIPO_ALINTEXTO.cCentrado : sTmp = CTrim(Mid(Cadena, Desde, Hasta), Hasta - Desde + 1)
                Case TIPO_ALINTEXTO.cNoAlinear : sTmp = Mid(Cadena, Desde, Hasta - Desde + 1)
            End Select
            Return sTmp
        End If
    End Function

    ''' <summary>
    ''' Builds a zero-padded field with implied decimals: the value is rounded with Redondeo, scaled
    ''' by 10, 100 or 1000 to drop the point, and formatted with Largo zeros. Example: 12.3 with
    ''' Largo 8 and DecNum 2 gives "00001230". A DecNum outside 1–3 keeps scale 1. Format never
    ''' cuts, so a wider value comes out longer.
    ''' </summary>
    Public Function AjustoNumero(ByVal Numero As Decimal, ByVal Largo As Short, ByVal DecNum As Short) As String
        Dim nDec As Integer
        Dim sFormat As String = "0"

        Select Case DecNum
            Case 1 : nDec = 10
            Case 2 : nDec = 100
            Case 3 : nDec = 1000
            Case Else
                nDec = 1
        End Select

        Numero = Redondeo(Numero, DecNum) * nDec
        Return Format(Numero, sFormat.PadLeft(Largo, "0"))
    End Function

    ''' <summary>
    ''' Writes an amount in lowercase Spanish words, with any cents as "con NN/100". cPaso steps
    ''' through the digits: step 1 is the thousand-millions digit, steps 2–4 the millions, 5–7 the
    ''' thousands, 8–10 the units and 11 the cents. A group closed early, as in "cien millones",
    ''' jumps past its remaining steps. Example: 1234.50 gives "mil doscientos treinta y cuatro con
    ''' 50/100", and 0 gives an empty string.
    ''' </summary>
    Public Function EscribirNumero(ByVal Nro As Decimal) As String
        Dim nCur As Short
        Dim sLiteral As String
        Dim sNumTmp As String
        ' Indexes 1–10 hold the digits from thousand millions down to units. Index 11 is the
        ' decimal separator, and 12–13 are the cents, already rounded to two places by the format.
        sNumTmp = Format(Nro, "00000000000.00")
        sLiteral = ""
        Dim cPaso As Short = 1
        If cPaso = 1 Then
            nCur = CType(sNumTmp.Substring(1, 1), Short)
            cPaso = 2
            If nCur <> 0 Then
                Select Case nCur
                    Case 1
                        sLiteral = "mil "
                    Case Else
                        sLiteral = UNIDADES(nCur) & " mil "
                End Select
                ' Three zero million digits close the group here: 2000000000 gives "dos mil
                ' millones " and skips to step 5. Otherwise a later step writes "millones", as in
                ' "dos mil cinco millones ".
                If sNumTmp.Substring(2, 1) = "0" And sNumTmp.Substring(3, 1) = "0" And sNumTmp.Substring(4, 1) = "0" Then
                    sLiteral = sLiteral & "millones "
                    cPaso = 5
                End If
            End If
        End If
        If cPaso = 2 Then
            nCur = CType(sNumTmp.Substring(2, 1), Short)
            cPaso = 3
            Select Case nCur
                Case 0 'No hay centenas
                Case 1
                    If sNumTmp.Substring(3, 1) = "0" And sNumTmp.Substring(4, 1) = "0" Then
                        sLiteral = sLiteral & "cien millones "
                        cPaso = 5
                    Else
                        sLiteral = sLiteral & "ciento "
                    End If
                Case Else
                    sLiteral = sLiteral & CENTENAS(nCur) & " "
            End Select
        End If
        If cPaso = 3 Then
            nCur = CType(sNumTmp.Substring(3, 1), Short)
            cPaso = 4
            Select Case nCur
                Case 0 'No hay decenas
                Case 1
                    If sNumTmp.Substring(4, 1) = "0" Then
                        sLiteral = sLiteral & "diez millones "
                    Else
                        sLiteral = sLiteral & DECEN_1(CType(sNumTmp.Substring(4, 1), Short)) & " millones "
                    End If
                    cPaso = 5
                Case 2
                    If sNumTmp.Substring(4, 1) = "0" Then
                        sLiteral = sLiteral & "veinte millones "
                    Else
                        sLiteral = sLiteral & DECEN_2(CType(sNumTmp.Substring(4, 1), Short)) & " millones "
                    End If
                    cPaso = 5
                Case Else
                    sLiteral = sLiteral & DECENAS(nCur)
                    If sNumTmp.Substring(4, 1) <> "0" Then
                        sLiteral = sLiteral & " y "
                        cPaso = 4
                    Else
                        sLiteral = sLiteral & " millones "
                        cPaso = 5
                    End If
            End Select
        End If
        If cPaso = 4 Then
            nCur = CType(sNumTmp.Substring(4, 1), Short)
            cPaso = 5
            If nCur <> 0 Then
                sLiteral = sLiteral & UNIDADES(nCur) & " "
                ' A 1 in the millions is "un millon" only when the three higher digits are 0.
                ' After them it stays plural, as in "treinta y un millones " for 31000000.
                If nCur = 1 And sNumTmp.Substring(1, 3) = "000" Then
                    sLiteral = sLiteral & "millon "
                Else
                    sLiteral = sLiteral & "millones "
                End If
            ElseIf sNumTmp.Substring(1, 2) <> "00" Then
                sLiteral = sLiteral & "millones "
            End If
        End If
        If cPaso = 5 Then
            nCur = CType(sNumTmp.Substring(5, 1), Short)
            cPaso = 6
            Select Case nCur
                Case 0 'No hay centenas
                Case 1
                    If sNumTmp.Substring(6, 1) = "0" And sNumTmp.Substring(7, 1) = "0" Then
                        sLiteral = sLiteral & "cien mil "
                        cPaso = 8
                    Else
                        sLiteral = sLiteral & "ciento "
                    End If
                Case Else
                    sLiteral = sLiteral & CENTENAS(nCur) & " "
            End Select
        End If
        If cPaso = 6 Then
            nCur = CType(sNumTmp.Substring(6, 1), Short)
            cPaso = 7
            Select Case nCur
                Case 0 'No hay decenas
                Case 1
                    If sNumTmp.Substring(7, 1) = "0" Then
                        sLiteral = sLiteral & "diez mil "
                    Else
                        sLiteral = sLiteral & DECEN_1(CType(sNumTmp.Substring(7, 1), Short)) & " mil "
                    End If
                    cPaso = 8
                Case 2
                    If sNumTmp.Substring(7, 1) = "0" Then
                        sLiteral = sLiteral & "veinte mil "
                    Else
                        sLiteral = sLiteral & DECEN_2(CType(sNumTmp.Substring(7, 1), Short)) & " mil "
                    End If
                    cPaso = 8
                Case Else
                    sLiteral = sLiteral & DECENAS(nCur) & " "
                    If sNumTmp.Substring(7, 1) <> "0" Then
                        sLiteral = sLiteral & "y "
                        cPaso = 7
                    Else
                        sLiteral = sLiteral & "mil "
                        cPaso = 8
                    End If
            End Select
        End If
        If cPaso = 7 Then
            nCur = CType(sNumTmp.Substring(7, 1), Short)
            cPaso = 8
            If nCur <> 0 Then
                ' When the thousands digit is 1 and no hundreds or tens of thousands come before it,
                ' it is written as "mil", not "un mil". Example: 1000 gives "mil " and 1001000 "un
                ' millon mil ", while 31000 gives "treinta y un mil ".
                If nCur = 1 And sNumTmp.Substring(5, 2) = "00" Then
                    sLiteral = sLiteral & "mil "
                Else
                    sLiteral = sLiteral & UNIDADES(nCur) & " mil "
                End If
            ElseIf sNumTmp.Substring(5, 1) <> "0" Then
                sLiteral = sLiteral & "mil "
            End If
        End If
        If cPaso = 8 Then
            nCur = CType(sNumTmp.Substring(8, 1), Short)
            cPaso = 9
            Select Case nCur
                Case 0 'No hay centenas
                Case 1
                    If sNumTmp.Substring(9, 1) = "0" And sNumTmp.Substring(10, 1) = "0" Then
                        sLiteral = sLiteral & "cien "
                        cPaso = 11
                    Else
                        sLiteral = sLiteral & "ciento "
                    End If
                Case Else
                    sLiteral = sLiteral & CENTENAS(nCur) & " "
            End Select
        End If
        If cPaso = 9 Then
            nCur = CType(sNumTmp.Substring(9, 1), Short)
            cPaso = 10
            Select Case nCur
                Case 0 'No hay decenas
                Case 1
                    If sNumTmp.Substring(10, 1) = "0" Then
                        sLiteral = sLiteral & "diez "
                    Else
                        sLiteral = sLiteral & DECEN_1(CType(sNumTmp.Substring(10, 1), Short)) & " "
                    End If
                    cPaso = 11
                Case 2
                    cPaso = 11
                    Select Case sNumTmp.Substring(10, 1)
                        Case "0" : sLiteral = sLiteral & "veinte "
                        Case "1"
                            ' A final 21 is written as one word, "veintiuno ". DECEN_2's
                            ' "veintiun" is only used before "mil" or "millones".
                            sLiteral = sLiteral & "veintiuno "
                        Case Else : sLiteral = sLiteral & DECEN_2(CType(sNumTmp.Substring(10, 1), Short)) & " "
                    End Select
                Case Else
                    sLiteral = sLiteral & DECENAS(nCur) & " "
                    cPaso = 11
                    If sNumTmp.Substring(10, 1) <> "0" Then
                        sLiteral = sLiteral & "y "
                        cPaso = 10
                    End If
            End Select
        End If
        If cPaso = 10 Then
            nCur = CType(sNumTmp.Substring(10, 1), Short)
            cPaso = 11
            If nCur <> 0 Then
                Select Case nCur
                    Case 1 : sLiteral = sLiteral & "uno "
                    Case Else
                        sLiteral = sLiteral & UNIDADES(nCur) & " "
                End Select
            End If
        End If
        If cPaso = 11 Then
            ' Cents are written only when nonzero. Otherwise the words end with a trailing space.
            If ((sNumTmp.Substring(12, 1) <> "0") Or (sNumTmp.Substring(13, 1) <> "0")) Then
                sLiteral = sLiteral & "con " & sNumTmp.Substring(12, 2) & "/100"
            End If
        End If
        Return sLiteral
    End Function

    '----------------------------------------------
    '           CALCULADORA DE EXPRESIONES
    '========================================================

    Public Function Calcular(ByVal Expresion As String) As Decimal
        ' Evaluates + - * / ^, postfix ! and parentheses. Every "." and "," first becomes the
        ' culture's decimal separator, so neither can serve as a thousands separator. Example:
        ' "2*(3+4)" becomes "2*7" and gives 14.
        If NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "," Then
            Expresion = Expresion.Trim().Replace(".", ",")
        ElseIf NumberFormatInfo.CurrentInfo.NumberDecimalSeparator = "." Then
            Expresion = Expresion.Trim().Replace(",", ".")
        End If

        Dim nIndex As Decimal, nOpens As Integer
        If InStr(Expresion, "(") <> 0 Then
            nIndex = 1
            nOpens = 0 : Dim nCloses As Integer
            Dim Temp As String
            ' Each pass scans from the start, and nOpens keeps the latest "(" seen, so the first
            ' ")" closes the innermost pair. nIndex serves both as the scan position and briefly
            ' as the inner result.
            While InStr(Expresion, "(") <> 0
                Temp = Mid(Expresion, CType(nIndex, Integer), 1)
                Select Case Temp
                    Case "("
                        nOpens = CType(nIndex, Integer)
                    Case ")"
                        If nOpens = 0 Then
                            Return 0
                        Else
                            nCloses = CType(nIndex, Integer)
                            nIndex = CTDec(givePrecedence(Mid(Expresion, nOpens + 1, nCloses - nOpens - 1)))
                            ' The inner value is spliced back as text, and the scan restarts at
                            ' position 1. Example: "(1+(2*3))" becomes "(1+6)" and then 7.
                            Expresion = Left(Expresion, nOpens - 1) & CNullStr(nIndex) & Right(Expresion, Len(Expresion) - nCloses)
                            nOpens = 0 : nCloses = 0
                            nIndex = 0
                        End If
                    Case ""
                        ' The scan passed the end with a "(" still open: the result is 0, as for
                        ' a ")" found before any "(".
                        Return 0
                End Select
                nIndex += 1
            End While
        End If
        ' An empty expression never enters the loop, so it returns nIndex, which is still 0.
        If Expresion <> "" Then Calcular = CTDec(givePrecedence(Expresion)) Else Calcular = nIndex
    End Function

    ''' <summary>
    ''' Applies one operator with prevExpr on the left and temp on the right, reading both through
    ''' CTDec so a non-numeric operand counts as 0. The result is returned as text for splicing. "/"
    ''' by zero throws DivideByZeroException, and any other sign returns Nothing.
    ''' </summary>
    Private Function Eval(ByVal temp As String, ByVal sign As String, ByVal prevExpr As String) As String
        Select Case sign
            Case "+" : Eval = CNullStr(CTDec(prevExpr) + CTDec(temp))
            Case "-" : Eval = CNullStr(CTDec(prevExpr) - CTDec(temp))
            Case "*" : Eval = CNullStr(CTDec(prevExpr) * CTDec(temp))
            Case "/" : Eval = CNullStr(CTDec(prevExpr) / CTDec(temp))
            Case "^" : Eval = CNullStr(CTDec(prevExpr) ^ CTDec(temp))
        End Select
    End Function

    ''' <summary>
    ''' Rewrites a flat expression one operation at a time. Each pass picks an operator by fixed
    ''' priority (!, then ^, /, *, and finally + or -), and solveFor replaces the first such
    ''' operation with its result. Example: "2+3*4" becomes "2+12" and then "14".
    ''' </summary>
    Private Function givePrecedence(ByVal expr As String) As String
        Dim stex, sbeg, ret As String
        Dim pos As Integer
        stex = expr
        ' The first pass skips the first character, so a leading sign is not taken for an
        ' operator. Later passes look at the whole text, and a lone signed result such as "-5"
        ' makes solveFor return an empty string.
        sbeg = Mid(stex, 2)
        While InStr(sbeg, "!") <> 0 Or InStr(sbeg, "*") <> 0 Or InStr(sbeg, "/") <> 0 Or InStr(sbeg, "^") <> 0 Or InStr(sbeg, "+") <> 0 Or InStr(sbeg, "-") <> 0
            pos = InStr(sbeg, "!")
            If pos <> 0 Then
                ret = solveFor("!", expr)
            Else
                pos = InStr(sbeg, "^")
                If pos <> 0 Then
                    ret = solveFor("^", expr)
                Else
                    pos = InStr(sbeg, "/")
                    If pos <> 0 Then
                        ret = solveFor("/", expr)
                    Else
                        pos = InStr(sbeg, "*")
                        If pos <> 0 Then
                            ret = solveFor("*", expr)
                        Else
                            pos = InStr(sbeg, "+")
                            If pos <> 0 Then
                                ret = solveFor("+", expr)
                            Else
                                pos = InStr(sbeg, "-")
                                If pos <> 0 Then
                                    ret = solveFor("-", expr)
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Nothing compares equal to "" in VB, so a factorial that solveFor declines also ends
            ' the loop and leaves the text unevaluated.
            If ret = "" Then Exit While
            expr = ret
            sbeg = expr
        End While
        Return expr
    End Function

    ''' <summary>
    ''' Reads the number text starting at Pos. It accepts the characters "0" through ":", spaces,
    ''' the culture's decimal separator, and a + or - only while nothing but spaces has been read.
    ''' An "e" appends "E" plus the exponent, read recursively, and ends the scan. Example:
    ''' GetNumFrom(3, "12+3") gives "+3", and a Pos past the end gives Nothing.
    ''' </summary>
    Private Function GetNumFrom(ByVal Pos As Integer, ByVal expr As String) As String
        Dim i As Integer
        Dim tmp, Result As String
        If Pos <= Len(expr) Then
            For i = Pos To Len(expr)
                tmp = Mid(expr, i, 1)
                If (Asc(tmp) >= Asc("0") And Asc(tmp) <= Asc(":")) Or tmp = " " Or tmp = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator Or ((tmp = "-" Or tmp = "+") And Trim(Result) = "") Then
                    Result = Result & tmp
                Else
                    If LCase(tmp) = "e" Then
                        Result = Result & "E" & GetNumFrom(i + 1, expr)
                        i = Len(expr)
                    Else
                        i = Len(expr)
                    End If
                End If
            Next
            Return Result
        End If
    End Function

    ''' <summary>
    ''' Performs the first operation of one operator and returns the rewritten text, or an empty
    ''' string or Nothing when there is nothing to do. + and - are combined from the left. The other
    ''' operators take the left operand by scanning back from the operator and the right operand
    ''' from GetNumFrom.
    ''' </summary>
    Private Function solveFor(ByVal sign As String, ByVal expr As String) As String
        Dim temp, temp1 As String
        Dim ctr, pos1, pos2, pos3 As Integer

        pos1 = 1
        pos2 = InStr(expr, sign)

        If sign <> "!" Then
            If sign = "+" Or sign = "-" Then
                ' temp is the leading number with its sign; if it spans the whole text, no
                ' operation is left. The next number, temp1, carries the operator as its sign, and
                ' its value decides between adding and subtracting, so the leftmost pair is
                ' combined whichever sign was requested. Example: "10-2+3" becomes "8+3". A second
                ' number of value 0 keeps the requested sign.
                temp = GetNumFrom(1, expr)
                If (Len(temp) = Len(expr)) Then
                    solveFor = ""
                    Exit Function
                End If
                temp1 = GetNumFrom(Len(temp) + 1, expr)
                If Val(temp1) <> 0 Then
                    If Val(temp1) < 0 Then
                        sign = "-"
                    Else
                        sign = "+"
                    End If
                End If
                ' The search starts at the last character of temp. pos3 marks the last character
                ' of the second number, and the text after it is kept.
                pos2 = InStr(Len(temp), expr, sign)
                pos3 = Len(temp) + Len(temp1)
                temp1 = Eval(GetNumFrom(pos2 + 1, expr), sign, temp)
                expr = Left(expr, pos1 - 1) & temp1 & Right(expr, Len(expr) - pos3)
                solveFor = expr
                Exit Function
            End If
        End If
        ' Walks left from the operator, collecting digits, spaces, the separator, "e", a "-" in
        ' first position, or a sign right after "e". pos1 becomes the position after the first
        ' other character, and setting ctr to 1 ends the loop. Example: in "2+3*4", the walk from
        ' "*" stops at "+", giving operand "3" and pos1 3.
        For ctr = pos2 - 1 To 1 Step -1
            temp = Mid(expr, ctr, 1)
            If (Asc(temp) >= Asc("0") And Asc(temp) <= Asc(":")) Or temp = " " Or temp = NumberFormatInfo.CurrentInfo.NumberDecimalSeparator Or LCase(temp) = "e" Or (temp = "-" And ctr = 1) Then
                temp1 = temp & temp1
            ElseIf (temp = "-" Or temp = "+") And ctr - 1 > 0 Then
                If Mid(expr, ctr - 1, 1) = "e" Then
                    temp1 = temp & temp1
                Else
                    pos1 = ctr + 1
                    ctr = 1
                End If
            Else
                pos1 = ctr + 1
                ctr = 1
            End If
        Next
        If Trim(temp1) = "" Then
            solveFor = ""
            Exit Function
        Else
            If sign = "!" Then
                ' Only a whole number takes the factorial, so "5!" becomes "120". A fractional
                ' operand leaves the function without a result.
                If Int(CTDec(temp1)) <> CTDec(temp1) Then
                    Exit Function
                Else
                    expr = Left(expr, pos1 - 1) & CNullStr(fact(CType(CTDec(temp1), Integer))) & Right(expr, Len(expr) - pos2)
                    solveFor = expr
                End If
                Exit Function
            End If
        End If
        ' The right operand comes from GetNumFrom, so it may carry its own sign: "2*-3" gives -6.
        ' The text from pos1 to pos3 is replaced by the result.
        pos3 = pos2 + Len(GetNumFrom(pos2 + 1, expr))
        temp1 = Eval(GetNumFrom(pos2 + 1, expr), sign, temp1)
        expr = Left(expr, pos1 - 1) & temp1 & Right(expr, Len(expr) - pos3)
        solveFor = expr
    End Function

    ''' <summary>
    ''' Multiplies 1 through num in a Double and converts the product to Decimal; num of 0 or below
    ''' gives 1. The For bound is taken once before num becomes the counter. From 28 up, the product
    ''' exceeds the Decimal range and CDec throws OverflowException.
    ''' </summary>
    Private Function fact(ByVal num As Integer) As Decimal
        Dim ctr As Double
        ctr = 1
        For num = 1 To num
            ctr = ctr * num
        Next
        Return CDec(ctr)
    End Function

    '-------------------------------------------------------
    '        CONVERSIONES DE FORMATOS
    '
    '-------------------------------------------------------


    Public Function ASCIItoBCD(ByVal sString As String, _
                               Optional ByVal nBytes As Integer = 0, _
                               Optional ByVal bDerecha As Boolean = False) As String

        ' Packs hex digit characters two per character. An odd length is first padded with "0" on
        ' the left, or on the right when bDerecha is set. Each digit then becomes four bits, and
        ' every eight bits become one character through Chr. Example: "123" becomes "0123", giving
        ' Chr(1) and Chr(35). Digits must be 0–9 or uppercase A–F, because other characters add no
        ' bits.
        Dim sTemp As String
        Dim i, nLen As Integer
        Dim sNumero, sTest As String

        sTest = ""
        nLen = Len(sString)
        If (nLen / 2) <> (nLen \ 2) Then
            If bDerecha Then
                sString = sString & "0"
            Else
                sString = "0" & sString
            End If
        End If
        nLen = Len(sString)
        For i = 1 To nLen
            sNumero = Mid(sString, i, 1)
            sTest = sTest & PasaHEXABinario(sNumero)
        Next

        nLen = Len(sTest) \ 8
        sTemp = ""
        For i = 1 To nLen
            sTemp = sTemp & Chr(PasaBINADecimal(Mid(sTest, (i * 8) - 7, 8)))
        Next

        ' Chr(0) is added on the bDerecha side until the length reaches nBytes. A longer result is
        ' not cut.
        If nBytes > 0 Then
            For i = Len(sTemp) To nBytes - 1
                If bDerecha Then
                    sTemp = sTemp & Chr(0)
                Else
                    sTemp = Chr(0) & sTemp
                End If
            Next
        End If
        ASCIItoBCD = sTemp
    End Function


    ''' <summary>
    ''' Reverses ASCIItoBCD: each character code is written as eight bits and split into two hex
    ''' digits. Chr(1) &amp; Chr(35) gives "0123", and a padding zero added during packing stays in
    ''' the result.
    ''' </summary>
    Public Function BCDtoASCII(ByVal sString As String) As String
        Dim sPrimero, sSegundo, sBinario, sTmp As String
        Dim nCur As Integer
        Dim nCifra As Integer

        sTmp = ""
        For nCur = 1 To Len(sString)
            nCifra = Asc(Mid(sString, nCur, 1))
            sBinario = PasaDECABinario(nCifra, 8)
            sPrimero = PasaBINASCII(Mid(sBinario, 1, 4))
            sSegundo = PasaBINASCII(Mid(sBinario, 5, 4))
            sTmp = Trim(sTmp & sPrimero & sSegundo)
        Next nCur
        sTmp = Trim(sTmp)
        BCDtoASCII = sTmp
    End Function

    '--- Convertir de Binario a Hexadecimal y viceversa

    Public Function BINtoHEX(ByVal sBinario As String) As String
        ' Turns each group of four bits, from the left, into one hex digit, so "11110001" gives
        ' "F1". A shorter last group adds nothing.
        Dim nCur As Long
        Dim sTmp As String

        sTmp = ""
        For nCur = 1 To Len(sBinario) Step 4
            sTmp = sTmp & PasaBINASCII(Mid(sBinario, CInt(nCur), 4))
        Next nCur
        BINtoHEX = sTmp
    End Function


    ''' <summary>
    ''' Expands each hex digit into four bits, the reverse of BINtoHEX. Lowercase letters and other
    ''' unknown characters add nothing.
    ''' </summary>
    Public Function HEXtoBIN(ByVal sHex As String) As String
        Dim nCur As Integer
        Dim sTmp As String

        sTmp = ""
        For nCur = 1 To Len(sHex)
            sTmp = sTmp & PasaHEXABinario(Mid(sHex, nCur, 1))
        Next
        HEXtoBIN = sTmp
    End Function

    ''' <summary>
    ''' This conversion and HEXtoASCII are delegated to a new RenvenixEncriptar instance on each
    ''' call.
    ''' </summary>
    Public Function ASCIItoHEX(ByVal sAsciiData As String) As String
        Dim Cripto As New RenvenixEncriptar
        Return Cripto.ASCIItoHEX(sAsciiData)
    End Function

    Public Function HEXtoASCII(ByVal sHexData As String) As String
        Dim Cripto As New RenvenixEncriptar
        Return Cripto.HEXtoASCII(sHexData)
    End Function

    ''' <summary>
    ''' Anything other than one trimmed 0–9 or uppercase A–F gives an empty string, which shortens
    ''' the callers' bit strings.
    ''' </summary>
    Private Function PasaHEXABinario(ByVal NroHex As String) As String
        Dim NumHex As String
        NumHex = Trim(NroHex)

        Select Case NumHex
            Case "0" : Return "0000"
            Case "1" : Return "0001"
            Case "2" : Return "0010"
            Case "3" : Return "0011"
            Case "4" : Return "0100"
            Case "5" : Return "0101"
            Case "6" : Return "0110"
            Case "7" : Return "0111"
            Case "8" : Return "1000"
            Case "9" : Return "1001"
            Case "A" : Return "1010"
            Case "B" : Return "1011"
            Case "C" : Return "1100"
            Case "D" : Return "1101"
            Case "E" : Return "1110"
            Case "F" : Return "1111"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Builds the binary text by repeated halving, putting each remainder in front. For 10, the
    ''' remainders 0, 1 and 0 plus a final 1 give "1010", and Longitud 8 gives "00001010". Longitud
    ''' only pads and never cuts. A negative number skips the loop and returns its decimal text.
    ''' </summary>
    Public Function PasaDECABinario(ByVal NroDecimal As Integer, Optional ByVal Longitud As Integer = 0) As String
        Dim nNumero, nResto As Integer
        Dim sTmp As String
        Dim nCur As Integer

        nResto = NroDecimal
        sTmp = ""
        While nResto >= 2
            nNumero = nResto
            nResto = nResto \ 2
            sTmp = CStr(nNumero - (nResto * 2)) & sTmp
        End While
        sTmp = Trim(CStr(nResto) & sTmp)
        If Longitud > 0 Then
            If Longitud > Len(sTmp) Then
                For nCur = 1 To (Longitud - Len(sTmp))
                    sTmp = "0" & sTmp
                Next nCur
            End If
        End If
        PasaDECABinario = sTmp
    End Function


    ''' <summary>
    ''' Exactly four bits give one uppercase hex digit; anything else gives an empty string.
    ''' </summary>
    Private Function PasaBINASCII(ByVal Binario As String) As String
        Select Case Binario
            Case "0000" : Return "0"
            Case "0001" : Return "1"
            Case "0010" : Return "2"
            Case "0011" : Return "3"
            Case "0100" : Return "4"
            Case "0101" : Return "5"
            Case "0110" : Return "6"
            Case "0111" : Return "7"
            Case "1000" : Return "8"
            Case "1001" : Return "9"
            Case "1010" : Return "A"
            Case "1011" : Return "B"
            Case "1100" : Return "C"
            Case "1101" : Return "D"
            Case "1110" : Return "E"
            Case "1111" : Return "F"
        End Select
        Return ""
    End Function

    ''' <summary>
    ''' Adds 2 raised to (length − position) for each "1" found, walking with InStr past the
    ''' previous one. Other characters count as 0 but still hold a position. Example: "00100011" has
    ''' 1s at positions 3, 7 and 8, so 32 + 2 + 1 = 35.
    ''' </summary>
    Private Function PasaBINADecimal(ByVal NroBinario As String) As Integer
        Dim nExpo As Integer
        Dim nDecimal As Integer
        Dim sTmp As String

        If InStr(1, NroBinario, "1") = 0 Then
            PasaBINADecimal = 0
        Else
            nDecimal = 0
            sTmp = Trim(NroBinario)
            nExpo = 0
            While InStr(nExpo + 1, sTmp, "1", CompareMethod.Text) <> 0
                nExpo = InStr(nExpo + 1, sTmp, "1", CompareMethod.Text)
                nDecimal = nDecimal + Exponencial(2, Len(sTmp) - nExpo)
            End While
            PasaBINADecimal = nDecimal
        End If
    End Function

    ''' <summary>
    ''' Computes an Integer power by repeated multiplication. An exponent of 0 or below gives 1.
    ''' </summary>
    Private Function Exponencial(ByVal Base As Integer, ByVal Exponente As Integer) As Integer
        If Exponente = 0 Then
            Return 1
        End If
        Dim nCalculo As Integer = 1
        For nCur As Integer = 1 To Exponente
            nCalculo = nCalculo * Base
        Next
        Return nCalculo
    End Function
End Class
