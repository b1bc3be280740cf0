' アルバムのページ（左右）を表すパネル（PagePanel）
Public Class PanelEx
    Inherits Panel

End Class
