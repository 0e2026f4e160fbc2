Imports Xunit

''' <summary>
''' Checks that abrirProcesados passes a key's destination folder to explorer.exe, and shows a
''' message when the key has none.
''' </summary>
Public Class PruebasProcesados

    <Fact>
    Public Sub abrirProcesados_abre_la_carpeta_o_avisa()
        Preparar()
        ' Un explorer.exe propio, primero en PATH, anota la carpeta con que se le llama.
        IO.Directory.CreateDirectory("registro")
        ' The script writes to a temporary name and then renames it, so the test never reads a
        ' half-written explorer.txt.
        IO.File.WriteAllText("registro/explorer.exe", "#!/bin/sh" & vbLf & "echo ""$1"" > explorer.tmp && mv explorer.tmp explorer.txt" & vbLf)
        Process.Start("chmod", "+x registro/explorer.exe").WaitForExit()
        Environment.SetEnvironmentVariable("PATH", IO.Path.GetFullPath("registro") & IO.Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
        IO.File.Delete("explorer.txt")

        Assert.Empty(Mensajes(Sub() abrirProcesados("CARTA")))
        ' The script runs in its own process, so the test polls every 100 ms, for up to five
        ' seconds.
        For intento As Integer = 1 To 50
            If IO.File.Exists("explorer.txt") Then Exit For
            Threading.Thread.Sleep(100)
        Next
        ' echo adds a line feed to the argument.
        Assert.Equal("procesados/" & vbLf, IO.File.ReadAllText("explorer.txt"))

        Assert.Equal({"NO se a declaro el directorio de documentos"}, Mensajes(Sub() abrirProcesados("AVISO")))
    End Sub

End Class
