Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module AttributeCopier
    ''' <summary>
    ''' The attribute rules of a layer's fields, by field name. No rules are configured apart from the
    ''' default: every editable field of the layer keeps its value when a feature is split or joined.
    ''' </summary>
    Friend Function ET_GetRange(ByVal sLayerName As String) As Dictionary(Of String, AppState.attRulesX)
        Dim pRules As New Dictionary(Of String, AppState.attRulesX)
        Dim pLayer As IFeatureLayer = LayerTools.ET_GetLayer(sLayerName)
        If pLayer Is Nothing Then Return pRules
        Dim pFields As IFields = pLayer.FeatureClass.Fields
        For i As Integer = 0 To pFields.FieldCount - 1
            Dim pField As IField = pFields.Field(i)
            If pField.Editable AndAlso pField.Type <> esriFieldType.esriFieldTypeGeometry Then
                pRules.Add(pField.Name, New AppState.attRulesX With {.split = EmbeddedResources.GetString(24487), .pair = "", .union = EmbeddedResources.GetString(23810)})
            End If
        Next
        Return pRules
    End Function

    ''' <summary>The rules used without a registration: the default rules.</summary>
    Friend Function ET_GetDefaultAttDic(ByVal sLayerName As String) As Dictionary(Of String, AppState.attRulesX)
        Return ET_GetRange(sLayerName)
    End Function

    ''' <summary>The total area of a polygon class's features; False for other classes.</summary>
    Friend Function ET_CalculateArea(ByVal pFeatureClass As IFeatureClass, ByRef dArea As Double) As Boolean
        If pFeatureClass.ShapeType <> esriGeometryType.esriGeometryPolygon Then Return False
        dArea = 0
        Dim pCursor As IFeatureCursor = pFeatureClass.Search(Nothing, False)
        Dim pFeature As IFeature = pCursor.NextFeature()
        Do While pFeature IsNot Nothing
            If pFeature.Shape IsNot Nothing Then dArea += CType(pFeature.Shape, IArea).Area
            pFeature = pCursor.NextFeature()
        Loop
        Return True
    End Function

    ''' <summary>The class's area field ("AREA", numeric): its name; the dictionary receives index and name of each numeric field.</summary>
    Friend Function ET_FieldExist(ByVal pFeatureClass As IFeatureClass, ByVal pFieldDic As Dictionary(Of Integer, String), ByRef sFieldName As String) As Boolean
        Dim pFields As IFields = pFeatureClass.Fields
        For i As Integer = 0 To pFields.FieldCount - 1
            If pFields.Field(i).Type <= esriFieldType.esriFieldTypeDouble Then pFieldDic(i) = pFields.Field(i).Name
        Next
        Dim iArea As Integer = pFields.FindField("AREA")
        If iArea < 0 OrElse pFields.Field(iArea).Type > esriFieldType.esriFieldTypeDouble Then Return False
        sFieldName = pFields.Field(iArea).Name
        Return True
    End Function

    ''' <summary>Whether the value can be stored in the named field (its type and length).</summary>
    Friend Function ET_CheckValueValid(ByVal pFeatureClass As IFeatureClass, ByVal sFieldName As String, ByVal value As Object) As Boolean
        Dim i As Integer = pFeatureClass.FindField(sFieldName)
        Return i >= 0 AndAlso pFeatureClass.Fields.Field(i).CheckValue(value)
    End Function
End Module
End Namespace
