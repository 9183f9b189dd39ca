Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Resources
Imports Cyrazo.avMath
Imports System.IO
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Partial Public Class cCyrazo
    Inherits System.Windows.Forms.UserControl

#Region "Pictures"
    'Άνοιγμα εικόνας σε ένα Shape
    Function Add_Picture(ByRef sPictureFiles() As String, ByVal xMin As Single, ByVal yMin As Single, ByVal xMax As Single, ByVal yMax As Single, ByRef zOrder As Integer, ByRef vItemProperties As Object, ByRef iLayer As Short, ByRef nMapMode As Integer) As Integer

        ' SetIndex runs before the guards because avIndex is tested below and passed to every
        ' later call.
        SetIndex()

        ' Any exit before AddThisShape returns 0. That includes a failed TMP folder or conversion,
        ' a zero-width or zero-height box, and a list that IsManyFiles does not accept.
        Add_Picture = 0

        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν είναι απενεργοποιημένο.
        If Not Enabled Then Exit Function

        'Εάν δεν υπάρχει τρέχων# πίνακας.
        If avIndex = 0 Then Exit Function


        'Ορισμός
        Const vMax As Integer = 4

        'Περίγραμμα
        Dim vX(vMax) As Single
        ' Index 0 of the vertex arrays is unused; corners go in 1 to 4.
        Dim vY(vMax) As Single

        'Ύψη
        Dim vZ(vMax) As Single

        'Ευρετήριο
        Dim iVert As Integer

        'Πλήθος αρχείων
        Dim nFiles As Integer

        'Εκδοχή
        Dim lVersion As Short

        'Χρώματα
        Dim lForeColor As Short
        Dim lBackColor As Short
        Dim lColor As Short

        'Σχήμα
        Dim aShapeType As CyrazoShapeType

        'Τύπος γεωμετρικού σχήματος
        Dim aFill As CyrazoFill_t

        'Ατομικο Αποτέλεσμα
        Dim lResult As Integer

        'Στοιχείο
        Dim sItemElements() As String

        'Πρότυπο σχήμα
        Dim sPattern As String

        'Όνομα αρχείου
        Dim sBmpFile As String

        'Προσωρινό όνομα αρχείου
        Dim sTmpBmpFile As String


        'Προσωρινό Directory
        Dim sTmpDir As String


        'Επεκτασεις
        Dim xForm As Win.XFORM

        'Επιστροφή
        Dim fResult As Boolean

        ' sPictureFileTmp is the working list: GetGifFiles may replace it with split frames and
        ' the fallback below may shrink it. The caller's sPictureFiles is only read, and its first
        ' entry is the one used when the animate file cannot be built.
        Dim sPictureFileTmp() As String

        'Προσωρινά αρχεία
        Dim sTmpFiles() As String

        ' fIsGif is True only after CreateCyrazoAnimateFile succeeded. In that case the .AAF
        ' file itself is the pattern source and only it is deleted after the add. Otherwise one
        ' converted temporary file is used, and both it and the TMP folder are removed.
        Dim fIsGif As Boolean

        ' fGifSplit starts False and becomes True once a single GIF has been split into frames in
        ' sPictureFileTmp. The next pass then takes the many-files branch, and the flag stops a
        ' second split. If the split fails, the loop ends and the first file is added as a still
        ' picture. A GIF that yields only one frame leaves the loop with the original file name.
        Dim fGifSplit As Boolean

        Dim sCyrazoFileName As String


        'Αντιγραφή
        sPictureFileTmp = CType(VB6.CopyArray(sPictureFiles), String())


        'Εάν υπάρχει περίπτωση να είναι ιδιο.
        If xMin = xMax Or yMin = yMax Then Exit Function


        'Εάν υπάρχει λίστα δεδομένων.
        'Κρατάει τα δεδομένα ενός σχήματος.
        If Not IsNothing(vItemProperties) Then

            'Εάν είναι  τύπου String Array.
            If VarType(vItemProperties) = (VariantType.String Or VariantType.Array) Then

                'Κρατάει τα δεδομένα ενός σχήματος.
                'Τα δεδομένα ενός σχήματος.
                sItemElements = CType(vItemProperties, String())
            End If
        End If


        'Εάν περιέχει πολλαπλά αρχεία.
        If IsManyFiles(sPictureFileTmp) Then

            'Εκτέλεσε.
            Do
                'Εάν έχει πολλαπλες εικόνες
                If UboundStrX(sPictureFileTmp) > 1 Then

                    'Ορισμός
                    'Ρίζα
                    sTmpDir = oDimC.sWorkDir & "TMP\"

                    'Εάν δεν υπάρχει το directory.
                    If Not isDirectory(sTmpDir) Then

                        'Εάν δεν κατασκευάστηκε το directory.
                        If Not MakeDirectory(sTmpDir) Then Exit Function
                    End If

                    'Ορισμός
                    'Το ΤΕΛΕΥΤΑΙΟ υποscript
                    nFiles = UboundStrX(sPictureFileTmp)

                    'Ορισμός
                    'Μέγεθος
                    ReDim sTmpFiles(nFiles)


                    'Μετατροπή των αρχείων εικόνας σε τμημα .sxd
                    'η εικόνας και αποθήκευση σε ένα προσωρινό αρχείο
                    For iVert = 1 To nFiles

                        'Ορισμός
                        sBmpFile = sTrimFileName(sPictureFileTmp(iVert))

                        'Αντικατάσταση
                        AllagiCha(sBmpFile, ".", "_")

                        'Ορισμός
                        sTmpFiles(iVert) = sTmpDir & "~" & sBmpFile & ".TMP"

                        'Εισαγωγή αρχείου εικόνας.
                        fResult = IncludePictureFile(sPictureFileTmp(iVert), sTmpFiles(iVert), nMapMode)

                        'Ελεγχος
                        If Not fResult Then Exit Function
                    Next iVert

                    'Ορισμός
                    'Όνομα αρχείου
                    sCyrazoFileName = sTmpDir & sCreateNameFromManyFiles(sPictureFileTmp) & ".AAF"

                    'Δημιουργία Cyrazo Animate file
                    fResult = CreateCyrazoAnimateFile(sTmpFiles, sCyrazoFileName)

                    'Εάν δεν δημιουργήθηκε.
                    If Not fResult Then

                        'Ορισμός
                        'Μόνο η πρώτη εικόνα.
                        ReDim sPictureFileTmp(1)

                        'Ορισμός
                        'Για να εισάξει μία εικόνα.
                        sPictureFileTmp(1) = sPictureFiles(1)


                        'Ορισμός
                        'Όνομα αρχείου
                        sCyrazoFileName = sPictureFileTmp(1)

                        'Ορισμός
                        fIsGif = False

                        'Διέγραψε
                        'Τα διαφορετικά BMPs.
                        For iVert = 1 To nFiles

                            'Διαγραφή
                            'Αρχείου.
                            DeleteFile(sTmpFiles(iVert))
                        Next iVert

                        'Διαγραφή
                        'Directory
                        RemoveDirectory(sTmpDir)

                        'Έξοδος
                        Exit Do
                    Else
                        'Διέγραψε
                        'Τα διαφορετικά BMPs.
                        For iVert = 1 To nFiles

                            'Διαγραφή
                            'Αρχείου.
                            DeleteFile(sTmpFiles(iVert))
                        Next iVert

                        'Διαγραφή
                        'Directory
                        RemoveDirectory(sTmpDir)

                        'Ορισμός
                        fIsGif = True


                        'Έξοδος
                        Exit Do
                    End If

                End If

                'Εάν έγινε ήδη μετατροπή GIF.
                If fGifSplit Then Exit Do

                'Ορισμός
                'Όνομα αρχείου
                sCyrazoFileName = sPictureFileTmp(1)

                'Εάν δεν είναι gif.
                If Not IsGif(sCyrazoFileName) Then Exit Do


                'Ορισμός
                'Ρίζα
                sTmpDir = oDimC.sWorkDir & "TMP\"

                'Εάν δεν υπάρχει το directory.
                If Not isDirectory(sTmpDir) Then

                    'Εάν δεν κατασκευάστηκε το directory.
                    If Not MakeDirectory(sTmpDir) Then Exit Function
                End If


                'Μετατροπή των GIF εικόνων σε 
                'επιμέρους BMPs και αποθήκευση σε ένα προσωρινό αρχείο
                fGifSplit = GetGifFiles(sCyrazoFileName, sPictureFileTmp, sTmpDir)

            Loop Until Not fGifSplit


            '-----------------------------------
            '1)REFLIST
            'Ορισμός
            'Μη χρήση hyperlinks
            lForeColor = -1
            lBackColor = -1
            lColor = -1

            'CheckColorEtc.
            'NOTE
            'Υπολόγισε το iLayer. 
            'Εάν είναι  -1, τότε θέσε το iLayer.
            'ΜΟΝΟ για το 1ο iLayer. 
            'Ολα τα άλλα δεν θέτονται.
            'ΒΑΡΟΣ
            'Για να υπολογίσει τα iLayers,
            CheckColorEtc(lForeColor, lBackColor, lColor, lVersion, iLayer, avIndex)

            ' xMin..yMax are ByVal, so whatever SwapSingle does to them stays local. It runs
            ' before the vertices are built, because they read these four values.
            Call SwapSingle(xMin, yMin, xMax, yMax)

            'Υπολόγισε τον ΙΔΙΟ πίνακα για το patten
            'Ορισμός
            xForm.eDx = 0
            ' With eDx = 0 this is the identity XFORM: M11 = M22 = 1 and no shear or offset.
            xForm.eDy = 0
            xForm.eM11 = 1
            xForm.eM12 = 0
            xForm.eM21 = 0
            xForm.eM22 = 1


            '2)VERTICES
            'Ορισμός
            '1o Σημείο
            vX(1) = xMin
            ' Four corners, not closed: (xMin,yMax), (xMax,yMax), (xMax,yMin), (xMin,yMin). For
            ' the box 0,0 to 10,5 that is (0,5), (10,5), (10,0), (0,0). vZ stays all zero.
            vY(1) = yMax

            '2o Σημείο
            vX(2) = xMax
            vY(2) = yMax

            '3o Σημείο
            vX(3) = xMax
            vY(3) = yMin

            '4o Σημείο
            vX(4) = xMin
            vY(4) = yMin


            'Εάν δεν είναι animate bitmap.
            If Not fIsGif Then

                'Ορισμός
                sTmpDir = oDimC.sWorkDir & "TMP\"

                'Εάν δεν υπάρχει το directory.
                If Not isDirectory(sTmpDir) Then

                    'Εάν δεν κατασκευάστηκε το directory.
                    If Not MakeDirectory(sTmpDir) Then Exit Function
                End If


                'Ορισμός
                'Αρχεια .sxd περιέχει εικόνα 
                'Το όνομα του BMP
                sBmpFile = sTrimFileName(sCyrazoFileName)

                'Αλλαγή
                AllagiCha(sBmpFile, ".", "_")

                'Ορισμός
                '.AVR file
                sTmpBmpFile = sTmpDir & "~" & sBmpFile & ".TMP"

                'Μετάτρεψε bitmap ή avr 
                'πρόσθεσε τη στο αρχείο .sxd
                fResult = IncludePictureFile(sCyrazoFileName, sTmpBmpFile, nMapMode)

                'Ελεγχος
                If Not fResult Then Exit Function

                'Ορισμός
                'Fill Logical Use...........
                sPattern = SetShapePatternData(sTmpBmpFile, xForm)
            Else

                'Ορισμός
                'Fill Logical Use
                sPattern = SetShapePatternData(sCyrazoFileName, xForm)
            End If


            '3)FILL
            'Ορισμός
            aFill.iType = CyrazoFillType.CyrazoPatterBitmap_ft
            ' For pattern-bitmap fills, lHatchIndex carries the map mode given to
            ' IncludePictureFile.
            aFill.zOrder = zOrder
            aFill.lHatchIndex = nMapMode
            aFill.sPattern = sPattern


            'Ορισμός
            'Τύπος Σχήματος
            aShapeType = CyrazoFillType.CyrazoPatterBitmap_ft


            '4) Add
            'Άνοιγμα εικόνας σε ένα Polygon.
            BeforeAdd()
            'Προσθήκη ενός σχήματος σε ένα αρχείο.
            lResult = AddThisShape(vX, vY, vZ, aFill, sItemElements, lForeColor, lBackColor, lColor, iLayer, aShapeType, True)
            'Εάν είναι bitmap.
            If Not fIsGif Then

                'Διαγραφή
                'Αρχείου.
                DeleteFile(sTmpBmpFile)

                'Διαγραφή
                'Directory
                RemoveDirectory(sTmpDir)
            Else
                'Διαγραφή
                'Αρχείου.
                DeleteFile(sCyrazoFileName)
            End If

            ' Runs only after a shape was added; early exits above never reach BeforeAdd.
            AfterAdd()

        End If

        'Επιστροφή
        'Ατομικου αποτελέσματος
        Add_Picture = lResult

    End Function


    'Άνοιγμα εικόνας σε ένα shape
    Function Add_PictureFile(ByRef sPictureFile As String, ByVal xMin As Single, ByVal yMin As Single, ByVal xMax As Single, ByVal yMax As Single) As Integer
        ' Defaults: zOrder 0, no item properties, layer -1 and map mode 8.
        Return Add_PictureFile(sPictureFile, xMin, yMin, xMax, yMax, 0, Nothing, -1, 8)
    End Function
    Function Add_PictureFile(ByRef sPictureFile As String, ByVal xMin As Single, ByVal yMin As Single, ByVal xMax As Single, ByVal yMax As Single, ByRef zOrder As Integer, ByRef vItemProperties As Object, ByRef iLayer As Short, ByRef nMapMode As Integer) As Integer

        SetIndex()

        Add_PictureFile = 0

        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν είναι απενεργοποιημένο.
        If Not Enabled Then Exit Function

        'Εάν δεν υπάρχει τρέχων# πίνακας.
        If avIndex = 0 Then Exit Function


        'Ορισμός
        Const vMax As Integer = 4

        'Περίγραμμα
        Dim vX(vMax) As Single
        Dim vY(vMax) As Single

        'Ύψη
        Dim vZ(vMax) As Single

        'Εκδοχή
        Dim lVersion As Short

        'Χρώματα
        Dim lForeColor As Short
        Dim lBackColor As Short
        Dim lColor As Short

        'Σχήμα
        Dim aShapeType As CyrazoShapeType

        'Τύπος γεωμετρικού σχήματος
        Dim aFill As CyrazoFill_t

        'Ατομικο Αποτέλεσμα
        Dim lResult As Integer

        'Στοιχείο
        Dim sItemElements() As String

        'Πρότυπο σχήμα
        Dim sPattern As String

        'Όνομα αρχείου
        Dim sBmpFile As String
        Dim sBmpFileCopy As String

        'Προσωρινό όνομα αρχείου
        Dim sTmpBmpFile As String

        'Προσωρινό Directory
        Dim sTmpDir As String


        'Επεκτασεις
        Dim xForm As Win.XFORM

        'Προσωρινό όνομα αρχείου
        Dim sTmpCyrazoFile As String

        'Όνομα αρχείου αληθινού χρώματος
        Dim sTrueImageFile As String

        'Εικόνες του GIF
        Dim sGifFiles() As String


        ' sBmpFile is a local copy, so the caller's ByRef string is never changed.
        sBmpFile = sPictureFile

        'Εάν υπάρχει περίπτωση να είναι ιδιο.
        If xMin = xMax Or yMin = yMax Then Exit Function

        'Εάν υπάρχει λίστα δεδομένων.
        'Κρατάει τα δεδομένα ενός σχήματος.
        If Not IsNothing(vItemProperties) Then

            'Εάν είναι  τύπου String Array.
            If VarType(vItemProperties) = (VariantType.String Or VariantType.Array) Then

                'Κρατάει τα δεδομένα ενός σχήματος.
                'Τα δεδομένα ενός σχήματος.
                sItemElements = CType(vItemProperties, String())
            End If
        End If


        'Εάν υπάρχει το αρχειο.
        If IsFile(sBmpFile) Then

            'Ορισμός
            sTrueImageFile = sBmpFile

            'Εάν είναι GIF.
            If IsGif(sTrueImageFile) Then

                'Ορισμός
                sTmpDir = oDimC.sWorkDir & "TMP\"

                'Εάν δεν υπάρχει/φτιαχτεί ROOT tmp.
                If Not isDirectory(sTmpDir) Then
                    ' If the GIF is split, the frames go to Add_Picture and its result is
                    ' returned. If the split fails, the GIF continues below as a single picture.
                    If Not MakeDirectory(sTmpDir) Then Exit Function
                End If

                'Get GIF Pictures.
                If GetGifFiles(sTrueImageFile, sGifFiles, sTmpDir) Then

                    'Add Pictures.
                    Add_PictureFile = Add_Picture(sGifFiles, xMin, yMin, xMax, yMax, zOrder, vItemProperties, iLayer, nMapMode)

                    'Terminate.
                    Exit Function

                End If

            End If

            'Ορισμός
            sTmpDir = oDimC.sWorkDir & "TMP\"

            'Εάν δεν υπάρχει/φτιαχτεί ROOT tmp.
            If Not isDirectory(sTmpDir) Then
                If Not MakeDirectory(sTmpDir) Then Exit Function
            End If

            'Ορισμός
            'Το όνομα του BMP
            sBmpFileCopy = sTrimFileName(sBmpFile)

            'Αλλαγή
            AllagiCha(sBmpFileCopy, ".", "_")

            'Ορισμός
            '.TMP BMP file
            sTmpBmpFile = sTmpDir & "~" & sBmpFileCopy & ".TMP"


            'Μετάτρεψε BMP
            'πρόσθεσε τη στο αρχείο .sxd.
            If IncludePictureFile(sBmpFile, sTmpBmpFile, nMapMode) Then

                '-----------------------------------
                '1)REFLIST
                'Ορισμός
                'Μη χρήση hyperlinks
                lForeColor = -1
                lBackColor = -1
                lColor = -1

                'Υπολόγισε το iLayer. 
                'Εάν είναι  -1, τότε θέσε το iLayer.
                'ΜΟΝΟ για το 1ο iLayer. 
                'Ολα τα άλλα δεν θέτονται.
                'ΒΑΡΟΣ
                'Για να υπολογίσει τα iLayers,
                CheckColorEtc(lForeColor, lBackColor, lColor, lVersion, iLayer, avIndex)


                Call SwapSingle(xMin, yMin, xMax, yMax)

                'Υπολόγισε τον ΙΔΙΟ πίνακα για το patten
                'Ορισμός
                xForm.eDx = 0
                xForm.eDy = 0
                xForm.eM11 = 1
                xForm.eM12 = 0
                xForm.eM21 = 0
                xForm.eM22 = 1


                '2)VERTICES
                'Ορισμός
                '1o Σημείο
                vX(1) = xMin
                vY(1) = yMax

                '2o Σημείο
                vX(2) = xMax
                vY(2) = yMax

                '3o Σημείο
                vX(3) = xMax
                vY(3) = yMin

                '4o Σημείο
                vX(4) = xMin
                vY(4) = yMin


                'Ορισμός
                sTmpDir = oDimC.sWorkDir & "TMP\"

                'Εάν δεν υπάρχει/φτιαχτεί ROOT tmp.
                If Not isDirectory(sTmpDir) Then
                    If Not MakeDirectory(sTmpDir) Then Exit Function
                End If

                'Ορισμός
                'Το όνομα του BMP
                sBmpFileCopy = sTrimFileName(sTrueImageFile)

                'Αλλαγή
                AllagiCha(sBmpFileCopy, ".", "_")

                'Ορισμός
                '.TMP AVR file
                sTmpCyrazoFile = sTmpDir & "~" & sBmpFileCopy & ".TMP"

                'Μετάτρεψε avr 
                'πρόσθεσε τη στο αρχείο .dxf απ'ευθείας.
                If IncludePictureFile(sTrueImageFile, sTmpCyrazoFile, nMapMode) Then

                    'Ορισμός
                    'True Bitmap File
                    'Fill Logical Use
                    sPattern = SetShapePatternData(sTmpCyrazoFile, xForm)

                    '3)FILL
                    'Ορισμός
                    aFill.iType = CyrazoFillType.CyrazoPatterBitmap_ft
                    aFill.zOrder = zOrder
                    aFill.lHatchIndex = nMapMode
                    aFill.sPattern = sPattern


                    'Ορισμός
                    'Τύπος Σχήματος
                    aShapeType = CyrazoFillType.CyrazoPatterBitmap_ft


                    '4) Add
                    'Άνοιγμα εικόνας σε ένα Polygon
                    BeforeAdd()
                    'Πρόσθεσε ένα τύπο shape στο αρχείο.
                    lResult = AddThisShape(vX, vY, vZ, aFill, sItemElements, lForeColor, lBackColor, lColor, iLayer, aShapeType, True)

                    'Διαγραφή
                    'Αρχείου.
                    DeleteFile(sTmpCyrazoFile)

                    'Διαγραφή
                    'Directory
                    RemoveDirectory(sTmpDir)

                    ' Reached only when the second IncludePictureFile call succeeds; otherwise 0
                    ' is returned.
                    AfterAdd()

                End If

            End If

        End If


        'Επιστροφή
        'Ατομικου αποτελέσματος
        Add_PictureFile = lResult

    End Function


    'Εκτύπωση σε εικόνα σε RTF αρχείο
    Function PrintToRTF(ByRef sRTFFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer) As Boolean

        ' Prints the whole drawing (fSelected False, zero bounds) at scale 1 with an RTF header.
        Return PrintToRTF(sRTFFile, lWidth, lHeight, False, 0, 0, 0, 0, 1, True)

    End Function
    Function PrintToRTF(ByRef sRTFFile As String, ByVal lWidth As Integer, ByVal lHeight As Integer, ByRef fSelected As Boolean, ByRef xMin As Single, ByRef yMin As Single, ByRef xMax As Single, ByRef yMax As Single, ByRef sScale As Single, ByRef fRTFHeader As Boolean) As Boolean

        'Ορισμός
        'Ευρετήριο πίνακα.
        SetIndex()


        ' False on every early exit: not initialised, disabled, or empty file name.
        PrintToRTF = False


        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν είναι απενεργοποιημένο.
        If Not Enabled Then Exit Function

        'Εάν η διαδρομή είναι κενή
        If Len(sRTFFile) = 0 Then Exit Function


        'Διαγραφή
        'Όλες τις προσωρινές εικόνες της Zoom.
        Call EraseZoomFiles()

        'Όριο Pixel
        Call oCyrazoC.CheckWidthAndHeight(lWidth, lHeight)


        'Εκτύπωσε το αρχείο .wmf στη μνήμη
        'Ορισμός
        '1o Βήμα: .wmf αρχείο.
        Dim sWMFFile As String
        With oDimC
            ' The metafile is an intermediate file in the work folder with prefix "~gv". It is
            ' deleted after printing whether or not the RTF was written.
            sWMFFile = LibGen.GetTempFile("~gv", .sWorkDir)
        End With


        'Ορισμός
        '2o Βήμα: .wmf αρχείο.
        Call DeleteFile(sWMFFile)


        'Ορισμός
        '3o Βήμα: .wmf αρχείο.
        If oCyrazoC.PrintToWMF(sWMFFile, lWidth, lHeight, fSelected, xMin, yMin, xMax, yMax, sScale) Then

            'Εκτύπωσε την εικόνα στο RTF αρχείο
            PrintToRTF = PrintPictureToRTF(sWMFFile, sRTFFile, fRTFHeader)

        End If


        'Ορισμός
        '4o Βήμα: .wmf αρχείο
        Call DeleteFile(sWMFFile)


    End Function

    'Εκτύπωση της εικόνας σε RTF αρχείο
    Private Function PrintPictureToRTF(ByRef sPictureFile As String, ByRef sRTFFile As String, ByRef fRTFHeader As Boolean) As Boolean

        'Διαγραφή
        'Όλες τις προσωρινές εικόνες της Zoom.
        EraseZoomFiles()

        'Ορισμός.
        'Εικόνα.
        LoadImageFromFile(sPictureFile, Pic_Temp.Image)

        Dim lMetaFileID As Integer
        Dim fEMF As Boolean
        ' fEMF is True only for a WMF source. Metafiles are passed to SavePictureToRTF as a loaded
        ' metafile ID; every other picture is passed as the device context of the loaded image.
        If IsWMFFile(sPictureFile) Then
            fEMF = True
            'Ορισμός
            'Μεταφορτώνει και επιστρέφει το αρχείο επανεκτύπωσης.
            lMetaFileID = LibMetafile.LoadTheMetafile(sPictureFile)

            ' The size passed is Pic_Temp's client rectangle, not the picture's own size.
            PrintPictureToRTF = SavePictureToRTF(sRTFFile, lMetaFileID, Pic_Temp.ClientRectangle.Width, Pic_Temp.ClientRectangle.Height, fRTFHeader, fEMF, avIndex)

            ' The metafile loaded above is released here, after SavePictureToRTF has used it.
            DeleteMetaFile(lMetaFileID)
        Else
            'Ορισμός
            'Grafics.
            Dim oGdi As Graphics = Graphics.FromImage(Pic_Temp.Image)

            'Ορισμός
            'Επιφάνεια ζωγραφικής.
            Dim hDC As IntPtr = oGdi.GetHdc()


            'Εκτύπωση
            PrintPictureToRTF = SavePictureToRTF(sRTFFile, hDC, Pic_Temp.ClientRectangle.Width, Pic_Temp.ClientRectangle.Height, fRTFHeader, fEMF, avIndex)

            'Απελευθέρωσε την επιφάνεια ζωγραφικής.
            oGdi.ReleaseHdc(hDC)

            'Διαγραφή
            'Χρησιμοποιούμενες διαθέσιμες πηγές.
            oGdi.Dispose()
        End If

        'Διαγραφή
        'Εικόνας.
        Call ClearTempPic()

    End Function


    'Εισαγωγή αρχείου εικόνας.
    Private Function IncludePictureFile(ByRef sBmpFile As String, ByRef sTmpBmpFile As String, ByRef nMapMode As Integer) As Boolean
        'Εάν υπάρχει κάποιο λάθος.
        On Error GoTo ErrorHandler

        'Εάν είναι .avi
        If IsAVIFile(sBmpFile) Then

            'Διαγραφή
            'BMP file.
            DeleteFile(sTmpBmpFile)

            'Αντιγραφή
            'Σ.Α
            FileCopy(sBmpFile, sTmpBmpFile)

            'Ορισμός
            'Εντολή.
            IncludePictureFile = IsFile(sTmpBmpFile)

            'Έξοδος
            Exit Function
        End If

        'Εάν είναι .wmf
        If IsWMFFile(sBmpFile) Then

            'Διαγραφή
            'BMP file.
            DeleteFile(sTmpBmpFile)

            'Αντιγραφή
            'Σ.Α
            FileCopy(sBmpFile, sTmpBmpFile)

            'Ορισμός
            'Εντολή.
            IncludePictureFile = IsFile(sTmpBmpFile)

            'Έξοδος
            Exit Function
        End If


        'Φόρτωση εικόνας.
        On Error Resume Next
        ' With Resume Next, an error from Load or from Graphics.FromImage is only recorded in Err.
        ' GDI+ cannot create a Graphics on an indexed-pixel image, so a loaded palette picture
        ' also ends up on the LoadImageFromFile path below.
        Pic_Temp.Load(sBmpFile)

        Dim Grafic As Graphics = Graphics.FromImage(Pic_Temp.Image)

        'Εάν έχει πρόβλημα
        If Err.Number <> 0 Then

            'Ορισμός
            'Εικόνα.
            LoadImageFromFile(sBmpFile, Pic_Temp.Image)

            'Ορισμός
            'Grafics.
            Grafic = Graphics.FromImage(Pic_Temp.Image)

            'Clear errors.
            Err.Clear()

            ' Normal error trapping comes back only on the fallback path. After a clean load,
            ' Resume Next stays in force for the rest of the function.
            On Error GoTo ErrorHandler
        End If


        'Ορισμός
        'Επιφάνεια ζωγραφικής.
        Dim hDC As IntPtr = Grafic.GetHdc()


        ' Source and destination both span Pic_Temp's client area from 0,0, so the picture is
        ' copied at the control's size.
        IncludePictureFile = SavePictureToWMF2(sBmpFile, sTmpBmpFile, Pic_Temp.Image, 0, 0, Pic_Temp.ClientRectangle.Width, Pic_Temp.ClientRectangle.Height, 0, 0, Pic_Temp.ClientRectangle.Width, Pic_Temp.ClientRectangle.Height, avIndex, nMapMode, SRCCOPY)


        'Διαγραφή
        'Εικόνας.
        Call ClearTempPic()

        'Διαγραφή
        'Χρησιμοποιούμενες διαθέσιμες πηγές.
        Grafic.ReleaseHdc(hDC)
        Grafic.Dispose()

