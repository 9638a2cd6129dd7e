' Stand-in for the host API (ESRI.ArcGIS.Framework): the application, its document and command bars.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document As IDocument
        Property CurrentTool As ICommandItem
        ReadOnly Property hWnd As Integer
        ReadOnly Property StatusBar As IStatusBar
        Function FindExtensionByName(extensionName As String) As Object
        Function FindExtensionByCLSID(extensionCLSID As UID) As Object
    End Interface

    Public Interface IStatusBar
        Property Message(pane As Integer) As String
        ReadOnly Property ProgressBar As IStepProgressor
    End Interface

    Public Interface IMouseCursor
        Sub SetCursor(cursor As Object)
    End Interface

    ''' <summary>The mouse pointer's shape: drawing is not rebuilt, so setting it changes nothing.</summary>
    Public Class MouseCursor
        Implements IMouseCursor
        Public Sub SetCursor(cursor As Object) Implements IMouseCursor.SetCursor
        End Sub
    End Class

    ''' <summary>The status bar: its panes' text and its step progressor.</summary>
    Public Class StatusBar
        Implements IStatusBar, IStepProgressor
        Private ReadOnly m_messages As New Dictionary(Of Integer, String)
        Public Property Message(pane As Integer) As String Implements IStatusBar.Message
            Get
                Dim text As String = ""
                m_messages.TryGetValue(pane, text)
                Return text
            End Get
            Set(value As String)
                m_messages(pane) = value
            End Set
        End Property
        Public ReadOnly Property ProgressBar As IStepProgressor Implements IStatusBar.ProgressBar
            Get
                Return Me
            End Get
        End Property
        Public Property MinRange As Integer Implements IStepProgressor.MinRange
        Public Property MaxRange As Integer = 100 Implements IStepProgressor.MaxRange
        Public Property StepValue As Integer = 1 Implements IStepProgressor.StepValue
        Public Property Position As Integer Implements IStepProgressor.Position
        Public Property ProgressMessage As String Implements IStepProgressor.Message
        Public Property Visible As Boolean
        Public Sub [Step]() Implements IStepProgressor.Step
            Position = Math.Min(MaxRange, Position + StepValue)
        End Sub
        Public Sub Show() Implements IStepProgressor.Show
            Visible = True
        End Sub
        Public Sub Hide() Implements IStepProgressor.Hide
            Visible = False
        End Sub
    End Class

    Public Interface IDocument
        ReadOnly Property CommandBars As ICommandBars
    End Interface

    Public Interface ICommandItem
        ReadOnly Property Index As Integer
        Property Group As Boolean
        ReadOnly Property Caption As String
        ReadOnly Property Name As String
        ReadOnly Property Command As Object
        Sub Delete()
        Sub Refresh()
    End Interface

    Public Interface ICommandBar
        Function Add(cmdID As UID, Optional ByRef index As Object = Nothing) As ICommandItem
        Function Find(identifier As Object, Optional noRecurse As Boolean = False) As ICommandItem
        ReadOnly Property Count As Integer
        ReadOnly Property Item(index As Integer) As ICommandItem
        Sub Refresh()
    End Interface

    Public Interface ICommandBars
        Function Find(identifier As Object, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem
        Function Create(name As String, barType As esriCmdBarType) As ICommandBar
    End Interface

    ''' <summary>Finds the plug-in's classes by ProgId or CLSID, as the host's class registry does.</summary>
    Public NotInheritable Class ComClasses
        Private Sub New()
        End Sub

        Public Shared Function FindType(id As String) As Type
            If String.IsNullOrEmpty(id) Then Return Nothing
            Dim guidText As String = id.Trim("{"c, "}"c)
            Dim g As Guid
            Dim isGuid As Boolean = Guid.TryParse(guidText, g)
            ' Only assemblies already loaded into the AppDomain are searched, not the COM
            ' registry, so a class in an assembly that has not been loaded yet is not found.
            For Each asm As Assembly In AppDomain.CurrentDomain.GetAssemblies()
                Dim types As Type()
                Try
                    types = asm.GetTypes()
                Catch ex As ReflectionTypeLoadException
                    types = ex.Types.Where(Function(t) t IsNot Nothing).ToArray()
                Catch ex As Exception
                    Continue For
                End Try
                For Each t As Type In types
                    If isGuid Then
                        Dim ga As GuidAttribute = CType(Attribute.GetCustomAttribute(t, GetType(GuidAttribute)), GuidAttribute)
                        Dim ca As ComClassAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ComClassAttribute)), ComClassAttribute)
                        If (ga IsNot Nothing AndAlso String.Equals(ga.Value, guidText, StringComparison.OrdinalIgnoreCase)) OrElse
                           (ca IsNot Nothing AndAlso String.Equals(ca.ClassID, guidText, StringComparison.OrdinalIgnoreCase)) Then Return t
                    Else
                        Dim pa As ProgIdAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
                        If pa IsNot Nothing AndAlso String.Equals(pa.Value, id, StringComparison.OrdinalIgnoreCase) Then Return t
                    End If
                Next
            Next
            Return Nothing
        End Function

        ''' <summary>Both names of a class: its ProgId and its braced CLSID.</summary>
        Public Shared Function Names(t As Type) As String()
            Dim result As New List(Of String)
            Dim pa As ProgIdAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ProgIdAttribute)), ProgIdAttribute)
            If pa IsNot Nothing Then result.Add(pa.Value)
            Dim ca As ComClassAttribute = CType(Attribute.GetCustomAttribute(t, GetType(ComClassAttribute)), ComClassAttribute)
            If ca IsNot Nothing AndAlso Not String.IsNullOrEmpty(ca.ClassID) Then result.Add("{" & ca.ClassID & "}")
            Dim ga As GuidAttribute = CType(Attribute.GetCustomAttribute(t, GetType(GuidAttribute)), GuidAttribute)
            If ga IsNot Nothing Then result.Add("{" & ga.Value & "}")
            Return result.ToArray()
        End Function
    End Class

    ''' <summary>An item on a bar: the command the host created for its UID, or Nothing where no class has that UID.</summary>
    Public Class CommandItem
        Implements ICommandItem
        Private ReadOnly m_id As String
        Private ReadOnly m_command As Object
        Friend m_parent As CommandBar
        Private m_group As Boolean

        Public Sub New(id As String, command As Object)
            m_id = id
            m_command = command
        End Sub

        Public ReadOnly Property Id As String
            Get
                Return m_id
            End Get
        End Property

        Public ReadOnly Property Command As Object Implements ICommandItem.Command
            Get
                Return m_command
            End Get
        End Property

        Public Overridable ReadOnly Property Caption As String Implements ICommandItem.Caption
            Get
                Dim c As ICommand = TryCast(m_command, ICommand)
                Return If(c Is Nothing, m_id, c.Caption)
            End Get
        End Property

        Public Overridable ReadOnly Property Name As String Implements ICommandItem.Name
            Get
                Dim c As ICommand = TryCast(m_command, ICommand)
                Return If(c Is Nothing, m_id, c.Name)
            End Get
        End Property

        Public ReadOnly Property Index As Integer Implements ICommandItem.Index
            Get
                Return If(m_parent Is Nothing, -1, m_parent.Items.IndexOf(Me))
            End Get
        End Property

        Public Property Group As Boolean Implements ICommandItem.Group
            Get
                Return m_group
            End Get
            Set(value As Boolean)
                m_group = value
            End Set
        End Property

        ''' <summary>True when the identifier names this item's class by ProgId or CLSID (case-insensitive).</summary>
        Public Overridable Function Matches(identifier As String) As Boolean
            If String.Equals(identifier, m_id, StringComparison.OrdinalIgnoreCase) Then Return True
            If m_command Is Nothing Then Return False
            Return ComClasses.Names(m_command.GetType()).Any(Function(n) String.Equals(n, identifier, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub Delete() Implements ICommandItem.Delete
            If m_parent IsNot Nothing Then m_parent.Items.Remove(Me)
            m_parent = Nothing
        End Sub

        Public Sub Refresh() Implements ICommandItem.Refresh
        End Sub
    End Class

    ''' <summary>A toolbar or menu: its items in order; adding an item creates its command and runs OnCreate.</summary>
    Public Class CommandBar
        Inherits CommandItem
        Implements ICommandBar
        Private ReadOnly m_items As New List(Of CommandItem)
        Private ReadOnly m_barName As String
        Private ReadOnly m_caption As String
        Private ReadOnly m_app As IApplication
        Public ReadOnly BarType As esriCmdBarType

        Public Sub New(name As String, caption As String, barType As esriCmdBarType, app As IApplication, Optional id As String = Nothing, Optional definition As Object = Nothing)
            MyBase.New(If(id, name), definition)
            m_barName = name
            m_caption = caption
            Me.BarType = barType
            m_app = app
        End Sub

        Public ReadOnly Property Items As List(Of CommandItem)
            Get
                Return m_items
            End Get
        End Property

        Public Overrides ReadOnly Property Caption As String
            Get
                Return m_caption
            End Get
        End Property

        Public Overrides ReadOnly Property Name As String
            Get
                Return m_barName
            End Get
        End Property

        Public Overrides Function Matches(identifier As String) As Boolean
            Return String.Equals(identifier, m_barName, StringComparison.OrdinalIgnoreCase) OrElse MyBase.Matches(identifier)
        End Function

        Public ReadOnly Property Count As Integer Implements ICommandBar.Count
            Get
                Return m_items.Count
            End Get
        End Property

        Public ReadOnly Property Item(index As Integer) As ICommandItem Implements ICommandBar.Item
            Get
                Return m_items(index)
            End Get
        End Property

        ''' <summary>Creates the command of the UID (Nothing where no class has it), runs its OnCreate and inserts it at index (the end when none).</summary>
        Public Function Add(cmdID As UID, Optional ByRef index As Object = Nothing) As ICommandItem Implements ICommandBar.Add
            Dim id As String = CStr(cmdID.Value)
            Dim command As Object = Nothing
            Dim t As Type = ComClasses.FindType(id)
            If t IsNot Nothing Then
                command = If(id.StartsWith("{"), Activator.CreateInstance(t), CreateObject(id))
                Dim c As ICommand = TryCast(command, ICommand)
                If c IsNot Nothing Then c.OnCreate(m_app)
            End If
            Return Insert(New CommandItem(id, command), index)
        End Function

        Private Sub RefreshBar() Implements ICommandBar.Refresh
            Refresh()
        End Sub

        Public Function Insert(item As CommandItem, Optional index As Object = Nothing) As CommandItem
            Dim i As Integer = m_items.Count
            If index IsNot Nothing Then i = Math.Max(0, Math.Min(CInt(index), m_items.Count))
            item.m_parent = Me
            m_items.Insert(i, item)
            Return item
        End Function

        Public Function Find(identifier As Object, Optional noRecurse As Boolean = False) As ICommandItem Implements ICommandBar.Find
            Dim id As String = IdentifierText(identifier)
            For Each it As CommandItem In m_items
                If it.Matches(id) Then Return it
                Dim sub_ As CommandBar = TryCast(it, CommandBar)
                If Not noRecurse AndAlso sub_ IsNot Nothing Then
                    Dim found As ICommandItem = sub_.Find(identifier, False)
                    If found IsNot Nothing Then Return found
                End If
            Next
            Return Nothing
        End Function

        Friend Shared Function IdentifierText(identifier As Object) As String
            Dim u As UID = TryCast(identifier, UID)
            If u IsNot Nothing Then Return CStr(u.Value)
            Return CStr(identifier)
        End Function
    End Class

    ''' <summary>The document's command bars: found by name or by the UID of their class, and the items on them.</summary>
    Public Class CommandBars
        Implements ICommandBars
        Private ReadOnly m_bars As New List(Of CommandBar)
        Private ReadOnly m_app As IApplication

        Public Sub New(app As IApplication)
            m_app = app
        End Sub

        Public ReadOnly Property Bars As List(Of CommandBar)
            Get
                Return m_bars
            End Get
        End Property

        Public Function Create(name As String, barType As esriCmdBarType) As ICommandBar Implements ICommandBars.Create
            Return AddBar(New CommandBar(name, name, barType, m_app))
        End Function

        Public Function AddBar(bar As CommandBar) As CommandBar
            m_bars.Add(bar)
            Return bar
        End Function

        Public Function Find(identifier As Object, Optional noRecurse As Boolean = False, Optional noCreate As Boolean = False) As ICommandItem Implements ICommandBars.Find
            Dim id As String = CommandBar.IdentifierText(identifier)
            For Each bar As CommandBar In m_bars
                If bar.Matches(id) Then Return bar
            Next
            ' noCreate is ignored in this stub: an identifier that matches nothing gives Nothing
            ' either way. The host can instead create a missing item when noCreate is False.
            If noRecurse Then Return Nothing
            For Each bar As CommandBar In m_bars
                Dim found As ICommandItem = bar.Find(identifier, False)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class
End Namespace
