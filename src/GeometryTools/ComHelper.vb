Imports System.Runtime.InteropServices

Namespace GeometryTools
''' <summary>Helpers for the host's objects.</summary>
Friend Module ComHelper
    ''' <summary>Releases a host object: a COM object's reference, or what a disposable object holds (a cursor's buffered rows are written). Nothing is ignored.</summary>
    Friend Sub ET_ReleaseObject(ByVal o As Object)
        If o Is Nothing Then Exit Sub
        If Marshal.IsComObject(o) Then
            Marshal.ReleaseComObject(o)
        ElseIf TypeOf o Is IDisposable Then
            CType(o, IDisposable).Dispose()
        End If
    End Sub
End Module
End Namespace
