' Host example: a stand-in for the desktop map application that loads the plug-in. It builds the
' application, registers the plug-in's COM classes, creates every command bar with its items, lists
' them, then reads actions from standard input.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Namespace ArcMapHost
    Public Module Program
        Public Function Main(args As String()) As Integer
            Dim app As New MxApplication()
            For Each path As String In args
                HostLayers.AddShapefile(app, path)
            Next
            Dim bars As CommandBars = CType(app.Document.CommandBars, CommandBars)
            Dim plugin As Assembly = GetType(RenveTia.ETGRMenu).Assembly
            Dim commandClasses As New List(Of Type)
            For Each t As Type In Register(plugin, commandClasses)
                Dim definition As BaseCommandBarDef = CType(Activator.CreateInstance(t), BaseCommandBarDef)
                Dim kind As esriCmdBarType = If(TypeOf definition Is BaseMenu, esriCmdBarType.esriCmdBarTypeMenu, esriCmdBarType.esriCmdBarTypeToolbar)
                Dim bar As CommandBar = bars.AddBar(New CommandBar(definition.Name, definition.Caption, kind, app, ComClasses.Names(t)(0), definition))
                For i As Integer = 0 To definition.ItemIds.Count - 1
                    Dim uid As New UID With {.Value = definition.ItemIds(i)}
                    bar.Add(uid).Group = definition.ItemGroups(i)
                Next
                PrintBar(bar)
            Next
            ' The commands that no bar holds are listed as the host's Customize dialog lists its categories.
            Dim others As CommandBar = bars.AddBar(New CommandBar("Customize", "Commands", esriCmdBarType.esriCmdBarTypeMenu, app))
            For Each t As Type In commandClasses
                Dim id As String = ComClasses.Names(t)(0)
                If bars.Find(New UID With {.Value = id}) Is Nothing Then others.Add(New UID With {.Value = id})
            Next
            PrintBar(others)
            Return RunActions(app, Console.In)
        End Function

        ''' <summary>Calls each class's ComRegisterFunction as registration does; the classes that register a command bar are the bars, those that register a command the commands.</summary>
        Private Function Register(plugin As Assembly, commandClasses As List(Of Type)) As List(Of Type)
            Dim result As New List(Of Type)
            For Each t As Type In plugin.GetTypes().OrderBy(Function(x) x.FullName)
                For Each m As MethodInfo In t.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                    If m.GetCustomAttributes(GetType(ComRegisterFunctionAttribute), False).Length = 0 Then Continue For
                    Dim bars As Integer = MxCommandBars.Category.Registrations, commands As Integer = MxCommands.Category.Registrations
                    m.Invoke(Nothing, New Object() {t})
                    If MxCommandBars.Category.Registrations > bars AndAlso GetType(BaseCommandBarDef).IsAssignableFrom(t) Then result.Add(t)
                    If MxCommands.Category.Registrations > commands AndAlso GetType(ICommand).IsAssignableFrom(t) Then commandClasses.Add(t)
                Next
            Next
            Return result
        End Function

        Private Sub PrintBar(bar As CommandBar)
            Console.WriteLine("{0} '{1}' ({2})", If(bar.Name = "Customize", "commands", If(bar.BarType = esriCmdBarType.esriCmdBarTypeMenu, "menu", "toolbar")), bar.Caption, bar.Name)
            For Each item As CommandItem In bar.Items
                Dim command As ICommand = TryCast(item.Command, ICommand)
                Dim sep As String = If(item.Group, "| ", "")
                If command Is Nothing Then
                    Console.WriteLine("  {0}{1}: missing", sep, item.Id)
                Else
                    Console.WriteLine("  {0}{1} '{2}': {3}", sep, item.Id, command.Caption, If(command.Enabled, "enabled", "disabled"))
                End If
            Next
        End Sub

        ''' <summary>Reads actions, one a line: click ID, down/move/up X Y (map units), dblclick, keydown/keyup CODE, quit.</summary>
        Public Function RunActions(app As MxApplication, input As TextReader) As Integer
            Dim line As String = input.ReadLine()
            Dim pressed As Boolean
            While line IsNot Nothing
                Dim words As String() = line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If words.Length > 0 Then
                    Dim verb As String = words(0).ToLowerInvariant()
                    If verb = "quit" Then Exit While
                    Dim tool As ITool = Nothing
                    If app.CurrentTool IsNot Nothing Then tool = TryCast(app.CurrentTool.Command, ITool)
                    Select Case verb
                        Case "click"
                            Click(app, words(1))
                        Case "down", "move", "up"
                            If tool IsNot Nothing Then
                                Dim px As Integer, py As Integer
                                HostLayers.ToPixels(app, CDbl(Val(words(1))), CDbl(Val(words(2))), px, py)
                                ' The button is always 1 (left) and the shift mask always 0, here
                                ' and on key events, so a tool never sees a right button or a
                                ' Shift, Ctrl or Alt state, which ArcMap passes in these
                                ' arguments.
                                If verb = "down" Then tool.OnMouseDown(1, 0, px, py)
                                If verb = "move" Then tool.OnMouseMove(If(pressed, 1, 0), 0, px, py)
                                If verb = "up" Then tool.OnMouseUp(1, 0, px, py)
                                pressed = (verb = "down") OrElse (pressed AndAlso verb = "move")
                            End If
                        Case "dblclick"
                            If tool IsNot Nothing Then tool.OnDblClick()
                        Case "keydown"
                            If tool IsNot Nothing Then tool.OnKeyDown(CInt(words(1)), 0)
                        Case "keyup"
                            If tool IsNot Nothing Then tool.OnKeyUp(CInt(words(1)), 0)
                    End Select
                End If
                line = input.ReadLine()
            End While
            Return 0
        End Function

        ''' <summary>Clicks an enabled item as the host does: OnClick, and a tool becomes the current tool. A disabled item is refused.</summary>
        Private Sub Click(app As MxApplication, id As String)
            Dim item As ICommandItem = app.Document.CommandBars.Find(New UID With {.Value = id})
            Dim command As ICommand = If(item Is Nothing, Nothing, TryCast(item.Command, ICommand))
            If command Is Nothing Then
                Console.WriteLine("{0}: missing", id)
            ElseIf Not command.Enabled Then
                Console.WriteLine("{0}: refused, disabled", id)
            Else
                command.OnClick()
                If TypeOf command Is ITool Then app.CurrentTool = item
            End If
        End Sub
    End Module
End Namespace
