Namespace RenveTia
''' <summary>
''' The arc-centre types of clsTopPnt.pType (0 is a plain vertex): the centre of a counter-clockwise arc, and of a
''' clockwise one.
''' </summary>
Public Enum TopPntType As Short
    ptdArc = 1
    ptCircle = 2
End Enum
End Namespace
