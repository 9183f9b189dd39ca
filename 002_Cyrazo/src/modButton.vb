' Paints a shaded button face with rounded corners into a GDI device context, one pixel or one
' line at a time. DrawCyrazoButton checks the request, stores the DC, size and offset in module
' fields, and then picks a drawing routine. That routine draws through SetPixel_1, APILine_1 and
' APIFillRectByCoords, which all read those same fields, so the fields must be set before any
' helper runs. The face is built from fixed patches in the four corners, border lines stretched
' between them and a flat fill in the middle, so one routine serves any size of at least 34 by 22.
' Pixels are painted in a set order and later steps overwrite earlier ones, so the order of the
' blocks decides the final colours.
Partial Public Module modbutton

	Private Sub DrawMacOSXButtonNormal()
		' The DC comes from the module field that DrawCyrazoButton set. Every coordinate below is
		' relative to the button's top-left corner, because SetPixel_1 and APILine_1 add
		' Button_Left and Button_Top themselves.
		Dim hWndBuffer As Integer = Button_hDC
		' Local copies of the size. The bottom and right patches and all border lines are placed
		' from these two values.
		Dim ButtonHeight As Integer = Button_Height
		Dim ButtonWidth As Integer = Button_Width
		' PixelTop and PixelLeft are origins that shift a fixed-size patch to the bottom or right
		' edge. PixelBottom is where the side lines end.
		Dim PixelTop As Integer
		Dim PixelBottom As Integer
		Dim PixelLeft As Integer

		' This is the only call in the routine that takes device coordinates, so the offsets are
		' added by hand. FillRect leaves out the right and bottom edges, so the fill covers
		' columns 18 to W-17 and rows 11 to H-9. For example, W=100 and H=30 give a rectangle from
		' 18,11 to 84,22, which paints columns 18-83 and rows 11-21. Its colour equals the side
		' lines' inner columns and row 10 of the top border. At width 34 the fill is 0 wide, so
		' nothing is drawn.
		APIFillRectByCoords(hWndBuffer, Button_Left + 18, Button_Top + 11, ButtonWidth - 34, ButtonHeight - 19, 15394792)

		' Upper corner pixels - 1st line
		SetPixel_1(hWndBuffer, 6, 0, 16711422)
		' Row 0 starts at column 6, so columns 0-5 keep whatever the DC already held. Later rows
		' start at columns 5, 3, 3, 2, 1, 1, 1 and then 0, which traces the rounded outline.
		SetPixel_1(hWndBuffer, 7, 0, 15132390)
		SetPixel_1(hWndBuffer, 8, 0, 11316396)
		SetPixel_1(hWndBuffer, 9, 0, 8026746)
		SetPixel_1(hWndBuffer, 10, 0, 7105644)
		SetPixel_1(hWndBuffer, 11, 0, 7039851)
		SetPixel_1(hWndBuffer, 12, 0, 7303023)
		SetPixel_1(hWndBuffer, 13, 0, 7434095)
		SetPixel_1(hWndBuffer, 14, 0, 7499888)
		SetPixel_1(hWndBuffer, 15, 0, 6776934)
		SetPixel_1(hWndBuffer, 16, 0, 7105899)
		SetPixel_1(hWndBuffer, 17, 0, 6777194)

		' Upper corner pixels - 2nd line
		SetPixel_1(hWndBuffer, 5, 1, 15724527)
		' On each of rows 0 to 11, the column-17 pixel has the same value that the top border line
		' later draws on that row. The line's first pixel therefore repeats the patch colour and
		' leaves no visible seam.
		SetPixel_1(hWndBuffer, 6, 1, 9671571)
		SetPixel_1(hWndBuffer, 7, 1, 6776679)
		SetPixel_1(hWndBuffer, 8, 1, 7960953)
		SetPixel_1(hWndBuffer, 9, 1, 11776947)
		SetPixel_1(hWndBuffer, 10, 1, 14408667)
		SetPixel_1(hWndBuffer, 11, 1, 15461870)
		SetPixel_1(hWndBuffer, 12, 1, 16119030)
		SetPixel_1(hWndBuffer, 13, 1, 16119030)
		SetPixel_1(hWndBuffer, 14, 1, 16119030)
		SetPixel_1(hWndBuffer, 15, 1, 16119030)
		SetPixel_1(hWndBuffer, 16, 1, 16119030)
		SetPixel_1(hWndBuffer, 17, 1, 16119030)

		' Upper corner pixels - 3rd line
		SetPixel_1(hWndBuffer, 3, 2, 16711422)
		' Row 2 starts two columns further left than row 1. The outline widens faster near the top
		' than at the sides.
		SetPixel_1(hWndBuffer, 4, 2, 15066597)
		SetPixel_1(hWndBuffer, 5, 2, 7566195)
		SetPixel_1(hWndBuffer, 6, 2, 6645093)
		SetPixel_1(hWndBuffer, 7, 2, 9671571)
		SetPixel_1(hWndBuffer, 8, 2, 14474460)
		SetPixel_1(hWndBuffer, 9, 2, 15329769)
		SetPixel_1(hWndBuffer, 10, 2, 15921651)
		SetPixel_1(hWndBuffer, 11, 2, 15987444)
		SetPixel_1(hWndBuffer, 12, 2, 15921651)
		SetPixel_1(hWndBuffer, 13, 2, 15987444)
		SetPixel_1(hWndBuffer, 14, 2, 15921651)
		SetPixel_1(hWndBuffer, 15, 2, 15987444)
		SetPixel_1(hWndBuffer, 16, 2, 15921651)
		SetPixel_1(hWndBuffer, 17, 2, 15987444)

		' Upper corner pixels - 4th line
		SetPixel_1(hWndBuffer, 3, 3, 15658734)
		' From column 8 or so rightward, rows 2 to 4 settle into the flat values that the top
		' border lines carry across the width.
		SetPixel_1(hWndBuffer, 4, 3, 7434609)
		SetPixel_1(hWndBuffer, 5, 3, 7105644)
		SetPixel_1(hWndBuffer, 6, 3, 9474192)
		SetPixel_1(hWndBuffer, 7, 3, 13816530)
		SetPixel_1(hWndBuffer, 8, 3, 14935011)
		SetPixel_1(hWndBuffer, 9, 3, 15527148)
		SetPixel_1(hWndBuffer, 10, 3, 15592941)
		SetPixel_1(hWndBuffer, 11, 3, 15658734)
		SetPixel_1(hWndBuffer, 12, 3, 15592941)
		SetPixel_1(hWndBuffer, 13, 3, 15658734)
		SetPixel_1(hWndBuffer, 14, 3, 15592941)
		SetPixel_1(hWndBuffer, 15, 3, 15658734)
		SetPixel_1(hWndBuffer, 16, 3, 15592941)
		SetPixel_1(hWndBuffer, 17, 3, 15658734)

		' Upper corner pixels - 5th line
		SetPixel_1(hWndBuffer, 2, 4, 16514043)
		' Row 4 is the first row that reaches column 2. The darkest values in each row sit two or
		' three pixels in from the row's first pixel, which forms the outer rim.
		SetPixel_1(hWndBuffer, 3, 4, 8750469)
		SetPixel_1(hWndBuffer, 4, 4, 6842472)
		SetPixel_1(hWndBuffer, 5, 4, 9803157)
		SetPixel_1(hWndBuffer, 6, 4, 11645361)
		SetPixel_1(hWndBuffer, 7, 4, 14474460)
		SetPixel_1(hWndBuffer, 8, 4, 14935011)
		SetPixel_1(hWndBuffer, 9, 4, 14935011)
		SetPixel_1(hWndBuffer, 10, 4, 15395562)
		SetPixel_1(hWndBuffer, 11, 4, 15461355)
		SetPixel_1(hWndBuffer, 12, 4, 15461355)
		SetPixel_1(hWndBuffer, 13, 4, 15461355)
		SetPixel_1(hWndBuffer, 14, 4, 15461355)
		SetPixel_1(hWndBuffer, 15, 4, 15461355)
		SetPixel_1(hWndBuffer, 16, 4, 15461355)
		SetPixel_1(hWndBuffer, 17, 4, 15461355)

		' Upper corner pixels - 6th line
		SetPixel_1(hWndBuffer, 1, 5, 16711422)
		' Rows 5 to 7 all start at column 1, and their first pixel is the faint outermost rim
		' value.
		SetPixel_1(hWndBuffer, 2, 5, 13290186)
		SetPixel_1(hWndBuffer, 3, 5, 6908265)
		SetPixel_1(hWndBuffer, 4, 5, 9737364)
		SetPixel_1(hWndBuffer, 5, 5, 10921638)
		SetPixel_1(hWndBuffer, 6, 5, 12961221)
		SetPixel_1(hWndBuffer, 7, 5, 14211288)
		SetPixel_1(hWndBuffer, 8, 5, 14737632)
		SetPixel_1(hWndBuffer, 9, 5, 14803425)
		SetPixel_1(hWndBuffer, 10, 5, 15395306)
		SetPixel_1(hWndBuffer, 11, 5, 15198183)
		SetPixel_1(hWndBuffer, 12, 5, 15329256)
		SetPixel_1(hWndBuffer, 13, 5, 15460586)
		SetPixel_1(hWndBuffer, 14, 5, 15394793)
		SetPixel_1(hWndBuffer, 15, 5, 15460586)
		SetPixel_1(hWndBuffer, 16, 5, 15394793)
		SetPixel_1(hWndBuffer, 17, 5, 15460586)

		' Upper corner pixels - 7th line
		SetPixel_1(hWndBuffer, 1, 6, 16382457)
		' Columns 12-17 of row 6 share one value, matching the flat top line that row 6 draws
		' between the corner patches.
		SetPixel_1(hWndBuffer, 2, 6, 8421504)
		SetPixel_1(hWndBuffer, 3, 6, 8882055)
		SetPixel_1(hWndBuffer, 4, 6, 11053224)
		SetPixel_1(hWndBuffer, 5, 6, 11776947)
		SetPixel_1(hWndBuffer, 6, 6, 13027014)
		SetPixel_1(hWndBuffer, 7, 6, 14606046)
		SetPixel_1(hWndBuffer, 8, 6, 14737632)
		SetPixel_1(hWndBuffer, 9, 6, 14869218)
		SetPixel_1(hWndBuffer, 10, 6, 14934754)
		SetPixel_1(hWndBuffer, 11, 6, 15330025)
		SetPixel_1(hWndBuffer, 12, 6, 15329513)
		SetPixel_1(hWndBuffer, 13, 6, 15460586)
		SetPixel_1(hWndBuffer, 14, 6, 15460586)
		SetPixel_1(hWndBuffer, 15, 6, 15460586)
		SetPixel_1(hWndBuffer, 16, 6, 15460586)
		SetPixel_1(hWndBuffer, 17, 6, 15460586)

		' Upper corner pixels - 8th line
		SetPixel_1(hWndBuffer, 1, 7, 15263976)
		' Row 7 is the last row that starts at column 1. From row 8 down, the left edge reaches
		' column 0.
		SetPixel_1(hWndBuffer, 2, 7, 7829367)
		SetPixel_1(hWndBuffer, 3, 7, 10197915)
		SetPixel_1(hWndBuffer, 4, 7, 11645361)
		SetPixel_1(hWndBuffer, 5, 7, 12171705)
		SetPixel_1(hWndBuffer, 6, 7, 12961221)
		SetPixel_1(hWndBuffer, 7, 7, 14079702)
		SetPixel_1(hWndBuffer, 8, 7, 14737632)
		SetPixel_1(hWndBuffer, 9, 7, 14737632)
		SetPixel_1(hWndBuffer, 10, 7, 15198183)
		SetPixel_1(hWndBuffer, 11, 7, 15198183)
		SetPixel_1(hWndBuffer, 12, 7, 15329769)
		SetPixel_1(hWndBuffer, 13, 7, 15395562)
		SetPixel_1(hWndBuffer, 14, 7, 15395562)
		SetPixel_1(hWndBuffer, 15, 7, 15395562)
		SetPixel_1(hWndBuffer, 16, 7, 15395562)
		SetPixel_1(hWndBuffer, 17, 7, 15395562)

		' Upper corner pixels - 9th line
		SetPixel_1(hWndBuffer, 0, 8, 16645629)
		' Row 8 is the first row to reach column 0. Every later row of this patch starts there
		' too.
		SetPixel_1(hWndBuffer, 1, 8, 13027014)
		SetPixel_1(hWndBuffer, 2, 8, 8289918)
		SetPixel_1(hWndBuffer, 3, 8, 11250603)
		SetPixel_1(hWndBuffer, 4, 8, 12698049)
		SetPixel_1(hWndBuffer, 5, 8, 12698049)
		SetPixel_1(hWndBuffer, 6, 8, 13355979)
		SetPixel_1(hWndBuffer, 7, 8, 13553358)
		SetPixel_1(hWndBuffer, 8, 8, 14013909)
		SetPixel_1(hWndBuffer, 9, 8, 14211288)
		SetPixel_1(hWndBuffer, 10, 8, 14342874)
		SetPixel_1(hWndBuffer, 11, 8, 14540253)
		SetPixel_1(hWndBuffer, 12, 8, 14606046)
		SetPixel_1(hWndBuffer, 13, 8, 14803425)
		SetPixel_1(hWndBuffer, 14, 8, 14737632)
		SetPixel_1(hWndBuffer, 15, 8, 14803425)
		SetPixel_1(hWndBuffer, 16, 8, 14737632)
		SetPixel_1(hWndBuffer, 17, 8, 14803425)

		' Upper corner pixels - 10th line
		SetPixel_1(hWndBuffer, 0, 9, 16448250)
		' Columns 13-17 of row 9 share the value that the top border row 9 draws, so the patch
		' meets the line without a step.
		SetPixel_1(hWndBuffer, 1, 9, 11447982)
		SetPixel_1(hWndBuffer, 2, 9, 9539985)
		SetPixel_1(hWndBuffer, 3, 9, 12171705)
		SetPixel_1(hWndBuffer, 4, 9, 12895428)
		SetPixel_1(hWndBuffer, 5, 9, 13553358)
		SetPixel_1(hWndBuffer, 6, 9, 13750737)
		SetPixel_1(hWndBuffer, 7, 9, 14342874)
		SetPixel_1(hWndBuffer, 8, 9, 14474460)
		SetPixel_1(hWndBuffer, 9, 9, 14408667)
		SetPixel_1(hWndBuffer, 10, 9, 14671839)
		SetPixel_1(hWndBuffer, 11, 9, 14803937)
		SetPixel_1(hWndBuffer, 12, 9, 14869474)
		SetPixel_1(hWndBuffer, 13, 9, 15065827)
		SetPixel_1(hWndBuffer, 14, 9, 15065827)
		SetPixel_1(hWndBuffer, 15, 9, 15065827)
		SetPixel_1(hWndBuffer, 16, 9, 15065827)
		SetPixel_1(hWndBuffer, 17, 9, 15065827)

		' Upper corner pixels - 11th line
		SetPixel_1(hWndBuffer, 0, 10, 16250871)
		' The 18 values of row 10 are exactly the colours the left side lines draw in columns 0-17
		' from row 11 down. The straight edge below therefore continues this row unchanged.
		SetPixel_1(hWndBuffer, 1, 10, 10526880)
		SetPixel_1(hWndBuffer, 2, 10, 10066329)
		SetPixel_1(hWndBuffer, 3, 10, 12829635)
		SetPixel_1(hWndBuffer, 4, 10, 13224393)
		SetPixel_1(hWndBuffer, 5, 10, 14013909)
		SetPixel_1(hWndBuffer, 6, 10, 14145495)
		SetPixel_1(hWndBuffer, 7, 10, 14671839)
		SetPixel_1(hWndBuffer, 8, 10, 14737632)
		SetPixel_1(hWndBuffer, 9, 10, 14737632)
		SetPixel_1(hWndBuffer, 10, 10, 15000804)
		SetPixel_1(hWndBuffer, 11, 10, 15132902)
		SetPixel_1(hWndBuffer, 12, 10, 15263719)
		SetPixel_1(hWndBuffer, 13, 10, 15394792)
		SetPixel_1(hWndBuffer, 14, 10, 15394792)
		SetPixel_1(hWndBuffer, 15, 10, 15394792)
		SetPixel_1(hWndBuffer, 16, 10, 15394792)
		SetPixel_1(hWndBuffer, 17, 10, 15394792)

		' Upper corner pixels - 12th line
		SetPixel_1(hWndBuffer, 0, 11, 16119285)
		' The left side lines run from row 11 and are drawn after this block, so they repaint rows
		' 11 and 12 in columns 0-17. Column 17 of row 11 is painted again by the top border line.
		' Editing these two rows has no visible effect unless the side lines' start row changes.
		SetPixel_1(hWndBuffer, 1, 11, 10724259)
		SetPixel_1(hWndBuffer, 2, 11, 10197915)
		SetPixel_1(hWndBuffer, 3, 11, 13027014)
		SetPixel_1(hWndBuffer, 4, 11, 13882323)
		SetPixel_1(hWndBuffer, 5, 11, 14079702)
		SetPixel_1(hWndBuffer, 6, 11, 14540253)
		SetPixel_1(hWndBuffer, 7, 11, 14803425)
		SetPixel_1(hWndBuffer, 8, 11, 14935011)
		SetPixel_1(hWndBuffer, 9, 11, 15132390)
		SetPixel_1(hWndBuffer, 10, 11, 15198439)
		SetPixel_1(hWndBuffer, 11, 11, 15330025)
		SetPixel_1(hWndBuffer, 12, 11, 15264489)
		SetPixel_1(hWndBuffer, 13, 11, 15264745)
		SetPixel_1(hWndBuffer, 14, 11, 15264745)
		SetPixel_1(hWndBuffer, 15, 11, 15264745)
		SetPixel_1(hWndBuffer, 16, 11, 15264745)
		SetPixel_1(hWndBuffer, 17, 11, 15264745)

		' Upper corner pixels - 13th line
		SetPixel_1(hWndBuffer, 0, 12, 16119285)
		' Row 12 uses the same values as the first row of the bottom-left patch. At height 22 both
		' patches land on the same row, and the result does not depend on which one is drawn last.
		SetPixel_1(hWndBuffer, 1, 12, 11184810)
		SetPixel_1(hWndBuffer, 2, 12, 9342606)
		SetPixel_1(hWndBuffer, 3, 12, 13684944)
		SetPixel_1(hWndBuffer, 4, 12, 14342874)
		SetPixel_1(hWndBuffer, 5, 12, 14671839)
		SetPixel_1(hWndBuffer, 6, 12, 15000804)
		SetPixel_1(hWndBuffer, 7, 12, 15132390)
		SetPixel_1(hWndBuffer, 8, 12, 15263976)
		SetPixel_1(hWndBuffer, 9, 12, 15527148)
		SetPixel_1(hWndBuffer, 10, 12, 15658990)
		SetPixel_1(hWndBuffer, 11, 12, 15659247)
		SetPixel_1(hWndBuffer, 12, 12, 15659247)
		SetPixel_1(hWndBuffer, 13, 12, 15659503)
		SetPixel_1(hWndBuffer, 14, 12, 15659503)
		SetPixel_1(hWndBuffer, 15, 12, 15659503)
		SetPixel_1(hWndBuffer, 16, 12, 15659503)
		SetPixel_1(hWndBuffer, 17, 12, 15659503)

		' Bottom corner pixels
		PixelTop = ButtonHeight - 22
		' PixelTop is H-22, so this patch covers rows H-10 to H. For example, H=30 gives PixelTop
		' 8 and rows 20-30. This first row, H-10, is also the last row of the left side lines,
		' which are drawn later and repaint it in columns 0-17.
		SetPixel_1(hWndBuffer, 0, PixelTop + 12, 16119285)
		SetPixel_1(hWndBuffer, 1, PixelTop + 12, 11184810)
		SetPixel_1(hWndBuffer, 2, PixelTop + 12, 9342606)
		SetPixel_1(hWndBuffer, 3, PixelTop + 12, 13684944)
		SetPixel_1(hWndBuffer, 4, PixelTop + 12, 14342874)
		SetPixel_1(hWndBuffer, 5, PixelTop + 12, 14671839)
		SetPixel_1(hWndBuffer, 6, PixelTop + 12, 15000804)
		SetPixel_1(hWndBuffer, 7, PixelTop + 12, 15132390)
		SetPixel_1(hWndBuffer, 8, PixelTop + 12, 15263976)
		SetPixel_1(hWndBuffer, 9, PixelTop + 12, 15527148)
		SetPixel_1(hWndBuffer, 10, PixelTop + 12, 15658990)
		SetPixel_1(hWndBuffer, 11, PixelTop + 12, 15659247)
		SetPixel_1(hWndBuffer, 12, PixelTop + 12, 15659247)
		SetPixel_1(hWndBuffer, 13, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, 14, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, 15, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, 16, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, 17, PixelTop + 12, 15659503)

		' Row H-9 is the last row that the middle fill reaches. The bottom border line later
		' repaints it from column 17 on, so only columns 0-16 of this row stay as set here.
		SetPixel_1(hWndBuffer, 0, PixelTop + 13, 16250871)
		SetPixel_1(hWndBuffer, 1, PixelTop + 13, 12763842)
		SetPixel_1(hWndBuffer, 2, PixelTop + 13, 8618883)
		SetPixel_1(hWndBuffer, 3, PixelTop + 13, 13619151)
		SetPixel_1(hWndBuffer, 4, PixelTop + 13, 14606046)
		SetPixel_1(hWndBuffer, 5, PixelTop + 13, 14935011)
		SetPixel_1(hWndBuffer, 6, PixelTop + 13, 15263976)
		SetPixel_1(hWndBuffer, 7, PixelTop + 13, 15395562)
		SetPixel_1(hWndBuffer, 8, PixelTop + 13, 15592941)
		SetPixel_1(hWndBuffer, 9, PixelTop + 13, 15856113)
		SetPixel_1(hWndBuffer, 10, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, 11, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, 12, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, 13, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, 14, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, 15, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, 16, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, 17, PixelTop + 13, 15921906)

		' Moving down this patch, the bright values spread left from column 17 while the dark rim
		' values move right. This mirrors the top patch's curve.
		SetPixel_1(hWndBuffer, 0, PixelTop + 14, 16514043)
		SetPixel_1(hWndBuffer, 1, PixelTop + 14, 14803425)
		SetPixel_1(hWndBuffer, 2, PixelTop + 14, 8487297)
		SetPixel_1(hWndBuffer, 3, PixelTop + 14, 11250603)
		SetPixel_1(hWndBuffer, 4, PixelTop + 14, 14474460)
		SetPixel_1(hWndBuffer, 5, PixelTop + 14, 15066597)
		SetPixel_1(hWndBuffer, 6, PixelTop + 14, 15592941)
		SetPixel_1(hWndBuffer, 7, PixelTop + 14, 15724527)
		SetPixel_1(hWndBuffer, 8, PixelTop + 14, 15856113)
		SetPixel_1(hWndBuffer, 9, PixelTop + 14, 16053492)
		SetPixel_1(hWndBuffer, 10, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, 11, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, 12, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, 13, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, 14, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, 15, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, 16, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, 17, PixelTop + 14, 16119285)

		' Columns 10-17 alternate between two close values, just as rows 2 and 3 of the top patch
		' do.
		SetPixel_1(hWndBuffer, 0, PixelTop + 15, 16711422)
		SetPixel_1(hWndBuffer, 1, PixelTop + 15, 15592941)
		SetPixel_1(hWndBuffer, 2, PixelTop + 15, 10526880)
		SetPixel_1(hWndBuffer, 3, PixelTop + 15, 9013641)
		SetPixel_1(hWndBuffer, 4, PixelTop + 15, 14606046)
		SetPixel_1(hWndBuffer, 5, PixelTop + 15, 15329769)
		SetPixel_1(hWndBuffer, 6, PixelTop + 15, 15658734)
		SetPixel_1(hWndBuffer, 7, PixelTop + 15, 16053492)
		SetPixel_1(hWndBuffer, 8, PixelTop + 15, 16119285)
		SetPixel_1(hWndBuffer, 9, PixelTop + 15, 16448250)
		SetPixel_1(hWndBuffer, 10, PixelTop + 15, 16776701)
		SetPixel_1(hWndBuffer, 11, PixelTop + 15, 16776958)
		SetPixel_1(hWndBuffer, 12, PixelTop + 15, 16776701)
		SetPixel_1(hWndBuffer, 13, PixelTop + 15, 16776958)
		SetPixel_1(hWndBuffer, 14, PixelTop + 15, 16776701)
		SetPixel_1(hWndBuffer, 15, PixelTop + 15, 16776958)
		SetPixel_1(hWndBuffer, 16, PixelTop + 15, 16776701)
		SetPixel_1(hWndBuffer, 17, PixelTop + 15, 16776958)

		' This row sets only even columns from 10 on. Columns 11, 13 and 15 are not drawn by any
		' later step either, because the bottom line starts at column 17, so they keep the DC's
		' existing colour. Column 0 is not set from this row down.
		SetPixel_1(hWndBuffer, 1, PixelTop + 16, 16185078)
		SetPixel_1(hWndBuffer, 2, PixelTop + 16, 14079702)
		SetPixel_1(hWndBuffer, 3, PixelTop + 16, 8092539)
		SetPixel_1(hWndBuffer, 4, PixelTop + 16, 9276813)
		SetPixel_1(hWndBuffer, 5, PixelTop + 16, 15000804)
		SetPixel_1(hWndBuffer, 6, PixelTop + 16, 15790320)
		SetPixel_1(hWndBuffer, 7, PixelTop + 16, 16185078)
		SetPixel_1(hWndBuffer, 8, PixelTop + 16, 16711422)
		SetPixel_1(hWndBuffer, 9, PixelTop + 16, 16711422)
		SetPixel_1(hWndBuffer, 10, PixelTop + 16, 16776958)
		SetPixel_1(hWndBuffer, 12, PixelTop + 16, 16776958)
		SetPixel_1(hWndBuffer, 14, PixelTop + 16, 16776958)
		SetPixel_1(hWndBuffer, 16, PixelTop + 16, 16776958)

		' Column 9 is left out of this row. Nothing later paints it, so it keeps the DC's colour.
		SetPixel_1(hWndBuffer, 1, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 2, PixelTop + 17, 15592941)
		SetPixel_1(hWndBuffer, 3, PixelTop + 17, 12500670)
		SetPixel_1(hWndBuffer, 4, PixelTop + 17, 7500402)
		SetPixel_1(hWndBuffer, 5, PixelTop + 17, 9013641)
		SetPixel_1(hWndBuffer, 6, PixelTop + 17, 15461355)
		SetPixel_1(hWndBuffer, 7, PixelTop + 17, 16119285)
		SetPixel_1(hWndBuffer, 8, PixelTop + 17, 16579836)
		SetPixel_1(hWndBuffer, 10, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 11, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 12, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 13, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 14, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 15, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 16, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, 17, PixelTop + 17, 16645629)

		' From here down, the first painted column moves right (2, 2, 3, 5, 7), which closes the
		' lower rounded corner.
		SetPixel_1(hWndBuffer, 2, PixelTop + 18, 16382457)
		SetPixel_1(hWndBuffer, 3, PixelTop + 18, 15132390)
		SetPixel_1(hWndBuffer, 4, PixelTop + 18, 12171705)
		SetPixel_1(hWndBuffer, 5, PixelTop + 18, 7434609)
		SetPixel_1(hWndBuffer, 6, PixelTop + 18, 7895160)
		SetPixel_1(hWndBuffer, 7, PixelTop + 18, 11974326)
		SetPixel_1(hWndBuffer, 8, PixelTop + 18, 16250871)
		SetPixel_1(hWndBuffer, 9, PixelTop + 18, 16579836)
		SetPixel_1(hWndBuffer, 10, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, 11, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, 12, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, 13, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, 14, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, 15, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, 16, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, 17, PixelTop + 18, 16711422)

		' The darkest values in rows H-4 to H-2 move right along the curve toward the dark bottom
		' line.
		SetPixel_1(hWndBuffer, 2, PixelTop + 19, 16711422)
		SetPixel_1(hWndBuffer, 3, PixelTop + 19, 16316664)
		SetPixel_1(hWndBuffer, 4, PixelTop + 19, 15132390)
		SetPixel_1(hWndBuffer, 5, PixelTop + 19, 13158600)
		SetPixel_1(hWndBuffer, 6, PixelTop + 19, 9342606)
		SetPixel_1(hWndBuffer, 7, PixelTop + 19, 7105644)
		SetPixel_1(hWndBuffer, 8, PixelTop + 19, 7697781)
		SetPixel_1(hWndBuffer, 9, PixelTop + 19, 10461087)
		SetPixel_1(hWndBuffer, 10, PixelTop + 19, 13092807)
		SetPixel_1(hWndBuffer, 11, PixelTop + 19, 15329769)
		SetPixel_1(hWndBuffer, 12, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, 13, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, 14, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, 15, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, 16, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, 17, PixelTop + 19, 16514043)

		' Row H-2 carries the dark outline. Its columns 14-17 hold the same values as the mirrored
		' columns of the bottom-right patch, and column 17 equals the dark bottom line's colour.
		SetPixel_1(hWndBuffer, 3, PixelTop + 20, 16711422)
		SetPixel_1(hWndBuffer, 4, PixelTop + 20, 16382457)
		SetPixel_1(hWndBuffer, 5, PixelTop + 20, 15527148)
		SetPixel_1(hWndBuffer, 6, PixelTop + 20, 14342874)
		SetPixel_1(hWndBuffer, 7, PixelTop + 20, 12698049)
		SetPixel_1(hWndBuffer, 8, PixelTop + 20, 10329501)
		SetPixel_1(hWndBuffer, 9, PixelTop + 20, 8092539)
		SetPixel_1(hWndBuffer, 10, PixelTop + 20, 6184542)
		SetPixel_1(hWndBuffer, 11, PixelTop + 20, 5460819)
		SetPixel_1(hWndBuffer, 12, PixelTop + 20, 5066061)
		SetPixel_1(hWndBuffer, 13, PixelTop + 20, 4934475)
		SetPixel_1(hWndBuffer, 14, PixelTop + 20, 5263440)
		SetPixel_1(hWndBuffer, 15, PixelTop + 20, 5395026)
		SetPixel_1(hWndBuffer, 16, PixelTop + 20, 5592405)
		SetPixel_1(hWndBuffer, 17, PixelTop + 20, 5526612)

		' Row H-1 starts at column 5. Its values get lighter toward the corner and darker toward
		' column 17, where they meet the bottom line's colour for this row.
		SetPixel_1(hWndBuffer, 5, PixelTop + 21, 16579836)
		SetPixel_1(hWndBuffer, 6, PixelTop + 21, 16119285)
		SetPixel_1(hWndBuffer, 7, PixelTop + 21, 15461355)
		SetPixel_1(hWndBuffer, 8, PixelTop + 21, 14803425)
		SetPixel_1(hWndBuffer, 9, PixelTop + 21, 14079702)
		SetPixel_1(hWndBuffer, 10, PixelTop + 21, 13553358)
		SetPixel_1(hWndBuffer, 11, PixelTop + 21, 13224393)
		SetPixel_1(hWndBuffer, 12, PixelTop + 21, 13092807)
		SetPixel_1(hWndBuffer, 13, PixelTop + 21, 13092807)
		SetPixel_1(hWndBuffer, 14, PixelTop + 21, 13027014)
		SetPixel_1(hWndBuffer, 15, PixelTop + 21, 13027014)
		SetPixel_1(hWndBuffer, 16, PixelTop + 21, 12961221)
		SetPixel_1(hWndBuffer, 17, PixelTop + 21, 12961221)

		' The last row, H, starts at column 7. Columns 13-17 share one value, which is the colour
		' of the final bottom line.
		SetPixel_1(hWndBuffer, 7, PixelTop + 22, 16645629)
		SetPixel_1(hWndBuffer, 8, PixelTop + 22, 16382457)
		SetPixel_1(hWndBuffer, 9, PixelTop + 22, 16053492)
		SetPixel_1(hWndBuffer, 10, PixelTop + 22, 15790320)
		SetPixel_1(hWndBuffer, 11, PixelTop + 22, 15658734)
		SetPixel_1(hWndBuffer, 12, PixelTop + 22, 15592941)
		SetPixel_1(hWndBuffer, 13, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, 14, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, 15, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, 16, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, 17, PixelTop + 22, 15527148)

		' Upper right corner pixels
		PixelLeft = ButtonWidth - 34
		' With PixelLeft at W-34, PixelLeft+17 is W-17, the column where the top lines end, and
		' the patch runs to W. For example, W=100 gives columns 83-100. At W=34, PixelLeft is 0,
		' so this patch and the upper-left patch share column 17. Both paint it the same value in
		' row 0.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 0, 6777194)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 0, 6711401)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 0, 7434095)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 0, 7302509)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 0, 7303278)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 0, 7500657)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 0, 7237230)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 0, 7368816)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 0, 10921638)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 0, 15658734)
		' Each of rows 0 to 12 in this patch ends with a write of -1 at column W (PixelLeft+34).
		' The bottom-right patch has no such write.
		SetPixel_1(hWndBuffer, PixelLeft + 34, 0, -1)

		' Rows of the right patch run from column 17 of the patch outward. The bright values come
		' first and the dark rim comes at the far end, which mirrors the left patch.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 1, 16119030)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 1, 16119030)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 1, 16119030)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 1, 16119030)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 1, 16053237)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 1, 15855858)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 1, 14737632)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 1, 12829635)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 1, 8684676)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 1, 7039851)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 1, 10526880)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 1, 16250871)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 1, -1)

		' Row 2 ends its painted pixels at PixelLeft+29. Each later row reaches one column further
		' right until row 8, mirroring how the left patch's rows reach further left.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 2, 15987444)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 2, 15921651)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 2, 15987444)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 2, 15987444)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 2, 15790065)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 2, 15921651)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 2, 16185078)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 2, 15263976)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 2, 14737632)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 2, 10066329)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 2, 6908265)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 2, 7434609)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 2, 15461355)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 2, -1)

		SetPixel_1(hWndBuffer, PixelLeft + 17, 3, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 3, 15592941)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 3, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 3, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 3, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 3, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 3, 15329769)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 3, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 3, 15198183)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 3, 13684944)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 3, 9671571)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 3, 7500402)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 3, 7303023)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 3, 15724527)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 3, -1)

		' Columns PixelLeft+17 to +20 repeat the top border's value for the row. That value hands
		' off to the top line, which ends at W-17.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 4, 15461355)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 4, 15461355)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 4, 15461355)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 4, 15461355)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 4, 15592941)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 4, 15132390)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 4, 15329769)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 4, 15132390)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 4, 14606046)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 4, 14474460)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 4, 11711154)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 4, 9539985)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 4, 7237230)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 4, 8355711)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 4, 16448250)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 4, -1)

		SetPixel_1(hWndBuffer, PixelLeft + 17, 5, 15460586)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 5, 15394793)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 5, 15460586)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 5, 15460586)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 5, 15067366)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 5, 15198952)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 5, 15066597)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 5, 14935011)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 5, 14671839)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 5, 14474460)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 5, 12829635)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 5, 10987431)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 5, 9868950)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 5, 7434609)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 5, 12961221)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 5, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 5, -1)

		' The dark pixel moves one column right per row or two (+28, +29, +30, +31), which draws
		' the outer rim of the curve.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 6, 15460586)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 6, 15460586)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 6, 15460586)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 6, 15460586)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 6, 15264745)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 6, 14935780)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 6, 15066597)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 6, 14869218)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 6, 14737632)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 6, 14342874)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 6, 13092807)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 6, 11908533)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 6, 10921638)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 6, 9211020)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 6, 8421504)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 6, 16316664)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 6, -1)

		SetPixel_1(hWndBuffer, PixelLeft + 17, 7, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 7, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 7, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 7, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 7, 15329000)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 7, 15329000)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 7, 15000804)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 7, 14869218)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 7, 14671839)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 7, 14145495)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 7, 12895428)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 7, 12040119)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 7, 11842995)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 7, 10329756)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 7, 7829367)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 7, 15198183)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 7, -1)

		' Row 8 is the first row to reach PixelLeft+33, the button's last fully coloured column,
		' and rows 9 to 12 keep that reach.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 8, 14803425)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 8, 14737632)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 8, 14803425)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 8, 14803425)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 8, 14671070)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 8, 14539484)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 8, 14408667)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 8, 14079702)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 8, 14013909)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 8, 13750737)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 8, 13224393)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 8, 12895428)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 8, 12632511)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 8, 11514030)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 8, 8487297)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 8, 12829635)
		SetPixel_1(hWndBuffer, PixelLeft + 33, 8, 16645629)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 8, -1)

		SetPixel_1(hWndBuffer, PixelLeft + 17, 9, 15065827)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 9, 15065827)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 9, 15065827)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 9, 15065827)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 9, 14803425)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 9, 14803425)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 9, 14803425)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 9, 14540253)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 9, 14408667)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 9, 14211288)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 9, 13816530)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 9, 13355979)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 9, 12895428)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 9, 12237498)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 9, 10000536)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 9, 10921638)
		SetPixel_1(hWndBuffer, PixelLeft + 33, 9, 16382457)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 9, -1)

		' Columns PixelLeft+17 to +33 of row 10 are exactly the colours the right side lines draw
		' from row 11 down, so the straight right edge continues this row.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 10, 15394792)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 10, 15394792)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 10, 15394792)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 10, 15394792)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 10, 15198183)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 10, 15132390)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 10, 15000804)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 10, 14737632)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 10, 14737632)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 10, 14606046)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 10, 14277081)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 10, 13882323)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 10, 13421772)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 10, 12829635)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 10, 10724259)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 10, 10263708)
		SetPixel_1(hWndBuffer, PixelLeft + 33, 10, 16185078)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 10, -1)

		' Rows 11 and 12 here are repainted by the right side lines, which run from row 11 and are
		' drawn later. Column W-17 of row 11 is then repainted by the top line.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 11, 15264745)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 11, 15264745)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 11, 15264745)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 11, 15264745)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 11, 15330024)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 11, 15264231)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 11, 15329769)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 11, 15066597)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 11, 15000804)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 11, 14869218)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 11, 14408667)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 11, 14277081)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 11, 13750737)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 11, 13158600)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 11, 10790052)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 11, 10658466)
		SetPixel_1(hWndBuffer, PixelLeft + 33, 11, 16053492)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 11, -1)

		' Row 12 has the same values as the first row of the bottom-right patch. This keeps the
		' two patches identical where they land on one row at height 22.
		SetPixel_1(hWndBuffer, PixelLeft + 17, 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 18, 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 19, 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 20, 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 21, 12, 15658989)
		SetPixel_1(hWndBuffer, PixelLeft + 22, 12, 15724782)
		SetPixel_1(hWndBuffer, PixelLeft + 23, 12, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 24, 12, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 25, 12, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 26, 12, 15198183)
		SetPixel_1(hWndBuffer, PixelLeft + 27, 12, 14869218)
		SetPixel_1(hWndBuffer, PixelLeft + 28, 12, 14671839)
		SetPixel_1(hWndBuffer, PixelLeft + 29, 12, 14211288)
		SetPixel_1(hWndBuffer, PixelLeft + 30, 12, 13948116)
		SetPixel_1(hWndBuffer, PixelLeft + 31, 12, 10066329)
		SetPixel_1(hWndBuffer, PixelLeft + 32, 12, 11513775)
		SetPixel_1(hWndBuffer, PixelLeft + 33, 12, 16119285)
		SetPixel_1(hWndBuffer, PixelLeft + 34, 12, -1)

		' Bottom right corner pixels
		PixelTop = ButtonHeight - 22
		' Both origins already hold these values from above. The block below places the patch at
		' columns W-17 to W-1 and rows H-10 to H.
		PixelLeft = ButtonWidth - 34
		' Row H-10 is repainted later by the right side lines, which end at PixelBottom = H-10.
		' Column W-17 is then repainted again by the bottom line for this row.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 12, 15659503)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 12, 15658989)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 12, 15724782)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 12, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 12, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 12, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 12, 15198183)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 12, 14869218)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 12, 14671839)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 12, 14211288)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 12, 13948116)
		SetPixel_1(hWndBuffer, PixelLeft + 31, PixelTop + 12, 10066329)
		SetPixel_1(hWndBuffer, PixelLeft + 32, PixelTop + 12, 11513775)
		SetPixel_1(hWndBuffer, PixelLeft + 33, PixelTop + 12, 16119285)

		' Row H-9, like its mirror on the left, is partly covered later. The bottom line repaints
		' column W-17, and the fill's last row lies inside it.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 13, 16119030)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 13, 15790065)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 13, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 13, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 13, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 13, 15461355)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 13, 14935011)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 13, 14606046)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 13, 13750737)
		SetPixel_1(hWndBuffer, PixelLeft + 31, PixelTop + 13, 9079434)
		SetPixel_1(hWndBuffer, PixelLeft + 32, PixelTop + 13, 14013909)
		SetPixel_1(hWndBuffer, PixelLeft + 33, PixelTop + 13, 16316664)

		' The dark rim pixel sits at PixelLeft+31 in rows H-10 to H-8 and then moves left as the
		' rows go down, closing the lower-right curve.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 14, 16316409)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 14, 16250616)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 14, 16250871)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 14, 16119285)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 14, 15724527)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 14, 15658734)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 14, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 14, 15066597)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 14, 14606046)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 14, 11776947)
		SetPixel_1(hWndBuffer, PixelLeft + 31, PixelTop + 14, 8421504)
		SetPixel_1(hWndBuffer, PixelLeft + 32, PixelTop + 14, 15263976)
		SetPixel_1(hWndBuffer, PixelLeft + 33, PixelTop + 14, 16645629)

		' Row H-7 ends at PixelLeft+32, so PixelLeft+33 keeps the DC's colour from this row down.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 15, 16776958)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 15, 16776701)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 15, 16776958)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 15, 16776958)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 15, 16514043)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 15, 16579836)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 15, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 15, 16316664)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 15, 16250871)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 15, 16119285)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 15, 15592941)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 15, 15395562)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 15, 14737632)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 15, 9276813)
		SetPixel_1(hWndBuffer, PixelLeft + 31, PixelTop + 15, 12237498)
		SetPixel_1(hWndBuffer, PixelLeft + 32, PixelTop + 15, 15856113)

		' Only some columns of row H-6 are set. The bottom line repaints PixelLeft+17, but columns
		' +19, +20, +21 and +24 keep the DC's existing colour.
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 16, 16776958)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 16, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 16, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 16, 16579836)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 16, 16185078)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 16, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 16, 15198183)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 16, 10000536)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 16, 8553090)
		SetPixel_1(hWndBuffer, PixelLeft + 31, PixelTop + 16, 14869218)
		SetPixel_1(hWndBuffer, PixelLeft + 32, PixelTop + 16, 16382457)

		' Columns PixelLeft+22 and +24 are left out of row H-5 and keep the DC's colour.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 17, 16645629)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 17, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 17, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 17, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 17, 16185078)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 17, 15856113)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 17, 9934743)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 17, 7303023)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 17, 13816530)
		SetPixel_1(hWndBuffer, PixelLeft + 31, PixelTop + 17, 15921906)
		SetPixel_1(hWndBuffer, PixelLeft + 32, PixelTop + 17, 16711422)

		' Column PixelLeft+21 is left out of row H-4. The last painted column moves left row by
		' row (+31, +30, +29, +28, +26), tracing the curve.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 18, 16645629)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 18, 16711422)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 18, 16645629)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 18, 16579836)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 18, 12961221)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 18, 8618883)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 18, 7303023)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 18, 13158600)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 18, 15461355)
		SetPixel_1(hWndBuffer, PixelLeft + 31, PixelTop + 18, 16579836)

		' Columns PixelLeft+17 to +20 repeat the bottom line's value for row H-3, so the line and
		' the patch join without a step.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 19, 16514043)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 19, 16448250)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 19, 15724527)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 19, 13684944)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 19, 10724259)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 19, 8289918)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 19, 6974058)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 19, 9408399)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 19, 13487565)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 19, 15263976)
		SetPixel_1(hWndBuffer, PixelLeft + 30, PixelTop + 19, 16448250)

		' The dark row reverses the bottom-left patch's dark row: columns +17 to +20 hold that
		' row's columns 17 down to 14.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 20, 5526612)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 20, 5592405)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 20, 5395026)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 20, 5263440)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 20, 5460819)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 20, 5395026)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 20, 6381921)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 20, 8026746)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 20, 10724259)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 20, 12961221)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 20, 14342874)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 20, 15592941)
		SetPixel_1(hWndBuffer, PixelLeft + 29, PixelTop + 20, 16448250)

		' Row H-1 gets lighter toward the corner, the reverse of the same row on the left.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 21, 12961221)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 21, 12961221)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 21, 13027014)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 21, 13027014)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 21, 13027014)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 21, 13224393)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 21, 13553358)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 21, 14145495)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 21, 14803425)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 21, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 27, PixelTop + 21, 16185078)
		SetPixel_1(hWndBuffer, PixelLeft + 28, PixelTop + 21, 16645629)

		' Row H ends at PixelLeft+26. Beyond it the DC keeps its colour, which rounds off the
		' corner.
		SetPixel_1(hWndBuffer, PixelLeft + 17, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 18, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 19, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 20, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 21, PixelTop + 22, 15527148)
		SetPixel_1(hWndBuffer, PixelLeft + 22, PixelTop + 22, 15592941)
		SetPixel_1(hWndBuffer, PixelLeft + 23, PixelTop + 22, 15790320)
		SetPixel_1(hWndBuffer, PixelLeft + 24, PixelTop + 22, 16053492)
		SetPixel_1(hWndBuffer, PixelLeft + 25, PixelTop + 22, 16448250)
		SetPixel_1(hWndBuffer, PixelLeft + 26, PixelTop + 22, 16645629)

		' Buttons Borders - left and right sides
		PixelTop = 11
		' PixelBottom is H-10. APILine_1 includes the end point, so the side lines cover rows 11
		' to H-10. For example, H=30 gives rows 11-20, and H=22 gives rows 11-12 only.
		PixelBottom = ButtonHeight - 10
		PixelLeft = ButtonWidth - 34
		' The 18 left columns use row 10 of the top-left patch as their colours, so the edge reads
		' as that row pulled straight down. Each call makes and frees its own pen.
		APILine_1(0, PixelTop, 0, PixelBottom, 16250871)
		APILine_1(1, PixelTop, 1, PixelBottom, 10526880)
		APILine_1(2, PixelTop, 2, PixelBottom, 10066329)
		APILine_1(3, PixelTop, 3, PixelBottom, 12829635)
		APILine_1(4, PixelTop, 4, PixelBottom, 13224393)
		APILine_1(5, PixelTop, 5, PixelBottom, 14013909)
		APILine_1(6, PixelTop, 6, PixelBottom, 14145495)
		APILine_1(7, PixelTop, 7, PixelBottom, 14671839)
		APILine_1(8, PixelTop, 8, PixelBottom, 14737632)
		APILine_1(9, PixelTop, 9, PixelBottom, 14737632)
		APILine_1(10, PixelTop, 10, PixelBottom, 15000804)
		APILine_1(11, PixelTop, 11, PixelBottom, 15132902)
		APILine_1(12, PixelTop, 12, PixelBottom, 15263719)
		APILine_1(13, PixelTop, 13, PixelBottom, 15394792)
		APILine_1(14, PixelTop, 14, PixelBottom, 15394792)
		APILine_1(15, PixelTop, 15, PixelBottom, 15394792)
		APILine_1(16, PixelTop, 16, PixelBottom, 15394792)
		APILine_1(17, PixelTop, 17, PixelBottom, 15394792)
		' The 17 right columns, W-17 to W-1, use row 10 of the upper-right patch. Column W has no
		' side line.
		APILine_1(PixelLeft + 17, PixelTop, PixelLeft + 17, PixelBottom, 15394792)
		APILine_1(PixelLeft + 18, PixelTop, PixelLeft + 18, PixelBottom, 15394792)
		APILine_1(PixelLeft + 19, PixelTop, PixelLeft + 19, PixelBottom, 15394792)
		APILine_1(PixelLeft + 20, PixelTop, PixelLeft + 20, PixelBottom, 15394792)
		APILine_1(PixelLeft + 21, PixelTop, PixelLeft + 21, PixelBottom, 15198183)
		APILine_1(PixelLeft + 22, PixelTop, PixelLeft + 22, PixelBottom, 15132390)
		APILine_1(PixelLeft + 23, PixelTop, PixelLeft + 23, PixelBottom, 15000804)
		APILine_1(PixelLeft + 24, PixelTop, PixelLeft + 24, PixelBottom, 14737632)
		APILine_1(PixelLeft + 25, PixelTop, PixelLeft + 25, PixelBottom, 14737632)
		APILine_1(PixelLeft + 26, PixelTop, PixelLeft + 26, PixelBottom, 14606046)
		APILine_1(PixelLeft + 27, PixelTop, PixelLeft + 27, PixelBottom, 14277081)
		APILine_1(PixelLeft + 28, PixelTop, PixelLeft + 28, PixelBottom, 13882323)
		APILine_1(PixelLeft + 29, PixelTop, PixelLeft + 29, PixelBottom, 13421772)
		APILine_1(PixelLeft + 30, PixelTop, PixelLeft + 30, PixelBottom, 12829635)
		APILine_1(PixelLeft + 31, PixelTop, PixelLeft + 31, PixelBottom, 10724259)
		APILine_1(PixelLeft + 32, PixelTop, PixelLeft + 32, PixelBottom, 10263708)
		APILine_1(PixelLeft + 33, PixelTop, PixelLeft + 33, PixelBottom, 16185078)

		' Buttons Borders - top lines
		APILine_1(17, 0, ButtonWidth - 17, 0, 6777194)
		' The top lines run from column 17 to W-17 inclusive on rows 0 to 11, one colour per row,
		' and the corner patches hold these same values in columns 17 and W-17. At W=34 each line
		' is the single pixel at column 17.
		APILine_1(17, 1, ButtonWidth - 17, 1, 16119030)
		APILine_1(17, 2, ButtonWidth - 17, 2, 15987444)
		APILine_1(17, 3, ButtonWidth - 17, 3, 15658734)
		APILine_1(17, 4, ButtonWidth - 17, 4, 15461355)
		APILine_1(17, 5, ButtonWidth - 17, 5, 15460586)
		APILine_1(17, 6, ButtonWidth - 17, 6, 15460586)
		APILine_1(17, 7, ButtonWidth - 17, 7, 15395562)
		APILine_1(17, 8, ButtonWidth - 17, 8, 14803425)
		APILine_1(17, 9, ButtonWidth - 17, 9, 15065827)
		APILine_1(17, 10, ButtonWidth - 17, 10, 15394792)
		' Because this line is drawn after the side lines, columns 17 and W-17 of row 11 end with
		' this colour instead of the side-line colour.
		APILine_1(17, 11, ButtonWidth - 17, 11, 15264745)

		' Buttons Borders - bottom lines
		PixelTop = ButtonHeight - 22
		' The bottom lines cover rows H-11 to H and are drawn last. They repaint the fill's last
		' three rows (H-11 to H-9) and, in columns 17 and W-17, the corner and side-line pixels on
		' those rows. For example, H=30 gives rows 19 to 30.
		APILine_1(17, PixelTop + 11, ButtonWidth - 17, PixelTop + 11, 15264745)
		APILine_1(17, PixelTop + 12, ButtonWidth - 17, PixelTop + 12, 15659503)
		APILine_1(17, PixelTop + 13, ButtonWidth - 17, PixelTop + 13, 15921906)
		APILine_1(17, PixelTop + 14, ButtonWidth - 17, PixelTop + 14, 16119285)
		APILine_1(17, PixelTop + 15, ButtonWidth - 17, PixelTop + 15, 16776958)
		APILine_1(17, PixelTop + 16, ButtonWidth - 17, PixelTop + 16, 16777215)
		APILine_1(17, PixelTop + 17, ButtonWidth - 17, PixelTop + 17, 16645629)
		APILine_1(17, PixelTop + 18, ButtonWidth - 17, PixelTop + 18, 16711422)
		APILine_1(17, PixelTop + 19, ButtonWidth - 17, PixelTop + 19, 16514043)
		' This dark line is the one whose colour matches the darkest row of both bottom corner
		' patches where they meet it.
		APILine_1(17, PixelTop + 20, ButtonWidth - 17, PixelTop + 20, 5526612)
		APILine_1(17, PixelTop + 21, ButtonWidth - 17, PixelTop + 21, 12961221)
		APILine_1(17, PixelTop + 22, ButtonWidth - 17, PixelTop + 22, 15527148)

	End Sub

	''' <summary>The four looks a control button is drawn in.</summary>
	Public Enum isEstate
		''' <summary>
		''' Only hot and pressed get a look of their own. Any other value, including statedisabled,
		''' gets the normal look.
		''' </summary>
		statenormal = 0
		statePressed = 1
		stateHot = 2
		''' <summary>
		''' A disabled control gets the normal look. bEnable = False also forces the normal look,
		''' whatever the state.
		''' </summary>
		statedisabled = 3
	End Enum

	''' <summary>DrawText's single-line flag; the corner patches also use it as a column offset.</summary>
	Public Const DT_SINGLELINE As Integer = &H20

	' The button being drawn: its device context, size and place. The pixel and line helpers
	' take positions from the button's top-left corner and add Button_Left and Button_Top.
	Private Button_hDC As Integer
	''' <summary>
	''' Each DrawCyrazoButton call overwrites the fields, so a drawing routine sees only the values
	''' stored by the most recent call. DrawCyrazoButton rejects widths below 34.
	''' </summary>
	Private Button_Width As Integer
	''' <summary>
	''' DrawCyrazoButton rejects heights below 22. The bottom patches start at Button_Height - 22.
	''' </summary>
	Private Button_Height As Integer
	''' <summary>
	''' Added to every x by SetPixel_1 and APILine_1. The fill call in the drawing routine adds it
	''' itself.
	''' </summary>
	Private Button_Left As Integer
	''' <summary>
	''' Added to every y in the same way as Button_Left.
	''' </summary>
	Private Button_Top As Integer

	''' <summary>
	''' The device comes from the hDC argument, but the offset comes from the module fields. For
	''' example, Button_Left 40 and X 6 write device column 46. SetPixelV returns no previous
	''' colour, so no value is kept.
	''' </summary>
	Private Sub SetPixel_1(ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal lColor As Integer)
		LibApi.SetPixelV(hDC, Button_Left + X, Button_Top + Y, lColor)
	End Sub

	''' <summary>A one-pixel line on Button_hDC, both end points included.</summary>
	Private Sub APILine_1(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal lColor As Integer)
		' MoveToEx writes the previous current position into pt. The position is not read
		' afterwards.
		Dim pt As modUpgradeFunctions.POINTAPI
		Dim hPen As Integer
		Dim hOldPen As Integer
		' Style 0 is a solid pen, and width 1 gives lines exactly one pixel thick.
		hPen = LibApi.CreatePen(0, 1, lColor)
		' The old pen is kept so it can be selected back before this pen is deleted.
		hOldPen = LibApi.SelectObject(Button_hDC, hPen)
		LibApi.MoveToEx(Button_hDC, Button_Left + X1, Button_Top + Y1, pt)
		' LineTo stops one pixel short of its end point.
		LibApi.LineTo(Button_hDC, Button_Left + X2, Button_Top + Y2)
		' Painting the end pixel makes the line include both ends. A line with equal ends, which
		' LineTo would not draw, becomes that one pixel.
		LibApi.SetPixelV(Button_hDC, Button_Left + X2, Button_Top + Y2, lColor)
		' The pen must be out of the DC before DeleteObject can free it, so the order of these two
		' calls matters.
		LibApi.SelectObject(Button_hDC, hOldPen)
		' Each call creates and frees its own pen, so no pen handle is held between calls.
		LibApi.DeleteObject(hPen)
	End Sub

	''' <summary>Fills lWidth by lHeight pixels from X, Y (device positions) in one colour.</summary>
	Private Sub APIFillRectByCoords(ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer, ByVal lColor As Integer)
		Dim rc As Win.RECT
		Dim hBrush As Integer
		' A width or height of zero or less draws nothing. This is the case for the middle fill at
		' width 34.
		If lWidth <= 0 Or lHeight <= 0 Then Exit Sub
		rc.Left = X
		rc.Top = Y
		' FillRect leaves out the right and bottom edges, so setting Right and Bottom to the start
		' plus the size paints exactly lWidth by lHeight pixels.
		rc.Right = X + lWidth
		rc.Bottom = Y + lHeight
		' FillRect takes the brush directly without selecting it into the DC, so the brush is only
		' created and then deleted after use.
		hBrush = LibApi.CreateSolidBrush(lColor)
		LibApi.FillRect(hDC, rc, hBrush)
		LibApi.DeleteObject(hBrush)
	End Sub

	''' <summary>
	''' Paints the face of a control button at lLeft, lTop: the hot look while the mouse is over it
	''' or it is pressed, the normal look otherwise. Layout style 0, a control that is no button, or
	''' a face smaller than the corner patches (34 by 22) is left to the caller, which then gets
	''' False. The caption is drawn by the caller.
	''' </summary>
	Public Function DrawCyrazoButton(ByVal hDC As Integer, ByVal hWnd As Integer, ByVal eBtnType As CyrazoButtonStyle, ByVal eBtnState As isEstate, ByVal sCaption As String, ByVal lLeft As Integer, ByVal lTop As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer, ByVal lTextPathColor As Integer, ByVal lTextFillColor As Integer, ByVal lBackColor As Integer, ByVal lHighlightColor As Integer, ByVal bIsBtnType As Boolean, ByVal bEnable As Boolean) As Boolean
		' A zero DC, style value 0 or bIsBtnType = False returns the default False without
		' drawing. VB's Or evaluates all three tests.
		If hDC = 0 Or CInt(eBtnType) = 0 Or Not bIsBtnType Then Exit Function
		' 34 by 22 is where the corner patches just meet. At width 34, PixelLeft is 0 and both
		' patches share column 17. At height 22, PixelTop is 0 and both share row 12.
		If lWidth < 34 Or lHeight < 22 Then Exit Function
		' The fields must be set before drawing, because every helper reads them. They stay set
		' after the call returns.
		Button_hDC = hDC
		Button_Width = lWidth
		Button_Height = lHeight
		Button_Left = lLeft
		Button_Top = lTop
		' Both conditions must hold: an enabled control in the hot or pressed state gets the hot
		' look.
		If bEnable And (eBtnState = isEstate.stateHot Or eBtnState = isEstate.statePressed) Then
			DrawMacOSXButtonHot()
		Else
			DrawMacOSXButtonNormal()
		End If
		' True is returned only when a face was drawn. Every early exit leaves False.
		DrawCyrazoButton = True
	End Function

End Module
