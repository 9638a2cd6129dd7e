Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace GeometryTools
''' <summary>
''' The part of GeometryEditTools in the build while GeometryEditTools.vb is not: ET_InsertFeature, which
''' TopologyTools calls, moved here unchanged from that file.
''' </summary>
Partial Module GeometryEditTools
    ''' <summary>
    ''' Writes one new feature through an insert cursor, with pGeometry as the shape and attributes
    ''' copied from pOrigFeature by field index. The buffer must come from a class with the same
    ''' field order as pOrigFeature, because one index is used on both sides.
    ''' </summary>
    Public Function ET_InsertFeature(ByVal pInsertFeatureCursor As IFeatureCursor, ByVal pInsertFeatureBuffer As IFeatureBuffer, ByVal pOrigFeature As IFeature, ByVal pGeometry As IGeometry, ByVal updateDic As Dictionary(Of String, AppState.attRulesX)) As Boolean
        Try

            Dim pOrigPolyline As IPolyline, pInsertPolyline As IPolyline, pOrigArea As IArea, pInsertArea As IArea
            Dim dLengthProp As Double
            Dim pField As IField

            Dim pFields As IFields
            'Get the feature length as a proportion of the original
            If pGeometry.GeometryType = esriGeometryType.esriGeometryPolyline Then
                pOrigPolyline = pOrigFeature.Shape
                pInsertPolyline = pGeometry
                If pOrigPolyline.Length = 0 Then
                    dLengthProp = 1
                Else
                    dLengthProp = pInsertPolyline.Length / pOrigPolyline.Length
                End If
            ElseIf pGeometry.GeometryType = esriGeometryType.esriGeometryPolygon Then
                pOrigArea = pOrigFeature.Shape
                pInsertArea = pGeometry
                If pOrigArea.Area = 0 Then
                    dLengthProp = 1
                Else
                    dLengthProp = pInsertArea.Area / pOrigArea.Area
                End If
            Else : dLengthProp = 1
            End If

            'Insert the new shape here
            pInsertFeatureBuffer.Shape = pGeometry

            'Copy attributes
            pFields = pOrigFeature.Fields
            For lStartAttCopy As Integer = 0 To pFields.FieldCount - 1
                pField = pFields.Field(lStartAttCopy)
                ' Geometry, OID and non-editable fields are never written, and neither is the
                ' field named by resource 14059.
                If pField.Type <> esriFieldType.esriFieldTypeGeometry And pField.Type <> esriFieldType.esriFieldTypeOID And pField.Editable = True And pField.Name <> EmbeddedResources.GetString(14059) Then
                    ' Text, date, blob and raster values cannot be divided, so they are copied
                    ' whatever split rule is set.
                    If pField.Type = esriFieldType.esriFieldTypeString Or pField.Type = esriFieldType.esriFieldTypeDate Or pField.Type = esriFieldType.esriFieldTypeBlob Or pField.Type = esriFieldType.esriFieldTypeRaster Then
                        'Cannot be split change rule.  
                        pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                    Else
                        ' A numeric field is scaled only when updateDic has a rule for its name
                        ' and that rule's split setting matches resource 14070. Every other case
                        ' copies the value unchanged.
                        If updateDic Is Nothing = False Then
                            If updateDic.ContainsKey(pField.Name) = True Then
                                Select Case updateDic(pField.Name).split
                                    Case EmbeddedResources.GetString(14070)
                                        'Split the value in proportion to the new shape, if it is numeric
                                        If IsNumeric(pOrigFeature.Value(lStartAttCopy)) Then
                                            pInsertFeatureBuffer.Value(lStartAttCopy) = CDbl(pOrigFeature.Value(lStartAttCopy)) * dLengthProp
                                        Else
                                            pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                                        End If
                                    Case Else : pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                                End Select

                            Else : pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                            End If
                        Else : pInsertFeatureBuffer.Value(lStartAttCopy) = pOrigFeature.Value(lStartAttCopy)
                        End If

                    End If
                End If
            Next lStartAttCopy

            'Insert the feature
            Dim oNewOID As Object = pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)
            Return True
        Catch
            MsgBox(Err.Description & EmbeddedResources.GetString(14091))
            Return False
        End Try
    End Function
End Module
End Namespace
