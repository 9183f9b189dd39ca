' Declares the public events that cCyrazo, a UserControl split across partial files, offers to
' code hosting it. Each event has its own named delegate type, so every handler must match that
' delegate's signature.
#Region " Imports "
Imports System.Drawing.Drawing2D
#End Region

Partial Public Class cCyrazo
    Inherits UserControl

#Region " Events "
    ''' <summary>
    ''' By the language, only code inside cCyrazo can raise these events; declaring them adds no
    ''' behaviour by itself.
    ''' </summary>
    Public Event BeforeClick As BeforeClickEventHandler
    Public Event BeforeCopy As BeforeCopyEventHandler
    Public Event BeforeMove As BeforeMoveEventHandler
    Public Event BeforeRotate As BeforeRotateEventHandler
    Public Event BeforeScale As BeforeScaleEventHandler
    Public Event BeforeMirror As BeforeMirrorEventHandler
    Public Event BeforeTransform As BeforeTransformEventHandler
    Public Event UserOsnap As UserOsnapEventHandler
    Public Event AutoOSnapType As AutoOSnapTypeEventHandler
    Public Event OnClick As OnClickEventHandler
    Public Event DblClick As DblClickEventHandler
    Public Event EnterFocus As EnterFocusEventHandler
    Public Event ExitFocus As ExitFocusEventHandler
    Public Event MouseOut As MouseOutEventHandler
    Public Event MouseIn As MouseInEventHandler
    Public Event MouseStop As MouseStopEventHandler
    Public Event Change As ChangeEventHandler
    Public Event OnPaint As OnPaintEventHandler
    Public Event OnResize As OnResizeEventHandler
    Public Event Undo As UndoEventHandler
    Public Event Redo As RedoEventHandler
    ''' <summary>
    ''' These events are declared apart from the OnClick and DblClick events above, each with its
    ''' own delegate type.
    ''' </summary>
    Public Event CyrazoControlClick As CyrazoControlClickEventHandler
    Public Event CyrazoControlDblClick As CyrazoControlDblClickEventHandler
    Public Event CyrazoControlCaption As CyrazoControlCaptionEventHandler
    Public Event CyrazoControlText As CyrazoControlTextEventHandler
#End Region

End Class
