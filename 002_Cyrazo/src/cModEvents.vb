' Relays notifications from the drawing code to the host application: other code calls one of the
' public Raise methods, and each fires the matching event declared at the top of the class. Most
' events pass their arguments ByRef, so a handler can rewrite them, for example by setting fCancel
' on a Before event or filling coordinate arrays, and the caller reads the changed values after
' the Raise method returns. Two Raise methods do more than forward. One checks and may rewrite the
' line arrays a handler returns, then may pass them to the oMath entry chosen by avIndex; the
' other fires only for a nonzero handle. avIndex ties each instance to the value of o_Index when
' it is built or first read.
Option Strict Off
Option Explicit On


Public Class cModEvents

    ''' <summary>
    ''' Both arguments are ByVal, so handlers get copies and cannot send a changed percent back to
    ''' the code that reports progress.
    ''' </summary>
    Public Event Progress(ByVal ProgressType As CyrazoProgress, ByVal Percent As Single)  'aved 1.0.0.30
    ''' <summary>
    ''' RaiseEventGetExternalData raises this event, not a method of the same name; the handler
    ''' fills the six arrays, which that method then checks and may reset or pass on.
    ''' </summary>
    Public Event SetExternalLines(ByRef sKey As String, ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single) 'aved 1.0.0.36 
    Public Event SelectedPoints(ByRef SelectId As String, ByRef lPointNumber As Integer, ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) 'aved 1.0.0.70
    Public Event RePaint()                      'aved 1.0.0.80
    Public Event DirectSetEvents()
    ''' <summary>
    ''' In every Before event, a handler that sets fCancel passes that value back through ByRef to
    ''' the code that called the Raise method. If more than one handler is attached, each one sees
    ''' the values left by the one before it.
    ''' </summary>
    Public Event BeforeClick(ByRef Button As Short, ByRef Shift As Short, ByRef X As Integer, ByRef Y As Integer, ByRef ClickType As CyrazoClickType, ByRef fCancel As Boolean)  'aved 1.0.0.43a
    Public Event BeforeCopy(ByRef cDx As Single, ByRef cDy As Single, ByRef fCancel As Boolean)   'aved 1.0.0.82
    Public Event BeforeMove(ByRef mDx As Single, ByRef mDy As Single, ByRef fCancel As Boolean)   'aved 1.0.0.82
    Public Event BeforeRotate(ByRef RotAngle As Single, ByRef rx As Single, ByRef ry As Single, ByRef fCancel As Boolean)
    Public Event BeforeScale(ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef sX As Single, ByRef sY As Single, ByRef fCancel As Boolean)
    Public Event BeforeMirror(ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef fCancel As Boolean)
    Public Event BeforeTransform(ByRef TransArray3x3(,) As Single, ByRef fCancel As Boolean)
    Public Event PrintingPage(ByRef lNowPage As Integer, ByRef lMaxPage As Integer) 'aved 1.0.0.70
    Public Event AfterPaint()
    ''' <summary>
    ''' Raised only from RaiseEventUserOsnap, and only when SelectedHandle is nonzero; the handler
    ''' reports its point in NewX and NewY and can set fNoResult instead.
    ''' </summary>
    Public Event UserOsnap(ByRef SelectedHandle As Integer, ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef Sely2m As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef fNoResult As Boolean)
    Public Event MouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single) ':::00:17:54:02/27/2003Handle MouseMove Events
    ''' <summary>
    ''' In each CyrazoControl event the last arguments carry the host's new caption, text, value,
    ''' list, file or flags for the control named by sName and sTag.
    ''' </summary>
    Public Event CyrazoControlCaption(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sNewCaption As String) 'aved 1.0.0.228
    Public Event CyrazoControlText(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef iDecimals As Short, ByRef sNewText As String) 'aved 1.0.0.232
    Public Event CyrazoControlBehavior(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef bVisible As Boolean, ByRef bEnabled As Boolean, ByRef bLocked As Boolean) 'aved 1.0.0.229
    Public Event CyrazoControlValue(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef dNewValue As Double) 'aved 1.0.0.230
    Public Event CyrazoControlList(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sList() As String) 'aved 1.0.0.231
    Public Event CyrazoControlPictureFile(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sPictureFile As String) 'aved 1.0.0.234
    Public Event CyrazoControlIconFile(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sIconFile As String) 'aved 1.0.0.235
    Public Event CyrazoControlErased(ByRef ParentHandle As Integer) 'aved 1.0.0.290
    Public Event CyrazoControlUnErased(ByRef ParentHandle As Integer) 'aved 1.0.0.290
    Public Event Undo(ByRef UndoType As CyrazoUndo) 'aved 1.0.0.300
    Public Event Redo(ByRef RedoType As CyrazoUndo) 'aved 1.0.0.300


    ''' <summary>
    ''' A value of 0 means not yet assigned; the avIndex getter fills it from o_Index on demand.
    ''' </summary>
    Private m_Index As Integer                          ' multidocument add 1.4.0.61
    Public Property avIndex() As Integer                ' multidocument add 1.4.0.51
        Get                                             ' multidocument add 1.4.0.52
            ' Each read made while the field is still 0 copies o_Index again. If o_Index is also
            ' 0, the result stays 0 and the next read tries again.
            If m_Index = 0 Then
                m_Index = o_Index                        ' multidocument add 1.4.0.66
            End If                                      ' multidocument add 1.4.0.67
            avIndex = m_Index
        End Get
        Set(ByVal Value As Integer)                     ' multidocument add 1.4.0.55
            m_Index = Value                             ' multidocument add 1.4.0.56
        End Set
    End Property
    ''' <summary>
    ''' Called from the constructor, so an instance takes the o_Index value that is current when it
    ''' is created. Later changes to o_Index reach the instance only while m_Index is still 0.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()              ' multidocument add 1.4.0.58
        avIndex = o_Index                               ' multidocument add 1.4.0.61
    End Sub
    Sub New()                                           ' multidocument add 1.4.0.56
        MyBase.New()                                    ' multidocument add 1.4.0.56
        Class_Initialize_Renamed()                      ' multidocument add 1.4.0.62
    End Sub
    
    
    ''' <summary>
    ''' The Undo event declares its argument ByRef, but this parameter is ByVal. A change a handler
    ''' makes to UndoType therefore stops at this method's copy and does not reach the caller.
    ''' </summary>
    Public Sub RaiseEventUndo(ByVal UndoType As CyrazoUndo)
        RaiseEvent Undo(UndoType) 'aved 1.0.0.300
    End Sub

    Public Sub RaiseEventRedo(ByVal RedoType As CyrazoUndo)
        RaiseEvent Redo(RedoType) 'aved 1.0.0.300
    End Sub

    Public Sub RaiseAfterPaint()
        RaiseEvent AfterPaint() 'aved 1.0.0.199
    End Sub
    Public Sub RaiseEventProgress(ByVal ProgressType As CyrazoProgress, ByVal Percent As Single)
        RaiseEvent Progress(ProgressType, Percent)  'aved 1.0.0.30
    End Sub
    ''' <summary>
    ''' The control events forward every argument ByRef, so the values the host writes into the
    ''' trailing arguments are the ones the caller reads back.
    ''' </summary>
    Public Sub RaiseEventCyrazoControlValue(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef dNewValue As Double) 'aved 1.0.0.230
        RaiseEvent CyrazoControlValue(eType, ParentHandle, Index, sName, sTag, lStatus, dNewValue) 'aved 1.0.0.295
    End Sub

    Public Sub RaiseEventCyrazoControlList(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sList() As String) 'aved 1.0.0.231
        RaiseEvent CyrazoControlList(eType, ParentHandle, Index, sName, sTag, lStatus, sList) 'aved 1.0.0.295
    End Sub

    Public Sub RaiseEventCyrazoControlCaption(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sNewCaption As String) 'aved 1.0.0.228
        RaiseEvent CyrazoControlCaption(eType, ParentHandle, Index, sName, sTag, lStatus, sNewCaption) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventCyrazoControlText(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef iDecimals As Short, ByRef sNewText As String) 'aved 1.0.0.232
        RaiseEvent CyrazoControlText(eType, ParentHandle, Index, sName, sTag, lStatus, iDecimals, sNewText) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventCyrazoControlBehavior(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef bVisible As Boolean, ByRef bEnabled As Boolean, ByRef bLocked As Boolean) 'aved 1.0.0.229
        RaiseEvent CyrazoControlBehavior(eType, ParentHandle, Index, sName, sTag, lStatus, bVisible, bEnabled, bLocked) 'aved 1.0.0.295
    End Sub
    ''' <summary>
    ''' Erased and UnErased carry only the parent handle. A handler that changes it changes the
    ''' caller's variable.
    ''' </summary>
    Public Sub RaiseEventCyrazoControlErased(ByRef ParentHandle As Integer) 'aved 1.0.0.290
        RaiseEvent CyrazoControlErased(ParentHandle) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventCyrazoControlUnErased(ByRef ParentHandle As Integer) 'aved 1.0.0.290
        RaiseEvent CyrazoControlUnErased(ParentHandle) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventCyrazoControlPictureFile(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sPictureFile As String) 'aved 1.0.0.234
        RaiseEvent CyrazoControlPictureFile(eType, ParentHandle, Index, sName, sTag, lStatus, sPictureFile) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventCyrazoControlIconFile(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sIconFile As String) 'aved 1.0.0.235
        RaiseEvent CyrazoControlIconFile(eType, ParentHandle, Index, sName, sTag, lStatus, sIconFile) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventMouseMove(ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single) ':::00:17:54:02/27/2003aved 1.0.0.157  handle MouseMove Events
        RaiseEvent MouseMove(Button, Shift, X, Y)
    End Sub
    Public Sub RaiseEventPrintingPage(ByRef lNowPage As Integer, ByRef lMaxPage As Integer) 'aved 1.0.0.70
        RaiseEvent PrintingPage(lNowPage, lMaxPage)
    End Sub
    Public Sub RaiseEventRepaint() 'aved 1.0.0.80ov 24
        RaiseEvent RePaint()
    End Sub
    ''' <summary>
    ''' If no handler is attached, RaiseEvent does nothing and fCancel keeps whatever the caller
    ''' passed in, so the caller's starting value decides the outcome.
    ''' </summary>
    Public Sub RaiseEventBeforeClick(ByRef Button As Short, ByRef Shift As Short, ByRef X As Integer, ByRef Y As Integer, ByRef ClickType As CyrazoClickType, ByRef fCancel As Boolean) 'aved 1.0.0.43a
        RaiseEvent BeforeClick(Button, Shift, X, Y, ClickType, fCancel)
    End Sub
    Public Sub RaiseEventSelectedPoints(ByRef SelectId As String, ByRef lPointNumber As Integer, ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single) 'aved 1.0.0.70
        RaiseEvent SelectedPoints(SelectId, lPointNumber, x1, y1, z1)
    End Sub
    Public Sub RaiseEventDirectSetEvents()
        RaiseEvent DirectSetEvents()
    End Sub
    Public Sub RaiseEventBeforeCopy(ByRef cDx As Single, ByRef cDy As Single, ByRef fCancel As Boolean) 'aved 1.0.0.82
        RaiseEvent BeforeCopy(cDx, cDy, fCancel) 'aved 1.0.0.82
    End Sub
    Public Sub RaiseEventBeforeMove(ByRef mDx As Single, ByRef mDy As Single, ByRef fCancel As Boolean) 'aved 1.0.0.82
        RaiseEvent BeforeMove(mDx, mDy, fCancel) 'aved 1.0.0.82
    End Sub
    Public Sub RaiseEventBeforeRotate(ByRef RotAngle As Single, ByRef rx As Single, ByRef ry As Single, ByRef fCancel As Boolean)
        RaiseEvent BeforeRotate(RotAngle, rx, ry, fCancel) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventBeforeScale(ByRef ScaleX As Single, ByRef ScaleY As Single, ByRef sX As Single, ByRef sY As Single, ByRef fCancel As Boolean)
        RaiseEvent BeforeScale(ScaleX, ScaleY, sX, sY, fCancel) 'aved 1.0.0.295
    End Sub
    Public Sub RaiseEventBeforeMirror(ByRef mirX1 As Single, ByRef mirY1 As Single, ByRef mirX2 As Single, ByRef mirY2 As Single, ByRef fCancel As Boolean)
        RaiseEvent BeforeMirror(mirX1, mirY1, mirX2, mirY2, fCancel) 'aved 1.0.0.295
    End Sub
    ''' <summary>
    ''' Because the array is ByRef, a handler can change its entries or assign a different array,
    ''' and the caller receives the result.
    ''' </summary>
    Public Sub RaiseEventBeforeTransform(ByRef TransArray3x3(,) As Single, ByRef fCancel As Boolean)
        RaiseEvent BeforeTransform(TransArray3x3, fCancel) 'aved 1.0.0.295
    End Sub
    ''' <summary>
    ''' Raises SetExternalLines and then makes sure the six arrays leave this method in a usable
    ''' state. All six parameters are ByRef, so any ReDim here replaces the caller's arrays.
    ''' </summary>
    Public Sub RaiseEventGetExternalData(ByRef sKey As String, ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef z2() As Single) 'aved 1.0.0.79ov 24
        RaiseEvent SetExternalLines(sKey, x1, y1, z1, x2, y2, z2)
        ' When UboundSngX reports 0 for x1, every array is replaced, not just x1. ReDim without
        ' Preserve gives each array one new element set to 0, so all six come back with matching
        ' length whatever the handler left in y1 through z2.
        If UboundSngX(x1) = 0 Then
            ReDim x1(0)
            ReDim y1(0)
            ReDim z1(0)
            ReDim x2(0)
            ReDim y2(0)
            ReDim z2(0)
        Else
            ' Element 0 of each array is tested here. For example, if the handler leaves slot 0 at
            ' its default of 0 in every array, then x1(0) = x2(0) is 0 = 0, so the call below is
            ' made. If x1(0) = 1, x2(0) = 4, y1(0) = 2 and y2(0) = 7, neither test holds and the
            ' arrays are returned as the handler left them.
            If x1(0) = x2(0) Or y1(0) = y2(0) Then
                ' avIndex chooses which oMath entry does the work. Slot 0 of each array is passed
                ' twice: inside its whole array and again as a separate ByRef argument.
                oMath(avIndex).GetArrayLinesBorder(x1, y1, z1, x2, y2, z2, x1(0), y1(0), z1(0), x2(0), y2(0), z2(0))
            End If
        End If
    End Sub
    Public Sub RaiseEventUserOsnap(ByRef SelectedHandle As Integer, ByRef selx1m As Single, ByRef sely1m As Single, ByRef selx2m As Single, ByRef Sely2m As Single, ByRef NewX As Single, ByRef NewY As Single, ByRef fNoResult As Boolean)
        ' Option Strict Off lets the Integer be tested as a Boolean, so any nonzero handle,
        ' including a negative one, raises the event. For 0 the event is skipped, and NewX, NewY
        ' and fNoResult keep the values the caller passed in.
        If SelectedHandle Then
            RaiseEvent UserOsnap(SelectedHandle, selx1m, sely1m, selx2m, Sely2m, NewX, NewY, fNoResult)
        End If
    End Sub

End Class
