' Stand-in for the host API: what TopologyTools, GeometryEditTools.ET_InsertFeature and the progress helpers need
' from namespaces other files of the stand-in own (Geodatabase, Carto, Framework, esriSystem). Bare declarations,
' to be folded into those files; only the progress dialog and cancel tracker, which GeometryConverter runs, do
' anything (they keep what they are told and draw nothing).
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework

Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriFieldType
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
    End Enum

    Public Interface IQueryFilter
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Editable As Boolean
    End Interface

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(index As Integer) As IField
    End Interface

    Public Interface IFeatureBuffer
        Property Shape As IGeometry
        Property Value(index As Integer) As Object
    End Interface

    Public Interface IFeature
        ReadOnly Property Shape As IGeometry
        ReadOnly Property OID As Integer
        ReadOnly Property Fields As IFields
        Property Value(index As Integer) As Object
        Sub Delete()
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Function InsertFeature(buffer As IFeatureBuffer) As Object
    End Interface

    Public Interface IFeatureClass
        Function FeatureCount(queryFilter As IQueryFilter) As Integer
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
        Function Insert(useBuffering As Boolean) As IFeatureCursor
        Function CreateFeatureBuffer() As IFeatureBuffer
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Interface IFeatureLayer
        Property FeatureClass As IFeatureClass
    End Interface

    Public Class FeatureLayer
        Implements IFeatureLayer
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
    End Class
End Namespace

Namespace ESRI.ArcGIS.esriSystem
    Public Interface IStepProgressor
        Property MinRange As Integer
        Property MaxRange As Integer
        Property StepValue As Integer
        Property Position As Integer
        Property Message As String
        Sub [Step]()
    End Interface

    Public Interface ITrackCancel
        Function [Continue]() As Boolean
        Sub Cancel()
    End Interface

    ''' <summary>Continue is True until Cancel is called.</summary>
    Public Class CancelTracker
        Implements ITrackCancel
        Private m_cancelled As Boolean

        Public Function [Continue]() As Boolean Implements ITrackCancel.Continue
            Return Not m_cancelled
        End Function

        Public Sub Cancel() Implements ITrackCancel.Cancel
            m_cancelled = True
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Framework
    Public Interface IExtension
    End Interface

    Partial Public Interface IApplication
        Function FindExtensionByCLSID(extensionCLSID As UID) As IExtension
    End Interface

    Public Interface IProgressDialog2
        Property CancelEnabled As Boolean
        Property Title As String
        Property Description As String
        Sub ShowDialog()
        Sub HideDialog()
    End Interface

    Public Interface IProgressDialogFactory
        Function Create(trackCancel As ITrackCancel, hWnd As Integer) As IStepProgressor
    End Interface

    Public Class ProgressDialogFactory
        Implements IProgressDialogFactory

        Public Function Create(trackCancel As ITrackCancel, hWnd As Integer) As IStepProgressor Implements IProgressDialogFactory.Create
            Return New ProgressDialog()
        End Function
    End Class

    ''' <summary>A progress dialog that keeps its settings and position and shows nothing.</summary>
    Public Class ProgressDialog
        Implements IProgressDialog2, IStepProgressor
        Public Property CancelEnabled As Boolean Implements IProgressDialog2.CancelEnabled
        Public Property Title As String Implements IProgressDialog2.Title
        Public Property Description As String Implements IProgressDialog2.Description
        Public Property Visible As Boolean
        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer Implements IStepProgressor.MaxRange
        Public Property StepValue As Integer Implements IStepProgressor.StepValue
        Public Property Position As Integer Implements IStepProgressor.Position
        Public Property Message As String Implements IStepProgressor.Message

        Public Sub [Step]() Implements IStepProgressor.Step
            Position += StepValue
        End Sub

        Public Sub ShowDialog() Implements IProgressDialog2.ShowDialog
            Visible = True
        End Sub

        Public Sub HideDialog() Implements IProgressDialog2.HideDialog
            Visible = False
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Partial Public Class MxApplication
        ''' <summary>No extension is loaded in the stand-in.</summary>
        Public Function FindExtensionByCLSID(extensionCLSID As UID) As IExtension Implements IApplication.FindExtensionByCLSID
            Return Nothing
        End Function
    End Class
End Namespace
