' Holds mutable state for the avDxfApl namespace in a VB module, where every field is shared and
' can be used unqualified within that namespace. It repeats most names from the avDialog and
' avEdit globals, but as separate storage. It adds two Short fields and six Single fields named as
' X, Y and Z minimum and maximum pairs.
Namespace avDxfApl
Module modGlobals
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
    ''' <summary>
    ''' The shared As clause makes both names Short.
    ''' </summary>
    Public nCmnd, goodlay As Short
    ''' <summary>
    ''' All six fields start at zero until assigned, so each axis begins with a zero-size range.
    ''' </summary>
    Public brZmin, brYmin, brXmin As Single
    Public brXmax, brYmax, brZmax As Single
    Public sDirOpt, sWorkDir, sDataDir, sLibDir, sComDir As String
End Module
End Namespace
