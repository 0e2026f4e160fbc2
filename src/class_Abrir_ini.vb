''' <summary>
''' Lectura de archivos de configuracion INI, como los lee Windows: nombres de seccion y de clave
''' sin distinguir mayusculas, valor recortado. Se lee el archivo como texto, sin DLL de Windows.
''' </summary>
Class class_Abrir_ini

    '|   Devuelve el valor de la clave dentro de [seccion] del archivo ruta.
    '    Devuelve "" si no existe el archivo, la seccion o la clave: Mod_variables lo llama al
    '    inicializar sus campos y no debe lanzar excepciones.
    Public Shared Function Leer(seccion As String, clave As String, ruta As String) As String
        If Not IO.File.Exists(ruta) Then Return ""
        Dim seccionActual As String = ""
        For Each linea As String In IO.File.ReadAllLines(ruta)
            Dim texto As String = linea.Trim()
            Dim igual As Integer = texto.IndexOf("="c)
            If texto.StartsWith("[") AndAlso texto.EndsWith("]") Then
                seccionActual = texto.Substring(1, texto.Length - 2).Trim()
            ElseIf igual >= 0 AndAlso String.Equals(seccionActual, seccion, StringComparison.OrdinalIgnoreCase) AndAlso
                   String.Equals(texto.Substring(0, igual).Trim(), clave, StringComparison.OrdinalIgnoreCase) Then
                Return texto.Substring(igual + 1).Trim()
            End If
        Next
        Return ""
    End Function

End Class
