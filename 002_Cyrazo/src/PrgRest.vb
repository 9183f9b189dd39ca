' Collects drawing, text, geometry, file and licensing helpers shared across the program. Metafile
' bytes are drawn by PlayByteMetafile, either as a Windows metafile or as an ordinary image, into
' a scratch bitmap that is then blitted onto the caller's DC. PlayByteMetafileX sits in front of
' it, and for a rotated five-point outline it renders off-screen first and hands the bitmap to
' TranspRotate, which resamples and blends it pixel by pixel. Many routines read shared
' per-document objects through mIndex or o_index (oProp, oDim, oMath), so those must exist before
' the calls. Serials come in two kinds: a 19-character core built by CreateCyrazoSN or sCreate,
' and a 29-character full form whose outer groups IsValidSN and IsValidAVAXCADSN check against the
' GetSNNumbers family.
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices

Module PrgRest

#Region "OpenGL"

    ''' <summary>
    ''' Mirrors the 40-byte Win32 BITMAPINFOHEADER, which is why every header filled below sets
    ''' biSize to 40. Field order and widths must stay as they are, because gdi32 reads the
    ''' structure by its layout.
    ''' </summary>
    Private Structure BITMAPINFOHEADER
        Dim biSize As Integer
        Dim biWidth As Integer
        Dim biHeight As Integer
        Dim biPlanes As Short
        Dim biBitCount As Short
        Dim biCompression As Integer
        Dim biSizeImage As Integer
        Dim biXPelsPerMeter As Integer
        Dim biYPelsPerMeter As Integer
        Dim biClrUsed As Integer
        Dim biClrImportant As Integer
    End Structure

    ''' <summary>
    ''' Holds only the header and no color table, which GDI does not need for the 32-bit
    ''' uncompressed DIBs that TranspRotate describes with it.
    ''' </summary>
    Private Structure BITMAPINFO
        Dim Header As BITMAPINFOHEADER
    End Structure


    ''' <summary>
    ''' Marks text that UnicodeHexText wrote, after "&#x" ("&#x3" then the hex digits).
    ''' </summary>
    Private Const PREFIX_UNICODE_HEX As String = "3"
    Private Const DIB_PAL_COLORS As Short = 1
    Private Const DIB_PAL_INDICES As Short = 2
    Private Const DIB_PAL_LOGINDICES As Short = 4
    Private Const DIB_PAL_PHYSINDICES As Short = 2
    ''' <summary>
    ''' Used in two roles below: as the biCompression value 0 (uncompressed RGB) in each header, and
    ''' as the usage flag telling GetDIBits and StretchDIBits that colors are literal RGB values
    ''' rather than palette indices.
    ''' </summary>
    Private Const DIB_RGB_COLORS As Short = 0
    Private Const SRCCOPY As Integer = &HCC0020

    ''' <summary>
    ''' Handles and buffer addresses are declared as 32-bit Integers, so callers pass VarPtr results
    ''' for lpBits. The buffer must hold at least 4 × width × height bytes for the 32-bit headers
    ''' used here.
    ''' </summary>
    Private Declare Function GetDIBits Lib "gdi32" ( _
                                                ByVal aHDC As Integer,
                                                ByVal hBitmap As Integer,
                                                ByVal nStartScan As Integer,
                                                ByVal nNumScans As Integer,
                                                ByVal lpBits As Integer,
                                                ByRef lpBI As BITMAPINFO,
                                                ByVal wUsage As Integer) As Integer

    Private Declare Function StretchDIBits Lib "gdi32" ( _
                                                ByVal hDC As Integer,
                                                ByVal X As Integer,
                                                ByVal Y As Integer,
                                                ByVal dX As Integer,
                                                ByVal dY As Integer,
                                                ByVal SrcX As Integer,
                                                ByVal SrcY As Integer,
                                                ByVal wSrcWidth As Integer,
                                                ByVal wSrcHeight As Integer,
                                                ByVal lpBits As Integer,
                                                ByRef lpBitsInfo As BITMAPINFO,
                                                ByVal wUsage As Integer,
                                                ByVal dwRop As Integer) As Integer

    ''' <summary>
    ''' Called with a zero bits-pointer argument, so the caller gets only the bitmap handle and
    ''' reads pixel data later with GetDIBits.
    ''' </summary>
    Private Declare Function CreateDIBSection Lib "gdi32" ( _
                                                ByVal hdc As Integer,
                                                ByRef pBitmapInfo As BITMAPINFO,
                                                ByVal un As Integer,
                                                ByVal lplpVoid As Integer,
                                                ByVal handle As Integer,
                                                ByVal dw As Integer) As Integer

    ''' <summary>
    ''' Rotates the bitmap ImgHandle by Angle degrees about the pivot (Px, py) in source pixels,
    ''' scales it by pScale, and blends it onto Destdc inside a hyp × hyp square centred on (X, Y).
    ''' For every destination pixel it maps back into the source and mixes the four neighbours
    ''' bilinearly. A neighbour counts with weight Alpha unless all three of its channels match
    ''' TranspColor, in which case the existing background shows through. Pixels whose source point
    ''' falls outside the image keep the background.
    ''' </summary>
    Public Sub TranspRotate(ByRef Destdc As Integer, _
                            ByVal Angle As Single,
                            ByRef X As Integer,
                            ByRef Y As Integer,
                            ByRef w As Integer,
                            ByRef h As Integer,
                            ByRef ImgHandle As Integer,
                            Optional ByRef TranspColor As Integer = 0,
                            Optional ByRef Alpha As Single = 1,
                            Optional ByRef pScale As Single = 1,
                            Optional ByRef Px As Short = -32767,
                            Optional ByRef py As Short = -32767)

        Dim Xnew As Single
        Dim Ynew As Single
        Dim Xold As Short
        Dim yold As Short
        Dim iw, ih As Integer
        Dim dif1, dif2 As Single
        Dim Alpha0, Alpha1, Alpha2, Alpha3 As Single
        Dim W0, W1, W2, W3 As Single
        Dim TransReplace As Byte
        Dim TransReplaceG As Byte
        Dim TransReplaceB As Byte
        Dim i, j, k As Integer
        Dim ii, jj, number As Integer



        ' Converts degrees to radians (π/180), because Math.Cos and Math.Sin expect radians while
        ' callers pass degrees.
        Angle = Angle * 0.0174532925199433

        Dim hyp As Integer
        ' hyp is the source diagonal, floored and then scaled, so the working square contains the
        ' image at any rotation. Example: w 30 and h 40 give a diagonal of 50, and with pScale 1.5
        ' hyp becomes 75.
        hyp = Int(Math.Sqrt(w * w + h * h)) * pScale
        ' The three-dimensional arrays are indexed (channel, x, y) with four channels per pixel.
        ' Each flat "1" array holds the same pixels at 4 bytes each in GDI row order, which is
        ' what GetDIBits fills and StretchDIBits reads.
        Dim Destination(3, hyp - 1, hyp - 1) As Byte
        Dim Destination1(4 * hyp * hyp - 1) As Byte
        Dim Source(3, w - 1, h - 1) As Byte
        Dim Source1(4 * w * h - 1) As Byte
        Dim Final(3, hyp - 1, hyp - 1) As Byte
        Dim Final1(4 * hyp * hyp - 1) As Byte


        ' -32767 marks an omitted pivot and is replaced by the source centre. Because Px and py
        ' are ByRef, a caller who passes variables sees them changed. The division rounds into a
        ' Short: w 31 gives 15.5, which rounds to 16.
        If Px = -32767 Then
            Px = w / 2
        End If
        If py = -32767 Then
            py = h / 2
        End If

        Dim myBitmapinfoDest As BITMAPINFO
        With myBitmapinfoDest.Header
            .biBitCount = 32
            .biPlanes = 1
            .biSize = 40
            .biWidth = hyp
            ' A negative height asks GDI for a top-down DIB, so the first row in Destination1 is
            ' the top row of the screen area. This matches the jj loops, which unpack rows
            ' starting from index 0.
            .biHeight = -hyp
            .biCompression = DIB_RGB_COLORS
            .biSizeImage = hyp * hyp * 3
            .biClrUsed = 0
            .biClrImportant = 0
            .biXPelsPerMeter = 0
            .biYPelsPerMeter = 0
        End With

        Dim memDCdestination As Integer
        Dim memDIBdestination As Integer
        ' The current contents of the target under the square are copied into a DIB section and
        ' read back. That lets the blend below mix rotated pixels with what is already drawn
        ' instead of overwriting it.
        memDCdestination = CreateCompatibleDC(0)
        memDIBdestination = CreateDIBSection(memDCdestination, myBitmapinfoDest, 0, 0, 0, 0)
        Call SelectObject(memDCdestination, memDIBdestination)
        Call BitBlt(memDCdestination, 0, 0, hyp, hyp, Destdc, X - hyp / 2, Y - hyp / 2, SRCCOPY)
        Call GetDIBits(memDCdestination, memDIBdestination, 0, hyp, VarPtr(Destination1(0)), myBitmapinfoDest, DIB_RGB_COLORS)

        ' Unpacks the flat buffer row by row at 4 bytes per pixel in blue, green, red, reserved
        ' order, so channel 0 is blue. number starts at 0 from its declaration.
        For jj = 0 To hyp - 1
            For ii = 0 To hyp - 1
                For k = 0 To 3
                    Destination(k, ii, jj) = Destination1(number)
                    number = number + 1
                Next k
            Next ii
        Next jj

        Dim myBitmapinfoSource As BITMAPINFO
        With myBitmapinfoSource.Header
            .biBitCount = 32
            .biPlanes = 1
            .biSize = 40
            .biWidth = w
            .biHeight = -h
            .biCompression = DIB_RGB_COLORS
            .biSizeImage = w * h * 3
            .biClrUsed = 0
            .biClrImportant = 0
            .biXPelsPerMeter = 0
            .biYPelsPerMeter = 0
        End With

        Dim memDCsource As Integer
        memDCsource = CreateCompatibleDC(0)
        ' The caller's bitmap is selected into a scratch DC only so GetDIBits can read it in the
        ' source header's 32-bit top-down layout. ImgHandle stays owned by the caller.
        Call SelectObject(memDCsource, ImgHandle)
        Call GetDIBits(memDCsource, ImgHandle, 0, h, VarPtr(Source1(0)), myBitmapinfoSource, DIB_RGB_COLORS)

        ' number must be reset here, because it still points past the end of the destination
        ' buffer from the previous unpack.
        number = 0
        For jj = 0 To h - 1
            For ii = 0 To w - 1
                For k = 0 To 3
                    Source(k, ii, jj) = Source1(number)
                    number = number + 1
                Next k
            Next ii
        Next jj


        ' iw and ih are the margins that centre the w × h source inside the hyp square. Example:
        ' hyp 50, w 30 and h 40 give iw 10 and ih 5.
        iw = Int((hyp - w) / 2)
        ih = Int((hyp - h) / 2)

        ' Splits TranspColor into its low, middle and high bytes, which are compared with channels
        ' 0, 1 and 2 of each source pixel. Example: &H00FF8040 gives 64, 128 and 255.
        TransReplace = TranspColor And 255
        TransReplaceG = (TranspColor And 65280) / 256
        TransReplaceB = (TranspColor And &HFF0000) / 65536

        Dim cosA, sinA As Single
        ' Dividing by pScale shortens each step of the inverse map, so one destination pixel
        ' advances 1/pScale source pixels and the image grows when pScale exceeds 1.
        cosA = Math.Cos(Angle) / pScale
        sinA = Math.Sin(Angle) / pScale

        ' j + iw and i + ih each run from 0 to hyp − 1, so every pixel of the square is visited
        ' once. j drives the x index and i the y index.
        For j = -iw To hyp - iw - 1
            For i = -ih To hyp - ih - 1

                ' Inverse rotation about (Px, py): each destination position is turned back by
                ' Angle to find where it came from, which leaves no holes in the output. Example
                ' with Angle 90°, pScale 1 and pivot (0, 0): j 0 and i 5 map to Xnew −5 and Ynew
                ' 0.
                Xnew = (j - Px) * cosA - (i - py) * sinA + Px
                Ynew = (j - Px) * sinA + (i - py) * cosA + py

                ' Int floors toward negative infinity, so Xold is the left neighbour of the sample
                ' point even for negative positions. Example: Xnew 3.25 gives Xold 3 and dif1
                ' 0.25.
                Xold = Int(Xnew)
                yold = Int(Ynew)

                dif1 = Math.Abs(Xnew - Xold)
                dif2 = Math.Abs(Ynew - yold)

                ' Every output pixel first takes the existing background, so positions whose
                ' source point falls outside the image are written back unchanged. Channel 3 of
                ' Final is never set and stays 0.
                For k = 0 To 2
                    Final(k, j + iw, i + ih) = Destination(k, j + iw, i + ih)
                Next k

                ' The +1 bounds keep all four neighbours inside the source arrays, so the last
                ' source column and row are never the top-left corner of a sample. Negative
                ' positions are excluded by the >= 0 tests.
                If Xnew >= 0 And Xold + 1 < w Then
                    If Ynew >= 0 And yold + 1 < h Then
                        ' CShort(True) is −1 in VB, so the negation yields 1 when any channel of
                        ' the neighbour differs from the transparent color and 0 when all three
                        ' match. Each neighbour's weight is therefore either Alpha or 0.
                        Alpha0 = -CShort((Source(0, Xold, yold) <> TransReplace) Or (Source(1, Xold, yold) <> TransReplaceG) Or (Source(2, Xold, yold) <> TransReplaceB)) * Alpha
                        Alpha1 = -CShort((Source(0, Xold + 1, yold) <> TransReplace) Or (Source(1, Xold + 1, yold) <> TransReplaceG) Or (Source(2, Xold + 1, yold) <> TransReplaceB)) * Alpha
                        Alpha2 = -CShort((Source(0, Xold, yold + 1) <> TransReplace) Or (Source(1, Xold, yold + 1) <> TransReplaceG) Or (Source(2, Xold, yold + 1) <> TransReplaceB)) * Alpha
                        Alpha3 = -CShort((Source(0, Xold + 1, yold + 1) <> TransReplace) Or (Source(1, Xold + 1, yold + 1) <> TransReplaceG) Or (Source(2, Xold + 1, yold + 1) <> TransReplaceB)) * Alpha

                        ' Bilinear weights, which always sum to 1. Example: dif1 0.25 and dif2 0.5
                        ' give 0.375, 0.125, 0.375 and 0.125.
                        W0 = (1 - dif1) * (1 - dif2)
                        W1 = dif1 * (1 - dif2)
                        W2 = (1 - dif1) * dif2
                        W3 = dif1 * dif2

                        ' Each neighbour is first alpha-blended over the background, then the four
                        ' blends are mixed by the bilinear weights and rounded on assignment to
                        ' Byte. With Alpha inside 0..1 the result stays inside 0..255. With Alpha
                        ' 1 and no transparent neighbours this reduces to plain bilinear sampling
                        ' of the source.
                        For k = 0 To 2
                            Final(k, j + iw, i + ih) = (Source(k, Xold, yold) * Alpha0 + Destination(k, j + iw, i + ih) * (1 - Alpha0)) * W0 _
                                + (Source(k, Xold + 1, yold) * Alpha1 + Destination(k, j + iw, i + ih) * (1 - Alpha1)) * W1 _
                                + (Source(k, Xold, yold + 1) * Alpha2 + Destination(k, j + iw, i + ih) * (1 - Alpha2)) * W2 _
                                + (Source(k, Xold + 1, yold + 1) * Alpha3 + Destination(k, j + iw, i + ih) * (1 - Alpha3)) * W3
                        Next k
                    End If
                End If
            Next i
        Next j

        ' Packs Final back in the same order. The destination header, whose size equals the
        ' captured area, then describes it exactly, and StretchDIBits copies without stretching.
        number = 0
        For jj = 0 To hyp - 1
            For ii = 0 To hyp - 1
                For k = 0 To 3
                    Final1(number) = Final(k, ii, jj)
                    number = number + 1
                Next k
            Next ii
        Next jj

        ' Writes the blended square back at the same origin the earlier BitBlt captured the
        ' background from.
        Call StretchDIBits(Destdc, X - hyp / 2, Y - hyp / 2, hyp, hyp, 0, 0, hyp, hyp, VarPtr(Final1(0)), myBitmapinfoDest, DIB_RGB_COLORS, SRCCOPY)

        ' Frees only the scratch DCs and the DIB section made here. ImgHandle is left for the
        ' caller to release.
        Call DeleteDC(memDCdestination)
        Call DeleteObject(memDIBdestination)
        Call DeleteDC(memDCsource)

        Erase Destination
        Erase Final
        Erase Source

    End Sub

    ''' <summary>
    ''' Serialises the 1-based matrix t row by row through cAddString, one Mks value per element,
    ''' skipping row and column 0. MakeTransArray reads the string back at 4 characters per element
    ''' in the same order. At the same time it counts elements that match the identity matrix,
    ''' meaning Fnzero returns 1 for diagonal value minus 1 or for an off-diagonal value.
    ''' </summary>
    Public Function MakeTransformationString(ByRef t(,) As Single, ByRef BLKtrans As Short) As String

        Dim t1, t2, N1, N2 As Integer
        Dim f As Single
        Dim vAddString As cAddString

        Dim CstrOut As String

        vAddString = New cAddString

        N1 = UBound(t, 1)
        N2 = UBound(t, 2)

        vAddString.BeginAdd()
        f = 0
        For t1 = 1 To N1
            For t2 = 1 To N2
                vAddString.AddString(Mks(t(t1, t2)))
                ' For a 3 × 3 matrix that matches everywhere, f reaches 9, which equals N1 × N2.
                If ((t1 = t2) And (Fnzero(t(t1, t2) - 1) = 1)) Or ((t1 <> t2) And (Fnzero(t(t1, t2)) = 1)) Then
                    f = f + 1
                End If
            Next t2
        Next t1

        CstrOut = vAddString.EndAdd

        ' When every element matches, BLKtrans becomes 0 and MATidn turns t into an exact
        ' identity. The returned string was built before that, so it still holds the original
        ' near-identity values.
        If f = N1 * N2 Then
            BLKtrans = 0
            MATidn(t)
        Else
            BLKtrans = 1
        End If

        vAddString = Nothing
        MakeTransformationString = CstrOut

    End Function

    ''' <summary>
    ''' Draws metafile bytes into the area outlined by pPoint. A qualifying five-point outline is
    ''' treated as a rotated rectangle. Its side lengths give w and h, the picture is rendered
    ''' upright into an off-screen image of that size, and TranspRotate then blends it into hDC,
    ''' clipped to the outline, using OpacityPercent/100 as alpha. Every other case goes straight to
    ''' PlayByteMetafile.
    ''' </summary>
    Public Function PlayByteMetafileX(ByRef hDC As Integer, _
                ByRef xMin As Integer, _
                ByRef yMin As Integer, _
                ByRef xMax As Integer, _
                ByRef yMax As Integer, _
                ByRef pScaleWidth As Integer, _
                ByRef pScaleHeight As Integer, _
                ByRef myByte() As Byte, _
                ByRef nMapMode As Integer, _
                ByRef lMax As Integer, _
                ByRef pPoint() As POINTAPI, _
                ByRef fFileFill As Boolean, _
                ByVal fTransparent As Boolean, _
                ByRef mIndex As Integer, _
                Optional ByRef OpacityPercent As Single = 100, _
                Optional ByRef bCheckAngle As Boolean = True) As Boolean
        Dim Angle As Single
        Dim Angle1 As Single 'The angle of metafile
        Dim Angle2 As Single
        Dim L01 As Single 'Vertical sides; these are width and height
        Dim L02 As Single
        Dim h As Int32
        Dim w As Int32

        Dim TempMetaIndex As Integer
        Dim ScalePerc As Single

        Dim cx As Single
        Dim cy As Single

        Dim TempPrev As Integer
        Dim CurrHDC As Integer
        Dim currImgHandle As Integer
        Dim currHrgn As Integer
        Dim tempBrush As Integer
        Dim TempPrevBrush As Integer
        Dim rCurrent As Win.RECT

        ' Only a five-point outline whose last point repeats the first is examined for rotation.
        ' Angle stays 0 for any other outline, and also for this one when bCheckAngle is False.
        If lMax = 5 And bCheckAngle Then 'The first kind of a rotated metafile only (that is why lMax=5 and not lMax>3) !!!
            If pPoint(0).x = pPoint(4).x And pPoint(0).y = pPoint(4).y Then 'This is a closed metafile and has four or five points

                oMath(mIndex).LineInclination(pPoint(3).x, pPoint(3).y, _
                                              pPoint(0).x, pPoint(0).y, _
                                              Angle1)
                oMath(mIndex).LineInclination(pPoint(2).x, pPoint(2).y, _
                                              pPoint(1).x, pPoint(1).y, _
                                              Angle2)

                ' Angle is 90 minus the mean inclination of the opposite sides 3→0 and 2→1. When
                ' that mean is 90, Angle is 0 and the plain path below is used.
                Angle = 90 - (Angle1 + Angle2) / 2
            End If
        End If

        If Angle = 0 Then

            PlayByteMetafileX = PlayByteMetafile(hDC, xMin, yMin, xMax, yMax, _
                pScaleWidth, pScaleHeight, myByte, nMapMode, _
                lMax, pPoint, fFileFill, fTransparent, mIndex)

        Else 'Non zero angles case (rotate metafiles)
            ' h is the mean length of sides 0–3 and 1–2, and w the mean of sides 0–1 and 3–2, so a
            ' slightly uneven quadrilateral still gets one width and height. Example: sides of 99
            ' and 101 give 100.
            oMath(mIndex).Distance(pPoint(0).x, pPoint(0).y, pPoint(3).x, pPoint(3).y, L01)
            oMath(mIndex).Distance(pPoint(1).x, pPoint(1).y, pPoint(2).x, pPoint(2).y, L02)

            h = (L01 + L02) / 2

            oMath(mIndex).Distance(pPoint(0).x, pPoint(0).y, pPoint(1).x, pPoint(1).y, L01)
            oMath(mIndex).Distance(pPoint(3).x, pPoint(3).y, pPoint(2).x, pPoint(2).y, L02)

            w = (L01 + L02) / 2

            ScalePerc = OpacityPercent / 100

            ' The document's back color is kept as an OLE color for three uses: restoring oProp
            ' afterwards, filling the clipped area, and serving as TranspRotate's transparent
            ' color.
            TempMetaIndex = System.Drawing.ColorTranslator.ToOle(oCyrazo(mIndex).BackColor)
            ' The midpoint of diagonal 0–2 becomes the centre of the rotated square that
            ' TranspRotate draws.
            oMath(mIndex).LineCenter(pPoint(0).x, pPoint(0).y, pPoint(2).x, pPoint(2).y, cx, cy)

            Dim Temp As frmImageX = New frmImageX
            With Temp
                ' One extra pixel in each direction leaves room for the w × h drawing, whose right
                ' and bottom edges land on pixels w and h.
                .Picture1.Width = w + 1
                .Picture1.Height = h + 1
            End With
            modUpgradeFunctions.InitPictureboxImage(Temp.Picture1)

            Dim g As Graphics
            g = System.Drawing.Graphics.FromImage(Temp.Picture1.Image)

            ' GDI calls reach the .NET bitmap through this DC until ReleaseHdc below, so the image
            ' must not be read before then.
            TempPrev = g.GetHdc.ToInt32

            ' The off-screen render uses white as its temporary back color. The document's own
            ' setting is put back right after the call.
            oProp(mIndex).BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.White)

            'Notice xMin,yMin, and the next two parameters
            PlayByteMetafileX = PlayByteMetafile(TempPrev, 0, 0, w, h, pScaleWidth, pScaleHeight, myByte, nMapMode, _
                       lMax, pPoint, fFileFill, fTransparent, mIndex)

            oProp(mIndex).BackColor = TempMetaIndex

            g.ReleaseHdc()
            g.Dispose()

            ' TranspRotate needs a GDI bitmap handle, which comes from the VB6 picture conversion
            ' of the rendered image.
            currImgHandle = VB6.ImageToIPictureDisp(Temp.Picture1.Image).Handle

            Dim TempScale As Single

            TempScale = 1 'Transparent scale

            ' SaveDC and RestoreDC bracket the clip change, so the caller's DC keeps its own clip
            ' region. lMax − 1 points are used because the fifth point repeats the first.
            CurrHDC = LibApi.SaveDC(hDC)
            currHrgn = LibApi.CreatePolygonRgn(pPoint(0), lMax - 1, 2)
            LibApi.SelectClipRgn(hDC, currHrgn)

            ' When fully opaque, the clipped bounding rectangle is first painted in the back
            ' color, so the rotated picture is blended over a clean area rather than over earlier
            ' drawing.
            If OpacityPercent = 100 Then
                tempBrush = LibApi.CreateSolidBrush(TempMetaIndex)
                TempPrevBrush = LibApi.SelectObject(hDC, tempBrush)
                rCurrent.Top = yMin
                rCurrent.Left = xMin
                rCurrent.Right = xMax
                rCurrent.Bottom = yMax
                LibApi.FillRect(hDC, rCurrent, tempBrush)
                LibApi.SelectObject(hDC, TempPrevBrush)
                LibApi.DeleteObject(tempBrush)
            End If


            ' Alpha is OpacityPercent / 100 and the scale stays 1, so the rotated picture keeps
            ' its measured size. The back color doubles as the transparent key.
            TranspRotate(hDC, Angle, cx, cy, w, h, currImgHandle, TempMetaIndex, ScalePerc, TempScale)

            LibApi.RestoreDC(hDC, CurrHDC)
            LibApi.DeleteObject(currHrgn)
            Temp.Picture1.Image.Dispose()
            Temp.Dispose()

        End If

    End Function

    ''' <summary>
    ''' Draws metafile bytes into the box from (xMin, yMin) to (xMax, yMax) on hDC. An optional
    ''' placeable header is skipped by its key. If the standard header that follows does not look
    ''' valid, the whole buffer is decoded as an ordinary image. Otherwise it is turned into a
    ''' metafile handle and played by PlayInPictureDC. Both paths draw into a scratch bitmap cleared
    ''' to the document back color, blit it to hDC, and on request store the pixels in
    ''' oDim(mIndex).BitmapPix.
    ''' </summary>
    Public Function PlayByteMetafile(ByRef hDC As Integer, _
                            ByRef xMin As Integer, _
                            ByRef yMin As Integer, _
                            ByRef xMax As Integer, _
                            ByRef yMax As Integer, _
                            ByRef pScaleWidth As Integer, _
                            ByRef pScaleHeight As Integer, _
                            ByRef myByte() As Byte, _
                            ByRef nMapMode As Integer, _
                            ByRef lMax As Integer, _
                            ByRef pPoint() As POINTAPI, _
                            ByRef fFileFill As Boolean, _
                            ByVal fTransparent As Boolean, _
                            ByRef mIndex As Integer) As Boolean
        ' Every runtime error resumes at the next statement, so a failing call does not raise. The
        ' function returns False unless a BitBlt had already succeeded.
        On Error GoTo L0
        Dim mfh As METAFILEHEADER
        Dim mh As METAHEADER
        Dim hSizeByte As Integer
        Dim hSizeMFH As Integer
        Dim hSizeMH As Integer

        Dim CurrImag As FrmImageX
        Dim mydc As Integer
        Dim lw As Integer
        Dim lH As Integer
        Dim hmeta1 As Integer
        Dim CurrHDC As Integer
        Dim currHrgn As Integer
        Dim hDir As Integer
        Dim pPoint2 As POINTAPI
        Dim rCurr As Rectangle

        Dim ok As Boolean
        Dim strG As System.Drawing.Graphics

        ' hSizeMFH and hSizeMH come from Len of the structures, which is their VB storage size in
        ' bytes.
        hSizeByte = UBound(myByte) + 1
        hSizeMFH = Len(mfh)
        hSizeMH = Len(mh)

        ' A buffer no longer than the placeable header skips both header checks. hSizeMFH is then
        ' 0 and ok stays False, so the bytes go to the metafile path from offset 0.
        If hSizeByte > hSizeMFH Then
            CopyMemory(VarPtr(mfh), VarPtr(myByte, 0), hSizeMFH)
            ' Without the expected key the data has no placeable header, so the standard header is
            ' read from offset 0 and the later metafile call also starts at 0.
            If mfh.Key <> -1698247209 Then
                hSizeMFH = 0 'As the program may work for old versions
            End If
            If hSizeByte > hSizeMFH + hSizeMH Then
                CopyMemory(VarPtr(mh), VarPtr(myByte, hSizeMFH), hSizeMH)
                ' A standard metafile header stores its size in 16-bit words, so the value equals
                ' half the structure's byte size, and mtType is 1 or 2. Anything else sets ok, and
                ' the bytes are decoded as an ordinary image instead.
                If mh.mtHeaderSize <> hSizeMH / 2 Or (mh.mtType <> 1 And mh.mtType <> 2) Then
                    ok = True
                End If
            End If
        Else
            hSizeMFH = 0
            hSizeMH = 0
        End If

        Dim ii As Integer
        Dim jj As Integer
        Dim lRegion(,) As Integer

        If ok Then

            'This is non standard wmf, so it is loaded as an image

            CurrHDC = SaveDC(hDC)
            ' With fFileFill, output is clipped to the polygon of lMax points in pPoint. The
            ' region is deleted and the DC restored after drawing.
            If fFileFill Then
                currHrgn = CreatePolygonRgn(pPoint(0), lMax, 2)
                SelectClipRgn(hDC, currHrgn)
            End If

            ' The map mode set here lasts only until RestoreDC at the end.
            SetMapMode(hDC, nMapMode)

            lw = xMax - xMin
            lH = yMax - yMin

            ' The longer side is capped at 8000 pixels and the other side is scaled to keep the
            ' aspect ratio. Example: 16000 × 4000 becomes 8000 × 2000.
            If lw > 8000 Or lH > 8000 Then
                If lw > lH Then
                    lH = 8000 * (lH / lw)
                    lw = 8000
                Else
                    lw = 8000 * (lw / lH)
                    lH = 8000
                End If
            End If

            ' An empty or inverted box draws nothing, but the clip region and saved DC are still
            ' released below.
            If lw > 0 And lH > 0 Then

                ' The whole buffer, headers included, is handed to the System.Drawing decoder.
                Dim msIN As System.IO.MemoryStream = New IO.MemoryStream(myByte)
                Dim im As System.Drawing.Image = Drawing.Image.FromStream(msIN)
                Dim bm As Bitmap = New Bitmap(lw, lH)
                strG = Graphics.FromImage(bm)
                mydc = strG.GetHdc.ToInt32
                strG.ReleaseHdc()

                SetStretchBltMode(mydc, 4)

                SetBrushOrgEx(mydc, 0, 0, pPoint2)
                ' The scratch bitmap is cleared to the document back color before the image is
                ' stretched onto it, so transparent image areas show that color.
                ColorCls(mydc, lw, lH, oProp(mIndex).BackColor)

                rCurr.X = 0 : rCurr.Y = 0
                rCurr.Width = lw : rCurr.Height = lH
                strG.DrawImage(im, rCurr)


                ' Opaque mode copies. In transparent mode a black background uses SRCPAINT, where
                ' OR with black leaves the target unchanged. Any other background uses SRCAND,
                ' where AND with white leaves it unchanged. So only a black or a white background
                ' drops out completely.
                If fTransparent = False Then
                    hDir = BitBlt(hDC, xMin, yMin, lw, lH, mydc, 0, 0, SRCCOPY)
                Else
                    If oProp(mIndex).BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) Then 'is black
                        hDir = BitBlt(hDC, xMin, yMin, lw, lH, mydc, 0, 0, 15597766) 'SRCPAINT
                    Else
                        hDir = BitBlt(hDC, xMin, yMin, lw, lH, mydc, 0, 0, 8913094) 'SRCAND
                    End If
                End If

                ' A nonzero BitmapHandle acts as a one-time request. The rendered pixels are
                ' captured into BitmapPix together with their size, and the handle is then cleared
                ' so later draws skip the capture.
                If oDim(mIndex).BitmapHandle <> 0 Then
                    oDim(mIndex).BitmapWidth = lw
                    oDim(mIndex).BitmapHeight = lH
                    ' lRegion is 1-based in both dimensions, so index 0 holds nothing. GetPixel
                    ' reads every pixel of the scratch bitmap, and OriginTopLeft only chooses the
                    ' order in which rows are visited.
                    ReDim lRegion(lw, lH)
                    If oProp(mIndex).OriginTopLeft = False Then
                        For ii = 0 To lw - 1
                            For jj = lH - 1 To 0 Step -1
                                lRegion(ii + 1, jj + 1) = GetPixel(mydc, ii, jj)
                            Next jj
                        Next ii

                    Else
                        For ii = 0 To lw - 1
                            For jj = 0 To lH - 1
                                lRegion(ii + 1, jj + 1) = GetPixel(mydc, ii, jj)
                            Next jj
                        Next ii
                    End If
                    ' CopyArray gives oDim its own array, so later use of lRegion cannot change
                    ' the stored pixels.
                    oDim(mIndex).BitmapPix = VB6.CopyArray(lRegion)
                    oDim(mIndex).BitmapHandle = 0
                End If

                im.Dispose()

                strG.Dispose()

                msIN.Dispose()


            End If

            If fFileFill Then
                DeleteObject(currHrgn)
            End If

            Call RestoreDC(hDC, CurrHDC)

        Else

            'hSizeMFH will be always 0 for old editions!!!
            'SetMetaFileBitsEx is changed to SetMetaFileBitsBuffer in Win 9x
            'No problem here in NT, but in Win 9x (and comperatible) OSs at least

            hmeta1 = SetMetaFileBitsBuffer(hSizeByte - hSizeMFH, VarPtr(myByte, hSizeMFH))

            ' SetMetaFileBitsBuffer receives the bytes after any placeable header. A zero handle
            ' means they were not accepted, so nothing is drawn and the result stays False.
            If hmeta1 <> 0 Then

                CurrHDC = SaveDC(hDC)

                If fFileFill Then
                    currHrgn = CreatePolygonRgn(pPoint(0), lMax, 2)
                    SelectClipRgn(hDC, currHrgn)
                End If

                SetMapMode(hDC, nMapMode)

                lw = xMax - xMin
                lH = yMax - yMin

                ' Same 8000-pixel cap as the image path.
                If lw > 8000 Or lH > 8000 Then
                    If lw > lH Then
                        lH = 8000 * (lH / lw)
                        lw = 8000
                    Else
                        lw = 8000 * (lw / lH)
                        lH = 8000
                    End If
                End If

                CurrImag = New FrmImageX


                If lw > 0 And lH > 0 Then


                    Dim g As System.Drawing.Graphics


                    With CurrImag
                        ' The picture's back color is taken from the target DC's current
                        ' background color.
                        .Picture2.BackColor = ColorTranslator.FromOle(GetBkColor(hDC))
                        .Picture2.Width = lw
                        .Picture2.Height = lH
                        .Picture2.Image = New Bitmap(lw, lH)
                        g = Graphics.FromImage(.Picture2.Image)
                        mydc = g.GetHdc.ToInt32
                        SetStretchBltMode(mydc, 4)

                        SetBrushOrgEx(mydc, 0, 0, pPoint2)
                        ColorCls(mydc, lw, lH, oProp(mIndex).BackColor)

                        ' PlayInPictureDC gets the original box and map mode, while the scratch
                        ' bitmap has the capped size. The result reaches hDC only when playback
                        ' reports success.
                        If PlayInPictureDC(mydc, xMin, yMin, xMax, yMax, hmeta1, nMapMode) Then
                            If fTransparent = False Then
                                hDir = BitBlt(hDC, xMin, yMin, lw, lH, mydc, 0, 0, SRCCOPY)
                            Else
                                If oProp(mIndex).BackColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.Color.Black) Then 'is black
                                    hDir = BitBlt(hDC, xMin, yMin, lw, lH, mydc, 0, 0, 15597766) 'SRCPAINT
                                Else
                                    hDir = BitBlt(hDC, xMin, yMin, lw, lH, mydc, 0, 0, 8913094) 'SRCAND
                                End If
                            End If

                            If oDim(mIndex).BitmapHandle <> 0 Then
                                oDim(mIndex).BitmapWidth = lw
                                oDim(mIndex).BitmapHeight = lH
                                ReDim lRegion(lw, lH)
                                If oProp(mIndex).OriginTopLeft = False Then
                                    For ii = 0 To lw - 1
                                        For jj = lH - 1 To 0 Step -1
                                            lRegion(ii + 1, jj + 1) = GetPixel(mydc, ii, jj)
                                        Next jj
                                    Next ii

                                Else
                                    For ii = 0 To lw - 1
                                        For jj = 0 To lH - 1
                                            lRegion(ii + 1, jj + 1) = GetPixel(mydc, ii, jj)
                                        Next jj
                                    Next ii
                                End If
                                oDim(mIndex).BitmapPix = VB6.CopyArray(lRegion)
                                oDim(mIndex).BitmapHandle = 0
                            End If

                        End If

                        g.ReleaseHdc()
                        g.Dispose()
                        CurrImag.Picture2.Image.Dispose()

                    End With

                    CurrImag.Dispose()

                End If

                ' The metafile handle is freed whether playback succeeded or the box was empty.
                DeleteMetaFile(hmeta1)


                If fFileFill Then
                    DeleteObject(currHrgn)
                End If

                Call RestoreDC(hDC, CurrHDC)

            End If
        End If

        ' hDir holds the raw BitBlt result, and any nonzero value converts to True.
        PlayByteMetafile = hDir
        Exit Function
L0:
        Resume Next
    End Function

    ''' <summary>
    ''' When g_CurrentLCID differs from GetSystemDefaultLCID, the result is True for any text,
    ''' including empty text. Otherwise it becomes True at the first character outside the allowed
    ''' ASCII set, except CR. Apostrophe, semicolon, underscore, tab and LF are outside the set, so
    ''' "a_b" qualifies. An empty string with matching locales gives False.
    ''' </summary>
    Public Function IsUnicode(ByVal s As String) As Boolean
        'The purpose of this routine is to determine if a string
        ' is a candidate for Unicode encoding, regardless of
        'the underlying encoding
        Dim i As Integer
        'If the current LCID is not the system default then we proceed encoding as Unicode
        If g_CurrentLCID <> GetSystemDefaultLCID() Then
            IsUnicode = True
        End If

        ' The loop runs even when the locale test already set True. It stops at the first
        ' qualifying character.
        For i = 1 To Len(s)

            'Any char outside this set, except [ENTER], is a candidate for unicode
            If InStr("abcdefghijklmnopqrstuvwxyzABCDEFGHIJKLMNOPQRSTUVWXYZ0123456789 ,./\[]{}!@#$%^&*()-+=:?""", Mid(s, i, 1)) = 0 Then
                If Mid(s, i, 1) <> Chr(13) Then
                    IsUnicode = True
                    Exit For
                End If
            End If
        Next i

    End Function

    ''' <summary>
    ''' Empty input returns Nothing, the function's default, and text that is not a candidate comes
    ''' back unchanged. Candidates become "&amp;#x3" followed by 4 hex digits per UTF-16 code unit.
    ''' Example: "Ω" (U+03A9) becomes "&amp;#x303A9".
    ''' </summary>
    Public Function UnicodeHexText(ByVal sText As String) As String

        'Exit if this string is not a candidate for Unicode encoding
        Dim iPos As Integer
        If Len(sText) = 0 Then Exit Function

        If IsUnicode(sText) Then

            'The purpose of this routine is to convert from
            'an ANSI [Chinese, Russian, Greek,..] string to an
            'HTML-escaped string of the Unicode two-byte hex
            'characters. Use this function to convert non-ASCII
            'data into true Unicode.

            Dim myByteArray(((Len(sText) * 2) - 1)) As Byte
            Dim temp As String

            ' Copies the string's raw UTF-16 storage, two bytes per character with the low byte
            ' first.
            CopyMemory2(VarPtr(myByteArray, 0), _
            StrPtr(sText), Len(sText) * 2)

            ' Preallocates exactly 4 characters per input character, which the Mid$ statement then
            ' overwrites in place.
            temp = Space$(Len(sText) * 4)
            For iPos = 1 To Len(sText)

                ' Rebuilds each code unit from its low and high byte, and LeftDigit pads it to 4
                ' digits on the left: &H3A9 becomes "03A9". A code unit never needs more than 4
                ' hex digits.
                Mid$(temp, (iPos - 1) * 4 + 1, 4) = LeftDigit(4, Hex$( _
                                                       myByteArray((iPos - 1) * 2) + _
                                                       (myByteArray((iPos - 1) * 2 + 1) * 256)))
            Next iPos

            UnicodeHexText = "&#x" & PREFIX_UNICODE_HEX & temp

        Else

            UnicodeHexText = sText

        End If
    End Function

    ''' <summary>
    ''' Any text that begins with "&amp;#x3" and is longer than 4 characters is decoded, whatever
    ''' produced it; all other text is returned unchanged. Example: "&amp;#x303A9" drops its first 4
    ''' characters to leave "03A9", which is 937, which is "Ω".
    ''' </summary>
    Public Function TextFromUnicodeHex(ByVal sText As String) As String

        'The purpose of this routine is to convert from an
        'HTML-escaped string of the ANSI hex to the
        'ANSI currently used localized e.g. Chinese, Russian, ...
        'Use this function to convert non-ANSI date into true ANSI.


        Dim CharCode As Integer
        Dim ByteCode As String
        Dim j As Integer
        Dim iPos As Integer
        If InStr(sText, "&#x" & PREFIX_UNICODE_HEX) = 1 And Len(sText) > 4 Then 'It is unicode hex

            'strip off &#x3
            sText = Mid(sText, 5, Len(sText) - 4)
            ' One output character per 4 hex digits. Each code is written as two bytes at byte
            ' offset j, overwriting the placeholder spaces in the string's storage; j starts at 0.
            ByteCode = Space$(Len(sText) / 4)

            For iPos = 1 To Len(sText) / 4
                'get the hex value
                CharCode = Val("&H" & Mid(sText, (iPos - 1) * 4 + 1, 4))
                'load its bytes directly into a string
                CopyMemory2(StrPtr(ByteCode) + j, VarPtr(CharCode), 2)
                ' j advances 2 bytes per character because the string stores 2 bytes per
                ' character.
                j = j + 2
            Next iPos

            TextFromUnicodeHex = ByteCode

        Else   'leave it no change

            TextFromUnicodeHex = sText

        End If

    End Function

    ''' <summary>
    ''' okisn becomes 1 when every character is a digit, a period or a character listed in epitr,
    ''' and stays 0 at the first other character. An empty h gives 1, and several periods pass, so
    ''' "1.2.3" is accepted.
    ''' </summary>
    Public Sub CheckIfStrIsNumber(ByRef h As String, ByRef okisn As Short, ByRef epitr As String)
        Dim i As Short
        Dim j As String
        Dim a2 As Single

        okisn = 0

        For i = 1 To Len(h)

            j = Mid(h, i, 1)
            a2 = Asc(j)
            If (a2 < 48 Or a2 > 57) And a2 <> 46 Then
                If Len(epitr) = 0 Then
                    Exit Sub
                Else
                    If InStr(epitr, Chr(a2)) = 0 Then
                        Exit Sub
                    End If
                End If
            End If
        Next i

        okisn = 1

    End Sub

    ''' <summary>
    ''' DateString has the form MM-dd-yyyy, so the two Mid$ calls join month and day: 15 March gives
    ''' "0315", which is 315. kc becomes the square root of the absolute value of SerialNum plus
    ''' that number, so it changes from day to day.
    ''' </summary>
    Public Sub Numberfromdate(ByRef kc As Double)

        Dim m, m1, dat1 As Single

        dat1 = Val(Mid$(DateString, 1, 2) & Mid$(DateString, 4, 2))
        m1 = (dat1 Mod 13) * 100
        m = (9999 - dat1) Xor (m1)
        kc = SerialNum + dat1
        kc = Math.Sqrt(Math.Abs(kc))
    End Sub

    ''' <summary>
    ''' Builds a code from Numberfromdate's day value and SerialNum: kc divided by SerialNum/1000,
    ''' plus 1.33 times that quotient. Str puts a leading space before non-negative numbers, so the
    ''' text is compared including that space.
    ''' </summary>
    Public Sub CheckOkPassW(ByRef okkod As String)

        Dim kc As Double
        Dim daasd As Double

        Numberfromdate(kc)
        daasd = SerialNum / 1000
        kc = kc / daasd + daasd * 1.33
        okkod = Str(kc)


    End Sub

    ''' <summary>
    ''' Same steps as CheckOkPassW, except that daasd / 3.33 is subtracted, so the two codes differ
    ''' for the same day.
    ''' </summary>
    Public Sub MakeOkPassW(ByRef okkod As String)

        Dim kc As Double
        Dim daasd As Double

        Numberfromdate(kc)
        daasd = SerialNum / 1000
        kc = kc / daasd - daasd / 3.33
        okkod = Str(kc)

    End Sub

    Public Sub GetCountry(ByRef Country As Short, ByRef mIndex As Integer)
        Country = oDim(mIndex).GetCountry
    End Sub

    Public Sub ButtonShow(ByRef updnb As Short, ByRef pictfl As String, ByRef xt1 As Short, ByRef yt1 As Short, ByRef xt2 As Short, ByRef yt2 As Short, ByRef atr As Short)


    End Sub

    ''' <summary>
    ''' Reads four values in order from the open file number nm, so the file must hold them in a1 to
    ''' a4 order.
    ''' </summary>
    Public Sub ComInputInt4(ByRef nm As Short, ByRef a1 As Short, ByRef a2 As Short, ByRef a3 As Short, ByRef a4 As Short)
        Input(nm, a1)
        Input(nm, a2)
        Input(nm, a3)
        Input(nm, a4)
    End Sub

    ''' <summary>
    ''' Closes any file still using nm before opening fl for output, which creates the file or
    ''' empties an existing one.
    ''' </summary>
    Public Sub OpenForOutAsciiFile(ByRef fl As String, ByRef nm As Short)

        FileFree(nm)
        FileClose(nm)
        FileOpen(nm, fl, OpenMode.Output)

    End Sub

    ''' <summary>
    ''' Returns False and sets nm to 0 when fl does not exist, so callers must check before reading
    ''' from nm.
    ''' </summary>
    Public Function OpenForInAsciiFile(ByRef fl As String, ByRef nm As Short) As Boolean
        If Not IsFile(fl) Then
            nm = 0
            Exit Function
        End If
        FileFree(nm)
        FileClose(nm)
        FileOpen(nm, fl, OpenMode.Input)
        OpenForInAsciiFile = True
    End Function

    Public Sub GivSameVal8Int(ByRef iVal As Short, ByRef k1 As Short, ByRef k2 As Short, ByRef k3 As Short, ByRef k4 As Short, ByRef k5 As Short, ByRef k6 As Short, ByRef k7 As Short, ByRef k8 As Short)

        k1 = iVal
        k2 = iVal
        k3 = iVal
        k4 = iVal
        k5 = iVal
        k6 = iVal
        k7 = iVal
        k8 = iVal


    End Sub

    Public Sub sizeofheader(ByRef sfil As String, ByRef reclen As Single, ByRef headernum As Single)
    End Sub

    ''' <summary>
    ''' erk is 0 after a launch and 5 when FnExist returns 1 for the resolved program name, the same
    ''' test that makes GetMessage give up on its file. The command line is the program name and
    ''' comfile joined by one space, with no quoting.
    ''' </summary>
    Public Sub ExecProgram(ByRef fl As String, ByRef comfile As String, ByRef erk As Short)

        Dim kii, kii1 As String


        erk = 0
        findProgProgram(fl, kii)

        If FnExist(kii) = 1 Then
            erk = 5 'Nonspecified default program

        Else
            kii1 = kii & " " & comfile
            ExecCmd(kii1)
        End If


    End Sub

    ''' <summary>
    ''' Passing −2 makes GetMessage reload its table even when one is already loaded. The text
    ''' output is discarded.
    ''' </summary>
    Public Sub ResetMessage(ByRef mIndex As Integer)
        Dim myMessage As String
        GetMessage(CType(-2, Short), myMessage, mIndex)
    End Sub

    ''' <summary>
    ''' Keeps message lines in static storage across calls. On first use, or when vav is −2, it
    ''' loads "msg&lt;country&gt;.opt" from sDirOpt: a count, then one line per message, each passed
    ''' through dejikena and midlken. vav −1 clears the table. Any other vav returns message number
    ''' vav, counting from 1, or Nothing when vav is past the end.
    ''' </summary>
    Public Sub GetMessage(ByRef vav As Short, ByRef ms As String, ByRef mIndex As Integer)

        Static kod As Short
        Static msgcount As Short
        Static msgarr() As String
        Dim fname As String
        Dim kod1 As Short
        Dim m As Short
        Dim CoutCountry As Short

        If kod = 0 Or vav = -2 Then

            If vav = -1 Then GoTo ex

            GetCountry(CoutCountry, mIndex)

            fname = oDim(o_index).sDirOpt & "msg" & Fnsti(CoutCountry) & ".opt"
            ' When the file test fails, kod stays 0 so the next call tries again, and ms keeps the
            ' value the caller passed in.
            If FnExist(fname) = 1 Then GoTo ex


            OpenForInAsciiFile(fname, kod1)

            Input(kod1, msgcount)

            ' Slot 0 stays empty, and messages occupy 1..msgcount.
            ReDim msgarr(msgcount)

            For m = 1 To msgcount
                msgarr(m) = LineInput(kod1)
                dejikena(msgarr(m))
                midlken(msgarr(m))
            Next m

            FileClose(kod1)

            kod = 1
            fname = Nothing
            ' A reload request ends here without returning a message.
            If vav = -2 Then Exit Sub

        Else

            If vav = -1 Then

                Erase msgarr
                kod = 0
                msgcount = 0

                Exit Sub

            End If

        End If

        ' vav 0 returns the empty slot 0, which is Nothing.
        If vav <= msgcount Then
            ms = msgarr(vav)
            Exit Sub
        End If

        ms = Nothing

ex:
    End Sub

    Public Sub midlken(ByRef h As String)
        ' ALLAGE AN KRATA POLLA EINAI TO MIKROTERO APO TROUS DUO xarakTHRES
        ' kai an ta krata poll eina ise me duo oi xaraktires ginete kenos


        If Len(h) < 3 Then
            h = Nothing
            Exit Sub
        End If

        ' Drops the first and last characters: a line "[Open]" becomes "Open", and "ab" has
        ' already become Nothing above.
        h = Mid(h, 2, Len(h) - 2)

    End Sub

    ''' <summary>
    ''' Reads a string from the Short array, treated as 2 × UBound bytes, starting at byte apo. The
    ''' length of h sets how many bytes are read. A range past totalbytes is shortened and h resized
    ''' to match. Example: apo 9, Len(h) 4 and totalbytes 10 give 2 bytes, and h becomes 2 spaces.
    ''' </summary>
    Public Sub midofarr(ByRef Temp() As Short, ByRef apo As Single, ByRef totalbytes As Single, ByRef h As String)
        Dim bytes As Single

        If totalbytes > UBound(Temp) * 2 Then Exit Sub

        bytes = Len(h)
        If bytes = 0 Then Exit Sub

        If apo + bytes - 1 > totalbytes Then
            bytes = totalbytes - apo + 1
            h = Space(bytes)
        End If

        ApoArrString(Temp, apo, bytes, h)

    End Sub

    ''' <summary>
    ''' Writes h into the array at byte apo. Nothing is written when h is empty or when its end
    ''' would pass the array's byte capacity, so a write is never partial.
    ''' </summary>
    Public Sub midtoarr(ByRef Temp() As Short, ByRef apo As Single, ByRef totalbytes As Single, ByRef h As String)
        Dim bytes As Single

        If totalbytes > UBound(Temp) * 2 Then Exit Sub

        bytes = Len(h)
        If bytes = 0 Then Exit Sub
        If apo + bytes - 1 > UBound(Temp) * 2 Then Exit Sub

        bytes = Len(h)
        StoArrString(Temp, apo, bytes, h)

    End Sub

    ''' <summary>
    ''' Splits the global drive into its first two characters and the rest, calling driv first when
    ''' it is empty. Example: "C:\work" gives "C:" and "\work", while "C:" gives "C:" and Nothing.
    ''' </summary>
    Public Sub GetMyDriveDir(ByRef drve As String, ByRef dirct As String)

        If Len(drive) = 0 Then
            driv(drive)
        End If

        drve = Nothing
        dirct = Nothing

        If Len(drive) <> 0 Then
            drve = Mid(drive, 1, 2)
            If Len(drive) > 2 Then
                dirct = Right(drive, Len(drive) - 2)
            End If
        End If


    End Sub

    ''' <summary>
    ''' An empty part leaves the current drive or directory as it is.
    ''' </summary>
    Public Sub SetMyDriveDir(ByRef drve As String, ByRef dirct As String)


        If Len(drve) <> 0 Then ChDrive(drve)
        If Len(dirct) <> 0 Then ChDir(dirct)
    End Sub

    ''' <summary>
    ''' After mikra, the marker "[ED]" is replaced by the first line of ins.opt in sDirOpt, which is
    ''' also passed through mikra. Every other name is returned as it stands.
    ''' </summary>
    Public Sub findProgProgram(ByRef fl As String, ByRef execfl As String)

        Dim sNo As Short
        Dim dUaa As String

        mikra(fl)

        If fl = "[ED]" Then
            dUaa = oDim(o_index).sDirOpt & "ins.opt"
            If IsFile(dUaa) Then
                dUaa = oDim(o_index).sDirOpt & "ins.opt"
                OpenForInAsciiFile(dUaa, sNo)
                fl = LineInput(sNo)
                mikra(fl)
            End If
        End If
        FileClose(sNo)

        execfl = fl

    End Sub

    ''' <summary>
    ''' Waits on the calling thread for X seconds, sleeping in 0.01-second steps; a wait across
    ''' midnight, where Timer starts again at 0, ends on time. No messages are processed meanwhile.
    ''' </summary>
    Public Sub DELAYTIME(ByRef X As Double)

        Dim tst As Double
        ' Example of a wait crossing midnight: start 86399.50 and now 0.30 give (0.30 − 86399.50 +
        ' 86400) Mod 86400 = 0.80 s elapsed.
        tst = Math.Round(DateAndTime.Timer, 2)
        Do : System.Threading.Thread.Sleep(10) : Loop While (Math.Round(DateAndTime.Timer, 2) - tst + 86400) Mod 86400 < X

    End Sub

    Public Sub parakalo()

    End Sub

    Public Sub inpstr(ByRef ss As String, ByRef le As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef atr As Single, ByRef cs As String, ByRef teleia As Single)

    End Sub

    Public Sub hxos()

    End Sub

    ''' <summary>
    ''' Fills the array's bytes from byte apo to the end with Value. The capacity is 2 × UBound
    ''' bytes, and the count is that total minus apo − 1, both passed through Fni. SegofDynar
    ''' locates the array's storage for FilChar.
    ''' </summary>
    Public Sub FilAllArray(ByRef Temp() As Short, ByRef apo As Single, ByRef Value As Short)
        Dim totalbytes As Single
        Dim BegSeg As Short
        Dim BegOf As Short
        Dim endOf As Short
        Dim EndSeg As Short


        totalbytes = UBound(Temp) * 2

        endOf = Fni(totalbytes)
        BegOf = Fni(apo - 1)
        endOf = endOf - BegOf

        SegofDynar(VarPtr(Temp, 0), BegSeg, EndSeg)

        FilChar(endOf, BegOf, BegSeg, EndSeg, Value)


    End Sub

    ''' <summary>
    ''' The outputs are fixed and scr is not read: cells are 8 pixels high and Bits is 8.
    ''' </summary>
    Public Sub scrparametr(ByRef scr As Short, ByRef mmy As Integer, ByRef Bits As Single, ByRef gradr As Integer)

        mmy = 8
        gradr = &HB000S
        Bits = 8

    End Sub

    ''' <summary>
    ''' Converts the 1-based text cell (X, Y) into an inclusive pixel box, using the cell sizes from
    ''' scrparametr. Example with 8 × 8 cells: X 3 and Y 2 give (16, 8)–(23, 15).
    ''' </summary>
    Public Sub textgraphics(ByRef X As Integer, ByRef Y As Integer, ByRef gx1 As Integer, ByRef gy1 As Integer, ByRef gx2 As Integer, ByRef gy2 As Integer)
        Dim pix As Single
        Dim kathetos As Integer
        Dim bagr As Integer

        scrparametr(screenmode, kathetos, pix, bagr)
        bagr = kathetos
        gx1 = (X - 1) * pix
        gy1 = (Y - 1) * kathetos
        gx2 = gx1 + pix - 1
        gy2 = gy1 + kathetos - 1

    End Sub

    ''' <summary>
    ''' Reads bytes at byte offset apo from the memory given by fseg and setoff. One byte returns
    ''' its character code, and two bytes pass through cvi. Sizes other than 1, 2 and 4 return 0
    ''' before anything is read.
    ''' </summary>
    Public Function FnFrombw(ByRef fseg As Short, ByRef setoff As Short, ByRef apo As Single, ByRef bytes As Single) As Single
        Dim int1 As Short
        Dim myseg As Short
        Dim apo1 As Short
        Dim endseg As Short
        Dim a As String

        If bytes <> 1 And bytes <> 2 And bytes <> 4 Then
            FnFrombw = 0
            Exit Function
        End If

        int1 = bytes

        a = Space(bytes)

        apo1 = Fni(apo - 1)
        AddToOffset(fseg, setoff, apo1, myseg, endseg)

        MoveBytesToString(int1, myseg, endseg, a)

        If bytes = 1 Then
            FnFrombw = Asc(a)
        ElseIf bytes = 2 Then
            FnFrombw = cvi(a)
        End If
        a = Nothing
    End Function

    Public Sub ReaLshowpcx(ByRef PCXFile As String, ByRef X As Short, ByRef Y As Short, ByRef mthpcx As Short, ByRef xle As Single, ByRef yle As Single, ByRef atr As Short)
    End Sub

    ''' <summary>
    ''' Raises Lines to the first value at or above it that both mmy and vav divide, stepping by 1.
    ''' Example: 10, 4 and 6 give 12. A value that is already a common multiple is left unchanged.
    ''' </summary>
    Public Sub koinopolapl(ByRef Lines As Single, ByRef mmy As Short, ByRef vav As Short)

        Do While Lines Mod mmy <> 0 Or Lines Mod vav <> 0
            Lines = Lines + 1
        Loop

    End Sub

    Public Sub SaveScreenBox(ByRef tx1 As Integer, ByRef ty1 As Integer, ByRef tx2 As Integer, ByRef ty2 As Integer, ByRef basH As String, ByRef ScreenF As String)

    End Sub

    Public Sub LoadScreenBox(ByRef tx1 As Integer, ByRef ty1 As Integer, ByRef basH As String, ByRef ScreenF As String)

    End Sub

    Public Sub graphlocatecurs(ByRef onoff As Object, ByRef xcpos As Short, ByRef ycpos As Short)

    End Sub

    Public Sub scrdspb(ByRef h As String, ByRef X As Short, ByRef Y As Short, ByRef a As Short)

    End Sub

    Public Sub scrgetb(ByRef h As String, ByRef X As Short, ByRef Y As Short, ByRef l As Short)

    End Sub

    ''' <summary>
    ''' Stores the mouse type on the shared o_index object before Mouseins runs, so Mouseins sees
    ''' the new type.
    ''' </summary>
    Public Sub MouseSetup(ByRef Sxdmoustyp As Single)

        oDim(o_index).MouseType = Sxdmoustyp
        oModLb1(o_index).Mouseins()

    End Sub

    ''' <summary>
    ''' Reverses MakeTransformationString: each element is read from 4 characters with cvs, row by
    ''' row from row and column 1. When every element matches the identity, BLKtrans becomes 0 and t
    ''' becomes an exact identity. Otherwise BLKtrans keeps the value passed in. Errors from a short
    ''' string resume at the next statement.
    ''' </summary>
    Public Sub MakeTransArray(ByRef t(,) As Single, ByRef trns As String, ByRef BLKtrans As Short)
        On Error GoTo ex
        Dim t1, t2, N1, N2, kou As Short


        N1 = UBound(t, 1)
        N2 = UBound(t, 2)

        kou = 1
        Dim f As Short = 0
        For t1 = 1 To N1
            For t2 = 1 To N2
                t(t1, t2) = cvs(Mid(trns, kou, 4))
                kou = kou + 4
                If (t1 = t2 And Fnzero(t(t1, t2) - 1) = 1) Or (t1 <> t2 And Fnzero(t(t1, t2)) = 1) Then
                    f = f + 1
                End If
            Next t2
        Next t1

        If f = N1 * N2 Then
            BLKtrans = 0
            MATidn(t)
        End If

        Exit Sub
