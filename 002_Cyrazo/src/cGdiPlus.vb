''' <summary>
''' Wraps the GDI+ flat API for two jobs: saving a PictureBox image to a file with the encoder
''' chosen by extension, and drawing anti-aliased lines and ellipses onto a device context.
''' Construction starts GDI+, keeps the startup token and enumerates the installed encoders. That
''' fills tGuids with each encoder's class id and colCodecs with extension patterns that map to an
''' index into tGuids. PictureBoxToFile looks up that index by extension and saves through the
''' matching class id, adding a quality parameter for JPEG. The drawing methods read the public
''' m_Width, m_Height and m_Backcolor fields, which callers set first, to skip off-screen shapes and
''' to paint a background pass before the colored pass. Failures are reported through the Error
''' event, with text from GdiErrorString.
''' </summary>
Public Class cGdiPlus
    ' /* GDI+ status constants */
    Public Enum GpStatus
        ''' <summary>
        ''' Zero means success, and every status check in this class compares against zero.
        ''' </summary>
        OK = 0
        GenericError = 1
        InvalidParameter = 2
        OutOfMemory = 3
        ObjectBusy = 4
        InsufficientBuffer = 5
        NotImplemented = 6
        Win32Error = 7
        WrongState = 8
        Aborted = 9
        FileNotFound = 10
        ValueOverflow = 11
        AccessDenied = 12
        UnknownImageFormat = 13
        FontFamilyNotFound = 14
        FontStyleNotFound = 15
        NotTrueTypeFont = 16
        UnsupportedGdiplusVersion = 17
        GdiplusNotInitialized = 18
        PropertyNotFound = 19
        PropertyNotSupported = 20
    End Enum

    ' /* GDI+ unit constants */
    Private Enum GpUnit
        ''' <summary>
        ''' Only UnitPixel is passed, so pen widths are in device pixels.
        ''' </summary>
        UnitWorld = 0
        UnitDisplay = 1
        UnitPixel = 2
        UnitPoint = 3
        UnitInch = 4
        UnitDocument = 5
        UnitMillimeter = 6
    End Enum

    ' /* GDI+ imaging constants */
    Public Enum ImageCodecFlags
        ''' <summary>
        ''' Bit flags that overlay the Flags field of ImageCodecInfo: the low group says what a
        ''' codec can do, the group from &amp;H10000 up says where it comes from.
        ''' </summary>
        ImageCodecFlagsEncoder = &H1
        ImageCodecFlagsDecoder = &H2
        ImageCodecFlagsSupportBitmap = &H4
        ImageCodecFlagsSupportVector = &H8
        ImageCodecFlagsSeekableEncode = &H10
        ImageCodecFlagsBlockingDecode = &H20

        ImageCodecFlagsBuiltin = &H10000
        ImageCodecFlagsSystem = &H20000
        ImageCodecFlagsUser = &H40000
    End Enum

    ' /* Encoder Parameter structure */
    Public Enum EncoderParameterValueType
        EncoderParameterValueTypeByte = 1
        EncoderParameterValueTypeASCII = 2
        EncoderParameterValueTypeShort = 3
        EncoderParameterValueTypeLong = 4
        EncoderParameterValueTypeRational = 5
        EncoderParameterValueTypeLongRange = 6
        EncoderParameterValueTypeUndefined = 7
        EncoderParameterValueTypeRationalRange = 8
    End Enum

    ''' <summary>
    ''' Mirrors one native encoder parameter: value holds the address of the data, not the data, so
    ''' what it points at must stay alive until the save call returns.
    ''' </summary>
    Private Structure EncoderParameter
        Dim GUID As CLSID
        Dim NumberOfValues As Integer
        Dim type As EncoderParameterValueType
        Dim value As Integer
    End Structure

    ''' <summary>
    ''' Holds exactly one parameter, which is all PictureBoxToFile sends, so count must be 1.
    ''' </summary>
    Private Structure EncoderParameters
        Dim count As Integer
        Dim Parameter As EncoderParameter
    End Structure
    ''' <summary>
    ''' Text form of the quality parameter GUID, converted to a CLSID by StringToGuid before use.
    ''' </summary>
    Public Const EncoderQuality = "{1D5BE4B5-FA4A-452D-9CDD-5DB35105E7EB}"

    ' /* Image codec info */
    Private Const C_ImageCodecInfoLength As Short = 76
    ''' <summary>
    ''' The native record is 76 bytes, the size in C_ImageCodecInfoLength: two 16-byte CLSIDs plus
    ''' eleven 4-byte fields. The pwsz members are addresses of wide strings, read with
    ''' StringFromPointerW.
    ''' </summary>
    Public Structure ImageCodecInfo
        Dim ClassID As CLSID
        Dim FormatID As CLSID
        Dim pwszCodecName As Integer
        Dim pwszDllName As Integer
        Dim pwszFormatDescription As Integer
        Dim pwszFilenameExtension As Integer
        Dim pwszMimeType As Integer
        Dim Flags As ImageCodecFlags
        Dim Version As Integer
        Dim SigCount As Integer
        Dim SigSize As Integer
        Dim SigPattern As Integer
        Dim SigMask As Integer
    End Structure

    ' /* GDI+ Quality Mode constants */
    Public Enum QualityMode
        QualityModeInvalid = -1
        QualityModeDefault = 0
        QualityModeLow = 1
        QualityModeHigh = 2
    End Enum

    ' /* GDI+ Compositing quality constants */
    Public Enum CompositingQuality
        ''' <summary>
        ''' The first four share values with QualityMode; GammaCorrected and AssumeLinear continue
        ''' the count as 3 and 4.
        ''' </summary>
        CompositingQualityInvalid = QualityMode.QualityModeInvalid
        CompositingQualityDefault = QualityMode.QualityModeDefault
        CompositingQualityHighSpeed = QualityMode.QualityModeLow
        CompositingQualityHighQuality = QualityMode.QualityModeHigh
        CompositingQualityGammaCorrected
        CompositingQualityAssumeLinear
    End Enum

    ' /* GDI+ Compositing Mode constants */
    Public Enum CompositingMode
        ''' <summary>
        ''' SourceOver is 0 and SourceCopy is 1.
        ''' </summary>
        CompositingModeSourceOver
        CompositingModeSourceCopy
    End Enum

    ' /* GDI+ Smoothing Mode constants */
    Public Enum SmoothingMode
        ''' <summary>
        ''' None and AntiAlias follow HighQuality, so they are 3 and 4; the drawing methods switch
        ''' between these two.
        ''' </summary>
        SmoothingModeInvalid = QualityMode.QualityModeInvalid
        SmoothingModeDefault = QualityMode.QualityModeDefault
        SmoothingModeHighSpeed = QualityMode.QualityModeLow
        SmoothingModeHighQuality = QualityMode.QualityModeHigh
        SmoothingModeNone
        SmoothingModeAntiAlias
    End Enum

    ' /* GDI+ API functions */
    Private Declare Function GdiplusShutdown Lib "GdiPlus" (ByVal lToken As Integer) As Integer
    Private Declare Function GdipGetImageEncoders Lib "GdiPlus" (ByVal numEncoders As Integer, ByVal Size As Integer, ByVal encoders As Integer) As Integer
    Private Declare Function GdipGetImageEncodersSize Lib "GdiPlus" (ByRef numEncoders As Integer, ByRef Size As Integer) As Integer
    Private Declare Function CLSIDFromString Lib "ole32" (ByVal ptrStr As Integer, ByVal ptrId As Integer) As Integer
    Private Declare Function lstrlenW Lib "kernel32" (ByVal psString As Integer) As Integer
    Private Declare Function GdipCreateBitmapFromHBITMAP Lib "GdiPlus" (ByVal hbm As Integer, ByVal hpal As Integer, ByRef bitmap As Integer) As Integer
    Private Declare Function GdipDisposeImage Lib "GdiPlus" (ByVal image As Integer) As Integer
    Private Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Integer
    ''' <summary>
    ''' Two overloads of one entry point: this one passes a filled EncoderParameters by reference,
    ''' and the next passes 0 when the save needs no parameters.
    ''' </summary>
    Private Declare Function GdipSaveImageToFile Lib "GdiPlus" (ByVal image As Integer, ByVal filename As Integer, ByRef clsidEncoder As CLSID, ByRef encoderParams As EncoderParameters) As Integer
    Private Declare Function GdipSaveImageToFile Lib "GdiPlus" (ByVal image As Integer, ByVal filename As Integer, ByRef clsidEncoder As CLSID, ByVal encoderParams As Integer) As Integer
    Public Event [Error](ByVal lGdiError As Integer, ByVal sErrorDesc As String)
    ''' <summary>
    ''' Token from GdiplusStartup; it is nonzero only after a successful start and is needed to shut
    ''' GDI+ down.
    ''' </summary>
    Dim m_lToken As Integer
    ''' <summary>
    ''' Encoder class ids, in the order GDI+ listed the encoders.
    ''' </summary>
    Dim tGuids() As CLSID
    ''' <summary>
    ''' Maps each extension pattern such as "*.PNG" to an index into tGuids; rebuilt on each
    ''' enumeration.
    ''' </summary>
    Dim colCodecs As Collection
    Dim m_lNumCodecs As Integer
    ''' <summary>
    ''' m_Backcolor is painted under every shape, and m_Width and m_Height bound the area the
    ''' drawing methods treat as visible.
    ''' </summary>
    Public m_Backcolor As Integer
    Public m_Width As Integer
    Public m_Height As Integer
    Private m_hDC As Integer


    Private Declare Function GdiplusStartup Lib "gdiplus" (ByRef token As Integer, ByRef inputbuf As GDIPlusStartupInput, Optional ByVal outputbuf As Integer = 0) As GpStatus
    Private Declare Function GdipCreateFromHDC Lib "gdiplus" (ByVal hdc As Integer, ByRef graphics As Integer) As GpStatus
    Private Declare Function GdipSetSmoothingMode Lib "gdiplus" (ByVal graphics As Integer, ByVal SmoothingMd As SmoothingMode) As GpStatus
    Private Declare Function GdipCreatePen1 Lib "gdiplus" (ByVal color As Integer, ByVal Width As Single, ByVal unit As GpUnit, ByRef pen As Integer) As GpStatus
    Private Declare Function GdipDrawLineI Lib "gdiplus" (ByVal graphics As Integer, ByVal pen As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As GpStatus
    Private Declare Function GdipDeletePen Lib "gdiplus" (ByVal pen As Integer) As GpStatus
    Private Declare Function GdipDeleteGraphics Lib "gdiplus" (ByVal graphics As Integer) As GpStatus
    Private Declare Function GdipDrawLine Lib "gdiplus" (ByVal Graphics As Integer, ByVal pen As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single) As GpStatus
    Private Declare Function GdipDrawEllipseI Lib "GdiPlus.dll" (ByVal mGraphics As Integer, ByVal mPen As Integer, ByVal mX As Integer, ByVal mY As Integer, ByVal mWidth As Integer, ByVal mHeight As Integer) As Integer

    Private Declare Function GdipDrawEllipse Lib "gdiplus.dll" (ByVal graphics As Integer, ByVal Pen As Integer, ByVal X As Single, ByVal Y As Single, ByVal Width As Single, ByVal Height As Single) As GpStatus
    ''' <summary>
    ''' Version must be 1; the other fields left at zero mean no debug callback, and neither the
    ''' background thread nor external codecs are suppressed.
    ''' </summary>
    Public Structure GDIPlusStartupInput
        Dim GdiPlusVersion As Integer
        Dim DebugEventCallback As Integer
        Dim SuppressBackgroundThread As Integer
        Dim SuppressExternalCodecs As Integer
    End Structure

    ''' <summary>
    ''' Starts GDI+ and builds the encoder tables only if that succeeds. If startup fails colCodecs
    ''' stays Nothing, so ExtensionExists returns -1 and PictureBoxToFile saves nothing.
    ''' </summary>
    Private Sub Class_Initialize_Renamed()
        '/* initialize GDI+ */
        Dim tGDI As GDIPlusStartupInput
        Dim lReturn As Integer

        tGDI.GdiPlusVersion = 1
        lReturn = GdiplusStartup(m_lToken, tGDI)

        If Not lReturn = 0 Then
            RaiseEvent [Error](lReturn, GdiErrorString(lReturn))
        Else
            ' /* created ok, enumerate encoders */
            EnumEncoders()
        End If

    End Sub
    ''' <summary>
    ''' Runs the startup so the object is ready as soon as it is constructed.
    ''' </summary>
    Public Sub New()

        Class_Initialize_Renamed()
    End Sub


    ''' <summary>
    ''' Shuts down only when a token was obtained at startup.
    ''' </summary>
    Private Sub Class_Terminate_Renamed()

        ' /* shutdown GDI+ */
        If m_lToken Then
            GdiplusShutdown(m_lToken)
        End If
    End Sub
    ''' <summary>
    ''' Stores a device context handle; the drawing methods take their own hDC argument instead of
    ''' reading this one.
    ''' </summary>
    Public Property hDC() As Integer
        Get
            hDC = m_hDC
        End Get
        Set(ByVal Value As Integer)
            m_hDC = Value
        End Set
    End Property


    ''' <summary>
    ''' Two-step query: GDI+ first reports the encoder count and the total byte size, then fills a
    ''' byte buffer of that size. The leading count * 76 bytes are copied into typed ImageCodecInfo
    ''' records; for example, 5 encoders copy 5 * 76 = 380 bytes.
    ''' </summary>
    Private Function EnumEncoders() As Integer
        Dim lGdipStatus As Integer
        Dim lNumEncoders As Integer
        Dim lSize As Integer

        ' /* Checks the size of the buffer we're going to create to put the encoder
        'information in. */
        lGdipStatus = GdipGetImageEncodersSize(lNumEncoders, lSize)

        ' /* an error condition? */
        If lGdipStatus = 0 Then
            Dim tEncoders(0 To lNumEncoders - 1) As ImageCodecInfo
            Dim baBuffer() As Byte

            ' /* ReDim baBuffer to be the right size we found earlier. */
            ReDim baBuffer(0 To lSize - 1)

            ' /* Get the Image encoders info. */
            lGdipStatus = GdipGetImageEncoders(lNumEncoders, lSize, VarPtr(baBuffer, 0))

            ' /* an error condition? */
            If lGdipStatus = 0 Then
                '/* Byte copy the ImageCodecInfo into the array of encoders so that we
                ' can use it. */
                CopyMemory(avVarPtr(tEncoders(0)), VarPtr(baBuffer, 0), lNumEncoders * C_ImageCodecInfoLength)

                ' tGuids and colCodecs are replaced together, so indices stored in the collection
                ' refer to the current tGuids.
                ReDim tGuids(0 To lNumEncoders - 1)

                m_lNumCodecs = lNumEncoders
                colCodecs = Nothing
                colCodecs = New Collection

                ' Walks from the last encoder down to 0, splitting each encoder's extension list
                ' such as "*.BMP;*.DIB" and keying every pattern to that encoder's index.
                lNumEncoders = lNumEncoders - 1

                Do While lNumEncoders >= 0
                    tGuids(lNumEncoders) = tEncoders(lNumEncoders).ClassID
                    ParseOnChar(StringFromPointerW(tEncoders(lNumEncoders).pwszFilenameExtension), ";", lNumEncoders)

                    lNumEncoders = lNumEncoders - 1
                Loop

            Else
                RaiseEvent [Error](lGdipStatus, GdiErrorString(lGdipStatus))
            End If

        Else
            RaiseEvent [Error](lGdipStatus, GdiErrorString(lGdipStatus))
        End If
    End Function

    ''' <summary>
    ''' Splits sIn at each sChar and adds every piece to colCodecs as a key, with lGuidIndex as its
    ''' item. Trace with "*.JPG;*.JPEG": lPos is 6, so Mid(1, 5) gives "*.JPG" and lLastPos becomes
    ''' 7. The next search finds nothing, and the trimmed tail "*.JPEG" is added. Only the tail is
    ''' trimmed, so spaces around inner pieces stay in their keys. Collection.Add raises an error if
    ''' a key is already present.
    ''' </summary>
    Private Sub ParseOnChar(ByRef sIn As String, ByRef sChar As String, ByVal lGuidIndex As Integer)

        Dim lPos As Integer
        Dim lLastPos As Integer
        Dim sKey As String

        ' /* Search for the first char */
        lPos = modUpgradeFunctions.InStr(sIn, sChar)
        lLastPos = 1

        Do While lPos

            ' /* Strip out the keyname. */
            sKey = Mid$(sIn, lLastPos, lPos - lLastPos)

            ' /* Add to the collection. */
            colCodecs.Add(lGuidIndex, sKey)

            ' /* Move on to the next one. */
            lLastPos = lPos + 1
            lPos = modUpgradeFunctions.InStr(lLastPos, sIn, sChar)
        Loop

        ' /* Get the remaining string and add it if it contains
        'characters... */
        sKey = Trim$(Mid$(sIn, lLastPos))
        ' LenB is nonzero only when the trimmed tail has characters, so a trailing separator adds
        ' no empty key.
        If LenB(sKey) Then
            ' /* Add to the collection. */
            colCodecs.Add(lGuidIndex, sKey)
        End If

    End Sub

    ''' <summary>
    ''' Returns the tGuids index for a pattern, or -1. Collection.Item raises an error for a missing
    ''' key, which jumps to NotFound before the assignment, so the -1 set first remains.
    ''' </summary>
    Private Function ExtensionExists(ByRef sKey As String) As Integer
        On Error GoTo NotFound

        ExtensionExists = -1
        If Not colCodecs Is Nothing Then ExtensionExists = colCodecs.Item(sKey)

NotFound:

    End Function

    ''' <summary>
    ''' Passes the address of the braced GUID string and the address of the return value to
    ''' CLSIDFromString, which parses the text into the CLSID fields.
    ''' </summary>
    Private Function StringToGuid(ByRef sGuid As String) As CLSID
        CLSIDFromString(StrPtr(sGuid), avVarPtr(StringToGuid))
    End Function

    ''' <summary>
    ''' Saves Pic.Image to sFileName with the encoder for sExtension, or for the file's own
    ''' extension when sExtension is Nothing. The image is copied into a new Bitmap, turned into a
    ''' GDI HBITMAP and wrapped as a GDI+ bitmap for the save. Returns True (-1) only when the save
    ''' succeeds. An unknown extension returns 0 without raising Error, while GDI+ failures return 0
    ''' and raise it.
    ''' </summary>
    Public Function PictureBoxToFile(ByVal Pic As System.Windows.Forms.PictureBox, ByRef sFileName As String, ByVal sExtension As String, Optional ByRef lQuality As Integer = 85) As Integer
        Dim lGDIPImage As Integer
        Dim lGDIpBitmap As Integer
        Dim lReturn As Integer
        Dim tEncoderParms As EncoderParameters
        Dim lEncoderValue As Integer
        Dim lIndex As Integer


        If sExtension = Nothing Then sExtension = GetExtension(sFileName)

        ' /* find the encoder clsid for the extension specified. */
        lIndex = ExtensionExists("*." & sExtension)

        ' Keys are patterns as GDI+ lists them, so "png" is looked up as "*.png"; Collection keys
        ' compare without regard to case, so this matches "*.PNG".
        If lIndex > -1 Then

            ' /* create a GDI+ image object from the hbitmap figure */
            Dim bmp As Bitmap = New Bitmap(Pic.Image)
            ' GetHbitmap creates a GDI object that must be released with DeleteObject, which
            ' happens after the save.
            Dim hBmp As IntPtr = bmp.GetHbitmap()
            lReturn = GdipCreateBitmapFromHBITMAP(CInt(hBmp), 0, lGDIpBitmap)

            ' /* no error condition? */
            If lReturn = 0 Then

                ' /* if this is a JPEG, then set the encoder parameters
                '   so that we can force a quality level..., otherwise this is just
                '   a simple save. */

                If (LibMath.Asc(sExtension) And &HFFFFFFDF) = 74 Then

                    ' Reached when the first character, with its lower-case bit cleared by And
                    ' &HFFFFFFDF, equals 74 ("J"), so "jpg" and "JPEG" both take this path.
                    ' lEncoderValue is a local whose address goes into the parameter, so it stays
                    ' valid through the save call below.
                    lEncoderValue = lQuality

                    ' One parameter of type Long with one value: the quality GUID names it, and
                    ' value points at lEncoderValue, which holds lQuality (85 by default).
                    tEncoderParms.count = 1
                    tEncoderParms.Parameter.GUID = StringToGuid(EncoderQuality)
                    tEncoderParms.Parameter.NumberOfValues = 1
                    tEncoderParms.Parameter.type = EncoderParameterValueType.EncoderParameterValueTypeLong
                    tEncoderParms.Parameter.value = VarPtr(lEncoderValue)

                    lReturn = GdipSaveImageToFile(lGDIpBitmap, StrPtr(sFileName), tGuids(lIndex), tEncoderParms)
                Else
                    ' Other formats pass 0 for the parameter list, through the overload that takes
                    ' an Integer.
                    lReturn = GdipSaveImageToFile(lGDIpBitmap, StrPtr(sFileName), tGuids(lIndex), 0)
                End If

                ' /* no error condition? */
                If lReturn = 0 Then

                    ' True converts to -1 in this Integer result.
                    PictureBoxToFile = True
                Else

                    RaiseEvent [Error](lReturn, GdiErrorString(lReturn))
                End If
            Else
                RaiseEvent [Error](lReturn, GdiErrorString(lReturn))
            End If
            ' Cleanup runs whether or not the save worked: the GDI+ bitmap first, then the
            ' HBITMAP, then the managed copy.
            If Not lGDIpBitmap = 0 Then GdipDisposeImage(lGDIpBitmap)
            DeleteObject(hBmp)
            bmp.Dispose()
        End If


    End Function

    ''' <summary>
    ''' Finds the last "." by repeated InStr, then returns the text after it unless a "\" follows,
    ''' which means the dot belongs to a folder name. For "C:\a.b\pic.png" the result is "png". For
    ''' "C:\a.b\pic" a backslash follows the last dot, so the result is Nothing. With no dot at all
    ''' lLastPos stays 0, which also returns Nothing.
    ''' </summary>
    Private Function GetExtension(ByRef sFile As String) As String
        Dim lPos As Integer
        Dim lLastPos As Integer

        Do
            lLastPos = lPos
            lPos = modUpgradeFunctions.InStr(lPos + 1, sFile, ".")
        Loop Until lPos = 0

        ' /* we have the last pos, if zero, there's no extension, otherwise, get out the extension.
        ' ...provided it's not a "." in a directory... */
        If lLastPos Then
            If modUpgradeFunctions.InStr(lLastPos + 1, sFile, "\") = 0 Then
                GetExtension = Mid$(sFile, lLastPos + 1)
            End If
        End If

    End Function

    ''' <summary>
    ''' Copies a null-terminated UTF-16 string from native memory. lstrlenW gives the length in
    ''' characters, a string of that many spaces is allocated, and lLen * 2 bytes are copied over
    ''' its buffer. A zero pointer returns Nothing.
    ''' </summary>
    Private Function StringFromPointerW(ByVal lPointer As Integer) As String
        Dim lLen As Integer

        If lPointer Then
            lLen = lstrlenW(lPointer)
            StringFromPointerW = Space$(lLen)
            CopyMemory(StrPtr(StringFromPointerW), lPointer, lLen * 2)
        End If
    End Function

    ''' <summary>
    ''' Maps a status to display text. 0 (OK) has no case of its own and falls to "Unknown GDI+
    ''' Error", as does any value above 20.
    ''' </summary>
    Public Function GdiErrorString(ByVal lError As GpStatus) As String
        Dim sMsg As String
        Select Case lError
            Case GpStatus.GenericError
                sMsg = "Generic Error"
            Case GpStatus.InvalidParameter
                sMsg = "Invalid Parameter"
            Case GpStatus.OutOfMemory
                sMsg = "Out Of Memory"
            Case GpStatus.ObjectBusy
                sMsg = "Object Busy"
            Case GpStatus.InsufficientBuffer
                sMsg = "Insufficient Buffer"
            Case GpStatus.NotImplemented
                sMsg = "Not Implemented"
            Case GpStatus.Win32Error
                sMsg = "Win32 Error"
            Case GpStatus.WrongState
                sMsg = "Wrong State"
            Case GpStatus.Aborted
                sMsg = "Aborted"
            Case GpStatus.FileNotFound
                sMsg = "File Not Found"
            Case GpStatus.ValueOverflow
                sMsg = "Value Overflow"
            Case GpStatus.AccessDenied
                sMsg = "Access Denied"
            Case GpStatus.UnknownImageFormat
                sMsg = "Unknown Image Format"
            Case GpStatus.FontFamilyNotFound
                sMsg = "FontFamily Not Found"
            Case GpStatus.FontStyleNotFound
                sMsg = "FontStyle Not Found"
            Case GpStatus.NotTrueTypeFont
                sMsg = "Not TrueType Font"
            Case GpStatus.UnsupportedGdiplusVersion
                sMsg = "Unsupported Gdiplus Version"
            Case GpStatus.GdiplusNotInitialized
                sMsg = "Gdiplus Not Initialized"
            Case GpStatus.PropertyNotFound
                sMsg = "Property Not Found"
            Case GpStatus.PropertyNotSupported
                sMsg = "Property Not Supported"
            Case Else
                sMsg = "Unknown GDI+ Error"
        End Select
        GdiErrorString = sMsg
    End Function


    ''' <summary>
    ''' Byte order blue, green, red, alpha: the in-memory layout of a 32-bit ARGB value on
    ''' little-endian Windows.
    ''' </summary>
    Private Structure COLORBYTES
        Dim BlueByte As Byte
        Dim GreenByte As Byte
        Dim RedByte As Byte
        Dim AlphaByte As Byte
    End Structure
    Private Structure COLORLONG
        Dim longval As Integer
    End Structure

    ''' <summary>
    ''' Draws a line in two passes on a fresh Graphics for hDC: first in m_Backcolor at full opacity
    ''' to wipe what lies under it, then in RGBColor on top. When RGBColor equals m_Backcolor only
    ''' the wipe pass runs, without anti-aliasing, which erases an earlier line. A selected line
    ''' (fIsSel) uses alpha 100 of 255. Returns 1 when drawn and 0 when skipped or on failure.
    ''' </summary>
    Public Function DrawGDIPlusLine(ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal RGBColor As Integer, ByVal lPixWidth As Integer, ByVal fIsSel As Boolean) As Integer
        Dim hLinePen As Integer
        Dim hLinePen2 As Integer
        Dim hGraphics As Integer
        Dim redvalue As Byte
        Dim greenvalue As Byte
        Dim bluevalue As Byte
        Dim zeroByte As Byte

        On Error GoTo Error_Renamed
        ' Skips only when both endpoints lie beyond the same edge. With m_Width 400, x1 450 and x2
        ' 500 exit, while x1 -10 and x2 50 still draw.
        If x1 < 0 And x2 < 0 Then Exit Function
        If y1 < 0 And y2 < 0 Then Exit Function
        If x1 > m_Width And x2 > m_Width Then Exit Function
        If y1 > m_Height And y2 > m_Height Then Exit Function


        GdipCreateFromHDC(hDC, hGraphics)
        If Not hGraphics = 0 Then
            ' /*In case the color is set to blend with background no blank it out completely to eliminate flash */
            If Not RGBColor = m_Backcolor Then
                GdipSetSmoothingMode(hGraphics, SmoothingMode.SmoothingModeAntiAlias)
            Else
                GdipSetSmoothingMode(hGraphics, SmoothingMode.SmoothingModeNone)
            End If


            LongToBytes(RGBColor, redvalue, greenvalue, bluevalue, zeroByte)
            ' Opaque unless selected; drawing in the background color is opaque either way.
            If Not fIsSel Or RGBColor = m_Backcolor Then
                GdipCreatePen1(ColorARGB(255, redvalue, greenvalue, bluevalue), lPixWidth, GpUnit.UnitPixel, hLinePen)
            Else
                GdipCreatePen1(ColorARGB(100, redvalue, greenvalue, bluevalue), lPixWidth, GpUnit.UnitPixel, hLinePen)
            End If
            LongToBytes(m_Backcolor, redvalue, greenvalue, bluevalue, zeroByte)
            GdipCreatePen1(ColorARGB(255, redvalue, greenvalue, bluevalue), lPixWidth, GpUnit.UnitPixel, hLinePen2)

            GdipDrawLine(hGraphics, hLinePen2, x1, y1, x2, y2)
            If Not RGBColor = m_Backcolor Then
                GdipDrawLine(hGraphics, hLinePen, x1, y1, x2, y2)
            End If
            GdipDeletePen(hLinePen)
            GdipDeletePen(hLinePen2)
            DrawGDIPlusLine = 1


        End If
' Reached both after a normal draw and on any error, so a Graphics that was created is deleted.
Error_Renamed:

        If Not hGraphics = 0 Then
            GdipDeleteGraphics(hGraphics)
            hGraphics = 0
        End If

    End Function

    ''' <summary>
    ''' Same two-pass scheme as DrawGDIPlusLine, applied to the ellipse inside the box at (x1, y1)
    ''' that is lWidth by lHeight.
    ''' </summary>
    Public Function DrawGDIPlusEllipse(ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal lWidth As Integer, ByVal lHeight As Integer, ByVal RGBColor As Integer, ByVal lPixWidth As Integer, ByVal fIsSel As Boolean) As Integer
        Dim hLinePen As Integer
        Dim hLinePen2 As Integer
        Dim hGraphics As Integer
        Dim redvalue As Byte
        Dim greenvalue As Byte
        Dim bluevalue As Byte
        Dim zeroByte As Byte

        On Error GoTo Error_Renamed
        ' Skips only when both edges of the box, x1 and x1 + lWidth, are off the same side; for
        ' example, x1 -30 with lWidth 20 ends at -10 and exits.
        If x1 < 0 And (x1 + lWidth) < 0 Then Exit Function
        If y1 < 0 And (y1 + lHeight) < 0 Then Exit Function
        If x1 > m_Width And (x1 + lWidth) > m_Width Then Exit Function
        If y1 > m_Height And (y1 + lHeight) > m_Height Then Exit Function

        GdipCreateFromHDC(hDC, hGraphics)

        If Not hGraphics = 0 Then
            ' /*In case the color is set to blend with background no blank it out completely to eliminate flash */
            If Not RGBColor = m_Backcolor Then
                GdipSetSmoothingMode(hGraphics, SmoothingMode.SmoothingModeAntiAlias)
            Else
                GdipSetSmoothingMode(hGraphics, SmoothingMode.SmoothingModeNone)
            End If

            LongToBytes(RGBColor, redvalue, greenvalue, bluevalue, zeroByte)
            If Not fIsSel Or RGBColor = m_Backcolor Then
                GdipCreatePen1(ColorARGB(255, redvalue, greenvalue, bluevalue), lPixWidth, GpUnit.UnitPixel, hLinePen)
            Else
                GdipCreatePen1(ColorARGB(100, redvalue, greenvalue, bluevalue), lPixWidth, GpUnit.UnitPixel, hLinePen)
            End If
            LongToBytes(m_Backcolor, redvalue, greenvalue, bluevalue, zeroByte)
            GdipCreatePen1(ColorARGB(255, redvalue, greenvalue, bluevalue), lPixWidth, GpUnit.UnitPixel, hLinePen2)

            ' Integer coordinates widen to Single for the floating-point form of the call.
            GdipDrawEllipse(hGraphics, hLinePen2, x1, y1, lWidth, lHeight)

            If Not RGBColor = m_Backcolor Then
                GdipDrawEllipse(hGraphics, hLinePen, x1, y1, lWidth, lHeight)
            End If

            GdipDeletePen(hLinePen)
            GdipDeletePen(hLinePen2)
            DrawGDIPlusEllipse = 1

        End If
Error_Renamed:

        If Not hGraphics = 0 Then
            GdipDeleteGraphics(hGraphics)
            hGraphics = 0
        End If

    End Function

    ''' <summary>
    ''' Packs four channels into one 32-bit GDI+ color. BytesToLong writes blue, green, red and
    ''' alpha into bytes 0 to 3, so alpha 255 with red &amp;H12, green &amp;H34 and blue &amp;H56
    ''' gives &amp;HFF123456, which is negative as an Integer.
    ''' </summary>
    Private Function ColorARGB(ByVal Alpha As Byte, ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte) As Integer

        Dim tBytes As COLORBYTES
        Dim tLong As COLORLONG

        tBytes.AlphaByte = Alpha
        tBytes.RedByte = red
        tBytes.GreenByte = green
        tBytes.BlueByte = blue
        BytesToLong(tBytes.BlueByte, tBytes.GreenByte, tBytes.RedByte, tBytes.AlphaByte, tLong.longval)
        ColorARGB = tLong.longval
    End Function

    ''' <summary>
    ''' Copies each byte to the next address of myLong, a1 lowest; the packed value comes back
    ''' through myLong.
    ''' </summary>
    Public Function BytesToLong(ByRef a1 As Byte, ByRef b1 As Byte, ByRef c1 As Byte, ByRef d1 As Byte, ByRef myLong As Integer) As Object
        CopyMemory(VarPtr(myLong), VarPtr(a1), 1)
        CopyMemory(VarPtr(myLong) + 1, VarPtr(b1), 1)
        CopyMemory(VarPtr(myLong) + 2, VarPtr(c1), 1)
        CopyMemory(VarPtr(myLong) + 3, VarPtr(d1), 1)
    End Function


    ''' <summary>
    ''' Two overloads of one export, typed for the two structures whose addresses are handed to
    ''' native calls in this class.
    ''' </summary>
    Private Declare Function avVarPtr Lib "avaxgrph" Alias "avVarPtr" (ByRef pVar As ImageCodecInfo) As Integer
    Private Declare Function avVarPtr Lib "avaxgrph" Alias "avVarPtr" (ByRef pVar As CLSID) As Integer


    ''' <summary>
    ''' 16-byte GUID layout of 4 + 2 + 2 bytes plus eight single bytes. Separate fields keep the
    ''' record free of array references, so it can be copied byte for byte.
    ''' </summary>
    Public Structure CLSID

        Dim Data1 As Integer
        Dim Data2 As Short
        Dim Data3 As Short
        Dim Data4_0 As Byte
        Dim Data4_1 As Byte
        Dim Data4_2 As Byte
        Dim Data4_3 As Byte
        Dim Data4_4 As Byte
        Dim Data4_5 As Byte
        Dim Data4_6 As Byte
        Dim Data4_7 As Byte

    End Structure

End Class
