Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' The identify tools' window: a grid of rows (caption, value) that the tool fills by row index, and
''' the document, display and clicked point the tool hands it. The four tools name these in their
''' own words; each name below is the same value.
''' </summary>
Partial Friend Class IdentifyForm
    ''' <summary>
    ''' These public fields back the alias properties below. Code can also set them directly, which
    ''' skips the properties.
    ''' </summary>
    Public m_pMxDocument As IMxDocument
    Public m_pDisplay As IAppDisplay
    Public m_pPoint As IPoint

    ''' <summary>
    ''' This property and the next two read and write m_pMxDocument with no checks, so Nothing is
    ''' stored as given. A value set through one alias is read back through the others.
    ''' </summary>
    Public Property MxDocument() As IMxDocument
        Get
            Return m_pMxDocument
        End Get
        Set(ByVal value As IMxDocument)
            m_pMxDocument = value
        End Set
    End Property

    Public Property ET_PMxdoc() As IMxDocument
        Get
            Return m_pMxDocument
        End Get
        Set(ByVal value As IMxDocument)
            m_pMxDocument = value
        End Set
    End Property

    Public Property m_pxDoc() As IMxDocument
        Get
            Return m_pMxDocument
        End Get
        Set(ByVal value As IMxDocument)
            m_pMxDocument = value
        End Set
    End Property

    ''' <summary>
    ''' This property, ScreenDisplay and m_pApp all share m_pDisplay. Despite its name,
    ''' ScreenDisplay holds an IAppDisplay.
    ''' </summary>
    Public Property Display() As IAppDisplay
        Get
            Return m_pDisplay
        End Get
        Set(ByVal value As IAppDisplay)
            m_pDisplay = value
        End Set
    End Property

    Public Property ScreenDisplay() As IAppDisplay
        Get
            Return m_pDisplay
        End Get
        Set(ByVal value As IAppDisplay)
            m_pDisplay = value
        End Set
    End Property

    Public Property m_pApp() As IAppDisplay
        Get
            Return m_pDisplay
        End Get
        Set(ByVal value As IAppDisplay)
            m_pDisplay = value
        End Set
    End Property

    ''' <summary>
    ''' This property and SubjectPoint read and write m_pPoint, the clicked point the tool hands
    ''' over.
    ''' </summary>
    Public Property ET_Point() As IPoint
        Get
            Return m_pPoint
        End Get
        Set(ByVal value As IPoint)
            m_pPoint = value
        End Set
    End Property

    Public Property SubjectPoint() As IPoint
        Get
            Return m_pPoint
        End Get
        Set(ByVal value As IPoint)
            m_pPoint = value
        End Set
    End Property

    ''' <summary>
    ''' This property and the next two are read-only and return the form's single dataGrid control.
    ''' Rows filled through one name show up under every other name.
    ''' </summary>
    Public ReadOnly Property gridPolygon() As DataGridView
        Get
            Return dataGrid
        End Get
    End Property

    Public ReadOnly Property lstNotice() As DataGridView
        Get
            Return dataGrid
        End Get
    End Property

    Public ReadOnly Property dgCharacteristics() As DataGridView
        Get
            Return dataGrid
        End Get
    End Property
End Class
End Namespace
