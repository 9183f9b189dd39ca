' Declares the control's public events and a set of small members of the user control. BeginUpdate
' and EndUpdate are a pair of calls that stop and restart window repainting through WM_SETREDRAW.
' A private index property shows the about box when set to 1. IsChanged is forwarded to oDimC, and
' FontName rebuilds the font and then redraws. IsChanged and the FontName setter both call
' SetIndex first, and IsChanged only reaches oDimC once fStart is set.
Option Strict Off
Option Explicit On

Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Xml.XPath
Imports System.Runtime.InteropServices
Imports System.Math
Imports System.Threading.Thread
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Public Class cCyrazo
  Inherits System.Windows.Forms.UserControl
  '-Events------------------------------------------------------------------
#Region "Events"
  Public Event CyrazoControlValue As CyrazoControlValueEventHandler
  Public Event CyrazoControlList As CyrazoControlListEventHandler
  Public Event CyrazoControlBehavior As CyrazoControlBehaviorEventHandler
  Public Event CyrazoControlMouseMove As CyrazoControlMouseMoveEventHandler
  Public Event CyrazoControlTooltip As CyrazoControlTooltipEventHandler
  Public Event CyrazoControlMouseDown As CyrazoControlMouseDownEventHandler
  Public Event CyrazoControlMouseUp As CyrazoControlMouseUpEventHandler
  Public Event CyrazoControlValidate As CyrazoControlValidateEventHandler
  Public Event CyrazoControlChange As CyrazoControlChangeEventHandler
  Public Event CyrazoControlPictureFile As CyrazoControlPictureFileEventHandler
  Public Event CyrazoControlKeyDown As CyrazoControlKeyDownEventHandler
  Public Event CyrazoControlKeyUp As CyrazoControlKeyUpEventHandler
  Public Event CyrazoControlKeyPress As CyrazoControlKeyPressEventHandler
  Public Event CyrazoControlErased As CyrazoControlErasedEventHandler
  Public Event CyrazoControlUnErased As CyrazoControlUnErasedEventHandler
  Public Event CyrazoControlGotFocus As CyrazoControlGotFocusEventHandler
  Public Event CyrazoControlLostFocus As CyrazoControlLostFocusEventHandler
#End Region
  ''' <summary>
  ''' oModEventsC is declared WithEvents, so Handles clauses in this class can respond to its
  ''' events.
  ''' </summary>
  Private WithEvents oModEventsC As cModEvents

  '-Drawing flag----------------------------------------------------()
#Region "Drawing property"
  Private Overloads Sub ResumeDrawing(ByVal Target As System.Windows.Forms.Control, ByVal Redraw As Boolean)
    ' WM_SETREDRAW with wParam 1 turns window redrawing back on but does not repaint by itself, so
    ' Refresh is needed when Redraw is True.
    SendMessage(Target.Handle, WM_SETREDRAW, 1, 0)
    If Redraw Then Target.Refresh()
  End Sub 'ResumeDrawing
  Private Sub SuspendDrawing(ByVal Target As System.Windows.Forms.Control)
    ' WM_SETREDRAW with wParam 0 stops Windows from redrawing the control's window until
    ' ResumeDrawing sends wParam 1.
    SendMessage(Target.Handle, WM_SETREDRAW, 0, 0)
  End Sub 'SuspendDrawing
  Private Overloads Sub ResumeDrawing(ByVal Target As System.Windows.Forms.Control)
    ResumeDrawing(Target, True) ' Force a repaint on the control
  End Sub 'ResumeDrawing
  ''' <summary>
  ''' Pair each call with EndUpdate. bSuspend is a Boolean, not a counter, so nested calls are not
  ''' tracked and the first EndUpdate resumes drawing.
  ''' </summary>
  Public Sub BeginUpdate()
    bSuspend = True
    SuspendDrawing(Me)
  End Sub
  Public Sub EndUpdate()
    bSuspend = False
    ' Goes through the one-argument overload, which passes Redraw True, so the control is
    ' repainted at once.
    ResumeDrawing(Me)
  End Sub
#End Region
  '-Version---------------------------------------------------------()
#Region "cCyrazo version"
  Private Property avIndex() As Integer
    Get
      avIndex = m_Index
    End Get
    Set(ByVal Value As Integer)
      ' Only a change of value is acted on, so setting 1 twice in a row shows MsgBoxAbout only
      ' once.
      If Not Equals(m_Index, Value) Then
        m_Index = Value
        If m_Index = 1 Then MsgBoxAbout()
      End If
    End Set
  End Property
  Private Property OLEDropMode() As Short
    Get
    End Get
    Set(ByVal Value As Short)
      On Error Resume Next
      ' Only 0 to 2 is accepted; any other value becomes 0.
      If Value < 0 Or Value > 2 Then Value = 0
    End Set
  End Property
#End Region
  '-Is changed -----------------------------------------------------------()
#Region "Is changed property"
  <Browsable(False)> _
  Public Property IsChanged() As Boolean
    Get
      SetIndex()
      ' While fStart is False, the getter returns the Boolean default False and the setter ignores
      ' the value.
      If fStart Then IsChanged = oDimC.IsChanged
    End Get
    Set(ByVal value As Boolean)
      SetIndex()
      If fStart Then Me.oDimC.IsChanged = value
    End Set
  End Property
#End Region
  '-Font name--------------------------------------------------------()
#Region "Font name"
  Public Property FontName() As String
    Get
      FontName = Me.Font.Name
    End Get
    Set(ByVal Value As String)
      SetIndex()
      oPropC.FontName = Value

      ' The stored name, the Font and oModSxd2C are all updated before Redraw_c runs, so the
      ' redraw uses the new font.
      Me.Font = FontChangeName(Me.Font, Value)
      oModSxd2C.KillAllFastMem()
      Me.ExecCommand(CyrazoCommand.Redraw_c)

    End Set
  End Property
#End Region

End Class
