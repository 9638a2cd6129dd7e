' Stand-in for the host API (ESRI.ArcGIS.Geodatabase): feature classes held in memory, their features,
' cursors and selection sets. Spatial filters are evaluated on NetTopologySuite.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    ''' <summary>
    ''' Feature classes keep their rows in a SortedDictionary by OID and hand out only copies.
    ''' GetFeature and cursors give copies, and an edit reaches the class only through Store,
    ''' InsertFeature or Flush, each of which writes a copy. Search and Update evaluate the filter
    ''' once, through FilterMatch, when the cursor is made, and NextFeature then skips OIDs deleted
    ''' since. The workspace's edit session saves and puts back rows through Snapshot and Restore.
    ''' </summary>
    Public Interface IRowBuffer
        Property Value(index As Integer) As Object
        ReadOnly Property Fields As IFields
    End Interface

    Public Interface IRow
        Inherits IRowBuffer
        ReadOnly Property OID As Integer
        ReadOnly Property HasOID As Boolean
        ReadOnly Property Table As Object
        Sub Store()
        Sub Delete()
    End Interface

    Public Interface IObject
        Inherits IRow
        ReadOnly Property [Class] As IObjectClass
    End Interface

    Public Interface IFeature
        Inherits IObject
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
        ReadOnly Property Extent As IEnvelope
    End Interface

    Public Interface IFeatureBuffer
        Inherits IRowBuffer
        Property Shape As IGeometry
    End Interface

    Public Interface ICursor
        Function NextRow() As IRow
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Sub UpdateFeature(feature As IFeature)
        Sub DeleteFeature()
        Function InsertFeature(buffer As IFeatureBuffer) As Object
        Sub Flush()
        ReadOnly Property Fields As IFields
        Function FindField(name As String) As Integer
    End Interface

    Public Interface IClass
        ReadOnly Property Fields As IFields
        Function FindField(name As String) As Integer
        Sub AddField(field As IField)
        ReadOnly Property HasOID As Boolean
        ReadOnly Property OIDFieldName As String
    End Interface

    Public Interface IObjectClass
        Inherits IClass
        ReadOnly Property AliasName As String
        ReadOnly Property ObjectClassID As Integer
    End Interface

    Public Interface IFeatureClass
        Inherits IObjectClass
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property ShapeFieldName As String
        Function FeatureCount(filter As IQueryFilter) As Integer
        Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
        Function Update(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor
        Function Insert(useBuffering As Boolean) As IFeatureCursor
        Function CreateFeature() As IFeature
        Function CreateFeatureBuffer() As IFeatureBuffer
        Function GetFeature(oid As Integer) As IFeature
    End Interface

    Public Interface ITable
        Inherits IClass
    End Interface

    Public Interface IEnumIDs
        Function [Next]() As Integer
        Sub Reset()
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        ReadOnly Property IDs As IEnumIDs
        Sub Add(oid As Integer)
        Sub Search(filter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor)
        ReadOnly Property Target As ITable
    End Interface

    ''' <summary>A feature class held in memory: fields (OID and shape first), rows by OID.</summary>
    Public Class FeatureClass
        Implements IFeatureClass, ITable, IDataset, IGeoDataset
        Private ReadOnly m_fields As New Fields
        Private ReadOnly m_rows As New SortedDictionary(Of Integer, Feature)
        Private ReadOnly m_name As String
        Private ReadOnly m_shapeType As esriGeometryType
        Private ReadOnly m_sr As ISpatialReference
        Private ReadOnly m_workspace As Workspace
        Private m_nextOid As Integer = 1
        Private Shared s_classCount As Integer

        Public Sub New(name As String, shapeType As esriGeometryType, spatialReference As ISpatialReference, Optional workspace As Workspace = Nothing, Optional hasZ As Boolean = False, Optional hasM As Boolean = False)
            m_name = name
            m_shapeType = shapeType
            m_sr = spatialReference
            m_workspace = If(workspace, New Workspace())
            m_workspace.Classes.Add(Me)
            s_classCount += 1
            ObjectClassID = s_classCount
            AddField(New Field With {.Name_2 = "OBJECTID", .Type_2 = esriFieldType.esriFieldTypeOID, .IsNullable_2 = False})
            Dim def As New GeometryDef With {.GeometryType_2 = shapeType, .SpatialReference_2 = spatialReference, .HasZ_2 = hasZ, .HasM_2 = hasM}
            AddField(New Field With {.Name_2 = "Shape", .Type_2 = esriFieldType.esriFieldTypeGeometry, .GeometryDef_2 = def})
        End Sub

        Public Property AliasName As String Implements IObjectClass.AliasName
            Get
                Return If(m_alias, m_name)
            End Get
            Set(value As String)
                m_alias = value
            End Set
        End Property
        Private m_alias As String

        Public ReadOnly Property ObjectClassID As Integer Implements IObjectClass.ObjectClassID
        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return m_name
            End Get
        End Property
        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_workspace
            End Get
        End Property
        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return m_fields
            End Get
        End Property
        Public ReadOnly Property HasOID As Boolean Implements IClass.HasOID
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property OIDFieldName As String Implements IClass.OIDFieldName
            Get
                Return "OBJECTID"
            End Get
        End Property
        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return "Shape"
            End Get
        End Property
        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return m_shapeType
            End Get
        End Property
        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return m_sr
            End Get
        End Property
        Friend ReadOnly Property ShapeIndex As Integer
            Get
                Return 1
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim env As New Envelope()
                For Each f As Feature In m_rows.Values
                    If f.Shape IsNot Nothing AndAlso Not f.Shape.IsEmpty Then env.Union(f.Shape.Envelope)
                Next
                env.SpatialReference = m_sr
                Return env
            End Get
        End Property

        Public Function FindField(name As String) As Integer Implements IClass.FindField
            Return m_fields.FindField(name)
        End Function

        ''' <summary>Adds a field; existing rows get Nothing in it.</summary>
        Public Sub AddField(field As IField) Implements IClass.AddField
            If m_fields.FindField(field.Name) >= 0 Then Throw New ArgumentException("A field of that name already exists: " & field.Name)
            m_fields.AddField(field)
            For Each f As Feature In m_rows.Values
                f.Grow(m_fields.FieldCount)
            Next
        End Sub

        ''' <summary>The OIDs of the rows that meet the filter (all rows for Nothing), in OID order.</summary>
        Friend Function Matching(filter As IQueryFilter) As List(Of Integer)
            Return m_rows.Where(Function(kv) FilterMatch.Matches(filter, kv.Value, m_sr)).Select(Function(kv) kv.Key).ToList()
        End Function

        Public Function FeatureCount(filter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return Matching(filter).Count
        End Function

        Public Function Search(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return New FeatureCursor(Me, Matching(filter), recycling, filter, False)
        End Function

        Public Function Update(filter As IQueryFilter, recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Update
            Return New FeatureCursor(Me, Matching(filter), recycling, filter, True)
        End Function

        Public Function Insert(useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return New FeatureCursor(Me, useBuffering)
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Dim f As New Feature(Me, m_nextOid, m_fields.FieldCount)
            m_nextOid += 1
            m_rows(f.OID) = f.Copy()
            Return f
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return New Feature(Me, -1, m_fields.FieldCount)
        End Function

        ''' <summary>Stores a buffer's values as a new row and returns its OID.</summary>
        Friend Function InsertRow(buffer As IFeatureBuffer, Optional oid As Integer = -1) As Integer
            If oid < 0 Then oid = ReserveOid()
            Dim f As New Feature(Me, oid, m_fields.FieldCount)
            For i As Integer = 0 To m_fields.FieldCount - 1
                If i <> 0 Then f.Value(i) = buffer.Value(i)
            Next
            f.Store()
            Return f.OID
        End Function

        ''' <summary>The OID the next new row gets.</summary>
        Friend Function ReserveOid() As Integer
            m_nextOid += 1
            Return m_nextOid - 1
        End Function

        Public Function GetFeature(oid As Integer) As IFeature Implements IFeatureClass.GetFeature
            Dim f As Feature = Nothing
            If Not m_rows.TryGetValue(oid, f) Then Throw New ArgumentException("No feature with OID " & oid)
            Return f.Copy()
        End Function

        Friend Function Row(oid As Integer) As Feature
            Dim f As Feature = Nothing
            m_rows.TryGetValue(oid, f)
            Return f
        End Function

        Friend Sub StoreRow(f As Feature)
            m_rows(f.OID) = f.Copy()
        End Sub

        Friend Sub DeleteRow(oid As Integer)
            m_rows.Remove(oid)
        End Sub

        Friend Function Snapshot() As Dictionary(Of Integer, Feature)
            Return m_rows.ToDictionary(Function(kv) kv.Key, Function(kv) kv.Value.Copy())
        End Function

        Friend Sub Restore(state As Dictionary(Of Integer, Feature))
            m_rows.Clear()
            For Each kv In state
                m_rows(kv.Key) = kv.Value.Copy()
            Next
        End Sub
    End Class

    ''' <summary>A feature (or a feature buffer, OID -1): its own copy of the row's values until Store.</summary>
    Public Class Feature
        Implements IFeature, IFeatureBuffer
        Private ReadOnly m_class As FeatureClass
        Private m_oid As Integer
        Private m_values As Object()

        Friend Sub New(featureClass As FeatureClass, oid As Integer, fieldCount As Integer)
            m_class = featureClass
            m_oid = oid
            m_values = New Object(fieldCount - 1) {}
            m_values(0) = oid
        End Sub

        Friend Sub Grow(fieldCount As Integer)
            ReDim Preserve m_values(fieldCount - 1)
        End Sub

        ''' <summary>A copy with its own shape, so later changes to either do not reach the other.</summary>
        Friend Function Copy() As Feature
            Dim f As New Feature(m_class, m_oid, m_values.Length)
            Array.Copy(m_values, f.m_values, m_values.Length)
            f.m_values(m_class.ShapeIndex) = CloneShape(TryCast(m_values(m_class.ShapeIndex), IGeometry))
            Return f
        End Function

        Private Shared Function CloneShape(shape As IGeometry) As IGeometry
            If shape Is Nothing Then Return Nothing
            Return CType(CType(shape, IClone).Clone(), IGeometry)
        End Function

        Friend Sub Load(source As Feature)
            m_oid = source.m_oid
            m_values = source.Copy().m_values
        End Sub

        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return m_oid
            End Get
        End Property
        Public ReadOnly Property HasOID As Boolean Implements IRow.HasOID
            Get
                Return True
            End Get
        End Property
        Public ReadOnly Property Table As Object Implements IRow.Table
            Get
                Return m_class
            End Get
        End Property
        Public ReadOnly Property [Class] As IObjectClass Implements IObject.Class
            Get
                Return m_class
            End Get
        End Property
        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return m_class.Fields
            End Get
        End Property

        Public Property Value(index As Integer) As Object Implements IRowBuffer.Value
            Get
                Return m_values(index)
            End Get
            Set(value As Object)
                If index = 0 Then Throw New InvalidOperationException("The OID field cannot be edited.")
                If Not m_class.Fields.Field(index).CheckValue(value) Then Throw New ArgumentException("The value does not fit the field " & m_class.Fields.Field(index).Name)
                m_values(index) = value
            End Set
        End Property

        ''' <summary>The feature's own shape: changing it changes the feature (stored on Store).</summary>
        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
            Get
                Return TryCast(m_values(m_class.ShapeIndex), IGeometry)
            End Get
            Set(value As IGeometry)
                If value IsNot Nothing AndAlso m_class.SpatialReference IsNot Nothing AndAlso value.SpatialReference IsNot Nothing AndAlso Not value.IsEmpty Then
                    value = CloneShape(value)
                    value.Project(m_class.SpatialReference)
                End If
                m_values(m_class.ShapeIndex) = value
            End Set
        End Property

        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Return CloneShape(Shape)
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IFeature.Extent
            Get
                Return Shape.Envelope
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            If m_oid < 0 Then Throw New InvalidOperationException("A feature buffer is stored through an insert cursor.")
            m_class.StoreRow(Me)
        End Sub

        Public Sub Delete() Implements IRow.Delete
            m_class.DeleteRow(m_oid)
        End Sub
    End Class

    ''' <summary>A search, update or insert cursor. A recycling cursor hands out one feature object, refilled on each NextFeature.</summary>
    Public Class FeatureCursor
        Implements IFeatureCursor, ICursor, IDisposable
        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_oids As List(Of Integer)
        Private ReadOnly m_recycling As Boolean
        Private ReadOnly m_update As Boolean
        Private ReadOnly m_outputSr As ISpatialReference
        Private ReadOnly m_buffering As Boolean
        Private ReadOnly m_pending As New List(Of Feature)
        Private m_position As Integer = -1
        Private m_recycled As Feature

        Friend Sub New(featureClass As FeatureClass, oids As List(Of Integer), recycling As Boolean, filter As IQueryFilter, update As Boolean)
            m_class = featureClass
            m_oids = oids
            m_recycling = recycling
            m_update = update
            If filter IsNot Nothing Then m_outputSr = filter.OutputSpatialReference(featureClass.ShapeFieldName)
        End Sub

        Friend Sub New(featureClass As FeatureClass, buffering As Boolean)
            m_class = featureClass
            m_oids = New List(Of Integer)
            m_buffering = buffering
        End Sub

        Public ReadOnly Property Fields As IFields Implements IFeatureCursor.Fields
            Get
                Return m_class.Fields
            End Get
        End Property

        Public Function FindField(name As String) As Integer Implements IFeatureCursor.FindField
            Return m_class.FindField(name)
        End Function

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            Do
                m_position += 1
                If m_position >= m_oids.Count Then Return Nothing
                Dim row As Feature = m_class.Row(m_oids(m_position))
                If row Is Nothing Then Continue Do
                Dim f As Feature
                If m_recycling Then
                    If m_recycled Is Nothing Then m_recycled = row.Copy() Else m_recycled.Load(row)
                    f = m_recycled
                Else
                    f = row.Copy()
                End If
                If m_outputSr IsNot Nothing AndAlso f.Shape IsNot Nothing AndAlso Not f.Shape.IsEmpty Then f.Shape.Project(m_outputSr)
                Return f
            Loop
        End Function

        Private Function NextRow() As IRow Implements ICursor.NextRow
            Return NextFeature()
        End Function

        Public Sub UpdateFeature(feature As IFeature) Implements IFeatureCursor.UpdateFeature
            If Not m_update Then Throw New InvalidOperationException("UpdateFeature needs an update cursor.")
            feature.Store()
        End Sub

        Public Sub DeleteFeature() Implements IFeatureCursor.DeleteFeature
            If Not m_update OrElse m_position < 0 OrElse m_position >= m_oids.Count Then Throw New InvalidOperationException("DeleteFeature needs an update cursor on a feature.")
            m_class.DeleteRow(m_oids(m_position))
        End Sub

        Public Function InsertFeature(buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            If Not m_buffering Then Return m_class.InsertRow(buffer)
            Dim copy As New Feature(m_class, m_class.ReserveOid(), m_class.Fields.FieldCount)
            For i As Integer = 1 To m_class.Fields.FieldCount - 1
                copy.Value(i) = buffer.Value(i)
            Next
            copy.Shape = buffer.Shape
            m_pending.Add(copy.Copy())
            Return copy.OID
        End Function

        ''' <summary>Writes the buffered inserts.</summary>
        Public Sub Flush() Implements IFeatureCursor.Flush
            For Each f As Feature In m_pending
                m_class.InsertRow(f, f.OID)
            Next
            m_pending.Clear()
        End Sub

        ''' <summary>Releasing the cursor writes what is still buffered.</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            Flush()
        End Sub
    End Class

    ''' <summary>A set of selected OIDs of one feature class.</summary>
    Public Class SelectionSet
        Implements ISelectionSet
        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_oids As New SortedSet(Of Integer)

        Public Sub New(featureClass As FeatureClass)
            m_class = featureClass
        End Sub

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return m_oids.Where(Function(o) m_class.Row(o) IsNot Nothing).Count()
            End Get
        End Property

        Public ReadOnly Property Target As ITable Implements ISelectionSet.Target
            Get
                Return m_class
            End Get
        End Property

        Public ReadOnly Property IDs As IEnumIDs Implements ISelectionSet.IDs
            Get
                Return New EnumIDs(m_oids.Where(Function(o) m_class.Row(o) IsNot Nothing).ToList())
            End Get
        End Property

        Public Sub Add(oid As Integer) Implements ISelectionSet.Add
            m_oids.Add(oid)
        End Sub

        Public Sub Clear()
            m_oids.Clear()
        End Sub

        ''' <summary>A cursor over the selected features that meet the filter: an update cursor where the code writes through it.</summary>
        Public Sub Search(filter As IQueryFilter, recycling As Boolean, ByRef cursor As ICursor) Implements ISelectionSet.Search
            Dim oids As List(Of Integer) = m_class.Matching(filter).Where(Function(o) m_oids.Contains(o)).ToList()
            cursor = New FeatureCursor(m_class, oids, recycling, filter, True)
        End Sub
    End Class

    Public Class EnumIDs
        Implements IEnumIDs
        Private ReadOnly m_ids As List(Of Integer)
        Private m_i As Integer
        Public Sub New(ids As List(Of Integer))
            m_ids = ids
        End Sub
        Public Function [Next]() As Integer Implements IEnumIDs.Next
            If m_i >= m_ids.Count Then Return -1
            m_i += 1
            Return m_ids(m_i - 1)
        End Function
        Public Sub Reset() Implements IEnumIDs.Reset
            m_i = 0
        End Sub
    End Class

    ''' <summary>Whether a feature meets a query or spatial filter.</summary>
    Friend Module FilterMatch
        Friend Function Matches(filter As IQueryFilter, f As Feature, classSr As ISpatialReference) As Boolean
            If filter Is Nothing Then Return True
            If Not WhereMatches(filter.WhereClause, f) Then Return False
            Dim sf As ISpatialFilter = TryCast(filter, ISpatialFilter)
            If sf Is Nothing OrElse sf.Geometry Is Nothing Then Return True
            Dim shape As IGeometry = f.Shape
            If shape Is Nothing OrElse shape.IsEmpty Then Return False
            Dim query As IGeometry = sf.Geometry
            If query.IsEmpty Then Return False
            If classSr IsNot Nothing AndAlso query.SpatialReference IsNot Nothing Then
                query = CType(CType(query, IClone).Clone(), IGeometry)
                query.Project(classSr)
            End If
            Select Case sf.SpatialRel
                Case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects, esriSpatialRelEnum.esriSpatialRelIndexIntersects
                    Return GeometryNts.ToNts(query).EnvelopeInternal.Intersects(GeometryNts.ToNts(shape).EnvelopeInternal)
            End Select
            Dim q = GeometryNts.ToNts(query)
            Dim s = GeometryNts.ToNts(shape)
            Select Case sf.SpatialRel
                Case esriSpatialRelEnum.esriSpatialRelTouches : Return s.Touches(q)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps : Return s.Overlaps(q)
                Case esriSpatialRelEnum.esriSpatialRelCrosses : Return s.Crosses(q)
                Case esriSpatialRelEnum.esriSpatialRelWithin : Return s.Within(q)
                Case esriSpatialRelEnum.esriSpatialRelContains : Return s.Contains(q)
                ' esriSpatialRelRelation and esriSpatialRelUndefined fall through to a plain
                ' intersects test here, whereas ArcObjects evaluates esriSpatialRelRelation with
                ' SpatialRelDescription.
                Case Else : Return s.Intersects(q)
            End Select
        End Function

        ''' <summary>An empty clause, or comparisons FIELD op value (op one of = &lt;&gt; &lt; &gt; &lt;= &gt;=) joined by AND.</summary>
        Friend Function WhereMatches(clause As String, f As Feature) As Boolean
            If String.IsNullOrWhiteSpace(clause) Then Return True
            ' Only AND is understood, so a clause using OR, parentheses, LIKE, IN or IS NULL,
            ' which ArcObjects hands to the database's SQL, fails the match below and throws here.
            For Each part As String In System.Text.RegularExpressions.Regex.Split(clause, "\s+AND\s+", System.Text.RegularExpressions.RegexOptions.IgnoreCase)
                Dim m = System.Text.RegularExpressions.Regex.Match(part.Trim(), "^""?(\w+)""?\s*(<>|<=|>=|=|<|>)\s*(.+)$")
                If Not m.Success Then Throw New ArgumentException("Unsupported where clause: " & clause)
                Dim index As Integer = f.Fields.FindField(m.Groups(1).Value)
                If index < 0 Then Throw New ArgumentException("No field " & m.Groups(1).Value)
                Dim literal As String = m.Groups(3).Value.Trim()
                Dim value As Object = f.Value(index)
                Dim cmp As Integer
                If literal.StartsWith("'") Then
                    ' A quoted literal has its quotes trimmed and is compared ordinally, so the
                    ' comparison is case-sensitive, and a null field counts as an empty string.
                    cmp = String.Compare(If(value Is Nothing OrElse IsDBNull(value), "", CStr(value)), literal.Trim("'"c), StringComparison.Ordinal)
                Else
                    If value Is Nothing OrElse IsDBNull(value) Then Return False
                    cmp = CDbl(value).CompareTo(Double.Parse(literal, Globalization.CultureInfo.InvariantCulture))
                End If
                Dim ok As Boolean
                Select Case m.Groups(2).Value
                    Case "=" : ok = cmp = 0
                    Case "<>" : ok = cmp <> 0
                    Case "<" : ok = cmp < 0
                    Case ">" : ok = cmp > 0
                    Case "<=" : ok = cmp <= 0
                    Case ">=" : ok = cmp >= 0
                End Select
                If Not ok Then Return False
            Next
            Return True
        End Function
    End Module
End Namespace
