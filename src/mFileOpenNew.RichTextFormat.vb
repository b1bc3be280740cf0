' Switches text that fails a Shift-JIS check to RTF tagged with a marker prefix, and turns tagged
' RTF back into plain text; the module also declares enums and a structure for picture recovery
' options, recovery results, error codes and read counts. CheckstrText and ChangeRichTextFormat
' form a round trip: the first adds the prefix and the second looks for it and strips it.
Partial Module mFileOpenNew
	
	''' <summary>
	''' SJISでない場合はRTF形式に切り替え
	''' </summary>
	Public Function CheckstrText(ByVal strText As String) As String
		Dim ctmpRichTextBox As New RichTextBoxEx
		' Text that passes the Shift-JIS check comes back unchanged; only other text goes through
		' the control's RTF conversion.
		If cCheckShiftJIS.CheckShiftJIS(strText) = False Then
			ctmpRichTextBox.Text = strText
			'RTFに変更して識別子を付ける
			Dim strRtf As String = "ZalrazoRichTextFormat" & ctmpRichTextBox.Rtf
			ctmpRichTextBox.Dispose()
			Return strRtf
			
		Else
			ctmpRichTextBox.Dispose()
			Return strText
			
		End If
		
	End Function
	
	''' <summary>
	''' RTF形式からテキストに戻す
	''' </summary>
	Public Function ChangeRichTextFormat(ByVal strText As String) As String
		' The marker counts only at index 0; text that holds it anywhere else is returned as it
		' is.
		If strText.IndexOf("ZalrazoRichTextFormat") = 0 Then
			Dim ctmpRichTextBox As New RichTextBoxEx
			' Cutting exactly the marker's length leaves the RTF body, which the control parses
			' back into plain text.
			strText = strText.Substring("ZalrazoRichTextFormat".Length)
			' 文書にきちんとフォーマットされたテキストを入れる
			ctmpRichTextBox.Rtf = strText
			strText = ctmpRichTextBox.Text
			ctmpRichTextBox.Dispose()
			Return strText
			
		Else
			Return strText
			
		End If
		
	End Function

	Public Enum EnumPicRecoveryOption
		mm_NoRecovery = 0
		mm_AutoRecovery = 1
		mm_ManualRecovery = 2
	End Enum
	
	Private Enum EnumRecoveryResult
		mm_Success = 0		'成功しました
		mm_FileMissing = 1	'ファイルがないので復元は成功しませんでした
		mm_CopyFailure = 2	'ファイルのコピーに失敗しました
		mm_RenameFailure = 3	'ファイルのリネームに失敗しました
		mm_Error = 4		'その他の失敗原因
	End Enum	 		'復元結果
	
	Public Enum ErrorFaultNO
		FileOpenFault = 0		'ファイルのオープンに失敗しました
		DataReadFault = 1		'データの読み込みに失敗しました
		VersionFault = 2		'ファイルのバージョンが違います
		PictureMissing = 3		'画像ファイルが見つかりません
		AnyReason = 4			'その他の原因
		MakeFolderFault = 5
		NotZalrazoFile = 6
		PossibleOverWrite = 7
		MamezuMissing = 8		'豆図ファイルが見つかりません
		ClipPicMissing = 9		'切り抜き画像ファイルが見つかりません
		CopyFailure = 10		'ファイルの複製に失敗しました
	End Enum
	
	Public Structure ReadingResult '読み込み結果
		Dim TotalPicNum As Integer
		Dim ReadPicNum As Integer
		Dim RecoveryPicNum As Integer
		Dim MissingPicNum As Integer
		Dim MissingMamezuNum As Integer
		Dim MissingClipPicNum As Integer
	End Structure
	
End Module
