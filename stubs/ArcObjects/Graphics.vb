' Stand-in for the host API (ESRI.ArcGIS.Carto): the map's graphics layer, its elements with their
' geometry, symbol and name, and element selection. Nothing is drawn.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Carto
    Public Interface IElement
        Property Geometry As IGeometry
    End Interface

    Public Interface IElementProperties
        Property Name As String
    End Interface

    Public Interface IMarkerElement
        Property Symbol As IMarkerSymbol
    End Interface

    Public Interface ILineElement
        Property Symbol As ILineSymbol
    End Interface

    Public Interface IFillShapeElement
        Property Symbol As IFillSymbol
    End Interface

    Public Interface IPolygonElement
    End Interface

    Public Interface ICircleElement
    End Interface

    Public Interface IEllipseElement
    End Interface

    Public Interface IRectangleElement
    End Interface

    Public MustInherit Class Element
        Implements IElement, IElementProperties
        Public Property Geometry As IGeometry Implements IElement.Geometry
        Public Property Name As String = "" Implements IElementProperties.Name
    End Class

    Public Class MarkerElement
        Inherits Element
        Implements IMarkerElement
        Public Property Symbol As IMarkerSymbol Implements IMarkerElement.Symbol
    End Class

    Public Class LineElement
        Inherits Element
        Implements ILineElement
        Public Property Symbol As ILineSymbol Implements ILineElement.Symbol
    End Class

    Public Class PolygonElement
        Inherits Element
        Implements IFillShapeElement, IPolygonElement
        Public Property Symbol As IFillSymbol Implements IFillShapeElement.Symbol
    End Class

    Public Interface IGraphicsContainer
        Sub AddElement(element As IElement, zorder As Integer)
        Sub DeleteElement(element As IElement)
        Sub DeleteAllElements()
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Interface IGraphicsContainerSelect
        ReadOnly Property ElementSelectionCount As Integer
        ReadOnly Property SelectedElement(index As Integer) As IElement
        Sub SelectElement(element As IElement)
        Sub UnselectAllElements()
    End Interface

    Public Interface IElementCollection
        ReadOnly Property Count As Integer
        Sub Add(element As IElement, zorder As Integer)
        Sub QueryItem(index As Integer, ByRef element As IElement, ByRef zorder As Integer)
    End Interface

    Public Class ElementCollection
        Implements IElementCollection
        Private ReadOnly m_items As New List(Of KeyValuePair(Of IElement, Integer))
        Public ReadOnly Property Count As Integer Implements IElementCollection.Count
            Get
                Return m_items.Count
            End Get
        End Property
        Public Sub Add(element As IElement, zorder As Integer) Implements IElementCollection.Add
            m_items.Add(New KeyValuePair(Of IElement, Integer)(element, zorder))
        End Sub
        Public Sub QueryItem(index As Integer, ByRef element As IElement, ByRef zorder As Integer) Implements IElementCollection.QueryItem
            element = m_items(index).Key
            zorder = m_items(index).Value
        End Sub
    End Class

    ''' <summary>The elements of a map's graphics layer in drawing order, and which are selected.</summary>
    Public Class GraphicsLayer
        Implements IGraphicsContainer, IGraphicsContainerSelect
        Private ReadOnly m_elements As New List(Of IElement)
        Private ReadOnly m_selected As New List(Of IElement)
        Private m_next As Integer

        ''' <summary>
        ''' Hands out the live list itself, which the IGraphicsContainer interface does not offer,
        ''' so changing it directly skips DeleteElement and leaves the selection list as it was.
        ''' </summary>
        Public ReadOnly Property Elements As List(Of IElement)
            Get
                Return m_elements
            End Get
        End Property

        Public Sub AddElement(element As IElement, zorder As Integer) Implements IGraphicsContainer.AddElement
            m_elements.Add(element)
        End Sub
        Public Sub DeleteElement(element As IElement) Implements IGraphicsContainer.DeleteElement
            m_elements.Remove(element)
            m_selected.Remove(element)
        End Sub
        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            m_elements.Clear()
            m_selected.Clear()
        End Sub
        Public Sub Reset() Implements IGraphicsContainer.Reset
            m_next = 0
        End Sub
        ''' <summary>The next element since Reset; Nothing after the last.</summary>
        Public Function [Next]() As IElement Implements IGraphicsContainer.Next
            If m_next >= m_elements.Count Then Return Nothing
            m_next += 1
            Return m_elements(m_next - 1)
        End Function
        Public ReadOnly Property ElementSelectionCount As Integer Implements IGraphicsContainerSelect.ElementSelectionCount
            Get
                Return m_selected.Count
            End Get
        End Property
        Public ReadOnly Property SelectedElement(index As Integer) As IElement Implements IGraphicsContainerSelect.SelectedElement
            Get
                Return m_selected(index)
            End Get
        End Property
        Public Sub SelectElement(element As IElement) Implements IGraphicsContainerSelect.SelectElement
            If Not m_selected.Contains(element) Then m_selected.Add(element)
        End Sub
        Public Sub UnselectAllElements() Implements IGraphicsContainerSelect.UnselectAllElements
            m_selected.Clear()
        End Sub
    End Class
End Namespace
