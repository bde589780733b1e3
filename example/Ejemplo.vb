''' <summary>
''' Runs each helper class once and prints the results: it encrypts and decrypts a string, spells an
''' amount in Spanish words, writes, reads back and deletes a registry value under an application
''' name, and writes a one-row table as XML.
''' </summary>
Module Ejemplo

    Sub Main()
        Dim Cripto As New RenvenixEncriptar
        Dim Cifrado As String = Cripto.EncriptarRenvenix("Mi texto secreto", "clave", True)
        Console.WriteLine("Cifrado: " & Cifrado)
        ' Decryption needs the same key and the same hex flag that encryption used.
        Console.WriteLine("Descifrado: " & Cripto.DesEncriptarRenvenix(Cifrado, "clave", True))

        Dim Formato As New RenvenixFormato
        Console.WriteLine("1234.50 en palabras: " & Formato.EscribirNumero(1234.5D))

        Dim Registro As New RenvenixRegistro
        Dim Valor As Object = Nothing
        Registro.RegistroAplicacion = "BrabetroEjemplo"
        Registro.GrabarRegApl("Opciones", "Idioma", "es", True)
        Registro.LeerRegApl("Opciones", "Idioma", Valor, True)
        Console.WriteLine("Idioma leido del registro: " & CStr(Valor))
        Registro.BorrarSeccion("Opciones", True)

        Dim Tabla As New DataTable("Cliente")
        Tabla.Columns.Add("Id") : Tabla.Columns.Add("Nombre")
        Tabla.Rows.Add("1", "Ana")
        Console.WriteLine(New RenvenixTableXML().DataTableXML(Tabla, "Clientes"))
    End Sub

End Module
