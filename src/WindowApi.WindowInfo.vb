' Declares the user32 GetWindowInfo and SystemParametersInfo (wide alias) entry points, which both
' pass a WindowInfo by reference, along with the WindowInfo structure itself. The structure holds
' flat integer fields for the window and client rectangles, the styles, the status and the border
' sizes, followed by two 16-bit fields. Callers set Size to Marshal.SizeOf before each call.
Partial Class WindowApi


	Public Declare Function GetWindowInfo Lib "user32" _
		(ByVal hwnd As Integer, _
		ByRef pwi As WindowInfo) As Integer

	Public Structure WindowInfo
		Public Size As Integer
		Public WindowLeft As Integer
		Public WindowTop As Integer
		Public WindowRight As Integer
		Public WindowBottom As Integer
		Public ClientLeft As Integer
		Public ClientTop As Integer
		Public ClientRight As Integer
		Public ClientBottom As Integer
		Public Style As Integer
		Public ExStyle As Integer
		Public WindowStatus As Integer
		Public BorderWidth As Integer
		Public BorderHeight As Integer
		Public WindowType As UShort
		Public CreatorVersion As UShort
	End Structure

	Public Declare Auto Function SystemParametersInfo Lib "user32.dll" _
		Alias "SystemParametersInfoW" ( _
			ByVal uiAction As Integer, _
			ByVal uiParam As Integer, _
			ByRef pvParam As WindowInfo, _
			ByVal fWinIni As Integer) As Integer

End Class
