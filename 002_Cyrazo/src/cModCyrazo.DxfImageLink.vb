Imports Microsoft.VisualBasic.Compatibility.VB6

Partial Friend Class cModCyrazo

#Region "Data Storage"

#End Region

    Public Sub New()
        avIndex = o_index
    End Sub

    Private Function CreateDXFJPGLink(ByVal sIdFile As String, ByRef ShapeX() As Single, ByRef ShapeY() As Single, ByRef ShapeT As CyrazoFill_t, ByRef vData() As Byte) As Boolean
        On Error GoTo ErrHandler
        Dim sFBMP As String
        Dim sFJPG As String
        Dim sFWMF As String
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        ' Get the rectangular limits.
        Call oMath(avIndex).VerticesBorder(ShapeX, ShapeY, X1, Y1, X2, Y2)

        ' Pixel size of the bitmap made from the vector data. For example, a width of 100 with
        ' PrintUnit_MM 1 and 15 twips per pixel gives 100 * 567 / 15 / 6.666... = 567 pixels.
        Dim PxL As Integer = CInt((X2 - X1) * (oProp(avIndex).PrintUnit_MM) * 567 / Support.TwipsPerPixelX / 6.666666666666667)
        Dim PxH As Integer = CInt((Y2 - Y1) * (oProp(avIndex).PrintUnit_MM) * 567 / Support.TwipsPerPixelY / 6.666666666666667)

        '''''''''''''''''''''''''''''''' SEE IF THE DESIRED IMAGE EXISTS ALREADY
        Dim sFileJPG As String
        ' The first character of the id is dropped when looking for an existing picture beside the
        ' drawing.
        sFileJPG = prgSxd4.sTrimFPath(m_DxfFile) & Mid(sIdFile, 2, Len(sIdFile) - 1)
        Dim JPG As String
        JPG = sFileJPG & ".jpg"
        Dim PNG As String
        PNG = sFileJPG & ".png"
        Dim bmP As String
        bmP = sFileJPG & ".bmp"
        Dim Gif As String
        Gif = sFileJPG & ".gif"
        Dim ImageW As Single
        Dim ImageH As Single
        'Look for JPG first, then PNG and then GIF, and finally BMP
        If LibFileIO.IsFile(JPG) Then
            ImageW = X2 - X1
            ImageH = Y2 - Y1
            JPG = Mid((sIdFile), 2, Len(sIdFile) - 1) & ".jpg"
            AddDXFImage(X1, Y1, ImageW, ImageH, JPG)
            Return True
        ElseIf LibFileIO.IsFile(PNG) Then
            ' The width and height are swapped here and swapped again in the call below, so the
            ' image still gets X2 - X1 as its width and Y2 - Y1 as its height.
            ImageW = Y2 - Y1
            ImageH = X2 - X1
            PNG = Mid((sIdFile), 2, Len(sIdFile) - 1) & ".png"
            AddDXFImage(X1, Y1, ImageH, ImageW, PNG)
            Return True
        ElseIf LibFileIO.IsFile(Gif) Then
            ImageW = X2 - X1
            ImageH = Y2 - Y1
            Gif = Mid((sIdFile), 2, Len(sIdFile) - 1) & ".gif"
            AddDXFImage(X1, Y1, ImageW, ImageH, Gif)
            Return True
        ElseIf LibFileIO.IsFile(bmP) Then
            ' As with PNG, the two swaps cancel out, so the width is X2 - X1 and the height is Y2
            ' - Y1.
            ImageH = X2 - X1
            ImageW = Y2 - Y1
            bmP = Mid((sIdFile), 2, Len(sIdFile) - 1) & ".bmp"
            AddDXFImage(X1, Y1, ImageH, ImageW, bmP)
            Return True
        End If

        ' Save the bytes as a temp file.
        sFWMF = LibGen.GetTempFile("~gv", oDim(avIndex).sWorkDir)

        Call LibMemory.PrintAllFileBytes(sFWMF, vData)

        sFBMP = LibGen.GetTempFile("~gv", oDim(avIndex).sWorkDir)

        ' Use the new method here.
        Dim tt As New cImageX
        Call WMF2BMP(sFWMF, sFBMP, PxL, PxH)

        ' Delete the original temp file.
        Call LibFileIO.DeleteFile(sFWMF)

        Dim sFuv As String
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''' NOW ATTACH IF TO THE DRAWING
        'Cut the file name down to the filename
        sFuv = LibFileIO.sTrimFileName(m_DxfFile)

        'create a _image directory if it doesn't already exists
        sFWMF = LibFileIO.sTrimExt3(m_DxfFile) & "_images\"
        Call LibFileIO.MakeDirectory(sFWMF)

        'Generate a filename and delete the file if it exists
        If sIdFile = "" Then sIdFile = LibApi.CreateGUID(True, True)
        sFJPG = sFWMF & sIdFile & ".jpg"
        ' Any old file with this name is removed so the conversion writes a fresh JPEG.
        LibFileIO.DeleteFile(sFJPG)

        ' The result comes from the JPEG conversion, while the early exits above return True.
        CreateDXFJPGLink = tt.BMP2JPG(sFBMP, sFJPG, avIndex)
        Call LibFileIO.DeleteFile(sFBMP)

        ' Re-set this environment.
        tt = Nothing
        If Not CreateDXFJPGLink Then Exit Function

        ' Clip the path off.
        If modUpgradeFunctions.InStr(sFJPG, "\") Then
            sFJPG = Mid(sFJPG, Len(prgSxd4.sTrimFPath(sFJPG)) + 1)
        End If

        ImageW = X2 - X1
        ImageH = Y2 - Y1
        ' The link is relative, made of the drawing's name, "_images" and the JPEG file name.
        sFBMP = sFuv & "_images" & "\" & sFJPG
        AddDXFImage(X1, Y1, ImageW, ImageH, sFBMP)
        Exit Function
ErrHandler:
        CreateDXFJPGLink = False
    End Function

#Region "DTI fileIO constants & type definitions"
    Private Structure MemField
        Public msId As String 'Field ID
        Public mType As Integer 'Type Code
        Public mLen As Integer 'Number of bytes
        Public mEnabled As Boolean
    End Structure

#End Region
End Class
