' フォント名テーブル：アルバムファイル・設定に保存されるフォント番号とフォント名の対応
Module mFontName

    ' 番号はページ番号フォント（cPublicVar.m_NumFontName 0～4）と同じ並び
    Public FontNameArray() As String

    ''' <summary>
    ''' Must run before GetFontNameArray, which otherwise indexes an array that is still Nothing.
    ''' </summary>
    Public Sub SetFontNameArray()
        FontNameArray = New String() {"ＭＳ 明朝", "ＭＳ Ｐ明朝", "ＭＳ ゴシック", "ＭＳ Ｐゴシック", "HG丸ｺﾞｼｯｸM-PRO"}
    End Sub

    ''' <summary>
    ''' Valid indexes are 0 to 4 only; any other value throws.
    ''' </summary>
    Public Function GetFontNameArray(ByVal Index As Integer) As String
        Return FontNameArray(Index)
    End Function

End Module
