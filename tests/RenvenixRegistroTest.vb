''' <summary>
''' Checks the registry helper against a real subkey of HKEY_CURRENT_USER. Values written per
''' section, per form or per user are read back, and a section can be listed and deleted. One open
''' key serves several calls, and a missing value reads as Nothing or as a given default.
''' </summary>
Public Class RenvenixRegistroTest
    Implements IDisposable

    Private Const App As String = "BrabetroTests"

    ''' <summary>
    ''' xUnit calls Dispose after each test; the whole test subtree is deleted, and False avoids an
    ''' error when it is already gone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(App, False)
    End Sub

    <Fact>
    Public Sub GuardaLeeListaYBorraUnaSeccion()
        Dim Registro As New RenvenixRegistro
        Registro.RegistroAplicacion = App
        Dim Valor As Object = Nothing
        Assert.True(Registro.GrabarRegApl("Seccion", "Clave", "valor", True))
        Assert.True(Registro.LeerRegApl("Seccion", "Clave", Valor, True))
        Assert.Equal("valor", Valor)
        Assert.Equal(New String() {"Clave"}, Registro.ValoresSeccion("Seccion", True))
        Assert.True(Registro.BorrarSeccion("Seccion", True))
        ' Once the section is deleted its values read as missing, and deleting a section that does
        ' not exist returns False.
        Assert.False(Registro.LeerRegApl("Seccion", "Clave", Valor, True))
        Assert.False(Registro.BorrarSeccion("NoExiste", True))
    End Sub

    <Fact>
    Public Sub GuardaDatosDeFormularioYDeUsuario()
        Dim Registro As New RenvenixRegistro
        Registro.RegistroAplicacion = App
        Dim Valor As Object = Nothing
        Assert.True(Registro.GrabarDatosForm("Ventana", "Ancho", 640, True))
        Assert.True(Registro.LeerDatosForm("Ventana", "Ancho", Valor, True))
        ' The number comes back as an Integer, not as a string.
        Assert.Equal(640, Valor)
        Assert.True(Registro.GrabarDatosUsuario("Idioma", "es", True))
        Assert.True(Registro.LeerDatosUsuario("Idioma", Valor, True))
        Assert.Equal("es", Valor)
    End Sub

    <Fact>
    Public Sub UnaClaveAbiertaSirveVariasLlamadas()
        Dim Registro As New RenvenixRegistro
        Dim Valor As Object = Nothing
        Assert.True(Registro.Abrir(App & "\Abierta", RenvenixRegistro.RenvenixSeccionRegistro.CurrentUser))
        Assert.True(Registro.Grabar(App & "\Abierta", "a", "1", False))
        ' While the key is open, the section given is ignored.
        Assert.True(Registro.Grabar(App & "\Otra", "b", "2", False))
        Assert.True(Registro.Cerrar())
        ' With no key open, Cerrar returns False.
        Assert.False(Registro.Cerrar())
        ' b is found under Abierta, so the write aimed at Otra went to the open key.
        Assert.True(Registro.Leer(App & "\Abierta", "b", Valor, True, Nothing, RenvenixRegistro.RenvenixSeccionRegistro.CurrentUser))
        Assert.Equal("2", Valor)
    End Sub

    <Fact>
    Public Sub LeerConYSinValorPorDefecto()
        Dim Registro As New RenvenixRegistro
        Dim Valor As Object = "previo"
        ' A missing value returns False and overwrites Valor with Nothing; with a default it
        ' returns True and hands back the default.
        Assert.False(Registro.Leer(App & "\Vacia", "Falta", Valor, True))
        Assert.Null(Valor)
        Assert.True(Registro.Leer(App & "\Vacia", "Falta", Valor, True, "defecto"))
        Assert.Equal("defecto", Valor)
    End Sub

End Class
