' Holds mutable state for the avEdit namespace in a VB module. Its fields are shared, can be used
' unqualified in that namespace, and are separate from same-named fields elsewhere. It differs
' from the avDialog globals by adding NoShmhn and the string array sth.
Namespace avEdit
Module prgGlobals
Public sDirOpt, sWorkDir, sDataDir, sLibDir, sComDir As String
Public init As Single
Public mhn As String
Public scrh As String
Public priv As String
Public menouoto As String
Public mauro, xrv As Short
Public moustyp As Single
Public pointer As Single
Public drve As String
Public vra As String
Public file As String
Public maxdedoto As Single
Public maxototy As Single
Public pmaxded As Single
Public tyhelp As Single
Public lastline As Short
Public mouspres As Single
Public eimai As Single
Public dele As Single
Public xmouse As Short
Public ymouse As Short
Public filext As String
Public clsclr As Short
Public NoShmhn As Short
''' <summary>
''' The array is declared without bounds, so it is Nothing until a ReDim or an assignment gives it
''' elements.
''' </summary>
Public sth() As String
Public ektyp As Single
Public lineekt As Single
Public fores As Single
Public courx As Short
Public coury As Short
Public otolen As Single
Public drive As String
Public anamoni As Single
Public fastekty As Single
Public prnnum As Single
Public dirkeim As String
Public namekeim As String
Public serialnum As Short
Public efarmogi As Short
Public intable As Short
Public maxefarmoges As Short
Public false1 As Single
Public true1 As Single
Public screenmode As Short
Public nogrprint As Short
End Module
End Namespace