' Errors land here, and the normal path also falls through. An error before the save returns
' False; an error after it keeps the value already set.
ErrorHandler:

    End Function

#End Region

#Region "Shapes"


    Function Add_Shape(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, Optional ByVal fireNewItemsEvent As Boolean = True) As Integer

        ' Defaults: no properties, fill type 0, colours and layer -1, drawn as a polyline.
        Return Add_Shape(xV, yV, zV, Nothing, 0, 0, 0, 0, Nothing, 0, 0, -1, -1, -1, -1, CyrazoPolylineType.Polyline_pt, fireNewItemsEvent)

    End Function

    'Προσθήκη shape στο αρχείο.
    Function Add_Shape(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single, ByRef vItemProperties As Object, ByRef Fill_iType As Byte, ByRef Fill_lHatchIndex As Integer, ByRef Fill_iInForeColor As Short, ByRef Fill_iInBackColor As Short, ByRef Fill_sPattern As String, ByRef Fill_zOrder As Integer, ByRef Fill_lFlags As Integer, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef PolylineType As CyrazoPolylineType, Optional ByVal fireNewItemsEvent As Boolean = True) As Integer

        'Ορισμός
        'Ευρετήριο πίνακα.
        SetIndex()

        'Ορισμός
        'Είναι ακυρωμένο.
        Add_Shape = 0

        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν η αρχικοποίησή του είναι απενεργοποιημένη.
        If Not Enabled Then Exit Function

        'Εάν δεν υπάρχει τρέχων# πίνακας.
        If avIndex = 0 Then Exit Function


        'Ορισμός
        'Είδος
        Dim aShapeType As CyrazoShapeType = CyrazoShapeType.Any_s

        'Πρόσθεσε.

        'Ορισμός
        Dim sItemElements() As String
        'Εάν είναι  τύπου String Array.
        If Not IsNothing(vItemProperties) Then
            If VarType(vItemProperties) = (VariantType.String Or VariantType.Array) Then

                'Κρατάει τα δεδομένα ενός σχήματος.
                'Τα δεδομένα ενός σχήματος.
                sItemElements = CType(vItemProperties, String())
            End If
        End If


        'Ορισμός
        'Το επίχρισμα
        Dim Fill As CyrazoFill_t

        'Ορισμός
        'Τύπος
        Fill.iType = Fill_iType
        Fill.lHatchIndex = Fill_lHatchIndex
        Fill.iInForeColor = Fill_iInForeColor
        Fill.iInBackColor = Fill_iInBackColor
        Fill.sPattern = Fill_sPattern
        Fill.zOrder = Fill_zOrder
        Fill.lFlags = Fill_lFlags


        'Εάν είναι ένα ειδικό επίχρισμα.
        If Fill.iType = CyrazoFillType.Transparent_ft Or Fill.iType = CyrazoFillType.CyrazoPatterBitmap_ft Then

            'Στο επίχρισμα δεν ορίζονται τα χρώματα.

        Else

            'Ορισμός
            'Είδος
            Dim nVersion As Short

            'Ορισμός
            '1o Βήμα
            'iLayer Definition. An
            '-1 then layer is iLayer
            'Ongoing iLayers are set automate
            'here with no define.

            Call CheckColorEtc(iClr, iWidth, iStyle, nVersion, iLayer, avIndex)

        End If

            'Ορισμός
            'Vertices
            Dim xVV(), yVV(), zVV() As Single

            'Filters for Polylines.
            If PolylineType <> CyrazoPolylineType.Polygon_pt Then

                'Ορισμός
                'Linetype, Xmin, Xmax.
                If CulbeVertices(PolylineType, xV, yV, xVV, yVV, zVV, avIndex) Then
                    ' Polylines take all three arrays from CulbeVertices, so zV is not used. If
                    ' CulbeVertices fails, nothing is added and 0 is returned.
                    GoTo SameVertices
                Else
                    Exit Function
                End If

            Else

                'Ορισμός
                'Vertices
                xVV = CType(VB6.CopyArray(xV), Single())
                ' Polygons keep the caller's vertices. VB6.CopyArray gives AddThisShape its own
                ' arrays, so the caller's arrays are never the ones passed on.
                yVV = CType(VB6.CopyArray(yV), Single())
                zVV = CType(VB6.CopyArray(zV), Single())
            End If