ex:
        Resume Next
    End Sub

    ''' <summary>
    ''' okxym becomes 1 only when none of the four coordinates holds the −1 marker.
    ''' </summary>
    Public Sub CheckOldXYm(ByRef oldx1m As Short, ByRef oldy1m As Short, ByRef oldx2m As Short, ByRef oldy2m As Short, ByRef okxym As Short)

        okxym = 0
        If oldx1m = -1 Then Exit Sub
        If oldy1m = -1 Then Exit Sub
        If oldx2m = -1 Then Exit Sub
        If oldy2m = -1 Then Exit Sub
        okxym = 1

    End Sub

    ''' <summary>
    ''' One call can update both bounds when they start inverted, as SetDrawMaxMin leaves them. With
    ''' max −e and min e, the first value becomes both.
    ''' </summary>
    Public Sub FindMaxMin(ByRef ax1 As Single, ByRef amaxx As Single, ByRef aminx As Single)
        On Error GoTo ex
        If ax1 > amaxx Then amaxx = ax1
        If ax1 < aminx Then aminx = ax1
        Exit Sub
ex:
        Resume Next
    End Sub

    Public Sub FindMaxMinXY(ByRef sx1 As Single, ByRef sy1 As Single, ByRef MaxPx As Single, ByRef MinPx As Single, ByRef MaxPy As Single, ByRef MinPy As Single)

        FindMaxMin(sx1, MaxPx, MinPx)
        FindMaxMin(sy1, MaxPy, MinPy)

    End Sub

    ''' <summary>
    ''' After SwapSingle is applied to the box's corner pair and to the window's, the box is slid
    ''' back inside the window on each axis, keeping its width and height. Example: window x 0..100
    ''' and box 90..120 give 70..100. A box wider than the window ends up aligned with the window's
    ''' maximum.
    ''' </summary>
    Public Sub checkzXYZ(ByRef zx1 As Single, ByRef zy1 As Single, ByRef zx2 As Single, ByRef zy2 As Single, ByRef wdminx As Single, ByRef wdmaxx As Single, ByRef wdminy As Single, ByRef wdmaxy As Single)

        SwapSingle(zx1, zy1, zx2, zy2)
        SwapSingle(wdminx, wdminy, wdmaxx, wdmaxy)

        If zx1 < wdminx Then
            zx2 = wdminx + (zx2 - zx1)
            zx1 = wdminx
        End If

        If zx2 > wdmaxx Then
            zx1 = wdmaxx - (zx2 - zx1)
            zx2 = wdmaxx
        End If

        If zy1 < wdminy Then
            zy2 = wdminy + (zy2 - zy1)
            zy1 = wdminy
        End If

        If zy2 > wdmaxy Then
            zy1 = wdmaxy - (zy2 - zy1)
            zy2 = wdmaxy
        End If

    End Sub

    Public Sub FindMaxMinXYZ(ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single)
        FindMaxMin(x1, dmaxx, dminx)
        FindMaxMin(y1, dmaxy, dminy)
        FindMaxMin(z1, dmaxz, dminz)
    End Sub

    ''' <summary>
    ''' Finds the real roots of a·y² + B·y + c = 0. SolveDn becomes 0 when a is 0 or the
    ''' discriminant is negative, and the roots are then left untouched. Example: 1, −3 and 2 give d
    ''' 1 and the roots 2 and 1.
    ''' </summary>
    Public Sub SolveSystem2(ByRef a As Double, ByRef B As Double, ByRef c As Double, ByRef y1 As Double, ByRef y2 As Double, ByRef SolveDn As Short)
        SolveDn = 1
        Dim d As Double
        d = B ^ 2 - 4 * a * c
        If a = 0 Or d < 0 Then SolveDn = 0 : Exit Sub
        y1 = (-B + Math.Sqrt(d)) / (2 * a)
        y2 = (-B - Math.Sqrt(d)) / (2 * a)
    End Sub

    ''' <summary>
    ''' Cohen–Sutherland outcode: bit 1 means left of mnx, 4 right of mxx, 2 below mny and 8 above
    ''' mxy. 0 means inside or on the border.
    ''' </summary>
    Public Sub psacodes(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef X As Single, ByRef Y As Single)
        On Error GoTo ex
        c = 0
        If X < mnx Then
            c = c Or 1
        ElseIf X > mxx Then
            c = c Or 4
        End If
        If Y < mny Then
            c = c Or 2
        ElseIf Y > mxy Then
            c = c Or 8
        End If
        Exit Sub
