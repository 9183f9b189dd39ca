Namespace avConv
''' <summary>
''' This part's own copies of the shared values its modules use, as avDialog and avEdit keep theirs.
''' </summary>
Module prgGlobals
Public sDirOpt As String
Public pi As Single
End Module
End Namespace
