Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
Partial Module AttributeCopier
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
