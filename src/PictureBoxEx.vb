' アルバムページの写真を表示するピクチャーボックス（ExPic）
Public Class PictureBoxEx
    Inherits PictureBox

End Class
