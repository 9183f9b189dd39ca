' Stand-in for the Windows shell's automation object, a part of Windows: CreateObject("Shell.Application")
' makes this class (its ProgId). The library browser (frmLibraries) makes one and calls none of
' its members (it reads its folders with System.IO), so the class holds none.
Imports System.Runtime.InteropServices

<ProgId("Shell.Application")>
Public Class ShellApplication
End Class
