' Keeps a growing list of OsnapObject entries, plus a current snap point and a visibility flag.
' The constructor calls ClearOSnapObjects, which leaves a one-element array whose slot 0 stays
' empty, so added objects occupy indexes 1 to m_MaxOsnapObjects.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
<System.Runtime.InteropServices.ProgId("cAutoOSnap_NET.cAutoOSnap")> Public Class cAutoOSnap
	
	Dim OsnapObjects() As OsnapObject
	Public m_MaxOsnapObjects As Integer
	Public AutoOsnapX As Single
	Public AutoOsnapY As Single
	Public AutoOsnapZ As Single
	Public AutoOSnapVisible As Boolean
	
    Public Function GetOSnapObjects() As OsnapObject()
        Dim Objects() As OsnapObject

        Objects = CType(VB6.CopyArray(OsnapObjects), OsnapObject())
        GetOSnapObjects = Objects
    End Function
    Public Sub SetOSnapObject(ByRef mOsnapObject As OsnapObject)

        'UPGRADE_WARNING: Невозможно определить нижнюю границу массива. Щелкните по этой строке, чтобы узнать больше. "ms-help://MS.VSCC.v90/dv_commoner/local/redirect.htm?keyword="0EED00FF-A372-4BE5-A3DB-DE4F29C9121D"'
        On Error Resume Next
        ' After a clear UBound is 0, so the first object lands at index 1 and the second at index
        ' 2. m_MaxOsnapObjects ends up as both the count of added objects and the last index.
        m_MaxOsnapObjects = UBound(OsnapObjects, 1)
        m_MaxOsnapObjects = m_MaxOsnapObjects + 1


        ReDim Preserve OsnapObjects(m_MaxOsnapObjects)


        OsnapObjects(m_MaxOsnapObjects) = mOsnapObject

    End Sub
	Public Sub ClearOSnapObjects()
		ReDim OsnapObjects(0)
		m_MaxOsnapObjects = 0
		AutoOSnapVisible = False
	End Sub
	Private Sub Class_Initialize_Renamed()
		ClearOSnapObjects()
	End Sub
	Public Sub New()
		MyBase.New()
		Class_Initialize_Renamed()
	End Sub
	Private Sub Class_Terminate_Renamed()
		OsnapObjects = CType(Nothing, OsnapObject())
	End Sub
	Protected Overrides Sub Finalize()
		Class_Terminate_Renamed()
		MyBase.Finalize()
	End Sub
	
End Class
