' Turns a selected-paper flag from 0 to 9 into a Japanese label of paper size and orientation, for
' use in the add-album preview.
Option Strict Off
Option Explicit On

Module cAlbumAddPreview
	
	'アルバム追加プレビュー--------------------------------------------------------
	Public Function GetPaperSizeAndOrientationFromFlagSelectedPaper(ByVal tmpFlagSelectedPaper As Integer) As String
		
		' Even flags give portrait (縦) and odd flags give landscape (横), for A4, A3, B4, B5 and
		' then the user size. For example, 3 gives A3 landscape. Any other value returns
		' String.Empty.
		Select Case tmpFlagSelectedPaper
			
			Case 0 ''A4_Tate
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "A4縦"
				
			Case 1 ''A4_Yoko
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "A4横"
				
			Case 2 ''A3_Tate
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "A3縦"
				
			Case 3 ''A3_Yoko
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "A3横"
				
			Case 4 ''B4_Tate
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "B4縦"
				
			Case 5 ''B4_Yoko
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "B4横"
				
			Case 6 ''B5_Tate
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "B5縦"
				
			Case 7 ''B5_Yoko
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "B5横"
				
			Case 8 ''UserPaperTate
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "ユーザー定義縦"
				
				
			Case 9 ''UserPaperYoko
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = "ユーザー定義横"
				
				
			Case Else
				
				GetPaperSizeAndOrientationFromFlagSelectedPaper = String.Empty
				
		End Select
		
	End Function
	
End Module
