' Wraps Windows registry access around one open key, held in ClaveActual, which every read, write
' and delete reuses. Abrir opens or creates a subkey under the chosen hive. Grabar, Leer,
' ValoresSeccion and BorrarSeccion call Abrir only when no key is held, and close the key
' afterwards when their Cerrar argument is True. The RegApl, DatosForm and DatosUsuario wrappers
' put the application path set through RegistroAplicacion in front of their section, always under
' CurrentUser. When a caller passes Cerrar as False, the key stays open and the next call works on
' that same key, whatever section it names.
Option Explicit On
Option Strict On

Imports Microsoft.Win32

Public Class RenvenixRegistro

    Public Enum RenvenixSeccionRegistro
        ClassesRoot
        CurrentConfig
        CurrentUser
        DynData
        LocalMachine
        PerformanceData
        Users
    End Enum

    ''' <summary>
    ''' The one key shared by all methods; it stays set between calls until Cerrar succeeds, and
    ''' while it is set every operation acts on it instead of opening its own section.
    ''' </summary>
    Private ClaveActual As RegistryKey
    ''' <summary>
    ''' Application prefix ending in a backslash, written only by the RegistroAplicacion setter;
    ''' until then it is Nothing, which VB concatenation treats as an empty string, so the wrappers
    ''' use their section name alone as the path.
    ''' </summary>
    Private RenvenixRegistroAplicacion As String

    ''' <summary>
    ''' CreateSubKey opens the section or creates it if absent, so even a read that goes through
    ''' here creates a missing key; for example Seccion "MiApp\Opciones" with CurrentUser gives
    ''' HKEY_CURRENT_USER\MiApp\Opciones.
    ''' </summary>
    Public Function Abrir(ByVal Seccion As String, _
                          Optional ByVal SeccionRegistro As RenvenixSeccionRegistro = RenvenixSeccionRegistro.CurrentUser) As Boolean
        Select Case SeccionRegistro
            Case RenvenixSeccionRegistro.ClassesRoot
                ClaveActual = Registry.ClassesRoot.CreateSubKey(Seccion)
            Case RenvenixSeccionRegistro.CurrentConfig
                ClaveActual = Registry.CurrentConfig.CreateSubKey(Seccion)
            Case RenvenixSeccionRegistro.CurrentUser
                ClaveActual = Registry.CurrentUser.CreateSubKey(Seccion)
            Case RenvenixSeccionRegistro.LocalMachine
                ClaveActual = Registry.LocalMachine.CreateSubKey(Seccion)
            Case RenvenixSeccionRegistro.PerformanceData
                ClaveActual = Registry.PerformanceData.CreateSubKey(Seccion)
            Case RenvenixSeccionRegistro.Users
                ClaveActual = Registry.Users.CreateSubKey(Seccion)
        End Select

        ' DynData opens no key, so it gives False.
        Abrir = ClaveActual IsNot Nothing

    End Function

    ''' <summary>
    ''' Returns False when no key is held, because Close on Nothing raises an exception that the
    ''' empty Catch swallows; ClaveActual is cleared only after a successful Close.
    ''' </summary>
    Public Function Cerrar() As Boolean
        Cerrar = False
        Try
            ClaveActual.Close()
            ClaveActual = Nothing
            Cerrar = True
        Catch ex As Exception

        End Try

    End Function

