' Packs drawing entities (points, lines, arcs, polylines, text and block inserts) into string
' records and hands each finished record to PassWriteStringObject. ResetSxdData must run first
' because it loads the bracket codes, the record header and the default attributes. After that,
' the Set routines change the current layer, color, width, style, elevation and plane flag, which
' live in shared fields. Each writer fills the shared objpoints buffer with a header, the
' attribute block from AddInObjColorAndLayer, the geometry, an optional transform and the property
' list, then calls WriteSxdObject, whose asisobj mode decides what framing is still missing.
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Namespace avDxfIn
    Module prgSxd

        ''' <summary>
        ''' Box of the last inserted block, in final coordinates, returned by GiveMeInsertBorder.
        ''' </summary>
        Dim bmaxz1, bmaxy1, bmaxx1, bminx1, bminy1, bminz1 As Single
        ''' <summary>
        ''' asisobj tells WriteSxdObject how complete the buffer already is (0 to 3); telch holds
        ''' the character code of the closing bracket.
        ''' </summary>
        Dim BLKlen, asisobj, telch, PlaneOn As Short
        Dim objpoints As String
        ''' <summary>
        ''' arxcc holds the character code of the opening bracket; StartPos is the fixed header size
        ''' that WriteSxdPolyLine adds to its own length count.
        ''' </summary>
        Dim nownewtext, arxcc, StartPos, svbytes As Short
        Dim BFKill As String
        ''' <summary>
        ''' Current attributes that AddInObjColorAndLayer copies into every record; each is written
        ''' with Chr, so it must stay within 0 to 255.
        ''' </summary>
        Dim GrPax, LayerNo, GrClr, GrStyle As Short
        Dim GrSthZ1, GrSthZ2 As Single
        ''' <summary>
        ''' Record header that every writer places before its one-character entity type.
        ''' </summary>
        Dim chrS As String


        ''' <summary>
        ''' Both values reach records only through AddInObjColorAndLayer, so they affect entities
        ''' written after this call.
        ''' </summary>
        Public Sub SetElevation(ByRef z0 As Single, ByRef zElevation As Single)
            GrSthZ1 = z0
            GrSthZ2 = zElevation
        End Sub

        ''' <summary>
        ''' Until this runs, arxcc and telch are 0 and chrS is empty, so records would be framed
        ''' with Chr(0) and have no header.
        ''' </summary>
        Public Sub ResetSxdData()
            LayerNo = 0 : GrClr = 0 : GrPax = 1 : GrStyle = 0 : GrSthZ1 = 0 : GrSthZ2 = 0
            arxcc = Asc("[") : telch = Asc("]") : BFKill = Nothing
            BLKlen = 68 : StartPos = 22
            chrS = Chr(1) & Chr(1) & Chr(0) & Chr(1)
        End Sub


        Public Sub SetColor(ByRef GrClr1 As Short)
            GrClr = GrClr1
        End Sub
        Public Sub SetStyle(ByRef GrStyle1 As Short)
            GrStyle = GrStyle1
        End Sub
        Public Sub SetWidth(ByRef GrPax1 As Short)
            GrPax = GrPax1
        End Sub
        Public Sub SetColorStyleWidth(ByRef GrClr1 As Short, ByRef GrPax1 As Short, ByRef GrStyle1 As Short)
            GrClr = GrClr1 : GrPax = GrPax1 : GrStyle = GrStyle1
        End Sub

        Public Sub SetPlaneOn(ByRef PlnOn As Short)
            PlaneOn = PlnOn
        End Sub

        ''' <summary>
        ''' The caller passes the module buffer, so the attribute block always follows the header
        ''' and type character just written: four attribute characters, both elevations, the plane
        ''' flag and three zero pad characters.
        ''' </summary>
        Public Sub AddInObjColorAndLayer(ByRef objpoints As String)
            Dim s As String
            s = Chr(LayerNo) & Chr(GrClr) & Chr(GrPax) & Chr(GrStyle)
            s = s & Mks(GrSthZ1) & Mks(GrSthZ2) & Chr(PlaneOn) & New String(Chr(0), 3)
            objpoints = objpoints & s
            s = Nothing
        End Sub
        ''' <summary>
        ''' Writes an insert record (type 4) for the block named by sxdfl, moved from the block's
        ''' own base point to pbX, pbY, pbZ. The translation goes into row 3 of t2, so t2 must be
        ''' dimensioned to at least (3, 2).
        ''' </summary>
        Public Sub InsertBLOCK(ByRef newblk As Short, ByRef sxdfl As String, ByRef pbX As Single, ByRef pbY As Single, ByRef pbZ As Single, ByRef iTrns As Short, ByRef t2(,) As Single, ByRef dx1ok As Short)
            If sxdfl = Nothing Then Exit Sub
            On Error Resume Next

            '--------------------------------------------------
            'FIND BLOCKFILE
            Dim parafl As String
            GiveMeBlockfile(sxdfl, parafl)
            '--------------------------------------------------


            Dim klenp As Short
            Dim Dltcx1, Dltcy1, Dltcz1 As Single
            Dim BMinx, BMiny, BMinz, BMaxx, BMaxy, BMaxz As Single
            BMinx = 0 : BMiny = 0 : BMinz = 0 : BMaxx = 0 : BMaxy = 0 : BMaxz = 0
            klenp = 0

            getBlocksRange(parafl, BMinx, BMaxx, BMiny, BMaxy, BMaxz, BMinz, Dltcx1, Dltcy1, Dltcz1)
            objpoints = chrS & Chr(4)
            AddInObjColorAndLayer(objpoints)
            ' When dx1ok is 0, the insertion point takes the block base point, so every
            ' translation below is zero.
            If dx1ok = 0 Then pbX = Dltcx1 : pbY = Dltcy1 : pbZ = Dltcz1
            '--------------------------------------------------
            'ADJUST BLOCK MOVING
            Dim Mtrnsx, Mtrnsy, Mtrnsz, iag As Single
            Mtrnsx = pbX - Dltcx1
            Mtrnsy = pbY - Dltcy1
            Mtrnsz = pbZ - Dltcz1

            ' iag marks only a nonzero XY shift; a Z shift alone does not set it, and a nonzero
            ' iTrns from the caller overrides it.
            If Mtrnsx <> 0 Or Mtrnsy <> 0 Then iag = 1 Else iag = 0

            t2(3, 1) = Mtrnsx : t2(3, 2) = Mtrnsy
            Dim lTrns As Short
            lTrns = iag
            If iTrns <> 0 Then lTrns = iTrns

            '-------------------------------------------------------
            '-------------------------------------------------------
            Dim t0, sTrans As String
            ' The parentheses pass the four corners as copies, so the corners are read from the
            ' original values even though the same variables receive the results. The results land
            ' in reverse order: BMaxx and BMaxy get the transformed minimum, and BMinx and BMiny
            ' get the maximum.
            Call TransFindBoxMinMaxXY((BMaxx), (BMaxy), (BMaxx), (BMiny), (BMinx), (BMiny), (BMinx), (BMaxy), _
                BMaxx, BMaxy, BMinx, BMiny, t2)
            '-------------------------------------------------------
            '-------------------------------------------------------
            objpoints = objpoints & Mks(BMaxx) & Mks(BMaxy) & Mks(BMinz + Mtrnsz)
            objpoints = objpoints & Mks(BMinx) & Mks(BMiny) & Mks(BMaxz + Mtrnsz)
            objpoints = objpoints & Chr(telch)
            ' Because of that reversal, each name is swapped back here when the box is kept for
            ' GiveMeInsertBorder.
            bmaxx1 = BMinx : bminx1 = BMaxx : bmaxy1 = BMiny : bminy1 = BMaxy
            bmaxz1 = BMaxz + Mtrnsz : bminz1 = BMinz + Mtrnsz
            '-------------------------------------------------------
            t0 = Mid(sxdfl, 1, 8) : t0 = t0 & Space(8 - Len(t0))
            objpoints = objpoints & t0
            Call MakeTransString(t2, sTrans, lTrns)
            objpoints = objpoints & Chr(klenp) & Chr(lTrns)
            objpoints = objpoints & sTrans & Chr(0) & Chr(telch)
            sTrans = Nothing
            SetProperties(objpoints, sProperties)
            If Properties_On Then objpoints = objpoints & Chr(telch)
            ' Mode 2 is used because the record already ends with its closing bracket, so
            ' WriteSxdObject only adds the opening bracket and the length prefix.
            asisobj = 2 : WriteSxdObject() : If newblk = 3 Then t0 = Nothing
        End Sub

        Public Sub GiveMeInsertBorder(ByRef dminx1 As Single, ByRef dminy1 As Single, ByRef dminz1 As Single, ByRef dmaxx1 As Single, ByRef dmaxy1 As Single, ByRef dmaxz1 As Single)
            dmaxx1 = bmaxx1 : dminx1 = bminx1 : dmaxy1 = bmaxy1 : dminy1 = bminy1 : dmaxz1 = bmaxz1 : dminz1 = bminz1
        End Sub


        ''' <summary>
        ''' Writes an arc record (type 5) from three point pairs: start and end, centre and radius,
        ''' then start and end again. It uses an identity transform and no name, so the 8 name
        ''' characters are spaces.
        ''' </summary>
        Public Sub WriteSxdArc(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, _
          ByRef y2 As Single, ByRef z2 As Single, ByRef xc1 As Single, ByRef yc1 As Single, ByRef zc1 As Single, _
        ByRef xr1 As Single, ByRef yr1 As Single, ByRef zr1 As Single)
            On Error Resume Next

            objpoints = chrS & Chr(5)
            AddInObjColorAndLayer(objpoints)
            WriteLinesPoints(x1, y1, z1, x2, y2, z2)
            WriteLinesPoints(xc1, yc1, zc1, xr1, yr1, zr1)
            WriteLinesPoints(x1, y1, z1, x2, y2, z2)
            '-------------------------------------------------------
            Dim klenp, lTrns As Short, t0 As String, T2(3, 3) As Single
            Call MATidn(T2)
            klenp = 0

            lTrns = 0
            Call MakeTransString(T2, t0, lTrns)
            objpoints = objpoints & Chr(telch) & Space(8)
            objpoints = objpoints & Chr(klenp) & Chr(lTrns)
            objpoints = objpoints & t0 & Chr(0) & Chr(telch)
            SetProperties(objpoints, sProperties)
            If Properties_On Then objpoints = objpoints & Chr(telch)
            T2 = Nothing : t0 = Nothing
            asisobj = 2 : WriteSxdObject() : asisobj = 0
        End Sub

        ''' <summary>
        ''' Builds a text record (type 6) in the buffer passed in without writing it; WriteSxdText
        ''' sends it afterwards. WritePoints appends to the module buffer, not to this parameter, so
        ''' the order holds only because WriteSxdText passes that buffer itself.
        ''' </summary>
        Public Sub MakeWriteText(ByRef objpoints As String, ByRef TStyle As Short, ByRef sMyText As String, ByRef X As Single, _
        ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, ByRef TextWX As Single, ByRef TextHY As Single, ByRef iTrns As Short, ByRef t2(,) As Single)

            On Error Resume Next

            Dim kdon, klenp As Short
            Dim t0, CSXText1, sFontName As String
            Dim fItalic As Boolean, fUnderline As Boolean, fStrikeOut As Boolean, fBold As Boolean, lCharacterSet As Integer
            '------------------------------------------------------------------------
            If (CurrentApiTextParam(TStyle, sFontName, fItalic, fUnderline, fStrikeOut, fBold, lCharacterSet)) Then
                CSXText1 = SetApiTextParam(TStyle, fItalic, fUnderline, fStrikeOut, fBold, lCharacterSet) & sMyText
            Else
                CSXText1 = sMyText
                ' Without that prefix, a leading Chr(1) in the text would look like the start of a
                ' font block, so it is replaced by a space.
                If Mid(CSXText1, 1, 1) = Chr(1) Then Mid(CSXText1, 1, 1) = Chr(32)
            End If
            '------------------------------------------------------------------------
            objpoints = chrS & Chr(6)
            AddInObjColorAndLayer(objpoints)
            ' GetTextBorder fills the module fields tdminx through tdmaxz and kx1 through ky4 that
            ' are written next, and GetLastTextBorder can read them later.
            GetTextBorder(sMyText, X, Y, z, scalX, scalY, TextWX, TextHY, t2, tdminx, tdminy, tdminz, tdmaxx, tdmaxy, tdmaxz)
            WriteLinesPoints(tdminx, tdminy, tdminz, tdmaxx, tdmaxy, tdmaxz)

            WriteLinesPoints(X, Y, z, scalX, scalY, z)

            WritePoints(TextWX, TextHY, z)
            Dim Zer As Single
            Zer = 0
            ' The four untransformed corners are written as two diagonal pairs at Z 0: the origin
            ' with the top-left corner, then the opposite corner with the bottom-right one.
            WriteLinesPoints(kx1, ky1, Zer, kx3, ky3, Zer)
            WriteLinesPoints(kx2, ky2, Zer, kx4, ky4, Zer)

            kdon = 0 : klenp = 0
            If iTrns <> 0 Then klenp = iTrns
            objpoints = objpoints & Mki(Len(CSXText1)) & CSXText1
            '-------------------------------------------------
            Call MakeTransString(t2, t0, klenp)
            kdon = 0
            ' TStyle is followed by 6 spaces here, where block and arc records hold an 8-character
            ' name.
            objpoints = objpoints & Chr(telch) & Mki(TStyle) & Space(6)
            objpoints = objpoints & Chr(kdon) & Chr(klenp)
            objpoints = objpoints & t0 & Chr(0) & Chr(telch)
            SetProperties(objpoints, sProperties)
            If Properties_On Then objpoints = objpoints & Chr(telch)
            t0 = Nothing
        End Sub


        Dim tdminx, tdminy, tdminz, tdmaxx, tdmaxy, tdmaxz As Single
        Dim kx4, kx3, kx2, kx1, TxtWX As Single
        Dim ky1, ky2, ky3, ky4 As Single
        ''' <summary>
        ''' Builds the text rectangle before transformation and returns its transformed XY extent,
        ''' using the text's own Z for both Z bounds. Width counts the gaps between characters, so
        ''' "ABCDE" with both scales 1, TextWX 0.2 and TextHY 0.2 spans 0.8 by 0.2. The corners are
        ''' then (X,Y), (X+0.8,Y+0.2), (X,Y+0.2) and (X+0.8,Y).
        ''' </summary>
        Public Sub GetTextBorder(ByRef h As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByRef scalX As Single, ByRef scalY As Single, _
                                ByRef TextWX As Single, ByRef TextHY As Single, ByRef t2(,) As Single, ByRef tdminx As Single, ByRef tdminy As Single, _
                                ByRef tdminz As Single, ByRef tdmaxx As Single, ByRef tdmaxy As Single, ByRef tdmaxz As Single)
            On Error Resume Next
            Dim Mikos1, Mikos2, Helcho2 As Single
            Call howmanyinstr(h, Chr(13), Mikos2)
            ' Text with no carriage return still counts as one line of height.
            If Mikos2 = 0 Then Mikos2 = 1
            Mikos1 = scalX * TextWX * (Len(h) - 1)
            Helcho2 = scalY * TextHY * Mikos2
            kx1 = X : ky1 = Y
            kx2 = X + Mikos1 : ky2 = Y + Helcho2
            kx3 = X : ky3 = Y + Helcho2
            kx4 = X + Mikos1 : ky4 = Y
            TransFindBoxMinMaxXY(kx1, ky1, kx2, ky2, kx3, ky3, kx4, ky4, _
            tdminx, tdminy, tdmaxx, tdmaxy, t2)
            tdminz = z : tdmaxz = z
        End Sub
        Public Sub GetLastTextBorder(ByRef dminx As Single, ByRef dminy As Single, ByRef dminz As Single, ByRef dmaxx As Single, ByRef dmaxy As Single, ByRef dmaxz As Single)
            dminx = tdminx : dminy = tdminy : dminz = tdminz
            dmaxx = tdmaxx : dmaxy = tdmaxy : dmaxz = tdmaxz
        End Sub
        ''' <summary>
        ''' TStyle is ignored: the width is the one last given to SetTextW and the height is always
        ''' 0.2. Before any SetTextW call the width is 0.
        ''' </summary>
        Public Sub InfoTextStyle(ByRef TStyle As Short, ByRef TextWX As Single, ByRef TextHY As Single)
            TextWX = TxtWX
            TextHY = 0.2
        End Sub
        Public Sub SetTextW(ByRef TW As Single)
            ' A width of 0 falls back to 0.2.
            TxtWX = TW : If TxtWX = 0 Then TxtWX = 0.2
        End Sub

        ''' <summary>
        ''' polyStr must already hold the packed vertex data; it is cleared after use. Unlike the
        ''' other writers, this one computes its own length prefix and opening bracket, then uses
        ''' mode 3 so WriteSxdObject passes the buffer on unchanged.
        ''' </summary>
        Public Sub WriteSxdPolyLine(ByRef polyStr As String)
            On Error Resume Next
            '-------------------------------------------
            '-------------------------------------------
            Dim klenp, itags, polytotallenres As Short
            Dim tag, szl1 As Single

            itags = 3

            If Properties_On Then
                szl1 = PropLen(sProperties)
                klenp = Fni(szl1)
                ' The count covers the prefix, the fixed header (StartPos), the vertices and the
                ' closing bracket. With properties it also adds the PropLen total and 2 for the
                ' leading Mki(0) that SetProperties writes.
                tag = 2 + Fnr(StartPos) + Len(polyStr) + 1 + Fnr(klenp) + 2
            Else
                tag = 2 + Fnr(StartPos) + Len(polyStr) + 1
            End If

            polytotallenres = Fni(tag)

            '-------------------------------------------
            objpoints = Mki(polytotallenres) & Chr(arxcc)
            objpoints = objpoints & chrS & Chr(itags)

            AddInObjColorAndLayer(objpoints)
            '-------------------------------------------

            objpoints = objpoints & polyStr : polyStr = Nothing
            SetProperties(objpoints, sProperties)
            ' The closing bracket is written whether or not properties are on, which is the
            ' trailing 1 in the length count.
            objpoints = objpoints & Chr(telch)

            asisobj = 3
            WriteSxdObject()
            asisobj = 0
        End Sub


        Public Sub WriteSxdLine(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)

            On Error Resume Next
            Dim aType As Short
            ' Identical endpoints are written as type 1, a single point; any difference gives type
            ' 2, a line.
            If x1 = x2 And y1 = y2 And z1 = z2 Then aType = 1 Else aType = 2
            '-------------------------------------------

            objpoints = chrS & Chr(aType)
            AddInObjColorAndLayer(objpoints)
            objpoints = objpoints & Mks(x1) & Mks(y1) & Mks(z1)
            objpoints = objpoints & Mks(x2) & Mks(y2) & Mks(z2)
            SetProperties(objpoints, sProperties)
            ' Mode 0 makes WriteSxdObject add both brackets, so no closing bracket is appended
            ' here.
            asisobj = 0
            WriteSxdObject()


        End Sub
        ''' <summary>
        ''' Does nothing for empty text. scalX and scalY are passed ByVal, so setting them to 1
        ''' below does not reach the caller.
        ''' </summary>
        Public Sub WriteSxdText(ByRef TStyle As Short, ByRef h As String, ByRef X As Single, ByRef Y As Single, ByRef z As Single, ByVal scalX As Single, ByVal scalY As Single, ByRef iTrns As Short, ByRef tk2(,) As Single)
            On Error Resume Next
            If h = Nothing Then Exit Sub
            objpoints = Nothing
            Dim TextWX, TextHY As Single
            InfoTextStyle(TStyle, TextWX, TextHY)

            TextWX = scalX * TextWX
            TextHY = scalY * TextHY
            ' The scales are already applied to the character size, so resetting them to 1 keeps
            ' GetTextBorder from scaling a second time.
            scalX = 1 : scalY = 1


            MakeWriteText(objpoints, TStyle, h, X, Y, z, scalX, scalY, TextWX, TextHY, iTrns, tk2)

            asisobj = 2 : WriteSxdObject()
            asisobj = 0
        End Sub


        ''' <summary>
        ''' In mode 0 the buffer is wrapped in both brackets; in mode 2 the caller has already
        ''' closed it, so only the opening bracket is added. In both modes the prefix holds the
        ''' framed length plus 2, so a 40-character buffer becomes 42 characters and its length is
        ''' computed from 44. Mode 3 passes the buffer as it is.
        ''' </summary>
        Public Sub WriteSxdObject()
            On Error Resume Next
            If objpoints = Nothing And asisobj = 0 Then Exit Sub

            Dim s As String, sdg As Single
            Dim reill As Short
            If asisobj = 0 Then
                s = Chr(arxcc) & objpoints & Chr(telch)
                reill = Fni(Len(s) + 2) : s = Mki(reill) & s : sdg = Len(s)
            ElseIf asisobj = 1 Then
                sdg = Fnr(svbytes)
            ElseIf asisobj = 2 Then
                ' The mode is cleared here, so the mode 3 test below takes the framed string s.
                asisobj = 0
                s = Chr(arxcc) & objpoints
                reill = Fni(Len(s) + 2) : s = Mki(reill) & s : sdg = Len(s)
            ElseIf asisobj = 3 Then
                sdg = Len(objpoints)
            End If
            If asisobj = 3 Then Call PassWriteStringObject(objpoints, sdg) Else Call PassWriteStringObject(s, sdg)
            ' The buffer and mode are always reset, so each writer starts a fresh record.
            objpoints = Nothing : s = Nothing : asisobj = 0
        End Sub

        Public Sub WritePoints(ByRef X As Single, ByRef Y As Single, ByRef z As Single)
            On Error Resume Next
            objpoints = objpoints + Mks(X) + Mks(Y) + Mks(z)
        End Sub
        ''' <summary>
        ''' Adds the text length plus 3 for each property from index 1, matching the marker and
        ''' length field that SetProperties adds to each entry. Returns 0 while properties are off.
        ''' </summary>
        Public Function PropLen(ByRef sProperties() As String) As Short
            On Error Resume Next
            Dim uoo, d, w As Short
            If Properties_On = True Then
                uoo = UboundStrX(sProperties)
                For d = 1 To uoo : w = w + Len(sProperties(d)) + 3 : Next d
                PropLen = w
            End If
        End Function


        ''' <summary>
        ''' Each new entry is placed in front of the earlier ones, so the list comes out in reverse.
        ''' "A" then "BC" gives Mki(0), then "*BC" and its length, then "*A" and its length. With
        ''' properties on but none defined, only Mki(0) is written; with them off nothing is
        ''' written.
        ''' </summary>
        Public Sub SetProperties(ByRef objpoints As String, ByRef sProperties() As String)
            On Error Resume Next
            Dim reill, uip, uoo As Short
            Dim q As String
            Dim qlen As Single
            If Properties_On = True Then
                uoo = UboundStrX(sProperties)

                If uoo = 0 Then objpoints = objpoints & Mki(0) : Exit Sub

                For uip = 1 To uoo
                    qlen = Len(sProperties(uip))

                    reill = Fni(qlen) + 1
                    q = "*" & sProperties(uip) & Mki(reill) & q
                Next uip

                q = Mki(0) & q
                objpoints = objpoints & q
            End If
        End Sub

        ''' <summary>
        ''' Reads one field that starts at the delimiter at ap1 and ends at the next delimiter, then
        ''' moves ap1 onto that closing delimiter so the next call continues from there. With Chr(2)
        ''' "1" Chr(2) "0" Chr(2) and ap1 = 1, the first call returns "1" and sets ap1 to 3; the
        ''' second returns "0".
        ''' </summary>
        Public Function GetTemaxio(ByRef sParam As String, ByRef pDel As String, ByRef ap1 As Integer, ByRef ap2 As Integer, ByRef sStr As String) As Boolean
            On Error Resume Next
            If Mid(sParam, ap1, 1) = pDel Then
                ' If no closing delimiter is found, the result stays False and ap1 is left where
                ' it was.
                ap2 = InStr(ap1 + 1, sParam, pDel) : If ap2 < ap1 + 1 Then Exit Function
                If ap2 = ap1 + 1 Then sStr = Nothing Else sStr = Mid(sParam, ap1 + 1, ap2 - ap1 - 1)
                ap1 = ap2 : GetTemaxio = True
            End If
        End Function


        ''' <summary>
        ''' Reads italic, underline, strikeout, bold and character set, in that order, from
        ''' Chr(2)-delimited fields. Any missing field jumps to Mexir, where the font index is reset
        ''' to 0 and the current font settings are used instead. When Windows fonts are off, the
        ''' flags already parsed stay set and the result is False.
        ''' </summary>
        Public Function GetApiTextParam(ByRef sParam As String, ByRef iFontIndex As Short, ByRef sFontName As String, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef fBold As Boolean, ByRef lCharSet As Integer, ByRef lFixedSizeText As Integer, ByRef myIndex As Integer) As Boolean
            On Error Resume Next
            Dim ap1, ax1 As Integer, sx As String, ch As String
            ch = Chr(2)
            If Trim(sParam) = Nothing Then
            Else
                Call oProp.GetFontName(iFontIndex, sFontName, lCharSet)
                sFontName = Trim(sFontName) : If sFontName = Nothing Then sFontName = oProp.FontName
                ap1 = 1
                If GetTemaxio(sParam, ch, ap1, ax1, sx) = False Then GoTo Mexir
                If Trim(sx) = "1" Then fItalic = True
                If GetTemaxio(sParam, ch, ap1, ax1, sx) = False Then GoTo Mexir
                If Trim(sx) = "1" Then fUnderline = True
                If GetTemaxio(sParam, ch, ap1, ax1, sx) = False Then GoTo Mexir
                If Trim(sx) = "1" Then fStrikeOut = True
                If GetTemaxio(sParam, ch, ap1, ax1, sx) = False Then GoTo Mexir
                If Trim(sx) = "1" Then fBold = True
                If GetTemaxio(sParam, ch, ap1, ax1, sx) = False Then GoTo Mexir
                lCharSet = Val(sx)
                ' A character set of -1 means the default font character set.
                If lCharSet = -1 Then lCharSet = oProp.FontCharset
                If lCharSet = 0 And oProp.Language = 30 Then lCharSet = 161 'Greece
                GetApiTextParam = True
                Exit Function
            End If
Mexir:
            iFontIndex = 0
            GetApiTextParam = CurrentApiTextParam(iFontIndex, sFontName, fItalic, fUnderline, fStrikeOut, fBold, lCharSet)


        End Function
        ''' <summary>
        ''' Returns False and leaves every output untouched when Windows fonts are disabled.
        ''' </summary>
        Public Function CurrentApiTextParam(ByRef TStyle As Short, ByRef sFontName As String, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef fBold As Boolean, ByRef lCharSet As Integer) As Boolean
            On Error Resume Next
            If oProp.WinFontsEnabled = True Then
                Call oProp.GetFontName(TStyle, sFontName, lCharSet)
                sFontName = Trim(sFontName) : If sFontName = Nothing Then sFontName = oProp.FontName
                If lCharSet = -1 Then lCharSet = oProp.FontCharset
                fItalic = oProp.FontItalic
                fUnderline = oProp.FontUnderline
                fStrikeOut = oProp.FontStrikethrough
                fBold = oProp.FontBold
                CurrentApiTextParam = True
            End If
        End Function

        ''' <summary>
        ''' Any style outside 1 to 255 becomes 1. Style 3 with only bold and character set 161 gives
        ''' Chr(1), then Chr(2) "3" Chr(2) "0" Chr(2) "0" Chr(2) "0" Chr(2) "1" Chr(2) "161" Chr(2),
        ''' then Chr(1).
        ''' </summary>
        Public Function SetApiTextParam(ByVal TStyle As Short, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef fBold As Boolean, ByRef lCharSet As Integer) As String
            On Error Resume Next
            Dim mRetVal, ch, chap As String
            ch = Chr(1) : chap = Chr(2)
            If Not TStyle > 0 Or Not TStyle <= 255 Then TStyle = 1

            mRetVal = chap & VB6.Format(TStyle)
            If fItalic = True Then mRetVal = mRetVal & chap & "1" Else mRetVal = mRetVal & chap & "0"
            If fUnderline = True Then mRetVal = mRetVal & chap & "1" Else mRetVal = mRetVal & chap & "0"
            If fStrikeOut = True Then mRetVal = mRetVal & chap & "1" Else mRetVal = mRetVal & chap & "0"
            If fBold = True Then mRetVal = mRetVal & chap & "1" Else mRetVal = mRetVal & chap & "0"
            mRetVal = mRetVal & chap & VB6.Format(lCharSet)
            mRetVal = mRetVal & chap

            SetApiTextParam = ch & mRetVal & ch
        End Function

        Public Sub SetDimensionProperties()
        End Sub
        Public Sub SetPrintProperties()
        End Sub
    End Module
End Namespace
