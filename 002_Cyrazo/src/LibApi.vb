''' <summary>
''' Declares the native entry points the program calls in two private libraries, avlib32.dll and
''' avaxgrph.dll, and in the Windows system DLLs, together with the structures, enums and constants
''' those calls need. A handful of wrappers sit on top: for example ChangeSysColor, TranslateColor,
''' CreateGUID, pDrawText, pTextOut, CreateDIBSectionBitmap and SavehDCPicture fill the native
''' structures or buffers, make one call and convert the result. Most handles and addresses are
''' typed Integer, so these declarations match only a 32-bit process. Declare statements without an
''' Ansi or Unicode keyword marshal String as ANSI, which is why most text APIs are bound to their
''' "A" entry points. The two scale-mode properties are plain module-level state that any caller can
''' read or overwrite.
''' </summary>
Public Module LibApi
    Private hBmp As Integer
    ''' <summary>
    ''' Backing store for PicObjectScaleMode. As a module field it is a single value shared by the
    ''' whole program, not one per picture object.
    ''' </summary>
    Private m_PicObjectScaleMode As Integer
    ''' <summary>
    ''' Backing store for PicObjectParentScaleMode, shared program-wide in the same way as
    ''' m_PicObjectScaleMode.
    ''' </summary>
    Private m_PicObjectParentScaleMode As Integer

    ''' <summary>
    ''' Both arguments are raw addresses passed by value. The caller must keep the memory they point
    ''' at allocated and pinned until the call returns.
    ''' </summary>
    Public Declare Sub AppendStrC Lib "avlib32.dll" (ByVal vStrPtr As IntPtr, ByVal vStrPtrRes As IntPtr)
    ''' <summary>
    ''' The Cs pair works on a Single and the Cd pair on a Double. The native side reads or writes
    ''' the raw bytes at vptr, and the managed number travels by reference so the result lands
    ''' directly in the caller's variable.
    ''' </summary>
    Public Declare Sub CsMBFtoIEEE Lib "avlib32.dll" (ByVal vptr As IntPtr, ByRef dest1 As Single)
    Public Declare Sub CsIEEEtoMBF Lib "avlib32.dll" (ByRef scr1 As Single, ByVal vptr As IntPtr)
    Public Declare Sub CdMBFtoIEEE Lib "avlib32.dll" (ByVal vptr As IntPtr, ByRef dest1 As Double)
    Public Declare Sub CdIEEEtoMBF Lib "avlib32.dll" (ByRef scr1 As Double, ByVal vptr As IntPtr)
    ''' <summary>
    ''' The get/set byte helpers pass the number by reference. Two of them (the Single versions)
    ''' force BSTR marshaling of the string, while the Short and Double versions use the default
    ''' Declare string marshaling, so their strings reach the native side as ANSI text.
    ''' </summary>
    Public Declare Sub getDblBytesC Lib "avlib32.dll" (ByRef a As Double, ByVal s As String)
    ''' <summary>
    ''' With ByRef and a BSTR marshaling attribute, whatever the native code puts into s is copied
    ''' back into the caller's String after the call.
    ''' </summary>
    Public Declare Sub getSngBytesC Lib "avlib32.dll" (ByRef a As Single, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByRef s As String)
    Public Declare Sub getIntBytesC Lib "avlib32.dll" (ByRef a As Short, ByVal s As String)
    Public Declare Sub setDblBytesC Lib "avlib32.dll" (ByVal s As String, ByRef a As Double)
    Public Declare Sub setSngBytesC Lib "avlib32.dll" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByVal s As String, ByRef a As Single)
    Public Declare Sub setIntBytesC Lib "avlib32.dll" (ByVal s As String, ByRef a As Short)
    ''' <summary>
    ''' These three entry points take the text ByRef as a BSTR, so the native code can rewrite the
    ''' string in place and the caller sees the changed value afterwards.
    ''' </summary>
    Public Declare Sub CWinGreek Lib "avlib32.dll" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByRef h As String)
    Public Declare Sub CDosGreek Lib "avlib32.dll" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByRef h As String)
    ''' <summary>
    ''' Only h is ByRef. The two set strings are passed by value as BSTRs and are inputs only.
    ''' </summary>
    Public Declare Sub allagichaplus Lib "avlib32.dll" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByRef h As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByVal apoSet As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.BStr)> ByVal seSet As String)
    ''' <summary>
    ''' The one avlib32 entry point here that returns a value, a Short. The string and character
    ''' arguments use the default ANSI marshaling.
    ''' </summary>
    Public Declare Function TrimChar Lib "avlib32.dll" (ByVal h As String, ByVal ch As String) As Short
    ''' <summary>
    ''' From here on, the avlib32 routines take every argument ByRef, including the Integer
    ''' addresses named vptr. The native code receives the address of each variable and may write
    ''' back into any of them, so pass variables, not expressions, when a result is expected.
    ''' </summary>
    Public Declare Sub HasValueC Lib "avlib32.dll" (ByRef Pos As Short, ByRef iBytes As Short, ByRef vptr As Integer, ByRef iVal As Short)
    ''' <summary>
    ''' The Word and Byte get/put pairs share one signature: an address, a position and a Short
    ''' value. All three are passed by reference.
    ''' </summary>
    Public Declare Sub WordGetMidArrC Lib "avlib32.dll" (ByRef vptr As Integer, ByRef pos1 As Integer, ByRef iWord As Short)
    Public Declare Sub WordPutMidArrC Lib "avlib32.dll" (ByRef vptr As Integer, ByRef pos1 As Integer, ByRef iWord As Short)
    Public Declare Sub ByteGetMidArrC Lib "avlib32.dll" (ByRef vptr As Integer, ByRef pos1 As Integer, ByRef iByte As Short)
    Public Declare Sub BytePutMidArrC Lib "avlib32.dll" (ByRef vptr As Integer, ByRef pos1 As Integer, ByRef iByte As Short)
    Public Declare Sub FilCharC Lib "avlib32.dll" (ByRef iBytes As Short, ByRef iStart As Short, ByRef vptr As Integer, ByRef iChar As Short)
    Public Declare Sub InstrC Lib "avlib32.dll" (ByRef iStart As Short, ByRef vptr1 As Integer, ByRef i1 As Short, ByRef vptr2 As Integer, ByRef i2 As Short)
    ''' <summary>
    ''' Every argument here is a Single passed by reference, including the ones named like
    ''' addresses, so a caller must hold those values in Single variables.
    ''' </summary>
    Public Declare Sub InstrRecC Lib "avlib32.dll" (ByRef lStartOffset As Single, ByRef vptr1 As Single, ByRef ArrLen As Single, ByRef vptr2 As Single, ByRef reclen As Single, ByRef lAnsRec As Single)
    Public Declare Sub ResetDrawPosC Lib "avlib32.dll" (ByRef vptr As Integer, ByRef Pos As Integer, ByRef iByte As Short)
    Public Declare Sub AsmSxdVal Lib "avlib32.dll" (ByRef cn As Short, ByRef enblpos As Short, ByRef zpos As Short, ByRef selcpos As Short, ByRef kindpos As Short, ByRef LayerPos As Short, ByRef ColorPos As Short, ByRef PaxPos As Short, ByRef StylePos As Short)
    Public Declare Sub AscGetDrawValsC Lib "avlib32.dll" (ByRef BakRnd As Short, ByRef vptr As Integer, ByRef kindpos As Short, ByRef kindline As Short, ByRef DrawLay As Short, ByRef DrawClr As Short, ByRef DrawPax As Short, ByRef DrawStyle As Short, ByRef DrawHandle As Integer)
    Public Declare Sub FindStartEndContC Lib "avlib32.dll" (ByRef vptr As Integer, ByRef zompos As Short, ByRef one As Short, ByRef ap1 As Integer, ByRef ap1end As Integer)

    ''' <summary>
    ''' The two translation routines take only a count and an address. The data they work on lives
    ''' at vptr, so the buffer must cover at least what the count describes.
    ''' </summary>
    Public Declare Sub CTransIEEE Lib "avlib32.dll" (ByRef nowlns As Short, ByRef vptr As Integer)
    Public Declare Sub CTransMBF Lib "avlib32.dll" (ByRef nowlns As Short, ByRef vptr As Integer)

    ''' <summary>
    ''' As with the other avlib32 routines, each Short and Integer is passed by reference. Output
    ''' values come back through the caller's own variables rather than through a return value.
    ''' </summary>
    Public Declare Sub DrawFastInstrC Lib "avlib32.dll" (ByRef ignch As Short, ByRef apo As Short, ByRef vptrKeim As Integer, ByRef vCount As Short, ByRef vptrFind As Integer, ByRef lefnd As Short, ByRef drawle1 As Short)
    Public Declare Sub RefreshZoomC Lib "avlib32.dll" (ByRef cnt As Short, ByRef iw As Short, ByRef refr As Short, ByRef clip0 As Short, ByRef epos As Short, ByRef ap1 As Short, ByRef apend As Short, ByRef vptr As Integer, ByRef clpzm As Short, ByRef Start As Short, ByRef endh1 As Short, ByRef vptrStr As Integer)
    ''' <summary>
    ''' These arithmetic helpers return nothing. Any result the native side produces can only appear
    ''' in one of the ByRef arguments.
    ''' </summary>
    Public Declare Sub IncInteger Lib "avlib32.dll" (ByRef a As Short, ByRef b As Short)
    Public Declare Sub AddInteger Lib "avlib32.dll" (ByRef a As Short, ByRef b As Short, ByRef c As Short)
    Public Declare Sub AddLong Lib "avlib32.dll" (ByRef a As Integer, ByRef b As Integer, ByRef c As Integer)
    Public Declare Sub FindStrRecordC Lib "avlib32.dll" (ByRef vptrStr As Integer, ByRef maxre As Short, ByRef nowi As Short, ByRef vCount As Short, ByRef okap As Short)
    Public Declare Sub FindStartEndContSelectC Lib "avlib32.dll" (ByRef nowi As Short, ByRef ap1 As Short, ByRef ap1end As Short, ByRef vptr As Integer, ByRef maxre As Short, ByRef vptrStr As Integer)
    ''' <summary>
    ''' Addresses are again held in 32-bit Integer variables passed by reference, so each vptr must
    ''' already contain a valid address in the process.
    ''' </summary>
    Public Declare Sub GetBlocksParamC Lib "avlib32.dll" (ByRef vptr1 As Integer, ByRef fbts As Short, ByRef vptrblkfl As Integer, ByRef iBLKlen As Short, ByRef vptrtransB1 As Integer, ByRef BLKdim3 As Short, ByRef BLKtrans As Short)
    Public Declare Sub MakeSelectStrC Lib "avlib32.dll" (ByRef selecton As Short, ByRef clippos As Short, ByRef selpos As Short, ByRef nowi As Short, ByRef vptr1 As Integer, ByRef vptrSelStr As Integer, ByRef maxre As Short, ByRef vptr2 As Integer, ByRef seladd As Short, ByRef bncnrt As Short)
    Public Declare Sub HexRtfDataC Lib "avlib32.dll" (ByRef vptrS As Integer, ByRef vptrD As Integer, ByRef lbytes As Integer)
    ''' <summary>
    ''' The three text-vector entry points differ in how the text is passed: an IntPtr address plus
    ''' a length, an Integer address plus a length, or a String marshaled as ANSI with an explicit
    ''' code-page argument.
    ''' </summary>
    Public Declare Function grCreateTextVectorsW Lib "avaxgrph.dll" (ByVal X As Integer, ByVal Y As Integer, ByVal sTextAddr As IntPtr, ByVal sTextLen As Integer, ByVal sFontName As String, ByVal TextHeight As Integer, ByVal SpaceAdjust As Single, ByVal lFontWeight As Integer, ByVal FontItalic As Integer, ByVal Quality As Integer) As Integer
    Public Declare Function grCreateTextVectorsWX Lib "avaxgrph.dll" (ByVal X As Integer, ByVal Y As Integer, ByVal sTextAddr As Integer, ByVal sTextLen As Integer, ByVal sFontName As String, ByVal TextHeight As Integer, ByVal SpaceAdjust As Single, ByVal lFontWeight As Integer, ByVal FontItalic As Integer, ByVal FontUnderline As Integer, ByVal FontStrikethrough As Integer, ByVal quality As Integer) As Integer
    Public Declare Function grCreateTextVectors Lib "avaxgrph.dll" (ByVal X As Integer, ByVal Y As Integer, ByVal sText As String, ByVal sFontName As String, ByVal TextHeight As Integer, ByVal SpaceAdjust As Single, ByVal lFontWeight As Integer, ByVal FontItalic As Integer, ByVal Quality As Integer, ByVal uiCodepage As Integer) As Integer
    ''' <summary>
    ''' Takes only a destination address by value. The caller decides the buffer and must keep it
    ''' pinned while the native code writes to it.
    ''' </summary>
    Public Declare Sub grGetVectors Lib "avaxgrph.dll" (ByVal resAddr As IntPtr)

    ''' <summary>
    ''' Alias keeps the managed name distinct while binding to the real OLE32 export. ByRef pGuid
    ''' passes the address of the Integer given, and Address must point at a buffer that can take
    ''' max characters.
    ''' </summary>
    Public Declare Function StringFromGUID2_Alt Lib "OLE32.DLL" Alias "StringFromGUID2" (ByRef pGuid As Integer, ByVal Address As IntPtr, ByVal max As Integer) As Integer
    ''' <summary>
    ''' Takes the GUID buffer address by value, so the caller supplies a pointer to 16 writable
    ''' bytes. CreateGUID does this with VarPtr on a byte array.
    ''' </summary>
    Public Declare Function CoCreateGuid_Alt Lib "OLE32.DLL" Alias "CoCreateGuid" (ByVal pGuid As Integer) As Integer
    ''' <summary>
    ''' Private because it uses the private BITMAPINFO layout. The only caller here is
    ''' CreateDIBSectionBitmap.
    ''' </summary>
    Private Declare Function CreateDIBSection Lib "gdi32" (ByVal hDC As Integer, ByRef pBitmapInfo As BITMAPINFO, ByVal un As Integer, ByVal lplpVoid As Integer, ByVal handle As Integer, ByVal dw As Integer) As Integer

    ''' <summary>
    ''' Declared with an Integer string address instead of a String so that Declare's default ANSI
    ''' conversion is bypassed and the UTF-16 text reaches DrawTextW unchanged. pDrawText supplies
    ''' the address.
    ''' </summary>
    Private Declare Function DrawTextW Lib "user32" (ByVal hDC As Integer, ByVal lpStr As Integer, ByVal nCount As Integer, ByRef lpRect As Win.RECT, ByVal wFormat As Integer) As Integer
    'must add theStringPointer = StrPtr(myString) 
    Private Declare Function TextOutW Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal lpString As Integer, ByVal nCount As Integer) As Integer

    ''' <summary>
    ''' Two overloads of the same export. VB picks the IntPtr or the Integer version from the type
    ''' of the data argument, and both hand the same buffer address to SetMetaFileBitsEx.
    ''' </summary>
    Public Declare Function SetMetaFileBitsBuffer Lib "gdi32" Alias "SetMetaFileBitsEx" (ByVal nSize As Integer, ByVal lpData As IntPtr) As Integer
    Public Declare Function SetMetaFileBitsBuffer Lib "gdi32" Alias "SetMetaFileBitsEx" (ByVal nSize As Integer, ByVal lpData As Integer) As Integer
    ''' <summary>
    ''' The DEVMODE buffers are raw IntPtr addresses, so the caller allocates, sizes and frees them.
    ''' </summary>
    Public Declare Function DocumentProperties Lib "winspool.drv" Alias "DocumentPropertiesA" (ByVal hwnd As Integer, ByVal hPrinter As Integer, ByVal pDeviceName As String, ByVal pDevModeOutput As IntPtr, ByVal pDevModeInput As IntPtr, ByVal fMode As Integer) As Integer
    Public Declare Function SetClipboardData Lib "user32" (ByVal wFormat As Integer, ByVal hMem As IntPtr) As Integer
    ''' <summary>
    ''' All three strings are forced to null-terminated ANSI, and lpInitData is a raw address that
    ''' can be IntPtr.Zero.
    ''' </summary>
    Public Declare Function CreateDCBynum Lib "gdi32" Alias "CreateDCA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDriverName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpDeviceName As String, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpOutput As String, ByVal lpInitData As IntPtr) As Integer
    ''' <summary>
    ''' VBByRefStr lets the API write into the caller's String. That string must already be at least
    ''' cchBuffer characters long before the call.
    ''' </summary>
    Public Declare Function GetShortPathName Lib "kernel32" Alias "GetShortPathNameA" (ByVal lpszLongPath As IntPtr, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.VBByRefStr)> ByRef lpszShortPath As String, ByVal cchBuffer As Integer) As Integer
    ''' <summary>
    ''' TempFile is an output buffer, so it must be pre-sized before the call for the generated name
    ''' to fit.
    ''' </summary>
    Public Declare Function GetTempFileName Lib "kernel32" Alias "GetTempFileNameA" (ByVal DirName As String, ByVal Prefix As String, ByVal Unique As Integer, ByVal TempFile As String) As Integer
    Public Declare Function GetModuleHandle Lib "kernel32" (ByVal ApplicationFileName As String) As Integer
    Public Declare Function GetModuleFileName Lib "kernel32" Alias "GetModuleFileNameA" (ByVal hModule As Integer, ByVal lpFileName As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Global memory follows a fixed order: GlobalAlloc returns a handle, GlobalLock turns a
    ''' moveable handle into a usable address, GlobalUnlock ends that access, and GlobalFree
    ''' releases the handle, unless ownership has passed to the clipboard through SetClipboardData.
    ''' </summary>
    Public Declare Function GlobalLock Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function GlobalUnlock Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function GlobalFree Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function GlobalAlloc Lib "kernel32" (ByVal wFlags As Integer, ByVal dwBytes As Integer) As Integer
    ''' <summary>
    ''' Starts a recording device context. Drawing on it is kept until CloseMetaFile, which turns it
    ''' into a metafile handle that PlayMetaFile can replay and DeleteMetaFile releases.
    ''' </summary>
    Public Declare Function CreateMetaFile Lib "gdi32" Alias "CreateMetaFileA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As String) As Integer
    Public Declare Function SetMapMode Lib "gdi32" (ByVal hDC As Integer, ByVal nMapMode As Integer) As Integer
    ''' <summary>
    ''' Only meaningful after SetMapMode has put the DC in MM_ANISOTROPIC or isotropic mode.
    ''' Together with SetViewportExtEx it defines the logical-to-device scale.
    ''' </summary>
    Public Declare Function SetWindowExtEx Lib "gdi32.dll" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByRef lpSize As Win.Size) As Integer
    Public Declare Function CreatePen Lib "gdi32" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer
    ''' <summary>
    ''' SelectObject returns the object previously selected into the DC. That object should be
    ''' selected back before DeleteObject is called on the new one, because GDI will not delete an
    ''' object that is still selected.
    ''' </summary>
    Public Declare Function SelectObject Lib "gdi32" (ByVal hDC As IntPtr, ByVal hObject As IntPtr) As IntPtr
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As IntPtr) As Integer
    ''' <summary>
    ''' Two overloads: one receives the previous position in a POINTAPI, the other takes an IntPtr
    ''' so IntPtr.Zero can be passed when the old point is not needed.
    ''' </summary>
    Public Declare Function MoveToEx Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByRef lpPoint As modUpgradeFunctions.POINTAPI) As Integer
    Public Declare Function MoveToEx Lib "gdi32" (ByVal hDC As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal lpPoint As IntPtr) As Integer
    Public Declare Function LineTo Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Declare Function CloseMetaFile Lib "gdi32" (ByVal hDCMF As Integer) As Integer
    Public Declare Function DeleteMetaFile Lib "gdi32" (ByVal hmf As Integer) As Integer
    Public Declare Function PlayMetaFile Lib "gdi32" (ByVal hDC As Integer, ByVal hMF As Integer) As Integer
    ''' <summary>
    ''' Called once with lpvData 0 it returns the size needed. A second call with a buffer address
    ''' of that size copies the metafile bits.
    ''' </summary>
    Public Declare Function GetMetaFileBitsEx Lib "gdi32" (ByVal hmf As Integer, ByVal nSize As Integer, ByVal lpvData As Integer) As Integer
    ''' <summary>
    ''' dwRop chooses the raster operation. SRCCOPY, declared below, copies the source unchanged.
    ''' </summary>
    Public Declare Function StretchBlt Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal nSrcWidth As Integer, ByVal nSrcHeight As Integer, ByVal dwRop As Integer) As Integer
    Public Declare Function SetStretchBltMode Lib "gdi32" (ByVal hDC As Integer, ByVal nStretchMode As Integer) As Integer
    Public Declare Function GetPixel Lib "gdi32" (ByVal hdc As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Declare Function GetCurrentObject Lib "gdi32" (ByVal hdc As Integer, ByVal uObjectType As Integer) As Integer
    Public Declare Function GetDesktopWindow Lib "user32" () As Integer
    ''' <summary>
    ''' lpstrReturnString is a buffer that must be pre-sized to at least uReturnLength characters
    ''' for MCI replies to fit.
    ''' </summary>
    Public Declare Function mciSendString Lib "winmm.dll" Alias "mciSendStringA" (ByVal lpstrCommand As String, ByVal lpstrReturnString As String, ByVal uReturnLength As Integer, ByVal hwndCallback As Integer) As Integer
    ''' <summary>
    ''' Works only on a path closed with EndPath, and it consumes that path.
    ''' </summary>
    Public Declare Function PathToRegion Lib "gdi32" (ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' Two overloads, for a raw address or for a TPAGESETUPDLG structure passed by reference. The
    ''' structure version lets the dialog write its results straight into the caller's variable.
    ''' </summary>
    Public Declare Function PageSetupDlg Lib "comdlg32.dll" Alias "PageSetupDlgA" (ByVal pPagesetupdlg As IntPtr) As Integer
    Public Declare Function PageSetupDlg Lib "comdlg32.dll" Alias "PageSetupDlgA" (ByRef pPagesetupdlg As Win.TPAGESETUPDLG) As Integer
    Public Declare Function WriteProfileString Lib "kernel32" Alias "WriteProfileStringA" (ByVal lpszSection As String, ByVal lpszKeyName As String, ByVal lpszString As String) As Integer
    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hDC As Integer, ByVal nIndex As Integer) As Integer
    Public Declare Function SetBrushOrgEx Lib "gdi32" (ByVal hDC As Integer, ByVal nXOrg As Integer, ByVal nYOrg As Integer, ByRef lppt As modUpgradeFunctions.POINTAPI) As Integer
    Public Declare Function GetGuiResources Lib "user32.dll" (ByVal hProcess As Integer, ByVal uiFlags As Integer) As Integer
    ''' <summary>
    ''' GlobalMemoryStatus reads dwLength from the MEMORYSTATUS passed in, so that field is set to
    ''' the structure size, 32 bytes, before the call.
    ''' </summary>
    Public Declare Sub GlobalMemoryStatus Lib "kernel32" (ByRef lpBuffer As MEMORYSTATUS)
    Public Declare Function SetMiterLimit Lib "gdi32" (ByVal hDC As Integer, ByVal eNewLimit As Single, ByRef peOldLimit As Single) As Integer
    ''' <summary>
    ''' lpDx is ByRef Integer, so a spacing array is passed by giving its first element. That array
    ''' needs one entry per character.
    ''' </summary>
    Public Declare Function ExtTextOut Lib "gdi32" Alias "ExtTextOutA" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal wOptions As Integer, ByRef lpRect As Win.RECT, ByVal lpString As String, ByVal nCount As Integer, ByRef lpDx As Integer) As Integer
    Public Declare Function GetTextExtentExPoint Lib "gdi32" Alias "GetTextExtentExPointA" (ByVal hDC As Integer, ByVal lpszStr As String, ByVal cchString As Integer, ByVal nMaxExtent As Integer, ByRef lpnFit As Integer, ByRef alpDx As Integer, ByRef lpSize As Win.Size) As Integer
    Public Declare Function GetTextAlign Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function SetTextAlign Lib "gdi32" (ByVal hDC As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (ByVal hwnd As Integer, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    ''' <summary>
    ''' Clipboard calls in this group run between OpenClipboard and CloseClipboard;
    ''' GetClipboardData, SetClipboardData and EmptyClipboard fail when the clipboard is not open.
    ''' </summary>
    Public Declare Function OpenClipboard Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function CloseClipboard Lib "user32" () As Integer
    Public Declare Function GetClipboardOwner Lib "user32" () As Integer
    Public Declare Function SetClipboardViewer Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function GetClipboardViewer Lib "user32" () As Integer
    ''' <summary>
    ''' A window that joined the viewer chain with SetClipboardViewer leaves it through this call,
    ''' passing the next viewer handle it was given.
    ''' </summary>
    Public Declare Function ChangeClipboardChain Lib "user32" (ByVal hwnd As Integer, ByVal hWndNext As Integer) As Integer
    Public Declare Function GetClipboardData Lib "user32" (ByVal wFormat As Integer) As Integer
    Public Declare Function RegisterClipboardFormat Lib "user32" Alias "RegisterClipboardFormatA" (ByVal lpString As String) As Integer
    Public Declare Function CountClipboardFormats Lib "user32" () As Integer
    Public Declare Function EnumClipboardFormats Lib "user32" (ByVal wFormat As Integer) As Integer
    Public Declare Function GetClipboardFormatName Lib "user32" Alias "GetClipboardFormatNameA" (ByVal wFormat As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function EmptyClipboard Lib "user32" () As Integer
    Public Declare Function IsClipboardFormatAvailable Lib "user32" (ByVal wFormat As Integer) As Integer
    ''' <summary>
    ''' The priority list is passed by giving its first element ByRef, with nCount elements laid out
    ''' after it.
    ''' </summary>
    Public Declare Function GetPriorityClipboardFormat Lib "user32" (ByRef lpPriorityList As Integer, ByVal nCount As Integer) As Integer
    Public Declare Function GetOpenClipboardWindow Lib "user32" () As Integer
    ''' <summary>
    ''' Plays an enhanced metafile into the rectangle given. The older metafile format is handled by
    ''' PlayMetaFile above.
    ''' </summary>
    Public Declare Function PlayEnhMetaFile Lib "gdi32" (ByVal hDC As Integer, ByVal hemf As Integer, ByRef lpRect As Win.RECT) As Integer
    Public Declare Function GetMetaFile Lib "gdi32" Alias "GetMetaFileA" (ByVal lpFileName As String) As Integer
    Public Declare Function IntersectClipRect Lib "gdi32" (ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
    Public Declare Function LoadImage Lib "user32" Alias "LoadImageA" (ByVal hInst As Integer, ByVal lpsz As String, ByVal un1 As Integer, ByVal n1 As Integer, ByVal n2 As Integer, ByVal un2 As Integer) As Integer
    ''' <summary>
    ''' As with Polygon and Polyline, the point array is passed through its first POINTAPI element,
    ''' and nCount tells GDI how many follow.
    ''' </summary>
    Public Declare Function CreatePolygonRgn Lib "gdi32" (ByRef lpPoint As modUpgradeFunctions.POINTAPI, ByVal nCount As Integer, ByVal nPolyFillMode As Integer) As Integer
    Public Declare Function SetCursorPos Lib "user32" (ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Declare Function DeleteDC Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function SelectClipRgn Lib "gdi32" (ByVal hDC As Integer, ByVal hRgn As Integer) As Integer
    Public Declare Function PaintRgn Lib "gdi32" (ByVal hDC As Integer, ByVal hRgn As Integer) As Integer
    Public Declare Function GetRgnBox Lib "gdi32.dll" (ByVal hRgn As Integer, ByRef lpRect As Win.RECT) As Integer
    Public Declare Function PtInRegion Lib "gdi32" (ByVal hRgn As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Declare Function EqualRgn Lib "gdi32" (ByVal hSrcRgn1 As Integer, ByVal hSrcRgn2 As Integer) As Integer
    ''' <summary>
    ''' The destination region must already exist, for example from CreateRectRgn. The return value
    ''' is one of the region codes such as NULLREGION, SIMPLEREGION or COMPLEXREGION declared below,
    ''' or ERRORAPI.
    ''' </summary>
    Public Declare Function CombineRgn Lib "gdi32" (ByVal hDestRgn As Integer, ByVal hSrcRgn1 As Integer, ByVal hSrcRgn2 As Integer, ByVal nCombineMode As Integer) As Integer
    Public Declare Function CreateRectRgn Lib "gdi32" (ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
    ''' <summary>
    ''' lpBits is passed as the first Integer of the pixel array. Row data must follow it
    ''' contiguously in memory.
    ''' </summary>
    Public Declare Function CreateBitmap Lib "gdi32" (ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal nPlanes As Integer, ByVal nBitCount As Integer, ByRef lpBits As Integer) As Integer
    Public Declare Function CreateCompatibleBitmap Lib "gdi32" (ByVal hDC As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    Public Declare Function CreatePatternBrush Lib "gdi32" (ByVal hBitmap As Integer) As Integer
    ''' <summary>
    ''' SetPixelV sets the same pixel as SetPixel but does not return the color actually used.
    ''' </summary>
    Public Declare Function SetPixel Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function SetPixelV Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal crColor As Integer) As Integer
    ''' <summary>
    ''' ALTERNATE and WINDING, declared below, are the two fill modes used by Polygon and
    ''' CreatePolygonRgn.
    ''' </summary>
    Public Declare Function SetPolyFillMode Lib "gdi32" (ByVal hDC As Integer, ByVal nPolyFillMode As Integer) As Integer
    Public Declare Function Polygon Lib "gdi32" (ByVal hDC As Integer, ByRef lpPoint As modUpgradeFunctions.POINTAPI, ByVal nCount As Integer) As Integer
    Public Declare Function Polyline Lib "gdi32" (ByVal hDC As Integer, ByRef lpPoint As modUpgradeFunctions.POINTAPI, ByVal nCount As Integer) As Integer
    Public Declare Function WindowFromPoint Lib "user32" (ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Declare Function ChildWindowFromPoint Lib "user32" (ByVal hwnd As Integer, ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Declare Function ChildWindowFromPointEx Lib "user32" (ByVal hWndParent As Integer, ByVal ptx As Integer, ByVal pty As Integer, ByVal uFlags As Integer) As Integer
    Public Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As modUpgradeFunctions.POINTAPI) As Integer
    Public Declare Function GetFocus Lib "user32" () As Integer
    Public Declare Function GetCapture Lib "user32" () As Integer
    Public Declare Function GetActiveWindow Lib "user32" () As Integer
    Public Declare Function UpdateWindow Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function FillRect Lib "user32" (ByVal hDC As Integer, ByRef lpRect As Win.RECT, ByVal hBrush As Integer) As Integer
    Public Declare Function Arc Lib "gdi32" (ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal x3 As Integer, ByVal y3 As Integer, ByVal x4 As Integer, ByVal y4 As Integer) As Integer
    Public Declare Function Chord Lib "gdi32" (ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal x3 As Integer, ByVal y3 As Integer, ByVal x4 As Integer, ByVal y4 As Integer) As Integer
    Public Declare Function CreateHatchBrush Lib "gdi32" (ByVal nIndex As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As Integer
    Public Declare Function Ellipse Lib "gdi32" (ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
    ''' <summary>
    ''' lpCallbackFunc is an Integer function address, so the callback must stay alive and at a
    ''' fixed address for the whole enumeration.
    ''' </summary>
    Public Declare Function EnumMetaFile Lib "gdi32" (ByVal hDC As Integer, ByVal hMF As Integer, ByVal lpCallbackFunc As Integer, ByVal lpClientData As Integer) As Integer
    Public Declare Function GetClientRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As Win.RECT) As Integer
    Public Declare Function GetObjectType Lib "gdi32" (ByVal hgdiobj As Integer) As Integer
    Public Declare Function GlobalSize Lib "kernel32" (ByVal hMem As Integer) As Integer
    Public Declare Function InflateRect Lib "user32" (ByRef lpRect As Win.RECT, ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Declare Function Pie Lib "gdi32" (ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer, ByVal x3 As Integer, ByVal y3 As Integer, ByVal x4 As Integer, ByVal y4 As Integer) As Integer
    Public Declare Function PlayMetaFileRecord Lib "gdi32" (ByVal hDC As Integer, ByVal lpHandletable As Integer, ByRef lpMetaRecord As Integer, ByVal nHandles As Integer) As Integer
    Public Declare Function Rectangle Lib "gdi32" (ByVal hDC As Integer, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
    ''' <summary>
    ''' Each SaveDC returns a level number that RestoreDC takes back. Passing -1 restores the most
    ''' recent save, and the save and restore calls need to balance.
    ''' </summary>
    Public Declare Function RestoreDC Lib "gdi32" (ByVal hDC As Integer, ByVal nSavedDC As Integer) As Integer
    ''' <summary>
    ''' A DC obtained with GetDC must be returned with ReleaseDC using the same window handle. A DC
    ''' from CreateCompatibleDC is released with DeleteDC instead.
    ''' </summary>
    Public Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hDC As Integer) As Integer
    Public Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function MaskBlt Lib "gdi32" (ByVal hdcDest As Integer, ByVal nXDest As Integer, ByVal nYDest As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hdcSrc As Integer, ByVal nXSrc As Integer, ByVal nYSrc As Integer, ByVal hbmMask As Integer, ByVal xMask As Integer, ByVal yMask As Integer, ByVal dwRop As Integer) As Integer
    Public Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal XSrc As Integer, ByVal YSrc As Integer, ByVal dwRop As Integer) As Integer
    Public Declare Function GetDC Lib "user32" (ByVal hwnd As Integer) As Integer
    Public Declare Function SaveDC Lib "gdi32" (ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' lpData is ByRef Byte, so the metafile bytes are passed by giving the first element of a byte
    ''' array.
    ''' </summary>
    Public Declare Function SetMetaFileBitsEx Lib "gdi32" (ByVal nSize As Integer, ByRef lpData As Byte) As Integer
    ''' <summary>
    ''' lpStyle is the first element of a dash array, read only when the pen style includes
    ''' PS_USERSTYLE, with dwStyleCount entries.
    ''' </summary>
    Public Declare Function ExtCreatePen Lib "gdi32" (ByVal dwPenStyle As Integer, ByVal dwWidth As Integer, ByRef lplb As Win.LOGBRUSH, ByVal dwStyleCount As Integer, ByRef lpStyle As Integer) As Integer
    Public Declare Function SetRect Lib "user32" (ByRef lpRect As Win.RECT, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer) As Integer
    Public Declare Function SetViewportExtEx Lib "gdi32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByRef lpSize As Win.Size) As Integer
    Public Declare Function SetViewportOrgEx Lib "gdi32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByRef lpPoint As modUpgradeFunctions.POINTAPI) As Integer
    Public Declare Function SetWindowOrgEx Lib "gdi32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByRef lpPoint As modUpgradeFunctions.POINTAPI) As Integer
    Public Declare Function SetROP2 Lib "gdi32" (ByVal hDC As Integer, ByVal nDrawMode As Integer) As Integer
    Public Declare Function GetROP2 Lib "gdi32" (ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' The underscore file functions work with Integer file handles returned by _lopen or _lcreat,
    ''' and each handle is closed with _lclose.
    ''' </summary>
    Public Declare Function lopen Lib "kernel32" Alias "_lopen" (ByVal lpPathName As String, ByVal iReadWrite As Integer) As Integer
    Public Declare Function lclose Lib "kernel32" Alias "_lclose" (ByVal hFile As Integer) As Integer
    Public Declare Function lcreat Lib "kernel32" Alias "_lcreat" (ByVal lpPathName As String, ByVal iAttribute As Integer) As Integer
    Public Declare Function llseek Lib "kernel32" Alias "_llseek" (ByVal hFile As Integer, ByVal lOffset As Integer, ByVal iOrigin As Integer) As Integer
    ''' <summary>
    ''' The buffer is typed as a METAFILEHEADER passed by reference, so wBytes should not exceed
    ''' that structure's size.
    ''' </summary>
    Public Declare Function lread Lib "kernel32" Alias "_lread" (ByVal hFile As Integer, ByRef lpBuffer As modUpgradeFunctions.METAFILEHEADER, ByVal wBytes As Integer) As Integer
    Public Declare Function lwrite Lib "kernel32" Alias "_lwrite" (ByVal hFile As Integer, ByRef lpBuffer As Integer, ByVal wBytes As Integer) As Integer
    Public Declare Function hread Lib "kernel32" Alias "_hread" (ByVal hFile As Integer, ByVal lpBuffer As Integer, ByVal lbytes As Integer) As Integer
    Public Declare Function hwrite Lib "kernel32" Alias "_hwrite" (ByVal hFile As Integer, ByRef lpBuffer As Integer, ByVal lbytes As Integer) As Integer
    ''' <summary>
    ''' SetBkColor and SetBkMode return the previous setting, which a caller can keep to restore the
    ''' DC later.
    ''' </summary>
    Public Declare Function SetBkColor Lib "gdi32" (ByVal hDC As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function GetBkColor Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function SetBkMode Lib "gdi32" (ByVal hDC As Integer, ByVal nBkMode As Integer) As Integer
    Public Declare Function GetBkMode Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function GetNearestColor Lib "gdi32" (ByVal hDC As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function GetTextExtentPoint32 Lib "gdi32" Alias "GetTextExtentPoint32A" (ByVal hDC As Integer, ByVal lpsz As String, ByVal cbString As Integer, ByRef lpSize As Win.Size) As Integer
    ''' <summary>
    ''' Uses the ANSI LOGFONT declared below, so the face name must be stored as single-byte
    ''' characters in its 32 face-name bytes.
    ''' </summary>
    Public Declare Function CreateFontIndirect Lib "gdi32" Alias "CreateFontIndirectA" (ByRef lpLogFont As LOGFONT) As Integer
    Public Declare Function GetTextMetrics Lib "gdi32" Alias "GetTextMetricsA" (ByVal hDC As Integer, ByRef lpMetrics As TEXTMETRIC) As Integer
    Public Declare Function GetTextFace Lib "gdi32" Alias "GetTextFaceA" (ByVal hDC As Integer, ByVal nCount As Integer, ByVal lpFacename As String) As Integer
    Public Declare Function TextOut Lib "gdi32" Alias "TextOutA" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal lpString As String, ByVal nCount As Integer) As Integer
    ''' <summary>
    ''' Two aliases of the same export: one passes lpData as an Integer value or address, the other
    ''' as an ANSI String.
    ''' </summary>
    Public Declare Function GrayString Lib "user32" Alias "GrayStringA" (ByVal hDC As Integer, ByVal hBrush As Integer, ByVal lpOutputFunc As Integer, ByVal lpData As Integer, ByVal nCount As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    Public Declare Function GrayStringByString Lib "user32" Alias "GrayStringA" (ByVal hDC As Integer, ByVal hBrush As Integer, ByVal lpOutputFunc As Integer, ByVal lpData As String, ByVal nCount As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    Public Declare Function GetFontLanguageInfo Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function SetTextColor Lib "gdi32" (ByVal hDC As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function GetTextColor Lib "gdi32" (ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' ANSI counterpart of the private DrawTextW. pDrawText uses the wide version so that non-ANSI
    ''' text is kept.
    ''' </summary>
    Public Declare Function DrawText Lib "user32" Alias "DrawTextA" (ByVal hDC As Integer, ByVal lpStr As String, ByVal nCount As Integer, ByRef lpRect As Win.RECT, ByVal wFormat As Integer) As Integer
    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As Win.RECT) As Integer
    Public Declare Function LoadCursorFromFile Lib "user32" Alias "LoadCursorFromFileA" (ByVal lpFileName As String) As Integer
    Public Declare Function SetCursor Lib "user32" (ByVal hCursor As Integer) As Integer
    Public Declare Function DestroyCursor Lib "user32" (ByVal hCursor As Integer) As Integer
    Public Declare Function GetCursor Lib "user32" () As Integer
    Public Declare Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As String, ByVal nSize As Integer) As Integer
    ''' <summary>
    ''' Both names bind to OpenPrinterA with the same signature. pDefault is an Integer, so a
    ''' PRINTER_DEFAULTS structure has to be passed as its address, or 0.
    ''' </summary>
    Public Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As Integer, ByVal pDefault As Integer) As Integer
    Public Declare Function OpenPrinterBynum Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As Integer, ByVal pDefault As Integer) As Integer
    Public Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As Integer) As Integer
    Public Declare Function PrinterProperties Lib "winspool.drv" (ByVal hwnd As Integer, ByVal hPrinter As Integer) As Integer
    Public Declare Function AdvancedDocumentProperties Lib "winspool.drv" Alias "AdvancedDocumentPropertiesA" (ByVal hwnd As Integer, ByVal hPrinter As Integer, ByVal pDeviceName As String, ByRef pDevModeOutput As Win.DEVMODE, ByVal pDevModeInput As Integer) As Integer
    Public Declare Function ConnectToPrinterDlg Lib "winspool.drv" (ByVal hwnd As Integer, ByVal flags As Integer) As Integer
    Public Declare Function ConfigurePort Lib "winspool.drv" Alias "ConfigurePortA" (ByVal pName As String, ByVal hwnd As Integer, ByVal pPortName As String) As Integer
    Public Declare Function DeviceCapabilities Lib "winspool.drv" Alias "DeviceCapabilitiesA" (ByVal lpDeviceName As String, ByVal lpPort As String, ByVal iIndex As Integer, ByVal lpOutput As String, ByVal lpDevMode As Integer) As Integer
    Public Declare Function BringWindowToTop Lib "user32" (ByVal hwnd As Integer) As Integer
    ''' <summary>
    ''' Printing through a DC follows the order StartDoc, then StartPage and EndPage for each page,
    ''' then EndDocAPI. AbortDoc cancels a job already started.
    ''' </summary>
    Public Declare Function StartDoc Lib "gdi32" Alias "StartDocA" (ByVal hDC As Integer, ByRef lpdi As DOCINFO) As Integer
    Public Declare Function StartPage Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function EndPage Lib "gdi32" (ByVal hDC As Integer) As Integer
    ''' <summary>
    ''' Aliased to EndDoc so the managed name is EndDocAPI rather than EndDoc.
    ''' </summary>
    Public Declare Function EndDocAPI Lib "gdi32" Alias "EndDoc" (ByVal hDC As Integer) As Integer
    Public Declare Function AbortDoc Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function SetAbortProc Lib "gdi32" (ByVal hDC As Integer, ByVal lpAbortProc As Integer) As Integer
    ''' <summary>
    ''' Two overloads: a generic Integer buffer given through its first element, or a BITMAP
    ''' structure filled directly.
    ''' </summary>
    Public Declare Function GetObjectAPI Lib "gdi32" Alias "GetObjectA" (ByVal hObject As Integer, ByVal nCount As Integer, ByRef lpObject As Integer) As Integer
    Public Declare Function GetObjectAPI Lib "gdi32" Alias "GetObjectA" (ByVal hObject As Integer, ByVal nCount As Integer, ByRef lpObject As Win.BITMAP) As Integer
    ''' <summary>
    ''' Pixel data goes through lpBits ByRef Integer, so a pixel array is passed as its first
    ''' element. lpBI describes the layout the DIB functions read or write.
    ''' </summary>
    Public Declare Function GetDIBits Lib "gdi32" (ByVal aHDC As Integer, ByVal hBitmap As Integer, ByVal nStartScan As Integer, ByVal nNumScans As Integer, ByRef lpBits As Integer, ByRef lpBI As Win.BITMAPINFO, ByVal wUsage As Integer) As Integer
    Public Declare Function SetDIBitsToDevice Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal dX As Integer, ByVal dY As Integer, ByVal SrcX As Integer, ByVal SrcY As Integer, ByVal Scan As Integer, ByVal NumScans As Integer, ByRef Bits As Integer, ByRef BitsInfo As Win.BITMAPINFO, ByVal wUsage As Integer) As Integer
    Public Declare Function StretchDIBits Lib "gdi32" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal dX As Integer, ByVal dY As Integer, ByVal SrcX As Integer, ByVal SrcY As Integer, ByVal wSrcWidth As Integer, ByVal wSrcHeight As Integer, ByRef lpBits As Integer, ByRef lpBitsInfo As Win.BITMAPINFO, ByVal wUsage As Integer, ByVal dwRop As Integer) As Integer
    ''' <summary>
    ''' Raw spooling follows the order OpenPrinter, StartDocPrinter, StartPagePrinter, WritePrinter,
    ''' EndPagePrinter, EndDocPrinter, ClosePrinter. Level 1 matches the DOC_INFO_1 layout.
    ''' </summary>
    Public Declare Function StartDocPrinter Lib "winspool.drv" Alias "StartDocPrinterA" (ByVal hPrinter As Integer, ByVal Level As Integer, ByRef pDocInfo As DOC_INFO_1) As Integer
    Public Declare Function StartPagePrinter Lib "winspool.drv" (ByVal hPrinter As Integer) As Integer
    ''' <summary>
    ''' pBuf is the first Integer of the data buffer, and pcWritten returns how many of the cdBuf
    ''' bytes were actually sent.
    ''' </summary>
    Public Declare Function WritePrinter Lib "winspool.drv" (ByVal hPrinter As Integer, ByRef pBuf As Integer, ByVal cdBuf As Integer, ByRef pcWritten As Integer) As Integer
    Public Declare Function EndDocPrinter Lib "winspool.drv" (ByVal hPrinter As Integer) As Integer
    Public Declare Function EndPagePrinter Lib "winspool.drv" (ByVal hPrinter As Integer) As Integer
    ''' <summary>
    ''' Returns an HRESULT, where zero means success and pccolorref then holds the COLORREF.
    ''' TranslateColor relies on this.
    ''' </summary>
    Public Declare Function OleTranslateColor Lib "OLEPRO32.DLL" (ByVal OLE_COLOR As Integer, ByVal HPALETTE As Integer, ByRef pccolorref As Integer) As Integer
    ''' <summary>
    ''' Computes nNumber*nNumerator/nDenominator with a 64-bit intermediate and rounding. For
    ''' example 10, 3, 4 gives 7.5, returned as 8. It returns -1 when the result overflows or the
    ''' denominator is zero.
    ''' </summary>
    Public Declare Function MulDiv Lib "kernel32" (ByVal nNumber As Integer, ByVal nNumerator As Integer, ByVal nDenominator As Integer) As Integer
    Public Declare Function OffsetViewportOrgEx Lib "gdi32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByRef lpPoint As modUpgradeFunctions.POINTAPI) As Integer
    Public Declare Function ScaleViewportExtEx Lib "gdi32" (ByVal hDC As Integer, ByVal nXnum As Integer, ByVal nXdenom As Integer, ByVal nYnum As Integer, ByVal nYdenom As Integer, ByRef lpSize As Win.Size) As Integer
    Public Declare Function GetClipBox Lib "gdi32" (ByVal hDC As Integer, ByRef lpRect As Win.RECT) As Integer
    Public Declare Function GetClipRgn Lib "gdi32" (ByVal hDC As Integer, ByVal hRgn As Integer) As Integer
    Public Declare Function ScaleWindowExtEx Lib "gdi32" (ByVal hDC As Integer, ByVal nXnum As Integer, ByVal nXdenom As Integer, ByVal nYnum As Integer, ByVal nYdenom As Integer, ByRef lpSize As Win.Size) As Integer
    Public Declare Function OffsetWindowOrgEx Lib "gdi32" (ByVal hDC As Integer, ByVal nX As Integer, ByVal nY As Integer, ByRef lpPoint As modUpgradeFunctions.POINTAPI) As Integer
    ''' <summary>
    ''' lpDrawStateProc, lPARAM and wParam are plain Integers, so the data they carry depends on
    ''' which DST_ and DSS_ flags, declared below, are combined into the last argument.
    ''' </summary>
    Public Declare Function DrawState Lib "user32" Alias "DrawStateA" (ByVal hDC As Integer, ByVal hBrush As Integer, ByVal lpDrawStateProc As Integer, ByVal lPARAM As Integer, ByVal wParam As Integer, ByVal N1 As Integer, ByVal N2 As Integer, ByVal n3 As Integer, ByVal n4 As Integer, ByVal un As Integer) As Integer
    Public Declare Function InvertRgn Lib "gdi32" (ByVal hDC As Integer, ByVal hRgn As Integer) As Integer
    ''' <summary>
    ''' Path calls follow the order BeginPath, drawing calls, EndPath, then one of StrokePath,
    ''' StrokeAndFillPath or PathToRegion. AbortPath discards the path instead.
    ''' </summary>
    Public Declare Function BeginPath Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function EndPath Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function AbortPath Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function StrokeAndFillPath Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function StrokePath Lib "gdi32" (ByVal hDC As Integer) As Integer
    Public Declare Function DrawFocusRect Lib "user32" (ByVal hDC As Integer, ByRef lpRect As Win.RECT) As Integer
    Public Declare Function FrameRgn Lib "gdi32" (ByVal hDC As Integer, ByVal hRgn As Integer, ByVal hBrush As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer) As Integer
    ''' <summary>
    ''' The start and sweep angles are Single values in degrees.
    ''' </summary>
    Public Declare Function AngleArc Lib "gdi32.dll" (ByVal hDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByVal dwRadius As Integer, ByVal eStartAngle As Single, ByVal eEndAngle As Single) As Integer
    ''' <summary>
    ''' lBlendFunction packs the four BLENDFUNCTION bytes into one Integer: operation in the low
    ''' byte, then flags, constant alpha and alpha format. For example, constant alpha 128 with no
    ''' per-pixel alpha is &amp;H800000.
    ''' </summary>
    Public Declare Function AlphaBlend Lib "MSIMG32.dll" (ByVal hdcDest As Integer, ByVal nXOriginDest As Integer, ByVal nYOriginDest As Integer, ByVal nWidthDest As Integer, ByVal nHeightDest As Integer, ByVal hdcSrc As Integer, ByVal nXOriginSrc As Integer, ByVal nYOriginSrc As Integer, ByVal nWidthSrc As Integer, ByVal nHeightSrc As Integer, ByVal lBlendFunction As Integer) As Integer
    Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' Integer handles and the Integer dwNewLong tie window subclassing to 32-bit processes. A
    ''' replaced window procedure is chained through CallWindowProc with the previous address that
    ''' SetWindowLong returns.
    ''' </summary>
    Public Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Integer, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer
    Public Declare Function DefWindowProc Lib "user32" Alias "DefWindowProcA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lPARAM As Integer) As Integer
    Public Declare Function CallWindowProc Lib "user32" Alias "CallWindowProcA" (ByVal lpPrevWndFunc As Integer, ByVal hwnd As Integer, ByVal msg As Integer, ByVal wParam As Integer, ByVal lPARAM As Integer) As Integer
    ''' <summary>
    ''' The property names are marshaled as ANSI strings. A property set with SetProp should be
    ''' removed with RemoveProp before the window is destroyed.
    ''' </summary>
    Public Declare Function GetProp Lib "user32" Alias "GetPropA" (ByVal hwnd As Integer, ByVal lpString As String) As Integer
    Public Declare Function SetProp Lib "user32" Alias "SetPropA" (ByVal hwnd As Integer, ByVal lpString As String, ByVal hData As Integer) As Integer
    Public Declare Function RemoveProp Lib "user32" Alias "RemovePropA" (ByVal hwnd As Integer, ByVal lpString As String) As Integer
    Public Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Integer, ByVal uParam As Integer, ByVal lpvParam As Integer, ByVal fuWinIni As Integer) As Integer
    Public Declare Sub Sleep Lib "kernel32" (ByVal dwMilliseconds As Integer)
    ''' <summary>
    ''' ShellExecute returns a value greater than 32 on success. The nShowCmd value 1 used by
    ''' SendMail and OpenWeb equals SW_SHOWNORMAL below.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Public Declare Function GetSysColor Lib "user32" (ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' lpSysColor and lpColorValues are the addresses of two parallel arrays of nChanges entries
    ''' each. ChangeSysColor builds one-element arrays and passes them with VarPtr.
    ''' </summary>
    Public Declare Function SetSysColors Lib "user32" (ByVal nChanges As Integer, ByVal lpSysColor As Integer, ByVal lpColorValues As Integer) As Integer
    ''' <summary>
    ''' Two overloads for the two print-dialog structure layouts: the PrintDlg structure declared
    ''' below or the TPRINTDLG layout the call also accepts.
    ''' </summary>
    Public Declare Function PrintDialog Lib "COMDLG32.DLL" Alias "PrintDlgA" (ByRef prtdlg As PrintDlg) As Integer
    Public Declare Function PrintDialog Lib "COMDLG32.DLL" Alias "PrintDlgA" (ByRef prtdlg As Win.TPRINTDLG) As Integer

    ''' <summary>
    ''' Layout used with the CF_METAFILEPICT clipboard format: a mapping mode, the picture extents
    ''' and the handle of the metafile to play.
    ''' </summary>
    Public Structure METAFILEPICT
        Dim mm As Integer
        Dim xExt As Integer
        Dim yExt As Integer
        Dim hMF As Integer
    End Structure

    ''' <summary>
    ''' The members have the same numeric values as the system color indices accepted by GetSysColor
    ''' and SetSysColors. This enum covers only part of the COLOR_ constants declared further down.
    ''' </summary>
    Public Enum SYS_COLOR_VALUES
        COLOR_ACTIVEBORDER = 10
        COLOR_ACTIVECAPTION = 2
        COLOR_APPWORKSPACE = 12
        COLOR_BACKGROUND = 1
        COLOR_BTNHIGHLIGHT = 20
        COLOR_BTNFACE = 15
        COLOR_BTNSHADOW = 16
        COLOR_CAPTIONTEXT = 9
        COLOR_INACTIVEBORDER = 11
        COLOR_INACTIVECAPTION = 3
        COLOR_INACTIVECAPTIONTEXT = 19
        COLOR_MENU = 4
        COLOR_MENUTEXT = 7
        COLOR_SCROLLBAR = 0
        COLOR_WINDOW = 5
        COLOR_WINDOWTEXT = 8
    End Enum

    ''' <summary>
    ''' Short-coordinate rectangle, half the size of a RECT. Each edge is limited to the Short
    ''' range, -32768 to 32767.
    ''' </summary>
    Public Structure RECTS
        Dim Left As Short
        Dim Top As Short
        Dim Right As Short
        Dim Bottom As Short
    End Structure

    ''' <summary>
    ''' Builds a COLORREF from the R, G and B of a Drawing.Color; the alpha channel is ignored.
    ''' SetSysColors then applies it to one element. The change takes effect at once for every
    ''' window in the session.
    ''' </summary>
    Public Sub ChangeSysColor(ByVal clr As Drawing.Color, ByVal SystemElement As SYS_COLOR_VALUES)
        Dim cr As modUpgradeFunctions.COLORREF
        ' SetSysColors expects arrays, so one-element arrays stand in for the single color and the
        ' single element index that are changed here.
        Dim newColors(0) As modUpgradeFunctions.COLORREF
        Dim Elements(0) As Integer
        cr.RED_VALUE = clr.R
        cr.GREEN_VALUE = clr.G
        cr.BLUE_VALUE = clr.B
        newColors(0) = cr
        Elements(0) = SystemElement
        ' The count 1 matches the single entry in each array. VarPtr of element 0 gives the
        ' addresses that the native declaration expects as Integers.
        SetSysColors(1, modUpgradeFunctions.VarPtr(Elements, 0), modUpgradeFunctions.VarPtr(newColors, 0))
    End Sub

    ''' <summary>
    ''' Returns the COLORREF for a .NET color, or -1 when the conversion fails. hPal is forwarded as
    ''' the palette handle, with 0 meaning no palette.
    ''' </summary>
    Public Function TranslateColor(ByVal clr As Drawing.Color, Optional ByRef hPal As Integer = 0) As Integer
        Dim c As Integer
        ' ToOle turns the color into an OLE_COLOR, which can also hold a system-color reference.
        ' OleTranslateColor returns a nonzero HRESULT on failure, and that case is mapped to -1.
        If OleTranslateColor(System.Drawing.ColorTranslator.ToOle(clr), hPal, c) Then
            c = -1
        End If
        TranslateColor = c
    End Function

    ''' <summary>
    ''' Builds a mailto address from the optional parts and asks the shell to open it. Len of an
    ''' omitted (Nothing) argument is 0, so missing parts are left out.
    ''' </summary>
    Public Sub SendMail(Optional ByRef Address As String = Nothing, Optional ByRef Subject As String = Nothing, Optional ByRef Body As String = Nothing, Optional ByRef cc As String = Nothing, Optional ByRef BCC As String = Nothing)
        Dim st As String
        If Len(Subject) Then
            ' Each present part adds an "&Name=value" pair. The first pair's leading "&" is
            ' replaced later, so parts can be added in any combination.
            st = "&Subject=" & Subject
        End If
        If Len(Body) Then
            st = st & "&Body=" & Body
        End If
        If Len(cc) Then
            st = st & "&CC=" & cc
        End If
        If Len(BCC) Then
            st = st & "&BCC=" & BCC
        End If
        ' Turns the first "&" into "?". For example, Subject "Hi" and cc "x" give
        ' "&Subject=Hi&CC=x", which becomes "?Subject=Hi&CC=x". With no parts st stays empty, and
        ' the address is used alone.
        If Len(st) Then Mid(st, 1, 1) = "?"
        ' A Nothing Address concatenates as an empty string, giving "mailto:" followed by any
        ' query.
        st = "mailto:" & Address & st
        ' The shell resolves the mailto scheme to whatever mail handler is registered. The last
        ' argument, 1, is the show command.
        ShellExecute(0, "open", st, Nothing, Nothing, 1)
    End Sub
    ''' <summary>
    ''' Opens a web address, file or document through the shell, using the current directory as the
    ''' working directory.
    ''' </summary>
    Public Sub OpenWeb(ByRef sWebAddr As String)
        ' An empty address returns before the shell is called.
        If Len(sWebAddr) = 0 Then Exit Sub
        ShellExecute(0, "open", sWebAddr, Nothing, CurDir, 1)
    End Sub
    ''' <summary>
    ''' Returns a new GUID as text: "{xxxxxxxx-xxxx-xxxx-xxxx-xxxxxxxxxxxx}" by default, without the
    ''' braces when bTrimBrackets is set, and without dashes when bRemoveDashes is set.
    ''' </summary>
    Public Function CreateGUID(Optional ByVal bTrimBrackets As Boolean = False, Optional ByVal bRemoveDashes As Boolean = False) As String
        Dim abyte(0 To 15) As Byte
        Dim sID As String
        Dim lLen As Integer
        ' Pre-fills a 128-character buffer. StringFromGUID2 writes into it through StrPtr, and the
        ' result is read back from sID.
        sID = Space$(128)
        ' CoCreateGuid writes the 16 GUID bytes straight into abyte through the address from
        ' VarPtr.
        CoCreateGuid_Alt(modUpgradeFunctions.VarPtr(abyte, 0))
        Dim aguid(0 To 3) As Integer
        ' Copies the 16 bytes into four Integers because StringFromGUID2_Alt takes the GUID as
        ' ByRef Integer, starting at aguid(0).
        Buffer.BlockCopy(abyte, 0, aguid, 0, 16)
        ' The return value counts the characters written including the terminating null. For the
        ' braced form that is 38 characters plus the null, so lLen is 39.
        lLen = StringFromGUID2_Alt(aguid(0), modUpgradeFunctions.StrPtr(sID), 128)
        If (Not bTrimBrackets) Then
            ' lLen - 1 drops the null. With lLen 39 this keeps the 38 characters including both
            ' braces.
            CreateGUID = Left$(sID, lLen - 1)
        Else
            ' Starting at position 2 skips the opening brace, and lLen - 3 also drops the closing
            ' brace and the null. With lLen 39 this leaves 36 characters.
            CreateGUID = Mid$(sID, 2, lLen - 3)
        End If
        If (bRemoveDashes) Then
            ' Removing the four dashes leaves 32 hex digits, for example 36 characters down to 32
            ' when the braces were trimmed.
            CreateGUID = Replace(CreateGUID, "-", vbNullString)
        End If
    End Function

    ''' <summary>
    ''' Module-level Beep used by the program. It delegates explicitly to Interaction.Beep, because
    ''' an unqualified Beep() here would call this same method again.
    ''' </summary>
    Public Sub Beep()
        Interaction.Beep()
    End Sub

    ''' <summary>
    ''' Plain get/set over m_PicObjectScaleMode. Nothing in this module validates or interprets the
    ''' value.
    ''' </summary>
    Public Property PicObjectScaleMode() As Integer
        Get
            Return m_PicObjectScaleMode
        End Get
        Set(ByVal value As Integer)
            m_PicObjectScaleMode = value
        End Set
    End Property

    ''' <summary>
    ''' Plain get/set over m_PicObjectParentScaleMode, stored the same way as PicObjectScaleMode.
    ''' </summary>
    Public Property PicObjectParentScaleMode() As Integer
        Get
            Return m_PicObjectParentScaleMode
        End Get
        Set(ByVal value As Integer)
            m_PicObjectParentScaleMode = value
        End Set
    End Property

    ''' <summary>
    ''' Header followed by a 4-byte inline array, room for one RGBQUAD color entry.
    ''' CreateDIBSectionBitmap asks for 32-bit BI_RGB pixels, where no color table is read.
    ''' </summary>
    Private Structure BITMAPINFO
        Dim Header As BITMAPINFOHEADER
        ''' <summary>
        ''' SizeConst 4 makes the marshaler emit exactly 4 bytes after the header, whatever length
        ''' the managed array has.
        ''' </summary>
        <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=4)> Dim Bits() As Byte
    End Structure

    ''' <summary>
    ''' Ten fields that add up to 40 bytes (seven 4-byte Integers, two 2-byte Shorts, plus biSize
    ''' itself counted among the Integers). biSize is set to 40 to tell GDI which header version it
    ''' receives.
    ''' </summary>
    Public Structure BITMAPINFOHEADER
        Dim biSize As Integer
        Dim biWidth As Integer
        ''' <summary>
        ''' A positive height describes a bottom-up bitmap and a negative one a top-down bitmap.
        ''' CreateDIBSectionBitmap uses the negative form.
        ''' </summary>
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

    Private Const DIB_PAL_COLORS As Integer = &H1 'The color table consists of an array of 16-bit indices into the currently realized logical palette of the device context into which the DIB is drawn or selected.
    Private Const DIB_PAL_INDICES As Integer = &H2
    Private Const DIB_PAL_LOGINDICES As Integer = &H4
    Private Const DIB_PAL_PHYSINDICES As Integer = &H2
    ''' <summary>
    ''' BI_RGB marks uncompressed pixels. DIB_RGB_COLORS marks a color table of literal RGB values
    ''' rather than palette indices.
    ''' </summary>
    Private Const BI_RGB As Short = &H0S
    Private Const CBM_INIT As Short = &H4S
    Private Const DIB_RGB_COLORS As Short = &H0S
    ''' <summary>
    ''' The BitBlt and StretchBlt raster code that copies source pixels unchanged. SavehDCPicture
    ''' uses it.
    ''' </summary>
    Public Const SRCCOPY As Integer = &HCC0020
    ''' <summary>
    ''' The SetMapMode value that lets the window and viewport extents scale X and Y independently.
    ''' </summary>
    Public Const MM_ANISOTROPIC As Integer = 8
    Public Structure BITMAPINFO_8   ' 8-bit Videoadapter WIN98 max 8 Bit (256 Colors)
        ''' <summary>
        ''' Followed by 256 separate RGBQUAD fields instead of an array, so the whole color table
        ''' lies inline after the header without any marshaling attribute.
        ''' </summary>
        Dim bmiHeader As BITMAPINFOHEADER
        Dim bmiColors0 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors1 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors2 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors3 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors4 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors5 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors6 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors7 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors8 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors9 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors10 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors11 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors12 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors13 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors14 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors15 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors16 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors17 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors18 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors19 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors20 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors21 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors22 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors23 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors24 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors25 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors26 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors27 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors28 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors29 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors30 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors31 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors32 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors33 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors34 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors35 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors36 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors37 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors38 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors39 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors40 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors41 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors42 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors43 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors44 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors45 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors46 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors47 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors48 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors49 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors50 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors51 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors52 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors53 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors54 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors55 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors56 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors57 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors58 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors59 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors60 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors61 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors62 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors63 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors64 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors65 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors66 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors67 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors68 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors69 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors70 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors71 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors72 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors73 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors74 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors75 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors76 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors77 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors78 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors79 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors80 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors81 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors82 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors83 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors84 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors85 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors86 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors87 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors88 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors89 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors90 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors91 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors92 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors93 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors94 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors95 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors96 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors97 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors98 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors99 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors100 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors101 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors102 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors103 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors104 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors105 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors106 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors107 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors108 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors109 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors110 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors111 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors112 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors113 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors114 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors115 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors116 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors117 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors118 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors119 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors120 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors121 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors122 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors123 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors124 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors125 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors126 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors127 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors128 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors129 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors130 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors131 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors132 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors133 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors134 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors135 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors136 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors137 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors138 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors139 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors140 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors141 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors142 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors143 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors144 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors145 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors146 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors147 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors148 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors149 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors150 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors151 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors152 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors153 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors154 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors155 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors156 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors157 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors158 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors159 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors160 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors161 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors162 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors163 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors164 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors165 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors166 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors167 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors168 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors169 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors170 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors171 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors172 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors173 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors174 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors175 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors176 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors177 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors178 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors179 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors180 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors181 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors182 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors183 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors184 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors185 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors186 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors187 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors188 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors189 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors190 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors191 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors192 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors193 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors194 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors195 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors196 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors197 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors198 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors199 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors200 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors201 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors202 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors203 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors204 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors205 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors206 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors207 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors208 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors209 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors210 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors211 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors212 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors213 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors214 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors215 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors216 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors217 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors218 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors219 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors220 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors221 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors222 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors223 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors224 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors225 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors226 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors227 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors228 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors229 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors230 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors231 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors232 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors233 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors234 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors235 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors236 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors237 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors238 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors239 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors240 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors241 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors242 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors243 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors244 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors245 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors246 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors247 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors248 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors249 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors250 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors251 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors252 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors253 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors254 As modUpgradeFunctions.RGBQUAD
        Dim bmiColors255 As modUpgradeFunctions.RGBQUAD
    End Structure
    Private Const BITMAPINFO_1Length As Short = 8
    ''' <summary>
    ''' Equals 256 color entries times 4 bytes, the size of the color table in BITMAPINFO_8 after
    ''' its header.
    ''' </summary>
    Private Const BITMAPINFO_8Length As Short = 1024

    'color constants
    Public Const COLOR_SCROLLBAR As Short = 0
    ''' <summary>
    ''' Short duplicates of the system color indices, covering 0 through 24. Passing one to
    ''' ChangeSysColor needs a conversion to SYS_COLOR_VALUES.
    ''' </summary>
    Public Const COLOR_BACKGROUND As Short = 1
    Public Const COLOR_ACTIVECAPTION As Short = 2
    Public Const COLOR_INACTIVECAPTION As Short = 3
    Public Const COLOR_MENU As Short = 4
    Public Const COLOR_WINDOW As Short = 5
    Public Const COLOR_WINDOWFRAME As Short = 6
    Public Const COLOR_MENUTEXT As Short = 7
    Public Const COLOR_WINDOWTEXT As Short = 8
    Public Const COLOR_CAPTIONTEXT As Short = 9
    Public Const COLOR_ACTIVEBORDER As Short = 10
    Public Const COLOR_INACTIVEBORDER As Short = 11
    Public Const COLOR_APPWORKSPACE As Short = 12
    Public Const COLOR_HIGHLIGHT As Short = 13
    Public Const COLOR_HIGHLIGHTTEXT As Short = 14
    Public Const COLOR_BTNFACE As Short = 15
    Public Const COLOR_BTNSHADOW As Short = 16
    Public Const COLOR_GRAYTEXT As Short = 17
    Public Const COLOR_BTNTEXT As Short = 18
    Public Const COLOR_INACTIVECAPTIONTEXT As Short = 19
    Public Const COLOR_BTNHIGHLIGHT As Short = 20
    Public Const COLOR_3DDKSHADOW As Short = 21
    Public Const COLOR_3DLIGHT As Short = 22
    Public Const COLOR_INFOTEXT As Short = 23
    Public Const COLOR_INFOBK As Short = 24

    'win/GDI constants
    Public Const PRINTER_ACCESS_ADMINISTER As Short = &H4S
    ''' <summary>
    ''' Background mode for SetBkMode. With TRANSPARENT, text and hatched fills leave the existing
    ''' background visible between strokes.
    ''' </summary>
    Public Const TRANSPARENT As Short = 1S
    Private Const OPAQUE As Short = 2S
    ''' <summary>
    ''' Font quality, pitch and charset values for the LOGFONT byte fields lfQuality,
    ''' lfPitchAndFamily and lfCharSet.
    ''' </summary>
    Private Const DEFAULT_QUALITY As Short = 0S
    Private Const DRAFT_QUALITY As Short = 1S
    Private Const PROOF_QUALITY As Short = 2S
    Private Const DEFAULT_PITCH As Short = 0S
    Private Const FIXED_PITCH As Short = &H1S
    Private Const VARIABLE_PITCH As Short = &H2S
    Private Const ANSI_CHARSET As Short = 0S
    Private Const DEFAULT_CHARSET As Short = 1S
    Private Const SYMBOL_CHARSET As Short = 2S
    Private Const SHIFTJIS_CHARSET As Short = 128S
    Private Const OEM_CHARSET As Short = 255S
    Private Const LF_FULLFACESIZE As Short = 64S
    Private Const RASTER_FONTTYPE As Short = &H1S
    Private Const DEVICE_FONTTYPE As Short = &H2S
    Private Const TRUETYPE_FONTTYPE As Short = &H4S
    ''' <summary>
    ''' Matches the 32 face-name bytes lfFacename0 to lfFacename31 in LOGFONT, including the
    ''' terminating null.
    ''' </summary>
    Private Const LF_FACESIZE As Short = 32S
    ''' <summary>
    ''' FLI_ flags are tested against the bits returned by GetFontLanguageInfo.
    ''' </summary>
    Private Const FLI_MASK As Short = &H103BS
    Private Const FLI_GLYPHS As Integer = &H40000
    ''' <summary>
    ''' Return values of GetObjectType, and type arguments for GetCurrentObject.
    ''' </summary>
    Public Const OBJ_PEN As Short = 1S
    Public Const OBJ_BRUSH As Short = 2S
    Public Const OBJ_DC As Short = 3S
    Public Const OBJ_METADC As Short = 4S
    Public Const OBJ_PAL As Short = 5S
    Public Const OBJ_FONT As Short = 6S
    Public Const OBJ_BITMAP As Short = 7S
    Public Const OBJ_REGION As Short = 8S
    Public Const OBJ_METAFILE As Short = 9S
    Public Const OBJ_MEMDC As Short = 10S
    Public Const OBJ_EXTPEN As Short = 11S
    Public Const OBJ_ENHMETADC As Short = 12S
    Public Const OBJ_ENHMETAFILE As Short = 13S
    ''' <summary>
    ''' Mix modes for SetROP2. R2_XORPEN lets a shape be erased by drawing it a second time.
    ''' R2_COPYPEN is the normal mode, and GetROP2 returns the current one so it can be restored.
    ''' </summary>
    Public Const R2_BLACK As Short = 1S
    Public Const R2_NOTMERGEPEN As Short = 2S
    Public Const R2_MASKNOTPEN As Short = 3S
    Public Const R2_NOTCOPYPEN As Short = 4S
    Public Const R2_MASKPENNOT As Short = 5S
    Public Const R2_NOT As Short = 6S
    Public Const R2_XORPEN As Short = 7S
    Public Const R2_NOTMASKPEN As Short = 8S
    Public Const R2_GridMaskPen As Short = 9S
    Public Const R2_NOTXORPEN As Short = 10S
    Public Const R2_NOP As Short = 11S
    Public Const R2_MERGENOTPEN As Short = 12S
    Public Const R2_COPYPEN As Short = 13S
    Public Const R2_MERGEPENNOT As Short = 14S
    Public Const R2_MERGEPEN As Short = 15S
    Public Const R2_WHITE As Short = 16S
    ''' <summary>
    ''' Fill modes for SetPolyFillMode, CreatePolygonRgn and Polygon.
    ''' </summary>
    Public Const ALTERNATE As Short = 1S
    Public Const WINDING As Short = 2S
    Public Const ABSOLUTE As Short = 1S
    Public Const RELATIVE As Short = 2S
    ''' <summary>
    ''' Stock object indices. NULL_BRUSH and HOLLOW_BRUSH are the same value.
    ''' </summary>
    Public Const WHITE_BRUSH As Short = 0S
    Public Const LTGRAY_BRUSH As Short = 1S
    Public Const GRAY_BRUSH As Short = 2S
    Public Const DKGRAY_BRUSH As Short = 3S
    Public Const BLACK_BRUSH As Short = 4S
    Public Const NULL_BRUSH As Short = 5S
    Public Const HOLLOW_BRUSH As Short = 5S
    Public Const WHITE_PEN As Short = 6S
    Public Const BLACK_PEN As Short = 7S
    Public Const NULL_PEN As Short = 8S
    Public Const OEM_FIXED_FONT As Short = 10S
    Public Const ANSI_FIXED_FONT As Short = 11S
    Public Const ANSI_VAR_FONT As Short = 12S
    Public Const SYSTEM_FONT As Short = 13S
    Public Const DEVICE_DEFAULT_FONT As Short = 14S
    Public Const DEFAULT_PALETTE As Short = 15S
    Public Const SYSTEM_FIXED_FONT As Short = 16S
    ''' <summary>
    ''' Pen style bits for CreatePen and ExtCreatePen. The style, end-cap, join and type groups are
    ''' combined with Or, and each mask isolates its own group.
    ''' </summary>
    Public Const PS_SOLID As Short = 0S
    Public Const PS_DASH As Short = 1S
    Public Const PS_DOT As Short = 2S
    Public Const PS_DASHDOT As Short = 3S
    Public Const PS_DASHDOTDOT As Short = 4S
    Public Const PS_NULL As Short = 5S
    Public Const PS_INSIDEFRAME As Short = 6S
    Public Const PS_USERSTYLE As Short = 7S
    Public Const PS_ALTERNATE As Short = 8S
    Public Const PS_STYLE_MASK As Short = &HFS
    Public Const PS_ENDCAP_ROUND As Short = &H0S
    Public Const PS_ENDCAP_SQUARE As Short = &H100S
    Public Const PS_ENDCAP_FLAT As Short = &H200S
    Public Const PS_ENDCAP_MASK As Short = &HF00S
    Public Const PS_JOIN_ROUND As Short = &H0S
    Public Const PS_JOIN_BEVEL As Short = &H1000S
    Public Const PS_JOIN_MITER As Short = &H2000S
    ''' <summary>
    ''' &amp;HF000S is -4096 as a Short. When it is mixed with Integer values such as PS_GEOMETRIC
    ''' it widens with sign extension to &amp;HFFFFF000.
    ''' </summary>
    Public Const PS_JOIN_MASK As Short = &HF000S
    Public Const PS_COSMETIC As Short = &H0S
    ''' <summary>
    ''' Declared as Integer because &amp;H10000 does not fit in a Short.
    ''' </summary>
    Public Const PS_GEOMETRIC As Integer = &H10000
    Public Const PS_TYPE_MASK As Integer = &HF0000
    ''' <summary>
    ''' Brush styles for the LOGBRUSH passed to ExtCreatePen. BS_NULL and BS_HOLLOW are the same
    ''' value.
    ''' </summary>
    Public Const BS_SOLID As Short = 0S
    Public Const BS_NULL As Short = 1S
    Public Const BS_HOLLOW As Short = 1S
    Public Const BS_HATCHED As Short = 2S
    Public Const BS_PATTERN As Short = 3S
    Public Const BS_INDEXED As Short = 4S
    Public Const BS_DIBPATTERN As Short = 5S
    Public Const BS_DIBPATTERNPT As Short = 6S
    Public Const BS_PATTERN8X8 As Short = 7S
    Public Const BS_DIBPATTERN8X8 As Short = 8S
    ''' <summary>
    ''' uiFlags for GetGuiResources, selecting GDI or USER object counts.
    ''' </summary>
    Public Const GR_GDIOBJECTS As Integer = 0
    Public Const GR_USEROBJECTS As Integer = 1
    ''' <summary>
    ''' GlobalAlloc flags. Memory for the clipboard, including METAFILEPICT blocks used with
    ''' CF_METAFILEPICT, is allocated moveable and reached through GlobalLock.
    ''' </summary>
    Public Const GMEM_MOVEABLE As Short = &H2S
    Public Const CF_METAFILEPICT As Short = &H3S
    Public Const GMEM_ZEROINIT As Short = &H40S
    Public Const HS_SOLID As Short = 8S
    Public Const DSS_DISABLED As Short = 32S
    Public Const DSS_MONO As Short = 128S
    Public Const DSS_NORMAL As Short = 0S
    ''' <summary>
    ''' &amp;H8000S is -32768 as a Short, so it widens to a negative Integer when combined with
    ''' other DrawState flags.
    ''' </summary>
    Public Const DSS_RIGHT As Short = &H8000S
    Public Const DSS_UNION As Short = 16S
    ''' <summary>
    ''' DST_ values choose what DrawState draws, and DSS_ values how it draws it. Both are combined
    ''' in its last argument.
    ''' </summary>
    Public Const DST_BITMAP As Short = 4S
    Public Const DST_COMPLEX As Short = 0S
    Public Const DST_ICON As Short = 3S
    Public Const DST_PREFIXTEXT As Short = 2S
    Public Const DST_TEXT As Short = 1S
    ''' <summary>
    ''' Return codes of the region functions such as CombineRgn and GetClipRgn.
    ''' </summary>
    Public Const ERRORAPI As Short = 0S
    Public Const NULLREGION As Short = 1S
    Public Const SIMPLEREGION As Short = 2S
    Public Const COMPLEXREGION As Short = 3S
    ''' <summary>
    ''' Equals the literal 1 passed as the show command by SendMail and OpenWeb.
    ''' </summary>
    Public Const SW_SHOWNORMAL As Short = 1S

    ''' <summary>
    ''' Eight Integers, 32 bytes. dwLength must hold that size before GlobalMemoryStatus fills in
    ''' the other fields.
    ''' </summary>
    Public Structure MEMORYSTATUS
        Dim dwLength As Integer
        Dim dwMemoryLoad As Integer
        Dim dwTotalPhys As Integer
        Dim dwAvailPhys As Integer
        Dim dwTotalPageFile As Integer
        Dim dwAvailPageFile As Integer
        Dim dwTotalVirtual As Integer
        Dim dwAvailVirtual As Integer
    End Structure

    ''' <summary>
    ''' OpenPrinter's pDefault is declared as an Integer here, so this structure can only reach that
    ''' call through its address.
    ''' </summary>
    Public Structure PRINTER_DEFAULTS
        Dim pDatatype As String
        Dim pDevMode As Integer
        Dim DesiredAccess As Integer
    End Structure

    ''' <summary>
    ''' Used by StartDocPrinter at level 1. The three strings are marshaled as ANSI because that
    ''' call is bound to StartDocPrinterA.
    ''' </summary>
    Public Structure DOC_INFO_1
        Dim pDocName As String
        Dim pOutputFile As String
        Dim pDatatype As String
    End Structure

    ''' <summary>
    ''' cbSize must be set to the marshaled size of the structure before StartDoc is called.
    ''' </summary>
    Public Structure DOCINFO
        Dim cbSize As Integer
        Dim lpszDocName As String
        Dim lpszOutput As String
    End Structure

    ''' <summary>
    ''' ANSI layout matching GetTextMetricsA, with the character fields held as single bytes.
    ''' </summary>
    Public Structure TEXTMETRIC
        Dim tmHeight As Integer
        Dim tmAscent As Integer
        Dim tmDescent As Integer
        Dim tmInternalLeading As Integer
        Dim tmExternalLeading As Integer
        Dim tmAveCharWidth As Integer
        Dim tmMaxCharWidth As Integer
        Dim tmWeight As Integer
        Dim tmOverhang As Integer
        Dim tmDigitizedAspectX As Integer
        Dim tmDigitizedAspectY As Integer
        Dim tmFirstChar As Byte
        Dim tmLastChar As Byte
        Dim tmDefaultChar As Byte
        Dim tmBreakChar As Byte
        Dim tmItalic As Byte
        Dim tmUnderlined As Byte
        Dim tmStruckOut As Byte
        Dim tmPitchAndFamily As Byte
        Dim tmCharSet As Byte
    End Structure

    ''' <summary>
    ''' ANSI LOGFONT. The face name occupies 32 separate byte fields so the layout is fixed without
    ''' an array attribute, and the name must be null-terminated within them.
    ''' </summary>
    Public Structure LOGFONT
        Dim lfHeight As Integer
        Dim lfWidth As Integer
        Dim lfEscapement As Integer
        Dim lfOrientation As Integer
        Dim lfWeight As Integer
        Dim lfItalic As Byte
        Dim lfUnderline As Byte
        Dim lfStrikeOut As Byte
        Dim lfCharSet As Byte
        Dim lfOutPrecision As Byte
        Dim lfClipPrecision As Byte
        Dim lfQuality As Byte
        Dim lfPitchAndFamily As Byte
        Dim lfFacename0 As Byte
        Dim lfFacename1 As Byte
        Dim lfFacename2 As Byte
        Dim lfFacename3 As Byte
        Dim lfFacename4 As Byte
        Dim lfFacename5 As Byte
        Dim lfFacename6 As Byte
        Dim lfFacename7 As Byte
        Dim lfFacename8 As Byte
        Dim lfFacename9 As Byte
        Dim lfFacename10 As Byte
        Dim lfFacename11 As Byte
        Dim lfFacename12 As Byte
        Dim lfFacename13 As Byte
        Dim lfFacename14 As Byte
        Dim lfFacename15 As Byte
        Dim lfFacename16 As Byte
        Dim lfFacename17 As Byte
        Dim lfFacename18 As Byte
        Dim lfFacename19 As Byte
        Dim lfFacename20 As Byte
        Dim lfFacename21 As Byte
        Dim lfFacename22 As Byte
        Dim lfFacename23 As Byte
        Dim lfFacename24 As Byte
        Dim lfFacename25 As Byte
        Dim lfFacename26 As Byte
        Dim lfFacename27 As Byte
        Dim lfFacename28 As Byte
        Dim lfFacename29 As Byte
        Dim lfFacename30 As Byte
        Dim lfFacename31 As Byte
    End Structure

    Public Enum EPrintDialog
        ''' <summary>
        ''' Flag values for the flags field of PrintDlg. PD_USEDEVMODECOPIES and
        ''' PD_USEDEVMODECOPIESANDCOLLATE have the same value.
        ''' </summary>
        PD_ALLPAGES = &H0S
        PD_SELECTION = &H1S
        PD_PAGENUMS = &H2S
        PD_NOSELECTION = &H4S
        PD_NOPAGENUMS = &H8S
        PD_COLLATE = &H10S
        PD_PRINTTOFILE = &H20S
        PD_PRINTSETUP = &H40S
        PD_NOWARNING = &H80S
        PD_RETURNDC = &H100S
        PD_RETURNIC = &H200S
        PD_RETURNDEFAULT = &H400S
        PD_SHOWHELP = &H800S
        PD_ENABLEPRINTHOOK = &H1000S
        PD_ENABLESETUPHOOK = &H2000S
        PD_ENABLEPRINTTEMPLATE = &H4000S
        PD_ENABLESETUPTEMPLATE = &H8000S
        PD_ENABLEPRINTTEMPLATEHANDLE = &H10000
        PD_ENABLESETUPTEMPLATEHANDLE = &H20000
        PD_USEDEVMODECOPIES = &H40000
        PD_USEDEVMODECOPIESANDCOLLATE = &H40000
        PD_DISABLEPRINTTOFILE = &H80000
        PD_HIDEPRINTTOFILE = &H100000
        PD_NONETWORKBUTTON = &H200000
    End Enum

    ''' <summary>
    ''' Field order and types follow the PrintDlgA argument passed by reference. lStructSize must be
    ''' set to the structure size, and hDevMode and hDevNames are global memory handles that the
    ''' caller frees after the dialog.
    ''' </summary>
    Public Structure PrintDlg
        Dim lStructSize As Integer
        Dim hWndOwner As Integer
        Dim hDevMode As Integer
        Dim hDevNames As Integer
        Dim hDC As Integer
        Dim flags As Integer
        Dim nFromPage As Short
        Dim nToPage As Short
        Dim nMinPage As Short
        Dim nMaxPage As Short
        Dim nCopies As Short
        Dim hInstance As Integer
        Dim lCustData As Integer
        Dim lpfnPrintHook As Integer
        Dim lpfnSetupHook As Integer
        Dim lpPrintTemplateName As String
        Dim lpSetupTemplateName As String
        Dim hPrintTemplate As Integer
        Dim hSetupTemplate As Integer
    End Structure

    ''' <summary>
    ''' Width and height pair returned by the twips/pixel converters.
    ''' </summary>
    Public Structure ScTw
        Dim Width As Integer
        Dim Height As Integer
    End Structure

    ''' <summary>
    ''' Converts with fixed scale factors of 1, so the result equals the input. For example xwert
    ''' 1440 and ywert 720 give Width 1440 and Height 720. The ByRef arguments are not modified.
    ''' </summary>
    Public Function Twipstopixel(ByRef xwert As Integer, ByRef ywert As Integer) As ScTw
        Dim xscale As Integer, yscale As Integer
        xscale = 1
        yscale = 1

        Twipstopixel = New ScTw
        ' "/" produces a Double, which is rounded back to Integer on assignment. With a divisor of
        ' 1 nothing is lost.
        Twipstopixel.Width = xwert / xscale
        Twipstopixel.Height = ywert / yscale
    End Function

    ''' <summary>
    ''' Mirror of Twipstopixel using multiplication. With both factors at 1 it returns the inputs
    ''' unchanged.
    ''' </summary>
    Private Function PixelToTwips(ByRef xwert As Integer, ByRef ywert As Integer) As ScTw

        PixelToTwips = New ScTw
        Dim xscale As Integer, yscale As Integer
        xscale = 1
        yscale = 1

        PixelToTwips.Width = xwert * xscale
        PixelToTwips.Height = ywert * yscale
    End Function

    ''' <summary>
    ''' Codes of 256 and above are shifted down by 256 before the lookup. For example &amp;H108
    ''' becomes 8, the COLOR_WINDOWTEXT index.
    ''' </summary>
    Public Function GetSystemColorX(ByRef iClr As Short) As Integer 'die API geht nur bis 24
        If iClr < 256 Then 'da bistu richtig
        Else
            GetSystemColorX = GetSysColor(iClr - &H100S)
        End If
    End Function

    ''' <summary>
    ''' Draws text with the wide API into rct. An empty string returns 0 without calling DrawTextW.
    ''' </summary>
    Public Function pDrawText(ByVal lhDC As Integer, ByVal sText As String, ByRef rct As Win.RECT, ByVal lFlags As Integer) As Integer
        If modUpgradeFunctions.LenB(sText) <> 0 Then
            ' A count of -1 makes DrawTextW read up to the terminating null itself. rct stays
            ' ByRef so that flags such as DT_CALCRECT can write the measured rectangle back to the
            ' caller.
            pDrawText = DrawTextW(lhDC, modUpgradeFunctions.StrPtr(sText), -1, rct, lFlags)
        End If
    End Function

    ''' <summary>
    ''' Wide-character text output at X, Y. An empty string returns 0 without a GDI call.
    ''' </summary>
    Public Function pTextOut(ByVal lhDC As Integer, ByVal X As Integer, ByVal Y As Integer, ByRef sText As String) As Integer
        If Len(sText) Then
            ' Passes the character count explicitly, so the text does not need a terminating null.
            pTextOut = TextOutW(lhDC, X, Y, modUpgradeFunctions.StrPtr(sText), Len(sText))
        End If
    End Function

    ''' <summary>
    ''' Creates a 32-bit top-down DIB section of the given size for hDC and returns its handle. It
    ''' returns 0 for a non-positive width or height, or when GDI fails. The caller owns the handle
    ''' and releases it with DeleteObject.
    ''' </summary>
    Public Function CreateDIBSectionBitmap(ByRef hDC As Integer, ByRef lWidth As Integer, ByRef lHeigth As Integer) As Integer
        Dim hDib As Integer
        Dim bmi As BITMAPINFO
        ' Either dimension at zero or below skips creation, leaving the function's default result
        ' of 0.
        If lWidth <= 0 Or lHeigth <= 0 Then
        Else
            With bmi.Header
                ' 32 bits per pixel means 4 bytes per pixel with no color table, and rows need no
                ' padding.
                .biBitCount = 32
                .biPlanes = 1
                ' 40 is the size of BITMAPINFOHEADER, which tells GDI which header version
                ' follows.
                .biSize = 40
                .biWidth = lWidth
                ' Negating the height makes the DIB top-down, so row 0 is the top scan line,
                ' matching device coordinates.
                .biHeight = -lHeigth
                .biCompression = BI_RGB
                ' Four bytes per pixel. For example 100 x 50 gives 20000 bytes. Very large sizes
                ' such as 30000 x 30000 exceed the Integer range, which raises an
                ' OverflowException while overflow checks are on.
                .biSizeImage = lWidth * lHeigth * 4
                .biClrUsed = 0
                .biClrImportant = 0
                .biXPelsPerMeter = 0
                .biYPelsPerMeter = 0
            End With
            ' Usage 0 is DIB_RGB_COLORS. The remaining arguments are 0, so no bit-pointer
            ' variable, section handle or offset is supplied and the bitmap is reached only
            ' through the returned handle.
            hDib = CreateDIBSection(hDC, bmi, 0, 0, 0, 0)
            CreateDIBSectionBitmap = hDib
        End If
    End Function

    ''' <summary>
    ''' Copies a width x height area from the top-left of hDC into a temporary form's picture box
    ''' image and saves it to sPicFile. It returns whether that file exists afterwards.
    ''' </summary>
    Public Function SavehDCPicture(ByRef hDC As Integer, ByRef lWidth As Integer, ByRef lHeight As Integer, ByRef sPicFile As String) As Boolean
        Dim hdcDest As Integer
        Dim frm As New FrmImageX
        frm.Picture1.Width = lWidth
        frm.Picture1.Height = lHeight
        ' Expected to give Picture1 an Image of the size just set. Graphics.FromImage on the next
        ' line needs one.
        modUpgradeFunctions.InitPictureboxImage(frm.Picture1)
        Dim g As Graphics = Graphics.FromImage(frm.Picture1.Image)
        ' GetHdc locks the Graphics for GDI use. Until ReleaseHdc, no other Graphics call on g may
        ' be made.
        hdcDest = CInt(g.GetHdc())
        ' Copies from the source DC's origin to the destination origin, pixel for pixel, without
        ' stretching.
        BitBlt(hdcDest, 0, 0, lWidth, lHeight, hDC, 0, 0, SRCCOPY)
        ' Any previous file is deleted first, so the IsFile check at the end reflects this save
        ' and not an older file.
        LibFileIO.DeleteFile(sPicFile)
        ' The HDC is released before the image is saved. Only then are the GDI pixels written into
        ' the image, and the Graphics lock is lifted.
        g.ReleaseHdc()
        g.Dispose()
        frm.Picture1.Image.Save(sPicFile)
        ' The result comes from checking the file on disk, not from Save itself. A failed save
        ' would raise an exception before this point.
        SavehDCPicture = LibFileIO.IsFile(sPicFile)
        ' The image and the temporary form are disposed here. The returned flag depends only on
        ' the file already written.
        frm.Picture1.Image.Dispose()
        frm.Dispose()
    End Function
End Module
