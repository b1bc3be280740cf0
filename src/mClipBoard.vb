' クリップボード画像：図面の種類
Module mClipBoard

    ' OLE の PICTDESC.picType にそのまま渡される（PICTYPE_BITMAP、PICTYPE_ENHMETAFILE）
    Public Enum EnumPicType
        MM_Bitmap = 1
        MM_EnhMetaFile = 4
    End Enum

End Module
