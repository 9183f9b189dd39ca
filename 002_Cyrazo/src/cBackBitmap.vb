' Keeps one picture copied into an off-screen memory DC and paints it onto other device contexts,
' either repeated as tiles or placed once at one of nine alignments. Setting Filename or Picture
' first releases the previous DC and bitmap through pClearUp, then takes or loads the picture
' object, and pbGetBitmapIntoDC copies its pixels into a DIB section selected into m_lHdc and
' records its size. TileArea and DisplayBackground only read that DC, the bitmap size and the
' origin offsets, so a picture must be loaded before they can draw it.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility.VB6
Friend Class cBackBitmap
    ''' <summary>
    ''' Memory DC that holds the copied bitmap; zero means nothing is loaded, and pClearUp checks it
    ''' before releasing anything.
    ''' </summary>
    Private m_lHdc As Integer
    Private m_lHBmp As Integer
    ''' <summary>
    ''' Bitmap that was in m_lHdc before the DIB section was selected; pClearUp selects it back
    ''' before deleting the DIB section.
    ''' </summary>
    Private m_lHBmpOld As Integer
    Private m_lhPalOld As Integer
    Private m_pic As Object
    Private m_sFileName As String

    ''' <summary>
    ''' The origin offsets shift the tiling phase in TileArea and the drawn position in
    ''' DisplayBackground.
    ''' </summary>
    Private m_lXOriginOffset As Integer
    Private m_lYOriginOffset As Integer

    Private m_lBitmapW As Integer
    Private m_lBitmapH As Integer

    Private Const cTileErrorBase As Short = 5600

    Public ReadOnly Property PicturehDC() As Integer
        Get
            PicturehDC = m_lHdc
        End Get
    End Property

    Public Property XOriginOffset() As Integer
        Get
            XOriginOffset = m_lXOriginOffset
        End Get
        Set(ByVal Value As Integer)
            m_lXOriginOffset = Value
        End Set
    End Property

    Public Property YOriginOffset() As Integer
        Get
            YOriginOffset = m_lYOriginOffset
        End Get
        Set(ByVal Value As Integer)
            m_lYOriginOffset = Value
        End Set
    End Property

    Public ReadOnly Property BitmapWidth() As Integer
        Get
            BitmapWidth = m_lBitmapW
        End Get
    End Property

    Public ReadOnly Property BitmapHeight() As Integer
        Get
            BitmapHeight = m_lBitmapH
        End Get
    End Property

    Public Property Filename() As String
        Get
            Filename = m_sFileName
        End Get
        Set(ByVal Value As String)
            ' The picture is reloaded only when the name changes, and the name is stored only
            ' after a successful load, so a failed load leaves Filename empty with no DC held.
            If m_sFileName <> Value Then
                Call pClearUp()
                If pbLoadPicture(Value) Then
                    m_sFileName = Value
                End If
            End If
        End Set
    End Property

    Public Property Picture() As Object
        Get
            Picture = m_pic
        End Get
        Set(ByVal Value As Object)
            ' Assigning Nothing only releases the current DC and bitmap; a non-empty value is
            ' copied into a fresh DC.
            Call pClearUp()
            If Not (Value Is Nothing) Then
                If pbEnsurePicture() Then
                    m_pic = Value
                    If (Err.Number = 0) Then
                        Call pbGetBitmapIntoDC()
                    End If
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property Palette() As Object
        Get
            Palette = m_pic
        End Get
    End Property

    Private Sub pErr(ByRef lNumber As Integer, ByRef smsg As String)

    End Sub

    ''' <summary>
    ''' Makes sure m_pic holds an object, creating a 1 by 1 placeholder bitmap if needed; returns
    ''' False only when creating it raised an error.
    ''' </summary>
    Private Function pbEnsurePicture() As Boolean
        On Error Resume Next
        pbEnsurePicture = True
        If m_pic Is Nothing Then
            m_pic = ImageToIPictureDisp(New System.Drawing.Bitmap(1, 1))
            If Err.Number <> 0 Then
                pErr(3, "Unable to allocate memory for picture object.")
                pbEnsurePicture = False
            End If
        End If

    On Error GoTo 0
    End Function

    ''' <summary>
    ''' Under Resume Next, an error in any of the three steps leaves Err set, and the function keeps
    ''' its default result of False.
    ''' </summary>
    Private Function pbLoadPictureFromFile(ByRef sFile As String) As Boolean

        Dim img As Image
        On Error Resume Next
        img = Image.FromFile(sFile)
        m_pic = ImageToIPictureDisp(img)
        img.Dispose()

        If Err.Number <> 0 Then
            pErr(0, "Load Picture Failed: " & Err.Description)
        Else
            pbLoadPictureFromFile = True
        End If

    On Error GoTo 0
    End Function

    Private Function pbLoadPicture(ByRef sFile As String) As Boolean
        If pbEnsurePicture() Then
            If pbLoadPictureFromFile(sFile) Then
                pbLoadPicture = pbGetBitmapIntoDC()
            End If
        End If
    End Function

    ''' <summary>
    ''' Creates m_lHdc and a DIB section of the picture's size, then copies the pixels with BitBlt.
    ''' A second compatible DC holds the source bitmap only for that copy, and the screen DC
    ''' obtained here is released at the end on both paths.
    ''' </summary>
    Private Function pbGetBitmapIntoDC() As Boolean
        Dim hdcDesktop As Integer
        Dim hdcScreen As Integer
        Dim hdcOrig As Integer
        Dim hBmpOrig As Integer
        Dim hBmpOld As Integer
        Dim tBM As Win.BITMAP
        Dim lR As Integer
        Dim smsg As String

        hdcDesktop = GetDesktopWindow()
        hdcScreen = GetDC(hdcDesktop)

        m_lHdc = CreateCompatibleDC(hdcScreen)
        hdcOrig = CreateCompatibleDC(hdcScreen)

        If m_lHdc <> 0 Then
            hBmpOrig = m_pic.Handle
            GetObjectAPI(hBmpOrig, LenB(tBM), tBM)
            m_lBitmapW = tBM.bmWidth
            m_lBitmapH = tBM.bmHeight

            hBmpOld = SelectObject(hdcOrig, hBmpOrig)
            m_lHBmp = CreateDIBSectionBitmap(m_lHdc, m_lBitmapW, m_lBitmapH)
            m_lHBmpOld = SelectObject(m_lHdc, m_lHBmp)
            lR = BitBlt(m_lHdc, 0, 0, m_lBitmapW, m_lBitmapH, hdcOrig, 0, 0, SRCCOPY)

            hBmpOrig = SelectObject(hdcOrig, hBmpOld)
            lR = DeleteDC(hdcOrig)

            ' A nonzero previous selection means the DIB section went into the DC; a picture set
            ' without a file gets a placeholder name.
            If m_lHBmpOld <> 0 Then
                pbGetBitmapIntoDC = True
                If Len(m_sFileName) = 0 Then
                    m_sFileName = "PICTURE"
                End If
            Else
                pClearUp()
                pErr(2, "Unable to select bitmap into DC")
            End If
        Else
            pErr(1, "Unable to create compatible DC")
        End If
        lR = ReleaseDC(hdcDesktop, hdcScreen)
    End Function

    Private Sub pClearUp()
        Dim l As Integer
        m_sFileName = vbNullString
        If (m_lHdc <> 0) Then
            ' The original bitmap is selected back first because GDI does not delete a bitmap that
            ' is still selected into a DC.
            If m_lHBmpOld <> 0 Then
                Call SelectObject(m_lHdc, m_lHBmpOld)
            End If
            If m_lHBmp <> 0 Then
                Call DeleteObject(m_lHBmp)
            End If
            l = DeleteDC(m_lHdc)
            m_lHdc = 0
            m_lHBmp = 0
            m_lHBmpOld = 0
        End If
    End Sub

    ''' <summary>
    ''' Fills the rectangle with repeated copies of the bitmap, phased by the destination position
    ''' plus the origin offsets. Example: with a 100 by 50 bitmap, offsets of 0, x of 30 and Width
    ''' of 250, x1 is 30. The first column copies 70 pixels from source x 30 to 30 through 100, the
    ''' next copies a full 100 to 100 through 200, and the last is cut to 80 so it ends at 280. Rows
    ''' follow the same rule.
    ''' </summary>
    Public Function TileArea(ByRef hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Boolean
        On Error GoTo TileTrap
        Dim x1 As Integer
        Dim x2 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim xOrig As Integer
        Dim yOrig As Integer
        Dim lR As Integer
        Dim xPos As Integer
        Dim yPos As Integer

        ' When no picture is loaded the bitmap size is zero, so Mod raises a division error and
        ' control goes to TileTrap, which returns False.
        x1 = (x + m_lXOriginOffset) Mod m_lBitmapW
        y1 = (y + m_lYOriginOffset) Mod m_lBitmapH
        x2 = m_lBitmapW - x1
        y2 = m_lBitmapH - y1
        xOrig = x1
        yOrig = y1
        Dim dx, dy As Integer
        yPos = y
        dy = y2
        Do While yPos < y + Height
            If yPos + dy > (y + Height) Then
                dy = y + Height - yPos
            End If

            ' Each row restarts at the left edge with the partial first column, and later columns
            ' start at source x 0 with the full bitmap width.
            dx = x2
            xPos = x
            xOrig = x1
            Do While xPos < x + Width
                If (xPos + dx > (x + Width)) Then
                    dx = (x + Width) - xPos
                    If dx = 0 Then
                        dx = 4
                    End If
                End If
                lR = BitBlt(hdc, xPos, yPos, dx, dy, m_lHdc, xOrig, yOrig, SRCCOPY)
                xPos = xPos + dx
                xOrig = 0
                dx = m_lBitmapW
            Loop
            yPos = yPos + dy
            yOrig = 0
            dy = m_lBitmapH
        Loop
        TileArea = True
        Exit Function
TileTrap:
        Console.WriteLine(Err.Description)
    End Function

    ''' <summary>
    ''' Draws the whole bitmap once, unscaled, at a position chosen by Alignment. Values 0 to 2 are
    ''' top, 3 to 5 are vertical centre and 6 to 8 are bottom, and each group runs left, centre,
    ''' right. Example: X of 0, Width of 300, a bitmap width of 100 and Alignment 4 give X1 = 0 +
    ''' 150 - 50 = 100.
    ''' </summary>
    Public Function DisplayBackground(ByRef hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer, ByVal Alignment As Integer) As Boolean
        On Error GoTo drawerror

        Dim X1 As Integer
        Dim Y1 As Integer
        Dim x2 As Integer
        Dim y2 As Integer
        Dim lR As Integer
        ' This is not as efficient, but should be fine for the job
        Select Case Alignment
            Case 0       'Top/Left
                X1 = X + m_lXOriginOffset
                Y1 = Y + m_lYOriginOffset
            Case 1       'Center/Top
                ' Width / 2 is floating-point division, and assigning the result to the Integer X1
                ' rounds it to a whole pixel.
                X1 = X + m_lXOriginOffset + (Width / 2) - (m_lBitmapW / 2)
                Y1 = Y + m_lYOriginOffset
            Case 2       'Right/Top
                X1 = X + m_lXOriginOffset + Width - m_lBitmapW
                Y1 = Y + m_lYOriginOffset
            Case 3       'Left/Center
                X1 = X + m_lXOriginOffset
                Y1 = Y + m_lYOriginOffset + (Height / 2) - (m_lBitmapH / 2)
            Case 4       'Center/Center
                X1 = X + m_lXOriginOffset + (Width / 2) - (m_lBitmapW / 2)
                Y1 = Y + m_lYOriginOffset + (Height / 2) - (m_lBitmapH / 2)
            Case 5       'Right/Center
                X1 = X + m_lXOriginOffset + Width - m_lBitmapW
                Y1 = Y + m_lYOriginOffset + (Height / 2) - (m_lBitmapH / 2)
            Case 6       'Left/Bottom
                X1 = X + m_lXOriginOffset
                Y1 = Y + m_lYOriginOffset + Height - m_lBitmapH
            Case 7       'Center/Bottom
                X1 = X + m_lXOriginOffset + (Width / 2) - (m_lBitmapW / 2)
                Y1 = Y + m_lYOriginOffset + Height - m_lBitmapH
            Case 8       'Right/Bottom
                X1 = X + m_lXOriginOffset + Width - m_lBitmapW
                Y1 = Y + m_lYOriginOffset + Height - m_lBitmapH
        End Select
        x2 = m_lBitmapW
        y2 = m_lBitmapH
        lR = BitBlt(hDC, X1, Y1, x2, y2, m_lHdc, 0, 0, SRCCOPY)
        ' True is returned without checking the BitBlt result; an error in the position arithmetic
        ' returns False through drawerror.
        Return True
drawerror:
        Exit Function


    End Function
    ' This should really only be called by the background class.
    Private Sub Class_Terminate_Renamed()
        ' Frees the memory DC and DIB section held by this object.
        Call pClearUp()
    End Sub
End Class
