Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Namespace GeometryTools
''' <summary>
''' State shared by the commands and tools: the host application that OnCreate stores once the
''' licence check has passed, the help file and the main toolbar panel.
''' </summary>
Friend Module AppState
    ''' <summary>The host application; callers use it as IApplication and as IMxApplication.</summary>
    Friend hostApplication As Object
    Friend helpFile As String = IO.Path.ChangeExtension(GetType(AppState).Assembly.Location, ".chm")
    Friend oMainToolbar As New MainToolbar
    ''' <summary>The split-by-area tool's non-modal dialog.</summary>
    Friend splitAreaDialog As SplitAreaForm
    ''' <summary>The identify windows: polyline, polygon, nearest point and segment characteristics.</summary>
    Friend ET_Win As IdentifyForm
    Friend infoWindow As IdentifyForm
    Friend g_pListNotices As IdentifyForm
    Friend ET_frmSegmentCharacteristics As IdentifyForm
    ''' <summary>The base-map form naming the base layer and its model field.</summary>
    Friend m_frmBaseMap As BaseMapForm
    Friend ET_Win_Localization As String
    Friend ET_Mess As String
    Friend ET_SelectionColor As String
    Friend m_OKtoTrackPoly As Boolean
    Friend currentTool As String

    ''' <summary>
    ''' The owner of a window, as user32's SetWindowLong with nIndex -8 sets it, done the managed way:
    ''' the form of hWnd gets the form whose handle is dwNewLong as its Owner, when there is one. Returns
    ''' the previous owner's handle, 0 if none.
    ''' </summary>
    Friend Function SetWindowLong(ByVal hWnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
        Dim pForm As Form = TryCast(Control.FromHandle(New IntPtr(hWnd)), Form)
        If pForm Is Nothing Then Return 0
        Dim pOldOwner As Form = pForm.Owner
        If nIndex = -8 Then
            Dim pNewOwner As Form = TryCast(Control.FromHandle(New IntPtr(dwNewLong)), Form)
            If pNewOwner IsNot Nothing AndAlso pNewOwner IsNot pForm Then pForm.Owner = pNewOwner
        End If
        If pOldOwner Is Nothing Then Return 0
        Return pOldOwner.Handle.ToInt32
    End Function

    ''' <summary>An attribute rule of a field: what its value becomes when a feature is split, paired or joined.</summary>
    Friend Class attRulesX
        Friend split As String
        Friend pair As String
        Friend union As String
    End Class

    ''' <summary>Opens the help file at a topic, where the help file is present.</summary>
    Friend Sub ET_ShowHelp(ByVal helpId As Integer, ByVal topic As String)
        If Not IO.File.Exists(helpFile) Then Exit Sub
        If topic = "" Then
            Help.ShowHelp(Nothing, helpFile, HelpNavigator.TopicId, CStr(helpId))
        Else
            Help.ShowHelp(Nothing, helpFile, topic)
        End If
    End Sub
    ''' <summary>A corner of a ring being squared: its squared angle, whether it changed, the running sum of the
    ''' changes, and the length and bearing of the segment after it.</summary>
    Friend Structure etAngle
        Friend ang As Double
        Friend dist As Double
        Friend ch As Integer
        Friend acum As Double
        Friend dir As Double
    End Structure
End Module

''' <summary>The main toolbar panel whose name list ETGRNameCombo places on a host toolbar.</summary>
Friend Class MainToolbar
    Inherits UserControl
    Friend WithEvents cbNameList As New ComboBox
    Friend Property MxDocument As IMxDocument
    Friend Property Application As IApplication

    Public Sub New()
        cbNameList.DropDownStyle = ComboBoxStyle.DropDownList
        Controls.Add(cbNameList)
    End Sub
End Class
End Namespace
