Option Explicit On
Imports System.Data.OleDb
Imports System.Windows.Forms


<System.Reflection.Obfuscation(Feature:="control flow", Exclude:=True)>
Public Module mod_combinarAWNET

    ''' <summary>
    ''' These fields are shared state filled by ReperarDatosConfi and read by the other routines, so
    ''' that lookup must run first. When no row matches, they keep the values from an earlier call.
    ''' </summary>
    Dim pcve As String
    Dim prutaOrigen As String
    Public prutaDestino As String
    Dim pplantilla As String

    Dim dnombre As String
    Public dtabla As String
    Dim ddTabla As String
    Dim ddCampos As String
    Dim ddLinea As Integer
    Dim ddOrdenar As String
    Dim hayDatos As Boolean
    Dim dguardar As String

    ''' <summary>
    ''' Loads the configuration for the key, merges the template into a new document, and saves it.
    ''' It then fills the detail table if one is configured. Failures are shown as message boxes and
    ''' never thrown to the caller.
    ''' </summary>
    Public Sub PrepararLaCombinar(ClaveDoc As String)
        '---RECUPERA DATOS DE CONFIGURACION DE COMBINACION

        ReperarDatosConfi(ClaveDoc)

        'VERIFICAR QUE EXISTA REGISTRO DE CONFIGURACON CLAVE - PLANTILLA
        If hayDatos = False Then
            'si no existe plantilla para la clave, no hay documento que combinar
            MsgBox("NO existe plantilla de la clave: " & ClaveDoc, vbOKOnly, "Importante")
            Exit Sub
        End If

        Dim rutaWordOrigen As String = prutaOrigen & pplantilla
        ' The parts are joined as-is, so prutaDestino needs a trailing separator. "C:\Proc\" plus
        ' "Juan" gives "C:\Proc\Juan.doc". An empty name gives "C:\Proc\.doc".
        Dim rutaWordDestino As String = prutaDestino & RecuperarNombreArchivo() & ".doc"
        Dim consultaSQL As String = "SELECT * FROM [" & dtabla & "]"
        Dim ext As String = IO.Path.GetExtension(rutaWordDestino).ToLower()

        '' Declaramos objetos de Word
        Dim objetoWord As Object = Nothing
        Dim objetoDocumento As Object = Nothing
        Dim docActivo As Object = Nothing

        ' Si el documento plantilla no existe, abortamos
        If Not System.IO.File.Exists(rutaWordOrigen) Then
            MessageBox.Show("No se encontró plantilla: " & vbCrLf & rutaWordOrigen, "Error de Archivo", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        Try
            '--1) Iniciar Word
            objetoWord = CreateObject("Word.Application")
            objetoWord.Visible = False
            ' 0 is wdAlertsNone. With Word hidden, a dialog would otherwise block automation with
            ' no one able to see it.
            objetoWord.DisplayAlerts = 0

            '--2) Abrir plantilla
            objetoDocumento = objetoWord.Documents.Open(FileName:=rutaWordOrigen, ConfirmConversions:=False, ReadOnly:=False)

            '--3) Asegurar que el documento combinado tenga conexion a la bdatos.mdb

            '/3.1
            Dim hayDataSource As Boolean = False
            ' Reading DataSource can throw when the template has no data source. That case counts
            ' the same as having none, and OpenDataSource then attaches the whole configured
            ' table.
            Try
                ' buscar DataSource en el documento combinado
                If objetoDocumento.MailMerge.DataSource IsNot Nothing Then
                    ' Appending "" turns Nothing into an empty string before it is trimmed.
                    If (Len(Trim(objetoDocumento.MailMerge.DataSource.Name & "")) > 0) Then
                        hayDataSource = True
                    End If
                End If
            Catch ex As Exception
                hayDataSource = False
            End Try
            ' DoEvents lets the host form repaint between long COM calls.
            Application.DoEvents()

            '/3.2
            If Not hayDataSource Then
                ' configurar combinación
                objetoDocumento.MailMerge.OpenDataSource _
                (Name:=rutaOrigenDatos, ConfirmConversions:=False, ReadOnly:=True, LinkToSource:=False, Connection:=cadenaConexionINI, SQLStatement:=consultaSQL)
            Else
                Application.DoEvents()
            End If

            '--4) Crear documento
            objetoDocumento.MailMerge.Destination = 0 'wdSendToNewDocument
            ' Destination 0 (wdSendToNewDocument) makes Execute build a new document, which then
            ' becomes Word's active document. Step 5 relies on that to pick up the merged result
            ' instead of the template.
            objetoDocumento.MailMerge.Execute(Pause:=False)

            '--5) activar documento combinado de word
            docActivo = objetoWord.ActiveDocument

            '--6) guardar documento
            Dim formatoSalida As Integer
            ' 0 is wdFormatDocument and 12 is wdFormatXMLDocument. The format follows the extension
            ' of the output file, so its content matches its name.
            formatoSalida = If(ext = ".doc", 0, 12)
            docActivo.SaveAs2(FileName:=rutaWordDestino, FileFormat:=formatoSalida)

            '--7) Cerrar y liberar Word
            docActivo.Close()
            ' 0 is wdDoNotSaveChanges, so the template file is never modified by the merge.
            objetoDocumento.Close(0)
            objetoWord.Quit(0)
            ' Every reference is released so the Word process can exit.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(docActivo)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objetoDocumento)
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objetoWord)
            docActivo = Nothing
            objetoDocumento = Nothing
            objetoWord = Nothing

            '8) Si existe configuracion de listado Tabla - Campos
            ' se cargan los registros de detalle en la tabla del documento combinado
            If Not (String.IsNullOrEmpty(ddTabla)) Then
                If Not (String.IsNullOrEmpty(ddCampos)) Then

                      cargarTabla(rutaWordDestino)
                End If
            End If

        Catch comEx As System.Runtime.InteropServices.COMException
            ' The HRESULT is shown in hex to match Word's error codes.
            MessageBox.Show("Error COM de Word" & vbCrLf & comEx.Message & vbCrLf & "0x" & Hex(comEx.ErrorCode))
        Catch ex As Exception
            MessageBox.Show("Mensaje: " & ex.Message & vbCrLf & "HRESULT: 0x" & Hex(ex.HResult) & vbCrLf & "Tipo: " & ex.GetType().FullName)
        Finally
            ' Tras un error Word sigue abierto: se cierra sin guardar (0) y se liberan sus referencias.
            If objetoWord IsNot Nothing Then
                Try
                    objetoWord.Quit(0)
                Catch
                End Try
                If docActivo IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(docActivo)
                If objetoDocumento IsNot Nothing Then System.Runtime.InteropServices.Marshal.ReleaseComObject(objetoDocumento)
                System.Runtime.InteropServices.Marshal.ReleaseComObject(objetoWord)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Only the first matching row is read, and hayDatos becomes True only then. A failed query is
    ''' shown in a message box and leaves hayDatos False.
    ''' </summary>
    Public Sub ReperarDatosConfi(QueClaveDocumento)
        hayDatos = False
        Dim strSQL As String = "SELECT plantilla.plantilla_cve, plantilla.plantilla_rutaOrigen, plantilla.plantilla_Plantilla, plantilla.plantilla_rutaDestino, " &
                              "documento.documento_nombre, documento.documento_tabla, documento.documento_detalleTabla, documento.documento_detalleCampos, documento.documento_detalleLinea, " &
                              "documento.documento_detalleOrdenar,documento.documento_campoReNomArch " &
                               "FROM plantilla INNER JOIN documento ON plantilla.[plantilla_documento_id] = documento.[documento_id]" &
                               " WHERE (((plantilla.plantilla_cve) = ?));"
        Dim conexion As New OleDbConnection(Mod_variables.CadenaConexion)
        Try
            conexion.Open()
            Dim cmd As New OleDbCommand(strSQL, conexion)
            ' OleDb binds ? placeholders by position, so the parameter name is ignored. Appending
            ' "" turns Nothing into "".
            cmd.Parameters.AddWithValue("@clave", QueClaveDocumento & "")
            Dim lector As OleDbDataReader = cmd.ExecuteReader()

            If lector.Read Then
                pcve = lector("plantilla_cve").ToString

                dguardar = lector("documento_campoReNomArch").ToString

                prutaOrigen = lector("plantilla_rutaOrigen").ToString
                prutaDestino = lector("plantilla_rutaDestino").ToString
                pplantilla = lector("plantilla_Plantilla").ToString

                dnombre = lector("documento_nombre").ToString
                dtabla = lector("documento_tabla").ToString
                ddTabla = lector("documento_detalleTabla").ToString 'tabla de la que se toman los registros de detalle
                ddCampos = lector("documento_detalleCampos").ToString 'nombres de campos de la tabla
                ddOrdenar = lector("documento_detalleOrdenar").ToString 'orden de la tabla
                ' A null or empty value gives 0. Text that does not parse also leaves 0, because
                ' TryParse sets its output to 0 on failure.
                If IsDBNull(lector("documento_detalleLinea")) OrElse String.IsNullOrEmpty(lector("documento_detalleLinea").ToString()) Then
                    ddLinea = 0
                Else
                    Integer.TryParse(lector("documento_detalleLinea").ToString(), ddLinea)
                End If
                hayDatos = True

            End If
            lector.Close()
        Catch ex As Exception
            MessageBox.Show("Error al buscar la plantilla: " & ex.Message)
        Finally
            conexion.Close()
        End Try
    End Sub



    '---- toma las filas en orden (según ddOrdenar) de bdatos.mdb
    '     y las escribe en una tabla del Word creado.

    Public Sub cargarTabla(rutaWord As String)
        ' Construir la consulta SQL
        Dim consulta As String = "SELECT " & ddCampos & " FROM [" & ddTabla & "]"
        ' Ordenar si el usuario definió el campo de orden
        If Not String.IsNullOrEmpty(ddOrdenar) Then
            ' ddOrdenar is inserted as written and may list several fields. ASC applies only to
            ' the last one.
            consulta &= " ORDER BY " & ddOrdenar & " ASC;"
        Else
            consulta &= ";"
        End If

        Dim appWord As Object = Nothing
        Dim docWord As Object = Nothing

        ' Abrir conexión Access
        Using conexion As New OleDbConnection(Mod_variables.cadenaConexionINI)
            Dim cmd As New OleDbCommand(consulta, conexion)
            Try
                ' Abrimos conexion a la tabla objetivo BDATOS.MDB
                conexion.Open()
                Dim reader As OleDbDataReader = cmd.ExecuteReader()
                '-- BD abierta MDB

                ' Iniciar Word y abrir documento
                Try
                    appWord = CreateObject("Word.Application")

                    appWord.Visible = False

                    'abrimos el archivo para insertar datos en la tabla
                    docWord = appWord.Documents.Open(rutaWord)
                Catch ex As Exception
                    MsgBox("No se pudo iniciar Microsoft Word o abrir el archivo: " & ex.Message, MsgBoxStyle.Critical)
                    If appWord IsNot Nothing Then appWord.Quit(0)
                    ' Exit Sub still runs Finally and disposes the connection through Using.
                    reader.Close()
                    Exit Sub
                End Try

                'INSERTAR DATOS EN TABLA
                '-- Buscar la primera tabla con el mismo número de columnas que campos
                Dim tablaExistente As Object = Nothing
                If docWord.Tables.Count > 0 Then
                    ' The first table whose column count equals the number of selected fields is
                    ' used. A table that throws while being inspected is skipped.
                    For Each tbl As Object In docWord.Tables
                        Try
                            If tbl.Columns.Count = reader.FieldCount Then
                                tablaExistente = tbl
                                Exit For
                            End If
                        Catch
                        End Try
                    Next

                    ' Si no existe tabla que coincida en campos, se usa la primera
                    If tablaExistente Is Nothing Then
                        ' Word collections are 1-based. When no table's column count matches, the
                        ' first table is used.
                        tablaExistente = docWord.Tables(1)
                    End If
                End If

                If tablaExistente Is Nothing Then
                    MsgBox("No se pudo localizar ninguna tabla en el documento generado.", MsgBoxStyle.Exclamation)
                    reader.Close()
                    docWord.Close(False)
                    appWord.Quit()
                    Exit Sub
                End If

                '' Indicador de fila donde rellenaremos
                Dim filaIndex As Integer
                ' ddLinea is a 1-based row number, and 0 or less means row 1. A value of 2 keeps
                ' row 1, such as a header, untouched.
                filaIndex = If(ddLinea <= 0, 1, ddLinea)

                ' PARA cada registro mientras no presente fin de datos.
                While reader.Read()

                    ' Agregamos fila nueva si se excede el número actual de filas
                    If filaIndex > tablaExistente.Rows.Count Then
                        ' One row is appended per record past the table's end. With 3 rows,
                        ' ddLinea 2 and 5 records, rows 2 to 6 are written and 3 rows are added.
                        tablaExistente.Rows.Add()
                    End If

                    ' Rellenamos columnas en la fila automaticamente
                    Dim maxColumnas As Integer = Math.Min(reader.FieldCount, tablaExistente.Columns.Count)

                    ' Extra fields or extra columns are ignored.
                    For col As Integer = 0 To maxColumnas - 1
                        Dim valor As String = If(IsDBNull(reader(col)), "", reader(col).ToString())
                        ' Word cells are 1-based while reader fields are 0-based.
                        tablaExistente.Cell(filaIndex, col + 1).Range.Text = valor
                    Next

                    filaIndex += 1
                End While

                ' Cerrar el reader y guardar/salir
                reader.Close()

                '' Guardar el documento modificado y cerrar Word
                docWord.Save()
                docWord.Close()
                appWord.Quit()

            Catch ex As Exception
                MsgBox("Error al leer la base de datos Access o escribir en Word: " & ex.Message, MsgBoxStyle.Critical)
                ' Word sigue abierto tras el error: se cierra sin guardar (0).
                Try
                    If appWord IsNot Nothing Then appWord.Quit(0)
                Catch
                End Try
                Exit Sub
            Finally
                If docWord IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(docWord)
                    docWord = Nothing
                End If
                If appWord IsNot Nothing Then
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(appWord)
                    appWord = Nothing
                End If
                ' The collection lets pending COM wrappers finalize so Word is not left running.
                GC.Collect()
                GC.WaitForPendingFinalizers()
            End Try
        End Using
    End Sub


    ''' <summary>
    ''' Reloads the configuration only to get the output folder, then opens it in Explorer.
    ''' </summary>
    Public Sub abrirProcesados(idDoc)
        'ubica los documentos PROCESADOS , creados apartir de AWNET
        '---1.- recupero datos para abrir el directorio PROCESADOS
        If Not String.IsNullOrEmpty(idDoc) Then 'id de pdocumento
            ReperarDatosConfi(idDoc)
            If hayDatos AndAlso Not String.IsNullOrEmpty(prutaDestino) Then
                Process.Start("explorer.exe", prutaDestino)
            Else
                MsgBox("NO se a declaro el directorio de documentos", vbOKOnly, "Importante")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the name field of the first record Access returns. There is no ORDER BY. The result
    ''' is "" when the field or table is not configured, there are no rows, the value is null, or
    ''' the query fails.
    ''' </summary>
    Private Function RecuperarNombreArchivo() As String
        ' Si no hay campo de nombre o tabla de datos, devolvemos cadena vacía

        If String.IsNullOrEmpty(dguardar) OrElse String.IsNullOrEmpty(dtabla) Then
            Return ""
        End If
        '  -ESTABLECE LOS FILTROS PARA TOMAR UN SOLO CAMPO DE LA TABLA DE DATOS
        '   ESTE CAMPO DEFINE EL NOMBRE DE DISTINTOS DOCUMENTOS EN DISTINTOS REGISTROS DE LA TABLA.
        ' CONSTRUIMOS UNA CONSULTA QUE NOS DEVUELVA SOLO ese CAMPO PARA EL PRIMER REGISTRO:
        Dim consulta As String = "SELECT [" & dguardar & "] AS qArchivo FROM [" & dtabla & "]"
        ' Abrimos conexión MDB y ejecutamos
        Dim conexion As New OleDb.OleDbConnection(Mod_variables.cadenaConexionINI)
        Dim resultado As String = ""
        Try
            conexion.Open()
            Dim cmd As New OleDb.OleDbCommand(consulta, conexion)
            Dim lector As OleDb.OleDbDataReader = cmd.ExecuteReader()
            If lector.Read() Then
                ' Obtenemos el valor de la columna "qArchivo"
                resultado = If(IsDBNull(lector("qArchivo")), "", lector("qArchivo").ToString())
            End If
            lector.Close()
            Return resultado
        Catch ex As Exception
            ' En caso de error, devolvemos cadena vacía
            Return ""
        Finally
            If conexion.State = ConnectionState.Open Then conexion.Close()
        End Try
    End Function

End Module
