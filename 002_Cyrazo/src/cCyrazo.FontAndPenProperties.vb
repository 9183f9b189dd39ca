' Exposes the drawing control's font, pen, border, scroll-bar, colour, file and command settings
' as properties, and most setters call SetIndex before forwarding to the shared objects oPropC,
' oCyrazoC, oDimC and oModSxdC. Font setters record the flag in oPropC and then replace Me.Font
' with a changed copy. The Command setter is the main dispatcher: it closes any freehand polyline,
' updates selection, snap and magnify state, and either handles the command itself or passes it to
' ExecCommand and SetEventsNear. The filename setter also starts the control when a file is first
' assigned. BreakPolyline cuts a polyline at two points into at most two new items and deletes the
' original.
Option Strict Off
Option Explicit On 

Imports System.Xml
Imports Microsoft.VisualBasic.Compatibility
Imports Cyrazo.avMath.cCyrazoMath

Partial Public Class cCyrazo
        Inherits System.Windows.Forms.UserControl

#Region "Dim Declarations"


#End Region


#Region "Font Properties"
    ''' <summary>
    ''' The getter reads the flag back from Me.Font, not from oPropC. The setter writes both: first
    ''' the stored flag in oPropC, then a new Font object built from the current one with only the
    ''' underline changed.
    ''' </summary>
    Public Property FontUnderline() As Boolean
        Get
            FontUnderline = Me.Font.Underline
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oPropC.FontUnderline = Value
            Me.Font = VB6.FontChangeUnderline(Me.Font, Value)
        End Set
    End Property


    ''' <summary>
    ''' Same pattern as FontUnderline. The .NET Font calls this flag Strikeout, so the getter reads
    ''' Me.Font.Strikeout.
    ''' </summary>
    Public Property FontStrikethrough() As Boolean
        Get
            FontStrikethrough = Me.Font.Strikeout
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oPropC.FontStrikethrough = Value
            Me.Font = VB6.FontChangeStrikeout(Me.Font, Value)
        End Set
    End Property


    Public Property FontItalic() As Boolean
        Get
            FontItalic = Me.Font.Italic
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oPropC.FontItalic = Value
            Me.Font = VB6.FontChangeItalic(Me.Font, Value)
        End Set
    End Property


    Public Property FontBold() As Boolean
        Get
            FontBold = Me.Font.Bold
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oPropC.FontBold = Value
            Me.Font = VB6.FontChangeBold(Me.Font, Value)
        End Set
    End Property


    ''' <summary>
    ''' Unlike the style setters, a charset change also calls KillAllFastMem and then forces a
    ''' redraw.
    ''' </summary>
    Public Property FontCharset() As Integer
        Get
            FontCharset = Me.Font.GdiCharSet
        End Get
        Set(ByVal Value As Integer)
            SetIndex()
            oPropC.FontCharset = Value
            ' CByte raises an OverflowException for values outside 0 to 255, so such a value stops
            ' the setter after oPropC.FontCharset has already been stored.
            Me.Font = VB6.FontChangeGdiCharSet(Me.Font, CByte(Value))
            ' KillAllFastMem runs before the redraw, so the redraw cannot reuse whatever that call
            ' discards.
            oModSxd2C.KillAllFastMem()
            ExecCommand(CyrazoCommand.Redraw_c)
        End Set
    End Property


    ''' <summary>
    ''' SizeInPoints is a Single, and assigning it to this Integer property rounds it, so a
    ''' 9.75-point font reads back as 10.
    ''' </summary>
    Public Property FontSize() As Integer
        Get
            FontSize = Me.Font.SizeInPoints
        End Get
        Set(ByVal Value As Integer)
            SetIndex()
            ' Zero or a negative size falls back to the default. For example, setting -3 stores
            ' Def_FontSize in oPropC and applies it to Me.Font.
            If Value <= 0 Then
                Value = oPropC.Def_FontSize
            End If
            oPropC.FontSize = Value
            Me.Font = VB6.FontChangeSize(Me.Font, CSng(Value))
        End Set
    End Property
#End Region

#Region "Border Style Properties"
    ''' <summary>
    ''' Shadows the base BorderStyle with an Integer and hides it from the designer. Only None (0)
    ''' and FixedSingle (1) are kept. Any other value, including Fixed3D (2), becomes 0, which is
    ''' None.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Shadows Property BorderStyle() As Integer
        Get
            BorderStyle = MyBase.BorderStyle
        End Get
        Set(ByVal Value As Integer)
            If Value <> System.Windows.Forms.BorderStyle.None And Value <> System.Windows.Forms.BorderStyle.FixedSingle Then
                Value = 0
            End If
            MyBase.BorderStyle = Value
        End Set
    End Property

#End Region

#Region "Pen Properties"
    ''' <summary>
    ''' The pen properties are hidden from the designer. Their getters read oPropC directly, and
    ''' their setters go through SetCyrazoProperty, so values are stored there and not in fields of
    ''' this class.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property PenColor() As Short 'oPropC.ColorPenIndex
        Get
            PenColor = oPropC.ColorPenIndex
        End Get
        Set(ByVal Value As Short)
            ' Every pen setter stores its value through SetCyrazoProperty and then calls
            ' RefreshPenProperties, in that order.
            SetCyrazoProperty(CyrazoProp.ColorPenIndex_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PenWidth() As Short 'oPropC.WidthPen
        Get
            PenWidth = oPropC.WidthPen
        End Get
        Set(ByVal Value As Short)
            SetCyrazoProperty(CyrazoProp.WidthPen_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PenLayer() As Short 'oPropC.LayerPen
        Get
            PenLayer = oPropC.LayerPen
        End Get
        Set(ByVal Value As Short)
            SetCyrazoProperty(CyrazoProp.LayerPen_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PenLineStyle() As Short 'oPropC.LineStyle
        Get
            PenLineStyle = oPropC.LineStyle
        End Get
        Set(ByVal Value As Short)
            SetCyrazoProperty(CyrazoProp.LineStyle_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PenPointStyle() As Short
        Get
            PenPointStyle = oPropC.PointStyle
        End Get
        Set(ByVal Value As Short)
            SetCyrazoProperty(CyrazoProp.PointStyle_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property Pen3DElevetion() As Single 'oPropC.Elevation3D
        Get
            Pen3DElevetion = oPropC.Elevation3D
        End Get
        Set(ByVal Value As Single)
            SetCyrazoProperty(CyrazoProp.Elevation3D_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property Pen3DHeight() As Single 'oPropC.Height3D
        Get
            Pen3DHeight = oPropC.Height3D
        End Get
        Set(ByVal Value As Single)
            SetCyrazoProperty(CyrazoProp.Height3D_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PenFontNumber() As Short 'oPropC.FontNumber
        Get
            PenFontNumber = oPropC.FontNumber
        End Get
        Set(ByVal Value As Short)
            SetCyrazoProperty(CyrazoProp.FontNumber_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PenPointRadius() As Single 'oPropC.PointRadius
        Get
            PenPointRadius = oPropC.PointRadius
        End Get
        Set(ByVal Value As Single)
            SetCyrazoProperty(CyrazoProp.PointRadius_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property
    ''' <summary>
    ''' This is the only pen setter that also forces a full redraw, after RefreshPenProperties.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property PenLineStyleScale() As Single 'oPropC.LineStyleScale
        Get
            PenLineStyleScale = oPropC.LineStyleScale
        End Get
        Set(ByVal Value As Single)
            SetCyrazoProperty(CyrazoProp.LineStyleScale_p, Value)
            oModSxdC.RefreshPenProperties()
            ExecCommand(CyrazoCommand.Redraw_c)
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PenFontScale() As Single 'oPropC.TextScale
        Get
            PenFontScale = oPropC.TextScale
        End Get
        Set(ByVal Value As Single)
            SetCyrazoProperty(CyrazoProp.TextScale_p, Value)
            oModSxdC.RefreshPenProperties()
        End Set
    End Property

    ''' <summary>
    ''' Choosing Greek sets XMLencoding to ISO-8859-7. Other languages leave XMLencoding as it is,
    ''' so switching away from Greek keeps the Greek encoding.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property Language() As CyrazoLanguage
        Get
            Language = oPropC.Language
        End Get
        Set(ByVal Value As CyrazoLanguage)
            SetIndex()
            oPropC.Language = Value
            If Value = CyrazoLanguage.Greek Then
                oPropC.XMLencoding = "ISO-8859-7"
            End If
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property UserName() As String
        Get
            Dim SN As String, UN As String
            ' A successful GetCyrazoSN overwrites the stored value. A value that was set is
            ' returned only while that lookup fails.
            If GetCyrazoSN(SN, UN) Then
                m_UserName = UN
            End If
            UserName = m_UserName
        End Get
        Set(ByVal Value As String)
            m_UserName = Value
        End Set
    End Property
    ''' <summary>
    ''' Same pattern as UserName: the serial number from GetCyrazoSN replaces the stored value
    ''' whenever that call succeeds.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property UserSerialNumber() As String
        Get
            Dim SN As String, UN As String
            If GetCyrazoSN(SN, UN) Then
                m_UserSerialNumber = SN
            End If
            UserSerialNumber = m_UserSerialNumber
        End Get
        Set(ByVal Value As String)
            m_UserSerialNumber = Value
        End Set
    End Property

#End Region


#Region "ScrollBars Properties"
    ''' <summary>
    ''' SetScrollBars runs only when the value actually changes. Assigning the current value does
    ''' nothing beyond SetIndex.
    ''' </summary>
    Public Property ScrollBars() As CyrazoScrollBarsStatus
        Get
            ScrollBars = m_ScrollBars
        End Get
        Set(ByVal Value As CyrazoScrollBarsStatus)
            SetIndex()
            If Me.m_ScrollBars <> Value Then
                m_ScrollBars = Value
                SetScrollBars()

            End If
        End Set
    End Property

#End Region

#Region "Enabled, LockEdit Properties"
    ''' <summary>
    ''' The setter writes oCyrazoC without the Nothing check that the getter makes, so it requires
    ''' oCyrazoC to exist.
    ''' </summary>
    Public Overloads Property Enabled() As Boolean
        Get
            ' Before oCyrazoC exists the control reports itself as enabled.
            If oCyrazoC Is Nothing Then
                Enabled = True
            Else
                Enabled = oCyrazoC.Enabled
            End If
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oCyrazoC.Enabled = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The flag is only stored in m_LockEdit.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property LockEdit() As Boolean
        Get
            LockEdit = m_LockEdit
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            m_LockEdit = Value
        End Set
    End Property
    ''' <summary>
    ''' Before oCyrazoC exists the getter reports None_c, and afterwards it reports the command held
    ''' by oCyrazoC.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property Command() As CyrazoCommand
        Get
            If oCyrazoC Is Nothing Then Command = CyrazoCommand.None_c Else Command = oCyrazoC.Command
        End Get
        Set(ByVal Value As CyrazoCommand)

            ' These arrays are used only by the Break_c branch.
            Dim hItem As Integer(), AxVertices() As Single, AyVertices() As Single, AzVertices() As Single

            SetIndex()

            ' Until a file has started the control (fStart), a command does nothing beyond
            ' SetIndex.
            If Not fStart Then Exit Property

            'Κρύβει το Γραφικό CyrazoControl
            HideCyrazoControl()

            ' Every command that gets this far first closes an open freehand polyline, including
            ' Exit_c and Magnify_c.
            oModSxdC.CloseFreeHandPolyline()

            ' fScrollAll is True only after All_c and False after any other command, but it is
            ' left unchanged while the control is disabled.
            If Enabled Then
                If Value = CyrazoCommand.All_c Then
                    fScrollAll = True
                Else
                    fScrollAll = False
                End If
            End If

            ' Cancel_c also resets MovingMouseButton. Both Cancel_c and Unselect_c clear the
            ' region borders, but only Cancel_c hides Shape1 and the auto object-snap marker.
            If Value = CyrazoCommand.Cancel_c Then
                oPropC.MovingMouseButton = 0
            End If

            If Value = CyrazoCommand.Cancel_c Or Value = CyrazoCommand.Unselect_c Then
                oDimC.RegionHasBorders = False
                If Value = CyrazoCommand.Cancel_c Then
                    Shape1.Visible = False
                    oPropC.oAutoOSnap.AutoOSnapVisible = False
                End If
            End If


            ' Undo and Redo first return the view to the all-zoom position, unless it is already
            ' there.
            If (Value = CyrazoCommand.Undo_c Or Value = CyrazoCommand.Redo_c) Then
                If Not oBmpScreenC.IsAllZoom Then
                    oModSxdC.ResetAllZoomPos()
                End If
            End If

            ' Exit_c, Break_c and Magnify_c are handled here and leave the property, so they skip
            ' the magnify check and the general ExecCommand path below.
            Select Case Value
                Case CyrazoCommand.Exit_c
                    EndCyrazo()
                    Exit Property

                    '**********************************************************************************************
                    'ΜΟΝΟ ΓΙΑ ΣΠΑΣΙΜΟ ΠΟΛΥΓΩΝΙΚΗΣ ΓΡΑΜΜΗΣ ΜΕΣΩ ΣΤΟΙΧΕΙΟΥ
                    '**********************************************************************************************
                Case CyrazoCommand.Break_c

                    If Enabled Then
                        ' Break_c acts only when exactly one item is selected;
                        ' GetSelectedHandlesArr returns the count and puts the handle at index 1.
                        If GetSelectedHandlesArr(hItem) = 1 Then
                            'Αν η Επιλεγμένη Οντότητα είναι Πολύγωνο
                            If ItemType(hItem(1)) = CyrazoItemType.Polyline_i Then
                                'Δήλωση Μεταβλητής Πίνακα 
                                ReDim AxVertices(0)
                                ' The three arrays are given upper bound 0 before they go to
                                ' SelectPoints, together with the "@_Break_c" label.
                                ReDim AyVertices(0)
                                ReDim AzVertices(0)
                                'Αποθήκευση Για Λόγους Ταχύτητας
                                SelectPoints("@_Break_c" & LibMath.Chr(0), 2, AxVertices, AyVertices, AzVertices)
                                'Ενεργοποίηση Αποθηκευμένης Εντολής Σε Νέα Τρέχουσα
                                Value = CyrazoCommand.Nearest_c
                                ' For a polyline the command actually executed is Nearest_c, not
                                ' Break_c. Value is reassigned, so the later SetEventsNear call
                                ' runs with Nearest_c active. Any other selected item runs Break_c
                                ' itself.
                                ExecCommand(Value)
                                'ΜΟΝΟ ΓΙΑ ΣΠΑΣΙΜΟ ΠΟΛΥΓΩΝΙΚΗΣ ΓΡΑΜΜΗΣ
                                SetEventsNear()
                            Else
                                'Αν η Επιλεγμένη Οντότητα ΔΕΝ είναι Πολύγωνο
                                'Εκκίνηση Εντολής
                                ExecCommand(Value)
                                'ΜΟΝΟ ΓΙΑ ΣΠΑΣΙΜΟ ΠΟΛΥΓΩΝΙΚΗΣ ΓΡΑΜΜΗΣ
                                SetEventsNear()
                            End If
                        End If
                    End If
                    ' Break_c always leaves here, whether or not something was selected or the
                    ' control is enabled.
                    Exit Property

                Case CyrazoCommand.Magnify_c
                    StartMagnify()
                    Exit Property

            End Select

            ' Any command other than SnapToStep_c, D3DDistance_c and Resize_c ends magnify mode
            ' before it runs. Those three keep the magnifier open.
            If oDimC.MagnifyOn = True Then
                If Value <> CyrazoCommand.SnapToStep_c And Value <> CyrazoCommand.D3DDistance_c And Value <> CyrazoCommand.Resize_c Then
                    EndMagnify()
                End If
            End If

            ' This is the general path for every command not handled in the Select Case. A
            ' disabled control still gets the preparatory steps above but does not execute the
            ' command.
            If Enabled Then
                'ΕΚΤΕΛΕΣΗ ΕΝΤΟΛΗΣ----------------------------------
                ExecCommand(Value)
                'ΤΕΛΟΣ----------------------------------------------

                'ΜΟΝΟ ΓΙΑ ΣΠΑΣΙΜΟ   ΓΡΑΜΜΕΣ ΠΟΥ ΣΠΑΣΤΗΚΑΝ ΜΕ ΜΠΥΡΟ 
                'ΜΕΤΑ ΕΙΣΑΓΩΓΗ ΑΞΟΝΑ ΤΟΜΗΣ ΓΙΑ ΣΠΑΣΙΜΟ ΠΟΛΥΓΩΝΙΚΗΣ
                'ΜΕ ΜΠΥΡΟ
                SetEventsNear()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Splits polyline h at two points, given as indexes 1 and 2 of ax1, ay1 and az1. Each point is
    ''' matched to a segment. The first piece keeps vertices 1 to SegIndex(1) and ends at point 1.
    ''' The second starts at point 2 and keeps vertices SegIndex(2)+1 to nVert. For example, with 5
    ''' vertices, point 1 on segment 2 and point 2 on segment 4, the pieces are (v1, v2, p1), which
    ''' becomes a polyline, and (p2, v5), which becomes a line. The function returns True only if
    ''' the original is deleted.
    ''' </summary>
    Private Function BreakPolyline(ByVal h As Integer, ByVal ax1() As Single, ByVal ay1() As Single, ByVal az1() As Single) As Boolean
        Dim hItem(1) As Integer
        ' With On Error Resume Next any failing call is skipped and execution continues. The
        ' result stays False unless the delete step at the end is reached.
        On Error Resume Next
        hItem(1) = h
        Dim ItemTypes() As CyrazoItemType
        Dim ItemStrings() As Object, ItemVertices() As Object
        Dim Vertices() As Single, Xv() As Single, Yv() As Single, Zv() As Single
        Dim X1() As Single, Y1() As Single, Z1() As Single
        Dim X2() As Single, Y2() As Single, Z2() As Single
        Dim nVert As Integer, i As Integer
        ' SegIndex and PtDist use indexes 1 and 2 only. A SegIndex of 0 means no segment was found
        ' for that point.
        Dim SegIndex(2) As Integer
        Dim iPt As Integer
        Dim xA As Single, yA As Single, zA As Single, xB As Single, yB As Single, zB As Single
        Dim OnLine As Single
        Dim nNew As Integer
        Dim PtDist(2) As Single
        Dim sAttr() As String
        Dim AttrTypes() As CyrazoItemType
        Dim PenColors() As Short, PenWidths() As Short, PenLayers() As Short, PenStyles() As Short
        Dim Elevations() As Single, Heights() As Single
        Dim la As Single, lb As Single, lc As Single
        Dim LineDist As Single
        Dim Reverse As Boolean

        If GetProperties(hItem, ItemTypes, ItemStrings, ItemVertices) Then
            If ItemTypes(1) = CyrazoItemType.Polyline_i Then
                Vertices = ItemVertices(1)
                If Not GetCyrazoPolyLineVerticesX(Vertices, Xv, Yv, Zv) Then
                    Exit Function
                End If
                oMathC.IsSamePoint(Xv(1), Yv(1), Xv(UboundSngX(Xv)), Yv(UboundSngX(Yv)))
                GetAttributes(hItem, AttrTypes, PenColors, PenWidths, PenLayers, PenStyles, Elevations, Heights)
                iPt = 0
                sAttr = ItemStrings(1)
                nVert = UboundSngX(Xv)
                ' For each point the segments are scanned in order, and Exit For keeps the first
                ' one that qualifies. A point that sits on a shared vertex is therefore assigned
                ' to the earlier segment.
                For iPt = 1 To 2
                    For i = 1 To nVert - 1
                        xA = Xv(i)
                        yA = Yv(i)
                        zA = Zv(i)
                        xB = Xv(i + 1)
                        yB = Yv(i + 1)
                        zB = Zv(i + 1)
                        OnLine = 0
                        ' A segment qualifies only if CheckPointOnLine sets OnLine to 1 and the
                        ' absolute value of la*x + lb*y + lc, after strogS, is at most 2.
                        oMathC.CheckPointOnLine(xA, yA, xB, yB, ax1(iPt), ay1(iPt), OnLine)
                        If OnLine = 1 Then
                            oMathC.LineEquation(xA, yA, xB, yB, la, lb, lc)
                            LineDist = la * ax1(iPt) + lb * ay1(iPt) + lc
                            LineDist = Math.Abs(LineDist)
                            strogS(LineDist)
                            If LineDist <= 2 Then
                                SegIndex(iPt) = i
                                ' PtDist keeps the distance from the start of the matched segment
                                ' to the point. It orders two points that fall on the same
                                ' segment.
                                oMathC.Distance(xA, yA, ax1(iPt), ay1(iPt), PtDist(iPt))
                                Exit For
                            End If
                        End If
                    Next i
                Next iPt

                ' The polyline is split only when both points matched a segment. Otherwise nothing
                ' is added or deleted and the result is False.
                If SegIndex(2) <> 0 And SegIndex(1) <> 0 Then
                    Reverse = False
                    ' The points are swapped when point 2 lies on an earlier segment, or on the
                    ' same segment but closer to its start. For example, both on segment 3 with
                    ' PtDist 5 and 2 gives Reverse = True. Elements of an array passed ByVal are
                    ' still shared with the caller, so the caller's ax1, ay1 and az1 are reordered
                    ' too.
                    If SegIndex(2) < SegIndex(1) Then
                        Reverse = True
                    ElseIf SegIndex(2) = SegIndex(1) Then
                        If PtDist(2) < PtDist(1) Then
                            Reverse = True
                        End If
                    End If

                    If Reverse Then
                        Swap(SegIndex(2), SegIndex(1))
                        Swap(ax1(2), ax1(1))
                        Swap(ay1(2), ay1(1))
                        Swap(az1(2), az1(1))
                        Swap(PtDist(2), PtDist(1))
                    End If

                    ' The upper bound SegIndex(1)+1 leaves index 0 unused and reserves the last
                    ' slot for point 1. For example, SegIndex(1) = 2 gives slots 1 to 3.
                    ReDim X1(SegIndex(1) + 1)
                    ReDim Y1(SegIndex(1) + 1)
                    ReDim Z1(SegIndex(1) + 1)
                    For i = 1 To SegIndex(1)
                        X1(i) = Xv(i)
                        Y1(i) = Yv(i)
                        Z1(i) = Zv(i)
                    Next i
                    X1(SegIndex(1) + 1) = ax1(1)
                    Y1(SegIndex(1) + 1) = ay1(1)
                    Z1(SegIndex(1) + 1) = az1(1)

                    ' The second piece holds point 2 plus vertices SegIndex(2)+1 to nVert. For
                    ' example, nVert = 5 and SegIndex(2) = 4 gives upper bound 2.
                    ReDim X2(nVert - SegIndex(2) + 1)
                    ReDim Y2(nVert - SegIndex(2) + 1)
                    ReDim Z2(nVert - SegIndex(2) + 1)
                    nNew = 1
                    X2(nNew) = ax1(2)
                    Y2(nNew) = ay1(2)
                    Z2(nNew) = az1(2)
                    For i = SegIndex(2) + 1 To nVert
                        nNew = nNew + 1
                        X2(nNew) = Xv(i)
                        Y2(nNew) = Yv(i)
                        Z2(nNew) = Zv(i)
                    Next i

                    ' Sets the command on oCyrazoC directly, so none of the Command property's
                    ' steps above run here.
                    oCyrazoC.Command = CyrazoCommand.Cancel_c

                    ' A two-slot piece becomes a single line, and a longer piece becomes a
                    ' polyline. Both take the original's attribute strings and the first pen
                    ' colour, width, layer and style returned by GetAttributes.
                    If UboundSngX(X1) = 2 Then
                        Add_Line(X1(1), Y1(1), Z1(1), X1(2), Y1(2), Z1(2), sAttr, PenColors(1), PenWidths(1), PenLayers(1), PenStyles(1))
                    ElseIf UboundSngX(X1) > 2 Then
                        Add_PolyLine(X1, Y1, Z1, sAttr, PenColors(1), PenWidths(1), PenLayers(1), PenStyles(1))
                    End If

                    If UboundSngX(X2) = 2 Then
                        Add_Line(X2(1), Y2(1), Z2(1), X2(2), Y2(2), Z2(2), sAttr, PenColors(1), PenWidths(1), PenLayers(1), PenStyles(1))
                    ElseIf UboundSngX(X2) > 1 Then
                        Add_PolyLine(X2, Y2, Z2, sAttr, PenColors(1), PenWidths(1), PenLayers(1), PenStyles(1))
                    End If

                    ' The original item is deleted, and the zoom bitmap and zoom files discarded,
                    ' only when this test passes. Only then does the function return True.
                    If UboundSngX(X1) > 1 Or UboundSngX(X2) = 2 Then
                        DeleteItems(hItem)
                        BreakPolyline = True
                        oBmpScreenC.DeleteZoomBitmap()
                        EraseZoomFiles()
                    End If
                End If
            End If
        End If
    End Function
   
    ''' <summary>
    ''' Returns the enum's zero value when the control is not started, is disabled, gets handle 0,
    ''' or GetProperties fails. Otherwise it returns the type of the one item looked up.
    ''' </summary>
    Public Function ItemType(ByVal CyrazoHandle As Integer) As CyrazoItemType
        Dim hItem(1) As Integer
        On Error Resume Next
        SetIndex()
        If Not fStart Then Exit Function
        If Not Enabled Then Exit Function
        If CyrazoHandle = 0 Then Exit Function
        hItem(1) = CyrazoHandle
        Dim ItemTypes() As CyrazoItemType
        Dim ItemStrings() As Object, ItemVertices() As Object
        If GetProperties(hItem, ItemTypes, ItemStrings, ItemVertices) Then
            ItemType = ItemTypes(1)
        End If
    End Function

    ''' <summary>
    ''' A private passthrough to oCyrazoC.Top.
    ''' </summary>
    Private Property Top_Renamed() As Integer
        Get
            Top_Renamed = oCyrazoC.Top
        End Get
        Set(ByVal Value As Integer)
            SetIndex()
            oCyrazoC.Top = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets a device context from oGraphNet, keeps the IntPtr form in m_hDCNet, and returns it
    ''' narrowed to Int32.
    ''' </summary>
    Private Function MyHdc() As Int32
        m_hDCNet = oGraphNet.GetHdc
        MyHdc = m_hDCNet.ToInt32
    End Function
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property hdc() As Int32
        Get
            ' The device context is fetched once and cached in m_hDC. Every read also passes it on
            ' to oCyrazoC.
            If Me.m_hDC = 0 Then
                m_hDC = MyHdc()
            End If
            hdc = m_hDC
            oCyrazoC.hDC = m_hDC
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 until oCyrazoC exists. After that, each read also copies m_hWnd into oCyrazoC.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property hwnd() As Int32
        Get
            If oCyrazoC Is Nothing Then
                hwnd = 0
            Else
                hwnd = m_hWnd
                oCyrazoC.hwnd = m_hWnd
            End If
        End Get
    End Property

    ''' <summary>
    ''' ScrollBars values 2 and 3 reserve the vertical scroll bar's width plus one pixel. For
    ''' example, a 400-pixel client with a 17-pixel bar gives 382, and 399 without the bar.
    ''' </summary>
    Private ReadOnly Property rScaleWidth() As Integer
        Get
            If Me.m_ScrollBars = 2 Or Me.m_ScrollBars = 3 Then
                rScaleWidth = Me.ClientRectangle.Width - (Me.VScroll.Width + 1)
            Else
                rScaleWidth = Me.ClientRectangle.Width - 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Mirrors rScaleWidth for height: values 1 and 3 subtract the horizontal bar's height plus one
    ''' pixel.
    ''' </summary>
    Private ReadOnly Property rScaleHeight() As Integer
        Get
            If Me.m_ScrollBars = 1 Or Me.m_ScrollBars = 3 Then
                rScaleHeight = Me.ClientRectangle.Height - (Me.HScroll.Height + 1)
            Else
                rScaleHeight = Me.ClientRectangle.Height - 1
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reports white until oCyrazoC exists. The setter normalises the colour through TranslateColor
    ''' and FromOle, then applies it to both oCyrazoC and the base control.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            If oCyrazoC Is Nothing Then
                BackColor = System.Drawing.Color.White
            Else
                BackColor = oCyrazoC.BackColor
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)
            SetIndex()
            Value = ColorTranslator.FromOle(TranslateColor(Value, 0))
            oCyrazoC.BackColor = Value
            MyBase.BackColor = Value

            ' A started, enabled control redraws its drawing. Otherwise the screen is cleared and
            ' DemoMessage runs. Invalidate follows in both cases.
            If fStart And Enabled Then
                ExecCommand(CyrazoCommand.Redraw_c)
            Else
                oCyrazoC.ClearScreen()
                DemoMessage()
            End If

            Me.Invalidate()
        End Set

    End Property
    ''' <summary>
    ''' Only a change from False to True triggers work: the text and drawing are redrawn, or the
    ''' screen is cleared when not started or disabled, and the zoom files are erased. Turning
    ''' AutoRedraw off only stores the flag.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property AutoRedraw() As Boolean
        Get
            AutoRedraw = oPropC.AutoRedraw
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            Dim autoValue As Boolean
            autoValue = oPropC.AutoRedraw
            oPropC.AutoRedraw = Value
            If autoValue = False And Value = True Then
                If fStart And Enabled Then
                    'Emfanizei to Grafiko Proion
                    oModSxdC.RedrawNewText()
                    ExecCommand(CyrazoCommand.Redraw_c)
                Else
                    oCyrazoC.ClearScreen()
                End If
                EraseZoomFiles()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Like BackColor, it reports white until oCyrazoC exists. The setter normalises the colour the
    ''' same way before storing it on both sides.
    ''' </summary>
    Public Overrides Property ForeColor() As System.Drawing.Color
        Get
            If oCyrazoC Is Nothing Then
                ForeColor = System.Drawing.Color.White
            Else
                ForeColor = oCyrazoC.ForeColor
            End If
        End Get
        Set(ByVal Value As System.Drawing.Color)
            SetIndex()
            Value = ColorTranslator.FromOle(TranslateColor(Value, 0))
            MyBase.ForeColor = Value
            oCyrazoC.ForeColor = Value

        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored name passed through TrimCyrazoExt with ".AVX" appended, or
    ''' vbNullString when no name is stored.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overloads Property filename() As String
        Get
            If Len(oCyrazoC.filename) Then
                filename = TrimCyrazoExt(oCyrazoC.filename) & ".AVX"
            Else
                filename = vbNullString
            End If
        End Get
        Set(ByVal Value As String)
            SetIndex()
            ' The setter does nothing while avIndex is 0, or when the value is Nothing or empty.
            If avIndex <> 0 Then
                If Value IsNot Nothing Then
                    If Value = String.Empty Then
                        Exit Property
                    End If
                    ' Only a value containing a backslash goes through WrongPath. A rejected path
                    ' leaves every setting unchanged.
                    If Len(Value) <> 0 And modUpgradeFunctions.InStr(Value, "\") <> 0 Then
                        If WrongPath(Value) Then Exit Property
                    End If
                    ' A data directory containing both ".TMP" and "@AV", in any case, marks the
                    ' file as temporary. Otherwise a file that was temporary on a started control
                    ' has IsChanged cleared, its lock file closed and its temporary directory
                    ' removed.
                    If modUpgradeFunctions.InStr(UCase(oDimC.sDataDir), ".TMP") <> 0 And modUpgradeFunctions.InStr(UCase(oDimC.sDataDir), "@AV") <> 0 Then
                        oDimC.FileIsTemporary = True
                    Else
                        If oDimC.FileIsTemporary And fStart Then
                            IsChanged = False
                            oModCyrazoC.CloseTempLockFile()
                            oModCyrazoC.KillTempFileDirectory()
                            oDimC.FileIsTemporary = False
                        End If
                    End If

                    Dim fv As String = Value
                    fv = AddDataDir(fv, avIndex)

                    ' The comparison uses the full name after AddDataDir, ignoring case, so the
                    ' same path in different letter case changes nothing.
                    If UCase(oCyrazoC.filename) <> UCase(fv) Then

                        ' When one file replaces another on a started control, the scroll
                        ' positions are recalculated for the whole drawing.
                        If fStart And Len(oCyrazoC.filename) <> 0 Then
                            fScrollAll = True
                            SetScrollPositions()
                        End If

                        oCyrazoC.filename = fv

                        ' Start-up runs only for the first file set before the control has
                        ' started. Later names only replace oCyrazoC.filename.
                        If Not fStart Then

                            If oDimC.DrawingBMPOn Then
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
                                oDimC.Loading = True
                            End If

                            ' fStart becomes True before ClearScreen, DemoMessage and StartCyrazo,
                            ' and SetIndex is called again, so these calls and any commands issued
                            ' during start-up see a started control.
                            fStart = True
                            SetIndex()
                            oCyrazoC.ClearScreen()
                            DemoMessage()

                            CheckMemory()

                            ' The timer is stopped, and StopTimerOn is held True, for the whole of
                            ' StartCyrazo. They are released afterwards, so timer work never
                            ' runs during start-up.
                            Timer1.Enabled = False
                            oDimC.StopTimerOn = True

                            oModCyrazoC.StartCyrazo()
                            Timer1.Enabled = True
                            ' Clearing fFormOn after start-up means PauseCyrazo reads False.
                            oCyrazoC.fFormOn = False

                            If oDimC.DrawingBMPOn Then
                                System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
                                oDimC.Loading = False
                            End If
                            oDimC.StopTimerOn = False
                        End If
                    End If
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The Dir properties are private passthroughs to the directory strings held in oDimC.
    ''' </summary>
    Private Property DirOpt() As String
        Get
            DirOpt = oDimC.sDirOpt
        End Get
        Set(ByVal Value As String)
            oDimC.sDirOpt = Value
        End Set
    End Property
    Private Property DirData() As String
        Get
            DirData = oDimC.sDataDir
        End Get
        Set(ByVal Value As String)
            oDimC.sDataDir = Value
        End Set
    End Property
    Private Property DirLib() As String

        Get
            DirLib = oDimC.sLibDir
        End Get
        Set(ByVal Value As String)
            oDimC.sLibDir = Value
        End Set

    End Property

    Private Property DirWork() As String
        Get
            DirWork = oDimC.sWorkDir
        End Get
        Set(ByVal Value As String)
            oDimC.sWorkDir = Value
        End Set
    End Property

    Private Property DirCom() As String
        Get
            DirCom = oDimC.sComDir
        End Get
        Set(ByVal Value As String)
            oDimC.sComDir = Value
        End Set
    End Property
    ''' <summary>
    ''' PauseCyrazo shares oCyrazoC.fFormOn, the flag the filename setter clears after start-up.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Property PauseCyrazo() As Boolean
        Get
            PauseCyrazo = oCyrazoC.fFormOn
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oCyrazoC.fFormOn = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property ContinueUndo() As Boolean
        Get
            ContinueUndo = oCyrazoC.ContinueUndo
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oCyrazoC.ContinueUndo = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads oHandleC.Handle directly, with no SetIndex or start check.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property LastHandle() As Integer
        Get
            LastHandle = oHandleC.Handle
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SnapToStepX() As Single 'oCyrazoC
        Get
            SnapToStepX = oCyrazoC.SnapToStepX
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SnapToStepY() As Single  'oCyrazoC
        Get
            SnapToStepY = oCyrazoC.SnapToStepY
        End Get
    End Property
    <System.ComponentModel.Browsable(False)> Public ReadOnly Property SnapToStepStatus() As Boolean 'oCyrazoC
        Get
            SnapToStepStatus = oCyrazoC.SnapToStepStatus
        End Get
    End Property

    <System.ComponentModel.Browsable(False)> Public Property UndoRecorderOn() As Boolean
        Get
            UndoRecorderOn = oCyrazoC.UndoRecorderOn
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oCyrazoC.UndoRecorderOn = Value
        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Property PauseCyrazoEvents() As Boolean
        Get
            PauseCyrazoEvents = Me.m_PauseCyrazoEvents
        End Get
        Set(ByVal Value As Boolean)

            SetIndex()
            m_PauseCyrazoEvents = Value
        End Set
    End Property
    ''' <summary>
    ''' PauseCyrazoTimer shares oDimC.StopTimerOn, the flag the filename setter holds True during
    ''' start-up.
    ''' </summary>
    Private Property PauseCyrazoTimer() As Boolean
        Get
            PauseCyrazoTimer = oDimC.StopTimerOn
        End Get
        Set(ByVal Value As Boolean)
            SetIndex()
            oDimC.StopTimerOn = Value
        End Set
    End Property

    ''' <summary>
    ''' A new device is applied only when the control is started and enabled. The pen is then reset
    ''' through SetPen(0, 1, ForeColor). Otherwise the value is discarded.
    ''' </summary>
    Private Property PrintDevice() As Integer 'oCyrazoC
        Get
            PrintDevice = oCyrazoC.PrintDevice
        End Get
        Set(ByVal Value As Integer)
            SetIndex()
            If fStart AndAlso Enabled Then
                oCyrazoC.PrintDevice = Value
                oCyrazoC.SetPen(0, 1, ForeColor)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Like PrintDevice, the factor is stored only on a started, enabled control.
    ''' </summary>
    Private Property PrintFactor() As Single 'oCyrazoC
        Get
            PrintFactor = oCyrazoC.PrintFactor
        End Get
        Set(ByVal Value As Single)
            SetIndex()
            If fStart AndAlso Enabled Then oCyrazoC.PrintFactor = Value
        End Set
    End Property

#Region "XMLDoc"
    ''' <summary>
    ''' Returns Nothing unless the control is started and enabled. Otherwise it recalculates the
    ''' drawing bounds, runs Analyze(1) and returns oPropC.XMLDoc. With On Error Resume Next, a
    ''' failing step is skipped and the document is still returned.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> ReadOnly Property XMLDoc() As System.Xml.XmlDocument
        Get

            On Error Resume Next
            SetIndex()
            If fStart And Enabled Then
                CalcBoundsDrawing()

                oModSxdC.Analyze(1)
                XMLDoc = oPropC.XMLDoc
            End If
        End Get
    End Property


#End Region

End Class
