Imports System.IO
Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

''' <summary>The host example: it loads a shapefile, lists every bar of the plug-in and refuses disabled items.</summary>
Public Class HostExampleTests
    <Fact>
    Public Sub HostListsTheNineBarsWithTheirCommandsDisabled()
        ' A fresh folder named with a new GUID keeps repeated or parallel runs apart, and the
        ' Finally block deletes it with the shapefile inside.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "host-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim shp As String = Path.Combine(dir, "roads.shp")
        Dim line As New LineString({New Coordinate(0, 0), New Coordinate(100, 0)})
        Dim attributes As New AttributesTable()
        attributes.Add("NAME", "main")
        Shapefile.WriteAllFeatures({New Feature(line, attributes)}, shp)

        ' The console is swapped so the host reads a scripted session (one click, then quit) and
        ' its listing is captured; Finally restores both streams even if Main throws, or later
        ' tests would read and write through these.
        Dim output As New StringWriter()
        Dim oldOut As TextWriter = Console.Out, oldIn As TextReader = Console.In
        Console.SetOut(output)
        Console.SetIn(New StringReader("click RenveTia.selPolygon" & vbLf & "quit" & vbLf))
        Try
            ' The shapefile path is Main's only argument, and a normal run must return 0.
            Assert.Equal(0, ArcMapHost.Program.Main({shp}))
        Finally
            Console.SetOut(oldOut)
            Console.SetIn(oldIn)
            Directory.Delete(dir, True)
        End Try
        ' Trim in the checks below strips indentation and any carriage return left by splitting on
        ' vbLf alone.
        Dim lines As String() = output.ToString().Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)
        ' Each of the nine bars prints one header line that starts with "toolbar " or "menu ".
        Assert.Equal(9, lines.Count(Function(l) l.StartsWith("toolbar ") OrElse l.StartsWith("menu ")))
        Assert.Contains(lines, Function(l) l.Trim() = "RenveTia.selPolygon 'Selection Polygonale': disabled")
        Assert.Contains(lines, Function(l) l.Trim() = "RenveTia.ETSplitPolygonByArea '提取特殊面': disabled")
        Assert.Contains(lines, Function(l) l.Trim() = "RenveTia.ETCenterlines: missing")
        ' The scripted click on the disabled item is answered with a refusal instead of running
        ' the command.
        Assert.Contains(lines, Function(l) l.Trim() = "RenveTia.selPolygon: refused, disabled")
    End Sub
End Class
