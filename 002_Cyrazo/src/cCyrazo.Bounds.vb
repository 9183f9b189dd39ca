' Saves and restores the control's designer properties, lays out its child surfaces on resize,
' shuts a drawing down, and reads or writes working directories and coordinate bounds. Almost
' every public member calls SetIndex first. It then acts only when fStart and Enabled are both
' True, otherwise returning the Boolean default False and leaving ByRef outputs untouched. There
' are three bound sets: the drawing bounds (xMin..zMax), the outer Avx bounds, and the zoom
' bounds, which are only read here. SetBoundsDrawing widens the Avx bounds when needed so that the
' new drawing range lies inside them.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Win32
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Drawing.Drawing2D
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Each value is passed with a default as its third argument, and in the property-bag
    ''' convention a value equal to its default is not stored. Colors go through
    ''' ColorTranslator.ToOle as OLE integers, so the reading side must convert them back with
    ''' FromOle. Under On Error Resume Next a failing write is skipped and the remaining properties
    ''' are still written.
    ''' </summary>
    Private Sub UserControl_WriteProperties(ByRef PropBag As Object)
        On Error Resume Next
        Call SetIndex()
        With PropBag
            .WriteProperty("ScrollBars", Me.ScrollBars, D_ScrollBars)
            .WriteProperty("Enabled", Me.Enabled, True)
            .WriteProperty("BackColor", System.Drawing.ColorTranslator.ToOle(Me.BackColor), D_BackColor)
            .WriteProperty("ForeColor", System.Drawing.ColorTranslator.ToOle(Me.ForeColor), &H0)

            'Other Properties
            .WriteProperty("AutoRedraw", Me.AutoRedraw, oPropC.Def_AutoRedraw)
            .WriteProperty("UndoRecorderOn", Me.UndoRecorderOn, D_UndoRecorderOn)
            .WriteProperty("PauseCyrazoEvents", Me.PauseCyrazoEvents, D_PauseCyrazoEvents)


            'Pen Properties
            .WriteProperty("PenColor", Me.PenColor, oPropC.Def_ColorPenIndex)
            .WriteProperty("PenWidth", Me.PenWidth, oPropC.Def_WidthPen)
            .WriteProperty("PenLayer", Me.PenLayer, oPropC.Def_LayerPen)
            .WriteProperty("PenLineStyle", Me.PenLineStyle, oPropC.Def_LineStyle)
            .WriteProperty("PenPointStyle", Me.PenPointStyle, oPropC.Def_PointStyle)
            .WriteProperty("Pen3DElevetion", Me.Pen3DElevetion, oPropC.Def_Elevation3D)
            .WriteProperty("Pen3DHeight", Me.Pen3DHeight, oPropC.Def_Height3D)
            .WriteProperty("PenFontNumber", Me.PenFontNumber, oPropC.Def_FontNumber)
            .WriteProperty("PenFontScale", Me.PenFontScale, oPropC.Def_TextScale)
            .WriteProperty("PenLineStyleScale", Me.PenLineStyleScale, oPropC.Def_LineStyleScale)
            .WriteProperty("PenPointRadius", Me.PenPointRadius, oPropC.Def_PointRadius)


            'Text Fonts
            .WriteProperty("Language", Me.Language, oPropC.Def_Language)
            .WriteProperty("FontName", Me.FontName, oPropC.Def_FontName)
            .WriteProperty("FontBold", Me.FontBold, oPropC.Def_FontBold)
            .WriteProperty("FontItalic", Me.FontItalic, oPropC.Def_FontItalic)
            .WriteProperty("FontStrikethrough", Me.FontStrikethrough, oPropC.Def_FontStrikethrough)
            .WriteProperty("FontUnderline", Me.FontUnderline, oPropC.Def_FontUnderline)
            .WriteProperty("FontCharset", Me.FontCharset, oPropC.Def_FontCharset)
            .WriteProperty("FontSize", Me.FontSize, oPropC.Def_FontSize)

            .WriteProperty("BorderStyle", Me.BorderStyle, 0)
            .WriteProperty("LockEdit", Me.LockEdit, False)
            .WriteProperty("UserSerialNumber", Me.UserSerialNumber, prgGlobals.D_DemoMSG)
            ' UserName is written with no default, so it is stored whatever its value.
            .WriteProperty("UserName", Me.UserName)
        End With
    End Sub

    ''' <summary>
    ''' Runs for a fresh control: InitControl comes before any property setter.
    ''' oPropC.InitProperties is called before the Def_ values are read from oPropC.
    ''' </summary>
    Private Sub UserControl_InitProperties()
        On Error Resume Next
        Call SetIndex()
        Call InitControl()
        Me.ScrollBars = D_ScrollBars
        Me.Enabled = True
        Me.BackColor = System.Drawing.ColorTranslator.FromOle(D_BackColor)
        Me.ForeColor = System.Drawing.ColorTranslator.FromOle(&H0)

        oPropC.InitProperties()

        Me.AutoRedraw = oPropC.Def_AutoRedraw
        Me.UndoRecorderOn = D_UndoRecorderOn
        Me.PauseCyrazoEvents = D_PauseCyrazoEvents

        'Pen Properties
        Me.PenColor = oPropC.Def_ColorPenIndex
        Me.PenWidth = oPropC.Def_WidthPen
        Me.PenLineStyle = oPropC.Def_LineStyle
        Me.PenLayer = oPropC.Def_LayerPen
        Me.PenPointStyle = oPropC.Def_PointStyle
        Me.Pen3DElevetion = oPropC.Def_Elevation3D
        Me.Pen3DHeight = oPropC.Def_Height3D
        Me.PenFontNumber = oPropC.Def_FontNumber
        Me.PenFontScale = oPropC.Def_TextScale

        Me.Language = oPropC.Def_Language
        Me.FontName = oPropC.Def_FontName
        Me.FontBold = oPropC.Def_FontBold
        Me.FontItalic = oPropC.Def_FontItalic
        Me.FontStrikethrough = oPropC.Def_FontStrikethrough
        Me.FontUnderline = oPropC.Def_FontUnderline
        Me.FontCharset = oPropC.Def_FontCharset
        Me.FontSize = oPropC.Def_FontSize
    End Sub

    ''' <summary>
    ''' A zero avIndex triggers UserControl_Initialize here, before SetIndex and the layout.
    ''' </summary>
    Private Sub cCyrazo_Resize(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        On Error Resume Next
        If avIndex = 0 Then Call UserControl_Initialize()
        Call SetIndex()

        oCyrazoC.Top = 0
        oCyrazoC.Left = 0
        oCyrazoC.Width = Me.Width
        oCyrazoC.Height = Me.Height
        ' The logical scale comes from rScaleWidth/rScaleHeight rather than the pixel size, so
        ' resizing changes the viewport without changing drawing units.
        oCyrazoC.ScaleWidth = rScaleWidth
        oCyrazoC.ScaleHeight = rScaleHeight

        ' Pic_Temp is placed one unit past the bottom-right edge, outside the visible area.
        ' ScrollsRect is anchored to the bottom-right corner.
        Pic_Temp.Top = Me.Height + 1
        Pic_Temp.Left = Me.Width + 1
        ScrollsRect.Top = Me.Height - ScrollsRect.Height
        ScrollsRect.Left = Me.Width - ScrollsRect.Width
        ' PicTemp stays on screen only while magnification is on.
        If oDimC.MagnifyOn = False Then PicTemp.Left = Me.Width + 200

        Call ResizeScrollbars()

        ' Layout and scrollbar sizing always happen, but without a started drawing nothing is
        ' redrawn and OnResize is not raised.
        If fStart = False Then Exit Sub

        ' Both scroll refresh flags are set so that SetScrollPositions at the end recomputes both
        ' bars for the new size.
        Me.RefrVScroll = True
        Me.RefrHScroll = True
        Me.fScrollAll = False

        If fStart = True Then
            Call ExecCommand(Cyrazo.CyrazoCommand.Resize_c)
            Call RefreshPicControlPicture(oDimC.PicControlIndex)
            ' Hosts get no OnResize while PauseCyrazoEvents is set.
            If Not PauseCyrazoEvents Then RaiseEvent OnResize(Me, e)
        Else
            Call oCyrazoC.ClearScreen()
        End If
        Call SetScrollPositions()
        Call SetMousePointer()

    End Sub


    Public Sub EndCyrazo()
        Call SetIndex()

        ' Timer1 is stopped before anything else is torn down.
        Timer1.Enabled() = False

        If fStart = True Then
            ' Magnification is ended, zoom files erased and printing aborted before the Exit
            ' command is executed.
            If oDimC.MagnifyOn = True Then Call EndMagnify()
            Call EraseZoomFiles()
            Call oCyrazoC.AbortPrinting()
            Call ExecCommand(CyrazoCommand.Exit_c)
            ' For a temporary file, IsChanged is cleared first, and the lock file is closed before
            ' its directory is deleted.
            If oDimC.FileIsTemporary Then
                Me.IsChanged = False
                Call oModCyrazoC.CloseTempLockFile()
                Call oModCyrazoC.KillTempFileDirectory()
            End If
        End If
        ' This reset runs even when no drawing was started, so calling EndCyrazo twice only
        ' clears the state again.
        oCyrazoC.filename = vbNullString
        fStart = False
        fMouseIn = False
        Me.RefrVScroll = True
        Me.RefrHScroll = True
        Me.fScrollAll = False
        Call SetScrollPositions()
    End Sub


    ''' <summary>
    ''' A zero-length argument leaves the stored directory as it is, because Len returns 0 and that
    ''' converts to False. The arguments are ByRef but are never changed.
    ''' </summary>
    Public Sub DirsSet(ByRef sDirOpt As String, ByRef sDirData As String, ByRef sDirLib As String, ByRef sDirCom As String)
        Call SetIndex()
        If Len(sDirOpt) Then oDimC.sDirOpt = sDirOpt
        If Len(sDirData) Then oDimC.sDataDir = sDirData
        If Len(sDirLib) Then oDimC.sLibDir = sDirLib
        If Len(sDirCom) Then oDimC.sComDir = sDirCom
    End Sub

    ''' <summary>
    ''' Returns all four directories through the ByRef arguments, including values DirsSet left
    ''' untouched.
    ''' </summary>
    Public Sub DirsGet(ByRef sDirOpt As String, ByRef sDirData As String, ByRef sDirLib As String, ByRef sDirCom As String)
        Call SetIndex()
        sDirOpt = oDimC.sDirOpt
        sDirData = oDimC.sDataDir
        sDirLib = oDimC.sLibDir
        sDirCom = oDimC.sComDir
    End Sub

    ''' <summary>
    ''' When no drawing is started or the control is disabled, this does nothing and reports
    ''' nothing.
    ''' </summary>
    Public Sub CalcBoundsDrawing()
        Call SetIndex()
        If Me.fStart = True AndAlso Me.Enabled = True Then Call oCyrazoC.BoundsDrawing_Calc()
    End Sub


    Public Function GetBoundsSelectedItems(ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Call SetIndex()
        ' When the guard fails, the function returns False and the outputs keep the caller's
        ' values.
        If Me.fStart = True AndAlso Me.Enabled = True Then GetBoundsSelectedItems = oCyrazoC.BoundsSelectedItems_Get(xMin, yMin, zMin, xMax, yMax, zMax)
    End Function

    Public Function SetBoundsStretch(ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single) As Boolean
        Call SetIndex()
        If Me.fStart = True AndAlso Me.Enabled = True Then
            ' A zero-width or zero-height range is rejected with False. For example, xMin = xMax =
            ' 5 never reaches BoundsStretch_Set. The z values are not checked.
            If xMin = xMax Or yMin = yMax Then Exit Function
            Call oCyrazoC.BoundsStretch_Set(xMin, yMin, xMax, yMax)
            SetBoundsStretch = True
        End If
    End Function

    Public Function GetBoundsDrawing(ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Call SetIndex()
        If Me.fStart = True AndAlso Me.Enabled = True Then
            xMin = oCyrazoC.xMin
            yMin = oCyrazoC.yMin
            zMin = oCyrazoC.zMin
            xMax = oCyrazoC.xMax
            yMax = oCyrazoC.yMax
            zMax = oCyrazoC.zMax
            GetBoundsDrawing = True
        End If
    End Function

    ''' <summary>
    ''' Sets the drawing bounds and first widens the Avx bounds wherever the new range falls outside
    ''' them. With Avx x 0..100 and y 0..100, a new x range of -10..50 lowers only xMinC to -10, so
    ''' SetBoundsCyrazo receives (-10, 0, zMinC, 100, 100, zMaxC). The z bounds are never compared
    ''' and pass through unchanged.
    ''' </summary>
    Public Function SetBoundsDrawing(ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Call SetIndex()
        If Me.fStart = True AndAlso Me.Enabled = True Then
            If xMin = xMax Or yMin = yMax Then Exit Function

            Dim fChanged As Boolean
            Dim xMinC As Single
            Dim yMinC As Single
            Dim xMaxC As Single
            Dim yMaxC As Single
            Dim zMinC As Single
            Dim zMaxC As Single
            Call EraseZoomFiles()
            ' This call cannot fail the guard, since fStart and Enabled were just checked, so the
            ' C variables always receive the current Avx bounds.
            Call GetBoundsCyrazo(xMinC, yMinC, zMinC, xMaxC, yMaxC, zMaxC)
            ' In a single-line If, both statements after Then belong to the condition, so fChanged
            ' is set only when that bound actually moves outward.
            If xMin < xMinC Then xMinC = xMin : fChanged = True
            If yMin < yMinC Then yMinC = yMin : fChanged = True
            If xMax > xMaxC Then xMaxC = xMax : fChanged = True
            If yMax > yMaxC Then yMaxC = yMax : fChanged = True

            ' SetBoundsCyrazo is called only when some bound moved, so an unchanged Avx range
            ' skips its rescroll and full redraw.
            If fChanged = True Then Call SetBoundsCyrazo(xMinC, yMinC, zMinC, xMaxC, yMaxC, zMaxC)
            ' The drawing bounds are stored exactly as given, including z, even when the Avx
            ' bounds did not change.
            oCyrazoC.xMin = xMin
            oCyrazoC.yMin = yMin
            oCyrazoC.zMin = zMin
            oCyrazoC.xMax = xMax
            oCyrazoC.yMax = yMax
            oCyrazoC.zMax = zMax
            SetBoundsDrawing = True
        End If
    End Function

    Public Function GetBoundsCyrazo(ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Call SetIndex()
        If Me.fStart = True AndAlso Me.Enabled = True Then
            ' These Avx fields are the outer range that SetBoundsDrawing keeps its drawing bounds
            ' inside.
            xMin = oCyrazoC.xMinAvx
            yMin = oCyrazoC.yMinAvx
            zMin = oCyrazoC.zMinAvx
            xMax = oCyrazoC.xMaxAvx
            yMax = oCyrazoC.yMaxAvx
            zMax = oCyrazoC.zMaxAvx
            GetBoundsCyrazo = True
        End If
    End Function

    Public Function SetBoundsCyrazo(ByRef xMin As Single, ByRef yMin As Single, ByRef zMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef zMax As Single) As Boolean
        Call SetIndex()
        If Me.fStart = True AndAlso Me.Enabled = True Then
            If xMin = xMax Or yMin = yMax Then Exit Function
            Call EraseZoomFiles()
            ' fNotNormalizeZoom is raised only while the six Avx values are assigned. It is
            ' lowered again before NormalizeZoomRange is called once with the final x and y range.
            oDimC.fNotNormalizeZoom = True
            oCyrazoC.xMinAvx = xMin
            oCyrazoC.yMinAvx = yMin
            oCyrazoC.zMinAvx = zMin
            oCyrazoC.xMaxAvx = xMax
            oCyrazoC.yMaxAvx = yMax
            oCyrazoC.zMaxAvx = zMax
            oDimC.fNotNormalizeZoom = False

            Call oModSxdC.NormalizeZoomRange(xMin, yMin, xMax, yMax)

            ' Setting All_c and fScrollAll makes the following SetScrollPositions work across the
            ' whole new range.
            Command = CyrazoCommand.All_c
            Me.fScrollAll = True
            Call SetScrollPositions()

            SetBoundsCyrazo = True
        End If
    End Function


    ''' <summary>
    ''' The zoom window is two-dimensional and has no z bounds. Outputs are filled only while a
    ''' drawing is started and the control is enabled.
    ''' </summary>
    Public Function GetBoundsZoom(ByRef zxMin As Single, ByRef zyMin As Single, ByRef zxMax As Single, ByRef zyMax As Single) As Boolean
        Call SetIndex()
        If Me.fStart = True AndAlso Me.Enabled = True Then
            zxMin = oCyrazoC.xMinZoom
            zyMin = oCyrazoC.yMinZoom
            zxMax = oCyrazoC.xMaxZoom
            zyMax = oCyrazoC.yMaxZoom
            GetBoundsZoom = True
        End If
    End Function

End Class
