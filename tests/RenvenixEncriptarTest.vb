''' <summary>
''' Checks the cipher helper, whose default output is raw characters and whose hex flag writes the
''' same cipher as hex digits. Both forms reverse with the same key, text of odd length is padded,
''' and the hex conversions match those of the formatting class.
''' </summary>
Public Class RenvenixEncriptarTest

    <Fact>
    Public Sub EncriptaYDesencriptaEnTextoYEnHexa()
        Dim Cripto As New RenvenixEncriptar
        Dim Crudo As String = Cripto.EncriptarRenvenix("Hola mundo", "clave")
        Assert.NotEqual("Hola mundo", Crudo)
        Assert.Equal("Hola mundo", Cripto.DesEncriptarRenvenix(Crudo, "clave"))

        Dim Hexa As String = Cripto.EncriptarRenvenix("Hola mundo", "clave", True)
        ' The hex output equals ASCIItoHEX of the raw output, so the same text and key give the
        ' same cipher on each call.
        Assert.Equal(Cripto.ASCIItoHEX(Crudo), Hexa)
        Assert.Equal("Hola mundo", Cripto.DesEncriptarRenvenix(Hexa, "clave", True))
    End Sub

    <Fact>
    Public Sub TextoImparGanaUnBlancoAlFinal()
        Dim Cripto As New RenvenixEncriptar
        Dim Crudo As String = Cripto.EncriptarRenvenix("abc", "k")
        ' Three characters become four: odd-length text is padded with a blank, and decryption
        ' keeps the blank.
        Assert.Equal(4, Crudo.Length)
        Assert.Equal("abc ", Cripto.DesEncriptarRenvenix(Crudo, "k"))
    End Sub

    <Fact>
    Public Sub TextoAHexaYDeVuelta()
        Dim Cripto As New RenvenixEncriptar
        Dim Formato As New RenvenixFormato
        ' 'A' is 41, line feed 0A and 'z' 7A: two uppercase digits per character, with the leading
        ' zero kept.
        Assert.Equal("410A7A", Cripto.ASCIItoHEX("A" & vbLf & "z"))
        Assert.Equal("410A7A", Formato.ASCIItoHEX("A" & vbLf & "z"))
        Assert.Equal("A" & vbLf & "z", Cripto.HEXtoASCII("410A7A"))
        Assert.Equal("A" & vbLf & "z", Formato.HEXtoASCII("410A7A"))
    End Sub

End Class
