Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports GeometryTools

Namespace RenveTia
''' <summary>Where a form goes to stand at a map point: the point's pixel on the screen, the form kept on screen.</summary>
Friend Class ETFormAtClick

    ''' <summary>
    ''' Converts pt through the host's display transformation to pixels of the map window (to the
    ''' screen where that window is a control of this process) and moves x, y so that a form of the
    ''' given width and height stays inside the screen's working area. False when there is no map.
    ''' </summary>
    Public Function ETF_RetrieveFormAtClickLoc(ByVal pt As IPoint, ByRef x As Integer, ByRef y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        Try
            If pt Is Nothing Then Return False
            Dim pApp As IApplication = TryCast(AppState.hostApplication, IApplication)
            If pApp Is Nothing Then Return False
            Dim pMxDoc As IMxDocument = TryCast(pApp.Document, IMxDocument)
            If pMxDoc Is Nothing Then Return False
            Dim pScreenDisplay As IScreenDisplay = pMxDoc.ActiveView.ScreenDisplay
            Dim iX, iY As Integer
            pScreenDisplay.DisplayTransformation.FromMapPoint(pt, iX, iY)
            Dim pScreenPt As New System.Drawing.Point(iX, iY)
            Dim pMapWindow As Control = Control.FromHandle(New IntPtr(pScreenDisplay.hWnd))
            If pMapWindow IsNot Nothing Then pScreenPt = pMapWindow.PointToScreen(pScreenPt)
            Dim pArea As Rectangle = Screen.GetWorkingArea(pScreenPt)
            x = Math.Max(pArea.Left, Math.Min(pScreenPt.X, pArea.Right - width))
            y = Math.Max(pArea.Top, Math.Min(pScreenPt.Y, pArea.Bottom - height))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>The same as ETF_RetrieveFormAtClickLoc.</summary>
    Public Function ET_GetFormLocationAtClick(ByVal pt As IPoint, ByRef x As Integer, ByRef y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        Return ETF_RetrieveFormAtClickLoc(pt, x, y, width, height)
    End Function
End Class

''' <summary>Form placement for InputDialog5.</summary>
Friend Class RensaVex
    ''' <summary>The same as ETFormAtClick.ETF_RetrieveFormAtClickLoc.</summary>
    Public Function setStartLocationAtCorner(ByVal pt As IPoint, ByRef x As Integer, ByRef y As Integer, ByVal width As Integer, ByVal height As Integer) As Boolean
        Return New ETFormAtClick().ETF_RetrieveFormAtClickLoc(pt, x, y, width, height)
    End Function
End Class
End Namespace
