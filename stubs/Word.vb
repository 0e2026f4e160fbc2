' Stand-in for Microsoft Word, which cannot run here: CreateObject("Word.Application") makes the
' class below through its ProgId. Only the members that the library calls late-bound are here, with
' the parameter names of its named arguments. Its plain document form is a UTF-8 text file, one
' paragraph a line; a line that starts with | is a table row whose cells stand between | signs,
' adjacent row lines make one table, and a merge field is written «Campo». Compiled only outside
' Windows (see the .vbproj).
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Namespace Word

    <ProgId("Word.Application")>
    Class Aplicacion
        ' Instancias creadas y aun sin Quit: los procesos de Word que seguirian corriendo.
        Friend Shared abiertas As Integer

        Public Sub New()
            abiertas += 1
        End Sub

        Public Property Visible As Boolean
        Public Property DisplayAlerts As Integer
        Public Property ActiveDocument As Documento

        Public ReadOnly Property Documents As Documentos
            Get
                Return New Documentos(Me)
            End Get
        End Property

        ' Sin proceso de Word no hay nada que cerrar; solo se lleva la cuenta.
        Public Sub Quit(Optional SaveChanges As Object = Nothing)
            abiertas -= 1
        End Sub
    End Class

    Class Documentos
        Private ReadOnly aplicacion As Aplicacion

        Public Sub New(aplicacion As Aplicacion)
            Me.aplicacion = aplicacion
        End Sub

        Public Function Open(FileName As String, Optional ConfirmConversions As Boolean = False, Optional [ReadOnly] As Boolean = False) As Documento
            aplicacion.ActiveDocument = New Documento(aplicacion, FileName, IO.File.ReadAllLines(FileName))
            Return aplicacion.ActiveDocument
        End Function
    End Class

    Class Documento
        Friend ReadOnly aplicacion As Aplicacion
        Private ruta As String
        ' Cada bloque es un parrafo (String) o una tabla (Tabla) de filas adyacentes.
        Private ReadOnly bloques As New List(Of Object)

        Public Sub New(aplicacion As Aplicacion, ruta As String, lineas As IEnumerable(Of String))
            Me.aplicacion = aplicacion
            Me.ruta = ruta
            MailMerge = New CombinacionCorrespondencia(Me)
            For Each linea As String In lineas
                If Not linea.StartsWith("|") Then
                    bloques.Add(linea)
                Else
                    If bloques.Count = 0 OrElse Not TypeOf bloques.Last() Is Tabla Then bloques.Add(New Tabla())
                    Dim largo As Integer = linea.Length - If(linea.Length > 1 AndAlso linea.EndsWith("|"), 2, 1)
                    DirectCast(bloques.Last(), Tabla).filas.Add(linea.Substring(1, largo).Split("|"c).ToList())
                End If
            Next
        End Sub

        Public ReadOnly Property MailMerge As CombinacionCorrespondencia

        Public ReadOnly Property Tables As Tablas
            Get
                Return New Tablas(bloques.OfType(Of Tabla)().ToList())
            End Get
        End Property

        Friend Iterator Function Lineas() As IEnumerable(Of String)
            For Each bloque As Object In bloques
                If TypeOf bloque Is Tabla Then
                    For Each fila As List(Of String) In DirectCast(bloque, Tabla).filas
                        Yield "|" & String.Join("|", fila) & "|"
                    Next
                Else
                    Yield CStr(bloque)
                End If
            Next
        End Function

        Public Sub SaveAs2(FileName As String, Optional FileFormat As Integer = 0)
            ruta = FileName
            Save()
        End Sub

        Public Sub Save()
            IO.File.WriteAllLines(ruta, Lineas())
        End Sub

        ' Los cambios solo llegan al archivo con Save o SaveAs2.
        Public Sub Close(Optional SaveChanges As Object = Nothing)
        End Sub
    End Class

    Class CombinacionCorrespondencia
        Private ReadOnly documento As Documento
        Private conexion As String
        Private consulta As String

        Public Sub New(documento As Documento)
            Me.documento = documento
        End Sub

        ' Nothing hasta que OpenDataSource adjunta un origen de datos.
        Public Property DataSource As OrigenDatos
        Public Property Destination As Integer

        Public Sub OpenDataSource(Name As String, Optional ConfirmConversions As Boolean = False, Optional [ReadOnly] As Boolean = False,
                                  Optional LinkToSource As Boolean = True, Optional Connection As String = "", Optional SQLStatement As String = "")
            DataSource = New OrigenDatos With {.Name = Name}
            conexion = Connection
            consulta = SQLStatement
        End Sub

        ' Un ejemplar de la plantilla por registro, separados por un salto de pagina; el documento
        ' nuevo queda como documento activo.
        Public Sub Execute(Optional Pause As Boolean = True)
            Dim lineas As New List(Of String)
            Using con As New OleDbConnection(conexion)
                con.Open()
                Dim lector As OleDbDataReader = New OleDbCommand(consulta, con).ExecuteReader()
                While lector.Read()
                    If lineas.Count > 0 Then lineas.Add(ChrW(12))
                    For Each linea As String In documento.Lineas()
                        lineas.Add(Regex.Replace(linea, "«([^»]*)»", Function(campo) lector(campo.Groups(1).Value).ToString()))
                    Next
                End While
                lector.Close()
            End Using
            documento.aplicacion.ActiveDocument = New Documento(documento.aplicacion, "", lineas)
        End Sub
    End Class

    Class OrigenDatos
        Public Property Name As String
    End Class

    Class Tablas
        Implements IEnumerable

        Private ReadOnly lista As List(Of Tabla)

        Public Sub New(lista As List(Of Tabla))
            Me.lista = lista
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return lista.Count
            End Get
        End Property

        ' Las colecciones de Word empiezan en 1.
        Default Public ReadOnly Property Item(indice As Integer) As Tabla
            Get
                Return lista(indice - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return lista.GetEnumerator()
        End Function
    End Class

    Class Tabla
        Friend ReadOnly filas As New List(Of List(Of String))

        Public ReadOnly Property Rows As Filas
            Get
                Return New Filas(Me)
            End Get
        End Property

        Public ReadOnly Property Columns As Columnas
            Get
                Return New Columnas With {.Count = filas(0).Count}
            End Get
        End Property

        Public Function Cell(fila As Integer, columna As Integer) As Celda
            Return New Celda With {.fila = filas(fila - 1), .columna = columna - 1}
        End Function
    End Class

    Class Filas
        Private ReadOnly tabla As Tabla

        Public Sub New(tabla As Tabla)
            Me.tabla = tabla
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return tabla.filas.Count
            End Get
        End Property

        Public Sub Add()
            tabla.filas.Add(Enumerable.Repeat("", tabla.Columns.Count).ToList())
        End Sub
    End Class

    Class Columnas
        Public Property Count As Integer
    End Class

    Class Celda
        Friend fila As List(Of String)
        Friend columna As Integer

        ' En Word el texto de una celda se escribe en su Range; aqui la celda hace de su propio Range.
        Public ReadOnly Property Range As Celda
            Get
                Return Me
            End Get
        End Property

        Public Property Text As String
            Get
                Return fila(columna)
            End Get
            Set(value As String)
                fila(columna) = value
            End Set
        End Property
    End Class

End Namespace