ex:
        Resume Next
    End Sub

    ''' <summary>
    ''' Moves (rx1, ry1) along the segment onto the first boundary flagged in c, checked in the
    ''' order 1, 2, 4, 8, and leaves the other end alone. Example with mnx 0: the segment (−10, 0)
    ''' to (10, 10) gets its first point moved to (0, 5). A segment parallel to that boundary is
    ''' left unchanged.
    ''' </summary>
    Public Sub psamake(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef c As Short, ByRef rx1 As Single, ByRef ry1 As Single, ByRef rx2 As Single, ByRef ry2 As Single)

        Dim dx As Single
        Dim dy As Single

        If c = 0 Then Exit Sub
        dx = rx2 - rx1 : dy = ry2 - ry1
        If c And 1 Then
            If dx = 0 Then Exit Sub
            ry1 = ry1 + dy * (mnx - rx1) / dx
            rx1 = mnx
        ElseIf c And 2 Then
            If dy = 0 Then Exit Sub
            rx1 = rx1 + dx * (mny - ry1) / dy
            ry1 = mny
        ElseIf c And 4 Then
            If dx = 0 Then Exit Sub
            ry1 = ry1 + dy * (mxx - rx1) / dx
            rx1 = mxx
        ElseIf c And 8 Then
            If dy = 0 Then Exit Sub
            rx1 = rx1 + dx * (mxy - ry1) / dy
            ry1 = mxy
        End If

    End Sub

    ''' <summary>
    ''' Repeats outcode clipping until a decision is reached. okey 1 means both ends are inside
    ''' after clipping. okey 2 means rejected: both ends are beyond the same side, or inwin is 1 and
    ''' an end is outside. okey 3 means nowsct is nonzero and at least one end is inside; this test
    ''' comes before any clipping.
    ''' </summary>
    Public Sub psalidisiline(ByRef nowsct As Short, ByRef inwin As Short, ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef okey As Short)

        Dim c1, c2 As Short

        okey = 0

        Do While okey = 0
            psacodes(mnx, mny, mxx, mxy, c1, x1, y1)
            psacodes(mnx, mny, mxx, mxy, c2, x2, y2)

            If inwin = 1 And (c1 <> 0 Or c2 <> 0) Then
                okey = 2
            ElseIf (c1 = 0 Or c2 = 0) And nowsct <> 0 Then
                okey = 3
            ElseIf ((c1 Or c2) = 0) Then
                okey = 1
            ElseIf ((c1 And c2) <> 0) Then
                okey = 2
            Else
                ' Only one endpoint moves per pass, and the outcodes are recomputed at the top of
                ' the loop. The second psamake runs only when the first point was already inside.
                psamake(mnx, mny, mxx, mxy, c1, x1, y1, x2, y2)
                If c1 = 0 Then psamake(mnx, mny, mxx, mxy, c2, x2, y2, x1, y1)
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Same loop as psalidisiline without the inwin and nowsct early exits, so it returns only 1
    ''' (inside after clipping) or 2 (rejected).
    ''' </summary>
    Public Sub psalidisilineW(ByRef mnx As Single, ByRef mny As Single, ByRef mxx As Single, ByRef mxy As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef okey As Short)

        Dim c1, c2 As Short

        okey = 0

        Do While okey = 0
            psacodes(mnx, mny, mxx, mxy, c1, x1, y1)
            psacodes(mnx, mny, mxx, mxy, c2, x2, y2)

            If ((c1 Or c2) = 0) Then
                okey = 1
            ElseIf ((c1 And c2) <> 0) Then
                okey = 2
            Else
                psamake(mnx, mny, mxx, mxy, c1, x1, y1, x2, y2)
                If c1 = 0 Then psamake(mnx, mny, mxx, mxy, c2, x2, y2, x1, y1)
            End If
        Loop

    End Sub

    Public Sub LineMinMaxXYZ(ByRef dminx As Single, ByRef dmaxx As Single, ByRef dminy As Single, ByRef dmaxy As Single, ByRef dminz As Single, ByRef dmaxz As Single, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single)

        FindMaxMinXYZ(x1, y1, z1, dmaxx, dminx, dmaxy, dminy, dmaxz, dminz)
        FindMaxMinXYZ(x2, y2, z2, dmaxx, dminx, dmaxy, dminy, dmaxz, dminz)

    End Sub

    ''' <summary>
    ''' Returns False when UboundSngX gives 0. Otherwise the bounds are seeded from point 1, so no
    ''' sentinel range is needed.
    ''' </summary>
    Public Function FindXYZMinMax(ByRef x1() As Single, ByRef y1() As Single, ByRef z1() As Single, ByRef pMinx As Single, ByRef pMiny As Single, ByRef pMinz As Single, ByRef pMaxx As Single, ByRef pMaxy As Single, ByRef pMaxz As Single) As Boolean

        Dim i As Integer
        Dim N As Integer


        N = UboundSngX(x1)
        If N = 0 Then Exit Function
        pMinx = x1(1) : pMiny = y1(1) : pMinz = z1(1)
        pMaxx = x1(1) : pMaxy = y1(1) : pMaxz = z1(1)
        For i = 1 To N
            FindMaxMinXYZ(x1(i), y1(i), z1(i), pMaxx, pMinx, pMaxy, pMiny, pMaxz, pMinz)
        Next i
        FindXYZMinMax = True

    End Function

    ''' <summary>
    ''' Sets the bounds inverted so that the first FindMaxMin call sets both max and min. e must
    ''' exceed every coordinate expected.
    ''' </summary>
    Public Sub SetDrawMaxMin(ByRef dmaxx As Single, ByRef dminx As Single, ByRef dmaxy As Single, ByRef dminy As Single, ByRef dmaxz As Single, ByRef dminz As Single, ByRef e As Single)

        dmaxx = -e
        dminx = e
        dmaxy = -e
        dminy = e
        dmaxz = -e
        dminz = e

    End Sub

    Public Sub DejikenaMikra(ByRef h As String)

        dejikena(h)
        mikra(h)

    End Sub

    ''' <summary>
    ''' Writes each of the Single's 4 bytes, in getSngBytes order, as 8 binary digits from most
    ''' significant to least, followed by a space. Example: byte 5 gives "00000101 ". The 255 branch
    ''' produces the same text as the loop would.
    ''' </summary>
    Public Function ShowSingleBits(ByRef s1 As Single) As String
        On Error GoTo ex
        Dim kid As Integer
        Dim kod As Integer
        Dim i As Short
        Dim a0 As New VB6.FixedLengthString(4)


        getSngBytes(s1, a0.Value)

        For i = 1 To Len(a0.Value)
            kid = Asc(Mid(a0.Value, i, 1))
            If kid = 255 Then
                ShowSingleBits = ShowSingleBits & "11111111"
            Else
                For kod = 7 To 0 Step -1
                    If (kid And (2 ^ kod)) <> 0 Then
                        ShowSingleBits = ShowSingleBits & "1"
                    Else
                        ShowSingleBits = ShowSingleBits & "0"
                    End If
                Next kod
            End If
            ShowSingleBits = ShowSingleBits & " "
        Next i
        Exit Function
ex:
        Resume Next
    End Function

    Public Sub FindMaxMinLong(ByRef ax1 As Integer, ByRef amaxx As Integer, ByRef aminx As Integer)
        If ax1 > amaxx Then amaxx = ax1
        If ax1 < aminx Then aminx = ax1
    End Sub

    Public Sub FindMaxMinXYLong(ByRef sx1 As Integer, ByRef sy1 As Integer, ByRef MaxPx As Integer, ByRef MinPx As Integer, ByRef MaxPy As Integer, ByRef MinPy As Integer)
        FindMaxMinLong(sx1, MaxPx, MinPx)
        FindMaxMinLong(sy1, MaxPy, MinPy)
    End Sub

    ''' <summary>
    ''' Writes the "CUSTOM" resource named by the upper-cased file name into myDirOpt, only when
    ''' that file is missing. An existing file is never overwritten.
    ''' </summary>
    Public Sub CreateOptFile(ByRef myDirOpt As String, ByRef sOptFile As String)
        Dim myFullName As String
        Dim iFile As Short
        Dim mybytes() As Byte

        myFullName = NormalizePath(myDirOpt) & sOptFile
        If IsFile(myFullName) Then Exit Sub

        mybytes = LoadResData(UCase(sOptFile), "CUSTOM")

        iFile = FreeFile()
        FileOpen(iFile, NormalizePath(myDirOpt) & sOptFile, OpenMode.Binary)
        FilePut(iFile, mybytes)
        FileClose(iFile)

    End Sub

    ''' <summary>
    ''' Fourteen fixed names plus four numbered families for 1 to 5 give 34 files. Because
    ''' CreateOptFile upper-cases the resource name, "s2" and "lType" are looked up as "S2" and
    ''' "LTYPE".
    ''' </summary>
    Public Sub CreateAllOptFiles(Optional ByRef myDirOpt As String = Nothing)
        Dim myFullName As String
        Dim i As Integer
        Dim ext As String

        ext = ".OPT"

        myFullName = "S4" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "S8" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "S3" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "S7" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "s2" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "S6" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "s1" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "S5" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "S0" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "DXFHEAD2" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "SETUP" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "GRDXF" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "lType" & ext
        CreateOptFile(myDirOpt, myFullName)
        myFullName = "DXFHEAD1" & ext
        CreateOptFile(myDirOpt, myFullName)


        For i = 1 To 5
            myFullName = "ALPHA" & VB6.Format(i) & ext
            CreateOptFile(myDirOpt, myFullName)
            myFullName = "MSG" & VB6.Format(i) & ext
            CreateOptFile(myDirOpt, myFullName)
            myFullName = "SETUPM" & VB6.Format(i) & ext
            CreateOptFile(myDirOpt, myFullName)
            myFullName = "SXDM" & VB6.Format(i) & ext
            CreateOptFile(myDirOpt, myFullName)

        Next i


    End Sub

