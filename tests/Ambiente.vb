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
INSERT INTO plantilla VALUES ('CARTA', 'C:\SYSTEMDOC\PLANTILLAS\', 'carta.doc', 'C:\SYSTEMDOC\PROCESADOS\', 1);
INSERT INTO plantilla VALUES ('AVISO', 'C:\SYSTEMDOC\PLANTILLAS\', 'falta.doc', NULL, 2);"

    Private preparado As Boolean

    Sub Preparar()
        If preparado Then Return
        IO.File.Copy("config.ini", "C:\SYSTEMDOC\LAYOUT02\config.ini", True)
        IO.File.Delete("C:\SYSTEMDOC\LAYOUT02\LAYOUT02.mdb")
        EjecutarSql("C:\SYSTEMDOC\LAYOUT02\LAYOUT02.mdb", IO.File.ReadAllText("LAYOUT02.sql") & configuracion)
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

End Module
