Imports System.Reflection
Imports System.Windows.Forms
Imports Xunit

' Las pruebas comparten el estado de los modulos de la biblioteca: corren una tras otra.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Coloca en la carpeta de trabajo (bin de las pruebas) los archivos que nombra la biblioteca: bajo
''' Mono en Linux, C:\SYSTEMDOC\LAYOUT02\config.ini es un archivo con ese nombre literal.
''' Mod_variables los lee una sola vez, por eso se preparan antes de la primera llamada.
''' </summary>
Module Ambiente

    Const configuracion As String = "
INSERT INTO documento VALUES (1, 'Carta', 'clientes', 'pedidos', 'articulo, cantidad', 2, 'orden', 'nombre');
INSERT INTO documento VALUES (2, 'Aviso', 'avisos', NULL, NULL, NULL, NULL, NULL);
INSERT INTO documento VALUES (3, 'Lista', 'clientes', 'pedidos', 'articulo', NULL, NULL, NULL);
INSERT INTO plantilla VALUES ('CARTA', 'plantillas/', 'carta.doc', 'procesados/', 1);
INSERT INTO plantilla VALUES ('AVISO', 'plantillas/', 'falta.doc', NULL, 2);
INSERT INTO plantilla VALUES ('LISTA', 'plantillas/', 'lista.doc', 'procesados/', 3);"

    ' La base de datos a combinar que nombra config.ini.
    Const datos As String = "
CREATE TABLE clientes (nombre TEXT, ciudad TEXT);
INSERT INTO clientes VALUES ('Juan', 'Leon'), ('Ana', 'Puebla');
CREATE TABLE pedidos (articulo TEXT, cantidad INTEGER, orden INTEGER);
INSERT INTO pedidos VALUES ('Tuercas', 30, 3), ('Clavos', 10, 1), ('Arandelas', 40, 4), ('Tornillos', 20, 2);"

    Private preparado As Boolean

    Sub Preparar()
        If preparado Then Return
        IO.Directory.CreateDirectory("plantillas")
        IO.Directory.CreateDirectory("procesados")
        IO.File.Copy("config.ini", "C:\SYSTEMDOC\LAYOUT02\config.ini", True)
        IO.File.Delete("C:\SYSTEMDOC\LAYOUT02\LAYOUT02.mdb")
        EjecutarSql("C:\SYSTEMDOC\LAYOUT02\LAYOUT02.mdb", IO.File.ReadAllText("LAYOUT02.sql") & configuracion)
        IO.File.Delete("C:\SYSTEMDOC\LAYOUT02\bdatos.mdb")
        EjecutarSql("C:\SYSTEMDOC\LAYOUT02\bdatos.mdb", datos)
        preparado = True
    End Sub

    ' Crea o llena una base SQLite con la linea de comandos sqlite3.
    Sub EjecutarSql(rutaBase As String, sql As String)
        Dim info As New ProcessStartInfo("sqlite3", """" & rutaBase & """") With {.UseShellExecute = False, .RedirectStandardInput = True}
        Using proceso As Process = Process.Start(info)
            proceso.StandardInput.Write(sql)
            proceso.StandardInput.Close()
            proceso.WaitForExit()
            Assert.Equal(0, proceso.ExitCode)
        End Using
    End Sub

    ' Corre la accion cerrando cada cuadro de mensaje que abra; devuelve sus textos. Un Timer de
    ' Windows Forms marcha dentro del ciclo modal del cuadro; Mono guarda el texto en msgbox_text.
    Function Mensajes(accion As Action) As List(Of String)
        Dim textos As New List(Of String)
        Using reloj As New Timer With {.Interval = 100}
            AddHandler reloj.Tick,
                Sub()
                    For Each forma As Form In Application.OpenForms.Cast(Of Form)().ToList()
                        Dim campo As FieldInfo = forma.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                        If campo IsNot Nothing Then
                            textos.Add(CStr(campo.GetValue(forma)))
                            forma.Close()
                        End If
                    Next
                End Sub
            reloj.Start()
            accion()
        End Using
        Return textos
    End Function

End Module
