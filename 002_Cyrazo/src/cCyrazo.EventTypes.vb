' Declares the argument classes and delegate signatures for the events of the cCyrazo user
' control, plus a designer class that adds one design-time menu verb. Each argument class is a
' sealed EventArgs subclass whose public fields are set once by its constructor and stay writable,
' so a handler can change them on the object it receives. The delegates come in three shapes:
' sender-plus-args handlers built on those classes, parameterless notifications, and long ByRef
' parameter lists for events of embedded controls. The designer builds its verb collection on
' first request and reuses it afterwards. Option Strict Off permits late binding and implicit
' narrowing conversions anywhere in this file.
Option Strict Off
Option Explicit On

Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Windows.Forms.Design

Partial Public Class cCyrazo
    Inherits UserControl

#Region "EventArgs classes for events"
    ''' <summary>
    ''' ProgId sets the COM programmatic identifier used if this type is registered for COM interop,
    ''' and every argument class here follows the same naming pattern. Because the constructor
    ''' copies its parameters into fields, later changes to a field never reach the variables the
    ''' raiser passed in. A raiser that wants a handler's answer, such as fCancel, has to read that
    ''' field from this object after the event returns.
    ''' </summary>
    <ProgId("BeforeMoveEventArgs_NET.BeforeMoveEventArgs")> _
    Public NotInheritable Class BeforeMoveEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' The field keeps the same array reference the caller passed. Element changes made through
        ''' it are therefore seen by the caller, but assigning a whole new array to the field is
        ''' not.
        ''' </summary>
        Public lHandles As Integer()
        ''' <summary>
        ''' mDx and mDy are copied as plain Single values. Their units and sign convention come from
        ''' whatever the raiser supplies, since nothing here converts them.
        ''' </summary>
        Public mDx As Single
        Public mDy As Single
        ''' <summary>
        ''' The field starts with whatever flag value the raiser passed. A handler may overwrite it,
        ''' and only a raiser that reads this field afterwards sees the new value.
        ''' </summary>
        Public fCancel As Boolean
        ''' <summary>
        ''' Every parameter is ByRef, but each is only read here: the scalars are copied and the
        ''' array's reference is stored. So passing them ByRef gives no write-back path to the
        ''' caller.
        ''' </summary>
        Public Sub New(ByRef lHandles As Integer(), ByRef mDx As Single, ByRef mDy As Single, ByRef fCancel As Boolean)
            Me.lHandles = lHandles
            Me.mDx = mDx
            Me.mDy = mDy
            Me.fCancel = fCancel
        End Sub
    End Class
    ''' <summary>
    ''' Has the same layout and copy rules as BeforeMoveEventArgs, with cDx and cDy in place of mDx
    ''' and mDy. A handler's change to fCancel or to the offsets is visible only through this
    ''' object.
    ''' </summary>
    <ProgId("BeforeCopyEventArgs_NET.BeforeCopyEventArgs")> _
    Public NotInheritable Class BeforeCopyEventArgs
        Inherits EventArgs
        Public lHandles As Integer()
        Public cDx As Single
        Public cDy As Single
        Public fCancel As Boolean
        Public Sub New(ByRef lHandles As Integer(), ByRef cDx As Single, ByRef cDy As Single, ByRef fCancel As Boolean)
            Me.lHandles = lHandles
            Me.cDx = cDx
            Me.cDy = cDy
            Me.fCancel = fCancel
        End Sub
    End Class
    ''' <summary>
    ''' Unlike the mouse move, up and down argument classes, x and y here are Integer, so click
    ''' positions arrive as whole numbers. ClickType carries the CyrazoClickType value the raiser
    ''' passed alongside the cancel flag.
    ''' </summary>
    <ProgId("BeforeClickEventArgs_NET.BeforeClickEventArgs")> _
    Public NotInheritable Class BeforeClickEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Button and Shift are typed Short rather than as the Windows Forms MouseButtons and Keys
        ''' enumerations, so handlers compare them against numeric values.
        ''' </summary>
        Public Button As Short
        Public Shift As Short
        Public x As Integer
        Public y As Integer
        Public ClickType As CyrazoClickType
        Public fCancel As Boolean
        Public Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef x As Integer, ByRef y As Integer, ByRef ClickType As CyrazoClickType, ByRef fCancel As Boolean)
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
            Me.ClickType = ClickType
            Me.fCancel = fCancel
        End Sub
    End Class
    ''' <summary>
    ''' Carries an identifier string, a point count and three per-axis coordinate arrays.
    ''' lPointNumber is stored separately from the arrays, so nothing here ties it to their lengths.
    ''' </summary>
    <ProgId("SelectedPointsEventArgs_NET.SelectedPointsEventArgs")> _
    Public NotInheritable Class SelectedPointsEventArgs
        Inherits EventArgs
        Public SelectId As String
        Public lPointNumber As Integer
        ''' <summary>
        ''' The three arrays are kept by reference, so a handler that edits their elements edits the
        ''' caller's arrays.
        ''' </summary>
        Public x1() As Single
        Public y1() As Single
        Public z1() As Single
        Public Sub New(ByRef SelectId As String, ByRef lPointNumber As Integer, ByRef x1 As Single(), ByRef y1 As Single(), ByRef z1 As Single())
            Me.SelectId = SelectId
            Me.lPointNumber = lPointNumber
            Me.x1 = x1
            Me.y1 = y1
            Me.z1 = z1
        End Sub
    End Class
    ''' <summary>
    ''' Groups a name with two sets of per-axis coordinate arrays, x1/y1/z1 and x2/y2/z2. The
    ''' constructor stores all six references without checking that their lengths agree or that any
    ''' of them is non-null.
    ''' </summary>
    <ProgId("SetExternalLinesEventArgs_NET.SetExternalLinesEventArgs")> _
    Public NotInheritable Class SetExternalLinesEventArgs
        Inherits EventArgs
        Public sName As String
        Public x1() As Single
        Public y1() As Single
        Public z1() As Single
        ''' <summary>
        ''' The second set is stored exactly like the first; nothing here pairs index i of x1 with
        ''' index i of x2 beyond the field names.
        ''' </summary>
        Public x2() As Single
        Public y2() As Single
        Public z2() As Single
        Public Sub New(ByRef sName As String, ByRef x1 As Single(), ByRef y1 As Single(), ByRef z1 As Single(), ByRef x2 As Single(), ByRef y2 As Single(), ByRef z2 As Single())
            Me.sName = sName
            Me.x1 = x1
            Me.y1 = y1
            Me.z1 = z1
            Me.x2 = x2
            Me.y2 = y2
            Me.z2 = z2
        End Sub
    End Class
    ''' <summary>
    ''' Carries the handles involved together with the region's old and new bounds and a cancel
    ''' flag. The eight Single bounds are copied without ordering checks, so a Min value can exceed
    ''' its Max if the raiser passes them that way.
    ''' </summary>
    <ProgId("SelectRegionStretchEventArgs_NET.SelectRegionStretchEventArgs")> _
    Public NotInheritable Class SelectRegionStretchEventArgs
        Inherits EventArgs
        ''' <summary>
        ''' Declaring the array with parentheses after the name is equivalent to the Integer() form
        ''' used by the other classes.
        ''' </summary>
        Public StretchHandles() As Integer
        Public xOldMin As Single
        Public yOldMin As Single
        Public xOldMax As Single
        Public yOldMax As Single
        Public xNewMin As Single
        Public yNewMin As Single
        Public xNewMax As Single
        Public yNewMax As Single
        Public fCancel As Boolean
        Public Sub New(ByRef StretchHandles() As Integer, ByRef xOldMin As Single, ByRef yOldMin As Single, ByRef xOldMax As Single, ByRef yOldMax As Single, ByRef xNewMin As Single, ByRef yNewMin As Single, ByRef xNewMax As Single, ByRef yNewMax As Single, ByRef fCancel As Boolean)
            Me.StretchHandles = StretchHandles
            Me.xOldMin = xOldMin
            Me.yOldMin = yOldMin
            Me.xOldMax = xOldMax
            Me.yOldMax = yOldMax
            Me.xNewMin = xNewMin
            Me.yNewMin = yNewMin
            Me.xNewMax = xNewMax
            Me.yNewMax = yNewMax
            Me.fCancel = fCancel
        End Sub
    End Class
    ''' <summary>
    ''' Reports paging as two plain Integers. Nothing here enforces that lNowPage stays within
    ''' lMaxPage or that either is positive.
    ''' </summary>
    <ProgId("PrintingPageEventArgs_NET.PrintingPageEventArgs")> _
    Public NotInheritable Class PrintingPageEventArgs
        Inherits EventArgs
        Public lNowPage As Integer
        Public lMaxPage As Integer
        Public Sub New(ByRef lNowPage As Integer, ByRef lMaxPage As Integer)
            Me.lNowPage = lNowPage
            Me.lMaxPage = lMaxPage
        End Sub
    End Class
    ''' <summary>
    ''' Holds four Single bounds of the view. They are copied without any check that xMin is below
    ''' xMax or yMin below yMax.
    ''' </summary>
    <ProgId("ZoomChangeEventArgs_NET.ZoomChangeEventArgs")> _
    Public NotInheritable Class ZoomChangeEventArgs
        Inherits EventArgs
        Public xMin As Single
        Public yMin As Single
        Public xMax As Single
        Public yMax As Single
        Public Sub New(ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single)
            Me.xMin = xMin
            Me.yMin = yMin
            Me.xMax = xMax
            Me.yMax = yMax
        End Sub
    End Class
    ''' <summary>
    ''' Holds one array of handles by reference. An empty or Nothing array is stored as given.
    ''' </summary>
    <ProgId("DrawingRepaintedEventArgs_NET.DrawingRepaintedEventArgs")> _
    Public NotInheritable Class DrawingRepaintedEventArgs
        Inherits EventArgs
        Public pHandles() As Integer
        Public Sub New(ByRef pHandles() As Integer)
            Me.pHandles = pHandles
        End Sub
    End Class
    ''' <summary>
    ''' The MouseMove, MouseUp and MouseDown argument classes have identical fields with Single
    ''' coordinates. They exist as separate types so that each event gets its own delegate
    ''' signature.
    ''' </summary>
    <ProgId("MouseMoveEventArgs_NET.MouseMoveEventArgs")> _
    Public NotInheritable Class MouseMoveEventArgs
        Inherits EventArgs
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Public Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single)
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
        End Sub
    End Class
    ''' <summary>
    ''' Has the same fields and copy behaviour as MouseMoveEventArgs.
    ''' </summary>
    <ProgId("MouseUpEventArgs_NET.MouseUpEventArgs")> _
    Public NotInheritable Class MouseUpEventArgs
        Inherits EventArgs
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Public Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single)
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
        End Sub
    End Class
    ''' <summary>
    ''' Has the same fields and copy behaviour as MouseMoveEventArgs.
    ''' </summary>
    <ProgId("MouseDownEventArgs_NET.MouseDownEventArgs")> _
    Public NotInheritable Class MouseDownEventArgs
        Inherits EventArgs
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Public Sub New(ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single)
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
        End Sub
    End Class
    ''' <summary>
    ''' Carries one array of handles by reference, with the same sharing rules as the other handle
    ''' arrays.
    ''' </summary>
    <ProgId("NewUserItemsEventArgs_NET.NewUserItemsEventArgs")> _
    Public NotInheritable Class NewUserItemsEventArgs
        Inherits EventArgs
        Public NewHandles() As Integer
        Public Sub New(ByRef NewHandles() As Integer)
            Me.NewHandles = NewHandles
        End Sub
    End Class
    ''' <summary>
    ''' Carries a single Integer handle, copied by value.
    ''' </summary>
    <ProgId("SelectChangeEventArgs_NET.SelectChangeEventArgs")> _
    Public NotInheritable Class SelectChangeEventArgs
        Inherits EventArgs
        Public LastSelectedHandle As Integer
        Public Sub New(ByRef LastSelectedHandle As Integer)
            Me.LastSelectedHandle = LastSelectedHandle
        End Sub
    End Class
    ''' <summary>
    ''' KeyCode and Shift are Short and match KeyDownEventArgs field for field, so one handler body
    ''' can serve both events after the argument types are adjusted.
    ''' </summary>
    <ProgId("KeyUpEventArgs_NET.KeyUpEventArgs")> _
    Public NotInheritable Class KeyUpEventArgs
        Inherits EventArgs
        Public KeyCode As Short
        Public Shift As Short
        Public Sub New(ByRef KeyCode As Short, ByRef Shift As Short)
            Me.KeyCode = KeyCode
            Me.Shift = Shift
        End Sub
    End Class
    ''' <summary>
    ''' Inside cCyrazo this nested name takes precedence over
    ''' System.Windows.Forms.KeyPressEventArgs. Code in the class that writes KeyPressEventArgs
    ''' therefore gets this type, which has a Short KeyAscii instead of a Char KeyChar. Use the full
    ''' namespace when the Windows Forms type is needed.
    ''' </summary>
    <ProgId("KeyPressEventArgs_NET.KeyPressEventArgs")> _
    Public NotInheritable Class KeyPressEventArgs
        Inherits EventArgs
        Public KeyAscii As Short
        Public Sub New(ByRef KeyAscii As Short)
            Me.KeyAscii = KeyAscii
        End Sub
    End Class
    <ProgId("KeyDownEventArgs_NET.KeyDownEventArgs")> _
    Public NotInheritable Class KeyDownEventArgs
        Inherits EventArgs
        Public KeyCode As Short
        Public Shift As Short
        Public Sub New(ByRef KeyCode As Short, ByRef Shift As Short)
            Me.KeyCode = KeyCode
            Me.Shift = Shift
        End Sub
    End Class
    ''' <summary>
    ''' Data holds the DataObject reference the raiser passed. Effect is a plain Integer rather than
    ''' a DragDropEffects value, so handlers compare and assign it numerically.
    ''' </summary>
    <ProgId("DragDropEventArgs_NET.DragDropEventArgs")> _
    Public NotInheritable Class DragDropEventArgs
        Inherits EventArgs
        Public Data As DataObject
        Public Effect As Integer
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Public fCancel As Boolean
        Public Sub New(ByRef Data As DataObject, ByRef Effect As Integer, ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single, ByRef fCancel As Boolean)
            Me.Data = Data
            Me.Effect = Effect
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
            Me.fCancel = fCancel
        End Sub
    End Class
    ''' <summary>
    ''' This nested name likewise takes precedence over System.Windows.Forms.GiveFeedbackEventArgs
    ''' inside cCyrazo. DefaultCursors is a plain Boolean field here, and there is an added fCancel
    ''' flag.
    ''' </summary>
    <ProgId("GiveFeedbackEventArgs_NET.GiveFeedbackEventArgs")> _
    Public NotInheritable Class GiveFeedbackEventArgs
        Inherits EventArgs
        Public Effect As Integer
        Public DefaultCursors As Boolean
        Public fCancel As Boolean
        Public Sub New(ByRef Effect As Integer, ByRef DefaultCursors As Boolean, ByRef fCancel As Boolean)
            Me.Effect = Effect
            Me.DefaultCursors = DefaultCursors
            Me.fCancel = fCancel
        End Sub
    End Class
    ''' <summary>
    ''' Has the same fields as DragDropEventArgs plus a Short State, with the same one-way copy
    ''' rules.
    ''' </summary>
    <ProgId("DragOverEventArgs_NET.DragOverEventArgs")> _
    Public NotInheritable Class DragOverEventArgs
        Inherits EventArgs
        Public Data As DataObject
        Public Effect As Integer
        Public Button As Short
        Public Shift As Short
        Public x As Single
        Public y As Single
        Public State As Short
        Public fCancel As Boolean
        Public Sub New(ByRef Data As DataObject, ByRef Effect As Integer, ByRef Button As Short, ByRef Shift As Short, ByRef x As Single, ByRef y As Single, ByRef State As Short, ByRef fCancel As Boolean)
            Me.Data = Data
            Me.Effect = Effect
            Me.Button = Button
            Me.Shift = Shift
            Me.x = x
            Me.y = y
            Me.State = State
            Me.fCancel = fCancel
        End Sub
    End Class

#End Region 'EventArgs classes for events

    ''' <summary>
    ''' Handlers with this signature receive neither a sender nor arguments, so events using it only
    ''' signal that something happened. The Change, MouseIn, MouseOut and MouseStop delegates below
    ''' have the same shape.
    ''' </summary>
    Public Delegate Sub AfterPaintEventHandler()
    ''' <summary>
    ''' Follows the standard sender-plus-arguments pattern, like most of the delegates below.
    ''' </summary>
    Public Delegate Sub AutoOSnapTypeEventHandler( _
        ByVal Sender As Object, _
        ByVal e As AutoOSnapTypeEventArgs)
    ''' <summary>
    ''' Unlike the argument-class constructors, ByRef delegate parameters pass a handler's
    ''' assignments back to the variables the raiser supplied. A handler that changes bVisible or
    ''' bEnabled therefore changes the raiser's value. The embedded-control delegates below all
    ''' start with eType, ParentHandle, Index, sName, sTag and lStatus before their event-specific
    ''' parameters.
    ''' </summary>
    Public Delegate Sub CyrazoControlBehaviorEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef bVisible As Boolean, ByRef bEnabled As Boolean, ByRef bLocked As Boolean)
    Public Delegate Sub CyrazoControlCaptionEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sCaption As String)
    Public Delegate Sub CyrazoControlChangeEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sNewText As String)
    ''' <summary>
    ''' The Click and DblClick shapes add ListIndex after Index and have no extra parameter after
    ''' lStatus.
    ''' </summary>
    Public Delegate Sub CyrazoControlClickEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef ListIndex As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus)
    Public Delegate Sub CyrazoControlDblClickEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef ListIndex As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus)
    ''' <summary>
    ''' The Erased and UnErased shapes identify their target only by ParentHandle.
    ''' </summary>
    Public Delegate Sub CyrazoControlErasedEventHandler(ByRef ParentHandle As Integer)
    Public Delegate Sub CyrazoControlGotFocusEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus)
    Public Delegate Sub CyrazoControlKeyDownEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef KeyCode As Short, ByRef Shift As Short)
    Public Delegate Sub CyrazoControlKeyPressEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef KeyAscii As Short)
    Public Delegate Sub CyrazoControlKeyUpEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef KeyCode As Short, ByRef Shift As Short)
    ''' <summary>
    ''' sList is typed System.Array, so the signature fixes neither element type nor rank. Handlers
    ''' must check or cast the elements, which Option Strict Off lets them do through late binding.
    ''' </summary>
    Public Delegate Sub CyrazoControlListEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sList As System.Array)
    Public Delegate Sub CyrazoControlLostFocusEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus)
    Public Delegate Sub CyrazoControlMouseDownEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
    Public Delegate Sub CyrazoControlMouseMoveEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
    Public Delegate Sub CyrazoControlMouseUpEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef Button As Short, ByRef Shift As Short, ByRef X As Single, ByRef Y As Single)
    Public Delegate Sub CyrazoControlPictureFileEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sPictureFile As String)
    ''' <summary>
    ''' The Text and Validate shapes carry iDecimals together with sNewText. Both are ByRef, so a
    ''' handler can rewrite the text or the decimal count the raiser sees.
    ''' </summary>
    Public Delegate Sub CyrazoControlTextEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef iDecimals As Short, ByRef sNewText As String)
    Public Delegate Sub CyrazoControlTooltipEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef sTooltipText As String)
    Public Delegate Sub CyrazoControlUnErasedEventHandler(ByRef ParentHandle As Integer)
    Public Delegate Sub CyrazoControlValidateEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef iDecimals As Short, ByRef sNewText As String)
    ''' <summary>
    ''' dValue is ByRef as well, so a handler's assignment to it flows back to the raiser's
    ''' variable.
    ''' </summary>
    Public Delegate Sub CyrazoControlValueEventHandler(ByRef eType As CyrazoControlType, ByRef ParentHandle As Integer, ByRef Index As Integer, ByRef sName As String, ByRef sTag As String, ByRef lStatus As CyrazoControlStatus, ByRef dValue As Double)
    ''' <summary>
    ''' The Before... handlers receive the argument objects defined above. Any decision a handler
    ''' makes is returned only through those objects' fields.
    ''' </summary>
    Public Delegate Sub BeforeClickEventHandler( _
        ByVal Sender As Object, _
        ByVal e As BeforeClickEventArgs)
    Public Delegate Sub BeforeCopyEventHandler( _
        ByVal Sender As Object, _
        ByVal e As BeforeCopyEventArgs)
    Public Delegate Sub BeforeMirrorEventHandler( _
        ByVal Sender As Object, _
        ByVal e As BeforeMirrorEventArgs)
    Public Delegate Sub BeforeMoveEventHandler( _
        ByVal Sender As Object, _
        ByVal e As BeforeMoveEventArgs)
    Public Delegate Sub BeforeRotateEventHandler( _
        ByVal Sender As Object, _
        ByVal e As BeforeRotateEventArgs)
    Public Delegate Sub BeforeScaleEventHandler( _
        ByVal Sender As Object, _
        ByVal e As BeforeScaleEventArgs)
    Public Delegate Sub BeforeTransformEventHandler( _
        ByVal Sender As Object, _
        ByVal e As BeforeTransformEventArgs)
    Public Delegate Sub ChangeEventHandler()
    ''' <summary>
    ''' DblClick, EnterFocus, ExitFocus, OnClick and OnResize receive only a base EventArgs, so they
    ''' carry no data beyond the sender.
    ''' </summary>
    Public Delegate Sub DblClickEventHandler( _
        ByVal Sender As Object, _
        ByVal e As EventArgs)
    Public Delegate Sub DrawingRepaintedEventHandler( _
        ByVal Sender As Object, _
        ByVal e As DrawingRepaintedEventArgs)
    Public Delegate Sub EnterFocusEventHandler( _
        ByVal Sender As Object, _
        ByVal e As EventArgs)
    Public Delegate Sub ExitFocusEventHandler( _
        ByVal Sender As Object, _
        ByVal e As EventArgs)
    Public Delegate Sub MouseInEventHandler()
    Public Delegate Sub MouseOutEventHandler()
    Public Delegate Sub MouseStopEventHandler()
    Public Delegate Sub NewUserItemsEventHandler( _
        ByVal Sender As Object, _
        ByVal e As NewUserItemsEventArgs)
    Public Delegate Sub OnClickEventHandler( _
        ByVal Sender As Object, _
        ByVal e As EventArgs)
    Public Delegate Sub OnDragDropEventHandler( _
        ByVal Sender As Object, _
        ByVal e As DragDropEventArgs)
    Public Delegate Sub OnDragOverEventHandler( _
        ByVal Sender As Object, _
        ByVal e As DragOverEventArgs)
    Public Delegate Sub OnGiveFeedbackEventHandler( _
        ByVal Sender As Object, _
        ByVal e As GiveFeedbackEventArgs)
    Public Delegate Sub OnKeyDownEventHandler( _
        ByVal Sender As Object, _
        ByVal e As KeyDownEventArgs)
    Public Delegate Sub OnKeyPressEventHandler( _
        ByVal Sender As Object, _
        ByVal e As KeyPressEventArgs)
    Public Delegate Sub OnKeyUpEventHandler( _
        ByVal Sender As Object, _
        ByVal e As KeyUpEventArgs)
    Public Delegate Sub OnMouseDownEventHandler( _
        ByVal Sender As Object, _
        ByVal e As MouseDownEventArgs)
    Public Delegate Sub OnMouseMoveEventHandler( _
        ByVal Sender As Object, _
        ByVal e As MouseMoveEventArgs)
    Public Delegate Sub OnMouseUpEventHandler( _
        ByVal Sender As Object, _
        ByVal e As MouseUpEventArgs)
    Public Delegate Sub OnPaintEventHandler( _
        ByVal Sender As Object, _
        ByVal e As PaintEventArgs)
    Public Delegate Sub OnResizeEventHandler( _
        ByVal Sender As Object, _
        ByVal e As EventArgs)
    Public Delegate Sub PrintingPageEventHandler( _
        ByVal Sender As Object, _
        ByVal e As PrintingPageEventArgs)
    ''' <summary>
    ''' Both parameters are ByVal and there is no sender, so a handler cannot change the values the
    ''' raiser holds. The range of Percent is whatever the raiser sends.
    ''' </summary>
    Public Delegate Sub ProgressEventHandler( _
        ByVal ProgressType As CyrazoProgress, _
        ByVal Percent As Single)
    ''' <summary>
    ''' Redo and Undo handlers receive only a CyrazoUndo value, with no sender or argument object.
    ''' </summary>
    Public Delegate Sub RedoEventHandler( _
        ByVal RedoType As CyrazoUndo)
    Public Delegate Sub SelectChangeEventHandler( _
        ByVal Sender As Object, _
        ByVal e As SelectChangeEventArgs)
    Public Delegate Sub SelectRegionStretchEventHandler( _
        ByVal Sender As Object, _
        ByVal e As SelectRegionStretchEventArgs)
    Public Delegate Sub SelectedPointsEventHandler( _
        ByVal Sender As Object, _
        ByVal e As SelectedPointsEventArgs)
    Public Delegate Sub SetExternalLinesEventHandler( _
        ByVal Sender As Object, _
        ByVal e As SetExternalLinesEventArgs)
    Public Delegate Sub UndoEventHandler( _
        ByVal UndoType As CyrazoUndo)
    Public Delegate Sub UserOsnapEventHandler( _
        ByVal Sender As Object, _
        ByVal e As UserOsnapEventArgs)
    Public Delegate Sub ZoomChangeEventHandler( _
        ByVal Sender As Object, _
        ByVal e As ZoomChangeEventArgs)

End Class

Partial Public Class cCyrazoDesigner
    Inherits ControlDesigner

    ''' <summary>
    ''' Cached verb collection: it stays Nothing until Verbs is first read.
    ''' </summary>
    Private m_verbs As DesignerVerbCollection

    ''' <summary>
    ''' Builds the collection on first access and returns that same instance afterwards, so the
    ''' About... verb is added exactly once however often the design environment asks. Designer
    ''' verbs are offered on the control's shortcut menu at design time.
    ''' </summary>
    Public Overrides ReadOnly Property Verbs() As DesignerVerbCollection
        Get
            If m_verbs Is Nothing Then
                m_verbs = New DesignerVerbCollection
                m_verbs.Add(New DesignerVerb("About...", AddressOf OnAboutSelected))
            End If
            Return m_verbs
        End Get
    End Property
    ''' <summary>
    ''' Bound as the DesignerVerb callback, so its signature must match EventHandler, taking an
    ''' Object sender and an EventArgs.
    ''' </summary>
    Public Sub OnAboutSelected(ByVal sender As Object, ByVal args As EventArgs)

    End Sub

End Class
