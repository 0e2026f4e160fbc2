Imports Xunit

''' <summary>
''' Checks that class_Abrir_ini.Leer matches section and key names regardless of case and trims the
''' value.
''' </summary>
Public Class PruebasIni

    <Fact>
    Public Sub Leer_toma_la_clave_de_su_seccion()
        Dim ruta As String = IO.Path.GetTempFileName()
        ' The same key in two sections shows whether the lookup stays inside its current section.
        IO.File.WriteAllLines(ruta, {"[BDCombinar]", " bddatoscombinados = C:\datos.mdb ", "[Otra]", "BDDatosCombinados=C:\otra.mdb"})
        Assert.Equal("C:\datos.mdb", class_Abrir_ini.Leer("bdcombinar", "BDDatosCombinados", ruta))
        Assert.Equal("C:\otra.mdb", class_Abrir_ini.Leer("Otra", "BDDatosCombinados", ruta))
        Assert.Equal("", class_Abrir_ini.Leer("Otra", "NoExiste", ruta))
        IO.File.Delete(ruta)
    End Sub

End Class
