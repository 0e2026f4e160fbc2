Imports Xunit

''' <summary>
''' Checks that ReperarDatosConfi loads prutaDestino and dtabla from each key's rows, after Preparar
''' has built config.ini and the databases.
''' </summary>
Public Class PruebasConfiguracion

    <Fact>
    Public Sub ReperarDatosConfi_lee_la_configuracion_de_cada_clave()
        Preparar()
        ReperarDatosConfi("CARTA")
        Assert.Equal("procesados/", prutaDestino)
        Assert.Equal("clientes", dtabla)
        ' The AVISO plantilla row has a NULL destination folder, which comes back as an empty
        ' string.
        ReperarDatosConfi("AVISO")
        Assert.Equal("", prutaDestino)
        Assert.Equal("avisos", dtabla)
        ' Cada consulta cierra su conexion: el proceso no guarda abierto LAYOUT02.mdb.
        Dim ls As New ProcessStartInfo("ls", "-l /proc/" & Process.GetCurrentProcess().Id & "/fd") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        ' Works only on Linux: ls -l prints where each descriptor points.
        Assert.DoesNotContain("LAYOUT02.mdb", Process.Start(ls).StandardOutput.ReadToEnd())
    End Sub

End Class
