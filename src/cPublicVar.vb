' Holds the program's shared state in one standard module: file-name constants, paper sizes in
' millimetres, unit-conversion factors, option flags, and the enumerations and structures that
' other code uses to pass layout, cover, tag, resize and export settings. Every member is Public
' in a Module, so any code in the project reads and writes these fields directly and without
' qualification. A value set in one place is seen everywhere, and nothing here enforces any order
' of assignment. Fields without initializers start at the language defaults (0, False, Nothing, or
' the enum member valued 0), and arrays declared with empty parentheses stay Nothing until some
' caller ReDims them. Apart from BITMAPINFO.Initialize, the only method is GetOSProductName, which
' reads the Windows product name from the registry.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Module cPublicVar

    Public m_FlagBreak As Boolean

    '//10月31日****************************************************************************
    Public Const m_OptionFileName As String = "IxvoRiaOption.ini"
    Public Const PhotomasViewerTitle As String = "IxvoRia"
    ''' <summary>
    ''' Both extensions include their leading dot, so each can be appended directly to a base name
    ''' without adding a separator.
    ''' </summary>
    Public Const m_AlbumExt As String = ".alm"
    Public Const m_AlbumDataExt As String = ".alb"
    Public Const m_AlbumCatalogFileName As String = "Catalog.phm"
    Public Const m_FlagPassWord As Boolean = True
    '//**************************************************************************************
    Public Structure BITMAPINFO
        Dim bmiHeader As BITMAPINFOHEADER
        <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.ByValArray, SizeConst:=256), VBFixedArray(256)> Public bmiColors() As RGBQUAD
        ''' <summary>
        ''' An array field inside a VB structure is Nothing in a new value, so indexing bmiColors
        ''' before this call throws. ReDim with upper bound 255 gives indices 0 to 255, which is the
        ''' 256 entries that SizeConst and VBFixedArray declare.
        ''' </summary>
        Public Sub Initialize()
            ReDim bmiColors(255)
        End Sub
    End Structure

    ''' <summary>
    ''' The field order blue, green, red, reserved follows the Win32 RGBQUAD byte layout, which is
    ''' the reverse of the usual RGB reading order. Each entry takes four bytes.
    ''' </summary>
    Public Structure RGBQUAD
        Dim rgbBlue As Byte
        Dim rgbGreen As Byte
        Dim rgbRed As Byte
        Dim rgbReserved As Byte
    End Structure

    ''' <summary>
    ''' VB structures use sequential layout by default, so these fields take 4+4+4+2+2+6×4 = 40
    ''' bytes, matching the Win32 BITMAPINFOHEADER that biSize is expected to report. Under Win32
    ''' bitmap rules, a positive biHeight means a bottom-up image and a negative one means top-down.
    ''' </summary>
    Public Structure BITMAPINFOHEADER
        Dim biSize As Int32
        Dim biWidth As Int32
        Dim biHeight As Int32
        Dim biPlanes As Int16
        Dim biBitCount As Int16
        Dim biCompression As Int32
        Dim biSizeImage As Int32
        Dim biXPelsPerMeter As Int32
        Dim biYPelsPerMeter As Int32
        Dim biClrUsed As Int32
        Dim biClrImportant As Int32
    End Structure
    Public Structure BitmapEx
        Dim bmType As Integer
        Dim bmWidth As Integer
        Dim bmHeight As Integer
        Dim bmwidthBytes As Integer
        Dim bmPlanes As Integer
        Dim bmBitsPixel As Integer
        Dim bmBits As Integer
    End Structure

    ''' <summary>
    ''' Placement for one logo. StyleInfo embeds one of these for the header and one for the footer,
    ''' while the image file name and handle are kept separately in AlbumLogoInfo.
    ''' </summary>
    Public Structure LogoInfo
        Dim FlagShow As Boolean
        Dim AlignH As mObjectCommon.nAlignH
        Dim AlignV As mObjectCommon.nAlignV
        Dim LogoHeight As Integer
    End Structure
    'ロゴ情報
    Public Structure HeaderFooterLogoInfo
        ''' <summary>
        ''' Both members are AlbumLogoInfo values held by value, so copying m_HeaderFooterLogoInfo
        ''' copies the file names and handle numbers together.
        ''' </summary>
        Dim HeaderLogoInfo As AlbumLogoInfo
        Dim FooterLogoInfo As AlbumLogoInfo
    End Structure
    Public Structure AlbumLogoInfo
        Dim strFileName As String
        Dim hBitmap As Integer
    End Structure

