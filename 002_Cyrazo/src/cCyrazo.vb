' Declares the public events through which this UserControl reports drag-and-drop, keyboard,
' mouse, selection, zoom, painting and printing activity to any host that subscribes with matching
' handlers.
Partial Public Class cCyrazo
    Inherits UserControl

#Region "EVENTS --------------------------------------------------- EVENTS"

    ''' <summary>
    ''' Each event uses its own delegate type, so that delegate fixes the handler signature.
    ''' Changing a delegate's parameters breaks every host subscriber.
    ''' </summary>
    Public Event Progress As ProgressEventHandler
    ''' <summary>
    ''' These On-prefixed names are events, distinct from the overridable methods of the same names
    ''' inherited from Control, which they hide by name inside this class.
    ''' </summary>
    Public Event OnDragOver As OnDragOverEventHandler
    Public Event OnGiveFeedback As OnGiveFeedbackEventHandler
    Public Event OnDragDrop As OnDragDropEventHandler
    ''' <summary>
    ''' These are separate from Control's own KeyDown, KeyPress and KeyUp events, so a host receives
    ''' them only by subscribing to these names.
    ''' </summary>
    Public Event OnKeyDown As OnKeyDownEventHandler
    Public Event OnKeyPress As OnKeyPressEventHandler
    Public Event OnKeyUp As OnKeyUpEventHandler
    Public Event SelectChange As SelectChangeEventHandler
    Public Event NewUserItems As NewUserItemsEventHandler
    Public Event OnMouseDown As OnMouseDownEventHandler
    Public Event OnMouseUp As OnMouseUpEventHandler
    Public Event OnMouseMove As OnMouseMoveEventHandler
    Public Event DrawingRepainted As DrawingRepaintedEventHandler
    Public Event ZoomChange As ZoomChangeEventHandler
    Public Event PrintingPage As PrintingPageEventHandler
    Public Event AfterPaint As AfterPaintEventHandler
    Public Event SelectRegionStretch As SelectRegionStretchEventHandler
    Public Event SetExternalLines As SetExternalLinesEventHandler
    Public Event SelectedPoints As SelectedPointsEventHandler
#End Region
End Class