SameVertices:

            ' BeforeAdd and AfterAdd always bracket exactly one AddThisShape call; every shape
            ' method keeps this pairing.
            BeforeAdd()
            'Πρόσθεσε ένα τύπο shape στο αρχείο.
            Add_Shape = AddThisShape(xVV, yVV, zVV, Fill, sItemElements, iClr, iWidth, iStyle, iLayer, aShapeType, fireNewItemsEvent)

            AfterAdd()

    End Function


    Function Add_ShapeEllipse(ByRef xc As Single, ByRef yc As Single, ByRef aR As Single, ByRef bR As Single, Optional ByVal fireNewItemsEvent As Boolean = True) As Integer

        ' nVert -1 asks for an automatic sector count.
        Return Add_ShapeEllipse(xc, yc, aR, bR, Nothing, 0, 0, 0, 0, Nothing, 0, 0, -1, -1, -1, -1, -1, fireNewItemsEvent)

    End Function

    'Σχεδίαση έλλειψης.
    Function Add_ShapeEllipse(ByRef xc As Single, ByRef yc As Single, ByRef aR As Single, ByRef bR As Single, ByRef vItemProperties As Object, ByRef Fill_iType As Byte, ByRef Fill_lHatchIndex As Integer, ByRef Fill_iInForeColor As Short, ByRef Fill_iInBackColor As Short, ByRef Fill_sPattern As String, ByRef Fill_zOrder As Integer, ByRef Fill_lFlags As Integer, ByRef nVert As Integer, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, Optional ByVal fireNewItemsEvent As Boolean = True) As Integer

        'Ορισμός
        'Ευρετήριο πίνακα.
        SetIndex()


        'Ορισμός
        'Είναι ακυρωμένο.
        Add_ShapeEllipse = 0


        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν η αρχικοποίησή του είναι απενεργοποιημένη.
        If Not Enabled Then Exit Function

        'Εάν δεν υπάρχει τρέχων# πίνακας.
        If avIndex = 0 Then Exit Function


        'Βήμα
        'Υπολογισμός των vertices
        'Καθορσμός
        'Κορυφές.
        Dim vX() As Single
        Dim vY() As Single
        Dim vZ() As Single

        'Βήμα
        'Τύπος γεωμετρικού σχήματος
        Dim aFill As CyrazoFill_t

        'Μήκος Τόξου Πολυεπίπεδου
        'Βήμα: 1ο
        'Ορισμός
        'Μήκος Τόξου
        Dim sPropArcSegmentsLength As Single


        ' Only -1 or 0 asks for an automatic count; any other value, even negative, is used as
        ' given. nVert is ByRef, so a caller's variable receives the chosen count. Example: aR =
        ' 30 and bR = 40 give sqrt((900 + 1600) / 2) = 35.355, times 6.28318531 = 222.14. With
        ' ArcSegmentsLength 10, Int gives 22 before clamping.
        If nVert = -1 Or nVert = 0 Then
            nVert = oPropC.CircleSectors

            If oPropC.ArcSegmentsLength <> 0.0 Then
                'Βήμα: 2ο
                'Ορισμός
                'Διαφορά γωνίας.
                sPropArcSegmentsLength = 6.28318531 * System.Math.Sqrt(((aR ^ 2.0) + (bR ^ 2.0)) / 2.0)

                nVert = Int(sPropArcSegmentsLength / oPropC.ArcSegmentsLength)

                If nVert < oPropC.MinCircleSectors Then nVert = oPropC.MinCircleSectors
                ' Clamping to the Min/Max sector limits applies only to the computed count, never
                ' to a count the caller passed.
                If nVert > oPropC.MaxCircleSectors Then nVert = oPropC.MaxCircleSectors

            End If
        End If


        'Ορισμός
        Dim sItemElements() As String
        'Εάν είναι  τύπου String Array.
        If Not IsNothing(vItemProperties) Then
            If VarType(vItemProperties) = (VariantType.String Or VariantType.Array) Then

                'Κρατάει τα δεδομένα ενός σχήματος.
                'Τα δεδομένα ενός σχήματος.
                sItemElements = CType(vItemProperties, String())
            End If
        End If


        'Ορισμός
        'Το επίχρισμα
        aFill.iType = Fill_iType
        aFill.lHatchIndex = Fill_lHatchIndex
        aFill.iInForeColor = Fill_iInForeColor
        aFill.iInBackColor = Fill_iInBackColor
        aFill.sPattern = Fill_sPattern
        aFill.zOrder = Fill_zOrder
        aFill.lFlags = Fill_lFlags

        'Ορισμός
        'Είδος
        Dim nVersion As Short


        'Ορισμός
        '1o Βήμα
        'iLayer Definition. An
        '-1 then layer is iLayer
        'Ongoing iLayers are set automate
        'here with no define.
        Call CheckColorEtc(iClr, iWidth, iStyle, nVersion, iLayer, avIndex)


        'Εάν η λειτουργία δώσει kapoio apotelesma.
        If oMathC.GetEllipseVertices(xc, yc, aR, bR, nVert, vX, vY, vZ) Then

            'Ορισμός
            'Είδος σχήματος.
            Dim aShapeType As CyrazoShapeType = CyrazoShapeType.Ellipse_s


            'Πρόσθεσε.

            BeforeAdd()
            'Πρόσθεσε ένα τύπο shape στο αρχείο.
            Add_ShapeEllipse = AddThisShape(vX, vY, vZ, aFill, sItemElements, iClr, iWidth, iStyle, iLayer, aShapeType, fireNewItemsEvent)

            AfterAdd()

        End If

    End Function

    'Σχεδίαση κύκλου.
    Function Add_ShapeCircle(ByRef xc As Single, ByRef yc As Single, ByRef R As Single) As Integer

        ' This overload always raises the new-items event; the full overload passes True to
        ' AddThisShape too.
        Return Add_ShapeCircle(xc, yc, R, Nothing, 0, 0, 0, 0, Nothing, 0, 0, -1, -1, -1, -1, -1)

    End Function
    Function Add_ShapeCircle(ByRef xc As Single, ByRef yc As Single, ByRef R As Single, ByRef vItemProperties As Object, ByRef Fill_iType As Byte, ByRef Fill_lHatchIndex As Integer, ByRef Fill_iInForeColor As Short, ByRef Fill_iInBackColor As Short, ByRef Fill_sPattern As String, ByRef Fill_zOrder As Integer, ByRef Fill_lFlags As Integer, ByRef nVert As Integer, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short) As Integer

        'Ορισμός
        'Ευρετήριο πίνακα.
        SetIndex()


        'Ορισμός
        'Είναι ακυρωμένο.
        Add_ShapeCircle = 0


        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν η αρχικοποίησή του είναι απενεργοποιημένη.
        If Not Enabled Then Exit Function

        'Εάν δεν υπάρχει τρέχων# πίνακας.
        If avIndex = 0 Then Exit Function


        'Βήμα
        'Υπολογισμός των vertices
        'Καθορσμός
        'Κορυφές.
        Dim vX() As Single
        Dim vY() As Single
        Dim vZ() As Single

        'Βήμα
        'Τύπος γεωμετρικού σχήματος
        Dim aFill As CyrazoFill_t
        Dim sItemElements() As String
        'Μήκος Τόξου Πολυεπίπεδου
        'Βήμα: 1ο
        'Ορισμός
        'Μήκος Τόξου
        Dim sPropArcSegmentsLength As Single

        ' Any count of 2 or less, which covers -1 and 0, is replaced by the default, so a circle
        ' never starts with fewer than three sectors here.
        If nVert = -1 Or nVert <= 2 Or nVert = 0 Then
            nVert = oPropC.CircleSectors

            If oPropC.ArcSegmentsLength <> 0.0 Then

                'Βήμα: 2ο
                'Ορισμός
                'Διαφορά γωνίας.
                sPropArcSegmentsLength = 6.28318531 * R

                nVert = Int(sPropArcSegmentsLength / oPropC.ArcSegmentsLength)

                If nVert < oPropC.MinCircleSectors Then nVert = oPropC.MinCircleSectors
                If nVert > oPropC.MaxCircleSectors Then nVert = oPropC.MaxCircleSectors

            End If
        End If


        'Εάν είναι  τύπου String Array.
        If Not IsNothing(vItemProperties) Then
            If VarType(vItemProperties) = (VariantType.String Or VariantType.Array) Then

                'Κρατάει τα δεδομένα ενός σχήματος.
                'Τα δεδομένα ενός σχήματος.
                sItemElements = CType(vItemProperties, String())
            End If
        End If


        'Ορισμός
        'Το επίχρισμα
        aFill.iType = Fill_iType
        aFill.lHatchIndex = Fill_lHatchIndex
        aFill.iInForeColor = Fill_iInForeColor
        aFill.iInBackColor = Fill_iInBackColor
        aFill.sPattern = Fill_sPattern
        aFill.zOrder = Fill_zOrder
        aFill.lFlags = Fill_lFlags


        'Ορισμός
        'Είδος
        Dim nVersion As Short


        'Ορισμός
        '1o Βήμα
        'iLayer Definition. An
        '-1 then layer is iLayer
        'Ongoing iLayers are set automate
        'here with no define.
        Call CheckColorEtc(iClr, iWidth, iStyle, nVersion, iLayer, avIndex)


        'Βήμα: 2ο
        'Ορισμός
        'Διαφορά γωνίας.
        sPropArcSegmentsLength = 6.28318531 * R

        'Ορισμός
        If oPropC.ArcSegmentsLength <> 0.0 Then

            ' When ArcSegmentsLength is nonzero this runs for every call, so it overrides any
            ' nVert the caller passed, even a valid one. The earlier calculation only takes effect
            ' when ArcSegmentsLength is zero. Example: R = 50 gives 6.28318531 * 50 = 314.16; with
            ' ArcSegmentsLength 5, Int gives 62, which is then clamped to the Min/Max sector
            ' limits.
            nVert = Int(sPropArcSegmentsLength / oPropC.ArcSegmentsLength)

            If nVert < oPropC.MinCircleSectors Then nVert = oPropC.MinCircleSectors
            If nVert > oPropC.MaxCircleSectors Then nVert = oPropC.MaxCircleSectors

        End If

        'Εάν η λειτουργία δώσει kapoio apotelesma.
        If oMathC.GetCircleVertices(xc, yc, R, nVert, vX, vY, vZ) Then

            'Ορισμός
            'Είδος σχήματος.
            Dim aShapeType As CyrazoShapeType = CyrazoShapeType.Circle_s


            'Πρόσθεσε.

            BeforeAdd()
            'Πρόσθεσε ένα τύπο shape στο αρχείο.
            Add_ShapeCircle = AddThisShape(vX, vY, vZ, aFill, sItemElements, iClr, iWidth, iStyle, iLayer, aShapeType, True)

            AfterAdd()

        End If

    End Function

    'Σχεδίαση γραμμής.
    Function Add_ShapeLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single) As Integer

        ' Defaults: no properties, colour, width, style and layer -1, zOrder 0.
        Return Add_ShapeLine(x1, y1, x2, y2, Nothing, -1, -1, -1, -1, 0)

    End Function
    Function Add_ShapeLine(ByRef x1 As Single, ByRef y1 As Single, ByRef x2 As Single, ByRef y2 As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iStyle As Short, ByRef iLayer As Short, ByRef Fill_zOrder As Integer) As Integer

        'Ορισμός
        'Ευρετήριο πίνακα.
        SetIndex()


        'Ορισμός
        'Είναι ακυρωμένο.
        Add_ShapeLine = 0


        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν η αρχικοποίησή του είναι απενεργοποιημένη.
        If Not Enabled Then Exit Function

        'Εάν δεν υπάρχει τρέχων# πίνακας.
        If avIndex = 0 Then Exit Function


        'Ορισμός
        Dim sItemElements() As String
        'Εάν είναι  τύπου String Array.
        If Not IsNothing(vItemProperties) Then
            If VarType(vItemProperties) = (VariantType.String Or VariantType.Array) Then

                'Κρατάει τα δεδομένα ενός σχήματος.
                'Τα δεδομένα ενός σχήματος.
                sItemElements = CType(vItemProperties, String())
            End If
        End If


        'Ορισμός
        'Το επίχρισμα
        Dim Fill As CyrazoFill_t
        ' Only zOrder is set; the other fill fields keep their default zero values.
        Fill.zOrder = Fill_zOrder


        'Ορισμός
        'Είδος
        Dim nVersion As Short


        'Ορισμός
        '1o Βήμα
        'iLayer Definition. An
        '-1 then layer is iLayer
        'Ongoing iLayers are set automate
        'here with no define.
        Call CheckColorEtc(iClr, iWidth, iStyle, nVersion, iLayer, avIndex)

        'Βήμα
        'Υπολογισμός των vertices
        'Καθορσμός
        'Κορυφές.
        Dim vX(2) As Single
        Dim vY(2) As Single
        ' vY2 is passed as the z array and stays all zero; indices 1 and 2 hold the two ends.
        Dim vY2(2) As Single


        vX(1) = x1
        vY(1) = y1

        vX(2) = x2
        vY(2) = y2


        'Πρόσθεσε.

        'Ορισμός
        'Είδος σχήματος.
        Dim aShapeType As CyrazoShapeType = CyrazoShapeType.Line_s

        BeforeAdd()
        'Πρόσθεσε ένα τύπο shape στό αρχείο.
        Add_ShapeLine = AddThisShape(vX, vY, vY2, Fill, sItemElements, iClr, iWidth, iStyle, iLayer, aShapeType, True)

        AfterAdd()

    End Function

    'Σχεδίαση σημείου.
    Function Add_ShapePoint(ByRef x1 As Single, ByRef y1 As Single) As Integer

        ' Defaults: no properties, colour, width, style and layer -1, zOrder 0.
        Return Add_ShapePoint(x1, y1, Nothing, -1, -1, -1, -1, 0)

    End Function
    Function Add_ShapePoint(ByRef x1 As Single, ByRef y1 As Single, ByRef vItemProperties As Object, ByRef iClr As Short, ByRef iWidth As Short, ByRef iPointStyle As Short, ByRef iLayer As Short, ByRef Fill_zOrder As Integer) As Integer

        'Ορισμός
        'Ευρετήριο πίνακα.
        SetIndex()
        'Ορισμός
        'Είναι ακυρωμένο.
        Add_ShapePoint = 0

        'Εάν δεν έχει αρχικοποιηθεί.
        If Not fStart Then Exit Function

        'Εάν η αρχικοποίησή του είναι απενεργοποιημένη.
        If Not Enabled Then Exit Function

        'Εάν δεν υπάρχει τρέχων# πίνακας.
        If avIndex = 0 Then Exit Function

        'Ορισμός
        Dim sItemElements() As String
        'Εάν είναι  τύπου String Array.
        If Not IsNothing(vItemProperties) Then
            If VarType(vItemProperties) = (VariantType.String Or VariantType.Array) Then

                'Κρατάει τα δεδομένα ενός σχήματος.
                'Τα δεδομένα ενός σχήματος.
                sItemElements = CType(vItemProperties, String())
            End If
        End If

        'Ορισμός
        'Το επίχρισμα
        Dim Fill As CyrazoFill_t
        Fill.zOrder = Fill_zOrder


        'Ορισμός
        'Είδος
        Dim nVersion As Short

        'Ορισμός
        '1o Βήμα
        'iLayer Definition. An
        '-1 then layer is iLayer
        'Ongoing iLayers are set automate 
        'here with no define.
        Call CheckColorEtc(iClr, iWidth, nVersion, iPointStyle, iLayer, avIndex)

        'Βήμα
        'Υπολογισμός των vertices
        'Καθορσμός
        'Κορυφές.
        Dim vX(1) As Single
        ' A point is a single vertex at index 1.
        Dim vY(1) As Single
        Dim vZ(1) As Single


        vX(1) = x1
        vY(1) = y1


        'Πρόσθεσε.

        'Ορισμός
        'Είδος σχήματος.
        Dim aShapeType As CyrazoShapeType = CyrazoShapeType.Point_s

        ' After CheckColorEtc, nVersion is overwritten with iPointStyle. The style slot of
        ' AddThisShape therefore gets the point style, not a version. CheckColorEtc also receives
        ' nVersion and iPointStyle in swapped places compared with the other shapes.
        BeforeAdd()

        'Ορισμός
        'Εικονίδιο σημείου.
        nVersion = iPointStyle

        'Πρόσθεσε ένα τύπο shape στό αρχείο.
        Add_ShapePoint = AddThisShape(vX, vY, vZ, Fill, sItemElements, iClr, iWidth, nVersion, iLayer, aShapeType, True)

        AfterAdd()

    End Function

    'Σχεδίαση πολύγραμμης.
    Function Add_ShapePolyLine(ByRef xV() As Single, ByRef yV() As Single, ByRef zV() As Single) As Integer

        ' Defaults: no properties, colour, width, style and layer -1, zOrder 0, polyline type.
        Return Add_ShapePolyLine(xV, yV, zV, Nothing, -1, -1, -1, -1, 0, CyrazoPolylineType.Polyline_pt)

    End Function

#End Region

End Class
