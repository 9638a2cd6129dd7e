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
    ''' <summary>True when the class has an integer "ID" field; lValue is the next ID (the highest so far plus one).</summary>
    Friend Function ET_CheckFieldExists(ByVal pFeatureClass As IFeatureClass, ByRef lValue As Integer) As Boolean
        Dim i As Integer = pFeatureClass.FindField("ID")
        If i < 0 OrElse pFeatureClass.Fields.Field(i).Type > esriFieldType.esriFieldTypeInteger Then Return False
        lValue = 0
        Dim pCursor As IFeatureCursor = pFeatureClass.Search(Nothing, True)
        Dim pFeature As IFeature = pCursor.NextFeature()
        Do While pFeature IsNot Nothing
            If IsNumeric(pFeature.Value(i)) Then lValue = Math.Max(lValue, CInt(pFeature.Value(i)))
            pFeature = pCursor.NextFeature()
        Loop
        lValue += 1
        Return True
    End Function

    ''' <summary>The name of the class's ID field (see ET_CheckFieldExists); the dictionary receives its index and name.</summary>
    Friend Function ET_ExtractAttribute(ByVal pFeatureClass As IFeatureClass, ByRef pFieldDic As Dictionary(Of Integer, String), ByRef sFieldName As String) As Boolean
        Dim i As Integer = pFeatureClass.FindField("ID")
        If i < 0 Then Return False
        sFieldName = pFeatureClass.Fields.Field(i).Name
        pFieldDic(i) = sFieldName
        Return True
    End Function

    Friend Function ET_CheckTextField(ByVal pFeatureClass As IFeatureClass, ByVal sFieldName As String, ByVal value As Object) As Boolean
        Return ET_CheckValueValid(pFeatureClass, sFieldName, value)
    End Function

    ''' <summary>
    ''' Adds the polygon to the layer by the overlap rules of ET_AddPolygon with that priority; the features it
    ''' adds get the source feature's attributes.
    ''' </summary>
    Friend Function ET_CopyPolygonAttributes(ByVal pFLayer As IFeatureLayer, ByVal pPolygon As IPolygon, ByVal pSourceFeature As IFeature, ByVal lPriority As Integer, ByVal pRefresh As IInvalidArea) As Boolean
        Dim pFClass As IFeatureClass = pFLayer.FeatureClass
        Dim lLast As Integer = -1
        Dim pCursor As IFeatureCursor = pFClass.Search(Nothing, True)
        Dim pFeature As IFeature = pCursor.NextFeature()
        Do While pFeature IsNot Nothing
            lLast = Math.Max(lLast, pFeature.OID)
            pFeature = pCursor.NextFeature()
        Loop
        If Not GeometryEditTools.ET_AddPolygon(pFLayer, pPolygon, lPriority, pRefresh) Then Return False
        Dim pFLDic As Dictionary(Of Integer, String) = ET_GetValidFieldValues(pFClass, pSourceFeature)
        If pFLDic Is Nothing Then Return True
        pCursor = pFClass.Search(Nothing, False)
        pFeature = pCursor.NextFeature()
        Do While pFeature IsNot Nothing
            If pFeature.OID > lLast Then
                For Each i As Integer In pFLDic.Keys
                    pFeature.Value(i) = pFLDic(i)
                Next
                pFeature.Store()
            End If
            pFeature = pCursor.NextFeature()
        Loop
        Return True
    End Function
End Module
End Namespace
