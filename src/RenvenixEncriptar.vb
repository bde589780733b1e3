Public Class RenvenixEncriptar
    Public Function EncriptarRenvenix(ByVal Datos As String, ByVal Pass As String, Optional ByVal Hexa As Boolean = False) As String
        Dim DatosCarac As String, PassCarac As String, l As Integer, largo As Integer, Result As String = "", iPass As Integer = 0
        ' En caso que el texto tenga numero inpar entonces se le agrega un  "espacio en blanco" al final;
        largo = Len(Datos)
        If largo Mod 2 <> 0 Then
            Datos = Datos & " "
            largo = largo + 1
        End If
        For l = 0 To largo - 1
            DatosCarac = Datos.Substring(l, 1) ' estrae la letra que se quiere encriptar en este punto
            PassCarac = Pass.Substring(iPass, 1) ' extrae la letra de la clave que se ocupara para encriptar
            Result = Result & Chr(Asc(DatosCarac) Xor Asc(PassCarac))
            If iPass = Pass.Length - 1 Then iPass = -1
            '  recorre en caracter de la clave de manera ciclica
            iPass = iPass + 1
        Next
        Dim PrimeraMitad As String = StrReverse(Left(Result, Len(Result) / 2))
        Dim SegundaMitad As String = StrReverse(Right(Result, Len(Result) / 2))
        Result = PrimeraMitad + SegundaMitad
        If Hexa Then Result = ASCIItoHEX(Result)
        EncriptarRenvenix = Result
    End Function

    Public Function DesEncriptarRenvenix(ByVal Datos As String, ByVal Pass As String, Optional ByVal Hexa As Boolean = False) As String
        Dim i As Integer, largo As Integer, DatosCarac As String, PassCarac As String, Result As String = "", iPass As Integer = 0
        If Hexa Then Datos = HEXtoASCII(Datos)

        largo = Datos.Length
        Dim PrimeraMitad As String = StrReverse(Left(Datos, largo / 2))
        Dim SegundaMitad As String = StrReverse(Right(Datos, largo / 2))
        Datos = PrimeraMitad + SegundaMitad

        largo = Datos.Length
        For i = 0 To largo - 1
            DatosCarac = Datos.Substring(i, 1)
            PassCarac = Pass.Substring(iPass, 1)

            ' Continua el proceso del algoritmo de encriptacion, en este caso se detalle el modo de desencriptar
            Result = Result & Chr(Asc(DatosCarac) Xor Asc(PassCarac))
            If iPass = Pass.Length - 1 Then iPass = -1
            iPass = iPass + 1
        Next

        ' Retorna el valor desencriptado contenido en Result.
        DesEncriptarRenvenix = Result
    End Function

    Public Function ASCIItoHEX(ByVal sAsciiData As String) As String
        '-------------------------------------------------------------------------------------------------------------------------------
        ' CONVIERTE DE ASCII A HEXADECIMAL
        '-------------------------------------------------------------------------------------------------------------------------------
        Dim lLen, j As Integer
        Dim sHexData, sHexCharacter As String

        sHexCharacter = "" : sHexData = "" : lLen = Len(sAsciiData)
        For j = 1 To lLen
            sHexCharacter = Hex(Asc(Mid(sAsciiData, j, 1)))  ' Get the ASCII value and convert it to Hex
            If Len(sHexCharacter) < 2 Then sHexCharacter = "0" & sHexCharacter
            sHexData = sHexData & sHexCharacter
        Next

        ASCIItoHEX = sHexData
    End Function

    Public Function HEXtoASCII(ByVal sHexData As String) As String
        '-------------------------------------------------------------------------------------------------------------------------------
        ' SE HACE EL PROCESO INVERSO AL ANTERIOR PARA QUE FUNCIONE CORRECTAMENTE
        '-------------------------------------------------------------------------------------------------------------------------------
        Dim lLen, j As Integer
        Dim sAsciiStr, sAsciiCharacter As String
        sAsciiCharacter = "" : sAsciiStr = "" : lLen = Len(sHexData)
        For j = 1 To lLen Step 2
            sAsciiCharacter = Chr(CInt("&H" & Mid(sHexData, j, 2)))
            sAsciiStr = sAsciiStr & sAsciiCharacter
        Next

        HEXtoASCII = sAsciiStr
    End Function
End Class
