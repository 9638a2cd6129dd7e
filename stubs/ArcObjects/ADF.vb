' Stand-in for the host API (ESRI.ArcGIS.ADF base classes and component categories): only the members the plug-in calls.
Imports System.Drawing
Imports System.Windows.Forms
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.ADF.CATIDs
    ''' <summary>A component category: registration records the key, nothing more.</summary>
    Public Class ComponentCategory
        Private ReadOnly m_keys As New List(Of String)
        Public ReadOnly Property Keys As List(Of String)
            Get
                Return m_keys
            End Get
        End Property
        ''' <summary>How many registrations were made, repeated keys included.</summary>
        Public Property Registrations As Integer

        Public Sub Register(key As String)
            ' The real category classes write the class under the component category in the
            ' Windows registry; here the key is only kept in memory and counted, so a class
            ' registered twice counts twice but is listed once.
            Registrations += 1
            If Not m_keys.Contains(key) Then m_keys.Add(key)
        End Sub
        Public Sub Unregister(key As String)
            m_keys.Remove(key)
        End Sub
    End Class

    Public NotInheritable Class MxCommands
        Public Shared ReadOnly Category As New ComponentCategory
        Public Shared Sub Register(key As String)
            Category.Register(key)
        End Sub
        Public Shared Sub Unregister(key As String)
            Category.Unregister(key)
        End Sub
    End Class

    Public NotInheritable Class MxCommandBars
        Public Shared ReadOnly Category As New ComponentCategory
        Public Shared Sub Register(key As String)
            Category.Register(key)
        End Sub
        Public Shared Sub Unregister(key As String)
            Category.Unregister(key)
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.ADF.BaseClasses
    Public MustInherit Class BaseCommand
        Implements ICommand, IDisposable
        Protected m_bitmap As Bitmap
        Protected m_caption As String = ""
        Protected m_category As String = ""
        Protected m_checked As Boolean
        Protected m_enabled As Boolean = True
        Protected m_helpFile As String = ""
        Protected m_helpID As Integer
        Protected m_message As String = ""
        Protected m_name As String = ""
        Protected m_toolTip As String = ""

        Public Overridable ReadOnly Property Caption As String Implements ICommand.Caption
            Get
                Return m_caption
            End Get
        End Property
        Public Overridable ReadOnly Property Name As String Implements ICommand.Name
            Get
                Return m_name
            End Get
        End Property
        Public Overridable ReadOnly Property Enabled As Boolean Implements ICommand.Enabled
            Get
                Return m_enabled
            End Get
        End Property
        Public Overridable ReadOnly Property Checked As Boolean Implements ICommand.Checked
            Get
                Return m_checked
            End Get
        End Property
        Public MustOverride Sub OnCreate(hook As Object) Implements ICommand.OnCreate
        Public Overridable Sub OnClick() Implements ICommand.OnClick
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
        Protected Overridable Sub Dispose(disposing As Boolean)
        End Sub
    End Class

    Public MustInherit Class BaseTool
        Inherits BaseCommand
        Implements ITool
        Protected m_cursor As Cursor
        Public Overridable Sub OnMouseDown(button As Integer, shift As Integer, x As Integer, y As Integer) Implements ITool.OnMouseDown
        End Sub
        Public Overridable Sub OnMouseMove(button As Integer, shift As Integer, x As Integer, y As Integer) Implements ITool.OnMouseMove
        End Sub
        Public Overridable Sub OnMouseUp(button As Integer, shift As Integer, x As Integer, y As Integer) Implements ITool.OnMouseUp
        End Sub
        Public Overridable Sub OnDblClick() Implements ITool.OnDblClick
        End Sub
        Public Overridable Sub OnKeyDown(keyCode As Integer, shift As Integer) Implements ITool.OnKeyDown
        End Sub
        Public Overridable Sub OnKeyUp(keyCode As Integer, shift As Integer) Implements ITool.OnKeyUp
        End Sub
        Public Overridable Function OnContextMenu(x As Integer, y As Integer) As Boolean
            Return False
        End Function
        Public Overridable Sub Refresh(hDC As Integer)
        End Sub
        Public Overridable Function Deactivate() As Boolean Implements ITool.Deactivate
            Return True
        End Function
        Public ReadOnly Property Cursor As Cursor
            Get
                Return m_cursor
            End Get
        End Property
    End Class

    ''' <summary>A toolbar or menu definition: its items by ProgId or braced CLSID, with group starts.</summary>
    Public MustInherit Class BaseCommandBarDef
        Private ReadOnly m_items As New List(Of String)
        Private ReadOnly m_groups As New List(Of Boolean)
        Private m_beginGroup As Boolean
        Public ReadOnly Property ItemIds As List(Of String)
            Get
                Return m_items
            End Get
        End Property
        Public ReadOnly Property ItemGroups As List(Of Boolean)
            Get
                Return m_groups
            End Get
        End Property
        Protected Sub AddItem(id As String)
            m_items.Add(id)
            m_groups.Add(m_beginGroup)
            m_beginGroup = False
        End Sub
        Protected Sub BeginGroup()
            m_beginGroup = True
        End Sub
        Public Overridable ReadOnly Property Caption As String
            Get
                Return ""
            End Get
        End Property
        Public Overridable ReadOnly Property Name As String
            Get
                Return ""
            End Get
        End Property
    End Class

    Public MustInherit Class BaseToolbar
        Inherits BaseCommandBarDef
    End Class

    Public MustInherit Class BaseMenu
        Inherits BaseCommandBarDef
    End Class
End Namespace
