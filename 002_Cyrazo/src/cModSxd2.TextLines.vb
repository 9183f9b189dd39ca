' Draws a block of text made of lines split at a delimiter, in one of two ways. When fApi is set
' and the quality and format flags allow it, each line gets a per-line transform and a box
' measured in control units. That line is then drawn with a font, queued as a fast-text record,
' hit-tested, added to a range, or written to DXF or SVG. Otherwise the code walks the string one
' character at a time, reading stroke data for each character and drawing or bounding the strokes
' as line segments. Nearly all state goes through ByRef parameters, so callers see the bounds,
' flags and positions left behind. oProp(avIndex).PltTextQuality is forced to 0 around each
' SxdText_PlayText call and then restored.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility

Partial Friend Class cModSxd2

#Region "Upgraded to vb.net"
	''' <summary>
	''' Every argument except ClrIndex is ByRef, so the caller sees what changes. Changed values
	''' include x1..y2 (bounds in range mode), atr (set to -2 on a hit), fFirst, txt0/tyt0, Tkeim
	''' (the delimiter is appended) and the end flags. bSxdFontEnd is set only when control leaves
	''' through Lab_FontEnd. bagnhr is set only when control reaches the end with a non-empty
	''' asciifl.
	''' </summary>
	Private Sub SxdText_ShowKeimeno(ByRef fApi As Boolean, ByRef fAsciiDos As Boolean, ByRef Tkeim As String, ByRef atr As Short, ByVal ClrIndex As Short, ByRef TRange As Short, ByRef FromBlock As Short, ByRef where As Short, ByRef DxfOutOn As Short, ByRef x1 As Single, ByRef y1 As Single, ByRef z1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef z2 As Single, ByRef Minx1 As Single, ByRef Miny1 As Single, ByRef Maxx1 As Single, ByRef Maxy1 As Single, ByRef txt As Single, ByRef tyt As Single, ByRef tmpx As Single, ByRef tmpy As Single, ByRef txt0 As Single, ByRef tyt0 As Single, ByRef t2(,) As Single, ByRef ScX As Single, ByRef ScY As Single, ByRef Ttransf As Short, ByRef dne As Short, ByRef mat2(,) As Single, ByRef pFact As Single, ByRef TextDel As String, ByRef fBold As Boolean, ByRef lTxtWeight As Integer, ByRef Hgt As Single, ByRef YW1 As Single, ByRef Wgt As Single, ByRef XW1 As Single, ByRef TxtAngle As Single, ByRef lTxtHeight As Integer, ByRef lTxtWidth As Integer, ByRef grammes As Integer, ByRef vText() As String, ByRef lMaxWidth As Integer, ByRef lTxtEscapement As Integer, ByRef SelPoi As Short, ByRef Lxrv As Short, ByRef SelClr As Short, ByRef fIsSel As Boolean, ByRef l As Integer, ByRef sText As String, ByRef ln1 As Single, ByRef fWOn As Boolean, ByRef fVectorText As Boolean, ByRef mScX As Single, ByRef mScY As Single, ByRef fCalcBorder As Boolean, ByRef TxtWidth1 As Integer, ByRef TxtHeight1 As Integer, ByRef xt2(,) As Single, ByRef nt2(,) As Single, ByRef txt10 As Single, ByRef tyt10 As Single, ByRef tzt10 As Single, ByRef kYW1 As Single, ByRef xInc As Single, ByRef yInc As Single, ByRef xInc1 As Single, ByRef yInc1 As Single, ByRef Proto As Integer, ByRef tap As Single, ByRef tap1 As Single, ByRef Text As String, ByRef mtxt0 As Single, ByRef mtyt0 As Single, ByRef xPos As Integer, ByRef yPos As Integer, ByRef fOkText As Boolean, ByRef sFontName As String, ByRef fItalic As Boolean, ByRef fUnderline As Boolean, ByRef fStrikeOut As Boolean, ByRef lCharSet As Integer, ByRef wFormat As Integer, ByRef bx1 As Integer, ByRef by1 As Integer, ByRef bx2 As Integer, ByRef by2 As Integer, ByRef lmMax As Integer, ByRef lmCnt As Integer, ByRef txt1 As Single, ByRef tyt1 As Single, ByRef mx1() As Single, ByRef my1() As Single, ByRef mx2() As Single, ByRef my2() As Single, ByRef sKey As String, ByRef textDx As Integer, ByRef textDy As Integer, ByRef xEnd As Single, ByRef yEnd As Single, ByRef fDir As Boolean, ByRef tj2(,) As Single, ByRef xr1 As Single, ByRef yr1 As Single, ByRef xr2 As Single, ByRef yr2 As Single, ByRef xr3 As Single, ByRef yr3 As Single, ByRef xr4 As Single, ByRef yr4 As Single, ByRef DxAlign As Single, ByRef fAlign As Boolean, ByRef txe As Single, ByRef TextDrawStyle As Short, ByRef old1 As Short, ByRef oldasci As Short, ByRef FastTextOn As Short, ByRef TextRec As avTextRec, ByRef crColor As Integer, ByRef fFirst As Boolean, ByRef CyrazoStatus As CyrazoStatus_t, ByRef xrc As Single, ByRef yrc As Single, ByRef ITEXT As String, ByRef style As String, ByRef TStyle As Short, ByRef txtTheta As Single, ByRef dxfYW1 As Single, ByRef FontIsOpen As Short, ByRef maxlters As Short, ByRef I As Short, ByRef letrr As String, ByRef asci As Short, ByRef CancOn As Short, ByRef drw As String, ByRef ling As Short, ByRef stposit As Single, ByRef yesinmem As Short, ByRef Handle As Short, ByRef appo As Single, ByRef txtle As Single, ByRef aB As String, ByRef oldMBF_Format As Boolean, ByRef Xw As Single, ByRef Yw As Single, ByRef v_nn1 As Short, ByRef K As Short, ByRef xyz1() As Single, ByRef xyz2() As Single, ByRef NN As Single, ByRef oldtx2 As Single, ByRef oldty2 As Single, ByRef asciifl As String, ByRef bSxdFontEnd As Boolean, ByRef bagnhr As Boolean, ByRef sTextRecStr As String, ByRef xt2v(,) As Single, ByRef xtInc1 As Single, ByRef ytInc1 As Single, ByRef param As Short, ByRef zxPos As Integer, ByRef zyPos As Integer, ByRef zlTxtHeight As Integer, ByRef zlTxtWidth As Integer, ByRef sngTxtHeight As Single, ByRef oldp As Boolean, ByRef sTextH As String)
		' The handler does Resume Next, so a runtime error skips only the failing statement and
		' execution goes on with the next one, using whatever values were already set.
		On Error GoTo Err_Renamed
		
		' txtdx and txtdy receive the shape offsets from GetShapeTextDxDy, and Color holds the
		' fill colour used for oversized text.
		Dim txtdx As Single
		Dim txtdy As Single
		Dim Color As System.Drawing.Color
		
		' The per-line font path runs when fApi is set and either fAsciiDos is off or
		' PltTextQuality is not -1; otherwise control falls to the stroke-font path at
		' Lab_SxdFont. An empty Tkeim skips both paths and goes straight to activ.
		If fApi And (Not fAsciiDos Or oProp(avIndex).PltTextQuality <> -1) Then
			If Len(Tkeim) = 0 Then GoTo activ
			' Only for a plain draw (non-negative atr, no range, not from a block, where = 0, no
			' DXF, no SVG and no document recorder) is the box x1..y2 tested against the
			' Minx1..Maxy1 window. If BoxClip returns False, the routine ends through Lab_FontEnd.
			If atr >= 0 And TRange = 0 And FromBlock = 0 And where = 0 And DxfOutOn = 0 And Not oDim(avIndex).WriteToSVG Then
				If Not oDim(avIndex).DocumentRecorderOn Then
					If Not BoxClip(x1, y1, x2, y2, Minx1, Miny1, Maxx1, Maxy1, avIndex) Then GoTo Lab_FontEnd
				End If
			End If
			
			Equal4Single(txt, tyt, tmpx, tmpy, txt0, tyt0, txt0, tyt0)
			
			' t2 starts as the identity, then gets ScX and ScY on the diagonal and txt, tyt in row
			' 3. When Ttransf is 1, it is multiplied by mat2, so t2 maps text-local points to
			' drawing coordinates.
			MATidn(t2)
			
			Equal4Single(t2(1, 1), t2(2, 2), t2(3, 1), t2(3, 2), ScX, ScY, txt, tyt)
			
			If Ttransf = 1 Then
				dne = 0
				oMath(avIndex).MATmul(t2, mat2, dne)
				oMath(avIndex).MATputRes(t2, dne)
			End If
			
			' pFact is 0.82. It sets how far each line's origin is moved off the insertion point.
			' For example, with YW1 = 10 the move is 8.2 upward with a bottom-left origin, or 1.8
			' with a top-left origin.
			pFact = 1 - 0.18
			
			' Ending the string with the delimiter gives the last line a terminator for
			' TokenTextLines. For example, AB becomes AB plus the delimiter. Because Tkeim is
			' ByRef, the caller's string changes too.
			If Microsoft.VisualBasic.Right(Tkeim, 1) <> TextDel Then
				Tkeim = Tkeim & TextDel
			End If
			
			If fBold Then
				lTxtWeight = 800 ''  FW_EXTRABOLD		= 800;
			Else
				lTxtWeight = 600 ''  /* FW_DEMIBOLD		= 600; */
			End If
			
			Hgt = GetTxtHeight(mat2, YW1, avIndex)
			
			Wgt = GetTxtWidth(mat2, XW1, avIndex)
			
			' The angle is negated for a top-left origin because the y axis runs the other way
			' there.
			TxtAngle = GetTxtTheta(mat2, avIndex)
			If oProp(avIndex).OriginTopLeft Then
				TxtAngle = -TxtAngle
			End If
			
			' Control-unit sizes are raised to at least 1 so a font is never requested with zero
			' size. The width uses half of Wgt: Wgt = 8 gives CtrlUnitsX(4).
			lTxtHeight = CtrlUnitsY(Hgt, avIndex)
			If lTxtHeight = 0 Then
				lTxtHeight = 1
			End If
			
			lTxtWidth = CtrlUnitsX(Wgt / 2, avIndex)
			
			If lTxtWidth = 0 Then
				lTxtWidth = 1
			End If
			
			' grammes is the number of lines found. lMaxWidth is returned as well and later passed
			' to SxdText_GetAlignDX for alignment.
			grammes = TokenTextLines(Tkeim, TextDel, vText, lMaxWidth)
			
			' The escapement is the angle times 10, so 30 degrees becomes 300.
			lTxtEscapement = TxtAngle * 10
			
			' When the item is the selected one, it is drawn in SelClr and fIsSel is passed to the
			' drawing calls.
			If atr = SelPoi Then
				Lxrv = SelClr
				fIsSel = True
			Else
				Lxrv = atr
				fIsSel = False
			End If
			
			For l = 1 To grammes
				' An empty line is replaced by a single space so it still has length 1 and a box.
				sText = vText(l)
				ln1 = Len(sText)
				If ln1 = 0 Then
					ln1 = 1
					sText = " "
				End If
				' When quality is not -1, hit-testing (atr = -1) and range (TRange set) each jump
				' ahead with fWOn forced True. DXF or SVG output without vector text goes straight
				' to output. Otherwise, unless FromBlock = 1 and where = 3, the line is handed to
				' SxdText_PlayText and the jump to activ ends the loop after that line.
				If oProp(avIndex).PltTextQuality <> -1 Then
					If atr = -1 Then
						fWOn = True
						GoTo Lab_CalcRange_Ret
					End If
					If TRange <> 0 Then
						fWOn = True
						GoTo Lab_Select_Ret
					End If
					If Not fVectorText And (DxfOutOn = 1 Or oDim(avIndex).WriteToSVG) Then GoTo Show_Gramma
					If Not (FromBlock = 1 And where = 3) Then
						Call GetShapeTextDxDy(sText, sFontName, Hgt, TxtAngle, fItalic, fUnderline, fStrikeOut, fBold, lCharSet, txtdx, txtdy, x1, y1, x2, y2, avIndex)
						oModSxd(avIndex).SxdLngPoint(x1, y1, bx1, by1)
						oModSxd(avIndex).SxdLngPoint(x2, y2, bx2, by2)
						SxdText_PlayText(mScX, mScY, ScX, ScY, txt, tyt, tmpx, tmpy, txt0, tyt0, t2, Ttransf, mat2, dne, TxtAngle, xt2, nt2, txt10, tyt10, tzt10, kYW1, YW1, xInc, yInc, xInc1, yInc1, TRange, atr, ClrIndex, where, FromBlock, DxfOutOn, Proto, tap, tap1, Text, TextDel, Tkeim, sText, mtxt0, mtyt0, xPos, yPos, fOkText, sFontName, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, bx1, by1, by2, bx2, lmMax, lmCnt, txt1, tyt1, fBold, mx1, my1, mx2, my2, x1, y1, z1, x2, y2, z2, sKey, sTextRecStr, TextDrawStyle, Hgt, Wgt, xt2v, xtInc1, ytInc1, param, sngTxtHeight, oldp, zxPos, zyPos, zlTxtHeight, zlTxtWidth, sTextH)
						GoTo activ
					End If
				End If
				' Execution reaches this point only when quality is -1 or the text comes from a
				' block with where = 3.
				If DxfOutOn = 1 Or oDim(avIndex).WriteToSVG Then GoTo Show_Gramma
				
				' With fCalcBorder off, fWOn, xEnd and yEnd keep their incoming values.
				If fCalcBorder Then
					TxtHeight1 = CtrlUnitsY(YW1, avIndex)
					TxtWidth1 = CtrlUnitsX(XW1 / 2, avIndex)
					If TxtHeight1 = 0 Then
						TxtHeight1 = 1
					End If
					If TxtWidth1 = 0 Then
						TxtWidth1 = 1
					End If
					' fWOn records whether measuring succeeded. In range mode the box is a
					' character-cell estimate instead: XW1 = 2 with 5 characters gives xEnd = 10
					' and yEnd = -YW1. If measuring fails in range mode, the stroke-font path is
					' used.
					fWOn = oCyrazo(avIndex).TextExtentPoint(sText, sFontName, TxtHeight1, TxtWidth1, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, textDx, textDy)
					If fWOn Then
						If TRange = 0 Then
							xEnd = oModSxd(avIndex).DrawUnitsX(textDx)
							yEnd = -oModSxd(avIndex).DrawUnitsY(textDy)
						Else
							xEnd = XW1 * ln1
							yEnd = -YW1
						End If
					Else
						If TRange <> 0 Then GoTo Lab_SxdFont
					End If
					If oProp(avIndex).OriginTopLeft Then
						yEnd = -yEnd
					End If
				End If
				fDir = False
				If ln1 = 0 Then GoTo Lab_Text_Ret
				
				' tj2 is the per-line matrix. The line's local origin is (0,0), and it is placed
				' at txt0 with the pFact baseline offset, then combined with mat2.
				mtxt0 = 0
				mtyt0 = 0
				MATidn(tj2)
				
				If oProp(avIndex).OriginTopLeft Then
					Equal4Single(tj2(1, 1), tj2(2, 2), tj2(3, 1), tj2(3, 2), ScX, ScY, txt0, tyt0 - (1 - pFact) * YW1)
				Else
					Equal4Single(tj2(1, 1), tj2(2, 2), tj2(3, 1), tj2(3, 2), ScX, ScY, txt0, tyt0 + pFact * YW1)
				End If
				If Ttransf = 1 Then
					dne = 0
					oMath(avIndex).MATmul(tj2, mat2, dne)
					oMath(avIndex).MATputRes(tj2, dne)
					' When the combined diagonal terms have opposite signs and the FnzeroD test
					' returns 0, the text is mirrored. In that case tj2 is rebuilt with the
					' offset's sign reversed and yEnd is flipped so the box follows the text; fDir
					' marks this case for corner order and marker lines.
					If tj2(1, 1) * tj2(2, 2) < 0 And FnzeroD(tj2(1, 1)) = 0 And FnzeroD(tj2(1, 1)) = 0 Then
						fDir = True
						MATidn(tj2)
						If oProp(avIndex).OriginTopLeft Then
							Equal4Single(tj2(1, 1), tj2(2, 2), tj2(3, 1), tj2(3, 2), ScX, ScY, txt0, tyt0 + (1 - pFact) * YW1)
						Else
							Equal4Single(tj2(1, 1), tj2(2, 2), tj2(3, 1), tj2(3, 2), ScX, ScY, txt0, tyt0 - (1 - pFact) * YW1)
						End If
						dne = 0
						oMath(avIndex).MATmul(tj2, mat2, dne)
						oMath(avIndex).MATputRes(tj2, dne)
						If fWOn Then
							yEnd = -yEnd
						End If
					End If
				End If
				
				' The corners are built in local units first. With xEnd = 10 and yEnd = -4 they
				' are (0,0), (0,-4), (10,-4) and (10,0). When not mirrored they are swapped
				' pairwise, giving (0,-4), (0,0), (10,0) and (10,-4).
				If fWOn Then
					xr1 = mtxt0
					yr1 = mtyt0
					xr2 = xr1
					yr2 = yr1 + yEnd
					xr3 = xr1 + xEnd
					yr3 = yr2
					xr4 = xr3
					yr4 = yr1
					If Not fDir Then
						Swap(xr1, xr2)
						Swap(yr1, yr2)
						Swap(xr3, xr4)
						Swap(yr3, yr4)
					End If
				End If
				' The line origin becomes the drawing point xPos, yPos. xEnd, yEnd and the corners
				' are moved into drawing coordinates with the same matrix, and Lab_TextRange later
				' uses xEnd, yEnd as the far point.
				FastTransForm2xy(mtxt0, mtyt0, tj2)
				oModSxd(avIndex).SxdLngPoint(mtxt0, mtyt0, xPos, yPos)
				If fWOn Then
					FastTransForm2xy(xEnd, yEnd, tj2)
					FastTransForm2xy(xr1, yr1, tj2)
					FastTransForm2xy(xr2, yr2, tj2)
					FastTransForm2xy(xr3, yr3, tj2)
					FastTransForm2xy(xr4, yr4, tj2)
				End If
				
				' DxAlign is the horizontal shift for alignment. The hit-test, marker and output
				' steps below add it to x values.
				Call SxdText_GetAlignDX(DxAlign, fAlign, lMaxWidth, sText, Hgt, YW1, TxtHeight1, TxtWidth1, sFontName, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, textDx, textDy, txe, TextDrawStyle, x1, x2)
				
' Hit-test path. With quality -1, the aligned box is tested against the selection rectangle, and a
' hit sets atr to -2 and ends the routine. Otherwise only the first line plays the text with
' quality 0, and atr = -2 afterwards means a hit. An unmeasured line (fWOn False) counts as a hit.
Lab_CalcRange_Ret:
				If atr = -1 Then
					If fWOn Then
						If oProp(avIndex).PltTextQuality = -1 Then
							If TransBoxClip(xr1 + DxAlign, yr1, xr2 + DxAlign, yr2, xr3 + DxAlign, yr3, xr4 + DxAlign, yr4, eselx1m, esely1m, eselx2m, esely2m, avIndex) Then
								atr = -2
								GoTo Lab_FontEnd
							Else
								GoTo Show_Gramma
							End If
						End If
						If l = 1 Then
							old1 = oProp(avIndex).PltTextQuality
							oProp(avIndex).PltTextQuality = 0
							SxdText_PlayText(mScX, mScY, ScX, ScY, txt, tyt, tmpx, tmpy, txt0, tyt0, t2, Ttransf, mat2, dne, TxtAngle, xt2, nt2, txt10, tyt10, tzt10, kYW1, YW1, xInc, yInc, xInc1, yInc1, TRange, atr, ClrIndex, where, FromBlock, DxfOutOn, Proto, tap, tap1, Text, TextDel, Tkeim, sText, mtxt0, mtyt0, xPos, yPos, fOkText, sFontName, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, bx1, by1, by2, bx2, lmMax, lmCnt, txt1, tyt1, fBold, mx1, my1, mx2, my2, x1, y1, z1, x2, y2, z2, sKey, sTextRecStr, TextDrawStyle, Hgt, Wgt, xt2v, xtInc1, ytInc1, param, sngTxtHeight, oldp, zxPos, zyPos, zlTxtHeight, zlTxtWidth, sTextH)
							oProp(avIndex).PltTextQuality = old1
							If atr = -2 Then
								GoTo Lab_FontEnd
							Else
								GoTo Show_Gramma
							End If
						Else
							GoTo Show_Gramma
						End If
					Else
						atr = -2
						GoTo Lab_FontEnd
					End If
				ElseIf TRange = 0 And atr >= 0 Then
					If FastTextOn = 1 Then GoTo Lab_Calc_Align
					If where = 3 Then
						If oDim(avIndex).FastLinesOn Then
							TextRec.lStrLen = Len(sText)
							TextRec.sText = sText
							TextRec.lFontLen = Len(sFontName)
							TextRec.sFontName = sFontName
							TextRec.xx1 = x1
							TextRec.yy1 = y1
							TextRec.xx2 = x2
							TextRec.yy2 = y2
							TextRec.xIns = mtxt0
							TextRec.yIns = mtyt0
							TextRec.TxtHeight = Hgt
							TextRec.TxtWidth = Wgt
							TextRec.TxtEscapement = TxtAngle
							TextRec.lCharSet = lCharSet
							TextRec.lTxtWeight = lTxtWeight
							TextRec.fItalic = fItalic
							TextRec.fUnderline = fUnderline
							TextRec.fStrikeOut = fStrikeOut
							TextRec.iClr = iItemClr
							TextRec.iAlign = TextDrawStyle
							PushFastText(TextRec)
						Else
							GoTo Lab_Calc_Align
						End If
					End If
					' Sizes up to 10000 control units are drawn with mText. Larger sizes take the
					' Else branch, which calls ColorCls with the palette colour of Lxrv and counts
					' as success.
					If lTxtHeight <= 10000& And lTxtWidth <= 10000& Then
						If lTxtHeight > 0 And lTxtWidth > 0 Then
							' TextDrawStyle 8 gives wFormat 2 and 16 gives 1; other styles keep
							' the incoming wFormat. Any quality other than -1 forces wFormat to 0.
							' A non-zero wFormat needs the box bx1..by2 in control units.
							If TextDrawStyle = 8 Then
								wFormat = 2
							ElseIf TextDrawStyle = 16 Then
								wFormat = 1
							End If
							
							If oProp(avIndex).PltTextQuality <> -1 Then wFormat = 0
							
							If wFormat <> 0 Then
								oModSxd(avIndex).SxdLngPoint(x1, y1, bx1, by1)
								oModSxd(avIndex).SxdLngPoint(x2, y2, bx2, by2)
							End If
							' With the document recorder on, nothing is drawn but the line is
							' treated as drawn. When a zoom bitmap exists, the text is drawn there
							' too, using positions and sizes converted by the bitmap, with half of
							' Wgt as the width.
							If oDim(avIndex).DocumentRecorderOn Then
								fOkText = True
							Else
								fOkText = oCyrazo(avIndex).mText(sText, sFontName, xPos, yPos, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)
								If oBmpScreen(avIndex).oZoomBitmap.fHasBitmap Then
									If wFormat Then
										bx1 = oBmpScreen(avIndex).oZoomBitmap.GetX(x1)
										by1 = oBmpScreen(avIndex).oZoomBitmap.GetY(y1)
										bx2 = oBmpScreen(avIndex).oZoomBitmap.GetX(x2)
										by2 = oBmpScreen(avIndex).oZoomBitmap.GetY(y2)
									End If
									zxPos = oBmpScreen(avIndex).oZoomBitmap.GetX(mtxt0)
									zyPos = oBmpScreen(avIndex).oZoomBitmap.GetY(mtyt0)
									zlTxtHeight = oBmpScreen(avIndex).oZoomBitmap.GetHeight(Hgt)
									zlTxtWidth = oBmpScreen(avIndex).oZoomBitmap.GetWidth(Wgt / 2)
									Call oBmpScreen(avIndex).oZoomBitmap.mText(sText, sFontName, zxPos, zyPos, zlTxtHeight, zlTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, ClrIndex, fIsSel, wFormat, bx1, by1, bx2, by2)
								End If
							End If
						End If
					Else
						crColor = oProp(avIndex).GetPalColorHdc(Lxrv)
						Color = System.Drawing.ColorTranslator.FromOle(crColor)
						oCyrazo(avIndex).ColorCls(Color)
						fOkText = True
					End If
					GoTo Lab_Text_Ret
				ElseIf TRange <> 0 Then
					' In range mode with a measured box and quality -1, the bounds x1..y2 grow to
					' cover all four corners. The first line seeds them from corner 1. An
					' unmeasured box goes to Lab_TextRange, and a measured box with another
					' quality falls through to Lab_Select_Ret.
					If fWOn Then
						If oProp(avIndex).PltTextQuality = -1 Then
							If Not fFirst Then
								x1 = xr1
								y1 = yr1
								x2 = xr1
								y2 = yr1
								fFirst = True
							End If
							FindMaxMinXY(xr1, yr1, x2, x1, y2, y1)
							FindMaxMinXY(xr2, yr2, x2, x1, y2, y1)
							FindMaxMinXY(xr3, yr3, x2, x1, y2, y1)
							FindMaxMinXY(xr4, yr4, x2, x1, y2, y1)
							GoTo Lab_Text_Ret
						End If
					Else
						GoTo Lab_TextRange
					End If
				Else
					GoTo Lab_Text_Ret
				End If
				
' fFirst is set so the bounds come from SxdText_PlayText. Afterwards x2 and y2 grow by 1% of the
' span: x1 = 0 and x2 = 200 give x2 = 202. The jump to activ ends the routine.
Lab_Select_Ret:
				fFirst = True
				old1 = oProp(avIndex).PltTextQuality
				oProp(avIndex).PltTextQuality = 0
				SxdText_PlayText(mScX, mScY, ScX, ScY, txt, tyt, tmpx, tmpy, txt0, tyt0, t2, Ttransf, mat2, dne, TxtAngle, xt2, nt2, txt10, tyt10, tzt10, kYW1, YW1, xInc, yInc, xInc1, yInc1, TRange, atr, ClrIndex, where, FromBlock, DxfOutOn, Proto, tap, tap1, Text, TextDel, Tkeim, sText, mtxt0, mtyt0, xPos, yPos, fOkText, sFontName, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, bx1, by1, by2, bx2, lmMax, lmCnt, txt1, tyt1, fBold, mx1, my1, mx2, my2, x1, y1, z1, x2, y2, z2, sKey, sTextRecStr, TextDrawStyle, Hgt, Wgt, xt2v, xtInc1, ytInc1, param, sngTxtHeight, oldp, zxPos, zyPos, zlTxtHeight, zlTxtWidth, sTextH)
				x2 = x2 + Math.Abs(x2 - x1) * 0.01
				y2 = y2 + Math.Abs(y2 - y1) * 0.01
				oProp(avIndex).PltTextQuality = old1
				GoTo activ
				
' Fallback range: the bounds are seeded from the line origin, then widened to include the far
' point xEnd, yEnd.
Lab_TextRange:
				If Not fFirst Then
					x1 = mtxt0
					y1 = mtyt0
					x2 = mtxt0
					y2 = mtyt0
					fFirst = True
				End If
				FindMaxMinXY(mtxt0, mtyt0, x2, x1, y2, y1)
				FindMaxMinXY(xEnd, yEnd, x2, x1, y2, y1)
				
Lab_Text_Ret:
				' The marker step runs only for a normal draw (atr >= 0, no range, no stretch,
				' where not 3) where where = 2 or the text was not drawn; everything else goes to
				' output.
				If Not ((where = 2 Or Not fOkText) And atr >= 0 And TRange = 0 And CyrazoStatus.StretchOn = 0 And Not (where = 3)) Then GoTo Show_Gramma
				
Lab_Calc_Align:
				' With quality -1, a parallelogram plus two lines meeting at the midpoint between
				' corners 2 and 4 are drawn. Without a measured box, the box is estimated from XW1
				' per character and YW1 relative to txt1, tyt1, then moved with t2.
				If oProp(avIndex).PltTextQuality = -1 Then
					If Not fWOn Or ln1 = 0 Then
						If ln1 = 0 Then
							ln1 = 0.5
						End If
						xr1 = txt0 - txt1
						yr1 = tyt0 - tyt1
						xr2 = xr1
						yr2 = yr1 + YW1
						xr3 = xr1 + XW1 * ln1
						yr3 = yr2
						xr4 = xr3
						yr4 = yr1
						xr1 = xr1 + DxAlign
						xr2 = xr2 + DxAlign
						xr3 = xr3 + DxAlign
						xr4 = xr4 + DxAlign
						FastTransForm2xy(xr1, yr1, t2)
						FastTransForm2xy(xr2, yr2, t2)
						FastTransForm2xy(xr3, yr3, t2)
						FastTransForm2xy(xr4, yr4, t2)
					Else
						xr1 = xr1 + DxAlign
						xr2 = xr2 + DxAlign
						xr3 = xr3 + DxAlign
						xr4 = xr4 + DxAlign
					End If
					
					oMath(avIndex).LineCenter(xr2, yr2, xr4, yr4, xrc, yrc)
					oModSxd1(avIndex).ShowParallilogrammo(xr1, yr1, xr2, yr2, xr3, yr3, xr4, yr4, atr)
					' Mirrored text draws the two lines through corners 1 and 4; otherwise they go
					' through corners 2 and 3.
					If fDir Then
						oModSxd(avIndex).SxdLine(xr1, yr1, xrc, yrc, atr)
						oModSxd(avIndex).SxdLine(xrc, yrc, xr4, yr4, atr)
					Else
						oModSxd(avIndex).SxdLine(xr2, yr2, xrc, yrc, atr)
						oModSxd(avIndex).SxdLine(xrc, yrc, xr3, yr3, atr)
					End If
				ElseIf l = 1 Then
					old1 = oProp(avIndex).PltTextQuality
					oProp(avIndex).PltTextQuality = 0
					SxdText_PlayText(mScX, mScY, ScX, ScY, txt, tyt, tmpx, tmpy, txt0, tyt0, t2, Ttransf, mat2, dne, TxtAngle, xt2, nt2, txt10, tyt10, tzt10, kYW1, YW1, xInc, yInc, xInc1, yInc1, TRange, atr, ClrIndex, where, FromBlock, DxfOutOn, Proto, tap, tap1, Text, TextDel, Tkeim, sText, mtxt0, mtyt0, xPos, yPos, fOkText, sFontName, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, bx1, by1, by2, bx2, lmMax, lmCnt, txt1, tyt1, fBold, mx1, my1, mx2, my2, x1, y1, z1, x2, y2, z2, sKey, sTextRecStr, TextDrawStyle, Hgt, Wgt, xt2v, xtInc1, ytInc1, param, sngTxtHeight, oldp, zxPos, zyPos, zlTxtHeight, zlTxtWidth, sTextH)
					oProp(avIndex).PltTextQuality = old1
				End If
				
Show_Gramma:
				' DXF output (when not a handles job) and SVG output are both skipped during a
				' repaint. An empty line is written as a space.
				If ((DxfOutOn = 1 And Not oDim(avIndex).fHandlesJob) Or oDim(avIndex).WriteToSVG) And Not oDim(avIndex).RePaintOn Then
					ITEXT = sText
					If Len(ITEXT) = 0 Then
						ITEXT = " "
					End If
					style = "FONT" & VB6.Format(TStyle)
					txtTheta = GetTxtTheta(mat2, avIndex)
					If DxfOutOn = 1 Then
						' The DXF height is two thirds of YW1 mapped through t2. The insertion
						' point is moved by 0.2 of that height at the text angle plus 90 degrees:
						' a height of 6 gives a move of 1.2. The move is added to the mat2
						' translation only while the point is transformed, then subtracted again.
						dxfYW1 = GetTxtHeight(t2, YW1 * 0.6666666666666666, avIndex)
						txt10 = txt0 + DxAlign
						tyt10 = tyt0
						PolarPoint(0, 0, dxfYW1 * 0.2, txtTheta + 90, xInc1, yInc1)
						mat2(3, 1) = mat2(3, 1) + xInc1
						mat2(3, 2) = mat2(3, 2) + yInc1
						oMath(avIndex).Transform2xy(txt10, tyt10, mat2)
						mat2(3, 1) = mat2(3, 1) - xInc1
						mat2(3, 2) = mat2(3, 2) - yInc1
						oModCyrazo(avIndex).DxfTEXT(txt10, tyt10, tzt10, dxfYW1, txtTheta, style, ITEXT)
					ElseIf oDim(avIndex).WriteToSVG Then
						' SVG uses the full YW1 height and transforms the point with mat2 without
						' the perpendicular move.
						dxfYW1 = GetTxtHeight(t2, YW1, avIndex)
					Else
						dxfYW1 = GetTxtHeight(t2, YW1 * 0.6666666666666666, avIndex)
					End If
					txt10 = txt0 + DxAlign
					tyt10 = tyt0
					If DxfOutOn = 1 Or oDim(avIndex).WriteToSVG Then
						If oDim(avIndex).WriteToSVG Then
							oMath(avIndex).Transform2xy(txt10, tyt10, mat2)
							With oCyrazo(avIndex).oSVG
								.AddText(sKey, ITEXT, sFontName, txt10, tyt10, dxfYW1, fBold, fItalic, fUnderline, fStrikeOut, txtTheta, oProp(avIndex).GetPalColorHdc(atr), oModSxd(avIndex).DrawWidth())
							End With
						End If
					End If
					ITEXT = vbNullString
					style = vbNullString
				End If
				
				' The next line starts back at txt1 and one YW1 further along y: down for a
				' bottom-left origin, up for a top-left one. For example, tyt0 = 50 and YW1 = 10
				' give 40 or 60.
				txt0 = txt1
				If oProp(avIndex).OriginTopLeft Then
					tyt0 = tyt0 + YW1
				Else
					tyt0 = tyt0 - YW1
				End If
			Next
			GoTo activ
		End If
		
' Stroke-font path, also reached from the range-measuring failure. It does nothing unless
' FontIsOpen is non-zero, and it starts again at txt1, tyt1.
Lab_SxdFont:
		If FontIsOpen <> 0 Then
			txt0 = txt1
			tyt0 = tyt1
			maxlters = Len(Tkeim)
			oldasci = -1
			For I = 1 To maxlters
				letrr = Mid(Tkeim, I, 1)
				' With Language = 30 the character is first passed through Dgr before Asc.
				If oProp(avIndex).Language = 30 Then
					asci = Asc(Dgr(letrr))
				Else
					asci = Asc(letrr)
				End If
				oModSxd1(avIndex).SeeForCancel(CancOn)
				' A cancel stops only plain drawing; range and non-zero where keep going.
				' Character code 13 acts as a line break, using the same step as the line loop.
				If CancOn = 1 And TRange = 0 And where = 0 Then
					GoTo Lab_FontEnd
				ElseIf asci = 13 Then
					txt0 = txt1
					If oProp(avIndex).OriginTopLeft Then
						tyt0 = tyt0 + YW1
					Else
						tyt0 = tyt0 - YW1
					End If
				Else
					' Each character gets its own t2 placed at txt0. The character origin, moved
					' by mat2, must pass the FnrSingle1 window test unless in range mode or where
					' is non-zero.
					Equal4Single(txt, tyt, tmpx, tmpy, txt0, tyt0, txt0, tyt0)
					MATidn(t2)
					
					Equal4Single(t2(1, 1), t2(2, 2), t2(3, 1), t2(3, 2), ScX, ScY, txt, tyt)
					
					If Ttransf = 1 Then
						dne = 0
						oMath(avIndex).MATmul(t2, mat2, dne)
						oMath(avIndex).MATputRes(t2, dne)
					End If
					
					FastTransForm2xy(tmpx, tmpy, mat2)
					
					If FnrSingle1(tmpx, tmpy, Minx1, Miny1, Maxx1, Maxy1) = 1 Or TRange <> 0 Or where <> 0 Then
						' With where = 1 and quality other than -1, the first character hands the
						' whole text to SxdText_PlayText and the loop ends.
						If I = 1 And where = 1 And Not (oProp(avIndex).PltTextQuality = -1) Then
							SxdText_PlayText(mScX, mScY, ScX, ScY, txt, tyt, tmpx, tmpy, txt0, tyt0, t2, Ttransf, mat2, dne, TxtAngle, xt2, nt2, txt10, tyt10, tzt10, kYW1, YW1, xInc, yInc, xInc1, yInc1, TRange, atr, ClrIndex, where, FromBlock, DxfOutOn, Proto, tap, tap1, Text, TextDel, Tkeim, sText, mtxt0, mtyt0, xPos, yPos, fOkText, sFontName, lTxtHeight, lTxtWidth, lTxtEscapement, lTxtWeight, fItalic, fUnderline, fStrikeOut, lCharSet, Lxrv, fIsSel, wFormat, bx1, by1, by2, bx2, lmMax, lmCnt, txt1, tyt1, fBold, mx1, my1, mx2, my2, x1, y1, z1, x2, y2, z2, sKey, sTextRecStr, TextDrawStyle, Hgt, Wgt, xt2v, xtInc1, ytInc1, param, sngTxtHeight, oldp, zxPos, zyPos, zlTxtHeight, zlTxtWidth, sTextH)
							Exit For
						End If
						' ling is used as the segment count and drw as the buffer the loop reads
						' coordinates from. When ling is non-zero and hasMchip = 1, t2 is loaded
						' once for AsmTransForm2xy.
						SxdText_ReadSxdFont(oldasci, asci, drw, ling, stposit, yesinmem, Handle, appo, txtle, aB, oldMBF_Format, Xw, Yw)
						v_nn1 = 1
						If ling <> 0& And hasMchip = 1 Then
							AsmSetTransData(t2(1, 1), t2(2, 1), t2(3, 1), t2(1, 2), t2(2, 2), t2(3, 2))
						End If
						
						For K = 1 To ling
							' MBF_Format is forced True while coordinates are read and restored
							' afterwards, so readers outside this loop keep their setting.
							oldMBF_Format = MBF_Format
							MBF_Format = True
							If hasMchip = 1 Then
								FourRcvs(drw, v_nn1, xyz1(1), xyz1(2), xyz2(1), xyz2(2))
								AsmTransForm2xy(xyz1(1), xyz1(2))
								AsmTransForm2xy(xyz2(1), xyz2(2))
							Else
								
								' When the 8 characters before NN equal the 8 at NN, this segment
								' starts where the last one ended. The stored end point is reused,
								' NN skips those 8 characters, and only the second point is read.
								' The first segment resets NN to 1.
								If K > 1 Then
									If Mid(drw, NN - 8, 8) = Mid(drw, NN, 8) Then
										xyz1(1) = oldtx2
										xyz1(2) = oldty2
										NN = NN + 8
										GoTo Lab_SecondPoint
									End If
								Else
									NN = 1
								End If
								
								Rcvs(xyz1(1), drw, NN)
								Rcvs(xyz1(2), drw, NN)
								FastTransForm2xy(xyz1(1), xyz1(2), t2)
Lab_SecondPoint:
								Rcvs(xyz2(1), drw, NN)
								Rcvs(xyz2(2), drw, NN)
								FastTransForm2xy(xyz2(1), xyz2(2), t2)
								oldtx2 = xyz2(1)
								oldty2 = xyz2(2)
							End If
							MBF_Format = oldMBF_Format
							If TRange = 0 Then
								' And binds tighter than Or, so this reads as: DXF without repaint
								' and without a handles job, or SVG.
								If DxfOutOn = 1 And Not oDim(avIndex).RePaintOn And Not oDim(avIndex).fHandlesJob Or oDim(avIndex).WriteToSVG Then
									If DxfOutOn = 1 Then
										oModCyrazo(avIndex).DXFLine(xyz1(1), xyz1(2), xyz1(3), xyz2(1), xyz2(2), xyz2(3))
									ElseIf oDim(avIndex).WriteToSVG Then
										With oCyrazo(avIndex).oSVG
											.AddLine(sKey, xyz1(1), xyz1(2), xyz2(1), xyz2(2), oProp(avIndex).GetPalColorHdc(atr), oModSxd(avIndex).DrawWidth(), DrawStyle)
										End With
									End If
								Else
									oModSxd(avIndex).SxdLine(xyz1(1), xyz1(2), xyz2(1), xyz2(2), atr)
								End If
							Else
								' In range mode the segments widen x1..y2 instead of being drawn,
								' seeded by the first point seen.
								If Not fFirst Then
									x1 = xyz1(1)
									y1 = xyz1(2)
									x2 = xyz1(1)
									y2 = xyz1(2)
									fFirst = True
								End If
								FindMaxMinXY(xyz1(1), xyz1(2), x2, x1, y2, y1)
								FindMaxMinXY(xyz2(1), xyz2(2), x2, x1, y2, y1)
							End If
						Next
					End If
					
					' The x position moves by XW1 after every character, including characters that
					' failed the window test.
					txt0 = txt0 + XW1
				End If
			Next
		End If
		
activ:
		' bagnhr is set only when asciifl is non-empty; otherwise the routine just returns.
		If Len(asciifl) = 0 Then Exit Sub
		
finished:
		bagnhr = True
		Exit Sub
		
Lab_FontEnd:
		' Control reaches this point after a failed window test, a hit in hit-test mode, or a
		' cancel during plain drawing.
		bSxdFontEnd = True
		Exit Sub
		
Err_Renamed:
		Resume Next
	End Sub
#End Region
End Class