#End Region

#Region "FromCyrazoHard.aspx"


    ''' <summary>
    ''' A comma at any position counts, including the first.
    ''' </summary>
    Public Function isValidLineStyle(ByRef sLineStyle As String) As Boolean

        If InStr(sLineStyle, ",") Then isValidLineStyle = True

    End Function

    ''' <summary>
    ''' Example: "DOT, 0, -0.25" gives "DOT" and " 0, -0.25". A leading comma or no comma returns
    ''' False with both outputs Nothing, and a trailing comma leaves sRestData Nothing.
    ''' </summary>
    Public Function GetLineStyleName(ByRef sLineStyleStr As String, ByRef sName As String, ByRef sRestData As String) As Boolean
        Dim iPos As Short
        iPos = InStr(sLineStyleStr, ",")
        If iPos > 1 Then
            GetLineStyleName = True
            sName = Mid(sLineStyleStr, 1, iPos - 1)
            If Len(sLineStyleStr) - iPos > 0 Then
                sRestData = Mid(sLineStyleStr, iPos + 1, Len(sLineStyleStr) - iPos)
            Else
                sRestData = Nothing
            End If
        Else
            sName = Nothing
            sRestData = Nothing
        End If
    End Function

    ''' <summary>
    ''' Bracketed parts are removed first, then the text is split at commas by TokenTextLines and
    ''' avData is read from index 1. The first token becomes the trimmed, upper-cased name, and the
    ''' rest go through Val into StyleData(1..count). Example: "CENTER, 1.25, -0.25, 0.25, -0.25"
    ''' returns 4. A name alone returns 0 and leaves both outputs untouched.
    ''' </summary>
    Public Function AnalyzeLineStyle(ByRef sLineStyleStr As String, ByRef sName As String, ByRef StyleData() As Single) As Integer
        Dim avData() As String
        Dim j, cTokens As Integer
        On Error GoTo ex
        If sLineStyleStr = Nothing Then Exit Function
        Dim mydeli As String = ","
        Dim nCopiesTot As Integer = 0
        cTokens = prgSxd4.TokenTextLines(RemoveLineStyleComplexInfo(sLineStyleStr), mydeli, avData, nCopiesTot)
        If cTokens > 1 Then
            sName = UCase(Trim(avData(1)))
            cTokens = cTokens - 1
            AnalyzeLineStyle = cTokens
            ReDim StyleData(cTokens)
            For j = 1 To cTokens
                StyleData(j) = Val(avData(j + 1))
            Next j
        End If
        Exit Function
ex:
        Resume Next
    End Function

    ''' <summary>
    ''' Removes each "[...]" span from the first "[" to the first "]", then collapses ",,". Example:
    ''' "A,1,[X,2],3" becomes "A,1,,3" and then "A,1,3". Replace removes every copy of the same
    ''' bracketed text at once.
    ''' </summary>
    Private Function RemoveLineStyleComplexInfo(ByVal sLineStyleStr As String) As String
        Dim sNewStr As String
        Dim iPos As Short
        Dim iPosE As Short
        sNewStr = sLineStyleStr
        iPos = InStr(1, sNewStr, "[")
        Do While iPos
            iPosE = InStr(1, sNewStr, "]")
            sNewStr = Replace(sNewStr, Mid(sNewStr, iPos, iPosE - iPos + 1), Nothing)
            sNewStr = Replace(sNewStr, ",,", ",")
            iPos = InStr(1, sNewStr, "[")
        Loop
        RemoveLineStyleComplexInfo = sNewStr
    End Function
    ''' <summary>
    ''' Fills slots 1..8 with slot 0 empty and returns 8. Each entry follows the name-then-values
    ''' form that AnalyzeLineStyle parses.
    ''' </summary>
    Public Function GetDefaultLineStyles(ByRef sLinStyle() As String) As Integer
        Dim i As Single
        i = 8
        ReDim sLinStyle(i)
        sLinStyle(1) = "DASHED, 0.5, -0.25"
        sLinStyle(2) = "HIDDEN, 0.25, -0.125"
        sLinStyle(3) = "CENTER, 1.25, -0.25, 0.25, -0.25"
        sLinStyle(4) = "PHANTOM, 1.25, -0.25, 0.25, -0.25, 0.25, -0.25"
        sLinStyle(5) = "DOT, 0, -0.25"
        sLinStyle(6) = "DASHDOT, 0.5, -0.25, 0, -0.25"
        sLinStyle(7) = "BORDER, 0.5, -0.25, 0.5, -0.25, 0, -0.25"
        sLinStyle(8) = "DIVIDE, 0.5, -0.25, 0, -0.25, 0, -0.25"
        GetDefaultLineStyles = CInt(i)
    End Function

    ''' <summary>
    ''' Fills slots 0..15 and returns 15, the upper bound, not the count of 16.
    ''' </summary>
    Public Function GetDefaultColors(ByRef RGBColors() As Integer) As Integer
        Dim iMaxCol As Integer
        iMaxCol = 15
        ReDim RGBColors(iMaxCol)
        RGBColors(0) = RGB(255, 255, 255)
        RGBColors(1) = RGB(255, 0, 0)
        RGBColors(2) = RGB(255, 255, 0)
        RGBColors(3) = RGB(0, 255, 0)
        RGBColors(4) = RGB(0, 255, 255)
        RGBColors(5) = RGB(0, 0, 255)
        RGBColors(6) = RGB(255, 0, 255)
        RGBColors(7) = RGB(0, 0, 0)
        RGBColors(8) = RGB(128, 128, 128)
        RGBColors(9) = RGB(192, 192, 192)
        RGBColors(10) = RGB(76, 0, 0)
        RGBColors(11) = RGB(76, 19, 0)
        RGBColors(12) = RGB(76, 38, 0)
        RGBColors(13) = RGB(76, 57, 0)
        RGBColors(14) = RGB(76, 76, 0)
        RGBColors(15) = RGB(57, 76, 0)
        GetDefaultColors = iMaxCol
    End Function

    ''' <summary>
    ''' Text palette format: the first line must be one of the two accepted header words, the second
    ''' line is skipped, the third is a count capped at 256, then come r g b triples. Fewer than 16
    ''' entries start from the defaults and overwrite the leading ones, so a count of 8 gives file
    ''' colors in 0..7 and defaults in 8..15. Otherwise lPal is sized exactly to the count. Errors
    ''' close the file and return False.
    ''' </summary>
    Public Function ReadCYRAZOPalFile(ByRef sPalFile As String, ByRef lPal() As Integer) As Boolean
        Dim iFile As Short
        Dim r, g, b As Short
        Dim l As String
        Dim lCount As Integer
        Dim i As Short
        On Error GoTo ex
        If IsFile(sPalFile) = False Then Exit Function
        iFile = FreeFile()
        FileOpen(iFile, sPalFile, OpenMode.Input)
        l = LineInput(iFile)
        If UCase(Trim(l)) <> "CYRAZO-PAL" And UCase(Trim(l)) <> "JASC-PAL" Then
            FileClose(iFile)
            Exit Function
        End If
        l = LineInput(iFile)
        l = LineInput(iFile)
        lCount = Val(l)
        If lCount > 256 Then lCount = 256
        If lCount < 16 Then
            Call GetDefaultColors(lPal)
            For i = 0 To lCount - 1
                Input(iFile, r)
                Input(iFile, g)
                Input(iFile, b)
                lPal(i) = RGB(r, g, b)
            Next i
        Else
            ReDim lPal(lCount - 1)
            For i = 0 To lCount - 1
                Input(iFile, r)
                Input(iFile, g)
                Input(iFile, b)
                lPal(i) = RGB(r, g, b)
            Next i
        End If
        ReadCYRAZOPalFile = True
        FileClose(iFile)
        Exit Function
