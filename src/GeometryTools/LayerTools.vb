' Wraps a feature class in a new layer named by the class's alias and adds it to a map. It also
' reports, through two ByRef flags, whether a layer's shape field stores Z and M values.
Imports Microsoft.VisualBasic
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase


Namespace GeometryTools
Module LayerTools
    ''' <summary>
    ''' Any error is shown in a message box and not passed on; after the layer is added, the whole
    ''' view is refreshed.
    ''' </summary>
    Public Sub ET_AddLayerToMap(ByVal pFeatureClass As IFeatureClass, ByVal pMap As ESRI.ArcGIS.Carto.IMap)
        Try
            Dim pActiveView As IActiveView = pMap
            Dim pFeatureLayer As IFeatureLayer = New FeatureLayer
            pFeatureLayer.FeatureClass = pFeatureClass
            pFeatureLayer.Name = pFeatureLayer.FeatureClass.AliasName
            pMap.AddLayer(pFeatureLayer)
            pActiveView.Refresh()
        Catch ex As Exception
            MsgBox("" & ex.Message)
        End Try
    End Sub

    Public Sub ET_LayerHasZM(ByVal pFLayer As IFeatureLayer, ByRef bZ As Boolean, ByRef bM As Boolean)
        Try
            Dim pFClass As IFeatureClass
            Dim pFields As IFields
            Dim pField As IField
            Dim pGeoDef As IGeometryDef
            Dim i As Integer
            ' Any failure in these steps, such as a layer whose FeatureClass is Nothing, lands in
            ' the Catch, which sets both flags False.
            pFClass = pFLayer.FeatureClass
            Dim strShapeName As String
            strShapeName = pFClass.ShapeFieldName
            pFields = pFClass.Fields
            i = pFields.FindField(strShapeName)
            pField = pFields.Field(i)
            pGeoDef = pField.GeometryDef
            If pGeoDef.HasZ Then
                bZ = True
            Else
                bZ = False
            End If
            If pGeoDef.HasM Then
                bM = True
            Else
                bM = False
            End If
        Catch ex As Exception
            bZ = False
            bM = False
        Finally
        End Try
    End Sub
End Module
End Namespace
