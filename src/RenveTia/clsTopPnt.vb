' Holds one vertex of a topology segment: its x and y coordinates plus a type code, each readable
' and writable through a property.
Option Strict Off
Option Explicit On
Namespace RenveTia
Public Class clsTopPnt
    Protected _x As Double
    Protected _y As Double
    Protected _type As Int16
    '0 = no special significance
    '1 = centre of a counter-clockwise arc, 2 = centre of a clockwise arc (TopPntType)

    Sub New(ByVal xCoor As Double, _
            ByVal yCoor As Double, _
            ByVal pType As Int16)
        _x = xCoor
        _y = yCoor
        _type = pType

        Exit Sub

    End Sub

    Property x() As Double
        Get
            Return _x
        End Get
        Set(ByVal Value As Double)
            _x = Value

            Exit Property

        End Set
    End Property

    Property y() As Double
        Get
            Return _y
        End Get
        Set(ByVal Value As Double)
            _y = Value

            Exit Property

        End Set
    End Property

    ''' <summary>
    ''' clsTopRing.contains treats any nonzero type as an arc centre and passes the points before
    ''' and after it to Algorithms.addArcPoints, so such a point needs a neighbour on each side in
    ''' its list.
    ''' </summary>
    Property pType() As Int16
        Get
            Return _type
        End Get
        Set(ByVal Value As Int16)
            _type = Value

            Exit Property

        End Set
    End Property
End Class
End Namespace
