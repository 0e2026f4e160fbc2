' Ejemplo: la parte del programa que llama a la biblioteca. Para la clave dada combina su
' documento y abre la carpeta de documentos procesados.
Module Programa
    Sub Main(args As String())
        PrepararLaCombinar(args(0))
        abrirProcesados(args(0))
    End Sub
End Module
