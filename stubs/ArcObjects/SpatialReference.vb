' Stand-in for the host API (ESRI.ArcGIS.Geometry): spatial references. Geographic WGS 1984 (4326), Web Mercator
' (3857, 102100) and the WGS 1984 UTM zones (32601-32660 north, 32701-32760 south) project into one another; an
' unknown system projects nowhere (coordinates stay as they are).
Namespace ESRI.ArcGIS.Geometry
    Public Interface ISpatialReference
        ReadOnly Property Name As String
        ReadOnly Property FactoryCode As Integer
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IUnknownCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem
        Function CreateProjectedCoordinateSystem(pcsType As Integer) As IProjectedCoordinateSystem
    End Interface

    Public Class UnknownCoordinateSystem
        Implements IUnknownCoordinateSystem

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return "Unknown"
            End Get
        End Property

        Public ReadOnly Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
            Get
                Return 0
            End Get
        End Property
    End Class

    ''' <summary>Geographic WGS 1984: x is longitude, y latitude, in degrees.</summary>
    Public Class GeographicCoordinateSystem
        Implements IGeographicCoordinateSystem

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return "GCS_WGS_1984"
            End Get
        End Property

        Public ReadOnly Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
            Get
                Return 4326
            End Get
        End Property
    End Class

    ''' <summary>A projected system on WGS 1984, in metres: Web Mercator or a UTM zone.</summary>
    Public Class ProjectedCoordinateSystem
        Implements IProjectedCoordinateSystem
        Private Const A As Double = 6378137.0
        Private Const F As Double = 1 / 298.257223563
        Private ReadOnly m_code As Integer

        Public Sub New(code As Integer)
            ' Only Web Mercator (3857, 102100) and the WGS 1984 UTM zones (32601 to 32660 north,
            ' 32701 to 32760 south) pass in this stub; any other code throws
            ' NotSupportedException, whereas the host's factory builds many more projected
            ' systems.
            If Not (code = 3857 OrElse code = 102100 OrElse (code > 32600 AndAlso code <= 32660) OrElse (code > 32700 AndAlso code <= 32760)) Then
                Throw New NotSupportedException("Projected coordinate system " & code & " is not part of the stand-in.")
            End If
            m_code = code
        End Sub

        Public ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                If m_code < 32600 Then Return "WGS_1984_Web_Mercator_Auxiliary_Sphere"
                Return "WGS_1984_UTM_Zone_" & (m_code Mod 100) & If(m_code < 32700, "N", "S")
            End Get
        End Property

        Public ReadOnly Property FactoryCode As Integer Implements ISpatialReference.FactoryCode
            Get
                Return m_code
            End Get
        End Property

        ''' <summary>Longitude and latitude in degrees to x and y.</summary>
        Friend Sub Forward(ByRef x As Double, ByRef y As Double)
            Dim lam As Double = x * Math.PI / 180, phi As Double = y * Math.PI / 180
            If m_code < 32600 Then
                x = A * lam
                y = A * Math.Log(Math.Tan(Math.PI / 4 + phi / 2))
                Return
            End If
            Dim al As Double() = Nothing, be As Double() = Nothing, de As Double() = Nothing, k As Double = 0
            Series(al, be, de, k)
            Dim e As Double = Math.Sqrt(F * (2 - F))
            lam -= CentralMeridian()
            Dim t As Double = Math.Sinh(Atanh(Math.Sin(phi)) - e * Atanh(e * Math.Sin(phi)))
            Dim xi As Double = Math.Atan2(t, Math.Cos(lam)), eta As Double = Atanh(Math.Sin(lam) / Math.Sqrt(1 + t * t))
            Dim xx As Double = eta, yy As Double = xi
            For j As Integer = 1 To 4
                xx += al(j) * Math.Cos(2 * j * xi) * Math.Sinh(2 * j * eta)
                yy += al(j) * Math.Sin(2 * j * xi) * Math.Cosh(2 * j * eta)
            Next
            x = 500000 + k * xx
            y = If(m_code > 32700, 10000000, 0) + k * yy
        End Sub

        ''' <summary>x and y to longitude and latitude in degrees.</summary>
        Friend Sub Inverse(ByRef x As Double, ByRef y As Double)
            Dim lam As Double, phi As Double
            If m_code < 32600 Then
                lam = x / A
                phi = 2 * Math.Atan(Math.Exp(y / A)) - Math.PI / 2
            Else
                Dim al As Double() = Nothing, be As Double() = Nothing, de As Double() = Nothing, k As Double = 0
                Series(al, be, de, k)
                Dim xi As Double = (y - If(m_code > 32700, 10000000, 0)) / k, eta As Double = (x - 500000) / k
                Dim xi1 As Double = xi, eta1 As Double = eta
                For j As Integer = 1 To 4
                    xi1 -= be(j) * Math.Sin(2 * j * xi) * Math.Cosh(2 * j * eta)
                    eta1 -= be(j) * Math.Cos(2 * j * xi) * Math.Sinh(2 * j * eta)
                Next
                Dim chi As Double = Math.Asin(Math.Sin(xi1) / Math.Cosh(eta1))
                phi = chi
                For j As Integer = 1 To 4
                    phi += de(j) * Math.Sin(2 * j * chi)
                Next
                lam = CentralMeridian() + Math.Atan2(Math.Sinh(eta1), Math.Cos(xi1))
            End If
            x = lam * 180 / Math.PI
            y = phi * 180 / Math.PI
        End Sub

        Private Function CentralMeridian() As Double
            Return ((m_code Mod 100) * 6 - 183) * Math.PI / 180
        End Function

        ''' <summary>The Krüger series of the transverse Mercator projection to fourth order, and k0 times the rectifying radius.</summary>
        Private Shared Sub Series(ByRef al As Double(), ByRef be As Double(), ByRef de As Double(), ByRef k As Double)
            Dim n As Double = F / (2 - F), n2 As Double = n * n, n3 As Double = n2 * n, n4 As Double = n3 * n
            al = {0, n / 2 - 2 * n2 / 3 + 5 * n3 / 16 + 41 * n4 / 180, 13 * n2 / 48 - 3 * n3 / 5 + 557 * n4 / 1440, 61 * n3 / 240 - 103 * n4 / 140, 49561 * n4 / 161280}
            be = {0, n / 2 - 2 * n2 / 3 + 37 * n3 / 96 - n4 / 360, n2 / 48 + n3 / 15 - 437 * n4 / 1440, 17 * n3 / 480 - 37 * n4 / 840, 4397 * n4 / 161280}
            de = {0, 2 * n - 2 * n2 / 3 - 2 * n3 + 116 * n4 / 45, 7 * n2 / 3 - 8 * n3 / 5 - 227 * n4 / 45, 56 * n3 / 15 - 136 * n4 / 35, 4279 * n4 / 630}
            k = 0.9996 * A / (1 + n) * (1 + n2 / 4 + n2 * n2 / 64)
        End Sub

        Private Shared Function Atanh(v As Double) As Double
            Return 0.5 * Math.Log((1 + v) / (1 - v))
        End Function
    End Class

    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory

        ''' <summary>Only 4326, geographic WGS 1984.</summary>
        Public Function CreateGeographicCoordinateSystem(gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            ' Any code but 4326 throws NotSupportedException in this stub, whereas the host's
            ' factory also creates its other predefined geographic systems.
            If gcsType <> 4326 Then Throw New NotSupportedException("Geographic coordinate system " & gcsType & " is not part of the stand-in.")
            Return New GeographicCoordinateSystem()
        End Function

        Public Function CreateProjectedCoordinateSystem(pcsType As Integer) As IProjectedCoordinateSystem Implements ISpatialReferenceFactory.CreateProjectedCoordinateSystem
            Return New ProjectedCoordinateSystem(pcsType)
        End Function
    End Class

    Friend Delegate Sub XYTransform(ByRef x As Double, ByRef y As Double)

    Friend Module SpatialReferences
        ''' <summary>The coordinate change from one system to the other; Nothing where none applies (same or unknown system).</summary>
        Friend Function Transformer(fromSR As ISpatialReference, toSR As ISpatialReference) As XYTransform
            If fromSR Is Nothing OrElse toSR Is Nothing OrElse fromSR.FactoryCode = toSR.FactoryCode Then Return Nothing
            If TypeOf fromSR Is IUnknownCoordinateSystem OrElse TypeOf toSR Is IUnknownCoordinateSystem Then Return Nothing
            Dim p1 As ProjectedCoordinateSystem = TryCast(fromSR, ProjectedCoordinateSystem)
            Dim p2 As ProjectedCoordinateSystem = TryCast(toSR, ProjectedCoordinateSystem)
            Return Sub(ByRef x As Double, ByRef y As Double)
                       If p1 IsNot Nothing Then p1.Inverse(x, y)
                       If p2 IsNot Nothing Then p2.Forward(x, y)
                   End Sub
        End Function
    End Module
End Namespace
