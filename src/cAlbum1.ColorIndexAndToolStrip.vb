' Maps a fixed palette of 40 RGB colours to index numbers 1 to 40 and turns the album form's menu
' and tool strips on or off together. It also declares two small option enums. Each colour is
' compared as a Win32-style integer produced by RGB, so callers must pass values in that same
' layout, such as those returned by FromColor.
Option Strict Off
Option Explicit On

Imports IxvoRia.cFileOpen
Imports System.Drawing.Rectangle
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Math
Imports XlsxReport
Imports System.Management
Imports System

Partial Module cAlbum1
	
	
	''' <summary>
	''' Compares the colour against each palette entry in turn and returns that entry's position,
	''' for example RGB(255, 0, 0) gives 2 and RGB(255, 255, 255) gives 40. A colour that matches no
	''' case leaves the function's default return value, so the result is 0. The 40 entries are all
	''' distinct, so each matching colour has exactly one index.
	''' </summary>
	Public Function GetAlbumColorIndex(ByVal RGBColor As Integer) As Integer
		
		Select Case RGBColor
			Case RGB(0, 0, 0)
				GetAlbumColorIndex = 1
			Case RGB(255, 0, 0)
				GetAlbumColorIndex = 2
			Case RGB(0, 255, 0)
				GetAlbumColorIndex = 3
			Case RGB(0, 0, 255)
				GetAlbumColorIndex = 4
			Case RGB(255, 0, 255)
				GetAlbumColorIndex = 5
			Case RGB(0, 255, 255)
				GetAlbumColorIndex = 6
			Case RGB(128, 128, 128)
				GetAlbumColorIndex = 7
			Case RGB(153, 51, 0)
				GetAlbumColorIndex = 8
			Case RGB(51, 51, 0)
				GetAlbumColorIndex = 9
			Case RGB(0, 51, 0)
				GetAlbumColorIndex = 10
			Case RGB(0, 51, 102)
				GetAlbumColorIndex = 11
			Case RGB(0, 0, 128)
				GetAlbumColorIndex = 12
			Case RGB(51, 51, 153)
				GetAlbumColorIndex = 13
			Case RGB(51, 51, 51)
				GetAlbumColorIndex = 14
			Case RGB(128, 0, 0)
				GetAlbumColorIndex = 15
			Case RGB(255, 102, 0)
				GetAlbumColorIndex = 16
			Case RGB(128, 128, 0)
				GetAlbumColorIndex = 17
			Case RGB(0, 128, 0)
				GetAlbumColorIndex = 18
			Case RGB(0, 128, 128)
				GetAlbumColorIndex = 19
			Case RGB(102, 102, 153)
				GetAlbumColorIndex = 20
			Case RGB(255, 153, 0)
				GetAlbumColorIndex = 21
			Case RGB(153, 204, 0)
				GetAlbumColorIndex = 22
			Case RGB(51, 153, 102)
				GetAlbumColorIndex = 23
			Case RGB(51, 204, 204)
				GetAlbumColorIndex = 24
			Case RGB(51, 102, 255)
				GetAlbumColorIndex = 25
			Case RGB(128, 0, 128)
				GetAlbumColorIndex = 26
			Case RGB(150, 150, 150)
				GetAlbumColorIndex = 27
			Case RGB(255, 204, 0)
				GetAlbumColorIndex = 28
			Case RGB(255, 255, 0)
				GetAlbumColorIndex = 29
			Case RGB(0, 204, 255)
				GetAlbumColorIndex = 30
			Case RGB(153, 51, 102)
				GetAlbumColorIndex = 31
			Case RGB(192, 192, 192)
				GetAlbumColorIndex = 32
			Case RGB(255, 153, 204)
				GetAlbumColorIndex = 33
			Case RGB(255, 204, 153)
				GetAlbumColorIndex = 34
			Case RGB(255, 255, 153)
				GetAlbumColorIndex = 35
			Case RGB(204, 255, 204)
				GetAlbumColorIndex = 36
			Case RGB(204, 255, 255)
				GetAlbumColorIndex = 37
			Case RGB(153, 204, 255)
				GetAlbumColorIndex = 38
			Case RGB(204, 153, 255)
				GetAlbumColorIndex = 39
			Case RGB(255, 255, 255)
				GetAlbumColorIndex = 40
		End Select
	End Function
	
	''' <summary>
	''' Enables or disables both strips with one flag. Refresh repaints each strip at once instead
	''' of waiting for the next paint message.
	''' </summary>
	Public Sub AlbumToolStripEnabled(ByVal blnWk As Boolean)
		With frmAlbum
			.MenuStrip1.Enabled = blnWk
			.ToolStrip1.Enabled = blnWk
			.MenuStrip1.Refresh()
			.ToolStrip1.Refresh()
		End With
	End Sub
	
	''' <summary>
	''' Selects between copying and renaming.
	''' </summary>
	Public Enum EnumCopyReName
		MM_Copy = 0
		MM_ReName = 1
	End Enum
	
	''' <summary>
	''' MM_Last takes the implicit value 1.
	''' </summary>
	Public Enum PageInfoAddOption
		MM_Default = 0
		MM_Last
	End Enum
End Module