#Region " Funcionalidad de registro de la aplicación "

    ''' <summary>
    ''' Permite establecer el subnivel de registro de la aplicación, para 
    ''' no mezclar datos en la sección del registro
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property RegistroAplicacion() As String
        Get
            Return RenvenixRegistroAplicacion
        End Get
        Set(ByVal value As String)
            ' The backslash turns the value into a path prefix, so setting "MiApp" and then
            ' writing section "Opciones" targets "MiApp\Opciones".
            RenvenixRegistroAplicacion = value & "\"
        End Set
    End Property
#End Region

#Region " Funciones de GRABACION en registro "

    Public Function GrabarRegApl(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As Object, ByVal Cerrar As Boolean) As Boolean

        GrabarRegApl = Grabar(RenvenixRegistroAplicacion & Seccion, Clave, Valor, Cerrar)

    End Function

    ''' <summary>
    ''' Graba un valor en una clave del registro
    ''' </summary>
    ''' <param name="Seccion"></param>
    ''' <param name="Clave"></param>
    ''' <param name="Valor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Grabar(ByVal Seccion As String, ByVal Clave As String, ByVal Valor As Object, _
                           ByVal Cerrar As Boolean, _
                           Optional ByVal SeccionRegistro As RenvenixSeccionRegistro = RenvenixSeccionRegistro.CurrentUser) As Boolean

        Dim Abierto As Boolean = True
        Grabar = False
        ' Section and hive are used only when no key is open; an already open key receives the
        ' value instead.
        If ClaveActual Is Nothing Then
            Abierto = Me.Abrir(Seccion, SeccionRegistro)
        End If

        If Abierto Then
            Try
                ' Exceptions from SetValue are not caught here and reach the caller once the
                ' Finally block has run.
                ClaveActual.SetValue(Clave, Valor)
                Grabar = True
            Finally
                ' The key is closed even when SetValue throws, so the next call opens its own.
                If Cerrar Then Me.Cerrar()
            End Try
        End If

        Return Grabar

    End Function

    ''' <summary>
    ''' Borra una sección completa de RegApliacion 
    ''' </summary>
    ''' <param name="Seccion"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function BorrarSeccion(ByVal Seccion As String, ByVal Cerrar As Boolean) As Boolean

        Dim Abierto As Boolean = True
        BorrarSeccion = False
        If ClaveActual Is Nothing Then
            ' Opens the application root itself rather than a child section, so Seccion names the
            ' subkey deleted beneath it; with prefix "MiApp\" and Seccion "Opciones", the whole
            ' MiApp\Opciones tree goes. If a key is already open, the delete happens under that
            ' key instead.
            Abierto = Me.Abrir(RenvenixRegistroAplicacion, RenvenixSeccionRegistro.CurrentUser)
        End If

        If Abierto Then
            Try
                ClaveActual.DeleteSubKeyTree(Seccion)
                BorrarSeccion = True
            Catch ex As Exception
                BorrarSeccion = False
            End Try

            If Cerrar Then Me.Cerrar()
        End If

        Return BorrarSeccion

    End Function

#End Region

#Region " Funciones de LECTURA en registro "

    ''' <summary>
    ''' Devuelve el array de los nombres de todos los valores de una sección del registro
    ''' </summary>
    ''' <param name="Seccion"></param>
    ''' <param name="Cerrar"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ValoresSeccion(ByVal Seccion As String, _
                                   ByVal Cerrar As Boolean) As String()

        Dim Abierto As Boolean = True
        ValoresSeccion = Nothing
        If ClaveActual Is Nothing Then
            Abierto = Me.Abrir(RenvenixRegistroAplicacion & Seccion, RenvenixSeccionRegistro.CurrentUser)
        End If

        If Abierto Then
            ' GetValueNames gives an empty array for a key with no values, so Nothing comes back
            ' only when the key could not be opened.
            ValoresSeccion = ClaveActual.GetValueNames
            If Cerrar Then
                Me.Cerrar()
            End If
        End If

        Return ValoresSeccion

    End Function

    Public Function LeerRegApl(ByVal Seccion As String, ByVal Clave As String, _
                               ByRef ValorLeido As Object, ByVal Cerrar As Boolean, _
                               Optional ByVal ValorDefecto As Object = Nothing) As Boolean

        ' Reads from the application prefix plus Seccion in CurrentUser, the same path
        ' GrabarRegApl writes to.
        LeerRegApl = Me.Leer(RenvenixRegistroAplicacion & Seccion, Clave, ValorLeido, Cerrar, ValorDefecto, RenvenixSeccionRegistro.CurrentUser)

    End Function

    ''' <summary>
    ''' Lee un valor de registro con o sin valor por defecto.
    ''' </summary>
    ''' <param name="Seccion"></param>
    ''' <param name="Clave"></param>
    ''' <param name="ValorLeido"></param>
    ''' <param name="ValorDefecto"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Leer(ByVal Seccion As String, ByVal Clave As String, _
                         ByRef ValorLeido As Object, ByVal Cerrar As Boolean, _
                         Optional ByVal ValorDefecto As Object = Nothing, _
                         Optional ByVal SeccionRegistro As RenvenixSeccionRegistro = RenvenixSeccionRegistro.CurrentUser) As Boolean

        Dim Abierto As Boolean = True

        Leer = False
        If ClaveActual Is Nothing Then
            Abierto = Me.Abrir(Seccion, SeccionRegistro)
        End If

        If Abierto Then
            ' Without a default, GetValue returns Nothing for an absent value; with one, the
            ' default comes back instead.
            If ValorDefecto Is Nothing Then
                ValorLeido = ClaveActual.GetValue(Clave)
            Else
                ValorLeido = ClaveActual.GetValue(Clave, ValorDefecto)
            End If

            ' Success means only that something other than Nothing came back, so with a default
            ' supplied this is True even when the value is absent from the registry.
            If Not ValorLeido Is Nothing Then
                Leer = True
            End If

            If Cerrar Then
                Me.Cerrar()
            End If
        End If

        Return Leer

    End Function

    ''' <summary>
    ''' Graba en Registro datos de formularios
    ''' </summary>
    ''' <param name="NombreForm"></param>
    ''' <param name="Clave"></param>
    ''' <param name="Valor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GrabarDatosForm(ByVal NombreForm As String, ByVal Clave As String, _
                                    ByVal Valor As Object, ByVal Cerrar As Boolean) As Boolean

        ' Form data lives in a subkey named after the form, directly under the application prefix,
        ' the same path LeerDatosForm reads.
        GrabarDatosForm = Grabar(RenvenixRegistroAplicacion & NombreForm, _
                                 Clave, Valor, Cerrar, RenvenixSeccionRegistro.CurrentUser)

    End Function

    ''' <summary>
    ''' Lee de Registro datos de formularios
    ''' </summary>
    ''' <param name="NombreForm"></param>
    ''' <param name="Clave"></param>
    ''' <param name="ValorLeido"></param>
    ''' <param name="ValorDefecto"></param>
    ''' <returns></returns>
    ''' <remarks>Los datos registrados con esta función deben leerse con ella misma</remarks>
    Public Function LeerDatosForm(ByVal NombreForm As String, ByVal Clave As String, _
                                  ByRef ValorLeido As Object, ByVal Cerrar As Boolean, _
                                  Optional ByVal ValorDefecto As Object = Nothing) As Boolean

        LeerDatosForm = Leer(RenvenixRegistroAplicacion & NombreForm, _
                             Clave, ValorLeido, Cerrar, ValorDefecto, RenvenixSeccionRegistro.CurrentUser)

    End Function

    Public Function GrabarDatosUsuario(ByVal Clave As String, _
                                       ByVal Valor As Object, _
                                       ByVal Cerrar As Boolean) As Boolean
        ' Both user-data methods share this fixed "Config" subkey under the application prefix,
        ' which is also the key a form named "Config" would get through GrabarDatosForm.
        Dim RenvenixTitulo As String = "Config"

        GrabarDatosUsuario = Grabar(RenvenixRegistroAplicacion & RenvenixTitulo, _
                                    Clave, Valor, Cerrar, RenvenixSeccionRegistro.CurrentUser)

    End Function

    Public Function LeerDatosUsuario(ByVal Clave As String, ByRef ValorLeido As Object, _
                                     ByVal Cerrar As Boolean, _
                                     Optional ByVal ValorDefecto As Object = Nothing) As Boolean
        Dim RenvenixTitulo As String = "Config"

        LeerDatosUsuario = Leer(RenvenixRegistroAplicacion & RenvenixTitulo, _
                                Clave, ValorLeido, Cerrar, ValorDefecto, RenvenixSeccionRegistro.CurrentUser)

    End Function

#End Region


End Class
