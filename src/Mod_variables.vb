''' <summary>
''' Field initializers run in textual order on first access to the module. rutaOrigenDatos is read
''' from config.ini before cadenaConexionINI is built from it.
''' </summary>
Module Mod_variables
    '|   1- se definen variables de inicializacion CONFIGURACION
    '    |    - se requiere config.ini y carpetas de combinacion AWNET, DATOS MDB y Plantilla Word
    '   |
    '   | 1.1 - SE Definen las BDATOS de donde se tomaran los datos de CAMPO TABLA a COMBINAR.
    '   |      - rutaIni - ruta del archivo de configuracion de la aplicación
    '   |      - rutaOrigenDatos - ruta de datos para combinar obtenida del archivo
    '   |      - cadenaConexionINI - cadena de conexión OLEDB para abrir la BD de datos de combinar
    '------------------------------------------------------------------------------------
    Public rutaIni As String = ("C:\SYSTEMDOC\LAYOUT02\config.ini")

    ' 1.2 Obtenemos la ruta de datos y construimos la cadena de la BD MDB (con tablas a combinar)
    Public rutaOrigenDatos As String = class_Abrir_ini.Leer("BDCombinar", "BDDatosCombinados", rutaIni)
    Public cadenaConexionINI As String = ObtenerCadenaConexion(rutaOrigenDatos)

    ' 1.3  CONSTRUIMOS la cadena a partir de la ruta de la BD
    Public CadenaConexion As String = ObtenerCadenaConexion("C:\SYSTEMDOC\LAYOUT02\LAYOUT02.mdb", "<DB_PASSWORD>")

    '|   1.4- Funcion para construir una cadena de conexión OLEDB
    Public Function ObtenerCadenaConexion(rutaArchivo As String, Optional password As String = "") As String
        Dim cadenaBase As String = ""
        ' The provider follows process bitness because Jet 4.0 exists only for 32-bit processes.
        If Environment.Is64BitProcess Then
            ' 64 bits: ACE 12.0
            cadenaBase = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & rutaArchivo & ";"
        Else
            ' 32 bits: Jet 4.0
            cadenaBase = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & rutaArchivo & ";"
        End If
        ' The password clause is added only when a password is given.
        If Not String.IsNullOrEmpty(password) Then
            cadenaBase &= "Jet OLEDB:Database Password=" & password & ";"
        End If
        Return cadenaBase
    End Function
End Module
