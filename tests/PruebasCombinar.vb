Imports Xunit

Public Class PruebasCombinar

    Const plantilla As String = "plantillas/carta.doc"

    Sub New()
        Preparar()
        IO.File.WriteAllLines(plantilla, {"CARTA DE PEDIDO", "Estimado «nombre» de «ciudad»:", "|Articulo|Cantidad|", "|||", "|||"})
    End Sub

    <Fact>
    Public Sub PrepararLaCombinar_combina_guarda_y_llena_el_detalle()
        Dim salida As String = "procesados/Juan.doc"
        IO.File.Delete(salida)
        Assert.Empty(Mensajes(Sub() PrepararLaCombinar("CARTA")))
        Assert.Equal({"CARTA DE PEDIDO", "Estimado Juan de Leon:", "|Articulo|Cantidad|",
                      "|Clavos|10|", "|Tornillos|20|", "|Tuercas|30|", "|Arandelas|40|", ChrW(12),
                      "CARTA DE PEDIDO", "Estimado Ana de Puebla:", "|Articulo|Cantidad|", "|||", "|||"},
                     IO.File.ReadAllLines(salida))
    End Sub

    ' Sin campo de nombre el archivo es ".doc"; sin tabla de tantas columnas como campos se usa la
    ' primera; sin linea se empieza en la fila 1; sin orden, en el orden de la tabla.
    <Fact>
    Public Sub PrepararLaCombinar_sin_nombre_linea_ni_orden()
        IO.File.WriteAllLines("plantillas/lista.doc", {"|Articulo|Nota|"})
        IO.File.Delete("procesados/.doc")
        Assert.Empty(Mensajes(Sub() PrepararLaCombinar("LISTA")))
        Assert.Equal({"|Tuercas|Nota|", "|Clavos||", "|Arandelas||", "|Tornillos||", ChrW(12), "|Articulo|Nota|"},
                     IO.File.ReadAllLines("procesados/.doc"))
    End Sub

    <Fact>
    Public Sub Errores_se_muestran_en_mensajes()
        Assert.Equal({"NO existe plantilla de la clave: NOEXISTE"}, Mensajes(Sub() PrepararLaCombinar("NOEXISTE")))

        Dim textos As List(Of String) = Mensajes(Sub() PrepararLaCombinar("AVISO"))
        Assert.StartsWith("No se encontró plantilla", Assert.Single(textos))

        ' Un campo de combinacion que la tabla no tiene hace fallar la combinacion; una fila de
        ' celdas unidas hace fallar el llenado del detalle. Word se cierra igual.
        IO.File.WriteAllLines(plantilla, {"Estimado «apellido»"})
        Assert.StartsWith("Mensaje: ", Assert.Single(Mensajes(Sub() PrepararLaCombinar("CARTA"))))
        Assert.Equal(0, Word.Aplicacion.abiertas)
        IO.File.WriteAllLines("unidas.doc", {"|Articulo|Cantidad|", "|celdas unidas|"})
        ReperarDatosConfi("CARTA")
        Assert.StartsWith("Error al leer la base de datos Access", Assert.Single(Mensajes(Sub() cargarTabla("unidas.doc"))))
        Assert.StartsWith("No se pudo iniciar Microsoft Word", Assert.Single(Mensajes(Sub() cargarTabla("noexiste.doc"))))
        Assert.Equal(0, Word.Aplicacion.abiertas)

        ' Sin LAYOUT02.mdb la consulta falla y la clave queda sin plantilla.
        Dim layout As String = "C:\SYSTEMDOC\LAYOUT02\LAYOUT02.mdb"
        IO.File.Move(layout, "layout.bak")
        textos = Mensajes(Sub() PrepararLaCombinar("CARTA"))
        IO.File.Move("layout.bak", layout)
        Assert.StartsWith("Error al buscar la plantilla", textos(0))
        Assert.Equal("NO existe plantilla de la clave: CARTA", textos(1))

        Dim sinTabla As String = "sintabla.doc"
        IO.File.WriteAllLines(sinTabla, {"Sin tabla"})
        ReperarDatosConfi("CARTA")
        Assert.Equal({"No se pudo localizar ninguna tabla en el documento generado."}, Mensajes(Sub() cargarTabla(sinTabla)))
    End Sub

End Class
