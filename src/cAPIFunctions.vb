Imports System.Runtime.InteropServices

''' <summary>
''' Win32 API の宣言（user32 / gdi32 / kernel32 / shell32）。ハンドルと DC は Integer で受け渡す。
''' </summary>
Module cAPIFunctions

#Region "構造体"
    ''' <summary>
    ''' Same layout as the Win32 RECT: four 32-bit edges in the order left, top, right, bottom. The
    ''' declarations below pass it ByRef so the API can read it and write back to it.
    ''' </summary>
    Public Structure RECTEx
        Public intLeft As Integer
        Public intTop As Integer
        Public intRight As Integer
        Public intBottom As Integer
    End Structure

    ' RichEdit の CHARFORMATA
    Public Structure CharFormat
        ''' <summary>
        ''' The control reads cbSize to tell which structure version it received, so set it to
        ''' Marshal.SizeOf of this structure before sending.
        ''' </summary>
        Public cbSize As Integer
        ''' <summary>
        ''' Only members whose bits are set in dwMask are applied; for example, bold needs CFE_BOLD
        ''' in dwEffects together with the matching mask bit.
        ''' </summary>
        Public dwMask As Integer
        Public dwEffects As Integer
        ''' <summary>
        ''' The height is in twips, 1/1440 inch, so a 12-point font is 240.
        ''' </summary>
        Public yHeight As Integer
        Public yOffset As Integer
        ''' <summary>
        ''' Uses the same packed red + green*256 + blue*65536 value that RGB builds.
        ''' </summary>
        Public crTextColor As Integer
        Public bCharSet As Byte
        Public bPitchAndFamily As Byte
        ''' <summary>
        ''' Marshalled as a fixed inline buffer of 32 characters; a longer face name is cut off.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=32)> Public szFaceName As String
    End Structure

    Public Structure SHFILEOPSTRUCT
        Public hwnd As Integer
        Public wFunc As Integer
        ''' <summary>
        ''' The path list in pFrom (and in pTo) must end with two null characters: one after each
        ''' path and one extra at the end.
        ''' </summary>
        Public pFrom As String
        Public pTo As String
        ''' <summary>
        ''' A Short to match the 16-bit flags field of the native structure.
        ''' </summary>
        Public fFlags As Short
        Public fAnyOperationsAborted As Integer
        Public hNameMappings As Integer
        Public lpszProgressTitle As String
    End Structure

    ' FILETIME は Long で持つ（Pack 4 で Win32 の並びに合わせる）
    <StructLayout(LayoutKind.Sequential, Pack:=4)> Public Structure tagWIN32_FIND_DATA
        Public dwFileAttributes As Integer
        ''' <summary>
        ''' Each time is a 64-bit count of 100-nanosecond intervals since the start of 1601 (UTC).
        ''' </summary>
        Public ftCreationTime As Long
        Public ftLastAccessTime As Long
        Public ftLastWriteTime As Long
        ''' <summary>
        ''' Size in bytes is nFileSizeHigh * 2^32 + nFileSizeLow, with the low part read as
        ''' unsigned; High 1 and Low 0 give 4294967296.
        ''' </summary>
        Public nFileSizeHigh As Integer
        Public nFileSizeLow As Integer
        Public dwReserved0 As Integer
        Public dwReserved1 As Integer
        ''' <summary>
        ''' A fixed inline buffer of 260 characters, the Win32 maximum path length; cAlternate holds
        ''' the 14-character short name.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public cFileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternate As String
    End Structure

    Public Structure BLENDFUNCTION
        Public BlendOp As Byte
        Public BlendFlags As Byte
        ''' <summary>
        ''' 0 makes the source fully transparent and 255 fully opaque.
        ''' </summary>
        Public SourceConstantAlpha As Byte
        Public AlphaFormat As Byte
    End Structure

    ' ENHMETAHEADER の先頭部分（rclBounds まで）
    Private Structure ENHMETAHEADER
        ''' <summary>
        ''' Field order must stay as it is: rclBounds follows iType and nSize at byte offset 8, as
        ''' in the native header.
        ''' </summary>
        Public iType As Integer
        Public nSize As Integer
        Public rclBounds As RECTEx
    End Structure
#End Region

#Region "定数"
    ''' <summary>
    ''' FW_NORMAL and FW_BOLD go to the CreateFont weight argument, SHIFTJIS_CHARSET to its
    ''' character set argument, and PS_SOLID to CreatePen.
    ''' </summary>
    Public Enum DRGDefine
        PS_SOLID = 0
        MM_TEXT = 1
        SHIFTJIS_CHARSET = 128
        FW_NORMAL = 400
        FW_BOLD = 700
    End Enum

    Public Enum GDI_EXTFLOODFILL
        FLOODFILLBORDER = 0
    End Enum

    Public Enum WindowsSetPositionKind
        ''' <summary>
        ''' Same values as the SWP_ and HWND_TOP constants below, so either form can be passed to
        ''' SetWindowPos.
        ''' </summary>
        SWP_NOSIZE = &H1
        SWP_NOMOVE = &H2
    End Enum

    Public Enum WindowStateDiv
        SW_SHOWNORMAL = 1
    End Enum

    Public Enum WindowWaveKind
        HWND_TOP = 0
    End Enum

    Public Enum BrushStyle
        BS_SOLID = 0
    End Enum

    Public Enum HatchStyles
        HS_HORIZONTAL = 0
    End Enum

    ''' <summary>
    ''' A raster operation for BitBlt and StretchBlt that copies source pixels straight to the
    ''' destination.
    ''' </summary>
    Public Const SRCCOPY As Integer = &HCC0020
    Public Const BI_RGB As Integer = 0
    Public Const DIB_RGB_COLORS As Integer = 0
    Public Const DIB_PAL_COLORS As Integer = 1
    ''' <summary>
    ''' After StretchBlt mode is set to HALFTONE, Win32 requires SetBrushOrgEx to be called to
    ''' realign the brush origin.
    ''' </summary>
    Public Const HALFTONE As Integer = 4
    Public Const MM_TEXT As Integer = 1
    Public Const TRANSPARENT As Integer = 1
    Public Const OUT_DEFAULT_PRECIS As Integer = 0
    Public Const CLIP_DEFAULT_PRECIS As Integer = 0
    Public Const DEFAULT_QUALITY As Integer = 0
    Public Const DT_WORDBREAK As Integer = &H10
    ''' <summary>
    ''' The DT_ flags are combined with Or; with DT_CALCRECT, DrawTextEx only measures and writes
    ''' the needed height back into the rectangle, so DT_WORDBREAK Or DT_CALCRECT (&amp;H410)
    ''' measures wrapped text.
    ''' </summary>
    Public Const DT_CALCRECT As Integer = &H400
    Public Const DT_EDITCONTROL As Integer = &H2000
    Public Const SM_CXEDGE As Integer = 45
    Public Const SM_CYEDGE As Integer = 46
    ''' <summary>
    ''' The EM_ messages are sent through the SendMessage aliases below, which have the matching
    ''' lParam type.
    ''' </summary>
    Public Const EM_SETRECT As Integer = &HB3
    Public Const EM_GETLINECOUNT As Integer = &HBA
    Public Const EM_SETCHARFORMAT As Integer = &H444
    ''' <summary>
    ''' Passed as wParam with EM_SETCHARFORMAT so the format applies to all text in the control, not
    ''' just the selection.
    ''' </summary>
    Public Const SCF_ALL As Integer = &H4
    Public Const CFE_BOLD As Integer = &H1
    Public Const CFE_UNDERLINE As Integer = &H4
    Public Const MB_OK As Integer = &H0
    Public Const MB_ICONEXCLAMATION As Integer = &H30
    Public Const MB_ICONASTERISK As Integer = &H40
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const HWND_TOP As Integer = 0
    ''' <summary>
    ''' Attribute bits are tested with And, for example (dwFileAttributes And FILE_ATTRIBUTE_HIDDEN)
    ''' &lt;&gt; 0.
    ''' </summary>
    Public Const FILE_ATTRIBUTE_HIDDEN As Integer = &H2
    Public Const FILE_ATTRIBUTE_SYSTEM As Integer = &H4
    ''' <summary>
    ''' FO_ values go in SHFILEOPSTRUCT.wFunc.
    ''' </summary>
    Public Const FO_COPY As Integer = &H2
    Public Const FO_RENAME As Integer = &H4
    ''' <summary>
    ''' Paper codes are Short to match the 16-bit paper size field of the Win32 device mode
    ''' structure.
    ''' </summary>
    Public Const DMPAPER_A3 As Short = 8
    Public Const DMPAPER_B4 As Short = 12
#End Region

#Region "user32"
    Public Declare Function GetSystemMetrics Lib "user32" (ByVal nIndex As Integer) As Integer
    Public Declare Function MessageBeep Lib "user32" (ByVal wType As Integer) As Integer
    Public Declare Function GetDesktopWindow Lib "user32" () As Integer
    Public Declare Function GetClientRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECTEx) As Integer
    Public Declare Function SetWindowPos Lib "user32" (ByVal hwnd As Integer, ByVal hWndInsertAfter As Integer, ByVal x As Integer, ByVal y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal wFlags As Integer) As Integer
    Public Declare Function LockWindowUpdate Lib "user32" (ByVal hwndLock As Integer) As Integer
    Public Declare Function MsgWaitForMultipleObjects Lib "user32" (ByVal nCount As Integer, ByVal pHandles As Integer, ByVal fWaitAll As Integer, ByVal dwMilliseconds As Integer, ByVal dwWakeMask As Integer) As Integer
    ''' <summary>
    ''' The three SendMessageA aliases differ only in their lParam type, so each message gets a
    ''' pointer to the structure or Integer it expects.
    ''' </summary>
    Public Declare Function SendMessageCharFormat Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As CharFormat) As Integer
    Public Declare Function SendMessageRectangle Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As RECTEx) As Integer
    Public Declare Function SendMessageByRefInt Lib "user32" Alias "SendMessageA" (ByVal hwnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    ''' <summary>
    ''' n = -1 tells DrawTextEx that the string is null-terminated; lpRect is ByRef so the result of
    ''' a DT_CALCRECT measurement comes back in it.
    ''' </summary>
    Public Declare Function DrawTextExLong Lib "user32" Alias "DrawTextExA" (ByVal hdc As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpsz As String, ByVal n As Integer, ByRef lpRect As RECTEx, ByVal un As Integer, ByVal lpDrawTextParams As Integer) As Integer
    Public Declare Function FillRect Lib "user32" (ByVal hdc As Integer, ByRef lpRect As RECTEx, ByVal hBrush As Integer) As Integer
    Public Declare Function SetRect Lib "user32" (ByRef lpRect As RECTEx, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Public Declare Function SetRectEmpty Lib "user32" (ByRef lpRect As RECTEx) As Integer
    Public Declare Function CopyRect Lib "user32" (ByRef lpDestRect As RECTEx, ByRef lpSourceRect As RECTEx) As Integer
    Public Declare Function InflateRect Lib "user32" (ByRef lpRect As RECTEx, ByVal x As Integer, ByVal y As Integer) As Integer
    Public Declare Function OffsetRect Lib "user32" (ByRef lpRect As RECTEx, ByVal x As Integer, ByVal y As Integer) As Integer
    ''' <summary>
    ''' IsRectEmpty and PtInRect return nonzero for true; a point on the right or bottom edge counts
    ''' as outside the rectangle.
    ''' </summary>
    Public Declare Function IsRectEmpty Lib "user32" (ByRef lpRect As RECTEx) As Integer
    Public Declare Function PtInRect Lib "user32" (ByRef lpRect As RECTEx, ByVal x As Integer, ByVal y As Integer) As Integer
#End Region

#Region "gdi32"
    ''' <summary>
    ''' A memory DC from CreateCompatibleDC is freed with DeleteDC. SelectObject returns the object
    ''' it replaced, which must be selected back before the new object is freed with DeleteObject.
    ''' </summary>
    Public Declare Function CreateCompatibleDC Lib "gdi32" (ByVal hdc As Integer) As Integer
    Public Declare Function DeleteDC Lib "gdi32" (ByVal hdc As Integer) As Integer
    Public Declare Function SelectObject Lib "gdi32" (ByVal hdc As Integer, ByVal hObject As Integer) As Integer
    Public Declare Function DeleteObject Lib "gdi32" (ByVal hObject As Integer) As Integer
    Public Declare Function GetStockObject Lib "gdi32" (ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' nCount gives the number of bytes to copy into lpObject, so pass the marshalled size of
    ''' BitmapEx.
    ''' </summary>
    Public Declare Function GetBitmapObject Lib "gdi32" Alias "GetObjectA" (ByVal hObject As Integer, ByVal nCount As Integer, ByRef lpObject As BitmapEx) As Integer
    Public Declare Function GetDeviceCaps Lib "gdi32" (ByVal hdc As Integer, ByVal nIndex As Integer) As Integer
    ''' <summary>
    ''' The address of the new pixel bits is written to lplpVoid.
    ''' </summary>
    Public Declare Function CreateDIBSection Lib "gdi32" (ByVal hdc As Integer, ByRef pBitmapInfo As BITMAPINFO, ByVal un As Integer, ByRef lplpVoid As Integer, ByVal handle As Integer, ByVal dw As Integer) As Integer
    Public Declare Function SetDIBColorTable Lib "gdi32" (ByVal hdc As Integer, ByVal un1 As Integer, ByVal un2 As Integer, ByRef pcRGBQuad As RGBQUAD) As Integer
    Public Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal dwRop As Integer) As Integer
    Public Declare Function StretchBlt Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal hSrcDC As Integer, ByVal xSrc As Integer, ByVal ySrc As Integer, ByVal nSrcWidth As Integer, ByVal nSrcHeight As Integer, ByVal dwRop As Integer) As Integer
    Public Declare Function PatBlt Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal dwRop As Integer) As Integer
    Public Declare Function SetStretchBltMode Lib "gdi32" (ByVal hdc As Integer, ByVal nStretchMode As Integer) As Integer
    Public Declare Function SetBrushOrgEx Lib "gdi32" (ByVal hdc As Integer, ByVal nXOrg As Integer, ByVal nYOrg As Integer, ByVal lppt As Integer) As Integer
    Public Declare Function SetBkMode Lib "gdi32" (ByVal hdc As Integer, ByVal nBkMode As Integer) As Integer
    Public Declare Function SetMapMode Lib "gdi32" (ByVal hdc As Integer, ByVal nMapMode As Integer) As Integer
    Public Declare Function SetTextColor Lib "gdi32" (ByVal hdc As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function SetROP2 Lib "gdi32" (ByVal hdc As Integer, ByVal nDrawMode As Integer) As Integer
    Public Declare Function CreatePen Lib "gdi32" (ByVal nPenStyle As Integer, ByVal nWidth As Integer, ByVal crColor As Integer) As Integer
    Public Declare Function CreateSolidBrush Lib "gdi32" (ByVal crColor As Integer) As Integer
    ''' <summary>
    ''' A negative nHeight asks for that character height and a positive one for that cell height;
    ''' free the returned font with DeleteObject once it is no longer selected.
    ''' </summary>
    Public Declare Function CreateFont Lib "gdi32" Alias "CreateFontA" (ByVal nHeight As Integer, ByVal nWidth As Integer, ByVal nEscapement As Integer, ByVal nOrientation As Integer, ByVal fnWeight As Integer, ByVal fdwItalic As Integer, ByVal fdwUnderline As Integer, ByVal fdwStrikeOut As Integer, ByVal fdwCharSet As Integer, ByVal fdwOutputPrecision As Integer, ByVal fdwClipPrecision As Integer, ByVal fdwQuality As Integer, ByVal fdwPitchAndFamily As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpszFace As String) As Integer
    ''' <summary>
    ''' cbString counts bytes of the ANSI string, so a two-byte character counts as 2.
    ''' </summary>
    Public Declare Function GetTextExtentPoint32 Lib "gdi32" Alias "GetTextExtentPoint32A" (ByVal hdc As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpsz As String, ByVal cbString As Integer, ByRef lpSize As Size) As Integer
    Public Declare Function MoveToEx Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByRef lpPoint As Point) As Integer
    Public Declare Function LineTo Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer) As Integer
    ''' <summary>
    ''' Renamed so it does not clash with System.Drawing.Rectangle; the right and bottom edges are
    ''' not drawn inside the shape.
    ''' </summary>
    Public Declare Function RectangleEx Lib "gdi32" Alias "Rectangle" (ByVal hdc As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Public Declare Function Ellipse Lib "gdi32" (ByVal hdc As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Public Declare Function Arc Lib "gdi32" (ByVal hdc As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer, ByVal X3 As Integer, ByVal Y3 As Integer, ByVal X4 As Integer, ByVal Y4 As Integer) As Integer
    ''' <summary>
    ''' With FLOODFILLBORDER, filling spreads from x, y until it meets crColor.
    ''' </summary>
    Public Declare Function ExtFloodFill Lib "gdi32" (ByVal hdc As Integer, ByVal x As Integer, ByVal y As Integer, ByVal crColor As Integer, ByVal wFillType As Integer) As Integer
    Public Declare Function ExcludeClipRect Lib "gdi32" (ByVal hdc As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    Private Declare Function IntersectClipRect Lib "gdi32" (ByVal hdc As Integer, ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Integer
    ''' <summary>
    ''' Passing 0 as hRgn removes the clip region from the DC.
    ''' </summary>
    Public Declare Function SelectClipRgn Lib "gdi32" (ByVal hdc As Integer, ByVal hRgn As Integer) As Integer
    Public Declare Function GetEnhMetaFile Lib "gdi32" Alias "GetEnhMetaFileA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpszMetaFile As String) As Integer
    Public Declare Function CopyEnhMetaFile Lib "gdi32" Alias "CopyEnhMetaFileA" (ByVal hemfSrc As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpszFile As String) As Integer
    ''' <summary>
    ''' Metafile handles from GetEnhMetaFile, CopyEnhMetaFile and CloseEnhMetaFile are released with
    ''' DeleteEnhMetaFile.
    ''' </summary>
    Public Declare Function DeleteEnhMetaFile Lib "gdi32" (ByVal hemf As Integer) As Integer
    ''' <summary>
    ''' lpRect gives the picture frame in units of 0.01 mm.
    ''' </summary>
    Public Declare Function CreateEnhMetaFile Lib "gdi32" Alias "CreateEnhMetaFileA" (ByVal hdcRef As Integer, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String, ByRef lpRect As RECTEx, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDescription As String) As Integer
    Public Declare Function CloseEnhMetaFile Lib "gdi32" (ByVal hdc As Integer) As Integer
    ''' <summary>
    ''' Stretches the recorded picture to fit lpRect.
    ''' </summary>
    Private Declare Function PlayEnhMetaFile Lib "gdi32" (ByVal hdc As Integer, ByVal hemf As Integer, ByRef lpRect As RECTEx) As Integer
    ''' <summary>
    ''' cbBuffer limits how many header bytes are copied, which is what lets the partial
    ''' ENHMETAHEADER above be used.
    ''' </summary>
    Private Declare Function GetEnhMetaFileHeader Lib "gdi32" (ByVal hemf As Integer, ByVal cbBuffer As Integer, ByRef lpemh As ENHMETAHEADER) As Integer
#End Region

#Region "kernel32"
    ''' <summary>
    ''' Copies Length bytes from Source to the address in Destination, with no bounds checks.
    ''' </summary>
    Public Declare Sub CopyMemory Lib "kernel32" Alias "RtlMoveMemory" (ByVal Destination As Integer, ByVal Source As IntPtr, ByVal Length As Integer)
    ''' <summary>
    ''' Returns the byte length before the terminating null.
    ''' </summary>
    Public Declare Function lstrlenAnsi Lib "kernel32" Alias "lstrlenA" (ByVal lpString As Integer) As Integer
    Public Declare Function lstrcpyAnsi Lib "kernel32" Alias "lstrcpyA" (ByVal lpString1 As String, ByVal lpString2 As IntPtr) As Integer
    ''' <summary>
    ''' Failure returns -1 (INVALID_HANDLE_VALUE), not 0; call FindNextFile until it returns 0, then
    ''' release the handle with FindClose.
    ''' </summary>
    Public Declare Function FindFirstFile Lib "kernel32" Alias "FindFirstFileA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpFileName As String, ByRef lpFindFileData As tagWIN32_FIND_DATA) As Integer
    Public Declare Function FindNextFile Lib "kernel32" Alias "FindNextFileA" (ByVal hFindFile As Integer, ByRef lpFindFileData As tagWIN32_FIND_DATA) As Integer
    Public Declare Function FindClose Lib "kernel32" (ByVal hFindFile As Integer) As Integer
    Public Declare Function GetModuleHandle Lib "kernel32" Alias "GetModuleHandleA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpModuleName As String) As IntPtr
    ''' <summary>
    ''' Returns zero when the export is absent, so callers can check for a function such as
    ''' IsWow64Process before calling it.
    ''' </summary>
    Public Declare Function GetProcAddress Lib "kernel32" (ByVal hModule As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal lpProcName As String) As IntPtr
    Public Declare Function IsWow64Process Lib "kernel32" (ByVal hProcess As IntPtr, ByRef Wow64Process As Boolean) As Boolean
#End Region

#Region "shell32"
    ''' <summary>
    ''' Returns 0 on success; fAnyOperationsAborted is set nonzero when the user cancels.
    ''' </summary>
    Public Declare Function SHFileOperation Lib "shell32" Alias "SHFileOperationA" (ByRef lpFileOp As SHFILEOPSTRUCT) As Integer
    ''' <summary>
    ''' A return value above 32 means success.
    ''' </summary>
    Public Declare Function ShellExecute Lib "shell32" Alias "ShellExecuteA" (ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal lpOperation As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpFile As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpParameters As String, <MarshalAs(UnmanagedType.LPStr)> ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer
    Public Declare Function SHGetSpecialFolderPath Lib "shell32" Alias "SHGetSpecialFolderPathA" (ByVal hwndOwner As Integer, ByVal lpszPath As String, ByVal nFolder As Integer, ByVal fCreate As Integer) As Integer
#End Region

    ''' <summary>
    ''' 拡張メタファイルの記録範囲（rclBounds、両端を含むピクセル）の幅と高さ。
    ''' </summary>
    Public Sub GetEnhMetaFileSize(ByVal hEMF As Integer, ByRef sizex As Integer, ByRef sizey As Integer)
        ' Starts zero-filled, so only the bytes the API copies are meaningful.
        Dim emh As ENHMETAHEADER
        ' Marshal.SizeOf(emh) is 24 bytes: two Integers plus the four of RECTEx. Failure reports a
        ' size of 0 by 0.
        If GetEnhMetaFileHeader(hEMF, Marshal.SizeOf(emh), emh) = 0 Then
            sizex = 0
            sizey = 0
            Exit Sub
        End If
        ' Bounds include both edges, so intLeft 0 and intRight 99 give a width of 100.
        sizex = emh.rclBounds.intRight - emh.rclBounds.intLeft + 1
        sizey = emh.rclBounds.intBottom - emh.rclBounds.intTop + 1
    End Sub

    ''' <summary>
    ''' lpRect で切り抜いて拡張メタファイルを lpRect に再生する。
    ''' </summary>
    Public Sub ClipPlayEnhMetaFile(ByVal hDC As Integer, ByVal hEMF As Integer, ByRef lpRect As RECTEx)
        ' The DC's current clip region is narrowed and not restored here, so later drawing on hDC
        ' stays clipped until the caller resets it, for example with SelectClipRgn(hDC, 0).
        IntersectClipRect(hDC, lpRect.intLeft, lpRect.intTop, lpRect.intRight, lpRect.intBottom)
        PlayEnhMetaFile(hDC, hEMF, lpRect)
    End Sub

End Module
