' Holds a polyline together with the names of its from and to nodes, as a plain container with no
' checks or behavior.
Imports ESRI.ArcGIS.geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports Microsoft.Win32
Imports ESRI.ArcGIS.ADF.CATIDs
Imports TorvaRiaWinControl
Imports TorvaRiaAppFrameWork
Namespace RenveTia
Public Class ETGrPl
    ''' <summary>
    ''' These fields are protected, so derived classes can read or replace the geometry and node
    ''' names directly.
    ''' </summary>
    Protected _pl As IPolyline
    Protected _fromNode As String
    Protected _toNode As String

    ''' <summary>
    ''' Leaves all three values Nothing until the properties are set.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Stores the polyline reference as given and does not check that the node names match its
    ''' endpoints.
    ''' </summary>
    Public Sub New(ByVal pl As IPolyline, ByVal fromNode As String, ByVal toNode As String)
        _pl = pl
        _fromNode = fromNode
        _toNode = toNode
    End Sub
    Public Property Polyline() As IPolyline
        Get
            Return _pl
        End Get
        Set(ByVal value As IPolyline)
            _pl = value
        End Set
    End Property

    Public Property fromNode() As String
        Get
            Return _fromNode
        End Get
        Set(ByVal value As String)
            _fromNode = value
        End Set
    End Property

    Public Property toNode() As String
        Get
            Return _toNode
        End Get
        Set(ByVal value As String)
            _toNode = value
        End Set
    End Property

End Class
End Namespace
