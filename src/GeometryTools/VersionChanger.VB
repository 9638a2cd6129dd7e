Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog

Namespace GeometryTools
Partial Module VersionChanger
    Public Sub ET_ChangeVersionByName(ByVal pMxDoc As IMxDocument, _
                            ByVal pWorkspace As IFeatureWorkspace, _
                            ByVal sVersionName As String, _
                            ByVal pLayer As ILayer)
        ' ET_ChangeVersionByName allows user to change version by entering version Name
        '
        ' Parameters:    pMxDoc: current Mx document
        '                pWorkspace: corresponding current workspace
        '                sVersionName: new version name
        '                pLayer: layer only used by layer options
        '
        ' Return:        N.A.
        '
        ' Modified from ESRI ArcObjects Help Example
        ' Check object parameter
        Try
            If pMxDoc Is Nothing Or pWorkspace Is Nothing Or Len(sVersionName) = 0 Then
                Dim mbResult As MsgBoxResult
                mbResult = MsgBox(ClsRes.et_strInvalidParams, , Nothing)
                Exit Sub
            End If
            If Not TypeOf pWorkspace Is IVersionedWorkspace Then
                MsgBox("Current session is not versioned!")
                Exit Sub
            End If

            Dim pVersionWS As IVersionedWorkspace
            pVersionWS = pWorkspace
            Dim pVersion As IVersion
            pVersion = pVersionWS.FindVersion(sVersionName)
            If pVersion Is Nothing Then
                Dim mbResult As MsgBoxResult = MsgBox("Failed to find version " + sVersionName, , Nothing)
                Exit Sub
            Else
                Dim pNewWS As IFeatureWorkspace
                pNewWS = pVersion
                ET_ChangeVersion(pMxDoc, pWorkspace, pNewWS, pLayer)
            End If
        Catch
            Dim mbResult As MsgBoxResult
            mbResult = MsgBox("Error initializing version: " + Err.Description)
            Exit Sub
        End Try
    End Sub

    Public Sub ET_ChangeVersion(ByVal pMxDoc As IMxDocument, _
                            ByVal pWorkspace As IFeatureWorkspace, _
                            ByVal pNewWorkspace As IFeatureWorkspace, _
                            ByVal pLayer As ILayer)
        ' ET_ChangeVersion allows user to change version.
        '
        ' Parameters:    pMxDoc: current Mx document
        '                pWorkspace: current workspace (old)
        '                pNewWorkspace : target workspace (new)
        '                pLayer: layer only used by layer options
        '
        ' Return:        N.A.
        Try

            If Not ET_IsVersioned(pWorkspace) Then
                Dim mbResult As MsgBoxResult = MsgBox("Current session is not versioned!", , Nothing)
            End If

            Dim pActiveView As IActiveView

            Dim pCollectionTableVersionChanges As ICollectionTableVersionChanges
            pCollectionTableVersionChanges = New EnumTableVersionChanges

            Dim pVersion As IVersion
            pVersion = pNewWorkspace
            pVersion.RefreshVersion()

            Dim pMouseCursor As IMouseCursor
            pMouseCursor = New MouseCursor
            pMouseCursor.SetCursor(2)

            Dim pMap As IMap
            pMap = pMxDoc.FocusMap

            'Clear selection
            pMap.ClearSelection()

            Dim pMapAdmin2 As IMapAdmin2
            pMapAdmin2 = pMap
            pMapAdmin2.FireChangeVersion(pWorkspace, pVersion)

            If pLayer IsNot Nothing Then
                ET_ChangeLayerVersion(pMap, pWorkspace, pNewWorkspace, pCollectionTableVersionChanges, pLayer)
            Else
                ET_ChangeLayersVersionMulti(pMap, pWorkspace, pNewWorkspace, pCollectionTableVersionChanges)
            End If

            ' Fire the ChangeDataset event as the dataset will have been renamed.

            ET_FireChangeDataset(pMapAdmin2, pCollectionTableVersionChanges)
            ' Remove references to table and tableClone for change feature class.
            pCollectionTableVersionChanges.RemoveAll()

            pActiveView = pMap
            pActiveView.Refresh()

            pMxDoc.UpdateContents()
        Catch
            Dim mbResult As MsgBoxResult
            mbResult = MsgBox("Error changing version: " + Err.Description)
        End Try
    End Sub

    Public Sub ET_ChangeLayersVersionMulti(ByVal pMap As IMap, _
                                    ByVal pOldWorkspace As IFeatureWorkspace, _
                                    ByVal pNewWorkspace As IFeatureWorkspace, _
                                    ByVal pCollectionTableVersionChanges As ICollectionTableVersionChanges)
        ' ET_ChangeLayersVersionMulti allows user to change version for all layers in Map document.
        '
        ' Parameters:    pMap: current map document
        '                pOldWorkspace: current workspace
        '                pNewWorkspace : target workspace
        '                pCollectionTableVersionChanges: current change version
        '
        ' Return:        N.A.
        '
        ' Modified from ESRI ArcObjects Help Example

        Dim pDS As IDataset
        Dim pDisplayTable As IDisplayTable

        Try
            Dim pMapAdmin2 As IMapAdmin2
            pMapAdmin2 = pMap

            ' Set pLayers to include Group Layers.
            Dim pLayers As IEnumLayer
            pLayers = pMap.Layers(Nothing, True)
            If pLayers Is Nothing Then
                Exit Sub
            End If

            Dim pLayer As ILayer
            pLayer = pLayers.Next
            Do While pLayer IsNot Nothing
                If TypeOf pLayer Is IDisplayTable Then

                    pDisplayTable = pLayer
                    pDS = pDisplayTable.DisplayTable
                    ET_ChangeRelQueryTable(pDS, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)
                End If

                If TypeOf pLayer Is IFeatureLayer Then
                    Dim pFeatureLayer As IFeatureLayer
                    pFeatureLayer = pLayer
                    pDS = pFeatureLayer.FeatureClass

                    If pDS IsNot Nothing Then
                        ET_ChangeRelQueryTable(pDS, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)

                        If pDS.Workspace Is pOldWorkspace Then
                            'Open the table in the new workspace
                            Dim pNewTable As IFeatureClass
                            pNewTable = pNewWorkspace.OpenTable(pDS.Name)
                            ' Rebuild the layer with the new table
                            If pNewTable IsNot Nothing Then
                                pFeatureLayer.FeatureClass = pNewTable
                                ' Remember the newly changed tables in the collection for later event firing.
                                pCollectionTableVersionChanges.Add(pDS, pNewTable)
                            End If
                        End If
                    End If
                End If


                pLayer = pLayers.Next
            Loop

        Catch
            Dim mbResult As MsgBoxResult
            mbResult = MsgBox("Error changing layer version: " + Err.Description)
        End Try
    End Sub

    Public Sub ET_FireChangeDataset(ByVal pMapAdmin2 As IMapAdmin2, ByVal pEnumTableVersionChanges As IEnumTableVersionChanges)

        'fire ChangeDataset event, Help code from ESRI ArcObjects Help
        Dim pOldTable As ITable = Nothing
        Dim pNewTable As ITable = Nothing
        Try
            pEnumTableVersionChanges.Reset()
            pEnumTableVersionChanges.Next(pOldTable, pNewTable)
            While Not pOldTable Is Nothing And Not pNewTable Is Nothing
                If TypeOf pOldTable Is IFeatureClass Then
                    pMapAdmin2.FireChangeFeatureClass(pOldTable, pNewTable)
                Else
                    pMapAdmin2.FireChangeTable(pOldTable, pNewTable)
                End If
                pEnumTableVersionChanges.Next(pOldTable, pNewTable)
            End While
        Catch
        End Try
    End Sub
    Public Sub ET_ChangeRelQueryTable(ByVal pDataset As IDataset, _
                                    ByVal pOldWorkspace As IFeatureWorkspace, _
                                    ByVal pNewWorkspace As IFeatureWorkspace, _
                                    ByVal pCollectionTableVersionChanges As ICollectionTableVersionChanges)

        ' ET_ChangeRelQueryTable updates a relquerytable in new workspace.
        '
        ' Parameters:    pDataset: dataset to update
        '                pOldWorkspace: current workspace
        '                pNewWorkspace : target workspace
        '                pCollectionTableVersionChanges: current version changes
        '
        ' Return:        N.A.
        '
        ' Modified from ESRI ArcObjects Help Example

        Try
            ' Is pDataset a RelQueryTable ?
            If TypeOf pDataset Is IRelQueryTableManage Then
                ' A Rel QT Implements IRelQueryTableManage and so has a VersionChanged method.
                Dim pRelQTM As IRelQueryTableManage
                pRelQTM = pDataset
                pRelQTM.VersionChanged(pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)

                ' If VersionChanged method has been invoked, tree element updated, cache changed.
                pCollectionTableVersionChanges.Add(pDataset, pDataset)
            End If

        Catch
        End Try
    End Sub

    Public Sub ET_ChangeLayerVersion(ByVal pMap As IMap, _
                            ByVal pOldWorkspace As IFeatureWorkspace, _
                            ByVal pNewWorkspace As IFeatureWorkspace, _
                            ByVal pCollectionTableVersionChanges As ICollectionTableVersionChanges, _
                            ByVal pLayer As ILayer)
        '
        ' ET_ChangeLayerVersion allows user to change version for selected layer in Map document.
        '
        ' Parameters:    pMap: current map document
        '                pOldWorkspace: current workspace
        '                pNewWorkspace : target workspace
        '                pCollectionTableVersionChanges: current change version
        '                pLayer: current layer 
        '
        ' Return:        N.A.
        '
        ' Modified from ESRI ArcObjects Help Example

        Try

            Dim pMapAdmin2 As IMapAdmin2
            pMapAdmin2 = pMap
            Dim pDS As IDataset

            ' Get layer's dataset  - Different methods are used depending on whether
            ' the layer is a Table or a FeatureLayer
            If TypeOf pLayer Is IDisplayTable Then
                Dim pDisplayTable As IDisplayTable
                pDisplayTable = pLayer
                pDS = pDisplayTable.DisplayTable

                ET_ChangeRelQueryTable(pDS, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)

            End If
            If TypeOf pLayer Is IFeatureLayer Then
                Dim pFeatureLayer As IFeatureLayer
                pFeatureLayer = pLayer
                pDS = pFeatureLayer.FeatureClass
                If pDS Is Nothing Then
                    GoTo Cont
                End If
                ET_ChangeRelQueryTable(pDS, pOldWorkspace, pNewWorkspace, pCollectionTableVersionChanges)

                If pDS.Workspace Is pOldWorkspace Then
                    'Open the table in the new workspace
                    Dim pNewTable As IFeatureClass
                    pNewTable = pNewWorkspace.OpenTable(pDS.Name)
                    If pNewTable Is Nothing Then
                        GoTo Cont
                    End If
                    ' Rebuild the layer with the new table
                    pFeatureLayer.FeatureClass = pNewTable
                    ' Remember the newly changed tables in the collection for later event firing.
                    pCollectionTableVersionChanges.Add(pDS, pNewTable)
                End If
            End If
Cont:
        Catch
            Dim mbResult As MsgBoxResult
            mbResult = MsgBox("Error changing layer version: " + Err.Description)
        End Try
    End Sub

End Module
End Namespace
