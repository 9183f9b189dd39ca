' Turns single Windows touch gestures on or off for one window through SetGestureConfig in user32.
' Each pair of subs differs only in the gesture ID it sets: zoom, pan, rotate, two-finger tap or
' press-and-tap. Each sub fills a one-entry GESTURECONFIG array with that ID and puts the value 1
' in dwWant to enable the gesture or in dwBlock to disable it. It then passes the entry's size as
' cbSize, so only that gesture's setting changes. Errors are suppressed, and the return value is
' stored but never checked.
Option Strict Off
Option Explicit On

Module modTouchScreen


    Private Declare Function GetGestureConfig Lib "USER32.DLL" (ByVal hWnd As Integer, ByVal dwReserved As Integer, ByVal dwFlags As Integer, ByRef pcIDs As Integer, ByRef pGestureConfig As GESTURECONFIG, ByVal cbSize As Integer) As Integer
    Private Declare Function SetGestureConfig Lib "USER32.DLL" (ByVal hWnd As Integer, ByVal dwReserved As Integer, ByVal cIDs As Integer, ByRef pGestureConfig As GESTURECONFIG, ByVal cbSize As Integer) As Integer
    Private Declare Function GetLastError Lib "kernel32.dll" () As Integer
    Private Declare Sub ZeroMemory Lib "kernel32.dll" Alias "RtlZeroMemory" (ByVal dest As Integer, ByVal size As Integer)

    ''' <summary>
    ''' Mirrors the native layout of three 4-byte fields in order; Len of this structure supplies
    ''' the cbSize that SetGestureConfig checks.
    ''' </summary>
    Private Structure GESTURECONFIG
        Public dwID As Integer          ' gesture ID
        Public dwWant As Integer        ' settings related to gesture ID that are to be turned on
        Public dwBlock As Integer       ' settings related to gesture ID that are to be
        ' turned off
    End Structure

    Private Const GCF_INCLUDE_ANCESTORS As Short = &H1S
    Private Const GID_ZOOM As Short = 3
    Private Const GID_PAN As Short = 4
    Private Const GID_ROTATE As Short = 5
    Private Const GID_TWOFINGERTAP As Short = 6
    Private Const GID_PRESSANDTAP As Short = 7
    ''' <summary>
    ''' Every gesture's own flag is bit 1, so all five GC_ constants equal 1 and differ only in
    ''' which ID they are paired with.
    ''' </summary>
    Private Const GC_ZOOM As Short = &H1S
    Private Const GC_PAN As Short = &H1S
    Private Const GC_ROTATE As Short = &H1S
    Private Const GC_TWOFINGERTAP As Short = &H1S
    Private Const GC_PRESSANDTAP As Short = &H1S

    ''' <summary>
    ''' hWnd is declared as a 32-bit Integer both here and in the declaration of SetGestureConfig.
    ''' </summary>
    Sub EnableTouchScreenPanning(ByRef hWnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_PAN
        udtGestureConfig(0).dwWant = GC_PAN

        ' The count of 1 matches the one-element array, and passing element 0 ByRef gives the
        ' native call the address of that entry.
        lReturn = SetGestureConfig(hWnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub DisableTouchScreenPanning(ByRef hWnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_PAN
        ' dwWant is left at 0, so this entry only blocks panning and asks for no other setting.
        udtGestureConfig(0).dwBlock = GC_PAN
        lReturn = SetGestureConfig(hWnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub EnableTouchScreenZoom(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Long
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_ZOOM
        udtGestureConfig(0).dwWant = GC_ZOOM
        ' The return value goes into a Long here, while the other subs use an Integer, but it is
        ' not checked either way.
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub DisableTouchScreenZoom(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Long
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_ZOOM
        udtGestureConfig(0).dwBlock = GC_ZOOM
        ' Blocking zoom leaves the pan, rotate and tap settings as they were, because only the
        ' zoom ID is sent.
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub EnableTouchScreenRotate(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_ROTATE
        udtGestureConfig(0).dwWant = GC_ROTATE
        ' A failure here is not reported, because On Error Resume Next hides exceptions and the
        ' return value is never examined.
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub DisableTouchScreenRotate(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_ROTATE
        udtGestureConfig(0).dwBlock = GC_ROTATE
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub EnableTouchScreenTwoFingerTap(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_TWOFINGERTAP
        udtGestureConfig(0).dwWant = GC_TWOFINGERTAP
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub DisableTouchScreenTwoFingerTap(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_TWOFINGERTAP
        udtGestureConfig(0).dwBlock = GC_TWOFINGERTAP
        ' Same single-entry call, with the two-finger-tap ID and its flag in dwBlock.
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub EnableTouchScreenPressAndTap(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_PRESSANDTAP
        udtGestureConfig(0).dwWant = GC_PRESSANDTAP
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

    Sub DisableTouchScreenPressAndTap(ByVal hwnd As Integer)

        On Error Resume Next

        Dim lReturn As Integer
        Dim udtGestureConfig(0) As GESTURECONFIG

        udtGestureConfig(0).dwID = GID_PRESSANDTAP
        udtGestureConfig(0).dwBlock = GC_PRESSANDTAP
        ' Press-and-tap is turned off by the same single-entry pattern as the other disable subs.
        lReturn = SetGestureConfig(hwnd, 0, 1, udtGestureConfig(0), Len(udtGestureConfig(0)))
    End Sub

End Module
