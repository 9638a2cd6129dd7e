' Declares the user32 GetDesktopWindow call as a private native function.
Namespace GeometryTools
Module NativeMethods

    Private Declare Function GetDesktopWindow Lib "user32.dll" () As Integer

End Module
End Namespace
