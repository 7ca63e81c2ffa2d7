Imports System.Runtime.InteropServices

''' <summary>
''' Releases an ArcObjects reference. Only a COM wrapper can be released; any other object, as on a
''' platform without COM, is left to the garbage collector.
''' </summary>
Friend Module ComRelease
    Friend Sub ReleaseComObject(ByVal o As Object)
        If Marshal.IsComObject(o) Then Marshal.ReleaseComObject(o)
    End Sub
End Module
