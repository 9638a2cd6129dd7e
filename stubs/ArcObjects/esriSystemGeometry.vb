' Stand-in for the host API (ESRI.ArcGIS.esriSystem): the system interface the geometry classes implement.
Namespace ESRI.ArcGIS.esriSystem
    Public Interface IClone
        ''' <summary>A deep copy.</summary>
        Function Clone() As IClone
        ''' <summary>Makes this object a copy of src, which must be of the same kind.</summary>
        Sub Assign(src As IClone)
    End Interface
End Namespace
