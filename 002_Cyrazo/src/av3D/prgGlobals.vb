Namespace av3D
''' <summary>
''' This part's own copies of the values Start3D reads from its command file, as avDialog and
''' avEdit keep theirs.
''' </summary>
Module prgGlobals
Public sDirOpt, file As String
Public init As Single
Public mauro, xrv, lastline, screenmode, xMouse, yMouse As Short
Public SerialNum As Short
Public moustyp As Single
End Module
End Namespace
