' Stand-in for COM's release call: Marshal.ReleaseComObject throws for any object that is not COM,
' and here there is no COM, so there is no reference to release. Compiled only outside Windows
' (see the .vbproj); elsewhere in the namespace the framework's types serve.
Namespace Global.System.Runtime.InteropServices

    Class Marshal
        Public Shared Function ReleaseComObject(o As Object) As Integer
            Return 0
        End Function
    End Class

End Namespace
