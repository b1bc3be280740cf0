Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Module cPrinterSetting

    Public Enum PrintFrom
        MM_PrintFormPreview = 0     'Print from the Print Preview
        MM_PrintFromThumbnail = 1   'Print from Thubmmail
    End Enum

    Public Enum vbReportOutPut
        MM_Preview = 0              'Preview
        MM_ExcelSave = 1            'Saving in the Excel
        MM_Print = 2                'Printing
    End Enum

    Public Enum PrintType
        SinglePrint = 0             'Single Print
        DoublePrint = 1             ' Two-Sided Print
        PageFolderPrint = 2         'Sign Paper Folder Print
    End Enum

    Public Enum PageSelect          'Print Page Select
        MM_AllPage = 0              'All Page
        MM_ShownPage = 1            'Current Page
        MM_IndicatedPage = 2        'Desingated Page
    End Enum

    'Printer Seting Variable
    Public Const DM_OUT_BUFFER As Short = 2s
    Public Const IDOK As Integer = 1    'OK Button
    Public Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
    Public Const PRINTER_ACCESS_ADMINISTER As Integer = &H4
    Public Const PRINTER_ACCESS_USE As Integer = &H8
    ''' <summary>
    ''' &amp;HF0000 Or &amp;H4 Or &amp;H8 gives &amp;HF000C.
    ''' </summary>
    Public Const PRINTER_ALL_ACCESS As Integer = (STANDARD_RIGHTS_REQUIRED Or PRINTER_ACCESS_ADMINISTER Or PRINTER_ACCESS_USE)
    Public Const DC_PAPERS As Short = 2s                    'Return an array of supported paper sizes. Each entry of the array is a word value identifying a 
    'particular paper size, as described below. This value corresponds to the dmPapers member of the DEVMODE structure.
    Public Const DC_PAPERNAMES As Short = 16s                   'Return an array containing the names of the paper sizes supported by the device. Each entry 
    'of the array is a 64-byte, null-terminated character string. The string can be empty if no paper 
    'name is specified.
    Public Const DC_PAPERSIZE As Short = 3s                   'Return the size of supported paper. The size is returned in tenths of a millimeter and is an 
    'array of two long integer values giving the paper's width and height. This value corresponds to the 
    'dmPaperWidth and dmPaperLength members of the DEVMODE structure.
    Public Const DC_DUPLEX As Short = 7s                        'Return the value 1 if the device driver includes duplex (two-sided printing) support; otherwise 
    'return 0.
    Public Const DC_COLORDEVICE As Short = 32s                  'Color printing capability of the device. Return TRUE if the device supports color printing; 
    'otherwise, return FALSE.
    Public Const DC_ENUMRESOLUTIONS As Short = 13s          'Return an array of dpi (dots per inch) resolutions.
    Public Const CCHDEVICENAME As Short = 32s
    Public Const CCHFORMNAME As Short = 32s

#Region "Windows API Functions"
    'Printer Setting
    Declare Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As Integer, ByRef pDefault As PRINTER_DEFAULTS) As Integer
    ''' <summary>
    ''' Handles and pointers are declared as Integer, so these declarations fit only a 32-bit
    ''' process. The Int variant passes 0 as the buffer to query the needed size; the Byte variant
    ''' passes the first array element as the buffer.
    ''' </summary>
    Declare Function GetPrinterInt Lib "winspool.drv" Alias "GetPrinterA" (ByVal hPrinter As Integer, ByVal level As Integer, ByVal pPrinter As Integer, ByVal cbBuf As Integer, ByRef pcbNeeded As Integer) As Integer
    Declare Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" (ByVal hPrinter As Integer, ByVal level As Integer, ByRef pPrinter As Byte, ByVal cbBuf As Integer, ByRef pcbNeeded As Integer) As Integer
    Declare Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As Integer) As Integer
    'follow function is to get the size of devmode structor
    Public Declare Function DocumentPropertiesInt Lib "winspool.drv" Alias "DocumentPropertiesA" (ByVal hwnd As Integer, ByVal hPrinter As Integer, ByVal pDeviceName As String, ByVal pDevModeOutput As Integer, ByVal pDevModeInput As Integer, ByVal fMode As Integer) As Integer
    'follow four function gets the printer properties
    Public Declare Function OpenPrinterInt Lib "winspool.drv" Alias "OpenPrinterA" (ByVal pPrinterName As String, ByRef phPrinter As Integer, ByVal pDefault As Integer) As Integer
    ''' <summary>
    ''' pDevModeOutput receives the first element of a byte array sized by DocumentPropertiesInt, so
    ''' the driver writes the whole DEVMODE, private data included, into that array.
    ''' </summary>
    Public Declare Function DocumentProperties Lib "winspool.drv" Alias "DocumentPropertiesA" (ByVal hwnd As Integer, ByVal hPrinter As Integer, ByVal pDeviceName As String, ByRef pDevModeOutput As Byte, ByRef pDevModeInput As DEVMODE, ByVal fMode As Integer) As Integer
    'follow functions are used to convert a type of memory to another type of memory
    Private Declare Sub MoveMemoryPRINTER_INFO_2 Lib "kernel32" Alias "RtlMoveMemory" (ByRef pDest As PRINTER_INFO_2, ByRef pSource As Byte, ByVal dwLength As Integer)
    Private Declare Sub MoveMemoryDevMode Lib "kernel32" Alias "RtlMoveMemory" (ByRef pDest As DEVMODE, ByRef pSource As Byte, ByVal dwLength As Integer)
    'now about the device region.Input byVal hDC As Long, Long Variables, but output refVal lpOutput As Any.
    'byVal lpOutput As Long, byRef lpOutput As Integer, byRef lpOutput as Short
    'ByRef lpOutput As POINTAPI, ByRef lpOutput As Short, based on the form foumulate a table.
    Declare Function DeviceCapabilitiesIntbyVal Lib "winspool.drv" Alias "DeviceCapabilitiesA" (ByVal lpDeviceName As String, ByVal lpPort As String, ByVal iIndex As Integer, ByVal lpOutput As Integer, ByVal dev As Integer) As Integer
    'follow two function will input two variables,and the output type is also : Short.
    Declare Function DeviceCapabilitiesShortbyRef Lib "winspool.drv" Alias "DeviceCapabilitiesA" (ByVal lpDeviceName As String, ByVal lpPort As String, ByVal iIndex As Integer, ByRef lpOutput As Short, ByVal dev As Integer) As Integer
    'follow two function will input two variables, the output type is : Integer
    Declare Function DeviceCapabilitiesIntbyRef Lib "winspool.drv" Alias "DeviceCapabilitiesA" (ByVal lpDeviceName As String, ByVal lpPort As String, ByVal iIndex As Integer, ByRef lpOutput As Integer, ByVal dev As Integer) As Integer
    'follow two function will input two variables, but the output type: is POINTAPI
    'in this case, we will love to use this method:Dim Papers(20) as POINTAPI : DeviceCapabilities "Device Name", PortName, DC_PAPERSIZE, papers(0), 0
    Declare Function DeviceCapabilitiesPOINTAPIbyVal Lib "winspool.drv" Alias "DeviceCapabilitiesA" (ByVal lpDeviceName As String, ByVal lpPort As String, ByVal iIndex As Integer, <Out()> ByVal lpOutput() As POINTAPI, ByVal dev As Integer) As Integer
    Declare Function DeviceCapabilitiesShortbyVal Lib "winspool.drv" Alias "DeviceCapabilitiesA" (ByVal lpDeviceName As String, ByVal lpPort As String, ByVal iIndex As Integer, ByVal lpOutput() As Short, ByVal dev As Integer) As Integer
    'follow function only for test use
    Public Declare Function EnumDisplaySettings Lib "user32" Alias "EnumDisplaySettingsA" (<MarshalAs(UnmanagedType.LPStr)> ByVal lpDeviceName As String, ByVal iModeNum As Integer, ByRef pDevModeOutput As DEVMODE) As Integer

