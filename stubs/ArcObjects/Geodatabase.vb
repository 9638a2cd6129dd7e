' Stand-in for the host API (ESRI.ArcGIS.Geodatabase): in-memory feature classes, features, cursors,
' filters, selection sets and workspaces with edit sessions.
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    ''' <summary>
    ''' Field and geometry definitions, query and spatial filters, and a workspace whose edit
    ''' session works by copying rows. StartEditing copies the rows of every feature class in
    ''' Classes, and each StartEditOperation takes another copy. StopEditOperation keeps that copy
    ''' in the operation list, while AbortEditOperation or StopEditing(False) writes a copy back
    ''' through FeatureClass.Restore. Feature.Value runs Field.CheckValue before each write.
    ''' </summary>
    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeRaster = 9
        esriFieldTypeGUID = 10
        esriFieldTypeGlobalID = 11
        esriFieldTypeXML = 12
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelUndefined = 0
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelIndexIntersects = 3
        esriSpatialRelTouches = 4
        esriSpatialRelOverlaps = 5
        esriSpatialRelCrosses = 6
        esriSpatialRelWithin = 7
        esriSpatialRelContains = 8
        esriSpatialRelRelation = 9
    End Enum

    Public Interface IGeometryDef
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property HasZ As Boolean
        ReadOnly Property HasM As Boolean
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IGeometryDefEdit
        WriteOnly Property GeometryType_2 As esriGeometryType
        WriteOnly Property HasZ_2 As Boolean
        WriteOnly Property HasM_2 As Boolean
        WriteOnly Property SpatialReference_2 As ISpatialReference
    End Interface

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit
        Private m_type As esriGeometryType
        Private m_hasZ, m_hasM As Boolean
        Private m_sr As ISpatialReference
        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometryDef.GeometryType
            Get
                Return m_type
            End Get
        End Property
        Public ReadOnly Property HasZ As Boolean Implements IGeometryDef.HasZ
            Get
                Return m_hasZ
            End Get
        End Property
        Public ReadOnly Property HasM As Boolean Implements IGeometryDef.HasM
            Get
                Return m_hasM
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference
            Get
                Return m_sr
            End Get
        End Property
        Public WriteOnly Property GeometryType_2 As esriGeometryType Implements IGeometryDefEdit.GeometryType_2
            Set(value As esriGeometryType)
                m_type = value
            End Set
        End Property
        Public WriteOnly Property HasZ_2 As Boolean Implements IGeometryDefEdit.HasZ_2
            Set(value As Boolean)
                m_hasZ = value
            End Set
        End Property
        Public WriteOnly Property HasM_2 As Boolean Implements IGeometryDefEdit.HasM_2
            Set(value As Boolean)
                m_hasM = value
            End Set
        End Property
        Public WriteOnly Property SpatialReference_2 As ISpatialReference Implements IGeometryDefEdit.SpatialReference_2
            Set(value As ISpatialReference)
                m_sr = value
            End Set
        End Property
    End Class

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property AliasName As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Length As Integer
        ReadOnly Property Editable As Boolean
        ReadOnly Property IsNullable As Boolean
        ReadOnly Property GeometryDef As IGeometryDef
        Function CheckValue(value As Object) As Boolean
    End Interface

    Public Interface IFieldEdit
        Inherits IField
        Shadows Property Name As String
        Shadows Property AliasName As String
        Shadows Property Type As esriFieldType
        Shadows Property Length As Integer
        Shadows Property Editable As Boolean
        Shadows Property IsNullable As Boolean
        Property Precision As Integer
        Property Scale As Integer
        Property DefaultValue As Object
        WriteOnly Property Name_2 As String
        WriteOnly Property AliasName_2 As String
        WriteOnly Property Type_2 As esriFieldType
        WriteOnly Property Length_2 As Integer
        WriteOnly Property Editable_2 As Boolean
        WriteOnly Property IsNullable_2 As Boolean
        WriteOnly Property GeometryDef_2 As IGeometryDef
    End Interface

    Public Class Field
        Implements IFieldEdit
        Private m_name As String = ""
        Private m_alias As String
        Private m_type As esriFieldType = esriFieldType.esriFieldTypeString
        Private m_length As Integer = 50
        Private m_editable As Boolean = True
        Private m_nullable As Boolean = True
        Private m_geometryDef As IGeometryDef

        Public Property Name As String Implements IField.Name, IFieldEdit.Name
            Get
                Return m_name
            End Get
            Set(value As String)
                m_name = value
            End Set
        End Property
        Public Property AliasName As String Implements IField.AliasName, IFieldEdit.AliasName
            Get
                Return If(m_alias, m_name)
            End Get
            Set(value As String)
                m_alias = value
            End Set
        End Property
        Public Property Precision As Integer Implements IFieldEdit.Precision
        Public Property Scale As Integer Implements IFieldEdit.Scale
        Public Property DefaultValue As Object Implements IFieldEdit.DefaultValue
        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type
            Get
                Return m_type
            End Get
            Set(value As esriFieldType)
                m_type = value
            End Set
        End Property
        Public Property Length As Integer Implements IField.Length, IFieldEdit.Length
            Get
                Return m_length
            End Get
            Set(value As Integer)
                m_length = value
            End Set
        End Property
        Public Property Editable As Boolean Implements IField.Editable, IFieldEdit.Editable
            Get
                Return m_editable AndAlso m_type <> esriFieldType.esriFieldTypeOID
            End Get
            Set(value As Boolean)
                m_editable = value
            End Set
        End Property
        Public Property IsNullable As Boolean Implements IField.IsNullable, IFieldEdit.IsNullable
            Get
                Return m_nullable
            End Get
            Set(value As Boolean)
                m_nullable = value
            End Set
        End Property
        Public ReadOnly Property GeometryDef As IGeometryDef Implements IField.GeometryDef
            Get
                Return m_geometryDef
            End Get
        End Property
        Public WriteOnly Property Name_2 As String Implements IFieldEdit.Name_2
            Set(value As String)
                m_name = value
            End Set
        End Property
        Public WriteOnly Property AliasName_2 As String Implements IFieldEdit.AliasName_2
            Set(value As String)
                m_alias = value
            End Set
        End Property
        Public WriteOnly Property Type_2 As esriFieldType Implements IFieldEdit.Type_2
            Set(value As esriFieldType)
                m_type = value
            End Set
        End Property
        Public WriteOnly Property Length_2 As Integer Implements IFieldEdit.Length_2
            Set(value As Integer)
                m_length = value
            End Set
        End Property
        Public WriteOnly Property Editable_2 As Boolean Implements IFieldEdit.Editable_2
            Set(value As Boolean)
                m_editable = value
            End Set
        End Property
        Public WriteOnly Property IsNullable_2 As Boolean Implements IFieldEdit.IsNullable_2
            Set(value As Boolean)
                m_nullable = value
            End Set
        End Property
        Public WriteOnly Property GeometryDef_2 As IGeometryDef Implements IFieldEdit.GeometryDef_2
            Set(value As IGeometryDef)
                m_geometryDef = value
            End Set
        End Property

        ''' <summary>True when the value can be stored in this field: Nothing/DBNull where nullable, else a value of the field's kind.</summary>
        Public Function CheckValue(value As Object) As Boolean Implements IField.CheckValue
            If value Is Nothing OrElse IsDBNull(value) Then Return m_nullable
            Select Case m_type
                Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble, esriFieldType.esriFieldTypeOID
                    Return IsNumeric(value)
                Case esriFieldType.esriFieldTypeDate
                    Return IsDate(value)
                Case esriFieldType.esriFieldTypeGeometry
                    Return TypeOf value Is IGeometry
                Case esriFieldType.esriFieldTypeString
                    Return CStr(value).Length <= m_length
            End Select
            Return True
        End Function
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(index As Integer) As IField
        Function FindField(name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Inherits IFields
        Sub AddField(field As IField)
    End Interface

    Public Class Fields
        Implements IFieldsEdit
        Private ReadOnly m_fields As New List(Of IField)
        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
        End Property
        Public ReadOnly Property Field(index As Integer) As IField Implements IFields.Field
            Get
                Return m_fields(index)
            End Get
        End Property
        Public Function FindField(name As String) As Integer Implements IFields.FindField
            Return m_fields.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Sub AddField(field As IField) Implements IFieldsEdit.AddField
            m_fields.Add(field)
        End Sub
    End Class

    Public Interface IQueryFilter
        Property WhereClause As String
        Property SubFields As String
        Property OutputSpatialReference(fieldName As String) As ISpatialReference
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
        Property SpatialRelDescription As String
    End Interface

    Public Class QueryFilter
        Implements IQueryFilter
        Private ReadOnly m_outputSr As New Dictionary(Of String, ISpatialReference)(StringComparer.OrdinalIgnoreCase)
        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause
        ''' <summary>
        ''' The cursors here never read SubFields and always return every field, whereas ArcObjects
        ''' fetches only the listed fields.
        ''' </summary>
        Public Property SubFields As String = "*" Implements IQueryFilter.SubFields
        Public Property OutputSpatialReference(fieldName As String) As ISpatialReference Implements IQueryFilter.OutputSpatialReference
            Get
                Dim sr As ISpatialReference = Nothing
                m_outputSr.TryGetValue(If(fieldName, ""), sr)
                Return sr
            End Get
            Set(value As ISpatialReference)
                m_outputSr(If(fieldName, "")) = value
            End Set
        End Property
    End Class

    Public Class SpatialFilter
        Inherits QueryFilter
        Implements ISpatialFilter
        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String = "Shape" Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISpatialFilter.SpatialRel
        ''' <summary>
        ''' Nothing here reads SpatialRelDescription, while ArcObjects uses it as the relation
        ''' string when SpatialRel is esriSpatialRelRelation.
        ''' </summary>
        Public Property SpatialRelDescription As String = "" Implements ISpatialFilter.SpatialRelDescription
    End Class

    Public Interface IDataset
        ReadOnly Property Name As String
        ReadOnly Property Workspace As IWorkspace
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property Extent As IEnvelope
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property Type As esriWorkspaceType
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(withUndoRedo As Boolean)
        Sub StopEditing(saveEdits As Boolean)
        Sub StartEditOperation()
        Sub StopEditOperation()
        Sub AbortEditOperation()
        Function IsBeingEdited() As Boolean
    End Interface

    ''' <summary>A workspace holding feature classes; an edit session snapshots them and an aborted operation or a discarded session puts them back.</summary>
    Public Class Workspace
        Implements IWorkspace, IWorkspaceEdit
        Private ReadOnly m_classes As New List(Of FeatureClass)
        Private m_editing As Boolean
        Private m_sessionStart As List(Of Dictionary(Of Integer, Feature))
        Private m_operationStart As List(Of Dictionary(Of Integer, Feature))
        Private ReadOnly m_operations As New List(Of List(Of Dictionary(Of Integer, Feature)))

        Public Property PathName As String = "" Implements IWorkspace.PathName
        Public Property Type As esriWorkspaceType = esriWorkspaceType.esriFileSystemWorkspace Implements IWorkspace.Type

        Public ReadOnly Property Classes As List(Of FeatureClass)
            Get
                Return m_classes
            End Get
        End Property

        ''' <summary>Edit operations completed in the current session (their states before they ran).</summary>
        Public ReadOnly Property OperationCount As Integer
            Get
                Return m_operations.Count
            End Get
        End Property

        Public ReadOnly Property IsInOperation As Boolean
            Get
                Return m_operationStart IsNot Nothing
            End Get
        End Property

        Private Function Snapshot() As List(Of Dictionary(Of Integer, Feature))
            Return m_classes.Select(Function(c) c.Snapshot()).ToList()
        End Function

        Private Sub Restore(state As List(Of Dictionary(Of Integer, Feature)))
            For i As Integer = 0 To m_classes.Count - 1
                m_classes(i).Restore(state(i))
            Next
        End Sub

        ''' <summary>
        ''' withUndoRedo is ignored: each stopped operation is kept in m_operations either way,
        ''' whereas ArcObjects keeps undo and redo only when it is True.
        ''' </summary>
        Public Sub StartEditing(withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            If m_editing Then Throw New InvalidOperationException("The workspace is already being edited.")
            m_editing = True
            m_sessionStart = Snapshot()
            m_operations.Clear()
        End Sub

        Public Sub StopEditing(saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            If Not m_editing Then Throw New InvalidOperationException("The workspace is not being edited.")
            If Not saveEdits Then Restore(m_sessionStart)
            m_editing = False
            m_operationStart = Nothing
            m_sessionStart = Nothing
        End Sub

        Public Sub StartEditOperation() Implements IWorkspaceEdit.StartEditOperation
            If Not m_editing Then Throw New InvalidOperationException("Start an edit session first.")
            If m_operationStart IsNot Nothing Then Throw New InvalidOperationException("An edit operation is already open.")
            m_operationStart = Snapshot()
        End Sub

        Public Sub StopEditOperation() Implements IWorkspaceEdit.StopEditOperation
            If m_operationStart Is Nothing Then Throw New InvalidOperationException("No edit operation is open.")
            m_operations.Add(m_operationStart)
            m_operationStart = Nothing
        End Sub

        Public Sub AbortEditOperation() Implements IWorkspaceEdit.AbortEditOperation
            If m_operationStart Is Nothing Then Throw New InvalidOperationException("No edit operation is open.")
            Restore(m_operationStart)
            m_operationStart = Nothing
        End Sub

        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return m_editing
        End Function
    End Class

    Public Interface IInvalidArea
        Property Display As IScreenDisplay
        Sub Add(geometry As Object)
        Sub Invalidate(screenCache As Short)
    End Interface

    ''' <summary>The area to redraw: it only collects the envelopes it is given.</summary>
    Public Class InvalidArea
        Implements IInvalidArea
        Private ReadOnly m_area As New Envelope()
        Public Property Display As IScreenDisplay Implements IInvalidArea.Display
        Public Sub Add(geometry As Object) Implements IInvalidArea.Add
            Dim g As IGeometry = TryCast(geometry, IGeometry)
            If g IsNot Nothing AndAlso Not g.IsEmpty Then m_area.Union(g.Envelope)
        End Sub
        ''' <summary>
        ''' The body is empty, so nothing is redrawn, unlike ArcObjects, where Invalidate asks the
        ''' display to redraw the collected area.
        ''' </summary>
        Public Sub Invalidate(screenCache As Short) Implements IInvalidArea.Invalidate
        End Sub
    End Class
End Namespace