#Region "変数の定義"
    ''' <summary>
    ''' An untyped constant takes the type of its literal, here Integer. 260 is the Win32 limit, in
    ''' characters, for a full path including its terminating null.
    ''' </summary>
    Public Const MAX_PATH = 260
    Public m_UserPaperName As String = ""
    '新しい用紙を選ぶ際に画面を作ったか作ってないかの判断フラグ
    Public m_MainFormShow As Boolean = False
    Public m_ThumbNailPrintBusy As Boolean = False
    Public Const pai As Double = 3.1415926532

    'ユーザーが作成した用紙の名前デフォルトパスを登録
    Public m_DefaultUserPaperName As String = ""

    Public Enum EnumGroupOperation
        MM_Copy
        MM_Move
    End Enum
    Public Enum EnumGroupTarget
        MM_SelectGroup
        MM_AllGroup
    End Enum

    Public Enum EnumOutPut
        MM_Print
        MM_Excel
    End Enum
    Public Enum EnumOutPutType
        mm_Single
        mm_Double
        mm_Folder
    End Enum
    Public Enum EnumSheet
        mm_OneSheet
        mm_EverySheet
        mm_GroupEveryFile
    End Enum
    Public Enum EnumExcelVersion
        mm_Excel97
        mm_Excel2007
    End Enum
    Public Enum EnumExcelGroupSaveSelect
        MM_OneFileSave
        MM_EveryFileSave
    End Enum

    ''' <summary>
    ''' Paper sizes in millimetres, with each Tate value the longer side and each Yoko value the
    ''' shorter. For example, A4 is 297 by 210. The B4 values (364 by 257) and B5 values (257 by
    ''' 182) are the JIS B sizes, not the ISO B sizes.
    ''' </summary>
    Public Const mA4Tate As Single = 297.0F
    Public Const mA4Yoko As Single = 210.0F
    Public Const mA3Tate As Single = 420.0F
    Public Const mA3Yoko As Single = 297.0F
    Public Const mB4Tate As Single = 364.0F
    Public Const mB4Yoko As Single = 257.0F
    Public Const mB5Tate As Single = 257.0F
    Public Const mB5Yoko As Single = 182.0F
    '//ユーザー紙選択時****************************************************
    Public UserPaperPrinterDeviceName As String = ""
    Public m_FlagErrorRaised As Boolean = False
    '//***********************************************************************
    Public mUserTate As Single
    Public mUserYoko As Single
    Public Const NormalMode As Integer = 0
    Public Const UpDownMode As Integer = 1
    Public Const CD_ROM As Integer = 4
    Public m_FlagReadOnly As Boolean
    Public m_FlagTempFolder As Boolean
    Public m_FlagOpt As Boolean
    Public m_SCX As Single
    Public m_SCY As Single
    Public TYFlag As Integer
    Public m_PictValue As Integer
    ''' <summary>
    ''' Starts at -1, which lies outside the 0 to 4 range of PaperSize, so it differs from every
    ''' paper value until it is assigned.
    ''' </summary>
    Public m_OrgFlagPaperSize As Integer = -1
    '**********************************記憶用変数*************************************
    Public sBP0(3) As Single        '//'用紙にあらかじめプリンターに設定されている値を用いる時のxy軸のマージン値
    ''' <summary>
    ''' VB array declarations give upper bounds. sBP0(3) holds four values, and sTree1(4) and
    ''' sTree2(4) hold five each, all indexed from 0.
    ''' </summary>
    Public sTree1(4) As Single      '//'前回の作成解像度　
    Public sTree2(4) As Single      '//dpi値
    Public sAlbumFavorite As Single
    Public sFavorite(1) As Single
    '//'縦横の印刷方向を判別する値保存用****************************
    '    '//'0-未設定
    '    '//'1-縦
    '    '//'2-横
    '    '//'3-可変
    Public sOptWH(3) As Boolean
    ''' <summary>
    ''' The ps-prefixed arrays repeat the shapes of the s-prefixed set above: 4, 5 and 5 Singles, a
    ''' 2-element favourites array and 4 flags. Values can therefore be copied index for index
    ''' between the two sets without a bounds mismatch.
    ''' </summary>
    Public psBP0(3) As Single       '//用紙選択ダイアログボックスでユーザー設定された値xy軸のマージン値アップデート用
    Public psTree1(4) As Single     '//用紙選択ダイアログボックスでユーザー設定された値(解像度)アップデート用
    Public psTree2(4) As Single     '//dpi値
    Public psAlbumFavorite As Single
    Public psFavorite(1) As Single
    '//'縦横の印刷方向を判別する値保存用****************************
    '//'0-未設定
    '//'1-縦
    '//'2-横
    '//'3-可変
    Public psOptWH(3) As Boolean
    ''' <summary>
    ''' Four parallel arrays of ten Integers each, indices 0 to 9. This is the same bound as
    ''' tmNumberInfomation and as the last dimension of tmLayoutName and tmStyle.
    ''' </summary>
    Public Lmargin(9) As Integer
    Public Rmargin(9) As Integer
    Public Umargin(9) As Integer
    Public Dmargin(9) As Integer

    ''' <summary>
    ''' Because mm_None is pinned to -1, the following members count up from 0: mm_ExPic 0,
    ''' mm_ExTitle 1, mm_ExComment 2, mm_TextHeader 3, mm_TextFooter 4, mm_ExMamezu 5. An unassigned
    ''' field of this type, such as m_PHFTCSelect, therefore holds mm_ExPic, not mm_None.
    ''' </summary>
    Public Enum EnumPHFTC
        mm_None = -1
        mm_ExPic
        mm_ExTitle
        mm_ExComment
        mm_TextHeader
        mm_TextFooter
        mm_ExMamezu
    End Enum
    Public Enum EnumSettingDialogFrom
        mm_FromPicReg
        mm_fromLayoutEdit
    End Enum
    Public Enum PicInfoFormatFromWhere
        MM_FromPicReg
        MM_FromLayoutEdit
    End Enum

    Public m_FlagSettingDialog As EnumSettingDialogFrom
    Public m_ExcelVersion As EnumExcelVersion
    Public m_PHFTCSelect As EnumPHFTC
    Public m_HFTCSelLength As Integer
    Public OptWH As Boolean

    Public Enum BootFileType
        MM_NONETYPE
        MM_PICTYPE
        MM_ALBUMTYPE
        MM_ALBUMBACKUP
    End Enum
    Public Enum LayoutPage
        SinglePage
        DoublePage
        Single_DoublePage
    End Enum
    ''' <summary>
    ''' All three layout fields start at SinglePage, the 0 member, until they are assigned.
    ''' </summary>
    Public OrgLayoutType As LayoutPage
    Public LayoutType As LayoutPage
    Public m_FormerLayoutType As LayoutPage

    Public Enum TextBoxType
        HeaderType
        TitleType
        CommentType
        FooterType
    End Enum