#End Region

#Region "Printer Setting Type"
    Public Structure POINTAPI
        Public X As Integer
        Public Y As Integer
    End Structure
    ' *** This is the important structure ***
    Public Structure DEVMODE
        ''' <summary>
        ''' Field order and sizes follow the ANSI DEVMODE, because the ...A entry points are used.
        ''' The 32-character names take one byte per character.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=CCHDEVICENAME)> Public dmDeviceName() As Char ' Printer Name'
        Public dmSpecVersion As Short
        Public dmDriverVersion As Short
        Public dmSize As Short
        Public dmDriverExtra As Short
        Public dmFields As Integer
        Public dmOrientation As Short           'Orientation. This member can be either DMORIENT_PORTRAIT (1) or DMORIENT_LANDSCAPE (2).
        Public dmPaperSize As Short             'Printer Paper Size ( comonly use 9)
        Public dmPaperLength As Short
        Public dmPaperWidth As Short
        Public dmScale As Short                 'Scaling Factor'
        Public dmCopies As Short                'The number of copies to print if the printer driver supports multiple copies.
        Public dmDefaultSource As Short         'The default input bin from which the paper is fed. 
        Public dmPrintQuality As Short          'The printer resolution. 
        Public dmColor As Short                 'Switch for Color/Mono
        Public dmDuplex As Short                '0 = None,1 = OFF,2 = Up,3 = dressing Down
        Public dmYResolution As Short                 'Scan Resolution
        Public dmTTOption As Short
        Public dmCollate As Short
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=CCHFORMNAME)> Public dmFormName() As Char
        Public dmUnusedPadding As Short         'Unusedpadding or Logpixels.
        Public dmBitsPerPel As Short
        Public dmPelsWidth As Integer
        Public dmPelsHeight As Integer
        Public dmDisplayFlags As Integer
        Public dmDisplayFrequency As Integer    'Hertz
        'Extra variables to initialize strings
        Public Sub Initialize()
            ReDim dmDeviceName(CCHDEVICENAME)
            ReDim dmFormName(CCHFORMNAME)
        End Sub
    End Structure
    Public Structure PRINTER_DEFAULTS
        Public pDatatype As Integer
        Public pDevMode As Integer
        Public DesiredAccess As Integer
    End Structure
    'The following two Structure we'll need to get printer information.
    Public Structure PRINTER_INFO_2
        Public pServerName As Integer          'pointer to server name
        Public pPrinterName As Integer         'pointer to printer name
        Public pShareName As Integer           'pointer to share name
        Public pPortName As Integer            'pointer to port name
        Public pDriverName As Integer          'pointer to driver name
        Public pComment As Integer             'pointer to comment
        Public pLocation As Integer            'pointer to location
        Public pDevMode As Integer             'pointer to DEVMODE
        Public pSepFile As Integer             'pointer to separator file
        Public pPrintProcessor As Integer      'pointer to print processor
        Public pDatatype As Integer            'pointer to data type name
        Public pParameters As Integer          'pointer to parameters */
        Public pSecurityDescriptor As Integer  'SECURITY_ DESCRIPTOR /* pointer to SD        */
        Public Attributes As Integer           'PRINTER_ ATTRIBUTE_ flags
        Public Priority As Integer             ' LONG
        Public DefaultPriority As Integer      ' LONG
        Public StartTime As Integer            ' LONG
        Public UntilTime As Integer            ' LONG
        Public Status As Integer               ' LONG
        Public cJobs As Integer                ' LONG
        Public AveragePPM As Integer
    End Structure

    'Printer Setting
    Public Structure PrinterSet
        Public emPaperSize As XlsxReport.XLSX_PAPERSIZE         'Paper Size
        Public emDuplex As XlsxReport.XLSX_DUPLEX               'Duplex Setting
        Public emOrientation As XlsxReport.XLSX_ORIENTATION     'Orientation Setting
        Public emPrinterQuality As Integer   'Printer Quality
        Public emColorMode As XlsxReport.XLSX_COLORMODE         'ColorMode
        Public emCopies As Integer           'No of Copies
        Public emFlagCollate As Boolean      'True-Collate, False-Non-collate
    End Structure
#End Region

    ''' <summary>
    ''' These are the values of Windows DMRES_HIGH, DMRES_MEDIUM, DMRES_LOW and DMRES_DRAFT, which a
    ''' driver stores in dmPrintQuality in place of a dpi.
    ''' </summary>
    Public Enum PaperPrintQuality               'Report Paper Printing Quality
        vbPRPQHigh = -4                         'High Quality
        vbPRPQMedium = -3                       'Medium Quality
        vbPRPQLow = -2                          'Low Quality
        vbPRPQDraft = -1                        'Draft Quality
    End Enum

    Public Structure RectFEx                    'Rectangle Structure using Single
        Public sLeft As Single
        Public sTop_Renamed As Single
        Public sWidth As Single
        Public sheight As Single
    End Structure
    ''' <summary>
    ''' dpi caps for A4 and B5 (A4DPI) and for A3 and B4 (A3DPI), set by
    ''' SetAdobePDFPrintQualityConst.
    ''' </summary>
    Public PrintQualityA4DPI As Integer
    Public PrintQualityA3DPI As Integer


    'Printer Name Array
    Public PDFPrinterintKen As Integer
    ''' <summary>
    ''' Parallel arrays: the name at index i owns the qualities at the same index in both quality
    ''' arrays. PDFPrinterintKen holds their common length.
    ''' </summary>
    Public PDFPrinterNameArray() As String
    Public PDFPrintQualityForA4() As Integer
    Public PDFPrintQualityForA3() As Integer
    Public RTFAdobePDFForA4 As Integer
    Public RTFAdobePDFForA3 As Integer
    Public PaperPrinterIntKen As Integer
    ''' <summary>
    ''' Parallel arrays: the name at index i owns the qualities at the same index in both quality
    ''' arrays. PaperPrinterIntKen holds their common length.
    ''' </summary>
    Public PaperPrinterNameArray() As String
    Public PaperPrintQualityForA4() As Integer
    Public PaperPrintQualityForA3() As Integer

    'Printer Setting Validation
    Public m_PaperPrinterName As String     'Printer set. Used to record End-user choose Printer its name. 
    Public m_PrintPageSelect As PageSelect  'Printing Page Select
    Public m_strPageRange As String         'Print Page Range
    Public PrintFromWhere As PrintFrom      'Printing From which mode
    Public PrinterDeviceName As String      'Printer Device Name
    Public m_FlagfrmPreviewLoad As Boolean          'Flag - Is frmPreview Load
    Public m_FlagfrmPreviewNoActivate As Boolean    'Flag - Is frmPreview Activate
    Public PrintPreviewForm As frmPreview           'PrintPreview Object
    Public cPrintSet As PrinterSet
    Public m_FlagAdobeNoticeShow As Boolean = True  'Flag - Show Adobe PDF Note (until "今後、この画面を表示しない")
    Public m_PrintLayoutType As PrintType           'Printer Layout Type
    Public m_FlagPageFolder As Boolean              'Flag - Page Folder
    Public m_FlagPageRoll As Boolean                'Flag - Page Roll
    Public m_FileSizeValue As Integer               'File Size Value
    Public m_FlagPrintFolderSelect As Boolean       'Is choose to Print Folder Select page
    Public m_FlagCoverPreview As Boolean            'Print only Cover Page preview
    Public m_FlagShowCover As Boolean               'Flag - Show Cover (TRUE - show cover, FALSE - not show cover)
    Public m_FlagShowGroupTitle As Boolean          'Flag - Show Group Title (TRUE - show Group Title, False - not Show Group title)
    Public m_FlagAllPrintMethodsValid As Boolean        'Flag - All Print Methods for this page are Valid
    Public m_FlagPrinterManualSetting As Boolean        'Flag - Is Printer Manual Setting
    Public PrtDeviceName() As String            'Printer Device Name
    Public PrtStatusMethods() As Boolean            'Printer Status for PreviewReport.SetPrintMethod
    Public PrtStatusManual() As Boolean             'Printer Status - Is Manual Setting

#Region "Is Virtual Printer"
    Function IsPDFVirtualPrinter(ByVal tmpPrinterDeviceName As String) As Boolean
        Dim tmpArr As String
        Dim findKey As Integer
        ' This is a case-insensitive substring match; a hit on any listed word marks the printer
        ' as virtual.
        tmpArr = tmpPrinterDeviceName.ToUpper
        findKey = 0
        findKey = tmpArr.IndexOf("PDF")
        If findKey > -1 Then Return True
        findKey = tmpArr.IndexOf("ADOBE")
        If findKey > -1 Then Return True
        findKey = tmpArr.IndexOf("DISTILLER")
        If findKey > -1 Then Return True
        findKey = tmpArr.IndexOf("PDFWRITER")
        If findKey > -1 Then Return True
        findKey = tmpArr.IndexOf("DOCUWORKS")
        If findKey > -1 Then Return True
        Return False
    End Function
#End Region
#Region "Setting Paper Printer pPrinterArray()"
    ''' <summary>
    ''' Keeps the first installed printer that IsPaperPrinter accepts. With none, m_PaperPrinterName
    ''' keeps its previous value.
    ''' </summary>
    Sub SetPaperPrinterName(ByVal hwnd As Integer)
        Try
            For Each tmpPrinterDeviceName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters()
                If IsPaperPrinter(hwnd, tmpPrinterDeviceName) Then
                    m_PaperPrinterName = tmpPrinterDeviceName
                    Exit For
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub
    Public Function IsPaperPrinter(ByVal hwnd As Integer, ByVal emPrinterDeviceName As String) As Boolean
        On Error Resume Next
        Dim result As Integer
        Dim lngDevModeSize As Integer
        Dim lngHprinter As Integer
        Dim bytDevMode() As Byte
        Dim dm As DEVMODE
        dm = Nothing
        result = OpenPrinterInt(emPrinterDeviceName, lngHprinter, 0) 'Open Printer
        ' The handle stays 0 when OpenPrinter fails. Every later return path closes the handle
        ' first.
        If lngHprinter = 0 Then
            IsPaperPrinter = False
            Exit Function
        End If
        ' With fMode 0 and no buffers, DocumentProperties returns the byte size of the driver's
        ' full DEVMODE. That size includes driver-private data, so it is larger than the DEVMODE
        ' structure here.
        lngDevModeSize = DocumentPropertiesInt(hwnd, lngHprinter, emPrinterDeviceName, 0, 0, 0)
        If lngDevModeSize = 0 Then
            ClosePrinter(lngHprinter)
            Return False
        End If
        ReDim bytDevMode(lngDevModeSize - 1)
        dm.Initialize()
        ' DM_OUT_BUFFER makes the driver write its current settings into bytDevMode, and IDOK
        ' signals success. Without DM_IN_BUFFER the driver does not read dm.
        result = DocumentProperties(hwnd, lngHprinter, emPrinterDeviceName, bytDevMode(0), dm, DM_OUT_BUFFER)
        'DM_OUT_BUFFER is a constant as alias of 2 declared ahead
        If result <> IDOK Then
            ClosePrinter(lngHprinter)
            Return False
        End If
        ClosePrinter(lngHprinter) 'Close Printer
        ' bytDevMode is a managed array, so it stays readable after ClosePrinter. Only the leading
        ' public fields are copied; the driver-private tail is dropped.
        MoveMemoryDevMode(dm, bytDevMode(0), Len(dm))
        ' A negative quality is a device-independent level, which this module takes to mean a
        ' physical printer. Zero or a positive dpi means not.
        If dm.dmPrintQuality < 0 Then
            'Paper Printer
            Return True
        Else
            'Virtual Printer (Except Adobe PDF)
        End If
        Return False
    End Function
#End Region
#Region "Get the Printer Quality Info"
    ''' <summary>
    ''' Returns a level from -4 to -1 for printers whose DEVMODE quality is zero or negative,
    ''' otherwise a dpi. Returns 0 when the printer can't be opened or its DEVMODE can't be read.
    ''' </summary>
    Public Function GetPrintQuality(ByVal hwnd As Integer, ByVal emPrinterDeviceName As String, ByVal emPrintSet As PrinterSet) As Integer
        On Error Resume Next
        Dim i As Integer
        Dim result As Integer
        Dim lngDevModeSize As Integer
        Dim lngHprinter As Integer
        Dim bytDevMode() As Byte
        Dim strPort As String
        Dim dm As DEVMODE
        Dim intQty As Integer
        Dim intArray() As Integer
        dm = Nothing
        result = OpenPrinterInt(emPrinterDeviceName, lngHprinter, 0) 'Open Printer
        If lngHprinter = 0 Then
            Return 0
        End If
        lngDevModeSize = DocumentPropertiesInt(hwnd, lngHprinter, emPrinterDeviceName, 0, 0, 0)
        If lngDevModeSize = 0 Then
            ClosePrinter(lngHprinter)
            Return 0
        End If
        ReDim bytDevMode(lngDevModeSize - 1)
        dm.Initialize()
        result = DocumentProperties(hwnd, lngHprinter, emPrinterDeviceName, bytDevMode(0), dm, DM_OUT_BUFFER)
        'DM_OUT_BUFFER is a constant as alias of 2 declared ahead
        If result <> IDOK Then
            ClosePrinter(lngHprinter)
            Return 0
        End If
        ClosePrinter(lngHprinter) 'Close Printer
        ' Only the bytes of the public structure are copied; the driver-private data after them is
        ' ignored.
        MoveMemoryDevMode(dm, bytDevMode(0), Marshal.SizeOf(dm))
        Dim intPrintQuality As Integer
        ' Zero or negative dmPrintQuality holds a device-independent level (-1 draft to -4 high)
        ' in place of a dpi. This branch always returns at once, so the port and resolution steps
        ' below run only for printers reporting a positive dpi.
        If dm.dmPrintQuality <= 0 Then
            Dim Value As Integer = GetPaperPrintQualityFromArray(emPrinterDeviceName, emPrintSet)
            Select Case Value
                ' Zero means nothing is stored for this printer and paper size, so High (-4) is
                ' used.
                Case 0
                    Return -4
                Case PaperPrintQuality.vbPRPQDraft, PaperPrintQuality.vbPRPQLow, PaperPrintQuality.vbPRPQMedium, PaperPrintQuality.vbPRPQHigh
                    Return Value
                Case Else
                    Return -4
            End Select
        Else
            ' This must run before PrintQualityA4DPI and PrintQualityA3DPI are read, both for the
            ' caps just below and for the fallbacks near the end of this function. Those fallbacks
            ' are reached only through this branch, so the caps are always set first.
            SetAdobePDFPrintQualityConst() 'Fixed the Quality Value for PDF/RTF
            'AdobePDF printer do not return the correct dmPrintQuality -- reset to 1200
            'Virtual Printer
            Dim intTmpPQ As Integer
            'Get the Print Quality information from the array.
            intPrintQuality = GetPDFPrintQualityFromArray(emPrinterDeviceName, emPrintSet)
            ' Zero means no quality was stored for this printer and paper size. A PDF-named
            ' printer takes its driver default capped at the paper's limit; a default of 3600 on
            ' A4 without RTF gives 2400. Any other gets 100000, which the resolution scan below
            ' lowers to the largest dpi the driver lists.
            If intPrintQuality = 0 Then
                If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                    If IsAdobePDFPrinter(emPrinterDeviceName) = True Then
                        intTmpPQ = GetDefaultPrintQuality(hwnd, emPrinterDeviceName)
                        ' The driver default is capped at the paper-size limit; a lower default is
                        ' kept as it is.
                        If intTmpPQ > PrintQualityA4DPI Then
                            intPrintQuality = PrintQualityA4DPI
                        Else
                            intPrintQuality = intTmpPQ
                        End If
                    Else
                        intPrintQuality = 100000    'if this value is display, user must delete the virtual printer.
                    End If
                Else
                    If IsAdobePDFPrinter(emPrinterDeviceName) = True Then
                        intTmpPQ = GetDefaultPrintQuality(hwnd, emPrinterDeviceName)
                        If intTmpPQ > PrintQualityA3DPI Then
                            intPrintQuality = PrintQualityA3DPI
                        Else
                            intPrintQuality = intTmpPQ
                        End If
                    Else
                        intPrintQuality = 100000    'if this value is display, user must delete the virtual printer.
                    End If
                End If
            End If
        End If
        strPort = GetPrinterPortName(emPrinterDeviceName)
        ' With a zero output buffer the call only returns the number of resolution pairs. A result
        ' of -1 means the query is unsupported, and the driver default quality is returned
        ' instead.
        intQty = DeviceCapabilitiesIntbyVal(emPrinterDeviceName, strPort, DC_ENUMRESOLUTIONS, 0, 0)
        If intQty = -1 Then 'DC_ENUMRESOLUTIONS is not supported.
            GetPrintQuality = GetDefaultPrintQuality(hwnd, emPrinterDeviceName)
            'Shall return the default quality value of the Printer.
        ElseIf intQty > 0 Then
            ' DC_ENUMRESOLUTIONS returns intQty pairs of LONG values (horizontal and vertical
            ' dpi), so the buffer needs twice that many integers. For 3 resolutions that is 6
            ' slots, indexes 0 to 5.
            ReDim intArray(intQty * 2 - 1)
            result = DeviceCapabilitiesIntbyRef(emPrinterDeviceName, strPort, DC_ENUMRESOLUTIONS, intArray(0), 0)
            If result > 0 Then
                'Make sure to arrange intArray() by growth value.
                ArraySorting(intArray)
                'Compare the intPrintQuality size with intArray Max .. 0 
                ' Plese make sure the  same as the function "GetUbound".
                For i = cDrawPicture.GetUbound(intArray, 0) To 0 Step -1
                    ' Horizontal and vertical values are sorted together into one ascending list.
                    ' Scanning from the top therefore keeps the largest single dpi that is not
                    ' above intPrintQuality. With 300x300 and 600x600 and a wanted 1200, the list
                    ' is 300,300,600,600 and 600 is kept. If no value qualifies, intPrintQuality
                    ' stays as it was.
                    If intArray(i) <= intPrintQuality Then
                        'Return the Value of intPrintQuality.
                        intPrintQuality = intArray(i)
                        Exit For
                    End If
                Next
                GetPrintQuality = intPrintQuality
            Else
                'Cannot get this information from the printer device.
                If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                    GetPrintQuality = PrintQualityA4DPI
                Else				'A3
                    GetPrintQuality = PrintQualityA3DPI
                End If
            End If
        Else
            'Can't get this information from the printer device.
            'Shall return the cusualy value of the quality value.
            If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                GetPrintQuality = PrintQualityA4DPI 'A4
            Else		   'A3 
                GetPrintQuality = PrintQualityA3DPI
            End If
        End If
    End Function
    ''' <summary>
    ''' Returns the stored level for a recorded name, or 0 when the name is not recorded or an error
    ''' occurs.
    ''' </summary>
    Private Function GetPaperPrintQualityFromArray(ByVal emPrinterDeviceName As String, ByVal emPrintSet As PrinterSet) As Integer
        Dim i As Integer
        Dim intTmpPQ As Integer
        Dim blnFlag As Boolean
        Try
            blnFlag = False
            ' A negative upper bound means no paper printer has been recorded yet.
            If cDrawPicture.GetUbound(PaperPrinterNameArray, 0) >= 0 Then
                For i = 0 To cDrawPicture.GetUbound(PaperPrinterNameArray, 0)
                    If PaperPrinterNameArray(i) = emPrinterDeviceName Then
                        If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                            intTmpPQ = PaperPrintQualityForA4(i)
                        ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                            intTmpPQ = PaperPrintQualityForA3(i)
                        End If
                        blnFlag = True  'Did get the Papervalue
                        Exit For
                    End If
                Next
                If blnFlag = False Then
                    intTmpPQ = 0    'Not get the value
                Else
                    ' A stored value outside the four levels, including the 0 left for the other
                    ' paper size, is read as High. Only a missing name returns 0.
                    Select Case intTmpPQ
                        Case PaperPrintQuality.vbPRPQHigh, PaperPrintQuality.vbPRPQMedium, PaperPrintQuality.vbPRPQLow, PaperPrintQuality.vbPRPQDraft
                        Case Else
                            intTmpPQ = PaperPrintQuality.vbPRPQHigh
                    End Select
                End If
            Else
                intTmpPQ = 0    'Not get the value
            End If
            GetPaperPrintQualityFromArray = intTmpPQ
        Catch ex As Exception
            GetPaperPrintQualityFromArray = 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the stored dpi for this printer and paper size. Returns 0 when none is stored or the
    ''' paper size is not A4, B5, A3 or B4.
    ''' </summary>
    Private Function GetPDFPrintQualityFromArray(ByVal emPrinterDeviceName As String, ByVal emPrintSet As PrinterSet) As Integer
        Dim i As Integer
        Dim intTmpPQ As Integer
        Dim blnFlag As Boolean
        Try
            ' With RTF present, every PDF-named printer reads the shared RTF values and the
            ' per-name tables are skipped. Other paper sizes return 0.
            If IsAdobePDFPrinter(emPrinterDeviceName) = True Then
                If IsRTFExists() = True Then
                    If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                        GetPDFPrintQualityFromArray = RTFAdobePDFForA4
                    ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                        GetPDFPrintQualityFromArray = RTFAdobePDFForA3
                    End If
                    Exit Function
                End If
            End If
            blnFlag = False
            If cDrawPicture.GetUbound(PDFPrinterNameArray, 0) >= 0 Then
                For i = 0 To cDrawPicture.GetUbound(PDFPrinterNameArray, 0)
                    If PDFPrinterNameArray(i) = emPrinterDeviceName Then
                        If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                            intTmpPQ = PDFPrintQualityForA4(i)
                        ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                            intTmpPQ = PDFPrintQualityForA3(i)
                        End If
                        blnFlag = True
                        Exit For
                    End If
                Next
                If blnFlag = False Then
                    intTmpPQ = 0
                End If
            Else
                intTmpPQ = 0
            End If
            GetPDFPrintQualityFromArray = intTmpPQ
        Catch ex As Exception
            GetPDFPrintQualityFromArray = 0
        End Try
    End Function
    Public Sub SetPrintQualityToArray(ByVal emPrinterDeviceName As String, ByVal emPrintSet As PrinterSet)
        Dim blnFlag As Boolean
        Dim i As Integer
        ' Zero carries no choice and is never recorded. Positive values (dpi) go to the PDF
        ' tables, negative levels to the paper tables. A new entry for a paper size other than A4,
        ' B5, A3 or B4 keeps both qualities at 0.
        If emPrintSet.emPrinterQuality = 0 Then Exit Sub
        If emPrintSet.emPrinterQuality > 0 Then
            '//PDF Set
            If IsAdobePDFPrinter(emPrinterDeviceName) = True Then
                ' With RTF present, PDF-named printers share one A4 value and one A3 value instead
                ' of per-name entries, matching GetPDFPrintQualityFromArray.
                If IsRTFExists() = True Then
                    '//RTF
                    If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                        RTFAdobePDFForA4 = emPrintSet.emPrinterQuality
                    ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                        RTFAdobePDFForA3 = emPrintSet.emPrinterQuality
                    End If
                    Exit Sub
                End If
            End If
            If cDrawPicture.GetUbound(PDFPrinterNameArray, 0) >= 0 Then
                ' The loop does not stop at a match, so every entry with this exact,
                ' case-sensitive name is updated.
                For i = 0 To cDrawPicture.GetUbound(PDFPrinterNameArray, 0)
                    If PDFPrinterNameArray(i) = emPrinterDeviceName Then
                        If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                            PDFPrintQualityForA4(i) = emPrintSet.emPrinterQuality
                        ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                            PDFPrintQualityForA3(i) = emPrintSet.emPrinterQuality
                        End If
                        blnFlag = True
                    End If
                Next
                If blnFlag = False Then
                    PDFPrinterintKen = PDFPrinterintKen + 1
                    ReDim Preserve PDFPrinterNameArray(PDFPrinterintKen - 1)
                    ReDim Preserve PDFPrintQualityForA4(PDFPrinterintKen - 1)
                    ReDim Preserve PDFPrintQualityForA3(PDFPrinterintKen - 1)
                    ' When the loop ends without a match, i is one past the old upper bound. That
                    ' is the slot just added only while PDFPrinterintKen equals the array length.
                    PDFPrinterNameArray(i) = emPrinterDeviceName
                    If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                        PDFPrintQualityForA4(i) = emPrintSet.emPrinterQuality
                        ' The other paper size starts at 0, which GetPDFPrintQualityFromArray
                        ' reports as nothing stored.
                        PDFPrintQualityForA3(i) = 0
                    ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                        PDFPrintQualityForA3(i) = emPrintSet.emPrinterQuality
                        PDFPrintQualityForA4(i) = 0
                    End If
                End If
            Else
                PDFPrinterintKen = PDFPrinterintKen + 1
                ReDim Preserve PDFPrinterNameArray(PDFPrinterintKen - 1)
                ReDim Preserve PDFPrintQualityForA4(PDFPrinterintKen - 1)
                ReDim Preserve PDFPrintQualityForA3(PDFPrinterintKen - 1)
                PDFPrinterNameArray(PDFPrinterintKen - 1) = emPrinterDeviceName
                If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                    PDFPrintQualityForA4(PDFPrinterintKen - 1) = emPrintSet.emPrinterQuality
                    PDFPrintQualityForA3(PDFPrinterintKen - 1) = 0
                ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                    PDFPrintQualityForA3(PDFPrinterintKen - 1) = emPrintSet.emPrinterQuality
                    PDFPrintQualityForA4(PDFPrinterintKen - 1) = 0
                End If
            End If
        Else
            If cDrawPicture.GetUbound(PaperPrinterNameArray, 0) >= 0 Then
                ' The loop does not stop at a match, so every entry with this exact,
                ' case-sensitive name is updated.
                For i = 0 To cDrawPicture.GetUbound(PaperPrinterNameArray, 0)
                    If PaperPrinterNameArray(i) = emPrinterDeviceName Then
                        If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                            PaperPrintQualityForA4(i) = emPrintSet.emPrinterQuality
                        ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                            PaperPrintQualityForA3(i) = emPrintSet.emPrinterQuality
                        End If
                        blnFlag = True
                    End If
                Next
                If blnFlag = False Then
                    PaperPrinterIntKen = PaperPrinterIntKen + 1
                    ReDim Preserve PaperPrinterNameArray(PaperPrinterIntKen - 1)
                    ReDim Preserve PaperPrintQualityForA4(PaperPrinterIntKen - 1)
                    ReDim Preserve PaperPrintQualityForA3(PaperPrinterIntKen - 1)
                    ' When the loop ends without a match, i is one past the old upper bound. That
                    ' is the new slot only while PaperPrinterIntKen equals the array length.
                    PaperPrinterNameArray(i) = emPrinterDeviceName
                    If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                        PaperPrintQualityForA4(i) = emPrintSet.emPrinterQuality
                        ' The other paper size starts at 0, which GetPaperPrintQualityFromArray
                        ' turns into High for a recorded name.
                        PaperPrintQualityForA3(i) = 0
                    ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                        PaperPrintQualityForA3(i) = emPrintSet.emPrinterQuality
                        PaperPrintQualityForA4(i) = 0
                    End If
                End If
            Else
                PaperPrinterIntKen = PaperPrinterIntKen + 1
                ReDim Preserve PaperPrinterNameArray(PaperPrinterIntKen - 1)
                ReDim Preserve PaperPrintQualityForA4(PaperPrinterIntKen - 1)
                ReDim Preserve PaperPrintQualityForA3(PaperPrinterIntKen - 1)
                PaperPrinterNameArray(PaperPrinterIntKen - 1) = emPrinterDeviceName
                If emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A4 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B5 Then
                    PaperPrintQualityForA4(PaperPrinterIntKen - 1) = emPrintSet.emPrinterQuality
                    PaperPrintQualityForA3(PaperPrinterIntKen - 1) = 0
                ElseIf emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_A3 Or emPrintSet.emPaperSize = XlsxReport.XLSX_PAPERSIZE.XLSX_PAPERSIZE_B4 Then
                    PaperPrintQualityForA3(PaperPrinterIntKen - 1) = emPrintSet.emPrinterQuality
                    PaperPrintQualityForA4(PaperPrinterIntKen - 1) = 0
                End If
            End If
        End If
    End Sub
#End Region
#Region "Set the Printer port Name"
    ''Get the Port name of the Printer Device. 
    Function GetPrinterPortName(ByVal emPrinterDeviceName As String) As String
        Dim lngPrinterHandle As Integer
        Dim result As Integer
        Dim lngBufSize As Integer
        Dim bytPrinterInfo() As Byte
        Dim PI2 As PRINTER_INFO_2
        Dim Defaults As PRINTER_DEFAULTS
        Defaults.DesiredAccess = PRINTER_ALL_ACCESS
        result = OpenPrinter(emPrinterDeviceName, lngPrinterHandle, Defaults)
        If lngPrinterHandle = 0 Then
            Return String.Empty
        End If
        ' The first call with a zero-size buffer only reports the bytes needed. PRINTER_INFO_2
        ' stores its strings in the same buffer after the structure.
        result = GetPrinterInt(lngPrinterHandle, 2, 0, 0, lngBufSize)
        If lngBufSize = 0 Then
            ClosePrinter(lngPrinterHandle)
            Return String.Empty
        End If
        ReDim bytPrinterInfo(lngBufSize - 1)
        result = GetPrinter(lngPrinterHandle, 2, bytPrinterInfo(0), lngBufSize, lngBufSize)
        If result = 0 Then
            ClosePrinter(lngPrinterHandle)
            Return String.Empty
        End If
        ' Only the fixed part is copied into PI2. Its pointer fields still point at strings inside
        ' bytPrinterInfo.
        MoveMemoryPRINTER_INFO_2(PI2, bytPrinterInfo(0), Marshal.SizeOf(PI2))
        ''Printer Port
        result = ClosePrinter(lngPrinterHandle)
        Dim strPort As String
        Dim intLen As Integer
        intLen = lstrlenAnsi(PI2.pPortName)
        ' One extra character leaves room for the terminating null. For a 5-character port such as
        ' LPT1: the buffer is 6, and Substring trims it back to 5.
        strPort = New String(vbNullChar, intLen + 1)
        'The length is greater than the actual string from lenLpszL and using it will result in duplicated string for strPort. 
        lstrcpyAnsi(strPort, CType(PI2.pPortName, IntPtr))
        strPort = strPort.Substring(0, intLen)
        Return strPort
    End Function
#End Region
#Region "Check the Printer Devices"
    Public Function IsPrinterForDuplex(ByVal PrinterName As String, ByVal PortName As String) As Boolean
        Dim intQty As Integer
        intQty = DeviceCapabilitiesIntbyVal(PrinterName, PortName, DC_DUPLEX, 0, 0)
        ' Any positive result counts as duplex support.
        If intQty > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Function IsPrinterForB4(ByVal PrinterName As String, ByVal PortName As String) As Boolean
        Dim i As Integer
        Dim intQty As Integer
        IsPrinterForB4 = False
        intQty = DeviceCapabilitiesIntbyVal(PrinterName, PortName, DC_PAPERS, 0, 0)
        If intQty <= 0 Then Return False
        ' The first call returns the count of paper IDs. Each ID is a 16-bit WORD, so the array is
        ' Short.
        Dim intArray(intQty - 1) As Short
        Dim result As Integer
        result = DeviceCapabilitiesShortbyRef(PrinterName, PortName, DC_PAPERS, intArray(0), 0)
        IsPrinterForB4 = False
        For i = 0 To cDrawPicture.GetUbound(intArray, 0)
            If intArray(i) = DMPAPER_B4 Then
                Return True
            End If
        Next
        Return IsPrinterForB4
    End Function
    Public Function IsPrinterForA3(ByVal PrinterName As String, ByVal PortName As String) As Boolean
        Dim i As Integer
        Dim intQty As Integer
        IsPrinterForA3 = False 'Initialize the Function type.
        intQty = DeviceCapabilitiesIntbyVal(PrinterName, PortName, DC_PAPERS, 0, 0)
        If intQty <= 0 Then Return False
        ' The first call returns the count of paper IDs. Each ID is a 16-bit WORD, so the array is
        ' Short.
        Dim intArray(intQty - 1) As Short
        Dim result As Integer
        result = DeviceCapabilitiesShortbyRef(PrinterName, PortName, DC_PAPERS, intArray(0), 0)
        IsPrinterForA3 = False
        For i = 0 To cDrawPicture.GetUbound(intArray, 0)
            If intArray(i) = DMPAPER_A3 Then
                Return True
            End If
        Next
        Return IsPrinterForA3
    End Function
    ''' <summary>
    ''' Returns the driver's current dmPrintQuality, either a dpi or a negative level. Returns 0
    ''' when the printer or its DEVMODE can't be read.
    ''' </summary>
    Public Function GetDefaultPrintQuality(ByVal hwnd As Integer, ByVal emPrinterDeviceName As String) As Integer
        On Error Resume Next
        Dim result As Integer
        Dim lngDevModeSize As Integer
        Dim lngHprinter As Integer
        Dim bytDevMode() As Byte
        Dim dm As DEVMODE
        dm = Nothing
        result = OpenPrinterInt(emPrinterDeviceName, lngHprinter, 0) 'Open Printer
        If lngHprinter = 0 Then
            GetDefaultPrintQuality = 0
            Exit Function
        End If
        lngDevModeSize = DocumentPropertiesInt(hwnd, lngHprinter, emPrinterDeviceName, 0, 0, 0)
        If lngDevModeSize = 0 Then
            ClosePrinter(lngHprinter)
            GetDefaultPrintQuality = 0
            Exit Function
        End If
        ReDim bytDevMode(lngDevModeSize - 1)
        dm.Initialize()
        result = DocumentProperties(hwnd, lngHprinter, emPrinterDeviceName, bytDevMode(0), dm, DM_OUT_BUFFER)
        'DM_OUT_BUFFER is a constant as alias of 2 declared ahead
        If result <> IDOK Then
            ClosePrinter(lngHprinter)
            GetDefaultPrintQuality = 0
            Exit Function
        End If
        ClosePrinter(lngHprinter) 'Close Printer
        MoveMemoryDevMode(dm, bytDevMode(0), Marshal.SizeOf(dm))
        GetDefaultPrintQuality = dm.dmPrintQuality
    End Function

    Public Function IsAdobePDFPrinter(ByVal emPrinterDeviceName As String) As Boolean
        Dim i As Integer
        Dim strTempArr As String
        strTempArr = emPrinterDeviceName.ToUpper
        ' Any name containing PDF, in any case, counts here, not only Adobe drivers.
        i = strTempArr.IndexOf("PDF")
        If i >= 0 Then
            Return True
        End If
        Return False
    End Function
    Sub SetAdobePDFPrintQualityConst()
        If IsRTFExists() = True Then
            ' With RTF present both caps are 1200 dpi (2400 / 2). Without it A4 and B5 may go to
            ' 2400, while A3 and B4 stay at 1200.
            PrintQualityA4DPI = 2400 / 2
            PrintQualityA3DPI = 2400 / 2
        Else
            PrintQualityA4DPI = 2400
            PrintQualityA3DPI = 2400 / 2
        End If
    End Sub
    Public Function IsPrinterForColor(ByVal PrinterName As String, ByVal PortName As String) As Boolean
        Dim intQty As Integer
        intQty = DeviceCapabilitiesIntbyVal(PrinterName, PortName, DC_COLORDEVICE, 0, 0)
        ' Any positive result counts as colour support.
        If intQty > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region
#Region "VB.SORT an Array(Integer)"
    ''' <summary>
    ''' Shell sort in ascending order with gaps 1, 4, 13, 40 and so on; for 10 items the gaps are 4
    ''' then 1. The caller's array is sorted in place even though it is passed ByVal, since only the
    ''' reference is copied.
    ''' </summary>
    Public Sub ArraySorting(ByVal p() As Integer)
        Dim i As Integer
        Dim j As Integer
        Dim h As Integer
        Dim t As Integer
        Dim tmp As Integer
        t = cDrawPicture.GetUbound(p, 0)
        'all "cDrawPicture.GetUbound(p, 0)" equal the "UBound(p)"
        h = 1
        Do While h < (t + 1) / 3
            h = 3 * h + 1
        Loop
        Do While h > 0
            For i = h To t
                For j = i - h To 0 Step -h
                    ' Stops as soon as the pair is in order, because the elements below j at this
                    ' gap are already sorted.
                    If p(j) <= p(j + h) Then Exit For
                    tmp = p(j)
                    p(j) = p(j + h)
                    p(j + h) = tmp
                Next j
            Next i
            ' Int(1 / 3) is 0, which ends the outer loop after the gap-1 pass.
            h = Int(h / 3)
        Loop
    End Sub
#End Region
#Region "Check Printer Exists"
    Public Function IsPrinterExists(ByVal emPrinterDeviceName As String) As Boolean
        Try
            For Each sPrinterDeviceName As String In System.Drawing.Printing.PrinterSettings.InstalledPrinters
                ' Names are compared case-insensitively. An exception is shown to the user and
                ' reported as not found.
                If sPrinterDeviceName.ToLower.Equals(emPrinterDeviceName.ToLower) = True Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            MessageBox.Show(ex.Message, "IxvoRia", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return False
        End Try
    End Function
#End Region
End Module
