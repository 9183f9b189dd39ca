' Holds mutable state for the avPlot namespace in a VB module. Its fields are shared, can be used
' unqualified in that namespace, and are separate from same-named fields in the other modules.
' Most of its fields have no counterpart in those modules.
Namespace avPlot
Module prgGlobals
Public sDirOpt, sWorkDir, sDataDir, sLibDir, sComDir As String
Public LGrRes As Single
Public Ektyp As Single
Public kinkEktyp As Single
Public kindprinter As Single
Public LptNb As Single
Public recApl As Single
Public file As String
Public maxx, minx, miny, maxy As Single
''' <summary>
''' One As clause makes all six names Short, unlike the Single names on the line above.
''' </summary>
Public scrwx, xmaxv, xminv, yminv, ymaxv, scrwy As Short
Public SyntX, minscry, minscrx, horind As Single
Public SyntY As Single
Public printbytes As Short
Public Psseg As Short
Public pins As Short
Public PointW As Single
Public LtypeScl As Single
Public recb As Single
Public SerialNum As Integer
Public BMP As Short
Public PLTF As Short
Public vByte As String
Public firstlatos As Single
Public NowPen As Short
Public ComOn As Short
Public ComDataB As Short
Public errmsg As Short
Public ComSpeed As Single
Public ComStopB As Single
Public ComParity As String
Public Gmaxx, Gminx, PlrUnit As Single
Public Gminy, Gmaxy As Single
Public maxPens As Short
Public PlrPens As Short
''' <summary>
''' PlrClr has no bounds, so it stays Nothing until it is dimensioned.
''' </summary>
Public PlrClr() As Short
Public mauro As Short
Public nogrprint As Short
Public screenmode As Short
Public xrv As Short
Public DotCom As Short
Public init As Single
Public moustyp As Single
Public opsibmpfl As String
Public Myprn As String
Public PRNHandle As Short
Public LaserPrinter As Short
Public PrnByH As Short
End Module
End Namespace
