' Stand-in for the host API (ESRI.ArcGIS.Framework): AppRef, the running application as the code casts it.
Namespace ESRI.ArcGIS.Framework
    ''' <summary>The running application: the host application itself.</summary>
    Public Interface AppRef
        Inherits IApplication
    End Interface
End Namespace
