' Stand-in for the host API (ESRI.ArcGIS.Geodatabase and Carto): versioned workspaces and the map's
' notifications of a version change. The stand-in's workspaces are not versioned; these are declared
' so that the code compiles, and the list of table changes keeps what it is given.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Geodatabase
    Public Interface IFeatureWorkspace
        Function OpenTable(name As String) As ITable
    End Interface

    Public Interface IVersion
        Sub RefreshVersion()
    End Interface

    Public Interface IVersionedWorkspace
        Function FindVersion(name As String) As IVersion
    End Interface

    Public Interface IRelQueryTableManage
        Sub VersionChanged(oldWorkspace As IFeatureWorkspace, newWorkspace As IFeatureWorkspace, changes As ICollectionTableVersionChanges)
    End Interface

    Public Interface ICollectionTableVersionChanges
        Sub Add(oldTable As Object, newTable As Object)
        Sub RemoveAll()
    End Interface

    Public Interface IEnumTableVersionChanges
        Sub Reset()
        Sub [Next](ByRef oldTable As ITable, ByRef newTable As ITable)
    End Interface

    ''' <summary>The pairs of old and new tables of a version change.</summary>
    Public Class EnumTableVersionChanges
        Implements ICollectionTableVersionChanges, IEnumTableVersionChanges
        Private ReadOnly m_pairs As New List(Of KeyValuePair(Of Object, Object))
        Private m_next As Integer
        Public Sub Add(oldTable As Object, newTable As Object) Implements ICollectionTableVersionChanges.Add
            m_pairs.Add(New KeyValuePair(Of Object, Object)(oldTable, newTable))
        End Sub
        Public Sub RemoveAll() Implements ICollectionTableVersionChanges.RemoveAll
            m_pairs.Clear()
        End Sub
        Public Sub Reset() Implements IEnumTableVersionChanges.Reset
            m_next = 0
        End Sub
        Public Sub [Next](ByRef oldTable As ITable, ByRef newTable As ITable) Implements IEnumTableVersionChanges.Next
            If m_next >= m_pairs.Count Then
                oldTable = Nothing
                newTable = Nothing
                Return
            End If
            oldTable = TryCast(m_pairs(m_next).Key, ITable)
            newTable = TryCast(m_pairs(m_next).Value, ITable)
            m_next += 1
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Interface IMapAdmin2
        Sub FireChangeVersion(oldWorkspace As Object, newVersion As Object)
        Sub FireChangeFeatureClass(oldClass As Object, newClass As Object)
        Sub FireChangeTable(oldTable As Object, newTable As Object)
    End Interface

    Public Interface IDisplayTable
        ReadOnly Property DisplayTable As ITable
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
    End Interface
End Namespace