#Region "レイアウト用変数"

    '//'変更部用フォント情報構造体***************************************************
    Public Structure LayoutFont
        Dim tmFontName As Integer
        Dim tmFontBold As Boolean
        Dim tmFontSize As Integer
        Dim tmFontColor As Integer
        Dim tmAlignH As Integer
        Dim tmAlignV As Integer
        Dim tmULine As Boolean
        Dim tmStyle1 As Integer
        Dim tmStyle2 As Integer
        Dim tmStyleColor As Integer
    End Structure
    ' '****************************************************************************
    ' '//'構造体宣言****************************************************************'
    ' ''レイアウトの各スタイル(1×1)の初期記録保存用(用紙サイズ、一頁の作成ト)
    Public Structure StyleInfo

        Dim tmTatenum As Integer                    '//'写真の行数(場所の高さ})
        Dim tmYokonum As Integer                    '//'写真の行数(場所の幅)
        Dim tmHeadH As Integer                      '//'ヘッダーの高さ
        Dim tmFootH As Integer                      '//'フッターの高さ
        Dim tmTitleH As Integer                     '//'題名の高さ
        Dim tmCommentH As Integer                   '//'コメントの高さ
        Dim tmHPV As Integer                        '//'写真の上空白幅（行上）
        Dim tmFPV As Integer                        '//'写真の下空白幅(行間隔)︵行下︶（）
        Dim tmPPV As Integer                        '//'写真の縦空白幅(列間隔)
        Dim tmPPH As Integer                        '//'写真の横空白幅︵列間隔︶（写真の左右空白︶
        Dim tmPCV As Integer                        '//'写真の柱の空白幅
        Dim tmPCH As Integer                        '//'写真の横の空白幅
        Dim tmnRatio As Single                      '//'タイトル部の幅とコメント部との幅の比率
        Dim tmPhotoMin As Integer                   '//'写真の最低限の長さ
        Dim tmCommentMinW As Integer                '//'タイトル部の幅とコメント部との幅の最低
        Dim tmCommentMaxW As Integer                '//'最高の幅
        Dim tmFlagTitle As Boolean                  '//'題名表示のフラック
        Dim tmFlagComment As Boolean                '//'コメント表示のフラック
        Dim tmFlagHeader As Boolean                 '//'ヘッダテキスト表示のフラック
        Dim tmFlagFooter As Boolean                 '//'フッタテキスト表示のフラック
        Dim tmPicFont As LayoutFont                 ' '写真領域用保存用フォント情報
        Dim tmTitleFont As LayoutFont
        Dim tmCommentFont As LayoutFont
        Dim tmHeaderFont As LayoutFont
        Dim tmFooterFont As LayoutFont
        Dim tmMamezuFont As LayoutFont
        Dim tmMamezuShow As Boolean
        Dim tmTitleShowSelect As Integer            '0:REDIT,1:EXIF,2:TIFF,3:IPTC
        Dim tmCommentShowSelect As Integer          '0:REDIT,1:EXIF,2:TIFF,3:IPTC
        Dim tmFileExtention As Integer              '1:Hidden 0:show
        Dim tmPictureDateFormat As Integer          '0:yy/mm/dd,1:mm/dd/yy,2:dd/mm/yy
        Dim tmFlagDatePrefix As Boolean             'タイトル自動表示の日付の前に文字を付加
        ''' <summary>
        ''' String fields inside StyleInfo are Nothing in every element of tmStyle until they are
        ''' assigned. Len() treats Nothing as length 0, but calling String methods on it throws.
        ''' </summary>
        Dim tmstrDatePrefix As String               'タイトル自動表示の日付の前に付加する文字　（数字含む５文字　）
        Dim tmYohakuShow As Boolean                 '余白枠
        Dim tmKeisenShow As Boolean                 '罫線
        Dim tmPicNumFormat As Integer               'ページ番号の書式
        Dim tmstrPicNumFormatLeft As String         'ページ番号の書式
        Dim tmstrPicNumFormatRight As String        'ページ番号の書式
        Dim tmPicStartNum As Integer                'ページ開始番号
        Dim tmKeisenStyle2 As Integer               '//'罫線別の形態を指定するためのステータスNO(0-から順番)
        Dim tmTitleAutoSize As Boolean
        Dim tmHeaderLogoinfo As LogoInfo
        Dim tmFooterLogoinfo As LogoInfo
        '4月22日追加分**********************************************************
        Dim tmFlagTitleShowRoundNumber As Boolean       '//タイトル表示時番号をまるい枠表示するかどうかのフラグ
        Dim tmFlagAttatchAlphabet As Boolean            '//タイトル表示時枠の内部に英文字を追加するその英文字
        Dim tmstrAttatchingAlpabet As String            '//追加英文字列
        Dim tmFlagAttatchAlphabetLowerCase As Boolean   '//枠内追加する文字が小文字モードかどうか
        Dim tmFlagRoundNumberCircleOrEllipse As Boolean 'True:まるい枠、False:だえん枠
        '**************************************************************************
        '//20081121追加
        Dim tmPTV As Integer 'SLIDERバーの微調整用
        Dim tmTCV As Integer 'SLIDERバーの微調整用
    End Structure
    '**************************************************************************
    Public tmLayoutName(3, 5, 9) As String          '//''レイアウトの登録名

    ''' <summary>
    ''' Bounds (3, 5, 9) give 4 × 6 × 10 = 240 StyleInfo values, the same shape as tmLayoutName, so
    ''' one index triple addresses both arrays. Elements are structures, so assigning tmStyle(i, j,
    ''' k) to a local and then changing the local leaves the array element unchanged. Changes have
    ''' to be written back.
    ''' </summary>
    Public tmStyle(3, 5, 9) As StyleInfo            '//''各スタイルを記録する構造体変数

    ' ''レイアウトの各スタイル(1×1)に入っている写真の数
    Public PicSheetNum(4) As Integer                '//'縦(行)×横(列)に入っている写真の数
    ''' <summary>
    ''' Ten page-number settings, indices 0 to 9. The element type is declared just below, which VB
    ''' allows because the order of module members does not matter.
    ''' </summary>
    Public tmNumberInfomation(9) As NumberInformation
    Public Structure NumberInformation              '//'頁番号表示用情報の構造体情報
        Dim tmFlagShowNumber As Boolean
        Dim tmFlagTBSelect As Boolean
        Dim tmFlagPosition As Integer
        Dim tmTBSpace As Single
        Dim tmLRSpace As Integer
        Dim tmNumFontName As Integer
        Dim tmNumFontSize As Integer
    End Structure
    ''' <summary>
    ''' Holds MM_NONETYPE, the 0 member of BootFileType, until it is assigned.
    ''' </summary>
    Public m_FlagBootFromFile As BootFileType
    '******************************************************************************

    Public m_FlagSelectedPaper As Integer

    Public LayoutFileName As String

    ' ''**************************************************************************
    ' '//'レイアウトの写真の数
    Public m_MaxPicNum As Integer
    Public FlagTYArray As Boolean

    ' '******************************************************************************
    Public m_FlagPaperSize As Integer
    ''' <summary>
    ''' Values 0 to 3 line up with the four paper-size constant pairs above (A4, A3, B4, B5). Value
    ''' 4 is the user-defined paper, whose size is held in the separate mUserTate and mUserYoko
    ''' fields.
    ''' </summary>
    Public Enum PaperSize                          'm_FlagPaperSize の値
        PaperA4 = 0
        paperA3 = 1
        PaperB4 = 2
        PaperB5 = 3
        paperOthers = 4   'ユーザー定義用紙
    End Enum
    Public Enum ePrintSetup                        'FlagTY の値
        Portrait = 0      '縦
    End Enum
    Public Enum OnOffMode                          '枠線の有無（Get…Style1 の値）
        mOff = 0
        mOn = 1
    End Enum
    Public Enum PicStyle2                          '写真枠の線種（GetPicStyle2 の値）
        MM_Kugire = 0
        MM_Gotsugo = 1
        MM_TenTen = 2
        MM_Kasane = 3
    End Enum

    Public m_SelectedTabNum As Integer
    Public m_SelectedPicSheetNum As Integer
    ''' <summary>
    ''' One entry per page in tmPageInfo. That array is Nothing until ReDim, so its length can be
    ''' read only after pages have been allocated.
    ''' </summary>
    Public Structure PageInfo                      '//頁一枚ずつの情報
        Dim tmLayoutStyle As Integer               ' 'レイアウト名称
        Dim tmSelectedPicSheetNum As Integer       ' 'DICSERIAL　レイアウト数1ヶ所ずつ
        Dim tmFlagSelectedPaper As Integer         ' 'DICSERIALSELECTED 用紙の選択
    End Structure

    '//'用紙の一頁毎に登録される情報*************************************
    Public tmPageInfo() As PageInfo

    'ハイライト選択時のレイアウトタブスタイル
    Public LayoutStyle As Integer
    '//'*****************************************************************************************
    ' '//頁数を表す・
    Public m_TotalpageNum As Integer
    Public m_PageNumL As Integer
    Public m_PageNumFormat As String = "#"
    Public m_PageStartNum As Integer = 1
    Public m_FlagYohakuShow As Boolean
    Public m_FlagKeisenShow As Boolean
    Public LastPicNum As Integer                  '//'最後の頁の写真のある頁数

    Public m_FlagShowNumber As Boolean            '//'頁番号を表示するフラグ
    Public m_FlagTBSelect As Boolean
    Public m_FlagPosition As Integer

    Public m_TBSpace As Single
    Public m_LRSpace As Integer
    Public m_NumFontName As Integer
    Public m_NumFontSize As Integer

    ''' <summary>
    ''' Like the RTF and text arrays below and every other array here declared with empty
    ''' parentheses, PicArray is Nothing until ReDim. UBound, Length or a For Each over it throws
    ''' until then.
    ''' </summary>
    Public PicArray() As String

    '//2月1日-変更**********************************************************
    '//RTF形式保存用の配列
    Public RTFTitleArray() As String
    Public TitleArray() As String
    Public RTFCommentArray() As String
    Public CommentArray() As String
    Public RTFHeaderArray() As String
    Public HeaderArray() As String
    Public RTFFooterArray() As String
    Public FooterArray() As String
    '//**********************************************************************
    Public CPixelToMillX As Single   '//(1mm→？Pixels)
    Public CPixelToMillY As Single   '//(1mm→？Pixels)
    Public CMillToPixelX As Single   '/(1Pixels→?mm)
    Public CMillToPixelY As Single   '/(1Pixels→?mm)
    Public CMillToTwipX As Single    '/\''mmをtwipに変換する定数　X方向
    Public CMillToTwipY As Single
    Public CPointToTwip As Single
    Public CMillToPointX As Single   '/(1mm→？Points)

    '//1モードの写真枠の幅を決めるもの
    Public AlbumPicWidthL As Single
    Public AlbumPicWidthR As Single
    Public CPixelToPointX As Single
    Public CPixelToPointY As Single
    Public CPointToPixelX As Single
    Public CPointToPixelY As Single
    Public CPointToMillX As Single
    Public CPointToMillY As Single
    Public CPixelToTwipX As Single
    Public CPixelToTwipY As Single

#End Region
#End Region

    Public FlagOSVersion As Integer

    Public m_AlbumThumbBitmap() As AlbumThumbBitmap
    Public Structure AlbumThumbBitmap
        Dim hBitmap As Integer
        Dim strFileName As String
    End Structure

    Public Enum PicFromWhere
        mm_Thumbnail
        mm_Album
    End Enum
    Public m_Flag_Thumb_Or_Album As PicFromWhere
    Public m_ExifFileName As String

    'ページ番号として順番を使用するかアルバムの中のページ数とするか
    Public m_FlagPageNumSequence As Boolean

    Public m_GroupTitleFormatSetting As GroupTitle      'グループのタイトルを出力するときのフォントの設定
    Public Structure GroupTitle
        Dim GroupTitleOuterLineIndex As Integer     'タイトルの外写罫線の設定
        Dim GroupTitleOuterLineBoldIndex As Integer 'タイトルの外写罫線の太さの設定
        Dim GroupTitleFontNameIndex As Integer      'グループのタイトルのフォントのフェイスを記録
        Dim GroupTitleFontSizeIndex As Integer      'グループのタイトルフォントのポイント数
        Dim GroupTitleFontBoldIndex As Integer      'グループのタイトルフォントの太字フラグ
        Dim GroupTitleUnderLineIndex As Integer     'グループのタイトルフォントのしたせんのフラグ
        Dim GroupTitleAlignHIndex As mObjectCommon.nAlignH     '作成するExcelファイル内の水平配置
        Dim GroupTitleAlignVIndex As Integer        '作成するExcelファイル内の垂直配置
        Dim FlagGroupTilePrintOrientation As Integer
    End Structure
    Public m_GroupCopyDestIndex As Integer  '選択されたグループコピー時の移動先をコンボボックスの順番で送る変数
    '選択されたグループコピー時の移動先の名称を記録する変数
    Public m_SelectedGroupName() As String

    Public m_GroupTabOutPut() As Boolean
    Public m_FlagFirstTimePrint As Boolean
    Public m_FlagGroupNameOrderInitialize As Boolean = True

    ''' <summary>
    ''' Holds MM_Copy, the 0 member of EnumGroupOperation, until it is assigned.
    ''' </summary>
    Public m_GroupOperation As EnumGroupOperation   'グループの移動かコピーかを記録する変数
    Public m_FlagCommentKeisenDraw As Boolean   'Excelへはきだすとき罫線を追加するかどうか記録
    Public Enum EnumExcelSaveCommentType
        MM_Unite
        MM_Separate
    End Enum
    ''' <summary>
    ''' The initializer names MM_Unite, which is also the enum's 0 value, so it states the default
    ''' rather than changing it.
    ''' </summary>
    Public m_ExcelSaveCommentType As EnumExcelSaveCommentType = EnumExcelSaveCommentType.MM_Unite
    Public m_FlagStepByStepInput As Boolean
    Public m_FlagExcelOpen As Boolean  'Excel書き出し後の自動選択機能を選択する
    Public m_FlagSaveCover As Boolean  '表紙も保存するかどうかのフラグ
    Public m_FlagPageFolderExcelSave As Boolean     'Excelセーブのオプション設定中折返しでページ毎にフォルダを作るか
    Public m_FlagPageRollExcelSave As Boolean       'Excelセーブのオプション設定中折返しでページ毎にロールを作るか

    Public m_FlagTCAlternated As Boolean       '写真が横に送られた時の表題と頁コメントの配置逆転フラグ

    ''' <summary>
    ''' Both separators are runs of '#', five and fifteen long. The short one appears inside the
    ''' long one, so text containing strSeparatorNew also matches strSeparator. Any code that tests
    ''' for both must check the longer one first.
    ''' </summary>
    Public Const strSeparator As String = "#####"
    '/// 1/14 増加**************************************************************
    Public Const strSeparatorNew As String = "###############"
    Public Const strRichTextFormat As String = "ZalrazoRichTextFormat"

    '//******************************************************************************
    'アルバムに追加する写真情報を記録する変数
    Public m_AlbumPicInfo() As AlbumPicInfo             '//'それぞれの写真のフルパスを保持
    ''' <summary>
    ''' Each element nests a TagIndexInfo by value, so copying an AlbumPicInfo also copies its tag
    ''' settings. In a new element the tag colour and size default to MM_Yellow and MM_Standard,
    ''' both valued 0, and its strings are Nothing.
    ''' </summary>
    Public Structure AlbumPicInfo
        Dim PicName As String   '//'ファイル名

        '//'追加するときのオリジナルリスト用ファイルパス******
        Dim PicOrgFilePath As String     '//'元のファイルのパス名

        '//'******************************************************
        Dim FlagExcludePicNum As Boolean '見開きで印刷したとき写真のページ数を
        '//'除外するために使用する******
        Dim FlagPicStretch As Boolean   '//'写真をその枠に合わせて拡張するかどうか(stretchプロパティに影響）
        Dim tmpTagIndexInfo As TagIndexInfo
    End Structure
    Public Structure TagIndexInfo
        Dim tmpFlagIndexShow As Boolean '//'ファイル一覧Listに表示するかどうかを示すもの
        Dim tmpFlagTagShow As Boolean   '//'写真一枚ずつに小さじるしで印あげるためのもの
        Dim tmpTagFontName As Integer
        Dim tmpTagFontBold As Boolean
        Dim tmpTagFontSize As Integer
        Dim tmpTagFontColorIndex As Integer
        Dim tmpTagMessage As String
        Dim tmpTagColor As EnumTagColor
        Dim tmpTagSize As EnumTagSize
        Dim tmpIndexString As String
    End Structure
    Public m_FlagCopyTagIndexInfo As Boolean    '付箋情報をコピー中かどうか

    Public Enum EnumTagSize
        MM_Standard
        MM_Small
    End Enum
    Public m_TagColor As EnumTagColor

    Public Enum EnumTagColor
        MM_Yellow
        MM_Red
    End Enum
    Public m_TagKind As EnumTagKind

    Public Enum EnumTagKind
        MM_NewAdd
        MM_Edit
    End Enum
    Public Enum DisplayTool
        MM_Google_Earth
        MM_Google_Map
        MM_DenshiMap
    End Enum
    Public Enum DisplayPic
        MM_Thumbnail
        MM_Album
    End Enum
    'すべてのセーブ時の状況を識別するために追加　用紙アップデート機能を中にいれたため必要-----------------
    Public Enum picStatusFrom
        MM_FileCopy
        MM_GPSSearch
        MM_FileSave
        MM_ThumbnailPicCopy
        MM_ThumbnailPicMove
        MM_AlbumExtractSave
        MM_GetSATUEIBI
        MM_AlbumPicCopy
        MM_FullBackUp
    End Enum

    ''' <summary>
    ''' Starts at MM_FileCopy, the 0 member, until a save path assigns its own status.
    ''' </summary>
    Public empicStatusFrom As picStatusFrom
    Public m_ExtractingGroupFolderName As String   '抜き出し保存中のグループフォルダ名
    '//*************************************************************************************************************
    Public Enum EnumLayoutSettingChangeFromWhere
        MM_ChangeFromButton
        MM_ChangeFromAddPic
        MM_ChangeFromMenu
    End Enum

    Public LayoutSettingChangeFromWhere As EnumLayoutSettingChangeFromWhere

    Public Enum EnumSlideShowKind
        MM_Forward
        MM_Backward
        MM_Halt
    End Enum
    Public m_SlideShowKind As EnumSlideShowKind
    '***********************************************************************************************************
    'タイトル表示時枠と番号の間隔設定係数
    Public Const m_strWidthHeightRatio As Single = 1.5F
    ''' <summary>
    ''' Untyped constants take their literal's type: m_CircleCharacterNum is the Integer 2 and
    ''' m_CircleOrEllipse is the Boolean True.
    ''' </summary>
    Public Const m_CircleCharacterNum = 2
    Public Const m_RoundNumberMargine As Single = 2.0F '  枠の輪郭では２ミリ
    Public Const m_CircleOrEllipse = True

    Public m_FlagWordWrap As Boolean = False    'True：ワードラップ　Falseワードラップしない
#Region "サーチ機能"
    ''' <summary>
    ''' Three distinct Integer result codes. Because the error code is 0, a function typed Integer
    ''' that returns without assigning a result yields FILEOPENERROR by default.
    ''' </summary>
    Public Const FILEOPENERROR = 0
    Public Const FILEOPENSUCCESS = 1
    Public Const FILEOPENNOOPERATION = 2
    ''' <summary>
    ''' FormWindowState defaults to Normal, its 0 member, until it is assigned.
    ''' </summary>
    Public m_AlbumWindowState As System.Windows.Forms.FormWindowState
    Public m_AlbumLeft As Integer
    Public m_AlbumTop As Integer
    Public m_AlbumWidth As Integer
    Public m_AlbumHeight As Integer
    Public m_AlbumFolderPath As String
    Public m_AlbumPath As String
    Public m_AlbumName As String
#End Region

#Region "設定用変数"
    Public FlagPrintPreviewFormShown As Boolean = False

    '//その他設定***********************************************************
    Public Enum EnumResizedFileSizeType
        MM_None
        MM_SaveQuality
        MM_SaveFileSize
    End Enum

    '//文字表示形式*******************************************************
    Public Enum EnumTitlePicNumType
        MM_NormalNumber
        MM_RoundNumber
        MM_RoundAlphabetNumber
    End Enum

    '//編集ツールバー********************************************************
    Public Enum EnumColStyle
        ''' <summary>
        ''' The members carry their column counts as values, 1, 3 and 5, so CInt gives the count
        ''' directly. An unassigned m_FlagColStyle holds 0, which matches none of them.
        ''' </summary>
        MM_1Col = 1
        MM_3Col = 3
        MM_5Col = 5
    End Enum
    Public Enum EnumDisplayStyle
        MM_PictureStyle
        MM_PageStyle
    End Enum

    ''' <summary>
    ''' MM_None is the last member, valued 3. An unassigned m_CoverLogoKind therefore holds
    ''' MM_CoverLogo (0), not MM_None.
    ''' </summary>
    Public Enum EnumCoverLogoKind
        MM_CoverLogo
        MM_HeaderLogo
        MM_FooterLogo
        MM_None
    End Enum

    Public m_OutPutTarget As EnumOutPut

    Public m_AlbumPageScale As Single

    Public m_RegWordTabTC As Integer    '登録単語の項目数（タイトル、コメント用）
    Public m_RegWordTabHF As Integer    '登録単語の項目数（ヘッダー、フッター用）
    ''' <summary>
    ''' RegWordArray(RegWordNum, 2) has bounds 0 to 15 and 0 to 2. That gives 16 rows of 3 strings,
    ''' 48 entries in all, one row more than the constant's value.
    ''' </summary>
    Public Const RegWordNum = 15        '登録単語の数
    Public RegWordArray(RegWordNum, 2) As String

    Public Enum EnumIndexSize
        MM_Standard
        MM_Large
    End Enum
    Public Enum EnumIndexContents
        MM_Page
        MM_String
    End Enum
    Public m_IndexSize As EnumIndexSize = EnumIndexSize.MM_Standard
    Public m_IndexContents As EnumIndexContents = EnumIndexContents.MM_Page
#End Region
    ''' <summary>
    ''' Eight Integers, indices 0 to 7.
    ''' </summary>
    Public m_UserSettingColor(7) As Integer
    Public m_BootFilePath As String '//'作成するファイル名を記録

    '//'ファイル操作エラーに関して******************************************************************
    Public Enum AlertMessageType
        MM_NotOpen
        MM_NotFileDelete
        MM_NotFolderDelete
        MM_NotFileNameChange
        MM_NotFolderNameChange
    End Enum
    Public m_UserSettingColorIndex As Integer   '//'罫線の種類　0-直線，1-点線、２つ組み点線　3-どっしりした罫線
    ''' <summary>
    ''' Ten flags, indices 0 to 9, the same bound as CoverItemIndex and CoverContents.
    ''' </summary>
    Public FlagCoverShowCheck(9) As Boolean
    '//'表紙のタイトルの位置記録用**********************************************************************************
    Public CoverTitleIndex As Integer
    Public CoverTitleCandidates() As String '//'タイトルの項目の候補
    ''' <summary>
    ''' Among these untyped constants, the text one is a String and the numeric ones are Integers.
    ''' </summary>
    Public Const m_CoverUsualItemIndex = 6
    Public CoverItemIndex(9) As Integer
    Public CoverItemCandidates() As String
    Public CoverContents(9) As String
    Public Const m_CoverItemLogo = "社名ロゴマーク"
    Public Const m_CoverItemMaxKosu = 50
    Public Const m_CoverItemLogoIndex = 1
    '//8日追加
    Public CoverOuterLineIndex As Integer
    Public CoverOuterLineBoldIndex As Integer
    '4/1日追加分-------------------------------------------------------------------------
    Public m_FlagSATUEIBIExcelSaveAsPic As Boolean = False
    Public m_ExcelManualCorrect As Single = 0         'Excelの行間調節用の調節値を保管する変数
    '********************************************************************************
    '表紙のタイトル，内容の項目ごとのフォントの情報のための変数
    Public CoverTitleFontNameIndex As Integer
    Public CoverTitleFontSizeIndex As Integer
    Public CoverTitleFontBoldIndex As Integer
    Public CoverTitleUnderLineIndex As Integer
    Public CoverItemFontNameIndex As Integer
    Public CoverItemFontSizeIndex As Integer
    Public CoverItemFontBoldIndex As Integer
    Public CoverItemAlignIndex As Integer
    Public CoverItemWidthIndex As Integer
    Public CoverItemUnderLineIndex As Integer
    Public CoverContentsFontNameIndex As Integer
    Public CoverContentsFontSizeIndex As Integer
    Public CoverContentsFontBoldIndex As Integer
    Public CoverContentsAlignIndex As Integer
    Public CoverContentsWidthIndex As Integer
    Public CoverContentsUnderLineIndex As Integer
    Public FlagCoverPrintOrientation As Integer
    '//***********************************************************************************************************

    Public RegDecorativeFrameFolder As String
    Public DecorativeFrameFolder As String
    Public m_CoverLogoKind As EnumCoverLogoKind
    Public m_CoverLogoWidth As Single
    Public Enum EnumFrameKind
        MM_RuledLine
        MM_DecorativeFrame
    End Enum

    ''' <summary>
    ''' Starts at MM_RuledLine, the 0 member of EnumFrameKind.
    ''' </summary>
    Public m_CoverFrameKind As EnumFrameKind
    Public m_DecorativeFrameFileName As String
    Public RegCoverLogoFolder As String
    Public CoverLogoFolder As String
    '9月25日仕様変更---------------------------------------------------
    '2009/12/10----------------------------------------------------
    Public m_AlbumThumbNailSize As EnumAlbumThumbNailSize
    ''' <summary>
    ''' m_AlbumThumbNailSize starts at MM_SmallSize (0) until it is assigned.
    ''' </summary>
    Public Enum EnumAlbumThumbNailSize
        MM_SmallSize
        MM_MediumSize
        MM_LargeSize
        MM_LLSize
    End Enum

    Public Const m_ControlPosDiff As Integer = 1
    Public Const m_ControlSizeDiff As Integer = 5
    Public m_ColPageLayoutNameWidth As Integer
    Public Const m_PTV As Integer = 1
    Public Const m_TCV As Integer = 1
    '------------------------------------------------------------
    '2009/12/16------------------------------------------------
    Public m_FlagColStyle As EnumColStyle
    Public m_FlagDisplayStyle As EnumDisplayStyle
    '----------------------------------------------------------

    '2011/02/18-----------------------------------------------------------
    Public m_FlagPicAutoRotation As Boolean
    '------------------------------------------------------------------------
#Region "パスタイトル"
    Public Const m_FolderNumLimit As Integer = 2000
#End Region

    Public Const m_MarginWidth As Integer = 30

    Public m_PicQualityIndex As Integer '//'JPEG　圧縮時の品質レベル．０＝最低(0.1)１＝中低(0.5)２＝中(1.0)３＝中高(2.0)4＝最高（3.0）
    Public m_FlagPicResize As Boolean   '//'リサイズするかしないかの選択.
    Public Const m_NoPallet As Integer = 16   ' 'パレットの大きさ

    ''' <summary>
    ''' Reads the ProductName value from HKEY_LOCAL_MACHINE under SOFTWARE\Microsoft\Windows
    ''' NT\CurrentVersion. Only if that key cannot be opened does it try
    ''' SOFTWARE\Microsoft\Windows\CurrentVersion. Both keys are opened read-only, because the
    ''' second argument is False. It returns String.Empty when neither key opens. It returns Nothing
    ''' when a key opens but has no ProductName value.
    ''' </summary>
    Public Function GetOSProductName() As String
        Dim nkey As Microsoft.Win32.RegistryKey
        nkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows NT\CurrentVersion", False)
        If nkey Is Nothing Then
            nkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\Windows\CurrentVersion", False)
            If nkey Is Nothing Then
                Return String.Empty
            End If
        End If
        ' GetValue returns Nothing for a missing value, and CType passes Nothing through. CType
        ' also converts a non-string value, for example a DWORD becomes its decimal text, where
        ' DirectCast would throw.
        Dim ProductName As String = CType(nkey.GetValue("ProductName"), String)
        ' nkey cannot be Nothing here, since each failed open either returned or was replaced by
        ' the second attempt. The close therefore releases whichever key was opened.
        nkey.Close()
        Return ProductName
    End Function

    Public m_strMyDocumentsPath As String
    Public m_AlbumDataFolderPath As String     '//'データ集合に選べるのフォルダパス
    Public m_AlbumDataParentFolderPath As String '//'データ集合の親になるフォルダ(バックアップフォルダ)
    ''' <summary>
    ''' Assigning a Char to a String compiles under Option Strict Off and gives a one-character
    ''' string, a backslash on Windows, which can be used directly in path concatenation.
    ''' </summary>
    Public m_strPathSeparatorChar As String = IO.Path.DirectorySeparatorChar     '//'パスで集合するのために使用する文字
    Public m_FlagfrmSplashShow As Boolean       'スプラッシュ作成済みかどうか
    Public m_GroupTarget As EnumGroupTarget     '選択されているグループか
    Public m_ExcelgroupSaveSelect As EnumExcelGroupSaveSelect 'Excel複数ー時にワンファイル、複数使うか選択される
    Public m_CPSelection As EnumSheet
    Public m_FlagHeaderSelectedIndex As Integer
    Public m_FlagFooterSelectedIndex As Integer
    Public ExPichBitmap() As ExPichBitmapInfo
    Public Structure ExPichBitmapInfo
        Dim Handle As Integer
        Dim RbW As Integer
        Dim RbH As Integer
        Dim pL As Single
        Dim pT As Single
    End Structure

    Public m_IndexFontName As Integer         '//目次作成時のフォント名
    Public m_IndexFontBold As Boolean               '//目次作成時のフォント太字かどうか
    Public m_IndexFontSize As Integer               '//目次作成時のフォントの大きさ
    Public m_IndexFontColorIndex As Integer          '//目次作成時のフォントの色
    Public m_FlagPageSlideBarShow As Boolean    '//ExcelGridでページ以外全てがドッキングされる状態かどうか（SlideBarが0幅のまま）
    Public m_FlagPageViewShow As Boolean    'ページビュー（画面に表示されてた最後のビュー）を記録というか変数にのこして置くためのフラグ
    Public m_ExcelPageSelect As cPrinterSetting.PageSelect
    Public m_strExcelPageRange As String  'ExcelTabのページレンジに使用するコントロールの値を記録

    Public m_FlagPageMoveWheelDirection As Boolean '//マウスのホイールの方向を逆にする
    Public m_FlagPicScaleWheelDirection As Boolean  '//マウスのホイールの方向を逆にする

    ''' <summary>
    ''' MM_None is the 0 member, so m_AlbumWheel, m_AlbumCtrlWheel and m_AlbumShiftWheel all start
    ''' as MM_None.
    ''' </summary>
    Public Enum EnumWheelKind
        MM_None
        MM_PicPageMove
        MM_PicScale
        MM_TateScroll
    End Enum
    Public m_AlbumWheel As EnumWheelKind
    Public m_AlbumCtrlWheel As EnumWheelKind
    Public m_AlbumShiftWheel As EnumWheelKind
    Public m_FlagBootFromZalrazo As Boolean '//フォトマスターのファイルメニューからの起動かどうか

    '20121222追加: JPEG，BMP，GIF，PNG，TIFFフォーマットのみ出力するところまで対応
    Public m_ReserveRTFHeaderArray() As String
    Public m_ReserveHeaderArray() As String
    Public m_ReserveRTFFooterArray() As String
    Public m_ReserveFooterArray() As String
    Public m_FlagExcludePicNum As Boolean           '見開き印刷したとき写真の前にページ数をする
    Public m_FlagJPEG As Boolean
    Public m_FlagBMP As Boolean
    Public m_FlagGIF As Boolean
    Public m_FlagPNG As Boolean
    Public m_FlagTIFF As Boolean
    Public m_ExcelSaveFileName As String
    Public m_ExcelSaveFolderPath As String

    'リサイズ設定関連構造体
    Public m_AlbumResizeSetting As UnitedResizeSetting
    ''' <summary>
    ''' Holds two ResizeSetting values by value. FlagPanoramaSetting defaults to False and
    ''' FlagDisplayPic to MM_Thumbnail (0).
    ''' </summary>
    Public Structure UnitedResizeSetting
        Dim FlagPanoramaSetting As Boolean      '//パノラマ写真の編集かどうかを記録する変数
        Dim PicResizeSetting As ResizeSetting
        Dim PanoramaResizeSetting As ResizeSetting
        Dim FlagDisplayPic As cPublicVar.DisplayPic
    End Structure

    Public m_AlbumResizeAuto_UserSetting As EnumAlbumResizeMethod
    Public Enum EnumAlbumResizeMethod
        MM_Auto
        MM_User
    End Enum

    Public m_AlbumResizeAutoSetting As cPublicVar.ResizeSetting
    Public m_AlbumResizeUserSetting As cPublicVar.ResizeSetting
    Public m_AlbumResizeStandardSetting As cPublicVar.ResizeSetting
    ''' <summary>
    ''' In a new value, SelectFileSizeType is MM_None (0), SaveQuality and SaveFileSize are 0, and
    ''' FlagLockAspectRatio is False.
    ''' </summary>
    Public Structure ResizeSetting
        Dim OptionIndex As Integer
        Dim bW As Integer
        Dim bH As Integer
        Dim IntRatioIndex As Integer
        Dim FlagLockAspectRatio As Boolean
        Dim SelectFileSizeType As EnumResizedFileSizeType
        Dim SaveQuality As Integer
        Dim SaveFileSize As Single
        Dim FlagResizeOverDisable As Boolean
    End Structure

    Public m_FlagNetworkAvailableNoticeShow As Boolean
    Public HeaderLogoFolder As String
    Public FooterLogoFolder As String
    ''' <summary>
    ''' Inside a Structure, Public and Dim members are equally public, so SngSIZE fields behave like
    ''' those of the other structures here.
    ''' </summary>
    Public Structure SngSIZE
        Public cx As Single
        Public cy As Single
    End Structure
    Public m_HeaderFooterLogoInfo As HeaderFooterLogoInfo
    Public m_ExcelLineHeightCorrectRatio As Single   '改ページ時ハえるエクセルの行間調節係数
    Public m_ExcelManualCorrectRatio As Single  '手動調節値
    Public Const m_BottomBT = 1
    Public Const m_ExcelSPratio As Single = 100.0F

#Region "Excel"
    Public m_ExcelWidthCorrectRatioX As Single   'Excel差のフレーの幅の調節X
    Public m_ExcelWidthCorrectRatioY As Single   'Excel差のフレーの幅の調節Y
    Public Const m_MaxChangeIndex As Integer = 6
    ''' <summary>
    ''' The literal 1.3 is a Double narrowed to Single at compile time, so the stored value is the
    ''' nearest Single, about 1.29999995.
    ''' </summary>
    Public Const m_ChangeRate As Single = 1.3
    '1セル,最大文字サイズは40pt
    Public Const m_MaxFontSize As Integer = 40
    Public m_ExcelAlphaBlend As Single
    Public m_FlagGroupTitleShowNum As Boolean       '//'グループのタイトルに番号を付けるか否か
    Public m_FlagCommentAlign As Boolean
    Public m_FlagDPINoticeShow As Boolean
    Public m_SavedDPI As Single
    Public m_PresentDPI As Single
    Public m_FlagExcelSaveAsJPEG As Boolean
    Public m_FlagExcelSaveCommentMargine As Boolean  'エクセル作成時にしたいのマージンを追加するかどうか
#End Region
    ''' <summary>
    ''' These five fields share names and types with the tmFlagTitleShowRoundNumber group in
    ''' StyleInfo, held here as single module-level values.
    ''' </summary>
    Public m_FlagTitleShowRoundNumber As Boolean       '//タイトル表示時番号をまるい枠表示するかどうかのフラグ
    Public m_FlagAttatchAlphabet As Boolean            '//タイトル表示時枠の内部に英文字を追加するその英文字
    Public m_strAttatchingAlpabet As String            '//追加英文字列
    Public m_FlagAttatchAlphabetLowerCase As Boolean   '//枠内追加する文字が小文字モードかどうか
    Public m_FlagRoundNumberCircleOrEllipse As Boolean 'True:まるい枠、False:だえん枠
    Public m_CommentStrMaxLength As Integer   '//コメント部に一行に入力できる最大文字数
    Public m_Col1TitleWidth As Integer    '//1-col時ge幅がwithの時のタイトル幅の比率
    Public m_Col1CommentWidth As Integer    '//1-col時ge幅がwithの時のコメント幅の比率
    Public m_Col3TitleWidth As Integer    '//3-col時ge幅がwithの時のタイトル幅の比率
    Public m_Col3CommentWidth As Integer    '//3-col時ge幅がwithの時のコメント幅の比率
    Public m_Col5TitleWidth As Integer    '//5-col時ge幅がwithの時のタイトル幅の比率
    Public m_Col5CommentWidth As Integer    '//5-col時ge幅がwithの時のコメント幅の比率
    Public m_FlagWow64bit As Boolean

    '//'選択されている作業(アルバム，スタンダード，編集)
    Public Enum AlbumModeSelection
        ''' <summary>
        ''' Seven members valued 0 to 6 in declaration order. NormalMode and UpDownMode above are
        ''' separate Integer constants (0 and 1), not members of this enum.
        ''' </summary>
        StandardMode
        ThumbnailMode
        AlbumMode
        FolderThumbnailUpDownMode
        ViewerMode
        OnlyAlbumMode
        AlbumSplitMode
    End Enum

#Region "グループ"
    ''' <summary>
    ''' Explicitly False, which is also the Boolean default.
    ''' </summary>
    Public m_FlagPrintTag As Boolean = False  '展示用にタグを印字する
#End Region

End Module