ex:
        If iFile Then FileClose(iFile)
        Return False
    End Function
    ''' <summary>
    ''' A SelectFilter of 0 passes every kind. Otherwise kinds 1 to 8 test bit 2^(kind − 1), kind 11
    ''' tests 256, and any other kind fails. Example: filter 5 (bits 1 and 4) passes kinds 1 and 3.
    ''' </summary>
    Public Function IsInFilter(ByRef kindline As Short, ByRef mIndex As Integer) As Boolean
        Dim lomi As Integer
        lomi = oDim(mIndex).SelectFilter
        If lomi = 0 Then IsInFilter = True : Exit Function
        Select Case kindline
            Case 1
                If lomi And 1 Then IsInFilter = True
            Case 2
                If lomi And 2 Then IsInFilter = True
            Case 3
                If lomi And 4 Then IsInFilter = True
            Case 4
                If lomi And 8 Then IsInFilter = True
            Case 5
                If lomi And 16 Then IsInFilter = True
            Case 6
                If lomi And 32 Then IsInFilter = True
            Case 7
                If lomi And 64 Then IsInFilter = True
            Case 8
                If lomi And 128 Then IsInFilter = True
            Case 11
                If lomi And 256 Then IsInFilter = True
        End Select
    End Function
    ''' <summary>
    ''' In-place ascending quicksort over l..r inclusive, with the pivot at the middle index. (l +
    ''' r) / 2 is a floating division rounded when used as an index, so 1 and 4 give 2.5, which
    ''' becomes 2. l and r are ByRef but never changed.
    ''' </summary>
    Public Sub QuickSortSingle1(ByRef vArray() As Single, ByRef l As Integer, ByRef r As Integer)
        Dim i      As Integer
        Dim j      As Integer
        Dim X      As Single

        i = l
        j = r
        X = vArray((l + r) / 2)
        Do While i <= j
            While vArray(i) < X And i < r
                i = i + 1
            End While
            While X < vArray(j) And j > l
                j = j - 1
            End While
            If i <= j Then
                ' Equal values are not swapped, but i and j still advance past them, so the
                ' partition always makes progress.
                If vArray(j) <> vArray(i) Then   'To avoid useless swaps
                    Swap(vArray(j), vArray(i))
                End If
                i = i + 1
                j = j - 1
            End If
        Loop
        If l < j Then QuickSortSingle1(vArray, l, j)
        If i < r Then QuickSortSingle1(vArray, i, r)
    End Sub

    ''' <summary>
    ''' Returns a sorted copy with duplicates removed, in DimPoints from index 1, and returns the
    ''' count. Example: 3, 1, 3 and 2 give 1, 2, 3 and a count of 3. UBound 0 gives DimPoints(0) and
    ''' a result of 0. MyPoints is unchanged because sorting works on the copy.
    ''' </summary>
    Public Function GetDimPoints(ByRef MyPoints() As Single, ByRef DimPoints() As Single) As Integer
        Dim MyDimPoints() As Single
        Dim i, j, N, spot As Integer
        Dim DoAdd As Boolean
        MyDimPoints = VB6.CopyArray(MyPoints)
        N = UBound(MyDimPoints)
        If N = 0 Then
            ReDim DimPoints(0) : Exit Function
        End If
        If N <= 1 Then
            ReDim DimPoints(1)
            DimPoints(1) = MyDimPoints(1)
            GetDimPoints = 1 : Exit Function
        End If
        spot = 0
        QuickSortSingle1(MyDimPoints, 1, N)
        ReDim DimPoints(N)
        For i = 1 To N
            DoAdd = True
            If spot > 0 Then
                For j = 1 To spot
                    If DimPoints(j) = MyDimPoints(i) Then
                        DoAdd = False : Exit For
                    End If
                Next j
            End If
            If DoAdd Then
                spot = spot + 1
                DimPoints(spot) = MyDimPoints(i)
            End If
        Next i
        ReDim Preserve DimPoints(spot)
        GetDimPoints = spot
    End Function

    ''' <summary>
    ''' True only for an array whose upper bound is not 0. Nothing, a non-array (which raises and is
    ''' caught) and a one-element array all give False.
    ''' </summary>
    Public Function HasProperties(ByRef vProp As Object) As Boolean
        On Error GoTo ex
        If vProp Is Nothing Then Return False

        If UBound(vProp) <> 0 Then
            Return True
        End If

        Exit Function
ex:
        Return False

    End Function

    ''' <summary>
    ''' True when the file exists and its first three bytes are "GIF". The file is opened read-only
    ''' and shared.
    ''' </summary>
    Public Function IsGif(ByRef sFile As String) As Boolean
        Dim iFile As Short
        Dim s As String
        If IsFile(sFile) = True Then
            s = Space(3)
            iFile = FreeFile()
            FileOpen(iFile, sFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            FileGet(iFile, s)
            FileClose(iFile)
            If s = "GIF" Then
                IsGif = True
            End If
        End If
    End Function
    ''' <summary>
    ''' Splits a GIF into one file per frame by searching for a fixed 4-character marker. Everything
    ''' before the first marker is a header, which is written ahead of each frame's bytes into a
    ''' temporary file in sTmpWorkDir, and the names go into sPictures from index 1. If no marker
    ''' follows the header, or a later frame has a nonzero left or top offset, sPictures holds only
    ''' the original file and the result is False.
    ''' </summary>
    Public Function GetGifFiles(ByRef xFile As String, ByRef sPictures() As String, ByRef sTmpWorkDir As String) As Boolean
        Dim iStart As String
        Dim iStart1 As String
        Dim S As String
        Dim xGifFile As String
        Dim i, iPos, iPos1, iLeft, iTop As Integer
        Dim m, h, minCol As String
        Dim minRow As Short
        Dim iFile As Short
        iStart = Chr(0) & "!" & ChrW(129) & "E"

        If IsFile(xFile) Then
            iFile = FreeFile()
            On Error GoTo ex
            FileOpen(iFile, xFile, OpenMode.Binary, OpenAccess.Read, OpenShare.Shared)
            m = New String(Chr(0), LOF(iFile))
            FileGet(iFile, m)
            FileClose(iFile)
            ReDim sPictures(0)
            i = 0
            iPos1 = 1
            ' h ends 2 characters before the end of the first marker, and the frame search resumes
            ' just after that marker.
            iPos = InStr(1, m, iStart) + Len(iStart) - 2
            h = Left(m, iPos)
            iPos1 = iPos + 2

            minCol = Mid(h, 126, 1)
            Asc(minCol)
            minCol = Mid(h, 127, 1)
            Asc(minCol)

            Do
                i = i + 1
                ' When InStr finds nothing, iPos becomes exactly Len(iStart), which ends the loop.
                iPos = InStr(iPos1, m, iStart)
                iPos = iPos + Len(iStart)
                If iPos > Len(iStart) Then
                    iFile = FreeFile()

                    ReDim Preserve sPictures(i)
                    iStart1 = "~gif"
                    S = GetTempFile(iStart1, sTmpWorkDir)
                    DeleteFile(S)
                    sPictures(i) = S
                    FileOpen(iFile, S, OpenMode.Binary)
                    xGifFile = New String(Chr(0), (Len(h) + iPos - iPos1))
                    ' Each temporary file holds the header followed by the bytes between the
                    ' previous marker and this one.
                    xGifFile = h & Mid(m, iPos1 - 1, iPos - iPos1)
                    FilePut(iFile, xGifFile, 1)
                    iStart1 = Left(Mid(m, iPos1 - 1, iPos - iPos1), 16)
                    FileClose(iFile)
                    minCol = Mid(iStart1, 4, 1)
                    Asc(minCol)
                    minCol = Mid(iStart1, 5, 1)
                    Asc(minCol)
                    ' Frames after the first must have left and top offsets of 0, read from fixed
                    ' positions in their first 16 bytes. Any nonzero offset abandons the split.
                    If i > 1 Then
                        minCol = Mid(iStart1, 9, 1)
                        minRow = Asc(minCol)
                        minCol = Mid(iStart1, 10, 1)
                        iLeft = minRow + (Asc(minCol) * 256)
                        minCol = Mid(iStart1, 11, 1)
                        minRow = Asc(minCol)
                        minCol = Mid(iStart1, 12, 1)
                        iTop = minRow + (Asc(minCol) * 2561)
                        If iLeft <> 0 Or iTop <> 0 Then
                            GoTo ex
                        End If
                    End If
                    iPos1 = iPos
                End If
            Loop While Not iPos = Len(iStart)
            ' i also counts the final, failed search, so i > 1 means at least one frame file was
            ' written.
            If i > 1 Then
                GetGifFiles = True
                Exit Function
            End If
ex:
            GetGifFiles = False
            ReDim sPictures(1)
            sPictures(1) = xFile
        End If
    End Function

    ''' <summary>
    ''' Accepts lUserAA in 1..32000; 0 or anything larger returns False and leaves sSerialNumber
    ''' untouched. Three 4-hex-digit groups and a 4-character token are derived from the number and
    ''' joined as "T1-T0-t2-token", 19 characters in all. IsValidSN rebuilds the same groups from
    ''' the third one.
    ''' </summary>
    Public Function CreateCyrazoSN(ByRef lUserAA As Integer, ByRef sSerialNumber As String) As Boolean

        Dim T0 As String
        Dim T1 As String
        Dim t2 As String
        Dim sTokenSN As String

        If lUserAA = 0 Or lUserAA > 2 * 16000 Then Exit Function

        ' lUserAA ^ (lUserAA Mod 2) is lUserAA when it is odd and 1 when it is even. LeftDigit
        ' pads short hex on the left and keeps the first 4 digits of longer hex.
        T1 = LeftDigit(4, Hex(Math.Abs(2 * 16000 - lUserAA + (lUserAA Mod 9) * (lUserAA Mod 2) + (lUserAA ^ (lUserAA Mod 2)))))
        t2 = LeftDigit(4, Hex(Math.Abs(lUserAA + 2 * 8000 - ((lUserAA Mod 9) * 10)) - (lUserAA ^ (lUserAA Mod 2))))
        T0 = fReverseStr(t2)
        ' The third group is the reversed hex of 64000 − lUserAA, which lets IsValidSN and
        ' aaFormSN recover the number. Example: 100 gives 63900 = &HF99C, stored as "C99F".
        t2 = fReverseStr(LeftDigit(4, Hex(4 * 16000 - lUserAA)))

        ' The token is the digit sum of T1, the 4th character of t2, the digit sum of t2 and the
        ' 2nd character of T1. DigitSum returns one digit, so the token is 4 characters long.
        sTokenSN = CType(DigitSum(T1), String) + Mid(t2, 4, 1) + CType(DigitSum(t2), String) + Mid(T1, 2, 1)

        sSerialNumber = T1 & "-" & T0 & "-" & t2 & "-" & sTokenSN

        CreateCyrazoSN = True

    End Function

    ''' <summary>
    ''' Works like DigitSum, but each character's value is multiplied by its 1-based position and
    ''' reduced Mod 255 before being added. It repeats until one character remains. Empty or blank
    ''' text returns −1.
    ''' </summary>
    Public Function DigitSumX(ByRef s As String) As Integer
        Dim mys As String
        Dim i As Short
        Dim kdk As String
        Dim k3 As Integer

        DigitSumX = -1
        mys = Trim(s)
        If Len(mys) = 0 Then Exit Function

        Do While Len(mys) > 1

            k3 = 0
            For i = 1 To Len(mys)
                kdk = Mid(mys, i, 1)

                If Val(kdk) = 0 And Len(Trim(kdk)) <> 0 Then
                    k3 = k3 + (i * Asc(kdk)) Mod 255
                Else
                    k3 = k3 + (i * Val(kdk)) Mod 255
                End If
            Next i

            mys = VB6.Format(k3)
        Loop

        DigitSumX = Val(mys)
    End Function

    ''' <summary>
    ''' Derives two integers from a 19-character core. K mixes the digit sums of a fixed upper-cased
    ''' literal, with spaces and punctuation removed, with DigitSum of the core. Each 4-character
    ''' group is read reversed as hex and passed through FnrHex. Results with at most 4 digits are
    ''' negated with an offset. Returns True whenever the literal is not empty.
    ''' </summary>
    Public Function GetSNNumbers(ByRef sSN As String, ByRef N1 As Integer, ByRef N2 As Integer) As Boolean

        Dim r1, r2, R3, K, mod2 As Integer
        Dim RXX As String
        Dim str1 As String
        Dim k1 As Integer

        k1 = 6

        str1 = UCase("Weldelia Software")
        Replacement(str1, " ", Nothing)
        Replacement(str1, "-", Nothing)
        Replacement(str1, ".", Nothing)
        Replacement(str1, ",", Nothing)
        Replacement(str1, "_", Nothing)
        str1 = Trim(str1)

        If Len(str1) = 0 Then Exit Function

        K = DigitSumX(str1) * DigitSum(str1) + DigitSum(sSN) / 2


        RXX = Mid(sSN, 1, 4)

        ' The groups start at positions 1, 6, 11 and 16. The last one is the token, which is read
        ' as hex like the others.
        mod2 = FnrHex(Val("&H" & fReverseStr(RXX)))

        RXX = Mid(sSN, 6, 4)

        r1 = FnrHex(Val("&H" & fReverseStr(RXX)))

        RXX = Mid(sSN, 11, 4)

        r2 = FnrHex(Val("&H" & fReverseStr(RXX)))

        RXX = Mid(sSN, 16, 4)

        R3 = FnrHex(Val("&H" & fReverseStr(RXX)))

        N1 = mod2 Mod &H100 + r1 Mod &H80 + r2 Mod &H40 + R3 Mod &H20
        N1 = N1 + ((mod2 Mod 3) * (r1 Mod 4)) + ((r2 Mod 5) * (R3 Mod 6))
        N1 = mod2 + Math.Sqrt(N1) * 12 + 45 + (K Mod 500) ^ 2 - K - k1

        N2 = R3 Mod &H100 + r2 Mod &H80 + r1 Mod &H40 + mod2 Mod &H20
        N2 = N2 + ((R3 Mod 3) * (r2 Mod 4)) + ((r1 Mod 5) * (mod2 Mod 9))
        N2 = r1 + Math.Sqrt(N1) * 21 + 54 + (K Mod 600) ^ 2 - K + k1


        ' The decimal digits are reversed, then scaled, and the assignment to Integer rounds.
        ' Example: N1 1234 becomes "4321", then 2·4321/3 + 6 = 2886.67, which rounds to 2887.
        N1 = 2 * Val(fReverseStr(VB6.Format(N1))) / 3 + k1
        N2 = 4 * Val(fReverseStr(VB6.Format(N2))) / 5 + k1

        ' Example: an N2 of 1234 becomes −(1234 + mod2).
        If Len(VB6.Format(N2)) <= 4 Then
            N2 = -(N2 + mod2)
        End If

        If Len(VB6.Format(N1)) <= 4 Then
            N1 = -(N1 + r1)
        End If

        GetSNNumbers = True

    End Function

    ''' <summary>
    ''' Same steps as GetSNNumbers with k1 set to 5. The literal check is written as a comparison
    ''' with Nothing.
    ''' </summary>
    Public Function GetSNNumbersAVAXCAD(ByRef sSN As String, ByRef N1 As Integer, ByRef N2 As Integer) As Boolean

        Dim r1, r2, R3, K, mod2 As Integer
        Dim RXX As String
        Dim str1 As String
        Dim k1 As Integer

        k1 = 5

        str1 = UCase("Weldelia Software")
        Replacement(str1, " ", Nothing)
        Replacement(str1, "-", Nothing)
        Replacement(str1, ".", Nothing)
        Replacement(str1, ",", Nothing)
        Replacement(str1, "_", Nothing)
        str1 = Trim(str1)

        If (str1) <> Nothing Then

            K = DigitSumX(str1) * DigitSum(str1) + DigitSum(sSN) / 2


            RXX = Mid(sSN, 1, 4)

            mod2 = FnrHex(Val("&H" & fReverseStr(RXX)))

            RXX = Mid(sSN, 6, 4)

            r1 = FnrHex(Val("&H" & fReverseStr(RXX)))

            RXX = Mid(sSN, 11, 4)

            r2 = FnrHex(Val("&H" & fReverseStr(RXX)))

            RXX = Mid(sSN, 16, 4)

            R3 = FnrHex(Val("&H" & fReverseStr(RXX)))

            N1 = mod2 Mod &H100 + r1 Mod &H80 + r2 Mod &H40 + R3 Mod &H20
            N1 = N1 + ((mod2 Mod 3) * (r1 Mod 4)) + ((r2 Mod 5) * (R3 Mod 6))
            N1 = mod2 + Math.Sqrt(N1) * 12 + 45 + (K Mod 500) ^ 2 - K - k1

            N2 = R3 Mod &H100 + r2 Mod &H80 + r1 Mod &H40 + mod2 Mod &H20
            N2 = N2 + ((R3 Mod 3) * (r2 Mod 4)) + ((r1 Mod 5) * (mod2 Mod 9))
            N2 = r1 + Math.Sqrt(N1) * 21 + 54 + (K Mod 600) ^ 2 - K + k1

            N1 = 2 * Val(fReverseStr(VB6.Format(N1))) / 3 + k1
            N2 = 4 * Val(fReverseStr(VB6.Format(N2))) / 5 + k1

            If Len(VB6.Format(N2)) <= 4 Then
                N2 = -(N2 + mod2)
            End If

            If Len(VB6.Format(N1)) <= 4 Then
                N1 = -(N1 + r1)
            End If

            GetSNNumbersAVAXCAD = True

        End If

    End Function

    ''' <summary>
    ''' Same steps as GetSNNumbers with k1 set to 7.
    ''' </summary>
    Private Function GetSNNumbersAVAXCADStudentEdition(ByVal sSN As String, ByVal N1 As Integer, ByVal N2 As Integer) As Boolean

        Dim r1, r2, R3, K, mod2 As Integer
        Dim RXX As String
        Dim str1 As String
        Dim k1 As Integer

        k1 = 7

        str1 = UCase("Weldelia Software")
        Replacement(str1, " ", Nothing)
        Replacement(str1, "-", Nothing)
        Replacement(str1, ".", Nothing)
        Replacement(str1, ",", Nothing)
        Replacement(str1, "_", Nothing)
        str1 = Trim(str1)

        If (str1) <> Nothing Then

            K = DigitSumX(str1) * DigitSum(str1) + DigitSum(sSN) / 2


            RXX = Mid(sSN, 1, 4)

            mod2 = FnrHex(Val("&H" & fReverseStr(RXX)))

            RXX = Mid(sSN, 6, 4)

            r1 = FnrHex(Val("&H" & fReverseStr(RXX)))

            RXX = Mid(sSN, 11, 4)

            r2 = FnrHex(Val("&H" & fReverseStr(RXX)))

            RXX = Mid(sSN, 16, 4)

            R3 = FnrHex(Val("&H" & fReverseStr(RXX)))

            N1 = mod2 Mod &H100 + r1 Mod &H80 + r2 Mod &H40 + R3 Mod &H20
            N1 = N1 + ((mod2 Mod 3) * (r1 Mod 4)) + ((r2 Mod 5) * (R3 Mod 6))
            N1 = mod2 + Math.Sqrt(N1) * 12 + 45 + (K Mod 500) ^ 2 - K - k1

            N2 = R3 Mod &H100 + r2 Mod &H80 + r1 Mod &H40 + mod2 Mod &H20
            N2 = N2 + ((R3 Mod 3) * (r2 Mod 4)) + ((r1 Mod 5) * (mod2 Mod 9))
            N2 = r1 + Math.Sqrt(N1) * 21 + 54 + (K Mod 600) ^ 2 - K + k1


            N1 = 2 * Val(fReverseStr(Format(N1))) / 3 + k1
            N2 = 4 * Val(fReverseStr(Format(N2))) / 5 + k1

            If Len(Format(N2)) <= 4 Then
                N2 = -(N2 + mod2)
            End If

            If Len(Format(N1)) <= 4 Then
                N1 = -(N1 + r1)
            End If

            GetSNNumbersAVAXCADStudentEdition = True

        End If

    End Function


    ''' <summary>
    ''' Same steps as GetSNNumbers with k1 set to 9.
    ''' </summary>
    Public Function GetSNNumbersCYRAZOEducation(ByRef sSN As String, ByRef N1 As Integer, ByRef N2 As Integer) As Boolean

        Dim r1, r2, R3, K, mod2 As Integer
        Dim RXX As String
        Dim str1 As String
        Dim k1 As Integer

        k1 = 9

        str1 = UCase("Weldelia Software")
        Replacement(str1, " ", Nothing)
        Replacement(str1, "-", Nothing)
        Replacement(str1, ".", Nothing)
        Replacement(str1, ",", Nothing)
        Replacement(str1, "_", Nothing)
        str1 = Trim(str1)

        If Len(str1) = 0 Then Exit Function

        K = DigitSumX(str1) * DigitSum(str1) + DigitSum(sSN) / 2


        RXX = Mid(sSN, 1, 4)

        mod2 = FnrHex(Val("&H" & fReverseStr(RXX)))

        RXX = Mid(sSN, 6, 4)

        r1 = FnrHex(Val("&H" & fReverseStr(RXX)))

        RXX = Mid(sSN, 11, 4)

        r2 = FnrHex(Val("&H" & fReverseStr(RXX)))

        RXX = Mid(sSN, 16, 4)

        R3 = FnrHex(Val("&H" & fReverseStr(RXX)))

        N1 = mod2 Mod &H100 + r1 Mod &H80 + r2 Mod &H40 + R3 Mod &H20
        N1 = N1 + ((mod2 Mod 3) * (r1 Mod 4)) + ((r2 Mod 5) * (R3 Mod 6))
        N1 = mod2 + Math.Sqrt(N1) * 12 + 45 + (K Mod 500) ^ 2 - K - k1

        N2 = R3 Mod &H100 + r2 Mod &H80 + r1 Mod &H40 + mod2 Mod &H20
        N2 = N2 + ((R3 Mod 3) * (r2 Mod 4)) + ((r1 Mod 5) * (mod2 Mod 9))
        N2 = r1 + Math.Sqrt(N1) * 21 + 54 + (K Mod 600) ^ 2 - K + k1


        N1 = 2 * Val(fReverseStr(VB6.Format(N1))) / 3 + k1
        N2 = 4 * Val(fReverseStr(VB6.Format(N2))) / 5 + k1

        If Len(VB6.Format(N2)) <= 4 Then
            N2 = -(N2 + mod2)
        End If

        If Len(VB6.Format(N1)) <= 4 Then
            N1 = -(N1 + r1)
        End If

        GetSNNumbersCYRAZOEducation = True

    End Function


    ''' <summary>
    ''' A full serial is 29 characters. It is a 4-character group, "-", the 19-character core from
    ''' CreateCyrazoSN, "-", and a 4-character group. The outer groups must equal hex(N + kk),
    ''' with N from GetSNNumbers or, failing that, from GetSNNumbersCYRAZOEducation.
    ''' </summary>
    Public Function IsValidSN(ByVal sSN As String) As Boolean
        Dim rx, kk As Integer
        Dim oy, ps As String
        Dim y0, s1 As Integer

        ' The dashes must sit at positions 5 and 25, leaving the 19-character core between them.
        If Len(sSN) <> 29 Then Exit Function
        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, Len(sSN) - 4, 1) <> "-" Then Exit Function

        oy = Left(sSN, 4)
        ps = Right(sSN, 4)

        sSN = Mid(sSN, 6, 19)

        ' kk recovers the number CreateCyrazoSN started from by undoing its third group: reverse
        ' it, parse it as hex, pass it through FnrHex and subtract from 64000.
        kk = (4 * 16000) - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, 10, 1) <> "-" Then Exit Function
        If Mid(sSN, 15, 1) <> "-" Then Exit Function
        ' These checks mirror how CreateCyrazoSN builds the token from groups 1 and 3. CDbl raises
        ' for a non-digit at position 16 or 18, and nothing here catches it.
        If Mid(sSN, 2, 1) <> Mid(sSN, 19, 1) Then Exit Function
        If Mid(sSN, 14, 1) <> Mid(sSN, 17, 1) Then Exit Function
        If CDbl(Mid(sSN, 16, 1)) <> DigitSum(Mid(sSN, 1, 4)) Then Exit Function
        If CDbl(Mid(sSN, 18, 1)) <> DigitSum(Mid(sSN, 11, 4)) Then Exit Function


        rx = (4 * 16000) - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        ' The first two groups are rebuilt from the recovered number exactly as CreateCyrazoSN
        ' builds them, and any difference rejects the serial.
        If Mid(sSN, 1, 4) <> LeftDigit(4, Hex(Math.Abs(2 * 16000 - rx + (rx Mod 9) * (rx Mod 2) + (rx ^ (rx Mod 2))))) Then Exit Function

        If Mid(sSN, 6, 4) <> fReverseStr(LeftDigit(4, Hex(Math.Abs(rx + 2 * 8000 - (rx Mod 9) * 10) - (rx ^ (rx Mod 2))))) Then Exit Function

        ' The outer groups must be the hex of |N + kk| padded to 4 digits. GetSNNumbers is tried
        ' first, then GetSNNumbersCYRAZOEducation.
        If GetSNNumbers(sSN, y0, s1) Then
            If oy <> LeftDigit(4, Hex(Math.Abs(y0 + kk))) Or ps <> LeftDigit(4, Hex(Math.Abs(s1 + kk))) Then
                If Not GetSNNumbersCYRAZOEducation(sSN, y0, s1) Then Exit Function
                If oy <> LeftDigit(4, Hex(Math.Abs(y0 + kk))) Or ps <> LeftDigit(4, Hex(Math.Abs(s1 + kk))) Then Exit Function
            End If
            IsValidSN = True
        End If

    End Function

    ''' <summary>
    ''' Same structure checks as IsValidSN. The outer groups are matched against GetSNNumbersAVAXCAD
    ''' first, then against the fallback calls below.
    ''' </summary>
    Public Function IsValidAVAXCADSN(ByVal sSN As String) As Boolean

        Dim rx, kk As Integer
        Dim oy, ps As String
        Dim y0, s1 As Integer

        If Len(sSN) <> 29 Then Exit Function
        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If (Mid(sSN, Len(sSN) - 4, 1)) <> "-" Then Exit Function

        oy = Left(sSN, 4)
        ps = Right(sSN, 4)

        sSN = Mid(sSN, 6, 19)

        kk = (4 * 16000) - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        If Mid(sSN, 5, 1) <> "-" Then Exit Function
        If Mid(sSN, 10, 1) <> "-" Then Exit Function
        If Mid(sSN, 15, 1) <> "-" Then Exit Function
        If (Mid(sSN, 2, 1)) <> Mid(sSN, 19, 1) Then Exit Function
        If (Mid(sSN, 14, 1)) <> Mid(sSN, 17, 1) Then Exit Function
        If CDbl(Mid(sSN, 16, 1)) <> DigitSum(Mid(sSN, 1, 4)) Then Exit Function
        If CDbl(Mid(sSN, 18, 1)) <> DigitSum(Mid(sSN, 11, 4)) Then Exit Function


        rx = (4 * 16000) - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))

        If (Mid(sSN, 1, 4)) <> LeftDigit(4, Hex(Math.Abs(2 * 16000 - rx + (rx Mod 9) * (rx Mod 2) + (rx ^ (rx Mod 2))))) Then Exit Function

        If (Mid(sSN, 6, 4)) <> (fReverseStr(LeftDigit(4, Hex(Math.Abs(rx + 2 * 8000 - (rx Mod 9) * 10) - (rx ^ (rx Mod 2)))))) Then Exit Function

        If GetSNNumbersAVAXCAD(sSN, y0, s1) Then
            If oy <> LeftDigit(4, Hex(Math.Abs(y0 + kk))) Or ps <> LeftDigit(4, Hex(Math.Abs(s1 + kk))) Then
                ' Both calls run because And does not short-circuit. The comparison below then
                ' uses y0 and s1 as GetSNNumbersCYRAZOEducation leaves them, since it is the only
                ' one of the two that takes them ByRef.
                If Not GetSNNumbersAVAXCADStudentEdition(sSN, y0, s1) And Not GetSNNumbersCYRAZOEducation(sSN, y0, s1) Then
                    Exit Function
                End If
                If oy <> LeftDigit(4, Hex(Math.Abs(y0 + kk))) Or ps <> LeftDigit(4, Hex(Math.Abs(s1 + kk))) Then Exit Function
            End If
            IsValidAVAXCADSN = True
        End If

    End Function

    ''' <summary>
    ''' Strips the two outer groups so that GetSNNumbers receives the 19-character core.
    ''' </summary>
    Private Function GetTwoPass(ByVal sSN As String, ByRef N1 As Integer, ByRef N2 As Integer) As Boolean
        sSN = Mid(sSN, 6, 19)

        If GetSNNumbers(sSN, N1, N2) Then GetTwoPass = True
    End Function

    ''' <summary>
    ''' Returns the number encoded in a valid full serial, recovered from the core's third group, or
    ''' 0 when the serial is rejected.
    ''' </summary>
    Public Function aaFormSN(ByVal sSN As String) As Integer

        If IsValidSN(sSN) Then
            sSN = Mid(sSN, 6, 19)
            aaFormSN = (4 * 16000) - FnrHex(Val("&H" & fReverseStr(Mid(sSN, 11, 4))))
        End If

    End Function

    ''' <summary>
    ''' Maps a signed 16-bit reading into 0..65535. Example: −1 gives 65535 and −24676 gives 40860.
    ''' </summary>
    Public Function FnrHex(ByRef int1 As Integer) As Single
        If int1 < 0 Then
            FnrHex = 65536 + int1
        Else
            FnrHex = int1
        End If
    End Function


    ''' <summary>
    ''' Example: "F99C" becomes "C99F". Empty input returns Nothing, since the loop never runs.
    ''' </summary>
    Public Function fReverseStr(ByRef sTmp As String) As String
        Dim kk As String
        Dim k As Short
        kk = Nothing

        For k = Len(sTmp) To 1 Step -1
            kk = kk + (Mid(sTmp, k, 1))
        Next k

        fReverseStr = kk
    End Function

    ''' <summary>
    ''' Both bounds are overwritten with 0 and 32000, and the caller's variables change. Reseeding
    ''' from the timer each call means two calls within 0.01 s return the same value. 0 is a
    ''' possible result, and CreateCyrazoSN rejects it.
    ''' </summary>
    Public Function GetRandomVal(ByRef lowerbound As Integer, ByRef upperbound As Integer) As Integer

        lowerbound = 0
        upperbound = 2 * 16000
        Randomize(Math.Round(DateAndTime.Timer, 2))
        ' Rnd lies in [0, 1), so the value times 32001, floored, gives 0..32000 inclusive.
        GetRandomVal = CInt(Int((upperbound - lowerbound + 1) * Rnd() + lowerbound))

    End Function

    ''' <summary>
    ''' Keeps the rightmost iDig characters, or pads zeros on the right. Example: "12345" with 4
    ''' gives "2345", and "12" with 4 gives "1200".
    ''' </summary>
    Public Function Digit(ByRef iDig As Short, ByRef s1 As String) As String
        Dim stmp As String
        stmp = s1
        If Len(stmp) > iDig Then
            stmp = Right(stmp, iDig)
        ElseIf Len(stmp) < iDig Then
            stmp = stmp + New String("0"c, iDig - Len(stmp))
        End If
        Digit = stmp
    End Function


    ''' <summary>
    ''' Pads zeros on the left, or keeps the first iDig characters. Example: "3A9" gives "03A9", and
    ''' "12345" gives "1234".
    ''' </summary>
    Public Function LeftDigit(ByRef iDig As Short, ByRef s1 As String) As String
        Dim stmp As String
        stmp = s1
        If Len(stmp) < iDig Then
            stmp = New String("0"c, iDig - Len(stmp)) & stmp
        ElseIf Len(stmp) > iDig Then
            stmp = Mid(s1, 1, iDig)
        End If
        LeftDigit = stmp
    End Function

    ''' <summary>
    ''' Adds each digit's value, while any non-blank character that Val reads as 0 adds its
    ''' character code, so "0" itself adds 48. It repeats until one character remains. Example: "A1"
    ''' gives 66, then 12, then 3; "10" gives 49, then 13, then 4. Empty or blank text returns −1.
    ''' </summary>
    Public Function DigitSum(ByRef s As String) As Integer
        Dim mys As String
        Dim i As Short
        Dim kdk As String
        Dim k3 As Integer

        DigitSum = -1
        mys = Trim(s)
        If Len(mys) = 0 Then Exit Function

        Do While Len(mys) > 1

            k3 = 0
            For i = 1 To Len(mys)
                kdk = Mid(mys, i, 1)

                If Val(kdk) = 0 And Len(Trim(kdk)) <> 0 Then
                    k3 = k3 + Asc(kdk)
                Else
                    k3 = k3 + Val(kdk)
                End If
            Next i

            mys = VB6.Format(k3)
        Loop

        DigitSum = Val(mys)
    End Function

    ''' <summary>
    ''' Runs once per process through the static Wh. For each of the two DLLs it copies the file
    ''' from the application folder into the system folder when the file is missing there and
    ''' present in the application folder. Errors resume, so a failed copy raises nothing.
    ''' </summary>
    Public Sub SetupDLLs()
        Static Wh As Short
        Dim sDest As String
        Dim CurrSrc As String
        Dim sSrc As String
        Dim S As String

        If Wh = 1 Then Exit Sub
        On Error GoTo ex
        Wh = 1


        S = "avlib32.dll"
        sDest = NormalizePath(SystemDirectory) + S
        If Not IsFile(sDest) Then
            CurrSrc = My.Application.Info.DirectoryPath
            sSrc = NormalizePath(CurrSrc) + S

            If IsFile(sSrc) Then
                CurrSrc = My.Application.Info.DirectoryPath
                sSrc = NormalizePath(CurrSrc) + S
                FileCopy(sSrc, NormalizePath(SystemDirectory) + S)
            End If
        End If

        S = "avaxgrph.dll"
        sDest = NormalizePath(SystemDirectory) + S
        If Not IsFile(sDest) Then
            CurrSrc = My.Application.Info.DirectoryPath
            sSrc = NormalizePath(CurrSrc) + S

            If IsFile(sSrc) Then
                CurrSrc = My.Application.Info.DirectoryPath
                sSrc = NormalizePath(CurrSrc) + S
                FileCopy(sSrc, NormalizePath(SystemDirectory) + S)
            End If
        End If

        Exit Sub
ex:
        Resume Next
    End Sub


    ''' <summary>
    ''' 0 gives "0.0". A value with magnitude up to 1 gets seven fixed decimals, so 0.5 gives
    ''' "0.5000000". Larger values use the general format, so 12.5 gives "12.5". Both branches pass
    ''' AllagiCha the same pair, "," followed by ".".
    ''' </summary>
    Public Function sDxfNumber(ByRef X As Single) As String
        On Error Resume Next
        Dim s1 As String
        Dim s2 As String

        If X = 0 Then 'no exponential format allowed
            sDxfNumber = "0.0"
        ElseIf Math.Abs(X) <= 1 Then
            sDxfNumber = VB6.Format(X, "###0.0000000")

            s1 = ","
            s2 = "."
            AllagiCha(sDxfNumber, s1, s2) 'can be problem with decimal char
        Else
            sDxfNumber = VB6.Format(X)

            s2 = ","
            s1 = "."
            AllagiCha(sDxfNumber, s2, s1) 'can be problem with decimal char
        End If

    End Function

    ''' <summary>
    ''' Measures the bounding box of the text's vector segments, rendered at 60% of TxtHeight. After
    ''' FindMaxMinXY, w1 and h1 hold the minima and w2 and h2 the maxima, seeded from the first
    ''' segment's start point. Always returns True.
    ''' </summary>
    Public Function GetTextHeightLength(ByVal sText As String, ByVal sFontName As String, ByVal TxtHeight As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef dX As Single, ByRef dY As Single, ByRef mIndex As Integer) As Boolean

        Dim w1, w2 As Single
        Dim h1, h2 As Single
        Dim mText As String = sText
        Dim myFontName As String = sFontName
        Dim x1(), y1(), x2(), y2() As Single
        Dim mH As Single
        Dim i As Integer
        Dim N As Integer


        mH = TxtHeight * 0.6

        N = GetTextVectorsAPI(mText, myFontName, mH, fBold, fItalic, fUnderline, fStrikethrough, x1, y1, x2, y2, mIndex)

        For i = 1 To N
            If i = 1 Then
                w1 = x1(i)
                h1 = y1(i)
                w2 = x1(i)
                h2 = y1(i)
            End If

            FindMaxMinXY(x1(i), y1(i), w2, w1, h2, h1)
            FindMaxMinXY(x2(i), y2(i), w2, w1, h2, h1)
        Next i

        dX = Math.Abs(w2 - w1)
        dY = Math.Abs(h2 - h1)
        GetTextHeightLength = True

    End Function

    ''' <summary>
    ''' Gets the text's outline as line segments from the graphics DLL. A trailing CR is dropped, an
    ''' empty font name falls back to the document font, and quality outside 0..2 becomes 1.
    ''' Coordinates pass through the DLL as integers scaled by 10000. The segments come back in
    ''' 1-based x1, y1, x2, y2 arrays, and their count is returned.
    ''' </summary>
    Public Function GetTextVectorsAPI(ByVal sText As String, ByVal sFontName As String, ByRef TxtHeight As Single, ByRef fBold As Boolean, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikethrough As Boolean, ByRef x1() As Single, ByRef y1() As Single, ByRef x2() As Single, ByRef y2() As Single, ByRef mIndex As Integer) As Integer

        Dim i, j As Integer
        Dim N As Integer
        Dim mytextHeight As Integer
        Dim CF As Single
        Dim myVector() As Integer
        Dim myIt As Integer
        Dim myUl As Integer
        Dim myStr As Integer
        Dim myQu As Integer
        Dim myBold As Integer

        If Right(sText, 1) = Chr(13) Then
            sText = Mid(sText, 1, Len(sText) - 1)
        End If

        If sFontName = Nothing Then
            sFontName = oProp(mIndex).FontName
        End If

        Dim x0, y0 As Integer

        CF = 1.04 'As in AutoCAD

        If fItalic Then
            myIt = 1
        Else
            myIt = 0
        End If
        If fUnderline Then
            myUl = 1
        Else
            myUl = 0
        End If
        If fStrikethrough Then
            myStr = 1
        Else
            myStr = 0
        End If

        myQu = oProp(mIndex).PltTextQuality
        If myQu < 0 Or myQu > 2 Then myQu = 1
        If fBold Then
            myBold = 800
        Else
            myBold = 600
        End If
        ' The DLL takes integer heights, so scaling by 10000 keeps four decimals: 0.6 becomes
        ' 6000. The coordinates are divided back below.
        mytextHeight = TxtHeight * 10000

        N = grCreateTextVectorsWX(x0, y0, StrPtr(sText), Len(sText), sFontName, mytextHeight, CF, myBold, myIt, myUl, myStr, myQu)

        If N = 0 Then
            N = 4
            ReDim myVector(N)
            myVector(1) = x0
            myVector(2) = y0
            myVector(3) = x0
            myVector(4) = y0
        End If

        If N Then
            ReDim myVector(N * 4 - 1)
            grGetVectors(VarPtr(myVector, 0))
        End If

        ReDim x1(N), y1(N), x2(N), y2(N)

        j = 0
        ' Each segment occupies 4 integers: x1, y1, x2, y2. i steps 1, 5, 9, …, so i − 1 is the
        ' start of each group of four.
        For i = 1 To N * 4 Step 4
            j = j + 1
            x1(j) = myVector(i - 1) / 10000
            y1(j) = myVector(i) / 10000
            x2(j) = myVector(i + 1) / 10000
            y2(j) = myVector(i + 2) / 10000
        Next i

        GetTextVectorsAPI = N

    End Function

    ''' <summary>
    ''' Offsets a closed polygon by Paxos. For each vertex a new point is placed on the bisector of
    ''' the angle between the edges to the next and previous vertex, at distance Paxos / sin(half
    ''' angle), which is Paxos from both edges. A right-angle corner with Paxos 1 gives 1.414. InOut
    ''' 1 keeps the points inside and 2 outside, as judged by PointInPolygonX. A repeated closing
    ''' point is dropped first, and fewer than 3 vertices return False. The output is closed at N +
    ''' 1.
    ''' </summary>
    Public Function CopyInOut(ByRef Paxos As Single, ByRef InOut As Short, ByRef xV() As Single, ByRef yV() As Single, ByRef newXv() As Single, ByRef newYv() As Single, ByRef newZv() As Single, ByRef mIndex As Integer) As Boolean

        Dim k1 As Short
        Dim k As Integer
        Dim nNext As Integer
        Dim x1 As Single
        Dim y1 As Single
        Dim x2 As Single
        Dim y2 As Single
        Dim x0 As Single
        Dim y0 As Single
        Dim a1 As Single
        Dim a2 As Single
        Dim a3 As Single
        Dim X As Single
        Dim Y As Single
        Dim r0 As Single
        Dim r1 As Single

        On Error GoTo ex

        Dim N As Integer
        N = UboundSngX(xV)
        If xV(N) = xV(1) Then
            If yV(N) = yV(1) Then
                N = N - 1
            End If
        End If

        If N < 3 Then Exit Function

        ReDim newXv(N + 1) : ReDim newYv(N + 1) : ReDim newZv(N + 1)

        For k = 1 To N
            If k = N Then
                nNext = 1
            Else
                nNext = k + 1
            End If
            x1 = xV(k)
            y1 = yV(k)
            x2 = xV(nNext)
            y2 = yV(nNext)
            x0 = xV(k)
            y0 = yV(k)
            If k = 1 Then
                nNext = N
            Else
                nNext = k - 1
            End If
            X = xV(nNext)
            Y = yV(nNext)

            oMath(mIndex).LineInclination(x2, y2, x1, y1, a1)
            oMath(mIndex).LineInclination(X, Y, x0, y0, a2)

            If a1 > a2 Then Swap(a1, a2)

            a3 = a2 - a1
            ' Angles are in degrees. Folding values above 180 keeps r0 at half of the smaller
            ' angle between the edges, and the swap keeps the bisector measured from the right
            ' edge.
            If a3 > 180 Then
                a3 = 360 - a3
                Swap(a1, a2)
            End If
            r0 = a3 / 2

            ' A zero sine, from edges lying in one line, gives r1 0, so the vertex is copied
            ' unchanged.
            If oMath(mIndex).FnSin(r0) Then
                r1 = Paxos / oMath(mIndex).FnSin(r0)
            Else
                r1 = 0
            End If

            r0 = a1 + r0
            If r0 >= 360 Then r0 = r0 - 360

            X = x1 + oMath(mIndex).FnCos(r0) * r1
            Y = y1 + oMath(mIndex).FnSin(r0) * r1

            If PointInPolygonX(X, Y, xV, yV, mIndex) Then
                k1 = 1
            Else
                k1 = 0
            End If

            ' When the candidate lies on the wrong side, turning it by 180° puts it on the
            ' opposite side at the same distance.
            If (k1 = 1 And InOut = 2) Or (k1 = 0 And InOut = 1) Then
                r0 = r0 - 180
                If r0 < 0 Then r0 = 360 + r0
                X = x1 + oMath(mIndex).FnCos(r0) * r1
                Y = y1 + oMath(mIndex).FnSin(r0) * r1
            End If


            newXv(k) = X
            newYv(k) = Y
        Next k

        newXv(N + 1) = newXv(1) : newYv(N + 1) = newYv(1)

        CopyInOut = True

        Exit Function
ex:
        Resume Next

    End Function

    ''' <summary>
    ''' An exact vertex hit counts as inside. Otherwise the polygon is shifted to the origin, scaled
    ''' so its longer side spans 100000, flipped in y, and tested with a GDI polygon region. The
    ''' scaling keeps precision when the region works in integers. Example: x 0..50 and y 0..20 give
    ''' fak 2000, and the point (25, 10) maps to (50000, 20000). Zero extent returns False, and
    ''' errors resume.
    ''' </summary>
    Public Function PointInPolygonX(ByVal X As Single, ByVal Y As Single, ByRef xV() As Single, ByRef yV() As Single, ByRef mIndex As Integer) As Boolean
        On Error Resume Next
        Dim k As Integer
        Dim hrgn5 As Integer
        Dim Px() As POINTAPI
        Dim myXstart As Integer
        Dim myYstart As Integer
        Dim N As Integer
        Dim myXv() As Single
        Dim myYv() As Single
        Dim pminx, pminy, pmaxx, pmaxy, amax As Single

        If UboundSngX(myXv) = 1 Then
            If X = xV(1) Then
                If Y = yV(1) Then
                    PointInPolygonX = True
                End If
            End If
            Exit Function
        End If

        If oMath(mIndex).PointInVertices(X, Y, xV, yV) Then
            PointInPolygonX = True : Exit Function
        End If

        myXv = VB6.CopyArray(xV)
        myYv = VB6.CopyArray(yV)

        N = UboundSngX(myXv)

        oMath(mIndex).VerticesBorder(myXv, myYv, pminx, pminy, pmaxx, pmaxy)

        Dim xd As Single = pmaxx - pminx
        Dim yd As Single = pmaxy - pminy
        If xd > yd Then
            amax = xd
        Else
            amax = yd
        End If
        If amax = 0 Then Exit Function

        Dim fak As Single = 100000 / amax
        For k = 1 To N
            myXv(k) = myXv(k) - pminx
            myYv(k) = myYv(k) - pminy
        Next k
        X = X - pminx : Y = Y - pminy
        If myXv(1) = myXv(N) Then
            If myYv(1) = myYv(N) Then
                N = N - 1
            End If
        End If

        If N < 3 Then Exit Function

        ReDim Px(N - 1)
        For k = 1 To N
            Px(k - 1).X = myXv(k) * fak
            Px(k - 1).Y = (yd - myYv(k)) * fak
        Next k
        myXstart = X * fak
        myYstart = (yd - Y) * fak

        ' The region is built from N vertices without the closing point and is deleted right after
        ' the test.
        hrgn5 = CreatePolygonRgn(Px(0), N, 2)

        If PtInRegion(hrgn5, myXstart, myYstart) Then
            PointInPolygonX = True
        End If

        DeleteObject(hrgn5)

    End Function

    ''' <summary>
    ''' Rejects points outside the bounding square before measuring distance. The test is strict, so
    ''' a point at distance exactly r, such as 5 with r 5, returns False.
    ''' </summary>
    Public Function PointInCircle(ByRef Px As Single, ByRef Py As Single, ByRef xc As Single, ByRef yc As Single, ByRef r As Single, ByRef mIndex As Integer) As Boolean
        Dim t0 As Single

        If Px > xc + r Or Px < xc - r Then Exit Function
        If Py > yc + r Or Py < yc - r Then Exit Function

        oMath(mIndex).Distance(Px, Py, xc, yc, t0)
        PointInCircle = t0 < r

    End Function

    ''' <summary>
    ''' Opens the file through MCI as a child of a temporary dialog window and asks "where video1
    ''' destination". The reply lists left, top, width and height, and the third and fourth numbers
    ''' are parsed out. Errors resume at the next statement.
    ''' </summary>
    Public Function AVISize(ByRef sFile As String, ByRef lWidth As Integer, ByRef lHeight As Integer) As Boolean
        Dim iStart As Integer
        Dim iEnd As Integer
        Dim sCommand As String
        Dim sWind As String
        Dim aWidth As New VB6.FixedLengthString(128)

        On Error GoTo ex
        If IsAVIFile(sFile) = False Then Exit Function
        Dim Formal As New frmDialog
        Dim hWind As IntPtr = Formal.Handle
        sWind = hWind.ToInt32 & " Style " & &H40000000 'WS_CHILD
        sCommand = "open " & Chr(34) & sFile & Chr(34) & " Type avivideo Alias video1 parent " & sWind
        Dim number As Short
        number = mciSendString(sCommand, 0, 0, 0)
        sCommand = "Where video1 destination"
        number = mciSendString(sCommand, aWidth.Value, Len(aWidth.Value) - 1, 0)
        ' Example reply "0 0 320 240": the spaces are at 2, 4 and 8, so Mid from 4 for 4
        ' characters gives " 320" and the text from 9 gives "240". Val turns these into 320 and
        ' 240.
        iEnd = InStr(1, aWidth.Value, " ")
        iStart = InStr(iEnd + 1, aWidth.Value, " ")
        iEnd = InStr(iStart + 1, aWidth.Value, " ")
        lWidth = Val(Mid$(aWidth.Value, iStart, iEnd - iStart))
        lHeight = Val(Mid$(aWidth.Value, iEnd + 1))
        number = mciSendString("Close video1", 0, 0, 0)
        Formal.Dispose()

        AVISize = True
        Exit Function
ex:
        Resume Next

    End Function

    ''' <summary>
    ''' Fills from (0, 0) to (Width + 1, Height + 1) with a solid brush. FillRect leaves out the
    ''' right and bottom edges, so pixels 0..Width and 0..Height are covered. The previous brush is
    ''' selected back before the new one is deleted. An hDC of 0 returns False.
    ''' </summary>
    Public Function ColorCls(ByVal hDC As Integer, ByVal Width As Integer, ByVal Height As Integer, ByRef crColor As Integer) As Boolean
        Dim hBrush As Integer
        Dim tmpBrush As Integer
        Dim r As Integer
        Dim rCurrent As Win.RECT

        If hDC = 0 Then Exit Function
        hBrush = CreateSolidBrush(crColor)
        tmpBrush = SelectObject(hDC, hBrush)
        rCurrent.Top = 0
        rCurrent.Left = 0
        rCurrent.Right = Width + 1
        rCurrent.Bottom = Height + 1
        r = FillRect(hDC, rCurrent, hBrush)
        tmpBrush = SelectObject(hDC, tmpBrush)
        DeleteObject(hBrush)
        hBrush = 0
        If r Then
            ColorCls = True
        End If
    End Function

    ''' <summary>
    ''' Looks up ExePath under one of two registry layouts, using the WOW6432Node branch when the
    ''' program's bitness differs from a 64-bit machine. The second layout is tried only when the
    ''' first has no ExePath. When that program is running, ValisSn reports whether its stored
    ''' SerialNumber passes IsValidAVAXCADSN; otherwise ValisSn is untouched. The return value says,
    ''' through BooleanToInteger, whether a running copy was found.
    ''' </summary>
    Public Function CheckForCyrazoCAD(ByRef ValisSn As Short) As Short
        Dim sPath As String
        Dim bRunning As Boolean
        Dim sCurrdir As String = ""
        If g_Win64_Program = g_Win64_Machine Then
            sCurrdir = "SOFTWARE\" & "CYRAZO-CAD R2"
        ElseIf g_Win64_Machine = True Then
            sCurrdir = "SOFTWARE\" & "WOW6432Node\CYRAZO-CAD R2"
        End If
        sPath = RGGetKeyValue(HKEY_LOCAL_MACHINE, sCurrdir, "ExePath", Nothing)
        If sPath <> "" Then
            If ProgramIsRunning(sPath) Then
                bRunning = True
                If IsValidAVAXCADSN(RGGetKeyValue(HKEY_LOCAL_MACHINE, sCurrdir, "SerialNumber", Nothing)) Then
                    ValisSn = BooleanToInteger(True)
                Else
                    ValisSn = BooleanToInteger(False)
                End If
            End If
        Else
            If g_Win64_Program = g_Win64_Machine Then
                sCurrdir = ("SOFTWARE\" & "CYRAZO-SOFTWARE\CYRAZO-CAD R2")
            ElseIf g_Win64_Machine Then
                sCurrdir = ("SOFTWARE\" & "WOW6432Node\" & "CYRAZO-SOFTWARE\CYRAZO-CAD R2")
            End If
            sPath = RGGetKeyValue(HKEY_LOCAL_MACHINE, sCurrdir, "ExePath", Nothing)
            If sPath <> "" Then
                If ProgramIsRunning(sPath) Then
                    bRunning = True
                    If IsValidAVAXCADSN(RGGetKeyValue(HKEY_LOCAL_MACHINE, sCurrdir, "SerialNumber", Nothing)) Then
                        ValisSn = BooleanToInteger(True)
                    Else
                        ValisSn = BooleanToInteger(False)
                    End If
                End If
            End If
        End If
        Return BooleanToInteger(bRunning)
    End Function

    ''' <summary>
    ''' Same layout as CreateCyrazoSN, with the offsets 322, 22 and 2001 added. A number outside
    ''' 1..32000 returns "".
    ''' </summary>
    Public Function sCreate(ByRef aA As Integer) As String
        Dim T0 As String
        Dim T1 As String
        Dim t2 As String
        Dim sTokenSN As String

        If aA = 0 Or aA > 2 * 16000 Then
            sCreate = ""
            Exit Function
        End If

        T1 = LeftDigit(4, Hex(Math.Abs(2 * 16000 - 322 - aA + (aA Mod 9) * (aA Mod 2) + (aA ^ (aA Mod 2)))))
        t2 = LeftDigit(4, Hex(Math.Abs(aA + 2 * 8000 - 22 - ((aA Mod 9) * 10)) - (aA ^ (aA Mod 2))))
        T0 = fReverseStr(t2)
        t2 = fReverseStr(LeftDigit(4, Hex(4 * 16000 - 2001 - aA)))

        ' The token is built as in CreateCyrazoSN, so the digit-sum and character checks that
        ' IsValidSN makes on the core also hold here.
        sTokenSN = CType(DigitSum(T1), String) + Mid(t2, 4, 1) + CType(DigitSum(t2), String) + Mid(T1, 2, 1)

        sCreate = T1 & "-" & T0 & "-" & t2 & "-" & sTokenSN

    End Function

#End Region

End Module
