' Windows Forms designer for the control, limiting design-time resizing to the left and top edges
' and keeping the component it designs. Its remaining helpers return fixed values.
Option Strict Off
Option Explicit On

Partial Public Class cCyrazoDesigner
    Inherits System.Windows.Forms.Design.ControlDesigner

    Public Overrides ReadOnly Property SelectionRules() As System.Windows.Forms.Design.SelectionRules
        Get
            ' With only the left and top edges sizeable, design-time handles appear on those
            ' edges, and the control can still be moved.
            Return System.Windows.Forms.Design.SelectionRules.LeftSizeable Or System.Windows.Forms.Design.SelectionRules.Moveable Or System.Windows.Forms.Design.SelectionRules.TopSizeable Or System.Windows.Forms.Design.SelectionRules.Visible
        End Get
    End Property

    Private m_designControl As cCyrazo

    Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
        MyBase.Initialize(component)
        ' CType raises an InvalidCastException if the component is not a cCyrazo.
        m_designControl = CType(component, cCyrazo)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

    End Sub

    Private Function RefreshControls() As Boolean

        RefreshControls = True
    End Function

    Private Sub SetLabel(ByVal sTemp As String, ByVal lIndex As Integer)
    End Sub

    ''' <summary>
    ''' bDemo and D_bShortDemoMsg always return True.
    ''' </summary>
    Public Function bDemo() As Boolean
        bDemo = True
    End Function

    Public Function D_bShortDemoMsg(ByVal F As Object) As Boolean
        On Error GoTo ErrorTrap

        D_bShortDemoMsg = True
        Exit Function

ErrorTrap:
        D_bShortDemoMsg = True
    End Function

    ''' <summary>
    ''' Drops the first i characters: ("ABCDEF", 2) gives "CDEF". When i exceeds the length, Right
    ''' raises an error and the demo message D_DemoMSG is returned.
    ''' </summary>
    Function D_sRightSide(ByVal sString As String, ByVal i As Integer) As String
        On Error GoTo ErrorTrap
        D_sRightSide = Right(sString, Len(sString) - i)
        Exit Function

ErrorTrap:
        D_sRightSide = prgGlobals.D_DemoMSG
        Exit Function
    End Function
End Class
