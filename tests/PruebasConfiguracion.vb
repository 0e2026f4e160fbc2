Imports Xunit

Public Class PruebasConfiguracion

    <Fact>
    Public Sub ReperarDatosConfi_lee_la_configuracion_de_cada_clave()
        Preparar()
        ReperarDatosConfi("CARTA")
        Assert.Equal("procesados/", prutaDestino)
        Assert.Equal("clientes", dtabla)
        ReperarDatosConfi("AVISO")
        Assert.Equal("", prutaDestino)
        Assert.Equal("avisos", dtabla)
    End Sub

End Class
